''' <summary>
''' Reads and saves TRNINCOMELEKAGE rows through the shared DataCommon helpers. GetRecord fills a
''' DataTable filtered by branch, transaction date and DailyAuto, and InsertUpdateRecord writes that
''' table's pending changes back; both wrap any failure through LANVOVEXError with this module's
''' name.
''' </summary>
Public Class dTrnIncomeLekage
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnIncomeLekage"

    Protected Const TableName As String = "TRNINCOMELEKAGE"

    Public Function GetRecord(ByVal BranchID As Integer, ByVal TrnDate As Date, ByVal auto_Renamed As Integer, Optional ByRef sQuery As String = "") As DataTable
        Dim sql As String
        Try
            sql = String.Empty
            ' A null, empty or all-space sQuery falls back to the built filter. Any other text
            ' runs unchanged, and here the generated SQL is not handed back through sQuery.
            If (String.IsNullOrEmpty(sQuery) OrElse sQuery.Trim = "") Then
                sql = "Select " & dbHelper.GetFieldNames(TableName) & " from TRNINCOMELEKAGE where BranchCode = " & BranchID & " and trndate = '" & GetDateStringForSQL(TrnDate, False) & "' and DailyAuto = " & auto_Renamed
            Else
                sql = sQuery
            End If
            GetRecord = OpenDataTable(sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
