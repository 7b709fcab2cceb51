' Reads and writes fixed-deposit transaction rows through helpers inherited from DataCommon,
' building each SQL string by joining the arguments into the text. The lookups fetch transactions
' by branch, date and auto, by account and deposit number, or by auto alone. InsertUpdateRecord
' stamps added rows with an auto number before passing the table to UpdateDataTable. Most list
' methods begin the same way: they read the branch through dBranchMaster, and when its
' UserDeptWiseAutho is 1 they look up the department of the user pSpr. They then either narrow the
' list to that department or return an empty table. The other methods read the monthly transaction
' table chosen for a date, link renewal rows, and list deposit numbers from InterestPaymentDetail.
Option Explicit On

Imports iCBSEnums.modEnums
Imports System.Data.OracleClient
Imports Functions.clsModule
Imports CBSData.basDesktop

''' <summary>
''' Data access for TRNFIXEDDEPOSIT. Every public method builds its SQL here and, on any
''' exception, rethrows the result of LANVOVEXError, tagged with the method name and gModuleName.
''' </summary>
Public Class dTrnFixedDeposit
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnFixedDeposit"
    ''' <summary>
    ''' TableName supplies the column list through dbHelper.GetFieldNames and names every DataTable
    ''' that OpenDataTable returns here. That includes queries that read other tables, such as the
    ''' DepositMaster and monthly transaction lookups.
    ''' </summary>
    Protected Const TableName As String = "TRNFIXEDDEPOSIT"

    ''' <summary>
    ''' sQuery is ByRef. If the caller passes a non-blank query, it runs as given and BranchCode,
    ''' TrnDate and auto_Renamed are not used. If it is blank, the query built here is written back,
    ''' so the caller can see the SQL that ran.
    ''' </summary>
    Public Function GetRecord(ByVal BranchCode As Integer, ByVal TrnDate As Date, ByVal auto_Renamed As Integer, Optional ByRef sQuery As String = "") As DataTable
        'to be used for opening fddetails when user is entering
        'account no, maybe single record
        Try
            If sQuery.Trim = "" Then
                ' The date goes through GetDateStringForSQL with False and is wrapped in single
                ' quotes, so it is compared as a date literal in the database's format.
                sQuery = "Select " & dbHelper.GetFieldNames(TableName) & _
                    " from TRNFIXEDDEPOSIT where branchcode = " & BranchCode & _
                    " and trndate = '" & GetDateStringForSQL(TrnDate, False) & "'" & _
                    " and auto = " & auto_Renamed
            End If
            GetRecord = OpenDataTable(sQuery, TableName, True)

        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The account number is a Double and is joined into the text directly. For example, 1001 and
    ''' deposit 3 give "where acno = 1001 and DepositNumber = 3" before the authorisation condition
    ''' is added.
    ''' </summary>
    Public Function GetRecordByAcNoDepNo(ByVal pdblAcNo As Double, ByVal pDepNo As Int16) As DataTable
        'to be used for opening fddetails when user is entering
        'account no, maybe single record
        Dim sQuery As String
        Try
            sQuery = ""

            sQuery = " Select " & dbHelper.GetFieldNames(TableName) & _
                " from TRNFIXEDDEPOSIT where acno = " & pdblAcNo & _
                " and DepositNumber = " & pDepNo

            ' In SQL a comparison with NULL is not true. So NULL in Authorised,
            ' ExtensionAuthorised or ConvAuthorised is read as 0, and such rows are kept by
            ' this condition.
            sQuery = sQuery & " and (" & GetIsNullForSQL() & "(authorised,0) not in(1,9) and " & GetIsNullForSQL() & "(ExtensionAuthorised,0) <> 1 and " & GetIsNullForSQL() & "(ConvAuthorised,0) <> 1) "
            ' Worked case for the condition above: a row with authorised 0 and ExtensionAuthorised
            ' 1 is dropped. A row with all three flags null is returned, as is a row with
            ' authorised 2 and the other two flags 0.
            GetRecordByAcNoDepNo = OpenDataTable(sQuery, TableName, True)

        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetRecordByAcNoDepNo", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Same ByRef sQuery rule as GetRecord. The built query filters on auto only, with no branch or
    ''' date, so it relies on auto alone to pick the row.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal auto_Renamed As Integer, Optional ByRef sQuery As String = "") As DataTable
        'to be used for opening fddetails when user is entering
        'account no, maybe single record
        Try
            If sQuery.Trim = "" Then
                sQuery = "Select " & dbHelper.GetFieldNames(TableName) & _
                " from TRNFIXEDDEPOSIT where  auto = " & auto_Renamed
            End If

            GetRecordByAuto = OpenDataTable(sQuery, TableName, True)

        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Only rows whose RowState is Added get a new Auto, with one GetNextAutoNo call per row: three
    ''' new rows take three numbers, and modified rows keep their key. The numbers are set before
    ''' UpdateDataTable so that the inserts carry them. Because the rows are changed in place, the
    ''' caller's table also shows the assigned Auto values. The Boolean returned is whatever
    ''' UpdateDataTable reports.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        'Insert update record to be used where record status is updated 
        'Reversal of the status is not to be taken care of here
        Dim row As DataRow
        Try
            For Each row In rs.Rows
                If row.RowState = DataRowState.Added Then
                    row("Auto") = GetNextAutoNo("TrnFixedDeposit")
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch excep As Exception
            Throw LANVOVEXError(excep, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists extension entries in the branch whose ExtensionAuthorised is null or 0 and whose
    ''' optionType is null or ExtensionOnly. The join on ExtensionOperator adds the entering user's
    ''' alphacode as Operator. pSpr is the code of the user asking for the list.
    ''' </summary>
    Public Function GetUnAuthorisedExtensionList(ByVal pBranchCode As Integer, Optional ByRef pSpr As Short = 0) As DataTable
        Dim sQuery As String = ""
        Dim dt As New DataTable
        Dim bmd As New dBranchMaster
        Dim iUserDeptCode As Integer
        Dim sUserDept As String = ""
        Try

            ' Rows(0) assumes the branch exists. With no branch row this throws, and the error
            ' is rethrown through LANVOVEXError.
            dt = bmd.GetRecord(pBranchCode, Nothing)
            ' A null UserDeptWiseAutho skips the department step, and only the value 1 turns it
            ' on. Any other value leaves sUserDept empty.
            If Not IsDBNull(dt.Rows(0).Item("UserDeptWiseAutho")) Then
                If dt.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    ' The SQL null function turns a missing department into 0. When pSpr is 0,
                    ' this looks up the users row with code 0.
                    iUserDeptCode = CInt(ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))
                    If iUserDeptCode > 0 Then
                        sUserDept = " and b.userdeptcode=" & iUserDeptCode & " "
                    Else
                        ' This empty table has no columns. It is what a caller gets when
                        ' department-wise authorisation is on and the user has department 0.
                        Return New DataTable
                    End If
                End If
            End If

            sQuery = " Select a.Auto,a.AcNo,a.DepositNumber,a.NewPeriodDays, " & _
            " a.NewPeriodMonths,a.ExtMaturityAmount,a.ExtMaturityDate, " & _
            " b.alphacode as Operator,a.ExtensionOperator " & _
            " from TRNFIXEDDEPOSIT a, users b " & _
            " where (a.ExtensionAuthorised is null or a.ExtensionAuthorised = 0)  " & _
            " and a.ExtensionOperator = b.code " & _
            " and a.branchcode = " & pBranchCode & _
            " and ( a.optionType is null " & _
            " or a.optiontype = " & eDepositOption.ExtensionOnly & ") "

            ' The department filter and the self-exclusion are added only for a nonzero pSpr. With
            ' pSpr 0, a department found for user 0 is built but never appended. Example: pSpr 7
            ' in department 4 adds " and b.userdeptcode=4" and " and a.ExtensionOperator <> 7".
            If pSpr <> 0 Then
                sQuery = sQuery & sUserDept
                sQuery = sQuery & " and a.ExtensionOperator <> " & pSpr
            End If


            GetUnAuthorisedExtensionList = OpenDataTable(sQuery, TableName, True)

        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetUnAuthorisedExtensionList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same preamble and columns as the extension list, but the optionType filter uses
    ''' DepDateChange and users is aliased u. For a nonzero pSpr only the department filter is
    ''' added, so that user's own entries stay in the list.
    ''' </summary>
    Public Function GetUnAuthorisedDepDtList(ByVal pBranchCode As Integer, Optional ByRef pSpr As Short = 0) As DataTable
        Dim sQuery As String = ""
        Dim dt As New DataTable
        Dim bmd As New dBranchMaster
        Dim iUserDeptCode As Integer
        Dim sUserDept As String = ""
        Try
            dt = bmd.GetRecord(pBranchCode, Nothing)
            If Not IsDBNull(dt.Rows(0).Item("UserDeptWiseAutho")) Then
                If dt.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    iUserDeptCode = CInt(ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))
                    If iUserDeptCode > 0 Then
                        sUserDept = " and u.userdeptcode=" & iUserDeptCode & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If

            sQuery = " Select a.Auto,a.AcNo,a.DepositNumber,a.NewPeriodDays, " & _
            " a.NewPeriodMonths,a.ExtMaturityAmount,a.ExtMaturityDate, " & _
            " u.alphacode as Operator,a.ExtensionOperator " & _
            " from TRNFIXEDDEPOSIT a, users u " & _
            " where (a.ExtensionAuthorised is null or a.ExtensionAuthorised = 0)  " & _
            " and a.ExtensionOperator = U.code" & _
            " and a.branchcode = " & pBranchCode & _
            " and ( a.optionType is null " & _
            " or a.optiontype = " & eDepositOption.DepDateChange & ") "

            If pSpr <> 0 Then
                sQuery = sQuery & sUserDept
            End If

            GetUnAuthorisedDepDtList = OpenDataTable(sQuery, TableName, True)

        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetUnAuthorisedDepDtList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the extension-style lists, this one tests authorised rather than ExtensionAuthorised
    ''' and joins users on Operator. It returns the maturity, TDS and interest-credit account
    ''' numbers for optionType null or AcNoChange.
    ''' </summary>
    Public Function GetUnAuthorisedAcNoChangeList(ByVal pBranchCode As Integer, Optional ByRef pSpr As Short = 0) As DataTable
        Dim sQuery As String = ""
        Dim dt As New DataTable
        Dim bmd As New dBranchMaster
        Dim iUserDeptCode As Integer
        Dim sUserDept As String = ""
        Try
            dt = bmd.GetRecord(pBranchCode, Nothing)
            If Not IsDBNull(dt.Rows(0).Item("UserDeptWiseAutho")) Then
                If dt.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    iUserDeptCode = CInt(ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))
                    If iUserDeptCode > 0 Then
                        sUserDept = " and u.userdeptcode=" & iUserDeptCode & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If
            sQuery = " Select a.Auto,a.AcNo,a.DepositNumber," & _
            " a.MaturityAcNo, a.TDSAcNo , a.CrIntAcNo," & _
            " u.alphacode as Operator from TRNFIXEDDEPOSIT a, users u" & _
            " where (a.authorised is null or a.authorised= 0) " & _
            " and a.Operator = u.code" & _
            " and a.branchcode = " & pBranchCode & _
            " and ( a.optionType is null " & _
            " or a.optiontype = " & eDepositOption.AcNoChange & ") "

            If pSpr <> 0 Then
                sQuery = sQuery & sUserDept
            End If

            GetUnAuthorisedAcNoChangeList = OpenDataTable(sQuery, TableName, True)

        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetUnAuthorisedAcNoChangeList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists conversion entries whose ConvAuthorised is null or 0, joined on ConvOperator. There is
    ''' no optionType filter here, so any option type with a pending conversion flag appears.
    ''' </summary>
    Public Function GetUnAuthorisedConvList(ByVal pBranchCode As Integer, Optional ByRef pSpr As Short = 0) As DataTable
        Dim sQuery As String = ""
        Dim dt As New DataTable
        Dim bmd As New dBranchMaster
        Dim iUserDeptCode As Integer
        Dim sUserDept As String = ""
        Try
            dt = bmd.GetRecord(pBranchCode, Nothing)
            If Not IsDBNull(dt.Rows(0).Item("UserDeptWiseAutho")) Then
                If dt.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    iUserDeptCode = CInt(ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))
                    If iUserDeptCode > 0 Then
                        sUserDept = " and u.userdeptcode=" & iUserDeptCode & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If

            sQuery = " Select a.Auto,a.AcNo,a.DepositNumber,a.NewPeriodDays, " & _
            " a.NewPeriodMonths,a.ConvMaturityAmount,a.ExtMaturityDate, " & _
            " a.ConvToAcNo,a.NoOfRenewal,a.TotalRenewal,a.IntPaymentAcNo, " & _
            " u.alphacode as Operator,a.Scheme,a.ConvOperator " & _
            " from TRNFIXEDDEPOSIT a, users u " & _
            " where (a.ConvAuthorised is null or a.ConvAuthorised= 0)  " & _
            " and a.ConvOperator = u.code " & _
            " and a.branchcode = " & pBranchCode

            ' Appended whatever pSpr is. When the branch flag is 1 and user code 0 has a
            ' department, a pSpr of 0 still narrows the list to that department.
            sQuery = sQuery & sUserDept

            GetUnAuthorisedConvList = OpenDataTable(sQuery, TableName, True)

        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetUnAuthorisedConvList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Pending entries with optiontype 1 are kept only when their trndate equals the workingdate of
    ''' their branch in branchmaster. The table is handed back through the ByRef rsTmp, and the
    ''' return value is GetStrings of it with "^" and "|". No department preamble runs in this
    ''' overload.
    ''' </summary>
    Public Function GetUnAuthorisedRenewalList(ByVal pBranchCode As Integer, Optional ByRef rsTmp As DataTable = Nothing) As String
        Try
            Dim sQuery As String = ""
            sQuery = " Select fd.Auto, fd.AcNo, fd.DepositNumber, a.name, fd.NewPeriodDays, fd.NewPeriodMonths, fd.renewalamount, u.alphacode as Operator " & _
            " from TRNFIXEDDEPOSIT fd, users u, accounts a, branchmaster b" & _
            " Where (fd.Authorised Is Null Or fd.Authorised = 0) and fd.optiontype = 1 " & _
            " and fd.Operator = u.code and fd.acno = a.acno " & _
            " and fd.branchcode = b.code and fd.trndate = b.workingdate" & _
            " and fd.branchcode = " & pBranchCode
            rsTmp = OpenDataTable(sQuery, TableName, True)
            ' The result is an empty string when no rows come back, and rsTmp still holds the
            ' empty table in that case.
            GetUnAuthorisedRenewalList = ""
            If rsTmp IsNot Nothing Then
                If rsTmp.Rows.Count > 0 Then
                    GetUnAuthorisedRenewalList = GetStrings(rsTmp, "^", "|")

                End If
            End If
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetUnAuthorisedRenewalList", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' The String second parameter is what makes overload resolution pick this DataTable-returning
    ''' version over the one above. It has the same branch and working-date query, plus the
    ''' department preamble.
    ''' </summary>
    Public Function GetUnAuthorisedRenewalList(ByVal pBranchCode As Integer, ByVal RetDatatable As String, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim sQuery As String = ""
        Dim dt As New DataTable
        Dim bmd As New dBranchMaster
        Dim iUserDeptCode As Integer
        Dim sUserDept As String = ""
        Try
            dt = bmd.GetRecord(pBranchCode, Nothing)
            If Not IsDBNull(dt.Rows(0).Item("UserDeptWiseAutho")) Then
                If dt.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    iUserDeptCode = CInt(ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))
                    If iUserDeptCode > 0 Then
                        sUserDept = " and u.userdeptcode=" & iUserDeptCode & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If
            sQuery = " Select fd.Auto, fd.AcNo, fd.DepositNumber, a.name, " & _
            " fd.NewPeriodDays, fd.NewPeriodMonths, fd.renewalamount, " & _
            " u.alphacode as Operator " & _
            " from TRNFIXEDDEPOSIT fd, users u, accounts a, branchmaster b " & _
            " Where (fd.Authorised Is Null Or fd.Authorised = 0) and fd.optiontype = 1 " & _
            " and fd.Operator = u.code and fd.acno = a.acno " & _
            " and fd.branchcode = b.code and fd.trndate = b.workingdate " & _
            " and fd.branchcode = " & pBranchCode
            ' Added whatever pSpr is, as in the conversion list. Here pSpr is ByVal Integer, so
            ' the caller's value is never written back.
            sQuery = sQuery & sUserDept
            GetUnAuthorisedRenewalList = OpenDataTable(sQuery, TableName, True)



        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetUnAuthorisedRenewalList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists pending entries with OptionType 2 and their conversion target and amount. The preamble
    ''' is the same, and the department filter is added whatever pSpr is.
    ''' </summary>
    Public Function GetUnAuthorisedRDReversal(ByVal pBranchCode As Integer, ByVal RetDatatable As String, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim sQuery As String = ""
        Dim dt As New DataTable
        Dim bmd As New dBranchMaster
        Dim iUserDeptCode As Integer
        Dim sUserDept As String = ""
        Try
            dt = bmd.GetRecord(pBranchCode, Nothing)
            If Not IsDBNull(dt.Rows(0).Item("UserDeptWiseAutho")) Then
                If dt.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    iUserDeptCode = CInt(ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))
                    If iUserDeptCode > 0 Then
                        sUserDept = " and u.userdeptcode=" & iUserDeptCode & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If
            sQuery = " Select a.Auto,a.AcNo,a.DepositNumber,a.trnDate , " & _
            " a.ConvToAcNo,a.ToDepositNo,a.TrnAmount, " & _
            " u.alphacode as Operator,a.Scheme " & _
            " from TRNFIXEDDEPOSIT a, users u " & _
            " where (a.Authorised is null or a.Authorised= 0)  " & _
            " and a.Operator = u.code " & _
            " and a.branchcode = " & pBranchCode & " and OptionType = 2"

            sQuery = sQuery & sUserDept

            GetUnAuthorisedRDReversal = OpenDataTable(sQuery, TableName, True)


        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetUnAuthorisedRDReversal", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' No user column is selected. The join on Operator keeps only entries whose operator exists in
    ''' users, and it gives the alias u that the department filter needs.
    ''' </summary>
    Public Function GetUnAuthorisedFDIntReversal(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim sQuery As String = ""
        Dim dt As New DataTable
        Dim bmd As New dBranchMaster
        Dim iUserDeptCode As Integer
        Dim sUserDept As String = ""
        Try
            dt = bmd.GetRecord(pBranchCode, Nothing)
            If Not IsDBNull(dt.Rows(0).Item("UserDeptWiseAutho")) Then
                If dt.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    iUserDeptCode = CInt(ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))
                    If iUserDeptCode > 0 Then
                        sUserDept = " and u.userdeptcode=" & iUserDeptCode & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If
            sQuery = " Select a.Auto,a.AcNo,A.DepositNumber, " & _
      " a.TrnAmount, a.ConvToAcNo,a.ToDepositNo, " & _
      " a.IntPaymentAcNo  from TRNFIXEDDEPOSIT a, users u " & _
      " where (a.Authorised is null or a.Authorised= 0)  " & _
      " and a.Operator = u.code " & _
      " and a.branchcode = " & pBranchCode & _
      " and OptionType = " & eFixedDepositOptionType.IntReversal

            sQuery = sQuery & sUserDept

            GetUnAuthorisedFDIntReversal = OpenDataTable(sQuery, TableName, True)


        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetUnAuthorisedFDIntReversal", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' GetMthlyTrnForDate chooses the monthly transaction table that the second query reads. The
    ''' first query joins the deposit's scheme to AccountType to read InterestPayableAccount.
    ''' </summary>
    Public Function GetIntPaidDetailsForAcNoDate(ByVal pAcno As Double, ByVal pDepositNo As Short, ByVal pTrnDate As Object) As String
        Dim sQuery As String
        Dim dt As DataTable
        Dim dblIntAcNo As Double
        Dim sMthlyTrnTable As String
        Try
            sMthlyTrnTable = GetMthlyTrnForDate(pTrnDate)
            sQuery = " Select InterestPayableAccount From AccountType a , DepositMaster b " & _
                "where a.Code = b.scheme and b.Acno = " & pAcno & " and b.DepositNumber = " & pDepositNo

            dt = OpenDataTable(sQuery, TableName, True)

            ' Setting the result to an empty string here does not end the method. The second query
            ' below still runs, and its outcome sets the final return value.
            If dt Is Nothing Then
                GetIntPaidDetailsForAcNoDate = ""
            ElseIf dt.Rows.Count = 0 Then
                GetIntPaidDetailsForAcNoDate = ""
            ElseIf IsDBNull(dt.Rows(0).Item(0)) Then
                GetIntPaidDetailsForAcNoDate = ""
            Else
                dblIntAcNo = dt.Rows(0).Item(0)
            End If
            ' Selects credit entries of Type 26 for this account, deposit and date. The date is
            ' quoted in the same format as GetRecord uses.
            sQuery = " Select AcNo,DepositNumber,TrnDate,Amount,Scrollid,Auto" & _
                " from " & sMthlyTrnTable & " where AcNo = " & pAcno & " and DepositNumber = " & pDepositNo & " and TrnDate = '" & GetDateStringForSQL(pTrnDate, False) & "'" & _
                " and Type = 26 and CrDr = " & TransactionNatureEnum.Credit
            dt = OpenDataTable(sQuery, TableName, True)
            ' An empty result gives an empty string. Otherwise the rows are joined by GetStrings
            ' with the same "^" and "|" separators as the renewal list.
            If dt Is Nothing Then
                Return ""
            Else
                If dt.Rows.Count = 0 Then
                    Return ""
                Else
                    GetIntPaidDetailsForAcNoDate = GetStrings(dt, "^", "|")
                End If
            End If

        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetIntPaidDetailsForAcNoDate", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the credit legs stored under one scroll id on the given date, from the monthly table
    ''' for that date. CDate means a pTrnDate that cannot be read as a date throws, and the error is
    ''' rethrown.
    ''' </summary>
    Public Function GetIntPaidDtlsForAcNoDt(ByVal pAmount As Decimal, ByVal pTrnDate As Object, ByVal pScrollId As Integer) As DataTable
        Dim sQuery As String
        Dim dt As DataTable
        Dim sTrnTable As String
        Try
            sQuery = ""
            sTrnTable = ""
            sTrnTable = GetMthlyTrnForDate(pTrnDate)
            sQuery = " Select AcNo,DepositNumber,TrnDate,Amount,CrDr,ScrollId from " & sTrnTable & " where TrnDate = '" & GetDateStringForSQL(CDate(pTrnDate), False) & "'" & _
                " and CrDr = " & TransactionNatureEnum.Credit & " and ScrollId = " & pScrollId

            dt = OpenDataTable(sQuery, TableName, True)
            GetIntPaidDtlsForAcNoDt = dt

        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetIntPaidDtlsForAcNoDt", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' This is the debit-side match to the method above for the same scroll and date. It also
    ''' requires Amount to equal pAmount, joined into the SQL as text, so a debit of a different
    ''' amount in that scroll is not returned.
    ''' </summary>
    Public Function GetFDIntCrToAcNo(ByVal pAmount As Decimal, ByVal pTrnDate As Object, ByVal pScrollId As Integer) As DataTable
        Dim sQuery As String
        Dim dt As DataTable
        Dim sTrnTable As String
        Try
            sQuery = ""
            sTrnTable = ""
            sTrnTable = GetMthlyTrnForDate(pTrnDate)
            sQuery = " Select AcNo,DepositNumber,TrnDate,Amount,CrDr from " & sTrnTable & " where TrnDate = '" & GetDateStringForSQL(CDate(pTrnDate), False) & "'" & _
            " and Amount =  " & pAmount & " and CrDr = " & TransactionNatureEnum.Debit & " and ScrollId = " & pScrollId

            dt = OpenDataTable(sQuery, TableName, True)
            GetFDIntCrToAcNo = dt

        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetFDIntCrToAcNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists pending rate changes, returning TrnAmount under the name MaturityAmount. When pSpr is
    ''' nonzero, the department filter is added and rows whose Operator is pSpr are excluded.
    ''' </summary>
    Public Function GetUnAuthorisedFDRateChange(ByVal pBranchCode As Integer, Optional ByRef pSpr As Short = 0) As DataTable
        Dim sQuery As String = ""
        Dim dt As New DataTable
        Dim bmd As New dBranchMaster
        Dim iUserDeptCode As Integer
        Dim sUserDept As String = ""
        Try
            dt = bmd.GetRecord(pBranchCode, Nothing)
            If Not IsDBNull(dt.Rows(0).Item("UserDeptWiseAutho")) Then
                If dt.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    iUserDeptCode = CInt(ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))
                    If iUserDeptCode > 0 Then
                        sUserDept = " and u.userdeptcode=" & iUserDeptCode & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If

            sQuery = " Select a.Auto,a.AcNo,a.DepositNumber,a.ratepattern," & _
        " a.InterestRate,TrnAmount as MaturityAmount, " & _
        " u.alphacode as Operator,a.Scheme " & _
        " from TrnFixedDeposit a, users u" & _
        " where (a.Authorised is null or a.Authorised= 0) " & _
        " and a.Operator = u.code" & _
        " and a.branchcode = " & pBranchCode & _
        " and a.optiontype = " & eFixedDepositOptionType.RateChange

            If pSpr <> 0 Then
                sQuery = sQuery & sUserDept
                sQuery = sQuery & " and a.Operator <> " & pSpr
            End If

            GetUnAuthorisedFDRateChange = OpenDataTable(sQuery, TableName, True)


        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetUnAuthorisedFDRateChange", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Links renewal rows for pAcno and RenewAcno to the new deposit number and daily auto. It
    ''' matches only rows that are still unlinked: DailyAuto and RenewDepNo null or 0, NewAcGenerate
    ''' 0 and authorised exactly 0. Since the update sets NewAcGenerate to 1, a second identical
    ''' call finds no matching rows. The Int32 returned is whatever ExecuteQuery gives back.
    ''' </summary>
    Public Function UpdateDailyAutoDet(ByVal pAcno As Double, ByVal RenewAcno As Double, ByVal pDepno As Integer, ByVal pDailyAuto As Integer, Optional ByVal pReceiptNo As String = "") As Int32
        Dim sQuery As String
        Try
            sQuery = ""
            sQuery = "update trnfixeddeposit set RenewDepNo =" & pDepno & ",NewAcGenerate = 1 ,DailyAuto= " & pDailyAuto
            ' String.Concat with an empty string turns Nothing into an empty string, so a missing
            ' receipt leaves NewReceiptNumber unchanged. Quotes are doubled, so O'Brien is written
            ' as 'O''Brien'.
            If String.Concat(pReceiptNo, "").Trim <> "" Then
                sQuery = sQuery & ",NewReceiptNumber='" & pReceiptNo.Replace("'", "''") & "' "
            End If

            ' authorised is compared as "=0" with no null function, so a row whose authorised is
            ' null is not updated, unlike the other two columns.
            sQuery = sQuery & " where Acno= " & pAcno & " and RenewAcno = " & RenewAcno & " and " & _
            GetIsNullForSQL() & "(Dailyauto ,0)=0 and NewAcGenerate = 0 and authorised =0 and " & GetIsNullForSQL() & "(RenewDepno,0)=0 "

            UpdateDailyAutoDet = ExecuteQuery(sQuery, True, 180)

        Catch excep As Exception
            Throw LANVOVEXError(excep, "UpdateDailyAutoDet", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns each deposit number of the account once, in ascending order, where an
    ''' InterestPaymentDetail row with Status 1 and IntMat 0 joins a DepositMaster row whose Status
    ''' is not 9. The table is named "Temp" rather than TableName.
    ''' </summary>
    Public Function GetAllDepositNosForIntPayDetailsUpdate(ByVal AcNo As Long) As DataTable
        '.....This Function returns DEPOSITNUMBERS whose IntPayDetails to be updated  ............

        GetAllDepositNosForIntPayDetailsUpdate = Nothing
        Try

            Dim sQuery As String = " SELECT DISTINCT i.DepositNumber FROM InterestPaymentDetail i,DepositMaster d " & _
                            " WHERE i.AcNo=d.AcNo AND i.DepositNumber = d.DepositNumber  " & _
                            " AND d.AcNo=" & AcNo & " AND IntMat= 0 AND i.Status = 1 AND d.Status <> 9 " & _
                            " ORDER BY i.DepositNumber "

            GetAllDepositNosForIntPayDetailsUpdate = OpenDataTable(sQuery, "Temp", True)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllDepositNosForIntPayDetailsUpdate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists pending renewal requests with the entering user's alphacode as Opr beside the raw
    ''' Operator code. When pSpr is nonzero, rows from that department are kept and rows entered by
    ''' pSpr are excluded, as in the extension list.
    ''' </summary>
    Public Function GetUnAuthorisedFDRenewalRequest(ByVal pBranchCode As Integer, Optional ByRef pSpr As Short = 0) As DataTable
        Dim sQuery As String = ""
        Dim dt As New DataTable
        Dim bmd As New dBranchMaster
        Dim iUserDeptCode As Integer
        Dim sUserDept As String = ""
        Try

            dt = bmd.GetRecord(pBranchCode, Nothing)
            If Not IsDBNull(dt.Rows(0).Item("UserDeptWiseAutho")) Then
                If dt.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    iUserDeptCode = CInt(ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))
                    If iUserDeptCode > 0 Then
                        sUserDept = " and b.userdeptcode=" & iUserDeptCode & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If

            sQuery = " Select a.Auto,a.AcNo,a.DepositNumber,a.NewPeriodDays, " & _
            " a.NewPeriodMonths, " & _
            " b.alphacode as Opr,a.Operator " & _
            " from TRNFIXEDDEPOSIT a, users b " & _
            " where (a.Authorised is null or a.Authorised = 0)  " & _
            " and a.Operator = b.code " & _
            " and a.branchcode = " & pBranchCode & _
            " and a.optiontype = " & eFixedDepositOptionType.RenewalRequest

            If pSpr <> 0 Then
                sQuery = sQuery & sUserDept
                sQuery = sQuery & " and a.Operator <> " & pSpr
            End If

            GetUnAuthorisedFDRenewalRequest = OpenDataTable(sQuery, TableName, True)

        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetUnAuthorisedFDRenewalRequest", gModuleName, True)
        End Try
    End Function

End Class
