' Reads OtherChgPattern rows for one account type and charges type, with all columns, and saves a
' changed table through UpdateDataTable.
Option Strict Off
Option Explicit On

Public Class dOtherChgPattern
    Inherits DataCommon
    Private Const TableName As String = "OtherChgPattern"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOtherChgPattern"
    Public Function GetRecord(ByVal AcType As Integer, ByVal ChargesType As Short) As DataTable
        Dim lQuery As String
        ' The result starts as Nothing and is replaced by the table read; errors are rethrown, so
        ' Nothing is never returned from here.
        GetRecord = Nothing

        Try
            ' Selects every column with *, rather than the helper field list the other classes
            ' use, filtered on both numeric keys.
            lQuery = "SELECT * FROM  OtherChgPattern WHERE AcType = " & AcType & " AND ChargesType = " & ChargesType
            GetRecord = OpenDataTable(lQuery, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByVal dt As DataTable) As Boolean
        Dim lDRow As DataRow
        Try

            For Each lDRow In dt.Rows
                If lDRow.RowState = DataRowState.Added Then
                End If
            Next

            Return UpdateDataTable(dt)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function


End Class
