' Reads the whole BillsGenCtrl table with no filter, unless the caller passes its own query
' through the ByRef sQuery, which also returns the generated SQL. InsertUpdateRecord saves changes
' through UpdateDataTable without assigning any keys.
Imports System.Data
Imports System.Transactions
Imports System.data.oracleClient
Imports Solroza.Banking.CBS.Enums

Public Class dBillsGenCtrl
    Inherits DataCommon

    Private Const TableName As String = "BillsGenCtrl"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBillsGenCtrl"

    Public Function GetRecord(Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = GetSelectQuery(TableName)
            End If
            Return OpenDataTable(sQuery, TableName, True)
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
