''' <summary>
''' Reads and saves rows of trnDirectChargesEntry, using the select text that
''' dbHelper.GetSelectQuery supplies for the table. A row is found either by its own Auto or by the
''' daily transaction it belongs to, matched on DailyAuto, branch and date. InsertUpdateRecord
''' numbers new rows from one starting value fetched through GetNextAutoNo and saves the whole table
''' in a single UpdateDataTable call.
''' </summary>
Public Class dTrnDirectChargesEntry
    Inherits DataCommon

#Region "Constants"
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnDirectChargesEntry"
    Protected Const TableName As String = "trnDirectChargesEntry"
#End Region

    Public Function GetRecord(ByVal pAutoNo As Long) As DataTable
        Dim dt As DataTable = Nothing

        Try
            Dim strSql As String = dbHelper.GetSelectQuery(TableName) & " WHERE Auto=" & pAutoNo
            dt = OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return dt
    End Function
    Public Function GetRecord(ByVal pDailyAuto As Integer, ByVal pBranchCode As Integer, ByVal pTrnDate As DateTime) As DataTable
        Dim dt As DataTable = Nothing
        Try

            ' A date left at its default value skips the daily lookup and delegates to
            ' GetRecord(0L). That returns the table's columns together with any rows whose Auto is
            ' 0.
            If pTrnDate = Nothing Then
                dt = GetRecord(0L)
            Else
                Dim strSql As String = dbHelper.GetSelectQuery(TableName) & " WHERE DailyAuto=" & pDailyAuto & " AND BranchCode=" & pBranchCode & _
                                        " AND TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "'"
                dt = OpenDataTable(strSql, TableName, True)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return dt
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim bytRetValue As Boolean = False
        Dim lAutoNo As Long
        Try
            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' lAutoNo starts at 0, so the first added row fetches the next number once and
                    ' later added rows count on from it. Three new rows with a next number of 10
                    ' get 10, 11 and 12, while unchanged or modified rows keep their Auto.
                    If lAutoNo = Nothing Then
                        lAutoNo = GetNextAutoNo(TableName, "Auto")
                    End If
                    dr.Item("Auto") = lAutoNo
                    lAutoNo = lAutoNo + 1
                End If
            Next
            bytRetValue = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return bytRetValue
    End Function
End Class
