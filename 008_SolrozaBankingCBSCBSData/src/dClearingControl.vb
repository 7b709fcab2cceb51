' Reads and saves ClearingControl rows keyed by clearingcontrolcode. GetRecord builds a query for
' the key, or runs a non-blank sQuery as given, and writes the built text back into sQuery.
' InsertUpdateRecord passes edits to UpdateDataTable.
Option Strict On
Option Explicit On

Public Class dClearingControl
    Inherits DataCommon

    Private Const TableName As String = "ClearingControl"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dClearingControl"

    Public Function GetRecord(ByRef PrimKey As Short, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                ' The built query selects exactly one control code, PrimKey.
                sQuery = dbHelper.GetSelectQuery("clearingcontrol") & " where clearingcontrolcode = " & PrimKey
            End If
            Return OpenDataTable(sQuery, TableName)
        Catch ex As Exception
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
