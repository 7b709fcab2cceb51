' Works out and applies deposit interest for one account as of the class-level date IntDate,
' deposit by deposit. Each deposit row is loaded into the shared objDeposit and filtered, and its
' period is split into whole months and leftover days. Interest is then computed by the recurring,
' daily or Maturity helpers, and tax deducted at source is decided against a running interest
' total. When PartyEffect is set, interest and TDS entries are posted and the deposit record is
' saved, and TDS owed on closed deposits is recovered from this one. Branch totals in the vCur
' fields grow on every pass, and the report lines leave only through PrintData events.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class bFDInterest_Old
    Inherits BusinessCommon

    ''' <summary>
    ''' Always returns Nothing; its work is done through posting calls, record saves, class-level
    ''' totals and raised events. An exception on any deposit stops the loop for the remaining
    ''' deposits. This method does not reverse entries already posted for earlier deposits.
    ''' </summary>
    Private Function ApplyIntForAc(ByVal pAcNo As Double) As Object
        Try

            Dim dbrDeposits As DataTable, dtrDepList As DataTable
            Dim i As Integer, shtVar1 As Short, shtVar2 As Short, sh1 As Short, sh2 As Short
            Dim objAccounts As bAccounts
            Dim objInterestProjection As Solroza.Banking.CBS.CBSData.dInterestProjection
            Dim objInterestProjectionDtl As bInterestProjection
            Dim objTDSProjection As bTDSProjection
            ' dblCustNo starts at zero on each call and is set to pAcNo after a deposit is
            ' printed, so only the first printed deposit of the account shows the name and the
            ' account number.
            Dim strActName As String, dblCustNo As Double, lngCustAcNo As Double
            Dim blnIsTDSApplicable As Boolean, blnUpdateLastProvDate As Boolean, IsLastDayOfYear As Boolean, intNo As Short
            ' These dbl-prefixed locals are Decimal, so interest and tax arithmetic below is done
            ' in Decimal until values are rounded to two places.
            Dim dblPaidAmount As Decimal, dblIntAmt As Decimal, dblLastProvAmt As Decimal, dblMatAmt As Decimal
            Dim dblOpenDays As Decimal, dblTDSAmt As Decimal, decTDSLimit As Decimal
            Dim lngOpenDays As Long, intProvIntFrq As Short, intProvFreq As Short
            Dim intLastCalcDays As Short, intCalcMnths As Short
            Dim dblIntRate As Single
            Dim strStartDayString As String, strCustString As String
            Dim datFDIntAppDate As Date, datIntStartDate As Date, datLastIntAppliedDate As Date
            Dim datIntEndDate As Date
            Dim rowData As DataRow

            objAccounts = New bAccounts
            ' objDeposit is shared class state; every step below reads and changes the record
            ' loaded into it for the current deposit.
            objDeposit = New bDepositMaster
            dtrDepList = objDeposit.GetList(pAcNo, False, False, False)

            objTDSProjection = New bTDSProjection
            objInterestProjectionDtl = New bInterestProjection
            For i = 0 To dtrDepList.Rows.Count - 1
                ' Column index 7 of each listed row is read as a Short and used as the deposit
                ' number, both for the range filter and for loading the record.
                shtVar1 = CType(dtrDepList.Rows(i).Item(7), Short)
                ' vnTotDistAmt is reset for each deposit because it is passed to UpdateDepositMst
                ' for non-cumulative deposits.
                vnTotDistAmt = 0
                ' The range test applies only when mvarIsAcRangeActive is set, and both bounds are
                ' inclusive: with a range of 3 to 5, deposits 3, 4 and 5 are processed and 6 is
                ' skipped.
                If Not (mvarIsAcRangeActive) OrElse ((shtVar1 >= mvarFromDeposit) And (shtVar1 <= mvarToDeposit)) Then
                    objDeposit.DoNotFillOtherProperties = True
                    ' When the record cannot be loaded for interest calculation, the deposit is
                    ' skipped without any message.
                    If (objDeposit.GetRecordForIntCalc(pAcNo, shtVar1, 0, Nothing, 0, 0)) Then
                        ' A deposit must have both a provision date and a provision due date. If
                        ' either is missing, a message is printed and the deposit gets no interest
                        ' or posting.
                        If IsDBNull(objDeposit.ProvisionDate) Or Not IsDate(objDeposit.ProvisionDate) Then
                            RaiseEvent PrintData(objDeposit.Acno & " No Provision Date ")
                        ElseIf IsDBNull(objDeposit.ProvisionDueDate) Or Not IsDate(objDeposit.ProvisionDueDate) Then
                            RaiseEvent PrintData(objDeposit.Acno & " No Provision Due Date ")
                        Else
                            strActName = objDeposit.AcName
                            ' A deposit already provisioned up to a due date that is also its
                            ' maturity date has nothing left to accrue, so it is skipped.
                            If CDate(objDeposit.ProvisionDate) = CDate(objDeposit.ProvisionDueDate) Then
                                If CDate(objDeposit.MaturityDate) = CDate(objDeposit.ProvisionDueDate) Then
                                    Continue For
                                End If
                            End If
                            ' A deposit is processed in a day-begin run, when mvarFDIntFreq is 9,
                            ' or when mvarFDIntFreq equals the deposit's own frequency; any other
                            ' deposit is skipped silently.
                            If vblnIsCalledFromDayBegin OrElse (mvarFDIntFreq = 9) OrElse (mvarFDIntFreq = objDeposit.InterestFrequency) Then
                                If (CDate(objDeposit.DepositDate)) > (IntDate) Then
                                    Continue For
                                End If
                                ' The principal is the deposit amount less any part withdrawal,
                                ' with DBNull read as zero: a 100000 deposit with 20000 withdrawn
                                ' gives 80000.
                                dblPaidAmount = objDeposit.DepositAmount - IIf(IsDBNull(objDeposit.PartWithdrawal), 0, objDeposit.PartWithdrawal)
                                ' mOldDepType carries the last scheme across calls, so the daily
                                ' scroll and TD batch counters are cleared only when the scheme
                                ' changes. Accounts of one scheme processed one after another keep
                                ' sharing them.
                                If mOldDepType = 0 Or Not (mOldDepType = objDeposit.Scheme) Then
                                    mOldDepType = objDeposit.Scheme
                                    vlngDailyScrollId = 0
                                    vlngTDBatchNumber = 0
                                End If
                                'For Interest indicator 2 do nothing as dates & amount should be
                                'same which is based on Value date and deposit amount
                                With objDeposit
                                    If .InterestIndicator = Enums.EnumClass.FDIntIndEnum.Cummulative Then
                                        dblPaidAmount = objDeposit.DepositAmount - IIf(IsDBNull(objDeposit.PartWithdrawal), 0, objDeposit.PartWithdrawal)
                                        ' For cumulative deposits, accumulated interest joins the
                                        ' principal, so 80000 plus 5000 accumulated is charged as
                                        ' 85000.
                                        dblPaidAmount = dblPaidAmount + .AccumulateInterest
                                    ElseIf .InterestIndicator = Enums.EnumClass.FDIntIndEnum.NonCumulative Then
                                        'No need to change
                                    End If
                                End With

                                ' intProvIntFrq becomes 1 only for monthly deposits with the
                                ' FromDayMonthYear reference. It is later passed as a Boolean to
                                ' GetInterest.
                                intProvIntFrq = 0
                                With objDeposit
                                    If (.InterestFrequency = Enums.EnumClass.FDIntFreqEnum.Monthly) _
                                     AndAlso (.InterestReference = Enums.EnumClass.IntRefEnum.FromDayMonthYear) Then
                                        intProvIntFrq = 1
                                    End If
                                    ' The start date begins as the provision date, or as the zero
                                    ' date when that is DBNull. The zero date then falls back to
                                    ' the deposit date below.
                                    datFDIntAppDate = CDate(IIf(IsDBNull(objDeposit.ProvisionDate), #12:00:00 AM#, objDeposit.ProvisionDate))
                                    If Not IsDBNull(objDeposit.ProvisionDate) Or Not IsDate(objDeposit.ProvisionDate) Then
                                    Else
                                        datFDIntAppDate = CDate(objDeposit.ProvisionDate)
                                    End If
                                    If Not IsNothing(datFDIntAppDate) Then
                                        If Not IsDate(datFDIntAppDate) OrElse datFDIntAppDate = #12:00:00 AM# Then
                                            datFDIntAppDate = CDate(objDeposit.DepositDate)
                                        End If
                                    Else
                                        datFDIntAppDate = CDate(objDeposit.DepositDate)
                                    End If
                                End With

                                ' On a first application (start equals deposit date), scheme
                                ' nature D under bank nature 11 moves a deposit made after the
                                ' 10th to the 1st of the next month. For example, 15 March becomes
                                ' 1 April, and the deposit is skipped if that is after IntDate.
                                If IsDBNull(objDeposit.ProvisionDate) Or CDate(datFDIntAppDate) = CDate(objDeposit.DepositDate) Then
                                    If (objAcType.SchemeNature = "D") And (GetBankNature() = 11) Then
                                        If (datFDIntAppDate.Day > 10) Then
                                            datFDIntAppDate = datFDIntAppDate.AddMonths(1)
                                            datFDIntAppDate = New Date(datFDIntAppDate.Year, datFDIntAppDate.Month, 1)
                                            If CDate(datFDIntAppDate) > IntDate Then
                                                Continue For
                                            End If
                                        End If
                                    End If
                                Else
                                    ' When interest was already provided, accrual restarts the day
                                    ' after the last provision date: provided to 31 March gives a
                                    ' start of 1 April.
                                    datFDIntAppDate = DateAdd(DateInterval.Day, 1, datFDIntAppDate)
                                End If

                                ' The end date is IntDate, unless the provision due date is
                                ' earlier, in which case the due date ends the period.
                                datIntEndDate = IntDate

                                If IsDBNull(CDate(objDeposit.ProvisionDueDate)) Or Not IsDate(objDeposit.ProvisionDueDate) Then
                                    datIntEndDate = IntDate
                                ElseIf IsDBNull(objDeposit.ProvisionDueDate) Or CDate(objDeposit.ProvisionDueDate) > IntDate Then
                                    datIntEndDate = IntDate
                                Else
                                    datIntEndDate = CDate(objDeposit.ProvisionDueDate)
                                End If

                                intNo = DateDiff(DateInterval.Day, datFDIntAppDate, IntDate)
                                'If the calculation is daily then no need to check the provision date as maturiy calculation is not done.
                                If CheckDateForCalculation(datFDIntAppDate, datIntEndDate, IntDate) Then

                                    If mvarDailyDepPayment And objAcType.SchemeNature = "D" Then
                                        ' For daily-payment schemes of nature D, the period is
                                        ' always measured from the deposit date, whatever was
                                        ' provided before.
                                        datFDIntAppDate = objDeposit.DepositDate
                                    End If

                                    ' The period is split into whole months, counted only when
                                    ' PeriodMonth is nonzero, and leftover days. For example, 1
                                    ' Jan to 15 Mar 2023 gives 2 months, a month-end of 1 Mar, and
                                    ' 14+1 = 15 leftover days.
                                    intCalcMnths = 0 : intLastCalcDays = 0
                                    datLastIntAppliedDate = datFDIntAppDate
                                    If objDeposit.PeriodMonth Then
                                        intCalcMnths = DateDiff(DateInterval.Month, datFDIntAppDate, datIntEndDate)
                                    End If
                                    If (intCalcMnths) Then datLastIntAppliedDate = DateAdd(DateInterval.Month, intCalcMnths, datFDIntAppDate)
                                    ' shtVar2 is the month length compared with the leftover days
                                    ' below. It comes from LDay for the end date's month and is
                                    ' forced to 29 for February in years divisible by 4.
                                    shtVar2 = LDay(DateAndTime.Month(datIntEndDate))
                                    If DateAndTime.Month(datIntEndDate) = 2 And DateAndTime.Year(datIntEndDate) Mod 4 = 0 Then
                                        shtVar2 = 29
                                    End If
                                    ' When the whole months land exactly on the end date, there
                                    ' are no leftover days.
                                    If (datLastIntAppliedDate <> datFDIntAppDate) And (datLastIntAppliedDate = (datIntEndDate)) Then
                                        intLastCalcDays = 0
                                    Else
                                        intLastCalcDays = DateDiff(DateInterval.Day, datLastIntAppliedDate, datIntEndDate) + 1
                                        ' Leftover days that are an exact multiple of shtVar2
                                        ' become one more month: 1 Apr to 30 Apr gives 0 months
                                        ' and 30 days, and with shtVar2 at 30 that turns into 1
                                        ' month and 0 days.
                                        If (intLastCalcDays Mod shtVar2) = 0 Then
                                            intCalcMnths = intCalcMnths + 1
                                            intLastCalcDays = intLastCalcDays - shtVar2
                                        End If
                                        ' Unless CummulativeNoncummulative is 1, any leftover days
                                        ' cause the whole period to be counted in days. 1 Jan to
                                        ' 15 Mar 2023 then becomes 0 months and 73+1 = 74 days.
                                        If (objAcType.CummulativeNoncummulative <> 1) Then
                                            If (intLastCalcDays) Then
                                                intLastCalcDays = DateDiff(DateInterval.Day, datFDIntAppDate, datIntEndDate) + 1
                                                intCalcMnths = 0
                                            End If
                                        End If
                                    End If
                                    ' A missing scheme nature ends the loop for every remaining
                                    ' deposit of the account, not just this one.
                                    If IsDBNull(objAcType.SchemeNature) Or IsNothing(objAcType.SchemeNature) Then Exit For
                                    If (objAcType.SchemeNature = "F" Or objAcType.SchemeNature = "R") Then

                                        intProvFreq = 0
                                    End If

                                    ' dblOpenDays holds an amount, not days. It starts from
                                    ' GetTotalIntAppliedInAcNo, has this deposit's interest added
                                    ' below, and that total is what the TDS checks and the limit
                                    ' test are given.
                                    dblOpenDays = GetTotalIntAppliedInAcNo(pAcNo)
                                    dblIntAmt = 0 : blnUpdateLastProvDate = False : IsLastDayOfYear = False
                                    ' IntcalcEndDate is set before any of the interest helpers
                                    ' below are called.
                                    IntcalcEndDate = datIntEndDate
                                    ' Natures D and R get their own helpers over the start and end
                                    ' dates. All other natures go through Maturity with the month
                                    ' and day split worked out above.
                                    If (objAcType.SchemeNature = "D" Or objAcType.SchemeNature = "R") Then
                                        If (objAcType.SchemeNature = "R") Then
                                            dblIntAmt = CalcRDDepInt(mvarBlnIsForPreMatPay, datFDIntAppDate, datIntEndDate)
                                            ' Outside bank nature 10, recurring interest is
                                            ' reduced by the anticipated interest. With 1200
                                            ' interest and 500 anticipated, 700 is applied and the
                                            ' anticipated amount is cleared. With 300 interest and
                                            ' 500 anticipated, 0 is applied and the anticipated
                                            ' amount stays.
                                            If Not (GetBankNature() = 10) And objDeposit.EnticipatedInterest > 0 Then
                                                If (dblIntAmt - objDeposit.EnticipatedInterest >= 0) Then
                                                    dblIntAmt = dblIntAmt - objDeposit.EnticipatedInterest
                                                    objDeposit.EnticipatedInterest = 0
                                                Else
                                                    dblIntAmt = 0
                                                End If
                                            End If
                                        Else
                                            dblIntAmt = CalcDailyDepInt(mvarBlnIsForPreMatPay, datFDIntAppDate, datIntEndDate)
                                        End If
                                    Else
                                        If (IsFloatingFD = 1) Then
                                            Dim dblFloatRate As Single
                                            ' Floating-rate deposits use the rate that
                                            ' GetFloatRateForDatenPatNo returns for IntDate
                                            ' instead of the deposit's stored rate.
                                            dblFloatRate = GetFloatRateForDatenPatNo(objDeposit.InterestPattern, objDeposit.DepositDate, objDeposit.DepositAmount, objDeposit.PeriodDays, objDeposit.PeriodMonth, IntDate)
                                            dblIntAmt = Maturity(dblPaidAmount, intCalcMnths, intLastCalcDays, datFDIntAppDate, datIntEndDate, CSng(dblFloatRate), objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, blnUpdateLastProvDate, False)
                                        Else
                                            IsLastDayOfYear = False

                                            ' On a first application, indicator 2 with both months
                                            ' and days nonzero switches to a plain day count, end
                                            ' day excluded. Otherwise, when the provision date
                                            ' falls in IntDate's year, it switches to an inclusive
                                            ' day count with IsLastDayOfYear set. Either way
                                            ' Maturity gets an end date one day later.
                                            If (datFDIntAppDate = objDeposit.DepositDate) Then
                                                If objDeposit.InterestIndicator = 2 Then
                                                    If Not intCalcMnths = 0 And Not intLastCalcDays = 0 Then
                                                        intLastCalcDays = DateDiff(DateInterval.Day, datFDIntAppDate, datIntEndDate)
                                                        intCalcMnths = 0
                                                    End If
                                                Else
                                                    If (DateAndTime.Year(CDate(objDeposit.ProvisionDate)) = DateAndTime.Year(IntDate)) Then
                                                        intLastCalcDays = DateDiff(DateInterval.Day, datFDIntAppDate, datIntEndDate) + 1
                                                        intCalcMnths = 0
                                                        IsLastDayOfYear = True
                                                    End If
                                                End If
                                                dblIntAmt = Maturity(dblPaidAmount, intCalcMnths, intLastCalcDays, datFDIntAppDate, DateAndTime.DateAdd(DateInterval.Day, 1, datIntEndDate), objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, blnUpdateLastProvDate, IsLastDayOfYear)
                                            Else
                                                dblIntAmt = Maturity(dblPaidAmount, intCalcMnths, intLastCalcDays, datFDIntAppDate, datIntEndDate, objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, blnUpdateLastProvDate, False)
                                            End If
                                        End If

                                        ' When blnUpdateLastProvDate is set, the interest becomes
                                        ' what remains up to maturity: 110000 maturity less 100000
                                        ' deposit less 8000 already recorded gives 2000.
                                        If blnUpdateLastProvDate Then dblIntAmt = objDeposit.MaturityAmount - objDeposit.DepositAmount - objDeposit.InterestAmount
                                    End If
                                    dblOpenDays = dblOpenDays + dblIntAmt
                                    dblTDSAmt = 0 : decTDSLimit = 0
                                    ' Projection runs with mVarIsTDSRateDirect use
                                    ' IsTDSProjectionApplicable, which also takes the branch code;
                                    ' every other case uses IsTDSApplicable.
                                    If (mVarIsTDSRateDirect) And IsForTDSProjection Then
                                        If (IsTDSProjectionApplicable(pAcNo, dblOpenDays, dblIntRate, objDeposit.DepositNumber, False, decTDSLimit, gBranchCode(pAcNo), dblIntAmt)) Then
                                            ' With YearlyTax nonzero, tax is charged on this
                                            ' interest alone. Otherwise FiscalAmount is added
                                            ' first: 4000 interest plus 6000 fiscal at 10 gives
                                            ' 1000 TDS, rounded to two places and added to the
                                            ' branch total vCurBrTaxPaid.
                                            If objDeposit.YearlyTax <> 0 Then
                                                dblTDSAmt = CType(dblIntAmt * dblIntRate / 100, Decimal)
                                            Else
                                                dblTDSAmt = CType((dblIntAmt + objDeposit.FiscalAmount) * dblIntRate / 100, Decimal)
                                            End If
                                            dblTDSAmt = RoundOff(dblTDSAmt, 2)
                                            vCurBrTaxPaid = vCurBrTaxPaid + dblTDSAmt
                                            blnIsTDSApplicable = True
                                        Else
                                            dblTDSAmt = 0
                                            blnIsTDSApplicable = False
                                        End If
                                    Else
                                        If (IsTDSApplicable(pAcNo, dblOpenDays, dblIntRate, objDeposit.DepositNumber, False, decTDSLimit, dblIntAmt)) Then
                                            If objDeposit.YearlyTax <> 0 Then
                                                dblTDSAmt = CType(dblIntAmt * dblIntRate / 100, Decimal)
                                            Else
                                                dblTDSAmt = CType((dblIntAmt + objDeposit.FiscalAmount) * dblIntRate / 100, Decimal)
                                            End If
                                            dblTDSAmt = RoundOff(dblTDSAmt, 2)
                                            vCurBrTaxPaid = vCurBrTaxPaid + dblTDSAmt
                                            blnIsTDSApplicable = True
                                        Else
                                            dblTDSAmt = 0
                                            blnIsTDSApplicable = False
                                        End If
                                    End If
                                    ' Projection rows are written in three cases: tax applies and
                                    ' is nonzero, the running total has reached decTDSLimit, or
                                    ' neither. When YearlyTax is zero, the first two recompute tax
                                    ' on interest plus FiscalAmount, and the third records zero
                                    ' tax.
                                    If (blnIsTDSApplicable And (dblTDSAmt <> 0) And IsForTDSProjection) Then
                                        If (objDeposit.YearlyTax <> 0) Then
                                            objTDSProjection.InterestAmount = dblIntAmt
                                        Else
                                            dblTDSAmt = CType((dblIntAmt + objDeposit.FiscalAmount) * dblIntRate / 100, Decimal)
                                            dblTDSAmt = RoundOff(dblTDSAmt, 2)
                                            objTDSProjection.InterestAmount = dblIntAmt + objDeposit.FiscalAmount
                                        End If
                                        With objTDSProjection
                                            .Acno = pAcNo
                                            .DepositNumber = objDeposit.DepositNumber
                                            .BranchCode = objDeposit.BranchCode
                                            .FromDate = objDeposit.ProvisionDate
                                            .ToDate = IntDate
                                            .TDSAmount = dblTDSAmt
                                            .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                                        End With
                                    ElseIf (IsForTDSProjection And (dblOpenDays >= decTDSLimit)) Then
                                        If (objDeposit.YearlyTax <> 0) Then
                                            objTDSProjection.InterestAmount = dblIntAmt
                                        Else
                                            dblTDSAmt = CType((dblIntAmt + objDeposit.FiscalAmount) * dblIntRate / 100, Decimal)
                                            dblTDSAmt = RoundOff(dblTDSAmt, 2)
                                            objTDSProjection.InterestAmount = dblIntAmt + objDeposit.FiscalAmount
                                        End If
                                        With objTDSProjection
                                            .Acno = pAcNo
                                            .DepositNumber = objDeposit.DepositNumber
                                            .BranchCode = objDeposit.BranchCode
                                            .FromDate = objDeposit.ProvisionDate
                                            .ToDate = IntDate
                                            .TDSAmount = dblTDSAmt
                                            .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                                        End With
                                    ElseIf IsForTDSProjection Then
                                        If (objDeposit.YearlyTax <> 0) Then
                                            objTDSProjection.InterestAmount = dblIntAmt
                                        Else
                                            dblTDSAmt = 0
                                            objTDSProjection.InterestAmount = dblIntAmt + objDeposit.FiscalAmount
                                        End If
                                        With objTDSProjection
                                            .Acno = pAcNo
                                            .DepositNumber = objDeposit.DepositNumber
                                            .BranchCode = objDeposit.BranchCode
                                            .FromDate = objDeposit.ProvisionDate
                                            .ToDate = IntDate
                                            .TDSAmount = dblTDSAmt
                                            .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                                        End With
                                    End If

                                    ' Only when PartyEffect is set are entries posted and the
                                    ' deposit record saved. Without it, a deposit still
                                    ' contributes to the events, branch totals, projection rows
                                    ' and printed lines below.
                                    If (PartyEffect) Then
                                        lngCustAcNo = objDeposit.Acno()
                                        dblLastProvAmt = 0
                                        dbrDeposits = Nothing
                                        If dblTDSAmt > 0 Then
                                            datIntStartDate = WorkingDate
                                            ' sh1 counts days from WorkingDate to maturity and is
                                            ' split into 30-day blocks: 95 days gives sh2 = 3 and
                                            ' sh1 = 5. For day-only terms (PeriodMonth 0), sh1
                                            ' returns to the full 95.
                                            sh1 = DateDiff(DateInterval.Day, datIntStartDate, objDeposit.MaturityDate)
                                            sh2 = Int(sh1 / 30)
                                            sh1 = sh1 - (sh2 * 30)
                                            If ((objDeposit.PeriodMonth = 0) And (objDeposit.PeriodDays > 0)) Then sh1 = sh1 + (sh2 * 30)
                                            ' GetInterest is given the TDS amount as its
                                            ' principal. The result, dblLastProvAmt, is passed on
                                            ' to UpdateDepositMst, and it stays zero when no tax
                                            ' was deducted.
                                            dblLastProvAmt = objDeposit.GetInterest(IIf(UCase(objAcType.SchemeNature) = "R", Enums.EnumClass.TDNatureEnum.RecurringDeposit, Enums.EnumClass.TDNatureEnum.FixedDeposit), objDeposit.Scheme, dblTDSAmt, sh2, sh1, datIntStartDate, objDeposit.MaturityDate, objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, CBool(intProvIntFrq), CDec(objDeposit.InstallmentAmount), False, True, "", False, 0, 0)
                                            ' Closed deposits are fetched for recovery only when
                                            ' this deposit has tax deducted, so dbrDeposits stays
                                            ' Nothing otherwise.
                                            dbrDeposits = GetAllClosedDepositForTDScalc(objDeposit.Acno, CDec(dblIntRate))
                                        End If
                                        ' Non-cumulative interest is posted through ECS with its
                                        ' reference when IntThroughECS is set, and otherwise with
                                        ' the lien flag. Cumulative interest is posted without
                                        ' either and passes the interest itself as the distributed
                                        ' amount. In both paths the deposit record is saved before
                                        ' any TDS is posted.
                                        If objDeposit.InterestIndicator = Enums.EnumClass.FDIntIndEnum.NonCumulative Then
                                            If objDeposit.IntThroughECS Then
                                                PostForCummPartyApply(lngCustAcNo, dblIntAmt, objDeposit.BranchCode, 0, True, False, 0, dblTDSAmt, True, objDeposit.ECSRefAuto, 0, False)
                                            Else
                                                PostForCummPartyApply(lngCustAcNo, dblIntAmt, objDeposit.BranchCode, 0, True, False, 0, dblTDSAmt, False, 0, 0, objDeposit.Lien)
                                            End If

                                            UpdateDepositMst(datIntEndDate, dblIntAmt, 1, blnIsTDSApplicable, dblTDSAmt, dblLastProvAmt, vnTotDistAmt, 0)
                                            objDeposit.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                                        Else
                                            PostForCummPartyApply(lngCustAcNo, dblIntAmt, objDeposit.BranchCode, 0, False, False, 0, dblTDSAmt, False, 0, 0, False)
                                            UpdateDepositMst(datIntEndDate, dblIntAmt, 1, blnIsTDSApplicable, dblTDSAmt, dblLastProvAmt, dblIntAmt, 0)
                                            objDeposit.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                                        End If
                                        If blnUpdateLastProvDate Then
                                        Else
                                            dblMatAmt = Maturity(dblPaidAmount, intCalcMnths, intLastCalcDays, datFDIntAppDate, datIntEndDate, objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, blnUpdateLastProvDate, False)
                                        End If
                                        If dblTDSAmt > 0 Then
                                            objAccounts = New bAccounts
                                            ' Tax is debited from TDSFromAcNo only when it is set
                                            ' and loads as a valid account. An invalid account
                                            ' falls back to the deposit's own account. If the
                                            ' record does not load, lngCustAcNo keeps the value it
                                            ' already holds, which is the deposit's own account on
                                            ' this first lookup.
                                            If Not (IsDBNull(objDeposit.TDSFromAcNo)) And (objDeposit.TDSFromAcNo <> 0) Then
                                                If objAccounts.GetRecord(objDeposit.TDSFromAcNo, Nothing, 0, 0, True, True) Then
                                                    If objAccounts.IsValidAccount Then
                                                        lngCustAcNo = objDeposit.TDSFromAcNo
                                                    Else
                                                        lngCustAcNo = objDeposit.Acno()
                                                    End If
                                                End If
                                            Else
                                                lngCustAcNo = objDeposit.Acno()
                                            End If

                                            ' The branch used is the loaded account's branch when
                                            ' it is nonzero, and the deposit's branch otherwise.
                                            PostForCummPartyApply(lngCustAcNo, dblTDSAmt, IIf(objAccounts.BranchCode = 0, objDeposit.BranchCode, objAccounts.BranchCode), 1, False, False, 0, 0, False, 0, 0, False)
                                            PostForCummPaidApply(lngCustAcNo, dblTDSAmt, IIf(objAccounts.BranchCode = 0, objDeposit.BranchCode, objAccounts.BranchCode), Enums.EnumClass.TrnFDOptionEnum.FDPayment, Enums.EnumClass.TrnFDOptionEnum.TDSTrn, dblIntRate, False)
                                            If (objDeposit.YearlyTax <> 0) Then
                                                AddRecToTDSMaster(dblIntAmt, dblTDSAmt, dblIntRate)
                                            Else
                                                AddRecToTDSMaster(dblIntAmt + objDeposit.FiscalAmount, dblTDSAmt, dblIntRate)
                                            End If
                                        End If

                                        'Insert tds data into InterestProjection table.
                                        If Not IsNothing(dbrDeposits) Then
                                            For Each rowData In dbrDeposits.Rows
                                                ' A closed deposit's TDS is recovered here only when
                                                ' it is nonzero and below the net interest left.
                                                ' Because dblTDSAmt grows with each recovery, the
                                                ' limit shrinks: with 5000 interest and 500 TDS a
                                                ' row must be under 4500, and after a 300 row the
                                                ' next must be under 4200.
                                                If ((Val(rowData("TDSAmt") & "")) <> 0) And _
                                                   ((Val(rowData("TDSAmt") & "")) < (dblIntAmt - dblTDSAmt)) Then
                                                    ' The payer account is chosen the same way as above
                                                    ' for each recovered row. When the record does not
                                                    ' load, lngCustAcNo keeps whatever the previous
                                                    ' selection left in it.
                                                    If Not (IsDBNull(objDeposit.TDSFromAcNo)) And (objDeposit.TDSFromAcNo <> 0) Then
                                                        If objAccounts.GetRecord(objDeposit.TDSFromAcNo, Nothing, 0, 0, True, True) Then
                                                            If objAccounts.IsValidAccount Then
                                                                lngCustAcNo = objDeposit.TDSFromAcNo
                                                            Else
                                                                lngCustAcNo = objDeposit.Acno()
                                                            End If
                                                        End If
                                                    Else
                                                        lngCustAcNo = objDeposit.Acno()
                                                    End If
                                                    PostForCummPartyApplyForCloseAc(lngCustAcNo, Val(rowData("TDSAmt") & ""), IIf(objAccounts.BranchCode = 0, objDeposit.BranchCode, objAccounts.BranchCode), 1, False, False, 0, 0, False, 0, Val(rowData("AcNo") & ""), Val(rowData("DepositNo") & ""))
                                                    PostForCummPaidApplyForTDSCloseAc(lngCustAcNo, Val(rowData("TDSAmt") & ""), IIf(objAccounts.BranchCode = 0, objDeposit.BranchCode, objAccounts.BranchCode), Enums.EnumClass.TrnFDOptionEnum.FDPayment, Enums.EnumClass.TrnFDOptionEnum.TDSTrn, dblIntRate, False, Val(rowData("AcNo") & ""), Val(rowData("DepositNo") & ""))
                                                    dblTDSAmt = dblTDSAmt + Val(rowData("TDSAmt") & "")
                                                    ' Each recovered row is marked with the amount, the
                                                    ' paying account and deposit, and WorkingDate, so
                                                    ' the table written back below shows where the tax
                                                    ' came from.
                                                    rowData("TDSPaid") = Val(rowData("TDSAmt") & "")
                                                    rowData("PayAcNo") = objDeposit.Acno
                                                    rowData("PayDepNo") = objDeposit.DepositNumber
                                                    rowData("TDSPaidDate") = WorkingDate
                                                    If Val(rowData("TDSAmt") & "") > 0 Then
                                                        With objDeposit
                                                            ' A positive recovered amount raises both
                                                            ' CummulativeTax and TDSReceived and saves the
                                                            ' deposit record once for each row.
                                                            .CummulativeTax = .CummulativeTax + Val(rowData("TDSAmt") & "")
                                                            .TDSReceived = .TDSReceived + Val(rowData("TDSAmt") & "")
                                                        End With
                                                        objDeposit.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                                                        AddRecToTDSMaster(Val(rowData("IntAmt") & ""), Val(rowData("TDSAmt") & ""), dblIntRate)
                                                    End If
                                                End If
                                            Next
                                            objInterestProjection = New Solroza.Banking.CBS.CBSData.dInterestProjection
                                            ' The whole closed-deposit table is written back after
                                            ' the loop, including rows that were not recovered.
                                            objInterestProjection.InsertUpdateRecord(dbrDeposits)
                                            objInterestProjection = Nothing
                                        End If


                                    End If

                                    ' These events and branch totals run for every deposit that
                                    ' reaches this point, whether or not PartyEffect posted
                                    ' anything. vCurIntDue and vCurIntOpen both take the deposit's
                                    ' InterestAmount.
                                    RaiseEvent InfoMsg(" A/c " & pAcNo & " Application = " & CStr(dblIntAmt))
                                    RaiseEvent ApplProvAcAmount(pAcNo, Enums.EnumClass.TrnFDOptionEnum.FDProvision, objDeposit.DepositNumber, dblIntAmt)
                                    vCurBrPaidInt = vCurBrPaidInt + dblIntAmt
                                    vCurDepProduct = vCurDepProduct + Math.Round(objDeposit.DepositAmount, 2)
                                    vCurIntDue = vCurIntDue + Math.Round(objDeposit.InterestAmount, 2)
                                    vCurIntProv = vCurIntProv + Math.Round(dblIntAmt, 2)
                                    vCurIntOpen = vCurIntOpen + Math.Round(objDeposit.InterestAmount, 2)
                                    ' A projection row is written only when this deposit's own
                                    ' interest is nonzero.
                                    If Not (Math.Round(dblIntAmt, 2) = 0) And Not (IsForTDSProjection) And mvarFromDatacenter Then
                                        'Insert data for project Interest.
                                        With objInterestProjectionDtl
                                            .Acno = pAcNo
                                            .DepositNumber = objDeposit.DepositNumber
                                            .BranchCode = objDeposit.BranchCode
                                            ' FromDate records ProvisionDate from objDeposit, not
                                            ' the computed start date, which on later applications
                                            ' is one day after the last provision date.
                                            .FromDate = objDeposit.ProvisionDate
                                            .ToDate = IntDate
                                            .InterestAmount = dblIntAmt
                                            .TDSAmount = dblTDSAmt
                                            .DueInterest = objDeposit.InterestAmount
                                            .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                                        End With
                                    End If
                                    With objDeposit
                                        ' vCurIntProv is a running branch total, so once any
                                        ' earlier deposit had interest, later deposits with zero
                                        ' interest are printed too.
                                        If Not (vCurIntProv = 0) Then
                                            strCustString = ""
                                            mvarRecordCntr = mvarRecordCntr + 1
                                            ' The counter is right-aligned in six columns plus a
                                            ' space, so record 42 prints as four spaces, then 42,
                                            ' then a space.
                                            mvarRecordCntr = VB6.Format(mvarRecordCntr, "###")
                                            strCustString = Space(6 - Len(CStr(mvarRecordCntr))) & CStr(mvarRecordCntr) & " "
                                            If dblCustNo = (.Acno()) Then
                                                strStartDayString = Space(27)
                                            Else
                                                ' The name column is 27 wide: the name is cut to 27
                                                ' characters or padded with spaces, and left blank
                                                ' when dblCustNo already equals this deposit's
                                                ' account number.
                                                strStartDayString = Left(strActName, 27)
                                            End If
                                            strCustString = strCustString & strStartDayString & Space(27 - Len(strStartDayString)) & " "
                                            strStartDayString = Left(.ReceiptNumber, 10)
                                            strCustString = strCustString & Left(strStartDayString, 10) & Space(10 - Len(strStartDayString)) & " "
                                            strCustString = strCustString & CStr(.InterestFrequency) & " "
                                            strCustString = strCustString & IIf(.InterestIndicator = Enums.EnumClass.FDIntIndEnum.Cummulative, "Cumm", "NonC") & " "
                                            strCustString = strCustString & .DepositDate()
                                            ' Amount columns are right-aligned to 15 characters
                                            ' with two decimals: 80000 prints as 80000.00 after
                                            ' seven spaces.
                                            strCustString = strCustString & Space(15 - Len(VB6.Format(dblPaidAmount, "############.00"))) & VB6.Format(dblPaidAmount, "############.00") & " "
                                            strCustString = strCustString & Space(15 - Len(VB6.Format(.InterestAmount, "############.00"))) & VB6.Format(.InterestAmount, "############.00") & " "
                                            ' Interest is rounded only for printing; the postings,
                                            ' events and totals above used the unrounded value.
                                            dblIntAmt = Math.Round(dblIntAmt, 2)
                                            strCustString = strCustString & Space(15 - Len(VB6.Format(dblIntAmt, "############.00"))) & VB6.Format(dblIntAmt, "############.00") & " "
                                            strCustString = strCustString & Space(15 - Len(VB6.Format(.InterestAmount, "############.00"))) & VB6.Format(.InterestAmount, "############.00") & " "
                                            strCustString = strCustString & Space(13 - Len(VB6.Format(.MaturityAmount, "##########.00"))) & VB6.Format(.MaturityAmount, "############.00") & " "

                                            RaiseEvent PrintData(strCustString)
                                            ' On the second line the first printed deposit shows
                                            ' account/deposit, and later ones show only the
                                            ' deposit number, right-aligned in 20 columns.
                                            If dblCustNo = pAcNo Then
                                                strCustString = CStr(.DepositNumber())
                                                strCustString = Space(20 - Len(strCustString)) & strCustString
                                            Else
                                                strCustString = CStr(.Acno()) & "/" & CStr(.DepositNumber())
                                                strCustString = Space(20 - Len(strCustString)) & strCustString
                                            End If

                                            ' Frequency is printed as a fixed day count (30, 90,
                                            ' 180 or 365) in 22 columns. Any other frequency adds
                                            ' nothing, so the later columns shift left.
                                            If objDeposit.InterestFrequency = Enums.EnumClass.FDIntFreqEnum.Monthly Then
                                                strCustString = strCustString & Space(22 - Len(CStr(30))) & 30 & " "
                                            ElseIf objDeposit.InterestFrequency = Enums.EnumClass.FDIntFreqEnum.Quarterly Then
                                                strCustString = strCustString & Space(22 - Len(CStr(90))) & 90 & " "
                                            ElseIf objDeposit.InterestFrequency = Enums.EnumClass.FDIntFreqEnum.HalfYearly Then
                                                strCustString = strCustString & Space(22 - Len(CStr(180))) & 180 & " "
                                            ElseIf objDeposit.InterestFrequency = Enums.EnumClass.FDIntFreqEnum.Yearly Then
                                                strCustString = strCustString & Space(22 - Len(CStr(365))) & 365 & " "
                                            End If
                                            strCustString = strCustString & Space(16 - Len(CStr(datFDIntAppDate))) & datFDIntAppDate & " "
                                            ' Open days count both ends, so 1 Apr to 30 Apr prints
                                            ' as 30.
                                            lngOpenDays = DateDiff(DateInterval.Day, datFDIntAppDate, datIntEndDate) + 1
                                            strCustString = strCustString & Space(5 - Len(CStr(lngOpenDays))) & lngOpenDays & " "
                                            ' The rate is padded to six characters and the padding
                                            ' is kept at zero or more, so 7.5 prints as three
                                            ' spaces and 7.5%.
                                            strCustString = strCustString & Space(CInt(IIf(6 - Len(CStr(.InterestRate)) < 0, 0, 6 - Len(CStr(.InterestRate))))) & .InterestRate & "% "
                                            ' The TDS column shows dblTDSAmt after any
                                            ' closed-deposit recoveries were added to it, not only
                                            ' this deposit's own tax.
                                            strStartDayString = VB6.Format(dblTDSAmt, "#########0.00")
                                            strCustString = strCustString & Space(49 - Len(strStartDayString)) & strStartDayString & " "
                                            strCustString = strCustString & Space(13 - Len(CStr(.MaturityDate()))) & CStr(.MaturityDate()) & " "
                                            ' Once set, dblCustNo makes every later deposit of
                                            ' this call print with a blank name and only its
                                            ' deposit number.
                                            dblCustNo = pAcNo
                                            RaiseEvent PrintData(strCustString)
                                        End If
                                    End With
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            objTDSProjection = Nothing
            Return Nothing
        Catch ex As Exception
            ' Every error is rethrown through LANVOVEXError with this method's name and g_modName.
            Throw LANVOVEXError(ex, "ApplyIntForAc", g_modName)
        End Try
    End Function

End Class
