' Serves the OLTASPayNature lookup table, whose code is text: GetRecord fetches one code, GetList
' returns every code with its description, AutoNo proposes the next code, and InsertUpdateRecord
' saves a DataTable the caller has edited. New rows are stamped with language id EN-US just before
' the save, so callers do not set it themselves. Each failure is wrapped by LANVOVEXError and
' rethrown.
Option Strict Off
Option Explicit On
Public Class dOLTASPayNature
    Inherits Solroza.Banking.CBS.CBSData.DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOLTASPayNature"
    Protected Const TableName As String = "OLTASPayNature"
    Public Function GetRecord(ByVal pCode As String, Optional ByRef sQuery As System.Object = Nothing) As DataTable
        Try
            Dim sSql As String
            If IsNothing(sQuery) Then
                ' Both sides are upper-cased, so the lookup ignores case, and single quotes are
                ' doubled, so a code O'B is sent as 'O''B'.
                sSql = "Select " & dbHelper.GetFieldNames(TableName) & " from OLTASPayNature where UPPER(code) = '" & (pCode.ToUpper.Replace("'", "''")) & "'"
            Else
                sSql = sQuery
            End If
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function AutoNo() As Integer
        Dim rs As New DataTable
        Dim sSql As String = ""
        Dim lcID As String = System.String.Empty
        Try
            Dim _cInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            sSql = _cInfo.TextInfo.CultureName
            ' The maximum covers the whole table with no language filter; an empty table yields
            ' DBNull and so 1, while a highest code of 9 yields 10.
            Dim sSQl1 As String = "Select max(Code) as Code from OLTASPayNature"
            rs = OpenDataTable(sSQl1, TableName, True)
            If rs.Rows.Count > 0 Then
                Return IIf(IsDBNull(rs.Rows(0).Item("Code")), 0, (rs.Rows(0).Item("Code"))) + 1
            Else
                Return 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
        Finally
            rs = Nothing
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            For Each row As DataRow In rs.Rows
                ' Only rows added since the table was filled get the language id; modified rows
                ' keep their own.
                If row.RowState = DataRowState.Added Then
                    row("LangId") = "EN-US"
                End If
            Next
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            ' Failures here are rethrown, as in the other members, so callers see the cause of a
            ' save error.
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetList(ByVal pOrder As Enums.EnumClass.myListOptions) As DataTable
        Try
            Return OpenDataTable("Select Code,Descr from OLTASPayNature", TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
End Class
