' Reads and saves ParticularChangeLog rows through DataCommon. GetRecord appends an Auto filter to
' the select statement from dbHelper.GetSelectQuery, and InsertUpdateRecord numbers added rows
' before saving them with UpdateDataTable. Failures are rethrown through basGen.LANVOVEXError.
Imports Solroza.Banking.CBS.Functions

Public Class dParticularChangeLog
    Inherits DataCommon

    Private Const TableName As String = "ParticularChangeLog"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dParticularChangeLog"

    Public Function GetRecord(ByVal pAutoNo As Integer) As DataTable

        Dim rs As DataTable = Nothing
        Try
            Dim sSql As String = dbHelper.GetSelectQuery(TableName) & _
                " WHERE Auto=" & pAutoNo

            rs = OpenDataTable(sSql, TableName, True)
            Return rs

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Dim bResult As Boolean = False
        Dim lgAutoNo As Integer
        Try

            For Each r As DataRow In dt.Rows
                If r.RowState = DataRowState.Added Then
                    ' GetNextAutoNo is called only when the first added row is met, so a table
                    ' with no new rows saves without fetching a number. Later added rows continue
                    ' the sequence, for example 7, 8 and 9.
                    If lgAutoNo = 0 Then
                        lgAutoNo = GetNextAutoNo(TableName, "Auto")
                    End If
                    r("Auto") = lgAutoNo
                    lgAutoNo = lgAutoNo + 1
                End If
            Next
            ' Modified and deleted rows go to UpdateDataTable unchanged, together with the newly
            ' numbered added rows.
            bResult = UpdateDataTable(dt, True)


            Return bResult
        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


End Class
