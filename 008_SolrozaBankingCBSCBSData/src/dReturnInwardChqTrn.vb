' Reads and saves ReturnInwardChqTrn rows keyed by the auto column. GetRecord loads one row by
' auto, or runs a query supplied by the caller instead. InsertUpdateRecord numbers new rows before
' saving the whole table.
Option Strict On
Option Explicit On
''' <summary>
'''     Summary description for dReturnInwardChqTrn.
''' </summary>
Public Class dReturnInwardChqTrn
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dReturnInwardChqTrn"
    Protected Const TableName As String = "ReturnInwardChqTrn"
    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim pQuery As String
            If IsNothing(sQuery) Then
                pQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from ReturnInwardChqTrn where auto=" & lgAuto
            Else
                pQuery = CStr(sQuery)
            End If
            Return OpenDataTable(pQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim lgAuto As Double
            ' New rows get consecutive numbers in row order, starting at GetNextAutoNo. If it
            ' gives 501, three added rows get 501, 502 and 503. Modified and deleted rows keep
            ' their auto value. The next number is fetched even when no row is added.
            lgAuto = GetNextAutoNo(TableName)
            For Each dr As DataRow In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = lgAuto
                    lgAuto = lgAuto + 1
                End If
            Next
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
