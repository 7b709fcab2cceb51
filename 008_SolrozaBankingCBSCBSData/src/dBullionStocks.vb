' Reads and saves rows of the BullionStocks table through data-access helpers inherited from
' DataCommon. Each read builds SELECT text from the table's field list and opens it as a
' DataTable. A caller edits that table and hands it to InsertUpdateRecord to save it. Every method
' wraps any failure with LANVOVEXError and the module name, then rethrows. Option Strict Off lets
' the scalar count convert to Long without a cast.
Option Strict Off
Option Explicit On

Public Class dBullionStocks
    Inherits DataCommon
    Private Const TableName As String = "BullionStocks"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBullionStocks"
    Public Sub New()
        MyBase.New()
    End Sub
    Public Function GetRecord(ByVal pBullionType As Short, ByVal pValueDate As Date) As DataTable
        Dim dt As DataTable = Nothing
        Dim sSql As String
        Try
            ' Date.MinValue means no date. The caller gets an empty table with the BullionStocks
            ' columns.
            If pValueDate = Date.MinValue Then
                sSql = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM BullionStocks WHERE 1=2 "
            Else
                ' A stock row is picked by bullion type and value date together, with the date
                ' written as a quoted SQL literal by GetDateStringForSQL.
                sSql = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM BullionStocks WHERE BullionType=" & pBullionType & " AND ValueDate='" & GetDateStringForSQL(pValueDate, False) & "' "
            End If
            dt = OpenDataTable(sSql, TableName, True)
            Return dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim blnRetValue As Boolean = False
        Try

            ' The result is whatever UpdateDataTable reports, and it is passed straight back to
            ' the caller.
            blnRetValue = UpdateDataTable(dt, True)
            Return blnRetValue

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    '########################################################
    'For Day End
    Public Function GetRecordForDayBegin(ByVal pBullionType As Short) As DataTable
        ' Unlike GetRecord there is no date filter, so the caller sees every dated row for the
        ' type, and an unknown type gives an empty table.
        Dim dt As DataTable = Nothing
        Dim sSql As String
        Try
            ' All stock rows for the type, newest ValueDate first, so row 0 is the latest.
            sSql = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM BullionStocks WHERE BullionType=" & pBullionType & " ORDER BY ValueDate DESC"
            dt = OpenDataTable(sSql, TableName, True)
            Return dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function IsBullionStockExists(ByVal pBullionType As Short) As Boolean
        Dim blnRetValue As Boolean = False
        Dim ssql As String
        Dim lCount As Long
        Try
            ' True when any stock row exists for the type, whatever its date. Zero rows gives
            ' False.
            ssql = "SELECT COUNT(*) FROM BullionStocks WHERE BullionType=" & pBullionType
            ' COUNT(*) always yields one row, so the scalar is a number even when nothing matches.
            lCount = ExecuteScalar(ssql, True)
            If lCount > 0 Then
                blnRetValue = True
            End If
            Return blnRetValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsBullionStockExists", gModuleName, True)
        End Try
    End Function
End Class
