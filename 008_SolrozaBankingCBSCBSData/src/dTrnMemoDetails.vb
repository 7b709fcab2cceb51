''' <summary>
''' Reads and saves TRNMEMODETAILS rows, either by a single auto key or by DailyAuto, branch and
''' transaction date. InsertUpdateRecord assigns keys to new rows before the batch save through
''' UpdateDataTable.
''' </summary>
Public Class dTrnMemoDetails
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnMemoDetails"

    Protected Const TableName As String = "TRNMEMODETAILS"

    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' A blank or whitespace sQuery selects by auto. Otherwise the caller's SQL runs, and
            ' the chosen text stays in the ByRef sQuery.
            If sQuery.Trim = "" Then
                sQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from TRNMEMODETAILS where auto=" & lgAuto

            Else
                sQuery = sQuery
            End If
            GetRecord = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim blnTrans As Boolean
        Dim dr As DataRow
        Try
            ' Only Added rows get a fresh auto from GetNextAutoNo, one call per row, so edited
            ' rows keep their keys. This must happen before UpdateDataTable inserts them.
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = GetNextAutoNo("TrnMemoDetails")
                End If
            Next

            blnTrans = UpdateDataTable(rs, True)
            InsertUpdateRecord = blnTrans
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByDailyAuto(ByVal lgDailyAuto As Integer, ByVal lgBranchId As Integer, ByVal vTrnDate As Object) As DataTable
        Dim strSql As String = ""
        Try
            strSql = "select " & dbHelper.GetFieldNames(TableName) & " from TRNMEMODETAILS" & " Where " & "DailyAuto=" & lgDailyAuto & " And BranchCode=" & lgBranchId & " And TrnDate='" & GetDateStringForSQL(vTrnDate, False) & "'"

            GetRecordByDailyAuto = OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "", gModuleName, True)
        End Try
    End Function

End Class
