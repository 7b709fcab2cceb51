' Reads, saves and rejects TrnCrossCurrency rows tied to a DailyAuto or a ScrollID. Rejection
' never deletes: it sets Status to 9, and GetRecord leaves status-9 rows out, so rejected rows
' drop out of later reads. A date of Date.MinValue gives an empty result set from GetRecord and an
' immediate True from both reject methods.
Option Explicit On

Imports System
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.CBSFunctions
Public Class dTrnCrossCurrency
    Inherits DataCommon
    Private Const TableName As String = "TrnCrossCurrency"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnCrossCurrency"
    'To get an empty resul set of TrnCrossCurrency
    Function GetRecord(ByVal BranchID As Integer, ByVal TrnDate As Date, ByVal AutoNo As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Dim sCrossQuery As String
        Try
            ' WHERE 1=2 matches nothing, so an unset date returns a table with the
            ' TrnCrossCurrency columns and no rows, to which new rows can be added and saved.
            If IsNothing(TrnDate) OrElse TrnDate = Date.MinValue Then
                sCrossQuery = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM TrnCrossCurrency WHERE 1=2"
            Else
                ' A NULL Status counts as 0 here, so rows never given a status are still returned.
                sCrossQuery = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM TrnCrossCurrency " & _
                "WHERE DailyAuto={0} AND TrnDate='{1}' AND BranchCode={2} AND " & GetIsNullForSQL() & "(Status,0) <> 9 ", _
                AutoNo, GetDateStringForSQL(TrnDate, False), BranchID)
            End If
            dt = OpenDataTable(sCrossQuery, TableName, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "GetRecord", gModuleName, True)
        End Try
        Return dt
    End Function
    Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim blnSaved As Boolean = False
        Try
            ' Rows are written as they stand; no key or number is assigned before the update.
            blnSaved = UpdateDataTable(dt, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return blnSaved
    End Function
    'To Reject the Entry
    Function RejectEntry(ByVal BranchID As Integer, ByVal TrnDate As Date, ByVal AutoNo As Integer) As Boolean
        Dim blnDeleted As Boolean = False
        Dim sQuery As String
        Try
            If IsNothing(TrnDate) OrElse TrnDate = Date.MinValue Then
                Return True
            Else
                ' Every row for the DailyAuto, date and branch is marked 9 in one statement, and
                ' True is returned once the statement runs, even if it matched no rows.
                sQuery = String.Format("UPDATE TrnCrossCurrency SET Status=9 WHERE DailyAuto={0} AND TrnDate='{1}' " & _
                "AND BranchCode={2} ", AutoNo, GetDateStringForSQL(TrnDate, False), BranchID)
                ExecuteQuery(sQuery, True, 180)
                blnDeleted = True
            End If
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "RejectEntry", gModuleName, True)
        End Try
        Return blnDeleted
    End Function
    'To Reject cross currency entries for a batch
    Function RejectTransferBatch(ByVal TrnDate As Date, ByVal ScrollID As Integer) As Boolean
        Dim blnDeleted As Boolean = False
        Dim sSQL As String
        Try
            If IsNothing(TrnDate) OrElse TrnDate = Date.MinValue Then
                Return True
            Else
                ' Matches on ScrollID and date only, so rows of that scroll in any branch are
                ' marked 9.
                sSQL = String.Format("UPDATE TrnCrossCurrency SET Status=9 WHERE ScrollID={0} AND TrnDate='{1}' ", _
                ScrollID, GetDateStringForSQL(TrnDate, False))
                ExecuteQuery(sSQL, True, 180)
                blnDeleted = True
            End If
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "RejectTransferBatch", gModuleName, True)
        End Try
        Return blnDeleted
    End Function
End Class
