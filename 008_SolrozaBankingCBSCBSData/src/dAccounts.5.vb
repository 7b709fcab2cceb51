' Builds account-list queries over the accounts, account type, balance and branch tables for
' either SQL Server or Oracle. They run through the inherited OpenDataTable or ExecuteQuery and
' return DataTables or a flag. Each method assembles its SQL as text and picks syntax by DBType:
' ISNULL or NVL, alias style, and UPPER-based currency matching where the Oracle text uses it.
' Optional filters and an ORDER BY are appended before execution. Any failure is wrapped by
' LANVOVEXError with the method name and gModuleName and rethrown, so callers see one error shape.
' The methods share only the inherited DBType, TableName and data helpers, and keep nothing
' between calls.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient
Imports System.Text

Partial Public Class dAccounts
    Inherits DataCommon

    ' Table Name

    Public Function GetAcAlpha_Name_Currency(ByVal pAcno As Double, ByRef poutAcAlpha As String, ByRef poutName As String, ByRef poutCurrency As String) As Boolean
        ' Looks up one account by number and fills the three ByRef outputs from the first row of
        ' its join with the account type. Returns True when a row is found; otherwise returns
        ' False and leaves the outputs untouched.
        Dim rsTemp As New DataTable
        Dim sSQL As String

        Try
            If DBType = DataBaseTypeEnum.SQLServer Then
                ' The SQL Server text compares currency codes directly, while the other branch
                ' wraps both sides in UPPER so codes differing only in case still pair up.
                sSQL = "select at.alphacode,a.name,a.currencycode from accounts a inner join accounttype at on a.Actype =at.Code and a.CurrencyCode =at.CurrencyCode where a.acno=" & pAcno
            Else
                sSQL = "select at.alphacode,a.name,a.currencycode from accounts a,accounttype at where a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode) and a.acno=" & pAcno
            End If

            rsTemp = OpenDataTable(sSQL, TableName, True)

            ' Only the first row is read; any further rows for the same number are ignored.
            If rsTemp.Rows.Count <> 0 Then
                poutAcAlpha = rsTemp.Rows(0)("AlphaCode").ToString
                poutName = rsTemp.Rows(0)("Name").ToString
                poutCurrency = rsTemp.Rows(0)("CurrencyCode").ToString
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError with the method and module name.
            Throw LANVOVEXError(ex, "GetAcAlpha_Name_Currency", gModuleName, True)
        Finally
            ' Finally runs after either Return and after a throw, so the table is cleared and
            ' released in every case; the outputs already hold copied strings.
            If rsTemp IsNot Nothing Then
                rsTemp.Rows.Clear()
                rsTemp.Clear()
                rsTemp.Dispose()
                rsTemp = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns accounts that have a GLPL row, ordered by currency and then number. A pAcType of 1
    ''' or 2 narrows to that type, and any other value leaves the type open. A pAcNature of 0, the
    ''' default, adds no nature filter; a positive value is compared as its integer, so nature 3
    ''' adds "and g.accountnature=3".
    ''' </summary>
    Public Function GetBankAccountsList(ByVal pAcType As Short, Optional ByRef pAcNature As GLPLAccountNatureEnum = 0) As DataTable
        Dim rsTemp As DataTable
        Dim sSQL As String
        Dim sWhereSQL As String = ""

        Try
            sSQL = "select a.acno,a.name,a.currencycode from accounts a,glpl g where a.acno=g.acno "
            If pAcType = 1 Then
                sWhereSQL = " and a.actype=1"
            ElseIf pAcType = 2 Then
                sWhereSQL = " and a.actype=2"
            End If
            If pAcNature > 0 Then
                sWhereSQL &= " and g.accountnature=" & CInt(pAcNature)
            End If

            ' The filter text starts with " and", so it appends straight after the fixed WHERE
            ' clause; an empty filter gives the base query plus the ORDER BY.
            rsTemp = OpenDataTable(sSQL & sWhereSQL & " order by a.currencycode,a.acno", TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBankAccountsList", gModuleName, True)
        End Try
        Return rsTemp
    End Function

    ''' <summary>
    ''' Lists live accounts of one type for statements, with net balance as clear balance plus
    ''' pending clearing, each null counted as zero. Types 1 and 2 take balances from GLPL and must
    ''' match pCurrencyCode. Other types take balances from AccountMaster, ignore the currency
    ''' argument and are limited to pBranchCode.
    ''' </summary>
    Public Function GetAcListForStmtByBaseType(ByVal pAcType As Short, ByVal pBranchCode As Integer, ByVal pCurrencyCode As String) As DataTable
        Dim rsTemp As DataTable
        Dim sSQL As String
        Dim sWhereSQL As String
        Dim sLinkToTable As String
        Dim sbSQL As New StringBuilder

        Try
            If pAcType = 1 Or pAcType = 2 Then
                sLinkToTable = "GLPL"
                ' The currency is upper-cased and single quotes are doubled so it fits inside the
                ' quoted SQL literal; the column side is also wrapped in UPPER.
                sWhereSQL = " and UPPER(at.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
            Else
                sLinkToTable = "AccountMaster"
                sWhereSQL = ""
            End If
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Rows are kept only when authorised is 0 or null and status is not 9; the same
                ' conditions recur in the statement and e-banking lists below.
                sbSQL.Append("select at.alphacode,a.acno,a.name,nvl(ab.clearbalance,0)+nvl(ab.pendingclg,0) as netbal,a.currencycode from accounttype at,accounts a," & sLinkToTable & " ab where a.acno=ab.acno and at.code=a.actype and UPPER(at.currencycode)=UPPER(a.currencycode) and at.code=" & pAcType & " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) and a.status<>9 " & sWhereSQL)
            Else
                sbSQL.Append("select at.alphacode,a.acno,a.name,netbal=isnull(ab.clearbalance,0)+isnull(ab.pendingclg,0),a.currencycode from accounttype at,accounts a," & sLinkToTable & " ab where a.acno=ab.acno and at.code=a.actype and at.currencycode=a.currencycode and at.code=" & pAcType & " and at.currencycode=a.currencycode and (a.authorised=0 or a.authorised is null) and a.status<>9 " & sWhereSQL)
            End If
            ' The branch filter follows the same type split: types above 2 are branch-scoped,
            ' types 1 and 2 are not, and a type of 0 or below links to AccountMaster with no
            ' branch filter.
            If pAcType > 2 Then
                sbSQL.Append(" and a.branchcode=" & pBranchCode)
            End If

            sbSQL.Append(" order by at.code,a.currencycode")

            rsTemp = OpenDataTable(sbSQL.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcListForStmtByBaseType", gModuleName, True)
        Finally
            ' The builder is emptied only after its text has been handed to OpenDataTable, so the
            ' returned table is unaffected.
            If sbSQL IsNot Nothing Then
                sbSQL.Length = 0
                sbSQL = Nothing
            End If
        End Try
        Return rsTemp
    End Function

    ''' <summary>
    ''' Builds a statement list from comma-separated account types and branches, or the word "ALL"
    ''' in any case to skip that filter. Each item goes through CLng, so "3, 7" becomes "3,7", and a
    ''' non-numeric or empty item throws before any SQL runs. The result unions accounts of base
    ''' type above 1, balanced from AccountMaster, with base type 1 accounts balanced from
    ''' BranchGLPL.
    ''' </summary>
    Public Function GetRsOfAcListForStmt(ByVal pAcTypeList As String, ByVal pBranchList As String, ByVal pOrderSel As Short) As DataTable
        Dim sbSQL As New StringBuilder
        Dim sSQL As String
        Dim arrData As Object
        Dim sWhereSQL As String = ""
        Dim sWhereSQL2 As String = ""
        Dim sAcTypes As String = ""
        Dim sBranches As String = ""
        Dim I As Short
        Dim bIsAllAcType As Boolean
        Dim bIsAllBranch As Boolean

        Try
            If UCase(pAcTypeList) = "ALL" Then bIsAllAcType = True
            If UCase(pBranchList) = "ALL" Then bIsAllBranch = True
            If Not bIsAllAcType Then
                arrData = Split(pAcTypeList, ",")
                For I = 0 To UBound(arrData)
                    sAcTypes &= CLng(arrData(I)) & ","
                Next
                ' Left with length minus one drops the trailing comma the loop leaves, so "3,7,"
                ' becomes "3,7".
                sAcTypes = Left(sAcTypes, Len(sAcTypes) - 1)
            End If
            If Not bIsAllBranch Then
                arrData = Split(pBranchList, ",")
                For I = 0 To UBound(arrData)
                    sBranches &= CLng(arrData(I)) & ","
                Next
                sBranches = Left(sBranches, Len(sBranches) - 1)
            End If
            ' These strings stay empty only in the "ALL" case, since a non-ALL list either yields
            ' at least one number or throws in CLng.
            If sAcTypes <> "" Then
                sWhereSQL = " and at.code in (" & sAcTypes & ")"
            End If
            If sBranches <> "" Then
                sWhereSQL2 = " and b.code in (" & sBranches & ")"
            End If

            If DBType = DataBaseTypeEnum.Oracle Then
                ' First half: base type above 1, branch taken from the account row, net balance as
                ' clear plus pending clearing.
                sbSQL.Append("select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name,nvl(ab.clearbalance,0) + nvl(ab.pendingclg,0) as netbal,a.currencycode from accounttype at,accounts a,BranchMaster b,AccountMaster ab where at.basetype>1 and a.acno=ab.acno and b.code=a.branchcode and UPPER(at.currencycode)=UPPER(a.currencycode) and at.code=a.actype " & sWhereSQL2 & sWhereSQL & " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) and a.status<>9")
            Else
                sbSQL.Append("select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name,netbal=isnull(ab.clearbalance,0)+isnull(ab.pendingclg,0),a.currencycode from accounttype at,accounts a,BranchMaster b,AccountMaster ab where at.basetype>1 and a.acno=ab.acno and b.code=a.branchcode and at.currencycode=a.currencycode and at.code=a.actype " & sWhereSQL2 & sWhereSQL & " and at.currencycode=a.currencycode and (a.authorised=0 or a.authorised is null) and a.status<>9")
            End If
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Second half: base type 1 accounts joined to BranchGLPL, so the branch comes from
                ' the balance row and one account may appear once for each branch holding a row
                ' for it.
                sbSQL.Append(" UNION ALL select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name,netbal=nvl(ab.closingbalance,0),a.currencycode from accounttype at,accounts a,BranchMaster b,BranchGLPL ab where at.basetype=1 and a.acno=ab.acno and b.code=ab.branchcode and at.code=a.actype and UPPER(at.currencycode)=UPPER(a.currencycode) " & sWhereSQL2 & sWhereSQL & " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) and a.status<>9")
            Else
                sbSQL.Append(" UNION ALL select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name,netbal=isnull(ab.closingbalance,0),a.currencycode from accounttype at,accounts a,BranchMaster b,BranchGLPL ab where at.basetype=1 and a.acno=ab.acno and b.code=ab.branchcode and at.code=a.actype and at.currencycode=a.currencycode " & sWhereSQL2 & sWhereSQL & " and at.currencycode=a.currencycode and (a.authorised=0 or a.authorised is null) and a.status<>9")
            End If

            ' A pOrderSel of 1 sorts by branch first and then type; any other value sorts by type
            ' first and then branch. Account number breaks ties in both cases.
            If pOrderSel = 1 Then
                sbSQL.Append(" order by b.code,at.code,a.acno")
            Else
                sbSQL.Append(" order by at.code,b.code,a.acno")
            End If

            Return OpenDataTable(sbSQL.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsOfAcListForStmt", gModuleName, True)
        Finally
            If sbSQL IsNot Nothing Then
                sbSQL.Length = 0
                sbSQL = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists a customer's live accounts that can take internet banking, along with their current
    ''' flags. Base types 2, 3, 4, 5 and 11 are always included, while base type 6 is included only
    ''' when the scheme nature is F or R. Results are ordered by account type and then number.
    ''' </summary>
    Public Function GetAcListToActivateEBankingByCustID(ByVal pCustomerNo As Integer) As DataTable
        Dim rsTemp As DataTable
        Dim sSQL As String

        Try
            sSQL = "select at.alphacode,a.acno,a.basetype,a.currencycode,a.name, a.netbankingAllow, a.NetBankingTransAllow from accounts a ,accounttype at  where at.code=a.actype and UPPER(at.currencycode)=UPPER(a.currencycode) and a.customernumber=" & pCustomerNo & " and a.status<>9 and (a.authorised=0 or a.authorised is null) and (a.BaseType in (2,3,4,5,11) or (a.basetype=6 and at.SchemeNature in ('F','R'))) order by a.actype,a.acno"
            rsTemp = OpenDataTable(sSQL, TableName, True)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcListToActivateEBankingByCustID", gModuleName, True)
        End Try
        Return rsTemp
    End Function

    ''' <summary>
    ''' Reads the operationMode row for pMode only when it is not marked joint, meaning Joint is
    ''' null or 0. An empty table means the mode is joint or absent. The SELECT part comes from
    ''' dbHelper.GetSelectQuery.
    ''' </summary>
    Public Function GetOperationMode(pMode As Integer) As DataTable
        Dim rsTemp As DataTable
        Dim sSQL As String

        Try
            sSQL = dbHelper.GetSelectQuery("operationMode") & " where (Joint is null or Joint = 0)  and code = " & pMode
            rsTemp = OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOperationMode", gModuleName, True)
        End Try
        Return rsTemp
    End Function

    ''' <summary>
    ''' Same lookup as GetOperationMode, but restricted to modes flagged Minor = 1.
    ''' </summary>
    Public Function GetOperationModeMinor(pMode As Integer) As DataTable
        Dim rsTemp As DataTable
        Dim sSQL As String

        Try
            sSQL = dbHelper.GetSelectQuery("operationMode") & " where Minor = 1  and code = " & pMode
            rsTemp = OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOperationModeMinor", gModuleName, True)
        End Try
        Return rsTemp
    End Function

    ''' <summary>
    ''' Sets both net banking flags on every account in a comma-separated number list with one
    ''' UPDATE. Each number passes through CLng, so a single bad entry throws before the update is
    ''' sent.
    ''' </summary>
    Public Function UpdateNetBankingStatus(ByVal pAcnos As String, ByVal pNetBankAllow As Short, ByVal pNetBankTransAllow As Short) As Boolean
        Dim sSql As String

        Try
            Dim sAcnoList As String = ""
            For Each sAcno As String In Split(pAcnos, ",")
                sAcnoList &= CLng(sAcno) & ","
            Next
            ' Dropping the last character removes the trailing comma, so "101,102," becomes
            ' "101,102".
            sAcnoList = Left(sAcnoList, Len(sAcnoList) - 1)
            sSql = "Update Accounts Set NetbankingAllow=" & pNetBankAllow & ",netbankingtransallow=" & pNetBankTransAllow & " where acno in (" & sAcnoList & ")"
            ExecuteQuery(sSql, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateNetBankingStatus", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists accounts for statements over an inclusive branch range, so branches 4 to 4 gives one
    ''' branch, plus an inclusive type range when both type bounds are set. Each row carries
    ''' TodayInd, the count of authorised daily transactions with status 0 or null and a type below
    ''' 27 or null. It uses the same two-part union as GetRsOfAcListForStmt.
    ''' </summary>
    Public Function GetAcStmtListView(ByVal pFromAcType As Short, ByVal pToAcType As Short, ByVal pFromBrCode As Integer, ByVal pToBrCode As Integer, ByVal pOrderSel As Integer) As DataTable
        Dim rsTemp As New DataTable
        Dim rsAcData As New DataTable
        Dim sAcListSql As String
        Dim sWhereSQlCol2 As String
        Dim sWhereSQLCol As String

        Try
            sWhereSQLCol = ""
            sWhereSQlCol2 = " and b.code between " & pFromBrCode & " and " & pToBrCode
            ' If either type bound is 0 or below, no type filter is added and every type in the
            ' branch range is returned.
            If pFromAcType > 0 And pToAcType > 0 Then
                sWhereSQLCol = " and at.code between " & pFromAcType & " and " & pToAcType
            End If
            If DBType = DataBaseTypeEnum.Oracle Then
                ' In the base type 1 half, the TodayInd count is also limited to daily
                ' transactions whose branch code equals pOrderSel.
                sAcListSql = "select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name,nvl(ab.clearbalance,0)+nvl(ab.pendingclg,0) netbal,a.currencycode,nvl((select count(*) from dailytransactions d where d.acno=a.acno and d.authorised=1 and nvl(d.status,0)=0 and (d.type<27 or d.type is null)),0) TodayInd " & " from accounttype at,accounts a,BranchMaster b,AccountMaster ab where at.basetype>1 and a.acno=ab.acno and b.code=a.branchcode" & " and UPPER(a.currencycode)=UPPER(at.currencycode) and at.code=a.actype " & sWhereSQlCol2 & sWhereSQLCol & " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) and a.status<>9" & " UNION ALL " & "select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name,nvl(ab.closingbalance,0) netbal,a.currencycode," & "nvl((select count(*) from dailytransactions d" & " where d.branchcode=" & pOrderSel & " and d.acno=a.acno and d.authorised=1 and nvl(d.status,0)=0 and (d.type<27 or d.type is null)),0) TodayInd " & " from accounttype at,accounts a,BranchMaster b,BranchGLPL ab" & " where at.basetype=1 and a.acno=ab.acno and b.code=ab.branchcode and UPPER(a.currencycode)=UPPER(at.currencycode) and at.code=a.actype " & sWhereSQlCol2 & sWhereSQLCol & " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) and a.status<>9 order by code,code,acno"
            Else
                sAcListSql = "select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & "netbal=isnull(ab.clearbalance,0)+isnull(ab.pendingclg,0),a.currencycode, " & "TodayInd = isnull((select count(*) from dailytransactions d" & " where d.acno=a.acno and d.authorised=1 and IsNull(d.status,0)=0 and (d.type<27 or d.type is null)),0)" & " from accounttype at,accounts a,BranchMaster b,AccountMaster ab" & " where at.basetype>1 and a.acno=ab.acno and b.code=a.branchcode and a.currencycode=at.currencycode and " & "at.code=a.actype " & sWhereSQlCol2 & sWhereSQLCol & " and at.currencycode=a.currencycode and (a.authorised=0 or a.authorised is null) and a.status<>9" & " UNION ALL" & " select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name,netbal=isnull(ab.closingbalance,0),a.currencycode, " & "TodayInd = isnull((select count(*) from dailytransactions d where d.branchcode=" & pOrderSel & " and d.acno=a.acno and d.authorised=1 and IsNull(d.status,0)=0 and (d.type<27 or d.type is null)),0)" & " from accounttype at,accounts a,BranchMaster b,BranchGLPL ab" & " where at.basetype=1 and a.acno=ab.acno and b.code=ab.branchcode and a.currencycode=at.currencycode and " & "at.code=a.actype " & sWhereSQlCol2 & sWhereSQLCol & " and at.currencycode=a.currencycode and (a.authorised=0 or a.authorised is null) and a.status<>9 order by b.code,at.code,a.acno"
            End If
            rsTemp = OpenDataTable(sAcListSql, TableName, True)
            Return rsTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcStmtListView", gModuleName, True)
        End Try
    End Function

End Class
