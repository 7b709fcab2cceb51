' Data access for DayEndRptExportPara. It fetches one row by Code, lists all rows ordered by Code,
' and saves a DataTable's changes through the inherited UpdateDataTable. Each error is rethrown
' through LANVOVEXError with the failing method's name.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System

Public Class dDayEndRptExportPara
    Inherits DataCommon
    Private Const TableName As String = "DayEndRptExportPara"

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDayEndRptExportPara"
    Public Sub New()
        MyBase.New()
    End Sub

    Public Function GetRecord(ByVal pCode As Long) As DataTable
        Try
            Dim sQuery As String
            Dim rsList As DataTable
            sQuery = dbHelper.GetSelectQuery(TableName) & " where Code = " & pCode
            rsList = OpenDataTable(sQuery, TableName, True)
            Return rsList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)

        End Try
    End Function

    ''' <summary>
    ''' The Boolean returned is whatever UpdateDataTable reports for the caller's table.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

    Public Function GetList() As DataTable
        Try
            Dim sQuery As String
            Dim rsList As DataTable
            sQuery = dbHelper.GetSelectQuery("DayEndRptExportPara ")
            sQuery = sQuery & " order by Code"
            rsList = OpenDataTable(sQuery, TableName, True)
            Return rsList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
End Class
