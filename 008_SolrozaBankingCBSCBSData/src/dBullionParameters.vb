' Reads and saves the parameter row for one bullion type, loading by BullionType and writing edits
' back through UpdateDataTable.
Option Strict Off
Option Explicit On

Public Class dBullionParameters
    Inherits DataCommon
    Private Const TableName As String = "BullionParameters"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBullionParameters"
    Public Sub New()
        MyBase.New()
    End Sub
    Public Function GetRecord(ByVal pBullionType As Short) As DataTable
        Dim dt As DataTable = Nothing
        Dim sSql As String
        Try
            ' The column list comes from dbHelper for this table, and the bullion type goes into
            ' the SQL as a number. A type with no row gives an empty table.
            sSql = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM BullionParameters WHERE BullionType= " & pBullionType & " "
            dt = OpenDataTable(sSql, TableName, True)

            Return dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim blnRetValue As Boolean = False
        Try

            ' Passes on UpdateDataTable's result. Failures are wrapped by LANVOVEXError under this
            ' method's name.
            blnRetValue = UpdateDataTable(dt, True)
            Return blnRetValue

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
