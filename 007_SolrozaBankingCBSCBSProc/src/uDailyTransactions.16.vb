' Posts a deposit transaction together with the interest, tax, penalty, excess-interest, overdue,
' provisioning and profit-and-loss legs it implies, and updates the deposit master to match.
' SaveDepositTransaction loads the account through Accounts.GetRecord, has
' DepositMaster.CalculateValuesForTransaction split the amount into its parts, and copies those
' parts into the class's mvar fields. Each leg is written by assigning mvarAcNo, mvarAmount,
' mvarCrDr, mvarTrnType, mvarVoucherType and mvarParticulars and then calling
' UpdateDailyTransaction or InsertUpdateRecord, so a leg keeps any field that the previous leg set
' and this leg does not overwrite. Master totals such as interest paid, tax, part withdrawals,
' status and closing amount are adjusted in the same pass and saved with
' InsertUpdateRecord(UpdateMaster). The Block label puts rsMain back, calls FillProperties and
' restores the voucher type before the method returns.
Option Strict Off
Option Explicit On
Imports System.data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Math
Partial Public Class uDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' This Fuction save transaction In Deposit Transaction And Daily Transaction table For Deposits.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveDepositTransaction(Optional ByVal mIndex As Integer = 0, Optional ByVal pExInt As Decimal = 0, Optional ByVal mPremIntRate As Decimal = 0, Optional ByVal mOrgRecNo As Integer = 0) As Boolean
        Dim mReturn As Boolean
        ' Foreign-exchange rate slot handed to CalculateValuesForTransaction as its last argument;
        ' whatever it holds afterwards is stored as the deposit's FERateClosing when the restored
        ' cr/dr exceeds 3.
        Dim mFERate As Short
        Dim mPrematureFlag As Boolean
        Dim mPreMatPenalAmt As Decimal
        Dim mRevIntToPayable As Decimal
        Dim mBranchCode As Short
        Dim mRemitNo As Double
        Dim mDepositAmt As Decimal
        Dim mPLNo1 As Double
        Dim vPLAcno As Double
        Dim mBIN As Double
        Dim mIsOverdue As Boolean
        Dim mParticulars As String
        Dim lPLACCodeDepositPremature As Double
        Dim mOldNetAmount As Decimal
        Dim mOldMatAmount As Decimal
        Dim mTrnNarration As String
        Dim mDepositNumber As Short
        Dim vOldPaidInstallment As Short
        Dim mPreDays As Short
        Dim mPremonth As Short
        Dim mNewInterestRate As Single
        Dim lAmount As Decimal
        Dim vPenalAcno As Double
        Dim mSavedAmount As Decimal
        Dim mSBAcno As Double
        Dim vPLACForPenalPremComm As Double
        Dim mPenalAmt As Decimal
        Dim vInstAmt As Decimal
        Dim vRenewAmt As Decimal
        Dim vRenewAmtOverMat As Decimal
        Dim lAcno As Double
        Dim objAccount As dAccounts
        Dim lBranchCode As Integer
        Dim mTermType As Short
        Dim mNetAmtPayable As Decimal
        Dim lAuto As Integer
        Dim mTokenID As String
        Dim mTrnType As Short
        Dim mAmount As Decimal
        Dim mOverdueAcno As Double
        Dim mOverdueIntAcno As Double
        Dim lVoucherType As VoucherTypesEnum
        Dim vPartWithdrawal As Decimal

        Dim rsMain As DataTable = New DataTable
        mTrnNarration = ""
        Dim objRemitParam As New bRemitParameters
        Try
            Dim mPendingTDSAcno As Double
            Dim mChargesRecAcno As Double
            Dim arrRemarks, arrVouchers As Object
            Dim mvarStr As String
            Dim vAwardRecordOfPrematureWithInterest As Boolean

            ' Works on a local reference to Me.rsMain and assigns it back at Block; the early
            ' Return False exits leave without reaching that assignment.
            rsMain = Me.rsMain
            lVoucherType = Me.VoucherType
            lAcno = Me.AcNo
            ' lAmount keeps the amount as entered. Whenever a leg's mvarAmount differs from it,
            ' mvarCurrencyAmount is lowered by the difference times mvarCurrencyRate; for example,
            ' an entered 1000 cut to 800 at rate 1.5 lowers the currency amount by 300.
            lAmount = Me.Amount
            ' Accounts is created only when missing, so GetRecord can be called on it; an existing
            ' instance is reused.
            If Me.Accounts Is Nothing Then
                Me.Accounts = New bAccounts
            End If
            objAccount = New dAccounts
            ' Bank nature 10 loads the record with both trailing GetRecord flags True and passes
            ' pExInt as the rate, or mPremIntRate when pExInt is 0; any other nature passes False
            ' for both flags and never passes pExInt here.
            If GetBankNature() = 10 Then
                If Me.Accounts.GetRecord(Me.AcNo, Me.DepositNumber, mvarPrematureRateOfInt, IIf(pExInt = 0, mPremIntRate, pExInt), True, True) = False Then
                    ' A failed load appends the Trn0021 message, pipe-terminated, to ErrorStr and
                    ' returns False before any leg or master change is written.
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0021") & "|"
                    Return False
                End If
            Else
                ' Outside nature 10, InstAmt is primed before GetRecord: it is the transaction
                ' amount when a specific deposit number is given, otherwise 0.
                If Me.DepositNumber <> 0 Then
                    Accounts.InstAmt = Me.Amount
                Else
                    Accounts.InstAmt = 0
                End If
                If Me.Accounts.GetRecord(Me.AcNo, Me.DepositNumber, mvarPrematureRateOfInt, mPremIntRate, False, False) = False Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0021") & "|"
                    Return False
                End If
                ' For a premature deposit pExInt is dropped to 0, so no extra interest reaches
                ' CalculateValuesForTransaction further down.
                If Me.Accounts.DepositMaster.IsPreMature Then
                    pExInt = 0
                End If
            End If

            ' The remittance account is looked up only for an excess-interest reversal settled by
            ' pay mode 3. It is the third ^-separated field of the first |-separated entry
            ' returned by GetList, and it becomes mRemitNo for the remittance legs.
            If Me.VoucherType = VoucherTypesEnum.ExcessInterestReversal AndAlso Me.RemainAmtPayMode = 3 Then
                objRemitParam = New bRemitParameters
                With objRemitParam
                    mvarStr = .GetList(RemittanceParam.RemitName)
                    arrRemarks = Split(mvarStr, "|")
                    arrVouchers = Split(arrRemarks(0), "^")
                    mRemitNo = arrVouchers(2)
                    .GetRecord(Me.BranchCode, RemittanceParam.RemitName, mRemitNo)
                End With
            End If

            ' Snapshots of the incoming transaction type, token, branch, auto number, cr/dr code
            ' and amount. The legs below overwrite the mvar fields freely, and these copies are
            ' used to restore them for the final master, overdue and payable steps.
            mTrnType = Me.mvarTrnType
            mTokenID = Me.mvarTokenID
            lBranchCode = Me.mvarBranchCode
            lAuto = Me.mvarAuto 'AUTO =0 is Supplied then it is Form Transaction
            mTermType = Me.mvarCrDr
            mAmount = Me.mvarAmount

            'Please note in this module OffLineind can be posted if posttoDB is True 
            If Me.mvarOffLineInd = OffLineIndEnum.OffLine And Me.PostOffLine = False Then
                ' Offline entries that are not to be posted return True without writing any leg.
                ' They still pass through Block, so rsMain, the properties and the voucher type
                ' are restored.
                SaveDepositTransaction = True
                GoTo Block
            End If

            If lVoucherType = VoucherTypesEnum.ExcessInterestReversal Then
                ' Term type 6 is forced for an excess-interest reversal. Legs that reuse mTermType
                ' then carry 6, and the closing check, which tests the restored cr/dr against 3,
                ' is entered for this voucher type.
                mTermType = 6
            End If
            With Me.Accounts.AccountType
                ' mBIN is the interest-payable account. Throughout the method a value of 0, or one
                ' equal to the GL account mPLNo1, means there is no separate payable account:
                ' payable amounts are then zeroed, and payable legs go to the GL account (when
                ' mBIN is 0) or to the deposit itself (when it equals mPLNo1).
                mBIN = .InterestPayableAccount
                mPLNo1 = .GLAccountNumber 'it is PLNumber1 or PLNumber
                mOverdueAcno = .OverdueGLAccount
                mOverdueIntAcno = .OverdueIntGLAccount
                mPendingTDSAcno = .TDSPayableGLAccount
                vPLAcno = .InterestPaidAccount 'it is PLNumber2
                mChargesRecAcno = .ChargesReceivableAcno
                ' This flag decides, for voucher types 54, 77 and 92, whether withdrawal interest
                ' is folded straight into the master's interest totals or is tracked through the
                ' separate part-withdrawal figures.
                If .WithdrawalWithInterest = 1 Then
                    vAwardRecordOfPrematureWithInterest = True
                Else
                    vAwardRecordOfPrematureWithInterest = False
                End If
                vPenalAcno = .PenalInterestAccount
            End With
            mParticulars = Me.Accounts.Name
            With Me.Accounts.DepositMaster
                ' These changes are made on the master before CalculateValuesForTransaction runs,
                ' so the split sees them. A reversal with nonzero ExcessInterest records it net of
                ' TaxAmount (300 with tax 50 gives 250). Premature withdrawal or matured payment
                ' on a premature deposit carries TaxAmount over, and daily deposit payment sets
                ' DailyDepPayment.
                If lVoucherType = VoucherTypesEnum.ExcessInterestReversal Then
                    If ExcessInterest <> 0 Then
                        .ExInterest = ExcessInterest - TaxAmount
                    End If
                ElseIf lVoucherType = VoucherTypesEnum.PrematureWithdrawal Or lVoucherType = VoucherTypesEnum.MaturedDepositPayment Then
                    If .IsPreMature = True Then
                        .TaxAmount = TaxAmount
                    End If
                ElseIf lVoucherType = VoucherTypesEnum.DailyDepositPayment Then
                    .DailyDepPayment = True
                End If
                If .IsPreMature = False Then
                    If .SchemeNature = "F" Then
                        ' For a non-premature F scheme under bank nature 19, the interest slabs
                        ' come from the special transaction record keyed by auto number,
                        ' transaction date and branch. Concatenating with an empty string turns a
                        ' Nothing MOFParticulars into an empty string. If no record is found, the
                        ' slabs are left unchanged.
                        If GetBankNature() = 19 Then
                            If Me.MySplTrnObj Is Nothing Then
                                Me.MySplTrnObj = New bTrnSpl
                            End If
                            If Me.MySplTrnObj.GetRecord(lAuto, Me.TrnDate, lBranchCode, Nothing) Then
                                .mvarInterestSlabs = Me.MySplTrnObj.MOFParticulars + ""
                            End If
                        End If
                    End If
                End If
                ' Core split of the amount. Every mvar value copied below comes from the master's
                ' results, so a later change made on the master is not reflected in these copies
                ' unless it is copied again.
                .CalculateValuesForTransaction(lVoucherType, Me.mvarAmount, 0, Me.Accounts.CurrencyCode, pExInt, Me.mvarPartWithInttoPay, mFERate)
                mvarAmountDebitCredit = .AmountDebitCredit
                ' For a premature daily deposit payment the old working balance is taken off the
                ' debit/credit amount; for example, 5000 with an old balance of 1200 gives 3800.
                ' The same deduction is applied to mNetAmtPayable further down.
                If lVoucherType = VoucherTypesEnum.DailyDepositPayment Then
                    If .IsPreMature Then
                        mvarAmountDebitCredit = mvarAmountDebitCredit - Me.mvarOldWorkingBalance
                    End If
                End If
                mvarAmountDebitToAccount = .AmountDebitToAccount
                mvarAmountDebitToOverDueAccount = .AmountDebitToOverDueAccount
                mvarInterestCreditToPL = .InterestCreditToPL
                mvarInterestCreditToAccount = .IntAmtCreditToAc
                mvarInterestCreditToPayable = .InterestCreditToPayable
                mvarInterestDebitToPayable = .InterestDebitToPayable
                mvarInterestDebitToPL = .InterestDebitToPL
                mvarInterestDebitToAccount = .InterestDebitToAccount ' For there will be only credit to account
                mvarInterestDebitToOverdueAccount = .InterestDebitToOverDueAccount
                mvarInterestProvisionCreditToPayable = .InterestProvisionCreditToPayable
                mvarInterestProvisionCreditToPL = .InterestProvisionCreditToPL()
                mvarInterestProvisionDebitToPayable = .InterestProvisionDebitToPayable
                mvarInterestProvisionDebitToPL = .InterestProvisionDebitToPL()
                mvarExcessInterestCreditToAccount = .ExcessInterestCreditToAccount()
                mvarExcessInterestCreditToPayable = .ExcessInterestCreditToPayable()
                mvarExcessInterestDebitToPayable = .ExcessInterestCreditToPayable()
                mvarExcessInterestDebitToPL = .ExcessInterestDebitToPL
                mvarTDSCalcRecoverable = .TDSCalcRecoverable
                vPLACForPenalPremComm = .PLACForPenalPremComm
                ' Under bank nature 11, a daily deposit payment with a negative premature penalty
                ' and a nonzero penal commission account sends the profit-and-loss legs to that
                ' commission account instead of the interest-paid account.
                If (GetBankNature() = 11 AndAlso .SchemeNature = "D" AndAlso lVoucherType = VoucherTypesEnum.DailyDepositPayment) And (.PenalonPrematureClose < 0) And (.PLACForPenalPremComm <> 0) Then
                    vPLAcno = vPLACForPenalPremComm
                End If
                ' Both excess-interest payable values are zeroed right after being copied and are
                ' not assigned again. The excess-interest parts of the payable checks and of the
                ' PLTrn12 leg further down therefore see 0.
                mvarExcessInterestCreditToPayable = 0
                mvarExcessInterestDebitToPayable = 0
                mvarExcessInterestDebitToPL = 0 'As ExcessInterestDebitToAccount is passed to Account in Custmer Int Table not to be passed to Cr
                ' Penal interest is carried only for a premature recurring (R) deposit. It is
                ' later taken off the payout of a premature payment and, for a matured deposit
                ' payment, posted as its own pair of legs.
                If .IsPreMature And .SchemeNature = "R" Then 'Penal Interest is Calc For Recurring Premature
                    mPenalAmt = .PenalAmount
                Else
                    mPenalAmt = 0
                End If
                ' For a reversal, interest credited to the account and to payable, and interest
                ' debited to payable and to profit and loss, are cleared on both the master and
                ' the local copies. This keeps the ordinary interest legs below from posting. Tax
                ' then comes from the caller's TaxAmount.
                If lVoucherType = VoucherTypesEnum.ExcessInterestReversal Then
                    mvarTaxAmount = TaxAmount
                    .IntAmtCreditToAc = 0
                    .InterestCreditToPayable = 0
                    mvarInterestCreditToAccount = 0
                    mvarInterestDebitToPayable = 0
                    mvarInterestDebitToPL = 0
                    .InterestDebitToPL = 0

                ElseIf lVoucherType = VoucherTypesEnum.PrematureWithdrawal Or lVoucherType = VoucherTypesEnum.MaturedDepositPayment Then
                    mvarTaxAmount = TaxAmount
                    ' On a matured deposit, ExcessInterest is reset from the master's ExInterest.
                    ' It is reduced by TaxAmount only when tax is nonzero and below the current
                    ' ExcessInterest: ExInterest 300, tax 50 and ExcessInterest 300 give 250,
                    ' while tax 400 leaves 300.
                    If .IsMatured = True Then
                        If TaxAmount <> 0 And TaxAmount < ExcessInterest Then
                            ExcessInterest = .ExInterest - TaxAmount
                        Else
                            ExcessInterest = .ExInterest
                        End If
                    End If
                Else
                    mvarTaxAmount = .TaxAmount
                End If
                mDepositAmt = .DepositAmount
                vPartWithdrawal = .PartWithdrawal
                ' For a matured deposit the net payable includes the excess interest less tax. A
                ' net deposit payable of 10000 with ExcessInterest 250 and tax 50 gives 10200.
                ' This value becomes ClosingAmount when the deposit is closed.
                If lVoucherType = VoucherTypesEnum.PrematureWithdrawal And .IsMatured = True Then
                    ' for matured interest reversal entry, changing the net payable
                    mNetAmtPayable = .NetDepositPayableAmt + ExcessInterest - TaxAmount
                ElseIf lVoucherType = VoucherTypesEnum.MaturedDepositPayment And .IsMatured = True Then
                    mNetAmtPayable = .NetDepositPayableAmt + ExcessInterest - TaxAmount
                Else
                    mNetAmtPayable = .NetDepositPayableAmt
                End If

                If lVoucherType = VoucherTypesEnum.DailyDepositPayment Then
                    If .IsPreMature Then
                        mNetAmtPayable = mNetAmtPayable - Me.mvarOldWorkingBalance
                    End If
                End If
                vRenewAmt = .RenewAmtFromIntPayable
                vInstAmt = .RenewAmtFromDepositAmt 'It is not actually an Installment
                vRenewAmtOverMat = .RenewAmtOverMaturity
                ' For payouts with term type above 3, other than a reversal, excess interest is
                ' kept only when interest after maturity or holiday interest is enabled for the
                ' branch's account type. Term type 4 then settles by pay mode 1, and any other
                ' term type settles by pay mode 2 into the interest-payable account. Without
                ' either setting, ExcessInterest is cleared.
                If lVoucherType <> VoucherTypesEnum.ExcessInterestReversal Then
                    If mTermType > 3 Then
                        If Me.Accounts.AccountTypeBranch.InterestAfterMaturity = 1 Or _
                            Me.Accounts.AccountTypeBranch.HolidayInterest = 1 Then
                            ExcessInterest = .ExcessInterestCreditToPayable
                            If mTermType = 4 Then
                                RemainAmtPayMode = 1
                            Else
                                RemainAmtPayMode = 2
                                RemainAmtAcNo = mBIN
                            End If
                        Else
                            ExcessInterest = 0
                        End If
                    End If
                End If
                mSBAcno = AcNo
                mDepositNumber = DepositNumber
                ' A zero amount is rejected with Trn0276 at this point, after the master has been
                ' recalculated but before any leg is posted.
                If mvarAmount = 0 Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0276")
                    Return False
                End If

                ' Payouts with cr/dr above 3, other than interest payment, post their principal
                ' legs here. Interest payment skips this block and is handled in the interest
                ' debit block that follows.
                If lVoucherType <> VoucherTypesEnum.InterestPayment And mvarCrDr > 3 Then
                    If lVoucherType = VoucherTypesEnum.ExcessInterestReversal Then
                        ' Reversal where the returned amount fits inside the renewed deposit
                        ' amount. First the full renewal amount is posted as a transfer to the new
                        ' deposit, then any positive remainder below it is posted as given back.
                        ' For example, renewal 10000 with debit/credit 2000 posts 10000 and then
                        ' 2000.
                        If mvarAmountDebitCredit <= vInstAmt Then
                            mvarAmount = vInstAmt
                            mvarCrDr = mTermType
                            mvarParticulars = "Deposit Amt. trnsf. to new deposit"
                            mvarAcNo = AcNo
                            If mvarAmount <> lAmount Then
                                mvarCurrencyAmount = mvarCurrencyAmount - ((lAmount - mvarAmount) * mvarCurrencyRate)
                            End If
                            SaveDepositTransaction = UpdateDailyTransaction(mIndex)
                            If mvarAmountDebitCredit > 0 And mvarAmountDebitCredit < vInstAmt Then
                                mvarAmount = mvarAmountDebitCredit
                                mvarParticulars = "Part of Deposit Amt. Given Back - Dep. Amt = " & mvarAmountDebitCredit
                                ' Pay mode 1 posts the given-back part with transaction type 1 and
                                ' cr/dr 4; other modes use 3 and 6. Mode 2 then adds a cr/dr 3 leg
                                ' on RemainAmtAcNo, and mode 3 adds a remittance-generation leg on
                                ' mRemitNo.
                                If RemainAmtPayMode = 1 Then
                                    mvarTrnType = 1
                                    mvarCrDr = 4
                                Else
                                    mvarTrnType = 3
                                    mvarCrDr = 6
                                End If
                                mvarAcNo = AcNo ' self account 
                                mvarVoucherType = VoucherTypesEnum.NARRATION
                                mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                                If mReturn Then
                                    If RemainAmtPayMode = 2 Then
                                        mvarParticulars = "Part of Deposit Amt. Rec. on renewal = " & mvarAmountDebitCredit
                                        mvarCrDr = 3
                                        mvarTrnType = 3
                                        mvarAcNo = RemainAmtAcNo
                                        mvarVoucherType = VoucherTypesEnum.NARRATION
                                        mReturn = InsertUpdateRecord(DataUpdateEnum.Update)

                                    ElseIf RemainAmtPayMode = 3 Then
                                        lAcno = AcNo
                                        mvarParticulars = "Part of Deposit Amt. Rec. on renewal = " & mvarAmountDebitCredit
                                        mvarCrDr = 3
                                        mvarTrnType = 3
                                        mvarAcNo = mRemitNo 'Remit Gen Account 
                                        mvarVoucherType = VoucherTypesEnum.RemittanceGeneration
                                        ' RemitDetails carries the remittance account, with the
                                        ' operator as both signatories. AcNo was saved in lAcno
                                        ' before this leg and is set back after it, so later steps
                                        ' read the deposit account number again.
                                        With RemitDetails
                                            .Acno = mvarAcNo
                                            .AuthoriseSign1 = Me.Operator_Renamed
                                            .AuthoriseSign2 = Me.Operator_Renamed
                                            .BCRemarks = "Auto vch for Payment of Deposit Payment"
                                            .Favouring = "Auto vch for Payment of Deposit Payment"
                                            .RemmiterName = "Internal Voucher"
                                        End With
                                        mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                                        mvarVoucherType = VoucherTypesEnum.NARRATION
                                        AcNo = lAcno
                                    End If
                                End If

                            End If
                        Else
                            ' Reversal where the returned amount exceeds the renewal amount. The
                            ' positive given-back amount is posted first through
                            ' UpdateDailyTransaction, followed by its pay-mode counter leg. Only
                            ' if those writes succeed is the transfer to the new deposit posted.
                            If mvarAmountDebitCredit > 0 Then
                                mvarAmount = mvarAmountDebitCredit
                                mvarParticulars = "Part of Deposit Amt. Given Back - Dep. Amt = " & mvarAmountDebitCredit
                                mvarCrDr = mTermType
                                mvarTrnType = 1
                                mvarVoucherType = VoucherTypesEnum.NARRATION
                                If mvarAmount <> lAmount Then
                                    mvarCurrencyAmount = mvarCurrencyAmount - ((lAmount - mvarAmount) * mvarCurrencyRate)
                                End If
                                mReturn = UpdateDailyTransaction(mIndex)
                                mvarAmount = mvarAmountDebitCredit
                                If mReturn = True Then
                                    If RemainAmtPayMode = 2 Then
                                        mvarParticulars = "Part of Deposit Amt. Rec. on renewal = " & mvarAmountDebitCredit
                                        mvarCrDr = 3
                                        mvarTrnType = 3
                                        mvarAcNo = RemainAmtAcNo
                                        mvarVoucherType = VoucherTypesEnum.NARRATION
                                        mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                                    ElseIf RemainAmtPayMode = 3 Then
                                        lAcno = AcNo
                                        mvarAcNo = mRemitNo 'Remit Gen Account          
                                        mvarAmount = mvarAmountDebitCredit
                                        mvarParticulars = "Part of Deposit Amt. Given Back - Dep. Amt = " & mvarAmountDebitCredit
                                        mvarCrDr = 3
                                        mvarTrnType = 3
                                        mvarVoucherType = VoucherTypesEnum.RemittanceGeneration

                                        With RemitDetails
                                            .Acno = mvarAcNo
                                            .AuthoriseSign1 = Me.Operator_Renamed
                                            .AuthoriseSign2 = Me.Operator_Renamed
                                            .BCRemarks = "Auto vch for Payment of Deposit Payment"
                                            .Favouring = "Auto vch for Payment of Deposit Payment"
                                            .RemmiterName = "Internal Voucher"
                                        End With
                                        mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                                        mvarVoucherType = VoucherTypesEnum.NARRATION
                                        AcNo = lAcno
                                    End If
                                End If

                            End If
                            If mReturn = True Then
                                ' mAmount was captured before any leg changed mvarAmount, so the
                                ' transfer leg carries the amount as entered, not the given-back
                                ' figure.
                                mvarAmount = mAmount
                                mvarParticulars = "Deposit Amt. trnsf. to new deposit"
                                mvarAcNo = mSBAcno
                                mvarCrDr = 6
                                mvarTrnType = 1
                                mvarVoucherType = VoucherTypesEnum.NARRATION
                                mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                            End If
                        End If
                    Else
                        ' All other payouts post the debit/credit amount as the main record. For a
                        ' premature daily payment, withdrawal or matured payment, the caller's
                        ' particulars (or account/deposit number) are saved in mTrnNarration. They
                        ' are restored after the main record, because the main record's narration
                        ' has the new rate and period appended.
                        mvarAmount = mvarAmountDebitCredit
                        mPrematureFlag = False
                        If lVoucherType = VoucherTypesEnum.DailyDepositPayment Or _
                            lVoucherType = VoucherTypesEnum.PrematureWithdrawal Or lVoucherType = VoucherTypesEnum.MaturedDepositPayment Then
                            mPrematureFlag = .IsPreMature
                            If mPrematureFlag Then
                                If mvarParticulars <> "" Then
                                    mTrnNarration = mvarParticulars
                                Else
                                    mTrnNarration = mvarAcNo & "/" & CType(mvarDepositNumber, String)
                                End If
                                ' Penal interest on a premature recurring deposit is deducted from
                                ' the payout before the main record is written.
                                If mPenalAmt <> 0 And .SchemeNature = "R" Then
                                    mvarAmount = mvarAmount - mPenalAmt
                                End If
                                If .IsPreMature = True Then
                                    If .SchemeNature = "F" Then
                                        ' Under bank nature 19, a premature F deposit also loses
                                        ' the penalty stored in the special transaction record
                                        ' keyed by mOrgRecNo. When the penalty exceeds the payout,
                                        ' the payout becomes 0 and the penalty becomes the
                                        ' shortfall: a payout of 300 against 500 leaves -200,
                                        ' giving a penalty of 200 and a payout of 0.
                                        If GetBankNature() = 19 Then
                                            If Me.MySplTrnObj Is Nothing Then
                                                Me.MySplTrnObj = New bTrnSpl
                                            End If
                                            If Me.MySplTrnObj.GetRecord(mOrgRecNo, Me.TrnDate, mvarTransactionCode, Nothing) Then
                                                mPreMatPenalAmt = CDec(Val(Me.MySplTrnObj.MOFParticulars + ""))
                                            End If
                                            mvarAmount = mvarAmount - mPreMatPenalAmt
                                            If mvarAmount < 0 Then
                                                mPreMatPenalAmt = System.Math.Abs(mvarAmount)
                                                mvarAmount = 0
                                            End If
                                        End If
                                    End If
                                End If
                                mNewInterestRate = .PreMatureInterestRate
                                mPremonth = .PreMatureMonths
                                mPreDays = .PreMatureDays
                                'Only for Narration purpose
                                Me.mvarParticulars = Microsoft.VisualBasic.Left(mvarParticulars & " New Rate@" & CStr(mNewInterestRate) & "% PRD Months(" & CStr(mPremonth) & "),Days(" & CStr(mPreDays) & ")", 100)
                            End If

                        End If
                        If mvarAmount <> lAmount Then
                            mvarCurrencyAmount = mvarCurrencyAmount - ((lAmount - mvarAmount) * mvarCurrencyRate)
                        End If

                        UpdateDailyTransaction(mIndex)
                        If mPrematureFlag Then mvarParticulars = mTrnNarration

                        ' A matured deposit payment with penal interest posts two legs. The
                        ' penalty is debited to the deposit (cr/dr 6) and credited to the penal
                        ' interest account (cr/dr 3, deposit number 0). Account, deposit number
                        ' and narration are then put back for the steps that follow.
                        If (lVoucherType = VoucherTypesEnum.MaturedDepositPayment And (Not mPenalAmt = 0)) Then
                            mvarAcNo = mSBAcno
                            mvarDepositNumber = mDepositNumber
                            mvarAmount = mPenalAmt
                            mvarParticulars = "Penal Interest "
                            mvarCrDr = 6
                            mvarTrnType = 3
                            mReturn = InsertUpdateRecord(DataUpdateEnum.Update)

                            mvarAcNo = vPenalAcno
                            mvarDepositNumber = 0
                            mvarParticulars = "Penal Interest For A/c " & mSBAcno & "/" & CType(mDepositNumber, String)
                            mvarCrDr = 3
                            mvarTrnType = 3
                            mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                            mvarAcNo = mSBAcno
                            mvarDepositNumber = mDepositNumber
                            If mPrematureFlag Then mvarParticulars = mTrnNarration
                        End If
                        ' The premature withdrawal penalty uses the same pair of legs, debiting
                        ' the deposit and crediting the penal account, with the amount worked out
                        ' above.
                        If lVoucherType = VoucherTypesEnum.PrematureWithdrawal And (Not mPreMatPenalAmt = 0) Then
                            mvarAcNo = mSBAcno
                            mvarDepositNumber = mDepositNumber
                            mvarAmount = mPreMatPenalAmt
                            mvarParticulars = "Premature withdrawal penalty"
                            mvarCrDr = 6
                            mvarTrnType = 3
                            mReturn = InsertUpdateRecord(DataUpdateEnum.Update)

                            mvarAcNo = vPenalAcno
                            mvarDepositNumber = 0
                            mvarParticulars = "Premature withdrawal penalty For A/c " & mSBAcno & "/" & CType(mDepositNumber, String)
                            mvarCrDr = 3
                            mvarTrnType = 3
                            mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                            mvarAcNo = mSBAcno
                            mvarDepositNumber = mDepositNumber
                            If mPrematureFlag Then mvarParticulars = mTrnNarration
                        End If
                    End If
                End If
                'Interest Debit Transaction
                If lVoucherType = VoucherTypesEnum.InterestPayment Then
                    ' An interest payment is taken from interest payable and from the account,
                    ' with the debit/credit amount set to 0. With a separate payable account, a
                    ' type 26, cr/dr 6 record is written through UpdateDailyTransaction; if it
                    ' fails, Trn0282 is added and the method leaves through Block returning False.
                    ' InterestDebitToAccount is cleared afterwards in both cases, so the
                    ' account-side interest legs and master totals below see 0.
                    mvarInterestDebitToPayable = mvarAmount
                    mvarInterestDebitToAccount = mvarAmount
                    mvarAmountDebitCredit = 0
                    If (mBIN <> 0) And (mBIN <> mPLNo1) Then

                        mvarTrnType = 26
                        mvarCrDr = 6
                        mReturn = UpdateDailyTransaction(mIndex)
                        If mReturn = False Then
                            SaveDepositTransaction = False
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0282")
                            GoTo Block
                        End If
                        mvarTrnType = mTrnType
                        mvarCrDr = mTermType
                        mvarInterestDebitToAccount = 0
                    Else
                        mvarInterestDebitToAccount = 0
                    End If
                End If
                ' Without a separate payable account no payable credit or debit is carried
                ' forward, so the payable legs in the non-overdue branch are skipped.
                If mBIN = 0 Or mBIN = mPLNo1 Then
                    mvarInterestCreditToPayable = 0
                    mvarInterestDebitToPayable = 0
                End If
                If lVoucherType = VoucherTypesEnum.ExcessInterestReversal Then
                    ' INTEREST renewal goes to SB from FD Interest Account 
                    If vRenewAmt > 0 Then
                        ' For a reversal with interest renewed into the new deposit, the renewal
                        ' amount leaves interest payable as a cr/dr 6 leg. It leaves the GL
                        ' account instead when mBIN is 0, or the deposit when mBIN equals the GL
                        ' account. With a separate payable account, a type 26 counter leg follows
                        ' on the deposit.
                        mSavedAmount = mvarAmount 'save the original value

                        mvarAmount = vRenewAmt
                        mvarCrDr = 6
                        mvarTrnType = 3
                        mvarVoucherType = VoucherTypesEnum.NARRATION
                        If mBIN = 0 Then
                            mvarAcNo = mPLNo1
                        Else
                            mvarAcNo = IIf(mBIN = mPLNo1, mSBAcno, mBIN)
                        End If
                        mvarParticulars = "Trsf. from Int.Payable to new FD"
                        mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                        If mBIN <> 0 And mBIN <> mPLNo1 Then
                            If mReturn = True Then
                                mvarCrDr = 6
                                mvarTrnType = 26 ' on settlement side optional 
                                mvarAcNo = mSBAcno
                                mvarVoucherType = VoucherTypesEnum.NARRATION
                                mvarParticulars = "Trsf. to new Deposit "
                                mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                            End If
                        End If


                        mvarAmount = mSavedAmount - vRenewAmt ' refixing original amount 

                        ' For a reversal, mvarInterestDebitToPayable was cleared earlier, so the
                        ' amount comes from the interest debit to account less any part
                        ' withdrawal, floored at 0. A debit of 800 with part withdrawal 1000 posts
                        ' nothing; with 300 it posts 500.
                        mvarAmount = mvarInterestDebitToPayable
                        If mvarAmount = 0 AndAlso mvarInterestDebitToAccount > 0 Then
                            mvarAmount = mvarInterestDebitToAccount
                            If .PartWithdrawal <> 0 Then
                                mvarAmount = mvarAmount - .PartWithdrawal
                                If mvarAmount < 0 Then mvarAmount = 0
                            End If
                        End If

                        If mvarAmount <> 0 Then
                            ' Pay mode 1 uses cr/dr 4 and mode 2 uses cr/dr 6; with any other mode
                            ' mvarCrDr keeps the value left by the previous leg. Transaction type
                            ' follows cr/dr: 1 for cr/dr 1 or 4, otherwise 3.
                            If RemainAmtPayMode = 1 Then
                                mvarCrDr = 4
                            ElseIf RemainAmtPayMode = 2 Then
                                mvarCrDr = 6
                            End If
                            If mvarCrDr = 1 Or mvarCrDr = 4 Then
                                mvarTrnType = 1
                            Else
                                mvarTrnType = 3
                            End If
                            mvarVoucherType = VoucherTypesEnum.NARRATION
                            If mBIN = 0 Then
                                mvarAcNo = mPLNo1
                            Else
                                mvarAcNo = IIf(mBIN = mPLNo1, mSBAcno, mBIN)
                            End If
                            mvarParticulars = "Trsf. from Int.Payable "
                            mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                            If mReturn = True Then
                                If RemainAmtPayMode = 2 Then
                                    mvarCrDr = 3
                                    mvarTrnType = 3
                                    mvarVoucherType = VoucherTypesEnum.NARRATION
                                    mvarAcNo = RemainAmtAcNo
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0669"), CStr(mSBAcno), CStr(mDepositNumber))

                                    mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                                ElseIf RemainAmtPayMode = 3 Then
                                    lAcno = AcNo
                                    mvarCrDr = 3
                                    mvarTrnType = 3
                                    mvarVoucherType = VoucherTypesEnum.RemittanceGeneration
                                    mvarAcNo = mRemitNo 'Remit Gen Account                 
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0669"), CStr(mSBAcno), CStr(mDepositNumber))

                                    With RemitDetails
                                        .Acno = mvarAcNo
                                        .AuthoriseSign1 = Me.Operator_Renamed
                                        .AuthoriseSign2 = Me.Operator_Renamed
                                        .BCRemarks = "Auto vch for Payment from Int. Payable"
                                        .Favouring = "Auto vch for Payment from Int. Payable"
                                        .RemmiterName = "Internal Voucher"
                                    End With
                                    If mvarAmount <> 0 Then
                                        mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                                    End If
                                    mvarVoucherType = VoucherTypesEnum.NARRATION
                                    AcNo = lAcno
                                End If
                            End If
                        End If


                        ' Since the payable debit is 0 here, this type 26 settlement leg on the
                        ' deposit is written only when an interest amount remains and a separate
                        ' payable account exists.
                        If mvarInterestDebitToPayable > 0 Or (mvarAmount <> 0 And (mBIN <> 0) And mBIN <> mPLNo1) Then
                            If mvarInterestDebitToPayable <> 0 Then
                                mvarAmount = mvarInterestDebitToPayable
                            End If
                            mvarCrDr = 6
                            mvarTrnType = 26
                            mvarAcNo = mSBAcno
                            mvarVoucherType = VoucherTypesEnum.NARRATION
                            mvarParticulars = "Trsf. of Int.Application"
                            mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                        End If
                    Else
                        ' Without an interest renewal the same payable-out legs are posted. The
                        ' payable debit is used first, and the interest debit to account less part
                        ' withdrawal is the fallback. The mode 2 leg on RemainAmtAcNo also clears
                        ' the deposit number.
                        mvarAmount = mvarInterestDebitToPayable
                        If mvarAmount = 0 Then
                            mvarAmount = mvarInterestDebitToAccount
                            If .PartWithdrawal <> 0 Then
                                mvarAmount = mvarAmount - .PartWithdrawal
                                If mvarAmount < 0 Then mvarAmount = 0
                            End If
                        End If
                        If mvarAmount <> 0 Then
                            If RemainAmtPayMode = 1 Then
                                mvarCrDr = 4
                            ElseIf RemainAmtPayMode = 2 Then
                                mvarCrDr = 6
                            End If
                            If mvarCrDr = 1 Or mvarCrDr = 4 Then
                                mvarTrnType = 1
                            Else
                                mvarTrnType = 3
                            End If
                            mvarVoucherType = VoucherTypesEnum.NARRATION
                            If mBIN = 0 Then
                                mvarAcNo = mPLNo1
                            Else
                                mvarAcNo = IIf(mBIN = mPLNo1, mSBAcno, mBIN)
                            End If
                            mvarParticulars = "Trsf. from Int.Payable "
                            mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                            If mReturn = True Then
                                If RemainAmtPayMode = 2 Then
                                    mvarCrDr = 3
                                    mvarTrnType = 3
                                    mvarVoucherType = VoucherTypesEnum.NARRATION
                                    mvarAcNo = RemainAmtAcNo
                                    mvarDepositNumber = 0
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0669"), CStr(mSBAcno), CStr(mDepositNumber))
                                    mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                                ElseIf RemainAmtPayMode = 3 Then
                                    lAcno = AcNo
                                    mvarCrDr = 3
                                    mvarTrnType = 3
                                    mvarVoucherType = VoucherTypesEnum.RemittanceGeneration
                                    mvarAcNo = mRemitNo 'Remit Gen Account                 
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0669"), CStr(mSBAcno), CStr(mDepositNumber))

                                    With RemitDetails
                                        .Acno = mvarAcNo
                                        .AuthoriseSign1 = Me.Operator_Renamed
                                        .AuthoriseSign2 = Me.Operator_Renamed
                                        .BCRemarks = "Auto vch for Payment from Int. Payable"
                                        .Favouring = "Auto vch for Payment from Int. Payable"
                                        .RemmiterName = "Internal Voucher"
                                    End With
                                    If mvarAmount <> 0 Then
                                        mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                                    End If
                                    mvarVoucherType = VoucherTypesEnum.NARRATION
                                    AcNo = lAcno
                                End If
                            End If
                        End If
                        ' The closing charges leg covers the payable debit plus the renewal
                        ' amount, falling back to the interest debit to account less part
                        ' withdrawal; without a separate payable account that fallback is 0. For
                        ' pay modes other than 1 the leg is posted whenever it is nonzero; for
                        ' mode 1 only when a separate payable account exists.
                        mvarAmount = mvarInterestDebitToPayable + vRenewAmt
                        If mvarAmount = 0 Then
                            mvarAmount = mvarInterestDebitToAccount
                            If mBIN = 0 Or mBIN = mPLNo1 Then
                                mvarAmount = 0
                            ElseIf .PartWithdrawal <> 0 Then
                                mvarAmount = mvarAmount - .PartWithdrawal
                                If mvarAmount < 0 Then mvarAmount = 0
                            End If
                        End If
                        'Charges Recovered Transaction Entry For NetdepositRenewAmount
                        If RemainAmtPayMode <> 1 Then  ' For Cash Otherwise it will be done from Cash Class
                            If mvarAmount <> 0 Then
                                mvarCrDr = 6
                                If mBIN <> 0 And mBIN <> mPLNo1 Then
                                    mvarTrnType = 26
                                Else
                                    mvarTrnType = 3
                                End If
                                mvarAcNo = mSBAcno
                                mvarVoucherType = VoucherTypesEnum.NARRATION
                                mvarParticulars = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0287")

                                mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                            End If
                        Else                          'For CashPayment
                            If mBIN <> 0 And mBIN <> mPLNo1 Then
                                If mvarAmount <> 0 Then
                                    mvarCrDr = 6
                                    If mBIN <> 0 And mBIN <> mPLNo1 Then
                                        mvarTrnType = 26
                                    Else
                                        mvarTrnType = 3
                                    End If
                                    mvarAcNo = mSBAcno
                                    mvarVoucherType = VoucherTypesEnum.NARRATION
                                    mvarParticulars = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0287")

                                    mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                                End If
                            End If
                        End If 'Charges Recovered Transaction Entry For NetdepositRenewAmount 

                    End If
                End If
                ' The auto number is cleared for the legs that follow. The original stays in lAuto
                ' for reloading the daily record in the overdue step.
                mvarAuto = 0
                If lVoucherType = VoucherTypesEnum.DailyDepositRenewal Then
                    ' Daily deposit renewal only updates the master and then leaves through Block.
                    ' The amount is added to DepositAmount, and the number of whole installments
                    ' it covers is added to PaidInstallment; for example, 1500 at 500 each adds 3.
                    vOldPaidInstallment = .PaidInstallment
                    mOldNetAmount = .DepositAmount
                    mOldMatAmount = .DueInstallament * .InstallmentAmount
                    If lVoucherType = VoucherTypesEnum.DailyDepositRenewal Then
                        .DepositAmount = .DepositAmount + mvarAmount
                    End If
                    If Not .InstallmentAmount = 0 Then .PaidInstallment = .PaidInstallment + Int(mvarAmount / .InstallmentAmount)
                    If lVoucherType = VoucherTypesEnum.DailyDepositRenewal Then
                        ' On or after maturity, the maturity amount grows by the part of the new
                        ' money beyond the due total. With 20 installments of 500 (10000) and 9000
                        ' already deposited, a 1500 deposit adds 500; if 10500 was already
                        ' deposited, the full 1500 is added.
                        If CDate(mvarTrnDate) >= CDate(.MaturityDate) Then
                            If mOldNetAmount > mOldMatAmount Then
                                .MaturityAmount = .MaturityAmount + mvarAmount
                            ElseIf (mOldNetAmount + mvarAmount) > mOldMatAmount Then
                                .MaturityAmount = .MaturityAmount + (mOldNetAmount + mvarAmount - mOldMatAmount)
                            End If
                        End If
                    End If
                    .InstallmentPaidDate = mvarTrnDate
                    'LATE INSTALLMENT CHARGES ARE RECORDED TO PENAL AMOUNT 
                    If NewPenalAmount = 0 Then
                        .PenalAmount = .PenalAmount + .LateInstallmentCharges
                    Else
                        .PenalAmount = .PenalAmount + NewPenalAmount
                    End If
                    SaveDepositTransaction = .InsertUpdateRecord(DataUpdateEnum.UpdateMaster)   'lnsert for MIS
                    GoTo Block
                End If

                ' The token is cleared so the auxiliary legs below carry none; it is restored with
                ' the other originals before the master totals are updated.
                mvarTokenID = ""
                'COMMISION TRANSACTION IN CASE OF CLOSING BEFORE MATURITY
                If mvarTaxAmount <> 0 Then
                    mvarCrDr = 6
                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0288"), CStr(mSBAcno), CStr(mDepositNumber))
                    If .IsPreMature = True Then
                        If .PreMatureInterest > .InterestAmount And (mvarTaxAmount > mvarAmountDebitToAccount) And mvarAmountDebitToAccount <> 0 Then
                            mvarAmount = mvarTaxAmount - mvarAmountDebitToAccount
                        Else
                            mvarAmount = mvarTaxAmount
                        End If
                    Else
                        mvarAmount = mvarTaxAmount
                    End If
                    mvarAuto = 0
                    mvarVoucherType = VoucherTypesEnum.ChargesRecover
                    If mBIN = 0 Or mBIN = mPLNo1 Then
                        mvarAcNo = mSBAcno
                        mvarDepositNumber = mDepositNumber
                        mvarTrnType = 3
                        mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                    Else
                        mvarAcNo = mBIN
                        mvarTrnType = 3
                        mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                        mvarAcNo = mSBAcno
                        mvarDepositNumber = mDepositNumber
                        mvarTrnType = 26
                        mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                    End If
                    mvarVoucherType = lVoucherType
                End If
                mIsOverdue = .IsOverdue
                ' The interest, TDS and master-total steps below run only for a deposit that is
                ' not overdue. An overdue deposit sets mvarAmount to 0 and is handled by the
                ' overdue legs after the master is saved.
                If (mIsOverdue = False) Then
                    ' Interest credited to the account uses type 21 when there is no separate
                    ' payable account (both nature branches choose 21) and type 26 otherwise. The
                    ' account is whatever mvarAcNo holds from earlier legs, since it is not set
                    ' here.
                    If mvarInterestCreditToAccount <> 0 Then
                        If mBIN = 0 Or mBIN = mPLNo1 Then
                            If GetBankNature() = 10 Then
                                mvarTrnType = 21
                            Else
                                mvarTrnType = 21
                            End If
                        Else
                            mvarTrnType = 26
                        End If
                        mvarCrDr = 3
                        mvarAmount = mvarInterestCreditToAccount
                        mvarAuto = 0
                        mvarVoucherType = VoucherTypesEnum.NARRATION
                        mvarParticulars = "Interest Amount for A/c " & mSBAcno & "\" & CType(mDepositNumber, String)
                        mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                        mvarVoucherType = lVoucherType
                    End If

                    ' Recoverable TDS is credited to the charges-receivable account only when one
                    ' is configured, and mvarAcNo is set back to the deposit afterwards.
                    If mvarTDSCalcRecoverable <> 0 Then
                        If mChargesRecAcno <> 0 Then
                            If GetBankNature() = 10 Then
                                mvarTrnType = 21
                            Else
                                mvarTrnType = 3
                            End If
                            mvarAcNo = mChargesRecAcno
                            mvarCrDr = 3
                            mvarAmount = mvarTDSCalcRecoverable
                            mvarAuto = 0
                            mvarVoucherType = VoucherTypesEnum.NARRATION
                            mvarParticulars = "Pending TDS Receive From A/c " & mSBAcno & "\" & CType(mDepositNumber, String)
                            mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                            mvarVoucherType = lVoucherType
                            mvarAcNo = mSBAcno
                        End If

                    End If
                    'interest credit to SB- Payable 
                    If mvarInterestDebitToAccount <> 0 And lVoucherType <> VoucherTypesEnum.ExcessInterestReversal Then
                        If GetBankNature() = 16 Then
                            mvarAmount = mvarInterestDebitToAccount - mvarInterestCreditToPL - TaxAmount  'Only TDS Tax to be reverese for matured withdrawal
                        Else
                            mvarAmount = mvarInterestDebitToAccount - mvarInterestCreditToPL
                        End If
                        ' Without a separate payable account, one case uses type 21 with cr/dr 6:
                        ' a premature deposit whose interest amount exceeds what was paid while
                        ' its premature interest is below what was paid. Otherwise the original
                        ' type and term are used. With a separate payable account it is type 26
                        ' with cr/dr 6.
                        If mBIN = 0 Or mBIN = mPLNo1 Then
                            If .InterestAmount > .InterestPaid And (Me.Accounts.DepositMaster.PreMatureInterest < .InterestPaid) And .IsPreMature Then
                                If GetBankNature() = 10 Then
                                    mvarTrnType = 21
                                Else
                                    mvarTrnType = 21
                                End If
                                mvarCrDr = 6
                            Else
                                mvarTrnType = mTrnType
                                mvarCrDr = mTermType
                            End If
                        Else
                            mvarTrnType = 26
                            mvarCrDr = 6
                        End If
                        ' If the net comes out negative, the whole interest debit is posted
                        ' instead and control jumps to ExcessInt, skipping the profit-and-loss
                        ' reversal leg.
                        If mvarAmount < 0 Then
                            mvarAmount = mvarInterestDebitToAccount
                            If mvarAmount > 0 Then
                                mvarAuto = 0
                                mvarVoucherType = VoucherTypesEnum.NARRATION
                                mvarParticulars = "Interest Amount for A/c " & mSBAcno & "\" & mDepositNumber
                                mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                                mvarVoucherType = lVoucherType
                                GoTo ExcessInt
                            End If
                        End If
                        If mvarAmount > 0 Then
                            mvarAuto = 0

                            mvarParticulars = "Interest Amount for A/c " & mSBAcno & "\" & mDepositNumber
                            mvarVoucherType = VoucherTypesEnum.NARRATION
                            mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                            mvarVoucherType = lVoucherType
                        End If

                        If mvarInterestCreditToPL <> 0 Then
                            mvarCrDr = 6
                            ' The reversal leg keeps type 26 when the interest leg used it, and
                            ' otherwise switches to 3.
                            If mvarTrnType <> 26 Then mvarTrnType = 3
                            mvarParticulars = "Int Rev to PL"
                            mvarAmount = mvarInterestCreditToPL
                            If mvarAmount > 0 Then
                                mvarAuto = 0
                                mvarVoucherType = VoucherTypesEnum.NARRATION
                                mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                                mvarVoucherType = lVoucherType
                            End If
                            mvarParticulars = ""
                        End If
                    End If
ExcessInt:
                    ' The amount debited to the account is posted as a type 21, cr/dr 6 leg, and
                    ' only when it is positive.
                    If mvarAmountDebitToAccount <> 0 Then
                        mvarCrDr = 6
                        mvarTrnType = 21
                        mvarAmount = mvarAmountDebitToAccount
                        If mvarAmount > 0 Then
                            mvarAuto = 0
                            mvarVoucherType = VoucherTypesEnum.NARRATION
                            mvarParticulars = "Interest Amount for A/c " & mSBAcno & "\" & mDepositNumber
                            mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                            mvarVoucherType = lVoucherType
                        End If
                    End If
                    ' Original cr/dr, type, token and voucher type are restored before the master
                    ' totals are updated.
                    mvarCrDr = mTermType
                    mvarTrnType = mTrnType
                    mvarTokenID = mTokenID
                    mvarVoucherType = lVoucherType
                    ' Interest payment adds the entered amount to InterestPaid. Voucher types 54,
                    ' 77 and 92 update the part-withdrawal totals. Without interest award, the
                    ' m-prefixed part-withdrawal figures (recomputed for 77 only) are added to the
                    ' running totals. With it, maturity, interest and cumulative tax are reduced
                    ' by the totals already recorded.
                    If Me.VoucherType = VoucherTypesEnum.InterestPayment Then
                        .InterestPaidDate = mvarTrnDate
                        .InterestPaid = .InterestPaid + mAmount
                    ElseIf Me.VoucherType = 54 Or Me.VoucherType = 77 Or Me.VoucherType = 92 Then
                        If Not vAwardRecordOfPrematureWithInterest Then
                            If Me.VoucherType = 77 Then
                                'In case of withdrawal with interest no need to calculate part withinterest
                                Accounts.DepositMaster.CalculatePartWithInterest(mAmount, Accounts.CurrencyCode)
                            End If
                            .PartWithrawalMaturity = .PartWithrawalMaturity + .mPartWithdrawalMaturity
                            .PartWithdrawalDue = .PartWithdrawalDue + .mPartWithdrawalDue
                            .PartWithdrawalPaid = .PartWithdrawalPaid + .mPartWithdrawalPaid
                            .PartWithdrawalTax = .PartWithdrawalTax + .mPartWithdrawalTax
                        Else
                            .MaturityAmount = .MaturityAmount - .PartWithrawalMaturity
                            .InterestAmount = .InterestAmount - .PartWithdrawalDue

                            .CummulativeTax = .CummulativeTax - .PartWithdrawalTax

                        End If
                        ' Each of these vouchers counts one more part withdrawal, adds the entered
                        ' amount, stamps the date, and adds TaxAmount to the cumulative and yearly
                        ' tax.
                        mvarAmount = mAmount
                        .PartWithdrawalTotal = .PartWithdrawalTotal + 1
                        .PartWithdrawal = .PartWithdrawal + mvarAmount
                        .PartWithdrawalDate = mvarTrnDate
                        If vAwardRecordOfPrematureWithInterest Then
                            .InterestAmount = .InterestAmount + mvarInterestCreditToAccount
                            .InterestPaid = .InterestPaid + mvarInterestDebitToAccount
                            .PartWithdrawalPaid = .PartWithdrawalPaid + mvarInterestDebitToAccount

                        End If
                        .FiscalAmount = .FiscalAmount + mvarInterestCreditToAccount
                        .CummulativeTax = .CummulativeTax + TaxAmount
                        .YearlyTax = .YearlyTax + TaxAmount
                    End If
                Else
                    mvarAmount = 0
                End If
                'This Matured  From Renewal is moodified in Renwal Screen for Renewal
                'In prematurity This is Stored  here
                If (lVoucherType <> 77 And lVoucherType <> 54 And lVoucherType <> 92) Or Not vAwardRecordOfPrematureWithInterest Then
                    'POSSIBLE THAT ON MATURITY OR AFTER MATURITY A DEPOSIT MAY GET PAID IN PARTS GIVE BLOCK TO DEPOSITS MATURED LATER
                    If .IsMatured Then
                        ' Bank nature 10 on a matured deposit adds interest outright when none was
                        ' recorded yet. Otherwise it adds interest only when deposit plus interest
                        ' plus the new credit equals the maturity amount, and InterestPaid becomes
                        ' interest less cumulative tax. Deposit 10000, interest 800, credit 200
                        ' and maturity 11000 give interest 1000 and, with tax 90, paid 910.
                        If GetBankNature() = 10 Then
                            If .InterestAmount = 0 Then
                                .InterestAmount = .InterestAmount + mvarInterestCreditToAccount
                                .InterestPaid = .InterestPaid + mvarInterestDebitToAccount
                            Else
                                If Not (.InterestAmount = 0) And ((.DepositAmount + .InterestAmount + mvarInterestCreditToAccount) = .MaturityAmount) Then
                                    .InterestAmount = .InterestAmount + mvarInterestCreditToAccount
                                    .InterestPaid = .InterestAmount - .CummulativeTax
                                Else
                                    .InterestPaid = .InterestAmount - .CummulativeTax
                                End If
                            End If
                        Else
                            ' Other natures set InterestPaid to interest less cumulative tax,
                            ' except for the part-withdrawal voucher types.
                            If lVoucherType <> 77 And lVoucherType <> 54 And lVoucherType <> 92 Then
                                .InterestPaid = .InterestAmount - .CummulativeTax
                            End If
                        End If
                        .FiscalAmount = .FiscalAmount + ExcessInterest
                        .ExcessInterest = .ExcessInterest + ExcessInterest
                    Else
                        ' A deposit that has not matured accumulates credited interest, paid
                        ' interest and excess interest. FiscalAmount takes the credited interest,
                        ' or the excess interest when nothing was credited and the excess total is
                        ' nonzero.
                        .InterestAmount = .InterestAmount + mvarInterestCreditToAccount
                        .InterestPaid = .InterestPaid + mvarInterestDebitToAccount
                        .ExcessInterest = .ExcessInterest + ExcessInterest ' this is also added to maturity amount 
                        .FiscalAmount = .FiscalAmount + mvarInterestCreditToAccount
                        If mvarInterestCreditToAccount = 0 And (.ExcessInterest <> 0) Then
                            .FiscalAmount = .FiscalAmount + ExcessInterest
                        End If
                    End If
                    .CummulativeTax = .CummulativeTax + TaxAmount
                    .YearlyTax = .YearlyTax + TaxAmount
                End If
                ' Nonzero excess interest is posted in the direction of its sign, using the
                ' account type looked up for the deposit and currency. The first leg is on the
                ' interest-paid account (cr/dr 3 when negative, 6 when positive). With a separate
                ' payable account, it is followed by the opposite leg on the payable account and
                ' then a payout leg.
                If ExcessInterest <> 0 Then
                    AccountType = New bAccountType
                    With AccountType
                        If .GetRecord(Me(mSBAcno), Accounts.CurrencyCode) = True Then
                            mvarAcNo = IIf(IsDBNull(.InterestPaidAccount), 0, .InterestPaidAccount)
                            mvarParticulars = " Excess Interest Payment  "
                            mvarTrnType = 1
                            mvarAmount = Math.Abs(ExcessInterest)
                            If (ExcessInterest < 0) Then
                                mvarCrDr = 3
                            Else
                                mvarCrDr = 6
                            End If
                            mvarTrnType = 3
                            mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                            If mBIN <> 0 And mBIN <> mPLNo1 Then
                                If mReturn = True Then
                                    mvarAcNo = IIf(IsDBNull(.InterestPayableAccount), 0, .InterestPayableAccount)
                                    mvarParticulars = " Excess Interest Payment  "
                                    mvarTrnType = 1
                                    mvarAmount = Math.Abs(ExcessInterest)
                                    If (ExcessInterest < 0) Then
                                        mvarCrDr = 6
                                    Else
                                        mvarCrDr = 3
                                    End If
                                    mvarTrnType = 3
                                    mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                                End If
                                mvarAcNo = IIf(IsDBNull(.InterestPayableAccount), 0, .InterestPayableAccount)
                                mvarParticulars = " Excess Interest Payment  "
                                mvarTrnType = 1
                                ' The payout is RemainAmt when it is nonzero and below
                                ' ExcessInterest; otherwise ExcessInterest less a smaller nonzero
                                ' tax, 0 when the tax equals it, or else the absolute excess. With
                                ' ExcessInterest 500: RemainAmt 450 gives 450, RemainAmt 0 with
                                ' tax 50 gives 450, and tax 500 gives 0 with no leg posted.
                                If RemainAmt < ExcessInterest And RemainAmt <> 0 Then
                                    'This will handle the case when only amount remaining is given to the deposit holder
                                    'after deducting the tax amount
                                    mvarAmount = RemainAmt
                                ElseIf mvarTaxAmount <> 0 And mvarTaxAmount < ExcessInterest Then
                                    'This will handle the case when some amount has already been given to the deposit holder
                                    'and now the balance of the remaining amount is paid
                                    mvarAmount = ExcessInterest - mvarTaxAmount
                                ElseIf mvarTaxAmount <> 0 And mvarTaxAmount = ExcessInterest Then
                                    'If Whole of Exc Int is Paid then    
                                    mvarAmount = 0
                                Else
                                    mvarAmount = Math.Abs(ExcessInterest)
                                End If
                                ' Pay mode 1 uses cr/dr 1 or 4 with type 1; other modes use cr/dr
                                ' 3 or 6 with type 3, the side following the sign of the excess.
                                If RemainAmtPayMode = 1 Then
                                    If ExcessInterest < 0 Then
                                        mvarCrDr = 1
                                    Else
                                        mvarCrDr = 4
                                    End If
                                    mvarTrnType = 1
                                Else
                                    If ExcessInterest < 0 Then
                                        mvarCrDr = 3
                                    Else
                                        mvarCrDr = 6
                                    End If
                                    mvarTrnType = 3
                                End If
                                If mvarAmount <> 0 Then
                                    mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                                End If
                            Else
                                ' Without a separate payable account mReturn is set True, so the
                                ' reversal counter legs can still run.
                                mReturn = True
                            End If
                            If mReturn = True Then
                                ' Only a reversal adds a counter leg for the payout, using the
                                ' same amount rule as above. For pay mode 2 the leg is on
                                ' RemainAmtAcNo; for mode 3 it is on the remittance account.
                                If lVoucherType = VoucherTypesEnum.ExcessInterestReversal Then
                                    If RemainAmt < ExcessInterest And RemainAmt <> 0 Then
                                        'This will handle the case when only amount remaining is given to the deposit holder
                                        'after deducting the tax amount
                                        mvarAmount = RemainAmt
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount < ExcessInterest Then
                                        'This will handle the case when some amount has already been given to the deposit holder
                                        'and now the balance of the remaining amount is paid
                                        mvarAmount = ExcessInterest - mvarTaxAmount
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount = ExcessInterest Then
                                        'If Whole of Exc Int is Paid then    
                                        mvarAmount = 0
                                    Else
                                        mvarAmount = Math.Abs(ExcessInterest)
                                    End If
                                    'For Correct Expence in case of Payment as interest for Maturity 
                                    If RemainAmtPayMode = 2 Then
                                        If ExcessInterest < 0 Then
                                            mvarCrDr = 6
                                        Else
                                            mvarCrDr = 3
                                        End If
                                        mvarTrnType = 3
                                        mvarAcNo = RemainAmtAcNo
                                        mvarParticulars = " Excess Interest Received for deposit " & mSBAcno
                                        If mvarAmount <> 0 Then
                                            mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                                        End If
                                    ElseIf RemainAmtPayMode = 3 Then
                                        lAcno = AcNo
                                        If ExcessInterest < 0 Then
                                            mvarCrDr = 6
                                        Else
                                            mvarCrDr = 3
                                        End If
                                        mvarTrnType = 3
                                        mvarAcNo = mRemitNo 'Remit Gen Account          
                                        mvarVoucherType = VoucherTypesEnum.RemittanceGeneration
                                        mvarParticulars = " Excess Interest Received for deposit " & mSBAcno
                                        If mvarAmount <> 0 Then
                                            With RemitDetails
                                                .Acno = mvarAcNo
                                                .AuthoriseSign1 = Me.Operator_Renamed
                                                .AuthoriseSign2 = Me.Operator_Renamed
                                                .BCRemarks = "Auto vch for Payment of Excess Interest"
                                                .Favouring = "Auto vch for Payment of Excess Interest"
                                                .RemmiterName = "Internal Voucher"
                                            End With
                                            mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                                        End If
                                        mvarVoucherType = VoucherTypesEnum.NARRATION
                                        AcNo = lAcno
                                    End If
                                End If
                            End If
                        End If
                        ' The deposit itself then takes the excess interest as received. This leg
                        ' is posted whether or not the account type lookup succeeded.
                        mvarAcNo = mSBAcno
                        mvarParticulars = " Excess Interest Received "
                        mvarAmount = Math.Abs(ExcessInterest)
                        If (ExcessInterest < 0) Then
                            mvarCrDr = 6
                        Else
                            mvarCrDr = 3
                        End If
                        If mBIN <> 0 And mBIN <> mPLNo1 Then
                            mvarTrnType = 26
                        Else
                            mvarTrnType = 3
                        End If
                        mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                        ' The offsetting payout leg on the deposit uses the same amount rule. Pay
                        ' modes other than 1 use cr/dr 3 or 6 with type 26 or 3. Mode 1 uses type
                        ' 26 with a separate payable account, and otherwise cr/dr 1 or 4 with type
                        ' 1.
                        If RemainAmtPayMode <> 1 Then
                            If mReturn Then
                                mvarAcNo = mSBAcno
                                mvarParticulars = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0295")
                                If RemainAmt < ExcessInterest And RemainAmt <> 0 Then
                                    'This will handle the case when only amount remaining is given to the deposit holder
                                    'after deducting the tax amount
                                    mvarAmount = RemainAmt
                                ElseIf mvarTaxAmount <> 0 And mvarTaxAmount < ExcessInterest Then
                                    'This will handle the case when some amount has already been given to the deposit holder
                                    'and now the balance of the remaining amount is paid
                                    mvarAmount = ExcessInterest - mvarTaxAmount
                                ElseIf mvarTaxAmount <> 0 And mvarTaxAmount = ExcessInterest Then
                                    'If Whole of Exc Int is Paid then    
                                    mvarAmount = 0
                                Else
                                    mvarAmount = Math.Abs(ExcessInterest)
                                End If
                                If ExcessInterest < 0 Then
                                    mvarCrDr = 3
                                Else
                                    mvarCrDr = 6
                                End If
                                If mBIN <> 0 And mBIN <> mPLNo1 Then
                                    mvarTrnType = 26
                                Else
                                    mvarTrnType = 3
                                End If
                                If mvarAmount <> 0 Then
                                    mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                                End If
                            End If
                        Else
                            If mReturn = True Then
                                mvarAcNo = mSBAcno
                                mvarParticulars = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0295")
                                If RemainAmt < ExcessInterest And RemainAmt <> 0 Then
                                    'This will handle the case when only amount remaining is given to the deposit holder
                                    'after deducting the tax amount
                                    mvarAmount = RemainAmt
                                ElseIf mvarTaxAmount <> 0 And mvarTaxAmount < ExcessInterest Then
                                    'This will handle the case when some amount has already been given to the deposit holder
                                    'and now the balance of the remaining amount is paid
                                    mvarAmount = ExcessInterest - mvarTaxAmount
                                ElseIf mvarTaxAmount <> 0 And mvarTaxAmount = ExcessInterest Then
                                    'If Whole of Exc Int is Paid then    
                                    mvarAmount = 0
                                Else
                                    mvarAmount = Math.Abs(ExcessInterest)
                                End If
                                If mBIN <> 0 And mBIN <> mPLNo1 Then
                                    mvarTrnType = 26
                                    If ExcessInterest < 0 Then
                                        mvarCrDr = 3
                                    Else
                                        mvarCrDr = 6
                                    End If
                                Else
                                    If ExcessInterest < 0 Then
                                        mvarCrDr = 1
                                    Else
                                        mvarCrDr = 4
                                    End If
                                    mvarTrnType = 1
                                End If
                                If mvarAmount <> 0 Then
                                    mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                                End If
                            End If
                        End If
                    End With
                End If
                ' RenewAmtOverMat receives the over-maturity renewal amount less the part renewed
                ' from interest payable; for example, 12000 and 2000 give 10000.
                If vRenewAmtOverMat > 0 Then
                    RenewAmtOverMat = vRenewAmtOverMat - vRenewAmt
                End If
                mvarCrDr = mTermType
                ' Closing is considered only when the restored cr/dr exceeds 3. Reversal,
                ' premature withdrawal, matured payment and daily payment set status 9 with
                ' closing amount and date. Voucher 77 does so only when deposit less part
                ' withdrawal is within 0.001 of zero.
                If mvarCrDr > 3 Then
                    .FERateClosing = mFERate
                    If lVoucherType = 77 Then
                        If Math.Abs(.DepositAmount - .PartWithdrawal) <= 0.001 Then
                            .Status = 9
                            .ClosingAmount = mNetAmtPayable
                            .ClosingDate = mvarTrnDate
                        End If
                    ElseIf lVoucherType = VoucherTypesEnum.ExcessInterestReversal Then
                        .Status = 9
                        .ClosingAmount = mNetAmtPayable
                        .ClosingDate = mvarTrnDate
                    ElseIf lVoucherType = VoucherTypesEnum.PrematureWithdrawal Then
                        .Status = 9
                        .ClosingAmount = mNetAmtPayable
                        .ClosingDate = mvarTrnDate
                    ElseIf lVoucherType = VoucherTypesEnum.MaturedDepositPayment Or lVoucherType = VoucherTypesEnum.DailyDepositPayment Then
                        .Status = 9
                        .ClosingAmount = mNetAmtPayable
                        .ClosingDate = mvarTrnDate
                    ElseIf Math.Abs((.DepositAmount - .PartWithdrawal) - (mvarAmountDebitCredit + mvarOldWorkingBalance)) <= 0.001 Or _
                        Math.Abs((.DepositAmount - .PartWithdrawal) - (mvarAmountDebitCredit - (mvarInterestDebitToAccount - mRevIntToPayable))) <= 0.001 Then
                        If Not (lVoucherType = 92 AndAlso GetBankNature() = 11) Then
                            .Status = 9
                            .ClosingAmount = mNetAmtPayable
                            .ClosingDate = mvarTrnDate
                        End If
                    End If
                End If
                ' The master is saved here with all the totals changed above; the daily renewal
                ' path saves it earlier and jumps to Block.
                mReturn = .InsertUpdateRecord(DataUpdateEnum.UpdateMaster)
            End With
            mvarTokenID = ""
            mvarVoucherType = VoucherTypesEnum.NARRATION
            If mvarDepositNumber = 0 Then
                mvarDebitAcno = mDepositNumber
            End If
            ' The particulars are built from whatever account and deposit number the last leg
            ' left, and are carried by the overdue, payable and provisioning legs below, which set
            ' no narration of their own.
            mvarParticulars = mvarAcNo & "/" & CType(mvarDepositNumber, String)
            If mIsOverdue Then
                ' For an overdue deposit, principal moves to the overdue GL account and interest
                ' to the overdue interest account, each only when configured and existing, using
                ' the original term and type.
                If mOverdueAcno <> 0 AndAlso objAccount.IsAccountExists(mOverdueAcno) Then
                    mvarAcNo = mOverdueAcno
                    mvarDepositNumber = 0
                    mvarAcType = Me(mvarAcNo)
                    mvarVoucherType = VoucherTypesEnum.NARRATION
                    mvarTokenID = ""
                    mvarAmount = mvarAmountDebitToOverDueAccount
                    mvarCrDr = mTermType
                    mvarTrnType = mTrnType
                    mvarTokenID = mTokenID
                    If mvarAmount > 0 Then
                        mvarAuto = 0
                        mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                    End If
                End If
                If mvarInterestDebitToOverdueAccount <> 0 AndAlso mOverdueIntAcno <> 0 AndAlso objAccount.IsAccountExists(mOverdueIntAcno) Then
                    mvarAcNo = mOverdueIntAcno
                    mvarDepositNumber = 0
                    mvarAcType = Me(mvarAcNo)
                    mvarCrDr = mTermType
                    mvarTrnType = mTrnType
                    mvarTokenID = mTokenID
                    mvarAmount = mvarInterestDebitToOverdueAccount
                    mvarAuto = 0
                    mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                End If
                ' The original daily transaction record is then reloaded by branch, date and
                ' original auto number and rewritten with status 1. mvarStatus then goes back to
                ' 0, so later writes are not affected.
                mReturn = GetRecord(lBranchCode, CDate(mvarTrnDate), lAuto, Nothing)
                If mReturn Then
                    mvarStatus = 1
                    UpdateDailyTransaction(mIndex)
                    mvarStatus = 0
                End If
            Else
                ' For a deposit that is not overdue, payable credits are posted to the existing
                ' payable account as cr/dr 3, type 3. mvarInterestCreditToPayable is tested as a
                ' Boolean, which under Option Strict Off is true for any nonzero value.
                If (mvarInterestCreditToPayable <> 0 Or mvarExcessInterestCreditToPayable <> 0) AndAlso mBIN <> 0 AndAlso objAccount.IsAccountExists(mBIN) Then
                    mvarAcNo = mBIN
                    mvarDepositNumber = 0
                    'Getting the GL no for the above mvarAcNo
                    mvarAcType = Me(mvarAcNo)
                    mvarCrDr = 3
                    mvarTrnType = 3
                    If mvarInterestCreditToPayable Then
                        mvarAmount = mvarInterestCreditToPayable
                        mvarAuto = 0
                        mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                    End If
                    If mvarExcessInterestCreditToPayable <> 0 Then
                        mvarAmount = mvarExcessInterestCreditToPayable
                        mvarAuto = 0
                        mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                    End If
                End If

                ' Payable debits are posted for non-reversal vouchers. The first test groups as
                ' (amount within remaining principal And mBranchCode <> 1) Or mBranchCode = 2,
                ' because And binds tighter than Or.
                If (mvarInterestDebitToPayable <> 0 Or mvarExcessInterestDebitToPayable <> 0) And mBIN <> 0 And lVoucherType <> VoucherTypesEnum.ExcessInterestReversal AndAlso objAccount.IsAccountExists(mBIN) Then 'Interest Renwal Entry 
                    mvarAcNo = mBIN
                    mvarDepositNumber = 0
                    'Getting the GL no for the above mvarAcNo
                    mvarAcType = Me(mvarAcNo)
                    mvarTokenID = mTokenID

                    If mvarAmountDebitCredit <= (mDepositAmt - vPartWithdrawal) And mBranchCode <> 1 Or mBranchCode = 2 Then
                        ' The payable debit is posted net of interest reversed to profit and loss;
                        ' 1000 with 200 reversed posts 800, then a 200 cr/dr 6 leg. A negative net
                        ' instead posts the full payable debit, when positive, and jumps to
                        ' PLTrn12, skipping the profit-and-loss leg.
                        mvarAmount = mvarInterestDebitToPayable - mvarInterestCreditToPL
                        If mvarAmount < 0 Then
                            mvarAmount = mvarInterestDebitToPayable
                            If mBIN = 0 Or (mBIN <> mPLNo1) Then
                                mvarCrDr = mTermType
                                mvarTrnType = mTrnType
                            End If
                            If mvarAmount > 0 Then
                                mvarAuto = 0
                                mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                                GoTo PLTrn12
                            End If
                        End If
                    ElseIf mRevIntToPayable > 0 And mBranchCode = 1 Then
                        mvarCrDr = 4
                        mvarTrnType = 1
                        If mRevIntToPayable <= mvarInterestDebitToPayable Then
                            mvarAmount = mRevIntToPayable
                            If mvarAmount > 0 Then
                                mvarAuto = 0
                                mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                            End If
                            mvarAmount = mvarInterestDebitToPayable - mRevIntToPayable
                            mvarTokenID = ""
                        Else
                            mvarAmount = mvarInterestDebitToPayable
                            If mvarAmount > 0 Then
                                mvarAuto = 0
                                mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                            End If
                        End If
                    Else
                        mvarAmount = mvarInterestDebitToPayable
                    End If


                    mvarCrDr = mTermType
                    mvarTrnType = mTrnType

                    If mvarAmount > 0 Then
                        mvarAuto = 0
                        mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                    End If

                    If mvarInterestCreditToPL <> 0 Then
                        mvarCrDr = 6
                        mvarTrnType = 3
                        mvarAmount = mvarInterestCreditToPL
                        If mvarAmount > 0 Then
                            mvarAuto = 0
                            mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                        End If
                    End If
PLTrn12:
                    If (mvarExcessInterestDebitToPayable <> 0) Then
                        If RemainAmtPayMode = 1 Then
                            mvarCrDr = 4  'To debit the Payable Account with the remaing Amount
                            mvarTrnType = 1
                        Else
                            mvarCrDr = 6
                            mvarTrnType = 3
                        End If
                        mvarAmount = mvarExcessInterestDebitToPayable
                        If mvarAmount > 0 Then
                            mvarAuto = 0
                            mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                        End If
                    End If
                End If
            End If  'Interest Renwal Entry to Payable a/c
            '***********PROVISIONING ENTRIES **************************
            If mBIN <> 0 And (mvarInterestProvisionCreditToPayable <> 0 Or mvarInterestProvisionDebitToPayable <> 0) AndAlso objAccount.IsAccountExists(mBIN) Then
                ' A provision credit is posted on the payable account as cr/dr 3 and mirrored as
                ' cr/dr 6 on the deposit. The provision debit leg that follows keeps mvarAcNo as
                ' left: the deposit when the credit leg ran, the payable account otherwise.
                mvarAcNo = mBIN
                mvarDepositNumber = 0
                'Getting the GL no for the above mvarAcNo
                mvarAcType = Me(mvarAcNo)
                mvarTrnType = 3
                If mvarInterestProvisionCreditToPayable <> 0 Then
                    mvarCrDr = 3
                    mvarAmount = mvarInterestProvisionCreditToPayable
                    mvarAuto = 0
                    mvarVoucherType = VoucherTypesEnum.NARRATION
                    mReturn = InsertUpdateRecord(DataUpdateEnum.Update)

                    'TRANSACTION ENTRY IN SB A/c 

                    mvarCrDr = 6
                    mvarAcNo = mSBAcno
                    mvarDepositNumber = mDepositNumber
                    mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                End If
                If mvarInterestProvisionDebitToPayable <> 0 Then
                    mvarCrDr = 6
                    mvarAmount = mvarInterestProvisionDebitToPayable
                    mvarAuto = 0
                    mvarVoucherType = VoucherTypesEnum.NARRATION
                    mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            End If

            ' Any tax amount is credited to the pending TDS account when that account is
            ' configured and exists.
            If mvarTaxAmount <> 0 AndAlso mPendingTDSAcno <> 0 AndAlso objAccount.IsAccountExists(mPendingTDSAcno) Then
                mvarAcNo = mPendingTDSAcno
                mvarDepositNumber = 0
                'Getting the GL no For the Above MvarAcno
                mvarAcType = Me(mvarAcNo)

                mvarCrDr = 3
                mvarTrnType = 3
                mvarAmount = mvarTaxAmount
                mvarAuto = 0
                mvarVoucherType = VoucherTypesEnum.NARRATION
                mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
            End If

            If vPLAcno <> 0 And (mvarInterestCreditToPL <> 0 Or mvarInterestDebitToPL <> 0 Or mvarInterestProvisionCreditToPL <> 0 Or mvarInterestProvisionDebitToPL <> 0) AndAlso objAccount.IsAccountExists(vPLAcno) Then
                ' All profit-and-loss legs go to vPLAcno, which is the interest-paid account or
                ' the penal commission account chosen earlier. Credits use cr/dr 3 and debits
                ' cr/dr 6, each only when nonzero.
                mvarAcNo = vPLAcno
                mvarDepositNumber = 0
                'Getting the GL no For the Above MvarAcno
                mvarAcType = Me(mvarAcNo)

                mvarTrnType = 21 ' ContraTransaction
                mvarVoucherType = VoucherTypesEnum.NARRATION
                'In case of Premat. If Int Credited T0SB. PL Account is Rev on Interest Credit but intrest 
                'Debit is also there then PL is debited by original amount. Interest Credit is Not debited bur
                'transfer to SB so Original Amount=PreMature profit.
                If mvarInterestCreditToPL <> 0 Then
                    ' Under bank nature 17, a premature daily deposit payment redirects to the
                    ' account from GetPrematurePLacForDailyDeposit when it is nonzero. The debit
                    ' and provision legs after it keep that redirected account, because mvarAcNo
                    ' is not reset.
                    If mPrematureFlag And GetBankNature() = 17 And lVoucherType = VoucherTypesEnum.DailyDepositPayment Then
                        lPLACCodeDepositPremature = Me.GetPrematurePLacForDailyDeposit(Me(mSBAcno))
                        If lPLACCodeDepositPremature <> 0 Then mvarAcNo = lPLACCodeDepositPremature 'To pass the new account for customer interest payment
                    End If
                    mvarCrDr = 3
                    mvarAmount = mvarInterestCreditToPL
                    mvarAuto = 0
                    mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                End If
                If mvarInterestDebitToPL <> 0 Then
                    mvarCrDr = 6
                    mvarAmount = mvarInterestDebitToPL
                    mvarAuto = 0
                    mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                End If
                If mvarInterestProvisionCreditToPL <> 0 Then
                    mvarCrDr = 3
                    mvarAmount = mvarInterestProvisionCreditToPL
                    mvarAuto = 0
                    mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                End If
                If mvarInterestProvisionDebitToPL <> 0 Then
                    mvarCrDr = 6
                    mvarAmount = mvarInterestProvisionDebitToPL
                    mvarAuto = 0
                    mReturn = InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            End If

            ' Reaching this point returns True; the mReturn results of the individual legs do not
            ' change the return value.
            SaveDepositTransaction = True
' Block is reached on normal completion and by the jumps for unposted offline entries, a failed
' interest payment record and daily deposit renewal; the Return False exits skip it.
Block:
            Me.rsMain = rsMain
            objRemitParam = Nothing
            Me.FillProperties()
            ' For a reversal, the entered amount is put back into mvarAmount after FillProperties,
            ' and the original voucher type is restored on both the field and the property.
            If lVoucherType = VoucherTypesEnum.ExcessInterestReversal Then
                mvarAmount = mAmount
            End If
            Me.mvarVoucherType = lVoucherType
            Me.VoucherType = Me.mvarVoucherType 'For All vouchers
            rsMain = Nothing
        Catch ex As Exception
            ' Any exception is wrapped by basGen.LANVOVEXError with the method and module names
            ' and rethrown. The Finally block releases objAccount on every exit, including the
            ' early returns.
            Throw basGen.LANVOVEXError(ex, "SaveDepositTransaction", g_modName)
        Finally
            objAccount = Nothing
        End Try
    End Function
End Class
