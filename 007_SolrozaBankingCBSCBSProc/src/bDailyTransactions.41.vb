' Posts a deposit withdrawal, closing, premature payment, part withdrawal, interest payment or
' installment transaction as a chain of voucher rows. The rows route principal and interest
' through the overdue GL, interest-payable, TDS-payable and interest-paid accounts.
' DepositMaster.CalculateValuesForTransaction first splits the amount into principal, interest,
' provision and excess-interest portions, and those figures are copied into this object's mvar
' fields and used one by one. Each leg is written by setting the shared mvar fields (account,
' deposit number, nature, transaction type, amount, voucher type, particulars, token) and then
' calling InsertUpdateRecord(Insert) or UpdateDailyTransaction, so the field values at the moment
' of each call decide the row and the order of assignments matters. The deposit master record is
' then updated, and SaveTransExit restores the saved rsMain, refills properties and restores the
' voucher type.
Option Strict Off
Option Explicit On

Imports iCBSData.Data
Imports Solroza.Banking.CBS.Enums
Imports System.Data
Imports System.Transactions
Imports System.Data.SqlClient
Imports RegionCalendar.MyCalendar


Partial Public Class bDailyTransactions
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Returns True at once for offline data that is not being posted, and False after adding a
    ''' message to ErrorStr when the amount is zero. For installment and FD-RD vouchers it returns
    ''' the result of the master update; otherwise it returns True once the posting legs finish.
    ''' pExInt is forwarded unchanged to CalculateValuesForTransaction. Exceptions are wrapped and
    ''' rethrown rather than turned into False.
    ''' </summary>
    Public Function SaveDepositTransactionForOverdue(Optional ByVal pExInt As Decimal = 0) As Boolean

        ' Holds a deposit number while mvarDepositNumber is set to zero for a GL leg, so the
        ' number can be put back straight after the insert.
        Dim mRegisterNumber As Short
        Dim mInterestAccrued As Decimal
        Dim mNature As Short
        ' Current account that receives the payout when a closing pays the remaining amount to a
        ' current account; set only on that path.
        Dim mRemitAcno As Double
        Dim mOK As Boolean
        Dim mDepositAmount As Decimal
        ' GL account of the deposit's account type; comparing it with the interest-payable account
        ' tells the later steps whether a separate payable account is configured.
        Dim mOdInterestAcNo As Double
        ' Holds the account type's InterestPaidAccount, which receives the PL interest and
        ' provision legs near the end.
        Dim mFreezeAmtAcNo As Double
        ' Zero means no interest-payable account is configured; several legs are posted only when
        ' this is nonzero and differs from the type's GL account.
        Dim mInterestPayableAcno As Double
        ' Captured from DepositMaster.IsOverdue before the master is updated; when True, the
        ' payable-account legs after the master update are skipped.
        Dim mIsDue As Boolean
        Dim mAccountTypeDetails As bAccountType = New bAccountType
        Dim mName As String
        Dim mFDDepositAmount As Decimal
        Dim mFDDueInstallment As Decimal
        Dim bMinTrans As Boolean
        Dim mCashParticulars As String
        Dim mDepositNumber As Short
        Dim mFDPaidInstallment As Short
        Dim mPreMatureDays As Short
        Dim mPreMatureMonths As Short
        Dim mPreMatureRate As Single
        Dim mRemainAmt As Decimal
        Dim mTmp As Decimal
        Dim mTotInterest As Decimal
        Dim mAcNo As Double
        ' Renewal portions returned by the master calculation: the part from principal, the part
        ' from interest payable, and the part above maturity; they drive the closing legs and
        ' RenewAmtOverMat.
        Dim mRenewAmtFromDepositAmt As Decimal
        Dim mRenewAmtFromIntPayable As Decimal
        Dim mRenewAmtOverMaturity As Decimal
        ' Keeps the caller's AcNo so it can be restored after the current-account legs repoint the
        ' account.
        Dim mOrgAcNo As Double
        Dim mRemitDetails As bRemitParameters
        Dim mBranchCode As Integer
        Dim mCrDr As Short
        Dim mAmount As Decimal
        Dim mAuto As Integer
        Dim mActionTokenID As String
        Dim mTrnType As Short
        Dim mActionAmount As Decimal
        ' Overdue GL account of the type; principal legs are posted against it instead of the
        ' deposit account itself.
        Dim mAcNoAlt As Double
        ' Account credited or debited for interest legs; resolved from the overdue interest GL, or
        ' the overdue GL when the former is zero.
        Dim mCrInterestAcno As Double
        Dim mAccountType As EnumClass.VoucherTypesEnum
        Dim mPartWithDrawal As Decimal
        ' Original requested amount, compared with the renewal-from-deposit amount to decide
        ' whether the closing payout legs run.
        Dim mRemainAmount As Decimal
        ' Local copy of the object's rsMain; the posting legs reuse the object's record, so the
        ' copy is written back at SaveTransExit.
        Dim rsMain As DataTable = New DataTable

        ''Saving Part

        mCashParticulars = ""
        mRemitDetails = New bRemitParameters

        ' Takes the type's TDS-payable GL account; the tax amount is credited there near the end
        ' when both are nonzero.
        Dim mBaseAcno As Double
        ' True when the type withdraws with interest; decides whether part payments add or
        ' subtract the part-withdrawal components on the master.
        Dim mInterestPayable As Boolean

        Try
            'Backup Main Object in temporary Recordset
            rsMain = Me.rsMain

            ' The original voucher type, account and amount are kept because later legs overwrite
            ' VoucherType, AcNo and Amount; mTmp is the requested amount used to scale the
            ' currency amount when the posted amount differs.
            mAccountType = VoucherType
            mOrgAcNo = AcNo
            mTmp = Amount

            ' A closing paid out to a current account needs the target current account before any
            ' legs are written.
            If VoucherType = EnumClass.VoucherTypesEnum.AccountClosing AndAlso RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.CURRENTACCOUNT Then
                'Get Current A/c No
                If _BankNature = EnumClass.BankNatureEnum.Bank Then
                    ' For a bank the target is the caller-supplied RemainAmtAcNo.
                    mRemitAcno = RemainAmtAcNo
                Else
                    mRemitDetails = New bRemitParameters
                    ' For other bank natures the current account comes from the remittance
                    ' parameter list: the first '|'-separated entry is split on '^' and its third
                    ' field is taken as the account number.
                    Dim mStr As String = mRemitDetails.GetList(EnumClass.RemittanceParam.CurrentAcno)

                    Dim arr As Object, mArr As Object
                    arr = Split(mStr, "|")
                    mArr = Split(arr(0), "^")
                    mRemitAcno = mArr(2)
                End If
                ' Loads the remittance parameter record for the branch and the chosen current
                ' account before the payout legs fill RemitDetails.
                mRemitDetails.GetRecord(BranchCode, EnumClass.RemittanceParam.CurrentAcno, mRemitAcno)
            End If

            ' Snapshot of the caller's nature, type, token, branch, auto flag and amount; the legs
            ' below change these fields, and the snapshot is used to restore them for the main leg
            ' and the master update.
            mTrnType = mvarTrnType
            mActionTokenID = mvarTokenID
            mBranchCode = mvarBranchCode
            mAuto = mvarAuto
            mCrDr = mvarCrDr
            mActionAmount = mvarAmount

            ' Interest payments always take the current token as the renewal token; other vouchers
            ' take it only when no renewal token is set yet and a token is present. Cash
            ' withdrawal legs later reuse mRenewToken.
            If mAccountType = EnumClass.VoucherTypesEnum.AccountInterestPayment Then
                mRenewToken = mvarTokenID
            ElseIf (mRenewToken & "").Trim() = "" AndAlso (mvarTokenID & "").Trim() <> "" Then
                mRenewToken = mvarTokenID
            End If

            ' Saved before the principal leg replaces mvarAmount with the calculated split
            ' amounts.
            mRemainAmount = mvarAmount

            ' Offline data is accepted without posting anything unless PostOffLine is set; the
            ' backup and restore at SaveTransExit are not run on this early exit.
            If mvarOffLineInd = EnumClass.OffLineIndEnum.OFFLINEDATA And Not Me.PostOffLine Then
                SaveDepositTransactionForOverdue = True
                Exit Function
            End If

            ' Forces the saved nature of a closing to TransferDebit; later legs that restore
            ' mvarCrDr from mCrDr, and the closing-status check, use this value.
            If mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then mCrDr = EnumClass.TransactionNatureEnum.TransferDebit

            ' Account-type configuration supplies every GL used below: interest payable, type GL,
            ' overdue GL, TDS payable and interest paid.
            With myAccount.AccountType
                mInterestPayableAcno = .InterestPayableAccount
                mOdInterestAcNo = .GLAccountNumber
                mAcNoAlt = .OverdueGLAccount
                ' Whichever way the payable-versus-GL test goes, the interest account becomes
                ' OverdueIntGLAccount when it is set and OverdueGLAccount when it is zero.
                If Not mInterestPayableAcno = 0 And mInterestPayableAcno = mOdInterestAcNo Or mInterestPayableAcno = 0 Then
                    If .OverdueIntGLAccount = 0 Then
                        mCrInterestAcno = .OverdueGLAccount
                    Else
                        mCrInterestAcno = .OverdueIntGLAccount
                    End If
                Else
                    If .OverdueIntGLAccount = 0 Then
                        mCrInterestAcno = .OverdueGLAccount
                    Else
                        mCrInterestAcno = .OverdueIntGLAccount
                    End If
                End If

                ' TDS-payable GL receives the tax credit; InterestPaidAccount receives the PL
                ' legs.
                mBaseAcno = .TDSPayableGLAccount
                mFreezeAmtAcNo = .InterestPaidAccount
                ' WithInterest means part withdrawals carry their interest with them, which
                ' changes how the master's part-withdrawal totals are applied later.
                If .WithdrawalWithInterest = EnumClass.WithdrawalInterestCalcEnum.WithInterest Then
                    mInterestPayable = True
                Else
                    mInterestPayable = False
                End If
            End With

            mName = myAccount.Name

            With myAccount.DepositMaster
                If mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then
                    ' For a closing with excess interest, the master's ExInterest is set net of
                    ' tax before the calculation, e.g. excess 200 and tax 20 give 180.
                    If ExcessInterest <> 0 Then .ExInterest = ExcessInterest - TaxAmount
                ElseIf mAccountType = EnumClass.VoucherTypesEnum.AccountPremature Or mAccountType = EnumClass.VoucherTypesEnum.AccountPartWithdrawal Then
                    ' For premature or part-withdrawal vouchers the tax figure is pushed to the
                    ' master only when it reports a premature case, so the calculation can include
                    ' it.
                    If .IsPreMature Then
                        .TaxAmount = TaxAmount
                    End If
                End If

                ' Splits the requested amount into principal, interest-to-account,
                ' interest-to-payable, PL, provision and excess-interest figures; every leg below
                ' posts one of the values copied out next.
                .CalculateValuesForTransaction(mAccountType, mvarAmount, 0, myAccount.CurrencyCode, pExInt, 0, 0)
                Me.mvarAmountDebitCredit = .AmountDebitCredit
                Me.mvarAmountDebitToAccount = .AmountDebitToAccount
                Me.mvarAmountDebitToOverDueAccount = .AmountDebitToOverDueAccount

                Me.mvarInterestCreditToPL = .InterestCreditToPL
                Me.mvarInterestCreditToAccount = .IntAmtCreditToAc
                Me.mvarInterestCreditToPayable = .InterestCreditToPayable

                Me.mvarInterestDebitToPayable = .InterestDebitToPayable
                Me.mvarInterestDebitToPL = .InterestDebitToPL
                Me.mvarInterestDebitToAccount = .InterestDebitToAccount
                Me.mvarInterestDebitToOverdueAccount = .InterestDebitToOverDueAccount

                Me.mvarInterestProvisionCreditToPayable = .InterestProvisionCreditToPayable
                Me.mvarInterestProvisionCreditToPL = .InterestProvisionCreditToPL
                Me.mvarInterestProvisionDebitToPayable = .InterestProvisionDebitToPayable
                Me.mvarInterestProvisionDebitToPL = .InterestProvisionDebitToPL
                Me.mvarExcessInterestCreditToAccount = .ExcessInterestCreditToAccount
                Me.mvarExcessInterestCreditToPayable = .ExcessInterestCreditToPayable
                ' The excess-interest payable and PL figures on this object end at zero after
                ' these lines; excess interest is handled through the ExcessInterest property
                ' instead.
                Me.mvarExcessInterestDebitToPayable = .ExcessInterestCreditToPayable
                Me.mvarExcessInterestDebitToPL = .ExcessInterestDebitToPL
                Me.mvarExcessInterestCreditToPayable = 0
                Me.mvarExcessInterestDebitToPayable = 0
                Me.mvarExcessInterestDebitToPL = 0
                ' For a closing the interest credit and debit figures on both the master and this
                ' object are zeroed, so the interest-to-account and interest-to-PL legs gated on
                ' them do not post for closings.
                If mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then
                    Me.mvarTaxAmount = TaxAmount
                    .IntAmtCreditToAc = 0
                    .InterestCreditToPayable = 0
                    Me.mvarInterestCreditToAccount = 0
                    Me.mvarInterestDebitToPayable = 0
                    Me.mvarInterestDebitToPL = 0
                    .InterestDebitToPL = 0
                ElseIf mAccountType = EnumClass.VoucherTypesEnum.AccountPremature Or mAccountType = EnumClass.VoucherTypesEnum.AccountPartWithdrawal Then
                    ' Premature and part-withdrawal vouchers use the caller's TaxAmount; other
                    ' non-closing vouchers take the master's computed tax.
                    Me.mvarTaxAmount = TaxAmount
                    'ExcessInterest has to be calculated only if it is premature or matured
                    If .IsMatured Then
                        ' On a matured deposit, ExcessInterest is rebuilt from the master's
                        ' ExInterest, reduced by tax only when the tax is nonzero and below the
                        ' current excess, e.g. ExInterest 300 and tax 30 against excess 250 give
                        ' 270.
                        If TaxAmount <> 0 And TaxAmount < ExcessInterest Then
                            ExcessInterest = .ExInterest - TaxAmount
                        Else
                            ExcessInterest = .ExInterest
                        End If
                    End If
                Else
                    Me.mvarTaxAmount = .TaxAmount
                End If

                ' RemainAmt is the caller's payout amount; it is used once by the current-account
                ' legs and then cleared.
                mRemainAmt = RemainAmt
                mDepositAmount = .DepositAmount

                ' Part withdrawals already taken, used to reduce interest legs and in the closing
                ' checks.
                mPartWithDrawal = .PartWithdrawal

                ' mAmount becomes the ClosingAmount stored on the master. Matured premature or
                ' part-withdrawal vouchers add excess interest and subtract tax; closings use
                ' NetPayable the same way, e.g. 10000 + 200 - 20 = 10180; other vouchers use the
                ' net deposit payable amount.
                If mAccountType = EnumClass.VoucherTypesEnum.AccountPremature And .IsMatured Then
                    mAmount = (.NetDepositPayableAmt + (ExcessInterest) - TaxAmount)
                ElseIf mAccountType = EnumClass.VoucherTypesEnum.AccountPartWithdrawal And .IsMatured Then
                    mAmount = .NetDepositPayableAmt + (ExcessInterest) - TaxAmount
                ElseIf mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then
                    mAmount = (.NetPayable + (ExcessInterest) - TaxAmount)
                Else
                    mAmount = .NetDepositPayableAmt
                End If

                mRenewAmtFromIntPayable = .RenewAmtFromIntPayable

                mRenewAmtFromDepositAmt = .RenewAmtFromDepositAmt

                mRenewAmtOverMaturity = .RenewAmtOverMaturity

                ' For non-closing debit vouchers, excess interest exists only when the branch
                ' allows interest after maturity or holiday interest. In that case it is taken
                ' from the calculated payable credit, and the payout mode follows the nature: cash
                ' for cash withdrawals, otherwise a transfer to the interest account.
                If mAccountType <> EnumClass.VoucherTypesEnum.AccountClosing AndAlso (mCrDr > EnumClass.TransactionNatureEnum.TransferCredit) Then

                    If myAccount.AccountTypeBranch.InterestAfterMaturity = EnumClass.InterestAfterMaturityEnum.YES Or myAccount.AccountTypeBranch.HolidayInterest = EnumClass.HolidayInterestEnum.YES Then

                        ExcessInterest = .ExcessInterestCreditToPayable
                        If mCrDr = EnumClass.TransactionNatureEnum.CashWithdrawal Then
                            RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.CASH
                        Else
                            RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.ACCOUNT
                            RemainAmtAcNo = mCrInterestAcno
                        End If
                    Else
                        ExcessInterest = 0
                    End If

                End If

                mAcNo = AcNo
                mDepositNumber = DepositNumber

                ' A zero amount is rejected before any leg is written; the message is appended to
                ' the '|'-separated ErrorStr.
                If mvarAmount = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0276") & "|"
                    SaveDepositTransactionForOverdue = False
                    Exit Function
                End If

                'Deposit A/c Amount Transfer to OverDue A/c
                If Not (mAccountType = EnumClass.VoucherTypesEnum.AccountInterestPayment) And mvarCrDr > EnumClass.TransactionNatureEnum.TransferCredit Then
                    ' Principal leg, for vouchers other than interest payment that are debit
                    ' natures. Closings move the renewal-from-deposit amount to the overdue GL
                    ' with no deposit number; other vouchers move the calculated debit/credit
                    ' amount.
                    If mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then
                        ' ErrorStr also receives a message on this closing path even though
                        ' posting continues.
                        mvarAmount = mRenewAmtFromDepositAmt
                        mvarCrDr = mCrDr
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0277") & "|"
                        mvarAcNo = mAcNoAlt

                        ' Overdue GL rows carry no deposit number.
                        Me.mvarDepositNumber = 0

                        'Reset Remain Amt if User Specifies Amount Different from Amount Calculated (ie. Remain Amt)

                        If Me.mvarAmount <> mTmp Then
                            ' Currency amount is reduced in proportion when the posted amount
                            ' differs from the requested one, e.g. requested 1000, posted 800,
                            ' rate 1.5 takes 300 off the currency amount.
                            Me.mvarCurrencyAmount = Me.mvarCurrencyAmount - ((mTmp - Me.mvarAmount) * Me.mvarCurrencyRate)
                        End If

                        ' Deposit account and number are appended to the particulars for the
                        ' statement.
                        mvarParticulars = mvarParticulars & " " & mAcNo & "/" & mDepositNumber

                        ' Writes the principal leg through UpdateDailyTransaction rather than
                        ' InsertUpdateRecord.
                        SaveDepositTransactionForOverdue = UpdateDailyTransaction()
                        'Load Interest On Overdue for Renewal / Excess Interest

                        If mvarAmountDebitCredit > 0 And ((Not mvarAmountDebitCredit = mRenewAmtFromDepositAmt Or mvarAmountDebitCredit = mRenewAmtFromDepositAmt) And mRemainAmount <= mRenewAmtFromDepositAmt) Then
                            mvarAmount = mvarAmountDebitCredit
                            mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0278"), CStr(mvarAmountDebitCredit))

                            ' Cash payouts are cash withdrawals carrying the renewal token; other
                            ' modes debit the overdue GL by transfer.
                            If RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.CASH Then
                                mvarTrnType = EnumClass.TransactionTypeEnum.CASH
                                mvarCrDr = EnumClass.TransactionNatureEnum.CashWithdrawal
                                mvarTokenID = mRenewToken
                            Else
                                mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                                mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                            End If

                            ' After the insert the deposit number is restored and the token
                            ' cleared, so following legs do not reuse the cash token.
                            mvarAcNo = mAcNoAlt
                            mvarVoucherType = EnumClass.VoucherTypesEnum.AccountPremature
                            mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                            mvarDepositNumber = mDepositNumber
                            mvarTokenID = ""

                            If mOK Then

                                'Take Amount to Accounts
                                If RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.ACCOUNT Then
                                    ' ACCOUNT mode credits the calculated amount to RemainAmtAcNo.
                                    ' A liability GL target gets the demand-loan transfer voucher
                                    ' type; any other target gets a journal voucher.
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0279"), CStr(mvarAmountDebitCredit))
                                    mvarCrDr = EnumClass.TransactionNatureEnum.TransferCredit
                                    mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                                    mvarAcNo = RemainAmtAcNo
                                    If gBaseType(mvarAcNo) = EnumClass.GLTypesEnum.ggLiability Then
                                        mvarVoucherType = EnumClass.VoucherTypesEnum.AccountTransferToDemandLoan
                                    Else
                                        mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                    End If
                                    mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                    ' Voucher type is put back to journal so the next legs do not
                                    ' inherit the demand-loan or current-deposit type.
                                    mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                ElseIf RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.CURRENTACCOUNT Then
                                    ' CURRENTACCOUNT mode credits the current account found
                                    ' earlier as a current-deposit voucher and fills RemitDetails
                                    ' for the remittance record.
                                    mOrgAcNo = AcNo
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0279"), CStr(mvarAmountDebitCredit))
                                    mvarCrDr = EnumClass.TransactionNatureEnum.TransferCredit
                                    mvarTrnType = EnumClass.TransactionTypeEnum.Transfer

                                    mvarVoucherType = EnumClass.VoucherTypesEnum.AccountCurrentDeposit
                                    mvarAcNo = mRemitAcno

                                    ' For a closing the credited amount is RemainAmt, which is
                                    ' then cleared; any later current-account leg in this call
                                    ' gets zero and is skipped by its nonzero guard.
                                    If mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then mvarAmount = mRemainAmt : mRemainAmt = 0

                                    ' Remittance details: both authorisation signatures are the
                                    ' operator, the remark is account/deposit number, and the
                                    ' deposit holder's name is the payee.
                                    With RemitDetails
                                        .Acno = mvarAcNo
                                        .AuthoriseSign1 = OperatorID
                                        .AuthoriseSign2 = OperatorID
                                        .BCRemarks = mAcNo & "/" & mDepositNumber
                                        .Favouring = mName
                                        .RemmiterName = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0280")
                                    End With
                                    If mvarAmount <> 0 Then
                                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                    End If
                                    mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                    ' Puts back the caller's AcNo, which the current-account leg
                                    ' may have changed through the shared fields.
                                    AcNo = mOrgAcNo
                                End If
                            End If

                        End If
                    Else

                        ' Non-closing principal leg: the calculated debit/credit amount is posted
                        ' against the overdue GL with a fixed particulars text.
                        mvarAmount = mvarAmountDebitCredit
                        mvarAcNo = mAcNoAlt
                        mvarParticulars = "Deposit Payment For A/c " & mAcNo & "\" & mDepositNumber
                        bMinTrans = False

                        'TimeDeposit Minimum Cash
                        If mAccountType = EnumClass.VoucherTypesEnum.AccountNoticePayment Or mAccountType = EnumClass.VoucherTypesEnum.AccountPremature Or mAccountType = EnumClass.VoucherTypesEnum.AccountPartWithdrawal Then

                            ' For notice, premature and part-withdrawal vouchers on a premature
                            ' deposit, the particulars are replaced for this leg and the original
                            ' text is kept in mCashParticulars to be restored afterwards.
                            bMinTrans = .IsPreMature

                            If bMinTrans Then
                                'save Narration in Particulars
                                If mvarParticulars <> "" Then
                                    ' When particulars are empty, account/deposit number is used
                                    ' as the saved text.
                                    mCashParticulars = mvarParticulars
                                Else
                                    mCashParticulars = mvarAcNo & "/" & mvarDepositNumber
                                End If

                                'New Particulars with ExInterest Slab & PreMature Interest
                                mPreMatureRate = .PreMatureInterestRate
                                ' The new particulars embed the premature rate, months and days in
                                ' the formatted message and are cut to 100 characters by Left.
                                mPreMatureMonths = .PreMatureMonths
                                mPreMatureDays = .PreMatureDays

                                'Pre-Mature interest details should store in the Particulars for statement printing
                                mvarParticulars = Left(String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0281"), mvarParticulars, mPreMatureRate, mPreMatureMonths, mPreMatureDays), 100)
                            End If
                        End If

                        ' Same proportional currency adjustment as the closing path, based on the
                        ' calculated amount.
                        If mvarAmount <> mTmp Then
                            Me.mvarCurrencyAmount = Me.mvarCurrencyAmount - ((mTmp - Me.mvarAmount) * Me.mvarCurrencyRate)
                        End If

                        ' The return value of UpdateDailyTransaction is not used on this path.
                        UpdateDailyTransaction()
                        ' Restores the original narration after the premature particulars were
                        ' used for the principal leg.
                        If bMinTrans Then mvarParticulars = mCashParticulars 'for minimum cash restriciton for time deposit

                    End If

                End If

                'Deposit A/c Interest Transfer to OverDue A/c or Payable
                If mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then

                    'Transfer Renewal Int from Loan to Overdue Int. A/c
                    If mRenewAmtFromIntPayable > 0 Then
                        ' Closing with renewal interest from payable: the current amount is kept
                        ' in mTotInterest and the renewal interest is debited from the interest
                        ' account as a journal transfer.
                        mTotInterest = mvarAmount
                        mvarAmount = mRenewAmtFromIntPayable
                        mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                        mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                        mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                        If mInterestPayableAcno = 0 Then
                            mvarAcNo = mCrInterestAcno
                        Else
                            mvarAcNo = mCrInterestAcno
                        End If
                        mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0283"), CStr(mAcNo), CStr(mDepositNumber))
                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                        ''Transfer Excess Interest Residual After deducting Renewal Int.(Loan) to OverDue A/c
                        If mOK Then
                            ' After that leg, excess interest left over beyond RemainAmt plus tax
                            ' is posted as a narration debit on the deposit, e.g. excess 500, tax
                            ' 50, remain 300 gives 150; nothing posts if RemainAmt is zero.
                            If Not RemainAmt = 0 And ExcessInterest > 0 Then
                                If ExcessInterest > RemainAmt + mvarTaxAmount Then
                                    mvarAmount = ExcessInterest - (mvarTaxAmount + RemainAmt)
                                    mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                                    mvarTrnType = EnumClass.TransactionTypeEnum.ttNarration
                                    mvarAcNo = mAcNo
                                    mvarDepositNumber = mDepositNumber
                                    mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                    mvarParticulars = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0284")
                                    mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                End If
                            End If
                        End If

                        mvarAmount = mTotInterest - mRenewAmtFromIntPayable

                        'Deposit Interest A/c Interest Adjust to Deposit A/c
                        mvarAmount = mvarInterestDebitToPayable
                        ' Interest leg amount: the payable debit, or when that is zero the
                        ' interest debit to the account less part withdrawals, floored at zero,
                        ' e.g. 400 - 150 = 250, 100 - 150 gives 0.
                        If mvarAmount = 0 AndAlso mvarInterestDebitToAccount > 0 Then
                            mvarAmount = mvarInterestDebitToAccount
                            If Not .PartWithdrawal = 0 Then
                                mvarAmount = mvarAmount - .PartWithdrawal
                                If mvarAmount < 0 Then mvarAmount = 0
                            End If
                        End If
                        ' Debits the interest account in the payout mode: cash withdrawal with the
                        ' renewal token as an interest-payment voucher, or a transfer debit for
                        ' account and current-account modes.
                        If Not mvarAmount = 0 Then
                            mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                            If RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.CASH Then
                                mvarCrDr = EnumClass.TransactionNatureEnum.CashWithdrawal
                                mvarTokenID = mRenewToken
                                mvarVoucherType = EnumClass.VoucherTypesEnum.AccountInterestPayment
                            ElseIf (RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.ACCOUNT) Or (RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.CURRENTACCOUNT) Then
                                mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                            End If

                            ' Transaction type follows the nature: cash natures are CASH,
                            ' everything else is a transfer.
                            If mvarCrDr = EnumClass.TransactionNatureEnum.CashDeposit Or mvarCrDr = EnumClass.TransactionNatureEnum.CashWithdrawal Then
                                mvarTrnType = EnumClass.TransactionTypeEnum.CASH
                            Else
                                mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                            End If
                            If mInterestPayableAcno = 0 Then
                                mvarAcNo = mCrInterestAcno
                            Else
                                mvarAcNo = mCrInterestAcno
                            End If
                            mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0285"), CStr(mAcNo), CStr(mDepositNumber))
                            ' Token is cleared after the debit so the credit side below does not
                            ' carry it.
                            mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                            mvarTokenID = ""

                            If mOK Then
                                ' ACCOUNT mode credits RemainAmtAcNo with the interest less the
                                ' master's maturity TDS, e.g. 250 interest with 25 TDS credits
                                ' 225.
                                If RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.ACCOUNT Then
                                    mvarCrDr = EnumClass.TransactionNatureEnum.TransferCredit
                                    mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                                    mvarAmount = mvarAmount - .TdsMaturity
                                    mvarAcNo = RemainAmtAcNo
                                    If gBaseType(mvarAcNo) = EnumClass.GLTypesEnum.ggLiability Then
                                        mvarVoucherType = EnumClass.VoucherTypesEnum.AccountTransferToDemandLoan
                                    Else
                                        mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                    End If
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0669"), CStr(mAcNo), CStr(mDepositNumber))
                                    mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                    mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                ElseIf RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.CURRENTACCOUNT Then
                                    ' CURRENTACCOUNT mode credits the current account; for
                                    ' closings the amount becomes RemainAmt if it has not been
                                    ' consumed yet, otherwise zero and the insert is skipped.
                                    mOrgAcNo = AcNo
                                    mvarCrDr = EnumClass.TransactionNatureEnum.TransferCredit
                                    mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                                    mvarVoucherType = EnumClass.VoucherTypesEnum.AccountCurrentDeposit
                                    mvarAcNo = mRemitAcno

                                    If mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then mvarAmount = mRemainAmt : mRemainAmt = 0
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0669"), CStr(mAcNo), CStr(mDepositNumber))

                                    With RemitDetails
                                        .Acno = mvarAcNo
                                        .AuthoriseSign1 = OperatorID
                                        .AuthoriseSign2 = OperatorID
                                        .BCRemarks = mAcNo & "/" & mDepositNumber
                                        .Favouring = mName
                                        .RemmiterName = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0280")
                                    End With
                                    If mvarAmount <> 0 Then
                                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                    End If
                                    mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                    AcNo = mOrgAcNo
                                End If
                            End If
                        End If

                        ' If the interest leg was below the excess interest, a narration debit on
                        ' the deposit records it. The payable debit is used when present;
                        ' otherwise the last leg amount is kept.
                        If mvarAmount < ExcessInterest And Not ExcessInterest = 0 Then
                            ' Runs when a payable debit exists, or when a nonzero amount remains
                            ' and a separate payable account is configured.
                            If (mvarInterestDebitToPayable > 0) Or ((Not mvarAmount = 0) And (Not mInterestPayableAcno = 0) And (Not mInterestPayableAcno = mOdInterestAcNo)) Then
                                If mvarInterestDebitToPayable <> 0 Then
                                    mvarAmount = mvarInterestDebitToPayable
                                End If
                                mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                                mvarTrnType = EnumClass.TransactionTypeEnum.ttNarration
                                mvarAcNo = mAcNo
                                mvarDepositNumber = mDepositNumber
                                mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                mvarParticulars = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0287")
                                mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                            End If
                        End If

                    Else
                        'Deposit Interest A/c Interest Adjust to Deposit A/c
                        mvarAmount = mvarInterestDebitToPayable
                        ' Non-closing interest leg uses the same amount rule as the closing one:
                        ' payable debit first, else account debit less part withdrawals, floored
                        ' at zero.
                        If mvarAmount = 0 Then
                            mvarAmount = mvarInterestDebitToAccount
                            If Not .PartWithdrawal = 0 Then
                                mvarAmount = mvarAmount - .PartWithdrawal
                                If mvarAmount < 0 Then mvarAmount = 0
                            End If
                        End If
                        ' Same payout pattern as the closing interest leg, except the ACCOUNT
                        ' credit is not reduced by maturity TDS and carries no deposit number.
                        If Not mvarAmount = 0 Then
                            mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                            If RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.CASH Then
                                mvarCrDr = EnumClass.TransactionNatureEnum.CashWithdrawal
                                mvarTokenID = mRenewToken
                                mvarVoucherType = EnumClass.VoucherTypesEnum.AccountInterestPayment
                            ElseIf (RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.ACCOUNT) Or (RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.CURRENTACCOUNT) Then
                                mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                            End If
                            If mvarCrDr = EnumClass.TransactionNatureEnum.CashDeposit Or mvarCrDr = EnumClass.TransactionNatureEnum.CashWithdrawal Then
                                mvarTrnType = EnumClass.TransactionTypeEnum.CASH
                            Else
                                mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                            End If
                            If mInterestPayableAcno = 0 Then
                                mvarAcNo = mCrInterestAcno
                            Else
                                mvarAcNo = mCrInterestAcno
                            End If
                            mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0285"), CStr(mAcNo), CStr(mDepositNumber))
                            mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                            mvarTokenID = ""

                            If mOK Then
                                If RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.ACCOUNT Then
                                    mvarCrDr = EnumClass.TransactionNatureEnum.TransferCredit
                                    mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                                    mvarAcNo = RemainAmtAcNo
                                    If gBaseType(mvarAcNo) = EnumClass.GLTypesEnum.ggLiability Then
                                        mvarVoucherType = EnumClass.VoucherTypesEnum.AccountTransferToDemandLoan
                                    Else
                                        mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                    End If
                                    ' The credit target is another account, so the deposit number
                                    ' is cleared before the insert.
                                    mvarDepositNumber = 0
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0669"), CStr(mAcNo), CStr(mDepositNumber))
                                    mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                    mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                ElseIf RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.CURRENTACCOUNT Then
                                    mOrgAcNo = AcNo
                                    mvarCrDr = EnumClass.TransactionNatureEnum.TransferCredit
                                    mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                                    mvarVoucherType = EnumClass.VoucherTypesEnum.AccountCurrentDeposit
                                    mvarAcNo = mRemitAcno

                                    If mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then mvarAmount = mRemainAmt : mRemainAmt = 0
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0669"), CStr(mAcNo), CStr(mDepositNumber))

                                    With RemitDetails
                                        .Acno = mvarAcNo
                                        .AuthoriseSign1 = OperatorID
                                        .AuthoriseSign2 = OperatorID
                                        .BCRemarks = mAcNo & "/" & mDepositNumber
                                        .Favouring = mName
                                        .RemmiterName = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0280")
                                    End With
                                    If mvarAmount <> 0 Then
                                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                    End If
                                    mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                    AcNo = mOrgAcNo
                                End If
                            End If
                        End If

                        'Transfer Renewal Int from Loan, Deposit and Next accrued IntPayable unpaid to Overdue Int A/c

                        mvarAmount = mvarInterestDebitToPayable + mRenewAmtFromIntPayable

                        'The concept of interest is to debited to Various Account.
                        'When due int will be paid on per date The Int Con params determines that to paid from which account
                        'it is always paid from a particular Account. Which may be Cash Account or
                        'Account, Intpaid, Tdsdebit

                        If mvarAmount = 0 Then
                            ' The payable debit plus renewal interest from payable is used first.
                            ' When that sum is zero the account interest debit is used, but it is
                            ' forced to zero when no separate payable account exists; otherwise it
                            ' is reduced by part withdrawals and floored at zero.
                            mvarAmount = mvarInterestDebitToAccount
                            If mInterestPayableAcno = 0 Or mInterestPayableAcno = mOdInterestAcNo Then
                                mvarAmount = 0
                            ElseIf Not .PartWithdrawal = 0 Then
                                mvarAmount = mvarAmount - .PartWithdrawal
                                If mvarAmount < 0 Then mvarAmount = 0
                            End If

                        End If

                        ' For non-cash modes, an amount below the excess interest is recorded on
                        ' the deposit as a debit: a narration row when a separate payable account
                        ' exists, a transfer otherwise.
                        If RemainAmtPayMode <> EnumClass.RemainAmtPayModeEnum.CASH Then
                            If mvarAmount < ExcessInterest And Not ExcessInterest = 0 Then
                                If Not mvarAmount = 0 Then
                                    mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                                    If Not mInterestPayableAcno = 0 And Not mInterestPayableAcno = mOdInterestAcNo Then
                                        mvarTrnType = EnumClass.TransactionTypeEnum.ttNarration
                                    Else
                                        mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                                    End If
                                    mvarAcNo = mAcNo
                                    mvarDepositNumber = mDepositNumber
                                    mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                    mvarParticulars = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0287")
                                    mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                End If
                            End If
                        Else
                            ' In cash mode this debit is recorded only when a separate payable
                            ' account exists, and it is always a narration row.
                            If Not mInterestPayableAcno = 0 And Not mInterestPayableAcno = mOdInterestAcNo Then
                                If Not mvarAmount = 0 And mvarAmount < ExcessInterest And Not ExcessInterest = 0 Then
                                    mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                                    If Not mInterestPayableAcno = 0 And Not mInterestPayableAcno = mOdInterestAcNo Then
                                        mvarTrnType = EnumClass.TransactionTypeEnum.ttNarration
                                    Else
                                        mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                                    End If
                                    mvarAcNo = mAcNo
                                    mvarDepositNumber = mDepositNumber
                                    mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                    mvarParticulars = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0287")
                                    mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                End If
                            End If
                        End If
                    End If
                End If

                ' Legs from here on are posted with the auto flag cleared.
                mvarAuto = 0
                'If FD Installment Scheme, Credit amount of matured FD till maturity date to A/c and  Update Installment Related Fields
                If mAccountType = EnumClass.VoucherTypesEnum.AccountInstallment Or mAccountType = EnumClass.VoucherTypesEnum.AccountFDRD Then
                    ' Installment and FD-RD vouchers take a separate path: installment counters
                    ' and maturity are updated on the master, and the method exits through
                    ' SaveTransExit without the interest, tax or ledger legs.
                    mFDPaidInstallment = .PaidInstallment
                    mFDDepositAmount = .DepositAmount
                    ' Due value is due installments times installment amount, e.g. 10 x 1000 =
                    ' 10000.
                    mFDDueInstallment = (.DueInstallament * .InstallmentAmount)
                    If mAccountType = EnumClass.VoucherTypesEnum.AccountInstallment Then
                        ' For installment vouchers the deposit amount grows by the amount just
                        ' posted.
                        .DepositAmount = .DepositAmount + mvarAmount
                    End If

                    If .InstallmentAmount <> 0 Then
                        ' Paid installments rise by the whole number of installments covered, e.g.
                        ' 2500 paid on a 1000 installment adds 2; a zero installment amount leaves
                        ' the count unchanged.
                        .PaidInstallment = CShort(.PaidInstallment + Int(mvarAmount / .InstallmentAmount))
                    End If
                    If mAccountType = EnumClass.VoucherTypesEnum.AccountInstallment Then
                        ' Payments on or after maturity add to the maturity amount only the part
                        ' beyond the due value: all of it when the deposit was already above due,
                        ' or the overshoot, e.g. 9000 + 2000 against 10000 adds 1000.
                        If CDate(mvarTrnDate) >= CDate(.MaturityDate) Then

                            If (mFDDepositAmount > mFDDueInstallment) Then
                                .MaturityAmount = .MaturityAmount + mvarAmount

                            ElseIf (mFDDepositAmount + mvarAmount) > mFDDueInstallment Then
                                .MaturityAmount = .MaturityAmount + ((mFDDepositAmount + mvarAmount) - mFDDueInstallment)

                            End If
                        End If
                    End If

                    ' Paid date is the transaction date, and the late installment charges are
                    ' added to the penal amount.
                    .InstallmentPaidDate = mvarTrnDate

                    .PenalAmount = .PenalAmount + .LateInstallmentCharges

                    ' The method's result is the master update result, and the jump skips every
                    ' remaining leg.
                    SaveDepositTransactionForOverdue = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    GoTo SaveTransExit

                Else
                    ' Token is cleared so tax and interest legs below are not posted with the cash
                    ' token.
                    mvarTokenID = ""

                    ' Tax leg: the interest account is debited as an AccountTax voucher, then a
                    ' narration row is written on the deposit.
                    If mvarTaxAmount <> 0 Then
                        mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                        mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0288"), CStr(mAcNo), CStr(mDepositNumber))
                        ' Tax is capped at the unpaid interest net of cumulative tax when that
                        ' figure is nonzero, e.g. interest 500, paid 300, tax so far 50 leaves
                        ' 150, so a tax of 200 posts 150.
                        If (mvarTaxAmount > (.InterestAmount - (.InterestPaid + .CummulativeTax))) And ((.InterestAmount - (.InterestPaid + .CummulativeTax)) <> 0) Then
                            mvarAmount = (.InterestAmount - (.InterestPaid + .CummulativeTax))
                        ' For a premature deposit whose premature interest exceeds accrued
                        ' interest, tax above a nonzero principal debit is reduced by that debit,
                        ' e.g. tax 120, debit 100 posts 20.
                        ElseIf .IsPreMature Then
                            If .PreMatureInterest > .InterestAmount And mvarTaxAmount > mvarAmountDebitToAccount And mvarAmountDebitToAccount <> 0 Then
                                mvarAmount = mvarTaxAmount - mvarAmountDebitToAccount
                            Else
                                mvarAmount = mvarTaxAmount
                            End If
                        Else
                            mvarAmount = mvarTaxAmount
                        End If
                        mvarAuto = 0
                        mvarVoucherType = EnumClass.VoucherTypesEnum.AccountTax
                        mvarAcNo = mCrInterestAcno
                        mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        ' The narration row repeats the same amount on the deposit account and
                        ' number.
                        mvarAcNo = mAcNo
                        mvarDepositNumber = mDepositNumber
                        mvarTrnType = EnumClass.TransactionTypeEnum.ttNarration
                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        mvarVoucherType = mAccountType
                        ' Voucher type and particulars go back to the original values for the
                        ' following legs.
                        mvarParticulars = mCashParticulars
                    End If

                    ' Read before the master fields are changed, so it reflects the state before
                    ' this transaction.
                    mIsDue = .IsOverdue

                    'Credit Interest Paid to Deposit A/c from Interest A/c TDSPayableInd
                    If Not mvarInterestCreditToAccount = 0 Then
                        ' Interest credited to the deposit is written as a narration row, not a
                        ' transfer.
                        mvarTrnType = EnumClass.TransactionTypeEnum.ttNarration
                        mvarCrDr = EnumClass.TransactionNatureEnum.TransferCredit
                        mvarAmount = mvarInterestCreditToAccount
                        mvarAuto = 0
                        mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        mvarVoucherType = mAccountType    'Reset original value
                    End If

                    'Debit Interest to PL A/C 

                    'If Interest Paid is not enuf then first take from overdue debit, intererst payable debit and then from credit Interest   

                    'If Premature then take from calculated premature interst else from accrued interest

                    If Not mvarInterestDebitToAccount = 0 And Not mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then
                        ' Interest paid to the deposit net of the part already credited to PL,
                        ' e.g. 300 debit with 100 to PL posts 200.
                        mvarParticulars = "Interest Amount For A/c " & mAcNo & "\" & mDepositNumber
                        mvarAmount = mvarInterestDebitToAccount - mvarInterestCreditToPL       'Interst Paid - Deposit IntPayable
                        If mInterestPayableAcno = 0 Or mInterestPayableAcno = mOdInterestAcNo Then
                            mvarAcNo = mCrInterestAcno
                        Else
                            mvarAcNo = mCrInterestAcno
                        End If

                        'Checks if Accrued Interest is equal to Interest Paid
                        If .InterestAmount > .InterestPaid And myAccount.DepositMaster.PreMatureInterest < .InterestPaid And .IsPreMature Then
                            ' For a premature deposit that accrued more than it has paid but whose
                            ' premature interest is below what was paid, the leg is an
                            ' interest-payment transfer debit; both bank natures get the same
                            ' type.
                            If _BankNature = EnumClass.BankNatureEnum.Bank Then
                                mvarTrnType = EnumClass.TransactionTypeEnum.ttInterestPayment
                            Else
                                mvarTrnType = EnumClass.TransactionTypeEnum.ttInterestPayment
                            End If
                            mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                        Else
                            ' Otherwise the caller's type and nature are used, with the renewal
                            ' token attached for cash withdrawals.
                            mvarTrnType = mTrnType
                            mvarCrDr = mCrDr
                            If mvarCrDr = EnumClass.TransactionNatureEnum.CashWithdrawal Then
                                mvarTokenID = mRenewToken
                            End If
                        End If

                        ' When the PL part exceeds the interest debit, the full interest debit is
                        ' posted instead and the PL debit leg is skipped, e.g. 100 - 150 is
                        ' negative so 100 is posted.
                        If (mvarAmount < 0) Then

                            'Take Interest Paid not Adjusted by Crediitng Interest on FD from Acno
                            mvarAmount = mvarInterestDebitToAccount

                            If mvarAmount > 0 Then
                                mvarAuto = 0
                                mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                mvarVoucherType = mAccountType    'Reset original value
                                GoTo SkipInterestToPL
                            End If
                        End If

                        If mvarAmount > 0 Then
                            mvarAuto = 0
                            mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                            mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                            mvarVoucherType = mAccountType    'Reset original value
                        End If

                        ' Token is set to the renewal token before the PL leg and stays set until
                        ' the principal debit leg.
                        mvarTokenID = mRenewToken

                        'Debit Interest Debit Disc to Interest PL A/c Debit
                        If Not mvarInterestCreditToPL = 0 Then
                            ' The PL leg keeps a narration type if the previous leg used one,
                            ' otherwise it posts as a transfer.
                            mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                            If mvarTrnType <> EnumClass.TransactionTypeEnum.ttNarration Then
                                mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                            End If
                            mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0289"), CStr(mAcNo), CStr(mDepositNumber))
                            mvarAmount = mvarInterestCreditToPL
                            If mvarAmount > 0 Then
                                mvarAuto = 0
                                mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                mvarVoucherType = mAccountType    'Reset original value
                            End If
                            ' Particulars are blanked so the next leg does not reuse the PL text.
                            mvarParticulars = ""
                        End If
                    ElseIf Not mvarInterestCreditToPL = 0 And mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then

                        ' For closings only the PL debit leg runs here, because the
                        ' interest-to-account figures were zeroed earlier.
                        If mInterestPayableAcno = 0 Or mInterestPayableAcno = mOdInterestAcNo Then
                            mvarAcNo = mCrInterestAcno
                        Else
                            mvarAcNo = mCrInterestAcno
                        End If

                        mvarTokenID = mRenewToken

                        'Debit Interest Debit Disc to Interest PL A/c Debit
                        If Not mvarInterestCreditToPL = 0 Then
                            mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                            mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                            mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0289"), CStr(mAcNo), CStr(mDepositNumber))
                            mvarAmount = mvarInterestCreditToPL
                            If mvarAmount > 0 Then
                                mvarAuto = 0
                                mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                mvarVoucherType = mAccountType    'Reset original value

                            End If
                            mvarParticulars = ""
                        End If
                    End If
' Reached directly when the interest leg took the whole debit, so the PL leg above is skipped.
SkipInterestToPL:

                    'Debit Interest to Account
                    If Not mvarAmountDebitToAccount = 0 Then
                        ' Principal debited to the account, taken from the calculation, is posted
                        ' as a journal transfer when positive.
                        mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                        mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                        mvarAmount = mvarAmountDebitToAccount
                        If mvarAmount > 0 Then
                            mvarAuto = 0
                            mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                            mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                            mvarVoucherType = mAccountType    'Reset original value
                        End If
                    End If

                    ' Restores the caller's nature, type, token and voucher type before the master
                    ' fields are updated.
                    mvarCrDr = mCrDr
                    mvarTrnType = mTrnType
                    mvarTokenID = mActionTokenID
                    mvarVoucherType = mAccountType

                    'Update ActionFields
                    If mAccountType = EnumClass.VoucherTypesEnum.AccountInterestPayment Then
                        ' Interest payments add the action amount to InterestPaid and stamp the
                        ' paid date.
                        .InterestPaidDate = mvarTrnDate
                        .InterestPaid = .InterestPaid + mActionAmount
                    ElseIf mAccountType = EnumClass.VoucherTypesEnum.AccountPartPayment Or mAccountType = EnumClass.VoucherTypesEnum.AdjWithdrawal Or mAccountType = EnumClass.VoucherTypesEnum.AccountLoanAdjustment Then
                        'Making a Basket Option To Deduct Remain Amount From Principal Rcell.

                        If Not mInterestPayable Then
                            ' For part payments, adjustment withdrawals and loan adjustments
                            ' without interest, the master's part-withdrawal components are added
                            ' to its running totals; adjustment withdrawals first recompute those
                            ' components from the action amount.
                            If VoucherType = EnumClass.VoucherTypesEnum.AdjWithdrawal Then
                                Accounts.DepositMaster.CalculatePartWithInterest(mActionAmount, Accounts.CurrencyCode)
                            End If
                            .PartWithrawalMaturity = .PartWithrawalMaturity + .mPartWithdrawalMaturity
                            .PartWithdrawalDue = .PartWithdrawalDue + .mPartWithdrawalDue
                            .PartWithdrawalPaid = .PartWithdrawalPaid + .mPartWithdrawalPaid
                            .PartWithdrawalTax = .PartWithdrawalTax + .mPartWithdrawalTax
                        Else
                            ' With interest, the running part-withdrawal totals are subtracted
                            ' from maturity, interest, interest paid and cumulative tax.
                            .MaturityAmount = .MaturityAmount - .PartWithrawalMaturity
                            .InterestAmount = .InterestAmount - .PartWithdrawalDue
                            .InterestPaid = .InterestPaid - .PartWithdrawalPaid
                            .CummulativeTax = .CummulativeTax - .PartWithdrawalTax
                        End If
                        ' Every such voucher increments the withdrawal count and adds the action
                        ' amount to PartWithdrawal.
                        mvarAmount = mActionAmount
                        .PartWithdrawalTotal = .PartWithdrawalTotal + 1
                        .PartWithdrawal = .PartWithdrawal + mvarAmount

                        .PartWithdrawalDate = mvarTrnDate
                    End If

                    ' And binds tighter than Or, so this runs for any voucher other than the three
                    ' part-payment types, and also for those types when the type does not withdraw
                    ' with interest.
                    If Not (mAccountType = EnumClass.VoucherTypesEnum.AdjWithdrawal) And _
                    Not (mAccountType = EnumClass.VoucherTypesEnum.AccountPartPayment) And _
                    Not (mAccountType = EnumClass.VoucherTypesEnum.AccountLoanAdjustment) Or _
                    Not mInterestPayable Then
                        ' On a matured deposit InterestPaid is set to all interest net of tax, and
                        ' excess interest is added to fiscal and excess totals.
                        If .IsMatured Then
                            .InterestPaid = .InterestAmount - .CummulativeTax
                            .FiscalAmount = .FiscalAmount + ExcessInterest
                            .ExcessInterest = .ExcessInterest + ExcessInterest
                        Else
                            ' Before maturity, credited and debited interest accumulate on the
                            ' master; fiscal amount takes the credited interest, or the excess
                            ' interest when nothing was credited and the master holds excess.
                            .InterestAmount = .InterestAmount + mvarInterestCreditToAccount
                            .InterestPaid = .InterestPaid + mvarInterestDebitToAccount
                            .ExcessInterest = .ExcessInterest + ExcessInterest
                            .FiscalAmount = .FiscalAmount + mvarInterestCreditToAccount
                            If mvarInterestCreditToAccount = 0 And Not .ExcessInterest = 0 Then
                                .FiscalAmount = .FiscalAmount + ExcessInterest
                            End If
                        End If
                        ' Tax posted here is added to both cumulative and yearly tax.
                        .CummulativeTax = .CummulativeTax + TaxAmount
                        .YearlyTax = .YearlyTax + TaxAmount

                    End If

                    ' Token cleared before the excess-interest legs; each cash leg below sets it
                    ' again.
                    mvarTokenID = ""

                    'Transfer Excess Interest to PL if Any

                    If ExcessInterest > 0 Then

                        ' Excess interest is debited from the account type's InterestPaidAccount
                        ' (DBNull taken as zero), loaded fresh using the type obtained through
                        ' Me(mAcNo); nothing posts if the type record is not found.
                        AccountType = New bAccountType
                        With AccountType
                            If .GetRecord(CShort(Me(mAcNo)), myAccount.CurrencyCode) Then
                                mvarAcNo = CDbl(IIf(IsDBNull(.InterestPaidAccount), 0, .InterestPaidAccount))
                                mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0290"), CStr(mAcNo), CStr(mDepositNumber))
                                mvarTrnType = EnumClass.TransactionTypeEnum.CASH
                                mvarAmount = ExcessInterest
                                mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                                mvarTrnType = EnumClass.TransactionTypeEnum.Transfer

                                ' GL rows carry no deposit number, so it is parked in
                                ' mRegisterNumber around each insert and put back afterwards.
                                If mvarDepositNumber <> 0 Then
                                    mRegisterNumber = mvarDepositNumber
                                    mvarDepositNumber = 0
                                End If

                                mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                If mRegisterNumber <> 0 Then mvarDepositNumber = mRegisterNumber
                                mRegisterNumber = 0
                                ' Closings then credit the excess to the interest account and pay
                                ' it out according to the payout mode.
                                If mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then

                                    If mOK Then
                                        mvarAcNo = mCrInterestAcno
                                        mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0290"), CStr(mAcNo), CStr(mDepositNumber))
                                        mvarTrnType = EnumClass.TransactionTypeEnum.CASH
                                        mvarAmount = ExcessInterest
                                        mvarCrDr = EnumClass.TransactionNatureEnum.TransferCredit
                                        mvarTrnType = EnumClass.TransactionTypeEnum.Transfer

                                        If mvarDepositNumber <> 0 Then
                                            mRegisterNumber = mvarDepositNumber
                                            mvarDepositNumber = 0
                                        End If
                                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                        If mRegisterNumber <> 0 Then mvarDepositNumber = mRegisterNumber
                                        mRegisterNumber = 0
                                    End If

                                    ' Payout amount: RemainAmt when it is below the excess, else
                                    ' excess minus a smaller nonzero tax, zero when tax equals the
                                    ' excess, otherwise the full excess, e.g. excess 100 and tax
                                    ' 20 with RemainAmt 200 pays 80.
                                    mvarAcNo = mCrInterestAcno
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0291"), CStr(mAcNo), CStr(mDepositNumber))
                                    mvarTrnType = EnumClass.TransactionTypeEnum.CASH
                                    If RemainAmt < ExcessInterest Then
                                        mvarAmount = RemainAmt
                                    ElseIf Not mvarTaxAmount = 0 And mvarTaxAmount < ExcessInterest Then
                                        mvarAmount = ExcessInterest - mvarTaxAmount
                                    ElseIf Not mvarTaxAmount = 0 And mvarTaxAmount = ExcessInterest Then
                                        mvarAmount = 0
                                    Else
                                        mvarAmount = ExcessInterest
                                    End If

                                    ' Cash payout is a cash withdrawal with the renewal token; the
                                    ' other modes debit by transfer.
                                    If RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.CASH Then
                                        mvarCrDr = EnumClass.TransactionNatureEnum.CashWithdrawal
                                        mvarTrnType = EnumClass.TransactionTypeEnum.CASH
                                        mvarTokenID = mRenewToken
                                    ElseIf RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.ACCOUNT Then
                                        mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                                        mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                                    ElseIf RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.CURRENTACCOUNT Then
                                        mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                                        mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                                    Else
                                        mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                                        mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                                    End If

                                    If mvarDepositNumber <> 0 Then
                                        mRegisterNumber = mvarDepositNumber
                                        mvarDepositNumber = 0
                                    End If

                                    ' A zero payout writes no row.
                                    If mvarAmount <> 0 Then
                                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                    End If
                                    If mRegisterNumber <> 0 Then mvarDepositNumber = mRegisterNumber
                                    mRegisterNumber = 0
                                    mvarTokenID = ""
                                ElseIf Not mInterestPayableAcno = 0 And Not mInterestPayableAcno = mOdInterestAcNo Then
                                    ' Non-closing vouchers with a separate payable account pay the
                                    ' excess out in cash from the interest account. Here RemainAmt
                                    ' counts only when it is nonzero.
                                    mvarAcNo = mCrInterestAcno
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0291"), CStr(mAcNo), CStr(mDepositNumber))
                                    mvarTrnType = EnumClass.TransactionTypeEnum.CASH

                                    If RemainAmt < ExcessInterest And Not RemainAmt = 0 Then
                                        mvarAmount = RemainAmt
                                    ElseIf Not mvarTaxAmount = 0 And mvarTaxAmount < ExcessInterest Then
                                        mvarAmount = ExcessInterest - mvarTaxAmount
                                    ElseIf Not mvarTaxAmount = 0 And mvarTaxAmount = ExcessInterest Then
                                        mvarAmount = 0
                                    Else
                                        mvarAmount = ExcessInterest
                                    End If

                                    mvarCrDr = EnumClass.TransactionNatureEnum.CashWithdrawal
                                    mvarTrnType = EnumClass.TransactionTypeEnum.CASH
                                    mvarTokenID = mRenewToken
                                    If mvarAmount <> 0 Then
                                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                    End If
                                    mvarTokenID = ""
                                Else
                                    ' Without a separate payable account no payout row is written
                                    ' here, and the following credit step proceeds.
                                    mOK = True
                                End If

                                ' For closings, the amount is credited to the payout target:
                                ' RemainAmtAcNo in ACCOUNT mode, or the current account in
                                ' CURRENTACCOUNT mode.
                                If mOK Then
                                    If mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then
                                        If RemainAmt < ExcessInterest Then
                                            mvarAmount = RemainAmt
                                        ElseIf Not mvarTaxAmount = 0 And mvarTaxAmount < ExcessInterest Then
                                            mvarAmount = ExcessInterest - mvarTaxAmount
                                        ElseIf Not mvarTaxAmount = 0 And mvarTaxAmount = ExcessInterest Then
                                            mvarAmount = 0
                                        Else
                                            mvarAmount = ExcessInterest
                                        End If
                                        If RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.ACCOUNT Then
                                            mvarCrDr = EnumClass.TransactionNatureEnum.TransferCredit
                                            mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                                            mvarAcNo = RemainAmtAcNo
                                            If gBaseType(mvarAcNo) = EnumClass.GLTypesEnum.ggLiability Then
                                                mvarVoucherType = EnumClass.VoucherTypesEnum.AccountTransferToDemandLoan
                                            Else
                                                mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                            End If
                                            mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0292"), CStr(mAcNo))
                                            If mvarAmount <> 0 Then
                                                mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                                mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                            End If
                                        ElseIf RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.CURRENTACCOUNT Then
                                            ' The current-account credit uses RemainAmt if it is
                                            ' still unused; a zero amount skips both RemitDetails
                                            ' and the insert.
                                            mOrgAcNo = AcNo
                                            mvarCrDr = EnumClass.TransactionNatureEnum.TransferCredit
                                            mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                                            mvarAcNo = mRemitAcno
                                            mvarVoucherType = EnumClass.VoucherTypesEnum.AccountCurrentDeposit

                                            If mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then mvarAmount = mRemainAmt : mRemainAmt = 0
                                            mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0292"), CStr(mAcNo))

                                            If mvarAmount <> 0 Then
                                                With RemitDetails
                                                    .Acno = mvarAcNo
                                                    .AuthoriseSign1 = OperatorID
                                                    .AuthoriseSign2 = OperatorID
                                                    .BCRemarks = mAcNo & "/" & mDepositNumber & " Payment of Excess Int."
                                                    .Favouring = mName
                                                    .RemmiterName = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0280")
                                                End With
                                                mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                            End If
                                            mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                                            AcNo = mOrgAcNo
                                        End If
                                    ElseIf RemainAmt < ExcessInterest And Not RemainAmt = 0 Then
                                        ' Non-closing vouchers only compute the payout amount
                                        ' here; no row is written in this branch.
                                        mvarAmount = RemainAmt
                                    ElseIf Not mvarTaxAmount = 0 And mvarTaxAmount < ExcessInterest Then
                                        mvarAmount = ExcessInterest - mvarTaxAmount
                                    ElseIf Not mvarTaxAmount = 0 And mvarTaxAmount = ExcessInterest Then
                                        mvarAmount = 0
                                    Else
                                        mvarAmount = ExcessInterest
                                    End If
                                End If
                            End If

                            ' Closings record the excess as a narration credit on the deposit
                            ' itself.
                            If mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then

                                mvarAcNo = mAcNo
                                mvarDepositNumber = mDepositNumber

                                mvarParticulars = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0294")

                                mvarAmount = ExcessInterest
                                mvarCrDr = EnumClass.TransactionNatureEnum.TransferCredit
                                If Not mInterestPayableAcno = 0 And Not mInterestPayableAcno = mOdInterestAcNo Then
                                    mvarTrnType = EnumClass.TransactionTypeEnum.ttNarration
                                Else
                                    mvarTrnType = EnumClass.TransactionTypeEnum.ttNarration
                                End If
                                mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                            Else
                                ' Other vouchers credit the excess to the interest account, then
                                ' repeat it as a narration row on the deposit.
                                mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0294"), CStr(mAcNo), CStr(mDepositNumber))
                                mvarAmount = ExcessInterest
                                mvarCrDr = EnumClass.TransactionNatureEnum.TransferCredit

                                If Not mInterestPayableAcno = 0 And Not mInterestPayableAcno = mOdInterestAcNo Then
                                    mvarAcNo = mCrInterestAcno
                                    mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                                Else
                                    mvarAcNo = mCrInterestAcno
                                    mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                                End If
                                mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                                mvarAcNo = mAcNo
                                mvarTrnType = EnumClass.TransactionTypeEnum.ttNarration
                                mvarDepositNumber = mDepositNumber
                                mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                            End If

                            ' The paid-out excess is then recorded as a narration debit on the
                            ' deposit, using the same amount rule as the payout.
                            If RemainAmtPayMode <> EnumClass.RemainAmtPayModeEnum.CASH Then
                                If mOK Then

                                    mvarAcNo = mAcNo
                                    mvarDepositNumber = mDepositNumber
                                    mvarParticulars = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0295")
                                    If RemainAmt < ExcessInterest And Not RemainAmt = 0 Then
                                        mvarAmount = RemainAmt
                                    ElseIf Not mvarTaxAmount = 0 And mvarTaxAmount < ExcessInterest Then
                                        mvarAmount = ExcessInterest - mvarTaxAmount
                                    ElseIf Not mvarTaxAmount = 0 And mvarTaxAmount = ExcessInterest Then
                                        mvarAmount = 0
                                    Else
                                        mvarAmount = ExcessInterest
                                    End If
                                    mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                                    mvarTrnType = EnumClass.TransactionTypeEnum.ttNarration
                                    If mvarAmount <> 0 Then
                                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                    End If
                                End If
                            ElseIf mOK Then
                                ' In cash mode, closings and types with a separate payable account
                                ' add a narration debit on the deposit.
                                mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0295"), CStr(mAcNo), CStr(mDepositNumber))

                                If RemainAmt < ExcessInterest And Not RemainAmt = 0 Then
                                    mvarAmount = RemainAmt
                                ElseIf Not mvarTaxAmount = 0 And mvarTaxAmount < ExcessInterest Then
                                    mvarAmount = ExcessInterest - mvarTaxAmount
                                ElseIf Not mvarTaxAmount = 0 And mvarTaxAmount = ExcessInterest Then
                                    mvarAmount = 0
                                Else
                                    mvarAmount = ExcessInterest
                                End If

                                If mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then

                                    mvarAcNo = mAcNo
                                    mvarDepositNumber = mDepositNumber
                                    mvarTrnType = EnumClass.TransactionTypeEnum.ttNarration
                                    mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                                    If mvarAmount <> 0 Then
                                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                    End If

                                ElseIf Not mInterestPayableAcno = 0 And Not mInterestPayableAcno = mOdInterestAcNo Then

                                    mvarAcNo = mAcNo
                                    mvarDepositNumber = mDepositNumber
                                    mvarTrnType = EnumClass.TransactionTypeEnum.ttNarration
                                    mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                                    If mvarAmount <> 0 Then
                                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                    End If
                                Else
                                    ' Other cash-mode vouchers post a cash withdrawal from the
                                    ' interest account, followed by a narration debit on the
                                    ' deposit for the same amount.
                                    mvarAcNo = mCrInterestAcno
                                    mvarCrDr = EnumClass.TransactionNatureEnum.CashWithdrawal
                                    mvarTrnType = EnumClass.TransactionTypeEnum.CASH
                                    If mvarAmount <> 0 Then
                                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                    End If
                                    mvarAcNo = mAcNo
                                    mvarTrnType = EnumClass.TransactionTypeEnum.ttNarration
                                    mvarDepositNumber = mDepositNumber
                                    mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                                    If mvarAmount <> 0 Then
                                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                    End If
                                End If
                            End If
                            ' Account is reset to the deposit after the excess-interest legs.
                            mvarAcNo = mAcNo
                        End With
                    End If

                    'Legder Setup

                    If mRenewAmtOverMaturity > 0 Then
                        ' The renewal amount above maturity is passed on net of the part already
                        ' taken from interest payable.
                        Me.RenewAmtOverMat = mRenewAmtOverMaturity - mRenewAmtFromIntPayable
                    End If

                    ' Main nature is restored; the renewal token is kept for cash withdrawals and
                    ' cleared for all other natures.
                    mvarCrDr = mCrDr
                    If mvarCrDr = EnumClass.TransactionNatureEnum.CashWithdrawal Then
                        mvarTokenID = mRenewToken
                    Else
                        mvarTokenID = ""
                    End If

                    ' For debit natures, adjustment withdrawals close the deposit when withdrawals
                    ' equal the deposit within 0.001; closings and premature payments close it
                    ' outright; ClosingAmount is mAmount.
                    If mvarCrDr > EnumClass.TransactionNatureEnum.TransferCredit Then
                        If mAccountType = EnumClass.VoucherTypesEnum.AdjWithdrawal Then
                            If Math.Abs(.DepositAmount - .PartWithdrawal) <= 0.001 Then
                                .Status = EnumClass.AccountStatusEnum.AccountClosed
                                .ClosingAmount = mAmount
                                .ClosingDate = mvarTrnDate
                            End If
                        ElseIf mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then

                            .Status = EnumClass.AccountStatusEnum.AccountClosed
                            .ClosingAmount = mAmount
                            .ClosingDate = mvarTrnDate
                        ElseIf mAccountType = EnumClass.VoucherTypesEnum.AccountPremature Then
                            .Status = EnumClass.AccountStatusEnum.AccountClosed
                            .ClosingAmount = mAmount
                            .ClosingDate = mvarTrnDate
                        ElseIf Math.Abs((.DepositAmount - .PartWithdrawal) - mvarAmountDebitCredit) <= 0.001 Or Math.Abs((.DepositAmount - .PartWithdrawal) - (mvarAmountDebitCredit - (mvarInterestDebitToAccount - mInterestAccrued))) <= 0.001 Then
                            If mAccountType <> EnumClass.VoucherTypesEnum.AccountLoanAdjustment OrElse _BankNature <> EnumClass.BankNatureEnum.NBFC Then
                                .Status = EnumClass.AccountStatusEnum.AccountClosed
                                .ClosingAmount = mAmount
                                .ClosingDate = mvarTrnDate
                            End If
                        End If
                    End If

                    ' Writes the master changes; its result is not used to decide the return
                    ' value.
                    mOK = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

                End If
            End With

            'Legder Setup
            mvarTokenID = "" : mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher   'Reset original value
            ' Ledger legs below carry account/deposit number as particulars and journal voucher
            ' type.
            mvarParticulars = mvarAcNo & "/" & mvarDepositNumber

            ' An overdue deposit gets no interest-payable credit or debit legs.
            If mIsDue Then

            Else
                ' Interest credited to payable is posted to the interest account with that
                ' account's ledger loaded by GetRecord; if the lookup fails no row is written.
                If (Not mvarInterestCreditToPayable = 0 Or Not mvarExcessInterestCreditToPayable = 0) AndAlso mCrInterestAcno <> 0 Then
                    If myAccount.GetRecord(mCrInterestAcno, Nothing, 0, 0, True, True) Then
                        mvarAcNo = mCrInterestAcno
                        mvarDepositNumber = 0
                        ' Account type and ledger for the row come from the loaded GL account, not
                        ' from the deposit.
                        mvarAcType = CShort(Me(mvarAcNo))
                        mvarCrDr = EnumClass.TransactionNatureEnum.TransferCredit
                        mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                        mvarLedgerNumber = myAccount.Ledger

                        ' CBool on the amount is True for any nonzero value.
                        If CBool(mvarInterestCreditToPayable) Then
                            mvarAmount = mvarInterestCreditToPayable
                            mvarAuto = 0
                            mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End If

                        If mvarExcessInterestCreditToPayable <> 0 Then
                            mvarAmount = mvarExcessInterestCreditToPayable
                            mvarAuto = 0
                            mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End If
                    End If
                End If

                ' Payable debits are skipped for closings and when no interest-payable account is
                ' configured.
                If (Not mvarInterestDebitToPayable = 0 Or Not mvarExcessInterestDebitToPayable = 0) And Not mInterestPayableAcno = 0 And Not mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then
                    If myAccount.GetRecord(mCrInterestAcno, Nothing, 0, 0, True, True) Then
                        mvarAcNo = mCrInterestAcno
                        mvarDepositNumber = 0
                        mvarAcType = CShort(Me(mvarAcNo))
                        ' The caller's original token is used for these legs.
                        mvarTokenID = mActionTokenID
                        mvarLedgerNumber = myAccount.Ledger

                        ' And binds tighter than Or here: the first branch runs when the
                        ' debit/credit amount fits in the remaining principal and mNature is not
                        ' 1, or when mNature is 2.
                        If mvarAmountDebitCredit <= (mDepositAmount - mPartWithDrawal) And Not (mNature = 1) Or mNature = 2 Then
                            ' Payable debit net of the PL part; a negative result means the whole
                            ' payable debit is posted and the PL leg is skipped.
                            mvarAmount = mvarInterestDebitToPayable - mvarInterestCreditToPL
                            If mvarAmount < 0 Then
                                mvarAmount = mvarInterestDebitToPayable
                                If mInterestPayableAcno = 0 Or Not mInterestPayableAcno = mOdInterestAcNo Then
                                    ' Premature deposits are posted as transfer debits; other
                                    ' deposits use the caller's nature and type.
                                    If myAccount.DepositMaster.InterestAmount > myAccount.DepositMaster.InterestPaid And myAccount.DepositMaster.PreMatureInterest < myAccount.DepositMaster.InterestPaid And myAccount.DepositMaster.IsPreMature Then
                                        mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                                        mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                                    ElseIf myAccount.DepositMaster.IsPreMature And myAccount.DepositMaster.PreMatureInterest < myAccount.DepositMaster.InterestAmount Then
                                        mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                                        mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                                    Else
                                        mvarCrDr = mCrDr
                                        mvarTrnType = mTrnType
                                    End If
                                End If
                                If mvarAmount > 0 Then
                                    mvarAuto = 0
                                    mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                    ' After posting the full payable debit, control jumps to the
                                    ' excess-interest leg, skipping the generic payable debit and
                                    ' PL leg below.
                                    GoTo 10
                                End If
                            End If
                        ElseIf mInterestAccrued > 0 And mNature = 1 Then
                            ' Accrued interest up to the payable debit is paid as a cash
                            ' withdrawal, and the rest follows with the caller's nature, e.g.
                            ' accrued 30 against 100 pays 30 in cash, then 70.
                            mvarCrDr = EnumClass.TransactionNatureEnum.CashWithdrawal
                            mvarTrnType = EnumClass.TransactionTypeEnum.CASH
                            If mInterestAccrued <= mvarInterestDebitToPayable Then
                                mvarAmount = mInterestAccrued
                                If mvarAmount > 0 Then
                                    mvarAuto = 0
                                    mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                End If
                                ' Token is cleared so the remaining part is not tied to the cash
                                ' token.
                                mvarAmount = mvarInterestDebitToPayable - mInterestAccrued
                                mvarTokenID = ""
                            Else
                                mvarAmount = mvarInterestDebitToPayable
                                If mvarAmount > 0 Then
                                    mvarAuto = 0
                                    mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                End If
                            End If
                        Else
                            mvarAmount = mvarInterestDebitToPayable
                        End If

                        ' The remaining payable debit is posted with the caller's nature and type;
                        ' cash withdrawals carry the renewal token.
                        mvarCrDr = mCrDr

                        If mvarCrDr = EnumClass.TransactionNatureEnum.CashWithdrawal Then
                            mvarTokenID = mRenewToken
                        Else
                            mvarTokenID = ""
                        End If
                        mvarTrnType = mTrnType

                        If mvarAmount > 0 Then
                            mvarAuto = 0
                            mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End If

                        mvarTokenID = ""

                        ' The PL part of the payable is debited from the interest account by
                        ' transfer.
                        If Not mvarInterestCreditToPL = 0 Then
                            mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                            mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                            mvarAmount = mvarInterestCreditToPL
                            If mvarAmount > 0 Then
                                mvarAuto = 0
                                mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                            End If
                        End If
10:
                        ' The excess-interest payable debit follows the payout mode: a cash
                        ' withdrawal with the renewal token, or a transfer debit.
                        If Not mvarExcessInterestDebitToPayable = 0 Then
                            If RemainAmtPayMode = EnumClass.RemainAmtPayModeEnum.CASH Then
                                mvarCrDr = EnumClass.TransactionNatureEnum.CashWithdrawal
                                mvarTrnType = EnumClass.TransactionTypeEnum.CASH
                                mvarTokenID = mRenewToken
                            Else
                                mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                                mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                            End If
                            mvarAmount = mvarExcessInterestDebitToPayable
                            If mvarAmount > 0 Then
                                mvarAuto = 0
                                mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                            End If

                            mvarTokenID = ""
                        End If
                    End If
                End If
            End If

            ' Account is reset to the deposit before the provision legs.
            mvarAcNo = mAcNo

            ' Provision legs run only when an interest-payable account is configured and a
            ' provision figure is nonzero.
            If Not mInterestPayableAcno = 0 And (Not mvarInterestProvisionCreditToPayable = 0 Or Not mvarInterestProvisionDebitToPayable = 0) Then
                ' On an NBFC with only a provision credit, the interest-payable account is
                ' credited and a narration row is written on the deposit.
                If getBankNature = EnumClass.BankNatureEnum.NBFC And Not mvarInterestProvisionCreditToPayable = 0 And mvarInterestProvisionDebitToPayable = 0 Then
                    If myAccount.GetRecord(mInterestPayableAcno, Nothing, 0, 0, True, True) Then
                        mvarAcNo = mInterestPayableAcno
                        mvarDepositNumber = 0
                        mvarAcType = CShort(Me(mInterestPayableAcno))
                        mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                        mvarLedgerNumber = myAccount.Ledger

                        If Not mvarInterestProvisionCreditToPayable = 0 Then
                            mvarCrDr = EnumClass.TransactionNatureEnum.TransferCredit
                            mvarAmount = mvarInterestProvisionCreditToPayable
                            mvarAuto = 0
                            mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                            mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                            mvarAcNo = mAcNo : mvarDepositNumber = mDepositNumber
                            mvarAcType = CShort(Me(mAcNo))
                            mvarTrnType = EnumClass.TransactionTypeEnum.ttNarration
                            mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End If
                    End If

                Else
                    ' Otherwise both provision credit and debit go to the interest account.
                    If myAccount.GetRecord(mCrInterestAcno, Nothing, 0, 0, True, True) Then
                        mvarAcNo = mCrInterestAcno
                        mvarDepositNumber = 0
                        mvarAcType = CShort(Me(mvarAcNo))
                        mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                        mvarLedgerNumber = myAccount.Ledger

                        If Not mvarInterestProvisionCreditToPayable = 0 Then
                            mvarCrDr = EnumClass.TransactionNatureEnum.TransferCredit
                            mvarAmount = mvarInterestProvisionCreditToPayable
                            mvarAuto = 0
                            mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                            mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End If
                        If Not mvarInterestProvisionDebitToPayable = 0 Then
                            mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                            mvarAmount = mvarInterestProvisionDebitToPayable
                            mvarAuto = 0
                            mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                            mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End If
                    End If
                End If
            End If

            ' Tax is credited to the TDS-payable GL as a journal transfer when that GL is
            ' configured.
            If Not mvarTaxAmount = 0 AndAlso mBaseAcno <> 0 Then

                If myAccount.GetRecord(mBaseAcno, Nothing, 0, 0, True, True) Then
                    mvarAcNo = mBaseAcno
                    mvarDepositNumber = 0
                    mvarAcType = CShort(Me(mvarAcNo))
                    mvarCrDr = EnumClass.TransactionNatureEnum.TransferCredit
                    mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                    mvarAmount = mvarTaxAmount
                    mvarLedgerNumber = myAccount.Ledger
                    mvarAuto = 0
                    mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher

                    mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                End If
            End If

            ' Interest and provision PL figures are posted on the interest-paid account: credits
            ' as transfer credits, debits as transfer debits, each only when nonzero.
            If Not mFreezeAmtAcNo = 0 And (Not mvarInterestCreditToPL = 0 Or Not mvarInterestDebitToPL = 0 Or Not mvarInterestProvisionCreditToPL = 0 Or Not mvarInterestProvisionDebitToPL = 0) Then
                If myAccount.GetRecord(mFreezeAmtAcNo, Nothing, 0, 0, True, True) Then
                    mvarAcNo = mFreezeAmtAcNo
                    mvarDepositNumber = 0
                    mvarAcType = CShort(Me(mvarAcNo))
                    mvarTrnType = EnumClass.TransactionTypeEnum.Transfer
                    mvarLedgerNumber = myAccount.Ledger
                    mvarVoucherType = EnumClass.VoucherTypesEnum.JournalVoucher
                    If Not mvarInterestCreditToPL = 0 Then
                        mvarCrDr = EnumClass.TransactionNatureEnum.TransferCredit
                        mvarAmount = mvarInterestCreditToPL
                        mvarAuto = 0
                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End If
                    If Not mvarInterestDebitToPL = 0 Then
                        mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                        mvarAmount = mvarInterestDebitToPL
                        mvarAuto = 0
                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End If
                    If Not mvarInterestProvisionCreditToPL = 0 Then
                        mvarCrDr = EnumClass.TransactionNatureEnum.TransferCredit
                        mvarAmount = mvarInterestProvisionCreditToPL
                        mvarAuto = 0
                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End If
                    If Not mvarInterestProvisionDebitToPL = 0 Then
                        mvarCrDr = EnumClass.TransactionNatureEnum.TransferDebit
                        mvarAmount = mvarInterestProvisionDebitToPL
                        mvarAuto = 0
                        mOK = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End If
                End If
            End If

            ' Leaves the shared account field pointing at the deposit before returning.
            mvarAcNo = mAcNo

            ' Reaching here means the posting sequence completed; individual insert results in mOK
            ' do not change the return value.
            SaveDepositTransactionForOverdue = True

SaveTransExit:
            ' The installment path also lands here, so the rsMain restore and property refill run
            ' for both paths.
            Me.rsMain = rsMain
            mRemitDetails = Nothing

            ' Reloads the object's properties from the restored record after the legs overwrote
            ' the shared fields.
            FillProperties()

            ' For a closing the amount goes back to the action amount, and the original voucher
            ' type is put back on the field and property.
            If mAccountType = EnumClass.VoucherTypesEnum.AccountClosing Then mvarAmount = mActionAmount
            mvarVoucherType = mAccountType
            VoucherType = mvarVoucherType

            ' Only the local reference is cleared; Me.rsMain keeps the restored record.
            rsMain = Nothing

        Catch ex As Exception
            ' Any failure is wrapped with the method and module name and rethrown, so callers see
            ' exceptions, not a False result.
            Throw LANVOVEXError(ex, "SaveDepositTransactionForOverdue", g_modName)
        End Try

    End Function


End Class
