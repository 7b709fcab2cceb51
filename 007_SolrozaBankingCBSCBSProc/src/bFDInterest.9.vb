' Works out the interest provision, up to the run date IntDate, for each fixed deposit under one
' account outside the day-begin run. CalcProvForAcNonDayBegin loads the account and its deposit
' list, then fills objDeposit for each deposit, derives a provision period, and prices it with
' Maturity. It adds the results to the class-level branch totals (vCur...), raises InfoMsg,
' ApplProvAcAmount and PrintData events, and may post party and tax entries and update the deposit
' master. The shared fields objAcType, objDeposit, IntDate, PartyEffect, IsForApplication and
' vblnIsCalledFromDayBegin must be set before the call.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports iCBSData.Data
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6


Partial Public Class bFDInterest

    Inherits BusinessCommon

#Region "Calculate FD Interest"

    ''' <summary>
    ''' Handles every deposit of account pAcNo in row order. It returns Nothing; its results go out
    ''' through events, the vCur... totals and postings.
    ''' </summary>
    Public Function CalcProvForAcNonDayBegin(ByVal pAcNo As Double)

        Try

            Dim i As Integer
            Dim acno As Double
            Dim blnHasTDS As Boolean
            Dim ProvInt As Double = 0
            Dim vnMaturity As Double
            Dim intPre As Double = 0

            Dim mPreMatu As Long
            Dim mInfo As String
            Dim dtIntDate As Date
            Dim dtDeposit As DataTable
            Dim d As Date
            Dim objAccount As bAccounts
            Dim enmDataSelect As DataSelectEnum
            Dim vblnIsFinalDistAmt As Boolean = False
            Dim blnIsPreMaturity As Boolean
            Dim dblNoOfDaysOfYear As Short
            Dim vnTotIntAmt As Decimal
            Dim vnBal As Decimal
            Dim vntLastAcno As Double = 0
            Dim vnBalance As Decimal
            Dim intFDNum As Short
            Dim intInterestRef As Short
            Dim intPeriodDays As Short
            Dim intPeriodDay As Short
            Dim intPeriodMonth As Short
            Dim dtTillDate As Date
            Dim vnNetIntAmt As Decimal
            Dim dtTemp As DataTable
            Dim dblTaxRate As Single = 0
            Dim strTemp As String
            Dim dtTillDate1 As Object
            Dim dtProvDate As Object
            Dim IntDate1 As Date
            Dim tmpdtProvDate As Object

            ' The account record loaded here supplies Name, BranchCode and SchemeNature for all
            ' deposits of pAcNo, apart from a short swap during tax posting.
            objAccount = New bAccounts
            dtTemp = New DataTable

            objAccount = New bAccounts

            If objAcType Is Nothing Then objAcType = New bAccountType

            objDeposit = New bDepositMaster

            ' The list gives one row per deposit of the account. Only the deposit number is read
            ' from it; the full record is fetched again below through objDeposit.GetRecord.
            dtDeposit = objDeposit.GetList(pAcNo, False, False, False)

            objAccount.GetRecord(pAcNo, Nothing, 0, 0, True, True)

            For i = 0 To dtDeposit.Rows.Count - 1

                ' Column index 7 of the row is used as the deposit number for the range filter and
                ' for GetRecord.
                intFDNum = CType(dtDeposit.Rows(i).Item(7), Short)

                ' Per-deposit amounts start again from zero. intPre is not reset here, so it keeps
                ' adding premature interest across all deposits of the account in this call.
                vnTotDistAmt = 0
                vnTotIntAmt = 0
                vnNetIntAmt = 0
                ProvInt = 0
                blnIsPreMaturity = False

                ' With an account range active, only deposit numbers between mvarFromDeposit and
                ' mvarToDeposit, inclusive, are processed. With no range, every deposit is
                ' processed.
                If mvarIsAcRangeActive = False OrElse (mvarIsAcRangeActive = True AndAlso (intFDNum >= CShort(mvarFromDeposit) And intFDNum <= CShort(mvarToDeposit))) Then

                    If PartyEffect = True Then
                        enmDataSelect = DataSelectEnum.AllRecords
                    Else
                        enmDataSelect = DataSelectEnum.ActiveRecords
                    End If

                    ' GetRecord fills objDeposit's properties. The With block below reads them, so
                    ' nothing is computed for a deposit whose record fails to load.
                    If objDeposit.GetRecord(pAcNo, intFDNum, TrnFDOptionEnum.FDIntCalc, Nothing, 0, 0) = True Then

                        ' Deposits with a forward cheque flagged as issued, with no deposit date,
                        ' or opened after IntDate are skipped.
                        If Not IsDBNull(objDeposit.IsFwdChqIssued) AndAlso objDeposit.IsFwdChqIssued = 1 Then
                            Continue For
                        End If

                        If IsDBNull(objDeposit.DepositDate) = True Then
                            Continue For
                        End If

                        If CDate(objDeposit.DepositDate) > IntDate Then
                            Continue For
                        End If

                        Dim dateForadd As Date
                        ' When getBankNature returns 19, R and F schemes with a waiting period are
                        ' skipped until that many months have passed. Example: deposited 15 Jan
                        ' with 3 months gives 15 Apr, which is after an IntDate of 31 Mar, so the
                        ' deposit is skipped.
                        If (objAcType.SchemeNature = "R" Or objAcType.SchemeNature = "F") And objAcType.InterestAfterPeriodMonth > 0 AndAlso getBankNature() = 19 Then
                            dateForadd = CDate(objDeposit.DepositDate)
                            If dateForadd.AddMonths(objAcType.InterestAfterPeriodMonth) > IntDate Then
                                Continue For
                            End If
                        End If

                        ' The principal for interest is the deposit amount less any part
                        ' withdrawal, with a null withdrawal counted as 0. Example: 50000 − 10000
                        ' = 40000.
                        vnBalance = objDeposit.DepositAmount - IIf(IsDBNull(objDeposit.PartWithdrawal), 0, objDeposit.PartWithdrawal)

                        vlngDailyScrollId = 0

                        With objDeposit

                            intInterestRef = .InterestReference

                            ' The provision start is the stored ProvisionDate. It falls back to
                            ' the deposit date when the stored date is missing or is
                            ' Date.MinValue.
                            dtProvDate = IIf(IsDBNull(objDeposit.ProvisionDate) = True, Date.MinValue, objDeposit.ProvisionDate)

                            'For Old Month Provision Start On Month Change

                            If IsDBNull(objDeposit.ProvisionDate) = False Or IsDate(objDeposit.ProvisionDate) = False Then
                            Else
                                dtProvDate = CDate(objDeposit.ProvisionDate)
                            End If

                            If IsNothing(dtProvDate) = True Or IsDate(dtProvDate) = False OrElse dtProvDate = Date.MinValue Then
                                dtProvDate = CDate(objDeposit.DepositDate)
                            End If

                            ' A provision date that differs from the deposit date marks the last
                            ' day already provided for, so the new period starts the day after.
                            ' Example: provided to 31 Mar, so the new period starts 1 Apr. This
                            ' avoids counting that day twice.
                            If IsDBNull(objDeposit.ProvisionDate) Or CDate(dtProvDate) = CDate(objDeposit.DepositDate) Then
                            Else
                                dtProvDate = DateAdd(DateInterval.Day, 1, CDate(dtProvDate))
                            End If

                            'For Old Month Provision End On Month Change

                            dtTillDate1 = IntDate

                            blnIsPreMaturity = False

                            dtTillDate = CDate(dtTillDate1)

                            vnNetIntAmt = 0

                            ' A ProvisionDueDate before IntDate marks the deposit as premature.
                            ' dtTillDate then becomes GetTillDate(), which splits the span into a
                            ' paid part (start to dtTillDate) and a provision part (dtTillDate to
                            ' dtTillDate1).
                            If IsDBNull(objDeposit.ProvisionDueDate) = True Or IsDate(objDeposit.ProvisionDueDate) = False Then

                                dtTillDate1 = IntDate
                            Else
                                If IsDBNull(objDeposit.ProvisionDueDate) = True Or CDate(objDeposit.ProvisionDueDate) >= IntDate Then
                                    dtTillDate1 = IntDate
                                    blnIsPreMaturity = False
                                Else
                                    dtTillDate1 = IntDate
                                    blnIsPreMaturity = True
                                    dtTillDate = CDate(GetTillDate())
                                End If
                            End If

                            ' The period end is capped at the maturity date, so no provision is
                            ' taken beyond maturity.
                            If IsDBNull(objDeposit.MaturityDate) = True OrElse CDate(objDeposit.MaturityDate) >= CDate(dtTillDate1) Then
                            Else
                                dtTillDate1 = objDeposit.MaturityDate
                            End If

                            intPeriodMonth = 0
                            intPeriodDay = 0

                            tmpdtProvDate = dtProvDate

                            ' Whole months are counted only for deposits with a nonzero
                            ' PeriodMonth. They are measured to dtTillDate, and tmpdtProvDate is
                            ' moved forward by that many months, so the leftover days are counted
                            ' from there.
                            If Not objDeposit.PeriodMonth = 0 Then
                                intPeriodMonth = DateDiff(DateInterval.Month, CDate(dtProvDate), dtTillDate)
                            End If

                            If intPeriodMonth <> 0 Then
                                tmpdtProvDate = DateAdd(DateInterval.Month, intPeriodMonth, CDate(dtProvDate))
                            End If

                            ' The month length of the period end's month is taken from LDay, with
                            ' February set to 29 whenever the year divides by four.
                            dblNoOfDaysOfYear = LDay(Month(CDate(dtTillDate1)))

                            If Month(CDate(dtTillDate1)) = 2 And Year(CDate(dtTillDate1)) Mod 4 = 0 Then
                                dblNoOfDaysOfYear = 29
                            End If

                            ' When whole months carry the start exactly onto the period end, no
                            ' odd days remain.
                            If CDate(tmpdtProvDate) <> CDate(dtProvDate) And CDate(tmpdtProvDate) = CDate(dtTillDate1) Then

                                intPeriodDay = 0
                            Else
                                ' Days are counted inclusively. A count equal to a whole month
                                ' length becomes one more month. Example: 1 Mar to 31 Mar with
                                ' PeriodMonth set gives 0 months, then 31 days; 31 Mod 31 = 0, so
                                ' the result is 1 month and 0 days.
                                intPeriodDay = DateDiff(DateInterval.Day, CDate(tmpdtProvDate), CDate(dtTillDate1)) + 1
                                If intPeriodDay Mod dblNoOfDaysOfYear = 0 Then
                                    intPeriodMonth = intPeriodMonth + 1
                                    intPeriodDay = intPeriodDay - dblNoOfDaysOfYear
                                End If
                            End If

                            ' A deposit with neither months nor days to provide for is skipped.
                            If intPeriodMonth <= 0 And intPeriodDay <= 0 Then
                                Continue For
                            End If

                            ' A missing scheme nature on objAcType ends the loop, so later
                            ' deposits of the account are not processed either.
                            If IsDBNull(objAcType.SchemeNature) Or IsNothing(objAcType.SchemeNature) Then
                                Exit For
                            End If

                            If objAcType.SchemeNature = "F" Or objAcType.SchemeNature = "R" Then

                                intPeriodDays = 0
                            End If

                            ' Accounts whose SchemeNature is D accrue month by month on a balance,
                            ' not through Maturity.
                            If objAccount.SchemeNature = "D" Then

                                d = CDate(dtProvDate)
                                ' Each month from provision start through the period end adds a
                                ' month's interest (rate/1200) to the total.
                                Do While d <= dtTillDate1

                                    IntDate1 = d.AddMonths(1)

                                    dtIntDate = d

                                    ' The balance for each month comes from GetMinBalBetweenDate
                                    ' for the month starting at d, inside the provision window. It
                                    ' is then passed through ChkDailyProdWithCtrl before the rate
                                    ' is applied.
                                    vnBal = GetMinBalBetweenDate(CDate(dtProvDate), CDate(dtTillDate1), dtIntDate, objDeposit.Acno, False, False)
                                    vnBal = ChkDailyProdWithCtrl(vnBal)

                                    ' The rate is yearly, so rate/1200 gives one month's share.
                                    ' Example: 10000 at 6% adds 10000 × 6 / 1200 = 50.
                                    vnTotIntAmt = vnTotIntAmt + vnBal * objDeposit.InterestRate / 1200

                                    d = IntDate1
                                Loop

                            ElseIf blnIsPreMaturity = True Then

                                ' For a premature deposit, the first Maturity call prices
                                ' provision start to dtTillDate. That amount is the net interest
                                ' due for the paid part, not the provision.
                                vnNetIntAmt = CDec(Maturity(vnBalance, intPeriodMonth, intPeriodDay, CDate(dtProvDate), dtTillDate, _
                                                    objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, vblnIsFinalDistAmt, False, False, 0, 0))

                                ' If vblnIsFinalDistAmt is True after the call, the net amount
                                ' becomes what is still owed: maturity amount − deposit amount −
                                ' interest already credited.
                                If vblnIsFinalDistAmt = True Then
                                    vnNetIntAmt = .MaturityAmount - .DepositAmount - .InterestAmount
                                End If

                                intPeriodMonth = 0
                                intPeriodDay = 0

                                ' Months and days are measured again for the stretch from
                                ' dtTillDate to the period end. This stretch is priced separately
                                ' as the provision.
                                If Not objDeposit.PeriodMonth = 0 Then
                                    intPeriodMonth = DateDiff(DateInterval.Month, dtTillDate, CDate(dtTillDate1))
                                End If
                                dblNoOfDaysOfYear = LDay(Month(dtTillDate))

                                If Month(dtTillDate) = 2 And Year(dtTillDate) Mod 4 = 0 Then
                                    dblNoOfDaysOfYear = 29
                                End If

                                intPeriodDay = DateDiff(DateInterval.Day, dtTillDate, CDate(dtTillDate1)) + 1

                                ' The stretch is priced either in days or in months, never both.
                                ' Days are used when they fall short of the month length or when
                                ' InterestIndicator is 2. Example: 1 Jun to 20 Jun gives 20 days,
                                ' fewer than 30, so months are dropped.
                                If intPeriodDay < dblNoOfDaysOfYear Or objDeposit.InterestIndicator = 2 Then
                                    If intPeriodMonth <> 0 Then
                                        intPeriodMonth = 0
                                    End If
                                Else

                                    If intPeriodMonth <> 0 Then
                                        intPeriodDay = 0
                                    End If
                                End If

                                ' A stretch with no months and no days yields no provision, and
                                ' the deposit is skipped.
                                If intPeriodDay <= 0 And intPeriodMonth <= 0 AndAlso intPeriodDay <= 0 Then
                                    Continue For
                                End If

                                ' The provision for a premature deposit covers only dtTillDate to
                                ' dtTillDate1, so it does not repeat the interest counted in
                                ' vnNetIntAmt.
                                vnTotIntAmt = CDec(Maturity(vnBalance, intPeriodMonth, intPeriodDay, dtTillDate, CDate(dtTillDate1), _
                                                    objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, vblnIsFinalDistAmt, False, False, 0, 0))
                            Else
                                ' In the normal case, Maturity prices the whole span from the
                                ' provision start with the months and days found above.
                                vnTotIntAmt = CDec(Maturity(vnBalance, intPeriodMonth, intPeriodDay, CDate(dtProvDate), dtTillDate, _
                                                    objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, vblnIsFinalDistAmt, False, False, 0, 0))
                            End If

                            ' The branch totals are class-level fields that keep growing across
                            ' deposits and accounts. Each amount is rounded to 2 places before it
                            ' is added.
                            vCurDepProduct = vCurDepProduct + Math.Round(objDeposit.DepositAmount, 2)
                            vCurIntDue = vCurIntDue + Math.Round(objDeposit.InterestAmount, 2) - Math.Round(objDeposit.InterestPaid, 2)
                            vCurIntProv = vCurIntProv + Math.Round(vnTotIntAmt, 2)
                            vCurIntOpen = vCurIntOpen + Math.Round(objDeposit.InterestAmount, 2)

                            ' Listeners get the provision for each deposit, tagged with the
                            ' account and deposit number.
                            RaiseEvent InfoMsg(" A/c " & pAcNo & " Provision = " & vnTotIntAmt)

                            RaiseEvent ApplProvAcAmount(pAcNo, 1, objDeposit.DepositNumber, vnTotIntAmt)

                            ' Provision always goes into vCurBrProvision. Premature deposits also
                            ' add their net interest to vCurBrPaidInt.
                            If blnIsPreMaturity = True Then
                                vCurBrPaidInt = vCurBrPaidInt + vnNetIntAmt
                                vCurBrProvision = vCurBrProvision + vnTotIntAmt
                            Else
                                vCurBrProvision = vCurBrProvision + vnTotIntAmt
                            End If

                            If blnIsPreMaturity = True Then
                                ' The rounded net interest is added to intPre, the running
                                ' premature interest for the account. IsTDSApplicable is asked
                                ' about that total, which can set dblTaxRate.
                                vnNetIntAmt = RoundOff(vnNetIntAmt, 1)

                                intPre = intPre + CDbl(vnNetIntAmt)
                                ProvInt = 0

                                If IsTDSApplicable(pAcNo, CDec(intPre), dblTaxRate, objDeposit.DepositNumber, False, 0, 0, False, 0, False, 0, 0, 0, 0, 0, 0, 0) = True Then
                                    ' When tax applies, it is taken on the provision amount at
                                    ' dblTaxRate percent and rounded. Example: 1000 at 10% gives
                                    ' 100.
                                    ProvInt = RoundOff(CDec(CSng(vnTotIntAmt) * dblTaxRate / 100), 1)

                                    vCurBrTaxPaid = vCurBrTaxPaid + ProvInt

                                    blnHasTDS = True

                                Else
                                    ProvInt = 0
                                    blnHasTDS = False
                                End If

                                acno = objDeposit.Acno

                                ' Party postings happen only with PartyEffect. On the
                                ' final-distribution path, the posting also carries the unpaid
                                ' credited interest less cumulative tax and this tax.
                                If vblnIsFinalDistAmt = True Then
                                    If PartyEffect = True Then

                                        PostForCummPartyApply(acno, vnNetIntAmt, objAccount.BranchCode, 0, True, vblnIsFinalDistAmt, (.InterestAmount - .InterestPaid - .CummulativeTax) - ProvInt, 0, False, 0, 0, False)

                                    End If

                                Else
                                    If PartyEffect = True Then
                                        PostForCummPartyApply(acno, vnNetIntAmt, objAccount.BranchCode, 0, True, False, 0, 0, False, 0, 0, False)
                                    End If

                                End If

                                If vblnIsFinalDistAmt = True Then
                                Else
                                    vnMaturity = Maturity(vnBalance, intPeriodMonth, intPeriodDay, CDate(dtProvDate), CDate(dtTillDate1), objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, objDeposit.InterestReference, 0, vblnIsFinalDistAmt, False, False, 0, 0)
                                End If

                                If ProvInt > 0 Then
                                    If Not IsDBNull(objDeposit.TDSFromAcNo) AndAlso Not objDeposit.TDSFromAcNo = 0 Then

                                        ' Until the tax is posted, objAccount holds the TDS
                                        ' account's record, so the branch code used for the tax
                                        ' postings comes from that account. The record of pAcNo
                                        ' is loaded again afterwards.
                                        If objAccount.GetRecord(objDeposit.TDSFromAcNo, Nothing, 0, 0, True, True) = True Then

                                            If objAccount.IsValidAccount() = True Then
                                                acno = objDeposit.TDSFromAcNo
                                            Else
                                                acno = objDeposit.Acno
                                            End If
                                        End If
                                    Else
                                        acno = objDeposit.Acno
                                    End If

                                    ' Tax is posted only when IsForApplication is set. A branch
                                    ' code of 0 on the loaded account falls back to the deposit's
                                    ' branch. If the TDS account's GetRecord fails, acno keeps the
                                    ' deposit's own account number.
                                    If IsForApplication = True Then
                                        PostForCummPartyApply(acno, ProvInt, IIf(objAccount.BranchCode = 0, objDeposit.BranchCode, objAccount.BranchCode), 1, False, False, 0, 0, False, 0, 0, False)
                                        PostForCummPaidApply(acno, ProvInt, IIf(objAccount.BranchCode = 0, objDeposit.BranchCode, objAccount.BranchCode), 3, 3, dblTaxRate, False, "")
                                        AddRecToTDSMaster(ProvInt, ProvInt, dblTaxRate)
                                    End If

                                    ' Reloading pAcNo restores the account used for the name,
                                    ' branch and report grouping of later deposits.
                                    If objAccount.AcNo <> pAcNo Then objAccount.GetRecord(pAcNo, Nothing, 0, 0, True, True)
                                End If

                            End If

                            ' vCurIntProv is the running total, not this deposit's provision. Once
                            ' any deposit has added to it, every later deposit is printed as well.
                            If Not vCurIntProv = 0 Then
                                With objDeposit
                                    mInfo = ""
                                    ' The record counter is right-aligned in a 6-character column,
                                    ' followed by a space.
                                    mvarRecordCntr = mvarRecordCntr + 1
                                    mvarRecordCntr = VB6.Format(mvarRecordCntr, "###")
                                    mInfo = Space(6 - Len(CStr(mvarRecordCntr))) & mvarRecordCntr & " "

                                    ' vntLastAcno holds the last account printed. Later rows of
                                    ' the same account leave the 27-character name column blank.
                                    If vntLastAcno = objAccount.AcNo Then
                                        strTemp = Space(27)
                                    Else
                                        strTemp = Left(objAccount.Name, 27)
                                    End If

                                    mInfo = mInfo & strTemp & Space(27 - Len(strTemp)) & " "

                                    strTemp = Left(.ReceiptNumber, 10)
                                    mInfo = mInfo & Left(strTemp, 10) & Space(10 - Len(strTemp)) & " "

                                    mInfo = mInfo & .InterestFrequency & " "

                                    mInfo = mInfo & IIf(.InterestIndicator = 1, "Cumm", "NonC") & " "

                                    mInfo = mInfo & .DepositDate

                                    mInfo = mInfo & Space(15 - Len(VB6.Format(vnBalance, "############.00"))) & VB6.Format(vnBalance, "############.00") & " "

                                    mInfo = mInfo & Space(15 - Len(VB6.Format(.InterestAmount, "############.00"))) & VB6.Format(.InterestAmount, "############.00") & " "

                                    vnTotIntAmt = Math.Round(vnTotIntAmt, 2)

                                    ' When the provision rounds to zero or less, the net interest
                                    ' fills the amount column instead.
                                    If vnTotIntAmt <= 0 Then
                                        vnNetIntAmt = Math.Round(vnNetIntAmt, 2)

                                        mInfo = mInfo & Space(15 - Len(VB6.Format(vnNetIntAmt, "############.00"))) & VB6.Format(vnNetIntAmt, "############.00") & " "

                                    Else

                                        mInfo = mInfo & Space(15 - Len(VB6.Format(vnTotIntAmt, "############.00"))) & VB6.Format(vnTotIntAmt, "############.00") & " "

                                    End If

                                    mInfo = mInfo & Space(15 - Len(VB6.Format(.InterestAmount, "############.00"))) & VB6.Format(.InterestAmount, "############.00") & " "

                                    mInfo = mInfo & Space(13 - Len(VB6.Format(.MaturityAmount, "##########.00"))) & VB6.Format(.MaturityAmount, "############.00") & " "

                                    RaiseEvent PrintData(mInfo)

                                    ' The second report line shows only the deposit number for
                                    ' later rows of the same account. The first row of an account
                                    ' shows account/deposit. Both are right-aligned in 20
                                    ' characters.
                                    If vntLastAcno = objAccount.AcNo Then

                                        mInfo = CStr(.DepositNumber)

                                        mInfo = Space(20 - Len(mInfo)) & mInfo

                                    Else
                                        mInfo = CStr(.Acno) & "/" & CStr(.DepositNumber)

                                        mInfo = Space(20 - Len(mInfo)) & mInfo
                                    End If

                                    ' InterestFrequency 1 to 4 is printed as 30, 90, 180 or 365.
                                    ' Any other value leaves that column out.
                                    If objDeposit.InterestFrequency = 1 Then

                                        mInfo = mInfo & Space(22 - Len(CStr(30))) & CStr(30) & " "
                                    ElseIf objDeposit.InterestFrequency = 2 Then

                                        mInfo = mInfo & Space(22 - Len(CStr(90))) & CStr(90) & " "
                                    ElseIf objDeposit.InterestFrequency = 3 Then

                                        mInfo = mInfo & Space(22 - Len(CStr(180))) & CStr(180) & " "
                                    ElseIf objDeposit.InterestFrequency = 4 Then

                                        mInfo = mInfo & Space(22 - Len(CStr(365))) & CStr(365) & " "
                                    End If
                                    mInfo = mInfo & Space(16 - Len(CStr(dtProvDate))) & CStr(dtProvDate) & " "

                                    ' The printed day count is inclusive. For a premature deposit
                                    ' it covers only the provision stretch after dtTillDate.
                                    If blnIsPreMaturity = True Then

                                        mPreMatu = DateDiff(DateInterval.Day, dtTillDate, CDate(dtTillDate1)) + 1

                                    Else
                                        mPreMatu = DateDiff(DateInterval.Day, CDate(dtProvDate), CDate(dtTillDate1)) + 1

                                    End If

                                    mInfo = mInfo & Space(5 - Len(CStr(mPreMatu))) & CStr(mPreMatu) & " "

                                    mInfo = mInfo & Space(6 - Len(CStr(.InterestRate))) & CStr(.InterestRate) & "% "

                                    mInfo = mInfo & Space(63 - Len(CStr(.MaturityDate))) & CStr(.MaturityDate) & " "

                                    ' Saving the account number here makes the next row of the
                                    ' same account print in its shortened form.
                                    vntLastAcno = objAccount.AcNo

                                    RaiseEvent PrintData(mInfo)

                                End With

                            End If

                            ' Outside day-begin with PartyEffect, the previous provision is added
                            ' to vCurOldBrSchProvAmount. Any net interest is recorded as type 1 up
                            ' to dtTillDate, then the provision as type 2 up to the period end.
                            ' Both are saved in one update.
                            If PartyEffect = True And vblnIsCalledFromDayBegin = False Then

                                vCurOldBrSchProvAmount = vCurOldBrSchProvAmount + objDeposit.InterestProvision

                                If vnNetIntAmt <> 0 Then
                                    UpdateDepositMst(dtTillDate, vnNetIntAmt, 1, True, ProvInt, 0, vnTotDistAmt, 0)
                                End If

                                UpdateDepositMst(CDate(dtTillDate1), vnTotIntAmt, 2, False, 0, 0, 0, 0)

                                objDeposit.InsertUpdateRecord(DataUpdateEnum.Update)

                            ElseIf vblnIsCalledFromDayBegin = True Then

                                ' In a day-begin run, the stored provision is posted through
                                ' PostForPartyProv before the deposit master is updated and saved.
                                ' With neither condition met, nothing is written back.
                                PostForPartyProv(pAcNo, objDeposit.InterestProvision, objDeposit.BranchCode, True, False)

                                UpdateDepositMst(CDate(dtTillDate1), vnTotIntAmt, 2, True, ProvInt, 0, vnTotDistAmt, 0)

                                objDeposit.InsertUpdateRecord(DataUpdateEnum.Update)

                            End If

                        End With

                    End If
                End If

            Next

            Return Nothing

        Catch ex As Exception
            ' Any failure is rethrown through LANVOVEXError, tagged with this method's name, and
            ' stops the remaining deposits.
            Throw LANVOVEXError(ex, "CalcProvForAcNonDayBegin", g_modName)
        End Try

    End Function

#End Region
End Class
