' Reads and saves CardTrnHeaderFile rows, the parents that detail rows point to through
' HeaderAutoNo, and gives each newly added row its AutoNo before UpdateDataTable writes the table.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Public Class dCardTrnHeaderFile
    Inherits DataCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCardTrnHeaderFile"
    Const TableName As String = "CardTrnHeaderFile"

    Public Function GetRecord(ByVal pAutoNo As Integer) As DataTable

        Dim dt As DataTable = Nothing
        Dim dsql As String

        Try
            dsql = dbHelper.GetSelectQuery(TableName) & " WHERE AutoNo = " & pAutoNo
            dt = Me.OpenDataTable(dsql, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecord", gModuleName, True)
        End Try
        Return dt
    End Function

    Public Function InsertUpdateRecord(ByVal dt As DataTable) As Boolean
        Dim blnSaved As Boolean = False
        Dim mAutoNo As Integer
        Dim dr As DataRow

        Try
            ' Only the first added row asks GetNextAutoNo, and later added rows count up from it,
            ' so if it returns 41, three new rows get 41, 42 and 43. Unchanged and modified rows
            ' keep their AutoNo.
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If mAutoNo = 0 Then mAutoNo = GetNextAutoNo(TableName, "AutoNo") Else mAutoNo = mAutoNo + 1
                    dr.Item("AutoNo") = mAutoNo
                End If
            Next

            ' 1. Insertion
            blnSaved = UpdateDataTable(dt, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return blnSaved
    End Function

End Class
