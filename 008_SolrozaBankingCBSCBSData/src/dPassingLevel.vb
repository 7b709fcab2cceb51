' Looks up passing-level limits and their localized level names, and records transaction
' approvals. The list and description queries take names from LevelDesc in the thread's UI culture
' and fall back to the EN-US row; the limit lookups return one Decimal each through ExecuteScalar,
' giving 0 when nothing usable comes back. IsTrnApproved and IsTrnApprovedFORGLPL return a pending
' daily transaction together with any approval status already stored in TrnApproval or
' TrnApprovalFORGLPL. InsertIntoApproval and InsertIntoApprovalFORGLPL write those same rows,
' keyed by branch, date and daily auto. Errors are rethrown through LANVOVEXError with the method
' name and gModuleName.
Imports System.Threading

Public Class dPassingLevel
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPassingLevel"
    Protected Const TableName As String = "PassingLevel_Net"

#Region "Public Functions"
    ''' <summary>
    ''' Returns the PassingLevel_Net row for one level code and branch grade. The currency is
    ''' matched case-insensitively: both sides are uppercased, so "abc" finds a stored "ABC".
    ''' </summary>
    Public Function GetRecord(ByVal LevelCode As Int16, ByVal BranchGrade As Int16, ByVal CurrencyCode As String) As DataTable
        Dim SqlQuery As String
        Try
            SqlQuery = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE Code = {1} AND BranchGrade = {2} AND UPPER(CurrencyCode)='{3}'"
            ' Single quotes in the currency are doubled so the literal stays intact; for example
            ' "o'k" becomes 'O''K'.
            SqlQuery = String.Format(SqlQuery, TableName, LevelCode, BranchGrade, CurrencyCode.ToUpper().Replace("'", "''"))
            Return OpenDataTable(SqlQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Persists the added or changed rows of a table the caller obtained from this class; the
    ''' Boolean is whatever UpdateDataTable returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists every level code with its name in the current UI language. A code that has no
    ''' translation in that language falls back to its EN-US name.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim strUICulture As String
        Dim strSql As String
        Try
            strUICulture = String.Empty
            ' For a culture such as "fr-FR" this yields "FR-FR" after the uppercase below. The
            ' invariant culture has an empty name, so it falls back to "en-US".
            strUICulture = Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim()
            If String.IsNullOrEmpty(strUICulture) Then
                strUICulture = "en-US"
            End If
            strUICulture = strUICulture.ToUpper().Trim()

            ' The EN-US rows (a) drive the list, and b is the same code in the UI language. The
            ' null check picks b's name when it exists and a's otherwise. A code with no EN-US row
            ' never appears.
            strSql = " SELECT a.Code," & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr " & _
                        " FROM LevelDesc a LEFT OUTER JOIN LevelDesc b ON a.Code=b.Code AND UPPER(b.LangID)='" & strUICulture & "'" & _
                        " WHERE UPPER(a.LangID)='EN-US' ORDER BY a.Code "

            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' The CodeList option returns the distinct codes across all languages, which can include codes
    ''' missing from the parameterless list. Any other option delegates to the parameterless
    ''' overload.
    ''' </summary>
    Public Function GetList(ByVal intListOpt As Enums.EnumClass.myListOptions) As DataTable
        GetList = Nothing

        Try
            If intListOpt = Enums.EnumClass.myListOptions.CodeList Then
                Dim strSQL As String = "SELECT  DISTINCT Code FROM LevelDesc ORDER BY Code"
                GetList = OpenDataTable(strSQL, TableName, True)
            Else
                GetList = GetList()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the passing levels defined for one branch grade and currency, each with its
    ''' LevelDesc name. The inner join drops levels that have no description. The join has no
    ''' language filter, so a level described in several languages comes back once per language.
    ''' </summary>
    Public Function GetList(ByVal BranchGrade As Int16, ByVal CurrencyCode As String) As DataTable
        Try
            Dim SQL As String = String.Format("SELECT a.*,b.Descr FROM PassingLevel_Net a INNER JOIN LevelDesc b ON a.Code=b.Code AND a.BranchGrade={0} AND UPPER(a.CurrencyCode)='{1}' ORDER BY a.Code", BranchGrade, CurrencyCode.ToUpper().Replace("'", "''"))
            Return OpenDataTable(SQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the localized name of one level code, using the same fallback as GetList. When
    ''' ExecuteScalar returns Nothing, for example when no EN-US row exists, the result stays
    ''' String.Empty.
    ''' </summary>
    Public Function GetDescription(ByVal Code As Integer) As String
        GetDescription = String.Empty
        Try
            Dim strUICulture As String
            Dim strSql As String
            Dim objDescr As Object

            strUICulture = String.Empty

            strUICulture = Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim()
            If String.IsNullOrEmpty(strUICulture) Then
                strUICulture = "en-US"
            End If
            strUICulture = strUICulture.ToUpper().Trim()

            strSql = " SELECT " & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr " & _
                        " FROM LevelDesc a LEFT OUTER JOIN LevelDesc b ON a.Code=b.Code AND UPPER(b.LangID)='" & strUICulture & "'" & _
                        "  WHERE UPPER(a.LangID)='EN-US' AND a.Code = " & Code

            objDescr = ExecuteScalar(strSql, True)
            If Not objDescr Is Nothing Then
                GetDescription = CStr(objDescr)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDescriptiong", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns every level from the language subquery, with that level's PassingLevel_Net columns
    ''' for the given grade and currency. The right outer join, with the grade and currency tests in
    ''' its On clause rather than a Where, keeps levels that have no limits defined; their columns
    ''' come back null.
    ''' </summary>
    Public Function GetAllLevels(ByVal BranchGrade As Int16, ByVal CurrencyCode As String) As DataTable
        Try
            Dim strUICulture As String
            Dim SQL As String
            strUICulture = String.Empty
            strUICulture = Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim()
            If String.IsNullOrEmpty(strUICulture) Then
                strUICulture = "en-US"
            End If
            strUICulture = strUICulture.ToUpper().Trim()

            SQL = "SELECT LevelDesc.Code As LevelCode,LevelDesc.Descr AS Name," _
                  & dbHelper.GetFieldNames(TableName, "a") _
                  & " FROM PassingLevel_Net a RIGHT OUTER JOIN " & GetSubQueryForLang("LevelDesc", strUICulture) _
                  & "  ON a.Code=LevelDesc.Code AND a.BranchGrade={0} AND UPPER(a.CurrencyCode)='{1}' ORDER BY LevelDesc.Code"

            ' String.Format runs over the whole assembled string, so the field list and the
            ' subquery text must contain no braces, or they would be read as placeholders.
            SQL = String.Format(SQL, BranchGrade, CurrencyCode.ToUpper().Replace("'", "''"))

            Return OpenDataTable(SQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllLevels", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns one limit column of the user's passing level at the given branch grade. The level
    ''' row is found through the user's currency code and passing level. A null column becomes 0 in
    ''' SQL, and no matching row leaves the function's default of 0.
    ''' </summary>
    Public Function GetUserslevelLimit(ByVal intUserCode As Integer, ByVal shtBranchGrade As Short, ByVal Transtype As Enums.EnumClass.TransLevelLimitList) As Decimal
        Dim objLimit As New Object
        Dim strSql, strTranstype As String
        Try

            ' Each enum member maps to the PassingLevel_Net column of the same name; for example
            ' DebitCash reads p.DebitCash.
            Select Case Transtype
                Case Enums.EnumClass.TransLevelLimitList.CreditCash
                    strTranstype = "CreditCash"
                Case Enums.EnumClass.TransLevelLimitList.CreditClearing
                    strTranstype = "CreditClearing"
                Case Enums.EnumClass.TransLevelLimitList.CreditTransfer
                    strTranstype = "CreditTransfer"
                Case Enums.EnumClass.TransLevelLimitList.DebitCash
                    strTranstype = "DebitCash"
                Case Enums.EnumClass.TransLevelLimitList.DebitClearing
                    strTranstype = "DebitClearing"
                Case Enums.EnumClass.TransLevelLimitList.DebitTransfer
                    strTranstype = "DebitTransfer"
                Case Enums.EnumClass.TransLevelLimitList.AgainstClearing
                    strTranstype = "AgainstClearing"
                Case Enums.EnumClass.TransLevelLimitList.OverDrawn
                    strTranstype = "OverDrawn"
            End Select
            strSql = "select " & GetIsNullForSQL() & "(p." & strTranstype & ",0) from users u inner join passinglevel_net p on  u.currencycode=p.currencycode and u.passinglevel=p.code and  u.code= " & intUserCode & " and p.branchgrade= " & shtBranchGrade & ""
            objLimit = ExecuteScalar(strSql, True)
            If Not IsNothing(objLimit) Then
                GetUserslevelLimit = CDec(objLimit)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUserslevelLimit", gModuleName, True)
        Finally
            objLimit = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the cash threshold of a cashier's passing level for one currency. The branch code is
    ''' turned into a branch grade through BranchMaster, and that grade selects the PassingLevel_Net
    ''' row. Credit reads CreditCashThreshold, and any other nature reads DebitCashThreshold.
    ''' </summary>
    Public Function GetThresholdLimit(ByVal intUserCode As Integer, ByVal pCurrencyCode As String, ByVal intBranchCode As Integer, ByVal pTransType As Enums.EnumClass.TransactionNatureEnum) As Decimal

        Dim objThreshold As New Object
        Dim strSql, strTranstype As String
        Try

            If pTransType = Enums.EnumClass.TransactionNatureEnum.Credit Then
                strTranstype = "CreditCashThreshold"
            Else
                strTranstype = "DebitCashThreshold"
            End If

            strSql = "select p." & strTranstype & " from users u, CashierAccounts ca, passinglevel_net p, branchmaster b " & _
                     " where u.code=ca.cashierid and ca.currencycode=p.currencycode and u.passinglevel=p.code and " & _
                     " ca.cashierid= " & intUserCode & " and UPPER(ca.currencycode)='" & (pCurrencyCode & "").Trim().ToUpper().Replace("'", "''") & "' " & _
                     " and p.branchgrade=b.branchgrade and b.code= " & intBranchCode
            objThreshold = ExecuteScalar(strSql, True)
            ' No row and a null column are both reported as 0.
            If IsNothing(objThreshold) OrElse IsDBNull(objThreshold) Then
                GetThresholdLimit = 0
            Else
                GetThresholdLimit = CDec(objThreshold)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetThresholdLimit", gModuleName, True)
        Finally
            objThreshold = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the matching daily transaction only while it is still pending (Status 0, Authorised
    ''' 0), plus the branch limit it is compared against and its existing approval status. When
    ''' branchcode minus transactioncode is 0, crdr 1 to 6 selects a same-branch column; otherwise
    ''' it selects the ib column. For example, branch 12 with transaction code 12 and crdr 4 reads
    ''' t.DebitCash, and transaction code 15 would read t.ibDebitCash. A crdr outside 1 to 6 gives a
    ''' null compareamount.
    ''' </summary>
    Public Function IsTrnApproved(ByVal intDailyAuto As Integer, ByVal intBranchcode As Integer, ByVal dtTrnDate As Date, ByVal intSprId As Integer) As DataTable
        Dim SqlQuery As String
        Try
            ' A missing BankShortName setting is read as an empty string. Only for "PB" is the
            ' supervisor intSprId's passing level joined, at the branch's grade, to add
            ' ApprovalLimit as compareamount2; in the other branch intSprId is not used.
            If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "") = "PB" Then
                SqlQuery = " select d.branchcode, d.transactioncode, d.trndate, d.auto, d.Acno, d.currencycode, d.amount,d.currencyamount, d.crdr,d.operator,d.entrynode,d.currencyrate,d.vouchertype,d.vouchertakenfrom, case d.branchcode - d.TransactionCode " & _
                     "when 0 then " & _
                     "case crdr" & _
                     " when 1 then t.CreditCash" & _
                     " when 2 then t.CreditClearing" & _
                     " when 3 then t.CreditTransfer" & _
                     " when 4 then t.DebitCash " & _
                     " when 5 then t.DebitClearing" & _
                     " when 6 then t.DebitTransfer" & _
                     " end" & _
                     " else" & _
                     " case d.crdr " & _
                     " when 1 then t.ibCreditCash" & _
                     " when 2 then t.ibCreditClearing" & _
                     " when 3 then t.ibCreditTransfer" & _
                     " when 4 then t.ibDebitCash" & _
                     " when 5 then t.ibDebitClearing" & _
                     " when 6 then t.ibDebitTransfer" & _
                     " end" & _
                     " end as compareamount,t2.ApprovalLimit as compareamount2," & GetIsNullForSQL() & "(a.status,0) as ApprovedStatus," & GetIsNullForSQL() & "(a.approvedopr,0) approvedopr " & _
                     " from Dailytransactions d" & _
                     " inner join branchtrnlimit t on d.CurrencyCode = t.currencycode and d.BranchCode=t.branchcode " & _
                     " inner join PassingLevel_Net t2 on d.CurrencyCode = t2.currencycode " & _
                     " inner join Users u on t2.code = u.passinglevel " & _
                     " inner join BranchMaster b on d.BranchCode=b.Code  " & _
                     " left outer join TrnApproval a on d.BranchCode=a.branchcode and d.trndate = a.trndate and d.auto = a.dailyauto  " & _
                     " left outer join cashiertransactions c on c.auto =d.cashierauto and c.trndate =d.trndate and c.branchcode =d.branchcode " & _
                     " where d.Status = 0 and d.Authorised = 0 and d.TYPE < 26 and " & _
                     " d.Auto =  " & intDailyAuto & " and d.BranchCode =" & intBranchcode & " and d.TrnDate ='" & GetDateStringForSQL(dtTrnDate, False) & "'" & _
                     " and d.BranchCode = " & intBranchcode & " and d.TrnDate ='" & GetDateStringForSQL(dtTrnDate, False) & "'" & _
                     " and d.vouchertype <>1041 and " & GetIsNullForSQL() & "(c.OPTIONID,0) " & _
                     " not in(5,8,13,14,15 ) " & _
                     " and b.branchGrade=t2.BranchGrade and u.Code=" & intSprId


            Else
                SqlQuery = " select d.branchcode, d.transactioncode, d.trndate, d.auto, d.Acno, d.currencycode, d.amount,d.currencyamount, d.crdr,d.operator,d.entrynode,d.currencyrate,d.vouchertype,d.vouchertakenfrom, case d.branchcode - d.TransactionCode " & _
                    "when 0 then " & _
                    "case crdr" & _
                    " when 1 then t.CreditCash" & _
                    " when 2 then t.CreditClearing" & _
                    " when 3 then t.CreditTransfer" & _
                    " when 4 then t.DebitCash " & _
                    " when 5 then t.DebitClearing" & _
                    " when 6 then t.DebitTransfer" & _
                    " end" & _
                    " else" & _
                    " case d.crdr " & _
                    " when 1 then t.ibCreditCash" & _
                    " when 2 then t.ibCreditClearing" & _
                    " when 3 then t.ibCreditTransfer" & _
                    " when 4 then t.ibDebitCash" & _
                    " when 5 then t.ibDebitClearing" & _
                    " when 6 then t.ibDebitTransfer" & _
                    " end" & _
                    " end as compareamount," & GetIsNullForSQL() & "(a.status,0) as ApprovedStatus," & GetIsNullForSQL() & "(a.approvedopr,0) approvedopr " & _
                    " from Dailytransactions d" & _
                    " inner join branchtrnlimit t on d.CurrencyCode = t.currencycode and d.BranchCode=t.branchcode " & _
                    " left outer join TrnApproval a on d.BranchCode=a.branchcode and d.trndate = a.trndate and d.auto = a.dailyauto  " & _
                    " left outer join cashiertransactions c on c.auto =d.cashierauto and c.trndate =d.trndate and c.branchcode =d.branchcode " & _
                    " where d.Status = 0 and d.Authorised = 0 and d.TYPE < 26 and " & _
                    " d.Auto =  " & intDailyAuto & " and d.BranchCode =" & intBranchcode & " and d.TrnDate ='" & GetDateStringForSQL(dtTrnDate, False) & "'" & _
                    " and d.BranchCode = " & intBranchcode & " and d.TrnDate ='" & GetDateStringForSQL(dtTrnDate, False) & "'" & _
                    " and d.vouchertype <>1041 and " & GetIsNullForSQL() & "(c.OPTIONID,0) " & _
                    " not in(5,8,13,14,15 ) "
            End If
            ' The result has no fixed table name because it spans several joined tables.
            Return OpenDataTable(SqlQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsTrnApproved", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Writes the approval row that IsTrnApproved later joins on branch code, transaction date and
    ''' daily auto. ExecuteScalar only runs the insert; its return value is discarded.
    ''' </summary>
    Public Sub InsertIntoApproval(ByVal lngdailyauto As Long, ByVal intbranchcode As Integer, ByVal dtTrnDate As Date, ByVal lngScrollId As Long, ByVal lngTDBatchNumber As Long, ByVal decTrnAmount As Decimal, ByVal strCurrencyCode As String, ByVal intApprovedOpr As Integer, ByVal intApprovedNode As Integer, ByVal bytStatus As Byte)
        Dim strSql As String
        Try
            strSql = " insert into trnapproval (DailyAuto,Branchcode,TrnDate,ScrollId,TDBatchNumber,TrnAmount,CurrencyCode,ApprovedOpr,ApprovedNode,Status) values (" & lngdailyauto & "," & intbranchcode & ",'" & GetDateStringForSQL(dtTrnDate, False) & "'," & lngScrollId & "," & lngTDBatchNumber & "," & decTrnAmount & ",'" & (strCurrencyCode & "").Replace("'", "''") & "'," & intApprovedOpr & "," & intApprovedNode & "," & bytStatus & ")"
            ExecuteScalar(strSql, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertIntoApproval", gModuleName, True)
        End Try
    End Sub
    ''' <summary>
    ''' Same pending-transaction lookup as IsTrnApproved, but it reads its status from
    ''' TrnApprovalFORGLPL and carries no limit amounts.
    ''' </summary>
    Public Function IsTrnApprovedFORGLPL(ByVal intDailyAuto As Integer, ByVal intBranchcode As Integer, ByVal dtTrnDate As Date) As DataTable
        Dim SqlQuery As String
        Try

            SqlQuery = " select d.branchcode, d.transactioncode, d.trndate, d.auto, d.Acno, d.currencycode, d.amount,d.currencyamount, d.crdr,d.operator,d.entrynode,d.currencyrate,d.vouchertype,d.vouchertakenfrom," & _
                       GetIsNullForSQL() & "(a.status,0) as ApprovedStatus " & _
                       " from Dailytransactions d " & _
                       " left outer join TrnApprovalFORGLPL a on d.BranchCode=a.branchcode and d.trndate = a.trndate and d.auto = a.dailyauto   " & _
                       " where d.Status = 0 And d.Authorised = 0 And d.TYPE < 26 And d.Auto = " & intDailyAuto & " and d.BranchCode = " & intBranchcode & " and d.TrnDate ='" & GetDateStringForSQL(dtTrnDate, False) & "'"

            Return OpenDataTable(SqlQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsTrnApproved", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Counterpart of InsertIntoApproval for TrnApprovalFORGLPL, the table IsTrnApprovedFORGLPL
    ''' reads.
    ''' </summary>
    Public Sub InsertIntoApprovalFORGLPL(ByVal lngdailyauto As Long, ByVal intbranchcode As Integer, ByVal dtTrnDate As Date, ByVal lngScrollId As Long,
                                         ByVal lngTDBatchNumber As Long, ByVal decTrnAmount As Decimal, ByVal strCurrencyCode As String,
                                         ByVal intApprovedOpr As Integer, ByVal intApprovedNode As Integer, ByVal bytStatus As Byte)
        Dim strSql As String
        Try
            strSql = " insert into TrnApprovalFORGLPL(DailyAuto,Branchcode,TrnDate,ScrollId,TDBatchNumber,TrnAmount,CurrencyCode,ApprovedOpr,ApprovedNode,Status) values (" &
                        lngdailyauto & "," & intbranchcode & ",'" & GetDateStringForSQL(dtTrnDate, False) & "'," & lngScrollId & "," & lngTDBatchNumber & "," &
                            decTrnAmount & ",'" & (strCurrencyCode & "").Replace("'", "''") & "'," & intApprovedOpr & "," & intApprovedNode & "," & bytStatus & ")"
            ExecuteScalar(strSql, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertIntoApproval", gModuleName, True)
        End Try
    End Sub
    ''' <summary>
    ''' Records the approval of a salary file. The approval time comes from the database server
    ''' clock, not the client.
    ''' </summary>
    Public Sub InsertIntoStaffSalaryApproval(ByVal sFileName As String, ByVal pApprovalOpr As Integer, ByVal pApprovalNode As Integer, ByVal shStatus As Short)
        Dim strSql As String
        Try
            ' Oracle takes sysdate and the other databases take getdate(). The N prefix marks the
            ' file name as a Unicode literal on both.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = " insert into StaffsalaryApproval (SalaryFileName,ApprovedOpr,ApprovedNode,ApprovedDateTime,Status) " & _
                                                           " values (N'" & (sFileName & "").Replace("'", "''") & "'," & pApprovalOpr & "," & pApprovalNode & ",sysdate," & shStatus & ")"
            Else
                strSql = " insert into StaffsalaryApproval (SalaryFileName,ApprovedOpr,ApprovedNode,ApprovedDateTime,Status) " & _
                                                           " values (N'" & (sFileName & "").Replace("'", "''") & "'," & pApprovalOpr & "," & pApprovalNode & ",getdate()," & shStatus & ")"
            End If

            ExecuteScalar(strSql, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertIntoApproval", gModuleName, True)
        End Try
    End Sub
#End Region

End Class
