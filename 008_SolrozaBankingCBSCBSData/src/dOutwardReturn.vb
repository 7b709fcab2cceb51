' Reads and saves OutwardReturn rows through DataCommon. GetRecord builds a lookup by auto number,
' branch code and transaction date and opens it with OpenDataTable, while InsertUpdateRecord
' passes the caller's table straight to UpdateDataTable. Errors are rethrown through
' basGen.LANVOVEXError with the method and module names.
Imports Solroza.Banking.CBS.Functions
Public Class dOutwardReturn
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOutwardReturn"
    Protected Const TableName As String = "OutwardReturn"

    Public Function GetRecord(ByVal lgAuto As Integer, ByVal vrTrnDate As Object, ByVal lgBranchCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim rs As DataTable
        Dim sSql As String

        Try

            If IsNothing(sQuery) Then
                ' All three keys must match, and the date goes through GetDateStringForSQL before
                ' being quoted. A supplied sQuery replaces this statement, and the arguments are
                ' then ignored.
                sSql = "Select " & dbHelper.GetFieldNames(TableName) & " from OutwardReturn where auto=" & lgAuto & " and branchcode=" & lgBranchCode & " and trndate='" & GetDateStringForSQL(vrTrnDate, False) & "'"
            Else
                sSql = sQuery
            End If
            rs = OpenDataTable(sSql, TableName, True)

            Return rs
        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim bSuccess As Boolean


            ' No auto numbers are assigned here, so added rows are saved with whatever auto values
            ' the caller set.
            bSuccess = UpdateDataTable(rs, True)


            Return bSuccess
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)

        End Try

    End Function
End Class
