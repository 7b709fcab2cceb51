' Reads and saves rows of the ChargesBaseType table through the DataCommon helpers it inherits.
' Each method builds SQL and hands it to OpenDataTable or UpdateDataTable. Any failure is rethrown
' as the result of LANVOVEXError, tagged with the method name and gModuleName.
Option Explicit On

Imports Solroza.Banking
Imports System
Imports Solroza.Banking.CBS.CBSData.DBConnection
Imports Solroza.Banking.CBS.CBSData.DataCommon
Imports System.Data
Imports System.Data.OracleClient
Public Class dChargesBaseType
    Inherits DataCommon

    Private Const TableName As String = "ChargesBaseType"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChargesBaseType"

    Public Function GetRecord(ByRef ChargesBaseTypeId As Short, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' A blank sQuery builds the lookup by basetypeid. Because sQuery is ByRef, the
            ' caller's variable then holds the generated SQL. Any non-blank text is run as given,
            ' and ChargesBaseTypeId is then ignored.
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery("chargesbasetype") & " where basetypeid = " & ChargesBaseTypeId
            End If
            GetRecord = OpenDataTable(sQuery, TableName, True)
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

    Public Function GetList() As DataTable
        Try
            Dim sQuery As String = dbHelper.GetSelectQuery(TableName)
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
End Class
