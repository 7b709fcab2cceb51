' Reads and saves ChargesPatternMaster rows keyed by Code. It uses the inherited OpenDataTable and
' UpdateDataTable and rethrows failures through LANVOVEXError.
Option Explicit On

Imports Solroza.Banking
Imports System
Imports Solroza.Banking.CBS.CBSData.DataCommon
Imports Solroza.Banking.CBS.CBSData.DBConnection
Imports System.Data
Imports System.Data.OracleClient
Public Class dChargesPatternMaster
    Inherits DataCommon

    Private Const TableName As String = "ChargesPatternMaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChargesPatternMaster"

    Public Function GetRecord(ByVal pAuto As Long) As DataTable
        Try
            ' pAuto is matched against the Code column, not a column named Auto, and is
            ' concatenated into the WHERE clause as a number.
            Return OpenDataTable(dbHelper.GetSelectQuery(TableName) & " WHERE Code = " & pAuto, TableName, True)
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
            ' Unlike GetRecord, no filter is applied, and ORDER BY Code gives callers the rows in
            ' code sequence.
            Return OpenDataTable(dbHelper.GetSelectQuery(TableName) & " ORDER BY Code", TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

End Class
