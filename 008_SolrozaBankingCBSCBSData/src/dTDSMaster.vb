' Lists, totals and updates rows of the TDSMaster table by building SQL text and running it
' through the inherited OpenDataTable, ExecuteQuery and ExecuteScalar helpers. The rows'
' ReversalInd value ties the methods together. InsUpdForGov stamps payment details on matching
' rows whose indicator is 0 and sets it to 3, which moves them out of GetListForPayment and
' GetListForOperations and into GetAllReadyPaidList and GetListForPayToGovAuto.
' AuthoriseGovPayment then either records a supervisor on such a batch or, on reject, clears the
' payment fields and puts the indicator back to 0. Several listing methods first read
' dBranchMaster's UserDeptWiseAutho flag and then either narrow results to the supervisor's
' department or return an empty table.
Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' Data access for TDSMaster. Each method builds SQL text and runs it through the DataCommon
''' helpers, and any exception is rethrown wrapped by LANVOVEXError.
''' </summary>
Public Class dTDSMaster
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTDSMaster"
    ''' <summary>
    ''' TableName feeds dbHelper.GetFieldNames for the column list and GetNextAutoNo for numbering,
    ''' and it is the table name handed to OpenDataTable.
    ''' </summary>
    Protected Const TableName As String = "TDSMaster"

    Public Function GetRecord(ByRef lgAutoNo As Int32, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sqlQuery As String
            ' A caller-supplied query wins: when sQuery is given, its text runs as is and lgAutoNo
            ' is ignored. The Object is implicitly converted to String on assignment.
            If IsNothing(sQuery) Then
                sqlQuery = "select " & dbHelper.GetFieldNames(TableName) & " from TDSMaster where auto=" & lgAutoNo
            Else
                sqlQuery = sQuery
            End If

            GetRecord = OpenDataTable(sqlQuery, TableName, True)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim dblAutoNo As Double
            Dim rowX As DataRow

            ' The next number is fetched once before the loop and then incremented locally, so new
            ' rows get consecutive values. For example, if GetNextAutoNo returns 101 and the table
            ' holds two added rows and one modified row, the added rows get 101 and 102 in row
            ' order and the modified row keeps its own auto.
            dblAutoNo = GetNextAutoNo(TableName)

            For Each rowX In rs.Rows
                With rowX
                    ' Only rows in the Added state are numbered; modified or deleted rows pass to
                    ' UpdateDataTable with their existing auto unchanged.
                    If .RowState = DataRowState.Added Then
                        .Item("auto") = dblAutoNo
                        dblAutoNo += 1
                    End If
                End With
            Next
            ' UpdateDataTable writes every pending row change in the table, and its Boolean result
            ' is returned unchanged.
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetListForOperations(ByVal dblAcNo As Double, ByVal pDepositNo As Int16) As DataTable
        Dim SqlQuery As String
        Try
            ' Rows with ReversalInd 3 or 9 are excluded. The two constant columns tdsstatus and
            ' authostat come back as empty strings, so the returned table already has them for the
            ' caller.
            SqlQuery = "select auto,trndate,provisiondate,interestamount,taxrate,tdsamount,tdsmaturityamount,reversalind,authorised,'' as tdsstatus,'' as authostat from TDSMaster where acno=" & dblAcNo _
                                & " and reversalind not in(" & 3 & "," & 9 & ")" _
                                & " and DepositNumber = " & pDepositNo & " order by auto"
            GetListForOperations = OpenDataTable(SqlQuery, TableName, True)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForOperations", gModuleName, True)
        End Try
    End Function
    Public Function GetAllReadyPaidList(ByVal dblAcNo As Double, ByVal pDepositNo As Int16) As DataTable
        Dim SqlQuery As String
        Try
            ' Selects only ReversalInd 3, the value InsUpdForGov writes, and includes paymentdate,
            ' which the operations list above does not return.
            SqlQuery = "select auto,trndate,provisiondate,interestamount,taxrate, tdsamount,tdsmaturityamount,paymentdate,authorised,'' as authostat from TDSMaster where acno=" & dblAcNo _
                                & " and reversalind = " & 3 _
                                & " and DepositNumber = " & pDepositNo & " order by auto"
            GetAllReadyPaidList = OpenDataTable(SqlQuery, TableName, True)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetAllReadyPaidList", gModuleName, True)
        End Try
    End Function

    Public Function GetLastTrnProvDate(ByVal dblAcNo As Double, Optional ByVal intTrnDate As Int16 = 1) As Object
        Dim SqlQuery As String
        Dim rsTemp As DataTable

        Try
            ' intTrnDate 1 (the default) asks for the latest trndate; any other value asks for the
            ' latest provisiondate.
            If intTrnDate = 1 Then
                SqlQuery = "select max(trndate)"
            Else
                SqlQuery = "select max(provisiondate)"
            End If

            ' The filter is by account only, not by deposit number, so the result covers all
            ' deposits of the account except ReversalInd 9 rows.
            SqlQuery &= " from TDSMaster where acno=" & dblAcNo _
                & " and reversalind<>" & 9
            rsTemp = OpenDataTable(SqlQuery, TableName, True)
            ' A MAX over no matching rows still yields one row holding NULL, so callers get DBNull
            ' either way when nothing matches and must test for it.
            If rsTemp.Rows.Count > 0 Then
                GetLastTrnProvDate = rsTemp.Rows(0).Item(0)
            Else
                GetLastTrnProvDate = DBNull.Value
            End If

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetLastTrnProvDate", gModuleName, True)
        End Try
    End Function

    Public Function GetListForPayment(ByVal lgBranchCode As Int32, ByVal pStartDate As Object, ByVal pEndDate As Object) As DataTable

        Dim rsTemp As DataTable
        Dim pIsNullForSql As String
        Dim sqlQuery As String = ""
        ' GetIsNullForSQL runs before the Try, so an exception here propagates without
        ' LANVOVEXError wrapping.
        pIsNullForSql = GetIsNullForSQL()
        Try

            ' Groups candidate rows per trndate for one branch. A row counts only if it is
            ' unauthorised (NULL counts as 0), unpaid, has ReversalInd 0 (NULL counts as 0) and
            ' belongs to a customer whose itcode falls in 1 to 9999. A row with no matching
            ' customer gets itcode 0 from the null replacement and fails that range, so the outer
            ' join keeps no customerless rows. HAVING drops dates whose TDS total is zero or
            ' negative.
            sqlQuery = " select t.trndate as TRN_Date" _
                   & ",count(t.acno) as No_of_TRN, sum(t.tdsamount) as TDS_Amount " _
                   & "from TDSMaster t " _
                   & "LEFT OUTER JOIN  Customer AS c ON t.CustNo = c.Code  where " & pIsNullForSql & "(t.Authorised,0) = 0 and t.paymentdate is null " _
                   & " and t.trndate between '" _
                   & GetDateStringForSQL(pStartDate, False) & "'  and '" _
                   & GetDateStringForSQL(pEndDate, False) & "'   and t.branchcode=" & lgBranchCode _
                   & " and " & pIsNullForSql & "(c.tdsgroup,0) between 0 and 999999999 " _
                   & "and " & pIsNullForSql & "(c.itcode,0) between 1 and 9999 " _
                   & "and " & pIsNullForSql & "(t.ReversalInd,0) = 0 " _
                   & "  group by t.trndate  having sum(t.tdsamount)>0  "
            rsTemp = OpenDataTable(sqlQuery, TableName, True)

            GetListForPayment = rsTemp

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForPayment", gModuleName, True)
        End Try
    End Function

    Public Function GetListForPendingPaymentMark(ByVal lgBranchCode As Int32, ByVal pStartDate As Object) As DataTable
        Dim sqlQuery As String = ""
        Dim rsTemp As DataTable
        Dim blnMonth As Byte
        Dim blnYear As Int32
        Dim MonthEndDate As Date
        Try
            ' Works out the last day of the month before pStartDate. Month 1 wraps to month 12 of
            ' the previous year (January of year Y gives December of Y-1); any other month just
            ' steps back one, for example March gives February of the same year.
            blnMonth = Month(CDate(pStartDate))
            blnYear = Year(CDate(pStartDate))
            If blnMonth = 1 Then
                blnMonth = 12
                blnYear = blnYear - 1
            Else
                blnMonth = blnMonth - 1
            End If
            MonthEndDate = GetMonthEndDate(blnMonth, blnYear)

            ' On Oracle, month and year come from TO_CHAR as strings such as '02' and '2024'.
            ' Elsewhere month() and year() return numbers, so the column types of the result
            ' depend on the database.
            If DBType = DataBaseTypeEnum.Oracle Then
                sqlQuery = "select tO_CHAR(TO_DATE(trnDate),'MM') as Month,tO_CHAR(TO_DATE(trnDate),'YYYY') as Year,count(*) as No_of_TRN, sum(tdsamount) as TDS_Amount " _
                & "from TDSMaster " _
                & "where nvl(Authorised,0) = 0 and paymentdate is null  " _
                & "and trndate <= '" & GetDateStringForSQL(MonthEndDate, False) & "' " _
                & "  group by tO_CHAR(TO_DATE(trnDate),'MM') ,tO_CHAR(TO_DATE(trnDate),'YYYY') " _
                & "  having sum(tdsamount)" _
                & ">0 " _
                & "  order by tO_CHAR(TO_DATE(trnDate),'YYYY'),tO_CHAR(TO_DATE(trnDate),'MM')"
            Else
                ' All branches are covered here. Unauthorised, unpaid rows up to MonthEndDate are
                ' grouped by calendar month, ordered oldest first, and months with a non-positive
                ' total are dropped.
                sqlQuery = "select month(trndate) as Month,year(trndate) as Year,count(*) as No_of_TRN, sum(tdsamount) as TDS_Amount " _
                    & "from TDSMaster " _
                    & "where isnull(Authorised,0) = 0 and paymentdate is null  " _
                    & " and trndate <= '" & GetDateStringForSQL(MonthEndDate, False) & "' " _
                    & " group by month(trndate),year(trndate)" _
                    & " having sum(tdsamount) > 0 " _
                    & "  order by year(trndate),month(trndate)"

            End If
            rsTemp = OpenDataTable(sqlQuery, TableName, True)
            GetListForPendingPaymentMark = rsTemp

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForPayment", gModuleName, True)
        End Try

    End Function

    '************************************************************************
    '       Function        : InsUpdForGov
    '       Purpose         : Update TDSMaster records as paid to government
    '       Parameters      : Date range for TRN_DATE
    '************************************************************************
    Public Function InsUpdForGov(ByVal pStartDate As Object, ByVal pEndDate As Object _
                                , ByVal pPayDate As Object _
                                , ByVal pPayBank As String, ByVal pPayBranch As String _
                                , ByVal pPayRemark As String, ByVal pPayOpr As Int16 _
                                , ByVal pDailyAuto As Int32, ByVal pPayNode As Int16 _
                                , ByVal pPaymentMode As Int16, Optional ByVal branchCode As Int32 = 0) As Boolean

        ' This UPDATE ... FROM with a join uses the same customer, authorisation, indicator and
        ' unpaid filters as GetListForPayment. Running it over the same date range and branch
        ' therefore marks exactly the rows that list summarised. Single quotes in the bank, branch
        ' and remark text are doubled before they go into the literals.
        Dim SqlQuery As String
        Try

            SqlQuery = " Update TDSMaster set " _
            & " PaymentDate = '" & GetDateStringForSQL(pPayDate, False) _
            & "', " & " PaymentBank = '" & Replace(pPayBank, "'", "''") _
            & "', " & " PaymentBranch = '" & Replace(pPayBranch, "'", "''") _
            & "', " & " PaymentRemark = '" & Replace(pPayRemark, "'", "''") _
            & "', " & " Reversalind = " & 3 _
            & ", " & " PaymentOperator = " & pPayOpr _
            & ", " & " DailyAuto = " & pDailyAuto _
            & ", " & " GovPayNode = " & pPayNode _
            & " , " & "PaymentMode  = " & pPaymentMode _
            & " from TDSMaster t LEFT OUTER JOIN  Customer AS c ON t.CustNo = c.Code  where t.TrnDate between '" _
            & GetDateStringForSQL(pStartDate, False) & "' and '" _
            & GetDateStringForSQL(pEndDate, False) & "'   and " & GetIsNullForSQL() & "(c.tdsgroup,0) between 0 and 999999999 " _
            & " and " & GetIsNullForSQL() & "(c.itcode,0) between 1 and 9999 " _
            & "  and " & GetIsNullForSQL() & "(t.Authorised,0) = 0 and " & GetIsNullForSQL() & "(t.ReversalInd,0) = 0 " _
            & " and t.paymentdate is null  "

            ' branchCode 0, the default, leaves out the branch condition, so the update then spans
            ' every branch.
            If branchCode > 0 Then
                SqlQuery &= " and t.branchcode=" & branchCode
            End If

            ExecuteQuery(SqlQuery, True, 180)

            ' True is returned whenever the statement runs without an exception, even if it
            ' matched no rows.
            InsUpdForGov = True

        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsUpdForGov", gModuleName, True)
        End Try
    End Function

    '************************************************************************
    '       Function        : GetListForPayToGovAuto
    '       Purpose         : To get List For Paytogov
    '************************************************************************
    Public Function GetListForPayToGovAuto(Optional ByVal pBranchId As Int32 = 0, Optional ByVal pSpr As Int32 = 0) As DataTable
        ' The department gate below appears identically in the next two methods; changes to it
        ' must be repeated in each.
        Dim SqlQuery As String = ""
        Dim rsTemp As DataTable
        Dim rsTab As New DataTable
        Dim dbrMaster As New dBranchMaster
        Dim blnDeptCode As Int32
        Dim strTemp As String = ""
        Try

            ' Rows(0) assumes dBranchMaster.GetRecord returns a row for the branch. An empty
            ' result raises an exception here, which the Catch wraps.
            rsTab = dbrMaster.GetRecord(pBranchId)
            If Not IsDBNull(rsTab.Rows(0)("UserDeptWiseAutho")) AndAlso rsTab.Rows(0)("UserDeptWiseAutho") = 1 Then
                ' A supervisor whose userdeptcode is NULL reads as 0, which takes the empty-table
                ' return below.
                blnDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                If blnDeptCode > 0 Then
                    strTemp = " and u.userdeptcode=" & blnDeptCode & " "
                Else
                    ' The early return is a DataTable with no columns at all, not the shape the
                    ' query would produce, so callers must not index columns blindly.
                    Return New DataTable
                End If
            End If

            ' Each result row is one payment batch: rows stamped by InsUpdForGov (ReversalInd 3)
            ' that AuthoriseGovPayment has not yet given a paymentsupervisor. Amounts use
            ' currencyamount and fall back to tdsamount when it is NULL. When strTemp applies, it
            ' filters on the department of the payment operator joined as u.
            SqlQuery = " select count(*) as TotalRecord, sum(" & GetIsNullForSQL() & "(currencyamount,tdsamount)) as TotalAmount " _
                     & ",paymentdate,  paymentbank,paymentbranch,paymentRemark, u.alphacode as operator " _
                     & " from TDSMaster a" _
                     & " left outer join users u on a.paymentoperator = u.code " _
                     & " Where ReversalInd = " & 3 _
                     & " and (paymentsupervisor is null or paymentsupervisor = 0) " & strTemp _
                     & " and a.branchcode=" & pBranchId _
                     & " group by paymentdate,paymentbank,paymentbranch,paymentremark, u.alphacode "

            rsTemp = OpenDataTable(SqlQuery, TableName, True)

            GetListForPayToGovAuto = rsTemp

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForPayToGovAuto", gModuleName, True)
        End Try
    End Function

    Public Function GetListForAddAutho(Optional ByVal pBranchId As Int32 = 0, Optional ByVal pSpr As Int32 = 0) As DataTable
        Dim rsTemp As DataTable
        Dim SqlQuery As String
        Dim rsTab As New DataTable
        Dim dbrMaster As New dBranchMaster
        Dim blnDeptCode As Int32
        Dim strTemp As String = ""
        Try
            ' Here pBranchId drives only the UserDeptWiseAutho lookup. The query itself has no
            ' branch condition, so matching rows from every branch are returned.
            rsTab = dbrMaster.GetRecord(pBranchId)
            If Not IsDBNull(rsTab.Rows(0)("UserDeptWiseAutho")) AndAlso rsTab.Rows(0)("UserDeptWiseAutho") = 1 Then
                blnDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                If blnDeptCode > 0 Then
                    strTemp = " and u.userdeptcode=" & blnDeptCode & " "
                Else
                    Return New DataTable
                End If
            End If
            ' Lists rows with ReversalInd 0 whose authorised value is 1 or 2. The optional
            ' department filter applies to the entering operator joined through a.operator.
            SqlQuery = " Select auto,AcNo,DepositNumber,TrnDate,tdsamount,u.AlphaCode as  Operator " _
                        & " from TDSMaster a left outer join Users u  on a.operator = u.code" _
                        & " where ReversalInd =  0 and ( a.authorised =2 or a.authorised =1)"
            SqlQuery &= strTemp
            rsTemp = OpenDataTable(SqlQuery, TableName, True)

            GetListForAddAutho = rsTemp

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForAddAutho", gModuleName, True)
        End Try
    End Function
    'Get List For PayByParty Authorisation
    Public Function GetListForPayByPartyAutho(Optional ByVal pBranchId As Int32 = 0, Optional ByVal pSpr As Int32 = 0) As DataTable
        Dim rsTemp As DataTable
        Dim SqlQuery As String
        Dim rsTab As New DataTable
        Dim dbrMaster As New dBranchMaster
        Dim blnDeptCode As Int32
        Dim strTemp As String = ""
        Try
            rsTab = dbrMaster.GetRecord(pBranchId)
            If Not IsDBNull(rsTab.Rows(0)("UserDeptWiseAutho")) AndAlso rsTab.Rows(0)("UserDeptWiseAutho") = 1 Then
                blnDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                If blnDeptCode > 0 Then
                    strTemp = " and u.userdeptcode=" & blnDeptCode & " "
                Else
                    Return New DataTable
                End If
            End If

            ' Unlike the add-authorisation list, a nonzero pBranchId also limits rows to that
            ' branch.
            If pBranchId <> 0 Then
                strTemp &= " and a.branchcode = " & pBranchId & " "
            End If

            ' Lists rows with ReversalInd 7 that have no ReversalSupervisor yet, joined on
            ' Reversaloperator. Operator returns the user's numeric code rather than the AlphaCode
            ' used by the other lists.
            SqlQuery = " Select auto,acno,depositnumber,trndate,tdsamount,U.Code as Operator " _
                        & " from TDSMaster a left outer join Users U on a.Reversaloperator = U.code " _
                        & " where ReversalInd = " & 7 & " and ReversalSupervisor is null  "
            SqlQuery &= strTemp
            rsTemp = OpenDataTable(SqlQuery, TableName, True)

            GetListForPayByPartyAutho = rsTemp

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForAddAutho", gModuleName, True)
        End Try
    End Function
    Public Function GetListForDeleteAutho() As DataTable
        Dim rsTemp As DataTable
        Dim SqlQuery As String
        Try
            ' No branch or department gate applies here. A row whose authorised is NULL is also
            ' left out, because the <> comparison with NULL is not true.
            SqlQuery = " Select auto,acno,depositnumber,trndate,tdsamount,b.Code as Operator " _
                    & " from TDSMaster a left outer join Users b on a.operator = b.code where ReversalInd = 9  and a.authorised <> 0  "

            rsTemp = OpenDataTable(SqlQuery, TableName, True)

            GetListForDeleteAutho = rsTemp

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForDeleteAutho", gModuleName, True)
        End Try
    End Function

    '************************************************************************
    '       Function        : AuthoriseGovPayment
    '       Purpose         : To Authorise gov  Payment
    '************************************************************************
    Public Function AuthoriseGovPayment(ByVal pSpr As Integer, ByVal pGovPayDate As Object, ByVal pGovPayBank As String, ByVal pGovPayBranch As String, ByVal pGovPayOpr As String, Optional ByRef IsReject As Boolean = False) As Boolean
        ' A batch is identified by paymentdate together with case-insensitive bank and branch.
        ' Neither the operator nor the current ReversalInd is part of the match, so every row
        ' sharing those three values is updated.
        Dim sqlQuery As String
        Try
            If IsReject Then
                ' On reject, the supervisor, date, bank and branch are cleared and ReversalInd
                ' goes back to 0, which lets InsUpdForGov pick the rows up again. Remark,
                ' operator, DailyAuto, GovPayNode and PaymentMode keep the values InsUpdForGov
                ' wrote.
                sqlQuery = " Update TDSMaster set paymentsupervisor = null,paymentdate = NULL ,paymentbank = NULL ,paymentbranch = NULL,ReversalInd=0 " _
                & " where paymentdate = '" & GetDateStringForSQL(pGovPayDate, False) & "' and UPPER(paymentbank) = '" & pGovPayBank.ToUpper.Replace("'", "''") _
                & "' " & " and UPPER(paymentbranch) = '" & pGovPayBranch.ToUpper.Replace("'", "''") & "' "

            Else
                ' On approval, only paymentsupervisor is set. A nonzero value removes the batch
                ' from GetListForPayToGovAuto.
                sqlQuery = " Update TDSMaster set paymentsupervisor = " & pSpr _
            & " where paymentdate = '" & GetDateStringForSQL(pGovPayDate, False) & "' " _
            & " and UPPER(paymentbank) = '" & pGovPayBank.ToUpper.Replace("'", "''") _
            & "'  and UPPER(paymentbranch) = '" & pGovPayBranch.ToUpper.Replace("'", "''") _
            & "' "
            End If
            ExecuteQuery(sqlQuery, True, 180)

            AuthoriseGovPayment = True
        Catch exp As Exception
            Throw LANVOVEXError(exp, "AuthoriseGovPayment", gModuleName, True)
        End Try
    End Function
    Public Function GetDailyAutoForGovPay(ByVal pSpr As Integer, ByVal pGovPayDate As Object, ByVal pGovPayBank As String, ByVal pGovPayBranch As String, ByVal pGovPayOpr As String) As Int32
        Dim sqlQuery As String, rsTemp As DataTable
        Try
            ' The query has no ORDER BY, so when several rows match, the value comes from
            ' whichever row arrives first. InsUpdForGov writes one pDailyAuto across every row it
            ' updates, so rows from a single call agree.
            sqlQuery = " Select DailyAuto from TDSMaster  a " _
                    & " where paymentdate = '" & GetDateStringForSQL(pGovPayDate, False) _
                    & "'  and UPPER(paymentbank) = '" & pGovPayBank.ToUpper().Replace("'", "''") & "' " _
                    & " and UPPER(paymentbranch) = '" & pGovPayBranch.ToUpper.Replace("'", "''") & "' "


            rsTemp = OpenDataTable(sqlQuery, TableName, True)

            If rsTemp Is Nothing OrElse rsTemp.Rows.Count = 0 Then
                GetDailyAutoForGovPay = 0
                Exit Function
            End If
            ' Both a missing row and a NULL DailyAuto yield 0.
            GetDailyAutoForGovPay = IIf(IsDBNull(rsTemp.Rows(0)(0)), 0, rsTemp.Rows(0)(0))

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetDailyAutoForGovPay", gModuleName, True)
        End Try
    End Function

    '************************************************************************
    '       Function        : GetRecForGovAutho
    '       Purpose         : To Get Total TDS Amount , Payment Remark
    '************************************************************************
    Public Function GetRecForGovAutho(Optional ByVal pGovPayDate As Object = Nothing, Optional ByVal pGovPayBank As String = "" _
                                        , Optional ByVal pGovPayBranch As String = "" _
                                        , Optional ByVal pGovPayOpr As String = "" _
                                        , Optional ByRef pPayReason As String = "", Optional ByRef pRetAmt As Decimal = 0) As Boolean

        Try

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecForGovAutho", gModuleName, True)
        End Try
    End Function

    Public Function GetTDSPaymentSummary(ByVal pStDt As Date, ByVal pEndDt As Date) As DataTable

        Dim SqlQuery As String
        Try

            ' Totals CurrencyAmount, returned under the name tdsamount, per payment date, mode,
            ' bank and branch. Rows with a NULL paymentdate fail the BETWEEN and never appear, and
            ' ReversalInd 7 rows are excluded.
            SqlQuery = " select a.paymentdate,sum(a.CurrencyAmount) as tdsamount , a.paymentmode, a.paymentbank,a.paymentbranch" _
                      & " from TDSMaster a " _
                      & " where a.paymentdate between '" & GetDateStringForSQL(pStDt, False) & "' and '" & GetDateStringForSQL(pEndDt, False) _
                      & "' and reversalind <>7 " _
                      & " group by a.paymentdate, a.paymentmode, a.paymentbank,a.paymentbranch " _
                      & " order by a.paymentdate, a.paymentmode "

            GetTDSPaymentSummary = OpenDataTable(SqlQuery, TableName, True)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetTDSPaymentSummary", gModuleName, True)
        End Try
    End Function


    Public Function TDSPartySummary(ByVal pStDt As Date, ByVal pEndDt As Date, ByVal pStAcNo As Double, ByVal pEndAcNo As Double) As DataTable
        Dim SqlQuery As String
        Try
            ' One row per customer, account type, currency, name, tax rate and description. The
            ' correlated depositamount subquery sums that customer's deposits within the account
            ' range that were opened by the end date and are either not status 9 or were closed on
            ' or after the start date. The income tax description prefers the EN-GB text and falls
            ' back to EN-US through the null replacement.
            SqlQuery = " select a.custno,AT.AlphaCode, b.CurrencyCode,b.name,it.descr," _
                     & " (select sum(d1.depositamount) from depositmaster d1, accounts a1  " _
                     & "  where d1.acno=a1.acno and a1.CustomerNumber=a.custno and a1.acno between " & pStAcNo _
                      & " and " & pEndAcNo & "   and d1.DepositDate<='" & GetDateStringForSQL(pEndDt, False) & "' and (d1.status<>9 or (d1.status=9 and d1.ClosingDate>='" & GetDateStringForSQL(pStDt, False) & "')))  as depositamount, " _
                      & " sum(a.tdsamount) as tdsamount,sum(a.interestamount) as interestamount,taxrate  " _
                      & "from TDSMaster a  " _
                      & " left outer join (SELECT a.Code as Code," & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr FROM incometax a LEFT OUTER JOIN incometax b ON a.Code=b.Code AND UPPER(b.LangID)='EN-GB' WHERE UPPER(a.LangID)='EN-US') it on a.itcode = it.code  " _
                     & " , accounts b, AccountType AT  " _
                     & " Where a.Acno = b.Acno and b.AcType = AT.Code and b.currencycode=at.currencycode and a.trndate between '" & GetDateStringForSQL(pStDt, False) & "' " _
                     & " and '" & GetDateStringForSQL(pEndDt, False) & "'  and a.acno between " & pStAcNo _
                     & " and " & pEndAcNo & " and a.reversalind <>7 " _
                     & " group by AT.AlphaCode, b.CurrencyCode,a.custno,b.name,a.taxrate,it.descr " _
                     & " order by  AT.AlphaCode, b.CurrencyCode,b.name "

            TDSPartySummary = OpenDataTable(SqlQuery, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "TDSPartySummary", gModuleName, True)
        End Try
    End Function


    Public Function GetListForTDSQry(ByVal pAcno As Double, ByVal pDepositNo As Int16) As DataTable
        Dim rsTemp As DataTable
        Dim SqlQuery As String
        Try
            ' Returns all columns for one deposit except ReversalInd 9 rows. Unlike
            ' GetListForOperations, rows already marked 3 are included.
            SqlQuery = " Select " & dbHelper.GetFieldNames(TableName) _
                        & " from TDSMaster where AcNo = " & pAcno & " and DepositNumber = " & pDepositNo & " and ReversalInd <> 9 "

            rsTemp = OpenDataTable(SqlQuery, TableName, True)
            GetListForTDSQry = rsTemp

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForTDSQry", gModuleName, True)
        End Try
    End Function

    Public Function GetDataForTDSTallyRep(ByVal TDSGLAc As String) As DataTable
        Dim rsTemp As DataTable, SqlQuery As String
        Try
            ' Takes rows with ReversalInd 1 whose account type matches on code and on currency
            ' compared case-insensitively.
            SqlQuery = " Select a.*  from TDSMaster a, accounts b , AccountType c " _
                            & " where a.ReversalInd = " & 1 _
                            & " and a.acno = b.acno and b.actype = c.code and UPPER(b.currencycode)=UPPER(c.currencycode) "

            ' The GL list is rebuilt by ToNumericList before concatenation. A malformed list
            ' therefore raises ArgumentException, which the Catch wraps.
            SqlQuery &= " and c.TDSPayableGLAccount in (" & ToNumericList(TDSGLAc) & ") "

            rsTemp = OpenDataTable(SqlQuery, TableName, True)

            GetDataForTDSTallyRep = rsTemp
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetDataForTDSTallyRep", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Normalises a comma-separated list into plain invariant-culture numbers. Each item is trimmed
    ''' and loses one surrounding pair of single quotes. Only an optional sign and a decimal point
    ''' are accepted, so "1,000" splits into two items and "1e3" is rejected. For example, "'101',
    ''' 202.50" becomes "101,202.50", because Decimal keeps the scale it parsed.
    ''' </summary>
    Private Shared Function ToNumericList(ByVal values As String) As String
        Dim items As New System.Collections.Generic.List(Of String)
        For Each part As String In Split(If(values, ""), ",")
            Dim item As String = part.Trim()
            If item.Length > 1 AndAlso item.StartsWith("'") AndAlso item.EndsWith("'") Then
                item = item.Substring(1, item.Length - 2).Trim()
            End If
            Dim number As Decimal
            If Not Decimal.TryParse(item, System.Globalization.NumberStyles.AllowLeadingSign Or System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, number) Then
                ' Any item that fails to parse aborts the whole list, including an empty item such
                ' as one left by a trailing comma.
                Throw New ArgumentException("Invalid account list.", "values")
            End If
            items.Add(number.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", items.ToArray())
    End Function
    Public Function GetTDSAcList(Optional ByVal IsAcNoOnly As Boolean = False) As DataTable
        Dim rsTemp As DataTable, SqlQuery As String
        Try
            ' Without IsAcNoOnly, DISTINCT runs over three columns, so a GL account shared by
            ' several account types appears once per type. With it, each GL account appears once.
            If Not IsAcNoOnly Then
                SqlQuery = " Select distinct TDSPayableGLAccount,AlphaCode,COde from accountType " _
                                & " where TDSPayableGLAccount is not null and TDSPayableGLAccount <>0"
            Else
                SqlQuery = " Select distinct TDSPayableGLAccount from accountType " _
                                & " where TDSPayableGLAccount is not null and TDSPayableGLAccount <>0"
            End If
            rsTemp = OpenDataTable(SqlQuery, TableName, True)

            GetTDSAcList = rsTemp
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetDataForTDSTallyRep", gModuleName, True)
        End Try

    End Function

    Public Function GetTDSAsciiData(ByVal pStartDate As Object, ByVal pEndDate As Object _
                                    , Optional ByVal pStartAcNo As Double = 0, Optional ByVal pEndAcNo As Double = 0) As DataTable
        Dim strSQL As String, strSQL1 As String
        Try
            strSQL1 = ""
            ' A zero bound leaves that side open. For example, pStartAcNo 0 with pEndAcNo 500 adds
            ' only "a.acno <= 500".
            If pStartAcNo <> 0 Then
                strSQL1 = strSQL1 & " and a.acno >= " & pStartAcNo & " "
            End If
            If pEndAcNo <> 0 Then
                strSQL1 = strSQL1 & " and a.acno <= " & pEndAcNo & " "
            End If
            ' All joins are inner joins. A row drops out when its customer's ResCity has no cities
            ' entry or that city's state has no states entry, and deposits are matched on both
            ' acno and depositnumber.
            strSQL = " select c.name,c.Pan,c.BirthDate,d.depositamount,at.alphacode,a.acno, " _
                    & " d.depositdate,t.InterestAmount,c.ResAddress1,c.ResAddress2,c.ResAddress3, c.ResCity, st.name as state,c.ResPin,t.tdsamount, d.ITCode " _
                    & " from accounts a,customer c, tdsmaster t, depositmaster d, accounttype at, cities ct, states st " _
                    & " Where a.CustomerNumber = c.Code And a.Acno = t.Acno  and a.acno =  d.acno and a.actype = at.code and a.currencycode=at.currencycode " _
                    & " and c.ResCity = ct.name and ct.State = st.code " _
                    & " and t.depositnumber = d.depositnumber " _
                    & " and t.trndate between '" & GetDateStringForSQL(pStartDate, False) & "' " _
                    & " and '" & GetDateStringForSQL(pEndDate, False) & "' " & strSQL1 & " Order By a.acno"

            GetTDSAsciiData = OpenDataTable(strSQL, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetTDSAsciiData", gModuleName, True)
        End Try
    End Function

    Public Function GetETDSAsciiData(ByVal pStartDate As Date, ByVal pEndDate As Date, ByVal pStActype As Integer, ByVal pEnActype As Integer, ByVal pOption As Integer, ByVal pTerminal As Integer, Optional ByVal pSubOption As Integer = 0) As DataTable
        Dim rsTemp As DataTable = New DataTable
        Dim Temp1 As String = ""
        Dim strsql As String
        Try
            ' pOption 0 reads TDSMaster rows joined to customer and deposit and filtered by
            ' deposit scheme range. Any other value builds rows from MonthlyTransactions instead,
            ' shaped to the same column names.
            If pOption = 0 Then
                strsql = " select  A.acno , b.code as Customer,b.PAN,b.BirthDate,a.DepositAmount,d.scheme as ActypeCode,  " _
                                & " a.DepositNumber,a.DepositDate,a.InterestAmount,b.ResAddress1,b.ResAddress2,b.ResAddress3, " _
                                & "    b.ResCity, b.ResPin, a.tdsAmount, a.ItCode, a.ProvisionDate, a.taxrate, a.TrnDate, a.paymentDate, " _
                                & "   a.paymentBank, a.PaymentBranch " _
                                & " from TDSmaster a,Customer b  ,DepositMaster d " _
                                & " Where a.custno = b.code " _
                                & " and  d.scheme  between " & pStActype & " and " & pEnActype & "  " _
                                & " and a.TrnDate between '" & GetDateStringForSQL(pStartDate, False) _
                                & "' and '" & GetDateStringForSQL(pEndDate, False) _
                                & "'   and a.acno = d.acno and a.depositnumber = d.DepositNumber "
                ' pSubOption 1 keeps only reversalTrntype 1, 2 keeps every other value, and
                ' anything else applies no filter.
                If pSubOption = 1 Then
                    strsql += " and a.reversalTrntype=1 order by a.TrnDate"
                ElseIf pSubOption = 2 Then
                    strsql += " and a.reversalTrntype<>1 order by a.TrnDate"
                Else
                    strsql += " order by a.TrnDate"
                End If
            Else
                ' Picks authorised, status 0 transactions of type 21 or 26 on BaseType 6 account
                ' types for accounts with no TDSMaster row in the period. That check ignores
                ' deposit number and ReversalInd, so any row in range excludes the account.
                strsql = " select t.* from MonthlyTransactions T ,AccountType A " _
                            & " Where  a.Code = t.Actype and " _
                            & " a.BaseType = 6" _
                            & " And (T.Type = 21" _
                            & " Or T.Type = 26" _
                            & ")  and a.Code between " & pStActype & " and " & pEnActype & " " _
                            & " and T.TrnDate between '" & GetDateStringForSQL(pStartDate, False) _
                            & "' and '" & GetDateStringForSQL(pEndDate, False) _
                            & "'  and  t.status = 0" _
                            & " and t.Authorised = 1" _
                            & " and T.acno not in (select distinct acno from TDSMaster where TrnDate between '" & GetDateStringForSQL(pStartDate, False) _
                            & "' and '" & GetDateStringForSQL(pEndDate, False) & "') "
                Temp1 = strsql
                ' The first query becomes a derived table. Its rows get zero tdsAmount and
                ' taxrate, NULL ProvisionDate and paymentDate, and empty bank and branch, so both
                ' options return comparable columns. Only crdr values below 4 are kept.
                strsql = " SELECT T.acno,c.code as customer,c.PAN,c.BirthDate,a.DepositAmount,t.actype as ActypeCode,  " _
                            & " a.DepositNumber,a.DepositDate,t.Amount as InterestAmount,c.ResAddress1,c.ResAddress2,c.ResAddress3, " _
                            & "    c.ResCity,c.ResPin,0 as tdsAmount,a.ItCode,null as ProvisionDate,0 as taxrate,t.TrnDate, " _
                            & " null as paymentDate ,    " _
                            & "'' as paymentBank,'' as PaymentBranch   " _
                            & "  from (" & Temp1 _
                            & ") t,DepositMaster A ,Customer C ,Accounts ac " _
                            & "  Where t.depositnumber = a.depositnumber And a.acno = t.acno and  t.AcType between " _
                            & pStActype & " and " & pEnActype & "  " _
                            & " and T.TrnDate between '" & GetDateStringForSQL(pStartDate, False) _
                            & "' and '" & GetDateStringForSQL(pEndDate, False) _
                            & "'  " _
                            & "  and ac.acno = t.acno and a.acno = ac.acno and ac.customernumber = c.code and t.crdr < 4 " _
                            & " order by T.TrnDate "
            End If
            ' An empty table name is passed here, unlike the other methods, which pass TableName.
            GetETDSAsciiData = OpenDataTable(strsql, "", True)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetTDSAsciiData", gModuleName, True)
        End Try
    End Function

    Public Function executeQueryNew(ByVal strSql As String) As Int32
        ' Runs the given SQL text as is and returns ExecuteQuery's result as Int32. There is no
        ' Try, so exceptions arrive without LANVOVEXError wrapping.
        executeQueryNew = ExecuteQuery(strSql, True, 180)
    End Function
End Class
