' Works out the interest provision for each deposit under one account, from the day after the last
' provision (or the deposit date) up to the interest date. The end date is capped at maturity.
' CalcProvForAc first loads the deposit list and the account, then for each deposit picks a start
' date and an end date, splits the span into whole months and leftover days, and gets the amount
' from the scheme's calculation routine. It adds the amount to running totals and raises events
' for it. On day-begin runs it also works out TDS, posts it, and recovers pending TDS of closed
' deposits. It then writes a projection row and two fixed-width report lines, and updates the
' deposit master. It relies on objDeposit, objAcType, IntDate and the run flags being set outside
' this method.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class bFDInterest_Old
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns Nothing in every case; its work is done through events, postings, the report lines
    ''' and record updates. pAcNo names the account whose deposits are processed.
    ''' </summary>
    Public Function CalcProvForAc(ByVal pAcNo As Double) As Object

        '*********************************************************************************
        'CALCULATION OF PROVISION CAN BE DONE IN DEP MST DUE TO COMMAVTIVE TRANS. SINGLE PROVISION
        'BUT FOR NON CUMULATIVE PARTY IT IS TO BE DONE THRU INT CALCULATION TILL PROV DT STORED IN
        'DEP MST WHICH IS AFTER EACH PERIOD
        '*********************************************************************************
        Dim IntProjection As dInterestProjection
        Dim intProjectionData As bInterestProjection
        Dim TodaysProv As Date, Prov As Date

        Dim IsTDSDeducted As Boolean
        Dim TotIntApplied As Double
        Dim TmpTDS As Double
        Dim TDSCutFromProv As Double
        Dim TDSApplAcno As Double
        Dim PrevAcNo As Double
        Dim TDSRate As Single
        Dim IsMature As Boolean
        Dim MatAmount As Double
        Dim NoOfDays As Long
        Dim TmpStr As String
        Dim TempDt As DataTable
        Dim dtClosedDeposits As DataTable
        Dim Acc As bAccounts
        Dim TmpLIntRefNum As Short
        Dim TmpInterestRef As Short
        Dim TmpInterestDue As Decimal
        Dim TmpApplyProvAmount As Decimal
        Dim TmpFDPeriod As Short, TmpFDPeriodDays As Short
        Dim TmpPeriodMonth As Short, TmpMonthDays As Short
        Dim dtAcDetails As DataTable
        Dim NameOnTexInfo As String
        Dim TempProvDate As Date, PrevMonthDate As Date
        Dim drClosedDeposits As DataRow
        Dim vlngIndex As Integer

        Try

            Acc = New bAccounts
            dtAcDetails = New DataTable


            Acc = New bAccounts
            If objAcType Is Nothing Then objAcType = New bAccountType
            objDeposit = New bDepositMaster
            intProjectionData = New bInterestProjection


            ' Each row of this list is one deposit of the account, and its eighth column holds the
            ' deposit number used to load that deposit below.
            TempDt = objDeposit.GetList(pAcNo, False, False, False)

            ' Loads the account so that its name, number and branch are at hand for the TDS
            ' posting and the report lines.
            Acc.GetRecord(pAcNo, Nothing, 0, 0.0F, True, True)

            '- As the calculation is done for each Deposit so it is required to loop through Deposit number for an a/c number
            For vlngIndex = 0 To TempDt.Rows.Count - 1
                TmpLIntRefNum = CShort(TempDt.Rows(vlngIndex).Item(7))
                ' These values are reset for each deposit so that nothing from the previous
                ' deposit carries over, above all the closed-deposit table that decides whether
                ' TDS of closed deposits is recovered.
                vnTotDistAmt = 0
                IsMature = False
                dtClosedDeposits = Nothing
                ' When a deposit range is active, only deposit numbers between mvarFromDeposit and
                ' mvarToDeposit inclusive are processed.
                If Not mvarIsAcRangeActive OrElse (TmpLIntRefNum >= mvarFromDeposit And TmpLIntRefNum <= mvarToDeposit) Then
                    If objDeposit.GetRecord(pAcNo, TmpLIntRefNum, 0, Nothing, 0, 0.0F) Then
                        ' Deposits with IsFwdChqIssued equal to 1 are left out. So are deposits
                        ' with no deposit date and deposits made after the interest date.
                        If objDeposit.IsFwdChqIssued <> 1 Then
                            If IsDateNull(objDeposit.DepositDate) Then
                                Continue For
                            End If
                            If objDeposit.DepositDate > IntDate Then Continue For

                            'SUBTRACT DEPOSIT AMOUNT AND PART WITH DRAWAL TO AVOID IN CASE OF INT APPLIED ON CREDIT BALANCE
                            TmpInterestDue = objDeposit.DepositAmount - IIf(IsDBNull(objDeposit.PartWithdrawal), 0, objDeposit.PartWithdrawal)
                            vlngDailyScrollId = 0
                            With objDeposit
                                TmpInterestRef = .InterestReference
                                ' The start date is the day after the last provision date. When
                                ' there is no provision date it is the deposit date, which can't
                                ' be null here because such deposits were skipped above. For
                                ' scheme nature "D" under bank nature 11, a deposit made after the
                                ' 10th starts on the 1st of the next month; for example, 15 Mar
                                ' becomes 1 Apr. The deposit is skipped when that date falls after
                                ' the interest date.
                                If Not IsDateNull(objDeposit.ProvisionDate) Then
                                    ' To apply provision on the next date from the Provision Applied upto date
                                    TodaysProv = DateAdd(DateInterval.Day, 1, CDate(objDeposit.ProvisionDate))
                                ElseIf Not IsDateNull(objDeposit.DepositDate) Then
                                    TodaysProv = CDate(objDeposit.DepositDate)
                                    If objAcType.SchemeNature = "D" And GetBankNature() = 11 Then
                                        If TodaysProv.Day > 10 Then
                                            TodaysProv = TodaysProv.AddMonths(1)
                                            TodaysProv = New Date(TodaysProv.Year, TodaysProv.Month, 1)
                                            If TodaysProv > IntDate Then Continue For
                                        End If
                                    End If
                                End If

                                '---A/c should be included in provision if it has
                                '---Provision on or before today's date and maturity date should be
                                '---Greate then or equal to valuedate
                                TempProvDate = IntDate
                                If IsDateNull(objDeposit.ProvisionDueDate) Then
                                    TempProvDate = IntDate
                                ElseIf CDate(objDeposit.ProvisionDueDate) >= IntDate Then
                                    TempProvDate = IntDate
                                Else
                                    TempProvDate = IntDate
                                End If
                                ' The end date is cut back to the maturity date when the deposit
                                ' matures earlier; for example, interest date 31 Mar and maturity
                                ' 20 Mar give 20 Mar.
                                If Not IsDBNull(objDeposit.MaturityDate) Then
                                    If CDate(objDeposit.MaturityDate) < TempProvDate Then
                                        TempProvDate = CDate(objDeposit.MaturityDate)
                                    End If
                                End If

                                ' On day-begin runs, a premature "D" deposit under daily payment
                                ' and bank nature 11 ends on the last day of the previous month;
                                ' for example, 20 Mar becomes 28 or 29 Feb. Every other deposit
                                ' goes ahead only if CheckDateForCalculation accepts the start,
                                ' end and interest dates.
                                If vblnIsCalledFromDayBegin Then
                                    If DailyDepPayment AndAlso objAcType.SchemeNature = "D" AndAlso objDeposit.IsPreMature AndAlso GetBankNature() = 11 Then
                                        PrevMonthDate = TempProvDate.AddMonths(-1)
                                        TempProvDate = New Date(PrevMonthDate.Year, PrevMonthDate.Month, Date.DaysInMonth(PrevMonthDate.Year, PrevMonthDate.Month))
                                    Else
                                        If Not (CheckDateForCalculation(TodaysProv, TempProvDate, IntDate)) Then Continue For
                                    End If
                                End If


                                ' Deposits of scheme nature "D" under lien, for bank nature 11,
                                ' get no provision here.
                                If objAcType.SchemeNature = "D" AndAlso objDeposit.Lien = 1 AndAlso GetBankNature() = 11 Then
                                    Continue For
                                End If

                                TmpFDPeriod = 0
                                TmpFDPeriodDays = 0

                                ' For monthly, indicator-2 deposits on day-begin runs with
                                ' IntOnPartyQtr set, an end date on the same day of the next month
                                ' restarts the span at the provision date itself. For example,
                                ' provision 15 Jan and end 15 Feb give a start of 15 Jan instead
                                ' of 16 Jan. The split below then counts one whole month, since
                                ' Prov lands on 15 Feb, the end date, and the days become 0.
                                If vblnIsCalledFromDayBegin And objDeposit.InterestFrequency = 1 And objDeposit.InterestIndicator = 2 And Not IsDateNull(objDeposit.ProvisionDate) And objAcType.IntOnPartyQtr = 1 Then
                                    If CDate(objDeposit.ProvisionDate).Day = TempProvDate.Day And (TempProvDate.Month - CDate(objDeposit.ProvisionDate).Month = 1 Or TempProvDate.Year <> CDate(objDeposit.ProvisionDate).Year) And DateDiff(DateInterval.Month, CDate(objDeposit.ProvisionDate), TempProvDate) <= 1 Then
                                        TodaysProv = CDate(objDeposit.ProvisionDate)
                                    End If
                                End If

                                Prov = TodaysProv
                                ' Whole months are counted with DateDiff, one fewer when the start
                                ' moved on by that many months would pass the end date, and Prov
                                ' is the start moved on by that many months.
                                If objDeposit.PeriodMonth <> 0 Then
                                    TmpFDPeriod = CShort(DateDiff(DateInterval.Month, TodaysProv, TempProvDate))
                                    If DateAdd(DateInterval.Month, TmpFDPeriod, TodaysProv) > TempProvDate Then TmpFDPeriod = TmpFDPeriod - 1
                                End If
                                If TmpFDPeriod <> 0 Then
                                    Prov = DateAdd(DateInterval.Month, TmpFDPeriod, TodaysProv)
                                End If
                                ' Days in the end date's month come from LDay and are forced to 29
                                ' for February in a year divisible by four. Worked case: start 1
                                ' Jan and end 31 Mar give 2 months and Prov of 1 Mar, so the days
                                ' are 30 + 1 = 31. When LDay gives 31 for March, 31 Mod 31 = 0,
                                ' and the split becomes 3 months and 0 days.
                                TmpMonthDays = LDay(Month(TempProvDate))
                                If Month(TempProvDate) = 2 And Year(TempProvDate) Mod 4 = 0 Then
                                    TmpMonthDays = 29
                                End If
                                ' When the months land exactly on the end date there are no
                                ' leftover days; for example, 10 Jan to 10 Mar is 2 months and 0
                                ' days. Otherwise the days are counted inclusive of both ends.
                                If Prov <> TodaysProv And Prov = TempProvDate Then
                                    TmpFDPeriodDays = 0
                                Else
                                    TmpFDPeriodDays = CShort(DateDiff(DateInterval.Day, Prov, TempProvDate) + 1)
                                    If TmpFDPeriodDays Mod TmpMonthDays = 0 Then
                                        TmpFDPeriod = TmpFDPeriod + 1
                                        TmpFDPeriodDays = TmpFDPeriodDays - TmpMonthDays
                                    End If
                                    ' For account types whose CummulativeNoncummulative is not 1,
                                    ' any leftover days make the whole span count as days alone,
                                    ' with zero months.
                                    If objAcType.CummulativeNoncummulative <> 1 AndAlso TmpFDPeriodDays <> 0 Then
                                        TmpFDPeriodDays = CShort(DateDiff(DateInterval.Day, TodaysProv, TempProvDate) + 1)
                                        TmpFDPeriod = 0
                                    End If
                                End If
                                ' A span with neither months nor days gives no provision, so the
                                ' deposit is skipped.
                                If TmpFDPeriodDays <= 0 And TmpFDPeriod <= 0 Then Continue For

                                ' Exit For ends the loop, so a missing scheme nature stops every
                                ' remaining deposit of the account, not just this one.
                                If IsDBNull(objAcType.SchemeNature) Or IsNothing(objAcType.SchemeNature) Then
                                    Exit For
                                End If
                                If objAcType.SchemeNature = "F" Or objAcType.SchemeNature = "R" Then
                                    TmpPeriodMonth = 0
                                End If

                                ' The end date is stored outside this method before the
                                ' calculation routines run, and TotIntApplied starts from the
                                ' interest already applied on the account so that the TDS test
                                ' sees the yearly total.
                                IntcalcEndDate = TempProvDate
                                TotIntApplied = GetTotalIntAppliedInAcNo(pAcNo)

                                'In case of cumulative deposit Interest Amount is included and TDS Amount is excluded when amount is withdrawn untill matureity
                                'and on Maturity both are taken
                                If objAcType.SchemeNature = "D" Or objAcType.SchemeNature = "R" Then
                                    If objAcType.SchemeNature = "R" Then
                                        TmpApplyProvAmount = CalcRDDepInt(mvarBlnIsForPreMatPay, TodaysProv, TempProvDate)
                                    Else
                                        TmpApplyProvAmount = CalcDailyDepInt(mvarBlnIsForPreMatPay, TodaysProv, TempProvDate)
                                    End If
                                ElseIf TodaysProv = CDate(objDeposit.DepositDate) Then
                                    If objDeposit.InterestIndicator = 2 AndAlso (TmpFDPeriod <> 0 And TmpFDPeriodDays <> 0) Then
                                        TmpFDPeriodDays = CShort(DateDiff(DateInterval.Day, TodaysProv, TempProvDate))
                                        TmpFDPeriod = 0
                                    End If
                                    TmpApplyProvAmount = Maturity(TmpInterestDue, TmpFDPeriod, TmpFDPeriodDays, TodaysProv, DateAdd(DateInterval.Day, 1, TempProvDate), objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, IsMature, False)
                                Else
                                    TmpApplyProvAmount = Maturity(TmpInterestDue, TmpFDPeriod, TmpFDPeriodDays, TodaysProv, TempProvDate, objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, IsMature, False)
                                End If
                                ' When IsMature is True after the calculation, the provision
                                ' becomes whatever is still unbooked. For example, maturity
                                ' 11,000, deposit 10,000 and interest already booked 800 give 200.
                                If IsMature Then
                                    TmpApplyProvAmount = .MaturityAmount - .DepositAmount - .InterestAmount
                                End If

                                ' The running totals take values rounded to two places; the
                                ' existing interest amount goes into both the due and the opening
                                ' totals.
                                vCurDepProduct = vCurDepProduct + Math.Round(objDeposit.DepositAmount, 2)
                                vCurIntDue = vCurIntDue + Math.Round(objDeposit.InterestAmount, 2)
                                vCurIntProv = vCurIntProv + Math.Round(TmpApplyProvAmount, 2)
                                vCurIntOpen = vCurIntOpen + Math.Round(objDeposit.InterestAmount, 2)
                                RaiseEvent InfoMsg(" A/c " & CStr(pAcNo) & " Provision = " & CStr(TmpApplyProvAmount))
                                RaiseEvent ApplProvAcAmount(pAcNo, 1, objDeposit.DepositNumber, TmpApplyProvAmount)
                                ' The branch provision total collects amounts only from runs that
                                ' are not day-begin.
                                If Not vblnIsCalledFromDayBegin Then
                                    vCurBrProvision = vCurBrProvision + TmpApplyProvAmount
                                End If

                                ' Day-begin runs apply the provision as interest. The amount is
                                ' rounded with RoundOff first and added to the yearly total before
                                ' the TDS test. TDS is charged on the provision alone when
                                ' YearlyTax is set, and on the provision plus FiscalAmount
                                ' otherwise; for example, 1,000 plus 4,000 at 10 percent gives 500
                                ' before rounding.
                                If vblnIsCalledFromDayBegin Then
                                    TmpApplyProvAmount = RoundOff(TmpApplyProvAmount, 1)
                                    TotIntApplied += TmpApplyProvAmount
                                    TmpTDS = 0
                                    If IsTDSApplicable(pAcNo, TotIntApplied, TDSRate, objDeposit.DepositNumber, False, 0, TmpApplyProvAmount) Then
                                        If .YearlyTax <> 0 Then
                                            TmpTDS = RoundOff(TmpApplyProvAmount * TDSRate / 100, 1)
                                        Else
                                            TmpTDS = RoundOff((TmpApplyProvAmount + .FiscalAmount) * TDSRate / 100, 1)
                                        End If
                                        vCurBrTaxPaid = vCurBrTaxPaid + TmpTDS
                                        IsTDSDeducted = True
                                    Else
                                        TmpTDS = 0
                                        IsTDSDeducted = False
                                    End If
                                    vCurBrPaidInt = vCurBrPaidInt + TmpApplyProvAmount
                                    TDSApplAcno = objDeposit.Acno
                                    TDSCutFromProv = 0
                                    ' At maturity, the interest posting also carries the net
                                    ' payable: booked interest less interest paid, cumulative tax
                                    ' and this TDS.
                                    If IsMature Then
                                        PostForCummPartyApply(TDSApplAcno, TmpApplyProvAmount, objDeposit.BranchCode, 0, True, IsMature, .InterestAmount - .InterestPaid - .CummulativeTax - TmpTDS, TmpTDS, False, 0, TDSCutFromProv, objDeposit.Lien <> 0)
                                    Else
                                        PostForCummPartyApply(TDSApplAcno, TmpApplyProvAmount, objDeposit.BranchCode, 0, True, False, 0, TmpTDS, False, 0, TDSCutFromProv, objDeposit.Lien <> 0)
                                    End If
                                    If Not IsMature Then
                                        MatAmount = Maturity(TmpInterestDue, TmpFDPeriod, TmpFDPeriodDays, TodaysProv, TempProvDate, objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, IsMature, False)
                                    End If
                                    ' TDS is charged to TDSFromAcNo when that account is nonzero,
                                    ' loads and is valid, and to the deposit's own account
                                    ' otherwise. When the load fails, the account set just above
                                    ' stays. Acc then holds whichever account was loaded last, and
                                    ' its branch code is used for the two TDS postings.
                                    If TmpTDS > 0 Then
                                        If Not IsDBNull(objDeposit.TDSFromAcNo) And objDeposit.TDSFromAcNo <> 0 Then
                                            If Acc.GetRecord(objDeposit.TDSFromAcNo, Nothing, 0, 0.0F, True, True) Then
                                                If Acc.IsValidAccount() Then
                                                    TDSApplAcno = objDeposit.TDSFromAcNo
                                                Else
                                                    TDSApplAcno = objDeposit.Acno
                                                End If
                                            End If
                                        Else
                                            TDSApplAcno = objDeposit.Acno
                                        End If
                                        ' Closed deposits are fetched only when TDS is charged
                                        ' here; otherwise the table stays Nothing and no
                                        ' closed-deposit TDS is recovered.
                                        dtClosedDeposits = GetAllClosedDepositForTDScalc(objDeposit.Acno, TDSRate)
                                        ' The party posting is for TDS less TDSCutFromProv, which
                                        ' is zeroed before the interest posting receives it. The
                                        ' paid posting uses the full TDS, and the TDS master
                                        ' records the same base that the TDS was worked on.
                                        PostForCummPartyApply(TDSApplAcno, TmpTDS - TDSCutFromProv, Acc.BranchCode, 1, False, False, 0, 0, False, 0, 0, False)
                                        PostForCummPaidApply(TDSApplAcno, TmpTDS, Acc.BranchCode, 3, 3, TDSRate, False)
                                        If objDeposit.YearlyTax <> 0 Then
                                            AddRecToTDSMaster(TmpApplyProvAmount, TmpTDS, TDSRate)
                                        Else
                                            AddRecToTDSMaster(TmpApplyProvAmount + objDeposit.FiscalAmount, TmpTDS, TDSRate)
                                        End If
                                    End If
                                    If Not IsNothing(dtClosedDeposits) Then
                                        For Each drClosedDeposits In dtClosedDeposits.Rows
                                            ' A closed deposit's pending TDS is recovered only
                                            ' when it is nonzero and less than this deposit's
                                            ' provision minus TDS so far. Since TmpTDS grows after
                                            ' each recovery, the room shrinks: with provision
                                            ' 1,000 and TDS 100, a row of 300 passes because it is
                                            ' under 900, and a next row of 700 fails because it is
                                            ' not under 600. Val of the value joined with "" turns
                                            ' nulls into 0.
                                            If Val(drClosedDeposits("TDSAmt") & "") <> 0 And Val(drClosedDeposits("TDSAmt") & "") < TmpApplyProvAmount - TmpTDS Then
                                                If Not IsDBNull(objDeposit.TDSFromAcNo) And objDeposit.TDSFromAcNo <> 0 Then
                                                    If Acc.GetRecord(objDeposit.TDSFromAcNo, Nothing, 0, 0.0F, True, True) Then
                                                        If Acc.IsValidAccount() Then
                                                            TDSApplAcno = objDeposit.TDSFromAcNo
                                                        Else
                                                            TDSApplAcno = objDeposit.Acno
                                                        End If
                                                    End If
                                                Else
                                                    TDSApplAcno = objDeposit.Acno
                                                End If
                                                ' A branch code of 0 on the loaded account falls
                                                ' back to the deposit's branch for both
                                                ' closed-deposit postings.
                                                PostForCummPartyApplyForCloseAc(TDSApplAcno, Val(drClosedDeposits("TDSAmt") & ""), IIf(Acc.BranchCode = 0, objDeposit.BranchCode, Acc.BranchCode), 1, False, False, 0, 0, False, 0, Val(drClosedDeposits("AcNo") & ""), CInt(Val(drClosedDeposits("DepositNo") & "")))
                                                PostForCummPaidApplyForTDSCloseAc(TDSApplAcno, Val(drClosedDeposits("TDSAmt") & ""), IIf(Acc.BranchCode = 0, objDeposit.BranchCode, Acc.BranchCode), 3, 3, TDSRate, False, Val(drClosedDeposits("AcNo") & ""), CInt(Val(drClosedDeposits("DepositNo") & "")))
                                                TmpTDS += Val(drClosedDeposits("TDSAmt") & "")
                                                ' Each recovered row is marked with the amount, the
                                                ' paying account and deposit, and the working date.
                                                ' The whole table, changed rows or not, is then
                                                ' saved in one call.
                                                drClosedDeposits("TDSPaid") = Val(drClosedDeposits("TDSAmt") & "")
                                                drClosedDeposits("PayAcNo") = objDeposit.Acno
                                                drClosedDeposits("PayDepNo") = objDeposit.DepositNumber
                                                drClosedDeposits("TDSPaidDate") = WorkingDate
                                            End If
                                        Next
                                        IntProjection = New dInterestProjection
                                        IntProjection.InsertUpdateRecord(dtClosedDeposits)
                                        IntProjection = Nothing
                                    End If
                                    ' The TDS lookups may have left Acc on another account, so it
                                    ' is reloaded. The report lines below read its name and
                                    ' number.
                                    If Acc.AcNo <> pAcNo Then Acc.GetRecord(pAcNo, Nothing, 0, 0.0F, True, True)
                                End If

                                ' A projection row is written only for datacenter runs that are
                                ' not TDS projections, when this deposit's own provision is nonzero.
                                If Math.Round(TmpApplyProvAmount, 2) <> 0 And Not IsForTDSProjection And mvarFromDatacenter Then
                                    ' FromDate takes the provision date before the deposit master
                                    ' is updated further down, and ToDate is the interest date,
                                    ' not the capped end date.
                                    With intProjectionData
                                        .Acno = pAcNo
                                        .DepositNumber = objDeposit.DepositNumber
                                        .BranchCode = objDeposit.BranchCode
                                        .FromDate = objDeposit.ProvisionDate
                                        .ToDate = IntDate
                                        .InterestAmount = TmpApplyProvAmount
                                        .TDSAmount = TmpTDS
                                        .DueInterest = objDeposit.InterestAmount
                                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                    End With
                                End If

                                ' Two fixed-width report lines are raised for each deposit with a
                                ' nonzero provision. The account name is blank when the previous
                                ' printed line was for the same account, so that one account's
                                ' deposits show the name once.
                                If Math.Round(TmpApplyProvAmount, 2) <> 0 Then
                                    With objDeposit
                                        TmpStr = ""
                                        mvarRecordCntr = mvarRecordCntr + 1
                                        mvarRecordCntr = VB6.Format(mvarRecordCntr, "###")
                                        TmpStr = Space(6 - Len(CStr(mvarRecordCntr))) & CStr(mvarRecordCntr) & " "
                                        If PrevAcNo = Acc.AcNo Then
                                            NameOnTexInfo = Space(27)
                                        Else
                                            NameOnTexInfo = Left(Acc.Name, 27)
                                        End If
                                        TmpStr = TmpStr & NameOnTexInfo & Space(27 - Len(NameOnTexInfo)) & " "
                                        NameOnTexInfo = Left(.ReceiptNumber, 10)
                                        TmpStr = TmpStr & Left(NameOnTexInfo, 10) & Space(10 - Len(NameOnTexInfo)) & " "
                                        TmpStr = TmpStr & CStr(.InterestFrequency) & " "
                                        TmpStr = TmpStr & IIf(.InterestIndicator = 1, "Cumm", "NonC") & " "
                                        TmpStr = TmpStr & .DepositDate
                                        TmpStr = TmpStr & Space(15 - Len(VB6.Format(TmpInterestDue, "############.00"))) & VB6.Format(TmpInterestDue, "############.00") & " "
                                        TmpStr = TmpStr & Space(15 - Len(VB6.Format(.InterestAmount, "############.00"))) & VB6.Format(.InterestAmount, "############.00") & " "
                                        ' The rounding changes the amount itself, not just the
                                        ' printed text, so the deposit-master update below gets
                                        ' the two-place value.
                                        TmpApplyProvAmount = Math.Round(TmpApplyProvAmount, 2)
                                        TmpStr = TmpStr & Space(15 - Len(VB6.Format(TmpApplyProvAmount, "############.00"))) & VB6.Format(TmpApplyProvAmount, "############.00") & " "
                                        TmpStr = TmpStr & Space(15 - Len(VB6.Format(.InterestAmount, "############.00"))) & VB6.Format(.InterestAmount, "############.00") & " "
                                        TmpStr = TmpStr & Space(13 - Len(VB6.Format(.MaturityAmount, "##########.00"))) & VB6.Format(.MaturityAmount, "############.00") & " "
                                        RaiseEvent PrintData(TmpStr)
                                        If PrevAcNo = Acc.AcNo Then
                                            TmpStr = CStr(.DepositNumber)
                                            TmpStr = Space(20 - Len(TmpStr)) & TmpStr
                                        Else
                                            TmpStr = CStr(.Acno) & "/" & CStr(.DepositNumber)
                                            TmpStr = Space(20 - Len(TmpStr)) & TmpStr
                                        End If
                                        ' The printed period is 30, 90, 180 or 365 for frequencies
                                        ' 1 to 4; any other frequency adds no column.
                                        If objDeposit.InterestFrequency = 1 Then
                                            TmpStr = TmpStr & Space(22 - Len(CStr(30))) & CStr(30) & " "
                                        ElseIf objDeposit.InterestFrequency = 2 Then
                                            TmpStr = TmpStr & Space(22 - Len(CStr(90))) & CStr(90) & " "
                                        ElseIf objDeposit.InterestFrequency = 3 Then
                                            TmpStr = TmpStr & Space(22 - Len(CStr(180))) & CStr(180) & " "
                                        ElseIf objDeposit.InterestFrequency = 4 Then
                                            TmpStr = TmpStr & Space(22 - Len(CStr(365))) & CStr(365) & " "
                                        End If
                                        TmpStr = TmpStr & Space(16 - Len(CStr(TodaysProv))) & CStr(TodaysProv) & " "
                                        ' Days are counted inclusive, so 1 Jan to 31 Jan prints
                                        ' 31.
                                        NoOfDays = DateDiff(DateInterval.Day, TodaysProv, TempProvDate) + 1
                                        TmpStr = TmpStr & Space(5 - Len(CStr(NoOfDays))) & CStr(NoOfDays) & " "
                                        TmpStr = TmpStr & Space(6 - Len(CStr(.InterestRate))) & CStr(.InterestRate) & "% "
                                        TmpStr = TmpStr & Space(63 - Len(CStr(.MaturityDate))) & CStr(.MaturityDate) & " "
                                        ' PrevAcNo moves only when a line is printed, which keeps
                                        ' name blanking tied to what was actually printed.
                                        PrevAcNo = Acc.AcNo
                                        RaiseEvent PrintData(TmpStr)
                                    End With
                                End If

                                ' The deposit master is left untouched for the premature
                                ' daily-deposit case whose end date was moved back to the previous
                                ' month's end.
                                If Not (DailyDepPayment AndAlso objAcType.SchemeNature = "D" AndAlso objDeposit.IsPreMature AndAlso GetBankNature() = 11) Then
                                    ' The old provision is added to the total before
                                    ' UpdateDepositMst overwrites it, and only then is the record
                                    ' saved. Reversing these steps would add the new provision
                                    ' instead of the old one.
                                    If PartyEffect And Not vblnIsCalledFromDayBegin Then
                                        'added for provision applied in income
                                        vCurOldBrSchProvAmount = vCurOldBrSchProvAmount + objDeposit.InterestProvision

                                        Call UpdateDepositMst(TempProvDate, TmpApplyProvAmount, 2, False, 0, 0, 0, 0)
                                        objDeposit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

                                    ElseIf vblnIsCalledFromDayBegin Then

                                        Call PostForPartyProv(pAcNo, objDeposit.InterestProvision, objDeposit.BranchCode, True, False)  '- for the day beging we have to reverse the existing provision and booked so we need to pass IsRevrse = True

                                        ' Day-begin runs store the TDS, the distributed amount and
                                        ' TDSCutFromProv together with the new provision date and
                                        ' amount, after the old provision has been reversed.
                                        Call UpdateDepositMst(TempProvDate, TmpApplyProvAmount, 2, True, TmpTDS, 0, vnTotDistAmt, TDSCutFromProv)
                                        objDeposit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                                    End If
                                End If
                            End With
                        End If
                    End If
                End If
            Next
            Return Nothing

        Catch ex As Exception
            ' Any failure is wrapped with the name "CalculateInt" and the module name, and
            ' rethrown to the caller.
            Throw LANVOVEXError(ex, "CalculateInt", g_modName)
        End Try
    End Function

End Class
