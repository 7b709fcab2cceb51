' Reads OLTASTransactions rows by their numeric auto key and saves a DataTable the caller has
' edited, filling in the auto key of new rows itself.
Option Strict Off
Option Explicit On
Public Class dOLTASTransactions
    Inherits Solroza.Banking.CBS.CBSData.DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOLTASTransactions"
    Protected Const TableName As String = "OLTASTransactions"
    Public Function GetRecord(ByVal pAuto As Int32, Optional ByRef sQuery As System.Object = Nothing) As DataTable
        Try
            Dim sSql As String
            If IsNothing(sQuery) Then
                sSql = "Select * from OLTASTransactions where auto=" & pAuto
            Else
                sSql = sQuery
            End If
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim result As Boolean
            ' Add the missing primary key
            Dim newValue As Double
            ' The next key is fetched once per save and counted up locally, so if it is 50 and
            ' three rows were added they get 50, 51 and 52; modified and deleted rows keep their
            ' keys.
            newValue = GetNextAutoNo(TableName)
            For Each row As DataRow In rs.Rows
                If row.RowState = DataRowState.Added Then
                    row("auto") = newValue
                    newValue = newValue + 1
                End If
            Next
            result = UpdateDataTable(rs)
            Return result
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
