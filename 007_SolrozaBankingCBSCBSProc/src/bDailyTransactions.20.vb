Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports iCBSData.DataHelper
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports iCBSData.GenUtils

Partial Public Class bDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' pExInt is handed unchanged to CalculateValuesForTransaction. blnIsCashTrn suppresses the
    ''' pay-mode-2 credit to RemainAmtAcNo in two places only: the closure path where the net amount
    ''' fits in the renewal-from-deposit amount, and the excess-interest payout. mOrgRecNo is used
    ''' only to look up the special-transaction record for Exporter-nature premature withdrawals.
    ''' The result is False on a zero amount or a failed renewal update, the master save result for
    ''' recurring installments, and True otherwise; exceptions are rewrapped.
    ''' </summary>
    Public Function SaveDepositTransaction(Optional ByVal pExInt As Decimal = 0, Optional ByVal blnIsCashTrn As Boolean = False, Optional ByVal mOrgRecNo As Integer = 0) As Boolean

        'ByVal pExInt
        'Description:-
        'In a premature situation with partial withdrawal, if excess interest is not given then it will
        'be paid as premature on the withdrawn amount, as it will have the old working balance,
        'and if excess interest is passed then the part withdrawn amount is taken for premature rate calculation
        Dim mutualFundRemitRate As Decimal
        ' Despite its name this holds the deposit's DepositAmount. Together with mWithdrawal it
        ' bounds the interest-payable debit test near the end.
        Dim mDepositRate As Decimal
        Dim mOpExcessInt As Decimal
        ' Interest payable and interest paid GL accounts of the account type. An interest payable
        ' account of zero, or one equal to mpremcipal, means interest is carried on the deposit
        ' account itself, and that test decides the account and transaction type of many entries
        ' below.
        Dim mutualFundInterestPayableAc, mutualFundInterestPaidAc As Double
        ' TDS payable GL account; the tax credit entry is posted to it only when it is nonzero.
        Dim mutualFundTDSPayableAc As Double
        ' The account type's GL account number. It is the fallback posting account for interest
        ' when no interest payable account is set, and the yardstick for deciding whether the
        ' payable account is separate.
        Dim mpremcipal As Double
        ' Set from IsPreMature for bulk, combined and premature withdrawals. When True, the
        ' premature particulars replace mvarParticulars for the main update and TmpStr is put back
        ' afterwards, and the Nepal bulk case may switch the interest PL account.
        Dim blnIsProvPostedForDeposit As Boolean = False
        ' Starts at 0 and goes into CalculateValuesForTransaction. For transaction natures above 3
        ' it is stored on the master as FERateClosing.
        Dim intProvAmtPostedForDeposit As Int16

        ' Overdue principal and overdue interest GL accounts. Entries go to them only when the
        ' master reports the deposit as overdue.
        Dim dblOverDueGlAc, dblOverDueIntGLAC As Double
        ' True only when the account type's WithdrawalWithInterest flag is 1. It switches part
        ' withdrawals between accumulating part-withdrawal figures and adjusting maturity,
        ' interest and tax directly.
        Dim blnWithdrawalWtInt As Boolean
        Dim mAcType As Short
        Dim mAcName As String
        ' Copy of RemainAmt. For closures paid by pay mode 3 it becomes the remitted amount once
        ' and is then zeroed, so later remittance legs of the same closure carry zero and are
        ' skipped by their nonzero guard.
        Dim mCash As Decimal
        ' Holds the rsMain reference taken on entry; Exit_Sub assigns it back to rsMain after the
        ' GetRecord calls made during posting.
        Dim rst1 As DataTable
        Dim mInstPaid As Short
        ' Deposit amount before a recurring installment, and the scheduled total (installment
        ' amount times due installments). Comparing them decides how much of a late payment raises
        ' MaturityAmount.
        Dim OldMatAmt, OldFnlMatAmt As Decimal
        'Comman Var for Saving
        Dim tmpCrDr As Short
        ' Penal interest account of the account type. It receives the credit leg of premature
        ' penal interest and of the Exporter premature penalty.
        Dim PenalIntAC As Double
        ' The master's renewal split: the part renewed from interest payable, the part from the
        ' deposit balance, and the part over maturity (RenewAmountOverMaturity, declared below).
        Dim RenewAmountFromBal As Decimal
        Dim RenewAmountFromDeposit As Decimal
        ' Penalty for a premature recurring deposit, taken from the master's PenalAmount; zero for
        ' every other case.
        Dim mPenalInttoPay As Decimal
        ' Premature months, days and rate read from the master only to fill the premature
        ' particulars text.
        Dim mtempDepNo As Short
        Dim mPreMatDays As Short
        Dim mPreMatRate As Single
        ' Saved particulars restored after premature and tax postings. It stays empty unless a
        ' premature withdrawal set it, so the tax block can leave mvarParticulars empty.
        Dim TmpStr As String
        ' Master's PartWithdrawal total, subtracted from mDepositRate in the interest-payable
        ' debit test.
        Dim mWithdrawal As Decimal
        ' Deposit account number and deposit number captured before postings move mvarAcNo and
        ' mvarDepositNumber to GL accounts; used for particulars and to return entries to the
        ' deposit.
        Dim TmpAcNo As Double
        Dim TmpDepNo As Short
        ' Starts at 0 and is passed to GenerateDailyDepoPaymentCommVouchers for premature bulk
        ' withdrawals. For non-Nepal banks it is subtracted from the net amount, and it is counted
        ' in the closure tolerance test.
        Dim CashPayAmt As Decimal
        ' Renewal amount over maturity from the master. When positive, the part not covered by
        ' RenewAmountFromBal is published through RenewAmtOverMat.
        Dim RenewAmountOverMaturity As Decimal
        ' Parks mvarDepositNumber while excess-interest entries go to GL accounts with deposit
        ' number 0. It is restored and cleared after each such entry.
        Dim srctype As Short
        ' Result of the most recent posting. Several follow-up legs run only when the preceding
        ' insert succeeded.
        Dim insertStat As Boolean
        ' Copied from the master's IsOverdue flag. True routes principal and interest to the
        ' overdue GL accounts and skips the normal interest postings.
        Dim blnIsOverdue As Boolean
        ' Premature PL account for daily deposits. It replaces the interest paid account for the
        ' Nepal bulk premature interest credit when it is nonzero.
        Dim LNExpAc As Double
        Dim mTDayBal As Decimal
        ' Amount written to ClosingAmount when the deposit is closed. Its formula depends on the
        ' voucher type and on maturity.
        Dim mTotalAmount As Decimal
        'Av = Any Availability of Balance
        Dim mAvailBal As Decimal
        Dim blnMultiWithdrawal As Short
        ' Remittance parameters used only to find the pay-mode-3 target account for closures;
        ' released at Exit_Sub.
        Dim RemitParam As bRemitParameters
        rst1 = New DataTable
        TmpStr = ""
        RemitParam = New bRemitParameters


        Try
            ' rst1 and rsMain now refer to the same table; the reference is written back at
            ' Exit_Sub.
            rst1 = rsMain

            Dim TmpTranType As Solroza.Banking.CBS.Enums.EnumClass.VoucherTypesEnum
            ' The voucher type is captured because mvarVoucherType is overwritten by nearly every
            ' posting. Exit_Sub restores both the field and VoucherType from this copy.
            TmpTranType = VoucherType

            Dim SavedAcNo As Double
            ' Later reused to capture AcNo before each remittance posting and put it back
            ' afterwards.
            SavedAcNo = AcNo
            Dim TmpMainAmt As Decimal
            ' Original amount of the transaction. Whenever the posted amount differs from it,
            ' mvarCurrencyAmount is reduced by the difference times mvarCurrencyRate.
            TmpMainAmt = Amount

            ' Despite its name this holds an account number: the account that pay-mode-3 closure
            ' amounts and remittance legs are credited to.
            Dim dblCompoundAmount As Double
            ' Closures paid by pay mode 3 need a target account. Regional banks use RemainAmtAcNo
            ' directly, and other banks read it from the first remittance-reason parameter.
            If VoucherType = VoucherTypesEnum.CloseDeposit And RemainAmtPayMode = 3 Then
                If _BankNature = BankNatureEnum.RegionalBank Then
                    dblCompoundAmount = RemainAmtAcNo
                Else
                    RemitParam = New bRemitParameters
                    Dim blParamList As String
                    blParamList = RemitParam.GetList(RemittanceParam.RemittReason)
                    Dim blParamArr1, blParamArr2 As Object
                    ' The parameter list is split on '|' and its first piece on '^'; the third
                    ' field is converted with CDbl. A list with fewer fields raises an index
                    ' exception, which the Catch rewraps.
                    blParamArr1 = Split(blParamList, "|")
                    blParamArr2 = Split(CStr(blParamArr1(0)), "^")
                    dblCompoundAmount = CDbl(blParamArr2(2))
                End If
                ' Loads the remittance parameter record for this branch, the remittance reason and
                ' the chosen account.
                RemitParam.GetRecord(BranchCode, RemittanceParam.RemittReason, dblCompoundAmount)
            End If

            Dim tmpTranCode As Short
            Dim tmpTokenID As String
            Dim tmpBranchCode As Integer
            Dim tmpAuto As Integer
            Dim tmpTranAmount As Decimal

            ' Save all passed values to local variables
            tmpTranCode = mvarTrnType
            ' Copies of the incoming fields. Each posting below overwrites mvarTrnType, mvarCrDr,
            ' mvarTokenID and mvarAmount, and the blocks restore from these copies before the next
            ' block reads them.
            tmpTokenID = mvarTokenID
            tmpBranchCode = mvarBranchCode
            tmpAuto = mvarAuto
            tmpCrDr = mvarCrDr
            tmpTranAmount = mvarAmount

            'Checking Renew Token to Generate Token
            'Renew Token is the token id for RENEW account if any payment is to be paid through cash
            If TmpTranType = VoucherTypesEnum.MaturityWithdrawRenew Then
                ' A maturity renewal always uses its own token as the renew token for cash
                ' payments.
                mRenewToken = mvarTokenID
            ElseIf Trim(mRenewToken & "") = "" And Trim(mvarTokenID & "") <> "" Then
                mRenewToken = mvarTokenID
            End If
            'Ending Here
            Dim decTmpAmount As Decimal

            ' Incoming amount kept for the closure path. A second entry there is posted only when
            ' this amount also fits within RenewAmountFromDeposit.
            decTmpAmount = mvarAmount

            ' Offline transactions are accepted without posting anything until PostOffLine is set.
            If mvarOffLineInd = OffLineIndEnum.Yes And Not PostOffLine Then
                SaveDepositTransaction = True
                Exit Function
            End If

            If TmpTranType = VoucherTypesEnum.CloseDeposit Then
                ' A closure is always treated as a debit through tmpCrDr. mvarCrDr keeps the
                ' caller's nature, and that is what the test for natures above 3 reads.
                tmpCrDr = TransactionNatureEnum.Debit
            End If

            With myAccount.AccountType
                mutualFundInterestPayableAc = .InterestPayableAccount
                mpremcipal = .GLAccountNumber
                dblOverDueGlAc = .OverdueGLAccount
                dblOverDueIntGLAC = .OverdueIntGLAccount
                mutualFundTDSPayableAc = .TDSPayableGLAccount
                mutualFundInterestPaidAc = .InterestPaidAccount
                ' Only the value 1 turns on with-interest part withdrawals; any other value means
                ' the part-withdrawal accumulators are used instead.
                If .WithdrawalWithInterest = 1 Then
                    blnWithdrawalWtInt = True
                Else
                    blnWithdrawalWtInt = False
                End If
                mAcType = .Code
                PenalIntAC = .PenalInterestAccount
            End With
            mAcName = myAccount.Name
            ' mCash is the remaining amount to be paid out, used by pay-mode-3 closure legs.
            mCash = RemainAmt

            With myAccount.DepositMaster

                ' For closures, excess interest is stored on the master net of tax: 500 excess
                ' with 50 tax stores 450. It is left alone when the caller gives no excess
                ' interest.
                If TmpTranType = VoucherTypesEnum.CloseDeposit Then
                    If ExcessInterest <> 0 Then
                        .ExInterest = ExcessInterest - TaxAmount
                    End If
                ElseIf TmpTranType = VoucherTypesEnum.ADepWithCombWDV Or TmpTranType = VoucherTypesEnum.PrematureWithdrawal Then
                    ' For combined and premature withdrawals the tax is passed to the master only
                    ' when it reports the deposit as premature.
                    If .IsPreMature Then
                        .TaxAmount = TaxAmount
                    End If
                End If

                ' A part-with-interest withdrawal that is a reversal is flagged on the master
                ' before any calculation runs.
                If VoucherType = VoucherTypesEnum.PartWithIntWithdraw And isForSafixReversal Then
                    .IsVoucherTypePartWith = True
                End If
                .IsForSafixReversal = isForSafixReversal
                If TmpTranType = VoucherTypesEnum.PartWithIntWithdraw Then
                    ' Part-with-interest figures are worked out first so that the general
                    ' calculation below can use them.
                    .CalculatePartWithInterest(mvarAmount, myAccount.CurrencyCode)
                End If
                .DailyDepPayment = DailyDepPayment
                If Not MySplTrnObj Is Nothing Then
                    ' Interest slab text from the special transaction object, when one exists, is
                    ' passed to the master as a string.
                    .mvarInterestSlabs = MySplTrnObj.MOFParticulars & ""
                End If
                .blnFromDayBegin = blnFromDayBegin 'blnFromDayBegin implies that Save is called from day begin or not
                ' This call fills every AmountDebit, Interest, Provision and ExcessInterest figure
                ' copied below, so all later postings depend on it running first and on the flags
                ' set just above.
                .CalculateValuesForTransaction(TmpTranType, mvarAmount, 0, myAccount.CurrencyCode, pExInt, mvarPartWithInttoPay, intProvAmtPostedForDeposit)

                ' Net amount to debit or credit the deposit. Most later branches use it as the
                ' main entry amount.
                mvarAmountDebitCredit = .AmountDebitCredit

                ' For a premature bulk withdrawal the old working balance is removed and
                ' commission vouchers are generated. For non-Nepal banks the cash payment is also
                ' removed: 10000 net, 2000 old balance and 300 cash leaves 7700, or 8000 for
                ' Nepal.
                If TmpTranType = VoucherTypesEnum.BulkDepWithCombine And .IsPreMature Then
                    mvarAmountDebitCredit = mvarAmountDebitCredit - mvarOldWorkingBalance
                    Call GenerateDailyDepoPaymentCommVouchers(True, CashPayAmt)


                    If GetBankNature() = BankNatureEnum.Nepal Then
                    Else
                        mvarAmountDebitCredit = mvarAmountDebitCredit - CashPayAmt
                    End If

                End If

                ' Principal to debit from the deposit account and from the overdue account, as
                ' split by the master.
                mvarAmountDebitToAccount = .AmountDebitToAccount
                mvarAmountDebitToOverDueAccount = .AmountDebitToOverDueAccount

                ' Interest amounts routed to the deposit account, the interest payable account and
                ' PL. They decide which interest entries are posted further down.
                mvarInterestCreditToPL = .InterestCreditToPL

                mvarInterestCreditToAccount = .IntAmtCreditToAc
                mvarInterestCreditToPayable = .InterestCreditToPayable
                mvarInterestDebitToPayable = .InterestDebitToPayable
                mvarInterestDebitToPL = .InterestDebitToPL
                mvarInterestDebitToAccount = .InterestDebitToAccount
                mvarInterestDebitToOverdueAccount = .InterestDebitToOverDueAccount

                ' Provision amounts are posted separately near the end, against the interest
                ' payable and interest paid accounts.
                mvarInterestProvisionCreditToPayable = .InterestProvisionCreditToPayable
                mvarInterestProvisionCreditToPL = .InterestProvisionCreditToPL
                mvarInterestProvisionDebitToPayable = .InterestProvisionDebitToPayable
                mvarInterestProvisionDebitToPL = .InterestProvisionDebitToPL

                ' Excess-interest credit to the account is kept from the master.
                mvarExcessInterestCreditToAccount = .ExcessInterestCreditToAccount
                mvarExcessInterestCreditToPayable = .ExcessInterestCreditToPayable
                mvarExcessInterestDebitToPayable = .ExcessInterestCreditToPayable
                mvarExcessInterestDebitToPL = .ExcessInterestDebitToPL
                ' The three excess-interest payable and PL figures end up at zero here, whatever
                ' the master computed.
                mvarExcessInterestCreditToPayable = 0
                mvarExcessInterestDebitToPayable = 0
                mvarExcessInterestDebitToPL = 0

                'For a premature recurring deposit the penal amount of the deposit is charged
                If .IsPreMature And .SchemeNature = "R" Then
                    ' Only a premature recurring ("R") scheme carries a penalty into the postings
                    ' below.
                    mPenalInttoPay = .PenalAmount
                Else
                    mPenalInttoPay = 0
                End If


                ' For closures the interest figures are cleared according to bank nature. The tax
                ' is taken from the caller, except that commercial banks closing after maturity
                ' take no tax here.
                If TmpTranType = VoucherTypesEnum.CloseDeposit Then
                    If _BankNature = BankNatureEnum.CommercialBank Then
                        'Computed interest is not updated when the closing date is on or before the maturity date
                        If CDate(mvarTrnDate) <= CDate(.MaturityDate) Then
                            mvarTaxAmount = TaxAmount
                            .IntAmtCreditToAc = 0
                            .InterestCreditToPayable = 0
                            mvarInterestCreditToAccount = 0
                            mvarInterestDebitToPayable = 0
                            mvarInterestDebitToPL = 0
                            .InterestDebitToPL = 0
                        End If
                    Else
                        mvarTaxAmount = TaxAmount
                        If GetBankNature() = BankNatureEnum.CoopSanchayanPatra Then
                            ' Under CoopSanchayanPatra, interest survives only when deposit plus
                            ' interest is still below the maturity amount and the provision date
                            ' equals the maturity date. For example, 10000 deposit plus 1800
                            ' interest against 12000 maturity keeps the interest if provisioning
                            ' reached maturity; every other case clears it.
                            If .DepositAmount + .InterestAmount < .MaturityAmount Then

                                If .MaturityDate = .ProvisionDate Then
                                Else
                                    .IntAmtCreditToAc = 0
                                    .InterestCreditToPayable = 0
                                    mvarInterestCreditToAccount = 0
                                    mvarInterestDebitToPayable = 0
                                    mvarInterestDebitToPL = 0
                                    .InterestDebitToPL = 0
                                End If
                            Else
                                .IntAmtCreditToAc = 0
                                .InterestCreditToPayable = 0
                                mvarInterestCreditToAccount = 0
                                mvarInterestDebitToPayable = 0
                                mvarInterestDebitToPL = 0
                                .InterestDebitToPL = 0
                            End If
                        Else
                            ' All other non-commercial bank natures always clear the computed
                            ' interest on closure.
                            .IntAmtCreditToAc = 0
                            .InterestCreditToPayable = 0
                            mvarInterestCreditToAccount = 0
                            mvarInterestDebitToPayable = 0
                            mvarInterestDebitToPL = 0
                            .InterestDebitToPL = 0
                        End If
                    End If
                ElseIf TmpTranType = VoucherTypesEnum.ADepWithCombWDV Or TmpTranType = VoucherTypesEnum.PrematureWithdrawal Then
                    ' Combined and premature withdrawals take the caller's tax. When matured,
                    ' excess interest is reset from the master net of tax: 400 excess and 40 tax
                    ' gives 360, but only if the tax is nonzero and below the incoming excess.
                    mvarTaxAmount = TaxAmount
                    If .IsMatured Then
                        If TaxAmount <> 0 And TaxAmount < ExcessInterest Then
                            ExcessInterest = .ExInterest - TaxAmount
                        Else
                            ExcessInterest = .ExInterest
                        End If
                    End If
                Else
                    ' Every other voucher type uses the tax worked out by the master.
                    mvarTaxAmount = .TaxAmount
                End If

                mDepositRate = .DepositAmount

                ' Part withdrawals already made on the deposit, before this transaction.
                mWithdrawal = .PartWithdrawal

                ' Closing amount. Matured combined or premature withdrawals use the net deposit
                ' payable plus excess minus tax, closures use NetPayable plus excess minus tax
                ' (12000 + 500 − 50 = 12450), and everything else uses the net deposit payable
                ' alone.
                If TmpTranType = VoucherTypesEnum.ADepWithCombWDV And .IsMatured Then
                    mTotalAmount = .NetDepositPayableAmt + ExcessInterest - TaxAmount
                ElseIf TmpTranType = VoucherTypesEnum.PrematureWithdrawal And .IsMatured Then
                    mTotalAmount = .NetDepositPayableAmt + ExcessInterest - TaxAmount
                ElseIf TmpTranType = VoucherTypesEnum.CloseDeposit Then
                    mTotalAmount = .NetPayable + ExcessInterest - TaxAmount
                Else
                    mTotalAmount = .NetDepositPayableAmt
                End If
                ' A premature bulk withdrawal closes at its amount less the old working balance,
                ' in step with the net amount adjustment above.
                If TmpTranType = VoucherTypesEnum.BulkDepWithCombine And .IsPreMature Then
                    mTotalAmount = mTotalAmount - mvarOldWorkingBalance
                End If


                RenewAmountFromBal = .RenewAmtFromIntPayable 'renew amt from interest payable
                RenewAmountFromDeposit = .RenewAmtFromDepositAmt 'renew amt from deposit balance
                RenewAmountOverMaturity = .RenewAmtOverMaturity 'renew amt over maturity

                ' For non-closure natures above 3, excess interest is taken from the master only
                ' when interest after maturity or holiday interest is enabled for the account type
                ' branch, and it is zero otherwise. A renewal debit forces pay mode 1; any other
                ' nature pays to the interest payable account under pay mode 2.
                If TmpTranType <> VoucherTypesEnum.CloseDeposit Then
                    If tmpCrDr > 3 Then
                        If myAccount.AccountTypeBranch.InterestAfterMaturity = 1 Or myAccount.AccountTypeBranch.HolidayInterest = 1 Then
                            ExcessInterest = .ExcessInterestCreditToPayable
                            If tmpCrDr = TransactionNatureEnum.DebitRenewal Then
                                RemainAmtPayMode = 1
                            Else
                                RemainAmtPayMode = 2
                                RemainAmtAcNo = mutualFundInterestPayableAc
                            End If
                        Else
                            ExcessInterest = 0
                        End If
                    End If
                End If

                ' The deposit account and number are fixed here, before postings start moving
                ' mvarAcNo and mvarDepositNumber to other accounts.
                TmpAcNo = AcNo
                TmpDepNo = DepositNumber

                ' A zero amount is rejected with message Trn0276 before any entry is written.
                If mvarAmount = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0276") & "|"
                    SaveDepositTransaction = False
                    Exit Function
                End If
                ' Withdrawal-type natures above 3, other than maturity renewal, post the principal
                ' here. Closures take the first branch; bulk, combined, premature and other
                ' withdrawals take the Else.
                If TmpTranType <> VoucherTypesEnum.MaturityWithdrawRenew And mvarCrDr > 3 Then

                    If TmpTranType = VoucherTypesEnum.CloseDeposit Then
                        ' The closure's net amount fits within the renewal-from-deposit portion.
                        ' The renewal portion goes through UpdateDailyTransaction, and any
                        ' positive net amount becomes a separate payout entry.
                        If mvarAmountDebitCredit <= RenewAmountFromDeposit Then
                            mvarAmount = RenewAmountFromDeposit
                            mvarCrDr = tmpCrDr
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0277") & "|"
                            mvarAcNo = AcNo
                            If mvarAmount <> TmpMainAmt Then
                                ' The currency amount follows the posted amount. With 10000
                                ' original, 8000 posted, a 1.5 rate and a 15000 currency amount,
                                ' it becomes 15000 − 2000 × 1.5 = 12000.
                                mvarCurrencyAmount = mvarCurrencyAmount - ((TmpMainAmt - mvarAmount) * mvarCurrencyRate)
                            End If
                            SaveDepositTransaction = UpdateDailyTransaction()
                            ' The payout entry is added only when the net amount is positive and
                            ' both it and the incoming amount fit within the renewal-from-deposit
                            ' figure.
                            If mvarAmountDebitCredit > 0 And mvarAmountDebitCredit <= RenewAmountFromDeposit And decTmpAmount <= RenewAmountFromDeposit Then
                                mvarAmount = mvarAmountDebitCredit
                                mvarVoucherType = VoucherTypesEnum.CashDeposit
                                mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0278"), CStr(mvarAmountDebitCredit))
                                ' Pay mode 1 posts the payout as a renewal debit of transaction
                                ' type 1 under the renew token. Other modes post it as a plain
                                ' type-3 debit.
                                If RemainAmtPayMode = 1 Then
                                    mvarTrnType = 1
                                    mvarCrDr = TransactionNatureEnum.DebitRenewal
                                    mvarTokenID = mRenewToken
                                    mvarVoucherType = VoucherTypesEnum.ADepWithCombWDV
                                Else
                                    mvarTrnType = 3
                                    mvarCrDr = TransactionNatureEnum.Debit
                                End If

                                mvarAcNo = AcNo


                                insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                ' The token is cleared right after the payout so that the
                                ' following credit legs do not carry the renew token.
                                mvarTokenID = ""
                                If insertStat Then
                                    ' Pay mode 2 credits RemainAmtAcNo, but not for cash
                                    ' transactions. Accounts of base type 5 get a JVNOCR voucher
                                    ' and others a cash deposit voucher.
                                    If RemainAmtPayMode = 2 And blnIsCashTrn <> True Then
                                        mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0279"), CStr(mvarAmountDebitCredit))
                                        mvarCrDr = TransactionNatureEnum.Credit
                                        mvarTrnType = 3
                                        mvarAcNo = RemainAmtAcNo
                                        If gBaseType(mvarAcNo) = 5 Then
                                            mvarVoucherType = VoucherTypesEnum.JVNOCR
                                        Else
                                            mvarVoucherType = VoucherTypesEnum.CashDeposit
                                        End If

                                        insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                        ' The voucher type goes back to cash deposit, the default
                                        ' that later entries assume.
                                        mvarVoucherType = VoucherTypesEnum.CashDeposit
                                    ElseIf RemainAmtPayMode = 3 Then
                                        ' Pay mode 3 credits the remittance target account as a
                                        ' cash payment. RemitDetails carries the deposit
                                        ' reference, the account name as favouring, and the
                                        ' operator as both signatories.
                                        SavedAcNo = AcNo
                                        mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0279"), CStr(mvarAmountDebitCredit))
                                        mvarCrDr = TransactionNatureEnum.Credit
                                        mvarTrnType = 3
                                        mvarAcNo = dblCompoundAmount
                                        mvarVoucherType = VoucherTypesEnum.CashPayment
                                        ' On closure the remitted amount is the remaining cash,
                                        ' which is then zeroed so no later remittance leg pays it
                                        ' again.
                                        If TmpTranType = VoucherTypesEnum.CloseDeposit Then mvarAmount = mCash : mCash = 0
                                        With RemitDetails
                                            .Acno = mvarAcNo
                                            .AuthoriseSign1 = OperatorID
                                            .AuthoriseSign2 = OperatorID
                                            .BCRemarks = CStr(TmpAcNo) & "/" & CStr(TmpDepNo)
                                            .Favouring = mAcName
                                            .RemmiterName = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0280")
                                        End With
                                        ' A zero remittance is not posted. This happens once mCash
                                        ' has been spent.
                                        If mvarAmount <> 0 Then
                                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                        End If
                                        mvarVoucherType = VoucherTypesEnum.CashDeposit
                                        ' AcNo captured just before this remittance is put back
                                        ' after the insert.
                                        AcNo = SavedAcNo
                                    End If
                                End If

                            End If
                        Else
                            ' The closure's net amount exceeds the renewal-from-deposit portion,
                            ' so the whole positive net amount is posted through
                            ' UpdateDailyTransaction with message Trn0278, and the payout legs
                            ' follow.
                            If mvarAmountDebitCredit > 0 Then
                                mvarAmount = mvarAmountDebitCredit
                                mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0278"), CStr(mvarAmountDebitCredit))
                                mvarCrDr = tmpCrDr
                                mvarTrnType = tmpTranCode
                                mvarVoucherType = VoucherTypesEnum.CashDeposit

                                ' Same currency scaling as the other branch, relative to the
                                ' original amount.
                                If mvarAmount <> TmpMainAmt Then
                                    mvarCurrencyAmount = mvarCurrencyAmount - ((TmpMainAmt - mvarAmount) * mvarCurrencyRate)
                                End If

                                ' Pay mode 1 turns the net entry into a type-1 renewal debit under
                                ' the renew token.
                                If RemainAmtPayMode = 1 Then
                                    mvarTrnType = 1
                                    mvarCrDr = TransactionNatureEnum.DebitRenewal
                                    mvarTokenID = mRenewToken
                                End If
                                ' The update's result decides whether the payout legs below run.
                                insertStat = UpdateDailyTransaction()
                                ' Amount and transaction type are restored after the update,
                                ' because pay mode 1 changed the type.
                                mvarAmount = mvarAmountDebitCredit
                                mvarTrnType = tmpTranCode
                                If insertStat Then
                                    ' Pay mode 2 credits RemainAmtAcNo with the net amount, using
                                    ' JVNOCR for base type 5 accounts.
                                    If RemainAmtPayMode = 2 Then
                                        mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0279"), CStr(mvarAmountDebitCredit))
                                        mvarCrDr = TransactionNatureEnum.Credit
                                        mvarTrnType = 3
                                        mvarAcNo = RemainAmtAcNo
                                        If gBaseType(mvarAcNo) = 5 Then
                                            mvarVoucherType = VoucherTypesEnum.JVNOCR
                                        Else
                                            mvarVoucherType = VoucherTypesEnum.CashDeposit
                                        End If
                                        insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                        mvarVoucherType = VoucherTypesEnum.CashDeposit
                                    ElseIf RemainAmtPayMode = 3 Then
                                        SavedAcNo = AcNo
                                        mvarAcNo = dblCompoundAmount
                                        mvarAmount = mvarAmountDebitCredit
                                        mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0278"), CStr(mvarAmountDebitCredit))
                                        mvarCrDr = TransactionNatureEnum.Credit
                                        mvarTrnType = 3
                                        mvarVoucherType = VoucherTypesEnum.CashPayment
                                        If TmpTranType = VoucherTypesEnum.CloseDeposit Then mvarAmount = mCash : mCash = 0
                                        With RemitDetails
                                            .Acno = mvarAcNo
                                            .AuthoriseSign1 = OperatorID
                                            .AuthoriseSign2 = OperatorID
                                            .BCRemarks = CStr(TmpAcNo) & "/" & CStr(TmpDepNo)
                                            .Favouring = mAcName
                                            .RemmiterName = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0280")
                                        End With
                                        If mvarAmount <> 0 Then
                                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                        End If
                                        mvarVoucherType = VoucherTypesEnum.CashDeposit
                                        AcNo = SavedAcNo
                                    End If
                                End If

                            End If
                            ' When the last posting succeeded, a debit of the original transaction
                            ' amount is also written to the deposit account with message Trn0277.
                            If insertStat Then
                                mvarAmount = tmpTranAmount
                                mvarParticulars = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0277")
                                mvarAcNo = TmpAcNo
                                mvarCrDr = TransactionNatureEnum.Debit
                                mvarTrnType = tmpTranCode
                                mvarVoucherType = VoucherTypesEnum.CashDeposit
                                insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                        End If
                    Else 'Insert Updated record
                        ' For non-closure withdrawals the deposit is updated with the net amount,
                        ' after premature adjustments when the master reports the deposit as
                        ' premature.
                        mvarAmount = mvarAmountDebitCredit
                        blnIsProvPostedForDeposit = False
                        If TmpTranType = VoucherTypesEnum.BulkDepWithCombine Or TmpTranType = VoucherTypesEnum.ADepWithCombWDV Or TmpTranType = VoucherTypesEnum.PrematureWithdrawal Then
                            blnIsProvPostedForDeposit = .IsPreMature
                            If blnIsProvPostedForDeposit Then

                                ' The current particulars, or "account/deposit" when empty, are
                                ' saved so they can be restored after the premature text is used.
                                If mvarParticulars <> "" Then
                                    TmpStr = mvarParticulars
                                Else
                                    TmpStr = CStr(mvarAcNo) & "/" & CStr(TmpDepNo)
                                End If

                                ' A premature recurring penalty is deducted from the net amount.
                                ' For example, 5000 with a 200 penalty posts 4800. When the
                                ' penalty is not smaller, or the bank is CoopSanchayanPatra, the
                                ' principal debit is added back first: 100 + 1000 − 200 = 900.
                                If mPenalInttoPay <> 0 And .SchemeNature = "R" Then
                                    If mvarAmount - mPenalInttoPay > 0 And Not GetBankNature() = BankNatureEnum.CoopSanchayanPatra Then
                                        mvarAmount = mvarAmount - mPenalInttoPay
                                    Else
                                        mvarAmount = mvarAmount + mvarAmountDebitToAccount - mPenalInttoPay
                                    End If
                                End If

                                If .IsPreMature And .SchemeNature = "F" Then
                                    ' Exporter-nature banks deduct excess interest already paid,
                                    ' read with Val from the special transaction record of the
                                    ' original entry (Val gives 0 for non-numeric text).
                                    If _BankNature = BankNatureEnum.Exporter Then

                                        'Deduction of excess payment for premature withdrawal
                                        If MySplTrnObj Is Nothing Then
                                            MySplTrnObj = New bTrnSpl
                                        End If
                                        If MySplTrnObj.GetRecord(mOrgRecNo, TrnDate, mvarTransactionCode, Nothing) Then
                                            mOpExcessInt = Val(MySplTrnObj.MOFParticulars & "")
                                        End If
                                        ' Any shortfall is kept as a penalty, which is posted only
                                        ' for combined withdrawals. Amount 300 against 500 paid
                                        ' gives 0 and a 200 penalty; amount 800 gives 300 and no
                                        ' penalty.
                                        mvarAmount = mvarAmount - mOpExcessInt
                                        If mvarAmount < 0 Then
                                            mOpExcessInt = Math.Abs(mvarAmount)
                                            mvarAmount = 0
                                        Else
                                            mOpExcessInt = 0
                                        End If
                                    End If
                                End If

                                mPreMatRate = .PreMatureInterestRate
                                mtempDepNo = .PreMatureMonths
                                mPreMatDays = .PreMatureDays

                                ' Premature particulars embed the rate, months and days, and are
                                ' cut to 100 characters.
                                mvarParticulars = Left(String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0281"), mvarParticulars, mPreMatRate, mtempDepNo, mPreMatDays), 100)

                            End If
                        End If
                        ' The currency amount is reduced in proportion whenever premature
                        ' deductions changed the amount.
                        If mvarAmount <> TmpMainAmt Then
                            mvarCurrencyAmount = mvarCurrencyAmount - ((TmpMainAmt - mvarAmount) * mvarCurrencyRate)
                        End If
                        ' The deposit's own entry is written here with the adjusted amount and
                        ' particulars.
                        UpdateDailyTransaction()
                        ' The particulars saved before the premature text are put back for the
                        ' entries that follow.
                        If blnIsProvPostedForDeposit Then
                            mvarParticulars = TmpStr
                        End If


                        ' A premature recurring penalty is posted as a debit on the deposit and a
                        ' credit to the penal interest account, both of type 3.
                        If TmpTranType = VoucherTypesEnum.PrematureWithdrawal And mPenalInttoPay <> 0 Then
                            mvarAcNo = TmpAcNo
                            mvarDepositNumber = TmpDepNo
                            ' The debit leg is the penalty less the principal already debited when
                            ' the penalty is larger: 200 penalty and 150 principal debits 50.
                            ' Otherwise the full penalty is debited.
                            If mPenalInttoPay - mvarAmountDebitToAccount <= 0 Then
                                mvarAmount = mPenalInttoPay
                            Else
                                mvarAmount = mPenalInttoPay - mvarAmountDebitToAccount
                            End If

                            mvarParticulars = "Penal Interest "
                            mvarCrDr = TransactionNatureEnum.Debit
                            mvarTrnType = 3

                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                            ' For CoopSanchayanPatra the credit leg always takes the full penalty,
                            ' even when the debit leg was reduced.
                            If GetBankNature() = BankNatureEnum.CoopSanchayanPatra Then
                                mvarAmount = mPenalInttoPay
                            End If

                            ' The credit leg goes to the penal interest GL account with deposit
                            ' number 0, and its particulars name the deposit.
                            mvarAcNo = PenalIntAC
                            mvarDepositNumber = 0
                            mvarParticulars = "Penal Interest For A/c " & CStr(TmpAcNo) & "/" & CStr(TmpDepNo)
                            mvarCrDr = TransactionNatureEnum.Credit
                            mvarTrnType = 3

                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)

                            'insert current AC entry
                            mvarAcNo = TmpAcNo
                            ' Account, deposit number and particulars return to the deposit for
                            ' the postings that follow.
                            mvarDepositNumber = TmpDepNo
                            If blnIsProvPostedForDeposit Then
                                mvarParticulars = TmpStr
                            End If
                        End If

                        ' The Exporter shortfall left after deducting excess interest already paid
                        ' is charged as a premature withdrawal penalty: a debit on the deposit and
                        ' a credit to the penal interest account.
                        If TmpTranType = VoucherTypesEnum.ADepWithCombWDV And mOpExcessInt <> 0 Then
                            mvarAcNo = TmpAcNo
                            mvarDepositNumber = TmpDepNo
                            mvarAmount = mOpExcessInt
                            mvarParticulars = "Premature withdrawal penalty"
                            mvarCrDr = TransactionNatureEnum.Debit
                            mvarTrnType = 3

                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)

                            ' The credit leg goes to the penal interest GL account with deposit
                            ' number 0.
                            mvarAcNo = PenalIntAC
                            mvarDepositNumber = 0
                            mvarParticulars = "Premature withdrawal penalty For A/c " & CStr(TmpAcNo) & "/" & CStr(TmpDepNo)
                            mvarCrDr = TransactionNatureEnum.Credit
                            mvarTrnType = 3

                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)

                            'insert current AC entry
                            mvarAcNo = TmpAcNo
                            ' Deposit context is restored after the penalty pair.
                            mvarDepositNumber = TmpDepNo
                            If blnIsProvPostedForDeposit Then
                                mvarParticulars = TmpStr
                            End If
                        End If

                    End If
                End If


                ' A maturity renewal pays interest only. The amount is debited from interest
                ' payable and from the account, and the net principal movement is zeroed.
                If TmpTranType = VoucherTypesEnum.MaturityWithdrawRenew Then

                    mvarInterestDebitToPayable = mvarAmount
                    mvarInterestDebitToAccount = mvarAmount
                    mvarAmountDebitCredit = 0

                    ' With a separate interest payable account, the deposit is debited through
                    ' UpdateDailyTransaction under provision type 26. If that fails, message
                    ' Trn0282 is added and the method ends returning False.
                    If mutualFundInterestPayableAc <> 0 And mutualFundInterestPayableAc <> mpremcipal Then
                        mvarTrnType = 26
                        mvarCrDr = TransactionNatureEnum.Debit
                        insertStat = UpdateDailyTransaction()
                        If Not insertStat Then
                            SaveDepositTransaction = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0282")
                            GoTo Exit_Sub
                        End If
                        mvarTrnType = tmpTranCode
                        mvarCrDr = tmpCrDr
                        ' The interest debit to the account is cleared in both cases, so the
                        ' general interest-debit posting further down does not post it again.
                        mvarInterestDebitToAccount = 0

                    Else
                        mvarInterestDebitToAccount = 0
                    End If
                End If

                ' Without a separate payable account there are no payable legs; interest stays on
                ' the deposit account itself.
                If mutualFundInterestPayableAc = 0 Or mutualFundInterestPayableAc = mpremcipal Then
                    mvarInterestCreditToPayable = 0
                    mvarInterestDebitToPayable = 0
                End If

                ' Closure interest payout. A renewal portion drawn from interest payable is posted
                ' first, then the interest itself, each followed by the pay-mode legs.
                If TmpTranType = VoucherTypesEnum.CloseDeposit Then
                    'Renewal amount is drawn from interest payable
                    If RenewAmountFromBal > 0 Then
                        mTDayBal = mvarAmount
                        mvarAmount = RenewAmountFromBal
                        mvarCrDr = TransactionNatureEnum.Debit
                        mvarTrnType = 3
                        mvarVoucherType = VoucherTypesEnum.CashDeposit
                        If mutualFundInterestPayableAc = 0 Then
                            mvarAcNo = mpremcipal
                        Else
                            mvarAcNo = IIf(mutualFundInterestPayableAc = mpremcipal, TmpAcNo, mutualFundInterestPayableAc) 'InterestPayableAc
                        End If
                        mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0283"), CStr(TmpAcNo), CStr(TmpDepNo))
                        insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)

                        'When a separate interest payable account exists, an extra txn is carried under prov txn type 26
                        If mutualFundInterestPayableAc <> 0 And mutualFundInterestPayableAc <> mpremcipal Then
                            If insertStat Then
                                mvarCrDr = TransactionNatureEnum.Debit
                                mvarTrnType = 26
                                mvarAcNo = TmpAcNo
                                mvarVoucherType = VoucherTypesEnum.CashDeposit
                                mvarParticulars = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0284")
                                insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                        End If

                        mvarAmount = mTDayBal - RenewAmountFromBal


                        ' The interest payout amount starts as the interest debit to payable.
                        mvarAmount = mvarInterestDebitToPayable


                        ' Without a payable debit, the interest debit to the account is used, less
                        ' any part withdrawals and floored at zero. For example, 1200 interest
                        ' with 500 withdrawn pays 700, and 300 with 500 withdrawn pays 0.
                        If mvarAmount = 0 And mvarInterestDebitToAccount > 0 Then
                            mvarAmount = mvarInterestDebitToAccount
                            If .PartWithdrawal <> 0 Then
                                mvarAmount = mvarAmount - .PartWithdrawal
                                If mvarAmount < 0 Then
                                    mvarAmount = 0
                                End If
                            End If
                        End If

                        If mvarAmount <> 0 Then
                            mvarVoucherType = VoucherTypesEnum.CashDeposit

                            ' Pay mode 1 posts a renewal debit under the renew token with a
                            ' maturity-renewal voucher; modes 2 and 3 post a plain debit. Transfer
                            ' or renewal debits use type 1, others type 3.
                            If RemainAmtPayMode = 1 Then
                                mvarCrDr = TransactionNatureEnum.DebitRenewal
                                mvarTokenID = mRenewToken
                                mvarVoucherType = VoucherTypesEnum.MaturityWithdrawRenew
                            ElseIf RemainAmtPayMode = 2 Or RemainAmtPayMode = 3 Then
                                mvarCrDr = TransactionNatureEnum.Debit
                            End If
                            If mvarCrDr = TransactionNatureEnum.TransferDebit Or mvarCrDr = TransactionNatureEnum.DebitRenewal Then
                                mvarTrnType = 1
                            Else
                                mvarTrnType = 3
                            End If

                            ' The interest is debited from the payable account, the GL principal
                            ' when no payable account exists, or the deposit itself when the two
                            ' coincide.
                            If mutualFundInterestPayableAc = 0 Then
                                mvarAcNo = mpremcipal
                            Else
                                mvarAcNo = IIf(mutualFundInterestPayableAc = mpremcipal, TmpAcNo, mutualFundInterestPayableAc) 'InterestPayableAc
                            End If
                            mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0285"), CStr(TmpAcNo), CStr(TmpDepNo))
                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                            ' The renew token is cleared so the pay-mode credit legs do not carry
                            ' it.
                            mvarTokenID = ""
                            If insertStat Then
                                ' Pay mode 2 credits RemainAmtAcNo with the interest; pay mode 3
                                ' credits the remittance account with remittance details, spending
                                ' the remaining cash once on closure.
                                If RemainAmtPayMode = 2 Then
                                    mvarCrDr = TransactionNatureEnum.Credit
                                    mvarTrnType = 3
                                    mvarAcNo = RemainAmtAcNo
                                    If gBaseType(mvarAcNo) = 5 Then
                                        mvarVoucherType = VoucherTypesEnum.JVNOCR
                                    Else
                                        mvarVoucherType = VoucherTypesEnum.CashDeposit
                                    End If
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0669"), CStr(TmpAcNo), CStr(TmpDepNo))
                                    insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    mvarVoucherType = VoucherTypesEnum.CashDeposit
                                ElseIf RemainAmtPayMode = 3 Then
                                    SavedAcNo = AcNo
                                    mvarCrDr = TransactionNatureEnum.Credit
                                    mvarTrnType = 3
                                    mvarVoucherType = VoucherTypesEnum.CashPayment
                                    mvarAcNo = dblCompoundAmount
                                    If TmpTranType = VoucherTypesEnum.CloseDeposit Then mvarAmount = mCash : mCash = 0
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0669"), CStr(TmpAcNo), CStr(TmpDepNo))
                                    With RemitDetails
                                        .Acno = mvarAcNo
                                        .AuthoriseSign1 = OperatorID
                                        .AuthoriseSign2 = OperatorID
                                        .BCRemarks = CStr(TmpAcNo) & "/" & CStr(TmpDepNo)
                                        .Favouring = mAcName
                                        .RemmiterName = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0280")
                                    End With
                                    If mvarAmount <> 0 Then
                                        insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    End If
                                    mvarVoucherType = VoucherTypesEnum.CashDeposit
                                    AcNo = SavedAcNo
                                End If
                            End If
                        End If

                        ' After the payout, a type-26 debit on the deposit records interest
                        ' leaving payable. It is posted when any payable debit exists, or when a
                        ' nonzero payout went through a separate payable account.
                        mvarTrnType = tmpTranCode
                        If mvarInterestDebitToPayable > 0 Or (mvarAmount <> 0 And mutualFundInterestPayableAc <> 0 And mutualFundInterestPayableAc <> mpremcipal) Then
                            If mvarInterestDebitToPayable <> 0 Then
                                mvarAmount = mvarInterestDebitToPayable
                            End If
                            mvarCrDr = TransactionNatureEnum.Debit
                            mvarTrnType = 26
                            mvarAcNo = TmpAcNo
                            mvarVoucherType = VoucherTypesEnum.CashDeposit
                            mvarParticulars = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0287")
                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If

                    Else
                        ' Non-closure interest payout: payable debit first, otherwise the account
                        ' interest debit less part withdrawals, floored at zero.
                        mvarAmount = mvarInterestDebitToPayable
                        If mvarAmount = 0 Then
                            mvarAmount = mvarInterestDebitToAccount
                            If .PartWithdrawal <> 0 Then
                                mvarAmount = mvarAmount - .PartWithdrawal
                                If mvarAmount < 0 Then
                                    mvarAmount = 0
                                End If
                            End If
                        End If

                        ' Posting rules match the closure payout, except that a payable equal to
                        ' principal also keeps the deposit number on the entry.
                        If mvarAmount <> 0 Then
                            If RemainAmtPayMode = 1 Then
                                mvarCrDr = TransactionNatureEnum.DebitRenewal
                                mvarTokenID = mRenewToken
                            ElseIf RemainAmtPayMode = 2 Or RemainAmtPayMode = 3 Then
                                mvarCrDr = TransactionNatureEnum.Debit
                            End If
                            If mvarCrDr = TransactionNatureEnum.TransferDebit Or mvarCrDr = TransactionNatureEnum.DebitRenewal Then
                                mvarTrnType = 1
                            Else
                                mvarTrnType = 3
                            End If
                            mvarVoucherType = VoucherTypesEnum.CashDeposit
                            If mutualFundInterestPayableAc = 0 Then
                                mvarAcNo = mpremcipal
                            Else
                                mvarAcNo = IIf(mutualFundInterestPayableAc = mpremcipal, TmpAcNo, mutualFundInterestPayableAc) 'InterestPayableAc
                                mvarDepositNumber = IIf(mutualFundInterestPayableAc = mpremcipal, TmpDepNo, 0)
                            End If
                            mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0285"), CStr(TmpAcNo), CStr(TmpDepNo))
                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                            ' Renew token cleared before the credit legs.
                            mvarTokenID = ""
                            If insertStat Then
                                If RemainAmtPayMode = 2 Then
                                    mvarCrDr = TransactionNatureEnum.Credit
                                    mvarTrnType = 3
                                    mvarAcNo = RemainAmtAcNo
                                    If gBaseType(mvarAcNo) = 5 Then
                                        mvarVoucherType = VoucherTypesEnum.JVNOCR
                                    Else
                                        mvarVoucherType = VoucherTypesEnum.CashDeposit
                                    End If
                                    ' The pay-mode-2 credit goes to a plain account, so the
                                    ' deposit number is cleared first.
                                    mvarDepositNumber = 0
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0669"), CStr(TmpAcNo), CStr(TmpDepNo))
                                    insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    mvarVoucherType = VoucherTypesEnum.CashDeposit
                                ElseIf RemainAmtPayMode = 3 Then
                                    SavedAcNo = AcNo
                                    mvarCrDr = TransactionNatureEnum.Credit
                                    mvarTrnType = 3
                                    mvarVoucherType = VoucherTypesEnum.CashPayment
                                    mvarAcNo = dblCompoundAmount
                                    If TmpTranType = VoucherTypesEnum.CloseDeposit Then mvarAmount = mCash : mCash = 0
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0669"), CStr(TmpAcNo), CStr(TmpDepNo))
                                    With RemitDetails
                                        .Acno = mvarAcNo
                                        .AuthoriseSign1 = OperatorID
                                        .AuthoriseSign2 = OperatorID
                                        .BCRemarks = CStr(TmpAcNo) & "/" & CStr(TmpDepNo)
                                        .Favouring = mAcName
                                        .RemmiterName = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0280")
                                    End With
                                    If mvarAmount <> 0 Then
                                        insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    End If
                                    mvarVoucherType = VoucherTypesEnum.CashDeposit
                                    AcNo = SavedAcNo
                                End If
                            End If
                        End If

                        ' The deposit-side record of interest leaving payable covers the payable
                        ' debit plus any renewal from interest payable. With no separate payable
                        ' account the fallback amount is dropped to zero.
                        mvarTrnType = tmpTranCode
                        mvarAmount = mvarInterestDebitToPayable + RenewAmountFromBal
                        If mvarAmount = 0 Then
                            mvarAmount = mvarInterestDebitToAccount
                            If mutualFundInterestPayableAc = 0 Or mutualFundInterestPayableAc = mpremcipal Then
                                mvarAmount = 0
                            ElseIf .PartWithdrawal <> 0 Then
                                mvarAmount = mvarAmount - .PartWithdrawal
                                If mvarAmount < 0 Then
                                    mvarAmount = 0
                                End If
                            End If
                        End If

                        ' Except for pay mode 1, the deposit-side entry is posted as type 26 for a
                        ' separate payable account and type 3 otherwise. Under pay mode 1 it is
                        ' posted only for a separate payable account.
                        If RemainAmtPayMode <> 1 Then
                            If mvarAmount <> 0 Then
                                mvarCrDr = TransactionNatureEnum.Debit
                                If mutualFundInterestPayableAc <> 0 And mutualFundInterestPayableAc <> mpremcipal Then
                                    mvarTrnType = 26
                                Else
                                    mvarTrnType = 3
                                End If
                                mvarAcNo = TmpAcNo
                                mvarVoucherType = VoucherTypesEnum.CashDeposit
                                mvarParticulars = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0287")
                                insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                        Else
                            If mutualFundInterestPayableAc <> 0 And mutualFundInterestPayableAc <> mpremcipal Then
                                If mvarAmount <> 0 Then
                                    mvarCrDr = TransactionNatureEnum.Debit
                                    If mutualFundInterestPayableAc <> 0 And mutualFundInterestPayableAc <> mpremcipal Then
                                        mvarTrnType = 26
                                    Else
                                        mvarTrnType = 3
                                    End If
                                    mvarAcNo = TmpAcNo
                                    mvarVoucherType = VoucherTypesEnum.CashDeposit
                                    mvarParticulars = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0287")
                                    insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                End If
                            End If
                        End If
                    End If
                End If
                ' Recurring installment receipts (cash or transfer) update only the master and
                ' then leave through Exit_Sub, so none of the interest, tax or closure logic below
                ' runs for them.
                mvarAuto = 0
                If TmpTranType = VoucherTypesEnum.CashRecInstallRec Or TmpTranType = VoucherTypesEnum.TransferRecInstallRec Then ' Transfer/Cash Recurring Installment
                    mInstPaid = .PaidInstallment
                    OldMatAmt = .DepositAmount
                    OldFnlMatAmt = .InstallmentAmount * .DueInstallament
                    If TmpTranType = VoucherTypesEnum.CashRecInstallRec Then
                        ' Only cash installments raise DepositAmount here.
                        .DepositAmount = .DepositAmount + mvarAmount
                    End If

                    If .InstallmentAmount <> 0 Then
                        ' Paid installments rise by whole installments, using Int truncation. With
                        ' a 1000 installment, 3000 adds 3 and 2500 adds 2; a zero installment
                        ' amount skips the division.
                        .PaidInstallment = CType(.PaidInstallment, Decimal) + Int(mvarAmount / .InstallmentAmount)
                    End If

                    If TmpTranType = VoucherTypesEnum.CashRecInstallRec Then
                        ' Cash paid on or after maturity raises MaturityAmount. If the deposit
                        ' already exceeded its scheduled total, the whole payment is added.
                        ' Otherwise only the part above the total is added: 12000 scheduled, 11500
                        ' held and 1000 paid adds 500.
                        If CDate(mvarTrnDate) >= CDate(.MaturityDate) Then
                            If OldMatAmt > OldFnlMatAmt Then

                                .MaturityAmount = .MaturityAmount + mvarAmount

                            ElseIf OldMatAmt + mvarAmount > OldFnlMatAmt Then

                                .MaturityAmount = .MaturityAmount + (OldMatAmt + mvarAmount - OldFnlMatAmt)

                            End If


                        End If
                    End If

                    .InstallmentPaidDate = mvarTrnDate
                    ' A caller-supplied penalty replaces the master's late installment charge for
                    ' this receipt.
                    If NewPenalAmount = 0 Then
                        .PenalAmount = .PenalAmount + .LateInstallmentCharges
                    Else
                        .PenalAmount = .PenalAmount + NewPenalAmount
                    End If

                    ' The method returns the master save result here, skipping the True assignment
                    ' after the postings.
                    SaveDepositTransaction = .InsertUpdateRecord(DataUpdateEnum.Update)
                    GoTo Exit_Sub
                End If

                ' From here on the incoming token is cleared, so only entries that set the renew
                ' token explicitly carry one.
                mvarTokenID = ""

                'If tax is not zero then it is debited to a/c
                If mvarTaxAmount <> 0 Then
                    mvarCrDr = TransactionNatureEnum.Debit
                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0288"), CStr(TmpAcNo), CStr(TmpDepNo))

                    ' The tax debit is capped at the interest still unpaid and untaxed when that
                    ' is nonzero: 1000 interest, 700 paid and 200 taxed leaves 100, so a 150 tax
                    ' debits 100. For premature deposits whose premature interest exceeds
                    ' interest, only the part of the tax above the nonzero principal debit is
                    ' taken.
                    If mvarTaxAmount > (.InterestAmount - (.InterestPaid + .CummulativeTax)) And (.InterestAmount - (.InterestPaid + .CummulativeTax)) <> 0 Then
                        mvarAmount = .InterestAmount - (.InterestPaid + .CummulativeTax)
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
                    mvarVoucherType = VoucherTypesEnum.TDSServiceTaxDeduction

                    ' Without a separate payable account, tax is debited from the deposit as type
                    ' 3. Otherwise it is debited from the payable account, and then from the
                    ' deposit as type 26.
                    If mutualFundInterestPayableAc = 0 Or mutualFundInterestPayableAc = mpremcipal Then

                        mvarAcNo = TmpAcNo
                        mvarDepositNumber = TmpDepNo
                        mvarTrnType = 3
                        insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                    Else
                        mvarAcNo = mutualFundInterestPayableAc
                        mvarTrnType = 3
                        insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                        mvarAcNo = TmpAcNo
                        mvarTrnType = 26
                        insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                    End If

                    ' Voucher type and particulars return to the transaction's own values. The
                    ' particulars are whatever TmpStr holds, which may be empty.
                    mvarVoucherType = TmpTranType
                    mvarParticulars = TmpStr
                End If

                ' Overdue deposits skip all normal interest postings and the interest bookkeeping
                ' below; their amounts go to the overdue GL accounts after the master is saved.
                blnIsOverdue = .IsOverdue
                If blnIsOverdue = False Then
                    ' Interest credited to the deposit is posted as type 21, or type 26 when a
                    ' separate payable account exists.
                    If mvarInterestCreditToAccount <> 0 Then
                        If mutualFundInterestPayableAc = 0 Or mutualFundInterestPayableAc = mpremcipal Then
                            mvarTrnType = 21
                            mvarParticulars = "Interest Amount "
                        Else
                            mvarTrnType = 26
                            mvarParticulars = "Interest Amount "
                        End If
                        mvarCrDr = TransactionNatureEnum.Credit
                        mvarAmount = mvarInterestCreditToAccount
                        mvarAuto = 0 'Auto Txn
                        mvarVoucherType = VoucherTypesEnum.CashDeposit

                        insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                        mvarVoucherType = TmpTranType
                    End If

                    'If Int to be debited is not Zero then it is debited to a/c
                    If mvarInterestDebitToAccount <> 0 And Not TmpTranType = VoucherTypesEnum.CloseDeposit Then
                        mvarAmount = mvarInterestDebitToAccount - mvarInterestCreditToPL
                        If mutualFundInterestPayableAc = 0 Or mutualFundInterestPayableAc = mpremcipal Then
                            ' Without a separate payable account, a premature deposit whose
                            ' premature interest is below interest already paid, with unpaid
                            ' interest remaining, gets a plain type-21 debit. Otherwise the
                            ' caller's nature is kept, with the renew token for renewal debits.
                            If .InterestAmount > .InterestPaid And myAccount.DepositMaster.PreMatureInterest < .InterestPaid And .IsPreMature Then
                                mvarTrnType = 21
                                mvarCrDr = TransactionNatureEnum.Debit
                                mvarParticulars = "Interest Amount "
                            Else
                                If tmpTranCode <> 26 Then
                                    mvarTrnType = 21
                                Else
                                    mvarTrnType = tmpTranCode
                                End If
                                mvarCrDr = tmpCrDr
                                If mvarCrDr = TransactionNatureEnum.DebitRenewal Then
                                    mvarTokenID = mRenewToken
                                Else
                                    mvarTokenID = ""
                                End If
                                mvarParticulars = "Interest Amount "
                            End If
                        Else
                            mvarTrnType = 26
                            mvarCrDr = TransactionNatureEnum.Debit
                        End If
                        ' When PL credit exceeds the debit (100 against 200), the full debit is
                        ' posted instead and the PL-reversal entry is skipped.
                        If mvarAmount < 0 Then
                            mvarAmount = mvarInterestDebitToAccount
                            If mvarAmount > 0 Then
                                mvarAuto = 0 'Auto Txn
                                mvarVoucherType = VoucherTypesEnum.CashDeposit
                                insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                mvarVoucherType = TmpTranType
                                GoTo Post_DebitToAccount
                            End If
                        End If

                        If mvarAmount > 0 Then
                            mvarAuto = 0 'Auto Txn
                            mvarVoucherType = VoucherTypesEnum.CashDeposit
                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                            mvarVoucherType = TmpTranType
                        End If
                        mvarTokenID = ""
                        ' The PL-reversal debit uses type 3 unless the interest entry already used
                        ' type 26.
                        If mvarInterestCreditToPL <> 0 Then
                            mvarCrDr = TransactionNatureEnum.Debit
                            If mvarTrnType <> 26 Then
                                mvarTrnType = 3
                            End If
                            mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0289"), CStr(TmpAcNo), CStr(TmpDepNo))
                            mvarAmount = mvarInterestCreditToPL

                            If mvarAmount > 0 Then
                                mvarAuto = 0 'Auto Txn
                                mvarVoucherType = VoucherTypesEnum.CashDeposit

                                insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                mvarVoucherType = TmpTranType
                            End If
                            mvarParticulars = ""
                        End If
                    End If

' The master's principal debit to the account is posted as a type-21 debit. Overdue deposits do
' not reach this label.
Post_DebitToAccount:
                    If mvarAmountDebitToAccount <> 0 Then
                        mvarCrDr = TransactionNatureEnum.Debit
                        mvarTrnType = 21
                        mvarAmount = mvarAmountDebitToAccount
                        If mvarAmount > 0 Then
                            mvarAuto = 0     'Auto Txn
                            mvarVoucherType = VoucherTypesEnum.CashDeposit

                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                            mvarVoucherType = TmpTranType
                        End If
                    End If

                    ' Nature, type, token and voucher type are restored before the master fields
                    ' are updated.
                    mvarCrDr = tmpCrDr
                    mvarTrnType = tmpTranCode
                    mvarTokenID = tmpTokenID
                    mvarVoucherType = TmpTranType

                    ' A maturity renewal records the whole original amount as interest paid on the
                    ' renewal date.
                    If VoucherType = VoucherTypesEnum.MaturityWithdrawRenew Then
                        .InterestPaidDate = mvarTrnDate
                        .InterestPaid = .InterestPaid + tmpTranAmount
                    ElseIf VoucherType = VoucherTypesEnum.PartWithdraw Or VoucherType = VoucherTypesEnum.PartWithIntWithdraw Or VoucherType = VoucherTypesEnum.CashPreClosureAfterMaturity Then
                        mutualFundRemitRate = 0

                        If Not isForSafixReversal Then

                            If .InterestAmount >= .InterestPaid Then

                                ' For fixed schemes provisioned past the deposit date, the
                                ' interest earned on the withdrawn amount from deposit date to
                                ' provision date is recomputed so it can be reversed.
                                If .ProvisionDate <> .DepositDate And .SchemeNature = "F" Then

                                    mutualFundRemitRate = .GetInterest(TDNatureEnum.OnDeposit, .Scheme, tmpTranAmount, 0, 0, CDate(.DepositDate), CDate(.ProvisionDate), .InterestRate, .InterestIndicator, .InterestFrequency, .InterestIndicator <> 0, 0, False, False, "", False, 0, 0)
                                End If

                                ' The reversal debits the deposit (type 21), or the payable
                                ' account and then the deposit as type 26, and credits the
                                ' interest paid account as type 21.
                                If mutualFundRemitRate <> 0 Then

                                    mvarCrDr = TransactionNatureEnum.Debit
                                    mvarAmount = mutualFundRemitRate
                                    mvarParticulars = "Interest Reversal from A/c " & CStr(TmpAcNo) & "\" & CStr(TmpDepNo)
                                    If mutualFundInterestPayableAc = 0 Or mutualFundInterestPayableAc = mpremcipal Then
                                        mvarAcNo = TmpAcNo
                                        mvarDepositNumber = TmpDepNo
                                        mvarTrnType = 21
                                        insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    Else

                                        mvarAcNo = mutualFundInterestPayableAc
                                        mvarTrnType = 21
                                        insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)

                                        mvarAcNo = TmpAcNo
                                        mvarDepositNumber = TmpDepNo
                                        mvarTrnType = 26
                                        insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    End If

                                    mvarTrnType = 21
                                    mvarCrDr = TransactionNatureEnum.Credit
                                    mvarAcNo = mutualFundInterestPaidAc
                                    insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                End If

                                ' Deposit context and the incoming codes are restored after the
                                ' reversal entries.
                                mvarAcNo = TmpAcNo
                                mvarCrDr = tmpCrDr
                                mvarTrnType = tmpTranCode
                                mvarTokenID = tmpTokenID
                                mvarVoucherType = TmpTranType

                            End If

                            ' Without-interest withdrawals recompute part-with-interest on the
                            ' original amount and add the per-withdrawal figures into the running
                            ' part-withdrawal totals.
                            If blnWithdrawalWtInt = False Then


                                If VoucherType = VoucherTypesEnum.PartWithIntWithdraw Then
                                    Accounts.DepositMaster.CalculatePartWithInterest(tmpTranAmount, Accounts.CurrencyCode)
                                End If

                                .PartWithrawalMaturity = .PartWithrawalMaturity + .mPartWithdrawalMaturity
                                .PartWithdrawalDue = .PartWithdrawalDue + .mPartWithdrawalDue
                                .PartWithdrawalPaid = .PartWithdrawalPaid + .mPartWithdrawalPaid
                                .PartWithdrawalTax = .PartWithdrawalTax + .mPartWithdrawalTax
                            Else
                                ' With-interest withdrawals take the accumulated part-withdrawal
                                ' maturity, interest and tax out of the deposit's own totals
                                ' instead.
                                .MaturityAmount = .MaturityAmount - .PartWithrawalMaturity
                                .InterestAmount = .InterestAmount - .PartWithdrawalDue
                                .CummulativeTax = .CummulativeTax - .PartWithdrawalTax
                            End If
                        End If


                        ' Every part withdrawal increments the count, adds the original amount to
                        ' PartWithdrawal and records the date.
                        mvarAmount = tmpTranAmount
                        .PartWithdrawalTotal = CInt(.PartWithdrawalTotal) + 1
                        .PartWithdrawal = .PartWithdrawal + mvarAmount
                        .PartWithdrawalDate = mvarTrnDate

                        ' With-interest withdrawals also record the interest credited and paid,
                        ' the fiscal amount and the tax on the master at this point.
                        If blnWithdrawalWtInt Then
                            .InterestAmount = .InterestAmount + mvarInterestCreditToAccount
                            .InterestPaid = .InterestPaid + mvarInterestDebitToAccount
                            .PartWithdrawalPaid = .PartWithdrawalPaid + mvarInterestDebitToAccount

                            .FiscalAmount = .FiscalAmount + mvarInterestCreditToAccount
                            .CummulativeTax = .CummulativeTax + TaxAmount
                            .YearlyTax = .YearlyTax + TaxAmount
                        End If

                    End If
                Else
                    ' For overdue deposits the amount is zeroed after the interest postings are
                    ' skipped.
                    mvarAmount = 0
                End If


                ' And binds tighter than Or, so this runs for every voucher type except part
                ' withdrawals and cash pre-closure that were already handled with interest.
                If TmpTranType <> VoucherTypesEnum.PartWithIntWithdraw And TmpTranType <> VoucherTypesEnum.PartWithdraw And TmpTranType <> VoucherTypesEnum.CashPreClosureAfterMaturity Or Not blnWithdrawalWtInt Then

                    ' For matured regional-bank deposits, interest is completed when it makes
                    ' deposit plus interest reach maturity. For example, 10000 + 1500 + 500 =
                    ' 12000 raises interest to 2000 and sets paid to 2000 less cumulative tax.
                    If .IsMatured Then
                        If _BankNature = BankNatureEnum.RegionalBank Then
                            ' Regional-bank closures use the debit figures, and for
                            ' interest-indicator 1 the payable credit. Other vouchers use the
                            ' account credit figures.
                            If TmpTranType = VoucherTypesEnum.CloseDeposit Then
                                If .InterestAmount = 0 Then
                                    .InterestAmount = .InterestAmount + mvarInterestDebitToAccount
                                    .InterestPaid = .InterestPaid + mvarInterestDebitToAccount
                                ElseIf .InterestAmount <> 0 And .DepositAmount + .InterestAmount + mvarInterestDebitToAccount = .MaturityAmount Then
                                    .InterestAmount = .InterestAmount + mvarInterestDebitToAccount
                                    .InterestPaid = .InterestAmount - .CummulativeTax
                                ElseIf .InterestAmount <> 0 And .DepositAmount + .InterestAmount + mvarInterestCreditToPayable = .MaturityAmount And .InterestIndicator = 1 Then
                                    .InterestAmount = .InterestAmount + mvarInterestCreditToPayable
                                    .InterestPaid = .InterestAmount - .CummulativeTax
                                Else
                                    .InterestPaid = .InterestAmount - .CummulativeTax
                                End If
                            Else
                                If .InterestAmount = 0 Then
                                    .InterestAmount = .InterestAmount + mvarInterestCreditToAccount
                                    .InterestPaid = .InterestPaid + mvarInterestDebitToAccount
                                ElseIf .InterestAmount <> 0 And .DepositAmount + .InterestAmount + mvarInterestCreditToAccount = .MaturityAmount Then
                                    .InterestAmount = .InterestAmount + mvarInterestCreditToAccount
                                    .InterestPaid = .InterestAmount - .CummulativeTax
                                Else
                                    .InterestPaid = .InterestAmount - .CummulativeTax
                                End If
                            End If


                        Else
                            ' Other matured deposits simply mark all interest net of tax as paid.
                            .InterestPaid = .InterestAmount - .CummulativeTax
                        End If

                        ' Matured deposits add the excess interest to the fiscal amount and to the
                        ' stored excess interest.
                        .FiscalAmount = .FiscalAmount + ExcessInterest
                        .ExcessInterest = .ExcessInterest + ExcessInterest
                    Else
                        .InterestAmount = .InterestAmount + mvarInterestCreditToAccount
                        .InterestPaid = .InterestPaid + mvarInterestDebitToAccount
                        .ExcessInterest = .ExcessInterest + ExcessInterest
                        .FiscalAmount = .FiscalAmount + mvarInterestCreditToAccount

                        ' When no interest was credited, the fiscal amount takes the excess
                        ' interest, provided the master's accumulated excess interest is now
                        ' nonzero.
                        If mvarInterestCreditToAccount = 0 And Not .ExcessInterest = 0 Then
                            .FiscalAmount = .FiscalAmount + ExcessInterest
                        End If

                    End If
                    ' Tax accumulates into the cumulative and yearly totals for every voucher type
                    ' reaching this block.
                    .CummulativeTax = .CummulativeTax + TaxAmount
                    .YearlyTax = .YearlyTax + TaxAmount

                End If

                mvarTokenID = ""

                ' Nonzero excess interest is posted through the interest paid account, the payable
                ' account when separate, the pay-mode legs, and a credit/debit pair on the
                ' deposit.
                If Not ExcessInterest = 0 Then
                    AccountType = New bAccountType
                    With AccountType
                        ' The account type is reloaded by code and currency to get the interest
                        ' paid and payable accounts; nothing below it in this block runs if it is
                        ' not found.
                        If .GetRecord(mAcType, myAccount.CurrencyCode) Then
                            mvarAcNo = IIf(IsDBNull(.InterestPaidAccount), 0, .InterestPaidAccount)
                            mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0290"), CStr(TmpAcNo), CStr(TmpDepNo))

                            mvarTrnType = 1
                            ' Entries carry the magnitude, and the sign picks the side: positive
                            ' excess debits the interest paid account, negative credits it.
                            mvarAmount = Math.Abs(ExcessInterest)

                            If ExcessInterest < 0 Then
                                mvarCrDr = TransactionNatureEnum.Credit
                            Else
                                mvarCrDr = TransactionNatureEnum.Debit
                            End If

                            mvarTrnType = 3
                            ' GL entries carry no deposit number. The deposit number is parked in
                            ' srctype and put back after the insert.
                            If mvarDepositNumber <> 0 Then
                                srctype = mvarDepositNumber
                                mvarDepositNumber = 0
                            End If

                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                            If srctype <> 0 Then
                                mvarDepositNumber = srctype
                            End If
                            srctype = 0
                            ' A separate payable account first gets the opposite side of the
                            ' interest paid entry, posted only if that entry succeeded.
                            If mutualFundInterestPayableAc <> 0 And mutualFundInterestPayableAc <> mpremcipal Then
                                If insertStat Then
                                    mvarAcNo = IIf(IsDBNull(.InterestPayableAccount), 0, .InterestPayableAccount)
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0290"), CStr(TmpAcNo), CStr(TmpDepNo))

                                    mvarTrnType = 1
                                    mvarAmount = Math.Abs(ExcessInterest)

                                    If ExcessInterest < 0 Then
                                        mvarCrDr = TransactionNatureEnum.Debit
                                    Else
                                        mvarCrDr = TransactionNatureEnum.Credit
                                    End If

                                    mvarTrnType = 3
                                    If mvarDepositNumber <> 0 Then
                                        srctype = mvarDepositNumber
                                        mvarDepositNumber = 0
                                    End If

                                    insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    If srctype <> 0 Then
                                        mvarDepositNumber = srctype
                                    End If
                                    srctype = 0
                                End If

                                'Another entry sent for Remittence Interface
                                mvarAcNo = IIf(IsDBNull(.InterestPayableAccount), 0, .InterestPayableAccount)
                                ' A second payable entry pays the excess out; the message resource
                                ' calls it the remittance interface entry.
                                mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0291"), CStr(TmpAcNo), CStr(TmpDepNo))
                                mvarTrnType = 1
                                ' The payout amount is capped by the remaining amount, or taken
                                ' net of a smaller tax, or zero when tax equals the excess. For
                                ' example, 500 excess and 50 tax pays 450, and RemainAmt 300 pays
                                ' 300; outside closures a zero RemainAmt does not cap.
                                If TmpTranType = VoucherTypesEnum.CloseDeposit Then
                                    If RemainAmt < ExcessInterest Then
                                        mvarAmount = RemainAmt
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount < ExcessInterest Then
                                        mvarAmount = ExcessInterest - mvarTaxAmount
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount = ExcessInterest Then
                                        mvarAmount = 0
                                    Else
                                        mvarAmount = Math.Abs(ExcessInterest)
                                    End If
                                Else
                                    If RemainAmt < ExcessInterest And RemainAmt <> 0 Then
                                        mvarAmount = RemainAmt
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount < ExcessInterest Then
                                        mvarAmount = ExcessInterest - mvarTaxAmount
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount = ExcessInterest Then
                                        mvarAmount = 0
                                    Else
                                        mvarAmount = Math.Abs(ExcessInterest)
                                    End If
                                End If
                                ' Pay mode 1 pays the excess by renewal debit (a transfer debit
                                ' when negative) under the renew token. Co-operative banks with a
                                ' cashier auto number also set the denomination flag.
                                If RemainAmtPayMode = 1 Then
                                    If ExcessInterest < 0 Then
                                        mvarCrDr = TransactionNatureEnum.TransferDebit  'Cash
                                    Else
                                        mvarCrDr = TransactionNatureEnum.DebitRenewal  'Debit Renewal
                                    End If

                                    mvarTrnType = 1 'Debit Renewal
                                    mvarTokenID = mRenewToken
                                    If _BankNature = BankNatureEnum.CoOperativeBank Then
                                        If CashierAuto > 0 Then DenominationFlag = 1
                                    End If
                                Else
                                    If ExcessInterest < 0 Then
                                        mvarCrDr = TransactionNatureEnum.Credit
                                    Else
                                        mvarCrDr = TransactionNatureEnum.Debit
                                    End If
                                    mvarTrnType = 3
                                End If

                                If mvarDepositNumber <> 0 Then
                                    srctype = mvarDepositNumber
                                    mvarDepositNumber = 0
                                End If
                                'If mvarAmount is zero then it is not saved again
                                If mvarAmount <> 0 Then
                                    insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                End If

                                If srctype <> 0 Then
                                    mvarDepositNumber = srctype
                                End If
                                srctype = 0
                                mvarTokenID = ""


                            Else
                                ' Without a separate payable account there are no payable entries,
                                ' and the pay-mode legs proceed directly.
                                insertStat = True
                            End If

                            If insertStat Then
                                If TmpTranType = VoucherTypesEnum.CloseDeposit Then
                                    If RemainAmt < ExcessInterest Then
                                        mvarAmount = RemainAmt
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount < ExcessInterest Then
                                        mvarAmount = ExcessInterest - mvarTaxAmount
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount = ExcessInterest Then
                                        mvarAmount = 0
                                    Else
                                        mvarAmount = Math.Abs(ExcessInterest)
                                    End If
                                Else
                                    If RemainAmt < ExcessInterest And RemainAmt <> 0 Then
                                        mvarAmount = RemainAmt
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount < ExcessInterest Then
                                        mvarAmount = ExcessInterest - mvarTaxAmount
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount = ExcessInterest Then
                                        mvarAmount = 0
                                    Else
                                        mvarAmount = Math.Abs(ExcessInterest)
                                    End If
                                End If

                                ' Pay mode 2 (non-cash only) credits RemainAmtAcNo with the net
                                ' excess; pay mode 3 credits the remittance account with
                                ' remittance details, spending the remaining cash once on closure.
                                If RemainAmtPayMode = 2 And blnIsCashTrn <> True Then

                                    If ExcessInterest < 0 Then
                                        mvarCrDr = TransactionNatureEnum.Debit
                                    Else
                                        mvarCrDr = TransactionNatureEnum.Credit
                                    End If

                                    mvarTrnType = 3
                                    mvarAcNo = RemainAmtAcNo
                                    If gBaseType(mvarAcNo) = 5 Then
                                        mvarVoucherType = VoucherTypesEnum.JVNOCR
                                    Else
                                        mvarVoucherType = VoucherTypesEnum.CashDeposit
                                    End If
                                    'Ref, Deposit Ac. No. / Depo. No.- Excess IT Payment
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0292"), CStr(TmpAcNo))
                                    If mvarAmount <> 0 Then
                                        insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    End If
                                    mvarVoucherType = VoucherTypesEnum.CashDeposit
                                ElseIf RemainAmtPayMode = 3 Then 'Transaction against a TB A/c No

                                    SavedAcNo = AcNo
                                    If ExcessInterest < 0 Then
                                        mvarCrDr = TransactionNatureEnum.Debit
                                    Else
                                        mvarCrDr = TransactionNatureEnum.Credit
                                    End If
                                    mvarTrnType = 3
                                    mvarAcNo = dblCompoundAmount
                                    mvarVoucherType = VoucherTypesEnum.CashPayment
                                    'Ref, Deposit Ac. No. / Depo. No.- Excess IT Payment
                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0292"), CStr(TmpAcNo))
                                    If TmpTranType = VoucherTypesEnum.CloseDeposit Then mvarAmount = mCash : mCash = 0
                                    If mvarAmount <> 0 Then
                                        With RemitDetails
                                            .Acno = mvarAcNo
                                            .AuthoriseSign1 = OperatorID
                                            .AuthoriseSign2 = OperatorID
                                            .BCRemarks = CStr(TmpAcNo) & "/" & CStr(TmpDepNo) & " Payment of Excess Int."
                                            .Favouring = mAcName
                                            .RemmiterName = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0280")
                                        End With
                                        insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    End If
                                    mvarVoucherType = VoucherTypesEnum.CashDeposit
                                    AcNo = SavedAcNo
                                End If
                            End If
                        End If

                        ' The deposit then gets the gross excess: a credit when positive and a
                        ' debit when negative, as type 26 with a separate payable account and type
                        ' 3 otherwise.
                        mvarAcNo = TmpAcNo
                        mvarParticulars = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0294")
                        mvarAmount = Math.Abs(ExcessInterest)

                        If ExcessInterest < 0 Then
                            mvarCrDr = TransactionNatureEnum.Debit
                        Else
                            mvarCrDr = TransactionNatureEnum.Credit
                        End If

                        If mutualFundInterestPayableAc <> 0 And mutualFundInterestPayableAc <> mpremcipal Then
                            mvarTrnType = 26
                        Else
                            mvarTrnType = 3
                        End If

                        mvarDepositNumber = TmpDepNo

                        insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)

                        ' Paying it out from the deposit is the reverse of that entry, using the
                        ' same net amount rule. For closures without a separate payable account
                        ' and with no remaining amount, nothing is paid out.
                        If RemainAmtPayMode <> 1 Then
                            If insertStat Then
                                mvarAcNo = TmpAcNo
                                mvarParticulars = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0295")
                                If TmpTranType = VoucherTypesEnum.CloseDeposit Then
                                    If RemainAmt < ExcessInterest Then
                                        mvarAmount = RemainAmt
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount < ExcessInterest Then
                                        mvarAmount = ExcessInterest - mvarTaxAmount
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount = ExcessInterest Then
                                        mvarAmount = 0
                                    Else
                                        mvarAmount = Math.Abs(ExcessInterest)
                                    End If
                                Else
                                    If RemainAmt < ExcessInterest And RemainAmt <> 0 Then
                                        mvarAmount = RemainAmt
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount < ExcessInterest Then
                                        mvarAmount = ExcessInterest - mvarTaxAmount
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount = ExcessInterest Then
                                        mvarAmount = 0
                                    Else
                                        mvarAmount = Math.Abs(ExcessInterest)
                                    End If
                                End If
                                If ExcessInterest < 0 Then
                                    mvarCrDr = TransactionNatureEnum.Credit
                                Else
                                    mvarCrDr = TransactionNatureEnum.Debit
                                End If
                                If mutualFundInterestPayableAc <> 0 And mutualFundInterestPayableAc <> mpremcipal Then
                                    mvarTrnType = 26
                                Else
                                    If TmpTranType = VoucherTypesEnum.CloseDeposit And RemainAmt = 0 Then
                                        mvarAmount = 0
                                    End If
                                    mvarTrnType = 3
                                End If
                                If mvarAmount <> 0 Then

                                    insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)

                                End If
                            End If


                        Else
                            ' Under pay mode 1 the payout from the deposit is a renewal debit of
                            ' type 1 under the renew token, unless a separate payable account
                            ' exists, in which case it is type 26.
                            If insertStat Then

                                mvarAcNo = TmpAcNo
                                mvarParticulars = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0295")
                                If TmpTranType = VoucherTypesEnum.CloseDeposit Then
                                    If RemainAmt < ExcessInterest Then
                                        mvarAmount = RemainAmt
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount < ExcessInterest Then
                                        mvarAmount = ExcessInterest - mvarTaxAmount
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount = ExcessInterest Then
                                        mvarAmount = 0
                                    Else
                                        mvarAmount = Math.Abs(ExcessInterest)
                                    End If
                                Else
                                    If RemainAmt < ExcessInterest And RemainAmt <> 0 Then
                                        mvarAmount = RemainAmt
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount < ExcessInterest Then
                                        mvarAmount = ExcessInterest - mvarTaxAmount
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount = ExcessInterest Then
                                        mvarAmount = 0
                                    Else
                                        mvarAmount = Math.Abs(ExcessInterest)
                                    End If
                                End If


                                If mutualFundInterestPayableAc <> 0 And mutualFundInterestPayableAc <> mpremcipal Then
                                    mvarTrnType = 26
                                    If ExcessInterest < 0 Then
                                        mvarCrDr = TransactionNatureEnum.Credit
                                    Else
                                        mvarCrDr = TransactionNatureEnum.Debit
                                    End If
                                Else
                                    If TmpTranType = VoucherTypesEnum.CloseDeposit And RemainAmt = 0 Then
                                        mvarAmount = 0
                                    End If
                                    If ExcessInterest < 0 Then
                                        mvarCrDr = TransactionNatureEnum.TransferDebit  'Cash
                                    Else
                                        mvarCrDr = TransactionNatureEnum.DebitRenewal  'Debit Renewal
                                    End If

                                    mvarTrnType = 1
                                    If mvarCrDr = TransactionNatureEnum.DebitRenewal Then
                                        mvarTokenID = mRenewToken
                                    End If
                                End If
                                If mvarAmount <> 0 Then
                                    insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                End If
                                mvarTokenID = ""

                            End If
                        End If

                    End With
                End If

                ' Only the part of the renewal over maturity not already covered from interest
                ' payable is published in RenewAmtOverMat.
                If RenewAmountOverMaturity > 0 Then
                    RenewAmtOverMat = RenewAmountOverMaturity - RenewAmountFromBal
                End If

                mvarCrDr = tmpCrDr
                ' Closure status 9, ClosingAmount and ClosingDate are set only for transaction
                ' natures above 3.
                If mvarCrDr > 3 Then
                    .FERateClosing = intProvAmtPostedForDeposit
                    If TmpTranType = VoucherTypesEnum.PartWithIntWithdraw Then
                        ' A part-with-interest withdrawal closes the deposit once withdrawals
                        ' reach the deposit amount, within 0.001.
                        If Math.Abs(.DepositAmount - .PartWithdrawal) <= 0.001 Then
                            .Status = 9
                            .ClosingAmount = mTotalAmount
                            .ClosingDate = mvarTrnDate
                        End If
                    ElseIf TmpTranType = VoucherTypesEnum.CloseDeposit Then
                        .Status = 9
                        ' A closure with no interest recorded on the master takes the interest
                        ' debited to PL as both earned and paid.
                        If .InterestAmount = 0 And .InterestPaid = 0 And mvarInterestDebitToPL <> 0 Then
                            .InterestAmount = mvarInterestDebitToPL
                            .InterestPaid = mvarInterestDebitToPL
                        End If
                        .ClosingAmount = mTotalAmount
                        .ClosingDate = mvarTrnDate
                    ElseIf TmpTranType = VoucherTypesEnum.ADepWithCombWDV Then
                        .Status = 9
                        .ClosingAmount = mTotalAmount
                        .ClosingDate = mvarTrnDate
                    ElseIf TmpTranType = VoucherTypesEnum.PrematureWithdrawal Or TmpTranType = VoucherTypesEnum.BulkDepWithCombine Then
                        .Status = 9
                        .ClosingAmount = mTotalAmount
                        .ClosingDate = mvarTrnDate
                    Else
                        ' Other withdrawals close when the remaining deposit matches the net
                        ' amount plus old working balance plus cash, or the net amount less
                        ' unfunded interest, within 0.001. For example, 10000 − 2000 = 8000
                        ' matches 7700 + 0 + 300.
                        If Math.Abs((.DepositAmount - .PartWithdrawal) - (mvarAmountDebitCredit + mvarOldWorkingBalance + CashPayAmt)) <= 0.001 Or _
                                Math.Abs((.DepositAmount - .PartWithdrawal) - (mvarAmountDebitCredit - (mvarInterestDebitToAccount - mAvailBal))) <= 0.001 Then
                            ' Cash pre-closure after maturity at co-operative banks never closes
                            ' the deposit here.
                            If Not (TmpTranType = VoucherTypesEnum.CashPreClosureAfterMaturity And _BankNature = BankNatureEnum.CoOperativeBank) Then
                                .Status = 9
                                .ClosingAmount = mTotalAmount
                                .ClosingDate = mvarTrnDate
                            End If
                        End If
                    End If

                End If
                ' The master is saved before the GL postings below, which call myAccount.GetRecord
                ' with GL account numbers.
                insertStat = .InsertUpdateRecord(DataUpdateEnum.Update)
            End With 'myAccount.DepositMaster
            mvarTokenID = ""
            mvarVoucherType = VoucherTypesEnum.CashDeposit
            ' Later GL entries take the deposit account and number as their particulars.
            mvarParticulars = CStr(mvarAcNo) & "/" & CStr(TmpDepNo)

            'insert overdue A/c ENTRIES
            If blnIsOverdue Then
                ' A Double used as a condition is True when nonzero (Option Strict Off), so these
                ' blocks need a configured GL account.
                If dblOverDueGlAc Then
                    ' The overdue GL account is looked up and its ledger used for the entry, which
                    ' carries the principal debit to the overdue account under the incoming codes.
                    If myAccount.GetRecord(dblOverDueGlAc, Nothing, 0, 0, True, True) Then
                        mvarAcNo = dblOverDueGlAc
                        mvarDepositNumber = 0
                        mvarAcType = CShort(Me(mvarAcNo))
                        mvarLedgerNumber = myAccount.Ledger

                        mvarVoucherType = VoucherTypesEnum.CashDeposit
                        mvarTokenID = ""
                        mvarAmount = mvarAmountDebitToOverDueAccount
                        mvarCrDr = tmpCrDr
                        mvarTrnType = tmpTranCode
                        mvarTokenID = tmpTokenID
                        If mvarAmount > 0 Then
                            mvarAuto = 0
                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If
                        mvarTokenID = ""
                    End If
                End If

                ' Overdue interest goes to the overdue interest GL as type 21, unless the incoming
                ' type was 26.
                If mvarInterestDebitToOverdueAccount <> 0 Then
                    If dblOverDueIntGLAC Then
                        If myAccount.GetRecord(dblOverDueIntGLAC, Nothing, 0, 0, True, True) Then
                            mvarAcNo = dblOverDueIntGLAC
                            mvarDepositNumber = 0
                            mvarAcType = CShort(Me(mvarAcNo))

                            mvarCrDr = tmpCrDr
                            If tmpTranCode <> 26 Then
                                mvarTrnType = 21
                            Else
                                mvarTrnType = tmpTranCode
                            End If
                            mvarTokenID = tmpTokenID
                            mvarAmount = mvarInterestDebitToOverdueAccount
                            mvarLedgerNumber = myAccount.Ledger

                            mvarAuto = 0         'remove automatic txn for od ac
                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If
                    End If
                End If

                ' The day's record for the incoming branch and auto number is reloaded and
                ' re-saved with status 1, then status returns to 0.
                insertStat = GetRecord(tmpBranchCode, mvarTrnDate, tmpAuto, Nothing, Nothing)
                If insertStat Then
                    mvarStatus = 1
                    UpdateDailyTransaction()
                    mvarStatus = 0
                End If
            Else

                'Interest payable entries
                If (mvarInterestCreditToPayable <> 0 Or mvarExcessInterestCreditToPayable <> 0) AndAlso mutualFundInterestPayableAc <> 0 Then
                    ' Interest and excess interest credits to payable are posted as type-3 credits
                    ' on the payable account.
                    If myAccount.GetRecord(mutualFundInterestPayableAc, Nothing, 0, 0, True, True) Then
                        mvarAcNo = mutualFundInterestPayableAc
                        mvarDepositNumber = 0
                        mvarAcType = CShort(Me(mvarAcNo))
                        mvarCrDr = TransactionNatureEnum.Credit
                        mvarTrnType = 3

                        mvarLedgerNumber = myAccount.Ledger

                        ' CBool is True for any nonzero amount.
                        If CBool(mvarInterestCreditToPayable) Then
                            mvarAmount = mvarInterestCreditToPayable
                            mvarAuto = 0
                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If

                        If mvarExcessInterestCreditToPayable <> 0 Then
                            mvarAmount = mvarExcessInterestCreditToPayable
                            mvarAuto = 0
                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If

                    End If
                End If


                ' Payable debits are posted for non-closures only (closures did theirs in the
                ' payout section), and only when a payable account exists.
                If (mvarInterestDebitToPayable <> 0 Or mvarExcessInterestDebitToPayable <> 0) And Not mutualFundInterestPayableAc = 0 And Not TmpTranType = VoucherTypesEnum.CloseDeposit Then
                    If myAccount.GetRecord(mutualFundInterestPayableAc, Nothing, 0, 0, True, True) Then
                        mvarAcNo = mutualFundInterestPayableAc
                        mvarDepositNumber = 0
                        mvarAcType = CShort(Me(mvarAcNo))

                        mvarTokenID = tmpTokenID
                        mvarLedgerNumber = myAccount.Ledger

                        ' And binds tighter than Or, so this reads (net within deposit less
                        ' withdrawals And flag not 1) Or flag equals 2.
                        If (mvarAmountDebitCredit <= ((mDepositRate - mWithdrawal))) And blnMultiWithdrawal <> 1 Or blnMultiWithdrawal = 2 Then
                            mvarAmount = mvarInterestDebitToPayable - mvarInterestCreditToPL
                            ' When PL credit exceeds the payable debit, the full debit is posted
                            ' with the same premature type and side rules as the account debit,
                            ' and the remaining payable steps are skipped.
                            If mvarAmount < 0 Then
                                mvarAmount = mvarInterestDebitToPayable
                                ' Because this block already requires a nonzero payable account,
                                ' this test is True exactly when the payable account differs from
                                ' principal.
                                If mutualFundInterestPayableAc = 0 Or Not mutualFundInterestPayableAc = mpremcipal Then
                                    If myAccount.DepositMaster.InterestAmount > myAccount.DepositMaster.InterestPaid And myAccount.DepositMaster.PreMatureInterest < myAccount.DepositMaster.InterestPaid And myAccount.DepositMaster.IsPreMature Then
                                        mvarTrnType = 3
                                        mvarCrDr = TransactionNatureEnum.Debit
                                    ElseIf myAccount.DepositMaster.IsPreMature Then
                                        If myAccount.DepositMaster.PreMatureInterest < myAccount.DepositMaster.InterestAmount Then
                                            mvarTrnType = 3
                                            mvarCrDr = TransactionNatureEnum.Debit
                                        Else
                                            mvarCrDr = tmpCrDr
                                            mvarTrnType = tmpTranCode
                                            If tmpCrDr = TransactionNatureEnum.DebitRenewal Then mvarTokenID = mRenewToken
                                        End If
                                    Else
                                        mvarCrDr = tmpCrDr
                                        mvarTrnType = tmpTranCode
                                        If tmpCrDr = TransactionNatureEnum.DebitRenewal Then mvarTokenID = mRenewToken
                                    End If
                                End If

                                If mvarAmount > 0 Then
                                    mvarAuto = 0 'Auto Txn
                                    insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    mvarTokenID = ""
                                    GoTo Post_ExcessIntPayable
                                Else
                                    mvarTokenID = ""
                                End If
                            End If
                        Else
                            ' Available balance is debited first by renewal: 300 available against
                            ' 1000 payable posts 300 and leaves 700 for the debit under the
                            ' incoming codes.
                            If blnMultiWithdrawal = 1 And mAvailBal > 0 Then
                                mvarCrDr = TransactionNatureEnum.DebitRenewal
                                mvarTrnType = 1
                                mvarTokenID = mRenewToken

                                If mAvailBal <= mvarInterestDebitToPayable Then
                                    mvarAmount = mAvailBal
                                    If mvarAmount > 0 Then
                                        mvarAuto = 0 'Auto Txn
                                        insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    End If
                                    mvarAmount = mvarInterestDebitToPayable - mAvailBal
                                Else
                                    mvarAmount = mvarInterestDebitToPayable
                                    If mvarAmount > 0 Then
                                        mvarAuto = 0 'Auto Txn
                                        insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    End If
                                End If
                                mvarTokenID = ""
                            Else
                                mvarAmount = mvarInterestDebitToPayable
                            End If

                        End If

                        ' The remaining payable debit goes out under the incoming nature and type,
                        ' with the renew token for renewal debits.
                        mvarCrDr = tmpCrDr
                        mvarTrnType = tmpTranCode
                        If mvarCrDr = TransactionNatureEnum.DebitRenewal Then
                            mvarTokenID = mRenewToken
                        End If
                        If mvarAmount > 0 Then
                            mvarAuto = 0 'Auto Txn
                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If
                        mvarTokenID = ""

                        ' The PL portion of payable interest is also debited from payable as type
                        ' 3.
                        If mvarInterestCreditToPL <> 0 Then
                            mvarCrDr = TransactionNatureEnum.Debit
                            mvarTrnType = 3
                            mvarAmount = mvarInterestCreditToPL
                            If mvarAmount > 0 Then
                                mvarAuto = 0 'Auto Txn
                                insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                        End If

' Excess interest payable debits are posted by renewal under pay mode 1 and as a plain debit
' otherwise.
Post_ExcessIntPayable:
                        If mvarExcessInterestDebitToPayable <> 0 Then  ' Debit entry for reversal of Pay Ac & int. Credits are made
                            If RemainAmtPayMode = 1 Then
                                mvarCrDr = TransactionNatureEnum.DebitRenewal
                                mvarTrnType = 1
                                mvarTokenID = mRenewToken

                            Else
                                mvarCrDr = TransactionNatureEnum.Debit
                                mvarTrnType = 3
                            End If

                            mvarAmount = mvarExcessInterestDebitToPayable
                            If mvarAmount > 0 Then
                                mvarAuto = 0 'Auto Txn
                                insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                            mvarTokenID = ""
                        End If
                    End If
                End If
            End If
            ' Provision credits to payable are posted as a credit on the payable account with a
            ' matching debit on the deposit, and provision debits as a debit on payable.
            If mutualFundInterestPayableAc Then
                If mvarInterestProvisionCreditToPayable <> 0 Or mvarInterestProvisionDebitToPayable <> 0 Then
                    If myAccount.GetRecord(mutualFundInterestPayableAc, Nothing, 0, 0, True, True) Then
                        mvarAcNo = mutualFundInterestPayableAc
                        mvarDepositNumber = 0
                        mvarAcType = CShort(Me(mvarAcNo))
                        mvarTrnType = 3
                        mvarLedgerNumber = myAccount.Ledger

                        If mvarInterestProvisionCreditToPayable <> 0 Then
                            mvarCrDr = TransactionNatureEnum.Credit
                            mvarAmount = mvarInterestProvisionCreditToPayable
                            mvarAuto = 0
                            mvarVoucherType = VoucherTypesEnum.CashDeposit
                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                            mvarCrDr = TransactionNatureEnum.Debit
                            mvarAcNo = TmpAcNo
                            mvarDepositNumber = TmpDepNo
                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If

                        If mvarInterestProvisionDebitToPayable <> 0 Then
                            mvarAcNo = mutualFundInterestPayableAc
                            mvarDepositNumber = 0
                            mvarCrDr = TransactionNatureEnum.Debit
                            mvarAmount = mvarInterestProvisionDebitToPayable
                            mvarAuto = 0
                            mvarVoucherType = VoucherTypesEnum.CashDeposit
                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If
                    End If
                End If
            End If
            'insert tax ENTRIES
            If mvarTaxAmount <> 0 Then
                ' Tax is credited to the TDS payable account whenever tax was taken and the
                ' account is set.
                If mutualFundTDSPayableAc Then
                    If myAccount.GetRecord(mutualFundTDSPayableAc, Nothing, 0, 0, True, True) Then
                        mvarAcNo = mutualFundTDSPayableAc
                        mvarDepositNumber = 0
                        mvarAcType = CShort(Me(mvarAcNo))
                        mvarCrDr = TransactionNatureEnum.Credit
                        mvarTrnType = 3
                        mvarAmount = mvarTaxAmount
                        mvarLedgerNumber = myAccount.Ledger
                        mvarAuto = 0
                        mvarVoucherType = VoucherTypesEnum.CashDeposit
                        insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                    End If
                End If
            End If

            'insert interest paid ENTRIES
            If mutualFundInterestPaidAc Then
                ' PL movements of interest and provisions are posted on the interest paid account:
                ' credits for credit-to-PL figures and debits for debit-to-PL figures.
                If mvarInterestCreditToPL <> 0 Or mvarInterestDebitToPL <> 0 Or mvarInterestProvisionCreditToPL <> 0 Or mvarInterestProvisionDebitToPL <> 0 Then
                    If myAccount.GetRecord(mutualFundInterestPaidAc, Nothing, 0, 0, True, True) Then
                        mvarAcNo = mutualFundInterestPaidAc
                        mvarDepositNumber = 0
                        mvarAcType = CShort(Me(mvarAcNo))
                        mvarTrnType = 3
                        mvarLedgerNumber = myAccount.Ledger
                        mvarVoucherType = VoucherTypesEnum.CashDeposit
                        If mvarInterestCreditToPL <> 0 Then
                            ' Nepal premature bulk withdrawals credit the daily-deposit premature
                            ' PL account instead, when one is found.
                            If blnIsProvPostedForDeposit And GetBankNature() = BankNatureEnum.Nepal And TmpTranType = VoucherTypesEnum.BulkDepWithCombine Then
                                LNExpAc = GetPrematurePLacForDailyDeposit(mAcType)
                                If LNExpAc <> 0 Then
                                    mvarAcNo = LNExpAc
                                End If
                            End If

                            mvarCrDr = TransactionNatureEnum.Credit
                            mvarAmount = mvarInterestCreditToPL
                            mvarAuto = 0 'Auto Txn
                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If

                        If mvarInterestDebitToPL <> 0 Then
                            mvarCrDr = TransactionNatureEnum.Debit
                            mvarAmount = mvarInterestDebitToPL
                            mvarAuto = 0 'Auto Txn
                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If

                        If mvarInterestProvisionCreditToPL <> 0 Then
                            mvarCrDr = TransactionNatureEnum.Credit
                            mvarAmount = mvarInterestProvisionCreditToPL
                            mvarAuto = 0 'Auto Txn
                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If

                        If mvarInterestProvisionDebitToPL <> 0 Then
                            mvarCrDr = TransactionNatureEnum.Debit
                            mvarAmount = mvarInterestProvisionDebitToPL
                            mvarAuto = 0 'Auto Txn
                            insertStat = InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If
                    End If
                End If
            End If
            ' Posting errors after the zero-amount check do not change this result; only the
            ' failed renewal update returns False.
            SaveDepositTransaction = True
Exit_Sub:

            ' Exit_Sub runs for normal completion, recurring installments and the failed renewal
            ' update, restoring rsMain and the original voucher type.
            rsMain = rst1

            RemitParam = Nothing

            ' FillProperties runs before the closure amount and voucher type are restored, so
            ' those two values override whatever it loaded.
            FillProperties()
            If TmpTranType = VoucherTypesEnum.CloseDeposit Then
                mvarAmount = tmpTranAmount
            End If
            mvarVoucherType = TmpTranType
            VoucherType = mvarVoucherType
            rst1 = Nothing
            Exit Function

        Catch exp As Exception
            ' Any exception is rewrapped with the method and module names and rethrown, so no
            ' partial result is returned.
            Throw LANVOVEXError(exp, "SaveDepositTransaction", g_modName)

        End Try
    End Function


End Class
