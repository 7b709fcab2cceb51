' Works out interest provision for every fixed deposit held under one account number, from the day
' after its last provision up to IntDate, or up to maturity if that comes first. Each deposit row
' is filtered, then its period is split into whole months and leftover days and priced with
' Maturity. Daily-product schemes instead sum a monthly minimum-balance interest. Results are
' added to class-level branch totals, tax is posted when the provision due date has passed, two
' report lines go out through PrintData, and the deposit record is written back. objDeposit and
' the bAccounts object must be loaded before their fields are read, and the bAccounts object is
' reloaded after any tax-account switch.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Solroza.Banking.Core.clsException
Imports Solroza.Banking.CBS.DAL.DataAccessLayer
Imports Solroza.Banking.CBS.Utils
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bFDInterest_Old
	Inherits BusinessCommon

    ''' <summary>
    ''' For each deposit under pAcNo, this works out the interest from the day after the last
    ''' provision up to IntDate, or to the maturity date if that is earlier. It deducts tax where it
    ''' applies, prints two report lines and updates the deposit record. It always returns Nothing,
    ''' and any error is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function CalcProvForAcNonDayBegin(ByVal pAcNo As Double) As Object
        Try

            Dim intLoop As Integer
            Dim AcNo As Double
            Dim pblnTDSYN As Boolean
            Dim vnCalcTDS As Double
            Dim vnInterestAmount As Double
            Dim vnCumInterestAmount As Double
            Dim vnDayAge As Long
            Dim strString As String
            Dim pdtmCalcDate As Date
            Dim objDepMulti As System.Data.DataTable
            Dim DepStartDate As Date
            Dim mo As bAccounts
            Dim DataSelect As DataSelectEnum
            Dim pblnIsMatRec As Boolean
            Dim vblnProvDone As Boolean
            Dim vnLDay As Short
            Dim ProvAmount As Decimal
            Dim pdblAmount As Decimal
            Dim vAcNo As Double
            Dim vCurDepAmount As Decimal
            Dim vnAcType As Short
            Dim InterestReference As Short
            Dim vnMonthAge As Short
            Dim DayDiff As Short
            Dim MonthDiff As Short
            Dim vdtmToCalcDate As Date
            Dim vnInterestProvision As Decimal
            Dim dtData As DataTable
            Dim pdblflaterate As Single
            Dim pstrPrintLine As String
            Dim tdate As Object
            Dim pdtmFirstProvDate As Object
            Dim pdtmMatDate As Object
            mo = New bAccounts
            dtData = New DataTable
            mo = New bAccounts
            ' An existing objAcType instance is kept across calls. Nothing in this method loads a
            ' record into it, yet its SchemeNature is read further down.
            If objAcType Is Nothing Then
                objAcType = New bAccountType
            End If
            objDeposit = New bDepositMaster
            ' objDepMulti only supplies the list of rows to walk. Every value used afterwards
            ' comes from objDeposit after its GetRecord call for each row.
            objDepMulti = objDeposit.GetList(pAcNo, False, False, False)
            ' The bAccounts object holds pAcNo for the whole loop. Its SchemeNature, BranchCode,
            ' Name and AcNo are read below, and the tax branch may swap it to another account and
            ' then restore it.
            mo.GetRecord(pAcNo)
            For intLoop = 0 To objDepMulti.Rows.Count - 1
                ' Column 7 of each row is the account-type key. It is used both in the range test
                ' and in the GetRecord lookup that loads the deposit.
                vnAcType = CType(objDepMulti.Rows(intLoop).Item(7), Short)
                ' These values are reset for each deposit so that amounts from one deposit never
                ' carry into the next. vnTotDistAmt is a class field that is passed on to
                ' UpdateDepositMst.
                vnTotDistAmt = 0
                vnCalcTDS = 0
                ProvAmount = 0
                vnInterestProvision = 0
                vblnProvDone = False
                ' When no range is active, every row is processed. Otherwise only types inside the
                ' inclusive bounds are processed; with From 10 and To 20, type 15 is handled and
                ' type 21 is skipped.
                If Not mvarIsAcRangeActive OrElse (vnAcType >= CShort(mvarFromDeposit) And vnAcType <= CShort(mvarToDeposit)) Then
                    If PartyEffect Then
                        DataSelect = DataSelectEnum.PartiesInvolved
                    Else
                        DataSelect = DataSelectEnum.AllInvolved
                    End If

                    ' A failed lookup skips the row silently, with no message and no totals
                    ' touched.
                    If objDeposit.GetRecord(pAcNo, vnAcType, TrnFDOptionEnum.AllOption) Then
                        ' A deposit is skipped when a forward cheque has been issued, when it has
                        ' no deposit date, or when it starts after IntDate, so nothing accrues
                        ' before it exists.
                        If Not IsDBNull(objDeposit.IsFwdChqIssued) And objDeposit.IsFwdChqIssued = 1 Then Continue For
                        If IsDBNull(objDeposit.DepositDate) Then Continue For
                        If DateTime.Compare(objDeposit.DepositDate, IntDate) > 0 Then Continue For

                        ' The principal that earns interest is the deposit less any part
                        ' withdrawals, with a null withdrawal treated as zero. For example, 50000
                        ' less 10000 gives 40000.
                        vCurDepAmount = objDeposit.DepositAmount - IIf(IsDBNull(objDeposit.PartWithdrawal), 0, objDeposit.PartWithdrawal)
                        vlngDailyScrollId = 0
                        With objDeposit
                            InterestReference = .InterestReference
                            ' Date.MinValue marks the case where there is no provision date. The
                            ' test further down then falls back to the deposit date.
                            pdtmFirstProvDate = IIf(IsDBNull(objDeposit.ProvisionDate), Date.MinValue, objDeposit.ProvisionDate)


                            If Not IsDBNull(objDeposit.ProvisionDate) Or Not IsDate(objDeposit.ProvisionDate) Then
                            Else
                                pdtmFirstProvDate = CDate(objDeposit.ProvisionDate)
                            End If


                            If IsNothing(pdtmFirstProvDate) Or IsDate(pdtmFirstProvDate) = False OrElse pdtmFirstProvDate = Date.MinValue Then
                                pdtmFirstProvDate = CDate(objDeposit.DepositDate)
                            End If
                            ' When a real provision date exists and differs from the deposit date,
                            ' accrual starts the next day so that the provided day is not counted
                            ' twice. For example, a provision on 31-Mar starts the new period on
                            ' 1-Apr. A start taken from the deposit date includes that day.
                            If IsDBNull(objDeposit.ProvisionDate) Or CDate(pdtmFirstProvDate) = CDate(objDeposit.DepositDate) Then
                            Else
                                pdtmFirstProvDate = DateAdd(DateInterval.Day, 1, CDate(pdtmFirstProvDate))
                            End If

                            ' tdate is the end of accrual and vdtmToCalcDate is the end of the
                            ' first priced span. Both start as IntDate.
                            tdate = IntDate
                            vblnProvDone = False
                            vdtmToCalcDate = CDate(tdate)
                            vnInterestProvision = 0
                            If IsDBNull(CDate(objDeposit.ProvisionDueDate)) Or IsDate(objDeposit.ProvisionDueDate) = False Then
                                tdate = IntDate
                            ElseIf IsDBNull(objDeposit.ProvisionDueDate) Or CDate(objDeposit.ProvisionDueDate) >= IntDate Then
                                tdate = IntDate
                                vblnProvDone = False
                            Else
                                tdate = IntDate
                                vblnProvDone = True
                                vdtmToCalcDate = CDate(GetTillDate())
                            End If

                            ' The end date is capped at maturity. With IntDate 31-Mar and maturity
                            ' 15-Mar, tdate becomes 15-Mar. A null maturity keeps IntDate.
                            If IsDBNull(objDeposit.MaturityDate) Or CDate(objDeposit.MaturityDate) >= CDate(tdate) Then
                            Else
                                tdate = objDeposit.MaturityDate
                            End If
                            MonthDiff = 0
                            DayDiff = 0
                            pdtmMatDate = pdtmFirstProvDate

                            ' Whole months are counted only for deposits with a month period;
                            ' otherwise the whole span is counted in days. Months run to
                            ' vdtmToCalcDate, while the leftover days below run to tdate.
                            If objDeposit.PeriodMonth <> 0 Then
                                MonthDiff = DateDiff(DateInterval.Month, CDate(pdtmFirstProvDate), vdtmToCalcDate)
                            End If

                            If MonthDiff <> 0 Then
                                ' pdtmMatDate becomes the first day after the whole months. For
                                ' example, a start of 1-Jan with an end of 31-Mar gives MonthDiff
                                ' 2 and pdtmMatDate 1-Mar.
                                pdtmMatDate = DateAdd(DateInterval.Month, MonthDiff, CDate(pdtmFirstProvDate))
                            End If


                            ' vnLDay is the month length used to fold days into months. February
                            ' in any year divisible by 4 is forced to 29.
                            vnLDay = LDay(CType(Month(CDate(tdate)), Integer))

                            If Month(CDate(tdate)) = 2 And Year(CDate(tdate)) Mod 4 = 0 Then
                                vnLDay = 29
                            End If

                            If CDate(pdtmMatDate) <> CDate(pdtmFirstProvDate) And CDate(pdtmMatDate) = CDate(tdate) Then
                                DayDiff = 0
                            Else
                                ' Leftover days are counted inclusively. When they fill a whole
                                ' month exactly, they become one more month; from 1-Mar to 31-Mar
                                ' gives 31 days, 31 Mod 31 = 0, so MonthDiff goes from 2 to 3 and
                                ' DayDiff becomes 0.
                                DayDiff = DateDiff(DateInterval.Day, CDate(pdtmMatDate), CDate(tdate)) + 1
                                If DayDiff > 0 AndAlso (DayDiff Mod vnLDay) = 0 Then
                                    MonthDiff = MonthDiff + DayDiff \ vnLDay
                                    DayDiff = 0
                                End If
                            End If

                            ' A deposit with neither months nor days to accrue moves on to the
                            ' next row with no totals, events or updates.
                            If DayDiff <= 0 And MonthDiff <= 0 Then
                                Continue For
                            End If

                            ' A missing SchemeNature stops the whole loop, not just this deposit,
                            ' so later deposits of the account are not processed.
                            If IsDBNull(objAcType.SchemeNature) Or IsNothing(objAcType.SchemeNature) Then
                                Exit For
                            End If
                            If objAcType.SchemeNature = "F" Or objAcType.SchemeNature = "R" Then
                                vnMonthAge = 0
                            End If

                            ' The daily-product scheme is taken from the account (mo), not from
                            ' the account type. Each month from the start date to tdate adds the
                            ' minimum balance times rate/1200. For example, 10000 at 6% adds 50
                            ' for each month.
                            If mo.SchemeNature = "D" Then
                                Dim dtmDepStartDate As Date

                                DepStartDate = CDate(pdtmFirstProvDate)
                                ' One pass runs per month start from the first provision day while
                                ' it is still on or before tdate, so a part month at the end
                                ' counts as a full pass. From 1-Jan to 15-Mar this makes three
                                ' passes: 1-Jan, 1-Feb and 1-Mar.
                                Do While DepStartDate <= tdate
                                    dtmDepStartDate = DepStartDate.AddMonths(1)
                                    pdtmCalcDate = DepStartDate
                                    ' Each pass asks for the minimum balance over the whole
                                    ' start-to-tdate span, with pdtmCalcDate as the month being
                                    ' priced. ChkDailyProdWithCtrl may then change that amount
                                    ' before the rate is applied.
                                    pdblAmount = GetMinBalBetweenDate(CDate(pdtmFirstProvDate), CDate(tdate), pdtmCalcDate, objDeposit.Acno, False, False)
                                    pdblAmount = ChkDailyProdWithCtrl(pdblAmount)

                                    ProvAmount = ProvAmount + (pdblAmount * objDeposit.InterestRate / CDec(1200))
                                    DepStartDate = dtmDepStartDate
                                Loop
                            Else
                                ' When the due date has passed, the first Maturity call prices the
                                ' due part from the start to vdtmToCalcDate into
                                ' vnInterestProvision. Months and days are then recounted for the
                                ' remainder, which becomes ProvAmount.
                                If vblnProvDone Then

                                    vnInterestProvision = Maturity(vCurDepAmount, MonthDiff, DayDiff, CDate(pdtmFirstProvDate), _
                                    vdtmToCalcDate, objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, _
                                    objDeposit.InterestReference, 0, pblnIsMatRec, False)

                                    If pblnIsMatRec Then
                                        ' When pblnIsMatRec is set, the due part is replaced by
                                        ' whatever maturity value is not yet recorded as interest.
                                        ' For example, 115000 - 100000 - 10000 gives 5000.
                                        vnInterestProvision = .MaturityAmount - .DepositAmount - .InterestAmount
                                    End If
                                    MonthDiff = 0
                                    DayDiff = 0

                                    If objDeposit.PeriodMonth <> 0 Then
                                        MonthDiff = DateDiff(DateInterval.Month, vdtmToCalcDate, CDate(tdate))
                                    End If

                                    vnLDay = LDay(CType(Month(vdtmToCalcDate), Integer))

                                    If Month(vdtmToCalcDate) = 2 And Year(vdtmToCalcDate) Mod 4 = 0 Then
                                        vnLDay = 29
                                    End If

                                    DayDiff = DateDiff(DateInterval.Day, vdtmToCalcDate, CDate(tdate)) + 1

                                    ' The remainder is priced in days only when it is shorter than
                                    ' a month or the interest indicator is 2. Otherwise whole
                                    ' months are used and the days are dropped. For example, 1-Mar
                                    ' to 20-Mar gives 20 days, which is less than 31, so MonthDiff
                                    ' becomes 0.
                                    If DayDiff < vnLDay Or objDeposit.InterestIndicator = 2 Then
                                        If MonthDiff <> 0 Then
                                            MonthDiff = 0
                                        End If
                                    Else
                                        If MonthDiff <> 0 Then
                                            DayDiff = 0
                                        End If
                                    End If

                                    If DayDiff <= 0 And MonthDiff <= 0 AndAlso DayDiff <= 0 Then
                                        Continue For
                                    End If

                                    ProvAmount = Maturity(vCurDepAmount, MonthDiff, DayDiff, vdtmToCalcDate, _
                                    CDate(tdate), objDeposit.InterestRate, objDeposit.InterestIndicator, objDeposit.InterestFrequency, _
                                    objDeposit.InterestReference, 0, pblnIsMatRec, False)

                                Else

                                    ' The end date passed here is vdtmToCalcDate, which is IntDate
                                    ' in this branch. The month and day counts, however, came from
                                    ' tdate, which may have been capped at maturity.
                                    ProvAmount = Maturity(vCurDepAmount, MonthDiff, DayDiff, CDate(pdtmFirstProvDate), vdtmToCalcDate, objDeposit.InterestRate, objDeposit.InterestIndicator, _
                                    objDeposit.InterestFrequency, objDeposit.InterestReference, 0, pblnIsMatRec, False)

                                End If
                            End If

                            ' These branch totals are class fields that this method never resets.
                            ' They keep growing across each deposit and across every call.
                            vCurDepProduct = vCurDepProduct + Math.Round(objDeposit.DepositAmount, 2)
                            vCurIntDue = vCurIntDue + Math.Round(objDeposit.InterestAmount, 2) - Math.Round(objDeposit.InterestPaid, 2)
                            vCurIntProv = vCurIntProv + Math.Round(ProvAmount, 2)
                            vCurIntOpen = vCurIntOpen + Math.Round(objDeposit.InterestAmount, 2)

                            RaiseEvent InfoMsg(" A/c " & pAcNo & " Provision = " & ProvAmount)
                            ' The provision is announced once per deposit before any tax or
                            ' write-back, using the deposit number as the key.
                            RaiseEvent ApplProvAcAmount(pAcNo, EnumTransactionType.Deposits, objDeposit.DepositNumber, ProvAmount)


                            ' With a passed due date, the due part counts as paid interest and the
                            ' remainder as provision. Otherwise the whole amount is provision.
                            If vblnProvDone Then
                                vCurBrPaidInt = vCurBrPaidInt + vnInterestProvision
                                vCurBrProvision = vCurBrProvision + ProvAmount
                            Else
                                vCurBrProvision = vCurBrProvision + ProvAmount
                            End If

                            If vblnProvDone Then
                                vnInterestProvision = RoundOff(vnInterestProvision, 1)
                                ' vnCumInterestAmount is local and starts at zero on each call, so
                                ' the tax test sees the running interest for this account. For
                                ' example, 3000 on the first deposit and 4000 on the second sends
                                ' 7000 for the second.
                                vnCumInterestAmount = vnCumInterestAmount + vnInterestProvision
                                vnCalcTDS = 0

                                If IsTDSApplicable(pAcNo, CDec(vnCumInterestAmount), pdblflaterate, objDeposit.DepositNumber) Then
                                    ' Tax is charged on ProvAmount at pdblflaterate percent, after
                                    ' the test on the cumulative interest. For example, 5000 at 10
                                    ' gives 500.
                                    vnCalcTDS = RoundOff(ProvAmount * pdblflaterate / 100, 1)
                                    vCurBrTaxPaid = vCurBrTaxPaid + vnCalcTDS
                                    pblnTDSYN = True
                                Else
                                    vnCalcTDS = 0
                                    pblnTDSYN = False
                                End If

                                AcNo = objDeposit.Acno

                                ' Postings happen only under PartyEffect. On maturity, the net
                                ' figure passed is interest less paid interest, less earlier tax,
                                ' less this tax; for example 10000 - 2000 - 500 - 300 gives 7200.
                                If pblnIsMatRec Then
                                    If PartyEffect Then

                                        PostForCummPartyApply(AcNo, vnInterestProvision, mo.BranchCode, Nothing, True, pblnIsMatRec, (.InterestAmount - .InterestPaid - .CummulativeTax) - vnCalcTDS, 0, False, 0)

                                    End If
                                Else
                                    If PartyEffect Then
                                        PostForCummPartyApply(AcNo, vnInterestProvision, mo.BranchCode, Nothing, True, False, 0, 0, False, 0)
                                    End If
                                End If

                                If pblnIsMatRec Then
                                Else
                                    vnInterestAmount = Maturity(vCurDepAmount, MonthDiff, DayDiff, CDate(pdtmFirstProvDate), CDate(tdate), objDeposit.InterestRate, objDeposit.InterestIndicator, _
                                    objDeposit.InterestFrequency, objDeposit.InterestReference, 0, pblnIsMatRec, False)
                                End If


                                If vnCalcTDS > 0 Then
                                    ' Tax is taken from TDSFromAcNo only when that account loads
                                    ' and is valid; otherwise it stays on the deposit account.
                                    ' Loading it replaces mo for the tax posting, after which mo
                                    ' is reloaded for this account.
                                    If Not IsDBNull(objDeposit.TDSFromAcNo) And objDeposit.TDSFromAcNo <> 0 Then

                                        If mo.GetRecord(objDeposit.TDSFromAcNo) Then
                                            If mo.IsValidAccount Then
                                                AcNo = objDeposit.TDSFromAcNo
                                            Else

                                                AcNo = objDeposit.Acno
                                            End If
                                        End If
                                    Else

                                        AcNo = objDeposit.Acno
                                    End If


                                    ' Tax is posted and recorded only for applications. The branch
                                    ' code falls back to the deposit's own branch when the loaded
                                    ' account has none.
                                    If IsForApplication Then
                                        PostForCummPartyApply(AcNo, vnCalcTDS, IIf(mo.BranchCode = Nothing, objDeposit.BranchCode, mo.BranchCode), 1, False, False, 0, 0, False, 0)
                                        PostForCummPaidApply(AcNo, vnCalcTDS, IIf(mo.BranchCode = Nothing, objDeposit.BranchCode, mo.BranchCode), 3, 3, pdblflaterate, False)

                                        AddRecToTDSMaster(vnCalcTDS, vnCalcTDS, pdblflaterate)
                                    End If
                                    ' This restores pAcNo so that the print lines and the later
                                    ' postings read the original account rather than the tax
                                    ' account.
                                    If mo.AcNo <> pAcNo Then mo.GetRecord(pAcNo)
                                End If
                            End If
                            ' The test is on the running provision total, not this deposit's
                            ' amount. Once any deposit of the call has a provision, every later
                            ' deposit that reaches this point is printed.
                            If vCurIntProv <> 0 Then
                                With objDeposit
                                    strString = ""
                                    mvarRecordCntr = mvarRecordCntr + 1
                                    mvarRecordCntr = VB6.Format(mvarRecordCntr, "###")
                                    ' The record counter is right-aligned in six columns; for
                                    ' example, 7 prints as five spaces, then 7, then a space.
                                    strString = VB.Space(6 - VB.Len(CType((mvarRecordCntr), String))) & mvarRecordCntr & " "
                                    ' vAcNo holds the account printed last. It starts at zero on
                                    ' each call, so the name appears on the first line of an
                                    ' account and blanks fill the line for later deposits of the
                                    ' same account.
                                    If vAcNo = mo.AcNo Then
                                        pstrPrintLine = VB.Space(27)
                                    Else
                                        pstrPrintLine = VB.Left(mo.Name, 27)
                                    End If
                                    strString = strString & pstrPrintLine & VB.Space(27 - Len(pstrPrintLine)) & " "
                                    pstrPrintLine = VB.Left((.ReceiptNumber), 10)
                                    strString = strString & VB.Left(pstrPrintLine, 10) & VB.Space(10 - Len(pstrPrintLine)) & " "
                                    strString = strString & CType(.InterestFrequency, String) & " "
                                    strString = strString & IIf(.InterestIndicator = 1, "Cumm", "NonC") & " "
                                    strString = strString & .DepositDate
                                    ' Amounts are right-aligned in 15 columns with two decimals;
                                    ' for example, 40000 prints as seven spaces and then 40000.00.
                                    strString = strString & VB.Space(15 - Len(VB6.Format(vCurDepAmount, "############.00"))) & VB6.Format(vCurDepAmount, "############.00") & " "
                                    strString = strString & VB.Space(15 - Len(VB6.Format(.InterestAmount, "############.00"))) & VB6.Format(.InterestAmount, "############.00") & " "

                                    ProvAmount = Math.Round(ProvAmount, 2)
                                    ' When the provision rounds to zero or below, the due part is
                                    ' printed in its place.
                                    If ProvAmount <= 0 Then
                                        vnInterestProvision = Math.Round(vnInterestProvision, 2)

                                        strString = strString & VB.Space(15 - Len(VB6.Format(vnInterestProvision, "############.00"))) & VB6.Format(vnInterestProvision, "############.00") & " "
                                    Else
                                        strString = strString & VB.Space(15 - Len(VB6.Format(ProvAmount, "############.00"))) & VB6.Format(ProvAmount, "############.00") & " "
                                    End If
                                    strString = strString & VB.Space(15 - Len(VB6.Format(.InterestAmount, "############.00"))) & VB6.Format(.InterestAmount, "############.00") & " "
                                    strString = strString & VB.Space(13 - Len(VB6.Format(.MaturityAmount, "##########.00"))) & VB6.Format(.MaturityAmount, "############.00") & " "
                                    RaiseEvent PrintData(strString)

                                    ' The second line shows the deposit number alone for a
                                    ' repeated account, or the account and deposit number for a
                                    ' new one, right-aligned in 20 columns.
                                    If vAcNo = mo.AcNo Then
                                        strString = CType(.DepositNumber, String)
                                        strString = VB.Space(20 - Len(strString)) & strString
                                    Else
                                        strString = CType(.Acno, String) & "/" & CType(.DepositNumber, String)
                                        strString = VB.Space(20 - Len(strString)) & strString
                                    End If
                                    ' Interest frequencies 1 to 4 print as 30, 90, 180 and 365
                                    ' days. Any other value leaves this column out.
                                    If objDeposit.InterestFrequency = 1 Then
                                        strString = strString & VB.Space(22 - Len(CType(30, String))) & CType(30, String) & " "
                                    ElseIf objDeposit.InterestFrequency = 2 Then
                                        strString = strString & VB.Space(22 - Len(CType(90, String))) & CType(90, String) & " "
                                    ElseIf objDeposit.InterestFrequency = 3 Then
                                        strString = strString & VB.Space(22 - Len(CType(180, String))) & CType(180, String) & " "
                                    ElseIf objDeposit.InterestFrequency = 4 Then
                                        strString = strString & VB.Space(22 - Len(CType(365, String))) & CType(365, String) & " "
                                    End If
                                    strString = strString & VB.Space(16 - Len(CType(pdtmFirstProvDate, String))) & CType(pdtmFirstProvDate, String) & " "

                                    If vblnProvDone Then
                                        ' The day count is inclusive and starts at vdtmToCalcDate
                                        ' when the due date has passed, or at the first provision
                                        ' day otherwise. From 1-Mar to 31-Mar gives 31.
                                        vnDayAge = DateDiff(DateInterval.Day, vdtmToCalcDate, CDate(tdate)) + 1
                                    Else
                                        vnDayAge = DateDiff(DateInterval.Day, CDate(pdtmFirstProvDate), CDate(tdate)) + 1
                                    End If

                                    strString = strString & VB.Space(5 - Len(CType(vnDayAge, String))) & CType(vnDayAge, String) & " "
                                    strString = strString & VB.Space(6 - Len(CType(.InterestRate, String))) & CType(.InterestRate, String) & "% "
                                    strString = strString & VB.Space(63 - Len(CType(.MaturityDate, String))) & CType(.MaturityDate, String) & " "
                                    vAcNo = mo.AcNo

                                    RaiseEvent PrintData(strString)
                                End With
                            End If

                            ' There are two write-back modes. Outside day-begin with PartyEffect,
                            ' the due part is written as mode 1 only when it is nonzero, then the
                            ' provision is written as mode 2. From day-begin, the provision is
                            ' written as mode 2 together with the tax. In both modes objDeposit is
                            ' saved after the UpdateDepositMst calls; with neither flag set,
                            ' nothing is written.
                            If PartyEffect = True And vblnIsCalledFromDayBegin = False Then
                                ' InterestProvision is read into the old-provision total before
                                ' UpdateDepositMst runs and before the save.
                                vCurOldBrSchProvAmount = vCurOldBrSchProvAmount + objDeposit.InterestProvision
                                If vnInterestProvision <> 0 Then

                                    UpdateDepositMst(vdtmToCalcDate, vnInterestProvision, 1, True, (vnCalcTDS), 0, vnTotDistAmt, 0)
                                End If

                                UpdateDepositMst(tdate, ProvAmount, 2, False, 0, 0, 0, 0)
                                objDeposit.InsertUpdateRecord(DataUpdateEnum.Update)

                            ElseIf vblnIsCalledFromDayBegin = True Then
                                ' The party provision is posted from InterestProvision as read
                                ' before UpdateDepositMst runs for this deposit.
                                PostForPartyProv(pAcNo, objDeposit.InterestProvision, objDeposit.BranchCode, True)
                                UpdateDepositMst(tdate, ProvAmount, 2, True, vnCalcTDS, 0, vnTotDistAmt, 0)
                                objDeposit.InsertUpdateRecord(DataUpdateEnum.Update)
                            End If
                        End With
                    End If
                End If
            Next intLoop

            Return Nothing
        Catch ex As Exception
            ' Any failure, including one midway through the loop, is wrapped with the method name
            ' and g_modName. Deposits already processed keep their totals and any writes made for
            ' them.
            Throw LANVOVEXError(ex, "CalcProvForAcNonDayBegin", g_modName)
        End Try
    End Function

End Class
