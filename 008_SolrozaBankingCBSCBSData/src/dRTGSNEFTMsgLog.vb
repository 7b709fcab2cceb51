' Stores and reads the RTGS/NEFT message log. Each row's Auto number is assigned in code before
' saving, and both readers select the field list that dbHelper.GetFieldNames gives for the table.
Imports System.Data
Imports Solroza.Banking.CBS.Enums

Public Class dRTGSNEFTMsgLog
    Inherits DataCommon
    Private Const TableName As String = "RTGSNEFTMSGLOG"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRTGSNEFTMsgLog"

    Public Function GetRecord(ByVal pAuto As Long) As DataTable
        Dim sQuery As String
        GetRecord = Nothing
        Try
            ' Looks up the row by its Auto number, the key the log class writes.
            sQuery = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE Auto={1}  ", TableName, pAuto)
            GetRecord = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        InsertUpdateRecord = False
        Dim pAuto As Long
        Try
            For Each dRow As DataRow In dt.Rows
                If dRow.RowState = DataRowState.Added Then
                    ' Only the first added row asks GetNextAutoNo for a number, and later added
                    ' rows count up from it. If it returns 500, three new rows get 500, 501 and
                    ' 502. Rows that are not new keep their Auto.
                    If pAuto = 0 Then pAuto = GetNextAutoNo(TableName, "Auto")
                    dRow("Auto") = pAuto
                    pAuto = pAuto + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim sQuery As String
        GetList = Nothing
        Try
            ' Returns the whole log ordered by Auto, with no filter.
            sQuery = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} Order By Auto  ", TableName)
            GetList = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

End Class
