' Reads and saves BCTT transaction rows. GetRecord finds one row by branch, transaction date and
' Auto. GetRecordsForDate lists rows over a date range for one branch or for all branches, leaving
' out status 9. InsertUpdateRecord hands the table straight to UpdateDataTable, so Auto values
' must already be set on new rows. Errors are rethrown through LANVOVEXError with g_modName.
Imports System.Data
Public Class dBCTTTransactions
    Inherits DataCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSData.dBCTTTransactions"
    Protected Const TableName As String = "BCTTTransactions"

    Public Function GetRecord(ByVal iBranchCode As Int32, ByVal iTrnDate As Date, ByVal iAuto As Int32, _
                              Optional ByRef sQuery As String = Nothing, _
                              Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim sSQL As String

            ' Only a null sQuery builds the default query. An empty string is passed to
            ' OpenDataTable as it is.
            If IsNothing(sQuery) Then
                sSQL = dbHelper.GetSelectQuery(TableName) + " where branchcode = " & iBranchCode & " and trndate = " & _
                       GetDateStringForSQL(iTrnDate) & " and auto = " & iAuto
            Else
                sSQL = sQuery
            End If

            Return OpenDataTable(sSQL, dt, TableName)
        Catch ex As Exception
            GetRecord = Nothing
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    Public Function GetRecordsForDate(ByVal iBranchCode As Int32, ByVal sTrnDate As Date, ByVal eTrnDate As Date, _
                              Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim sSQL As String

            ' A branch code of 0 or 9999 drops the branch filter, so every branch is returned.
            If iBranchCode <> 0 And iBranchCode <> 9999 Then
                sSQL = dbHelper.GetSelectQuery(TableName) & " where branchcode = " & iBranchCode & _
                                " and trndate between " & GetDateStringForSQL(sTrnDate) & " and " & GetDateStringForSQL(eTrnDate)
            Else
                sSQL = dbHelper.GetSelectQuery(TableName) & " where trndate between " & GetDateStringForSQL(sTrnDate) & _
                                " and " & GetDateStringForSQL(eTrnDate)
            End If

            ' The status test is added with "and" because both branches above already end in a
            ' where clause. A null status counts as 0, so those rows are kept.
            sSQL = sSQL & " and " & GetIsNullForSQL() & "(status,0) <> 9 order by trndate"

            Return OpenDataTable(sSQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

End Class
