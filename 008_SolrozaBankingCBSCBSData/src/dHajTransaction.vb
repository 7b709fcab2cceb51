''' <summary>
''' Reads and writes Haj transaction rows, each linked to a daily entry through RefDailyAutoNo.
''' InsertUpdateRecord saves rows as given, so GetAutoNo supplies the next Auto for new rows. Reject
''' gives every row linked to a daily entry status 9, and GetList then leaves those rows out.
''' </summary>
Public Class dHajTransaction
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dHajTransaction"
    ' Table related Constants
    Protected Const TableName As String = "TrnHajTransactions"

    Public Function GetRecord(ByVal pCode As Integer) As DataTable
        Try
            Dim sSQL As String = dbHelper.GetSelectQuery(TableName) & " where Auto=" & pCode
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim sSQL As String
            ' A null status counts as 0, so only rows marked 9, such as those set by Reject, are
            ' excluded.
            sSQL = dbHelper.GetSelectQuery(TableName) & " where  " & GetIsNullForSQL() & "(status,0)<>9"
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    Public Function GetAutoNo() As Integer
        Try
            Dim sSql As String
            Dim BookDt As DataTable
            ' Numbering covers the whole table: with Auto values up to 41 the result is 42. An
            ' empty table makes MAX yield NULL, so 1 is returned.
            sSql = "SELECT MAX(Auto) + 1 FROM  TrnHajTransactions"
            BookDt = OpenDataTable(sSql, TableName)
            If IsDBNull(BookDt.Rows(0)(0)) Then
                GetAutoNo = 1
                Exit Function
            End If
            GetAutoNo = BookDt.Rows(0)(0)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName)
        End Try
    End Function

    Public Function GetRecordByDailyAutoNo(ByVal DailyAutoNo As Long) As Integer
        Try
            Dim sSql As String
            Dim BookDt As New DataTable
            sSql = "SELECT Auto FROM  TrnHajTransactions WHERE  RefDailyAutoNo = " & DailyAutoNo
            BookDt = OpenDataTable(sSql, TableName)
            ' Only the first row's Auto is returned. When nothing matches, the function ends
            ' without assigning and returns 0.
            If BookDt.Rows.Count > 0 Then
                GetRecordByDailyAutoNo = BookDt.Rows(0)(0)
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAutoNo", gModuleName)
        End Try
    End Function

    Public Function GetRecordByDailyAutoNoTrnDate(ByVal DailyAutoNo As Long, ByVal TrnDate As Object) As DataTable
        Try
            Dim sSql As String
            ' TrnDate goes through CDate, so it must hold a date or a string CDate accepts.
            ' Otherwise the conversion throws and the error is wrapped like any other.
            sSql = dbHelper.GetSelectQuery(TableName) & " WHERE  RefDailyAutoNo = " & DailyAutoNo _
                            & " and  TrnDate = '" & CDate(TrnDate).ToString(SQLDATEFORMAT) & "'  "
            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAutoNoTrnDate", gModuleName)
        End Try
    End Function

    Public Function Reject(ByVal DailyAutoNo As Integer) As Boolean
        Try
            Dim sSql As String
            ' Every row linked to the daily entry is rejected at once, and True is returned
            ' whenever the update does not throw.
            sSql = "update TrnHajTransactions set status=9 where RefDailyAutoNo=" & DailyAutoNo
            ExecuteQuery(sSql, True)
            Reject = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        End Try
    End Function


End Class
