' Posts the party-side and distribution entries for fixed-deposit interest or tax in the
' bFDInterest business class. A single function first writes one entry for the deposit: interest,
' a reversal of excess interest, or tax. For non-cumulative interest it then either pays the net
' amount whole to the ECS deposit GL or splits it among receiving accounts read from
' fGetMultipleIntAplAc, and posts the total back against the interest GL and the deposit. Entries
' go straight through dDailytransactions.Proc_InsertTrans_SP, or through the bDailyTransactions
' business object when a remittance, journal or loan-repayment voucher is needed. Shared class
' state carries the run: objDeposit and objAcType describe the deposit, the scroll and batch
' numbers read back after the first insert are reused by later entries, and vnTotDistAmt receives
' the total distributed.
Imports System.Configuration
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.Core
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bFDInterest
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns True when the first party entry is inserted, and False on an early exit or a failed
    ''' insert. It is also set back to False if the day-begin second leg or the first summary entry
    ''' fails. pCurAmt may be negative, which makes it a reversal. pCurAmtOverInt is added once, to
    ''' the first receiver processed. When the net amount is not positive, mRecoverableint is set
    ''' for the caller to the amount that could not be paid.
    ''' </summary>
    Private Function PostForCummPartyApplyNew(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, _
                                      Optional ByVal pIsTDSEntry As Short = 0, Optional ByVal pIsForNonCum As Boolean = False, Optional ByVal pIsForLastInt As Boolean = False, Optional ByVal pCurAmtOverInt As Decimal = 0, _
                                      Optional ByVal pCurTaxAmt As Decimal = 0.0, Optional ByVal pIsPayThroughECS As Boolean = False, Optional ByVal bECSClientRefno As Integer = 0, _
                                      Optional ByRef mRecoverableint As Double = 0.0, Optional ByVal mIsLienAc As Boolean = False) As Boolean
        ' GL account numbers copied from objAcType once, so every entry below posts against the
        ' same heads. The check mIntGLAcno <> mPartyGLAcno decides whether a second leg goes to
        ' the interest GL.
        Dim mPartyGLAcno As Double
        Dim mIntGLAcno As Double
        Dim mIntPayGLAcno As Double
        Dim mTDSPayGLAcno As Double
        Dim mChargeAcno As Double

        ' Reused in three ways: as a text log of "account=percent / " pairs, then as the array of
        ' "|" records from Split, and then as the text log again after it is reset to "".
        Dim mCummPartyAcno As Object
        Dim mAcContraType As Byte
        Dim mAcContraSchType As Byte
        Dim mAcContraSubType As String
        Dim mAcContraIndex As Byte
        Dim mAcGLCode As String = ""
        ' Loop index over the receiver arrays. It stays Nothing in the ECS path, where it is only
        ' reached behind a check that mPayFavouring is Nothing.
        Dim mLPCtr As Object

        Dim mPayDailyTrn As uDailyTransactions
        Dim mAcDailytrn As dDailytransactions
        Dim bDailyTrn As bDailyTransactions
        Dim mTrn As dTransactions
        Dim mAcType As dAccounts
        Dim mvarRemmiterName As String = ""
        ' Per-receiver favouring names taken from field 9 of each record. It stays Nothing unless
        ' the multiple-account list is parsed.
        Dim mPayFavouring() As String
        Dim mTrnCur As bCurrency
        Dim mECSpayGLAc As Double
        Dim mInterest As Decimal
        ' Sum of the shares actually inserted, not of the shares computed. The summary entries and
        ' vnTotDistAmt use this value, so a failed share insert is left out of the contra total.
        Dim mTotDistAmt As Decimal

        ' Set for each receiver when its share must go through bDailyTrn as a voucher (BC, DD,
        ' journal or loan repayment) rather than as a direct daily-transaction row.
        Dim mRecoup As Boolean = False

        Try

            ' Both early exits leave the function result at its default of False, and no entry is
            ' written.
            If PartyEffect = False Then
                Exit Function
            End If

            If pCurAmt = 0 Then Exit Function

            bDailyTrn = New bDailyTransactions
            ' The five GL numbers are read before mTrn is built, because the transaction type and
            ' the second legs depend on comparing mIntGLAcno with mPartyGLAcno.
            mTDSPayGLAcno = objAcType.TDSPayableGLAccount
            mIntPayGLAcno = objAcType.InterestPaidAccount
            mIntGLAcno = objAcType.InterestPayableAccount
            mPartyGLAcno = objAcType.GLAccountNumber
            mChargeAcno = objAcType.ChargesReceivableAcno
            mTrn = New dTransactions
            With mTrn
                ' Code 3 is the default side. Tax entries and negative amounts switch it to code 6
                ' below.
                .dlyCrDr = 3
                .dlyDepositNumber = objDeposit.DepositNumber
                ' A TDS entry on an account whose base type is not 6 is posted without a deposit
                ' number and with type 21. Otherwise the type is 26 when interest has its own GL,
                ' and 21 when it shares the party GL.
                If pIsTDSEntry = 1 And gBaseType(pAcNo) <> 6 Then
                    .dlyDepositNumber = 0
                    .dlyTrnType = 21
                ElseIf mIntGLAcno <> mPartyGLAcno Then
                    .dlyTrnType = 26
                Else
                    .dlyTrnType = 21
                End If
                .dlyAcno = pAcNo
                .Acno = pAcNo
                .BranchCode = pBrCode
                .dlyBranchCode = pBrCode
                .dlyTrnDate = WorkingDate
                .Amount = pCurAmt
                .dlyTrnAmount = pCurAmt
                .dlyVoucherType = VoucherTypesEnum.Deposit_Voucher
                .dlyVoucherTakenFrom = ModuleTypesEnum.FixedDeposit
                .dlyOperator = Operator_Renamed
                .dlySupervisor = Operator_Renamed
                .dlyAuthorised = 1
                .dlyChequeDate = WorkingDate
                .dlyValueDate = WorkingDate
                .dlyCurrencyCode = objDeposit.DispAcCurrency
                .CurrencyCode = objDeposit.DispAcCurrency
                ' The tax entry keeps pCurAmt as given and posts it on side 6 with a "Tax Payable"
                ' narration.
                If pIsTDSEntry = 1 Then
                    .dlyParticulars = " Tax Payable - by party " & objDeposit.Acno & "/" & objDeposit.DepositNumber
                    .dlyCrDr = 6
                Else
                    .dlyParticulars = " Interest Receive " & " Int.Rate = " & objDeposit.InterestRate & _
                                   " on " & objDeposit.DepositAmount & " from Int.Paid A/c " & mIntPayGLAcno
                    ' A negative amount is posted as its absolute value on side 6. For example,
                    ' -150 becomes a 150 entry narrated as a reversal of excess interest.
                    If pCurAmt < 0 Then
                        .dlyCrDr = 6
                        .Amount = Math.Abs(pCurAmt)
                        .dlyTrnAmount = Math.Abs(pCurAmt)
                        .dlyParticulars = "Reversal of Excess Interest" & " = " & objDeposit.InterestRate & _
                                            " on " & objDeposit.DepositAmount & " from Int.Paid A/c " & mIntPayGLAcno
                    End If
                End If
                .dlySystemGenerated = 1
                .dlyDenominationFlag = 1
                .dlyAuthorised = 1
                .dlyTrnProcessType = TransProcessEnum.BatchProcessing
                ' The same scroll ID is reused so that all legs of this application group under
                ' one scroll. After the first insert it is refreshed from the record.
                .dlyScrollID = vlngDailyScrollId
                .dlyEntryNode = mvarNodeid
                .dlyAuthoNode = mvarNodeid
                .EntryNode = mvarNodeid
                .CurrencyAmount = .dlyTrnAmount
                .CurrencyRate = 1
                .dlyCurrencyAmt = .dlyTrnAmount
                .dlyCurrencyRate = 1
                mAcDailytrn = New dDailytransactions
                ' Only the result of this first insert sets the function to True. The scroll ID
                ' and TD batch number read back here are stored in class fields that later entries
                ' copy.
                If mAcDailytrn.Proc_InsertTrans_SP(mTrn, 0, Nothing) = True Then
                    PostForCummPartyApplyNew = True
                    vlngDailyScrollId = .dlyScrollID
                    vlngTDBatchNumber = .dlyTDBatchNo
                    If pIsTDSEntry <> 1 Then
                        ' During day begin, a non-tax entry is posted a second time with type 21
                        ' against the interest GL when that GL differs from the party GL. Side and
                        ' amount are the same as the first leg.
                        If vblnIsCalledFromDayBegin = True Then
                            If mIntGLAcno <> mPartyGLAcno Then
                                .dlyTrnType = 21
                                .dlyAcno = mIntGLAcno
                                .Acno = mIntGLAcno
                                .dlyScrollID = vlngDailyScrollId
                                .dlyDepositNumber = 0
                                .dlyTrnProcessType = TransProcessEnum.BatchProcessing
                                .dlyEntryNode = mvarNodeid
                                .dlyAuthoNode = mvarNodeid
                                .EntryNode = mvarNodeid
                                .CurrencyAmount = .dlyTrnAmount
                                .CurrencyRate = 1
                                .dlyCurrencyAmt = .dlyTrnAmount
                                .dlyCurrencyRate = 1
                                If mAcDailytrn.Proc_InsertTrans_SP(mTrn, 0, Nothing) = False Then
                                    PostForCummPartyApplyNew = False
                                End If
                            End If
                        End If
                    End If
                Else
                    PostForCummPartyApplyNew = False
                End If

                ' After a successful tax entry, a matching leg is posted to the interest GL with
                ' type 3. For a bank of nature 11 and a base type other than 6, the empty branch
                ' skips that leg.
                If PostForCummPartyApplyNew AndAlso pIsTDSEntry = 1 Then
                    If GetBankNature() = 11 And gBaseType(pAcNo) <> 6 Then
                    ElseIf mIntGLAcno <> mPartyGLAcno Then 'party a/c should be reflect the actual share benefit

                        .dlyCrDr = 6
                        .dlyDepositNumber = 0
                        .dlyParticulars = " Tax Payable - by party " & objDeposit.Acno & "/" & objDeposit.DepositNumber
                        .dlyTrnType = 3
                        .dlyAcno = mIntGLAcno
                        .Acno = mIntGLAcno
                        .dlyScrollID = vlngDailyScrollId
                        .dlyTrnProcessType = TransProcessEnum.BatchProcessing
                        .EntryNode = mvarNodeid
                        .dlyEntryNode = mvarNodeid
                        .dlyAuthoNode = mvarNodeid
                        .CurrencyAmount = .dlyTrnAmount
                        .CurrencyRate = 1
                        .dlyCurrencyAmt = .dlyTrnAmount
                        .dlyCurrencyRate = 1
                        ' The result of this insert is not checked, so its failure does not change
                        ' the function's result.
                        mAcDailytrn.Proc_InsertTrans_SP(mTrn, 0, Nothing)
                    End If
                End If

            End With
            With bDailyTrn
                ' A reversal (negative amount) stops here: no share is distributed, and
                ' vnTotDistAmt is left unchanged.
                If pCurAmt < 0 Then

                ElseIf Not pIsTDSEntry = 1 Then
                    If pIsForNonCum = True Then 'Changed on 10/08/2011
                        ' Tax is netted out only when it is non-zero and smaller than the amount.
                        ' For example, 1000 with tax 100 leaves 900, while tax of 1000 or more
                        ' leaves pCurAmt unchanged.
                        If pCurTaxAmt <> 0 And pCurTaxAmt < pCurAmt Then
                            pCurAmt = pCurAmt - pCurTaxAmt
                        End If
                        ' ECS payment sends the whole net interest to one GL, instead of splitting
                        ' it by the percentages in the multiple-account list.
                        If pIsPayThroughECS Then
                            mTrnCur = New bCurrency
                            ' The ECS deposit GL is read from the "INR" currency record. If that
                            ' record or the GL account is not found, nothing is posted and
                            ' mTotDistAmt stays 0, so no summary entry follows.
                            If mTrnCur.GetRecord("INR") Then
                                mECSpayGLAc = mTrnCur.ECSDepositGLAc
                                If .Accounts.GetRecord(mECSpayGLAc, Nothing, 0, 0, True, True) Then
                                    ' A GL account with status 9 receives nothing.
                                    If .Accounts.Status <> 9 Then
                                        ' Over-interest is added to the net amount before posting.
                                        ' For example, 900 net plus 25 over-interest posts 925.
                                        pCurAmt = pCurAmt + pCurAmtOverInt
                                        mInterest = pCurAmt
                                        .CrDr = TransactionNatureEnum.Credit
                                        .AcNo = mECSpayGLAc
                                        .TrnType = 21
                                        .TrnDate = WorkingDate
                                        .Amount = mInterest
                                        .VoucherType = VoucherTypesEnum.Deposit_Voucher
                                        .VoucherTakenFrom = ModuleTypesEnum.FixedDeposit
                                        .OperatorID = Operator_Renamed
                                        .Supervisor = Operator_Renamed
                                        .Authorised = 1
                                        .BranchCode = pBrCode
                                        .Particulars = objDeposit.Acno & "/" & objDeposit.DepositNumber & _
                                                       " - Interest from " & objDeposit.Acno & "/" & objDeposit.DepositNumber & _
                                                       " FD Rt." & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & _
                                                       " through ECS "
                                        .SystemGenerated = 1
                                        .DenominationFlag = 1
                                        .Authorised = 1
                                        .TrnProcessType = TransProcessEnum.BatchProcessing
                                        .ScrollID = vlngDailyScrollId
                                        .EntryNode = mvarNodeid
                                        .AuthorisationNode = mvarNodeid
                                        ' A base-type 1 GL of account nature 8 or 5 needs
                                        ' remittance details: nature 8 is issued as a bankers
                                        ' cheque, and nature 5 as a demand draft with a
                                        ' constituent bank code.
                                        If .Accounts.BaseType = 1 Then
                                            If .Accounts.GLPL.AccountNature = 8 Or .Accounts.GLPL.AccountNature = 5 Then
                                                If .RemitDetails Is Nothing Then .RemitDetails = New bTrnRemitDetails
                                                If .Accounts.GLPL.AccountNature = 8 Then
                                                    .VoucherType = VoucherTypesEnum.BankersCheque
                                                    .RemitDetails.SUBTRCODE = "BC"
                                                Else
                                                    .VoucherType = VoucherTypesEnum.DemandDraft
                                                    .RemitDetails.SUBTRCODE = "DD"
                                                    .RemitDetails.RemConstituentBankCode = GetConstBankCode(.AcNo)
                                                End If
                                                .RemitDetails.RemmiterName = mvarRemmiterName
                                                ' There is no favouring list in the ECS path, so the
                                                ' favouring name falls back to the remitter name.
                                                If mPayFavouring Is Nothing OrElse Trim(mPayFavouring(mLPCtr)) = "" Then
                                                    .RemitDetails.Favouring = mvarRemmiterName
                                                Else
                                                    .RemitDetails.Favouring = Trim(mPayFavouring(mLPCtr))
                                                End If
                                                .RemitDetails.BCRemarks = objDeposit.Acno & "/" & objDeposit.DepositNumber
                                                If IsDate(objDeposit.ProvisionDueDate) Then
                                                    .RemitDetails.BCRemarks = .RemitDetails.BCRemarks & ".Interest Applied Upto " & VB6.Format(objDeposit.ProvisionDueDate, "dd-MM-yyyy")
                                                End If
                                                .RemitDetails.AuthoriseSign1 = Operator_Renamed
                                                .RemitDetails.AuthoriseSign2 = Operator_Renamed
                                                .RemitDetails.Commission = 0
                                            End If
                                        End If
                                        ' For a base-type 5 GL the voucher type set above is
                                        ' replaced by a journal voucher.
                                        If .Accounts.BaseType = 5 Then
                                            .VoucherType = VoucherTypesEnum.JournalVoucher
                                        End If
                                        .EntryNode = mvarNodeid
                                        .AuthorisationNode = mvarNodeid
                                        If .InsertUpdateRecord(1) Then
                                            mTotDistAmt = mTotDistAmt + mInterest
                                            ' The ECS GL is logged as taking 100 percent, in the
                                            ' same "account=percent / " form the split path uses.
                                            mCummPartyAcno = mCummPartyAcno & mECSpayGLAc & "=" & 100 & " / "
                                            ' The ECS instruction is generated only after the
                                            ' voucher is saved. Its result is not acted on.
                                            If GenerateFDIntthroughECS(bECSClientRefno, objDeposit.Acno, pBrCode, .Amount, objDeposit.DepositNumber) Then

                                            End If
                                        End If

                                    End If

                                End If

                            End If
                        Else
                            'First Check whether Acno is party a/c or not, if yes then no interest
                            'Transfer
                            If mIsLienAc = True Then
                                'Check whether account is NPA exempted or not
                                If objAcType.IsNPAExempted = 1 Then
                                    ' For a lien account whose type is NPA-exempted, the jump
                                    ' skips all distribution, the summary entries and the
                                    ' vnTotDistAmt update. The function keeps the result of the
                                    ' first insert.
                                    GoTo ExitForClosure1
                                End If
                            End If

                            Dim mCummPartyAcnos As String
                            ' The result is a "|"-separated list of records, each "^"-separated.
                            ' Field 0 is the receiving account number, 1 the percentage, 5 the
                            ' deposit number and 9 the favouring name. A record with fewer than 10
                            ' fields fails at index 9 and goes to the Catch.
                            mCummPartyAcnos = fGetMultipleIntAplAc(pAcNo)

                            ' With no receiving accounts there is nothing to distribute, and the
                            ' same jump skips the summary and the vnTotDistAmt update.
                            If mCummPartyAcnos = "" Then GoTo ExitForClosure1

                            ' Provisionally holds the gross amount. It is overwritten by
                            ' mTotDistAmt once distribution finishes.
                            vnTotDistAmt = pCurAmt
                            ' The extra "|" makes Split end with one empty element, which the
                            ' loops exclude through UBound - 1. For example, "A^50^…|B^50^…"
                            ' becomes three elements with UBound 2, so the arrays hold indexes 0
                            ' and 1.
                            mCummPartyAcnos = mCummPartyAcnos & "|"

                            mCummPartyAcno = Split(mCummPartyAcnos, "|")

                            Dim mCummPartyAcnosTemp As Object
                            Dim mAmount() As Double
                            Dim mIntPct() As Single
                            Dim mRemmiterNames() As String
                            ' The four arrays are sized to the record count so that the same index
                            ' addresses a receiver's account, percentage, favouring name and
                            ' remitter field.
                            ReDim mAmount(UBound(mCummPartyAcno) - 1)
                            ReDim mIntPct(UBound(mCummPartyAcno) - 1)
                            ReDim mPayFavouring(UBound(mCummPartyAcno) - 1)
                            ReDim mRemmiterNames(UBound(mCummPartyAcno) - 1)


                            ' Fields are assigned through late-bound Object values, so a
                            ' non-numeric account or percentage fails the conversion and reaches
                            ' the Catch.
                            For mLPCtr = 0 To UBound(mCummPartyAcno) - 1
                                mCummPartyAcnosTemp = Split(mCummPartyAcno(mLPCtr), "^")
                                mAmount(mLPCtr) = mCummPartyAcnosTemp(0)
                                mIntPct(mLPCtr) = mCummPartyAcnosTemp(1)
                                mPayFavouring(mLPCtr) = mCummPartyAcnosTemp(9)
                                mRemmiterNames(mLPCtr) = mCummPartyAcnosTemp(5)
                            Next


                            ' Cleared so it can collect the "account=percent / " log of shares
                            ' that were actually posted.
                            mCummPartyAcno = ""

                            For mLPCtr = 0 To UBound(mAmount)

                                ' A receiver that is the deposit's own account is skipped, so
                                ' interest is not transferred back into the deposit.
                                If mAmount(mLPCtr) = objDeposit.Acno Then
                                Else
                                    mAcType = New dAccounts
                                    ' The lookup fills the contra type, scheme type, subtype,
                                    ' index and GL code used below. When it fails, the receiver
                                    ' gets nothing.
                                    If mAcType.GetAcDetailsForFDInt(mAmount(mLPCtr), mAcContraType, _
                                    mAcContraSchType, mAcContraSubType, mAcContraIndex, mAcGLCode) Then

                                        ' Receivers of scheme type 9 are skipped, as are those of
                                        ' contra type 6 with subtype 9 in the next test.
                                        If mAcContraSchType = 9 Then
                                        Else
                                            If mAcContraType = 6 AndAlso mAcContraSubType = 9 Then
                                            Else
                                                ' Over-interest is folded into pCurAmt and then
                                                ' zeroed, so it is added only once, on the first
                                                ' receiver that passes the checks. A negative
                                                ' over-interest can leave pCurAmt at or below zero.
                                                pCurAmt = pCurAmt + pCurAmtOverInt
                                                pCurAmtOverInt = 0
                                                ' When the net amount is not positive, no share is
                                                ' paid. Its absolute value is posted on side 6 to
                                                ' the charges-receivable account instead. For
                                                ' example, 500 plus -700 over-interest gives -200,
                                                ' which posts a 200 recovery.
                                                If pCurAmt <= 0 Then
                                                    With mTrn
                                                        .dlyCrDr = 6
                                                        .dlyAcno = mChargeAcno
                                                        .Acno = mChargeAcno
                                                        .dlyTrnType = 21
                                                        .dlyTrnDate = WorkingDate
                                                        .Amount = Math.Abs(pCurAmt)
                                                        .dlyTrnAmount = Math.Abs(pCurAmt)
                                                        .dlyVoucherType = VoucherTypesEnum.Deposit_Voucher
                                                        .dlyVoucherTakenFrom = ModuleTypesEnum.FixedDeposit
                                                        .dlyOperator = Operator_Renamed
                                                        .dlySupervisor = Operator_Renamed
                                                        .dlyAuthorised = 1
                                                        .dlyBranchCode = pBrCode
                                                        .BranchCode = pBrCode
                                                        .dlyParticulars = "TDS Amount to be recover from " & objDeposit.Acno & "/" & objDeposit.DepositNumber & " FD Rt." & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & " %  :" & objDeposit.ReceiptNumber
                                                        .dlySystemGenerated = 1
                                                        .dlyDenominationFlag = 1
                                                        .dlyAuthorised = 1
                                                        .dlyTrnProcessType = TransProcessEnum.BatchProcessing
                                                        .dlyScrollID = vlngDailyScrollId
                                                        .dlyEntryNode = mvarNodeid
                                                        .dlyAuthoNode = mvarNodeid
                                                        .EntryNode = mvarNodeid
                                                        .CurrencyAmount = .dlyTrnAmount
                                                        .CurrencyRate = 1
                                                        .dlyCurrencyAmt = .dlyTrnAmount
                                                        .dlyCurrencyRate = 1
                                                        If mAcDailytrn.Proc_InsertTrans_SP(mTrn, 0, Nothing) = True Then
                                                            ' The recoverable amount goes back to the caller
                                                            ' only when the recovery entry is inserted.
                                                            mRecoverableint = Math.Abs(pCurAmt)
                                                        End If

                                                    End With
                                                Else
                                                    'Then issue the voucher

                                                    mInterest = Math.Round(pCurAmt * mIntPct(mLPCtr) / 100, 2)
                                                    ' mInterest is this receiver's percentage of
                                                    ' pCurAmt, rounded to 2 places. For example, 1000 at
                                                    ' 33.33 percent gives 333.30, so three equal shares
                                                    ' total 999.90 and the summary posts 999.90.
                                                    mRecoup = False

                                                    ' A contra of type 1 with index 8 or 5 is paid by
                                                    ' remittance, so remittance details are attached and
                                                    ' a voucher is issued through bDailyTrn.
                                                    If mAcContraType = 1 AndAlso _
                                                    (mAcContraIndex = 8 Or _
                                                            mAcContraIndex = 5) Then

                                                        mRecoup = True
                                                        If .RemitDetails Is Nothing Then .RemitDetails = New bTrnRemitDetails
                                                        If mAcContraIndex = 8 Then
                                                            .VoucherType = VoucherTypesEnum.BankersCheque
                                                            .RemitDetails.SUBTRCODE = "BC"
                                                        Else
                                                            .VoucherType = VoucherTypesEnum.DemandDraft
                                                            .RemitDetails.SUBTRCODE = "DD"
                                                            .RemitDetails.RemConstituentBankCode = GetConstBankCode(.AcNo)
                                                        End If

                                                        ' The deposit holder's name is the remitter. It is
                                                        ' also the favouring name when field 9 of the record
                                                        ' is blank.
                                                        mvarRemmiterName = objDeposit.AcName
                                                        .RemitDetails.RemmiterName = mvarRemmiterName
                                                        If Trim(mPayFavouring(mLPCtr)) = "" Then
                                                            .RemitDetails.Favouring = mvarRemmiterName
                                                        Else
                                                            .RemitDetails.Favouring = Trim(mPayFavouring(mLPCtr))
                                                        End If
                                                        .RemitDetails.BCRemarks = objDeposit.Acno & "/" & objDeposit.DepositNumber
                                                        If IsDate(objDeposit.ProvisionDueDate) Then
                                                            .RemitDetails.BCRemarks = .RemitDetails.BCRemarks & ".Interest Applied Upto " & VB6.Format(objDeposit.ProvisionDueDate, "dd-MM-yyyy")
                                                        End If
                                                        .RemitDetails.AuthoriseSign1 = Operator_Renamed
                                                        .RemitDetails.AuthoriseSign2 = Operator_Renamed
                                                        .RemitDetails.Commission = 0
                                                    End If

                                                    ' Contra type 5 receivers are paid by journal
                                                    ' voucher. That voucher type later routes them to
                                                    ' the unauthorised-then-pass branch.
                                                    If mAcContraType = 5 Then
                                                        mRecoup = True
                                                        .VoucherType = VoucherTypesEnum.JournalVoucher
                                                    End If
                                                    ' A contra type 6 receiver with GL code "R" (any
                                                    ' case) is credited as a loan payment, with the
                                                    ' deposit number set to 1.
                                                    If mAcContraType = 6 AndAlso mAcGLCode.ToUpper() = "R" Then
                                                        mRecoup = True
                                                        .VoucherType = VoucherTypesEnum.LoanPayment
                                                        .DepositNumber = 1
                                                    End If
                                                    ' Voucher receivers go through the bDailyTrn
                                                    ' business object. All others are written directly
                                                    ' as a side-3 daily-transaction row in the Else
                                                    ' branch.
                                                    If mRecoup Then
                                                        .CrDr = TransactionNatureEnum.Credit
                                                        .AcNo = mAmount(mLPCtr)
                                                        .TrnType = 21
                                                        .TrnDate = WorkingDate
                                                        .Amount = mInterest
                                                        .VoucherTakenFrom = ModuleTypesEnum.FixedDeposit
                                                        .OperatorID = Operator_Renamed
                                                        .Supervisor = Operator_Renamed
                                                        .Authorised = 1
                                                        .BranchCode = pBrCode
                                                        ' A bank of nature 20 narrates with the account
                                                        ' name, and any other bank with the receipt number.
                                                        ' The VALVATIA setting replaces both.
                                                        If GetBankNature() = 20 Then
                                                            .Particulars = "Interest from " & objDeposit.Acno & "/" & objDeposit.DepositNumber & " FD Rt." & objDeposit.InterestRate & _
                                                                       " on " & objDeposit.DepositAmount & "  PCT :" & mIntPct(mLPCtr) & _
                                                                       " %  :" & objDeposit.AcName
                                                        Else
                                                            .Particulars = "Interest from " & objDeposit.Acno & "/" & objDeposit.DepositNumber & " FD Rt." & objDeposit.InterestRate & _
                                                                       " on " & objDeposit.DepositAmount & "  PCT :" & mIntPct(mLPCtr) & _
                                                                       " %  :" & objDeposit.ReceiptNumber
                                                        End If
                                                        ' Short narration made from the alpha code, the
                                                        ' numeric value of the last six characters of the
                                                        ' account number, and the deposit number. For
                                                        ' example, an account ending "004512" gives
                                                        ' "-4512/".
                                                        If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "VALVATIA" Then
                                                            .Particulars = objAcType.AlphaCode & "-" & Val(Right(objDeposit.Acno, 6)) & "/" & objDeposit.DepositNumber & " Int."
                                                        End If
                                                        .SystemGenerated = 1
                                                        .DenominationFlag = 1
                                                        .Authorised = 1
                                                        .TrnProcessType = TransProcessEnum.BatchProcessing
                                                        .ScrollID = vlngDailyScrollId
                                                        ' Ties this voucher to the TD batch number captured
                                                        ' from the first insert.
                                                        .TDBatchNumber = vlngTDBatchNumber
                                                        .EntryNode = mvarNodeid
                                                        .AuthorisationNode = mvarNodeid
                                                        ' Journal vouchers, and loan accounts (contra type
                                                        ' 4) in a bank of nature 11, are saved unauthorised
                                                        ' and then passed at once as a loan repayment. This
                                                        ' happens only for bank nature 11 or the MIDETIA
                                                        ' setting. Otherwise the share is saved as it is.
                                                        If .VoucherType = VoucherTypesEnum.JournalVoucher OrElse (GetBankNature() = 11 AndAlso mAcContraType = 4) Then
                                                            ' When neither condition holds, a journal voucher is
                                                            ' saved as it is in the inner Else.
                                                            If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "MIDETIA" OrElse GetBankNature() = 11 Then
                                                                .Accounts.GetRecordAll(.AcNo, Nothing, 0, 0)
                                                                ' The full account record is loaded first, because
                                                                ' FillLoanInfoCommon and the loan-breakup flag read
                                                                ' its account type.
                                                                FillLoanInfoCommon(.Accounts.AccountType.GenerateInt7RecPayVch, bDailyTrn.Accounts, .Amount, WorkingDate, .Accounts.AccountType.ODIntOnDeposit)
                                                                .CurrencyCode = .Accounts.CurrencyCode
                                                                ' Saved as an unauthorised entry so that PassTrn can
                                                                ' authorise it and apply it as a loan repayment.
                                                                .Authorised = 0
                                                                .TrnProcessType = TransProcessEnum.Entry
                                                                .EntryNode = mvarNodeid
                                                                .AuthorisationNode = mvarNodeid
                                                                If .InsertUpdateRecord(1) Then
                                                                    mTotDistAmt = mTotDistAmt + mInterest
                                                                    mCummPartyAcno = mCummPartyAcno & mAmount(mLPCtr) & "=" & mIntPct(mLPCtr) & " / "
                                                                    ' Created on first use and then reused for later
                                                                    ' receivers in the same call.
                                                                    If mPayDailyTrn Is Nothing Then
                                                                        mPayDailyTrn = New uDailyTransactions
                                                                    End If
                                                                    With mPayDailyTrn
                                                                        .Supervisor = bDailyTrn.Supervisor
                                                                        .AuthorisationNode = bDailyTrn.AuthorisationNode
                                                                        .AuthorisationTime = CType(System.DateTime.Now, Date)
                                                                        .ModuleCode = bDailyTrn.ModuleCode
                                                                        .PassTrnMessages = ""
                                                                        ' The pass step takes the charges, interest, penal
                                                                        ' and principal split from these class fields, which
                                                                        ' are read after FillLoanInfoCommon has run.
                                                                        .LoanRecCharges = vsCharges3
                                                                        .LoanRecInterest = vsInterest3
                                                                        .LoanRecPenal = vsPenal3
                                                                        .LoanRecPrinciple = vsPrincipal3
                                                                    End With
                                                                    ' The repayment is split by component only when the
                                                                    ' loan's account type has ODIntOnDeposit set to 1.
                                                                    If bDailyTrn.Accounts.AccountType.ODIntOnDeposit = 1 Then
                                                                        mPayDailyTrn.LoanRepayWithBreakup = True
                                                                    Else
                                                                        mPayDailyTrn.LoanRepayWithBreakup = False
                                                                    End If
                                                                    ' The result of the pass is not checked. The share
                                                                    ' has already been counted toward mTotDistAmt.
                                                                    mPayDailyTrn.PassTrn(bDailyTrn.BranchCode, bDailyTrn.TrnAuto, 1, False)
                                                                End If
                                                            Else
                                                                ' Other banks save the journal voucher without
                                                                ' passing it.
                                                                If .InsertUpdateRecord(1) Then
                                                                    mTotDistAmt = mTotDistAmt + mInterest
                                                                    mCummPartyAcno = mCummPartyAcno & mAmount(mLPCtr) & "=" & mIntPct(mLPCtr) & " / "
                                                                End If
                                                            End If
                                                        Else
                                                            If .InsertUpdateRecord(1) Then
                                                                mTotDistAmt = mTotDistAmt + mInterest
                                                                mCummPartyAcno = mCummPartyAcno & mAmount(mLPCtr) & "=" & mIntPct(mLPCtr) & " / "
                                                            End If
                                                        End If
                                                    Else
                                                        ' The plain credit reuses mTrn, so any field not set
                                                        ' here keeps its value from the earlier entries.
                                                        With mTrn
                                                            .dlyCrDr = 3
                                                            .dlyAcno = mAmount(mLPCtr)
                                                            .Acno = mAmount(mLPCtr)
                                                            .dlyTrnType = 21
                                                            .dlyTrnDate = WorkingDate
                                                            .Amount = mInterest
                                                            .dlyTrnAmount = mInterest
                                                            .dlyVoucherType = VoucherTypesEnum.Deposit_Voucher
                                                            .dlyVoucherTakenFrom = ModuleTypesEnum.FixedDeposit
                                                            .dlyOperator = Operator_Renamed
                                                            .dlySupervisor = Operator_Renamed
                                                            .dlyAuthorised = 1
                                                            .dlyBranchCode = pBrCode
                                                            .BranchCode = pBrCode
                                                            If GetBankNature() = 20 Then
                                                                .dlyParticulars = "Interest from " & objDeposit.Acno & "/" & objDeposit.DepositNumber & " FD Rt." & objDeposit.InterestRate & _
                                                                           " on " & objDeposit.DepositAmount & "  PCT :" & mIntPct(mLPCtr) & _
                                                                           " %  :" & objDeposit.AcName
                                                            Else
                                                                .dlyParticulars = "Interest from " & objDeposit.Acno & "/" & objDeposit.DepositNumber & " FD Rt." & objDeposit.InterestRate & _
                                                                           " on " & objDeposit.DepositAmount & "  PCT :" & mIntPct(mLPCtr) & _
                                                                           " %  :" & objDeposit.ReceiptNumber
                                                            End If
                                                            If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "VALVATIA" Then
                                                                .dlyParticulars = objAcType.AlphaCode & "-" & Val(Right(objDeposit.Acno, 6)) & "/" & objDeposit.DepositNumber & " Int."
                                                            End If
                                                            .dlySystemGenerated = 1
                                                            .dlyDenominationFlag = 1
                                                            .dlyAuthorised = 1
                                                            .dlyTrnProcessType = TransProcessEnum.BatchProcessing
                                                            .dlyScrollID = vlngDailyScrollId
                                                            .dlyTrnType = 21
                                                            .dlyEntryNode = mvarNodeid
                                                            .dlyAuthoNode = mvarNodeid
                                                            .EntryNode = mvarNodeid
                                                            .CurrencyAmount = .dlyTrnAmount
                                                            .CurrencyRate = 1
                                                            .dlyCurrencyAmt = .dlyTrnAmount
                                                            .dlyCurrencyRate = 1
                                                            ' The share is counted and logged only when the row
                                                            ' is inserted.
                                                            If mAcDailytrn.Proc_InsertTrans_SP(mTrn, 0, Nothing) = True Then
                                                                mTotDistAmt = mTotDistAmt + mInterest
                                                                mCummPartyAcno = mCummPartyAcno & mAmount(mLPCtr) & "=" & mIntPct(mLPCtr) & " / "
                                                            End If
                                                        End With
                                                    End If

                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next mLPCtr
                        End If


                        ' The summary entries run after both the ECS and the split paths. They
                        ' post the inserted total on side 6 against the interest GL, or against
                        ' the deposit when the two GLs are the same.
                        With mTrn
                            .dlyVoucherType = VoucherTypesEnum.Deposit_Voucher
                            ' When no share was inserted, no summary entry is posted and
                            ' vnTotDistAmt becomes 0.
                            If mTotDistAmt > 0 Then
                                If mIntGLAcno <> mPartyGLAcno Then
                                    .dlyAcno = mIntGLAcno
                                    .Acno = mIntGLAcno
                                Else
                                    .dlyAcno = pAcNo
                                    .Acno = pAcNo
                                End If
                                .Amount = mTotDistAmt
                                .dlyTrnType = 21
                                .dlyTrnAmount = mTotDistAmt
                                .dlyCrDr = 6
                                .dlyParticulars = objDeposit.Acno & "- Interest distributed on " & objDeposit.DepositAmount & " from Int.Paid A/c " & mIntPayGLAcno
                                .dlyTrnProcessType = TransProcessEnum.BatchProcessing
                                .dlyEntryNode = mvarNodeid
                                .dlyAuthoNode = mvarNodeid
                                .EntryNode = mvarNodeid
                                .CurrencyAmount = .dlyTrnAmount
                                .CurrencyRate = 1
                                .dlyCurrencyAmt = .dlyTrnAmount
                                .dlyCurrencyRate = 1
                                ' Only this first summary insert can set the function back to
                                ' False.
                                If Not mAcDailytrn.Proc_InsertTrans_SP(mTrn, 0, Nothing) Then
                                    PostForCummPartyApplyNew = False
                                End If
                                ' When interest has its own GL, which must be non-zero, the
                                ' deposit is also debited on side 6 with type 26, restoring its
                                ' deposit number.
                                If mIntGLAcno <> 0 And mIntGLAcno <> mPartyGLAcno Then
                                    .dlyAcno = pAcNo
                                    .Acno = pAcNo
                                    .dlyDepositNumber = objDeposit.DepositNumber
                                    .dlyTrnDate = WorkingDate
                                    .dlyVoucherTakenFrom = ModuleTypesEnum.FixedDeposit
                                    .dlyOperator = Operator_Renamed
                                    .dlySupervisor = Operator_Renamed
                                    .dlyBranchCode = pBrCode
                                    .dlySystemGenerated = 1
                                    .dlyDenominationFlag = 1
                                    .dlyAuthorised = 1
                                    .dlyTrnProcessType = TransProcessEnum.BatchProcessing
                                    .dlyScrollID = vlngDailyScrollId
                                    .Amount = mTotDistAmt
                                    .dlyTrnAmount = mTotDistAmt
                                    .dlyCrDr = 6
                                    ' The narration is built from the distribution log, listing
                                    ' each receiving account with its percentage.
                                    .dlyParticulars = mCummPartyAcno & "- Interest distributed into" & mCummPartyAcno
                                    .dlyTrnType = 26
                                    .dlyTrnProcessType = TransProcessEnum.BatchProcessing
                                    .dlyEntryNode = mvarNodeid
                                    .dlyAuthoNode = mvarNodeid
                                    .EntryNode = mvarNodeid
                                    .CurrencyAmount = .dlyTrnAmount
                                    .CurrencyRate = 1
                                    .dlyCurrencyAmt = .dlyTrnAmount
                                    .dlyCurrencyRate = 1
                                    ' The result of this insert is not checked.
                                    If mAcDailytrn.Proc_InsertTrans_SP(mTrn, 0, Nothing) = True Then

                                    End If
                                End If
                            End If
                        End With
                    End If
                    ' For non-cumulative interest this is the inserted total. Otherwise
                    ' mTotDistAmt is 0, so vnTotDistAmt is reset to 0.
                    vnTotDistAmt = mTotDistAmt
                End If

            End With

' Target of both early jumps in the split path. It releases the business object and keeps the
' result already set.
ExitForClosure1:
            bDailyTrn = Nothing

        Catch ex As Exception
            ' Any error, including a short "^" record, is wrapped with the method and module names
            ' and rethrown, so the caller never receives a partial True.
            Throw LANVOVEXError(ex, "PostForCummPartyApplyNew", g_modName)
        Finally
            ' Runs on success and on error, releasing the last account-details object used in the
            ' receiver loop.
            mAcType = Nothing
        End Try


    End Function

End Class
