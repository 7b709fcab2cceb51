' Reads and writes the FileMaster table through helpers inherited from DataCommon. GetRecord
' fetches rows by code and GetList fetches all rows ordered by code, unless the caller passes a
' non-blank query that replaces the default. InsertUpdateRecord gives newly added rows consecutive
' "auto" numbers before saving the table. Each method passes any exception to LANVOVEXError and
' throws what it returns.
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Common
Imports System.Data
Imports System.Security
Public Class dFileMaster
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFileMaster"
    Protected Const TableName As String = "FileMaster"
    Public Function GetRecord(ByRef FileCode As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim selQuery As String
            ' A blank or whitespace-only query selects by code = FileCode; otherwise the given
            ' query runs unchanged and FileCode is ignored.
            If sQuery.Trim = "" Then
                selQuery = dbHelper.GetSelectQuery("filemaster") & " where code = " & FileCode
            Else
                selQuery = sQuery
            End If
            GetRecord = OpenDataTable(selQuery, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetList(Optional ByRef sQuery As String = "") As DataTable
        Try
            Dim selQuery As String
            If IsNothing(sQuery) OrElse sQuery.Trim = "" Then
                selQuery = dbHelper.GetSelectQuery("filemaster") & " order by code"
            Else
                selQuery = sQuery
            End If
            GetList = OpenDataTable(selQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Only rows in the Added state are numbered: if GetNextCodeNo returns 10 and three
            ' rows were added, they get 10, 11 and 12, while modified rows keep their auto value.
            Dim I As Integer = GetNextCodeNo(TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = I
                    I = I + 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
