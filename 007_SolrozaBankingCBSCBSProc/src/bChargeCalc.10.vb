' Posts the computed charges in rsFinalOutPut as daily-transaction vouchers and records what was
' actually paid. ApplyCharge walks each charge row, adds service tax, and debits the party
' account. It then credits the profit-and-loss account, either one credit per row or one combined
' credit per branch. Rows that cannot be debited in full go to the pending-charges table.
' sSaveDailyTrn builds and validates each voucher and passes scroll and batch numbers back by
' reference, so later vouchers in the same branch join the same scroll. TrsfToChgPaidDetails
' copies the final rows into the paid-details table.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Utilities

Partial Public Class bChargeCalc
    Inherits BusinessCommon


    ''' <summary>
    ''' The date and branch-range parameters are not read here, and only rows already in
    ''' rsFinalOutPut are posted. pCheckBalance and UpToBalance choose between three debit modes.
    ''' pGenerateSingleVoucherForPL holds the PL credits back and sums them into one voucher per
    ''' branch instead of one per row.
    ''' </summary>
    Private Sub ApplyCharge(ByVal pStDt As Object, ByVal pEndDt As Object, _
    ByVal pStBrCode As Integer, ByVal pEndBrCode As Integer, _
    Optional ByVal pCheckBalance As Boolean = False, Optional ByVal pGenerateSingleVoucherForPL As Boolean = False)

        Dim mObjDTrans As bDailyTransactions
        Dim mObjDCharge As dChargeCalc
        Dim mPendingCharges As dPendingCharges
        Dim lAcMast As bAccountMaster
        Dim lTransCount As Integer, lChgErrStr As String, mScrollNo As Integer
        Dim drMain As DataRow

        ' vAmtPL holds the PL account number, not an amount, when one combined PL voucher is made.
        ' vPLAcBrCode is the branch code of the row last debited. vCrTrn receives the
        ' balance-short flag from sSaveDailyTrn.
        Dim vAmtPL As Double, vPLAcBrCode As Integer, vCrTrn As Boolean, lCurBrCode As Integer
        Dim lDTAuto As Long
        Dim lCntr As Integer, lChgVoucher As String

        'Net Account Wise
        Dim lAmtAcc As Decimal, lPLAmount As Decimal, lAmount As Decimal, lAmtSchd As Decimal, lUpToBalAmt As Decimal

        'Service Tax
        Dim mServiceTaxApplAmount As Decimal, mServiceTaxNote As String, mServiceTaxApplAmountHolder As Decimal

        ' Takes the account's clear balance after a charge is fully posted, so
        ' sChargesApplayAcWithZeroBal can adjust the held amount for that charge.
        Dim lOnholdAmountForZeroBalSpecialAc As Decimal

        lAmtAcc = 0
        lPLAmount = 0
        lOnholdAmountForZeroBalSpecialAc = 0
        lAmtSchd = 0
        lUpToBalAmt = 0
        ' lTransCount and mScrollNo are passed to sSaveDailyTrn as scroll id and batch id. They
        ' start at 0 so the first voucher of a branch gets new numbers, and the vouchers after it
        ' reuse them.
        lTransCount = 0
        mScrollNo = 0
        lCntr = 0
        lDTAuto = 0

        Try
            ' When PartyEffect is off nothing is posted and the pending table is not saved.
            If Not PartyEffect Then Exit Sub

            mObjDTrans = New bDailyTransactions
            mObjDCharge = New dChargeCalc
            mPendingCharges = New dPendingCharges
            lAcMast = New bAccountMaster

            ' The pending-charges table and the next pending auto number are both loaded before
            ' the loop. The table is written back only once, after every row.
            rsPendingChg = mObjDCharge.GetPendingRs()
            vlngPendingAuto = 0
            vlngPendingAuto = mPendingCharges.GetNextAutoForPendingCharges()
            For Each drMain In rsFinalOutPut.Rows
                mServiceTaxNote = ""
                mServiceTaxApplAmount = 0


                ''' Calculate Service For final applied charges
                mServiceTaxApplAmountHolder = IIf(IsDBNull(drMain.Item("FinalApplChg")) = True, 0, drMain.Item("FinalApplChg"))
                ' Service tax is worked out only on a non-zero charge and is added into
                ' FinalApplChg. For example, a charge of 100 with a rounded tax of 18 leaves
                ' FinalApplChg at 118, and that total is what gets debited.
                If mServiceTaxApplAmountHolder <> 0 Then
                    If blnStaxApplicable = True Then
                        mServiceTaxApplAmount = GetServicetaxNew(mvarStaxType, mvarStaxPattern, _
                                                           drMain.Item("PLAcNo"), mvarWorkingDate, _
                                                           IIf(IsDBNull(drMain.Item("FinalApplChg")) = True, 0, drMain.Item("FinalApplChg")), _
                                                           mServiceTaxNote, False, 0, False, 0, False)

                        mServiceTaxApplAmount = RoundOff(mServiceTaxApplAmount, 1)

                        drMain.Item("FinalApplChg") = IIf(IsDBNull(drMain.Item("FinalApplChg")) = True, 0, drMain.Item("FinalApplChg")) + mServiceTaxApplAmount
                    End If

                End If


                mServiceTaxApplAmountHolder = IIf(IsDBNull(drMain.Item("FinalApplChg")) = True, 0, drMain.Item("FinalApplChg"))
                If mServiceTaxApplAmountHolder <> 0 Then
                    ' For charge number 158, CheckFDBalanceForMinimumBalanceCharges returning True
                    ' zeroes only the holder, not FinalApplChg. The row then fails the later "> 0"
                    ' test and is skipped, and CalcTotalChg records 0.
                    If drMain.Item("ChargesNo") = 158 Then
                        '''This is Minimum balance charge
                        If CheckFDBalanceForMinimumBalanceCharges(drMain.Item("AcNo")) = True Then
                            mServiceTaxApplAmountHolder = 0
                        End If
                    End If
                End If

                drMain.Item("CalcTotalChg") = mServiceTaxApplAmountHolder

                ' lCurBrCode starts at 0, so the first row only sets the branch and never triggers
                ' the branch-change flush below.
                If lCurBrCode = 0 Then lCurBrCode = gBranchCode(drMain.Item("AcNo"))

                ' Rows are taken in table order, so a new branch closes off the previous one. The
                ' combined PL credit is posted with vAmtPL and vPLAcBrCode still holding the
                ' previous branch's values, because both are updated only further down. The
                ' description, however, comes from the current row.
                If lCurBrCode <> gBranchCode(drMain.Item("AcNo")) Then
                    'Brcode change so clear PL amount
                    'PL amount
                    If pGenerateSingleVoucherForPL Then
                        If lPLAmount > 0 Then
                            If StartChargeNo = 153 Then ' MICR Charges
                                lChgVoucher = "Cr PL for chg.type MICR Charges"
                            Else
                                lChgVoucher = "Cr PL for chg.type " & drMain.Item("ChargeDesc")
                            End If
                            Call sSaveDailyTrn(lPLAmount, EnumClass.TransactionNatureEnum.Credit, lChgVoucher, vAmtPL, _
                                            TransactionTypeEnum.Charges, _
                                            vPLAcBrCode, vCrTrn, lTransCount, mScrollNo)
                        End If

                    End If

                    ' Resetting the running PL total and the scroll and batch numbers makes the
                    ' next branch start a fresh voucher group.
                    lPLAmount = 0
                    lTransCount = 0
                    mScrollNo = 0

                End If

                lCurBrCode = gBranchCode(drMain.Item("AcNo"))
                If pGenerateSingleVoucherForPL Then
                    ' A zero PL account number does not overwrite vAmtPL, so the last non-zero one
                    ' is kept for the combined credit.
                    If drMain.Item("PLAcNo") <> 0 Then vAmtPL = drMain.Item("PLAcNo")
                End If
                ' Only positive amounts are posted. Zero, negative and suppressed minimum-balance
                ' rows produce no voucher and no pending entry.
                If mServiceTaxApplAmountHolder > 0 Then

                    lCntr = lCntr + 1

                    lChgErrStr = "Generating Vouchers For A/c " & drMain.Item("AcNo") & _
                                "...... Total Records " & lCntr & "\" & rsFinalOutPut.Rows.Count

                    RaiseEvent InfoMsg(lChgErrStr)

                    lAmtAcc = lAmtAcc + drMain.Item("FinalApplChg")

                    ' The debit narration is cut to 100 characters. The per-row PL credit
                    ' narrations built later are not cut.
                    lChgVoucher = Left("Dr party for chg.type " & drMain.Item("ChargeDesc"), 100)

                    ' The branch code is taken as the first four characters of the account number.
                    ' It is used as the branch of every voucher for this row, including the PL
                    ' credit.
                    vPLAcBrCode = Left(CStr(drMain.Item("Acno")), 4)

                    ' Balance-check mode debits only when the charge is strictly below the current
                    ' balance. A charge equal to or above the balance goes wholly to pending
                    ' charges.
                    If pCheckBalance Then
                        If drMain.Item("FinalApplChg") < GetAccountBalance(drMain.Item("AcNo")) Then

                            lDTAuto = 0

                            ' lDTAuto returns the new transaction's auto number, which the
                            ' income-leakage record then stores. A failed debit goes to pending
                            ' only when sSaveDailyTrn reports the balance as short. Any other
                            ' failure drops the row.
                            If sSaveDailyTrn(drMain.Item("FinalApplChg"), _
                                      EnumClass.TransactionNatureEnum.Debit, lChgVoucher, drMain.Item("Acno"), _
                                      TransactionTypeEnum.Charges, _
                                      vPLAcBrCode, vCrTrn, lTransCount, mScrollNo, lDTAuto, mServiceTaxNote, mServiceTaxApplAmount) Then
                                Call AddRecToIncomeLekage(1, vPLAcBrCode, ApplyDate, CInt(lDTAuto), CLng(Val(drMain.Item("AcNo") & "")), CLng(Val(drMain.Item("PLAcNo") & "")), TransactionNatureEnum.Debit, lChgVoucher, drMain.Item("ChargesNo"), drMain.Item("PatternNo"), drMain.Item("SubPatternNo"), drMain.Item("FinalApplChg"), drMain.Item("FinalApplChg"), drMain.Item("FinalApplChg"), 0)
                                If Not pGenerateSingleVoucherForPL Then
                                    ' In per-row mode the PL credit is posted only when the row
                                    ' has a positive PL account, and the zero-balance update
                                    ' follows only if that credit succeeds. In combined mode the
                                    ' amount is added to lPLAmount instead.
                                    If drMain.Item("PLAcNo") > 0 Then
                                        lChgVoucher = "Cr PL for chg.type " & drMain.Item("ChargeDesc") & " For A/c " & drMain.Item("ACNo")
                                        If sSaveDailyTrn(drMain.Item("FinalApplChg"), EnumClass.TransactionNatureEnum.Credit, lChgVoucher, _
                                        CDbl(drMain.Item("PLAcNo")), _
                                        TransactionTypeEnum.Charges, _
                                        vPLAcBrCode, vCrTrn, lTransCount, mScrollNo) Then

                                            'Update sp_charges_Applay_ac_with_zero_bal
                                            lOnholdAmountForZeroBalSpecialAc = lAcMast.GetClearBalance(drMain.Item("AcNo"))
                                            Call sChargesApplayAcWithZeroBal(drMain.Item("Acno"), drMain.Item("ChargesNo"), drMain.Item("FinalApplChg"), lOnholdAmountForZeroBalSpecialAc)

                                        End If
                                    End If
                                Else
                                    lPLAmount = lPLAmount + drMain.Item("FinalApplChg")
                                End If
                            ElseIf vCrTrn Then
                                Call AddRecToPendingCharges(vPLAcBrCode, drMain)
                            End If

                        Else
                            Call AddRecToPendingCharges(vPLAcBrCode, drMain)
                        End If
                    ElseIf UpToBalance = 1 Then
                        lUpToBalAmt = GetAccountBalance(drMain.Item("AcNo"))
                        lUpToBalAmt = lUpToBalAmt - mvarUpToBalanceAmt
                        lAmtSchd = drMain.Item("FinalApplChg")
                        ' When the balance is already below the floor, the whole charge is
                        ' pending. lAmount then equals lAmtSchd, so the remainder step below adds
                        ' nothing more.
                        If lUpToBalAmt < 0 Then
                            Call AddRecToPendingCharges(vPLAcBrCode, drMain)
                        Else
                            lAmtSchd = drMain.Item("FinalApplChg")

                            If lAmtSchd > lUpToBalAmt Then
                                drMain.Item("FinalApplChg") = lUpToBalAmt
                            End If

                            If sSaveDailyTrn(drMain.Item("FinalApplChg"), _
                                          EnumClass.TransactionNatureEnum.Debit, lChgVoucher, drMain.Item("Acno"), _
                                          TransactionTypeEnum.Charges, _
                                          vPLAcBrCode, vCrTrn, lTransCount, mScrollNo, lDTAuto, mServiceTaxNote, mServiceTaxApplAmount) Then
                                ' The income-leakage record here gets the scheduled amount
                                ' (lAmtSchd) and the amount actually debited, so the capped part
                                ' can be seen.
                                Call AddRecToIncomeLekage(1, vPLAcBrCode, ApplyDate, CInt(lDTAuto), CLng(Val(drMain.Item("AcNo") & "")), CLng(Val(drMain.Item("PLAcNo") & "")), TransactionNatureEnum.Debit, lChgVoucher, drMain.Item("ChargesNo"), drMain.Item("PatternNo"), drMain.Item("SubPatternNo"), lAmtSchd, drMain.Item("FinalApplChg"), lAmtSchd, 0)
                                If Not pGenerateSingleVoucherForPL Then
                                    If drMain.Item("PLAcNo") > 0 Then
                                        lChgVoucher = "Cr PL for chg.type " & drMain.Item("ChargeDesc") & " For A/c " & drMain.Item("ACNo")
                                        If sSaveDailyTrn(drMain.Item("FinalApplChg"), EnumClass.TransactionNatureEnum.Credit, lChgVoucher, _
                                        CDbl(drMain.Item("PLAcNo")), _
                                        TransactionTypeEnum.Charges, _
                                        vPLAcBrCode, vCrTrn, lTransCount, mScrollNo) Then

                                            'Update sp_charges_Applay_ac_with_zero_bal
                                            lOnholdAmountForZeroBalSpecialAc = lAcMast.GetClearBalance(drMain.Item("AcNo"))
                                            Call sChargesApplayAcWithZeroBal(drMain.Item("Acno"), drMain.Item("ChargesNo"), lAmtSchd, lOnholdAmountForZeroBalSpecialAc)

                                        End If
                                    End If
                                Else
                                    lPLAmount = lPLAmount + drMain.Item("FinalApplChg")
                                End If
                            ElseIf vCrTrn Then
                                Call AddRecToPendingCharges(vPLAcBrCode, drMain)
                            End If
                        End If

                        ' FinalApplChg is briefly overwritten with the leftover so
                        ' AddRecToPendingCharges records that amount. It is then restored to the
                        ' amount debited, so the paid details show what was charged.
                        lAmount = CDec(drMain.Item("FinalApplChg"))
                        If (lAmtSchd - drMain.Item("FinalApplChg")) > 0 Then
                            drMain.Item("FinalApplChg") = lAmtSchd - drMain.Item("FinalApplChg")
                            Call AddRecToPendingCharges(vPLAcBrCode, drMain)
                        End If

                        drMain.Item("FinalApplChg") = lAmount
                    Else
                        ' With neither balance mode set, the full charge is debited without
                        ' checking the balance first. Only sSaveDailyTrn's own validation can send
                        ' it to pending.
                        If sSaveDailyTrn(drMain.Item("FinalApplChg"), _
                                      EnumClass.TransactionNatureEnum.Debit, lChgVoucher, drMain.Item("Acno"), _
                                      TransactionTypeEnum.Charges, _
                                      vPLAcBrCode, vCrTrn, lTransCount, mScrollNo, lDTAuto, mServiceTaxNote, mServiceTaxApplAmount) Then
                            Call AddRecToIncomeLekage(1, vPLAcBrCode, ApplyDate, CInt(lDTAuto), CLng(Val(drMain.Item("AcNo") & "")), CLng(Val(drMain.Item("PLAcNo") & "")), TransactionNatureEnum.Debit, lChgVoucher, drMain.Item("ChargesNo"), drMain.Item("PatternNo"), drMain.Item("SubPatternNo"), drMain.Item("FinalApplChg"), drMain.Item("FinalApplChg"), drMain.Item("FinalApplChg"), 0)
                            If Not pGenerateSingleVoucherForPL Then
                                If drMain.Item("PLAcNo") > 0 Then
                                    lChgVoucher = "Cr PL for chg.type " & drMain.Item("ChargeDesc") & " For A/c " & drMain.Item("ACNo")
                                    If sSaveDailyTrn(drMain.Item("FinalApplChg"), EnumClass.TransactionNatureEnum.Credit, lChgVoucher, CDbl(drMain.Item("PLAcNo")), TransactionTypeEnum.Charges, vPLAcBrCode, vCrTrn, lTransCount, mScrollNo) Then

                                        'Update sp_charges_Applay_ac_with_zero_bal
                                        lOnholdAmountForZeroBalSpecialAc = lAcMast.GetClearBalance(drMain.Item("AcNo"))
                                        Call sChargesApplayAcWithZeroBal(drMain.Item("Acno"), drMain.Item("ChargesNo"), drMain.Item("FinalApplChg"), lOnholdAmountForZeroBalSpecialAc)

                                    End If
                                End If
                            Else
                                lPLAmount = lPLAmount + drMain.Item("FinalApplChg")
                            End If
                        ElseIf vCrTrn Then
                            Call AddRecToPendingCharges(vPLAcBrCode, drMain)
                        End If
                    End If

                End If

            Next

            ' The last branch is never closed by a branch change in the loop, so its combined PL
            ' credit is posted here. The narration uses the last row's description, or fixed text
            ' for MICR charges (start charge 153).
            If pGenerateSingleVoucherForPL Then
                If lPLAmount > 0 Then
                    If StartChargeNo = 153 Then ' MICR Charges
                        lChgVoucher = "Cr PL for chg.type MICR Charges"
                    ElseIf rsFinalOutPut.Rows.Count > 0 Then
                        lChgVoucher = "Cr PL for chg.type " & rsFinalOutPut.Rows(rsFinalOutPut.Rows.Count - 1).Item("ChargeDesc")
                    Else
                        lChgVoucher = "Cr PL for chg.type Min. Balance Calc Special "
                    End If
                    Call sSaveDailyTrn(lPLAmount, EnumClass.TransactionNatureEnum.Credit, lChgVoucher, vAmtPL, _
                                    TransactionTypeEnum.Charges, _
                                    vPLAcBrCode, vCrTrn, lTransCount, mScrollNo)
                End If
            End If

            ' Saves every pending-charge row collected during the loop in one call.
            Call mObjDCharge.InsertUpdateRecord(rsPendingChg)

        Catch ex As Exception
            ' Any failure is rewrapped with the method and module name. Vouchers already inserted
            ' before the failure are not undone here.
            Throw LANVOVEXError(ex, "ApplyCharge", gModuleName)
        Finally
            mObjDTrans = Nothing
            mObjDCharge = Nothing
            mPendingCharges = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds one authorised, system-generated charge voucher and inserts it. It returns True only
    ''' when a record was written. pRefIsBalShort is set when a non-journal voucher failed
    ''' validation on a loan, cash or term-deposit account whose balance is short. pScrollId,
    ''' pBatchId and pDailyAuto return the numbers the insert gave out, so the caller can chain
    ''' later vouchers onto them.
    ''' </summary>
    Private Function sSaveDailyTrn(ByVal pnDTAmount As Decimal, ByVal pnDTCrDr As Byte, _
    ByVal psParticular As String, ByVal pnAcno As Double, ByVal pnTrnType As Short, _
    ByVal pnBrCode As Integer, ByRef pRefIsBalShort As Boolean, _
    Optional ByRef pScrollId As Integer = 0, Optional ByRef pBatchId As Integer = 0, _
    Optional ByRef pDailyAuto As Long = 0, _
    Optional ByVal sServiceTaxVoucherInfo As String = "", _
    Optional ByVal mServiceTax As Decimal = 0) As Boolean


        Dim mDailyTrn As bDailyTransactions
        Dim lAcType As Short

        Try

            mDailyTrn = New bDailyTransactions

            ' Cleared on every call so an earlier shortfall does not carry over to this voucher.
            pRefIsBalShort = False

            With mDailyTrn
                .TrnAuto = 0
                .Amount = pnDTAmount
                .CrDr = pnDTCrDr
                ' The caller's narration always has the class-level mParticulars appended, trimmed
                ' and separated by a space.
                .Particulars = psParticular & " " & mParticulars.Trim
                .AcNo = pnAcno
                .TrnType = pnTrnType
                .BranchCode = pnBrCode
                ' Deposit base-type accounts get a reference-code voucher and every other account
                ' a journal voucher. The voucher type then decides which validation path is used
                ' below.
                lAcType = .gBaseType(pnAcno)
                If lAcType = BaseTypeEnum.Deposit Then
                    .VoucherType = VoucherTypesEnum.IDBI_ReferenceCode
                Else
                    .VoucherType = VoucherTypesEnum.JournalVoucher
                End If
                .VoucherTakenFrom = TransProcessEnum.SystemProcess
                .TrnDate = ApplyDate
                .OperatorID = Supervisor
                .EntryNode = NodeID
                .AuthorisationNode = NodeID
                .Supervisor = Supervisor
                .Authorised = 1
                .SystemGenerated = 1
                .DenominationFlag = 1
                .TrnProcessType = TransProcessEnum.ChargeCalculation
                .CurrencyAmount = .Amount
                If Not IsDateNull(ValueDate) Then .ValueDate = ValueDate
                ' Scroll and batch numbers are copied only when the caller already has them. Zero
                ' lets the insert give out new ones.
                If pScrollId > 0 Then .ScrollID = pScrollId
                If pBatchId > 0 Then .TDBatchNumber = pBatchId
                .blnChargesAtDayEndTime = blnChargesAtDayEndTime

                ' Added on 28-Dec-2012 setting service tax nature information i.e either cr or dr
                ' for switch vouchers
                If blnStaxApplicable = True Then
                    .ServiceTaxVoucherInfo = sServiceTaxVoucherInfo & ""
                End If

                Dim lCanDo As Boolean = False
                If .VoucherType = VoucherTypesEnum.JournalVoucher Then
                    ' mPassingLevel uses -1 to mean not yet loaded, so the supervisor's passing
                    ' level is looked up once and cached for later calls.
                    If mPassingLevel = -1 Then
                        mPassingLevel = gPassingLevel(Supervisor)
                    End If
                    ' Journal vouchers that fail IsValidForChargesNew return False straight away.
                    ' Any balance-short flag comes from that call, and the account check in the
                    ' Else branch below is never reached.
                    lCanDo = IsValidForChargesNew(mDailyTrn, mPassingLevel, pRefIsBalShort)
                    If lCanDo = False Then
                        Return False
                    End If
                Else
                    lCanDo = .IsValidForCharges
                End If

                If lCanDo Then
                    ' Service-tax and day-end runs insert through InsertUpdateRecord. A failure
                    ' there appends the voucher's error text and raises ErrorProcess before
                    ' returning False.
                    If blnStaxApplicable Or blnChargesAtDayEndTime Then ''' IF STAXAPPLICABLE IS TRUE THEN MOVE TO OLD PROCEDURE WORKING
                        If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                            pScrollId = .ScrollID
                            pBatchId = .TDBatchNumber
                            pDailyAuto = .TrnAuto
                        Else
                            ' Handlers receive ErrorStr after this voucher's error text is
                            ' appended.
                            ErrorStr = ErrorStr & .ErrorStr
                            RaiseEvent ErrorProcess(ErrorStr)
                            Exit Function
                        End If
                        sSaveDailyTrn = True
                    Else
                        ' On the stored-procedure path a zero amount is not inserted, and the
                        ' function returns False without any error text. Cheque date and value
                        ' date are forced to the transaction date first.
                        If .Amount <> 0 Then ''' CONDITION FOR STOP PAYMENT ZERO CHARGE ISSUE
                            .ChequeDate = .TrnDate
                            .ValueDate = .TrnDate
                            If InsertThruSP(mDailyTrn) Then
                                pDailyAuto = mDailyTrn.TrnAuto
                                pScrollId = mDailyTrn.ScrollID
                                pBatchId = mDailyTrn.TDBatchNumber
                            Else
                                ' A stored-procedure failure only appends to ErrorStr, and no
                                ' ErrorProcess event is raised here.
                                ErrorStr = ErrorStr & mDailyTrn.ErrorStr
                                Exit Function
                            End If
                            sSaveDailyTrn = True
                        End If
                    End If
                Else
                    ' Reached only when a non-journal voucher fails IsValidForCharges. For loan,
                    ' cash and term-deposit accounts, a failed balance check sets pRefIsBalShort,
                    ' which the caller uses to move the charge to pending.
                    If .Accounts.GetRecord(pnAcno, Nothing, 0, 0, True, True) Then
                        If ((.Accounts.BaseType = BaseTypeEnum.LoanAccounts) Or _
                        (.Accounts.BaseType = BaseTypeEnum.Cash) Or (.Accounts.BaseType = BaseTypeEnum.Term_Deposits)) _
                        Then
                            If .IsValidForBalanceShort = False Then
                                pRefIsBalShort = True
                            End If
                        End If
                    End If
                    sSaveDailyTrn = False
                End If

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "sSaveDailyTrn", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Copies each final charge row, with its flat, fixed, calculated, minimum and maximum parts
    ''' and effective dates, into the paid-details table stamped with ApplyDate. It saves the table
    ''' and returns it. IsCalForPeriodical does not depend on the row, so either every row is copied
    ''' or none, and an empty table is still saved and returned.
    ''' </summary>
    Private Function TrsfToChgPaidDetails(ByVal pStDt As Object, ByVal pEndDt As Object)
        Try
            Dim lObjDChg As New dChargeCalc
            Dim mrsChgs As DataTable
            mrsChgs = lObjDChg.GetRsForPaidDetails
            Dim drMain, dr As DataRow
            For Each drMain In rsFinalOutPut.Rows
                If IsCalForPeriodical = 1 Then
                    dr = mrsChgs.NewRow
                    dr.Item("Acno") = drMain.Item("Acno")
                    dr.Item("brGrade") = drMain.Item("brGrade")
                    dr.Item("PatternNo") = drMain.Item("PatternNo")
                    dr.Item("SubPatternNo") = drMain.Item("SubPatternNo")
                    ' The source column ApplAmtType is stored under ApplAmtNo in the paid-details
                    ' table.
                    dr.Item("ApplAmtNo") = drMain.Item("ApplAmtType")
                    dr.Item("BaseType") = drMain.Item("BaseType")
                    dr.Item("Flat") = drMain.Item("FlatCharge")
                    dr.Item("Fixed") = drMain.Item("Fixed")
                    dr.Item("Calculated") = drMain.Item("CalculatedCharges")
                    dr.Item("Minimum") = drMain.Item("MinCharge")
                    dr.Item("Maximum") = drMain.Item("MaxCharge")
                    dr.Item("FinalApplChg") = drMain.Item("FinalApplChg")
                    dr.Item("FromDate") = drMain.Item("EffFrom")
                    dr.Item("ToDate") = drMain.Item("EffTo")
                    dr.Item("ApplyDate") = ApplyDate
                    mrsChgs.Rows.Add(dr)
                    dr = Nothing
                End If
            Next
            ' Rows are saved in one call after the loop. The table is returned afterwards so the
            ' caller can use the rows that were written.
            lObjDChg.InsertUpdateRecord(mrsChgs)
            TrsfToChgPaidDetails = mrsChgs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "TrsfToChgPaidDetails", gModuleName)
        End Try
    End Function
End Class
