' Reads and saves rows of TDSCorrectionQueue. Rows can be looked up by their own auto key, or as
' the still-unauthorised corrections for one original TDS entry. Column lists come from
' dbHelper.GetFieldNames, so the queries follow the table's defined fields. Before saving,
' InsertUpdateRecord gives each newly added row the next auto numbers.
Option Strict Off
Option Explicit On

Public Class dTDSCorrectionQueue
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTDSCorrectionQueue"

    Protected Const TableName As String = "TDSCorrectionQueue"

    Public Function GetRecordByTDSAuto(ByVal pTDSAutoNo As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            If IsNothing(sQuery) Then
                ' A correction counts as pending when authorised is 0 or null, so authorised
                ' entries are excluded.
                sSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from TDSCorrectionQueue where TDSOrgAutoNo = " & pTDSAutoNo _
                      & " and (authorised=0 or authorised is null)"
            Else
                ' A supplied sQuery is used as is, and pTDSAutoNo is ignored.
                sSQL = sQuery
            End If
            GetRecordByTDSAuto = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByTDSAuto", gModuleName, True)
        End Try
    End Function

    Public Function GetRecord(ByVal pAutoNo As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            If IsNothing(sQuery) Then
                sSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from TDSCorrectionQueue where auto = " & pAutoNo
            Else
                sSQL = sQuery
            End If
            GetRecord = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim lAuto As Double
            Dim nr As DataRow

            ' One starting number is fetched, and added rows are numbered consecutively in table
            ' order. For example, if GetNextAutoNo returns 101, three added rows get 101, 102 and
            ' 103. Modified or deleted rows keep their existing auto values.
            lAuto = GetNextAutoNo(TableName)
            For Each nr In rs.Rows
                If nr.RowState = DataRowState.Added Then
                    nr.Item("auto") = lAuto
                    lAuto = lAuto + 1
                End If
            Next


            InsertUpdateRecord = UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
