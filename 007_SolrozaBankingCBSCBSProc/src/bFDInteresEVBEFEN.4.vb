' Applies fixed-deposit interest to the deposits of one account for the run date IntDate,
' filtering them by deposit range, interest frequency and provision dates before working out the
' interest for the period since the last provision. For each eligible deposit it picks a
' calculation by scheme nature (daily, recurring or term), then works out TDS against the
' account's cumulative applied interest. Depending on mode it writes projection records, or (when
' PartyEffect is set) posts the interest and TDS entries and updates the deposit master.
' Class-level running totals, the scheme-change reset of scroll and batch numbers, and the
' report-line counter carry across calls, so the per-account calls of one run share that state.
' Processed deposits raise events, and once the running provision total is nonzero they also
' produce a two-line report entry through PrintData.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports iCBSData.DataConn
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bFDInteresEVBEFEN
    Inherits BusinessCommon
    ''' <summary>
    ''' Runs over the deposit rows that GetList returns for pAcNo, reusing the shared objDeposit for
    ''' each one. A deposit that fails any check simply moves on to the next row, while a missing
    ''' scheme nature ends the loop for all remaining deposits. Returns Nothing; its effects are the
    ''' postings, database records, events and running totals.
    ''' </summary>
    Private Function ApplyIntForAc(ByVal pAcNo As Double)
        Dim dblOldAcNo As Double
        Dim strAct_Name As String
        Dim sngTDSRate As Single
        Dim curTDSToDeduct As Decimal
        Dim blnIsTDSEffected As Boolean
        Dim curDepAmt As Decimal
        Dim vMaturityAmt As Decimal
        Dim objAccounts As bAccounts
        Dim objTDSProjection As bTDSProjection
        Dim objInterestProjection As bInterestProjection
        Dim dtList As DataTable
        Dim intRow As Integer
        Dim intDepNo As Short
        Try
            objAccounts = New bAccounts
            objDeposit = New bDepositMaster
            dtList = objDeposit.GetList(pAcNo, False, False, False)
            objTDSProjection = New bTDSProjection
            objInterestProjection = New bInterestProjection
            For intRow = 0 To dtList.Rows.Count - 1
                ' Column 7 of the list holds the deposit number, which is used both for the range
                ' check and for the record fetch.
                intDepNo = dtList.Rows(intRow)(7)
                With objDeposit
                    ' vnTotDistAmt is zeroed per deposit so that no value left from a previous
                    ' deposit reaches UpdateDepositMst for indicator 2 deposits.
                    vnTotDistAmt = 0
                    ' With the account range off, every listed deposit is considered; otherwise
                    ' only deposit numbers from mvarFromDeposit to mvarToDeposit inclusive, e.g. a
                    ' range of 2 to 4 skips deposits 1 and 5.
                    If Not mvarIsAcRangeActive OrElse (intDepNo >= CShort(mvarFromDeposit) And intDepNo <= CShort(mvarToDeposit)) Then
                        objDeposit.DoNotFillOtherProperties = True
                        ' A failed fetch skips the deposit silently, with no PrintData line.
                        If objDeposit.GetRecordForIntCalc(pAcNo, intDepNo, Nothing, Nothing, 0, 0) = True Then
                            ' A deposit without a valid provision date or provision due date
                            ' cannot define an interest period, so it is reported through
                            ' PrintData and skipped.
                            If (IsDBNull(.ProvisionDate) Or Not IsDate(.ProvisionDate)) Then
                                RaiseEvent PrintData(.Acno & " No Provision Date ")
                                Continue For
                            ElseIf (IsDBNull(.ProvisionDueDate) Or Not IsDate(.ProvisionDueDate)) Then
                                RaiseEvent PrintData(.Acno & " No Provision Due Date ")
                                Continue For
                            End If
                            strAct_Name = objDeposit.AcName
                            ' When the last provision date, the due date and the maturity date all
                            ' coincide, the deposit is skipped without a message.
                            If CDate(.ProvisionDate) = CDate(.ProvisionDueDate) AndAlso CDate(.MaturityDate) = CDate(.ProvisionDueDate) Then
                                Continue For
                            End If
                            ' Day-begin runs take every frequency; otherwise an mvarFDIntFreq of 9
                            ' accepts all frequencies, and any other value accepts only deposits
                            ' whose InterestFrequency equals it.
                            If vblnIsCalledFromDayBegin = True OrElse mvarFDIntFreq = 9 OrElse mvarFDIntFreq = objDeposit.InterestFrequency Then
                                ' Deposits opened after the run date are skipped; otherwise the
                                ' principal is the deposit amount less any part withdrawal, with a
                                ' null withdrawal counting as 0.
                                If CDate(.DepositDate) > IntDate Then
                                    Continue For
                                Else
                                    curDepAmt = CDec(.DepositAmount - IIf(IsDBNull(.PartWithdrawal), 0, .PartWithdrawal))
                                End If
                                ' A change of scheme, or the first deposit while mOldDepType is
                                ' still 0, resets the daily scroll id and TD batch number, so the
                                ' next postings do not reuse the previous scheme's values.
                                If mOldDepType = 0 Or Not (mOldDepType = objDeposit.Scheme) Then
                                    mOldDepType = objDeposit.Scheme
                                    vlngDailyScrollId = 0
                                    vlngTDBatchNumber = 0
                                End If
                                With objDeposit
                                    ' For interest indicator 1 (printed as Cumm below), interest
                                    ' already accumulated is added to the principal, e.g. a 10,000
                                    ' deposit with 500 withdrawn and 300 accumulated gives 9,800.
                                    If .InterestIndicator = 1 Then
                                        curDepAmt = CDec(.DepositAmount - IIf(IsDBNull(.PartWithdrawal), 0, .PartWithdrawal))
                                        curDepAmt = curDepAmt + .AccumulateInterest
                                    ElseIf .InterestIndicator = 2 Then
                                    End If
                                    ' Only monthly frequency with reference 1 sets this; it is
                                    ' used later solely as a true/false argument to GetInterest.
                                    Dim lngRemainingDays As Short
                                    lngRemainingDays = 0
                                    If .InterestFrequency = 1 And .InterestReference = 1 Then
                                        lngRemainingDays = 1
                                    End If
                                    ' The period start is the last provision date, falling back to
                                    ' the deposit date when the provision date is null and so
                                    ' mapped to Date.MinValue.
                                    Dim provdate As Date
                                    provdate = CDate(IIf(IsDBNull(.ProvisionDate), Date.MinValue, .ProvisionDate))
                                    If Not IsDBNull(.ProvisionDate) Or Not IsDate(.ProvisionDate) Then
                                    Else
                                        provdate = .ProvisionDate
                                    End If
                                    If IsNothing(provdate) Then
                                        provdate = .DepositDate
                                    ElseIf Not IsDate(provdate) Then
                                        provdate = .DepositDate
                                    ElseIf provdate = Date.MinValue Then
                                        provdate = .DepositDate
                                    End If
                                    ' A provision date other than the deposit date is treated as
                                    ' already covered, so the period starts the next day, e.g. a
                                    ' provision to 31 Mar gives a start of 1 Apr; with no
                                    ' provision yet the start stays on the deposit date.
                                    If IsDBNull(.ProvisionDate) Or provdate = CDate(.DepositDate) Then
                                    Else
                                        provdate = DateAdd(DateInterval.Day, 1, provdate)
                                    End If
                                    ' The period end is the provision due date, capped at the run
                                    ' date IntDate, e.g. a due date of 30 Jun with IntDate 15 Jun
                                    ' ends the period on 15 Jun.
                                    Dim dtProvisionDueDate As Date
                                    dtProvisionDueDate = IntDate
                                    If IsDBNull(.ProvisionDueDate) Or Not IsDate(.ProvisionDueDate) Then
                                        dtProvisionDueDate = IntDate
                                    ElseIf IsDBNull(.ProvisionDueDate) Or CDate(.ProvisionDueDate) > IntDate Then
                                        dtProvisionDueDate = IntDate
                                    Else
                                        dtProvisionDueDate = .ProvisionDueDate
                                    End If
                                    Dim intNoDaysInAc As Short
                                    intNoDaysInAc = DateDiff(DateInterval.Day, provdate, IntDate)
                                    ' Interest is worked out only when CheckDateForCalculation
                                    ' accepts the start, end and run dates; otherwise the deposit
                                    ' produces no events, totals or report lines.
                                    If CheckDateForCalculation(provdate, dtProvisionDueDate, IntDate) Then
                                        Dim pvYrs As Short
                                        Dim pvMnths As Short
                                        Dim pvDays As Short
                                        Dim pvTempDt As Date
                                        Dim pvMonthsDays As Short
                                        ' The period is split into whole months plus leftover days
                                        ' for Maturity. Months are counted only for deposits with
                                        ' a nonzero PeriodMonth, and day-based deposits get days
                                        ' alone.
                                        pvMnths = 0 : pvDays = 0
                                        pvTempDt = provdate
                                        If .PeriodMonth Then
                                            pvMnths = DateDiff(DateInterval.Month, provdate, dtProvisionDueDate)
                                        End If
                                        If pvMnths Then
                                            pvTempDt = DateAdd(DateInterval.Month, pvMnths, provdate)
                                        End If
                                        ' pvMonthsDays is the length of the end month, used to
                                        ' roll a full month of leftover days into one more month.
                                        pvMonthsDays = LDay(Month(dtProvisionDueDate))
                                        If Month(dtProvisionDueDate) = 2 And Year(dtProvisionDueDate) Mod 4 = 0 Then pvMonthsDays = 29 'valid for 1996 - 2040 only.
                                        If pvTempDt <> provdate And pvTempDt = dtProvisionDueDate Then
                                            pvDays = 0 ' No days more than application date.
                                        Else
                                            ' Leftover days are counted inclusively from the
                                            ' month-advanced date, e.g. pvTempDt 1 Mar and end 30
                                            ' Mar give 30 days; with pvMonthsDays of 30 that
                                            ' becomes one more month and 0 days.
                                            pvDays = DateDiff(DateInterval.Day, pvTempDt, dtProvisionDueDate) + 1
                                            If (pvDays Mod pvMonthsDays) = 0 Then
                                                pvMnths = pvMnths + 1
                                                pvDays = pvDays - pvMonthsDays
                                            End If
                                            ' For schemes whose CummulativeNoncummulative is not
                                            ' 1, any leftover days make the whole period count as
                                            ' inclusive days with no months, e.g. 1 Jan to 15 Feb
                                            ' becomes 46 days.
                                            If objAcType.CummulativeNoncummulative <> 1 Then
                                                If pvDays Then
                                                    pvDays = DateDiff(DateInterval.Day, provdate, dtProvisionDueDate) + 1
                                                    pvMnths = 0
                                                End If
                                            End If
                                        End If
                                        ' Exit For here ends processing of this deposit and all
                                        ' later deposits of the account.
                                        If IsDBNull(objAcType.SchemeNature) Or IsNothing(objAcType.SchemeNature) Then Exit For
                                        ' pvYrs is given a value here only for F and R.
                                        If objAcType.SchemeNature = "F" Or objAcType.SchemeNature = "R" Then pvYrs = 0
                                        Dim IntTemp As Decimal
                                        ' IntTemp starts as the interest already applied on the
                                        ' account. Once this deposit's interest is added, it is
                                        ' the cumulative figure the TDS checks compare with their
                                        ' threshold.
                                        IntTemp = GetTotalIntAppliedInAcNo(pAcNo)
                                        Dim appintc As Decimal = 0
                                        Dim isMature As Boolean = False
                                        ' Scheme nature D uses the daily calculation and R the
                                        ' recurring one, both working from the period dates alone;
                                        ' any other nature goes through Maturity with the
                                        ' month/day split.
                                        If objAcType.SchemeNature = "D" Or objAcType.SchemeNature = "R" Then
                                            If objAcType.SchemeNature = "R" Then
                                                appintc = (CalcRDDepInt(mvarBlnIsForPreMatPay, provdate, dtProvisionDueDate))
                                            Else
                                                appintc = (CalcDailyDepInt(mvarBlnIsForPreMatPay, provdate, dtProvisionDueDate))
                                            End If
                                        Else
                                            ' Floating-rate deposits look up the rate in force on
                                            ' IntDate for the deposit's pattern, date, amount and
                                            ' period, instead of using the fixed InterestRate.
                                            If IsFloatingFD = 1 Then
                                                Dim sIntRate As Single
                                                sIntRate = GetFloatRateForDatenPatNo(objDeposit.InterestPattern, objDeposit.DepositDate, objDeposit.DepositAmount, objDeposit.PeriodDays, objDeposit.PeriodMonth, IntDate)
                                                appintc = Maturity(curDepAmt, pvMnths, pvDays, provdate, dtProvisionDueDate, sIntRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, isMature)
                                            Else
                                                ' For a period starting at the deposit date, the end
                                                ' passed to Maturity is one day past the period end.
                                                ' The exception is indicator 2 with reference 0,
                                                ' which instead recounts the period as inclusive
                                                ' days with no months.
                                                If provdate = objDeposit.DepositDate Then
                                                    If objDeposit.InterestIndicator = 2 And objDeposit.InterestReference = 0 Then
                                                        pvDays = DateDiff(DateInterval.Day, provdate, dtProvisionDueDate) + 1
                                                        pvMnths = 0
                                                        appintc = CDec(Maturity(curDepAmt, pvMnths, pvDays, provdate, dtProvisionDueDate, objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, isMature))
                                                    Else
                                                        appintc = CDec(Maturity(curDepAmt, pvMnths, pvDays, provdate, DateAdd(DateInterval.Day, 1, dtProvisionDueDate), objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, isMature))
                                                    End If
                                                Else
                                                    ' Later periods pass the period end unchanged, and
                                                    ' indicator 2 with reference 0 again uses a pure
                                                    ' inclusive day count.
                                                    If objDeposit.InterestIndicator = 2 And objDeposit.InterestReference = 0 Then
                                                        pvDays = DateDiff(DateInterval.Day, provdate, dtProvisionDueDate) + 1
                                                        pvMnths = 0
                                                    End If
                                                    appintc = CDec(Maturity(curDepAmt, pvMnths, pvDays, provdate, dtProvisionDueDate, objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, isMature))
                                                End If
                                            End If
                                            ' When Maturity sets isMature, the application is
                                            ' whatever remains to reach the maturity amount, e.g.
                                            ' maturity 11,000, deposit 10,000 and interest already
                                            ' 900 give 100.
                                            If isMature = True Then
                                                appintc = .MaturityAmount - .DepositAmount - .InterestAmount
                                            End If
                                        End If
                                        IntTemp = CDec(IntTemp + appintc)
                                        ' Both values are cleared here because locals declared
                                        ' inside the loop keep their values across iterations, so
                                        ' a deposit that attracts no tax must not carry the
                                        ' previous deposit's figures.
                                        curTDSToDeduct = 0
                                        Dim TDSInterest As Decimal
                                        TDSInterest = 0
                                        ' With a direct TDS rate in projection mode the projection
                                        ' check decides, otherwise the regular check; each
                                        ' supplies sngTDSRate and TDSInterest for use below. Tax
                                        ' is computed on this deposit's application only, rounded
                                        ' by RoundOff and added to the branch tax total, e.g.
                                        ' 1,000 interest at 10% gives 100.
                                        If mVarIsTDSRateDirect = True And IsForTDSProjection = True Then
                                            If IsTDSProjectionApplicable(pAcNo, IntTemp, sngTDSRate, objDeposit.DepositNumber, False, TDSInterest) Then
                                                curTDSToDeduct = Convert.ToSingle(appintc) * sngTDSRate / 100
                                                curTDSToDeduct = RoundOff(curTDSToDeduct, 1)
                                                vCurBrTaxPaid = vCurBrTaxPaid + curTDSToDeduct
                                                blnIsTDSEffected = True
                                            Else
                                                curTDSToDeduct = 0
                                                blnIsTDSEffected = False
                                            End If
                                        Else
                                            If IsTDSApplicable(pAcNo, IntTemp, sngTDSRate, objDeposit.DepositNumber, False, TDSInterest) Then
                                                curTDSToDeduct = Convert.ToSingle(appintc) * sngTDSRate / 100
                                                curTDSToDeduct = RoundOff(curTDSToDeduct, 1)
                                                vCurBrTaxPaid = vCurBrTaxPaid + curTDSToDeduct
                                                blnIsTDSEffected = True
                                            Else
                                                curTDSToDeduct = 0
                                                blnIsTDSEffected = False
                                            End If
                                        End If
                                        ' In projection mode a TDS projection row is inserted when
                                        ' tax was deducted, or when cumulative interest has
                                        ' reached the TDSInterest threshold. If YearlyTax is 0,
                                        ' the tax is recomputed unrounded on the cumulative
                                        ' IntTemp, and that cumulative figure is stored as the
                                        ' interest.
                                        If blnIsTDSEffected = True And curTDSToDeduct <> 0 And IsForTDSProjection = True Then
                                            If .YearlyTax <> 0 Then
                                                objTDSProjection.InterestAmount = appintc
                                            Else
                                                curTDSToDeduct = Convert.ToSingle(IntTemp) * sngTDSRate / 100
                                                objTDSProjection.InterestAmount = IntTemp
                                            End If
                                            ' The projection row covers the period from the stored
                                            ' provision date, not the day-after start used above,
                                            ' to IntDate.
                                            With objTDSProjection
                                                .Acno = pAcNo
                                                .DepositNumber = objDeposit.DepositNumber
                                                .BranchCode = objDeposit.BranchCode
                                                .FromDate = objDeposit.ProvisionDate
                                                .ToDate = IntDate
                                                .TDSAmount = curTDSToDeduct
                                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                                            End With
                                        ElseIf IsForTDSProjection = True And IntTemp >= TDSInterest Then
                                            If .YearlyTax <> 0 Then
                                                objTDSProjection.InterestAmount = appintc
                                            Else
                                                curTDSToDeduct = Convert.ToSingle(IntTemp) * sngTDSRate / 100
                                                objTDSProjection.InterestAmount = IntTemp
                                            End If
                                            With objTDSProjection
                                                .Acno = pAcNo
                                                .DepositNumber = objDeposit.DepositNumber
                                                .BranchCode = objDeposit.BranchCode
                                                .FromDate = objDeposit.ProvisionDate
                                                .ToDate = IntDate
                                                .TDSAmount = curTDSToDeduct
                                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                                            End With
                                        End If
                                        Dim lngActNum As Double
                                        ' Postings and deposit-master updates happen only with
                                        ' PartyEffect; without it, only the events, totals,
                                        ' projection rows and report lines below are produced.
                                        If PartyEffect Then
                                            lngActNum = .Acno()
                                            Dim curDepoIntAmt As Decimal = 0
                                            Dim dtCurDate As Date
                                            Dim intDaysBetDates As Short
                                            Dim intMonthsDiff As Short
                                            ' For a taxed deposit, the remaining term from
                                            ' WorkingDate to maturity is split into 30-day months
                                            ' and days, e.g. 75 days gives 2 months and 15 days.
                                            ' For day-based deposits the days are restored to the
                                            ' full 75, while the months stay at 2.
                                            If curTDSToDeduct > 0 Then
                                                dtCurDate = WorkingDate
                                                intDaysBetDates = DateDiff(DateInterval.Day, dtCurDate, .MaturityDate)
                                                intMonthsDiff = Int(intDaysBetDates / 30)
                                                intDaysBetDates = intDaysBetDates - (intMonthsDiff * 30)
                                                If .PeriodMonth = 0 And .PeriodDays > 0 Then
                                                    intDaysBetDates = intDaysBetDates + (intMonthsDiff * 30)
                                                End If
                                                ' GetInterest values the TDS amount over that
                                                ' remaining term, with type 1 for R schemes and 2
                                                ' for others, and the result is handed to
                                                ' UpdateDepositMst.
                                                curDepoIntAmt = .GetInterest(IIf(UCase(objAcType.SchemeNature) = "R", 1, 2), .Scheme, curTDSToDeduct, intMonthsDiff, intDaysBetDates, dtCurDate, .MaturityDate, .InterestRate, .InterestIndicator, .InterestFrequency, lngRemainingDays <> 0, .InstallmentAmount, False, True, "", False, 0, 0)
                                            End If
                                            ' Indicator 2 deposits post the application to the
                                            ' party, through ECS with the deposit's ECS reference
                                            ' when IntThroughECS is set, and pass vnTotDistAmt to
                                            ' UpdateDepositMst. Other deposits post without ECS
                                            ' and pass the application itself. In both cases the
                                            ' deposit row is then saved.
                                            If objDeposit.InterestIndicator = 2 Then
                                                If objDeposit.IntThroughECS Then
                                                    PostForCummPartyApply(lngActNum, appintc, .BranchCode, 0, True, False, 0, curTDSToDeduct, True, objDeposit.ECSRefAuto)
                                                Else
                                                    PostForCummPartyApply(lngActNum, appintc, .BranchCode, 0, True, False, 0, curTDSToDeduct, False, 0)
                                                End If
                                                UpdateDepositMst(dtProvisionDueDate, appintc, 1, blnIsTDSEffected, curTDSToDeduct, curDepoIntAmt, vnTotDistAmt)
                                                .InsertUpdateRecord(DataUpdateEnum.Update)
                                            Else
                                                PostForCummPartyApply(lngActNum, appintc, .BranchCode, 0, False, False, 0, curTDSToDeduct, False, 0)
                                                UpdateDepositMst(dtProvisionDueDate, appintc, 1, blnIsTDSEffected, curTDSToDeduct, curDepoIntAmt, appintc)
                                                .InsertUpdateRecord(DataUpdateEnum.Update)
                                            End If
                                            ' vMaturityAmt is recalculated only when Maturity did
                                            ' not report the deposit as mature.
                                            If isMature = True Then
                                            Else
                                                vMaturityAmt = CDec(Maturity(curDepAmt, pvMnths, pvDays, provdate, dtProvisionDueDate, objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, isMature))
                                            End If
                                            ' TDS is debited from TDSFromAcNo when that is set,
                                            ' its record loads and it is a valid account;
                                            ' otherwise it comes from the deposit account. If the
                                            ' record fails to load, lngActNum keeps the deposit
                                            ' account set above.
                                            If curTDSToDeduct > 0 Then
                                                If Not IsDBNull(objDeposit.TDSFromAcNo) And Not (objDeposit.TDSFromAcNo = 0) Then
                                                    If objAccounts.GetRecord(objDeposit.TDSFromAcNo, Nothing, 0, 0, True, True) Then
                                                        If objAccounts.IsValidAccount() Then
                                                            lngActNum = objDeposit.TDSFromAcNo
                                                        Else
                                                            lngActNum = objDeposit.Acno
                                                        End If
                                                    End If
                                                Else
                                                    lngActNum = objDeposit.Acno
                                                End If
                                                ' The branch is the debited account's when
                                                ' objAccounts has a nonzero BranchCode, otherwise
                                                ' the deposit's. The tax is posted to the party
                                                ' side, posted to the paid side with the TDS rate,
                                                ' and recorded in the TDS master.
                                                PostForCummPartyApply(lngActNum, curTDSToDeduct, CInt(IIf(objAccounts.BranchCode = 0, objDeposit.BranchCode, objAccounts.BranchCode)), 1, False, False, 0, 0, False, 0)
                                                PostForCummPaidApply(lngActNum, curTDSToDeduct, CInt(IIf(objAccounts.BranchCode = 0, objDeposit.BranchCode, objAccounts.BranchCode)), 3, 3, sngTDSRate, False)
                                                AddRecToTDSMaster(appintc, curTDSToDeduct, sngTDSRate)
                                            End If
                                        End If
                                        ' These events and branch totals run for each deposit that
                                        ' gets past the scheme-nature check, whether or not
                                        ' PartyEffect posted anything. Totals add amounts rounded
                                        ' to 2 decimals, and due and opening interest both add the
                                        ' deposit's InterestAmount.
                                        RaiseEvent InfoMsg(" A/c " & pAcNo & " Application = " & appintc)
                                        RaiseEvent ApplProvAcAmount(pAcNo, 1, objDeposit.DepositNumber, appintc)
                                        vCurBrPaidInt = vCurBrPaidInt + appintc
                                        vCurDepProduct = vCurDepProduct + Math.Round(objDeposit.DepositAmount, 2)
                                        vCurIntDue = vCurIntDue + Math.Round(objDeposit.InterestAmount, 2)
                                        vCurIntProv = vCurIntProv + Math.Round(appintc, 2)
                                        vCurIntOpen = vCurIntOpen + Math.Round(objDeposit.InterestAmount, 2)
                                        ' The projection record is written only when this
                                        ' deposit's own application is nonzero.
                                        If Math.Round(appintc, 2) <> 0 And IsForTDSProjection = False And mvarFromDatacenter = True Then
                                            With objInterestProjection
                                                .Acno = pAcNo
                                                .DepositNumber = objDeposit.DepositNumber
                                                .BranchCode = objDeposit.BranchCode
                                                .FromDate = objDeposit.ProvisionDate
                                                .ToDate = IntDate
                                                .InterestAmount = appintc
                                                .TDSAmount = curTDSToDeduct
                                                .DueInterest = objDeposit.InterestAmount
                                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                                            End With
                                        End If
                                        ' vCurIntProv is a running total across deposits and
                                        ' calls, so once any application is nonzero, every later
                                        ' deposit that reaches this point is printed too.
                                        If vCurIntProv <> 0 Then
                                            With objDeposit
                                                Dim sStr As String = ""
                                                Dim strTemp As String
                                                ' The counter is right-aligned in six characters.
                                                ' The account name follows, shown only when the
                                                ' account differs from the last printed one, so
                                                ' continuation lines stay blank in that column.
                                                mvarRecordCntr = mvarRecordCntr + 1
                                                mvarRecordCntr = VB6.Format(mvarRecordCntr, "###")
                                                sStr = Space(6 - Len(CStr(mvarRecordCntr))) & mvarRecordCntr & Space(1)
                                                If dblOldAcNo = .Acno Then
                                                    strTemp = Space(27)
                                                Else
                                                    strTemp = Left(strAct_Name, 27)
                                                End If
                                                sStr = sStr & strTemp & Space(27 - Len(strTemp)) & Space(1)
                                                strTemp = Left(.ReceiptNumber, 10)
                                                sStr = sStr & Left(strTemp, 10) & Space(10 - Len(strTemp)) & Space(1)
                                                ' Next come the frequency, Cumm for indicator 1 or
                                                ' NonC otherwise, and the deposit date.
                                                sStr = sStr & .InterestFrequency & Space(1)
                                                sStr = sStr & IIf(.InterestIndicator = 1, "Cumm", "NonC") & Space(1)
                                                sStr = sStr & .DepositDate
                                                ' Principal, due interest, this application, due
                                                ' interest again and the maturity amount are
                                                ' right-aligned in fixed-width columns. The rounding
                                                ' of the application here affects only the printout,
                                                ' because the totals were already added.
                                                sStr = sStr & Space(15 - Len(VB6.Format(curDepAmt, "############.00"))) & VB6.Format(curDepAmt, "############.00") & Space(1)
                                                sStr = sStr & Space(15 - Len(VB6.Format(.InterestAmount, "############.00"))) & VB6.Format(.InterestAmount, "############.00") & Space(1)
                                                appintc = Math.Round(appintc, 2)
                                                sStr = sStr & Space(15 - Len(VB6.Format(appintc, "############.00"))) & VB6.Format(appintc, "############.00") & Space(1)
                                                sStr = sStr & Space(15 - Len(VB6.Format(.InterestAmount, "############.00"))) & VB6.Format(.InterestAmount, "############.00") & Space(1)
                                                sStr = sStr & Space(13 - Len(VB6.Format(.MaturityAmount, "##########.00"))) & VB6.Format(.MaturityAmount, "############.00") & Space(1)
                                                RaiseEvent PrintData(sStr)
                                                ' The second line starts with just the deposit
                                                ' number when the account is the same as before,
                                                ' otherwise with account/deposit, right-aligned in
                                                ' 20 characters.
                                                If dblOldAcNo = pAcNo Then
                                                    sStr = .DepositNumber
                                                    sStr = Space(20 - Len(sStr)) & sStr
                                                Else
                                                    sStr = .Acno & "/" & .DepositNumber
                                                    sStr = Space(20 - Len(sStr)) & sStr
                                                End If
                                                ' Frequencies 1 to 4 print a day basis of 30, 90,
                                                ' 180 or 365; other frequencies leave this column
                                                ' out, which shifts the rest of the line.
                                                If objDeposit.InterestFrequency = 1 Then
                                                    sStr = sStr & Space(22 - Len("30")) & "30" & Space(1)
                                                ElseIf objDeposit.InterestFrequency = 2 Then
                                                    sStr = sStr & Space(22 - Len("90")) & "90" & Space(1)
                                                ElseIf objDeposit.InterestFrequency = 3 Then
                                                    sStr = sStr & Space(22 - Len("180")) & "180" & Space(1)
                                                ElseIf objDeposit.InterestFrequency = 4 Then
                                                    sStr = sStr & Space(22 - Len("365")) & "365" & Space(1)
                                                End If
                                                ' The line continues with the period start, its
                                                ' inclusive day count (1 Apr to 30 Jun gives 91),
                                                ' the rate, the TDS and the maturity date.
                                                sStr = sStr & Space(16 - Len(CStr(provdate))) & provdate & Space(1)
                                                Dim diffDays As Long
                                                diffDays = DateDiff(DateInterval.Day, provdate, dtProvisionDueDate) + 1
                                                sStr = sStr & Space(5 - Len(CStr(diffDays))) & diffDays & Space(1)
                                                sStr = sStr & Space(IIf(6 - Len(CStr(.InterestRate)) < 0, 0, 6 - Len(CStr(.InterestRate)))) & .InterestRate & "% "
                                                strTemp = VB6.Format(curTDSToDeduct, "#########0.00")
                                                sStr = sStr & Space(49 - Len(strTemp)) & strTemp & Space(1)
                                                sStr = sStr & Space(13 - Len(CStr(.MaturityDate))) & .MaturityDate & Space(1)
                                                ' Recording the account here is what blanks the name
                                                ' and shortens the deposit label for the next
                                                ' deposit of the same account.
                                                dblOldAcNo = pAcNo
                                                RaiseEvent PrintData(sStr)
                                            End With
                                        End If
                                    End If
                                End With
                            End If
                        End If
                    End If
                End With
            Next
            ' Releases the projection object and returns Nothing.
            objTDSProjection = Nothing
            ApplyIntForAc = Nothing
            Exit Function
        Catch ex As Exception
            ' Any failure is rethrown through LANVOVEXError tagged with this method name, so no
            ' partial result is returned.
            Throw LANVOVEXError(ex, "ApplyIntForAc", g_modName)
        End Try
    End Function

End Class
