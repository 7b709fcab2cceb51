' Reads and saves rows of the ChequeBookDeleteHistory table. GetRecord fetches rows by their Auto
' key or by a query the caller supplies. InsertUpdateRecord numbers each newly added row from the
' next free Auto value, then writes the table back.
Option Strict On
Option Explicit On

Imports System.Data.OracleClient
Imports VB = Microsoft.VisualBasic
Imports Ctlib.clsCommon
Imports Ctlib.ctlDatabase
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dChequeBookDeleteHistory
    Inherits DataCommon

    'Const Declaration
    Private Const TableName As String = "ChequeBookDeleteHistory"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChequeBookDeleteHistory"

    ''' <summary>
    ''' When sQuery is blank, the select is built by Auto number and handed back to the caller
    ''' through the ByRef parameter. A non-blank sQuery is run unchanged, and pAuto is ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where auto=" & pAuto
            End If

            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim dr As DataRow
        ' The next free number is fetched outside the Try, so an error here is not wrapped by
        ' LANVOVEXError.
        Dim nNextAutoNo As Integer = GetNextAutoNo(TableName)

        Try
            For Each dr In dt.Rows
                ' Only added rows take numbers, in row order. If the next free number is 10, two
                ' added rows get 10 and 11, and modified rows keep their Auto.
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = nNextAutoNo
                    nNextAutoNo = nNextAutoNo + 1
                End If
            Next

            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

End Class
