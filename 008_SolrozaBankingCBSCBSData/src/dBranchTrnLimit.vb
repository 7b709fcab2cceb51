' Reads and saves BranchTrnLimit rows for one branch and currency by building SQL text and handing
' it to the inherited table helpers, and rethrows any failure wrapped with the method and module
' names.
Imports Microsoft.VisualBasic
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient
Public Class dBranchTrnLimit
    Inherits DataCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBranchTrnLimit"
    Private Const TableName As String = "BranchTrnLimit"
    Public Function GetRecord(ByVal BranchCode As Integer, ByVal CurrencyCode As String) As DataTable
        Dim strSQL As String
        Try
            ' The currency is trimmed and upper-cased and compared against UPPER(CurrencyCode), so
            ' ' usd' matches a stored 'USD'; single quotes are doubled so the literal stays
            ' closed.
            strSQL = dbHelper.GetSelectQuery(TableName) & " WHERE BranchCode = " & BranchCode & " AND UPPER(CurrencyCode)='" & CurrencyCode.Trim.ToUpper.Replace("'", "''") & "'"
            Return OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            ' Failures are rethrown through LANVOVEXError with method and module names.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
End Class
