' Data access for CommemoCustIsuueTrn rows, which can be found by their Auto key or by their
' DailyAuto reference. The GetRecord and GetRecordDaily lookups skip rows with Status 9, while
' GetRecordByDailyAutoNo reads without that filter and returns only an Auto value.
' InsertUpdateRecord takes its keys from the base class's GetNextAutoNo. GetUnAuthorisedList
' returns the pending, unauthorised rows of one branch.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Public Class dCommemoCustIsuueTrn : Inherits DataCommon
    Private Const TableName As String = "CommemoCustIsuueTrn"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCommemoCustIsuueTrn"

    Public Function GetRecord(ByVal AutoNo As Integer) As DataTable
        Dim rs As DataTable = Nothing
        Try

            Dim strsql As String = dbHelper.GetSelectQuery(TableName) &
                                        " WHERE Auto= " & AutoNo & " AND " & GetIsNullForSQL() & "(Status,0) <> 9 "
            rs = OpenDataTable(strsql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordDaily(ByVal DailyAutoNo As Integer) As DataTable
        Dim rs As DataTable = Nothing
        Try

            Dim strsql As String = dbHelper.GetSelectQuery(TableName) &
                                        " WHERE DailyAuto= " & DailyAutoNo & " AND " & GetIsNullForSQL() & "(Status,0) <> 9 "
            rs = OpenDataTable(strsql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordDaily", gModuleName, True)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim bOK As Boolean = False
        Try
            Dim dTrnNumber As Long
            Dim rNewRow As DataRow
            For Each rNewRow In dt.Rows
                If rNewRow.RowState = DataRowState.Added Then
                    ' The next number is fetched only when the first added row is reached, so a
                    ' save containing only edits runs no key query. Later added rows take
                    ' consecutive values from that start.
                    If dTrnNumber = 0 Then
                        dTrnNumber = GetNextAutoNo(TableName)
                    End If
                    rNewRow.Item("Auto") = dTrnNumber
                    dTrnNumber += 1
                End If
            Next
            bOK = UpdateDataTable(dt, True)
            Return bOK
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetUnAuthorisedList(ByVal BranchID As Integer, ByVal TrnDate As Date) As DataTable
        Dim rs As DataTable = Nothing
        Try
            ' Date.MinValue, the value of an unset Date, returns Nothing before any query runs, so
            ' callers must handle a Nothing result.
            If IsNothing(TrnDate) OrElse TrnDate = Date.MinValue Then
                rs = Nothing
                Exit Function
            End If
            ' Rows are chosen only by status 0, unauthorised state and BranchCode.
            Dim strsql As String = " select  Auto,DailyAuto,CommemoCode,BranchCode,TrnDate,NoOfUnits,Amount,IncomeAmount " & _
                                   " from CommemoCustIsuueTrn where " & GetIsNullForSQL() & "(Status,0) = 0 and " _
                                   & GetIsNullForSQL() & "(Authorised,0) = 0 and BranchCode = " & BranchID
            rs = OpenDataTable(strsql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the Auto of the first row with this DailyAuto, regardless of status. When no row
    ''' matches, the function ends without a Return and Visual Basic gives 0.
    ''' </summary>
    Public Function GetRecordByDailyAutoNo(ByVal DailyAutoNo As Integer) As Integer
        Try
            Dim rs As New DataTable
            Dim strsql As String = "SELECT Auto,NoofUnits,CommemoCode FROM  CommemoCustIsuueTrn WHERE  DailyAuto = " & DailyAutoNo
            rs = OpenDataTable(strsql, TableName, True)
            If rs.Rows.Count > 0 Then
                ' Item(0) is Auto because Auto is the first column in the SELECT list.
                Return rs.Rows(0).Item(0)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAutoNo", gModuleName, True)
        End Try
    End Function
End Class
