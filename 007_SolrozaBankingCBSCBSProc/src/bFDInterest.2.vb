' Works out the interest provision for every deposit under one account number and, on day-begin
' runs, also posts the matching interest, TDS and deposit-master updates. It reads the account's
' deposit rows and loads each one into the shared objDeposit through GetRecord. It then drops
' deposits that are not yet eligible and builds a window running from the last provision date to
' IntDate, capped at maturity. That window is split into whole months and leftover days and handed
' to a scheme-specific interest routine. The result feeds class-level running totals, InfoMsg,
' ApplProvAcAmount and PrintData events, and, depending on vblnIsCalledFromDayBegin, PartyEffect
' and DoNotUpdateDepositMaster, postings and record updates.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class bFDInterest
    Inherits BusinessCommon

#Region " Calculate Provision for a Particular AC  "
    ''' <summary>
    ''' Declared without a return type and never assigns its result, so it works purely through side
    ''' effects on shared fields, raised events and database writes.
    ''' </summary>
    Public Function CalcProvForAc(ByVal pAcNo As Double)
        Try

            Dim AcTypeStr As String
            Dim gAText As String
            Dim lngLienAcNo As Double
            Dim VarDepRecCount As Integer

            Dim vNoOFDAYS As Long
            Dim vIntAmount As Decimal
            Dim objDepositWiseProjection As dInterestProjection
            Dim objPartyWiseProjection As bInterestProjection
            Dim dblTDSRate As Single
            Dim dblTDSAmount As Double

            Dim mblnIsTDSApp As Boolean
            Dim mReqCummInt As Double
            Dim mvarCummInt As Double
            Dim mvarLienCum As Double
            ' Starts at zero on each call and holds the account number of the last printed row, so
            ' repeated rows for the same account leave the name column blank.
            Dim mvarOldAcno As Double
            Dim ChkClosed As Boolean
            Dim clsAccount As bAccounts
            Dim RSTDALLClosedAc As DataTable
            Dim intDepositNo As Short
            Dim mDepositAmount As Decimal
            Dim ratecr As Short
            Dim provdays As Short
            Dim intprovmonths As Short
            Dim mMonthDays As Short
            Dim IntLastProvDate As Date
            Dim IntcalcReqDate As Date
            Dim IntStartDate As Date
            Dim mvarTempVariableDate As Date

            ' Account helper used later to look up the separate TDS source account and to supply
            ' the account name for the report line.
            clsAccount = New bAccounts()
            clsAccount = New bAccounts()
            ' The account type object is only created here when absent and is not loaded, so
            ' SchemeNature, InterestAfterPeriodMonth, BankingMethod and the other settings read
            ' below come from whatever the caller already set on objAcType.
            If objAcType Is Nothing Then objAcType = New bAccountType()

            objDeposit = New bDepositMaster
            objPartyWiseProjection = New bInterestProjection
            Dim rs As DataTable
            ' One row per deposit of the account; column index 7 of each row holds the deposit
            ' number used to load the full deposit record.
            rs = objDeposit.GetList(pAcNo)
            Dim strDepositNo As Short

            ' Each deposit is handled on its own; every GoTo SkipCal jumps to the end of this
            ' iteration and abandons only the current deposit.
            For VarDepRecCount = 0 To rs.Rows.Count - 1

                intDepositNo = rs.Rows(VarDepRecCount).Item(7)
                ' Reset for each deposit because it is later passed to UpdateDepositMst for this
                ' deposit alone.
                vnTotDistAmt = 0

                ' With the range filter off, every deposit qualifies; otherwise the bounds are
                ' inclusive, e.g. From 3 To 5 processes deposits 3, 4 and 5.
                If mvarIsAcRangeActive = False OrElse (intDepositNo >= mvarFromDeposit And intDepositNo <= mvarToDeposit) Then

                    ' A deposit whose record cannot be loaded is skipped without any message.
                    If objDeposit.GetRecord(pAcNo, intDepositNo) Then

                        ' Deposits with a forward cheque already issued get no provision.
                        If objDeposit.IsFwdChqIssued = 1 Then
                            GoTo SkipCal
                        End If
                        'Following code consider DepositDate = NULL as deposit not issued
                        If IsDateNull(objDeposit.DepositDate) Then GoTo SkipCal
                        ' Deposits dated after the calculation date have not started earning yet.
                        If objDeposit.DepositDate > IntDate Then GoTo SkipCal

                        ' For R and F schemes with a waiting period, and only when GetBankNature
                        ' returns 19, nothing is provided until the period has passed. Example:
                        ' deposited 15 Jan with 3 months gives 15 Apr, so an IntDate of 31 Mar
                        ' skips the deposit, while 15 Apr itself is processed.
                        If (objAcType.SchemeNature = "R" Or objAcType.SchemeNature = "F") And objAcType.InterestAfterPeriodMonth > 0 Then
                            If GetBankNature() = 19 Then
                                Dim varDepositDate As Date
                                varDepositDate = objDeposit.DepositDate
                                If varDepositDate.AddMonths((objAcType.InterestAfterPeriodMonth)) > IntDate Then GoTo SkipCal
                            End If
                        End If

                        ' Interest principal is the deposit less any part withdrawal, and a null
                        ' withdrawal counts as zero; e.g. 10000 with 2500 withdrawn gives 7500.
                        mDepositAmount = objDeposit.DepositAmount - (IIf(IsDBNull(objDeposit.PartWithdrawal), 0, objDeposit.PartWithdrawal))
                        vlngDailyScrollId = 0

                        strDepositNo = objDeposit.InterestReference

                        ' The window starts the day after the last provision so that day is not
                        ' counted twice; e.g. a provision to 31 Mar starts the new window on 1
                        ' Apr. A deposit never provided starts from its deposit date.
                        If IsDateNull(objDeposit.ProvisionDate) = False Then
                            IntLastProvDate = DateAdd(DateInterval.Day, 1, objDeposit.ProvisionDate)
                        ElseIf IsDateNull(objDeposit.DepositDate) = False Then
                            IntLastProvDate = objDeposit.DepositDate
                            ' For scheme D when GetBankNature returns 11, a deposit made after the
                            ' 10th starts from the first of the next month; e.g. 14 May becomes 1
                            ' Jun, and the deposit is skipped if 1 Jun is past IntDate. Deposits
                            ' on or before the 10th keep their own date.
                            If objAcType.SchemeNature = "D" And GetBankNature() = 11 Then
                                If IntLastProvDate.Day > 10 Then
                                    IntLastProvDate = IntLastProvDate.AddMonths(1)

                                    IntLastProvDate = New Date(IntLastProvDate.Year, IntLastProvDate.Month, 1)
                                    If IntLastProvDate > IntDate Then
                                        GoTo SkipCal
                                    End If
                                End If
                            End If
                        End If

                        ' Whatever the provision due date holds, the window end starts as IntDate.
                        IntcalcReqDate = IntDate

                        If IsDateNull(objDeposit.ProvisionDueDate) = True Then
                            IntcalcReqDate = IntDate
                        ElseIf CDate(objDeposit.ProvisionDueDate) >= IntDate Then
                            IntcalcReqDate = IntDate
                        Else
                            IntcalcReqDate = IntDate
                        End If

                        ' The end is pulled back to the maturity date so no interest accrues after
                        ' maturity; e.g. IntDate 31 Mar with maturity 20 Mar ends the window on 20
                        ' Mar.
                        If IsDBNull(objDeposit.MaturityDate) = False Then
                            If CDate(objDeposit.MaturityDate) < IntcalcReqDate Then
                                IntcalcReqDate = objDeposit.MaturityDate
                            End If
                        End If

                        ' Only on day-begin runs: for a premature D deposit with DailyDepPayment
                        ' when GetBankNature returns 11, the end moves to the last day of the
                        ' month two months earlier, e.g. 15 May becomes 31 Mar. Otherwise
                        ' CheckDateForCalculation decides whether the deposit is due today.
                        If vblnIsCalledFromDayBegin Then
                            If DailyDepPayment = True AndAlso objAcType.SchemeNature = "D" AndAlso objDeposit.IsPreMature = True AndAlso GetBankNature() = 11 Then
                                mvarTempVariableDate = IntcalcReqDate.AddMonths(-2)
                                IntcalcReqDate = New Date(mvarTempVariableDate.Year, mvarTempVariableDate.Month, Date.DaysInMonth(mvarTempVariableDate.Year, mvarTempVariableDate.Month))
                            ElseIf CheckDateForCalculation(IntLastProvDate, IntcalcReqDate, IntDate) = False Then
                                GoTo SkipCal
                            End If
                        End If

                        'For 7 days deposit, no provision should cross Maturity provision date of AC level.
                        If Not (objAcType.SchemeNature = "D" AndAlso objDeposit.Lien = 1 AndAlso GetBankNature() = 11) Then

                            'Used to calculate days
                            intprovmonths = 0
                            provdays = 0

                            ' Monthly deposits with indicator 2 (printed as "NonC") on quarterly
                            ' party interest: if the last provision fell on the same day of month
                            ' one month earlier, the start goes back to the provision date itself.
                            ' Example: provision 15 Jan and end 15 Feb gives a start of 15 Jan, so
                            ' the period counts as a full month.
                            If vblnIsCalledFromDayBegin And objDeposit.InterestFrequency = 1 And objDeposit.InterestIndicator = 2 And IsDateNull(objDeposit.ProvisionDate) = False And objAcType.IntOnPartyQtr = 1 Then
                                If CDate(objDeposit.ProvisionDate).Day = IntcalcReqDate.Day And (CInt(IntcalcReqDate.Month) - CInt(CDate(objDeposit.ProvisionDate).Month) = 1 Or IntcalcReqDate.Year <> CDate(objDeposit.ProvisionDate).Year) And DateDiff(DateInterval.Month, objDeposit.ProvisionDate, IntcalcReqDate) <= 1 Then
                                    IntLastProvDate = objDeposit.ProvisionDate
                                End If

                                '182 days DEPOSITS

                            ElseIf vblnIsCalledFromDayBegin And objDeposit.InterestFrequency = 2 And objDeposit.InterestIndicator = 2 And IsDateNull(objDeposit.ProvisionDate) = False And objAcType.IntOnPartyQtr = 1 Then
                                ' Same rule for frequency 2 (printed as 90 days), allowing up to
                                ' three calendar months between the provision date and the end.
                                If CDate(objDeposit.ProvisionDate).Day = IntcalcReqDate.Day And DateDiff(DateInterval.Month, objDeposit.ProvisionDate, IntcalcReqDate) <= 3 Then
                                    IntLastProvDate = objDeposit.ProvisionDate
                                End If

                            End If

                            ' The start is the last provision date until whole months are stepped
                            ' off below.
                            IntStartDate = IntLastProvDate

                            ' DateDiff by month counts month boundaries crossed, not completed
                            ' months; e.g. 1 Apr to 30 Jun gives 2. Deposits with PeriodMonth 0
                            ' count days only.
                            If objDeposit.PeriodMonth <> 0 Then
                                intprovmonths = DateDiff(DateInterval.Month, IntLastProvDate, IntcalcReqDate)
                            End If

                            If intprovmonths <> 0 Then
                                ' The start moves forward by the whole months counted, e.g. 1 Apr
                                ' plus 2 months is 1 Jun, leaving the remainder to be counted as
                                ' days.
                                IntStartDate = DateAdd(DateInterval.Month, intprovmonths, IntLastProvDate)
                            End If

                            ' Month length comes from the LDay table for the end month, and
                            ' February is 29 whenever the year divides by 4.
                            mMonthDays = LDay(Month(IntcalcReqDate))

                            If Month(IntcalcReqDate) = 2 And Year(IntcalcReqDate) Mod 4 = 0 Then
                                mMonthDays = 29
                            End If
                            'IntStartDate corresponds to MonthlyprovisionDate
                            If IntStartDate <> IntLastProvDate And IntStartDate = IntcalcReqDate Then
                                provdays = 0
                            Else
                                ' Leftover days are inclusive of both ends. Example: 1 Jun to 30
                                ' Jun gives 30, which equals June's length, so it becomes a
                                ' fourth... no: months go from 2 to 3 and days drop to 0.
                                provdays = DateDiff(DateInterval.Day, IntStartDate, IntcalcReqDate) + 1
                                If provdays Mod mMonthDays = 0 Then
                                    intprovmonths = intprovmonths + 1
                                    provdays = provdays - mMonthDays
                                End If

                                ' When CummulativeNoncummulative is not 1, any odd days cause the
                                ' whole window to be recounted as plain days from the last
                                ' provision date with months dropped; e.g. 1 Apr to 15 Jun becomes
                                ' 76 days and 0 months.
                                If objAcType.CummulativeNoncummulative <> 1 Then
                                    If provdays <> 0 Then
                                        provdays = DateDiff(DateInterval.Day, IntLastProvDate, IntcalcReqDate) + 1
                                        intprovmonths = 0
                                    End If
                                End If
                            End If

                            ' An empty window means nothing to provide for this deposit.
                            If provdays <= 0 And intprovmonths <= 0 Then
                                GoTo SkipCal
                            End If

                            ' A missing scheme nature ends the whole method, so the remaining
                            ' deposits of the account are not processed either.
                            If (IsDBNull(objAcType.SchemeNature) Or IsNothing(objAcType.SchemeNature)) Then
                                Exit Function
                            End If

                            If objAcType.SchemeNature = "F" Or objAcType.SchemeNature = "R" Then
                                ratecr = 0
                            End If

                            ' Shared field holding the end of this deposit's calculation window,
                            ' set before the interest routines run.
                            IntcalcEndDate = IntcalcReqDate

                            ' Seeded with the interest already applied on the account; this
                            ' provision is added later to give the cumulative figure checked for
                            ' TDS.
                            mvarCummInt = GetTotalIntAppliedInAcNo(pAcNo)

                            ' The banking method is copied to the shared field before any interest
                            ' routine runs, and again before the second Maturity call further
                            ' down.
                            mBankingmethod = objAcType.BankingMethod
                            ' Recurring deposits use CalcRDDepInt, scheme D uses CalcDailyDepInt,
                            ' and every other nature, including F, goes through Maturity with the
                            ' months and days worked out above.
                            If objAcType.SchemeNature = "D" Or objAcType.SchemeNature = "R" Then
                                If objAcType.SchemeNature = "R" Then
                                    vIntAmount = CalcRDDepInt(mvarBlnIsForPreMatPay, IntLastProvDate, IntcalcReqDate)
                                Else
                                    vIntAmount = CalcDailyDepInt(mvarBlnIsForPreMatPay, IntLastProvDate, IntcalcReqDate)
                                End If

                            Else
                                ' On a deposit's first provision with indicator 2 and both months
                                ' and days present, the window is recounted as days without the +1
                                ' and months are dropped. Maturity is then given an end date one
                                ' day later.
                                If IntLastProvDate = CDate(objDeposit.DepositDate) Then
                                    If objDeposit.InterestIndicator = 2 Then
                                        If intprovmonths <> 0 And provdays <> 0 Then
                                            provdays = DateDiff(DateInterval.Day, IntLastProvDate, IntcalcReqDate)
                                            intprovmonths = 0
                                        End If
                                    End If
                                    vIntAmount = Maturity(mDepositAmount, intprovmonths, provdays, IntLastProvDate, DateAdd(DateInterval.Day, 1, IntcalcReqDate), objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, , ChkClosed)
                                Else
                                    vIntAmount = Maturity(mDepositAmount, intprovmonths, provdays, IntLastProvDate, IntcalcReqDate, objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, , ChkClosed)
                                End If

                            End If

                            ' ChkClosed is only passed to Maturity in this method. When it is set,
                            ' the provision becomes whatever interest is still unrecorded up to
                            ' maturity; e.g. maturity 11000, deposit 10000 and 800 already
                            ' recorded give 200.
                            If ChkClosed = True Then
                                vIntAmount = (objDeposit.MaturityAmount - objDeposit.DepositAmount) - objDeposit.InterestAmount
                            End If

                            ' Running totals shared across every deposit and account handled by
                            ' this instance, each rounded to two decimals; the due and open totals
                            ' both add the deposit's recorded interest.
                            vCurDepProduct = vCurDepProduct + Math.Round(objDeposit.DepositAmount, 2)
                            vCurIntDue = vCurIntDue + Math.Round(objDeposit.InterestAmount, 2)
                            vCurIntProv = vCurIntProv + Math.Round(vIntAmount, 2)
                            vCurIntOpen = vCurIntOpen + Math.Round(objDeposit.InterestAmount, 2)

                            RaiseEvent InfoMsg(" A/c " & pAcNo & " Provision = " & vIntAmount)
                            RaiseEvent ApplProvAcAmount(pAcNo, 1, objDeposit.DepositNumber, vIntAmount)

                            ' This clears the shared day-begin flag itself, so the change stays in
                            ' force for later deposits and later calls.
                            If DoNotUpdateDepositMaster = True Then vblnIsCalledFromDayBegin = False

                            ' To Restrict Provision
                            If vblnIsCalledFromDayBegin = False Then
                                ' Outside day begin only the branch provision total grows; nothing
                                ' is posted.
                                vCurBrProvision = vCurBrProvision + vIntAmount
                            End If

                            ' To Compute Provision
                            If vblnIsCalledFromDayBegin = True Then

                                'these values are used for cumm inderect entry
                                vIntAmount = RoundOff(vIntAmount, 1)
                                mvarCummInt = mvarCummInt + vIntAmount

                                dblTDSAmount = 0
                                ' dblTDSRate is not assigned anywhere else here, so the rate used
                                ' below is whatever it holds after IsTDSApplicable returns.
                                If IsTDSApplicable(pAcNo, New Decimal(mvarCummInt), dblTDSRate, objDeposit.DepositNumber, , , vIntAmount) Then
                                    ' With YearlyTax set, tax is taken on this provision alone;
                                    ' otherwise FiscalAmount is added first. Example: 1000 at 10%
                                    ' gives 100, and with a fiscal amount of 4000 it gives 500.
                                    If objDeposit.YearlyTax <> 0 Then
                                        dblTDSAmount = RoundOff((vIntAmount * dblTDSRate) / 100, 1)
                                    Else
                                        dblTDSAmount = RoundOff(((vIntAmount + objDeposit.FiscalAmount) * dblTDSRate) / 100, 1)
                                    End If

                                    vCurBrTaxPaid = vCurBrTaxPaid + dblTDSAmount
                                    mblnIsTDSApp = True
                                Else
                                    dblTDSAmount = 0
                                    mblnIsTDSApp = False
                                End If

                                vCurBrPaidInt = vCurBrPaidInt + vIntAmount

                                ' The interest is credited to the deposit's own account.
                                ' mvarLienCum starts at zero, goes to the posting, and is later
                                ' subtracted from the TDS and passed to UpdateDepositMst.
                                lngLienAcNo = objDeposit.Acno
                                mvarLienCum = 0

                                ' For a closed deposit, the posting also gets the net interest
                                ' still owed: interest less what was paid, the cumulative tax and
                                ' this TDS.
                                If ChkClosed = True Then
                                    Call PostForCummPartyApplyNew(lngLienAcNo, vIntAmount, objDeposit.BranchCode, , True, ChkClosed, ((objDeposit.InterestAmount - objDeposit.InterestPaid) - objDeposit.CummulativeTax) - dblTDSAmount, dblTDSAmount, , , mvarLienCum, (objDeposit.Lien <> 0))
                                Else
                                    Call PostForCummPartyApplyNew(lngLienAcNo, vIntAmount, objDeposit.BranchCode, , True, , , dblTDSAmount, , , mvarLienCum, (objDeposit.Lien <> 0))
                                End If

                                mBankingmethod = objAcType.BankingMethod
                                If ChkClosed = True Then
                                Else
                                    mReqCummInt = Maturity(mDepositAmount, intprovmonths, provdays, IntLastProvDate, IntcalcReqDate, objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, , ChkClosed)
                                End If

                                ' Cleared so the closed-deposit block below runs only when this
                                ' deposit's TDS branch fetched rows.
                                RSTDALLClosedAc = Nothing
                                If dblTDSAmount > 0 Then

                                    'In case of joint/A/Bank/A/o accounts if TDS amount is recovered from other account
                                    If Not IsDBNull(objDeposit.TDSFromAcNo) And objDeposit.TDSFromAcNo <> 0 Then

                                        If clsAccount.GetRecord(objDeposit.TDSFromAcNo) = True Then
                                            If clsAccount.IsValidAccount() Then
                                                lngLienAcNo = objDeposit.TDSFromAcNo
                                            Else
                                                lngLienAcNo = objDeposit.Acno
                                            End If
                                        End If
                                    Else
                                        lngLienAcNo = objDeposit.Acno
                                    End If

                                    If dblTDSRate <> 0 Then
                                        ' Closed deposits with outstanding TDS at this rate are
                                        ' fetched only when a rate is known.
                                        RSTDALLClosedAc = GetAllClosedDepositForTDScalc(objDeposit.Acno, dblTDSRate, , , objDeposit.BranchCode)
                                    End If

                                    ' The posting branch follows the account the TDS is taken
                                    ' from: the deposit's own branch, or the other account's
                                    ' branch.
                                    Dim intLienBrCode As Integer = IIf(lngLienAcNo = objDeposit.Acno, objDeposit.BranchCode, clsAccount.BranchCode)
                                    ' The TDS, less any lien amount, is posted against the chosen
                                    ' account first, then recorded as paid at this rate.
                                    Call PostForCummPartyApplyNew(lngLienAcNo, dblTDSAmount - mvarLienCum, intLienBrCode, 1, False, False, Nothing, Nothing, False, , , False)

                                    Call PostForCummPaidApply(lngLienAcNo, dblTDSAmount, intLienBrCode, 3, 3, dblTDSRate)
                                    ' The TDS master record uses the same taxable base as the TDS
                                    ' calculation above.
                                    If objDeposit.YearlyTax <> 0 Then
                                        AddRecToTDSMaster(vIntAmount, dblTDSAmount, dblTDSRate)
                                    Else
                                        AddRecToTDSMaster(vIntAmount + objDeposit.FiscalAmount, dblTDSAmount, dblTDSRate)
                                    End If
                                End If

                                'For Closed Accounts
                                If IsNothing(RSTDALLClosedAc) = False Then
                                    For Each drClosedAcTDS As DataRow In RSTDALLClosedAc.Rows
                                        ' A closed deposit's TDS is recovered only if it is below
                                        ' the interest left after TDS, and dblTDSAmount grows with
                                        ' each recovery. Example: 1000 interest and 100 TDS lets a
                                        ' 300 row through (now 400), but a following 700 row
                                        ' fails, since 700 is not below 600.
                                        If Val(drClosedAcTDS("TDSAmt") & "") <> 0 And Val(drClosedAcTDS("TDSAmt") & "") < (vIntAmount - dblTDSAmount) Then

                                            If Not IsDBNull(objDeposit.TDSFromAcNo) And objDeposit.TDSFromAcNo <> 0 Then
                                                If clsAccount.GetRecord(objDeposit.TDSFromAcNo) = True Then
                                                    If clsAccount.IsValidAccount() Then
                                                        lngLienAcNo = objDeposit.TDSFromAcNo
                                                    Else
                                                        lngLienAcNo = objDeposit.Acno
                                                    End If
                                                End If
                                            Else
                                                lngLienAcNo = objDeposit.Acno
                                            End If
                                            Call PostForCummPartyApplyForCloseAc(lngLienAcNo, Val(drClosedAcTDS("TDSAmt") & ""), IIf(clsAccount.BranchCode = 0, objDeposit.BranchCode, clsAccount.BranchCode), , , , , , , , Val(drClosedAcTDS("AcNo") & ""), Val(drClosedAcTDS("DepositNo") & ""))
                                            Call PostForCummPaidApplyForTDSCloseAc(lngLienAcNo, Val(drClosedAcTDS("TDSAmt") & ""), IIf(clsAccount.BranchCode = 0, objDeposit.BranchCode, clsAccount.BranchCode), 3, 3, dblTDSRate, , Val(drClosedAcTDS("AcNo") & ""), Val(drClosedAcTDS("DepositNo") & ""))

                                            dblTDSAmount += Val(drClosedAcTDS("TDSAmt") & "")
                                            ' Each recovered row is stamped with the amount, the
                                            ' paying account and deposit, and the working date,
                                            ' and the whole table is saved once after the loop.
                                            drClosedAcTDS("TDSPaid") = Val(drClosedAcTDS("TDSAmt") & "")
                                            drClosedAcTDS("PayAcNo") = objDeposit.Acno
                                            drClosedAcTDS("PayDepNo") = objDeposit.DepositNumber
                                            drClosedAcTDS("TDSPaidDate") = WorkingDate
                                        End If
                                    Next
                                    objDepositWiseProjection = New dInterestProjection()

                                    objDepositWiseProjection.InsertUpdateRecord(RSTDALLClosedAc)
                                    objDepositWiseProjection = Nothing
                                End If

                            End If

                            '   Process Provisions for Party CummulativeAccts

                            'Storing Party Wise prov
                            If mvarFromDatacenter = True Then
                                ' Stored only when this deposit's own provision is nonzero.
                                If Math.Round(vIntAmount, 2) <> 0 And IsForTDSProjection = False Then
                                    ' The projection's period runs from the provision date as
                                    ' loaded, before any update below, to IntDate.
                                    With objPartyWiseProjection
                                        .Acno = pAcNo
                                        .DepositNumber = objDeposit.DepositNumber
                                        .BranchCode = objDeposit.BranchCode
                                        .FromDate = objDeposit.ProvisionDate
                                        .ToDate = IntDate
                                        .InterestAmount = vIntAmount
                                        .TDSAmount = dblTDSAmount
                                        .DueInterest = objDeposit.InterestAmount
                                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                                    End With
                                End If
                            End If

                            ' vCurIntProv is a running total, so once any deposit has had a
                            ' nonzero provision, the report lines print for this and every later
                            ' deposit.
                            If vCurIntProv <> 0 Then
                                If clsAccount.AcNo <> pAcNo Then clsAccount.GetRecord(pAcNo)
                                gAText = ""
                                ' The row counter is formatted and right-aligned in a
                                ' six-character column.
                                mvarRecordCntr = mvarRecordCntr + 1
                                mvarRecordCntr = VB6.Format(mvarRecordCntr, "###")

                                gAText = Space(6 - Len(CStr(mvarRecordCntr))) & mvarRecordCntr & " "

                                ' The name column is blank when the previous printed row belonged
                                ' to the same account.
                                If mvarOldAcno = clsAccount.AcNo Then
                                    AcTypeStr = Space(27)
                                Else
                                    AcTypeStr = Left(clsAccount.Name, 27)
                                End If
                                gAText = gAText & AcTypeStr & Space(27 - Len(AcTypeStr)) & " "

                                AcTypeStr = Left(objDeposit.ReceiptNumber, 10)
                                gAText = gAText & Left(AcTypeStr, 10) & Space(10 - Len(AcTypeStr)) & " "
                                gAText = gAText & objDeposit.InterestFrequency & " "
                                gAText = gAText & IIf(objDeposit.InterestIndicator = 1, "Cumm", "NonC") & " "
                                gAText = gAText & objDeposit.DepositDate
                                gAText = gAText & Space(15 - Len(VB6.Format(mDepositAmount, "############.00"))) & VB6.Format(mDepositAmount, "############.00") & " "
                                gAText = gAText & Space(15 - Len(VB6.Format(objDeposit.InterestAmount, "############.00"))) & VB6.Format(objDeposit.InterestAmount, "############.00") & " "
                                vIntAmount = Math.Round(vIntAmount, 2)

                                gAText = gAText & Space(15 - Len(VB6.Format(vIntAmount, "############.00"))) & VB6.Format(vIntAmount, "############.00") & " "
                                gAText = gAText & Space(15 - Len(VB6.Format(objDeposit.InterestAmount, "############.00"))) & VB6.Format(objDeposit.InterestAmount, "############.00") & " "

                                gAText = gAText & Space(13 - Len(VB6.Format(objDeposit.MaturityAmount, "##########.00"))) & VB6.Format(objDeposit.MaturityAmount, "############.00") & " "
                                RaiseEvent PrintData(gAText)

                                ' The second report line shows the deposit number alone for a
                                ' repeated account, or account/deposit otherwise, right-aligned to
                                ' width 20.
                                If mvarOldAcno = clsAccount.AcNo Then
                                    gAText = CInt(objDeposit.DepositNumber)
                                    gAText = Space(20 - Len(gAText)) & gAText
                                Else
                                    gAText = objDeposit.Acno & "/" & CInt(objDeposit.DepositNumber)
                                    gAText = Space(20 - Len(gAText)) & gAText
                                End If
                                ' Frequencies 1 to 4 print as 30, 90, 180 and 365 days; any other
                                ' frequency adds nothing to this column.
                                If objDeposit.InterestFrequency = 1 Then
                                    gAText = gAText & Space(22 - Len(CStr(30))) & 30 & " "
                                ElseIf objDeposit.InterestFrequency = 2 Then
                                    gAText = gAText & Space(22 - Len(CStr(90))) & 90 & " "
                                ElseIf objDeposit.InterestFrequency = 3 Then
                                    gAText = gAText & Space(22 - Len(CStr(180))) & 180 & " "
                                ElseIf objDeposit.InterestFrequency = 4 Then
                                    gAText = gAText & Space(22 - Len(CStr(365))) & 365 & " "
                                End If
                                gAText = gAText & Space(16 - Len(CStr(IntLastProvDate))) & IntLastProvDate & " "
                                ' Printed day count is inclusive; e.g. 1 Apr to 30 Jun gives 91.
                                vNoOFDAYS = DateDiff(DateInterval.Day, IntLastProvDate, IntcalcReqDate) + 1

                                gAText = gAText & Space(5 - Len((CStr(vNoOFDAYS)))) & vNoOFDAYS & " "
                                gAText = gAText & Space(6 - Len(CStr(objDeposit.InterestRate))) & objDeposit.InterestRate & "% "
                                gAText = gAText & Space(63 - Len(CStr(objDeposit.MaturityDate))) & objDeposit.MaturityDate & " "

                                ' Remembered so the next printed row can blank the repeated
                                ' account details.
                                mvarOldAcno = clsAccount.AcNo
                                RaiseEvent PrintData(gAText)
                            End If

                            'For Lock Application Problem
                            If DailyDepPayment = True AndAlso objAcType.SchemeNature = "D" AndAlso objDeposit.IsPreMature = True AndAlso GetBankNature() = 11 Then
                            Else
                                ' Outside day begin, when PartyEffect is set, the existing
                                ' provision is added to the old total and the master is updated
                                ' with the new end date and amount, unless updates are suppressed.
                                If PartyEffect And Not vblnIsCalledFromDayBegin Then
                                    vCurOldBrSchProvAmount = vCurOldBrSchProvAmount + objDeposit.InterestProvision
                                    If DoNotUpdateDepositMaster = False Then
                                        Call UpdateDepositMst(IntcalcReqDate, vIntAmount, 2)
                                        objDeposit.mIsForIntCalc = True
                                        Call objDeposit.InsertUpdateRecord(DataUpdateEnum.Update)
                                    End If
                                Else
                                    ' On day begin, the party provision is posted with
                                    ' InterestProvision as loaded, before UpdateDepositMst records
                                    ' the new provision, TDS, distributed amount and lien amount.
                                    If vblnIsCalledFromDayBegin Then
                                        If DoNotUpdateDepositMaster = False Then
                                            Call PostForPartyProv(pAcNo, objDeposit.InterestProvision, objDeposit.BranchCode, True)     'Party Provision to be updated here
                                            Call UpdateDepositMst(IntcalcReqDate, vIntAmount, 2, True, New Decimal(dblTDSAmount), , vnTotDistAmt, mvarLienCum)
                                            objDeposit.mIsForIntCalc = True
                                            Call objDeposit.InsertUpdateRecord(DataUpdateEnum.Update)
                                        End If
                                    End If
                                End If 'End of PartyEffect

                            End If
                        End If
                    End If
                End If
' Jump target that ends the current deposit's iteration.
SkipCal:
            Next

        Catch Exp As Exception
            ' Any exception is wrapped with the label "CalculateInt" and the module name. Postings
            ' and updates already made for earlier deposits are not undone here.
            Throw LANVOVEXError(Exp, "CalculateInt", g_modName)
        End Try
    End Function
#End Region

End Class
