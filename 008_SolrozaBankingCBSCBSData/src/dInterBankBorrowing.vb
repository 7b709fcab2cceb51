' Loads every InterBankBorrowing row with no filter and saves the edited table back through
' UpdateDataTable.
Option Strict Off
Option Explicit On

Public Class dInterBankBorrowing
    Inherits DataCommon
    Private Const TableName As String = "InterBankBorrowing"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInterBankBorrowing"
    Public Sub New()
        MyBase.New()
    End Sub
    Public Function GetRecord() As DataTable
        Dim dt As DataTable = Nothing
        Dim sSql As String
        Try
            ' There is no WHERE clause, so the returned table holds all rows. An empty table
            ' yields a DataTable with columns and no rows.
            sSql = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM InterBankBorrowing"
            dt = OpenDataTable(sSql, TableName, True)
            Return dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim blnRetValue As Boolean = False
        Try

            ' Passes on UpdateDataTable's result. Failures are rethrown through LANVOVEXError.
            blnRetValue = UpdateDataTable(dt, True)
            Return blnRetValue

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
