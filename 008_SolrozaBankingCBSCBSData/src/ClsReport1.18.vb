' Builds a monthly turnover report for a range of accounts by splitting each selected account into
' one row per calendar month between the start and end dates. Each row gets an opening balance,
' credit and debit turnover, balance extremes, voucher counts and the days spent in debit or
' credit. ShowMonthlyTurnOver1 passes each month's from and to dates to FunOpeningBal, then to
' GetAccountStatistics with a numeric selector for each figure, and to CountDrCrDays for the day
' counts. The start of each month is carried forward in mFromDate, so the months must be handled
' in order.
Imports System
Imports System.Runtime.InteropServices.Marshal
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class ClsReport1
    Inherits clsCommon
#Region "Show Monthly TurnOver New"
    ''' <summary>
    ''' Appends rows to the caller's rs table, which must already define every column written below.
    ''' Returns True once all accounts are processed, and wraps any exception through LANVOVEXError.
    ''' </summary>
    Private Function ShowMonthlyTurnOver1(ByRef rs As DataTable, ByRef rsMinMaxBal As DataTable, ByVal mStartAcNo As Double,
                                         ByRef mEndAcNo As Double, ByVal mStartDate As Date,
                                         ByVal mEndDate As Date, ByVal strTable As String,
                                         ByVal mchknull As Int16, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date) As Boolean
        Dim rsTemp As New DataTable, RS1 As New DataTable
        Dim rowRS As DataRow, RsLim As New DataTable
        Dim sql As String, WhereCls As String
        Dim mFromDate, tToDate As Object
        Dim jj, noOfM As Int16, mcurbal As Decimal
        Dim CrTurnOver, DrTurnOver, CurBal, maxbal, minbal, MaxDr,
            MinDr, MaxCr, MinCr, drvch, crvch As Decimal
        Dim drbal, crbal As Int16
        Try
            mFromDate = mStartDate
            ' Counts calendar months, not elapsed months. For example, 15-Jan to 10-Mar gives
            ' DateDiff 2 plus 1, so there are three rows: 15-Jan to 31-Jan, 01-Feb to end of Feb,
            ' and 01-Mar to 10-Mar.
            noOfM = (DateDiff(DateInterval.Month, mStartDate, mEndDate) + 1)

            ' Selects accounts in the number range whose status is not 9. Status 9 accounts are
            ' also included if their ClosingDate falls after the start date, so accounts closed
            ' during the period still appear.
            WhereCls = "select a.acno, b.alphacode, a.name, a.openingdate, c.descr as AcStatus " _
                    & " from accounts a, accounttype b, accountstatus c " _
                    & " where acno between " & mStartAcNo & " and " & mEndAcNo _
                    & " and a.actype = b.code And a.CurrencyCode = b.CurrencyCode " _
                    & " and (" & GetIsNullForSQL() & "(a.status,0)<>9 OR " & GetIsNullForSQL() & "(a.status,0)=9 and a.ClosingDate>'" & GetDateStringForSQL(mStartDate) & "') " _
                    & " and a.status = c.code order by a.acno"

            rsTemp = OpenDataTable(WhereCls)
            AddToLog("ShowMonthlyTurnOver1", WhereCls)
            For Each rowRS2 As DataRow In rsTemp.Rows
                ' jj numbers the month inside the current account. The first and last months get
                ' special handling for limit, dates and fixed opening balance.
                For jj = 1 To noOfM
                    With rs
                        rowRS = rs.NewRow
                        rowRS.Item("acno") = rowRS2.Item("acno")
                        rowRS.Item("AlphaCode") = rowRS2.Item("AlphaCode")
                        rowRS.Item("Name") = Left(rowRS2.Item("Name"), 50)
                        rowRS.Item("status") = rowRS2.Item("AcStatus")
                        rowRS.Item("AcOpDate") = rowRS2.Item("OpeningDate")
                        ' Only the first month of each account loads the limit and resets
                        ' mFromDate to the report start. Later rows leave Limit as whatever the
                        ' new row holds by default.
                        If jj = 1 Then
                            ' Sums only limit rows with authorised=0. The ISNULL wrapper turns an
                            ' empty sum into 0, so one row is normally returned.
                            sql = "select " & GetIsNullForSQL() & "(sum(amount),0) amt " _
                                & " from limitaccount where authorised=0 and acno = " & rowRS2.Item("acno")
                            RsLim = OpenDataTable(sql)
                            If RsLim.Rows.Count > 0 Then
                                rowRS.Item("Limit") = RsLim.Rows(0).Item("amt")
                            Else
                                rowRS.Item("Limit") = 0
                            End If
                            mFromDate = mStartDate
                            rowRS.Item("FromTrnDate") = mStartDate
                        Else
                            rowRS.Item("FromTrnDate") = mFromDate
                        End If
                        ' Rebuilds the first day of mFromDate's month as a date string, then adds
                        ' a month and subtracts a day to get that month's last day.
                        tToDate = "01" & "-" & GetMonthName(Month(mFromDate), False) & "-" & Year(mFromDate)
                        tToDate = DateAdd(DateInterval.Month, 1, tToDate) ' 01-FEB-2012
                        tToDate = DateAdd(DateInterval.Day, -1, tToDate)  '31-JAN-2012

                        ' Only the last month is cut short to the report end date. Every other
                        ' month runs to its month end.
                        If jj = noOfM Then
                            rowRS.Item("ToTrnDate") = mEndDate
                        Else
                            rowRS.Item("ToTrnDate") = tToDate
                        End If
                        mcurbal = 0
                        ' The opening balance lookup uses the month-end tToDate even in the last
                        ' month, because the switch to mEndDate happens further down. A False
                        ' result skips the rest of this month, and the row is never added.
                        If Not FunOpeningBal(rowRS2.Item("acno"), mFromDate, tToDate, mcurbal, strTable, mWorkingDate) Then Continue For
                        rowRS.Item("OpeningBal") = mcurbal
                        ' FixedOpBal keeps the opening balance of the period only on the account's
                        ' first row. Later months hold 0, so summing the column gives one opening
                        ' figure per account.
                        If jj = 1 Then
                            rowRS.Item("FixedOpBal") = rowRS.Item("OpeningBal")
                        Else
                            rowRS.Item("FixedOpBal") = 0
                        End If
                        mFromDate = CDate(mFromDate)
                        tToDate = CDate(tToDate)
                        If jj = noOfM Then
                            tToDate = mEndDate
                        End If

                        ' Resets the ByRef outputs before the lookups, so a value from the
                        ' previous month cannot leak into this row.
                        CrTurnOver = 0 : DrTurnOver = 0
                        maxbal = 0 : minbal = 0 : MaxDr = 0 : MaxCr = 0
                        MinDr = 0 : MinCr = 0 : drvch = 0 : crvch = 0

                        ' For Credit Turnover
                        If Not GetAccountStatistics(rowRS2.Item("acno"), 1, mFromDate, tToDate, CrTurnOver, strTable, mWorkingDate, mBranchCode) Then Continue For
                        rowRS.Item("CrTurnOver") = CrTurnOver

                        ' For Debit Turnover
                        If Not GetAccountStatistics(rowRS2.Item("acno"), 2, mFromDate, tToDate, DrTurnOver, strTable, mWorkingDate, mBranchCode) Then Continue For
                        rowRS.Item("DrTurnOver") = DrTurnOver
                        ' Closing balance is derived as opening plus credits minus debits, rather
                        ' than read from storage.
                        rowRS.Item("ClosingBal") = rowRS.Item("OpeningBal") + rowRS.Item("CrTurnOver") - rowRS.Item("DrTurnOver")
                        If Not IsDBNull(rowRS.Item("maxbal")) Then
                            If rowRS.Item("maxbal") >= 0 AndAlso Not IsDBNull(rowRS.Item("ClosingBal")) Then
                                If rowRS.Item("ClosingBal") > rowRS.Item("maxbal") Then
                                    rowRS.Item("maxbal") = rowRS.Item("ClosingBal")
                                Else
                                    rowRS.Item("maxbal") = IIf(rowRS.Item("maxbal") = 0, CurBal, rowRS.Item("maxbal"))
                                End If
                            End If
                        End If

                        ' For Maximum Balance
                        If Not GetAccountStatistics(rowRS2.Item("acno"), 3, mFromDate, tToDate, maxbal, strTable, mWorkingDate, mBranchCode) Then Continue For
                        rowRS.Item("maxbal") = maxbal

                        ' For Minimum Balance
                        If Not GetAccountStatistics(rowRS2.Item("acno"), 4, mFromDate, tToDate, minbal, strTable, mWorkingDate, mBranchCode) Then Continue For
                        rowRS.Item("minbal") = minbal

                        ' Max Debit 
                        If Not GetAccountStatistics(rowRS2.Item("acno"), 6, mFromDate, tToDate, MaxDr, strTable, mWorkingDate, mBranchCode) Then Continue For
                        rowRS.Item("MaxDr") = MaxDr

                        ' Min Debit 
                        If Not GetAccountStatistics(rowRS2.Item("acno"), 7, mFromDate, tToDate, MinDr, strTable, mWorkingDate, mBranchCode) Then Continue For
                        rowRS.Item("MinDr") = MinDr
                        ' Adjusts a non-negative minimum using the month's end points; negative
                        ' minimums are left as returned. If it is 0, the lower of opening and
                        ' closing is used. For example, minbal 500, opening 300 and closing 800
                        ' gives 300, because opening is at or below minbal and below closing.
                        If rowRS.Item("minbal") >= 0 Then
                            If rowRS.Item("minbal") = 0 Then
                                If rowRS.Item("OpeningBal") < rowRS.Item("ClosingBal") Then
                                    rowRS.Item("minbal") = rowRS.Item("OpeningBal")
                                Else
                                    rowRS.Item("minbal") = rowRS.Item("ClosingBal")
                                End If
                            ElseIf rowRS.Item("OpeningBal") <= rowRS.Item("minbal") Then
                                If rowRS.Item("OpeningBal") < rowRS.Item("ClosingBal") Then
                                    rowRS.Item("minbal") = rowRS.Item("OpeningBal")
                                End If
                            ElseIf rowRS.Item("ClosingBal") <= rowRS.Item("minbal") Then
                                If rowRS.Item("ClosingBal") < rowRS.Item("OpeningBal") Then
                                    rowRS.Item("minbal") = rowRS.Item("ClosingBal")
                                End If
                            End If
                        End If
                        Dim AvgBal As Decimal = 0
                        ' The divisor does not count both ends. 01-Jan to 31-Jan divides by 30, and
                        ' a period that starts and ends on the same day divides by 1. The
                        ' dividend is the derived closing balance.
                        rowRS.Item("avgbal") = (rowRS.Item("OpeningBal") + rowRS.Item("CrTurnOver") -
                                                 rowRS.Item("DrTurnOver")) /
                                                 Math.Max(1L, DateDiff(DateInterval.Day, mFromDate, tToDate))

                        ' Maximum Credit Count
                        If Not GetAccountStatistics(rowRS2.Item("acno"), 8, mFromDate, tToDate, MaxCr, strTable, mWorkingDate, mBranchCode) Then Continue For
                        rowRS.Item("MaxCr") = MaxCr

                        ' Mininimum Credit Count
                        If Not GetAccountStatistics(rowRS2.Item("acno"), 9, mFromDate, tToDate, MinCr, strTable, mWorkingDate, mBranchCode) Then Continue For
                        rowRS.Item("MinCr") = MinCr

                        ' drvch
                        If Not GetAccountStatistics(rowRS2.Item("acno"), 10, mFromDate, tToDate, drvch, strTable, mWorkingDate, mBranchCode) Then Continue For
                        rowRS.Item("drvch") = drvch

                        ' crvch 
                        If Not GetAccountStatistics(rowRS2.Item("acno"), 11, mFromDate, tToDate, crvch, strTable, mWorkingDate, mBranchCode) Then Continue For
                        rowRS.Item("crvch") = crvch

                        ' drbal and crbal are Int16, so the day counts must stay within that
                        ' range.
                        drbal = 0 : crbal = 0
                        ' For Debit Balance period count

                        If Not CountDrCrDays(rowRS2.Item("acno"), mFromDate, tToDate, 1, drbal, mWorkingDate) Then Continue For
                        rowRS.Item("DrBal") = drbal

                        ' For Credit Balance period count
                        If Not CountDrCrDays(rowRS2.Item("acno"), mFromDate, tToDate, 2, crbal, mWorkingDate) Then Continue For
                        rowRS.Item("CrBal") = crbal
                        ' Labels the row with the month and year of its start date, so a partial
                        ' first month is still labelled by its own month.
                        rowRS.Item("MonthName") = GetMonthName(Month(mFromDate), True) & "-" & Year(mFromDate)
                        ' Moves the window to the day after this month's end, which is the first
                        ' day of the next calendar month.
                        mFromDate = DateAdd(DateInterval.Day, 1, tToDate)
                        ' When mchknull is 0, a row is kept only if it has at least one debit or
                        ' credit voucher. Any other value keeps every computed row.
                        If mchknull = 0 Then
                            If rowRS.Item("drvch") <> 0 Or rowRS.Item("crvch") <> 0 Then
                                rs.Rows.Add(rowRS)
                            End If
                        Else
                            rs.Rows.Add(rowRS)
                        End If

                    End With
                Next
            Next

            ShowMonthlyTurnOver1 = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowMonthlyTurnOver1", g_modName)
        End Try

    End Function

#End Region
#Region "Opening Balance"
    ''' <summary>
    ''' Returns the balance at the start of the FromDate–ToDate window through curOpBal. It returns
    ''' True on every path that does not throw, including when the query yields no row.
    ''' </summary>
    Private Function FunOpeningBal(ByVal AccountNumber As Double, ByVal FromDate As Object, ByVal ToDate As Object, ByRef curOpBal As Decimal, ByVal strTable As String, ByVal pWorkingDate As Date) As Boolean
        Dim UserRs As New DataTable
        Dim sqlState As String

        Try
            FunOpeningBal = False
            ' When the window starts on the current working date, the live opening balance in
            ' accounts is read directly instead of searching the balances history.
            If CDate(FromDate) = pWorkingDate Then
                sqlState = "select openingbalance from accounts where " _
                               & " acno =" & AccountNumber
            Else
                ' Both branches apply the same fallback chain. First they take the earliest
                ' balances row inside the window, then the earliest row after it. If neither
                ' exists, they use clearbalance plus pendingclg plus accumulatedint from
                ' accountmaster, with nulls counted as 0.
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' The Oracle form orders each candidate set inside a WITH clause and takes one
                    ' row with ROWNUM < 2. The other form uses TOP 1 with ORDER BY.
                    sqlState = " with inline1 as (SELECT acno,openingbalance" _
                            & " FROM balances Where trndate BETWEEN '" & GetDateStringForSQL(FromDate) & "'" _
                            & " AND '" & GetDateStringForSQL(ToDate) & "' order by trndate), " _
                            & " inline2 as (SELECT acno,openingbalance" _
                            & " FROM balances Where trndate > '" & GetDateStringForSQL(ToDate) & "' order by trndate)" _
                            & " SELECT NVL ((SELECT openingbalance                       FROM inline1                       WHERE inline1.acno = am.acno" & " AND ROWNUM < 2),             " _
                            & "NVL ((SELECT openingbalance                            FROM inline2                            WHERE inline2.acno = am.acno" & " AND ROWNUM < 2),                    " _
                            & "NVL (am.clearbalance, 0)" & "                  + NVL (am.pendingclg, 0)                  + NVL (am.accumulatedint, 0)                 )            ) openingbalance  " _
                            & " FROM accountmaster am  WHERE am.acno = " & AccountNumber & ""
                Else
                    sqlState = " select OpeningBalance=isnull((select top 1 b.openingbalance from balances b" _
                            & " where b.acno=am.acno and b.trndate between '" & GetDateStringForSQL(FromDate) & "'" _
                            & " and '" & GetDateStringForSQL(ToDate) & "' order by b.trndate), " _
                            & " isnull((select top 1 b.openingbalance from balances b" _
                            & " where b.acno=am.acno  and b.trndate > '" & GetDateStringForSQL(ToDate) & "'" _
                            & " order by b.trndate),isnull(am.clearbalance,0)" _
                            & "+isnull(am.pendingclg,0)+isnull(am.accumulatedint,0)))" _
                            & "  from accountmaster am where am.acno=" & AccountNumber & ""
                End If

            End If
            UserRs = OpenDataTable(sqlState)
            If UserRs.Rows.Count > 0 Then
                ' The query aliases its result as OpeningBalance so both database branches can be
                ' read by the same column name; a DBNull becomes 0.
                curOpBal = IIf(IsDBNull(UserRs.Rows(0).Item("OpeningBalance")), 0, UserRs.Rows(0).Item("OpeningBalance"))
                FunOpeningBal = True
            Else
                ' An account missing from the master table gives no row and is reported as a zero
                ' opening balance, not as a failure.
                curOpBal = 0
                FunOpeningBal = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FunOpeningBal", g_modName)
        End Try
    End Function
#End Region

End Class
