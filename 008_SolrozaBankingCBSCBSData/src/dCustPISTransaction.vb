' Reads and saves rows of the CustPISTransaction table: one row by Auto, one row by branch, date
' and daily number, or a branch's unauthorised rows for a date. Every query leaves out rows whose
' Status is 9, and a null Status counts as 0. InsertUpdateRecord numbers new rows before saving
' the whole DataTable. Any exception is wrapped by LANVOVEXError with the method and module names
' and thrown again.
Imports Solroza.Banking.CBS.Enums

Public Class dCustPISTransaction : Inherits DataCommon

    Private Const TableName As String = "CustPISTransaction"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustPISTransaction"

    ''' <summary>
    ''' Matches on the Auto column alone, with no branch or date in the filter.
    ''' </summary>
    Public Function GetRecord(ByVal AutoNo As Integer) As DataTable
        Dim rs As DataTable = Nothing
        Dim sQuery As String

        Try
            sQuery = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM CustPISTransaction " & _
                                   "WHERE Auto={0} AND " & GetIsNullForSQL() & "(Status,0) <> 9 ", _
                                    AutoNo)

            rs = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return rs
    End Function

    Public Function GetRecord(ByVal BranchID As Integer, _
                              ByVal TrnDate As Date, ByVal DailyAutoNo As Integer) As DataTable
        Dim rs As DataTable = Nothing
        Dim sQuery As String

        Try
            ' A Date argument passed as Nothing arrives as Date.MinValue, so the second test is
            ' the one that catches a missing date. The WHERE 1=2 query then returns the column
            ' list with no rows.
            If IsNothing(TrnDate) OrElse TrnDate = Date.MinValue Then
                sQuery = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM CustPISTransaction " & _
                        "WHERE 1=2"
            Else
                ' TrnDate is compared as a string built by GetDateStringForSQL, so the stored
                ' value must match that format for the row to be found.
                sQuery = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM CustPISTransaction " & _
                                       "WHERE DailyAuto={0} AND TrnDate='{1}' AND BranchCode={2} AND " & GetIsNullForSQL() & "(Status,0) <> 9 ", _
                                        DailyAutoNo, GetDateStringForSQL(TrnDate, False), BranchID)
            End If

            rs = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return rs
    End Function

    ''' <summary>
    ''' GetNextAutoNo is called once, at the first Added row, and later new rows count up from it.
    ''' For example, three new rows and a start of 50 give 50, 51 and 52. Modified and deleted rows
    ''' keep their Auto, and a table with no new rows never calls GetNextAutoNo.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim blnSuccess As Boolean = False
        Dim AutoNo As Long

        Try
            For Each r As DataRow In dt.Rows
                If r.RowState = DataRowState.Added Then
                    If AutoNo = 0 Then AutoNo = GetNextAutoNo(TableName)
                    r("Auto") = AutoNo
                    AutoNo += 1
                End If
            Next
            ' Whatever UpdateDataTable returns is the method's result.
            blnSuccess = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return blnSuccess
    End Function

    Public Function GetUnAuthorisedList(ByVal BranchID As Integer, _
                                        ByVal TrnDate As Date) As DataTable
        Dim rs As DataTable = Nothing
        Dim sSQL As String

        Try
            ' Unlike GetRecord, a missing date gives Nothing here, not an empty table, so callers
            ' must check for Nothing.
            If IsNothing(TrnDate) OrElse TrnDate = Date.MinValue Then
                rs = Nothing
                Exit Try
            End If

            ' The LEFT OUTER JOINs keep transactions that have no matching customer or user. For
            ' those rows CustomerName or AlphaCode is null.
            sSQL = "SELECT t.*,c.Name AS CustomerName,u.AlphaCode AS AlphaCode " & _
                   "FROM CustPisTransaction t " & _
                   "LEFT OUTER JOIN Customer c ON t.CustomerCode=c.Code "
            sSQL &= " LEFT OUTER JOIN Users u ON t.Opr=u.Code " & _
                    "WHERE " & GetIsNullForSQL() & "(t.Authorised,0)=0 AND " & _
                    GetIsNullForSQL() & "(t.Status,0) <> 9 "

            sSQL &= " AND t.BranchCode=" & BranchID & _
                    " AND t.TrnDate='" & GetDateStringForSQL(TrnDate, False) & "' "

            rs = OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        End Try
        Return rs
    End Function

End Class
