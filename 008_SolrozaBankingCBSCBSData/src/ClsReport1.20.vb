' Computes per-account statistics over a date range for reports. It gives the voucher count,
' total, minimum and maximum for debits or credits, the minimum, maximum and average closing
' balance with counts of credit and debit days, and an average daily balance. Each method compares
' its dates with mWorkingDate: rows for the working date are read from Dailytransactions, and
' earlier dates come from a monthly transaction table. Results go back through ByRef parameters
' and the methods return True. Any exception is passed to LANVOVEXError and the result is
' rethrown.
Option Strict Off
Option Explicit On
Imports System.Data.OracleClient


Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' Counts and totals one side of an account's authorised transactions between mStartDate and
    ''' mEndDate, and fills mAmtVoucher, mAmtToAmt, mAmtMin and mAmtMax.
    ''' </summary>
    Private Function GetAccountStatisticsNew(ByVal AccountNumber As Double, ByVal AccountInfo As Short, ByVal mStartDate As Date, ByRef mEndDate As Date, ByRef mAmtVoucher As Decimal, ByRef mAmtToAmt As Decimal, ByRef mAmtMin As Decimal, ByRef mAmtMax As Decimal, ByVal strTable As String, ByVal mWorkingDate As Date, ByVal mbranchcode As Integer) As Boolean
        Dim strSql As String = ""
        Dim strTable1 As String
        Dim Dt1 As New DataTable
        Dim dblSumBal As Single

        strTable1 = "MonthlyTransactions"
        Try

            ' The checks below run in order, so each later match overrides an earlier one. A range
            ' inside one month that starts before the working date uses that month's table. A
            ' range that crosses months falls back to MonthlyTransactions. A single-day range on
            ' the working date selects DailyTransactions.
            If mStartDate <> mWorkingDate And mStartDate.Month = mEndDate.Month And mStartDate.Year = mEndDate.Year Then
                strTable1 = GetTrnMonthTableName(mStartDate, True)

            End If
            If mStartDate.Month <> mEndDate.Month Then
                strTable1 = "MonthlyTransactions"
            End If
            If mStartDate = mEndDate And mStartDate = mWorkingDate Then
                strTable1 = "DailyTransactions"
            End If
            ' AccountInfo 1 reads debits (crdr 4 to 6) and 2 reads credits (crdr 1 to 3). Both
            ' skip type 26 and above, and both treat a null status as 0. Any other value leaves
            ' every output untouched but still returns True.
            Select Case AccountInfo
                Case 1
                    ' The working date's rows are read only from Dailytransactions, so that part
                    ' is queried only when the range ends on the working date.
                    If mEndDate = mWorkingDate Then
                        strSql = " select count(*), " & GetIsNullForSQL() & "(sum(amount),0) as totdr," & GetIsNullForSQL() & "(max(amount),0) as maxdr," & GetIsNullForSQL() & "(min(amount),0) as mindr  " & "from Dailytransactions where acno=  " & AccountNumber & " and trndate between '" & GetDateStringForSQL(mStartDate, False) & "'  and '" & GetDateStringForSQL(mEndDate, False) & "'  and " & GetIsNullForSQL() & "(status,0) =0 and authorised =1  and crdr >=" & 4 & " and crdr <=" & 6 & " and type < 26 "
                    End If
                    If mStartDate <> mWorkingDate And mEndDate = mWorkingDate Then
                        strSql = strSql & " union all "
                    End If
                    ' Days before the working date come from strTable1. When the range also ends
                    ' on the working date, "union all" joins the two selects and two rows come
                    ' back.
                    If mStartDate <> mWorkingDate Then
                        strSql = strSql & " select count(*), " & GetIsNullForSQL() & "(sum(amount),0) as totdr," & GetIsNullForSQL() & "(max(amount),0) as maxdr," & GetIsNullForSQL() & "(min(amount),0) as mindr  " & "from " & strTable1 & " where acno=  " & AccountNumber & " and trndate between '" & GetDateStringForSQL(mStartDate, False) & "'  and '" & GetDateStringForSQL(mEndDate, False) & "'  and " & GetIsNullForSQL() & "(status,0) =0 and authorised =1  and crdr >=" & 4 & " and crdr <=" & 6 & " and type < 26 "
                    End If
                    Dt1 = OpenDataTable(strSql, "", True)
                    AddToLog("GetAccountStatisticsNewDr", strSql)
                    ' Two rows come back only when the union ran; the count and total are then the
                    ' sums of both rows, and the minimum and maximum are taken across them.
                    If Dt1.Rows.Count > 1 Then
                        mAmtVoucher = IIf(IsDBNull(Dt1.Rows(0)(0)) = True, 0, Dt1.Rows(0)(0))
                        mAmtVoucher += IIf(IsDBNull(Dt1.Rows(1)(0)) = True, 0, Dt1.Rows(1)(0))
                        mAmtToAmt = IIf(IsDBNull(Dt1.Rows(0)(1)) = True, 0, Dt1.Rows(0)(1))
                        mAmtToAmt += IIf(IsDBNull(Dt1.Rows(1)(1)) = True, 0, Dt1.Rows(1)(1))

                    Else
                        mAmtVoucher = IIf(IsDBNull(Dt1.Rows(0)(0)) = True, 0, Dt1.Rows(0)(0))
                        mAmtToAmt = IIf(IsDBNull(Dt1.Rows(0)(1)) = True, 0, Dt1.Rows(0)(1))
                    End If
                    ' Example: the rows are (2, 500, 300, 200) and (0, 0, 0, 0). This gives 2
                    ' vouchers and a total of 500. Min and max come only from the first row, 200
                    ' and 300, because the second row has no vouchers.
                    SetMinMaxFromRows(Dt1, mAmtMin, mAmtMax)
                Case 2
                    If mEndDate = mWorkingDate Then
                        ' Same query shape as the debit case, with the credit range crdr 1 to 3.
                        ' Column positions must stay count, sum, max, min for the reads below.
                        strSql = " select count(*), " & GetIsNullForSQL() & "(sum(amount),0) as totcr," & GetIsNullForSQL() & "(max(amount),0) as maxcr," & GetIsNullForSQL() & "(min(amount),0) as mincr  " & "from Dailytransactions where acno=  " & AccountNumber & " and trndate between '" & GetDateStringForSQL(mStartDate, False) & "'  and '" & GetDateStringForSQL(mEndDate, False) & "'  and " & GetIsNullForSQL() & "(status,0) =0 and authorised =1  and crdr >=" & 1 & " and crdr <=" & 3 & " and type < 26 "
                    End If
                    If mStartDate <> mWorkingDate And mEndDate = mWorkingDate Then
                        strSql = strSql & " union all "
                    End If
                    If mStartDate <> mWorkingDate Then
                        strSql = strSql & " select count(*), " & GetIsNullForSQL() & "(sum(amount),0) as totcr," & GetIsNullForSQL() & "(max(amount),0) as maxcr," & GetIsNullForSQL() & "(min(amount),0) as mincr  " & "from " & strTable1 & " where acno=  " & AccountNumber & " and trndate between '" & GetDateStringForSQL(mStartDate, False) & "'  and '" & GetDateStringForSQL(mEndDate, False) & "'  and " & GetIsNullForSQL() & "(status,0) =0 and authorised =1  and crdr >=" & 1 & " and crdr <=" & 3 & " and type < 26 "
                    End If
                    Dt1 = OpenDataTable(strSql, "", True)
                    AddToLog("GetAccountStatisticsNewCr", strSql)
                    ' Same combining of one or two rows as for debits.
                    If Dt1.Rows.Count > 1 Then
                        mAmtVoucher = IIf(IsDBNull(Dt1.Rows(0)(0)) = True, 0, Dt1.Rows(0)(0))
                        mAmtVoucher += IIf(IsDBNull(Dt1.Rows(1)(0)) = True, 0, Dt1.Rows(1)(0))
                        mAmtToAmt = IIf(IsDBNull(Dt1.Rows(0)(1)) = True, 0, Dt1.Rows(0)(1))
                        mAmtToAmt += IIf(IsDBNull(Dt1.Rows(1)(1)) = True, 0, Dt1.Rows(1)(1))
                    Else
                        mAmtVoucher = IIf(IsDBNull(Dt1.Rows(0)(0)) = True, 0, Dt1.Rows(0)(0))
                        mAmtToAmt = IIf(IsDBNull(Dt1.Rows(0)(1)) = True, 0, Dt1.Rows(0)(1))
                    End If
                    SetMinMaxFromRows(Dt1, mAmtMin, mAmtMax)
            End Select

            GetAccountStatisticsNew = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountStatisticsNew", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' The queries wrap sum, max and min in the null-to-zero function, so a row with no vouchers
    ''' reports 0 for both min and max. Rows whose count is 0 or null are skipped so that zero
    ''' cannot win the comparison. If every row is skipped, both outputs stay 0. Columns are read by
    ''' position: 2 is the maximum and 3 is the minimum.
    ''' </summary>
    Private Sub SetMinMaxFromRows(ByVal Dt1 As DataTable, ByRef mAmtMin As Decimal, ByRef mAmtMax As Decimal)
        Dim vFound As Boolean = False
        mAmtMin = 0
        mAmtMax = 0
        For Each objRow As DataRow In Dt1.Rows
            If Not IsDBNull(objRow(0)) AndAlso CDec(objRow(0)) > 0 Then
                ' vFound makes the first qualifying row set both values outright. Later rows only
                ' widen the range.
                If Not vFound OrElse CDec(objRow(2)) > mAmtMax Then mAmtMax = CDec(objRow(2))
                If Not vFound OrElse CDec(objRow(3)) < mAmtMin Then mAmtMin = CDec(objRow(3))
                vFound = True
            End If
        Next
    End Sub
    ''' <summary>
    ''' Fills the closing-balance statistics for the range. pOpenBal is used only when the range
    ''' starts on the working date.
    ''' </summary>
    Private Function GetAccountStatisticsBalanceNew(ByVal AccountNumber As Double, ByVal mStartDate As Date, ByRef mEndDate As Date, ByRef mAmtMin As Decimal, ByRef mAmtMax As Decimal, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal pOpenBal As Decimal, ByRef pAvgBal As Decimal, ByRef pCrBalCnt As Integer, ByRef pDrBalCnt As Integer) As Boolean
        Dim strSql As String = ""
        Dim clsDBal As dBalances
        Dim clsGBal As dBalances
        Dim Dt1 As New DataTable
        Dim vState As Boolean
        Dim vTable As String
        Dim vDate As Date

        Try
            ' Starting on the working date, the opening balance stands in for the whole range. It
            ' becomes the max, min and average, and counts as a single day.
            If mStartDate = mWorkingDate Then
                mAmtMax = pOpenBal
                mAmtMin = pOpenBal
                pAvgBal = pOpenBal
                ' A zero balance counts as a credit day.
                If pOpenBal >= 0 Then
                    pCrBalCnt = 1
                    pDrBalCnt = 0
                Else
                    pCrBalCnt = 0
                    pDrBalCnt = 1
                End If
                Return True
            End If
            clsDBal = New dBalances
            ' The branch passed here comes from gBranchCode(AccountNumber), not from the
            ' mBranchCode parameter.
            Dt1 = clsDBal.GetClosingBalanceForDates(AccountNumber, mStartDate, mEndDate, gBranchCode(AccountNumber))

            ' With no rows, every ByRef output keeps whatever value the caller passed in.
            If Dt1.Rows.Count > 0 Then
                mAmtMax = Dt1.Compute("Max(closingbalance)", Nothing)
                mAmtMin = Dt1.Compute("Min(closingbalance)", Nothing)
                pAvgBal = Dt1.Compute("Avg(closingbalance)", Nothing)
                ' Example: closing balances of 100, -50 and 200 give max 200, min -50, average
                ' 83.33, 2 credit days and 1 debit day.
                pCrBalCnt = Dt1.Compute("Count(closingbalance)", "closingbalance>=0")
                pDrBalCnt = Dt1.Compute("Count(closingbalance)", "closingbalance<0")
            End If

            Dt1.Dispose()
            Dt1 = Nothing
            clsDBal = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountStatisticsBalanceNew", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Computes an average daily balance into dblSumBal from monthly transaction rows. The
    ''' arithmetic uses day-of-month numbers, so FDate and sDate are expected to fall in the same
    ''' month.
    ''' </summary>
    Private Function GetAvgBal(ByVal vacno As Double, ByVal FDate As Date, ByVal sDate As Date, ByRef dblSumBal As Decimal, ByVal strTable As String) As Boolean
        Dim vDaysInMonth As Short
        Dim strSql As String
        Dim vStartDate As Short
        Dim vEndDate As Short
        Dim vOpeningBalance As Double

        Dim Dt As New DataTable
        Dim vctr As Short
        Dim vctr1 As Short
        Dim strQuery As String = ""
        Dim objDataRow As DataRow

        Try
            ' The comparison is case-sensitive text. On a match, the result is the account's
            ' stored opening balance, not an average.
            If strTable = "Dailytransactions" Then
                strQuery = "select openingbalance from accounts  where acno =" & vacno
                Dt = OpenDataTable(strQuery, "", True)
                AddToLog("GetAvgBal", strQuery)
                If Dt.Rows.Count <> 0 Then
                    dblSumBal = IIf(IsDBNull(Dt.Rows(0)("OpeningBalance")) = True, 0, Dt.Rows(0)("OpeningBalance"))
                Else
                    dblSumBal = 0
                End If
                Return True
            Else
                ' The subquery nets every matching amount in the range, taking debits as negative,
                ' so each row carries the same total.
                strSql = "SELECT a.Trndate,a.OpeningBalance,a.type,a.actype,  " & _
                         " (select sum(case when crdr > 3 or (crdr = 3 and type = 21) then -amount else amount end) from Monthlytransactions where acno=a.acno and  " & GetIsNullForSQL() & "(status,0) = 0 And Authorised = 1  and TrnDate BETWEEN '" & GetDateStringForSQL(FDate, False) & "' AND '" & GetDateStringForSQL(sDate, False) & "' and Acno = " & vacno & ") amount, " & _
                         " crdr FROM Monthlytransactions a  " & _
                         " WHERE a.Acno = " & vacno & " AND a.TrnDate bETWEEN '" & GetDateStringForSQL(FDate, False) & "' AND '" & GetDateStringForSQL(sDate, False) & "'  AND " & GetIsNullForSQL() & "(a.Status,0)=0 AND a.Authorised=1" & " ORDER BY a.TrnDate"
                Dt = OpenDataTable(strSql, "", True)
                AddToLog("GetAvgBal", strSql)
                ' The day count is inclusive: the 1st to the 30th gives 30.
                vDaysInMonth = DateDiff(DateInterval.Day, FDate, sDate) + 1
                If Dt.Rows.Count > 0 Then
                    vStartDate = DatePart(DateInterval.Day, FDate)
                    dblSumBal = 0
                    ' Each row's opening balance is added once for every day from vStartDate up to
                    ' the day before that row's date. Further rows on the same date add nothing,
                    ' because vStartDate is already past vEndDate.
                    For Each objDataRow In Dt.Rows
                        vEndDate = DatePart(DateInterval.Day, CDate(objDataRow.Item("TrnDate"))) - 1
                        For vctr1 = vStartDate To vEndDate
                            dblSumBal = IIf(IsDBNull(dblSumBal) = True, 0, dblSumBal) + IIf(IsDBNull(objDataRow.Item("OpeningBalance")) = True, 0, objDataRow.Item("OpeningBalance"))
                        Next vctr1
                        vStartDate = vEndDate + 1
                    Next
                    ' The balance carried to the remaining days is the first row's opening balance
                    ' plus the net amount, in which crdr above 3, or crdr 3 with type 21, counts as
                    ' negative.
                    vOpeningBalance = IIf(IsDBNull(Dt.Rows(0).Item("OpeningBalance")) = True, 0, Dt.Rows(0).Item("OpeningBalance")) + IIf(IsDBNull(Dt.Rows(0).Item("Amount")) = True, 0, Dt.Rows(0).Item("Amount"))
                    ' The days from the last transaction date through sDate each get the carried
                    ' balance.
                    If vEndDate < DatePart(DateInterval.Day, sDate) Then
                        For vctr = 1 To DatePart(DateInterval.Day, sDate) - vEndDate
                            dblSumBal = dblSumBal + vOpeningBalance
                        Next vctr
                    End If

                    ' Example: FDate is the 1st and sDate the 30th, with rows on the 5th (opening
                    ' 1000) and the 20th (opening 1200), and a net amount of 300. The daily sum is
                    ' 4×1000 + 15×1200 + 11×1300 = 36300, and 36300 / 30 = 1210. With no rows,
                    ' dblSumBal keeps its incoming value.
                    dblSumBal = dblSumBal / vDaysInMonth
                End If
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvgBal", g_modName, True)
        End Try
    End Function

End Class
