' Applies interest for one run to each deposit held under an account number. It loads the
' account's deposits, or takes the single row passed in, and drops those outside the range, the
' frequency filter, the date rules or the bank-nature rules. For each remaining deposit it works
' out a period from the last provision date to a capped end date and gets the interest from a
' scheme-specific calculator. It then derives TDS and, when PartyEffect is set, posts interest and
' tax and writes the deposit master. Everything it reads comes from class state set beforehand
' (IntDate, objAcType, objAcTypeBr, objDeposit, the mvar flags), and it adds to the running branch
' totals kept there. With Option Strict Off, late-bound values such as DataRow fields can be
' compared and converted implicitly.
Option Strict Off
Option Explicit On

Imports System.Configuration
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.SqlClient
Imports System.Web
Imports Solroza.Banking.CBS.CBSDATA

Partial Public Class bFDInterest
    Inherits BusinessCommon

#Region "Private Function ApplyIntForAc"

    ''' <summary>
    ''' Produces its results only through side effects: postings, deposit master updates, TDS
    ''' projection rows, events and the class-level totals. It always returns Nothing. When
    ''' blnIsPassCustDtl is False, the deposits are queried for pAcNo. When it is True, exactly one
    ''' pass is made using drFDTable, which must then hold DepositNumber, ITCode, TDSGroup,
    ''' ItaxRate, limit, Yearlytaxtotal and FiscalAmount. lngCustomerNumber is forwarded to the TDS
    ''' checks and strDepAcName is copied onto objDeposit.
    ''' </summary>
    Private Function ApplyIntForAc(ByVal pAcNo As Double, Optional ByVal blnIsPassCustDtl As Boolean = False, Optional ByVal lngCustomerNumber As Long = 0, Optional ByVal strDepAcName As String = "", Optional ByVal drFDTable As DataRow = Nothing)
        Try

            ' The account that postings go to: the deposit's own account, or TDSFromAcNo when that
            ' account validates for the TDS entries.
            Dim lngSBAcNo As Double
            Dim dtDepositDetails As DataTable
            ' Days taken as a full month for dDateQ's month, used to turn a month's worth of
            ' leftover days into one more month.
            Dim bytAddDay As Short
            Dim intDaysToMaturity As Short
            ' Whole 30-day blocks between WorkingDate and maturity, passed to GetInterest when
            ' interest on the TDS amount is worked out.
            Dim intMonthlyPayMethod As Short

            ' Day part of the period passed to Maturity; it is reset to 0 for each deposit before
            ' being derived.
            Dim DailyBankingMethod As Short
            ' Month part of the period passed to Maturity; it stays 0 unless PeriodMonth is
            ' nonzero or the scheme calculates a daily product.
            Dim MonthlyBankingMethod As Short

            Dim intDeposit As Integer
            Dim intMaxRow As Short
            Dim intDepositNo As Short
            ' Running interest used for the TDS threshold: the interest already applied on the
            ' account, plus this deposit's interest added after calculation.
            Dim decTotInt As Decimal
            Dim decPrincipalAmt As Decimal

            Dim ldifDays As Short
            Dim decPayInt As Decimal

            ' Interest for the current deposit in this run; it is reset per deposit so that a
            ' skipped deposit logs 0.
            Dim decTotIntApp As Decimal

            ' Not assigned anywhere in this method itself. It is only passed to the TDS
            ' applicability checks and then used as the percentage rate, and it is not reset
            ' between deposits.
            Dim sngTDSRate As Single
            Dim sngQuarterRate As Single

            Dim blnIsTDSProjection As Boolean
            Dim decTDSAmount As Decimal
            ' Reset to 0 for each deposit, handed to the TDS checks, and later compared with
            ' decTotInt to choose how the projection row gets its TDS.
            Dim decFDOpeningBonuAmount As Decimal

            Dim objAccounts As bAccounts

            ' YearlyTax as it was before this run's update. It decides whether the TDS master base
            ' includes FiscalAmount.
            Dim decChangedBrTaxPaid As Decimal
            Dim blnIsPartTransferred As Boolean
            Dim dRateF As Single
            Dim decAddedTDS As Decimal
            Dim blnIsForInt As Boolean
            Dim blnQuarterPartyEffect As Boolean
            ' Date reached by adding the whole months to the start; the remaining days are counted
            ' from here to dDateQ.
            Dim rDateQ As Date
            ' End of the interest period: the provision due date, or IntDate when that is later or
            ' missing.
            Dim dDateQ As Date
            ' Start of the interest period: the day after the last provision date, or the deposit
            ' date in the first period.
            Dim rDate_1 As Date

            ' Set to 1 only when InterestFrequency and InterestReference are both 1. It is handed
            ' to GetInterest.
            Dim intCombinedRateMatch As Short
            Dim intFDRateMatch As Short
            Dim dtTransferTable As DataTable

            Dim dtQuarterStartDate As DateTime
            ' Reason code logged when interest is not applied: 5 and 6 for missing provision
            ' dates, 7 when fully provisioned to maturity, 8 for the frequency filter, 9 for
            ' future deposits, 11 when the date check fails, and 1 or 2 when an RD calculation
            ' yields 0. A value of 0 means nothing is logged.
            Dim intNotApplyReason As Short
            Dim mintBankNature As EnumClass.BankNatureEnum
            Dim objTDSProjection As bTDSProjection
            Dim objinterestProjection As dInterestProjection

            objAccounts = New bAccounts
            objDeposit = New bDepositMaster
            ' Captured once for the whole loop, although several checks below call GetBankNature
            ' again.
            mintBankNature = GetBankNature()
            If blnIsPassCustDtl = False Then
                ' Rows come back for IntDate and the projection mode. Column index 7 of each row
                ' is read as the deposit number.
                dtDepositDetails = objDeposit.GetListForInterest(pAcNo, IntDate, IsForTDSProjection)
                If dtDepositDetails.Rows.Count > 0 Then
                    intMaxRow = dtDepositDetails.Rows.Count - 1
                Else
                    ' An upper bound of -1 makes the For loop run zero times, so an account with
                    ' no eligible deposits does nothing.
                    intMaxRow = -1
                End If
            Else
                ' A bound of 0 gives exactly one pass, which takes its deposit number from
                ' drFDTable.
                intMaxRow = 0
            End If


            '---------------------For TDS Projection
            objTDSProjection = New bTDSProjection
            '-----------------

            For intDeposit = 0 To intMaxRow

                If blnIsPassCustDtl = False Then
                    ' Column 7 is converted with CShort, so the deposit number must fit in a
                    ' Short.
                    intDepositNo = CShort(dtDepositDetails.Rows(intDeposit)(7))
                Else
                    intDepositNo = CShort(drFDTable("DepositNumber"))
                End If
                ' Reset per deposit, then passed to UpdateDepositMst on the cumulative path.
                vnTotDistAmt = 0
                If mvarIsAcRangeActive = True Then
                    ' Inclusive range filter: with range 3 to 5, deposit 6 is skipped. The reason
                    ' stays 0, so nothing is logged for it.
                    If intDepositNo < mvarFromDeposit Or intDepositNo > mvarToDeposit Then GoTo NextDeposit
                End If
                ' These display and scheme properties are set before the record is loaded, so that
                ' GetRecordForIntCalc runs with them in place.
                objDeposit.DoNotFillOtherProperties = True
                objDeposit.DispAcCurrency = objAcType.CurrencyCode
                objDeposit.DispAcAlpha = objAcType.AlphaCode
                objDeposit.SchemeNature = objAcType.SchemeNature
                objDeposit.AcName = strDepAcName

                ' The per-deposit reset keeps the NextDeposit log from reporting the previous
                ' deposit's dates or interest.
                intNotApplyReason = 0
                rDate_1 = Nothing
                dDateQ = Nothing
                decTotIntApp = 0

                ' If the record cannot be loaded, the deposit gets no interest and no reason code.
                If objDeposit.GetRecordForIntCalc(pAcNo, intDepositNo) Then

                    ' For ZenteFen with daily deposit payment, any part withdrawal skips the
                    ' deposit without a reason.
                    If GetBankNature() = EnumClass.BankNatureEnum.ZenteFen AndAlso mvarDailyDepPayment = True Then  ' full deposit pay on maturity in day begin
                        If objDeposit.PartWithdrawal > 0 Then GoTo NextDeposit
                    End If
                    ' A deposit without a usable provision date or due date is not calculated. Its
                    ' reason (5 or 6) is logged at NextDeposit.
                    If IsDBNull(objDeposit.ProvisionDate) Or IsDate(objDeposit.ProvisionDate) = False Then
                        RaiseEvent PrintData(CStr(objDeposit.Acno & " No Provision Date "))
                        intNotApplyReason = 5
                    ElseIf IsDBNull(objDeposit.ProvisionDueDate) Or IsDate(objDeposit.ProvisionDueDate) = False Then
                        RaiseEvent PrintData(CStr(objDeposit.Acno & " No Provision Due Date "))
                        intNotApplyReason = 6
                    ElseIf CDate(objDeposit.ProvisionDate) = CDate(objDeposit.ProvisionDueDate) AndAlso CDate(objDeposit.MaturityDate) = CDate(objDeposit.ProvisionDueDate) Then
                        intNotApplyReason = 7
                    Else
                        ' Outside day begin, a run can be limited to certain frequencies. A filter
                        ' value of 9 takes all of them, and otherwise the deposit's frequency
                        ' digit must appear in the filter. For example, with filter "124",
                        ' frequency 2 passes and frequency 3 is skipped with reason 8.
                        If Not vblnIsCalledFromDayBegin Then
                            If mvarFDIntFreq <> 9 Then
                                If mvarFDIntFreq.Contains(objDeposit.InterestFrequency.ToString) = False Then
                                    intNotApplyReason = 8
                                    GoTo NextDeposit
                                End If
                            End If
                        ElseIf vblnIsCalledFromDayBegin = True Then
                            ' At day begin, deposits with a forward cheque issued are skipped
                            ' without a reason.
                            If objDeposit.IsFwdChqIssued = 1 Then
                                GoTo NextDeposit
                            End If
                        End If

                        ' A deposit dated after IntDate has no period to earn in yet and gets
                        ' reason 9.
                        If CDate(objDeposit.DepositDate) > IntDate Then
                            'FDD future credit
                            intNotApplyReason = 9
                            GoTo NextDeposit
                        End If
                        If (objAcType.SchemeNature = "R" Or objAcType.SchemeNature = "F") _
                        And objAcType.InterestAfterPeriodMonth > 0 _
                            Then
                            ' For VALRELIO recurring and fixed schemes, no interest is applied
                            ' until InterestAfterPeriodMonth months have passed since the deposit
                            ' date. With 6 months, a deposit of 15-Jan waits until IntDate reaches
                            ' 15-Jul.
                            If mintBankNature = EnumClass.BankNatureEnum.VALRELIO Then
                                If CDate(objDeposit.DepositDate).AddMonths(objAcType.InterestAfterPeriodMonth) > IntDate Then
                                    GoTo NextDeposit
                                End If
                            End If
                        End If


                        ' Principal net of part withdrawals, with a null withdrawal counted as 0.
                        ' For example, 100000 deposited and 20000 withdrawn gives 80000.
                        decPrincipalAmt = objDeposit.DepositAmount - IIf(IsDBNull(objDeposit.PartWithdrawal), 0, objDeposit.PartWithdrawal)


                        ' mOldDepType is not local, so the daily scroll id and TD batch number are
                        ' reset whenever the scheme differs from the last deposit handled,
                        ' including the last one of an earlier call.
                        If mOldDepType = 0 Or mOldDepType <> objDeposit.Scheme Then
                            mOldDepType = objDeposit.Scheme
                            vlngDailyScrollId = 0
                            vlngTDBatchNumber = 0
                        End If


                        With objDeposit
                            If .InterestIndicator = 1 Then
                                ' Interest indicator 1 adds interest already accumulated to the
                                ' base, so 80000 with 5000 accumulated is calculated on 85000.
                                decPrincipalAmt = objDeposit.DepositAmount - IIf(IsDBNull(objDeposit.PartWithdrawal), 0, objDeposit.PartWithdrawal) + .AccumulateInterest
                            ElseIf .InterestIndicator = 2 Then
                            End If
                            intCombinedRateMatch = 0
                            ' Only the frequency-1/reference-1 combination is flagged; every other
                            ' pairing leaves 0.
                            If .InterestFrequency = 1 And .InterestReference = 1 Then
                                intCombinedRateMatch = 1
                            End If

                            ' A null provision date becomes the zero date, which the checks below
                            ' treat as "no provision yet" and replace with the deposit date.
                            If IsDBNull(objDeposit.ProvisionDate) Then
                                rDate_1 = #12:00:00 AM#
                            Else
                                rDate_1 = objDeposit.ProvisionDate
                            End If
                            If Not IsDBNull(objDeposit.ProvisionDate) Or Not IsDate(objDeposit.ProvisionDate) Then

                            Else
                                rDate_1 = objDeposit.ProvisionDate

                            End If
                            If Not IsNothing(rDate_1) Then


                                If Not IsDate(rDate_1) Then
                                    GoTo compute_1
                                End If


                                If IsDate(rDate_1) = True Then
                                    If rDate_1 = #12:00:00 AM# Then
                                        GoTo compute_1
                                    End If
                                End If
                            End If
                            GoTo ship_rdate
compute_1:
                            ' Reached when the provision date gives no usable start, so interest
                            ' runs from the deposit date.
                            rDate_1 = objDeposit.DepositDate


ship_rdate:
                            ' The deposit is in its first period when it has no provision date or
                            ' the start has fallen back to the deposit date. In that case no day
                            ' is added to the start.
                            If IsDBNull(objDeposit.ProvisionDate) = True Or (rDate_1 = CDate(objDeposit.DepositDate)) Then


                                ' For FENSANOR daily deposits in their first period, an opening
                                ' after the 10th starts interest on the 1st of the next month. If
                                ' that is after IntDate, the deposit is skipped without a reason.
                                ' For example, an opening on 15-Mar starts on 1-Apr, while 10-Mar
                                ' stays as it is.
                                If (objAcType.SchemeNature = "D" And mintBankNature = EnumClass.BankNatureEnum.FENSANOR) Then
                                    If rDate_1.Day > 10 Then
                                        rDate_1 = rDate_1.AddMonths(1)

                                        rDate_1 = New Date(rDate_1.Year, rDate_1.Month, 1)

                                        If rDate_1 > IntDate Then
                                            GoTo NextDeposit
                                        End If
                                    End If
                                End If

                            Else
                                ' A provision date that was set means that day is already covered,
                                ' so the period starts the next day, e.g. provision 31-Mar gives a
                                ' start of 1-Apr. VALRELIO at day begin with a positive
                                ' BankingMethod keeps the provision date itself as the start.
                                If vblnIsCalledFromDayBegin = True AndAlso Val(objAcType.BankingMethod & "") > 0 AndAlso GetBankNature() = EnumClass.BankNatureEnum.VALRELIO Then
                                Else
                                    rDate_1 = DateAdd(DateInterval.Day, 1, rDate_1)
                                End If
                            End If

                            ' dDateQ defaults to IntDate and is moved back to the provision due
                            ' date only when that date is on or before IntDate. For example, due
                            ' 31-Mar with IntDate 30-Apr gives 31-Mar, while due 30-Jun gives
                            ' 30-Apr.
                            dDateQ = IntDate
                            If IsDBNull(CDate(objDeposit.ProvisionDueDate)) Or IsDate(objDeposit.ProvisionDueDate) = False Then
                                dDateQ = IntDate
                            ElseIf IsDBNull(objDeposit.ProvisionDueDate) Or CDate(objDeposit.ProvisionDueDate) > IntDate Then
                                dDateQ = IntDate

                            Else
                                dDateQ = CDate(objDeposit.ProvisionDueDate)

                            End If

                            ldifDays = DateDiff(DateInterval.Day, rDate_1, IntDate)

                            If mvarBlnIsForPreMatPay = True And mvarDailyDepPayment = True Then
                            Else
                                ' CheckDateForCalculation decides whether the start and end allow
                                ' a calculation. If it fails, the deposit gets reason 11. The
                                ' check is bypassed only when premature payment and daily deposit
                                ' payment are both on.
                                If CheckDateForCalculation(rDate_1, dDateQ, IntDate) = False Then
                                    intNotApplyReason = 11
                                    GoTo NextDeposit
                                End If
                            End If

                            ' Under daily deposit payment, daily schemes recompute from the
                            ' deposit date whatever the provision date says.
                            If mvarDailyDepPayment = True And objAcType.SchemeNature = "D" Then
                                rDate_1 = objDeposit.DepositDate
                            End If

                            If vblnIsCalledFromDayBegin = True Then
                                If DailyDepPayment = True AndAlso objAcType.SchemeNature = "D" AndAlso objDeposit.IsPreMature AndAlso GetBankNature() = EnumClass.BankNatureEnum.FENSANOR Then

                                    ' For FENSANOR premature daily deposits, the end moves to the
                                    ' last day of the month two months before dDateQ, e.g. 15-May
                                    ' becomes 31-Mar.
                                    Dim intcalcenddate_2 As Date = dDateQ.AddMonths(-2)
                                    dDateQ = New Date(intcalcenddate_2.Year, intcalcenddate_2.Month, Date.DaysInMonth(intcalcenddate_2.Year, intcalcenddate_2.Month))
                                ElseIf (mvarBlnIsForPreMatPay = True And mvarDailyDepPayment = True) Then

                                    ' For a premature payment run, the end is capped at maturity.
                                    ' With maturity 10-Mar and IntDate 31-Mar, the period ends
                                    ' 10-Mar.
                                    If IntDate > objDeposit.MaturityDate Then
                                        dDateQ = objDeposit.MaturityDate
                                    Else
                                        dDateQ = IntDate
                                    End If
                                Else
                                    ' At day begin, the date check runs again with the start as
                                    ' reset above, and fails with reason 11.
                                    If CheckDateForCalculation(rDate_1, dDateQ, IntDate) = False Then
                                        intNotApplyReason = 11
                                        GoTo NextDeposit
                                    End If

                                End If
                            End If


                            ' FENSANOR daily deposits with Lien 1 skip the whole calculation and
                            ' posting below. intNotApplyReason stays 0 for them, so no reason is
                            ' logged.
                            If objAcType.SchemeNature <> "D" OrElse objDeposit.Lien <> 1 OrElse GetBankNature() <> EnumClass.BankNatureEnum.FENSANOR Then
                                ' Month and day counts start at zero for each deposit so that
                                ' nothing carries over from the previous one.
                                MonthlyBankingMethod = 0
                                DailyBankingMethod = 0

                                ' At day begin, for monthly cumulative deposits under
                                ' party-quarter rules, the start returns to the provision date
                                ' itself when the end falls on the same day one month later, also
                                ' across a year end. This yields an exact month. For example,
                                ' provision 15-Mar with end 15-Apr becomes 1 month and 0 days.
                                If vblnIsCalledFromDayBegin = True And objDeposit.InterestFrequency = 1 And objDeposit.InterestIndicator = 2 And IsDateNull(objDeposit.ProvisionDate) = False And objAcType.IntOnPartyQtr = 1 And (objDeposit.PeriodMonth > 0 Or objAcType.calculatedailyproduct = 1) Then
                                    If CDate(objDeposit.ProvisionDate).Day = dDateQ.Day And (dDateQ.Month - CDate(objDeposit.ProvisionDate).Month = 1 Or dDateQ.Year <> CDate(objDeposit.ProvisionDate).Year) And DateDiff(DateInterval.Month, CDate(objDeposit.ProvisionDate), dDateQ) <= 1 Then
                                        rDate_1 = objDeposit.ProvisionDate
                                    End If

                                ElseIf vblnIsCalledFromDayBegin = True And objDeposit.InterestFrequency = 2 And objDeposit.InterestIndicator = 2 And IsDateNull(objDeposit.ProvisionDate) = False And objAcType.IntOnPartyQtr = 1 Then

                                    ' Quarterly cumulative deposits get the same treatment when
                                    ' the end falls on the provision date's day within three
                                    ' months of it.
                                    If CDate(objDeposit.ProvisionDate).Day = dDateQ.Day And DateDiff(DateInterval.Month, CDate(objDeposit.ProvisionDate), dDateQ) <= 3 Then
                                        rDate_1 = objDeposit.ProvisionDate
                                    End If

                                End If
                                rDateQ = rDate_1
                                ' DateDiff by month counts calendar month boundaries crossed, not
                                ' completed months, so 31-Jan to 1-Feb already counts 1.
                                If (objDeposit.PeriodMonth <> 0) Or (objAcType.calculatedailyproduct = 1) Then
                                    MonthlyBankingMethod = DateDiff(DateInterval.Month, rDate_1, dDateQ)
                                End If
                                If MonthlyBankingMethod <> 0 Then
                                    ' The start moves forward by the counted months, and the
                                    ' remaining days are measured from that point.
                                    rDateQ = DateAdd(DateInterval.Month, MonthlyBankingMethod, rDate_1)
                                End If

                                ' bytAddDay comes from LDay for dDateQ's month. February of any
                                ' year divisible by 4 is forced to 29.
                                bytAddDay = LDay(Month(dDateQ))
                                If Month(dDateQ) = 2 And Year(dDateQ) Mod 4 = 0 Then bytAddDay = 29
                                ' If the whole months land exactly on the end date, the period is
                                ' months only and no days are added.
                                If CDate(rDateQ) <> rDate_1 And CDate(rDateQ) = dDateQ Then ' cumulative deposit on month closing date
                                    DailyBankingMethod = 0
                                Else
                                    ' The day part is inclusive of both ends. When it equals one
                                    ' month's worth, it is turned into a month: with bytAddDay 30,
                                    ' a period of 2 months and 30 days becomes 3 months and 0
                                    ' days.
                                    DailyBankingMethod = DateDiff(DateInterval.Day, rDateQ, dDateQ) + 1
                                    If objAcType.calculatedailyproduct = 1 And DailyBankingMethod = 0 Then
                                    ElseIf DailyBankingMethod Mod bytAddDay = 0 Then
                                        MonthlyBankingMethod = MonthlyBankingMethod + 1
                                        DailyBankingMethod = DailyBankingMethod - bytAddDay
                                    End If

                                    ' Non-cumulative schemes without a daily product and with
                                    ' leftover days switch to counting the whole period in days.
                                    ' For example, 1-Jan to 5-Mar in a non-leap year becomes 64
                                    ' days and 0 months.
                                    If objAcType.CummulativeNoncummulative <> 1 Then
                                        If objAcType.calculatedailyproduct <> 1 Then
                                            If DailyBankingMethod <> 0 Then
                                                DailyBankingMethod = DateDiff(DateInterval.Day, rDate_1, dDateQ) + 1
                                                MonthlyBankingMethod = 0
                                            End If
                                        End If

                                    End If

                                End If

                                ' A missing scheme nature ends the whole loop, so no later deposit
                                ' of this account is processed.
                                If IsDBNull(objAcType.SchemeNature) Or IsNothing(objAcType.SchemeNature) Then
                                    Exit For
                                End If

                                If (objAcType.SchemeNature = "F" Or objAcType.SchemeNature = "R") Then
                                    intFDRateMatch = 0
                                End If
                                ' When the scheme calculates TDS, the threshold total starts from
                                ' the interest already applied across the account. Otherwise it
                                ' starts at 0.
                                If objAcType.CalculateTDS = 1 Then
                                    decTotInt = GetTotalIntAppliedInAcNo(pAcNo, True)
                                Else
                                    decTotInt = 0
                                End If
                                decTotIntApp = 0
                                blnIsPartTransferred = False
                                blnIsForInt = False
                                ' IntcalcEndDate and mBankingmethod are class-level and are set
                                ' here before any interest calculator below is called.
                                IntcalcEndDate = dDateQ
                                mBankingmethod = objAcType.BankingMethod

                                ' Daily and recurring schemes use calculators that take the start
                                ' and end dates. FD and MIS go through Maturity with the month and
                                ' day counts.
                                If (objAcType.SchemeNature = "D" Or objAcType.SchemeNature = "R") Then
                                    If objAcType.SchemeNature = "R" Then
                                        ' When the BankShortName setting is MELLETIA, RD interest
                                        ' is chosen by LoanSector, and irregular JPS accounts use
                                        ' their own calculation.
                                        If UCase(ConfigurationManager.AppSettings("BankShortName") & "") = "MELLETIA" Then
                                            If objAcType.LoanSector = 1 Then '' "PEL"
                                                decTotIntApp = CalcRDDepIntForPELJPS(mvarBlnIsForPreMatPay, rDate_1, dDateQ)
                                            Else
                                                If objAcType.LoanSector = 2 Then ''JPS
                                                    If Me.IsJPSAcRegular(pAcNo, intDepositNo, rDate_1, dDateQ) = False Then

                                                        decTotIntApp = CalcRDDepIntJPSIrregularAc(mvarBlnIsForPreMatPay, rDate_1, dDateQ)
                                                    Else
                                                        decTotIntApp = CalcRDDepIntForPELJPS(mvarBlnIsForPreMatPay, rDate_1, dDateQ)
                                                    End If

                                                Else
                                                    decTotIntApp = CalcRDDepIntForPELJPS(mvarBlnIsForPreMatPay, rDate_1, dDateQ)
                                                End If
                                            End If
                                            ' On this path only, a zero result with no earlier
                                            ' reason is logged as reason 2 if the deposit rate is
                                            ' 0, and reason 1 otherwise.
                                            If decTotIntApp = 0 And intNotApplyReason = 0 Then
                                                If objDeposit.InterestRate = 0 Then
                                                    intNotApplyReason = 2
                                                Else
                                                    intNotApplyReason = 1
                                                End If
                                            End If
                                        Else
                                            ' When BankShortName is any other value, every RD uses
                                            ' CalcRDDepInt.
                                            decTotIntApp = CalcRDDepInt(mvarBlnIsForPreMatPay, rDate_1, dDateQ)
                                        End If
                                        '======================================
                                        If mintBankNature <> BankNatureEnum.ZENBEFEN _
                                        And objDeposit.EnticipatedInterest > 0 Then
                                            ' Anticipated interest already given is taken off this
                                            ' period's interest. If it is larger than the
                                            ' interest, nothing is applied and the interest is
                                            ' taken off EnticipatedInterest, the rest staying for a
                                            ' later period. For example, 500 less 200 gives 300
                                            ' and clears it, while 150 against 200 gives 0 and
                                            ' leaves 50.
                                            If decTotIntApp - objDeposit.EnticipatedInterest >= 0 Then
                                                decTotIntApp = decTotIntApp - objDeposit.EnticipatedInterest
                                                objDeposit.EnticipatedInterest = 0
                                            Else
                                                objDeposit.EnticipatedInterest = objDeposit.EnticipatedInterest - decTotIntApp
                                                decTotIntApp = 0
                                            End If
                                        End If
                                    Else

                                        ' Daily schemes take their interest from CalcDailyDepInt
                                        ' for the same start and end.
                                        decTotIntApp = CalcDailyDepInt(mvarBlnIsForPreMatPay, rDate_1, dDateQ)

                                    End If
                                Else
                                    '' FOR FD,MIS

                                    If IsFloatingFD = 1 Then

                                        ' A floating-rate FD looks up its rate from the interest
                                        ' pattern as at IntDate. It passes False and zero
                                        ' round-off values to Maturity, unlike the fixed-rate
                                        ' calls below.
                                        dRateF = GetFloatRateForDatenPatNo(objDeposit.InterestPattern, objDeposit.DepositDate, objDeposit.DepositAmount, objDeposit.PeriodDays, objDeposit.PeriodMonth, IntDate)
                                        decTotIntApp = Maturity(decPrincipalAmt, MonthlyBankingMethod, DailyBankingMethod, rDate_1, dDateQ, dRateF, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, blnIsPartTransferred, blnIsForInt, False, 0, 0)

                                    Else
                                        ' VALRELIO at day begin with a positive BankingMethod uses
                                        ' the pattern rate as at the last quarter start before
                                        ' WorkingDate, instead of the deposit's own rate.
                                        If GetBankNature() = EnumClass.BankNatureEnum.VALRELIO AndAlso vblnIsCalledFromDayBegin = True AndAlso mBankingmethod > 0 Then
                                            dtQuarterStartDate = GetLastQuarterDate(WorkingDate)
                                            sngQuarterRate = FindRate(objDeposit.InterestPattern, dtQuarterStartDate, objDeposit.DepositAmount, objDeposit.PeriodMonth, objDeposit.PeriodDays)
                                        End If
                                        blnQuarterPartyEffect = False

                                        ' In an FD's first period the day counting differs, and
                                        ' the end passed to Maturity is one day after dDateQ.
                                        If rDate_1 = CDate(objDeposit.DepositDate) Then
                                            If objDeposit.InterestIndicator = 2 Then
                                                ' For cumulative first periods with both months and
                                                ' days, the count becomes plain days without the
                                                ' inclusive extra day. For example, 1-Jan to 5-Mar
                                                ' in a non-leap year becomes 63 days.
                                                If MonthlyBankingMethod <> 0 And DailyBankingMethod <> 0 Then
                                                    DailyBankingMethod = DateDiff(DateInterval.Day, rDate_1, dDateQ)
                                                    MonthlyBankingMethod = 0
                                                End If
                                            Else
                                                ' For non-cumulative first periods whose provision
                                                ' date is in IntDate's year, the count becomes
                                                ' inclusive days and blnQuarterPartyEffect is passed
                                                ' as True.
                                                If Year(CDate(objDeposit.ProvisionDate)) = Year(IntDate) Then
                                                    DailyBankingMethod = DateDiff(DateInterval.Day, rDate_1, dDateQ) + 1
                                                    MonthlyBankingMethod = 0
                                                    blnQuarterPartyEffect = True
                                                End If
                                            End If

                                            If GetBankNature() = EnumClass.BankNatureEnum.VALRELIO AndAlso vblnIsCalledFromDayBegin = True AndAlso mBankingmethod > 0 Then
                                                ' The first-period calls extend the end by one day.
                                                ' The other calls pass dDateQ unchanged.
                                                decTotIntApp = Maturity(decPrincipalAmt, MonthlyBankingMethod, DailyBankingMethod, rDate_1, DateAdd(DateInterval.Day, 1, dDateQ), sngQuarterRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, blnIsPartTransferred, blnQuarterPartyEffect, True, objAcTypeBr.CreditInterestRoundOff, objAcTypeBr.MinInterestTopay)
                                            Else
                                                decTotIntApp = Maturity(decPrincipalAmt, MonthlyBankingMethod, DailyBankingMethod, rDate_1, DateAdd(DateInterval.Day, 1, dDateQ), objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, blnIsPartTransferred, blnQuarterPartyEffect, True, objAcTypeBr.CreditInterestRoundOff, objAcTypeBr.MinInterestTopay)
                                            End If
                                        Else
                                            If GetBankNature() = EnumClass.BankNatureEnum.VALRELIO AndAlso vblnIsCalledFromDayBegin = True AndAlso mBankingmethod > 0 Then

                                                decTotIntApp = Maturity(decPrincipalAmt, MonthlyBankingMethod, DailyBankingMethod, rDate_1, dDateQ, sngQuarterRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, blnIsPartTransferred, blnIsForInt, True, objAcTypeBr.CreditInterestRoundOff, objAcTypeBr.MinInterestTopay)


                                            Else
                                                decTotIntApp = Maturity(decPrincipalAmt, MonthlyBankingMethod, DailyBankingMethod, rDate_1, dDateQ, objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, blnIsPartTransferred, blnIsForInt, True, objAcTypeBr.CreditInterestRoundOff, objAcTypeBr.MinInterestTopay)
                                            End If

                                        End If

                                    End If

                                    ' Outside day begin, for cumulative deposits with a known
                                    ' maturity amount, the interest is cut so that the total never
                                    ' passes maturity less principal less interest held. For
                                    ' example, with maturity 110000, deposit 100000, held 8000 and
                                    ' calculated 3000, the result is 2000. It is floored at 0.
                                    If vblnIsCalledFromDayBegin = False AndAlso objDeposit.InterestIndicator = 2 AndAlso mBankingmethod <= 0 AndAlso .MaturityAmount <> .DepositAmount AndAlso (.MaturityAmount - .DepositAmount - .InterestAmount - decTotIntApp) <= 0 Then
                                        decTotIntApp = decTotIntApp - Math.Abs(.MaturityAmount - .DepositAmount - .InterestAmount - decTotIntApp)
                                        If decTotIntApp < 0 Then
                                            decTotIntApp = 0
                                        End If
                                    End If

                                    ' When blnIsPartTransferred is True after the Maturity call,
                                    ' the interest becomes whatever remains up to maturity: 110000
                                    ' - 100000 - 8000 gives 2000.
                                    If blnIsPartTransferred = True Then
                                        decTotIntApp = objDeposit.MaturityAmount - objDeposit.DepositAmount - objDeposit.InterestAmount
                                    End If

                                End If

                                ' This deposit's interest is added to the threshold total before
                                ' the TDS checks that use it.
                                decTotInt = (decTotInt + decTotIntApp)

                                decTDSAmount = 0

                                decFDOpeningBonuAmount = 0

                                ' A direct-rate TDS projection run uses the projection check.
                                ' Every other run uses IsTDSApplicable.
                                If (mvarIsTDSRateDirect = True And IsForTDSProjection = True) Then
                                    If IsTDSProjectionApplicable(pAcNo, decTotInt, sngTDSRate, objDeposit.DepositNumber, False, decFDOpeningBonuAmount, gBranchCode(pAcNo), decTotIntApp) = True Then

                                        'TDS calculated without including the yearly tax amount

                                        If objDeposit.YearlyTax <> 0 Then
                                            ' With YearlyTax set, tax is charged on this period's
                                            ' interest alone. Otherwise FiscalAmount is added
                                            ' first. At 10%, interest 2000 gives 200, or 250 when
                                            ' FiscalAmount is 500.
                                            decTDSAmount = RoundOff(decTotIntApp * sngTDSRate / 100, 1)
                                        Else
                                            decTDSAmount = RoundOff((decTotIntApp + objDeposit.FiscalAmount) * sngTDSRate / 100, 1)
                                        End If
                                        ' The branch total of tax gathers every deposit's TDS in
                                        ' this run.
                                        vCurBrTaxPaid = vCurBrTaxPaid + decTDSAmount
                                        blnIsTDSProjection = True
                                    Else
                                        decTDSAmount = 0
                                        blnIsTDSProjection = False
                                    End If
                                Else

                                    If blnIsPassCustDtl = True Then

                                        ' On the passed-row path, TDS is considered only when the
                                        ' scheme calculates TDS and the row's ITCode is positive.
                                        ' The tax details are supplied from the row instead of
                                        ' being looked up.
                                        If objAcType.CalculateTDS = 1 And drFDTable("ITCode") > 0 Then
                                            If IsTDSApplicable(pAcNo, decTotInt, sngTDSRate, .DepositNumber, False, decFDOpeningBonuAmount, decTotIntApp, True, lngCustomerNumber, True, CInt(drFDTable("ITCode")), CLng(drFDTable("TDSGroup")), CDbl(drFDTable("ItaxRate")), CDec(drFDTable("limit")), Val(drFDTable("Yearlytaxtotal") & ""), Val(drFDTable("FiscalAmount") & ""), .YearlyTax) = True Then

                                                'TDS calculated without including the yearly tax amount

                                                If objDeposit.YearlyTax <> 0 Then
                                                    decTDSAmount = RoundOff(decTotIntApp * sngTDSRate / 100, 1)
                                                Else
                                                    decTDSAmount = RoundOff((decTotIntApp + objDeposit.FiscalAmount) * sngTDSRate / 100, 1)
                                                End If
                                                vCurBrTaxPaid = vCurBrTaxPaid + decTDSAmount
                                                blnIsTDSProjection = True
                                            Else
                                                decTDSAmount = 0
                                                blnIsTDSProjection = False

                                            End If
                                        Else
                                            decTDSAmount = 0
                                            blnIsTDSProjection = False
                                        End If
                                    Else
                                        If objAcType.CalculateTDS = 1 Then
                                            ' On the query path, only the account, threshold total
                                            ' and customer number are passed. The applicability
                                            ' check supplies the rest.
                                            If IsTDSApplicable(pAcNo, decTotInt, sngTDSRate, .DepositNumber, False, decFDOpeningBonuAmount, decTotIntApp, True, lngCustomerNumber) = True Then

                                                'TDS calculated without including the yearly tax amount
                                                'Yearly tax >0 then FiscalAmount is not minused from decTotIntApp before calculating ITAX

                                                If objDeposit.YearlyTax <> 0 Then
                                                    decTDSAmount = RoundOff(decTotIntApp * sngTDSRate / 100, 1)
                                                Else
                                                    decTDSAmount = RoundOff((decTotIntApp + objDeposit.FiscalAmount) * sngTDSRate / 100, 1)
                                                End If
                                                vCurBrTaxPaid = vCurBrTaxPaid + decTDSAmount
                                                blnIsTDSProjection = True
                                            Else
                                                decTDSAmount = 0
                                                blnIsTDSProjection = False
                                            End If
                                        Else
                                            decTDSAmount = 0
                                            blnIsTDSProjection = False
                                        End If
                                    End If

                                End If

                                ' In projection mode with TDS due, a YearlyTax of 0 makes TDS get
                                ' recomputed with RoundOff to 2 places on interest plus
                                ' FiscalAmount, replacing the value worked out above. The row
                                ' covers ProvisionDate to IntDate.
                                If blnIsTDSProjection = True And decTDSAmount <> 0 And IsForTDSProjection = True Then
                                    If objDeposit.YearlyTax <> 0 Then
                                        objTDSProjection.InterestAmount = decTotIntApp
                                    Else
                                        decTDSAmount = (decTotIntApp + objDeposit.FiscalAmount) * sngTDSRate / 100
                                        decTDSAmount = RoundOff(decTDSAmount, 2)
                                        objTDSProjection.InterestAmount = decTotIntApp + objDeposit.FiscalAmount
                                    End If
                                    With objTDSProjection
                                        .Acno = pAcNo
                                        .DepositNumber = objDeposit.DepositNumber
                                        .BranchCode = objDeposit.BranchCode
                                        .FromDate = objDeposit.ProvisionDate
                                        .ToDate = IntDate
                                        .TDSAmount = decTDSAmount
                                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                    End With
                                Else
                                    ' Projection runs write a row even when TDS is not applicable.
                                    ' TDS is recomputed from the rate only when the threshold
                                    ' total has reached the opening bonus amount and YearlyTax is
                                    ' 0.
                                    If IsForTDSProjection = True Then
                                        If decTotInt >= decFDOpeningBonuAmount Then
                                            If objDeposit.YearlyTax <> 0 Then
                                                objTDSProjection.InterestAmount = decTotIntApp
                                            Else
                                                decTDSAmount = (decTotIntApp + objDeposit.FiscalAmount) * sngTDSRate / 100
                                                decTDSAmount = RoundOff(decTDSAmount, 2)
                                                objTDSProjection.InterestAmount = decTotIntApp + objDeposit.FiscalAmount

                                            End If

                                            With objTDSProjection
                                                .Acno = pAcNo
                                                .DepositNumber = objDeposit.DepositNumber
                                                .BranchCode = objDeposit.BranchCode
                                                .FromDate = objDeposit.ProvisionDate
                                                .ToDate = IntDate
                                                .TDSAmount = decTDSAmount
                                                .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                            End With
                                        Else

                                            If objDeposit.YearlyTax <> 0 Then
                                                objTDSProjection.InterestAmount = decTotIntApp
                                            Else

                                                ' Below the bonus amount with no yearly tax, the
                                                ' projected TDS is forced to 0, while the interest
                                                ' still includes FiscalAmount.
                                                decTDSAmount = 0
                                                objTDSProjection.InterestAmount = decTotIntApp + objDeposit.FiscalAmount

                                            End If

                                            With objTDSProjection
                                                .Acno = pAcNo
                                                .DepositNumber = objDeposit.DepositNumber
                                                .BranchCode = objDeposit.BranchCode
                                                .FromDate = objDeposit.ProvisionDate
                                                .ToDate = IntDate
                                                .TDSAmount = decTDSAmount
                                                .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                            End With

                                        End If
                                    End If
                                End If

                                ' Without PartyEffect, nothing is posted and neither the master
                                ' nor the TDS tables are written. Only the totals, events and
                                ' projection rows below are updated.
                                If PartyEffect = True Then

                                    lngSBAcNo = objDeposit.Acno
                                    decPayInt = 0
                                    dtTransferTable = Nothing
                                    decChangedBrTaxPaid = 0
                                    decAddedTDS = 0
                                    ' YearlyTax and FiscalAmount are copied before
                                    ' UpdateDepositMst runs, so that the TDS master base reflects
                                    ' the values in force when the tax was computed.
                                    decChangedBrTaxPaid = objDeposit.YearlyTax
                                    decAddedTDS = objDeposit.FiscalAmount
                                    If decTDSAmount > 0 Then


                                        ' Days to maturity are split into 30-day months and a
                                        ' remainder. For example, 95 days gives 3 months and 5
                                        ' days. A day-based deposit (PeriodMonth 0) gets its
                                        ' remainder restored to 95 while 3 is still passed as
                                        ' months.
                                        intDaysToMaturity = DateDiff(DateInterval.Day, WorkingDate, CDate(objDeposit.MaturityDate))
                                        intMonthlyPayMethod = Int(intDaysToMaturity / 30)
                                        intDaysToMaturity = intDaysToMaturity - (intMonthlyPayMethod * 30)
                                        If objDeposit.PeriodMonth = 0 And objDeposit.PeriodDays > 0 Then
                                            intDaysToMaturity = intDaysToMaturity + (intMonthlyPayMethod * 30)
                                        End If
                                        ' decPayInt is the interest on the TDS amount up to
                                        ' maturity, worked out only when the scheme sets
                                        ' TDSMaturityCalculation to 1. RD schemes use the
                                        ' before-completion nature.
                                        If objAcType.TDSMaturityCalculation = 1 Then
                                            decPayInt = objDeposit.GetInterest(IIf(UCase(objAcType.SchemeNature) = "R", TDNatureEnum.BeforeCompMture_Amt, TDNatureEnum.OnMaturity), objDeposit.Scheme, decTDSAmount, intMonthlyPayMethod, intDaysToMaturity, WorkingDate, objDeposit.MaturityDate, objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, intCombinedRateMatch, objDeposit.InstallmentAmount, False, True, "", True, objAcTypeBr.CreditInterestRoundOff, objAcTypeBr.MinInterestTopay)
                                        Else
                                            decPayInt = 0
                                        End If
                                        ' Closed deposits with TDS still due are fetched only when
                                        ' tax was deducted and the rate is nonzero. Otherwise
                                        ' dtTransferTable stays Nothing and the recovery loop
                                        ' below is skipped.
                                        If sngTDSRate <> 0 Then
                                            If blnIsPassCustDtl = True Then
                                                dtTransferTable = GetAllClosedDepositForTDScalc(objDeposit.Acno, sngTDSRate, lngCustomerNumber, , objDeposit.BranchCode)
                                            Else
                                                dtTransferTable = GetAllClosedDepositForTDScalc(objDeposit.Acno, sngTDSRate, , , objDeposit.BranchCode)
                                            End If
                                        End If
                                    End If
                                    ' Cumulative deposits post interest through ECS when flagged
                                    ' and otherwise through the standard posting, with the lien
                                    ' passed on. Non-cumulative deposits post without a lien, and
                                    ' their final UpdateDepositMst argument is the interest
                                    ' itself.
                                    If objDeposit.InterestIndicator = 2 Then
                                        If objDeposit.IntThroughECS = True Then
                                            PostForCummPartyApply(lngSBAcNo, decTotIntApp, objDeposit.BranchCode, 0, True, False, 0, decTDSAmount, True, objDeposit.ECSRefAuto)
                                        Else
                                            ' Negative interest under VALRELIO goes through the
                                            ' separate debit-interest posting.
                                            If mintBankNature = EnumClass.BankNatureEnum.VALRELIO AndAlso decTotIntApp < 0 Then
                                                PostForCummPartyApplyNewFORDrINTGB(lngSBAcNo, decTotIntApp, objDeposit.BranchCode, 0, True, False, 0, decTDSAmount, False, 0, , objDeposit.Lien)
                                            Else
                                                'GBFD which have lien
                                                PostForCummPartyApplyNew(lngSBAcNo, decTotIntApp, objDeposit.BranchCode, 0, True, False, 0, decTDSAmount, False, 0, , objDeposit.Lien)
                                            End If
                                        End If
                                        ' The provision reversal posting happens only at day
                                        ' begin, and never when DoNotUpdateDepositMaster is set.
                                        If vblnIsCalledFromDayBegin = True Then
                                            If DoNotUpdateDepositMaster = False Then
                                                PostForPartyProv(pAcNo, objDeposit.InterestProvision, objDeposit.BranchCode, True)
                                            End If
                                        End If
                                        ' UpdateDepositMst runs before the save, so whatever it
                                        ' sets on objDeposit is included in the master write that
                                        ' follows.
                                        UpdateDepositMst(dDateQ, decTotIntApp, 1, blnIsTDSProjection, decTDSAmount, decPayInt, vnTotDistAmt)
                                        With objDeposit
                                            .UpdateDepMasterForIntCalc(.Acno, .DepositNumber, .InterestAmount, .ProvisionDate, _
                                            .AccumulateInterest, .InterestPaid, .InterestPaidDate, _
                                            .FiscalAmount, .TaxAmount, .CummulativeTax, .YearlyTax, _
                                            .TDSReceived, .TDSRecoverable, .TdsMaturity, .ProvisionDueDate, _
                                            .EnticipatedInterest)
                                        End With
                                    Else
                                        If mintBankNature = EnumClass.BankNatureEnum.VALRELIO AndAlso decTotIntApp < 0 Then
                                            PostForCummPartyApplyNewFORDrINTGB(lngSBAcNo, decTotIntApp, objDeposit.BranchCode, 0, False, False, 0, decTDSAmount, False, 0, , False)
                                        Else
                                            PostForCummPartyApplyNew(lngSBAcNo, decTotIntApp, objDeposit.BranchCode, 0, False, False, 0, decTDSAmount, False, 0, , False)
                                        End If

                                        If vblnIsCalledFromDayBegin = True Then
                                            If DoNotUpdateDepositMaster = False Then
                                                'For Combined Cum
                                                PostForPartyProv(pAcNo, objDeposit.InterestProvision, objDeposit.BranchCode, True)
                                            End If
                                        End If
                                        UpdateDepositMst(dDateQ, decTotIntApp, 1, blnIsTDSProjection, decTDSAmount, decPayInt, decTotIntApp)
                                        With objDeposit
                                            .UpdateDepMasterForIntCalc(.Acno, .DepositNumber, .InterestAmount, .ProvisionDate, _
                                            .AccumulateInterest, .InterestPaid, .InterestPaidDate, _
                                            .FiscalAmount, .TaxAmount, .CummulativeTax, .YearlyTax, _
                                            .TDSReceived, .TDSRecoverable, .TdsMaturity, .ProvisionDueDate, _
                                            .EnticipatedInterest)
                                        End With
                                    End If

                                    ' Tax is debited from TDSFromAcNo when that account loads and
                                    ' validates, and from the deposit account otherwise. The
                                    ' branch used is the loaded account's branch, or the deposit's
                                    ' branch when that is 0.
                                    If decTDSAmount > 0 Then

                                        objAccounts = New bAccounts
                                        If Not IsDBNull(objDeposit.TDSFromAcNo) And objDeposit.TDSFromAcNo <> 0 Then
                                            If objAccounts.GetRecord(objDeposit.TDSFromAcNo) Then
                                                If objAccounts.IsValidAccount() Then
                                                    lngSBAcNo = objDeposit.TDSFromAcNo
                                                Else
                                                    lngSBAcNo = objDeposit.Acno
                                                End If
                                            End If
                                        Else
                                            lngSBAcNo = objDeposit.Acno
                                        End If

                                        PostForCummPartyApplyNew(lngSBAcNo, decTDSAmount, IIf(objAccounts.BranchCode = 0, objDeposit.BranchCode, objAccounts.BranchCode), 1, False, False, 0, 0, False, 0, , False)
                                        ' Paired with the debit above, this call passes the codes
                                        ' 3 and 3 with the TDS rate and currency.
                                        PostForCummPaidApplyNew(lngSBAcNo, decTDSAmount, IIf(objAccounts.BranchCode = 0, objDeposit.BranchCode, objAccounts.BranchCode), 3, 3, sngTDSRate, False, objDeposit.DispAcCurrency)

                                        ' The TDS master base mirrors the tax computation:
                                        ' interest alone when yearly tax was set, otherwise
                                        ' interest plus FiscalAmount.
                                        If decChangedBrTaxPaid <> 0 Then
                                            AddRecToTDSMaster(decTotIntApp, decTDSAmount, sngTDSRate)
                                        Else
                                            AddRecToTDSMaster(decTotIntApp + decAddedTDS, decTDSAmount, sngTDSRate)
                                        End If
                                    End If

                                    ' Pending TDS of closed deposits is recovered from this
                                    ' deposit's interest when it is nonzero and smaller than the
                                    ' interest less the tax taken so far. Because decTDSAmount
                                    ' grows with each recovery, later rows face a smaller limit.
                                    ' For example, with interest 2000 and TDS 200, a row of 300 is
                                    ' recovered and the next limit becomes 1500.
                                    If Not IsNothing(dtTransferTable) Then


                                        For Each drTransferTable As DataRow In dtTransferTable.Rows
                                            If Val((drTransferTable("TDSAmt") & "")) <> 0 And Val((drTransferTable("TDSAmt") & "")) < decTotIntApp - decTDSAmount Then
                                                If (Not IsDBNull(objDeposit.TDSFromAcNo) And objDeposit.TDSFromAcNo <> 0) Then
                                                    If objAccounts.GetRecord(objDeposit.TDSFromAcNo) Then
                                                        If objAccounts.IsValidAccount() Then
                                                            lngSBAcNo = objDeposit.TDSFromAcNo
                                                        Else
                                                            lngSBAcNo = objDeposit.Acno
                                                        End If
                                                    End If
                                                Else
                                                    lngSBAcNo = objDeposit.Acno
                                                End If
                                                PostForCummPartyApplyForCloseAc(lngSBAcNo, CDec(Val(drTransferTable("TDSAmt") & "")), IIf(objAccounts.BranchCode = 0, objDeposit.BranchCode, objAccounts.BranchCode), 1, False, False, 0, 0, False, 0, Val(drTransferTable("AcNo") & ""), CInt(Val(drTransferTable("DepositNo") & "")))
                                                PostForCummPaidApplyForTDSCloseAc(lngSBAcNo, CDec(Val(drTransferTable("TDSAmt") & "")), IIf(objAccounts.BranchCode = 0, objDeposit.BranchCode, objAccounts.BranchCode), 3, 3, sngTDSRate, False, Val(drTransferTable("AcNo") & ""), CInt(Val(drTransferTable("DepositNo") & "")))
                                                decTDSAmount = decTDSAmount + Val(drTransferTable("TDSAmt") & "")
                                                ' The row is marked paid with the paying account,
                                                ' deposit and date. All rows are saved together
                                                ' after the loop.
                                                drTransferTable("TDSPaid") = Val(drTransferTable("TDSAmt") & "")
                                                drTransferTable("PayAcNo") = objDeposit.Acno
                                                drTransferTable("PayDepNo") = objDeposit.DepositNumber
                                                drTransferTable("TDSPaidDate") = WorkingDate
                                                If Val(drTransferTable("TDSAmt") & "") > 0 Then

                                                    ' The paying deposit is reloaded, and its cumulative
                                                    ' tax and TDS received are raised by the recovered
                                                    ' amount before it is saved with the
                                                    ' interest-calculation flag set.
                                                    If objDeposit.GetRecord(objDeposit.Acno, objDeposit.DepositNumber) Then
                                                        objDeposit.CummulativeTax = objDeposit.CummulativeTax + Val(drTransferTable("TDSAmt") & "")
                                                        objDeposit.TDSReceived = objDeposit.TDSReceived + Val(drTransferTable("TDSAmt") & "")

                                                        objDeposit.mIsForIntCalc = True
                                                        objDeposit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                                                    End If

                                                    ' A TDS master record is written for the closed
                                                    ' deposit's interest and the tax recovered for it.
                                                    AddRecToTDSMaster(Val(drTransferTable("IntAmt") & ""), Val(drTransferTable("TDSAmt") & ""), sngTDSRate)
                                                End If
                                            End If
                                        Next
                                        objinterestProjection = New dInterestProjection
                                        ' The whole table is saved, including rows that were not
                                        ' recovered in this pass.
                                        objinterestProjection.InsertUpdateRecord(dtTransferTable)
                                        objinterestProjection = Nothing
                                    End If
                                End If

                                ' One message per deposit reaches any listener, including when the
                                ' amount is 0.
                                RaiseEvent InfoMsg(" A/c " & pAcNo & "-" & CInt(intDepositNo) & " Application = " & decTotIntApp)
                                ' Branch totals accumulate across deposits and across calls.
                                ' Interest held is added to both the due and the opening totals
                                ' after the master update.
                                vCurBrPaidInt = vCurBrPaidInt + decTotIntApp
                                vCurDepProduct = vCurDepProduct + Math.Round(objDeposit.DepositAmount, 2)
                                vCurIntDue = vCurIntDue + Math.Round(objDeposit.InterestAmount, 2)
                                vCurIntProv = vCurIntProv + Math.Round(decTotIntApp, 2)
                                vCurIntOpen = vCurIntOpen + Math.Round(objDeposit.InterestAmount, 2)

                                ' A row is written only when this deposit's own interest is
                                ' nonzero.
                                If Math.Round(decTotIntApp, 2) <> 0 And IsForTDSProjection = False And mvarFromDatacenter = True Then
                                    objinterestProjection = New dInterestProjection
                                    ' A floating FD records the looked-up rate. Every other FD
                                    ' records 0.
                                    If objAcType.IsFloatingFD <> False Then
                                        objinterestProjection.InsertRecord(pAcNo, objDeposit.DepositNumber,
                                                                       objDeposit.BranchCode, objDeposit.ProvisionDate,
                                                                       IntDate, decTotIntApp, decTDSAmount, objDeposit.InterestAmount, dRateF)

                                    Else
                                        objinterestProjection.InsertRecord(pAcNo, objDeposit.DepositNumber,
                                                                       objDeposit.BranchCode, objDeposit.ProvisionDate,
                                                                       IntDate, decTotIntApp, decTDSAmount, objDeposit.InterestAmount, 0)
                                    End If

                                    objinterestProjection = Nothing
                                End If
                            End If

                        End With


                    End If

                End If

NextDeposit:
                ' Reasons are logged only when PartyEffect is set. Reasons 5 to 9 are set before
                ' dDateQ is assigned, so they are logged with dDateQ and rDate_1 still at their
                ' reset defaults.
                If PartyEffect = True Then
                    If intNotApplyReason <> 0 Then
                        'write the reasons while no interest is applied in FD.
                        GenerateDataForInterestNotApply(pAcNo, intDepositNo, dDateQ, objDeposit.DepositAmount, objDeposit.InterestRate, intNotApplyReason, rDate_1, dDateQ, decTotIntApp)
                    End If

                End If

            Next intDeposit

            ' The projection object is released once, after all deposits have been handled.
            objTDSProjection = Nothing
            ' Every successful call returns Nothing. Callers get results only through the
            ' postings, tables, events and totals.
            Return Nothing
        Catch ex As Exception
            ' Every exception is wrapped by LANVOVEXError with the routine and module names before it
            ' is thrown.
            Throw LANVOVEXError(ex, "ApplyIntForAc", g_modName)
        End Try

    End Function

#End Region

End Class
