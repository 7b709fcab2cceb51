' Assigns keys to newly added CHGAPPACWITHZEROBAL rows before saving them, and reads rows back
' either singly by Auto or all at once. Both reads use the column list from GetFieldNames rather
' than a star select.
Option Strict On
Option Explicit On
Imports VB = Microsoft.VisualBasic
''' <summary>
''' Reads and saves CHGAPPACWITHZEROBAL rows. Every failure is rethrown through LANVOVEXError with
''' the method name and module name attached.
''' </summary>
Public Class dChgAppAcWithZeroBal
    Inherits DataCommon
    Const TableName As String = "CHGAPPACWITHZEROBAL"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChgAppAcWithZeroBal"

    Public Function GetRecord(ByVal pAuto As Long) As DataTable
        Try
            Dim strSQL As String = String.Format("SELECT " & GetFieldNames(TableName) & " FROM {0} WHERE Auto={1} ", TableName, pAuto)
            Return OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim nxt As Long
        Dim dr As DataRow
        Try
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' nxt starts at 0, so GetNextAutoNo is queried at most once and only when the
                    ' table holds an Added row. Later Added rows take consecutive values: a first
                    ' value of 40 gives three new rows 40, 41 and 42. Modified and deleted rows
                    ' keep their Auto.
                    If nxt = 0 Then
                        nxt = GetNextAutoNo(TableName, "Auto")
                    End If
                    dr("Auto") = nxt
                    nxt = nxt + 1
                End If
            Next dr
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim strSQL As String = String.Format("SELECT " & GetFieldNames(TableName) & " FROM {0} ", TableName)
            Return OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
End Class
