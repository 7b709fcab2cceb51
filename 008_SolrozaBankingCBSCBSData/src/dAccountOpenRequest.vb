' Reads AccountOpenRequest rows by Code and saves a DataTable of them back, giving each newly
' added row the next free Code before the write.
Imports System
Imports System.Data
Imports Solroza.Banking.CBS

Public Class dAccountOpenRequest
    Inherits DataCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAccountOpenRequest"
    Const TableName As String = "AccountOpenRequest"

    Public Function GetRecord(ByVal pCode As Integer) As DataTable
        Try
            Dim pSelectQuery As String
            pSelectQuery = dbHelper.GetSelectQuery(TableName) + " where Code = " + CStr(pCode)
            GetRecord = OpenDataTable(pSelectQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim pNextCodeNo As Integer
            ' The next Code is fetched even when the table holds no added rows.
            pNextCodeNo = GetNextCodeNo(TableName)
            ' Added rows get consecutive codes in table order, for example 40 and 41 when the next
            ' code is 40, while modified rows keep their own Code.
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Code") = pNextCodeNo
                    pNextCodeNo = pNextCodeNo + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
