' Reads and saves rows of the AlertMaster table. GetRecord and GetList load rows for the caller,
' and InsertUpdateRecord numbers any new rows before passing the whole table back to the base
' class to save.
Imports System.Data.common

Public Class dALERTMaster
    Inherits DataCommon
    Const TableName As String = "AlertMaster "
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAlertMaster"

    Public Function GetRecord(ByVal Auto As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                ' Used only when the caller passes no query text, so a supplied query replaces the
                ' lookup by number entirely.
                sQuery = "Select * from AlertMaster where auto = " & Auto
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim iAuto As Integer
        Try
            ' New rows get consecutive numbers starting at the next free one, while modified rows
            ' keep theirs; if the next number is 50, two added rows become 50 and 51.
            iAuto = GetNextAutoNo(TableName)
            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr.Item("Auto") = iAuto
                    iAuto = iAuto + 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
 
    Public Function GetList() As DataTable
        Dim SqlStr As String
        Try
            SqlStr = "select * from AlertMaster where status <> 9  "
            Return OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

End Class
