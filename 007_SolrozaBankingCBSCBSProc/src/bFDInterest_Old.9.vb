' Works out deposit interest and TDS eligibility for the deposit held in objDeposit, using the
' account-type settings in objAcTypeBr, so both must be loaded before any method here runs.
' GetTillDate steps from the provision due date by the interest frequency to the last step not
' after IntDate, and GetPreMatureIntRate and FindRate fetch rates through bFDInterestRate.
' CalcDailyDepInt and CalcRDDepInt add one month of interest per monthly period on the minimum
' balance from GetMinBalBetweenDate, capped by installments due. Both use the premature rate when
' mvarBlnIsForPreMatPay is set and write a default rounding unit back into objAcTypeBr. The two
' TDS checks query the customer's deposits and summed fiscal interest and compare them, through
' FindFiscal, with the tax limit.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bFDInterest_Old
    Inherits BusinessCommon
    '------------------------------------------------------------------
    '---Please maintain the global variable declaration object wise for readabilty
    '------------------------------------------------------------------
    '------------------------------------------------------------------
    '---Local Variables Used For General Purpose
    '------------------------------------------------------------------
    '---Local Variables used for objects

    '------------------------------------------------------------------
    '------------------------------------------------------------------
    '===============================================================
    '===============================================================

    Private Function OpenLogFile()
        Try


        Catch ex As Exception
            ' Every method here catches any exception and rethrows the exception LANVOVEXError
            ' returns for it, tagged with a method name and g_modName.
            Throw LANVOVEXError(ex, "OpenLogFile", g_modName)
        End Try

    End Function

    Private Function WriteToLog(ByVal pStr As String)

        Try


        Catch ex As Exception
            Throw LANVOVEXError(ex, "WriteToLog", g_modName)
        End Try

    End Function

    Private Function CloseLogFile()
        Try


        Catch ex As Exception
            Throw LANVOVEXError(ex, "WriteToLog", g_modName)
        End Try

    End Function

    Private Function GetTillDate()

        Dim i As Object
        Dim dtTemp As Object = ""
        Dim dtChkDate As Object

        Try
            ' Walks forward from ProvisionDueDate in steps of the interest frequency, remembering
            ' in dtTemp the last step that was still on or before IntDate. For example, with
            ' quarterly frequency and IntDate seven months after the provision due date, the loop
            ' visits the start, +3 and +6 months and stops at +9, so +6 is returned.
            dtChkDate = CDate(objDeposit.ProvisionDueDate)
            'to see If min 1 due installment
            Do While CDate(dtChkDate) <= IntDate

                dtTemp = CDate(dtChkDate)
                With objDeposit
                    Select Case .InterestFrequency
                        Case EnumInterestFreq.Monthly
                            dtChkDate = DateAdd(DateInterval.Month, 1, dtChkDate)
                        Case EnumInterestFreq.Quarterly
                            dtChkDate = DateAdd(DateInterval.Month, 3, dtChkDate)
                        Case EnumInterestFreq.HalfYearly
                            dtChkDate = DateAdd(DateInterval.Month, 6, dtChkDate)
                        Case EnumInterestFreq.Yearly
                            dtChkDate = DateAdd(DateInterval.Month, 12, dtChkDate)
                    End Select
                End With
            Loop
            ' The loop only ends once dtChkDate has passed IntDate, so the remembered previous
            ' step replaces it.
            If CDate(dtChkDate) = IntDate Then
            ElseIf CDate(dtChkDate) > IntDate Then
                dtChkDate = dtTemp
            End If
            i = dtChkDate

            GetTillDate = i

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTillDate", g_modName)
        End Try
    End Function

    Private Function GetPreMatureIntRate() As Single
        Try
            ' Passes the deposit's premature months and days with the premature flag set to True,
            ' so the rate comes from the premature-period lookup rather than the contracted
            ' period.
            GetPreMatureIntRate = FindRate(objDeposit.InterestPattern, _
                                        objDeposit.DepositDate, _
                                        objDeposit.DepositAmount, _
                                        objDeposit.PreMatureMonths, _
                                        objDeposit.PreMatureDays, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPreMatureIntRate", g_modName)
        End Try
    End Function

    Public Function FindRate(ByVal iPattern As Short, _
            ByVal dDate As Date, _
            ByVal dAmount As Decimal, _
            ByVal iMonths As Short, _
            ByVal iDays As Short, _
            ByVal iGetPreMatureRate As Boolean) As Single

        Dim objInt As New bFDInterestRate

        Try
            objInt = New bFDInterestRate
            ' The arguments reach GetInterestRate with iDays ahead of iMonths, the reverse of this
            ' method's own parameter order, so keep both orders in mind when changing either
            ' signature.
            FindRate = objInt.GetInterestRate(iPattern, dDate, dAmount, iDays, iMonths, iGetPreMatureRate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FDInterestRate", g_modName)
        Finally
            objInt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds simple monthly-product interest from pStDt to pEndDt. Each monthly period starting at
    ''' stdt takes the minimum balance from GetMinBalBetweenDate and adds balance times rate divided
    ''' by 1200, which is one month at an annual percentage rate. The total is then rounded by the
    ''' account type's credit-interest round-off unit.
    ''' </summary>
    Private Function CalcDailyDepInt(ByVal pblnIsPreMat As Boolean, ByVal pStDt As Date, ByVal pEndDt As Date) As Decimal
        Dim varStartDate As Date
        Dim varDueDate As Date
        Dim vendDt As Date
        Dim vmonths As Integer
        Dim varRetValue As Decimal
        Dim varInterestRate As Single
        Dim varOSAmount As Decimal
        Dim varInstallmentDues As Decimal
        Dim nMinDaysToAllowInterest As Short
        Dim varBlnIsMinAmount As Boolean
        Dim stdt As Date
        Try
            ' mvarBlnIsForPreMatPay picks the rate for the whole period: the premature-period
            ' rate, or the rate stored on the deposit.
            If mvarBlnIsForPreMatPay Then
                varInterestRate = GetPreMatureIntRate()
            Else
                varInterestRate = objDeposit.InterestRate
            End If

            '------------------------------------------------------------------
            ' Logic of minimum product day has changed from 30-apr-2010
            ' if minimum product day is 30 and deposit is maintain on next day of depositdate then interest should work
            ' and gain form the exact first day of next month for example deposit date is 31-Mar-2010  then int will
            ' will charged from 1.5.
            '------------------------------------------------------------------
            If Not IsDBNull(objAcTypeBr.MinimumProductDay) And objAcTypeBr.MinimumProductDay > 0 Then
                ' nMinDaysToAllowInterest stays zero unless the account type sets a positive
                ' MinimumProductDay, and zero disables both the start-day shift and the special
                ' balance mode below.
                nMinDaysToAllowInterest = objAcTypeBr.MinimumProductDay
            End If
            If Not IsDBNull(objAcTypeBr.AllowIntOnPartMth) And objAcTypeBr.AllowIntOnPartMth = EnumGeneralDB.Yes Then
                ' varBlnIsMinAmount decides whether a final month that ends after pEndDt still
                ' earns interest up to pEndDt.
                varBlnIsMinAmount = True
            Else
                varBlnIsMinAmount = False
            End If

            stdt = pStDt
            If nMinDaysToAllowInterest > 0 Then
                ' MinimumProductDay becomes the start day of the monthly periods. If that day does
                ' not exist in the month of pStDt, the last day of that month is used, for example
                ' 30 for 31 in April.
                stdt = DayOfMonthOrLast(stdt.Year, stdt.Month, CInt(nMinDaysToAllowInterest))
            End If
            ' For co-operative banks the number of installments due up to pEndDt caps the balance
            ' used each month. Weekly and fortnightly counts are day counts divided by 7 or 15,
            ' stored in an Integer and so rounded. For example, 24 days between deposit and end
            ' date give 25 / 7 ≈ 3.57, which is stored as 4, so dues are 4 installments.
            If GetBankNature() = BankNatureEnum.CoOperativeBank Then
                '----------------------------------------------------------
                'Fixed for Interest calculation for RD account on 06-Jun-2003 
                'Interest will be calculated on Monthly basis after 30 days
                If objDeposit.InstallmentFrequency = EnumInterestFreq.Monthly Then
                    ' DateDiff by month counts calendar-month boundaries crossed, plus one for the
                    ' first installment. A deposit three boundaries before pEndDt therefore counts
                    ' 4 installments.
                    vmonths = DateDiff(DateInterval.Month, objDeposit.DepositDate, pEndDt) + 1
                ElseIf objDeposit.InstallmentFrequency = EnumInterestFreq.Daily Then
                    vmonths = DateDiff(DateInterval.Day, objDeposit.DepositDate, pEndDt) + 1
                ElseIf objDeposit.InstallmentFrequency = EnumInterestFreq.Weekly Then
                    vmonths = DateDiff(DateInterval.Day, objDeposit.DepositDate, pEndDt) + 1
                    vmonths = vmonths / 7
                ElseIf objDeposit.InstallmentFrequency = EnumInterestFreq.Fortnightly Then
                    vmonths = DateDiff(DateInterval.Day, objDeposit.DepositDate, pEndDt) + 1
                    vmonths = vmonths / 15
                End If
                If objDeposit.InterestIndicator = 1 Then
                    ' A zero count leaves dues at zero, which later switches the dues cap off
                    ' instead of capping the balance to nothing.
                    If vmonths <> 0 Then
                        varInstallmentDues = (vmonths * objDeposit.InstallmentAmount) + objDeposit.InterestAmount
                    Else
                        varInstallmentDues = 0
                    End If
                Else
                    varInstallmentDues = vmonths * objDeposit.InstallmentAmount
                End If
                '---------------------------------------------------
            End If
            Do While stdt <= pEndDt
                varStartDate = stdt
                ' The period runs from stdt to the day LDay gives for stdt's month, in the same
                ' year.
                varDueDate = New Date(stdt.Year, stdt.Month, LDay(stdt.Month))

                ' Uses >, so a month ending exactly on pEndDt earns in full. Without
                ' AllowIntOnPartMth a partial last month earns nothing and the loop ends.
                If varDueDate > pEndDt Then
                    If Not varBlnIsMinAmount Then
                        Exit Do
                    End If
                    varDueDate = pEndDt
                End If

                '----------------------------------------------------------------------------
                'if nMinDaysToAllowInterest value is greater than zero than int start from that day 
                'but in case of prematurity should not pass the value of nMinDaysToAllowInterest it will effect balance
                'if minimum balance date is less than mint day (deposit setting) and both dates fall in different month
                'than effect balance will calculate for full month but interest calculate from mint day
                If nMinDaysToAllowInterest > 0 Then
                    ' varStartDate always equals stdt here, so both date arguments mark the same
                    ' period start. Only the last flag changes with nMinDaysToAllowInterest.
                    varOSAmount = GetMinBalBetweenDate(stdt, varDueDate, varStartDate, objDeposit.Acno, False, True)
                Else
                    varOSAmount = GetMinBalBetweenDate(stdt, varDueDate, varStartDate, objDeposit.Acno, False, False)
                End If

                '-----------------------------------------------------------------------------
                If GetBankNature() = BankNatureEnum.CoOperativeBank Then
                    ' The minimum balance is lowered to the installments due when dues are known
                    ' and smaller. For example, dues of 4000 against a minimum balance of 5000
                    ' give 4000. Larger dues never raise the balance here.
                    If varInstallmentDues <> 0 And varInstallmentDues < varOSAmount Then
                        varOSAmount = varInstallmentDues
                    Else
                        varOSAmount = varOSAmount
                    End If
                    'Changes done for FY07 ----------- Interest for R Account
                    If Not (IsDBNull(objDeposit.InstallmentDueDate)) Then
                        ' When the next installment falls after the working date but within this
                        ' calculation, and every due installment is paid, the dues replace the
                        ' balance even if they exceed it.
                        If objDeposit.InstallmentDueDate > mvarWorkingDate And _
                           objDeposit.InstallmentDueDate <= pEndDt And _
                           objDeposit.DueInstallament = objDeposit.PaidInstallment Then
                            varOSAmount = varInstallmentDues
                        End If
                    End If
                    '----------------------------------------
                End If

                ' Example: a balance of 10000 at 7.5 gives 10000 × 7.5 / 1200 = 62.5 for the
                ' month.
                varRetValue = varRetValue + ((varOSAmount * varInterestRate) / 1200)
                ' AddMonths keeps the day of month where it can and otherwise uses the last day of
                ' the target month. After a start day has been moved down, for example from 31 to
                ' 30, later periods keep the smaller day.
                stdt = stdt.AddMonths(1)
            Loop

            ' A missing or zero round-off unit is replaced by 0.01 on objAcTypeBr itself, so later
            ' calls in the same object also see 0.01.
            If IsDBNull(objAcTypeBr.CreditInterestRoundOff) Or objAcTypeBr.CreditInterestRoundOff = 0 Then
                objAcTypeBr.CreditInterestRoundOff = 0.01
            End If

            varRetValue = AmountRoundOff(varRetValue, objAcTypeBr.CreditInterestRoundOff, False)
            CalcDailyDepInt = varRetValue

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalcDailyDepInt", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Computes recurring-deposit interest. A fully paid deposit reached from the day-begin run
    ''' takes the interest still to be earned by maturity. Otherwise interest builds up month by
    ''' month from pStDt to pEndDt on the minimum balance, capped by the deposit amount and the
    ''' installments due. For compound deposits, interest accrued up to each quarter-end month is
    ''' added to the balance of later months. The result is rounded like CalcDailyDepInt.
    ''' </summary>
    Private Function CalcRDDepInt(ByVal pblnIsPreMat As Boolean, ByVal pStDt As Date, ByVal pEndDt As Date) As Decimal
        'Parameters
        'pStDt as Date - From Date


        'Local Variables
        Dim varStartDate As Date
        Dim varDueDate As Date
        Dim vendDt As Date
        Dim vdays As Integer
        Dim vmonths As Integer

        'Internal Variables
        Dim varRetValue As Decimal
        Dim varInterestRate As Single   'Integer file variable
        Dim varOSAmount As Decimal      'General Variable
        Dim varInstallmentDues As Decimal
        Dim nMinDaysToAllowInterest As Short
        Dim varBlnIsMinAmount As Boolean
        Dim stdt As Date
        'Internal Temporary Variables
        Dim varIntOSAmount As Decimal
        Dim vdayintrst As Decimal
        Try
            If mvarBlnIsForPreMatPay Then
                varInterestRate = GetPreMatureIntRate()
            Else
                varInterestRate = objDeposit.InterestRate
            End If

            ' When all PeriodMonth installments are in and the call comes from the day-begin run,
            ' interest is taken as the gap between MaturityAmount and net principal, net interest
            ' paid, net tax, tax and penalty, less InterestAmount. For example, with a maturity of
            ' 13000, 12 installments of 1000 and nothing else booked, the result is 1000 minus
            ' InterestAmount.
            If objDeposit.DepositAmount >= (objDeposit.PeriodMonth * objDeposit.InstallmentAmount) And vblnIsCalledFromDayBegin Then
                With objDeposit
                    varRetValue = .MaturityAmount - ((.PeriodMonth * .InstallmentAmount) - .PartWithdrawal) _
                                    - (.InterestPaid - .PartWithdrawalPaid) - (.CummulativeTax - .PartWithdrawalTax) _
                                    - .TaxAmount - .PenalAmount
                    varRetValue = varRetValue - .InterestAmount
                End With
            Else
                If Not IsDBNull(objAcTypeBr.MinimumProductDay) And objAcTypeBr.MinimumProductDay > 0 Then
                    nMinDaysToAllowInterest = objAcTypeBr.MinimumProductDay
                End If
                If Not IsDBNull(objAcTypeBr.AllowIntOnPartMth) And objAcTypeBr.AllowIntOnPartMth = EnumGeneralDB.Yes Then
                    varBlnIsMinAmount = True
                Else
                    varBlnIsMinAmount = False
                End If
                stdt = pStDt
                ' Starting on the deposit date, the first partial month earns day-based interest
                ' on one installment, counting the deposit day itself. Example: a deposit on day
                ' 21 of a 30-day month gives 10 days, and 1000 at 8% gives 1000 × 8 × 10 / 36500 ≈
                ' 2.19. Monthly periods then start on the 1st of the next month; DateSerial
                ' carries month 13 into January of the next year.
                If objDeposit.DepositDate = pStDt Then

                    vdays = DateDiff(DateInterval.Day, objDeposit.DepositDate, DateSerial(CDate(objDeposit.DepositDate).Year, CDate(objDeposit.DepositDate).Month, Date.DaysInMonth(CDate(objDeposit.DepositDate).Year, CDate(objDeposit.DepositDate).Month))) + 1
                    vdayintrst = ((objDeposit.InstallmentAmount * varInterestRate * vdays) / 36500)
                    stdt = DateSerial(CDate(objDeposit.DepositDate).Year, CDate(objDeposit.DepositDate).Month + 1, 1)
                    'work for fixing problem regarding rd interest calculation at the time of prtl withdrawal and last installment
                    'problem occur bcoz of 1 day because if maturitiy date mention as 1 though cp calculate days 
                    'from start of the month (m1> end of the month) that day computation was also done ( in ((end od month-deposit date)+1) day is included in vmonth
                    'withdrawal date back date, but at time of maturity because of session date , that 1 missed
                    varRetValue = varRetValue + vdayintrst
                End If

                If nMinDaysToAllowInterest > 0 Then
                    stdt = DayOfMonthOrLast(stdt.Year, stdt.Month, CInt(nMinDaysToAllowInterest))
                End If
                varIntOSAmount = 0.0#
                Do While stdt <= pEndDt

                    varStartDate = stdt
                    'Added on 26-apr-2000
                    If Month(stdt) = 2 And Year(stdt) Mod 4 = 0 Then
                        varDueDate = New Date(stdt.Year, stdt.Month, 29)
                    Else
                        varDueDate = New Date(stdt.Year, stdt.Month, LDay(stdt.Month))
                    End If

                    ' Unlike CalcDailyDepInt, a partial last month without AllowIntOnPartMth jumps
                    ' to LoopWith instead of leaving the loop. It earns nothing but still goes
                    ' through the compound step, and the next stdt is then past pEndDt, which ends
                    ' the loop.
                    If varDueDate > pEndDt Then
                        If Not varBlnIsMinAmount Then
                            GoTo LoopWith
                        End If
                        varDueDate = pEndDt
                    End If
                    ' Installments due up to stdt. Monthly deposits count month boundaries plus
                    ' one. Fortnightly deposits halve that count, stored in an Integer and so
                    ' rounded. Quarterly deposits use whole quarters plus one, for example 7
                    ' months giving 7 \ 3 + 1 = 3. Any other frequency leaves vmonths at its
                    ' previous value, zero on the first pass.
                    If objDeposit.InstallmentFrequency = EnumInterestFreq.Monthly Then
                        vmonths = DateDiff(DateInterval.Month, objDeposit.DepositDate, stdt) + 1
                    ElseIf objDeposit.InstallmentFrequency = EnumInterestFreq.Fortnightly Then
                        vmonths = DateDiff(DateInterval.Month, objDeposit.DepositDate, stdt) + 1
                        vmonths = vmonths / 2
                    ElseIf objDeposit.InstallmentFrequency = EnumInterestFreq.Quarterly Then
                        vmonths = (DateDiff(DateInterval.Month, objDeposit.DepositDate, stdt) \ 3) + 1
                    End If
                    '----------------------------------------------------------
                    'Fixed for Interest calculation for RD account on 06-Jun-2003 
                    'Interest will be calculated on Monthly basis after 30 days
                    If objDeposit.InterestIndicator = 1 Then
                        varInstallmentDues = (vmonths * objDeposit.InstallmentAmount) + objDeposit.InterestAmount
                    Else
                        varInstallmentDues = vmonths * objDeposit.InstallmentAmount
                    End If
                    '---------------------------------------------------
                    'pblnIsPreMat is true when
                    '1. Pre Matuirty Interest Pay done 
                    '2. PMI is used for interest calculation as on Date
                    varOSAmount = GetMinBalBetweenDate(stdt, varDueDate, varStartDate, objDeposit.Acno, IIf(nMinDaysToAllowInterest = 0, False, True), False)

                    '  /*Effect Bal is greater than Dep. Amt then Dep Amt is Effect Bal*/
                    If varOSAmount > (objDeposit.DepositAmount + objDeposit.InterestAmount) Then
                        varOSAmount = objDeposit.DepositAmount + objDeposit.InterestAmount
                    End If
                    ' varIntOSAmount, the interest carried from quarter ends, is added after any
                    ' cap, so compounded interest always sits on top of the capped principal.
                    If varInstallmentDues <> 0 And varInstallmentDues < varOSAmount Then
                        varOSAmount = varInstallmentDues + varIntOSAmount
                    Else
                        varOSAmount = varOSAmount + varIntOSAmount
                    End If
                    If Not (IsDBNull(objDeposit.InstallmentDueDate)) Then
                        If objDeposit.InstallmentDueDate > mvarWorkingDate And _
                                      objDeposit.InstallmentDueDate <= pEndDt And _
                                      objDeposit.DueInstallament = objDeposit.PaidInstallment Then
                            varOSAmount = varInstallmentDues + varIntOSAmount
                        End If
                    End If
                    '-----------------------------------------------------------
                    vdayintrst = (varOSAmount * (varInterestRate)) / 1200            'Per Month of the Oustanding
                    varRetValue = varRetValue + vdayintrst

    LoopWith:
                    ' At quarter-end months (3, 6, 9, 12) of a compound deposit, the running
                    ' interest total becomes the extra base for following months. This total
                    ' includes the first partial-month interest. For example, if 60 has accrued by
                    ' month 3, months 4 to 6 each add 60 to their balance.
                    If Month(stdt) Mod 3 = 0 And objDeposit.InterestIndicator = EnumInt_Compound_Indicator.Compound Then
                        varIntOSAmount = varRetValue
                    End If
                    stdt = stdt.AddMonths(1)
                Loop
            End If
            If IsDBNull(objAcTypeBr.CreditInterestRoundOff) Or objAcTypeBr.CreditInterestRoundOff = 0 Then
                objAcTypeBr.CreditInterestRoundOff = 0.01
            End If

            varRetValue = AmountRoundOff(varRetValue, objAcTypeBr.CreditInterestRoundOff, False)
            CalcRDDepInt = varRetValue


        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalcRDDepInt", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Counts installment dates from DepositDate that fall strictly before pAsOnDt, stepping by the
    ''' months or days of the installment frequency, and returns their total principal through
    ''' pCurRetDuePrincipal. For example, a monthly deposit checked two and a half months after
    ''' deposit counts the dates at 0, 1 and 2 months, so the principal due is 3 installments. An
    ''' as-on date equal to the deposit date counts none.
    ''' </summary>
    Private Function GetDueInstnAmtAsOn(ByVal pAsOnDt As Object, ByRef pCurRetDuePrincipal As Decimal) As Short
        Dim varInstAmt As Object
        Dim nIntFreq As Short
        Dim dtInstDueDate As Object
        Dim nNoOfDuesTillDate As Short
        Dim i As Short
        Dim nMonths As Short
        Dim nDays As Short

        Try
            With objDeposit
                ' Only one of nMonths and nDays is set for each frequency; the other stays zero,
                ' so each step adds only months or only days.
                Select Case .InstallmentFrequency
                    Case EnumInterestFreq.Monthly
                        nMonths = 1
                    Case EnumInterestFreq.Quarterly
                        nMonths = 3
                    Case EnumInterestFreq.HalfYearly
                        nMonths = 6
                    Case EnumInterestFreq.Yearly
                        nMonths = 12
                    Case EnumInterestFreq.Daily
                        nDays = 1
                    Case EnumInterestFreq.Weekly
                        nDays = 7
                    Case EnumInterestFreq.Fortnightly
                        nDays = 15
                End Select
                dtInstDueDate = objDeposit.DepositDate
                Do While CDate(dtInstDueDate) < CDate(pAsOnDt)
                    nNoOfDuesTillDate = nNoOfDuesTillDate + 1
                    dtInstDueDate = DateAdd(DateInterval.Month, nMonths, dtInstDueDate)
                    dtInstDueDate = DateAdd(DateInterval.Day, nDays, dtInstDueDate)

                Loop

                pCurRetDuePrincipal = (nNoOfDuesTillDate * objDeposit.InstallmentAmount)

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalcRDDepInt", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Decides whether TDS applies to the customer, returning True at the first rule that holds and
    ''' the Boolean default False when none does. The rules are: the deposit itself carries
    ''' YearlyTax; any of the customer's deposits carries yearly tax; or fiscal interest across
    ''' deposits in TDS-enabled account types, plus mCurAcIntAmt, exceeds pTaxLimitAmount after
    ''' FindFiscal. A non-zero pBranchCode limits the queries to that branch.
    ''' </summary>
    Private Function IsValidForTDSCalculation(ByVal pAcno As Double, ByVal pDepositNumber As Short, ByVal pCustomerNo As Integer, ByVal pTDSOnAmount As Decimal, ByVal pTaxLimitAmount As Decimal, ByVal pTDSGroup As Short, Optional ByVal pBranchCode As Integer = 0, Optional ByVal mCurAcIntAmt As Decimal = 0) As Boolean
        'Local Variables

        Dim dtData As DataTable
        Dim vFiscal As Decimal
        Dim varFiscalStDt As Date
        Dim vblnIsValid As Boolean
        Dim vtemp As Date
        Dim vdtBankParameter As DataTable


        Dim objDepMst As New bDepositMaster
        Dim objDataCommon As New DataCommon

        Dim sqlFisc As String
        Dim objBankPara As New bBankParameters
        Dim rsFiscal As String = ""
        dtData = Nothing

        'To check whether any account tds calc permission 
        Try
            ' A deposit that GetRecordForIntCalc cannot load is never liable; one already carrying
            ' a non-zero YearlyTax always is.
            If Not objDepMst.GetRecordForIntCalc(pAcno, pDepositNumber, 0, Nothing, 0, 0) Then
                IsValidForTDSCalculation = False
                Exit Function
            Else
                If objDepMst.YearlyTax <> 0 Then
                    IsValidForTDSCalculation = True
                    Exit Function
                End If
            End If

            If pBranchCode <> 0 Then
                objDataCommon.OpenDataTable("select Count(*) as total from depositmaster d,accounts a where " & _
                                            "a.acno=d.acno and a.customernumber = " & pCustomerNo & _
                                            " and yearlytax<>0" & " and a.branchcode = " & pBranchCode & " and a.branchcode = d.branchcode ", _
                                             vdtBankParameter, "", True)
            Else
                objDataCommon.OpenDataTable("select Count(*) as total from depositmaster d,accounts a where " & _
                                            "a.acno=d.acno and a.customernumber = " & pCustomerNo & _
                                            " and yearlytax<>0", _
                                             vdtBankParameter, "", True)
            End If

            ' The row count and the Val of the total convert to Boolean, so any non-zero count
            ' means the customer already has a taxed deposit.
            If vdtBankParameter.Rows.Count Then
                If Val(vdtBankParameter.Rows(0).Item("total").ToString) Then
                    IsValidForTDSCalculation = True
                    Exit Function
                End If
            End If

            objDataCommon = Nothing
            objDataCommon = New DataCommon
            ' Without bank parameters there is no year end to compare against, so the answer is
            ' False.
            If Not objBankPara.GetRecord() Then
                IsValidForTDSCalculation = False
                Exit Function
            End If
            ' The fiscal start date is one year before the bank's year-end date and is handed to
            ' FindFiscal.
            varFiscalStDt = DateAdd(DateInterval.Year, -1, objBankPara.YearEndDate)

            ' Sums fiscalamount over the customer's deposits in TDS-enabled account types, wrapped
            ' in the null-replacement function from GetIsNullForSQL so no rows give 0. Closed
            ' deposits (status 9) count only when closed on or before the year end.
            rsFiscal = "select " & objDataCommon.GetIsNullForSQL & "(sum(fiscalamount),0) " & _
                            "FiscalAmount from depositmaster d,accounts a,accounttype t  where D.ACNO=A.ACNO AND  " & _
                            "A.customernumber= " & pCustomerNo & _
                            " and ((dateofdeposit is not null and  dateofdeposit>='01-jul-1995') or " & _
                            "(dateofdeposit is null and depositdate>='01-jul-1995')) " & _
                            " and ((d.status=9 and d.closingdate <= '" & objDataCommon.GetDateStringForSQL(objBankPara.YearEndDate, False) & "') or d.status<>9) " & _
                            " and a.actype = t.code and a.currencycode= t.currencycode and t.calculatetds = 1 "
            sqlFisc = rsFiscal

            If pBranchCode <> 0 Then
                sqlFisc = sqlFisc & " and a.branchcode = " & pBranchCode & " and a.branchcode = d.branchcode "
            End If

            dtData = objDataCommon.OpenDataTable(sqlFisc, dtData, "", True)

            If dtData.Rows.Count Then
                If Val(dtData.Rows(0).Item("FiscalAmount").ToString) Then
                    ' vFiscal is still zero at this point, so this test compares mCurAcIntAmt
                    ' alone with the limit.
                    If mCurAcIntAmt + vFiscal > pTaxLimitAmount Then
                        IsValidForTDSCalculation = True : Exit Function
                    Else
                        ' Otherwise the current account's interest is added to the fetched sum,
                        ' and FindFiscal's result decides liability.
                        vFiscal = mCurAcIntAmt + Val(dtData.Rows(0).Item("FiscalAmount").ToString)
                        vFiscal = FindFiscal(vFiscal, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, varFiscalStDt, pBranchCode)
                        If vFiscal > pTaxLimitAmount Then
                            IsValidForTDSCalculation = True
                            Exit Function
                        End If
                    End If
                Else
                    ' With no fiscal interest on record, only the current account's interest goes
                    ' to FindFiscal.
                    vFiscal = mCurAcIntAmt 'pTDSOnAmount
                    vFiscal = FindFiscal(vFiscal, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, varFiscalStDt, pBranchCode)
                    If vFiscal > pTaxLimitAmount Then
                        IsValidForTDSCalculation = True
                        Exit Function
                    End If
                End If
            End If

            objBankPara = Nothing
            objDepMst = Nothing
            objDataCommon = Nothing
            vdtBankParameter = Nothing
            dtData = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForTDSCalculation", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Works like IsValidForTDSCalculation for an account without a deposit record. It skips the
    ''' deposit lookup, does not filter by branch or by TDS-enabled account type, and tests
    ''' pTDSOnAmount instead of a current-interest amount.
    ''' </summary>
    Private Function IsValidTDScalcForNewAc(ByVal pAcno As Double, ByVal pDepositNumber As Short, ByVal pCustomerNo As Integer, ByVal pTDSOnAmount As Decimal, ByVal pTaxLimitAmount As Decimal, ByVal pTDSGroup As Short) As Boolean
        'Local Variables

        Dim dtData As DataTable
        Dim vFiscal As Decimal
        Dim varFiscalStDt As Date
        Dim vblnIsValid As Boolean
        Dim vtemp As Date

        Dim vdtBankParameter As DataTable

        Dim objDataCommon As New DataCommon
        Dim sqlFisc As String
        Dim objBankPara1 As New bBankParameters

        'To check whether any account tds calc permission 
        Try

            objDataCommon.OpenDataTable("select Count(*) as total from depositmaster d,accounts a where " & _
                                        "a.acno=d.acno and a.customernumber = " & pCustomerNo & _
                                        " and yearlytax<>0", _
                                         dtData, "", True)




            If dtData.Rows.Count Then
                If Val(dtData.Rows(0).Item("total").ToString) Then
                    IsValidTDScalcForNewAc = True
                    Exit Function
                End If
            End If

            objDataCommon = Nothing
            objDataCommon = New DataCommon

            If Not objBankPara1.GetRecord() Then
                IsValidTDScalcForNewAc = False
                Exit Function
            End If


            varFiscalStDt = DateAdd(DateInterval.Year, -1, objBankPara1.YearEndDate)
            sqlFisc = "select " & objDataCommon.GetIsNullForSQL & "(sum(fiscalamount),0) " & _
                            "FiscalAmount from depositmaster d,accounts a  where D.ACNO=A.ACNO AND  " & _
                            "A.customernumber= " & pCustomerNo & _
                            " and ((dateofdeposit is not null and  dateofdeposit>='01-jul-1995') or " & _
                            "(dateofdeposit is null and depositdate>='01-jul-1995')) " & _
                            " and ((d.status=9 and d.closingdate!>'" & objDataCommon.GetDateStringForSQL(objBankPara1.YearEndDate, False) & "') or d.status<>9)"

            objDataCommon.OpenDataTable(sqlFisc, dtData, "", True)

            If dtData.Rows.Count Then
                If Val(dtData.Rows(0).Item("FiscalAmount").ToString) Then
                    objDataCommon = Nothing
                    objDataCommon = New DataCommon
                    vFiscal = Val(dtData.Rows(0).Item("FiscalAmount").ToString)
                    ' Liable at once when the fetched sum plus pTDSOnAmount exceeds the limit.
                    ' Otherwise FindFiscal receives pTDSOnAmount alone, with branch code 0.
                    If vFiscal + pTDSOnAmount > pTaxLimitAmount Then
                        IsValidTDScalcForNewAc = True
                        Exit Function
                    Else
                        vFiscal = pTDSOnAmount 'DblFi
                        vFiscal = FindFiscal(vFiscal, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, varFiscalStDt, 0)
                        If vFiscal > pTaxLimitAmount Then
                            IsValidTDScalcForNewAc = True
                            Exit Function
                        End If
                    End If
                Else
                    vFiscal = pTDSOnAmount
                    vFiscal = FindFiscal(vFiscal, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, varFiscalStDt, 0)
                    If vFiscal > pTaxLimitAmount Then
                        IsValidTDScalcForNewAc = True
                        Exit Function
                    End If
                End If
            End If

            objBankPara1 = Nothing
            objDataCommon = Nothing
            dtData = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidTDScalcForNewAc", g_modName)
        End Try
    End Function

End Class
