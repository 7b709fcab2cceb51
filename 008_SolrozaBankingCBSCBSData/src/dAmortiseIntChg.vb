' Reads and saves rows of the AmortiseIntChg table: GetRecord selects by auto, InsertUpdateRecord
' numbers added rows before writing the table back, and GetListToAmortiseForDate finds rows due
' for amortising. Every method rethrows errors wrapped by LANVOVEXError.
Imports Solroza.Banking.CBS.CBSEnums.genEnums.enumDBTableName
Imports Solroza.Banking.CBS.Data
Public Class dAmortiseIntChg
    Inherits DataCommon
    Private Const TableName As String = "AmortiseIntChg"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAmortiseIntChg"
    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' A non-blank sQuery runs as given and ignores pAuto; otherwise the built query is stored back
    ''' into it.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Short, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where auto = " & pAuto
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        ' Only Added rows get Auto values, counted up one by one from this starting number.
        Dim nextNo As Integer = GetNextAutoNo(TableName)
        Try
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = nextNo
                    nextNo += 1
                End If
            Next
            UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function
    Public Function GetListToAmortiseForDate(ByVal pForDate As Date) As DataTable
        Try
            Dim sSql As String
            ' A row is due when TillDate is on or before pForDate, sent as text in the
            ' SQLDATEFORMAT(False) layout, and IsAmortised is null or 0, so a null flag counts as
            ' not yet amortised.
            sSql = dbHelper.GetSelectQuery(TableName) & " where TillDate <= '" & pForDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                    " and (IsAmortised is null or IsAmortised= 0)"
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToAmortiseForDate", gModuleName, True)
        End Try
    End Function
End Class
