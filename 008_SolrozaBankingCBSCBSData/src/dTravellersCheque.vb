' Saves travellers' cheque rows and fetches them by the cashier entry or daily entry they refer
' to. Both lookups build their SQL with String.Format, filling in the table name, the branch, the
' date text from GetDateStringForSQL and the auto number.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class dTravellersCheque
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTravellersCheque"

    Protected Const TableName As String = "TravellersCheque"

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch e As Exception
            Throw basGen.LANVOVEXError(e, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    Public Function GetRecordByCashierAuto(ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pCashierAuto As Long) As DataTable
        Try
            Dim nSQLString As String
            ' The field list is joined into the format string before String.Format runs. Only the
            ' placeholders {0} to {3} are filled: the table, BranchCode, the quoted TrnDate and
            ' RefCashierAutoNo.
            nSQLString = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE BranchCode={1} AND TrnDate='{2}' AND RefCashierAutoNo={3}", TableName, pBranchCode, GetDateStringForSQL(pTrnDate, False), pCashierAuto)
            GetRecordByCashierAuto = OpenDataTable(nSQLString, TableName, True)
        Catch e As Exception
            Throw basGen.LANVOVEXError(e, "GetRecordByCashierAuto", gModuleName, True)
        End Try
    End Function


    Public Function GetRecordByDailyAuto(ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pDailyAuto As Long) As DataTable
        Try
            Dim nSQLString As String
            ' A null date drops the TrnDate condition, so the match is on TransBrCode and
            ' DailyAutoNo across every date. This lookup filters on TransBrCode, whereas
            ' GetRecordByCashierAuto filters on BranchCode.
            If IsDateNull(pTrnDate) Then
                nSQLString = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE TransBrCode={1} AND DailyAutoNo={2}", TableName, pBranchCode, pDailyAuto)
            Else
                nSQLString = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE TransBrCode={1} AND TrnDate='{2}' AND DailyAutoNo={3}", TableName, pBranchCode, GetDateStringForSQL(pTrnDate, False), pDailyAuto)
            End If
            GetRecordByDailyAuto = OpenDataTable(nSQLString, TableName, True)
        Catch e As Exception
            Throw basGen.LANVOVEXError(e, "GetRecordByDailyAuto", gModuleName, True)
        End Try
    End Function


End Class
