' Keeps the Calender table of dated holidays per branch, with lookups by date or code, an
' existence check, the next weekly offs, and updates and deletes across branch lists. Most queries
' are built as text, with the date literal and row-limit syntax chosen by DBType between SQL
' Server and Oracle. Each comma-separated branch list passes through ToBranchCodeList before it
' goes inside an IN clause, so every part must parse as an integer. The weekly-off deletes match
' holidaycode 999 with holidaytype 1, and CheckAndInsertWeeklyHolidayCode adds code 999 to the
' holiday table when it is missing.
Imports System.Collections.Generic
Imports Solroza.Banking.CBS.Enums

Public Class dCalender
    Inherits DataCommon

    Private Const TableName = "Calender"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCalender"

    ''' <summary>
    ''' Matches one branch on an exact HolidayDate literal, so rows for every holiday code on that
    ''' date come back.
    ''' </summary>
    Public Function GetRecordByHolidayDate(ByVal pBranchCode As Integer, ByVal pHolidayDate As Date) As DataTable
        Dim lsQuery As String
        Try
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                lsQuery = GetSelectQuery(TableName) & " Where Branchcode = " & pBranchCode & " And HolidayDate='" & pHolidayDate.ToString(SQLDATEFORMAT()) & "'"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                lsQuery = GetSelectQuery(TableName) & " Where Branchcode = " & pBranchCode & " And HolidayDate='" & GetDateStringForSQL(pHolidayDate) & "'"
            End If
            Return OpenDataTable(lsQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByHolidayDate", gModuleName, True)
        End Try
    End Function

    Public Function GetRecord(ByVal BranchCode As Integer, ByVal HolidayCode As Short, ByVal dtHolidayDate As DateTime, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' Only a blank or whitespace sQuery is replaced; the built text, keyed on branch,
            ' holiday code and date, is written back to the ByRef sQuery.
            If sQuery.Trim = "" Then
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    sQuery = GetSelectQuery(TableName) + " Where Branchcode = " & BranchCode & " And Holidaycode = " & HolidayCode & " And HolidayDate='" & dtHolidayDate.ToString(SQLDATEFORMAT()) & "'"
                ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    sQuery = GetSelectQuery(TableName) + " Where Branchcode = " & BranchCode & " And Holidaycode = " & HolidayCode & " And HolidayDate='" & GetDateStringForSQL(dtHolidayDate) & "'"
                End If
            End If
            GetRecord = Me.OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Rows go straight to UpdateDataTable with no key numbering, unlike the buyer and
            ' call-back saves.
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function CheckHolidayExists(ByVal pBranchList As String, ByVal pHolidayDate As Date, ByVal pHolidayCode As Short) As Boolean
        Dim lsQuery As String
        Dim ds As New DataTable
        ' An empty list becomes "0" through implicit conversion, so ToBranchCodeList yields "0"
        ' and the query counts rows for branchcode 0.
        If pBranchList = "" Then pBranchList = 0
        Try
            ' The list "9999" drops the branch filter and counts every row on that date in all
            ' branches.
            If pBranchList = "9999" Then
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    lsQuery = "select count(*) as Count from calender where holidaydate='" & GetDateStringForSQL(pHolidayDate) & "'"
                ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    lsQuery = "select count(*) as Count from calender where holidaydate='" & pHolidayDate.ToString(SQLDATEFORMAT()) & "'"
                End If
            Else
                pBranchList = ToBranchCodeList(pBranchList)
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    lsQuery = "select count(*) as Count from calender where holidaydate='" & GetDateStringForSQL(pHolidayDate) & "' and branchcode in (" & pBranchList & ")"
                ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    lsQuery = "select count(*) as Count from calender where holidaydate='" & pHolidayDate.ToString(SQLDATEFORMAT()) & "' and branchcode in (" & pBranchList & ")"
                End If
            End If
            ds = Me.OpenDataTable(lsQuery, TableName)
            ' count(*) returns one row, so Rows(0) exists; any count above zero, for example 3
            ' rows across two branches, gives True.
            If ds.Rows(0).Item("Count") > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckHolidayExists", gModuleName, True)
        End Try
    End Function

    Public Function GetWeeklyOff(ByVal pBranchId As Integer, ByVal pWorkingDate As Date) As DataTable

        Try
            Dim lsQuery As String
            ' Oracle applies ROWNUM before ORDER BY within one query, so the sort runs in a
            ' subquery and ROWNUM then keeps its first two rows; other database types use TOP 2.
            ' Either way the result is at most the two earliest holidaytype 1 dates strictly after
            ' pWorkingDate: offs on the 7th, 14th and 21st with working date the 7th return the
            ' 14th and 21st.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                lsQuery = "select * from (select holidaydate from calender " & _
                    "where branchcode=" & pBranchId & " and holidaytype=1 " & _
                    "and holidaydate>'" & GetDateStringForSQL(pWorkingDate) & "' " & _
                    "order by holidaydate ) " & _
                    "where rownum <=2 "
            Else
                lsQuery = "select top 2 holidaydate from calender " & _
                         "where branchcode=" & pBranchId & " and holidaytype=1 " & _
                         "and holidaydate>'" & GetDateStringForSQL(pWorkingDate) & "' " & _
                         "order by holidaydate"
            End If
            Return OpenDataTable(lsQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetWeeklyOff", gModuleName, True)
        End Try
    End Function

    Public Function CheckAndInsertWeeklyHolidayCode() As Boolean
        Dim ds As New DataTable
        Dim lsQuery As String
        Try
            lsQuery = GetSelectQuery("holiday") & " where code=999"
            ' TableName here only names the returned DataTable; the query reads the holiday table.
            ds = Me.OpenDataTable(lsQuery, TableName)
            ' True means code 999 was inserted now; when it already exists the function ends
            ' without a Return and gives the default False.
            If ds.Rows.Count = 0 Then
                lsQuery = "insert into holiday(code,description,multiple) values(999,'Weekly OFF',1)"
                ExecuteQuery(lsQuery, True, CShort(180))
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAndInsertWeeklyHolidayCode", gModuleName, True)
        Finally
            ds = Nothing
        End Try
    End Function

    Public Function DeleteWeekDaysOff(ByVal pBranchId As Integer, ByVal pFromDate As Date, ByVal pEndDate As Date) As Boolean
        Dim lsQuery As String
        Try
            ' BETWEEN includes both end dates, and only rows with holidaycode 999 and holidaytype
            ' 1 are removed, so other holidays in the range stay.
            lsQuery = "delete from calender where branchcode=" & pBranchId & " and holidaydate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pEndDate) & "' and holidaycode=999 and holidaytype=1"
            ExecuteQuery(lsQuery, True, CShort(180))
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteWeekDaysOff", gModuleName, True)
        End Try
    End Function

    Public Function DeleteWeekDaysOffinMultipleBranches(ByVal pBranchId As String, ByVal pFromDate As Date, ByVal pEndDate As Date) As Boolean
        Dim lsQuery As String
        Try
            ' Same delete as DeleteWeekDaysOff, over every branch in the list; a malformed list
            ' throws from ToBranchCodeList before any SQL runs, and that exception is passed
            ' through LANVOVEXError.
            lsQuery = "delete from calender where branchcode in (" & ToBranchCodeList(pBranchId) & ") and holidaydate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pEndDate) & "' and holidaycode=999 and holidaytype=1"
            ExecuteQuery(lsQuery, True, CShort(180))
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteWeekDaysOffinMultipleBranches", gModuleName, True)
        End Try
    End Function

    Public Function UpdateHolidayDate(ByVal pstrBranchIds As String, ByVal pOldHolidayDate As Date, ByVal pNewHolidayDate As Date) As Boolean
        Dim lsQuery As String
        Try
            ' Moves every row on the old date for the listed branches, whatever its holiday code
            ' or type.
            lsQuery = "update calender set holidaydate='" & GetDateStringForSQL(pNewHolidayDate) & "' " & _
                "where branchcode in (" & ToBranchCodeList(pstrBranchIds) & ") and holidaydate='" & GetDateStringForSQL(pOldHolidayDate) & "'"
            ExecuteQuery(lsQuery, True, CShort(180))
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateHolidayDate", gModuleName, True)
        End Try
    End Function

    Public Function DeleteHoliday(ByVal pstrBranchIds As String, ByVal pHolidayDate As Date) As Boolean
        Dim lsQuery As String
        Try
            ' Removes all rows on that date for the listed branches, weekly offs included.
            lsQuery = "Delete From Calender Where Branchcode in (" & ToBranchCodeList(pstrBranchIds) & ") " & _
                "and holidaydate='" & GetDateStringForSQL(pHolidayDate) & "'"
            ExecuteQuery(lsQuery, True, CShort(180))
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteHoliday", gModuleName, True)
        End Try
    End Function

    Public Function IsHolidayForBranches(ByVal pDate As Object) As Boolean
        Dim lsSQL As String
        Dim lsCode As Object
        Try
            ' Because of the HAVING clause, a row comes back only when the number of distinct branches
            ' with a calender row on that date, excluding 9999, equals the number of branches other than 9999. For
            ' example, 12 branches each with a holiday row gives 12, which returns True. Unequal counts give
            ' no row.
            lsSQL = "select count(distinct branchcode) from calender where branchcode<>9999 and holidaydate='" & GetDateStringForSQL(CDate(pDate)) & "' having count(distinct branchcode)=(select count(*) from branchmaster where code<>9999)"
            ' With no branches other than 9999 both counts are 0, the HAVING holds and the row
            ' carries 0; that, or lsCode being Nothing, ends the function without a Return and
            ' gives the default False.
            lsCode = ExecuteScalar(lsSQL, True)
            If Not lsCode Is Nothing Then
                If CInt(lsCode) > 0 Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsHolidayForBranches", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Each part is trimmed and must parse as an Integer, else ArgumentException is thrown; codes
    ''' are rejoined in invariant formatting, so " 1, 2,03" becomes "1,2,3". An empty string or a
    ''' trailing comma yields an empty part and throws.
    ''' </summary>
    Private Function ToBranchCodeList(ByVal pBranchList As String) As String
        Dim lsCodes As New List(Of String)
        For Each lsPart As String In pBranchList.Split(","c)
            Dim liCode As Integer
            If Not Integer.TryParse(lsPart.Trim(), liCode) Then
                Throw New ArgumentException("Invalid branch code list.", "pBranchList")
            End If
            lsCodes.Add(liCode.ToString(Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", lsCodes.ToArray())
    End Function

End Class
