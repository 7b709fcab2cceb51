' Computes the interest provision for the deposits listed under one account number, up to IntDate.
' Depending on the run mode, it then posts the provision, applies TDS, records a projection,
' prints report lines and updates each deposit record. CalcProvForAc lists the account's deposits
' through bDepositMaster.GetList and loads each one with GetRecord. For each deposit that passes
' the filters, it finds a period start and end, splits that span into whole months and days, and
' picks a calculator from the account type's scheme nature. Totals build up in shared class fields
' such as vCurIntProv and vCurBrProvision, and results reach callers through the InfoMsg,
' ApplProvAcAmount and PrintData events.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums

Partial Public Class bFDInteresEVBEFEN
	Inherits BusinessCommon
	

	'------ Global values for Reports---
	'---- Record counter for reports ----------
	
    Public Function CalcProvForAc(ByVal pAcNo As Double) As Object
        ' On success the function returns Nothing; its results are the events it raises, the
        ' postings it calls and the shared totals it adds to. Any exception is wrapped by
        ' LANVOVEXError with the label CalculateInt and thrown, so a failure on one deposit stops
        ' the rest of the account's deposits.
        Try

            ' vCurDBP holds the tax deducted on the current deposit's provision. It is assigned
            ' only in the day-begin branch, so elsewhere it keeps its default of 0 when the
            ' projection record is written.
            Dim vCurDBP As Double
            ' Running total of rounded provisions across this account's deposits in this call. It
            ' is never reset per deposit, so IsTDSApplicable sees the cumulative amount.
            Dim dynVCurDBTotal As Double

            Dim vCurDISTax As Single

            Dim vblnTDSApply As Boolean
            Dim vCurProv As Double

            Dim rsDep As DataTable
            Dim objAcData As bAccounts

            Dim vProvAmount As Decimal
            Dim vIntPeriodForProv As Long
            Dim OpMonth As Short
            Dim OpDay As Short
            Dim PostProv As Short
            Dim vInterestReference As Short
            Dim nFd As DateTime
            Dim vDepMaturedValue As Decimal
            Dim ToDate As Date
            Dim vblnIsForPostMaturity As Boolean
            ' Account number of the last printed report line, starting at 0. Later lines for the
            ' same account blank the name and show only the deposit number.
            Dim vlngLastAcNo As Double
            Dim vlngPostAcNo As Double

            Dim dtAccountList As DataTable

            Dim tmpStr As String
            Dim tmpOpACNarr As String

            Dim nTempIntDate As DateTime
            objAcData = New bAccounts
            rsDep = New DataTable
            objAcData = New bAccounts
            ' objAcType is created only when absent, and no record is loaded into it here. Its
            ' scheme nature and cumulative flag are read as the object already holds them.
            If objAcType Is Nothing Then
                objAcType = New bAccountType
            End If

            objDeposit = New bDepositMaster
            Dim objIntProj As New bInterestProjection
            ' Each row of the list carries the deposit number in column index 7, which the loop
            ' converts to Short.
            dtAccountList = objDeposit.GetList(pAcNo)
            objAcData.GetRecord(pAcNo, , 0)
            For i As Integer = 0 To dtAccountList.Rows.Count - 1

                Dim depNo As Short = dtAccountList.Rows(i).Item(7)

                ' Reset for every deposit because UpdateDepositMst receives it in the day-begin
                ' branch.
                vnTotDistAmt = 0D
                If mvarIsAcRangeActive = True Then
                    ' The range is inclusive: with from 3 and to 5, deposits 3, 4 and 5 are
                    ' processed.
                    If depNo < CShort(Me.mvarFromDeposit) Or depNo > CShort(Me.mvarToDeposit) Then
                        Continue For
                    End If
                End If

                'Get the Deposit Record to be processed
                If objDeposit.GetRecord(pAcNo, depNo) = True Then

                    ' Deposits are skipped when the forward cheque flag is 1, when they have no
                    ' deposit date, or when they were opened after IntDate.
                    If objDeposit.IsFwdChqIssued = 1 Then
                        Continue For
                    End If

                    If IsDateNull(objDeposit.DepositDate) = True Then
                        Continue For
                    End If
                    If objDeposit.DepositDate > IntDate Then
                        Continue For
                    End If

                    'This assignment is shifted from Top to down because to reset it each time for each a/c
                    vDepMaturedValue = CDec(objDeposit.DepositAmount - IIf(IsDBNull(objDeposit.PartWithdrawal) = False, objDeposit.PartWithdrawal, 0))
                    ' vDepMaturedValue, set just above, is the principal used for interest. A
                    ' deposit of 10000 with 2000 part-withdrawn gives 8000, and a null part
                    ' withdrawal counts as 0.
                    vlngDailyScrollId = 0

                    With objDeposit
                    PostProv = .InterestReference
                    'Set the InterestFrom And Interest To date
                    'Date from which the calculation of Interest would start
                    'Run a check to see if the account is due for interest calculation
                    If (IsDateNull(objDeposit.ProvisionDate) = False) Then
                        ' The period starts the day after the last provision, so that day is not
                        ' counted twice: a provision to 31 Mar starts the new period on 1 Apr.
                        nFd = DateAdd(DateInterval.Day, 1, objDeposit.ProvisionDate)
                    ElseIf (IsDateNull(objDeposit.DepositDate) = False) Then
                        nFd = objDeposit.DepositDate
                    End If

                    ' Every branch of the following check sets IntDate, so only an earlier
                    ' maturity date moves ToDate.
                    ToDate = IntDate
                    If IsDateNull(objDeposit.ProvisionDueDate) = True Then
                        ToDate = IntDate
                    ElseIf CDate(objDeposit.ProvisionDueDate) >= IntDate Then
                        ToDate = IntDate
                    Else
                        ToDate = IntDate
                    End If

                    If IsDBNull(objDeposit.MaturityDate) = True Then
                        GoTo continue_at_noMaturityDate
                    End If

                    ' The period is capped at maturity: with IntDate 30 Jun and maturity 15 Jun,
                    ' ToDate becomes 15 Jun. A null maturity date leaves ToDate at IntDate.
                    If CDate(objDeposit.MaturityDate) >= ToDate Then
                        GoTo continue_at_noMaturityDate
                    Else
                        ToDate = objDeposit.MaturityDate
                    End If


continue_at_noMaturityDate:
                    ' In day-begin mode, CheckDateForCalculation decides from nFd, ToDate and
                    ' IntDate whether this deposit is due now; otherwise it is skipped.
                    If vblnIsCalledFromDayBegin = True Then
                        'It is called from DayBegin
                        If CheckDateForCalculation(nFd, ToDate, IntDate) = False Then
                            Continue For
                        End If
                    End If

                    OpMonth = 0
                    OpDay = 0
                    nTempIntDate = nFd
                    ' When PeriodMonth is 0, OpMonth stays 0 and the whole span is counted later
                    ' as days.
                    If objDeposit.PeriodMonth <> 0 Then
                        ' Whole months from nFd whose anniversary does not pass ToDate. For
                        ' example, 31 Jan to 1 Feb counts as 0.
                        OpMonth = DateDiff(DateInterval.Month, nFd, ToDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                    End If
                    If OpMonth <> 0 Then
                        nTempIntDate = DateAdd(DateInterval.Month, OpMonth, nFd)
                        ' DateDiff counts month boundaries, so the anniversary can pass ToDate.
                        ' With nFd 20 Jan and ToDate 10 Mar, DateDiff gives 2 and 20 Mar is past
                        ' 10 Mar, so OpMonth becomes 1 and nTempIntDate becomes 20 Feb.
                        If nTempIntDate > ToDate Then
                            OpMonth = OpMonth - 1
                            nTempIntDate = DateAdd(DateInterval.Month, OpMonth, nFd)
                        End If
                    End If

                    ' pSInt starts as the value LDay gives for ToDate's month. It becomes 29 in
                    ' February of a year divisible by 4, and it is the divisor used below to roll
                    ' days into a month.
                    Dim pSInt As Short = LDay(Month(ToDate))

                    If ((Month(ToDate) = 2) And (Year(ToDate) Mod 4 = 0)) Then
                        pSInt = 29
                    End If
                    'Check Interest Date against InterestDate
                    If (nTempIntDate <> nFd) And (nTempIntDate = ToDate) Then
                        OpDay = 0
                    Else
                        ' Days are counted inclusively from the last anniversary: 20 Feb to 10 Mar
                        ' in a 28-day February gives 18 + 1 = 19.
                        OpDay = DateDiff(DateInterval.Day, nTempIntDate, ToDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        ' Only one month is moved: 30 days with pSInt 30 gives one more month and
                        ' 0 days, while 60 days gives one more month and 30 days.
                        If OpDay > 0 AndAlso OpDay Mod pSInt = 0 Then
                            OpMonth = OpMonth + 1
                            OpDay = OpDay - pSInt
                        End If
                        ' When the cumulative flag is not 1, months are dropped and the whole span
                        ' is counted in days from nFd. For 1 Apr to 30 Jun that is 91 days, or 90
                        ' for a matured deposit, which excludes the end day.
                        If objAcType.CummulativeNoncummulative <> 1 Then
                            If objDeposit.IsMatured = True Then
                                OpDay = DateDiff(DateInterval.Day, nFd, ToDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                            Else
                                OpDay = DateDiff(DateInterval.Day, nFd, ToDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                            End If
                            OpMonth = 0
                        End If
                    End If

                    ' A deposit with nothing left to provide is skipped.
                    If (OpDay <= 0) And (OpMonth <= 0) Then Continue For

                    ' Exit For rather than Continue For: a missing scheme nature ends processing
                    ' of every remaining deposit of this account.
                    If (IsDBNull(objAcType.SchemeNature) = True) Or (IsNothing(objAcType.SchemeNature) = True) Then
                        Exit For
                    End If

                    If objAcType.SchemeNature = "F" Or objAcType.SchemeNature = "R" Then
                        vInterestReference = 0
                    End If

                    ' Schemes D and R use their own calculators, which take the premature-payment
                    ' flag and the two dates. Every other scheme goes through Maturity with the
                    ' month and day split.
                    If objAcType.SchemeNature = "D" Or objAcType.SchemeNature = "R" Then
                        If objAcType.SchemeNature = "R" Then
                            vProvAmount = CalcRDDepInt(mvarBlnIsForPreMatPay, nFd, ToDate)
                        Else
                            vProvAmount = CalcDailyDepInt(mvarBlnIsForPreMatPay, nFd, ToDate)
                        End If
                    Else
                        ' When the period starts on the deposit date, Maturity gets ToDate plus
                        ' one day as the end date. For interest indicator 2 with both months and
                        ' days, the span is first recounted as days from nFd, excluding ToDate.
                        If nFd = CDate(objDeposit.DepositDate) Then
                            If objDeposit.InterestIndicator = 2 Then
                                If OpMonth <> 0 And OpDay <> 0 Then
                                    OpDay = DateDiff(DateInterval.Day, nFd, ToDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                                    OpMonth = 0
                                End If
                            End If
                            vProvAmount = Maturity(vDepMaturedValue, OpMonth, OpDay, nFd, DateAdd(DateInterval.Day, 1, ToDate), objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, vblnIsForPostMaturity)
                        Else
                            vProvAmount = Maturity(vDepMaturedValue, OpMonth, OpDay, nFd, ToDate, objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, vblnIsForPostMaturity)
                        End If
                    End If
                    
                    ' In post-maturity mode, the provision becomes what is still unbooked:
                    ' maturity 11000 less deposit 10000 less booked interest 600 gives 400.
                    If vblnIsForPostMaturity = True Then
                        vProvAmount = .MaturityAmount - .DepositAmount - .InterestAmount
                    End If

                    ' These class-level totals add each deposit's figures rounded to two decimals.
                    ' vCurIntDue and vCurIntOpen both add the booked interest amount.
                    vCurDepProduct = vCurDepProduct + Math.Round(objDeposit.DepositAmount, 2)
                    vCurIntDue = vCurIntDue + Math.Round(objDeposit.InterestAmount, 2)
                    vCurIntProv = vCurIntProv + Math.Round(vProvAmount, 2)
                    vCurIntOpen = vCurIntOpen + Math.Round(objDeposit.InterestAmount, 2)

                    ' Both events report the unrounded provision, before any day-begin rounding.
                    RaiseEvent InfoMsg(" A/c " & CStr(pAcNo) & " Provision = " & CStr(vProvAmount))
                    RaiseEvent ApplProvAcAmount(pAcNo, 1, objDeposit.DepositNumber, vProvAmount)
                    ' The branch provision total grows only outside day-begin; in day-begin mode
                    ' the amount goes to vCurBrPaidInt instead.
                    If vblnIsCalledFromDayBegin = False Then
                        vCurBrProvision = vCurBrProvision + vProvAmount
                    End If

                    ' The provision is passed through RoundOff before use. Tax is provision times
                    ' vCurDISTax divided by 100, then RoundOff: 1000 at 10 gives 100 before
                    ' rounding.
                    If vblnIsCalledFromDayBegin = True Then
                        vProvAmount = RoundOff(vProvAmount, 1)
                        dynVCurDBTotal = dynVCurDBTotal + vProvAmount
                        vCurDBP = 0

                        'Calculate TDS
                        If IsTDSApplicable(pAcNo, CDec(dynVCurDBTotal), vCurDISTax, objDeposit.DepositNumber) Then
                            vCurDBP = CDbl(RoundOff(CDec(vProvAmount * vCurDISTax / 100), 1))
                            vCurBrTaxPaid = CDbl(vCurBrTaxPaid) + vCurDBP
                            vblnTDSApply = True
                        Else
                            vCurDBP = 0
                            vblnTDSApply = False
                        End If
                        vCurBrPaidInt = vCurBrPaidInt + vProvAmount

                        ' The interest is credited to the deposit's own account. In post-maturity
                        ' mode the call also passes booked interest less interest paid, cumulative
                        ' tax and this deposit's TDS.
                        vlngPostAcNo = objDeposit.Acno
                        If vblnIsForPostMaturity = True Then
                            Call PostForCummPartyApply(vlngPostAcNo, vProvAmount, objDeposit.BranchCode, 0, True, vblnIsForPostMaturity, .InterestAmount - .InterestPaid - .CummulativeTax - vCurDBP, vCurDBP)
                        Else
                            Call PostForCummPartyApply(vlngPostAcNo, vProvAmount, objDeposit.BranchCode, 0, True, False, 0, vCurDBP)
                        End If

                        If vblnIsForPostMaturity = True Then
                        Else
                            vCurProv = Maturity(vDepMaturedValue, OpMonth, OpDay, nFd, ToDate, objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, vblnIsForPostMaturity)
                        End If

                        ' Tax is posted only when positive. It is debited from TDSFromAcNo when
                        ' that is nonzero and loads as a valid account, otherwise from the
                        ' deposit's account. If the load fails, the account number set above is
                        ' kept.
                        If vCurDBP > 0 Then
                            'Add Record to TDSMaster
                            '------------------------------------------------------------------------------------------------------------------------------
                            'TDS posting is shifted Here from Outside out going loop
                            '------------------------------------------------------------------------------------------------------------------------------

                            'For TDS
                            If Not IsDBNull(objDeposit.TDSFromAcNo) And objDeposit.TDSFromAcNo <> 0 Then
                                If objAcData.GetRecord(objDeposit.TDSFromAcNo) = True Then
                                    If (objAcData.IsValidAccount() = True) Then
                                        vlngPostAcNo = objDeposit.TDSFromAcNo
                                    Else
                                        vlngPostAcNo = objDeposit.Acno
                                    End If
                                End If
                            Else
                                vlngPostAcNo = objDeposit.Acno
                            End If
                            ' BranchCode comes from objAcData, which holds the TDS account when
                            ' that record loaded, otherwise the account pAcNo.
                            Call PostForCummPartyApply(vlngPostAcNo, vCurDBP, objAcData.BranchCode, 1)
                            Call PostForCummPaidApply(vlngPostAcNo, vCurDBP, objAcData.BranchCode, 3, 3, vCurDISTax)
                            Call AddRecToTDSMaster(vCurDBP, vCurDBP, vCurDISTax)
                            ' pAcNo is reloaded so that the report lines below read the main
                            ' account's number and name.
                            If objAcData.AcNo <> pAcNo Then objAcData.GetRecord(pAcNo, , 0)
                        End If
                    End If
                    ' The projection record is written only when this deposit's own provision
                    ' is nonzero.
                    If (Math.Round(vProvAmount, 2) <> 0) And (IsForTDSProjection = False) And (mvarFromDatacenter = True) Then
                        ' FromDate takes the stored provision date rather than nFd, and ToDate is
                        ' IntDate even when the period was capped at maturity. Each qualifying
                        ' deposit inserts a new row.
                        With objIntProj
                            .Acno = pAcNo
                            .DepositNumber = objDeposit.DepositNumber
                            .BranchCode = objDeposit.BranchCode
                            .FromDate = objDeposit.ProvisionDate
                            .ToDate = IntDate
                            .InterestAmount = vProvAmount
                            .TDSAmount = vCurDBP
                            .DueInterest = objDeposit.InterestAmount
                            .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End With
                    End If

                    ' vCurIntProv is the cumulative class total, so once any deposit has had a
                    ' provision, report lines print for later deposits too, including zero ones.
                    If vCurIntProv <> 0 Then
                        With objDeposit
                            tmpStr = ""
                            mvarRecordCntr = mvarRecordCntr + 1
                            mvarRecordCntr = CInt(VB6.Format(mvarRecordCntr, "###"))
                            ' The counter is right-aligned in six characters: 42 becomes four
                            ' spaces, then 42, then a space.
                            tmpStr = Space(6 - Len(CStr(mvarRecordCntr))) & CStr(mvarRecordCntr) & " "
                            ' Later deposits of the same account get 27 blanks instead of the
                            ' account name.
                            If vlngLastAcNo = objAcData.AcNo Then
                                tmpOpACNarr = Space(27)
                            Else
                                tmpOpACNarr = Microsoft.VisualBasic.Left(objAcData.Name, 27)
                            End If
                            tmpStr = tmpStr & tmpOpACNarr & Space(27 - Len(tmpOpACNarr)) & " "
                            tmpOpACNarr = Microsoft.VisualBasic.Left(.ReceiptNumber, 10)
                            tmpStr = tmpStr & Microsoft.VisualBasic.Left(tmpOpACNarr, 10) & Space(10 - Len(tmpOpACNarr)) & " "
                            tmpStr = tmpStr & CStr(.InterestFrequency) & " "
                            tmpStr = tmpStr & IIf(.InterestIndicator = 1, "Cumm", "NonC") & " "
                            tmpStr = tmpStr & .DepositDate
                            ' Amounts are right-aligned in 15-character fields with two decimals:
                            ' 8000 becomes 8000.00 after eight spaces.
                            tmpStr = tmpStr & Space(15 - Len(VB6.Format(vDepMaturedValue, "############.00"))) & VB6.Format(vDepMaturedValue, "############.00") & " "
                            tmpStr = tmpStr & Space(15 - Len(VB6.Format(.InterestAmount, "############.00"))) & VB6.Format(.InterestAmount, "############.00") & " "
                            ' The provision is rounded here, and this rounded value is the one
                            ' UpdateDepositMst receives below.
                            vProvAmount = Math.Round(vProvAmount, 2)
                            tmpStr = tmpStr & Space(15 - Len(VB6.Format(vProvAmount, "############.00"))) & VB6.Format(vProvAmount, "############.00") & " "
                            tmpStr = tmpStr & Space(15 - Len(VB6.Format(.InterestAmount, "############.00"))) & VB6.Format(.InterestAmount, "############.00") & " "
                            tmpStr = tmpStr & Space(13 - Len(VB6.Format(.MaturityAmount, "##########.00"))) & VB6.Format(.MaturityAmount, "############.00") & " "
                            RaiseEvent PrintData(tmpStr)

                            If vlngLastAcNo = objAcData.AcNo Then
                                tmpStr = CStr(.DepositNumber)
                                tmpStr = Space(20 - Len(tmpStr)) & tmpStr
                            Else
                                tmpStr = CStr(.Acno) & "/" & CStr(.DepositNumber)
                                tmpStr = Space(20 - Len(tmpStr)) & tmpStr
                            End If
                            ' Frequency codes 1 to 4 print as 30, 90, 180 and 365, right-aligned
                            ' in 22 characters; any other code prints nothing in this column.
                            If (objDeposit.InterestFrequency = 1) Then
                                tmpStr = tmpStr & Space(22 - Len(CStr(30))) & CStr(30) & " "
                            ElseIf (objDeposit.InterestFrequency = 2) Then
                                tmpStr = tmpStr & Space(22 - Len(CStr(90))) & CStr(90) & " "
                            ElseIf (objDeposit.InterestFrequency = 3) Then
                                tmpStr = tmpStr & Space(22 - Len(CStr(180))) & CStr(180) & " "
                            ElseIf (objDeposit.InterestFrequency = 4) Then
                                tmpStr = tmpStr & Space(22 - Len(CStr(365))) & CStr(365) & " "
                            End If
                            tmpStr = tmpStr & Space(16 - Len(CStr(nFd))) & CStr(nFd) & " "
                            ' The printed period is inclusive of both ends: 1 Apr to 30 Jun prints
                            ' 91.
                            vIntPeriodForProv = DateDiff(DateInterval.Day, nFd, ToDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                            tmpStr = tmpStr & Space(5 - Len(CStr(vIntPeriodForProv))) & CStr(vIntPeriodForProv) & " "
                            tmpStr = tmpStr & Space(6 - Len(CStr(.InterestRate))) & CStr(.InterestRate) & "% "
                            tmpStr = tmpStr & Space(63 - Len(CStr(.MaturityDate))) & CStr(.MaturityDate) & " "
                            vlngLastAcNo = objAcData.AcNo
                            RaiseEvent PrintData(tmpStr)
                        End With
                    End If

                    ' Outside day-begin with party effect, the previous provision is added to the
                    ' old total and the deposit is updated and saved. In day-begin mode, the
                    ' stored provision is posted before UpdateDepositMst is called, and the update
                    ' also passes tax and the distribution total. In any other case the deposit is
                    ' not saved.
                    If (PartyEffect = True) And (vblnIsCalledFromDayBegin = False) Then
                        vCurOldBrSchProvAmount = vCurOldBrSchProvAmount + objDeposit.InterestProvision
                        UpdateDepositMst(ToDate, vProvAmount, 2)
                        objDeposit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    Else
                        If vblnIsCalledFromDayBegin = True Then
                            Call PostForPartyProv(pAcNo, objDeposit.InterestProvision, objDeposit.BranchCode, True)
                            UpdateDepositMst(ToDate, vProvAmount, 2, True, vCurDBP, 0, vnTotDistAmt)
                            objDeposit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                        End If
                    End If
                    End With
                End If

            Next
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalculateInt", g_modName)
        End Try

    End Function

End Class
