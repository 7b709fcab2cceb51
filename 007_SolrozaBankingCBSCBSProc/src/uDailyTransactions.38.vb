' Posts the ledger legs for a payment, withdrawal, renewal, claim or closure against a deposit
' account, including deposits that are overdue. SaveDepositTransactionForOverdue loads the account
' and asks its deposit master to split the amount into principal, interest, excess interest, tax
' and provision components. It then reloads the shared instance fields (account, amount, nature,
' transaction code, voucher type, particulars) and calls UpdateDailyTransaction or
' InsertUpdateRecord once per leg. Finally it updates the deposit master's running totals and
' status and saves it. Each insert reads whatever fields were set last, so step order matters, and
' the caller's amount, nature, code, token and voucher type are saved on entry and restored before
' returning.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions
Imports System.Data
Imports Solroza.Banking.CBS.DataTransfer
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.DatabaseManager

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' mIndex tells UpdateDailyTransaction which existing entry to rewrite for the main principal
    ''' or claim leg, and pExInt goes straight to CalculateValuesForTransaction. Returns False if
    ''' the account cannot be loaded, if the amount is zero or if the death-claim payable leg fails.
    ''' It returns True when an offline entry is deferred or when the full posting path ends. For
    ''' installment and closure-due vouchers it returns the deposit master's save result. Individual
    ''' insert failures elsewhere do not change the return value.
    ''' </summary>
    Public Function SaveDepositTransactionForOverdue(Optional ByVal mIndex As Integer = 0, Optional ByVal pExInt As Decimal = 0) As Boolean

        ' Holds only the result of the most recent insert or update. Several steps test it before
        ' posting the matching opposite leg. It starts False, so a branch that posted nothing also
        ' suppresses the leg that follows it.
        Dim bSaved As Boolean
        Dim mvarPrevInt As Decimal
        Dim mvarPartWithDP As Short
        Dim mRemitAcno As Double
        Dim mvarDep As Decimal
        Dim mvarIntDeposit As Double
        Dim mvarIntPaidToAc As Double
        Dim mvarIntPayToAc As Double
        Dim mvarIntDepositCredit As Boolean
        Dim bAcType As Short
        Dim mvarDepositAcName As String
        Dim mvarPrevDepositAmt As Decimal
        Dim mcurramount As Decimal
        Dim mvarODParticulars As String = ""
        ' Together with mvarMovAcNo, captures the deposit's own account and deposit number before
        ' later legs redirect mvarAcNo to GL accounts. Legs that must land back on the deposit,
        ' and the particulars text, read these copies.
        Dim mvarMovDepNo As Short
        Dim mvarPaidInstallment As Short
        Dim mvarInstAmount As Decimal
        Dim mvarDueInstMatur As Decimal
        Dim mvarMovAcNo As Double
        Dim mvarRenewAmtFromDepositAmt As Decimal
        Dim mvarRenewAmtFromIntPayable As Decimal
        Dim mvarRenewAmtOverMaturity As Decimal
        ' Starts as the caller's account, but each remittance posting reuses it to park Me.AcNo
        ' and restore it after the remittance leg changes the account.
        Dim mvarSaveAcNo As Double
        Dim RemitPara As New bRemitParameters
        Dim oAcc As CBSData.dAccounts
        Dim mvarSaveBranchCode As Integer
        Dim mvarSaveCrDr As Short
        Dim mvarNetDeposit As Decimal
        Dim mvarSaveAuto As Integer
        Dim mvarSaveTokenID As String
        Dim mvarSaveTrnType As Short
        Dim mvarSaveAmount As Decimal
        ' mvarOD receives principal legs and mvarOT receives interest, tax and excess-interest
        ' legs. Both come from the account type loaded below.
        Dim mvarOD As Double
        Dim mvarOT As Double
        Dim mvarVchType As VoucherTypesEnum
        Dim mvarPart As Decimal
        Dim mvaravlbal1 As Decimal
        Dim rsTran As DataTable = New DataTable
        Dim mvarTDSPayToAc As Double
        Dim objXmlIntDeposit As Object
        Dim sRemitList As String
        Dim objXmlTrnAmt As Object
        Dim mvarInterestCredit As Boolean
        Try
            ' rsMain is parked in rsTran and put back at CleanUp. The voucher type is copied so
            ' individual legs can switch to pay-slip or advice vouchers and still be restored.
            ' mvarInstAmount keeps the original amount, which is used to scale the currency amount
            ' whenever a leg's amount differs from it.
            rsTran = rsMain : mvarVchType = VoucherType : mvarSaveAcNo = AcNo : mvarInstAmount = Amount
            If Accounts Is Nothing Then Accounts = New bAccounts
            ' oAcc is used only for the existence checks on GL accounts before the payable,
            ' provision and TDS legs are posted.
            oAcc = New CBSData.dAccounts

            ' Loads the account, its deposit and the premature rate. On failure, message Trn0021
            ' is appended with a "|" separator and the method returns False before any leg is
            ' written.
            If Not Accounts.GetRecord(AcNo, DepositNumber, mvarPrematureRateOfInt) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0021") & "|"
                SaveDepositTransactionForOverdue = False
                Exit Function
            End If

            ' For pay-order claims paid by remittance (mode 3), the ArAccount parameter list is
            ' split on "|" into records, and the first record on "^" into fields. The third field
            ' is the remittance account, which is then loaded for this branch. Only the first
            ' record is read. If it has fewer than three fields, the index fails and the catch
            ' block rethrows the error wrapped.
            If Me.VoucherType = VoucherTypesEnum.vchPayOrderClaimPayment AndAlso RemainAmtPayMode = 3 Then
                RemitPara = New bRemitParameters
                sRemitList = RemitPara.GetList(RemittanceParam.ArAccount)
                objXmlTrnAmt = Split(sRemitList, "|")
                objXmlIntDeposit = Split(objXmlTrnAmt(0), "^")
                mRemitAcno = objXmlIntDeposit(2)
                RemitPara.GetRecord(Me.BranchCode, RemittanceParam.ArAccount, mRemitAcno)
            End If


            ' Snapshot of the caller's transaction code, token, branch, auto flag, nature and
            ' amount. The restores later in the method (nature/code after legs, token before
            ' master updates, amount for claims at CleanUp) read these copies.
            mvarSaveTrnType = Me.mvarTrnType
            mvarSaveTokenID = Me.mvarTokenID
            mvarSaveBranchCode = Me.mvarBranchCode
            mvarSaveAuto = Me.mvarAuto
            mvarSaveCrDr = Me.mvarCrDr
            mvarSaveAmount = Me.mvarAmount
            mvaravlbal1 = Me.mvarAmount
            ' An offline entry that is not being posted now returns True without computing or
            ' writing anything. It still passes through CleanUp, so rsMain and the properties are
            ' refreshed.
            If Me.mvarOffLineInd = OffLineIndEnum.OffLineInd And Me.PostOffLine = False Then
                SaveDepositTransactionForOverdue = True
            Else
                ' Claim payments always use transfer debit as their saved nature. The "> 3" tests
                ' and the nature restores below therefore treat every claim as a transfer.
                If mvarVchType = VoucherTypesEnum.vchPayOrderClaimPayment Then mvarSaveCrDr = TransactionNatureEnum.TransferDebit


                Dim bOThr As bAccountType = Accounts.AccountType

                ' For overdue deposits, mvarOT is the type's overdue interest GL, falling back to
                ' the overdue GL when that is zero. Both arms of the payable-account test choose
                ' it the same way, so the result does not depend on how the payable account is set
                ' up.
                If Accounts.DepositMaster.IsOverdue Then
                    mvarIntPayToAc = bOThr.InterestPayableAccount
                    mvarIntDeposit = bOThr.GLAccountNumber
                    mvarOD = bOThr.OverdueGLAccount
                    bAcType = bOThr.Code
                    If mvarIntPayToAc <> 0 And mvarIntPayToAc = mvarIntDeposit Or mvarIntPayToAc = 0 Then
                        If bOThr.OverdueIntGLAccount = 0 Then
                            mvarOT = bOThr.OverdueGLAccount
                        Else
                            mvarOT = bOThr.OverdueIntGLAccount
                        End If
                    Else
                        If bOThr.OverdueIntGLAccount = 0 Then
                            mvarOT = bOThr.OverdueGLAccount
                        Else
                            mvarOT = bOThr.OverdueIntGLAccount
                        End If
                    End If
                    mvarTDSPayToAc = bOThr.TDSPayableGLAccount
                    mvarIntPaidToAc = bOThr.InterestPaidAccount
                Else
                    mvarIntPayToAc = bOThr.InterestPayableAccount
                    mvarIntDeposit = bOThr.GLAccountNumber
                    mvarOD = bOThr.OverdueGLAccount
                    mvarOT = bOThr.OverdueIntGLAccount
                    mvarTDSPayToAc = bOThr.TDSPayableGLAccount
                    mvarIntPaidToAc = bOThr.InterestPaidAccount
                End If

                ' mvarInterestCredit later decides two things for partial, interest-application
                ' and adhoc withdrawals: whether the part-withdrawal shares are removed from the
                ' maturity, interest, paid and tax totals, and whether the general interest-total
                ' update runs.
                If bOThr.WithdrawalWithInterest = 1 Then
                    mvarInterestCredit = True
                Else
                    mvarInterestCredit = False
                End If

                bOThr = Nothing
                mvarDepositAcName = Accounts.Name
                With Accounts.DepositMaster

                    ' These values are pushed into the deposit master before the calculation so it
                    ' can use them. Claims set the master's excess interest to ExcessInterest
                    ' minus tax, but only when ExcessInterest is nonzero. Premature maturity or
                    ' branch-transfer payments hand the tax amount to the master.
                    If mvarVchType = VoucherTypesEnum.vchPayOrderClaimPayment Then
                        If ExcessInterest <> 0 Then .ExInterest = ExcessInterest - TaxAmount
                    ElseIf (mvarVchType = VoucherTypesEnum.vchMaturityPayment _
                    Or mvarVchType = VoucherTypesEnum.vchTransferToOtherBranch) _
                        AndAlso .IsPreMature Then
                        .TaxAmount = TaxAmount
                    End If

                    ' The split of the amount into components is worked out by the deposit master.
                    ' Every amount read in the next lines comes from this call, so it must run
                    ' after the pushes above and before any leg is posted.
                    .CalculateValuesForTransaction(mvarVchType, Me.mvarAmount, 0.0#, Accounts.CurrencyCode, pExInt, 0.0#, 0)

                    ' The components are copied into instance fields so later steps can clear or
                    ' adjust them per leg. Only the explicit assignments further down change the
                    ' master's own values.
                    mvarAmountDebitCredit = .AmountDebitCredit
                    mvarAmountDebitToAccount = .AmountDebitToAccount
                    mvarAmountDebitToOverDueAccount = .AmountDebitToOverDueAccount
                    mvarInterestCreditToPL = .InterestCreditToPL
                    mvarInterestCreditToAccount = .IntAmtCreditToAc
                    mvarInterestCreditToPayable = .InterestCreditToPayable
                    mvarInterestDebitToPayable = .InterestDebitToPayable
                    mvarInterestDebitToPL = .InterestDebitToPL
                    mvarInterestDebitToAccount = .InterestDebitToAccount
                    mvarInterestDebitToOverdueAccount = .InterestDebitToOverDueAccount
                    mvarInterestProvisionCreditToPayable = .InterestProvisionCreditToPayable
                    mvarInterestProvisionCreditToPL = .InterestProvisionCreditToPL
                    mvarInterestProvisionDebitToPayable = .InterestProvisionDebitToPayable
                    mvarInterestProvisionDebitToPL = .InterestProvisionDebitToPL
                    mvarExcessInterestCreditToAccount = .ExcessInterestCreditToAccount

                    mvarExcessInterestCreditToPayable = .ExcessInterestCreditToPayable
                    mvarExcessInterestDebitToPayable = .ExcessInterestCreditToPayable
                    mvarExcessInterestDebitToPL = .ExcessInterestDebitToPL

                    ' The three payable and P&L excess-interest components are zeroed straight
                    ' after being copied. As a result, the payable-side excess-interest legs
                    ' further down post nothing from them. Only the excess credit to account keeps
                    ' its computed value.
                    mvarExcessInterestCreditToPayable = 0
                    mvarExcessInterestDebitToPayable = 0
                    mvarExcessInterestDebitToPL = 0

                    ' Claims take the caller's tax amount and clear the interest credits and the
                    ' payable and P&L interest debits, both in the fields and in the master. This
                    ' keeps the general interest legs from firing for a claim, which is instead
                    ' settled through the renewal and pay-mode legs.
                    If mvarVchType = VoucherTypesEnum.vchPayOrderClaimPayment Then
                        mvarTaxAmount = TaxAmount
                        .IntAmtCreditToAc = 0
                        .InterestCreditToPayable = 0
                        mvarInterestCreditToAccount = 0
                        mvarInterestDebitToPayable = 0
                        mvarInterestDebitToPL = 0
                        .InterestDebitToPL = 0
                    ElseIf mvarVchType = VoucherTypesEnum.vchMaturityPayment _
                        Or (mvarVchType = VoucherTypesEnum.vchTransferToOtherBranch) Then

                        mvarTaxAmount = TaxAmount

                        ' For matured deposits, the tax is netted from the master's excess
                        ' interest only when it is nonzero and below the current ExcessInterest.
                        ' Example: ExInterest 500, tax 50, ExcessInterest 500 gives 450. A tax of
                        ' 600 leaves the full 500.
                        If .IsMatured Then
                            If TaxAmount <> 0 And TaxAmount < ExcessInterest Then
                                ExcessInterest = .ExInterest - TaxAmount
                            Else
                                ExcessInterest = .ExInterest
                            End If
                        End If
                    Else
                        ' Vouchers other than claims, maturity and branch transfer use the tax the
                        ' master computed.
                        mvarTaxAmount = .TaxAmount
                    End If

                    mvarDep = .DepositAmount
                    mvarPart = .PartWithdrawal

                    ' For matured maturity or transfer payments, the net payable includes excess
                    ' interest after tax. Example: net payable 10,000, excess 450, tax 50 gives
                    ' 10,400. This figure becomes the closing amount when the deposit is marked
                    ' closed.
                    If mvarVchType = VoucherTypesEnum.vchMaturityPayment And .IsMatured Then
                        mvarNetDeposit = .NetDepositPayableAmt + ExcessInterest - TaxAmount
                    ElseIf mvarVchType = VoucherTypesEnum.vchTransferToOtherBranch And .IsMatured Then
                        mvarNetDeposit = .NetDepositPayableAmt + ExcessInterest - TaxAmount
                    Else
                        mvarNetDeposit = .NetDepositPayableAmt
                    End If
                    mvarRenewAmtFromIntPayable = .RenewAmtFromIntPayable
                    mvarRenewAmtFromDepositAmt = .RenewAmtFromDepositAmt
                    mvarRenewAmtOverMaturity = .RenewAmtOverMaturity

                    ' For payouts that are not claims, with a saved nature above 3: if the branch
                    ' pays interest after maturity or holiday interest, ExcessInterest becomes the
                    ' computed payable excess. A saved nature of 4 then selects pay mode 1. Any
                    ' other nature selects mode 2, with the remaining amount sent to mvarOT.
                    ' Without either setting, no excess interest is paid.
                    If mvarVchType <> VoucherTypesEnum.vchPayOrderClaimPayment _
                       And mvarSaveCrDr > 3 Then
                        If Accounts.AccountTypeBranch.InterestAfterMaturity = 1 Or Accounts.AccountTypeBranch.HolidayInterest = 1 Then
                            ExcessInterest = .ExcessInterestCreditToPayable
                            If mvarSaveCrDr = 4 Then
                                RemainAmtPayMode = 1
                            Else
                                RemainAmtPayMode = 2 : RemainAmtAcNo = mvarOT
                            End If
                        Else
                            ExcessInterest = 0
                        End If
                    End If
                    mvarMovAcNo = Me.AcNo
                    mvarMovDepNo = Me.DepositNumber

                    ' A zero amount appends message Trn0276 and returns False. This exit leaves
                    ' directly from the Try block, so the CleanUp steps do not run, although the
                    ' Finally block still releases oAcc.
                    If mvarAmount = 0 Then ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0276") : SaveDepositTransactionForOverdue = False : Exit Function

                    ' The principal leg is written only for natures above 3 and never for death
                    ' claims against a pay order. Those claims are handled entirely as interest
                    ' further down.
                    If (mvarVchType <> VoucherTypesEnum.vchDeathClaimAgainPayOrder) And mvarCrDr > 3 Then

                        If mvarVchType = VoucherTypesEnum.vchPayOrderClaimPayment Then

                            ' Claim where the amount returned is no more than the part renewed
                            ' from principal. The entry at mIndex is rewritten as the renewal
                            ' debit on mvarOD. The currency amount drops by the difference times
                            ' the rate. Example: original 10,000, renewal 8,000, rate 1 lowers it
                            ' by 2,000.
                            If mvarAmountDebitCredit <= mvarRenewAmtFromDepositAmt Then

                                mvarAmount = mvarRenewAmtFromDepositAmt
                                mvarCrDr = mvarSaveCrDr
                                mvarParticulars = "Deposit Amt. trnsf. to new deposit"
                                mvarAcNo = mvarOD
                                If mvarAmount <> (mvarInstAmount) Then
                                    mvarCurrencyAmount = mvarCurrencyAmount - ((mvarInstAmount - mvarAmount) * mvarCurrencyRate)
                                End If
                                SaveDepositTransactionForOverdue = UpdateDailyTransaction(mIndex)

                                ' Any positive portion handed back gets its own debit on mvarOD,
                                ' in cash for mode 1 and by transfer otherwise. Mode 2 then
                                ' credits RemainAmtAcNo, and mode 3 credits the remittance account
                                ' through an internal advice. Mode 1 posts only the debit, because
                                ' the cash leaves the counter.
                                If mvarAmountDebitCredit > 0 And mvarAmountDebitCredit < mvarRenewAmtFromDepositAmt Then

                                    mvarAmount = mvarAmountDebitCredit
                                    mvarParticulars = "Part of Deposit Amt. Given Back - Dep. Amt = " & mvarAmountDebitCredit
                                    If RemainAmtPayMode = 1 Then
                                        mvarTrnType = TransactionCodeEnum.Cash
                                        mvarCrDr = TransactionNatureEnum.CashDebit
                                    Else
                                        mvarTrnType = TransactionCodeEnum.Transfer
                                        mvarCrDr = TransactionNatureEnum.TransferDebit
                                    End If
                                    mvarAcNo = mvarOD
                                    mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                    bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)

                                    If bSaved Then
                                        If RemainAmtPayMode = 2 Then
                                            mvarParticulars = "Part of Deposit Amt. Rec. on renewal = " & mvarAmountDebitCredit
                                            mvarCrDr = TransactionNatureEnum.TransferCredit
                                            mvarTrnType = TransactionCodeEnum.Transfer
                                            mvarAcNo = RemainAmtAcNo
                                            mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                            bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                        ElseIf RemainAmtPayMode = 3 Then
                                            ' Remittance legs change the account and voucher type.
                                            ' Me.AcNo is therefore saved first and restored
                                            ' afterwards, and the voucher type is reset to pay
                                            ' slip so the next legs are unaffected.
                                            mvarSaveAcNo = Me.AcNo
                                            mvarParticulars = "Part of Deposit Amt. Rec. on renewal = " & mvarAmountDebitCredit
                                            mvarCrDr = TransactionNatureEnum.TransferCredit
                                            mvarTrnType = TransactionCodeEnum.Transfer
                                            mvarAcNo = mRemitAcno
                                            mvarVoucherType = VoucherTypesEnum.vchIntAdvice
                                            ' RemitDetails is filled so the advice voucher carries
                                            ' an account, signatures and fixed internal remarks.
                                            ' The operator is used for both signatures.
                                            With RemitDetails
                                                .Acno = mvarAcNo
                                                .AuthoriseSign1 = Me.Operator_Renamed
                                                .AuthoriseSign2 = Me.Operator_Renamed
                                                .BCRemarks = "Auto vch for Payment of Deposit Payment"
                                                .Favouring = "Auto vch for Payment of Deposit Payment"
                                                .RemmiterName = "Internal Voucher"
                                            End With
                                            bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                            mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                            Me.AcNo = mvarSaveAcNo

                                        End If
                                    End If

                                End If

                            Else
                                ' The amount returned exceeds the renewal part. The returned
                                ' portion rewrites the entry at mIndex as a cash leg with the
                                ' saved nature. Its credit is then posted according to the pay
                                ' mode.
                                If mvarAmountDebitCredit > 0 Then
                                    mvarAmount = mvarAmountDebitCredit
                                    mvarParticulars = "Part of Deposit Amt. Given Back - Dep. Amt = " & mvarAmountDebitCredit
                                    mvarCrDr = mvarSaveCrDr
                                    mvarTrnType = TransactionCodeEnum.Cash
                                    mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                    If mvarAmount <> (mvarInstAmount) Then
                                        mvarCurrencyAmount = mvarCurrencyAmount - ((mvarInstAmount - mvarAmount) * mvarCurrencyRate)
                                    End If
                                    bSaved = UpdateDailyTransaction(mIndex)
                                    mvarAmount = mvarAmountDebitCredit
                                    If bSaved Then
                                        If RemainAmtPayMode = 2 Then
                                            mvarParticulars = "Part of Deposit Amt. Rec. on renewal = " & mvarAmountDebitCredit
                                            mvarCrDr = TransactionNatureEnum.TransferCredit
                                            mvarTrnType = TransactionCodeEnum.Transfer
                                            mvarAcNo = RemainAmtAcNo
                                            mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                            bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                        ElseIf RemainAmtPayMode = 3 Then
                                            mvarSaveAcNo = Me.AcNo
                                            mvarAcNo = mRemitAcno
                                            mvarAmount = mvarAmountDebitCredit
                                            mvarParticulars = "Part of Deposit Amt. Given Back - Dep. Amt = " & mvarAmountDebitCredit
                                            mvarCrDr = TransactionNatureEnum.TransferCredit
                                            mvarTrnType = TransactionCodeEnum.Transfer
                                            mvarVoucherType = VoucherTypesEnum.vchIntAdvice
                                            With RemitDetails
                                                .Acno = mvarAcNo
                                                .AuthoriseSign1 = Me.Operator_Renamed
                                                .AuthoriseSign2 = Me.Operator_Renamed
                                                .BCRemarks = "Auto vch for Payment of Deposit Payment"
                                                .Favouring = "Auto vch for Payment of Deposit Payment"
                                                .RemmiterName = "Internal Voucher"
                                            End With
                                            bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                            mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                            Me.AcNo = mvarSaveAcNo
                                        End If
                                    End If
                                End If
                                ' If the previous leg succeeded, the caller's full original amount
                                ' is posted against the deposit itself as the transfer to the new
                                ' deposit. When nothing was returned, bSaved is still False and
                                ' this leg is not written.
                                If bSaved Then
                                    mvarAmount = mvarSaveAmount : mvarParticulars = "Deposit Amt. trnsf. to new deposit" : mvarAcNo = mvarMovAcNo : mvarDepositNumber = mvarMovDepNo : mvarCrDr = TransactionNatureEnum.TransferDebit : mvarTrnType = TransactionCodeEnum.Cash
                                    mvarVoucherType = VoucherTypesEnum.vchPaySlip : bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                End If
                            End If
                        Else
                            ' For every other payout, the principal (AmountDebitCredit) is debited
                            ' from mvarOD by rewriting the entry at mIndex, with particulars built
                            ' as "account\deposit".
                            mvarAmount = mvarAmountDebitCredit : mvarAcNo = mvarOD
                            mvarParticulars = "Deposit Payment For A/c " & mvarMovAcNo & "\" & mvarMovDepNo
                            Dim iPreMatureForAc As Boolean
                            Dim sPreMatureRateOfInt As Single
                            Dim iPreMatureMonths As Short
                            Dim iPreMatureDays As Short
                            iPreMatureForAc = False

                            ' Premature maturity, partial-maturity or transfer payments append the
                            ' new rate, months and days to the particulars and cut the text to 100
                            ' characters. The plain text is kept in mvarODParticulars and put back
                            ' after the rewrite, so later legs such as TDS do not repeat the rate
                            ' details.
                            If mvarVchType = VoucherTypesEnum.vchPartialMatured Or mvarVchType = VoucherTypesEnum.vchMaturityPayment _
                                Or mvarVchType = VoucherTypesEnum.vchTransferToOtherBranch Then
                                iPreMatureForAc = .IsPreMature

                                If iPreMatureForAc Then
                                    If mvarParticulars <> "" Then
                                        mvarODParticulars = mvarParticulars
                                    Else
                                        mvarODParticulars = mvarAcNo & "/" & mvarDepositNumber
                                    End If

                                    sPreMatureRateOfInt = .PreMatureInterestRate
                                    iPreMatureMonths = .PreMatureMonths
                                    iPreMatureDays = .PreMatureDays
                                    mvarParticulars = Left(mvarParticulars & " New Rate@" & sPreMatureRateOfInt & "% PRD Months(" & iPreMatureMonths & "),Days(" & iPreMatureDays & ")", 100)
                                End If

                            End If

                            If mvarAmount <> (mvarInstAmount) Then
                                mvarCurrencyAmount = mvarCurrencyAmount - ((mvarInstAmount - mvarAmount) * mvarCurrencyRate)
                            End If
                            ' The result of this rewrite is not checked, and the method continues
                            ' to the interest legs whatever it returns.
                            UpdateDailyTransaction(mIndex)
                            If iPreMatureForAc Then mvarParticulars = mvarODParticulars
                        End If

                    End If

                    ' A death claim against a pay order treats the whole amount as interest owed
                    ' from payable and account, with no principal. With a separate payable
                    ' account, the entry at mIndex is rewritten as a transfer debit. If that
                    ' fails, Trn0282 is reported and control jumps to CleanUp, so state is still
                    ' restored. The account-side interest debit is then cleared so it is not
                    ' posted again below.
                    If mvarVchType = VoucherTypesEnum.vchDeathClaimAgainPayOrder Then
                        mvarInterestDebitToPayable = mvarAmount : mvarInterestDebitToAccount = mvarAmount : mvarAmountDebitCredit = 0
                        If mvarIntPayToAc <> 0 And mvarIntPayToAc <> mvarIntDeposit Then
                            mvarTrnType = TransactionCodeEnum.olddeposit
                            mvarCrDr = TransactionNatureEnum.TransferDebit
                            bSaved = UpdateDailyTransaction(mIndex)
                            If bSaved = False Then
                                SaveDepositTransactionForOverdue = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0282")
                                GoTo CleanUp
                            End If
                            mvarTrnType = mvarSaveTrnType
                            mvarCrDr = mvarSaveCrDr
                            mvarInterestDebitToAccount = 0
                        Else
                            mvarInterestDebitToAccount = 0
                        End If
                    End If

                    ' When there is no separate payable account (zero, or the same as the deposit
                    ' GL), the payable components are dropped. Interest is then settled through
                    ' the account-side amounts only.
                    If mvarIntPayToAc = 0 Or mvarIntPayToAc = mvarIntDeposit Then mvarInterestCreditToPayable = 0 : mvarInterestDebitToPayable = 0

                    ' Claims with a renewal amount from interest payable first post it as a
                    ' transfer debit on mvarOT toward the new deposit. The amount for the next leg
                    ' is then taken from the payable debit.
                    If mvarVchType = VoucherTypesEnum.vchPayOrderClaimPayment Then
                        If mvarRenewAmtFromIntPayable > 0 Then
                            mvarDueInstMatur = mvarAmount
                            mvarAmount = mvarRenewAmtFromIntPayable
                            mvarCrDr = TransactionNatureEnum.TransferDebit
                            mvarTrnType = TransactionCodeEnum.Transfer
                            mvarVoucherType = VoucherTypesEnum.vchPaySlip

                            If mvarIntPayToAc = 0 Then
                                mvarAcNo = mvarOT
                            Else
                                mvarAcNo = mvarOT
                            End If
                            mvarParticulars = "Trsf. from Int.Payable to new FD"
                            bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)

                            mvarAmount = mvarDueInstMatur - mvarRenewAmtFromIntPayable

                            mvarAmount = mvarInterestDebitToPayable

                            ' If the payable debit is zero, the account-side interest debit is
                            ' used, less any part withdrawals, and floored at zero. Example:
                            ' interest 1,200 and withdrawals 300 give 900. Withdrawals of 1,500
                            ' give 0, and no leg is posted.
                            If mvarAmount = 0 And mvarInterestDebitToAccount > 0 Then
                                mvarAmount = mvarInterestDebitToAccount

                                If .PartWithdrawal <> 0 Then
                                    mvarAmount = mvarAmount - .PartWithdrawal

                                    If mvarAmount < 0 Then
                                        mvarAmount = 0
                                    End If

                                End If

                            End If

                            ' Cash mode debits mvarOT in cash and transfer mode debits it by
                            ' transfer. Mode 3 keeps the transfer debit set for the renewal leg.
                            ' The code is the literal 1 for cash natures and 3 otherwise. The
                            ' opposite credit follows only if this debit saved.
                            If mvarAmount <> 0 Then

                                If RemainAmtPayMode = 1 Then
                                    mvarCrDr = TransactionNatureEnum.CashDebit
                                ElseIf RemainAmtPayMode = 2 Then
                                    mvarCrDr = TransactionNatureEnum.TransferDebit
                                End If
                                If mvarCrDr = TransactionNatureEnum.CashCredit Or mvarCrDr = TransactionNatureEnum.CashDebit Then
                                    mvarTrnType = 1
                                Else
                                    mvarTrnType = 3
                                End If

                                mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                If mvarIntPayToAc = 0 Then
                                    mvarAcNo = mvarOT
                                Else
                                    mvarAcNo = mvarOT
                                End If
                                mvarParticulars = "Trsf. from Int.Payable "
                                bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)

                                If bSaved Then
                                    If RemainAmtPayMode = 2 Then
                                        mvarCrDr = TransactionNatureEnum.TransferCredit
                                        mvarTrnType = TransactionCodeEnum.Transfer
                                        mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                        mvarAcNo = RemainAmtAcNo
                                        mvarParticulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0669"), CStr(mvarMovAcNo), CStr(mvarMovDepNo))
                                        bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    ElseIf RemainAmtPayMode = 3 Then
                                        mvarSaveAcNo = Me.AcNo
                                        mvarCrDr = TransactionNatureEnum.TransferCredit
                                        mvarTrnType = TransactionCodeEnum.Transfer
                                        mvarVoucherType = VoucherTypesEnum.vchIntAdvice
                                        mvarAcNo = mRemitAcno
                                        mvarParticulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0669"), CStr(mvarMovAcNo), CStr(mvarMovDepNo))
                                        With RemitDetails
                                            .Acno = mvarAcNo
                                            .AuthoriseSign1 = Me.Operator_Renamed
                                            .AuthoriseSign2 = Me.Operator_Renamed
                                            .BCRemarks = "Auto vch for Payment from Int. Payable"
                                            .Favouring = "Auto vch for Payment from Int. Payable"
                                            .RemmiterName = "Internal Voucher"
                                        End With
                                        If mvarAmount <> 0 Then bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                        mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                        Me.AcNo = mvarSaveAcNo
                                    End If
                                End If

                            End If

                            ' When the interest just paid is below the excess interest, a transfer
                            ' debit is posted on the deposit itself as interest application. It
                            ' needs a payable debit, or a nonzero amount together with a separate
                            ' payable account.
                            If mvarAmount < ExcessInterest And ExcessInterest <> 0 Then

                                If mvarInterestDebitToPayable > 0 Or (mvarAmount <> 0 And mvarIntPayToAc <> 0 _
                                     And mvarIntPayToAc <> mvarIntDeposit) Then
                                    If mvarInterestDebitToPayable <> 0 Then mvarAmount = mvarInterestDebitToPayable
                                    mvarCrDr = TransactionNatureEnum.TransferDebit
                                    mvarTrnType = TransactionCodeEnum.olddeposit

                                    mvarAcNo = mvarMovAcNo
                                    mvarDepositNumber = mvarMovDepNo
                                    mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                    mvarParticulars = "Trsf. of Int.Application"
                                    bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                End If

                            End If

                        Else
                            ' Payouts other than claims follow the same pattern without a renewal
                            ' leg: payable debit, or else account interest net of withdrawals,
                            ' paid from mvarOT per pay mode.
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

                            If mvarAmount <> 0 Then

                                If RemainAmtPayMode = 1 Then
                                    mvarCrDr = TransactionNatureEnum.CashDebit
                                ElseIf RemainAmtPayMode = 2 Then
                                    mvarCrDr = TransactionNatureEnum.TransferDebit
                                End If
                                If mvarCrDr = TransactionNatureEnum.CashCredit Or mvarCrDr = TransactionNatureEnum.CashDebit Then
                                    mvarTrnType = 1
                                Else
                                    mvarTrnType = 3
                                End If
                                mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                If mvarIntPayToAc = 0 Then
                                    mvarAcNo = mvarOT
                                Else
                                    mvarAcNo = mvarOT
                                End If
                                mvarParticulars = "Trsf. from Int.Payable "
                                bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)

                                If bSaved Then
                                    If RemainAmtPayMode = 2 Then
                                        mvarCrDr = TransactionNatureEnum.TransferCredit
                                        mvarTrnType = TransactionCodeEnum.Transfer
                                        mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                        mvarAcNo = RemainAmtAcNo
                                        ' The deposit number is cleared because RemainAmtAcNo is
                                        ' an ordinary account, not a deposit.
                                        mvarDepositNumber = 0
                                        mvarParticulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0669"), CStr(mvarMovAcNo), CStr(mvarMovDepNo))
                                        bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    ElseIf RemainAmtPayMode = 3 Then
                                        mvarSaveAcNo = Me.AcNo
                                        mvarCrDr = TransactionNatureEnum.TransferCredit
                                        mvarTrnType = TransactionCodeEnum.Transfer
                                        mvarVoucherType = VoucherTypesEnum.vchIntAdvice
                                        mvarAcNo = mRemitAcno
                                        mvarParticulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0669"), CStr(mvarMovAcNo), CStr(mvarMovDepNo))
                                        With RemitDetails
                                            .Acno = mvarAcNo
                                            .AuthoriseSign1 = Me.Operator_Renamed
                                            .AuthoriseSign2 = Me.Operator_Renamed
                                            .BCRemarks = "Auto vch for Payment from Int. Payable"
                                            .Favouring = "Auto vch for Payment from Int. Payable"
                                            .RemmiterName = "Internal Voucher"
                                        End With
                                        If mvarAmount <> 0 Then bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                        mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                        Me.AcNo = mvarSaveAcNo

                                    End If
                                End If

                            End If

                            ' The amount is recomputed, this time including the renewal from
                            ' payable. If the total is zero and there is no separate payable
                            ' account, it stays zero. Otherwise the account interest net of
                            ' withdrawals is used, floored at zero.
                            mvarAmount = mvarInterestDebitToPayable + mvarRenewAmtFromIntPayable

                            If mvarAmount = 0 Then
                                mvarAmount = mvarInterestDebitToAccount

                                If mvarIntPayToAc = 0 Or mvarIntPayToAc = mvarIntDeposit Then
                                    mvarAmount = 0
                                ElseIf .PartWithdrawal <> 0 Then
                                    mvarAmount = mvarAmount - .PartWithdrawal
                                    If mvarAmount < 0 Then
                                        mvarAmount = 0
                                    End If

                                End If

                            End If

                            ' Outside cash mode, a nonzero amount below the excess interest is
                            ' debited from the deposit. The code is olddeposit when a separate
                            ' payable account exists and transfer otherwise. In cash mode the same
                            ' leg needs the separate payable account, so its code is always
                            ' olddeposit.
                            If RemainAmtPayMode <> 1 Then
                                If mvarAmount < ExcessInterest And ExcessInterest <> 0 Then
                                    If mvarAmount <> 0 Then
                                        mvarCrDr = TransactionNatureEnum.TransferDebit
                                        If mvarIntPayToAc <> 0 And mvarIntPayToAc <> mvarIntDeposit Then
                                            mvarTrnType = TransactionCodeEnum.olddeposit
                                        Else
                                            mvarTrnType = TransactionCodeEnum.Transfer
                                        End If
                                        mvarAcNo = mvarMovAcNo
                                        mvarDepositNumber = mvarMovDepNo
                                        mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                        mvarParticulars = "Trsf. of Int.Application"
                                        bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    End If
                                End If
                            Else
                                If (mvarIntPayToAc <> 0 And mvarIntPayToAc <> mvarIntDeposit) And mvarAmount <> 0 And mvarAmount < ExcessInterest Then
                                    If mvarAmount < ExcessInterest And ExcessInterest <> 0 Then
                                        mvarCrDr = TransactionNatureEnum.TransferDebit
                                        If mvarIntPayToAc <> 0 And mvarIntPayToAc <> mvarIntDeposit Then
                                            mvarTrnType = TransactionCodeEnum.olddeposit
                                        Else
                                            mvarTrnType = TransactionCodeEnum.Transfer
                                        End If
                                        mvarAcNo = mvarMovAcNo
                                        mvarDepositNumber = mvarMovDepNo
                                        mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                        mvarParticulars = "Trsf. of Int.Application"
                                        bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    End If
                                End If
                            End If
                        End If

                    End If

                    ' From here on, every generated leg is posted with the auto flag cleared.
                    mvarAuto = 0

                    ' Installment and closure-due payments only update the deposit master; no
                    ' further ledger legs are written. mcurramount is the expected deposit, due
                    ' installments times installment amount. Whole installments paid are added.
                    ' Example: 2,500 against an installment of 1,000 adds 2. A zero installment
                    ' amount skips the division.
                    If mvarVchType = VoucherTypesEnum.vchClosureDuePayment Or mvarVchType = VoucherTypesEnum.vchInstallmentPayment Then
                        mvarPaidInstallment = .PaidInstallment
                        mvarPrevDepositAmt = .DepositAmount
                        mcurramount = .DueInstallament * .InstallmentAmount


                        If (mvarVchType = VoucherTypesEnum.vchClosureDuePayment) Then
                            .DepositAmount = .DepositAmount + mvarAmount
                        End If
                        If .InstallmentAmount <> 0 Then
                            .PaidInstallment = .PaidInstallment + Int(mvarAmount / .InstallmentAmount)
                        End If

                        ' A closure-due payment on or after maturity raises the maturity amount by
                        ' the part that takes the deposit above the expected total. Example:
                        ' previous 9,000, expected 10,000, paid 1,500 adds 500. A deposit already
                        ' above the expected total adds the whole payment.
                        If mvarVchType = VoucherTypesEnum.vchClosureDuePayment Then
                            If CDate(mvarTrnDate) >= CDate(.MaturityDate) Then
                                If mvarPrevDepositAmt > mcurramount Then
                                    .MaturityAmount = .MaturityAmount + mvarAmount
                                ElseIf (mvarPrevDepositAmt + mvarAmount) > mcurramount Then
                                    .MaturityAmount = .MaturityAmount + (mvarPrevDepositAmt + mvarAmount - mcurramount)
                                End If
                            End If
                        End If
                        .InstallmentPaidDate = mvarTrnDate
                        .PenalAmount = .PenalAmount + .LateInstallmentCharges

                        ' Late installment charges are added to the penalty, and the master's save
                        ' result becomes the return value. The remaining legs and the closing
                        ' logic are skipped.
                        SaveDepositTransactionForOverdue = .InsertUpdateRecord(DataUpdateEnum.Update)
                    Else
                        ' The token is cleared so generated legs are not tied to the caller's
                        ' token. It is restored before the master is updated.
                        mvarTokenID = ""
                        ' TDS is debited twice: by transfer from mvarOT, and as olddeposit on the
                        ' deposit itself. For a premature deposit where premature interest exceeds
                        ' booked interest and the tax exceeds a nonzero principal debit, only the
                        ' difference is posted. Example: tax 300 and debit 100 give 200. Both arms
                        ' of the payable test post the same pair.
                        If mvarTaxAmount <> 0 Then
                            mvarCrDr = TransactionNatureEnum.TransferDebit
                            mvarParticulars = "TDS Amount For A/c " & mvarMovAcNo & "\" & mvarMovDepNo
                            If .IsPreMature Then
                                If .PreMatureInterest > .InterestAmount And mvarTaxAmount > mvarAmountDebitToAccount And mvarAmountDebitToAccount <> 0 Then
                                    mvarAmount = mvarTaxAmount - mvarAmountDebitToAccount
                                Else
                                    mvarAmount = mvarTaxAmount
                                End If

                            Else
                                mvarAmount = mvarTaxAmount
                            End If
                            mvarAuto = 0
                            mvarVoucherType = VoucherTypesEnum.vchInterestTaxPayment
                            If mvarIntPayToAc = 0 Or mvarIntPayToAc = mvarIntDeposit Then
                                mvarAcNo = mvarOT
                                mvarDepositNumber = 0
                                mvarTrnType = TransactionCodeEnum.Transfer
                                bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                mvarAcNo = mvarMovAcNo
                                mvarDepositNumber = mvarMovDepNo
                                mvarTrnType = TransactionCodeEnum.olddeposit
                                bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                            Else
                                mvarAcNo = mvarOT
                                mvarTrnType = TransactionCodeEnum.Transfer
                                mvarDepositNumber = 0
                                bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                mvarAcNo = mvarMovAcNo
                                mvarDepositNumber = mvarMovDepNo
                                mvarTrnType = TransactionCodeEnum.olddeposit
                                bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                            ' Voucher type and particulars are restored after TDS.
                            ' mvarODParticulars stays empty unless the premature branch filled it,
                            ' so the particulars may be blank for the following legs.
                            mvarVoucherType = mvarVchType
                            mvarParticulars = mvarODParticulars
                        End If


                        ' The overdue flag is kept so that the whole payable section further down
                        ' is skipped for overdue deposits.
                        mvarIntDepositCredit = .IsOverdue
                        ' Interest credited on this transaction goes to mvarOT when there is no
                        ' separate payable account. Otherwise it goes to the deposit with the
                        ' olddeposit code, followed by a second credit of the same amount on
                        ' mvarOT.
                        If mvarInterestCreditToAccount <> 0 Then
                            If mvarIntPayToAc = 0 Or mvarIntPayToAc = mvarIntDeposit Then
                                mvarAcNo = mvarOT
                                mvarTrnType = TransactionCodeEnum.Transfer
                            Else
                                mvarAcNo = mvarMovAcNo : mvarDepositNumber = mvarMovDepNo : mvarTrnType = TransactionCodeEnum.olddeposit
                            End If
                            mvarCrDr = TransactionNatureEnum.TransferCredit : mvarAmount = mvarInterestCreditToAccount : mvarAuto = 0 : mvarVoucherType = VoucherTypesEnum.vchPaySlip : mvarParticulars = "Interest Amount " & mvarMovAcNo & "\" & mvarMovDepNo
                            bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)

                            mvarAuto = 0
                            If mvarIntPayToAc = 0 Or mvarIntPayToAc = mvarIntDeposit Then
                            Else
                                mvarAcNo = mvarOT
                                mvarTrnType = TransactionCodeEnum.Transfer
                                bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                            mvarTrnType = TransactionCodeEnum.Transfer
                            mvarVoucherType = mvarVchType
                        End If
                        ' For payouts other than claims, interest debited to the account is posted
                        ' net of what the calculation credited back to P&L. When GetBankNature
                        ' returns 16, tax is also subtracted. Example: 1,000 debit, 200 to P&L, 50
                        ' tax gives 750, or 800 for other natures.
                        If mvarInterestDebitToAccount <> 0 Then
                            If mvarVchType <> VoucherTypesEnum.vchPayOrderClaimPayment Then
                                If GetBankNature() = 16 Then
                                    mvarAmount = mvarInterestDebitToAccount - mvarInterestCreditToPL - TaxAmount
                                Else
                                    mvarAmount = mvarInterestDebitToAccount - mvarInterestCreditToPL
                                End If


                                mvarParticulars = "Interest Amount " & mvarMovAcNo & "\" & mvarMovDepNo
                                ' Without a separate payable account, a premature deposit whose
                                ' booked interest exceeds the interest paid, and whose premature
                                ' interest is below it, uses a transfer debit. Otherwise it uses
                                ' the caller's nature and code. With a separate payable account, a
                                ' transfer debit is always used. The account is mvarOT in every
                                ' case.
                                If mvarIntPayToAc = 0 Or mvarIntPayToAc = mvarIntDeposit Then
                                    mvarAcNo = mvarOT
                                    If .InterestAmount > .InterestPaid And Accounts.DepositMaster.PreMatureInterest < .InterestPaid And .IsPreMature Then
                                        mvarTrnType = TransactionCodeEnum.Transfer
                                        mvarCrDr = TransactionNatureEnum.TransferDebit
                                    Else
                                        mvarTrnType = mvarSaveTrnType
                                        mvarCrDr = mvarSaveCrDr
                                    End If
                                Else
                                    mvarAcNo = mvarOT
                                    mvarTrnType = TransactionCodeEnum.Transfer
                                    mvarCrDr = TransactionNatureEnum.TransferDebit
                                End If

                                ' If the P&L share exceeds the debit, the full debit is posted
                                ' instead and the P&L reversal leg is skipped. Example: 100 debit,
                                ' 150 to P&L gives -50, so 100 is posted.
                                If mvarAmount < 0 Then

                                    mvarAmount = mvarInterestDebitToAccount

                                    If mvarAmount > 0 Then
                                        mvarAuto = 0
                                        mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                        mvarParticulars = "Interest Amount for A/c " & mvarMovAcNo & "\" & mvarMovDepNo
                                        bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                        mvarVoucherType = mvarVchType
                                        GoTo RoundInterestDebitToAccount
                                    End If

                                End If


                                If mvarAmount > 0 Then
                                    mvarAuto = 0
                                    mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                    bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    mvarVoucherType = mvarVchType
                                End If
                                ' The share credited to P&L is posted as a transfer debit on the
                                ' same account. The olddeposit code is kept if it was set.
                                ' Particulars are cleared afterwards.
                                If mvarInterestCreditToPL <> 0 Then
                                    mvarCrDr = TransactionNatureEnum.TransferDebit : If mvarTrnType <> TransactionCodeEnum.olddeposit Then mvarTrnType = TransactionCodeEnum.Transfer
                                    mvarParticulars = "Int Rev to PL" : mvarAmount = mvarInterestCreditToPL
                                    If mvarAmount > 0 Then
                                        mvarAuto = 0
                                        mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                        bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                        mvarVoucherType = mvarVchType
                                    End If
                                    mvarParticulars = ""
                                End If
                            End If
                        End If
RoundInterestDebitToAccount:
                        ' Any computed principal debit to account is posted with the PenPayable
                        ' code on whichever account mvarAcNo last held.
                        If mvarAmountDebitToAccount <> 0 Then
                            mvarCrDr = TransactionNatureEnum.TransferDebit : mvarTrnType = TransactionCodeEnum.PenPayable : mvarAmount = mvarAmountDebitToAccount
                            If mvarAmount > 0 Then
                                mvarAuto = 0
                                mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                mvarVoucherType = mvarVchType
                            End If
                        End If
                        ' The caller's nature, code, token and voucher type are restored before
                        ' the deposit master's totals are touched.
                        mvarCrDr = mvarSaveCrDr : mvarTrnType = mvarSaveTrnType : mvarTokenID = mvarSaveTokenID : mvarVoucherType = mvarVchType

                        ' A death claim adds the original amount to interest paid. Partial,
                        ' interest-application and adhoc withdrawals remove the part-withdrawal
                        ' shares only when interest is credited on withdrawal. They then count one
                        ' more withdrawal and add the original amount.
                        If Me.VoucherType = VoucherTypesEnum.vchDeathClaimAgainPayOrder Then
                            .InterestPaidDate = mvarTrnDate
                            .InterestPaid = .InterestPaid + mvarSaveAmount
                        ElseIf Me.VoucherType = VoucherTypesEnum.vchPartialWithdrawal Or Me.VoucherType = VoucherTypesEnum.vchInterestApplicationWithdrawal Or Me.VoucherType = VoucherTypesEnum.vchAdhocWithdrawal Then
                            If mvarInterestCredit = False Then
                            Else
                                .MaturityAmount = .MaturityAmount - .PartWithrawalMaturity : .InterestAmount = .InterestAmount - .PartWithdrawalDue : .InterestPaid = .InterestPaid - .PartWithdrawalPaid : .CummulativeTax = .CummulativeTax - .PartWithdrawalTax
                            End If
                            mvarAmount = mvarSaveAmount
                            .PartWithdrawalTotal = .PartWithdrawalTotal + 1
                            .PartWithdrawal = .PartWithdrawal + mvarAmount
                            .PartWithdrawalDate = mvarTrnDate
                        End If

                        ' And binds tighter than Or here. This block therefore runs for any
                        ' voucher other than those three withdrawals, and for all vouchers when
                        ' interest is not credited on withdrawal.
                        If mvarVchType <> VoucherTypesEnum.vchInterestApplicationWithdrawal And mvarVchType <> VoucherTypesEnum.vchPartialWithdrawal And mvarVchType <> VoucherTypesEnum.vchAdhocWithdrawal Or mvarInterestCredit = False Then
                            ' Matured deposits set interest paid to total interest less cumulative
                            ' tax. Otherwise this transaction's interest credit and debit are
                            ' accumulated. Either way, excess interest and tax are added to their
                            ' running totals.
                            If .IsMatured Then
                                .InterestPaid = .InterestAmount - .CummulativeTax
                                .FiscalAmount = .FiscalAmount + ExcessInterest
                                .ExcessInterest = .ExcessInterest + ExcessInterest
                            Else
                                .InterestAmount = .InterestAmount + mvarInterestCreditToAccount

                                .InterestPaid = .InterestPaid + mvarInterestDebitToAccount


                                .ExcessInterest = .ExcessInterest + ExcessInterest

                                .FiscalAmount = .FiscalAmount + mvarInterestCreditToAccount
                                If Me.mvarInterestCreditToAccount = 0 And .ExcessInterest <> 0 Then
                                    .FiscalAmount = .FiscalAmount + ExcessInterest
                                End If

                            End If

                            .CummulativeTax = .CummulativeTax + TaxAmount
                            .YearlyTax = .YearlyTax + TaxAmount

                        End If

                        ' Excess interest is paid from the deposit type's interest-paid account,
                        ' with a null account read as 0. Only with a separate payable account is
                        ' the payable share also debited from mvarOT. That share is RemainAmt when
                        ' it is nonzero and smaller, otherwise excess less tax, zero when tax
                        ' equals excess, or the full excess. Example: excess 500, tax 50 gives
                        ' 450.
                        If ExcessInterest > 0 Then
                            AccountType = New bAccountType

                            With AccountType

                                If .GetRecord(Me.gAccountType(mvarMovAcNo), Accounts.CurrencyCode) Then
                                    mvarAcNo = IIf(IsDBNull(.InterestPaidAccount), 0, .InterestPaidAccount)
                                    mvarParticulars = "Excess Interest Payment  " & mvarMovAcNo & "\" & mvarMovDepNo
                                    mvarTrnType = TransactionCodeEnum.Cash : mvarAmount = ExcessInterest
                                    mvarCrDr = TransactionNatureEnum.TransferDebit : mvarTrnType = TransactionCodeEnum.Transfer
                                    bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)


                                    If mvarIntPayToAc <> 0 And mvarIntPayToAc <> mvarIntDeposit Then
                                        mvarAcNo = mvarOT
                                        mvarParticulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0291"), CStr(mvarMovAcNo), CStr(mvarMovDepNo))
                                        mvarTrnType = TransactionCodeEnum.Cash
                                        If RemainAmt < ExcessInterest And RemainAmt <> 0 Then
                                            mvarAmount = RemainAmt
                                        ElseIf mvarTaxAmount <> 0 And mvarTaxAmount < ExcessInterest Then
                                            mvarAmount = ExcessInterest - mvarTaxAmount
                                        ElseIf mvarTaxAmount <> 0 And mvarTaxAmount = ExcessInterest Then
                                            mvarAmount = 0
                                        Else
                                            mvarAmount = ExcessInterest
                                        End If


                                        mvarCrDr = TransactionNatureEnum.TransferDebit : mvarTrnType = TransactionCodeEnum.Transfer
                                        If mvarAmount <> 0 Then bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)

                                    Else
                                        bSaved = True
                                    End If

                                    ' For claims, the same net excess is credited to the pay-mode
                                    ' target: RemainAmtAcNo for mode 2, or the remittance account
                                    ' through an advice for mode 3. Mode 1 posts nothing here.
                                    If bSaved Then
                                        If mvarVchType = VoucherTypesEnum.vchPayOrderClaimPayment Then
                                            If RemainAmt < ExcessInterest And RemainAmt <> 0 Then
                                                mvarAmount = RemainAmt
                                            ElseIf mvarTaxAmount <> 0 And mvarTaxAmount < ExcessInterest Then
                                                mvarAmount = ExcessInterest - mvarTaxAmount
                                            ElseIf mvarTaxAmount <> 0 And mvarTaxAmount = ExcessInterest Then
                                                mvarAmount = 0
                                            Else
                                                mvarAmount = ExcessInterest
                                            End If

                                            If RemainAmtPayMode = 2 Then
                                                mvarCrDr = TransactionNatureEnum.TransferCredit
                                                mvarTrnType = TransactionCodeEnum.Transfer
                                                mvarAcNo = RemainAmtAcNo
                                                mvarParticulars = "Excess Interest Received for deposit " & mvarMovAcNo
                                                If mvarAmount <> 0 Then bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                            ElseIf RemainAmtPayMode = 3 Then
                                                mvarSaveAcNo = Me.AcNo
                                                mvarCrDr = TransactionNatureEnum.TransferCredit
                                                mvarTrnType = TransactionCodeEnum.Transfer
                                                mvarAcNo = mRemitAcno
                                                mvarVoucherType = VoucherTypesEnum.vchIntAdvice
                                                mvarParticulars = "Excess Interest Received for deposit " & mvarMovAcNo
                                                If mvarAmount <> 0 Then
                                                    With RemitDetails
                                                        .Acno = mvarAcNo
                                                        .AuthoriseSign1 = Me.Operator_Renamed
                                                        .AuthoriseSign2 = Me.Operator_Renamed
                                                        .BCRemarks = "Auto vch for Payment of Excess Interest"
                                                        .Favouring = "Auto vch for Payment of Excess Interest"
                                                        .RemmiterName = "Internal Voucher"
                                                    End With
                                                    bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                                End If
                                                mvarVoucherType = VoucherTypesEnum.vchPaySlip
                                                Me.AcNo = mvarSaveAcNo
                                            End If
                                        End If
                                    End If
                                End If

                                ' This runs even if the account type failed to load. The full
                                ' excess is credited to mvarOT, since both arms choose the same
                                ' account, and to the deposit as olddeposit. If that saves, the
                                ' net excess (same rule as above) is debited: from the deposit
                                ' alone with a separate payable account, otherwise from mvarOT and
                                ' the deposit.
                                mvarParticulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0294"), CStr(mvarMovAcNo), CStr(mvarMovDepNo))
                                mvarAmount = ExcessInterest : mvarCrDr = TransactionNatureEnum.TransferCredit

                                If mvarIntPayToAc <> 0 And mvarIntPayToAc <> mvarIntDeposit Then
                                    mvarAcNo = mvarOT : mvarTrnType = TransactionCodeEnum.Transfer
                                Else
                                    mvarAcNo = mvarOT : mvarTrnType = TransactionCodeEnum.Transfer
                                End If
                                bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)

                                mvarAcNo = mvarMovAcNo : mvarDepositNumber = mvarMovDepNo : mvarTrnType = TransactionCodeEnum.olddeposit
                                bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)

                                If bSaved Then

                                    mvarParticulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0295"), CStr(mvarMovAcNo), CStr(mvarMovDepNo))
                                    If RemainAmt < ExcessInterest And RemainAmt <> 0 Then
                                        mvarAmount = RemainAmt
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount < ExcessInterest Then
                                        mvarAmount = ExcessInterest - mvarTaxAmount
                                    ElseIf mvarTaxAmount <> 0 And mvarTaxAmount = ExcessInterest Then
                                        mvarAmount = 0
                                    Else
                                        mvarAmount = ExcessInterest
                                    End If

                                    If mvarIntPayToAc <> 0 And mvarIntPayToAc <> mvarIntDeposit Then
                                        mvarAcNo = mvarMovAcNo : mvarDepositNumber = mvarMovDepNo : mvarTrnType = TransactionCodeEnum.olddeposit : mvarCrDr = TransactionNatureEnum.TransferDebit
                                        If mvarAmount <> 0 Then bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    Else
                                        mvarAcNo = mvarOT : mvarCrDr = TransactionNatureEnum.TransferDebit : mvarTrnType = TransactionCodeEnum.Transfer
                                        If mvarAmount <> 0 Then bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                        mvarAcNo = mvarMovAcNo : mvarTrnType = TransactionCodeEnum.olddeposit : mvarDepositNumber = mvarMovDepNo : mvarCrDr = TransactionNatureEnum.TransferDebit
                                        If mvarAmount <> 0 Then bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    End If
                                End If

                                mvarAcNo = mvarMovAcNo
                            End With
                        End If

                        ' RenewAmtOverMat keeps only the over-maturity renewal not already covered
                        ' from interest payable. Example: 1,200 over maturity with 200 from
                        ' payable gives 1,000.
                        If mvarRenewAmtOverMaturity > 0 Then
                            RenewAmtOverMat = mvarRenewAmtOverMaturity - mvarRenewAmtFromIntPayable
                        End If

                        ' Closing applies only to natures above 3. Claims and maturity payments
                        ' always close. Interest-application withdrawals close once withdrawals
                        ' equal the deposit within 0.001. Other vouchers close when the remaining
                        ' balance matches the principal paid out, except adhoc withdrawals when
                        ' GetBankNature returns 11. A closed deposit records net deposit and the
                        ' transaction date.
                        mvarCrDr = mvarSaveCrDr
                        If mvarCrDr > 3 Then
                            If mvarVchType = VoucherTypesEnum.vchInterestApplicationWithdrawal Then
                                If Math.Abs(.DepositAmount - .PartWithdrawal) <= 0.001 Then
                                    .Status = 9 'Mark-Closed
                                    .ClosingAmount = mvarNetDeposit
                                    .ClosingDate = mvarTrnDate
                                End If
                            ElseIf mvarVchType = VoucherTypesEnum.vchPayOrderClaimPayment Then
                                .Status = 9 'Mark-Closed
                                .ClosingAmount = mvarNetDeposit
                                .ClosingDate = mvarTrnDate
                            ElseIf mvarVchType = VoucherTypesEnum.vchMaturityPayment Then
                                .Status = 9 'Mark-Closed
                                .ClosingAmount = mvarNetDeposit
                                .ClosingDate = mvarTrnDate
                            Else
                                If Math.Abs(.DepositAmount - .PartWithdrawal - mvarAmountDebitCredit) <= 0.001 _
                                Or Math.Abs(.DepositAmount - .PartWithdrawal - (mvarAmountDebitCredit - (mvarInterestDebitToAccount - mvarPrevInt))) <= 0.001 Then
                                    If mvarVchType <> VoucherTypesEnum.vchAdhocWithdrawal OrElse GetBankNature() <> 11 Then
                                        .Status = 9 'Mark-Closed
                                        .ClosingAmount = mvarNetDeposit
                                        .ClosingDate = mvarTrnDate
                                    End If
                                End If
                            End If

                        End If

                        ' The master's save result goes only into bSaved. It does not change the
                        ' value the method returns.
                        bSaved = .InsertUpdateRecord(DataUpdateEnum.Update)
                        mvarTokenID = ""
                        mvarVoucherType = VoucherTypesEnum.vchPaySlip
                        ' The generic particulars use whatever mvarAcNo holds at this point, which
                        ' is the deposit only if the excess-interest block reset it.
                        mvarParticulars = mvarAcNo & "/" & mvarDepositNumber

                        If Not mvarIntDepositCredit Then

                            ' Non-overdue deposits post payable credits to mvarOT, although
                            ' existence is checked on the payable account. The payable-credit test
                            ' relies on Option Strict Off, which treats any nonzero amount as
                            ' True.
                            If mvarInterestCreditToPayable <> 0 Or mvarExcessInterestCreditToPayable <> 0 Then
                                If mvarIntPayToAc <> 0 Then
                                    If oAcc.IsAccountExists(mvarIntPayToAc) Then
                                        mvarAcNo = mvarOT : mvarDepositNumber = 0 : mvarAcType = gAccountType(mvarAcNo) : mvarCrDr = TransactionNatureEnum.TransferCredit : mvarTrnType = TransactionCodeEnum.Transfer
                                        If mvarInterestCreditToPayable Then
                                            mvarAmount = mvarInterestCreditToPayable : mvarAuto = 0
                                            bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                        End If
                                        If mvarExcessInterestCreditToPayable <> 0 Then
                                            mvarAmount = mvarExcessInterestCreditToPayable : mvarAuto = 0
                                            bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                        End If
                                    End If
                                End If
                            End If
                            ' Payable debits are posted net of the P&L share with the caller's
                            ' nature. Example: 400 payable, 100 to P&L posts 300, then a 100
                            ' transfer debit. If the share exceeds the payable, the full payable
                            ' is posted and control jumps past the P&L leg.
                            If mvarInterestDebitToPayable <> 0 Or mvarExcessInterestDebitToPayable <> 0 Then
                                If mvarIntPayToAc <> 0 And mvarVchType <> VoucherTypesEnum.vchPayOrderClaimPayment Then
                                    If oAcc.IsAccountExists(mvarOT) Then
                                        mvarAcNo = mvarOT : mvarDepositNumber = 0 : mvarAcType = gAccountType(mvarAcNo) : mvarTokenID = mvarSaveTokenID
                                        If (mvarAmountDebitCredit <= mvarDep - mvarPart) And mvarPartWithDP <> 1 Or mvarPartWithDP = 2 Then
                                            mvarAmount = mvarInterestDebitToPayable - mvarInterestCreditToPL
                                            If mvarAmount < 0 Then
                                                mvarAmount = mvarInterestDebitToPayable
                                                If mvarIntPayToAc = 0 Or (mvarIntPayToAc <> mvarIntDeposit) Then
                                                    mvarCrDr = mvarSaveCrDr : mvarTrnType = mvarSaveTrnType
                                                End If
                                                If mvarAmount > 0 Then
                                                    mvarAuto = 0
                                                    bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                                    GoTo ExcessInterestDebit
                                                End If
                                            End If
                                        ElseIf mvarPrevInt > 0 And mvarPartWithDP = 1 Then
                                            mvarCrDr = TransactionNatureEnum.CashDebit : mvarTrnType = TransactionCodeEnum.Cash
                                            If mvarPrevInt <= mvarInterestDebitToPayable Then
                                                mvarAmount = mvarPrevInt
                                                If mvarAmount > 0 Then mvarAuto = 0 : bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                                mvarAmount = mvarInterestDebitToPayable - mvarPrevInt : mvarTokenID = ""
                                            Else
                                                mvarAmount = mvarInterestDebitToPayable
                                                If mvarAmount > 0 Then mvarAuto = 0 : bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                            End If
                                        Else
                                            mvarAmount = mvarInterestDebitToPayable
                                        End If
                                        mvarCrDr = mvarSaveCrDr : mvarTrnType = mvarSaveTrnType
                                        If mvarAmount > 0 Then mvarAuto = 0 : bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                        If mvarInterestCreditToPL <> 0 Then
                                            mvarCrDr = TransactionNatureEnum.TransferDebit : mvarTrnType = TransactionCodeEnum.Transfer
                                            mvarAmount = mvarInterestCreditToPL
                                            If mvarAmount > 0 Then
                                                mvarAuto = 0
                                                bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                            End If
                                        End If
ExcessInterestDebit:
                                        If mvarExcessInterestDebitToPayable <> 0 Then
                                            ' This single-line If applies both assignments on
                                            ' either side: cash nature and code for mode 1,
                                            ' transfer otherwise.
                                            If RemainAmtPayMode = 1 Then mvarCrDr = TransactionNatureEnum.CashDebit : mvarTrnType = TransactionCodeEnum.Cash Else mvarCrDr = TransactionNatureEnum.TransferDebit : mvarTrnType = TransactionCodeEnum.Transfer
                                            mvarAmount = mvarExcessInterestDebitToPayable
                                            If mvarAmount > 0 Then
                                                mvarAuto = 0
                                                bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        mvarAcNo = mvarMovAcNo
                        If mvarIntPayToAc <> 0 Then
                            ' Provision legs need a payable account. When GetBankNature returns 11
                            ' and there is only a provision credit, it is credited to the payable
                            ' account and again to the deposit as olddeposit. Otherwise credits
                            ' and debits are posted on mvarOT, if it exists.
                            If (mvarInterestProvisionCreditToPayable <> 0 Or mvarInterestProvisionDebitToPayable <> 0) Then
                                If GetBankNature() = 11 And mvarInterestProvisionCreditToPayable <> 0 And mvarInterestProvisionDebitToPayable = 0 Then
                                    If oAcc.IsAccountExists(mvarIntPayToAc) Then
                                        'daily trn interest accure provision
                                        mvarAcNo = mvarIntPayToAc
                                        mvarDepositNumber = 0 : mvarAcType = gAccountType(mvarAcNo)
                                        mvarTrnType = TransactionCodeEnum.Transfer
                                        If mvarInterestProvisionCreditToPayable <> 0 Then
                                            mvarCrDr = TransactionNatureEnum.TransferCredit : mvarAmount = mvarInterestProvisionCreditToPayable : mvarAuto = 0 : mvarVoucherType = VoucherTypesEnum.vchPaySlip : bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)

                                            'Deposit Account interest accure provision
                                            mvarAcNo = mvarMovAcNo
                                            mvarDepositNumber = mvarMovDepNo : mvarAcType = gAccountType(mvarMovAcNo)
                                            mvarTrnType = TransactionCodeEnum.olddeposit
                                            mvarVoucherType = VoucherTypesEnum.vchPaySlip : bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                        End If
                                    End If
                                Else
                                    If oAcc.IsAccountExists(mvarOT) Then
                                        mvarAcNo = mvarOT : mvarDepositNumber = 0 : mvarAcType = gAccountType(mvarOT)
                                        mvarTrnType = TransactionCodeEnum.Transfer
                                        If mvarInterestProvisionCreditToPayable <> 0 Then mvarCrDr = TransactionNatureEnum.TransferCredit : mvarAmount = mvarInterestProvisionCreditToPayable : mvarAuto = 0 : mvarVoucherType = VoucherTypesEnum.vchPaySlip : bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                        If mvarInterestProvisionDebitToPayable <> 0 Then mvarCrDr = TransactionNatureEnum.TransferDebit : mvarAmount = mvarInterestProvisionDebitToPayable : mvarAuto = 0 : mvarVoucherType = VoucherTypesEnum.vchPaySlip : bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                                    End If
                                End If
                            End If
                        End If

                        ' Tax is credited to the TDS payable account only when one is configured
                        ' and exists. Otherwise this credit is not written.
                        If mvarTaxAmount <> 0 Then
                            If mvarTDSPayToAc <> 0 AndAlso oAcc.IsAccountExists(mvarTDSPayToAc) Then
                                mvarAcNo = mvarTDSPayToAc : mvarDepositNumber = 0 : mvarAcType = gAccountType(mvarAcNo) : mvarCrDr = TransactionNatureEnum.TransferCredit : mvarTrnType = TransactionCodeEnum.Transfer : mvarAmount = mvarTaxAmount : mvarAuto = 0 : mvarVoucherType = VoucherTypesEnum.vchPaySlip : bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                        End If

                        ' Every P&L component is posted on the interest-paid account with the
                        ' PenPayable code. Credits are posted as transfer credits and debits as
                        ' transfer debits, one leg per nonzero component.
                        If (mvarIntPaidToAc <> 0 And (mvarInterestCreditToPL <> 0 Or mvarInterestDebitToPL <> 0 Or mvarInterestProvisionCreditToPL <> 0 Or mvarInterestProvisionDebitToPL <> 0)) _
                                AndAlso oAcc.IsAccountExists(mvarIntPaidToAc) Then
                            mvarAcNo = mvarIntPaidToAc : mvarDepositNumber = 0 : mvarAcType = gAccountType(mvarAcNo) : mvarTrnType = TransactionCodeEnum.PenPayable : mvarVoucherType = VoucherTypesEnum.vchPaySlip
                            If mvarInterestCreditToPL <> 0 Then mvarCrDr = TransactionNatureEnum.TransferCredit : mvarAmount = mvarInterestCreditToPL : mvarAuto = 0 : bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                            If mvarInterestDebitToPL <> 0 Then mvarCrDr = TransactionNatureEnum.TransferDebit : mvarAmount = mvarInterestDebitToPL : mvarAuto = 0 : bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                            If mvarInterestProvisionCreditToPL <> 0 Then mvarCrDr = TransactionNatureEnum.TransferCredit : mvarAmount = mvarInterestProvisionCreditToPL : mvarAuto = 0 : bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                            If mvarInterestProvisionDebitToPL <> 0 Then mvarCrDr = TransactionNatureEnum.TransferDebit : mvarAmount = mvarInterestProvisionDebitToPL : mvarAuto = 0 : bSaved = InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If

                        mvarAcNo = mvarMovAcNo
                        ' Reached after all legs; returns True whatever the individual inserts
                        ' reported.
                        SaveDepositTransactionForOverdue = True
                    End If
                End With
            End If

' Reached on normal completion, on the offline skip and on the death-claim failure. rsMain is
' restored and FillProperties reloads state. Claims get back their original amount, and both the
' voucher field and the property return to the caller's voucher type.
CleanUp:
            rsMain = rsTran
            RemitPara = Nothing
            FillProperties()
            If mvarVchType = VoucherTypesEnum.vchPayOrderClaimPayment Then mvarAmount = mvarSaveAmount
            mvarVoucherType = mvarVchType : VoucherType = mvarVoucherType : rsTran = Nothing
        Catch ex As Exception
            ' Any exception is wrapped with this method's name and the module name and rethrown.
            ' The Finally block releases oAcc on every exit path.
            Throw LANVOVEXError(ex, "SaveDepositTransactionForOverDue", g_modName)
        Finally
            oAcc = Nothing
        End Try
    End Function


End Class
