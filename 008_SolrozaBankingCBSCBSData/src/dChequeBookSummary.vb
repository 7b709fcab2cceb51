' Reads and saves rows of the ChequeBookSummary table through the DataCommon base class. GetRecord
' loads one branch's rows as a DataTable, and InsertUpdateRecord writes that table's pending
' changes back.
Imports System.Transactions

Public Class dChequeBookSummary : Inherits DataCommon
    Private Const TableName As String = "ChequeBookSummary"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChequeBookSummary"

    Public Function GetRecord(ByVal lgBranchId As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' A blank or whitespace-only query is replaced by the table's select filtered on
            ' branchcode. Because sQuery is ByRef, the caller gets the built query back.
            If sQuery.Trim = "" Then sQuery = dbHelper.GetSelectQuery(dChequeBookSummary.TableName) & " where branchcode=" & lgBranchId
            Return Me.OpenDataTable(sQuery, dChequeBookSummary.TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
