' Computes interest on fixed and recurring deposits held in the shared objDeposit record, and
' decides whether a customer's deposit interest should have TDS deducted. CalcDailyDepInt and
' CalcRDDepInt walk forward one month at a time from a start date. For each month they take a
' minimum balance from GetMinBalBetweenDate, may cap it by installment-based amounts, and add
' balance × rate / 1200; the total is then rounded by AmountRoundOff. The rate is the premature
' rate from FindRate when mvarBlnIsForPreMatPay is set, otherwise objDeposit.InterestRate. The
' three TDS checks return True as soon as the customer's fiscal interest exceeds the limit, and
' otherwise fall through to False.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Partial Public Class bFDInterest
    Inherits BusinessCommon
#Region "Private Variables"


#End Region

#Region "log"
    Private Function OpenLogFile() As Object 'Opens the log file
        Try
        Catch ex As Exception
            Throw LANVOVEXError(ex, "OpenLogFile", g_modName)
        End Try
    End Function

    Private Function WriteToLog(ByVal pStr As String) As Object 'Writes the Given string to the log file
    End Function

    Private Function CloseLogFile() As Object 'Closes the log file
    End Function
#End Region

    ''' <summary>
    ''' Steps from objDeposit.ProvisionDueDate by InterestFrequency (1, 2, 3, 4 give 1, 3, 6, 12
    ''' months) and returns the last step date not after IntDate, which ToDt remembers once
    ''' WorkingDt passes IntDate. Example: due 15-Jan, quarterly, IntDate 20-Jul visits 15-Jan,
    ''' 15-Apr, 15-Jul and stops at 15-Oct, so 15-Jul is returned.
    ''' </summary>
    Private Function GetTillDate() As Object
        Try
            Dim ToDt, WorkingDt As Object

            ToDt = ""
            WorkingDt = CDate(objDeposit.ProvisionDueDate)
            Do Until CDate(WorkingDt) > IntDate
                ToDt = CDate(WorkingDt)
                With objDeposit
                    If .InterestFrequency = 1 Then
                        WorkingDt = DateAdd(DateInterval.Month, 1, CDate(WorkingDt))
                    ElseIf .InterestFrequency = 2 Then
                        WorkingDt = DateAdd(DateInterval.Month, 3, CDate(WorkingDt))
                    ElseIf .InterestFrequency = 3 Then
                        WorkingDt = DateAdd(DateInterval.Month, 6, CDate(WorkingDt))
                    ElseIf .InterestFrequency = 4 Then
                        WorkingDt = DateAdd(DateInterval.Month, 12, CDate(WorkingDt))
                    End If
                End With
            Loop
            If CDate(WorkingDt) = IntDate Then
            ElseIf CDate(WorkingDt) > IntDate Then
                WorkingDt = ToDt
            End If
            GetTillDate = WorkingDt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTillDate", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the rate for the deposit's premature tenure (PreMatureMonths and PreMatureDays)
    ''' under its interest pattern, with the premature flag set to True.
    ''' </summary>
    Private Function GetPreMatureIntRate() As Single
        Try
            GetPreMatureIntRate = FindRate(objDeposit.InterestPattern, objDeposit.DepositDate, objDeposit.DepositAmount,
                                            objDeposit.PreMatureMonths, objDeposit.PreMatureDays, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPreMatureIntRate", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Wraps bFDInterestRate.GetInterestRate; note that iDays is passed ahead of iMonths there. Any
    ''' failure is rethrown through LANVOVEXError under the tag "FDInterestRate".
    ''' </summary>
    Function FindRate(ByVal iPattern As Short, ByVal dDate As Date, ByVal dAmount As Decimal, ByVal iMonths As Short,
                      ByVal iDays As Short, Optional ByVal iGetPreMatureRate As Boolean = False) As Single
        Dim objBFDIR As bFDInterestRate = New bFDInterestRate
        Try
            objBFDIR = New bFDInterestRate
            FindRate = objBFDIR.GetInterestRate(iPattern, dDate, dAmount, iDays, iMonths, iGetPreMatureRate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FDInterestRate", g_modName)
        Finally
            objBFDIR = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Monthly-product interest from pStDt to pEndDt: each month's minimum balance earns rate/1200,
    ''' and the summed total is rounded at the end.
    ''' </summary>
    Private Function CalcDailyDepInt(ByVal pblnIsPreMat As Boolean, ByVal pStDt As Date, ByVal pEndDt As Date) As Decimal
        Try
            Dim lEndDt As Date
            Dim lCurdate As Date
            Dim lStartDt As Date
            Dim lblnallowIntOnPartMth As Boolean
            Dim ldecCalcInt As Decimal
            Dim lFDSch As Integer
            Dim ldecDepMonInst As Decimal
            Dim ldecPreMatureInterestRate As Single
            Dim ldecMinBal As Decimal
            Dim lMinProductDay As Short
            ' The premature rate applies only when the shared mvarBlnIsForPreMatPay flag is set,
            ' so callers must set it before calling this.
            If mvarBlnIsForPreMatPay Then
                ldecPreMatureInterestRate = GetPreMatureIntRate
            Else
                ldecPreMatureInterestRate = objDeposit.InterestRate
            End If
            ' lMinProductDay stays 0 unless the account type gives a positive day; this later
            ' chooses the last argument passed to GetMinBalBetweenDate.
            If Not IsDBNull(objAcTypeBr.MinimumProductDay) And objAcTypeBr.MinimumProductDay > 0 Then lMinProductDay = objAcTypeBr.MinimumProductDay
            ' Part-month interest is allowed only when AllowIntOnPartMth is exactly 1; without it
            ' the loop stops at the first month whose end falls past pEndDt.
            If Not IsDBNull(objAcTypeBr.AllowIntOnPartMth) And objAcTypeBr.AllowIntOnPartMth = 1 Then
                lblnallowIntOnPartMth = True
            Else
                lblnallowIntOnPartMth = False
            End If
            lStartDt = pStDt
            ' If the configured day does not exist in pStDt's month, that month's last day is
            ' used, e.g. 30 for 31 in April. Later months come from AddMonths, which clamps the day.
            If lMinProductDay > 0 Then
                lStartDt = DayOfMonthOrLast(lStartDt.Year, lStartDt.Month, CInt(lMinProductDay))
            End If
            ' For bank nature 11 the expected balance is installments due up to pEndDt ×
            ' InstallmentAmount. Example: monthly, deposit 10-Jan, pEndDt 31-Mar gives a month
            ' difference of 2, plus 1, so 3 installments.
            If getBankNature() = 11 Then
                If objDeposit.InstallmentFrequency = 1 Then
                    lFDSch = DateDiff(DateInterval.Month, objDeposit.DepositDate, pEndDt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                ElseIf objDeposit.InstallmentFrequency = 3 Then
                    lFDSch = DateDiff(DateInterval.Day, objDeposit.DepositDate, pEndDt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                ElseIf objDeposit.InstallmentFrequency = 4 Then
                    lFDSch = DateDiff(DateInterval.Day, objDeposit.DepositDate, pEndDt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    ' lFDSch is an Integer, so the weekly quotient is rounded on assignment, e.g.
                    ' 30 days / 7 = 4.29 becomes 4; fortnightly works the same way with 15.
                    lFDSch = lFDSch / 7
                ElseIf objDeposit.InstallmentFrequency = 5 Then
                    lFDSch = DateDiff(DateInterval.Day, objDeposit.DepositDate, pEndDt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    lFDSch = lFDSch / 15
                End If
                ' With InterestIndicator 1, interest already credited (InterestAmount) counts
                ' toward the expected balance; a zero installment count leaves it 0, which turns
                ' off the cap below.
                If objDeposit.InterestIndicator = 1 Then
                    If lFDSch <> 0 Then
                        ldecDepMonInst = lFDSch * objDeposit.InstallmentAmount + objDeposit.InterestAmount
                    Else
                        ldecDepMonInst = 0
                    End If

                Else
                    ldecDepMonInst = lFDSch * objDeposit.InstallmentAmount
                End If
            End If
            Do While lStartDt <= pEndDt
                lCurdate = lStartDt
                ' February's end comes from Date.DaysInMonth, so leap years give the 29th; other
                ' months use LDay for their month number.
                If lStartDt.Month = 2 Then
                    lEndDt = New Date(lStartDt.Year, lStartDt.Month, Date.DaysInMonth(lStartDt.Year, lStartDt.Month))
                Else
                    lEndDt = New Date(lStartDt.Year, lStartDt.Month, LDay(lStartDt.Month))
                End If
                ' As in CalcRDDepInt, the test is >, so a month ending exactly on pEndDt is kept
                ' whole; only a later month end is a part month.
                If lEndDt > pEndDt Then
                    If lblnallowIntOnPartMth Then
                        lEndDt = pEndDt
                    Else
                        Exit Do
                    End If
                End If
                If lMinProductDay > 0 Then
                    ldecMinBal = GetMinBalBetweenDate(lStartDt, lEndDt, lCurdate, objDeposit.Acno, False, True)
                Else
                    ldecMinBal = GetMinBalBetweenDate(lStartDt, lEndDt, lCurdate, objDeposit.Acno, False, False)
                End If

                ' For bank nature 11 the month's balance is capped at the expected installment
                ' balance whenever that is nonzero.
                If getBankNature() = 11 Then
                    If ldecDepMonInst <> 0 Then
                        If ldecDepMonInst < ldecMinBal Then
                            ldecMinBal = ldecDepMonInst
                        Else
                            ldecMinBal = ldecMinBal
                        End If
                    End If
                    If Not IsDBNull(objDeposit.InstallmentDueDate) Then
                        ' When the next installment falls due after the working date but within
                        ' this period and every due installment is paid, the expected balance
                        ' replaces the actual minimum.
                        If (objDeposit.InstallmentDueDate > mvarWorkingDate) And (objDeposit.InstallmentDueDate <= pEndDt) And (objDeposit.DueInstallament = objDeposit.PaidInstallment) Then
                            ldecMinBal = ldecDepMonInst
                        End If
                    End If

                End If

                ' Annual percentage turned into one month's interest, e.g. 10000 at 6 gives 10000
                ' × 6 / 1200 = 50.
                ldecCalcInt = ldecCalcInt + ldecMinBal * ldecPreMatureInterestRate / 1200
                ' AddMonths clamps the day, so a start day of 31 becomes 30 in April and stays 30
                ' afterwards.
                lStartDt = lStartDt.AddMonths(1)
            Loop
            ' A missing or zero round-off defaults to 0.01 and is written back onto objAcTypeBr,
            ' so later users of that object see 0.01 too.
            If IsDBNull(objAcTypeBr.CreditInterestRoundOff) Or objAcTypeBr.CreditInterestRoundOff = 0 Then
                objAcTypeBr.CreditInterestRoundOff = 0.01
            End If
            ldecCalcInt = AmountRoundOff(ldecCalcInt, objAcTypeBr.CreditInterestRoundOff, False)
            CalcDailyDepInt = ldecCalcInt
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalcDailyDepInt", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Recurring-deposit interest from pStDt to pEndDt. It takes a shortcut for fully paid
    ''' deposits; otherwise it sums a first broken-month amount and monthly products, with quarterly
    ''' compounding when InterestIndicator is 1.
    ''' </summary>
    Private Function CalcRDDepInt(ByVal pblnIsPreMat As Boolean, ByVal pStDt As Date, ByVal pEndDt As Date) As Decimal
        Try
            Dim lEndDt As Date
            Dim lCurdate As Date
            Dim lStartDt As Date
            Dim lblnallowIntOnPartMth As Boolean
            Dim ldecCalcInt As Decimal
            Dim lFDSch As Integer
            Dim ldecPmtInt As Decimal
            Dim ldecDepMonInst As Decimal
            Dim ldecPreMatureInterestRate As Decimal
            Dim ldecMinBal As Decimal
            Dim lMinProductDay As Short
            Dim lintTotalmonth As Integer
            If mvarBlnIsForPreMatPay Then
                ldecPreMatureInterestRate = GetPreMatureIntRate
            Else
                ldecPreMatureInterestRate = objDeposit.InterestRate
            End If

            ' The shortcut applies only for day-begin runs, for a deposit that already holds the
            ' full PeriodMonth × InstallmentAmount, and when the configured bank short name is not
            ' the one excluded here. Interest is then maturity amount minus net principal, minus
            ' interest paid, tax, penal and already-accrued interest. Example: 13000 − 12 × 1000 −
            ' 500 paid = 500.
            If objDeposit.DepositAmount >= objDeposit.PeriodMonth * objDeposit.InstallmentAmount And vblnIsCalledFromDayBegin And Not (Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "LANVIRIX" Then
                With objDeposit
                    CalcRDDepInt = .MaturityAmount - (.PeriodMonth * .InstallmentAmount - .PartWithdrawal)
                    CalcRDDepInt = CalcRDDepInt - (.InterestPaid - .PartWithdrawalPaid)
                    CalcRDDepInt = CalcRDDepInt - (.CummulativeTax - .PartWithdrawalTax)
                    CalcRDDepInt = CalcRDDepInt - .TaxAmount
                    CalcRDDepInt = CalcRDDepInt - .PenalAmount
                    CalcRDDepInt = CalcRDDepInt - .InterestAmount
                End With
            Else
                If Not IsDBNull(objAcTypeBr.MinimumProductDay) And objAcTypeBr.MinimumProductDay > 0 Then lMinProductDay = objAcTypeBr.MinimumProductDay
                If Not IsDBNull(objAcTypeBr.AllowIntOnPartMth) And objAcTypeBr.AllowIntOnPartMth = 1 Then
                    lblnallowIntOnPartMth = True
                Else
                    lblnallowIntOnPartMth = False
                End If
                lStartDt = pStDt
                ' When the period starts on the deposit date, the first month is paid as simple
                ' day interest, and the count includes both ends. Example: deposit 20-Jan, 1000 at
                ' 7: 12 days gives 1000 × 7 × 12 / 36500 = 2.30. Monthly products then start on
                ' the 1st of the next month; DateSerial rolls month 13 into January.
                If objDeposit.DepositDate = pStDt Then
                    lintTotalmonth = DateDiff(DateInterval.Day, objDeposit.DepositDate, DateSerial(CDate(objDeposit.DepositDate).Year, CDate(objDeposit.DepositDate).Month, DateTime.DaysInMonth(CDate(objDeposit.DepositDate).Year, CDate(objDeposit.DepositDate).Month)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    ldecPmtInt = (objDeposit.InstallmentAmount * ldecPreMatureInterestRate * lintTotalmonth) / 36500
                    lStartDt = DateSerial(CDate(objDeposit.DepositDate).Year, CDate(objDeposit.DepositDate).Month + 1, 1)
                    CalcRDDepInt = CalcRDDepInt + ldecPmtInt
                End If

                ' The start is moved to the configured minimum product day; if that day does not
                ' exist in the month, DayOfMonthOrLast handles it the same way as in
                ' CalcDailyDepInt.
                If lMinProductDay > 0 Then
                    lStartDt = DayOfMonthOrLast(lStartDt.Year, lStartDt.Month, CInt(lMinProductDay))
                End If

                ' ldecCalcInt holds interest snapshotted at quarter months; it is added to each
                ' later month's balance so that earlier interest earns interest.
                ldecCalcInt = 0
                Do While lStartDt <= pEndDt
                    lCurdate = lStartDt
                    ' February is given 29 days whenever the year is divisible by 4; other months
                    ' use LDay.
                    If Month(lStartDt) = 2 And Year(lStartDt) Mod 4 = 0 Then
                        lEndDt = New Date(lStartDt.Year, lStartDt.Month, 29)
                    Else
                        lEndDt = New Date(lStartDt.Year, lStartDt.Month, LDay(lStartDt.Month))
                    End If
                    If lEndDt > pEndDt Then
                        If lblnallowIntOnPartMth Then
                            lEndDt = pEndDt
                        Else
                            Exit Do
                        End If
                    End If

                    ' Installments due by this month: months since deposit plus 1, divided by 2 or
                    ' 3 for frequencies 5 and 3 and rounded into the Integer. Example: deposit
                    ' Jan, month Jun gives 6, or 2 for frequency 3. Other frequencies keep
                    ' lFDSch's previous value, which starts at 0.
                    If objDeposit.InstallmentFrequency = 1 Then
                        lFDSch = DateDiff(DateInterval.Month, objDeposit.DepositDate, lStartDt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                    ElseIf objDeposit.InstallmentFrequency = 5 Then
                        lFDSch = DateDiff(DateInterval.Month, objDeposit.DepositDate, lStartDt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        lFDSch = lFDSch / 2
                    ElseIf objDeposit.InstallmentFrequency = 3 Then
                        lFDSch = DateDiff(DateInterval.Month, objDeposit.DepositDate, lStartDt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        lFDSch = lFDSch / 3
                    End If
                    If objDeposit.InterestIndicator = 1 Then
                        ldecDepMonInst = lFDSch * objDeposit.InstallmentAmount + objDeposit.InterestAmount
                    Else
                        ldecDepMonInst = lFDSch * objDeposit.InstallmentAmount
                    End If

                    ' The fifth argument is True exactly when a minimum product day is configured.
                    ldecMinBal = GetMinBalBetweenDate(lStartDt, lEndDt, lCurdate, objDeposit.Acno, IIf(lMinProductDay = 0, False, True), False)

                    ' The month's balance never counts for more than the deposit amount plus
                    ' interest already credited.
                    If ldecMinBal > (objDeposit.DepositAmount + objDeposit.InterestAmount) Then
                        ldecMinBal = objDeposit.DepositAmount + objDeposit.InterestAmount
                    End If


                    ' The lower of expected installments and actual minimum is used, and a zero
                    ' expected amount means the actual minimum. Either way, the compounded
                    ' interest is then added.
                    If ldecDepMonInst <> 0 And ldecDepMonInst < ldecMinBal Then
                        ldecMinBal = ldecDepMonInst + ldecCalcInt
                    Else
                        ldecMinBal = ldecMinBal + ldecCalcInt
                    End If

                    ' If the next installment is still ahead within the period and nothing is
                    ' overdue, the expected installment balance (plus compounded interest)
                    ' replaces the minimum.
                    If Not IsDBNull(objDeposit.InstallmentDueDate) Then
                        If (objDeposit.InstallmentDueDate > mvarWorkingDate) And (objDeposit.InstallmentDueDate <= pEndDt) And (objDeposit.DueInstallament = objDeposit.PaidInstallment) Then
                            ldecMinBal = ldecDepMonInst + ldecCalcInt
                        End If
                    End If

                    ldecPmtInt = ldecMinBal * ldecPreMatureInterestRate / 1200
                    CalcRDDepInt = CalcRDDepInt + ldecPmtInt
                    ' In March, June, September and December, with InterestIndicator 1, the
                    ' running total becomes the compounding base for the following months.
                    If Month(lStartDt) Mod 3 = 0 And objDeposit.InterestIndicator = 1 Then
                        ldecCalcInt = CalcRDDepInt
                    End If
                    lStartDt = lStartDt.AddMonths(1)

                Loop
            End If
            ' Both branches end here, so the shortcut result is also rounded, with the same 0.01
            ' default written back onto objAcTypeBr.
            If IsDBNull(objAcTypeBr.CreditInterestRoundOff) Or objAcTypeBr.CreditInterestRoundOff = 0 Then
                objAcTypeBr.CreditInterestRoundOff = 0.01
            End If
            CalcRDDepInt = AmountRoundOff(CalcRDDepInt, objAcTypeBr.CreditInterestRoundOff, False)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalcRDDepInt", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Counts installment dates from DepositDate, stepping by 1, 3, 6 or 12 months for
    ''' InstallmentFrequency 1 to 4, that fall strictly before pAsOnDt. It returns count ×
    ''' InstallmentAmount through pCurRetDuePrincipal. Example: deposit 1-Jan, monthly, as on 15-Mar
    ''' counts 1-Jan, 1-Feb and 1-Mar, giving 3 × InstallmentAmount.
    ''' </summary>
    Private Function GetDueInstnAmtAsOn(ByVal pAsOnDt As Object, ByRef pCurRetDuePrincipal As Decimal) As Short
        Try
            Dim lintTenure As Object
            Dim lintInstallmentgap As Short
            Dim lCnt As Short
            With objDeposit
                If .InstallmentFrequency = 1 Then
                    lintInstallmentgap = 1
                ElseIf .InstallmentFrequency = 2 Then
                    lintInstallmentgap = 3
                ElseIf .InstallmentFrequency = 3 Then
                    lintInstallmentgap = 6
                ElseIf .InstallmentFrequency = 4 Then
                    lintInstallmentgap = 12
                End If
                lintTenure = .DepositDate
                Do While CDate(lintTenure) < CDate(pAsOnDt)
                    lCnt = lCnt + 1
                    lintTenure = DateAdd(DateInterval.Month, lintInstallmentgap, CDate(lintTenure))
                Loop
                pCurRetDuePrincipal = CDec(lCnt) * objDeposit.InstallmentAmount
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalcRDDepInt", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Decides in a fixed order: a failed yearly-tax read returns False; a nonzero yearly tax for
    ''' this deposit returns True; any counted yearly-tax record for the customer (and branch)
    ''' returns True. Otherwise the customer's summed fiscal amount and this account's current
    ''' interest are weighed against pTaxLimitAmount, and the result is False unless some check
    ''' passes.
    ''' </summary>
    Private Function IsValidForTDSCalculation(ByVal pAcno As Double, ByVal pDepositNumber As Short, ByVal pCustomerNo As Integer, ByVal pTDSOnAmount As Decimal, ByVal pTaxLimitAmount As Decimal, ByVal pTDSGroup As Short, Optional ByVal pBranchCode As Integer = 0, Optional ByVal mCurAcIntAmt As Decimal = 0) As Boolean
        Dim rs As DataTable = Nothing
        Dim lrs2 As DataTable
        Dim lFiscalAmt As Decimal
        Dim dtMainYearEndDate As Date
        Dim dtFromDate As Date
        Dim ldefDeposit As dDepositmaster
        Dim dcommon As DataCommon
        Dim objBankParameter As dBankParameters
        Dim incount As Integer
        Try
            Dim lstrSQL As String
            dtMainYearEndDate = Me.dtMainYearEndDate
            ldefDeposit = New dDepositmaster
            If Not ldefDeposit.GetYearlyTax(pAcno, pDepositNumber, lFiscalAmt) Then
                Return False
            Else
                If lFiscalAmt <> 0 Then
                    Return True
                End If
                incount = ldefDeposit.GetYearlyTaxCount(pCustomerNo, pBranchCode)
                If incount > 0 Then
                    Return True

                End If
                dcommon = New DataCommon
                ' An unset Date field equals Date's default value, which makes the code read the
                ' year end from bank parameters. The window start is always one year before the
                ' year end.
                If dtMainYearEndDate = Nothing Or IsNothing(dtMainYearEndDate) Then
                    objBankParameter = New dBankParameters
                    If Not objBankParameter.GetYearEndDate(dtMainYearEndDate) Then
                        Return False
                    End If
                    dtFromDate = DateAdd(DateInterval.Year, -1, dtMainYearEndDate)
                Else
                    dtFromDate = DateAdd(DateInterval.Year, -1, dtMainYearEndDate)
                End If

                ' Sums fiscalamount over the customer's deposits whose account type has
                ' calculatetds = 1, deposited on or after 1-Jul-1995 (using depositdate when
                ' dateofdeposit is null). Deposits closed (status 9) after the year end are left
                ' out.
                lstrSQL = "select " & dcommon.GetIsNullForSQL() & "(sum(fiscalamount),0) FiscalAmount from depositmaster d,accounts a,accounttype t " &
                       " where D.ACNO=A.ACNO AND " &
                       " A.customernumber= " & pCustomerNo & " and ((dateofdeposit is not null and " &
                       " dateofdeposit>='01-jul-1995') or (dateofdeposit is null and depositdate>='01-jul-1995')) " &
                       " and ((d.status=9 and d.closingdate <= '" & dcommon.GetDateStringForSQL(dtMainYearEndDate, False) & "') or d.status<>9)  and a.actype = t.code and a.currencycode= t.currencycode and " &
                       "t.calculatetds = 1 "
                ' A nonzero branch code limits the sum to that branch and requires the deposit and
                ' account branches to match.
                If pBranchCode <> 0 Then
                    lstrSQL = lstrSQL & " and a.branchcode = " & pBranchCode & " and a.branchcode = d.branchcode "
                End If

                rs = dcommon.OpenDataTable(lstrSQL, rs, "", True)
                If rs.Rows().Count <> 0 Then
                    If Val(rs.Rows(0).Item("FiscalAmount").ToString) <> 0 Then
                        ' lFiscalAmt is 0 here, because a nonzero value returned earlier, so this
                        ' compares only mCurAcIntAmt with the limit.
                        If lFiscalAmt + mCurAcIntAmt > pTaxLimitAmount Then
                            Return True

                        Else
                            ' The customer's summed fiscal amount plus current interest is passed
                            ' to FindFiscal, and TDS applies if its result exceeds the limit.
                            lFiscalAmt = mCurAcIntAmt + Val(rs.Rows(0).Item("FiscalAmount").ToString)
                            lFiscalAmt = FindFiscal(lFiscalAmt, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, dtFromDate, pBranchCode)
                            If lFiscalAmt > pTaxLimitAmount Then
                                Return True
                            End If
                        End If

                    Else
                        lFiscalAmt = mCurAcIntAmt
                        lFiscalAmt = FindFiscal(lFiscalAmt, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, dtFromDate, pBranchCode)
                        If lFiscalAmt > pTaxLimitAmount Then
                            Return True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForTDSCalculation", g_modName)

        Finally
            dcommon = Nothing
            lrs2 = Nothing
            rs = Nothing
            ldefDeposit = Nothing
            objBankParameter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same threshold logic as IsValidForTDSCalculation, but the caller supplies the fiscal amount
    ''' in Fiscal instead of having it read from the database. Example: limit 40000, Fiscal 35000
    ''' and current interest 6000 give 41000, so True.
    ''' </summary>
    Private Function IsValidForTDSCalculationNew(ByVal pAcno As Double, ByVal pDepositNumber As Short, ByVal pCustomerNo As Integer, ByVal pTDSOnAmount As Decimal, ByVal pTaxLimitAmount As Decimal, ByVal pTDSGroup As Short, Optional ByVal pBranchCode As Integer = 0, Optional ByVal mCurAcIntAmt As Decimal = 0, Optional ByVal Fiscal As Decimal = 0) As Boolean
        Dim rs As DataTable = Nothing
        Dim lrs2 As DataTable
        Dim dtMainYearEndDate As Date
        Dim dtFromDate As Date
        Dim dcommon As DataCommon
        Dim objBankParameter As dBankParameters
        Try
            dtMainYearEndDate = Me.dtMainYearEndDate

            dcommon = New DataCommon
            ' As above, an unset year-end field falls back to the bank parameters, and False is
            ' returned if that read fails.
            If dtMainYearEndDate = Nothing Or IsNothing(dtMainYearEndDate) Then
                objBankParameter = New dBankParameters
                If Not objBankParameter.GetYearEndDate(dtMainYearEndDate) Then
                    Return False
                End If
                dtFromDate = DateAdd(DateInterval.Year, -1, dtMainYearEndDate)
            Else
                dtFromDate = DateAdd(DateInterval.Year, -1, dtMainYearEndDate)
            End If

            If Fiscal <> 0 Then
                If Fiscal + mCurAcIntAmt > pTaxLimitAmount Then
                    Return True
                Else
                    Fiscal = mCurAcIntAmt + Fiscal
                    Fiscal = FindFiscal(Fiscal, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, dtFromDate, pBranchCode)
                    If Fiscal > pTaxLimitAmount Then
                        Return True
                    End If
                End If
            Else
                ' With no prior fiscal amount, only the current account interest is passed to
                ' FindFiscal.
                Fiscal = mCurAcIntAmt
                Fiscal = FindFiscal(Fiscal, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, dtFromDate, pBranchCode)
                If Fiscal > pTaxLimitAmount Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForTDSCalculationNew", g_modName)

        Finally
            dcommon = Nothing
            lrs2 = Nothing
            rs = Nothing
            objBankParameter = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Check for a new account. True if any of the customer's deposits has nonzero yearlytax;
    ''' otherwise the customer's summed fiscal amount plus pTDSOnAmount is weighed against the
    ''' limit. FindFiscal is always called with branch 0.
    ''' </summary>
    Private Function IsValidTDScalcForNewAc(ByVal pAcno As Double, ByVal pDepositNumber As Short, ByVal pCustomerNo As Integer, ByVal pTDSOnAmount As Decimal, ByVal pTaxLimitAmount As Decimal, ByVal pTDSGroup As Short) As Boolean
        Dim rs As DataTable
        Dim lFiscalAmt As Decimal
        Dim dtFromDate As Date
        Dim dcommon As DataCommon
        dcommon = New DataCommon

        Dim objbankParameter As New bBankParameters

        Dim lStrSql As String
        Try
            dcommon.OpenDataTable("select Count(*) as total from depositmaster d,accounts a where a.acno=d.acno and a.customernumber = " & pCustomerNo & " and yearlytax<>0", rs, "", True)
            If rs.Rows.Count <> 0 Then
                If Val(rs.Rows(0).Item("total").ToString) <> 0 Then
                    Return True
                End If
            End If

            dcommon = Nothing
            dcommon = New DataCommon

            If Not objbankParameter.GetRecord Then
                Return False
            End If

            dtFromDate = DateAdd(DateInterval.Year, -1, objbankParameter.YearEndDate)
            ' Unlike IsValidForTDSCalculation, this sum has no account-type TDS filter and no
            ' branch filter, and it excludes deposits closed on the year-end date itself, since
            ' the test is closingdate < year end.
            lStrSql = "select " & dcommon.GetIsNullForSQL() & "(sum(fiscalamount),0) FiscalAmount from depositmaster d,accounts a " &
                     " where D.ACNO=A.ACNO AND " &
                     " A.customernumber= " & pCustomerNo & " and ((dateofdeposit is not null and " &
                     " dateofdeposit>='01-jul-1995') or (dateofdeposit is null and depositdate>='01-jul-1995')) " &
                     " and ((d.status=9 and d.closingdate < '" & dcommon.GetDateStringForSQL(objbankParameter.YearEndDate, False) & "') or d.status<>9)"

            dcommon.OpenDataTable(lStrSql, rs, "", True)
            If rs.Rows.Count <> 0 Then
                If Val(rs.Rows(0).Item("FiscalAmount").ToString) <> 0 Then
                    dcommon = Nothing
                    dcommon = New DataCommon
                    lFiscalAmt = Val(rs.Rows(0).Item("FiscalAmount").ToString)
                    If lFiscalAmt + pTDSOnAmount > pTaxLimitAmount Then
                        Return True
                    Else
                        ' On this path only pTDSOnAmount, not the summed fiscal amount, is passed
                        ' on to FindFiscal.
                        lFiscalAmt = pTDSOnAmount
                        lFiscalAmt = FindFiscal(lFiscalAmt, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, dtFromDate, 0)
                        If lFiscalAmt > pTaxLimitAmount Then
                            Return True
                        End If
                    End If
                Else
                    lFiscalAmt = pTDSOnAmount
                    lFiscalAmt = FindFiscal(lFiscalAmt, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, dtFromDate, 0)
                    If lFiscalAmt > pTaxLimitAmount Then
                        Return True
                    End If
                End If
            End If

            objbankParameter = Nothing
            dcommon = Nothing
            rs = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidTDScalcForNewAc", g_modName)
        End Try
    End Function

End Class
