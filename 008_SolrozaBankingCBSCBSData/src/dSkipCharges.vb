' Reads and saves SkipCharges rows for an account number. It passes SQL to the inherited
' OpenDataTable and UpdateDataTable and rethrows failures through LANVOVEXError, tagged with the
' method name.
Option Explicit On

Imports Solroza.Banking
Imports System
Imports Solroza.Banking.CBS.CBSData.DataCommon
Imports Solroza.Banking.CBS.CBSData.DBConnection
Imports System.Data
Imports System.Data.OracleClient
Public Class dSkipCharges
    Inherits DataCommon

    Private Const TableName As String = "SkipCharges"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSkipCharges"

    Public Function GetRecord(ByVal pAcno As Double, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' A blank sQuery is replaced by a select on acno, and the ByRef parameter returns that
            ' text. Any supplied query runs as given, with pAcno ignored.
            If sQuery.Trim = "" Then
                sQuery = "select * from skipcharges where acno = " & pAcno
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

End Class
