' Keeps the RTGS holiday calendar. Rows are soft-deleted: Status 0 marks a live holiday and Status
' 9 a deleted one, and every read and delete here only touches Status 0 rows. Dates are written
' into the SQL text as quoted strings produced by GetDateStringForSQL. New rows on Oracle take
' their Auto from the SEQ_RTGSHolidayMaster sequence before UpdateDataTable saves them.
Imports System.Data
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dRTGSHolidayMaster
    Inherits DataCommon
    Private Const TableName As String = "RTGSHolidayMaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRTGSHolidayMaster"

    Public Function GetRecord(ByVal pHolidayDate As Date) As DataTable
        Try
            ' Returns the live holiday row or rows for the given date, or an empty table when that
            ' date is not a holiday.
            GetRecord = OpenDataTable("Select * from RTGSHolidayMaster  where status = 0 and HolidayDate = '" _
                                      & GetDateStringForSQL(pHolidayDate, False) & "'", TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            If dt.Rows.Count <> 0 Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    For Each dRow As DataRow In dt.Rows
                        ' On Oracle, each newly added row gets a fresh Auto from the sequence
                        ' before saving.
                        If dRow.RowState = DataRowState.Added Then
                            dRow("Auto") = GetNextSequenceValue("SEQ_RTGSHolidayMaster")
                        End If
                    Next
                End If
            End If
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function DeleteRecord(ByVal pHolidayDate As Date) As Integer
        Try
            ' Marks every live row on that date as deleted and returns what ExecuteQuery returns.
            DeleteRecord = ExecuteQuery("update RTGSHolidayMaster set Status = 9  where Status = 0 " _
                                        & "and HolidayDate = '" & GetDateStringForSQL(pHolidayDate, False) & "'", True, 180S)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetHolidayList(ByVal pFromDate As Date, ByVal pToDate As Date) As DataTable
        Dim sSQL As String
        Try
            ' BETWEEN includes both end dates, and rows are sorted by date. If pFromDate is later
            ' than pToDate, no rows come back.
            sSQL = "Select * from RTGSHolidayMaster " _
                 & " where status = 0 and HolidayDate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" _
                 & GetDateStringForSQL(pToDate, False) & "' Order by HolidayDate"
            GetHolidayList = OpenDataTable(sSQL, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetHolidayList", gModuleName, True)
        End Try
    End Function
End Class
