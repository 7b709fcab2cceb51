' Handles FrozenLimit rows, each of which freezes an amount on an account's limit number between
' FrozenFrom and FrozenUpto. The list and lookup queries skip rows whose status is 9, treating a
' null status as 0. InsertUpdateRecord numbers new rows before saving. GetFrozenLimitByAcno_Lmt
' and GetValidListToCheckForEntry apply the same account, limit, date and status filter: the first
' returns the amount, the second the full rows.
Imports Solroza.Banking.General
Imports Solroza.Banking.CBS.Enums

Public Class dFrozenLimit
    Inherits DataCommon

#Region "Private Vars"
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFrozenLimit"
    Protected Const TableName As String = "FrozenLimit"
#End Region

#Region "Class Specific Functions"
    'Class Specific Functions

    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        '  Get Single Record based on A Primary Key
        'Optional argument sQuery , if passed can execute a general run query
        Try
            Dim SQry As String
            ' Passing Nothing for sQuery makes Trim throw, and the error is rethrown through
            ' LANVOVEXError. A blank or whitespace-only string selects by auto instead.
            If sQuery.Trim = "" Then
                SQry = dbHelper.GetSelectQuery(TableName) & " where auto=" & lgAuto
            Else
                SQry = sQuery
            End If

            Return OpenDataTable(SQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        '  For saving a new or updating an existing record available in the data table
        Try
            Dim PrimKey As Integer
            ' Added rows get consecutive numbers starting at the next auto number. If that is 501,
            ' three new rows become 501, 502 and 503. Modified rows keep their auto.
            PrimKey = GetNextAutoNo(TableName)
            For Each r As DataRow In dt.Rows
                If r.RowState = DataRowState.Added Then
                    r("auto") = PrimKey
                    PrimKey += 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetAvailableListByAcno_LmtNo(ByVal dblAcNo As Double, ByVal intLimitNo As Short) As DataTable
        'Gets the list  
        Dim dt As New DataTable
        Try
            ' Currency codes are compared without regard to case. authostat is an empty
            ' placeholder column, and alphacode is selected from both accounttype and users. Only
            ' rows for this account and limit number are listed.
            Dim sSql As String = "select f.auto,a.acno,a.name,f.frozenamount,f.frozenfrom,f.frozenupto,u.alphacode,f.authorised,'' as authostat,at.alphacode,a.currencycode" &
                    " from accounttype at,accounts a,frozenlimit f,users u" &
                    " where at.code=a.actype and UPPER(a.currencycode)=UPPER(at.currencycode) and a.acno=f.acno and a.acno=" & dblAcNo & " and f.limitno=" & intLimitNo & " and " & GetIsNullForSQL() & "(f.status,0)<>9" &
                    " and u.code=f.operator order by f.auto"
            dt = OpenDataTable(sSql, TableName, True)

            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvailableListByAcno_LmtNo", gModuleName, True)
        End Try
    End Function

    Public Function GetListForCancelEntry(ByVal lgBranchId As Integer) As DataTable
        Try
            ' Unlike GetAvailableListByAcno_LmtNo, this lists only authorised rows, and it filters
            ' by branch instead of by account.
            Dim sSql As String = "select f.auto,f.acno,a.name,f.limitno,f.frozenamount,f.frozenfrom,f.frozenupto," &
                "u.alphacode,at.alphacode,a.currencycode from frozenlimit f,accounttype at,accounts a,users u " &
                "where at.code=a.actype and UPPER(a.currencycode)=UPPER(at.currencycode)" &
                " and " & GetIsNullForSQL() & "(f.status,0)<>9 and f.authorised=1" &
                " and f.operator=u.code and f.acno=a.acno and f.branchcode=" & lgBranchId & " order by f.auto"
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCancelEntry", gModuleName, True)
        End Try
    End Function

    Public Function GetFrozenLimitByAcno_Lmt(ByVal dblAcNo As Long, ByVal intLmtNo As Short, ByVal vWorkingdate As Date) As Decimal

        Dim dt As New DataTable
        Try
            ' The working date matches when it falls between frozenfrom and frozenupto, with both
            ' ends included.
            Dim sSql As String = "select frozenamount from frozenlimit where acno=" & dblAcNo & " and limitno=" & intLmtNo & " and '" & GetDateStringForSQL(vWorkingdate, False) & "' between frozenfrom and frozenupto" &
                " and " & GetIsNullForSQL() & "(status,0)<>9"
            dt = OpenDataTable(sSql, TableName, True)

            ' When several rows match, only the first one's amount is read. If no row matches, the
            ' function ends without a Return and so yields Decimal's default of 0.
            If dt.Rows.Count <> 0 Then
                If Not CLng(dt.Rows(0).Item(0).ToString) Then
                    Return dt.Rows(0).Item(0)
                End If
            End If

            dt = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFrozenLimitByAcno_Lmt", gModuleName, True)
        End Try
    End Function

    Public Function GetValidListToCheckForEntry(ByVal dblAcNo As Long, ByVal intLmtNo As Short, ByVal vWorkingdate As Date) As DataTable
        'Gets the list for the specified criteria
        Try
            ' The filter is the same as in GetFrozenLimitByAcno_Lmt, but every column of every
            ' matching row is returned.
            Dim SQry As String = dbHelper.GetSelectQuery(TableName) &
                " Where Acno=" & dblAcNo &
                " And LimitNo=" & intLmtNo &
                " And '" & GetDateStringForSQL(vWorkingdate, False) & "' Between FrozenFrom And FrozenUpto" &
                " And " & GetIsNullForSQL() & "(Status,0)<>9"
            Return OpenDataTable(SQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidListToCheckForEntry", gModuleName, True)
        End Try
    End Function
#End Region

End Class
