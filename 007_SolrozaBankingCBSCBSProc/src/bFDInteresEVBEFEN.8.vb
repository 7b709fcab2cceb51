' Works out interest provision for every deposit held under one account up to the processing date
' IntDate, optionally limited to a range of deposit numbers. For each deposit it finds the
' unprovisioned span, converts it into whole months and leftover days, and gets the amount from
' Maturity, or from a daily minimum-balance loop when the account's scheme nature is "D". When the
' last provision due date lies before IntDate, the span is split at GetTillDate into an earlier
' amount (vSchProvAmount) and a current-period amount (vCurNonWorkingDayProv). Results are added
' into class-level running totals, reported through the InfoMsg, ApplProvAcAmount and PrintData
' events, and posted to party and TDS accounts. The deposit record is written back according to
' PartyEffect and vblnIsCalledFromDayBegin. The log helpers at the end return Nothing and do no
' work.
#Region "Imports"

Imports System.Data.OleDb
Imports System.Transactions
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Data
Imports Solroza.Banking.CBS.Enums

#End Region

' Calculation of Interest and provision is same for Newly opened Deposit
' Account. And in case of Maturity, only differience is that, in Interest
' Indicator one should also consider like, Compound on Provision basis.
Partial Public Class bFDInteresEVBEFEN
    Inherits BusinessCommon


#Region "Private Objects Used"

    'Variables to print report

#End Region


    'This Function is called from yEndingProceduresScreen
    'to provide provision for FDR-CUM and NONC Type of DepositMaster
    Public Function CalcProvForAcNonDayBegin(ByVal pAcNo As Double)
        ' Handles each deposit row of account pAcNo and always returns Nothing. Its results go
        ' into class fields such as vCurDepProduct, vCurIntDue, vCurIntProv, vCurIntOpen,
        ' vCurBrProvision, vCurBrPaidInt and vCurBrTaxPaid, which are added to but never reset
        ' here. The caller therefore sees totals gathered over every call made since those fields
        ' were last cleared.
        Try


            ' Account that party and TDS postings go to; it starts as the deposit's own account
            ' and may be switched to the TDS source account.
            Dim Acd As Double
            Dim BrCode As Integer
            Dim TDS As Double
            Dim vDepDefd As Double
            Dim vLoc1 As Double
            Dim IntProvShare As Double

            Dim IntPerDiDue As Double
            Dim CummAmt As Double
            Dim IsCumm As Boolean
            Dim BrRecNum As String
            Dim vCumIntAmt As Decimal
            Dim vCumMatAmt As Decimal
            Dim vIntBrkUpStr As String
            Dim tmpReal As Double

            Dim objAccMaster As New bAccounts
            Dim dtDeposit As DataTable
            Dim dtTemp As New DataTable
            Dim vCurDueDate As Object
            Dim vTillDate As Date

            'DepositMaster Related 
            Dim vDepProv As Decimal
            Dim vIntDue As Decimal
            Dim vIntOpen As Decimal
            Dim vDepStatus As Decimal
            Dim vDepBrIntPaid As Decimal
            Dim vDepBrIntProv As Decimal
            Dim vBalDepWdl As Decimal
            Dim vTotOnPd As Decimal
            Dim vDepAmt As Decimal


            'Related to DeathDate
            Dim vLastInPdDate As Object
            Dim vLastInPdYear As Short
            Dim vLastInPdMonth As Short
            Dim vLastYear As Short
            Dim vLastMonth As Short
            Dim vLastInPdDay As Short


            Dim vDepRatio As Single

            Dim vIsProvDistrb As Boolean

            objAccMaster = New bAccounts

            Dim SeldLastDay As Date
            Dim tmpDate As Date
            Dim vCurInt As Decimal
            Dim tmpResult As Object
            Dim mvarIntRate As Decimal


            Dim ChkAcDeathRec As Boolean
            Dim vBrTaxPaid As Decimal
            Dim vLoanRatio As Single
            Dim vLoanDepStatus As Decimal
            Dim vLoanDep As Decimal
            Dim vAdHhocInt As Decimal


            Dim vCummOption As Boolean


            Dim vTotVdFDBalPrin As Double
            Dim vTotVdFDBalInt As Double

            Dim vt_BalPrin As Decimal
            Dim vt_BalInt As Double

            Dim vLoanprovamt As Decimal
            Dim VdeathAmt As Double

            Dim vLDDeathLastInPdDate As Date
            Dim vLDBalPrin As Double
            Dim vLDBalInt As Double

            Dim vtmpprovamt As Decimal

            ' Earlier-span amount, up to vTillDate, used only when provision is distributed; the
            ' current-span amount is held in vCurNonWorkingDayProv.
            Dim vSchProvAmount As Decimal
            Dim vCurNonWorkingDayProv As Decimal

            Dim vDayProdAmount As Decimal

            Dim vDataSelect As EnumClass.DataSelectEnum
            Dim ChkMaturityCrossed As Boolean
            Dim IsTaxAccount As Boolean
            Dim vCurLoc1 As Double
            Dim vRatTDS As Single
            ' Account number of the last printed row, used so consecutive rows of the same account
            ' print a blank name; it starts at 0 on each call.
            Dim vTotAcno As Double
            Dim vIntRefType As Short


            ' objAcType is kept across calls and created only when missing; its SchemeNature is
            ' checked for each deposit further down.
            If objAcType Is Nothing Then
                objAcType = New bAccountType
            End If

            ' A new deposit object is made on each call; it first supplies the list of deposits
            ' and is then reloaded with the full record for each one.
            objDeposit = New bDepositMaster
            dtDeposit = objDeposit.GetList(pAcNo, False, False, False)
            ' Loads the account master for pAcNo; its SchemeNature, BranchCode, Name and AcNo are
            ' read later for this account.
            objAccMaster.GetRecord(pAcNo, Nothing, 0, 0, True, True)


            Dim vDepCnt As Integer
            Dim objDepositj As bDepositMaster
            Dim vDepNumber As Short
            For vDepCnt = 0 To dtDeposit.Rows.Count - 1

                ' Column 7 of the list row is taken as the deposit number, which is then used to
                ' load the full deposit record.
                vDepNumber = dtDeposit.Rows(vDepCnt).Item(7)
                ' Per-deposit values are cleared so nothing carries over from the previous
                ' deposit; vnTotDistAmt is a class field later passed to UpdateDepositMst.
                vnTotDistAmt = 0
                vCurNonWorkingDayProv = 0
                vSchProvAmount = 0

                vIsProvDistrb = False

                ' With a range active, only deposits whose numbers fall inclusively between
                ' mvarFromDeposit and mvarToDeposit are processed; for example, a range of 2 to 4
                ' skips deposit 5.
                If (mvarIsAcRangeActive = False) OrElse (mvarIsAcRangeActive And vDepNumber >= CShort(mvarFromDeposit) And vDepNumber <= CShort(mvarToDeposit)) Then

                    If Me.PartyEffect Then
                        vDataSelect = EnumClass.DataSelectEnum.EODPDSchemeProv
                    Else
                        vDataSelect = EnumClass.DataSelectEnum.EODSchemeProv
                    End If

                    ' If the record cannot be loaded, the deposit is skipped without any message.
                    If objDeposit.GetRecord(pAcNo, vDepNumber, 0, Nothing, 0, 0) Then

                        'This case should not happen but for certainty this condition is applied.
                        If Not IsDBNull(objDeposit.IsFwdChqIssued) AndAlso objDeposit.IsFwdChqIssued = 1 Then Continue For

                        ' Deposits with no date, or dated after the processing date, get no
                        ' provision.
                        If IsDBNull(objDeposit.DepositDate) Then Continue For

                        If CDate(objDeposit.DepositDate) > Me.IntDate Then Continue For

                        ' Principal net of part withdrawals, with a null withdrawal counted as 0;
                        ' for example, a 10000 deposit with 2500 withdrawn gives 7500. This is the
                        ' base for every Maturity call and the printed balance.
                        vBalDepWdl = objDeposit.DepositAmount - IIf(IsDBNull(objDeposit.PartWithdrawal), 0, objDeposit.PartWithdrawal)

                        vlngDailyScrollId = 0

                        With objDeposit
                            vIntRefType = .InterestReference

                            ' Start of the unprovisioned span; a null ProvisionDate yields the
                            ' midnight value, which is replaced just below by the deposit date.
                            vLastInPdDate = IIf(IsDBNull(objDeposit.ProvisionDate), #12:00:00 AM#, objDeposit.ProvisionDate)
                            If Not IsDBNull(objDeposit.ProvisionDate) Or Not IsDate(objDeposit.ProvisionDate) Then
                            Else
                                vLastInPdDate = CDate(objDeposit.ProvisionDate)
                            End If
                            ' A missing or invalid start date falls back to the deposit date.
                            If IsNothing(vLastInPdDate) Or Not IsDate(vLastInPdDate) _
                                OrElse vLastInPdDate = #12:00:00 AM# Then
                                vLastInPdDate = CDate(objDeposit.DepositDate)
                            End If
                            ' The start moves one day forward only when an earlier provision
                            ' exists, because that day was already covered; for example,
                            ' ProvisionDate 31 Mar gives a start of 1 Apr. A deposit never
                            ' provisioned starts on its deposit date itself.
                            If IsDBNull(objDeposit.ProvisionDate) Or CDate(vLastInPdDate) = CDate(objDeposit.DepositDate) Then
                            Else
                                vLastInPdDate = DateAdd(DateInterval.Day, 1, vLastInPdDate)
                            End If

                            ' By default the span ends on IntDate, vTillDate equals that end, and
                            ' no split is made.
                            vCurDueDate = Me.IntDate
                            vIsProvDistrb = False
                            vTillDate = vCurDueDate
                            vSchProvAmount = 0


                            'to update on that date on which deposit is matured
                            If IsDBNull(objDeposit.ProvisionDueDate) Or Not IsDate(objDeposit.ProvisionDueDate) Then 'deposit not provisioned  will match.
                                vCurDueDate = Me.IntDate
                            Else
                                'If Provision has been already posted then will check whether this date is greater then provision date

                                If IsDBNull(objDeposit.ProvisionDueDate) Or CDate(objDeposit.ProvisionDueDate) >= Me.IntDate Then
                                    ' Provision already due on or after IntDate means there is no
                                    ' earlier span to distribute.
                                    vCurDueDate = Me.IntDate
                                    vIsProvDistrb = False
                                Else
                                    'Deposit will be distributed from Last provision date
                                    vCurDueDate = Me.IntDate
                                    ' The due date has passed, so the span is split at
                                    ' GetTillDate: start to vTillDate is the earlier amount, and
                                    ' vTillDate to IntDate is the current provision.
                                    vIsProvDistrb = True
                                    vTillDate = GetTillDate()
                                End If
                            End If

                            ' The end is capped at maturity when the deposit matured before
                            ' IntDate; for example, IntDate 31 Mar with maturity on 15 Mar ends
                            ' the span on 15 Mar. A null maturity leaves the end unchanged.
                            If IsDBNull(objDeposit.MaturityDate) OrElse CDate(objDeposit.MaturityDate) >= CDate(vCurDueDate) Then
                            Else
                                vCurDueDate = objDeposit.MaturityDate
                            End If


                            Dim vLastProvDate As Object

                            Dim vDepMonth As Short

                            Dim vYearDay As Short
                            Dim vDepDay As Short

                            vDepMonth = 0
                            vDepDay = 0
                            ' Set to the span start and then advanced by whole months, so that the
                            ' leftover days are counted from the advanced date.
                            vLastProvDate = vLastInPdDate 'if there is any new account and provision has not been given for the deposit 

                            ' Months are counted only for deposits with a non-zero PeriodMonth;
                            ' DateDiff counts month boundaries crossed, so 1 Jan to 31 Mar gives
                            ' 2.
                            If objDeposit.PeriodMonth <> 0 Then
                                vDepMonth = DateDiff(DateInterval.Month, vLastInPdDate, vTillDate)
                            End If

                            ' Continuing the example, 1 Jan plus 2 months gives 1 Mar.
                            If vDepMonth <> 0 Then vLastProvDate = DateAdd(DateInterval.Month, vDepMonth, vLastInPdDate)

                            ' Length of the month of the end date, with February set to 29 in
                            ' years divisible by 4.
                            vYearDay = LDay(Month(vCurDueDate))
                            If Month(vCurDueDate) = 2 And Year(vCurDueDate) Mod 4 = 0 Then
                                vYearDay = 29
                            End If

                            ' When the added months land exactly on the end date, no leftover days
                            ' remain.
                            If CDate(vLastProvDate) <> CDate(vLastInPdDate) And CDate(vLastProvDate) = CDate(vCurDueDate) Then
                                vDepDay = 0
                            Else
                                ' Leftover days are counted inclusively; 1 Mar to 31 Mar gives 31,
                                ' which divides evenly by the 31-day month, so the result becomes
                                ' 3 months and 0 days.
                                vDepDay = DateDiff(DateInterval.Day, vLastProvDate, vCurDueDate) + 1
                                If (vDepDay Mod vYearDay) = 0 Then
                                    vDepMonth = vDepMonth + 1
                                    vDepDay = vDepDay - vYearDay
                                End If
                            End If

                            ' Negative counts arise when the span start lies after its end, for
                            ' example when a deposit was already provisioned up to IntDate.
                            If vDepDay <= 0 And vDepMonth <= 0 Then Continue For 'condition handles multiple deposits if any date is equal to min date and no interest has to be posted then it wont post

                            ' A missing scheme nature on the account type ends the whole loop, so
                            ' any remaining deposits of this account are not processed.
                            If IsDBNull(objAcType.SchemeNature) Or IsNothing(objAcType.SchemeNature) Then Exit For

                            If objAcType.SchemeNature = "F" Or objAcType.SchemeNature = "R" Then
                                'For recurring deposits there will not be day 0 For F type of deposits will have 3 months
                                ' Interest will start after 3 months
                                vLastInPdDay = 0
                            End If

                            ' For scheme nature "D", each day from the span start to the end adds
                            ' the minimum balance, passed through ChkDailyProdWithCtrl, times rate
                            ' / 1200. For example, 12000 at 6 percent adds 60 per day.
                            ' vSchProvAmount stays 0 on this path.
                            If objAccMaster.SchemeNature = "D" Then
                                Dim DayTotInt As Decimal
                                Dim tmpDate2 As Date
                                tmpDate = vLastInPdDate
                                Do While tmpDate <= vCurDueDate
                                    tmpDate2 = tmpDate.AddMonths(1)
                                    SeldLastDay = tmpDate
                                    vt_BalPrin = GetMinBalBetweenDate(vLastInPdDate, vCurDueDate, SeldLastDay, objDeposit.Acno, False, False)
                                    vt_BalPrin = ChkDailyProdWithCtrl(vt_BalPrin)
                                    vCurNonWorkingDayProv += (vt_BalPrin * (objDeposit.InterestRate) / 1200)
                                    tmpDate = tmpDate.AddDays(1)
                                Loop
                            Else
                                If vIsProvDistrb = True Then

                                    ' First Maturity call covers the earlier span from the start
                                    ' to vTillDate, using the month and day counts worked out
                                    ' above; ChkMaturityCrossed is tested after the call.
                                    vSchProvAmount = Maturity(vBalDepWdl, vDepMonth, vDepDay,
                                                               vLastInPdDate, vTillDate,
                                                               objDeposit.InterestRate,
                                                               objDeposit.InterestIndicator,
                                                               objDeposit.InterestFrequency,
                                                               objDeposit.InterestReference, 0,
                                                               ChkMaturityCrossed)

                                    If (ChkMaturityCrossed = True) Then
                                        ' Once maturity is crossed, the earlier amount becomes
                                        ' whatever is still unbooked; for example, 11500 maturity
                                        ' less a 10000 deposit less 1200 interest already booked
                                        ' gives 300.
                                        vSchProvAmount = .MaturityAmount - .DepositAmount - .InterestAmount
                                    End If

                                    'Take this amount for provisioning in Current Period
                                    vDepMonth = 0
                                    ' Months and days are worked out again, this time for the
                                    ' current span from vTillDate to the end date.
                                    vDepDay = 0
                                    If objDeposit.PeriodMonth <> 0 Then
                                        vDepMonth = DateDiff(DateInterval.Month, vTillDate, vCurDueDate)
                                    End If
                                    vYearDay = LDay(Month(vTillDate))
                                    If Month(vTillDate) = 2 And Year(vTillDate) Mod 4 = 0 Then
                                        vYearDay = 29
                                    End If
                                    ' Inclusive day count; for example, vTillDate 1 Mar to an end
                                    ' date of 31 Mar gives 31.
                                    vDepDay = DateDiff(DateInterval.Day, vTillDate, vCurDueDate) + 1

                                    ' With fewer days than the month length, or with
                                    ' InterestIndicator 2, interest goes by days only; otherwise a
                                    ' non-zero month count replaces the days, so 31 days in a
                                    ' 31-day month becomes 1 month and 0 days.
                                    If vDepDay < vYearDay Or objDeposit.InterestIndicator = 2 Then
                                        If vDepMonth <> 0 Then vDepMonth = 0
                                    Else
                                        If vDepMonth <> 0 Then
                                            'Adjust Deposit Days
                                            vDepDay = 0
                                        End If
                                    End If

                                    ' An empty current span moves to the next deposit, so none of
                                    ' the totals, events, postings or updates below run for this
                                    ' deposit.
                                    If vDepDay <= 0 And vDepMonth <= 0 Then
                                        Continue For
                                    Else
                                        vCurNonWorkingDayProv = Maturity(vBalDepWdl, _
                                                vDepMonth, vDepDay, vTillDate, vCurDueDate, objDeposit.InterestRate, _
                                                objDeposit.InterestIndicator, objDeposit.InterestFrequency, _
                                                objDeposit.InterestReference, 0, ChkMaturityCrossed)
                                    End If
                                Else
                                    ' Without distribution, one call covers the whole span. Here
                                    ' vTillDate still holds IntDate, while the month and day
                                    ' counts passed in were measured to the possibly capped end
                                    ' date.
                                    vCurNonWorkingDayProv = Maturity(vBalDepWdl, _
                                                vDepMonth, vDepDay, vLastInPdDate, vTillDate, objDeposit.InterestRate, _
                                                objDeposit.InterestIndicator, objDeposit.InterestFrequency, _
                                                objDeposit.InterestReference, 0, ChkMaturityCrossed)
                                End If
                            End If


                            ' Each figure is rounded to 2 decimals before it is added to the
                            ' running totals.
                            vCurDepProduct += Math.Round(objDeposit.DepositAmount, 2)
                            vCurIntDue = vCurIntDue + Math.Round(objDeposit.InterestAmount, 2) - Math.Round(objDeposit.InterestPaid, 2)
                            vCurIntProv += Math.Round(vCurNonWorkingDayProv, 2)
                            vCurIntOpen += Math.Round(objDeposit.InterestAmount, 2)

                            RaiseEvent InfoMsg(" A/c " & pAcNo & " Provision = " & vCurNonWorkingDayProv)

                            RaiseEvent ApplProvAcAmount(pAcNo, 1, objDeposit.DepositNumber, vCurNonWorkingDayProv)

                            ' With distribution, the earlier amount counts as branch interest paid
                            ' and the current amount as branch provision; without it, only
                            ' provision is added.
                            If vIsProvDistrb = True Then
                                vCurBrPaidInt += vSchProvAmount
                                vCurBrProvision += vCurNonWorkingDayProv
                            Else
                                vCurBrProvision += vCurNonWorkingDayProv
                            End If

                            If vIsProvDistrb = True Then
                                'Post Interest Accrued Provision For Party Account
                                vSchProvAmount = Me.RoundOff(vSchProvAmount, 1)

                                ' vLoc1 builds up across deposits within this call and is the
                                ' amount checked by IsTDSApplicable. TDS is then the current
                                ' provision times vRatTDS / 100, passed through RoundOff; for
                                ' example, 500 at 10 percent gives 50.
                                vLoc1 += vSchProvAmount
                                TDS = 0

                                If Me.IsTDSApplicable(pAcNo, vLoc1, vRatTDS, objDeposit.DepositNumber, False, 0) Then
                                    TDS = Me.RoundOff(vCurNonWorkingDayProv * vRatTDS / 100, 1)
                                    vCurBrTaxPaid += TDS
                                    IsTaxAccount = True

                                Else
                                    TDS = 0
                                    IsTaxAccount = False
                                End If

                                ' Party postings go to the deposit's own account, and only when
                                ' PartyEffect is set.
                                Acd = objDeposit.Acno

                                ' For a matured deposit the posting also carries the net interest,
                                ' which is interest booked less interest paid, less cumulative
                                ' tax, less this TDS.
                                If ChkMaturityCrossed Then
                                    If PartyEffect Then
                                        Me.PostForCummPartyApply(Acd, vSchProvAmount, objAccMaster.BranchCode, _
                                        0, True, ChkMaturityCrossed, .InterestAmount - .InterestPaid - .CummulativeTax - TDS, 0, False, 0)
                                    End If
                                Else
                                    If PartyEffect Then
                                        Me.PostForCummPartyApply(Acd, vSchProvAmount, objAccMaster.BranchCode, _
                                        0, True, False, 0, 0, False, 0)
                                    End If
                                End If

                                If ChkMaturityCrossed Then
                                Else
                                    vCurLoc1 = Maturity(vBalDepWdl, _
                                        vDepMonth, vDepDay, vLastInPdDate, vCurDueDate,
                                        objDeposit.InterestRate, objDeposit.InterestIndicator,
                                        objDeposit.InterestFrequency, objDeposit.InterestReference, 0,
                                        ChkMaturityCrossed)

                                End If

                                ' TDS is debited from TDSFromAcNo when that account is set and
                                ' valid, and otherwise from the deposit account. If that record
                                ' cannot be loaded, Acd keeps the deposit account set above.
                                If TDS > 0 Then
                                    If Not IsDBNull(objDeposit.TDSFromAcNo) AndAlso objDeposit.TDSFromAcNo <> 0 Then
                                        ' After this call objAccMaster holds the TDS account,
                                        ' so the branch code read below comes from that
                                        ' record until the deposit account is loaded again.
                                        If objAccMaster.GetRecord(objDeposit.TDSFromAcNo, Nothing, 0, 0, True, True) Then
                                            If objAccMaster.IsValidAccount = True Then
                                                Acd = objDeposit.TDSFromAcNo
                                            Else
                                                Acd = objDeposit.Acno
                                            End If
                                        End If
                                    Else
                                        Acd = objDeposit.Acno
                                    End If
                                    ' TDS postings and the TDS master row are made only when
                                    ' IsForApplication is set; a branch code of 0 on the loaded
                                    ' account falls back to the deposit's branch.
                                    If IsForApplication Then
                                        PostForCummPartyApply(Acd, TDS, IIf(objAccMaster.BranchCode = 0, objDeposit.BranchCode, objAccMaster.BranchCode), 1, False, False, 0, 0, False, 0)
                                        Me.PostForCummPaidApply(Acd, TDS, IIf(objAccMaster.BranchCode = 0, objDeposit.BranchCode, objAccMaster.BranchCode), 3, 3, vRatTDS, False)
                                        AddRecToTDSMaster(TDS, TDS, vRatTDS)

                                    End If
                                    ' Reloads the deposit's own account so that later name and
                                    ' AcNo reads, including the blank-name check, refer to pAcNo.
                                    If objAccMaster.AcNo <> pAcNo Then objAccMaster.GetRecord(pAcNo, Nothing, 0, 0, True, True)

                                End If
                            End If 'End of True for Cumm or nonc distribution

                            ' vCurIntProv is the running total, so once any deposit has produced
                            ' provision, every later deposit is printed as well.
                            If vCurIntProv <> 0 Then
                                With objDeposit
                                    Dim vPartyName As String
                                    Dim vPrnStr As String
                                    vPrnStr = ""
                                    ' The serial number is right-aligned in a 6-character column.
                                    mvarRecordCntr = mvarRecordCntr + 1
                                    mvarRecordCntr = VB6.Format(mvarRecordCntr, "###")
                                    vPrnStr = Space(6 - Len(CStr(mvarRecordCntr))) & mvarRecordCntr & " "

                                    ' The party name is printed only on the first row of an
                                    ' account and padded to 27 characters.
                                    If vTotAcno = objAccMaster.AcNo Then
                                        vPartyName = Space(27)
                                    Else
                                        vPartyName = Left(objAccMaster.Name, 27)
                                    End If

                                    vPrnStr = vPrnStr & vPartyName & Space(27 - Len(vPartyName)) & " "

                                    vPartyName = Left(.ReceiptNumber, 10)
                                    vPrnStr = vPrnStr & Left(vPartyName, 10) & Space(10 - Len(vPartyName)) & " "

                                    vPrnStr = vPrnStr & .InterestFrequency & " "
                                    ' Indicator 1 prints as "Cumm", and any other value as "NonC".
                                    vPrnStr = vPrnStr & IIf(.InterestIndicator = 1, "Cumm", "NonC") & " "

                                    vPrnStr = vPrnStr & .DepositDate

                                    ' Amounts are right-aligned in 15-character columns with 2
                                    ' decimals; for example, 7500 prints as eight spaces followed
                                    ' by 7500.00.
                                    vPrnStr = vPrnStr & Space(15 - Len(VB6.Format(vBalDepWdl, "############.00"))) & VB6.Format(vBalDepWdl, "############.00") & " "

                                    vPrnStr = vPrnStr & Space(15 - Len(VB6.Format(.InterestAmount, "############.00"))) & VB6.Format(.InterestAmount, "############.00") & " "


                                    vCurNonWorkingDayProv = Math.Round(vCurNonWorkingDayProv, 2)

                                    ' When the current provision is zero or negative, the
                                    ' earlier-period amount is printed in this column instead.
                                    If vCurNonWorkingDayProv <= 0 Then
                                        'This code will be applied when Prov. is not distributed in Current period
                                        vSchProvAmount = Math.Round(vSchProvAmount, 2)
                                        vPrnStr = vPrnStr & Space(15 - Len(VB6.Format(vSchProvAmount, "############.00"))) & VB6.Format(vSchProvAmount, "############.00") & " "
                                    Else
                                        vPrnStr = vPrnStr & Space(15 - Len(VB6.Format(vCurNonWorkingDayProv, "############.00"))) & VB6.Format(vCurNonWorkingDayProv, "############.00") & " "
                                    End If

                                    vPrnStr = vPrnStr & Space(15 - Len(VB6.Format(.InterestAmount, "############.00"))) & VB6.Format(.InterestAmount, "############.00") & " "
                                    ' The padding width comes from a shorter pattern than the one
                                    ' used to format the value.
                                    vPrnStr = vPrnStr & Space(13 - Len(VB6.Format(.MaturityAmount, "##########.00"))) & VB6.Format(.MaturityAmount, "############.00") & " "


                                    ' First report line for the deposit; a second detail line
                                    ' follows.
                                    RaiseEvent PrintData(vPrnStr)

                                    ' A repeat row of the same account shows only the deposit
                                    ' number, and otherwise Acno/DepositNumber, right-aligned in
                                    ' 20 characters.
                                    If vTotAcno = objAccMaster.AcNo Then
                                        vPrnStr = .DepositNumber
                                        vPrnStr = Space(20 - Len(vPrnStr)) & vPrnStr
                                    Else
                                        vPrnStr = .Acno & "/" & .DepositNumber
                                        vPrnStr = Space(20 - Len(vPrnStr)) & vPrnStr
                                    End If

                                    ' Frequencies 1 to 4 print as 30, 90, 180 and 365 in a
                                    ' 22-character column; any other value prints nothing here.
                                    If objDeposit.InterestFrequency = 1 Then
                                        vPrnStr = vPrnStr & Space(22 - Len(CStr(30))) & 30 & " "
                                    ElseIf objDeposit.InterestFrequency = 2 Then
                                        vPrnStr = vPrnStr & Space(22 - Len(CStr(90))) & 90 & " "
                                    ElseIf objDeposit.InterestFrequency = 3 Then
                                        vPrnStr = vPrnStr & Space(22 - Len(CStr(180))) & 180 & " "
                                    ElseIf objDeposit.InterestFrequency = 4 Then
                                        vPrnStr = vPrnStr & Space(22 - Len(CStr(365))) & 365 & " "
                                    End If

                                    ' Days are counted inclusively to the end date, from vTillDate
                                    ' when distributed and otherwise from the span start; for
                                    ' example, 1 Mar to 31 Mar prints 31.
                                    vPrnStr = vPrnStr & Space(16 - Len(CStr(vLastInPdDate))) & CStr(vLastInPdDate) & " "
                                    Dim vDepIntDay As Long
                                    If vIsProvDistrb = True Then
                                        vDepIntDay = DateDiff(DateInterval.Day, vTillDate, vCurDueDate) + 1
                                    Else
                                        vDepIntDay = DateDiff(DateInterval.Day, vLastInPdDate, vCurDueDate) + 1
                                    End If
                                    vPrnStr = vPrnStr & Space(5 - Len(CStr(vDepIntDay))) & vDepIntDay & " "
                                    vPrnStr = vPrnStr & Space(6 - Len(CStr(.InterestRate))) & .InterestRate & "% "
                                    ' A null maturity date prints as blank padding.
                                    Dim vMatDateStr As String = If(IsDBNull(.MaturityDate), "", CStr(.MaturityDate))
                                    vPrnStr = vPrnStr & Space(63 - Len(vMatDateStr)) & vMatDateStr & " "

                                    ' Records this account so its next row prints without the
                                    ' name.
                                    vTotAcno = objAccMaster.AcNo

                                    RaiseEvent PrintData(vPrnStr)

                                End With

                            End If

                            ' Outside day-begin with PartyEffect, the old InterestProvision is
                            ' added to vCurOldBrSchProvAmount before the updates. The earlier
                            ' amount, with TDS, is written only when it is non-zero, then the
                            ' current provision, and the record is saved.
                            If Me.PartyEffect And Not vblnIsCalledFromDayBegin Then
                                'If deposit is provisioned on Non working day then 
                                vCurOldBrSchProvAmount = vCurOldBrSchProvAmount + objDeposit.InterestProvision

                                If vSchProvAmount <> 0 Then
                                    UpdateDepositMst(vTillDate, vSchProvAmount, 1, True, TDS, 0, vnTotDistAmt)
                                End If
                                UpdateDepositMst(vCurDueDate, vCurNonWorkingDayProv, 2, False, 0, 0, 0)

                                objDeposit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

                            ElseIf vblnIsCalledFromDayBegin Then
                                ' When called from day-begin, the stored InterestProvision is
                                ' posted to the party account, one update carrying TDS is made,
                                ' and the record is saved. When neither branch applies, the
                                ' deposit record is not saved.
                                PostForPartyProv(pAcNo, objDeposit.InterestProvision, objDeposit.BranchCode, True, False)
                                UpdateDepositMst(vCurDueDate, vCurNonWorkingDayProv, 2, True, TDS, 0, vnTotDistAmt)

                                objDeposit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                            End If

                        End With

                    End If

                End If
            Next

            ' Results are left in class-level totals, raised events and deposit updates, not in
            ' the return value.
            Return Nothing
        Catch ex As Exception
            ' Any failure is rethrown wrapped with this method's name and the module name.
            Throw LANVOVEXError(ex, "CalcProvForAcNonDayBegin", g_modName)
        End Try

    End Function


    ''' <summary>
    ''' Returns Nothing and opens nothing, so calling it has no effect.
    ''' </summary>
    Private Function OpenLogFile()
        Try
            Return Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "OpenLogFile", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Ignores pStr and returns Nothing, so nothing is logged.
    ''' </summary>
    Private Function WriteToLog(ByVal pStr As String)
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing without closing anything.
    ''' </summary>
    Private Function CloseLogFile()
        Return Nothing
    End Function

End Class
