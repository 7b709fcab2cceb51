' Reads and saves rows of the DDAsciiImpLog table, keyed by its auto column.
Option Explicit On
Public Class dDDAsciiImpLog
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDDAsciiImpLog"
    Protected Const TableName As String = "DDAsciiImpLog"

    ''' <summary>
    ''' A blank or whitespace sQuery selects the row whose auto equals auto_Renamed; any other
    ''' sQuery runs as given and auto_Renamed is ignored.
    ''' </summary>
    Public Function GetRecord(ByRef auto_Renamed As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim mSql As String
            If sQuery.Trim = "" Then
                mSql = dbHelper.GetSelectQuery(TableName) & " where auto = " & auto_Renamed
            Else
                mSql = sQuery
            End If
            GetRecord = OpenDataTable(mSql, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim mAutoNo As Integer
            ' Added rows get consecutive auto values starting from GetNextAutoNo, e.g. next number
            ' 10 and three new rows give 10, 11 and 12; modified rows keep theirs.
            mAutoNo = GetNextAutoNo(TableName)
            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = mAutoNo
                    mAutoNo = mAutoNo + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

End Class
