' Computes recurring-deposit interest as a running maturity figure, either for irregular accounts
' or for a variant that adds a bonus rate in months where the account is regular. Both calculators
' read the shared objDeposit and objAcTypeBr state and walk month by month from the start date to
' the end date. Each month they take a capped minimum balance, add any carried quarterly amount,
' and accrue one month of interest. GetBonusRate feeds the second calculator.
' GenerateDataForInterestNotApply records a coded reason when interest is not applied.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bFDInterest
    Inherits BusinessCommon




    'Reccuring Deposit is full paid then only for that type where deposit_Amount = (perioddays * installmentAmount

    'the month end days

    Public Delegate Sub ApplProvAcAmountEventHandler(ByVal Acno As Double, ByVal pProvAppl As Short, ByVal pDepositNo As Short, ByVal Amount As Decimal)
    Public Delegate Sub InfoMsgEventHandler(ByVal pMsg As String)
    Public Delegate Sub PrintDataEventHandler(ByVal pPrintData As String)

    ''' <summary>
    ''' Returns an amount rounded to the branch account type's CreditInterestRoundOff. For a fully
    ''' paid deposit run from day begin, it is the interest still owed. Otherwise it is the interest
    ''' accrued month by month between pStDt and pEndDt. It writes a default round-off of 0.01 back
    ''' into objAcTypeBr when none is set, so later readers see that value.
    ''' </summary>
    Private Function CalcRDDepIntJPSIrregularAc(ByVal pblnIsPreMat As Boolean, ByVal pStDt As Date, ByVal pEndDt As Date) As Decimal

        Dim NoOfMonths As Integer
        Dim PartWithdrawalSinceLastProd As Decimal
        Dim ProductDay As Short
        Dim PrImf As Decimal
        Dim DayCount As Integer
        'value holder
        Dim LastProd As Decimal
        Dim IntRate As Single
        Dim Datab As Date
        Dim datae As Date
        Dim datew As Date
        Dim EndDate As Boolean
        Dim MinBal As Decimal
        Dim IntAmt As Decimal
        Dim maturityamount As Decimal
        'represents deposit amntr+ interestamntr

        Try

            ' This calculator always uses the premature rate, whatever pblnIsPreMat holds.
            IntRate = GetPreMatureIntRate()


            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'If The 1st Installment is paid on a monthdate instated in deposit date add the Installment
            'Amount and the corresponding interest for the remaining days of that month.

            If objDeposit.DepositAmount >= (objDeposit.PeriodMonth * objDeposit.InstallmentAmount) And vblnIsCalledFromDayBegin Then
                'deposit is full paid
                With objDeposit
                    ' The result is MaturityAmount minus the net principal, net interest paid, net
                    ' tax, tax and penalty. For example, 13000 - (12*1000 - 0) - (200 - 0) - 0 - 0
                    ' - 0 = 800 before the next line.
                    maturityamount = .MaturityAmount - ((.PeriodMonth * .InstallmentAmount) - .PartWithdrawal) - (.InterestPaid - .PartWithdrawalPaid) - (.CummulativeTax - .PartWithdrawalTax) - .TaxAmount - .PenalAmount
                    ' Subtracting InterestAmount leaves the part of maturity interest not yet
                    ' accrued, e.g. 800 - 300 = 500.
                    maturityamount = maturityamount - .InterestAmount
                    'For fully matured deposit
                End With
            Else    'Irregular deposits

                ' A MinimumProductDay above zero moves each month's accrual start to that day of
                ' the month.
                If Not IsDBNull(objAcTypeBr.MinimumProductDay) And objAcTypeBr.MinimumProductDay > 0 Then ProductDay = objAcTypeBr.MinimumProductDay

                ' With AllowIntOnPartMth = 1, a final month that ends after pEndDt is accrued up
                ' to pEndDt instead of being skipped.
                If Not IsDBNull(objAcTypeBr.AllowIntOnPartMth) And objAcTypeBr.AllowIntOnPartMth = 1 Then
                    EndDate = True
                Else
                    EndDate = False
                End If

                datew = pStDt

                If objDeposit.DepositDate = pStDt Then
                    ' Day count runs from the deposit date to its month end, inclusive. For
                    ' example, a deposit on the 20th of a 30-day month gives 10 + 1 = 11 days.
                    DayCount = DateDiff(DateInterval.Day, (objDeposit.DepositDate), (DateSerial(CDate(objDeposit.DepositDate).Year, CDate(objDeposit.DepositDate).Month, Date.DaysInMonth(CDate(objDeposit.DepositDate).Year, CDate(objDeposit.DepositDate).Month)))) + 1
                    ' Simple daily interest on one installment for those days, e.g. 1000 * 9 * 11
                    ' / 36500 = 2.71. The installment is converted to Single first.
                    PrImf = System.Convert.ToSingle(objDeposit.InstallmentAmount) * IntRate * DayCount / 36500
                    ' Monthly accrual then starts on the first of the following month, so the
                    ' deposit month is not counted twice.
                    datew = DateSerial(CDate(objDeposit.DepositDate).Year, CType(objDeposit.DepositDate, Date).Month + 1, 1)
                    maturityamount = maturityamount + PrImf
                End If

                'End new deposit calculation

                'Interest calculation

                If ProductDay > 0 Then datew = New Date(datew.Year, datew.Month, CInt(ProductDay))
                'If there is any productday, interest
                'has to be calculated from that day.

                LastProd = 0
                ' Each pass handles one month, from datew to its month end datae, and advances
                ' datew by one month at the end.
                Do While datew <= pEndDt

                    Datab = datew

                    'Calculating the last day for which, Interest is to be calculated.

                    If Month(datew) = 2 And Year(datew) Mod 4 = 0 Then
                        ' February of a year divisible by 4 ends on the 29th. For other months the
                        ' day comes from LDay for that month number.
                        datae = New Date(datew.Year, datew.Month, 29)
                    Else
                        datae = New Date(datew.Year, datew.Month, LDay(datew.Month))
                    End If

                    If datae > pEndDt Then
                        ' If part months are not allowed, GoTo skips the accrual and still runs
                        ' the quarter carry-forward and the month step.
                        If EndDate = False Then GoTo NextIn Else datae = pEndDt
                    End If

                    If objDeposit.InstallmentFrequency = DepositInterestFrequencyEnum.Monthly Then
                        ' The count of installments expected by datew includes the deposit month.
                        ' A deposit in January checked in March gives 2 + 1 = 3.
                        NoOfMonths = DateDiff(DateInterval.Month, (objDeposit.DepositDate), datew) + 1
                    ElseIf objDeposit.InstallmentFrequency = DepositInterestFrequencyEnum.Quarterly Then
                        NoOfMonths = DateDiff(DateInterval.Month, (objDeposit.DepositDate), datew) + 1
                        ' Under Option Strict Off, the Double quotient is rounded into the Integer
                        ' using banker's rounding. So 5 / 2 = 2.5 becomes 2, and 7 / 2 = 3.5
                        ' becomes 4.
                        NoOfMonths = NoOfMonths / 2
                    ElseIf objDeposit.InstallmentFrequency = DepositInterestFrequencyEnum.HalfYearly Then
                        NoOfMonths = DateDiff(DateInterval.Month, (objDeposit.DepositDate), datew) + 1
                        NoOfMonths = NoOfMonths / 3
                    End If

                    'Calculating the ContUnit For defining Deposit Amount in between..

                    If objDeposit.InterestIndicator = 1 Then
                        ' With InterestIndicator 1, the expected balance also includes
                        ' InterestAmount, because interest is treated as added to the deposit.
                        PartWithdrawalSinceLastProd = (NoOfMonths * objDeposit.InstallmentAmount + objDeposit.InterestAmount)
                    Else
                        PartWithdrawalSinceLastProd = NoOfMonths * objDeposit.InstallmentAmount
                    End If

                    MinBal = GetMinBalBetweenDate(datew, datae, Datab, objDeposit.Acno, IIf(ProductDay = 0, False, True), False)
                    'GetMinBalBetweenDate - uses DepositAmount So That to take latest Depamount for the dates.

                    If MinBal > (objDeposit.DepositAmount + objDeposit.InterestAmount) Then
                        ' The minimum balance is capped at the deposit plus its credited interest.
                        MinBal = objDeposit.DepositAmount + objDeposit.InterestAmount
                    End If

                    ' If the expected contributions are smaller than the actual minimum balance,
                    ' interest is earned only on what was due. For example, 3 * 1000 = 3000 is
                    ' used instead of 3500. LastProd is then added as the carried quarterly
                    ' amount.
                    If PartWithdrawalSinceLastProd <> 0 And PartWithdrawalSinceLastProd < MinBal Then
                        MinBal = PartWithdrawalSinceLastProd + LastProd
                    Else
                        MinBal = MinBal + LastProd
                    End If

                    If Not IsDBNull(objDeposit.InstallmentDueDate) Then
                        ' When an upcoming due date falls inside the period and all due
                        ' installments are paid, the expected contributions plus LastProd replace
                        ' the balance outright.
                        If objDeposit.InstallmentDueDate > mvarWorkingDate And objDeposit.InstallmentDueDate <= pEndDt _
                            And objDeposit.DueInstallament = objDeposit.PaidInstallment Then
                            MinBal = PartWithdrawalSinceLastProd + LastProd
                        End If
                    End If

                    ' One month of interest at an annual rate, e.g. 5000 * 9 / 1200 = 37.50.
                    IntAmt = MinBal * IntRate / (12 * 100)
                    'IntAmount
                    maturityamount = maturityamount + IntAmt
NextIn:

                    'Checking for any Quarter month
                    If Month(datew) Mod 3 = 0 And objDeposit.InterestIndicator = 1 Then
                        ' In March, June, September and December, compounding deposits carry the
                        ' whole accrued total forward into later months' balances.
                        LastProd = maturityamount
                        'Previously claculated amount is considered.
                    End If


                    datew = datew.AddMonths(1)

                Loop
                'End Interest Calculation
            End If


            ' A null or zero round-off is replaced with 0.01 on the shared objAcTypeBr before
            ' rounding.
            If IsDBNull(objAcTypeBr.CreditInterestRoundOff) _
                Or objAcTypeBr.CreditInterestRoundOff = 0 Then objAcTypeBr.CreditInterestRoundOff = CDec(0.01)

            maturityamount = AmountRoundOff(maturityamount, CSng(objAcTypeBr.CreditInterestRoundOff), False)
            CalcRDDepIntJPSIrregularAc = maturityamount


        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalcRDDepInt", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Builds a text label for the reason code, then inserts one row into IntNotApplyRec with
    ''' values in table-column order. Codes 1 to 11 have labels and any other code becomes "No
    ''' Reason". The exception built by LANVOVEXError is not thrown here, so a failed insert does
    ''' not stop the caller.
    ''' </summary>
    Private Function GenerateDataForInterestNotApply(ByVal pAcno As Double, ByVal pDepNo As Short, ByVal pIntApplDAte As Object, ByVal pAmount As Decimal, ByVal pRate As Decimal, ByVal pReason As Short, ByVal pIntFromDate As Object, ByVal pIntToDate As Object, ByVal pIntAmt As Decimal) As Boolean
        Try
            Dim objLoanDetails As New dLoanDetails
            Dim lstrReason As String
            Dim lstrQry As String

            Select Case pReason
                Case 1
                    lstrReason = "No Balance / Product "
                Case 2
                    lstrReason = "Nil Rate"
                Case 3
                    lstrReason = "Irregular A / c"
                Case 4
                    lstrReason = "Withdrawal Exceeds"
                Case 5
                    lstrReason = "No Provision Date"
                Case 6
                    lstrReason = "No Provision Due Date"
                Case 7
                    lstrReason = "Already Matured"
                Case 8
                    lstrReason = "Invalid Frequency"
                Case 9
                    lstrReason = "New A/c "
                Case 10
                    lstrReason = "Scheme Nature Not Set "
                Case 11
                    lstrReason = "Invalid Int. Calc Date"
                Case Else
                    lstrReason = "No Reason"
            End Select

            ' The positional order is: application date, account number, deposit number, amount,
            ' rate, reason code, trimmed reason text, interest from date, interest to date, and
            ' interest amount. The three Object dates go through CDate before formatting.
            lstrQry = "insert into IntNotApplyRec" & " values('" & objLoanDetails.GetDateStringForSQL(CDate(pIntApplDAte), False) & "'," & pAcno & "," & pDepNo & "," & pAmount & "," & pRate & "," & pReason & ",'" & lstrReason.Trim & "','" & objLoanDetails.GetDateStringForSQL(CDate(pIntFromDate), False) & "','" & objLoanDetails.GetDateStringForSQL(CDate(pIntToDate), False) & "'," & pIntAmt & ") "
            objLoanDetails.executeQueryNew(lstrQry, True, EnumClass.ErrorHelps.FDDayBegin)

        Catch ex As Exception
            LANVOVEXError(ex, "GenerateDataForInterestNotApply", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Reads the BonusRate from pelcontribution for the account in the months from pFromDate.Month
    ''' to ptoDate.Month of ptoDate's year. When one month window is passed, only that month
    ''' matches.
    ''' </summary>
    Private Function GetBonusRate(ByVal pAcNo As Double, ByVal pDepNo As Short, ByVal pFromDate As Date, ByVal ptoDate As Date) As Decimal
        Dim lstrSql As String
        Dim objLoanDetails As dLoanDetails
        Dim objDataTable As DataTable
        Dim lDecBonusRate As Decimal

        Try
            objLoanDetails = New dLoanDetails
            '---Fetch Bonus Rate from Pel Contribution Based on Acno And Period
            lstrSql = "select BonusRate from pelcontribution where acno = " & pAcNo & " and periodmonth between  " & pFromDate.Month & " and " & ptoDate.Month & " and periodyear = " & ptoDate.Year
            objDataTable = objLoanDetails.OpenDataTableNew(lstrSql, "")
            With objDataTable
                If .Rows.Count > 0 Then
                    ' Only the first matching row is used. A null value becomes an empty string,
                    ' and Val turns that into 0, as it does when no rows are found.
                    lDecBonusRate = CDec(Val(.Rows(0).Item(0) & ""))
                End If
            End With
            Return lDecBonusRate

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBonusRate", g_modName)
        Finally
            objLoanDetails = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Follows the same monthly walk as CalcRDDepIntJPSIrregularAc, with three differences. It
    ''' chooses the rate by mvarBlnIsForPreMatPay, nets PartWithdrawal out of the balance cap, and
    ''' accrues a month only when IsPELAcRegular holds for it, adding that month's bonus rate.
    ''' </summary>
    Private Function CalcRDDepIntForPELJPS(ByVal pblnIsPreMat As Boolean, ByVal pStDt As Date, ByVal pEndDt As Date) As Decimal

        Dim NoOfMonths As Integer
        Dim PartWithdrawalSinceLastProd As Decimal
        Dim ProductDay As Short
        Dim PrImf As Decimal
        Dim DayCount As Integer
        'value holder
        Dim LastProd As Decimal
        Dim IntRate As Single
        Dim Datab As Date
        Dim datae As Date
        Dim datew As Date
        Dim BonusRate As Decimal
        Dim EndDate As Boolean
        Dim MinBal As Decimal
        Dim IntAmt As Decimal
        Dim maturityamount As Decimal
        'represents deposit amntr+ interestamntr

        Try

            ' A premature payout uses the premature rate, and other runs use the deposit's own
            ' contracted rate.
            If mvarBlnIsForPreMatPay Then
                IntRate = GetPreMatureIntRate()
            Else
                IntRate = objDeposit.InterestRate
            End If

            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            'If The 1st Installment is paid on a monthdate instated in deposit date add the Installment
            'Amount and the corresponding interest for the remaining days of that month.

            If objDeposit.DepositAmount >= (objDeposit.PeriodMonth * objDeposit.InstallmentAmount) And vblnIsCalledFromDayBegin Then
                'deposit is full paid
                With objDeposit
                    ' As in the irregular calculator, this gives the maturity interest left after
                    ' netting principal, paid interest, taxes, penalty and already-credited
                    ' interest.
                    maturityamount = .MaturityAmount - ((.PeriodMonth * .InstallmentAmount) - .PartWithdrawal) - (.InterestPaid - .PartWithdrawalPaid) - (.CummulativeTax - .PartWithdrawalTax) - .TaxAmount - .PenalAmount
                    maturityamount = maturityamount - .InterestAmount
                    'For fully matured deposit
                End With
            Else    'Irregular deposits

                If Not IsDBNull(objAcTypeBr.MinimumProductDay) And objAcTypeBr.MinimumProductDay > 0 Then ProductDay = objAcTypeBr.MinimumProductDay

                If Not IsDBNull(objAcTypeBr.AllowIntOnPartMth) And objAcTypeBr.AllowIntOnPartMth = 1 Then
                    EndDate = True
                Else
                    EndDate = False
                End If

                datew = pStDt

                If objDeposit.DepositDate = pStDt Then
                    DayCount = DateDiff(DateInterval.Day, (objDeposit.DepositDate), (DateSerial(CDate(objDeposit.DepositDate).Year, CDate(objDeposit.DepositDate).Month, Date.DaysInMonth(CDate(objDeposit.DepositDate).Year, CDate(objDeposit.DepositDate).Month)))) + 1
                    ' The first-month part interest uses the deposit's contracted rate even when a
                    ' premature rate was chosen above.
                    PrImf = (objDeposit.InstallmentAmount * objDeposit.InterestRate * DayCount / 36500)
                    datew = DateSerial(CDate(objDeposit.DepositDate).Year, CType(objDeposit.DepositDate, Date).Month + 1, 1)
                    maturityamount = maturityamount + PrImf
                End If

                'End new deposit calculation

                'Interest calculation

                If ProductDay > 0 Then datew = New Date(datew.Year, datew.Month, CInt(ProductDay))
                'If there is any productday, interest
                'has to be calculated from that day.

                LastProd = 0
                Do While datew <= pEndDt

                    Datab = datew

                    'Calculating the last day for which, Interest is to be calculated.

                    If Month(datew) = 2 And Year(datew) Mod 4 = 0 Then
                        datae = New Date(datew.Year, datew.Month, 29)
                    Else
                        datae = New Date(datew.Year, datew.Month, LDay(datew.Month))
                    End If

                    If datae > pEndDt Then
                        If EndDate = False Then GoTo NextIn Else datae = pEndDt
                    End If

                    If objDeposit.InstallmentFrequency = DepositInterestFrequencyEnum.Monthly Then
                        NoOfMonths = DateDiff(DateInterval.Month, (objDeposit.DepositDate), datew) + 1
                    ElseIf objDeposit.InstallmentFrequency = DepositInterestFrequencyEnum.Quarterly Then
                        NoOfMonths = DateDiff(DateInterval.Month, (objDeposit.DepositDate), datew) + 1
                        ' Under Option Strict Off the quotient is rounded to an Integer, e.g. 5 /
                        ' 2 becomes 2.
                        NoOfMonths = NoOfMonths / 2
                    ElseIf objDeposit.InstallmentFrequency = DepositInterestFrequencyEnum.HalfYearly Then
                        NoOfMonths = DateDiff(DateInterval.Month, (objDeposit.DepositDate), datew) + 1
                        NoOfMonths = NoOfMonths / 3
                    End If

                    'Calculating the ContUnit For defining Deposit Amount in between..

                    If objDeposit.InterestIndicator = 1 Then
                        PartWithdrawalSinceLastProd = (NoOfMonths * objDeposit.InstallmentAmount + objDeposit.InterestAmount)
                    Else
                        PartWithdrawalSinceLastProd = NoOfMonths * objDeposit.InstallmentAmount
                    End If

                    MinBal = GetMinBalBetweenDate(datew, datae, Datab, objDeposit.Acno, IIf(ProductDay = 0, False, True), False)
                    'GetMinBalBetweenDate - uses DepositAmount So That to take latest Depamount for the dates.

                    If MinBal > (objDeposit.DepositAmount + objDeposit.InterestAmount - objDeposit.PartWithdrawal) Then
                        ' The cap here is deposit plus interest minus part withdrawals. For
                        ' example, 10000 + 400 - 2000 = 8400 limits the balance.
                        MinBal = (objDeposit.DepositAmount + objDeposit.InterestAmount - objDeposit.PartWithdrawal)
                    End If

                    If PartWithdrawalSinceLastProd <> 0 And PartWithdrawalSinceLastProd < MinBal Then
                        MinBal = PartWithdrawalSinceLastProd + LastProd
                    Else
                        MinBal = MinBal + LastProd
                    End If

                    If Not IsDBNull(objDeposit.InstallmentDueDate) Then
                        If objDeposit.InstallmentDueDate > mvarWorkingDate And objDeposit.InstallmentDueDate <= pEndDt _
                            And objDeposit.DueInstallament = objDeposit.PaidInstallment Then
                            MinBal = PartWithdrawalSinceLastProd + LastProd
                        End If
                    End If

                    BonusRate = 0
                    ' A month judged not regular adds no interest at all, not even at the base
                    ' rate.
                    If IsPELAcRegular(objDeposit.Acno, objDeposit.DepositNumber, datew, datae) Then
                        BonusRate = GetBonusRate(objDeposit.Acno, objDeposit.DepositNumber, datew, datae)
                        ' The bonus is added to the annual rate before the monthly division, e.g.
                        ' 5000 * (8 + 1) / 1200 = 37.50.
                        IntAmt = MinBal * (IntRate + BonusRate) / (12 * 100)
                        maturityamount = maturityamount + IntAmt
                    End If
NextIn:

                    'Checking for any Quarter month
                    If Month(datew) Mod 3 = 0 And objDeposit.InterestIndicator = 1 Then
                        ' For compounding deposits, the running total in quarter-end months
                        ' becomes the amount added to each later month's balance.
                        LastProd = maturityamount
                        'Previously claculated amount is considered.
                    End If


                    datew = datew.AddMonths(1)

                Loop
                'End Interest Calculation
            End If


            ' The 0.01 default is written back into objAcTypeBr, as in the irregular calculator.
            If IsDBNull(objAcTypeBr.CreditInterestRoundOff) _
                Or objAcTypeBr.CreditInterestRoundOff = 0 Then objAcTypeBr.CreditInterestRoundOff = CDec(0.01)

            maturityamount = AmountRoundOff(maturityamount, CSng(objAcTypeBr.CreditInterestRoundOff), False)
            CalcRDDepIntForPELJPS = maturityamount


        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalcRDDepIntForPELJPS", g_modName)
        End Try

    End Function

End Class
