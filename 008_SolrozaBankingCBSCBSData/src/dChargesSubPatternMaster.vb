' Reads and saves ChargesSubPatternMaster rows keyed by chgSubPatId. It delegates to the inherited
' OpenDataTable and UpdateDataTable and rethrows failures through LANVOVEXError, tagged with the
' method name.
Option Explicit On

Imports Solroza.Banking
Imports System
Imports Solroza.Banking.CBS.CBSData.DataCommon
Imports Solroza.Banking.CBS.CBSData.DBConnection
Imports System.Data
Imports System.Data.OracleClient
Public Class dChargesSubPatternMaster
    Inherits DataCommon

    Private Const TableName As String = "ChargesSubPatternMaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChargesSubPatternMaster"

    Public Function GetRecord(ByRef pchgSubPatId As Short, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' A blank sQuery is replaced with the chgSubPatId lookup and, being ByRef, passes the
            ' built SQL back to the caller. Supplied text is executed unchanged, and pchgSubPatId
            ' is then ignored.
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery("chargessubpatternmaster") & " where chgSubPatId = " & pchgSubPatId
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
            ' No filter or ordering is added, so rows come back in whatever order the database
            ' returns them.
            Dim sQuery As String = dbHelper.GetSelectQuery(TableName)
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
End Class
