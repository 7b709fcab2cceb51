' Reads and writes capital note issue rows in CapitalNoteIssue with the same pattern as the bid
' data: GetAutoNo supplies the next Auto key, InsertUpdateRecord stamps it on added rows before
' saving, and the read methods return DataTables built from SQL strings. The list lookups join
' AccountType on the issue's account type code and a case-insensitive currency code match, so
' issues without a matching account type are left out. Errors are rethrown through LANVOVEXError
' with the method name.
Imports Solroza.Banking.CBS.Functions

Public Class dCapitalNoteIssue
    Inherits DataCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCapitalNoteIssue"
    Private Const TableName As String = "CapitalNoteIssue"

    ''' <summary>
    ''' A supplied sQuery replaces the generated SQL entirely; otherwise only the row with Auto
    ''' equal to PAutoId is selected.
    ''' </summary>
    Public Function GetRecord(ByRef PAutoId As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim ssql As String
            If IsNothing(sQuery) Then
                ssql = dbHelper.GetSelectQuery(TableName) + " where  Auto = " & PAutoId & ""
            Else
                ssql = sQuery
            End If
            Return OpenDataTable(ssql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Added rows receive consecutive Auto values from GetAutoNo upward before all changes are
    ''' saved; a next value of 5 and two new rows give 5 and 6.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try

            Dim lAutoId As Double
            lAutoId = GetAutoNo()
            Dim row As DataRow
            For Each row In rs.Rows
                If row.RowState = DataRowState.Added Then
                    row("Auto") = lAutoId
                    lAutoId = lAutoId + 1
                End If
            Next row

            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetAutoNo() As Integer
        Try
            Dim strSQL As String = ""
            Dim tmpDt As DataTable
            tmpDt = New DataTable
            ' The null-replacement function makes an empty table yield 0 + 1 = 1 as the first key.
            strSQL = " select " + GetIsNullForSQL() + "(max(Auto),0)+1 as Auto from CapitalNoteIssue "
            tmpDt = OpenDataTable(strSQL, TableName, True)
            Return Val(tmpDt.Rows(0).Item("Auto"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim sSql As String
            sSql = "select  c.* ,At.AlphaCode,at.AccountName from CapitalNoteIssue c,AccountType At " + _
                    "where at.code  = c.actype and UPPER(at.currencycode)=UPPER(c.currencycode)"

            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetCapitalIsExp() As DataTable
        Try
            Dim sSql As String
            ' Only issues whose IsExpired is exactly 0 are kept; a row with null IsExpired does
            ' not satisfy this comparison.
            sSql = "select  c.* ,At.AlphaCode from CapitalNoteIssue c,AccountType At " + _
                    "where at.code  = c.actype and  c.isexpired = 0 and UPPER(c.currencycode)=UPPER(at.currencycode)"
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCapitalIsExp", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Gets the list of Capital Notes having End Date in future
    ''' </summary>
    ''' <param name="AcType">Capital Note Account Type</param>
    ''' <param name="WorkingDate">Current Working Date of the System</param>
    ''' <returns>List of Capital Note Issue</returns>
    Public Function GetCapitalNotes(ByVal AcType As Integer, ByVal WorkingDate As Object) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim strSQL As String
            ' An issue qualifies when its Status, with null treated as 0, equals 2 and its
            ' IsExpired, treated the same way, is 0. Its EndDate must also be on or after the
            ' working date as formatted by GetDateStringForSQL, so a note ending on the working
            ' date itself is still listed. Results are limited to one account type.
            strSQL = "SELECT c.*,a.AccountName FROM CapitalNoteIssue c,AccountType a WHERE c.AcType=a.Code And UPPER(c.CurrencyCode)=UPPER(a.CurrencyCode) And " & _
                    GetIsNullForSQL() & "(c.Status,0)=2 AND " & GetIsNullForSQL() & "(c.IsExpired,0)=0 AND c.EndDate >= '" & _
                    GetDateStringForSQL(WorkingDate, False) & "' AND c.AcType=" & AcType & " ORDER BY c.Auto"
            dt = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCapitalNotes", gModuleName, True)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Gets the list of Capital Notes having End Date in future
    ''' </summary>
    ''' <param name="WorkingDate">Current Working Date of the System</param>
    ''' <returns>List of Capital Note Issue</returns>
    Public Function GetCapitalNotes(ByVal WorkingDate As Object) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim strSQL As String
            ' Same filters as the overload above, but across all account types, ordered by Auto.
            strSQL = "SELECT c.*,a.AccountName FROM CapitalNoteIssue c,AccountType a WHERE c.AcType=a.Code And UPPER(c.CurrencyCode)=UPPER(a.CurrencyCode) And " & _
                    GetIsNullForSQL() & "(c.Status,0)=2 AND " & GetIsNullForSQL() & "(c.IsExpired,0)=0 AND c.EndDate >= '" & _
                    GetDateStringForSQL(WorkingDate, False) & "' ORDER BY c.Auto"
            dt = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCapitalNotes", gModuleName, True)
        End Try
        Return dt
    End Function
End Class
