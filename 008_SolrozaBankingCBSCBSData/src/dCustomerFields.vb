''' <summary>
''' Reads and writes rows of the CustomerFields table through the inherited OpenDataTable and
''' UpdateDataTable helpers. InsertUpdateRecord numbers newly added rows from GetAutoNo, one past
''' the highest existing code, then saves the table. Errors are rethrown wrapped by
''' basGen.LANVOVEXError with a label and the module name.
''' </summary>
Public Class dCustomerFields
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerFields"
    Private Const TableName As String = "CustomerFields"

    Public Function GetRecord(ByVal Code As Short,Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSql As String
            ' Without sQuery, Code goes into a where clause; otherwise sQuery runs as given and
            ' Code is ignored.
            If IsNothing(sQuery) Then
                sSql = dbHelper.GetSelectQuery(TableName) & " where code = " & Code
            Else
                sSql = sQuery
            End If
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim AcNo As Double = GetAutoNo()
            Dim dr As DataRow
            ' Only Added rows get codes, numbered consecutively; with max code 7 and two new rows
            ' they become 8 and 9.
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr.Item("Code") = AcNo
                    AcNo = AcNo + 1
                End If
            Next
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetAutoNo() As Integer
        Try
            Dim sSql As String = ""
            Dim rs1 As New DataTable
            ' The null wrapper makes an empty table yield 1 rather than null.
            sSql = " select " & GetIsNullForSQL() & "(max(code),0)+1 as code from CustomerFields "
            rs1 = OpenDataTable(sSql, TableName, True)
            Return Val(rs1.Rows(0).Item("code"))
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "AutoNo", gModuleName, True)
        End Try
    End Function
    Public Function GetList() As DataTable
        Try
            Dim sSql As String
            sSql = dbHelper.GetSelectQuery(TableName)
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
End Class
