' Reads and saves TrnCPCS rows through DataCommon's query and update helpers. Rows are fetched
' either by their Auto number or by a DailyAuto, branch and transaction date. Before the whole
' table is written back, new rows get consecutive Auto numbers from a single GetNextAutoNo lookup.
Option Explicit On

Imports System
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.CBSFunctions


Public Class dTrnCPCS
    Inherits DataCommon

    Private Const TableName As String = "TrnCPCS"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnCPCS"

    'To get the CPCS List for a particular reconciliation
    Function GetRecord(ByVal pAutoNo As Long) As DataTable
        Dim dt As DataTable = Nothing

        Try
            Dim sQuery As String = dbHelper.GetSelectQuery(TableName) & " WHERE Auto=" & pAutoNo
            dt = OpenDataTable(sQuery, TableName, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "GetRecord", gModuleName, True)
        End Try

        Return dt
    End Function
    'Recordset of Transactions turned into TrnCPCS records
    Function GetRecord(ByVal pDailyAuto As Integer, ByVal pBranchCode As Integer, ByVal pTrnDate As Date) As DataTable
        Dim dt As DataTable = Nothing
        Dim sQuery As String

        Try
            ' A date of Date.MinValue means no transaction is chosen, so the lookup falls back to
            ' the Auto=0 query rather than filtering on an unset date.
            If pTrnDate = Date.MinValue Then
                dt = GetRecord(0L)
            Else
                sQuery = dbHelper.GetSelectQuery(TableName) & " WHERE DailyAuto=" & pDailyAuto & " AND BranchCode=" & _
                pBranchCode & " AND TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "'"
                dt = OpenDataTable(sQuery, TableName, True)
            End If
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "GetRecord", gModuleName, True)
        End Try

        Return dt
    End Function
    'To Save the CPCS records
    Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim blnSaved As Boolean = False
        Dim lAuto As Long

        Try
            For Each r As DataRow In dt.Rows
                If r.RowState = DataRowState.Added Then
                    ' The next free Auto is fetched once, on the first added row, and later added
                    ' rows count up from it. For example, a lookup of 50 gives three new rows 50,
                    ' 51 and 52, while modified rows keep their Auto.
                    If lAuto = 0 Then lAuto = GetNextAutoNo(TableName, "Auto")
                    r("Auto") = lAuto : lAuto = lAuto + 1
                End If
            Next
            blnSaved = UpdateDataTable(dt, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "InsertUpdateRecord", gModuleName, True)
        End Try

        Return blnSaved
    End Function
End Class
