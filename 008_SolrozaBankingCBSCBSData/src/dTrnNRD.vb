' Reads and writes rows of the TrnNRD table through the inherited DataCommon helpers, and builds
' one fixed-width text line per authorised record in a given month. The lookups select by
' transaction date plus either DailyAuto or TPPAuto, or run a caller-supplied query instead.
' GetList returns a date range ordered by code. InsertUpdateRecord numbers newly added rows before
' passing the whole table to UpdateDataTable. GetListNRDAscii uses DBType to choose Oracle or
' non-Oracle SQL, and pads every field to a fixed width.
Option Explicit On 

Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dTrnNRD
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnNRD"
    Protected Const TableName As String = "TrnNRD"
    ''' <summary>
    ''' Returns the TrnNRD rows for one day and DailyAuto. When sQuery is supplied, it is run
    ''' unchanged and both key arguments are ignored.
    ''' </summary>
    Public Function GetRecordByDailyAuto(ByVal pDailyAuto As Integer, ByVal pTrnDate As Object, Optional ByRef sQuery As Object = Nothing) As System.Data.DataTable

        Try
            Dim strQuery As String
            If IsNothing(sQuery) = True Then
                ' The date is formatted by GetDateStringForSQL and quoted, while DailyAuto is
                ' appended as a bare number, so the filter needs an exact match on both.
                strQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from TrnNRD Where TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "' And DailyAuto=" & pDailyAuto
            Else
                strQuery = sQuery
            End If

            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Works like GetRecordByDailyAuto but filters on TPPAuto. A non-Nothing sQuery replaces the
    ''' built query entirely.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pTPPAuto As Integer, ByVal pTrnDate As Object, Optional ByRef sQuery As Object = Nothing) As System.Data.DataTable
        Try
            Dim strQuery As String
            If IsNothing(sQuery) = True Then
                strQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from TrnNRD Where  TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "' And TPPAuto=" & pTPPAuto
            Else
                strQuery = sQuery
            End If
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Gives Auto numbers only to rows in the Added state, then saves every pending change in the
    ''' table. Modified and deleted rows keep their existing Auto.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As System.Data.DataTable) As Boolean
        Try
            ' The first free number is fetched once and then counted up locally. If GetNextAutoNo
            ' returns 50 and the table holds three added rows, they get 50, 51 and 52 in row
            ' order.
            Dim nAutoNo As Integer = GetNextAutoNo(TableName)
            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr.Item("Auto") = nAutoNo
                    nAutoNo = nAutoNo + 1
                End If
            Next
            ' The numbers are written into the caller's own DataRow objects, so after the save the
            ' caller's table shows the assigned Auto values.
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' BETWEEN makes both bounds inclusive. Passing the same date twice returns that single day.
    ''' </summary>
    Public Function GetList(ByVal pFromTrnDate As Object, ByVal pToTrnDate As Object) As System.Data.DataTable
        Try

            Dim strQuery As String = "select " & dbHelper.GetFieldNames(TableName)
            strQuery = strQuery & " from TrnNRD Where TrnDate between '" & GetDateStringForSQL(pFromTrnDate, False) & "' and '" & GetDateStringForSQL(pToTrnDate, False) & "' order by code"
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns one row per TrnNRD record whose status is not 9 (null counts as 0) and whose
    ''' Authorised is 1, dated inside the given month. Each row is a single unnamed computed column
    ''' holding the whole fixed-width line.
    ''' </summary>
    Public Function GetListNRDAscii(ByVal pMonth As String, ByVal pYear As Integer, ByVal pWorkingDate As Object) As System.Data.DataTable
        Try
            ' The result is split on a pipe. The first part fills the 4-wide running-number field
            ' and the second part fills the 2-wide year-part field.
            Dim strDateStPart As String = GetMonYearForDate(pWorkingDate)

            Dim varDate = Split(strDateStPart, "|")
            Dim pRunningNo As String = varDate(0)
            Dim pYearPart As String = varDate(1)
            ' Day 0 of the next month gives the last day of this month. Month 2 of a leap year
            ' ends on the 29th, and month 12 rolls over to day 0 of month 13, which DateSerial
            ' normalises to the 31st.
            Dim pStDate As Date = DateSerial(pYear, CInt(pMonth), 1)
            Dim pEndDate As Date = DateSerial(pYear, CInt(pMonth) + 1, 0)
            ' Quotes are doubled because the month text is embedded as a SQL literal in the select
            ' list and, on the non-Oracle path, in the date range too.
            Dim strMonth As String = pMonth.Replace("'", "''")

            Dim strQuery As String
            If DBType = DataBaseTypeEnum.Oracle Then

                ' RPAD pads each value on the right to its width and NVL replaces nulls. The
                ' account number is instead left-padded with zeros to 15 characters.
                ' Bankparameters is joined with no condition, so each TrnNRD row appears once per
                ' Bankparameters row.
                strQuery = " select  RPAD(NVL(b.RbiCode,' '),7,' ') || " & _
                           " RPAD('" & pRunningNo & "',4,' ') || " & _
                           " RPAD('" & pYearPart & "', 2,' ') || " & _
                           " RPAD('" & pYear & "', 4,' ') || " & _
                           " RPAD('" & strMonth & "', 2,' ') || " & _
                           " RPAD(NVL(t.SchemeCode,''),4,' ') || " & _
                           " RPAD(NVL(t.NRDACtype,''),1,' ') || " & _
                           " RPAD(NVL(t.Category,' '),1,' ') || " & _
                           " RPAD(NVL(t.MaturityCode,''),1,' ') || " & _
                           " RPAD(NVL(t.MaturityCode,''),1,' ') || " & _
                           " RPAD(NVL(t.CountrySwiftCode,''),2,' ') || " & _
                           " RPAD(NVL(t.CurrencyCode,''),3,' ') || " & _
                           " RPAD(NVL(t.RecordType,''),2,' ') || " & _
                           " RPAD(NVL(to_char(t.Amount),''),15,' ') || " & _
                           " LPAD(rtrim(ltrim(cast(t.Acno as varchar(15)))),15,'0') " & _
                           " from Bankparameters b, trnnrd t   where NVL(t.Status,0) <> 9 and t.Authorised = 1  " & _
                           " and trndate between  '" & GetDateStringForSQL(pStDate, False) & "'  and '" & GetDateStringForSQL(pEndDate, False) & "' "

            Else
                ' Each value has spaces appended and is then cut by LEFT to its width, ISNULL
                ' turns nulls into empty text, and STR right-aligns the numbers. For the account
                ' number, '00' is prefixed and the rightmost 15 characters are kept. The date
                ' range is written as month/01/year through month/last-day/year rather than
                ' through GetDateStringForSQL.
                strQuery = " select  left(isnull(convert(char(7), b.RbiCode),'') +  space(7),(7)) +    " & _
                           " left(isnull(STR('" & pRunningNo & "', 4),'') + space(4),4) +   " & _
                           " left(isnull(STR('" & pYearPart & "', 2),'') + space(2),2) +   " & _
                           " left(isnull(STR('" & pYear & "', 4),'') + space(4),4) +   " & _
                           " left(isnull(STR('" & strMonth & "', 2),'') + space(2),2) +   " & _
                           " left(isnull(t.SchemeCode,'') + space(4),4) + " & _
                           " left(isnull(t.NRDACtype,'') + space(1),1) + " & _
                           " left(isnull(t.Category,'') + space(1),1) +  " & _
                           " left(isnull(t.MaturityCode,'') + space(1),1) +  " & _
                           " left(isnull(t.MaturityCode,'') + space(1),1) +  " & _
                           " left(isnull(t.CountrySwiftCode,'') + space(2),2) +  " & _
                           " left(isnull(t.CurrencyCode,'') + space(3),3) +  " & _
                           " left(isnull(t.RecordType,'') + space(2),2) +  " & _
                           " left(isnull(STR(t.Amount, 15),'') + space(15),15) + " & _
                           " Right('00' + rtrim(ltrim(convert(char(15),t.Acno))),15)  " & _
                           " from Bankparameters b, trnnrd t   where IsNull(t.Status,0) <> 9 and t.Authorised = 1  " & _
                           " and trndate between  '" & strMonth & "/01/" & pYear & "'  and '" & strMonth & "/" & pEndDate.Day & "/" & pYear & "' "
            End If
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListNRDAscii", gModuleName, True)
        End Try
    End Function
End Class
