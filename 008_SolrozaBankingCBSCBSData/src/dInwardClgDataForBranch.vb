' Reads InwardClgDataForBranch rows by Auto or by a caller-supplied query, and saves tables after
' numbering their new rows with consecutive Auto values.
Option Strict Off
Option Explicit On
Imports System.Transactions

Public Class dInwardClgDataForBranch
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInwardClgDataForBranch"
    Protected Const TableName As String = "InwardClgDataForBranch"

    Public Function GetRecord(ByVal lgAuto As Integer, _
                              Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim rs As DataTable
        Dim strSQLQuery As String
        Try
            ' A supplied sQuery is run verbatim and lgAuto is ignored.
            If IsNothing(sQuery) Then
                strSQLQuery = dbHelper.GetSelectQuery(TableName) & " where auto=" & lgAuto
            Else
                strSQLQuery = sQuery
            End If
            rs = OpenDataTable(strSQLQuery, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName, True)
        End Try
        GetRecord = rs
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim tAuto As Long
        Dim drRow As DataRow
        Try
            ' GetNextAutoNo is called once per save, and only Added rows are numbered from it. If
            ' it returns 500 and three rows were added, they get 500, 501 and 502, while modified
            ' or deleted rows keep their Auto.
            tAuto = GetNextAutoNo(TableName)
            For Each drRow In rs.Rows
                If drRow.RowState = DataRowState.Added Then
                    drRow("Auto") = tAuto
                    tAuto = tAuto + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


End Class
