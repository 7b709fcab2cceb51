' Reads and saves rows of the TrnPensionPayment table through the shared DataCommon helpers.
' Lookups build a SQL string, or take one from the caller, and hand it to OpenDataTable; saves go
' through UpdateDataTable. New rows get their Auto key in InsertUpdateRecord just before the save,
' so callers leave that column for it to fill. Every failure is rethrown wrapped by LANVOVEXError,
' together with the method name and module name.
Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports Functions

Public Class dTrnPensionPayment
	Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnPensionPayment"
    Protected Const TableName As String = "TrnPensionPayment"

    Public Sub New()
        MyBase.New()
    End Sub
    Public Function GetRecord(ByVal pAuto As Integer, _
                           Optional ByVal sQuery As String = "") As DataTable
        Try
            Dim sQuery1 As String

            ' A blank or whitespace-only sQuery means the default query by Auto is built;
            ' otherwise the caller's SQL runs exactly as given.
            If sQuery.Trim = "" Then
                sQuery1 = "Select " & dbHelper.GetFieldNames(TableName) & " from TrnPensionPayment Where Auto=" & pAuto
            Else
                sQuery1 = sQuery
            End If
            GetRecord = OpenDataTable(sQuery1, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordByDailyAuto(ByVal pDailyAuto As Integer, ByVal pTrnDate As Date, _
                                            ByVal pBranchCode As Integer, _
                               Optional ByVal sQuery As String = "") As DataTable
        Try
            Dim sQuery1 As String

            ' The default lookup needs the date, DailyAuto and branch to match together, so the
            ' same DailyAuto on another date or branch is not returned.
            If sQuery.Trim = "" Then
                sQuery1 = "Select " & dbHelper.GetFieldNames(TableName) & " from TrnPensionPayment Where TrnDate='" & _
                            GetDateStringForSQL(pTrnDate, False) & "' And DailyAuto=" & pDailyAuto & " And BranchCode=" & _
                            pBranchCode
            Else
                sQuery1 = sQuery
            End If
            GetRecordByDailyAuto = OpenDataTable(sQuery1, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        'To Save or Update Record
        Dim NextAutoIncrementNo As Integer
        Try


            ' Keys are handed out in sequence from a single fetch: if GetNextAutoNo returns 50 and
            ' the table holds three Added rows, they get 50, 51 and 52, while modified or deleted
            ' rows keep their existing Auto.
            NextAutoIncrementNo = GetNextAutoNo(TableName)

            Dim dRow As DataRow
            For Each dRow In dt.Rows
                If (dRow.RowState = DataRowState.Added) Then
                    dRow.Item("Auto") = NextAutoIncrementNo
                    NextAutoIncrementNo = NextAutoIncrementNo + 1
                End If
            Next

            InsertUpdateRecord = UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetList(ByVal pBranchCode As Integer, _
                            ByVal pFromTrnDate As Date, ByVal pToTrnDate As Date) As DataTable
        Try
            Dim sQuery As String
            ' Between includes both end dates, so a single-day list passes the same date as both
            ' from and to.
            sQuery = "select * from TrnPensionPayment where BranchCode = " & pBranchCode & " And " & _
                    "TrnDate Between '" & GetDateStringForSQL(pFromTrnDate, False) & "' and '" & _
                    GetDateStringForSQL(pToTrnDate, False) & "' "

            GetList = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

End Class
