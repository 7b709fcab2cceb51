' Data-access methods for dDailytransactions build SQL text from their arguments and run it
' through OpenDataTable, ExecuteScalar or ExecuteQuery, and most of them rethrow failures through
' LANVOVEXError with the method name. Several methods choose which transaction table to read or
' update by comparing the transaction date with a working date: dailytransactions,
' monthlytransactions, a configured first-month table or a per-month Trn table. Where DBType is 2
' the SQL uses nvl, rownum and Oracle syntax, and otherwise it uses IsNull, top 1 and column
' aliases written with =. Supervisor marking is split in two: GetValidTransListForSprMarking lists
' candidate rows with recno and branchcode, and UpdateSprDetailsForValidTrn takes such a pair and
' stamps the supervisor on that row's whole TDBatchNumber.
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dDailytransactions
    Inherits DataCommon

    ' Voucher types the transfer-batch lists filter on; each name holds its code.
    Private Const iConst1038Voucher As Integer = 1038
    Private Const iConst1039Voucher As Integer = 1039

    ''' <summary>
    ''' Returns authorised rows with status 0 (or null) and type below 26 (or null), joined to their
    ''' account on acno and actype, for one transaction date and narrowed by the current and
    ''' previous search criteria, ordered by branch, date and record number.
    ''' </summary>
    Public Function GetFinalListForSearchCriteria(ByVal pAutoNo As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal pWorkingDate As Date, ByVal pOldSearchInd As Short, ByVal pOldSearchValue As String, ByVal pSearchInd As Short, ByVal pSearchValue As String, Optional ByRef pCurrencyCode As String = "") As DataTable
        Dim strSQL As String = ""
        Dim strSQLWhereClause As String = ""
        Dim strDateClause As String
        Dim strSearchClause As String = ""
        Dim strOldSearchClause As String = ""
        Dim strTrnTableName As String
        Try
            If IsDate(pTrnDate) Then
                strDateClause = " and d.trndate='" & pTrnDate.ToString(SQLDATEFORMAT, usCulture) & "'"
            End If

            ' Search indicator 1 filters on amount, 2 on account number, and 3 on amount plus the
            ' given branch, while any other value adds no filter. Val reads only the leading
            ' number, so "1500.50abc" filters on 1500.5 and a non-numeric value filters on 0.
            Select Case pSearchInd
                Case 1
                    strSearchClause = " and d.amount=" & Val(pSearchValue)
                Case 2
                    strSearchClause = " and d.acno=" & Val(pSearchValue)
                Case 3
                    strSearchClause = " and d.amount=" & Val(pSearchValue) & " and d.branchcode=" & pBranchCode
            End Select
            ' The previous search is ANDed onto the current one, so each search narrows the last.
            ' Old indicator 2 with "1001" and new indicator 1 with "500" give " and d.amount=500
            ' and d.acno=1001" followed by the date filter.
            Select Case pOldSearchInd
                Case 1
                    strOldSearchClause = " and d.amount=" & Val(pOldSearchValue)
                Case 2
                    strOldSearchClause = " and d.acno=" & Val(pOldSearchValue)
                Case 3
                    strOldSearchClause = " and d.amount=" & Val(pOldSearchValue) & " and d.branchcode=" & pBranchCode
            End Select

            ' The date filter is appended here in every case, whatever the search indicators are.
            strSearchClause = strSearchClause & strOldSearchClause & " and d.trndate='" & pTrnDate.ToString(SQLDATEFORMAT, usCulture) & "'"
            strTrnTableName = " dailytransactions d"
            If IsDate(pTrnDate) Then
                ' Only an exact match with the working date reads dailytransactions. Any other
                ' date, earlier or later, reads monthlytransactions under the same alias d.
                If pTrnDate <> pWorkingDate Then
                    strTrnTableName = " monthlytransactions d"
                End If
            End If

            ' The base query keeps only authorised rows whose status is 0 or null and whose type
            ' is below 26 or null. The search clause is appended after this text, so it must begin
            ' with " and".
            strSQL = "select a.acno,a.name,d.branchcode as bcode,d.auto as recno,d.trndate as tdate,d.particulars," & _
                  "d.chequenumber,d.depositnumber,d.crdr,d.amount,d.currencycode as trncurrency,d.currencyamount,d.currencyrate," & _
                  "d.actype,a.basetype,a.currencycode as accurrency " & _
                  " from accounts a," & strTrnTableName & " where a.acno=d.acno and a.actype=d.actype  and d.authorised=1 and " & _
                  GetIsNullForSQL() & "(d.status,0)=0 and (d.type<26 or d.type is null)"

            strSQL = strSQL & strSearchClause
            ' An empty code or "ALL" in any letter case skips the currency filter. Single quotes
            ' in the code are doubled before it is embedded.
            If pCurrencyCode <> "" And UCase(pCurrencyCode) <> "ALL" Then
                strSQL = strSQL & " and d.currencycode='" & Replace(pCurrencyCode, "'", "''") & "'"
            End If
            ' The sort uses the column aliases bcode, tdate and recno from the select list.
            strSQL = strSQL & " order by bcode,tdate,recno"

            Return OpenDataTable(strSQL, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFinalListForSearchCriteria", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Lists authorised, status-0 rows that have no supervisor yet and whose voucher type is not
    ''' 1038, for transaction branch pBranchId. It can narrow further by branch, terminal, currency
    ''' and, when the branch requires it, the supervisor's department.
    ''' </summary>
    Public Function GetValidTransListForSprMarking(ByVal pBranchId As Integer, ByVal pTrnDate As Date, _
    Optional ByVal pTerminalId As Integer = 0, Optional ByVal pCurrencyCode As String = "", Optional ByVal pSpr As Integer = 0) As DataTable
        Dim strSQL As String = ""
        Dim strSQLWhereClause As String = ""
        Dim pDeptCode As Integer
        Dim pBrMasObj As New dBranchMaster
        Try
            Dim strWhereClause As String = ""
            Dim dtBrParam As DataTable
            Dim pTrnDateClause As String = ""
            Dim strDeptWiseCondn As String = ""
            pBrMasObj = New dBranchMaster
            ' The branch must have a record, because an empty result makes Rows(0) throw and the
            ' Catch wraps the error.
            dtBrParam = pBrMasObj.GetRecord(pBranchId)
            ' When the branch flag UserDeptWiseAutho is 1, only rows entered by operators in the
            ' same department as supervisor pSpr are listed. A supervisor with department 0 or
            ' null gets an empty DataTable with no columns.
            If Not IsDBNull(dtBrParam.Rows(0)("UserDeptWiseAutho")) AndAlso dtBrParam.Rows(0)("UserDeptWiseAutho") = 1 Then
                pDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr)
                If pDeptCode > 0 Then
                    strDeptWiseCondn = " and u.userdeptcode=" & pDeptCode & " "
                Else
                    Return New DataTable
                End If
            End If
            ' A branch id of 0, a negative one or 9999 adds no branchcode filter. The
            ' transactioncode filter added after the main query still applies in every case.
            If pBranchId > 0 And pBranchId <> 9999 Then strWhereClause = " and d.branchcode=" & pBranchId
            If pTerminalId > 0 Then strWhereClause = strWhereClause & " and d.entrynode=" & pTerminalId
            If pCurrencyCode <> "" Then strWhereClause = strWhereClause & " and d.currencycode='" & Replace(pCurrencyCode, "'", "''") & "'"

            ' Both branches build the same column list and row filter and differ only in the null
            ' function, the single-row limit (rownum<2 or top 1) and how the trntype alias is
            ' written.
            If DBType = 2 Then 'oracle
                ' For fund-transfer rows (fundstrf=1), acno and acname come from the matching leg
                ' in the same TDBatchNumber: crdr 3 when this row is crdr 1, otherwise crdr 6. The
                ' main filter keeps crdr 1 or 4, plus crdr 3 or 6 rows from vouchertakenfrom 13
                ' whose transaction branch or currency differs from the account's. The left join
                ' keeps rows whose operator has no Users record, with opr null.
                strSQL = "select d.branchcode,d.auto as recno, case when d.fundstrf=1 then (select dr.acno from dailytransactions dr where dr.TDBatchNumber = d.TDBatchNumber" & _
                      " And dr.transactioncode = " & pBranchId & " and dr.authorised=1 and nvl(dr.status,0)=0 and dr.crdr = case when d.crdr=1 then 3 else 6 end AND rownum<2)" & _
                      " else d.acno end as acno , case when d.fundstrf=1 then (select  a1.name from dailytransactions dr,accounts a1 where dr.Acno = a1.Acno" & _
                      " and dr.authorised=1 and nvl(dr.status,0)=0 And dr.transactioncode = " & pBranchId & " and dr.TDBatchNumber = d.TDBatchNumber and dr.crdr = case when d.crdr=1 then 3 else 6 end AND rownum < 2) " & _
                      "else a.name end as acname, (select name from transactiontype where code=d.type) trntype," & _
                      " d.chequenumber,d.depositnumber,d.amount," & _
                      "case when d.crdr  < 4 then 'Credit' when d.crdr > 3 then 'Debit' end as CRDRDesc,d.crdr, u.alphacode as opr, d.entrynode," & _
                      "d.type,d.vouchertype,d.vouchertakenfrom,d.tdbatchnumber,d.scrollid, a.currencycode as acurrency,d.operator,d.currencycode as tcurrency,d.currencyrate,d.currencyamount," & _
                      "d.trndate,d.valuedate,d.CashierOption,d.cashierauto" & _
                      " from accounts a, dailytransactions d left outer join Users u on u.code=d.operator " & _
                      " where d.Acno = a.Acno And d.AcType = a.AcType" & _
                      " and (d.crdr in (1,4) or (d.crdr in (3,6) and vouchertakenfrom=13 and (d.transactioncode <> d.branchcode or d.currencycode <> a.currencycode)))  and d.authorised=1" & _
                      " and nvl(d.status,0)=0 and d.vouchertype<>" & iConst1038Voucher & " and (d.supervisor is null or d.supervisor = 0)"
                ' The transaction-branch filter goes first so that the optional clauses, each
                ' starting with " and", follow valid SQL.
                strSQL = strSQL & " And d.transactioncode =" & pBranchId & strWhereClause & strDeptWiseCondn
                strSQL = strSQL & " order by d.branchcode,d.auto"
            Else
                ' The SQL Server text below matches the Oracle one clause for clause, using IsNull
                ' and top 1 in the correlated subqueries.
                strSQL = "select d.branchcode,d.auto as recno," & _
                    " case when d.fundstrf=1 then (select top 1 dr.acno from dailytransactions dr where dr.TDBatchNumber = d.TDBatchNumber" & _
                    " And dr.transactioncode = " & pBranchId & " and dr.authorised=1 and IsNull(dr.status,0)=0 and dr.crdr = case when d.crdr=1 then 3 else 6 end)" & _
                    " else d.acno end as acno , case when d.fundstrf=1 then (select top 1 a1.name from dailytransactions dr,accounts a1 where dr.Acno = a1.Acno" & _
                    " and dr.authorised=1 and IsNull(dr.status,0)=0 And dr.transactioncode = " & pBranchId & " and dr.TDBatchNumber = d.TDBatchNumber and dr.crdr = case when d.crdr=1 then 3 else 6 end) " & _
                    "else a.name end as acname, trntype=(select name from transactiontype where code=d.type)," & _
                    " d.chequenumber,d.depositnumber,d.amount," & _
                    "case when d.crdr  < 4 then 'Credit' when d.crdr > 3 then 'Debit' end as CRDRDesc,d.crdr, u.alphacode as opr, d.entrynode," & _
                    "d.type,d.vouchertype,d.vouchertakenfrom,d.tdbatchnumber,d.scrollid, a.currencycode as acurrency,d.operator,d.currencycode as tcurrency,d.currencyrate,d.currencyamount," & _
                    "d.trndate,d.valuedate,d.CashierOption,d.cashierauto" & _
                    " from accounts a, dailytransactions d left outer join Users u on u.code=d.operator " & _
                    " where d.Acno = a.Acno And d.AcType = a.AcType" & _
                    " and (d.crdr in (1,4) or (d.crdr in (3,6) and vouchertakenfrom=13 and (d.transactioncode <> d.branchcode or d.currencycode <> a.currencycode))) and d.authorised=1" & _
                    " and IsNull(d.status,0)=0 and d.vouchertype<>" & iConst1038Voucher & " and (d.supervisor is null or d.supervisor = 0)"
                strSQL = strSQL & "  and d.transactioncode =" & pBranchId & strWhereClause & strDeptWiseCondn
                strSQL = strSQL & " order by d.branchcode,d.auto"
            End If
            Return OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidTransListForSprMarking", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Sets the supervisor, and the authorisation node when pAuthoNode is above 0, on every row
    ''' that shares the TDBatchNumber of the row picked by pAutoNo and pBranchId, so one call marks
    ''' a whole batch. If no row matches, the IN list is empty, nothing is updated, and the method
    ''' still returns True.
    ''' </summary>
    Public Function UpdateSprDetailsForValidTrn(ByVal pBranchId As Integer, ByVal pTrnDate As Date, ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean

        Try
            Dim strInSQL, strQuery As String
            strInSQL = " select tdbatchnumber from dailytransactions where auto=" & pAutoNo & " and branchcode=" & pBranchId
            If pAuthoNode > 0 Then
                strQuery = "update dailytransactions set supervisor=" & pSpr & ",authorisationnode=" & pAuthoNode
            Else
                strQuery = "update dailytransactions set supervisor=" & pSpr
            End If
            strQuery = strQuery & " where tdbatchnumber in (" & strInSQL & ")"
            ExecuteQuery(strQuery, True)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidTransListForSprMarking", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the CustomerType, VIP and PEP columns for one customer code, leaving their reading
    ''' to the caller.
    ''' </summary>
    Protected Function GetCustomerHighNtWorthVIPStatus(ByVal lngCustomerId As Long, ByRef blnHighNetWorth As Boolean, ByRef blnVip As Boolean) As DataTable
        Dim rsTemp As DataTable
        Try
            Dim strSQL As String = "select CustomerType,VIP,PEP from customer where code=" & lngCustomerId
            rsTemp = OpenDataTable(strSQL, TableName)
            Return rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerHighNtWorthVIPStatus", g_modName)
        Finally
            ' The Return value has already been taken when Finally clears the local, so the caller
            ' still receives the table.
            rsTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Rewrites the particulars of one transaction, found by auto number, date and branch. It
    ''' returns True only when ExecuteQuery reports a count above zero.
    ''' </summary>
    Public Function UpdateParticularsForSpAuto(ByVal pAutoNo As Long, ByVal pTrnDate As Date, ByVal pBranchCode As Long, _
                                     ByVal pNewParticulars As String, ByVal pLogAuto As Integer) As Boolean
        Dim strSql, strMonthLastPartTable As String
        Dim lngAutoNo As Integer
        Dim rsTemp As DataTable
        Dim strFirstMthTrnTableName As String
        Dim dtFirstMthTrnLastDate, dtWorkingDate As Date
        ' Doubling single quotes keeps the new text intact inside the N'...' literal used by the
        ' non-log update.
        Dim strSQLParticulars As String = Replace(pNewParticulars, "'", "''")
        ' The first bankparameters row supplies the first-month table, its last date and the
        ' working date. This method has no Try, so errors reach the caller without LANVOVEXError
        ' wrapping.
        If DBType = 2 Then 'for oracle
            rsTemp = OpenDataTable("select " & dbHelper.GetFieldNames("bankparameters") & " from bankparameters Where RowNum = 1")
        Else
            rsTemp = OpenDataTable("select top 1 " & dbHelper.GetFieldNames("bankparameters") & " from bankparameters")
        End If
        If Not IsNothing(rsTemp) Then
            strFirstMthTrnTableName = IIf(IsDBNull(rsTemp.Rows(0)("FirstMthTrnTableName")), "", rsTemp.Rows(0)("FirstMthTrnTableName"))
            dtFirstMthTrnLastDate = IIf(IsDBNull(rsTemp.Rows(0)("FirstMthTrnLastTrnDate")), #12:00:00 AM#, _
                                                    rsTemp.Rows(0)("FirstMthTrnLastTrnDate"))
            dtWorkingDate = IIf(IsDBNull(rsTemp.Rows(0)("WorkingDate")), "", rsTemp.Rows(0)("WorkingDate"))
        End If
        ' The first-month table is used only when its name is non-blank, its last date is set, and
        ' that date is on or after pTrnDate.
        If Trim(strFirstMthTrnTableName) <> "" Then
            If dtFirstMthTrnLastDate <> #12:00:00 AM# Then
                If dtFirstMthTrnLastDate >= pTrnDate Then strMonthLastPartTable = strFirstMthTrnTableName
            End If
        End If
        ' This check runs after the first-month rule and overrides it, so a date equal to the
        ' working date always goes to DailyTransactions.
        If pTrnDate = dtWorkingDate Then strMonthLastPartTable = "DailyTransactions"
        ' Without a match, the table name is Trn plus the month abbreviation and the four-digit
        ' year, so a March date in year Y gives TrnMarY. "MMM" follows the current culture, so the
        ' abbreviation depends on the thread's culture.
        If Trim(strMonthLastPartTable) = "" Then
            strMonthLastPartTable = "Trn"
            strMonthLastPartTable = strMonthLastPartTable & pTrnDate.ToString("MMM")
            strMonthLastPartTable = strMonthLastPartTable & Year(pTrnDate)
        End If

        ' On Oracle with a log entry, the new text is copied from the ParticularChangeLog row
        ' pLogAuto. Every other case writes pNewParticulars directly as a Unicode literal.
        If DBType = 2 And pLogAuto > 0 Then
            strSql = "update " & strMonthLastPartTable & " set particulars = (select NewParticulars from ParticularChangeLog where auto=" & pLogAuto & _
                    ") where auto=" & pAutoNo & " and trndate='" & pTrnDate.ToString(SQLDATEFORMAT, usCulture) & "' and branchcode=" & pBranchCode
        Else
            strSql = "update " & strMonthLastPartTable & " set particulars = N'" & strSQLParticulars & "' where auto=" & pAutoNo & _
                    " and trndate='" & pTrnDate.ToString(SQLDATEFORMAT, usCulture) & "' and branchcode=" & pBranchCode
        End If

        lngAutoNo = ExecuteQuery(strSql)
        If lngAutoNo > 0 Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Returns all dailytransactions columns for rows of one branch and date whose CashierAuto
    ''' equals AutoID. TDate goes through CDate, so a Date or a date string is accepted, and an
    ''' unconvertible value throws and is wrapped.
    ''' </summary>
    Public Function GetMultiAutho(ByVal BranchID As Integer, ByVal TDate As Object, ByVal AutoID As Integer, Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim strSql, strTblName As String

            strTblName = "dailytransactions"

            strSql = "Select " & dbHelper.GetFieldNames(TableName) & " from " & strTblName _
                    & " where BranchCode = " & BranchID & " and trndate = '" & CDate(TDate).ToString(SQLDATEFORMAT, usCulture) _
                    & "' and CashierAuto = " & AutoID
            Return OpenDataTable(strSql, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMultiAutho", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the inter-branch legs (branchcode different from transactioncode) of one transfer
    ''' batch on one date, joined to their account and account type. It returns Nothing when pAcno
    ''' is not listed in branchhoaccounts as a head-office account.
    ''' </summary>
    Public Function GetInterBrAccountDetails(ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal pAcno As Double, ByVal pTDBatchNumber As Long, ByVal pCrDr As TransactionNatureEnum) As DataTable

        Try
            Dim dtWorkingDate As Date
            Dim strTrnTable, strSQL As String
            Dim dtTblROw As DataTable
            strSQL = "select workingdate from branchmaster where code=" & pBranchCode
            dtTblROw = OpenDataTable(strSQL, "BrMaster")
            ' When the branch has no row, dtWorkingDate keeps the default, earliest Date, so the
            ' check below keeps dailytransactions.
            If dtTblROw.Rows.Count > 0 Then dtWorkingDate = dtTblROw.Rows(0)("WorkingDate")
            strTrnTable = "dailytransactions"
            ' A working date later than pTrnDate means the date is closed and its rows are in
            ' monthlytransactions. An equal or earlier working date reads dailytransactions.
            If dtWorkingDate > pTrnDate Then strTrnTable = "monthlytransactions"
            strSQL = "select count(*) from branchhoaccounts where hoaccountnumber=" & pAcno
            If ExecuteScalar(strSQL) = 0 Then Return Nothing

            strSQL = "select d.transactioncode,d.branchcode,a.acno,a.name,ab.alphacode,a.currencycode from " & strTrnTable & " d,accounts a,accounttype ab" & _
                     " where a.Acno = d.Acno And a.AcType = d.AcType And ab.Code = d.AcType" & _
                     " And d.transactioncode = " & pBranchCode & " And a.CurrencyCode = ab.CurrencyCode" & _
                     " and d.authorised=1 and " & GetIsNullForSQL() & "(d.status,0)=0 and d.branchcode<>d.transactioncode" & _
                     " and d.tdbatchnumber=" & pTDBatchNumber & " and d.trndate='" & pTrnDate.ToString(SQLDATEFORMAT, usCulture) & "'"

            ' Credit and CrDr_Ct select the crdr 3 leg, and Debit and CrDr_Dt select the crdr 6
            ' leg. Any other nature adds no crdr filter, so both kinds of leg come back.
            If pCrDr = TransactionNatureEnum.Credit Or pCrDr = TransactionNatureEnum.CrDr_Ct Then
                strSQL = strSQL & " and d.crdr=3"
            ElseIf pCrDr = TransactionNatureEnum.Debit Or pCrDr = TransactionNatureEnum.CrDr_Dt Then
                strSQL = strSQL & " and d.crdr=6"
            End If
            Return OpenDataTable(strSQL, "TempInterBRDetails")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterBrAccountDetails", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns one account's type code, status and balance columns for validation. Base type 1
    ''' reads the branch's closingbalance from branchglpl as clearbalance, with zeros in the
    ''' customer and clearing columns so both shapes match. Other base types join accountmaster and
    ''' customer, and pBranchCode has no part in that query.
    ''' </summary>
    Public Function GetAcDetailsForValidation(ByVal pBaseType As Integer, ByVal pAcno As Double, ByVal pBranchCode As Long, ByVal pWorkingDate As Date) As DataTable
        Try
            Dim strSql As String
            If pBaseType <> 1 Then
                strSql = "select at.alphacode,a.acno,a.name,a.customernumber,a.currencycode,a.status as acstatus,a.authorised as acautho,a.processover," & _
                        "c.status as custstat,c.authorised as custautho,am.clearbalance,am.pendingclg " & _
                        "from accounttype at,accounts a,accountmaster am,customer c where at.code=a.actype and a.acno=am.acno " & _
                        "and a.currencycode=at.currencycode and a.customernumber=c.code and a.acno=" & pAcno
            Else
                strSql = "select at.alphacode,a.acno,a.name,0 as customernumber,a.currencycode,a.status as acstatus,a.authorised as acautho,a.processover," & _
                        "0 as custstat,0 as custautho,g.closingbalance as clearbalance,0 as pendingclg " & _
                        "from accounttype at,accounts a,branchglpl g where at.code=a.actype and a.acno=g.acno " & _
                        "and a.currencycode=at.currencycode and g.branchcode=" & pBranchCode & " and a.acno=" & pAcno
            End If
            Return OpenDataTable(strSql, "AcValidList")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcDetailsForValidation", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows in scroll pScrollId of transaction branch pTrnBranchCode whose account type has
    ''' onlineacopenind 1, along with that type's third-party credit and debit transfer flags.
    ''' Sorting by crdr puts codes 1 and 3 before 4 and 6.
    ''' </summary>
    Public Function GetOnLineAcIndListInTrfBatch(ByVal pTrnBranchCode As Long, ByVal pScrollId As Long, ByVal pTDBatchNumber As Long) As DataTable
        Dim strSQL As String
        Try
            strSQL = "select d.acno,d.crdr,d.type,d.scrollid,d.tdbatchnumber,d.vouchertype,a.customernumber,b.ThirdPartyCrTrfAllow,b.ThirdPartyDrTrfAllow from dailytransactions d,accounts a,accounttype b where d.acno=a.acno and d.actype=a.actype and a.actype=b.code and a.currencycode=b.currencycode and d.actype=b.code" & _
                   " and " & GetIsNullForSQL() & "(b.onlineacopenind,0)=1 and d.scrollid=" & pScrollId & " and d.transactioncode=" & pTrnBranchCode & " order by d.crdr"
            Return OpenDataTable(strSQL, "OnLineAcList")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOnlineAcIndListInTrfBatch", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns unauthorised rows with voucher type 1039 in one scroll whose crdr is 3 or 6, whose
    ''' type is below 26 and where transactioncode equals branchcode. The plain "status = 0" test
    ''' drops rows whose status is null.
    ''' </summary>
    Public Function GetRsForPointerAcsForTransferBatch(ByVal iBranchCode As Double, ByVal iBatchID As Long) As DataTable
        Dim strQuery As String
        Try
            strQuery = dbHelper.GetSelectQuery("dailytransactions") & _
                    " where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & _
                    " and ((crdr = 6) or (crdr = 3)) and status = 0 and authorised = 0 and type < 26 and vouchertype = " & iConst1039Voucher & _
                    " and transactioncode=branchcode"
            Return OpenDataTable(strQuery, "PointerTrans")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForPointerAcsForTransferBatch", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Adds pAmount to the account's charges, counting null as 0, and stamps the charge date. For
    ''' example, a null charge plus 25 gives 25, and 100 plus 25 gives 125.
    ''' </summary>
    Public Function UpdateChargesDetailsInAcMst(ByVal pAcno As Double, ByVal pAmount As Decimal, ByVal pChgDate As Date) As Boolean
        Dim strQuery As String
        Try
            strQuery = "update accountmaster set charges=" & GetIsNullForSQL() & "(charges,0)+" & pAmount & _
                        ",LastChgApplDate='" & pChgDate.ToString(SQLDATEFORMAT, usCulture) & "' where acno=" & pAcno
            ExecuteQuery(strQuery, True)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateChargesDetailsInAcMst", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns, for each account with status not 9, the net of credits minus debits in
    ''' dailytransactions, keeping only positive nets and skipping accounts whose interestmaster
    ''' lastdtrec equals pTrnDate. The inner query groups by crdr so that each CASE wraps a single
    ''' crdr value, and the outer query adds those rows up. For example, crdr 1 of 1000, crdr 3 of
    ''' 200 and crdr 4 of 300 give cramt 900.
    ''' </summary>
    Public Function GetAmountRecdInNPAAccounts(ByVal pBranchCode As Long, ByVal pTrnDate As Object, Optional ByVal IsNPALive As Boolean = True) As DataTable
        Dim strSQL As String
        Try
            If DBType = 2 Then
                strSQL = "select a1.acno,a1.name,a1.basetype,a1.currencycode, nvl(sum(a1.creditamt),0)-nvl(sum(a1.debitamt),0) cramt " & _
                        " From " & _
                        " ( " & _
                        " select d.acno,a.name,a.basetype,a.currencycode," & _
                        " case when d.crdr=1 or d.crdr=3 then sum(d.amount) else 0 end creditamt," & _
                        " case when d.crdr=4 or d.crdr=6 then sum(d.amount) else 0 end debitamt" & _
                        " from dailytransactions d,accounts a,accountmaster am " & _
                        " where d.Acno = a.Acno And a.Acno = am.Acno And nvl(a.Status,0) <> 9 "
                ' With IsNPALive False the npacode filter is dropped and every account qualifies.
                ' pTrnDate affects only the interestmaster exclusion, not which transactions are
                ' summed.
                If IsNPALive Then strSQL = strSQL & " and am.npacode>0  "

                strSQL = strSQL & " and a.actype=d.actype " & _
                        " and nvl(d.status,0)=0 and d.authorised=1 and d.crdr in (1,3,4,6) " & _
                        " and am.acno not in(select acno from interestmaster where lastdtrec = '" & GetDateStringForSQL(pTrnDate) & "') " & _
                        " group by d.acno,a.name,a.basetype,a.currencycode,d.crdr " & _
                        " )a1 " & _
                        " group by a1.acno,a1.name,a1.basetype,a1.currencycode " & _
                        " Having (nvl(Sum(a1.creditamt), 0) - nvl(Sum(a1.debitamt), 0)) > 0 " & _
                        " order by a1.acno"
            Else
                ' The SQL Server text computes the same two-level net as the Oracle one, with
                ' IsNull and alias=expression syntax.
                strSQL = "select a1.acno,a1.name,a1.basetype,a1.currencycode,cramt=isnull(sum(a1.creditamt),0)-isnull(sum(a1.debitamt),0) " & _
                        " From " & _
                        " ( " & _
                        " select d.acno,a.name,a.basetype,a.currencycode," & _
                        " creditamt=case when d.crdr=1 or d.crdr=3 then sum(d.amount) else 0 end," & _
                        " debitamt=case when d.crdr=4 or d.crdr=6 then sum(d.amount) else 0 end " & _
                        " from dailytransactions d,accounts a,accountmaster am " & _
                        " where d.Acno = a.Acno And a.Acno = am.Acno And IsNull(a.Status,0) <> 9 "

                ' Same as the Oracle branch: the npacode>0 filter is added only while IsNPALive is
                ' True.
                If IsNPALive Then strSQL = strSQL & " and am.npacode>0  "

                strSQL = strSQL & " and a.actype=d.actype " & _
                        " and IsNull(d.status,0)=0 and d.authorised=1 and d.crdr in (1,3,4,6) " & _
                        " and am.acno not in(select acno from interestmaster where lastdtrec = '" & GetDateStringForSQL(pTrnDate) & "') " & _
                        " group by d.acno,a.name,a.basetype,a.currencycode,d.crdr " & _
                        " )a1 " & _
                        " group by a1.acno,a1.name,a1.basetype,a1.currencycode " & _
                        " Having (IsNull(Sum(a1.creditamt), 0) - IsNull(Sum(a1.debitamt), 0)) > 0 " & _
                        " order by a1.acno"
            End If
            Return OpenDataTable(strSQL, "NPARecdAmount")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAmountRecdInNPAAccounts", g_modName)
        End Try
    End Function

End Class
