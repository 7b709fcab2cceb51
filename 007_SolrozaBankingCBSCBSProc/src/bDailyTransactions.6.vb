' Validates the account side of a single transaction by running a long, ordered chain of checks.
' The checks look at the freshly loaded account record, the bank nature, the voucher type, the
' transaction nature (CrDr) and the processing stage. Each failed rule appends a resource or
' literal message to ErrorStr and clears the result flag, while advisory findings are appended to
' WarningMessages; both are pipe-separated lists. Some failures jump straight to the TrnInvalid
' label so every later check is skipped, while others let the chain continue so several errors can
' collect in one pass. Along the way it refreshes shared class state that callers read afterwards:
' myAccount, the display fields, the account and branch currencies, the transaction currency, the
' converted amount, the cross-currency rates and blnNewAcPeriod.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Configuration
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bDailyTransactions
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Returns blnValidAc as it stands when control reaches TrnInvalid, either by falling through
    ''' or by one of the GoTo jumps. Callers should read ErrorStr and WarningMessages together with
    ''' the result, because a True result can still come with warnings. Exceptions are wrapped and
    ''' rethrown rather than turned into False.
    ''' </summary>
    Private Function IsValidAccount() As Boolean
        Dim dBudgetAcNos As Solroza.Banking.CBS.CBSData.dBudgetAccounts

        ' Reused twice: first for the account lookup result, later for the operation-mode lookup
        ' result.
        Dim blnAccountExists As Boolean

        ' Day count compared against the account type's new-account, inoperative and dormant
        ' periods; it stays zero when the opening date is DBNull.
        Dim intDay As Integer

        ' Created lazily and shared by the MOF cheque check and the bank reference number check,
        ' so the second check reuses the first instance when it exists.
        Dim objTrans As bTrnSpl

        Dim dblActualExpense As Decimal
        Dim dblBudgetAmt As Decimal
        ' The single result flag; checks only ever lower it, except the LoanAgainstDeposit branch
        ' which assigns True.
        Dim blnValidAc As Boolean
        ' Set whenever a non-GL/PL account belongs to a branch other than the posting branch;
        ' later it gates the cross-currency cash deposit block and the inter-branch limit check.
        Dim blnWarningForInterBranchTrn As Boolean
        ' Set only when a cross-currency amount is actually converted, so the inter-branch cash
        ' deposit rule can tell converted postings apart.
        Dim blnWarningForSmeConversionInTrn As Boolean

        Dim strErrorMessage As String
        Dim strKYCErrorMessage As String
        Dim dt As DataTable
        ' Converted amount shown in the Trn0067 warning; equals mvarAmount when no conversion
        ' runs.
        Dim decConverAmt As Decimal
        Dim decCrossCurrRate As Decimal
        Dim iCashierType As dUsers
        Dim objJointNames As bJointNames
        Dim objOperationMode As bOperationMode = New bOperationMode
        Dim blnJointNameExists As Boolean = False

        Try

            ' The flag starts True and blnNewAcPeriod starts False, so a pass with no findings
            ' returns True and reports no new-account period.
            blnValidAc = True
            blnNewAcPeriod = False
            ' A fresh bAccounts replaces any account held from an earlier call, so the display
            ' fields and currencies below always describe this account number.
            myAccount = New bAccounts()
            ' InstAmt is set before the lookup: it carries the transaction amount when a deposit
            ' number is given, otherwise zero.
            If DepositNumber <> 0 Then
                myAccount.InstAmt = Amount
            Else
                myAccount.InstAmt = 0
            End If

            ' Looks up the account by number, deposit number and advice flag; nothing below is
            ' meaningful without a loaded record, so a miss stops the chain at once.
            blnAccountExists = myAccount.GetRecord(AcNo, DepositNumber, AdviceFlag)

            If Not blnAccountExists Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0021") & "|"
                blnValidAc = False
                GoTo TrnInvalid
            End If

            ' AccountType can be Nothing, so the alpha code is only copied when it is present; the
            ' other display fields are always refreshed.
            If Not myAccount.AccountType Is Nothing Then
                DispAcAlpha = myAccount.AccountType.AlphaCode
            End If
            DispAcCurrency = myAccount.CurrencyCode
            DispAcName = Trim(myAccount.Name)
            ' Trimmed account currency used by every later currency comparison; Trim of Nothing
            ' yields an empty string, which the currency check further down rejects.
            sAccountCurrency = Trim(myAccount.CurrencyCode)

            ' None of the status branches jump, so later checks still run and may add further
            ' messages for the same account.
            Select Case myAccount.Status

                Case EnumClass.AccountStatusEnum.AccountClosed
                    ' Closed accounts are accepted silently when the voucher comes from the
                    ' Agriculture module; from every other module they are an error.
                    If mvarVoucherTakenFrom = EnumClass.ModuleTypesEnum.Agriculture Then
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0022") & "|"
                        blnValidAc = False
                    End If

                Case EnumClass.AccountStatusEnum.Dead

                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0023") & "|"
                    blnValidAc = False

                Case EnumClass.AccountStatusEnum.InOperativeAccount

                    ' Inoperative accounts reject the three debit natures listed unless TrnType is
                    ' 15; all credit natures pass this check.
                    If (CrDr = EnumClass.TransactionNatureEnum.DebitContraPayment Or CrDr = EnumClass.TransactionNatureEnum.DebitContraReceipt Or CrDr = EnumClass.TransactionNatureEnum.DebitPayment) And TrnType <> 15 Then

                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0024") & "|"
                        blnValidAc = False
                    End If

                Case EnumClass.AccountStatusEnum.Frozen

                    ' Frozen accounts produce the same Trn0658 text either way, but only these two
                    ' bank natures get it as a warning; every other bank nature gets it as an
                    ' error.
                    If _BankNature = EnumClass.BankNatureEnum.ForeignBank OrElse _BankNature = EnumClass.BankNatureEnum.ForCreditSupervisionBank Then
                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0658") & "|"
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0658") & "|"
                        blnValidAc = False
                    End If

            End Select

            ' GL/PL accounts must be open to the posting branch according to dGLPL; a refusal
            ' stops the chain with a literal message naming the branch.
            If myAccount.BaseType = EnumClass.SchemeBaseTypeEnum.GlAdvancePL Then
                If Not New Solroza.Banking.CBS.CBSData.dGLPL().IsAccessAllowByBranch(AcNo, BranchCode) Then
                    blnValidAc = False
                    ErrorStr = ErrorStr & "Access of Branch " & BranchCode & " Not Allowed For The Specified A/c" & "|"
                    GoTo TrnInvalid
                End If
            End If

            ' If the debit transaction goes to an income/expense GL/PL account, verify whether the annual budget is overrun
            If myAccount.BaseType = EnumClass.SchemeBaseTypeEnum.GlAdvancePL Then
                ' Budget checking applies only to the three debit natures, and only when
                ' dBudgetAccounts marks the account as a budget account.
                Select Case mvarCrDr
                    Case EnumClass.TransactionNatureEnum.DebitContraPayment, EnumClass.TransactionNatureEnum.DebitContraReceipt, EnumClass.TransactionNatureEnum.DebitPayment
                        dBudgetAcNos = New Solroza.Banking.CBS.CBSData.dBudgetAccounts
                        Try
                            With dBudgetAcNos
                                If dBudgetAcNos.IsValidBudgetAccount(AcNo) Then
                                    dblActualExpense = 0
                                    dblBudgetAmt = 0

                                    ' dblBudgetAmt is zeroed just before and passed into the call;
                                    ' the comparison that follows uses whatever budget value it
                                    ' holds after the call returns.
                                    dblActualExpense = dBudgetAcNos.BudgetAcActualExpense(AcNo, BranchCode, dblBudgetAmt)

                                    ' The check is strict: with 9,000 already spent and a budget
                                    ' of 10,000, an amount of 1,000 passes (exactly 10,000) but
                                    ' 1,500 fails (10,500). Whether that is an error or a warning
                                    ' depends on IsbudgetLimtApplicable being 1.
                                    If dblActualExpense + Amount > dblBudgetAmt Then
                                        If myAccount.GLPL.IsbudgetLimtApplicable = 1 Then
                                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0664") & "|"
                                            blnValidAc = False
                                            GoTo TrnInvalid
                                        Else
                                            WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0664") & "|"
                                        End If
                                    End If
                                End If
                            End With
                        Catch ex As Exception
                            ' Exceptions pass unchanged to the outer handler; Finally only drops
                            ' the reference.
                            Throw
                        Finally
                            dBudgetAcNos = Nothing
                        End Try
                End Select
            End If

            If _BankNature = EnumClass.BankNatureEnum.RegionalRuralBank Then
                ' With Option Strict Off, TrnAllow is converted to Boolean here, so any nonzero
                ' value enters the block and zero skips it. The branch GL balance rule below only
                ' applies when bBranchGLPL finds a row for this branch and account.
                If myAccount.BaseType = EnumClass.SchemeBaseTypeEnum.GlAdvancePL AndAlso myAccount.GLPL.TrnAllow Then
                    Dim brGLCode As bBranchGLPL
                    brGLCode = New bBranchGLPL
                    If brGLCode.GetRecord(BranchCode, AcNo) Then
                        If myAccount.GLPL.TrnAllow = 2 And (CrDr = EnumClass.TransactionNatureEnum.CreditReceipt Or CrDr = EnumClass.TransactionNatureEnum.CreditContraReceipt Or CrDr = EnumClass.TransactionNatureEnum.CreditTransferReveral) Then
                            ' TrnAllow 2 rejects a credit that would push the branch closing
                            ' balance above zero; for example, -500 plus a 300 credit gives -200
                            ' and passes, while plus 600 gives 100 and fails.
                            If (brGLCode.ClosingBalance + Amount) > 0 Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0657") & "|"
                                blnValidAc = False
                                GoTo TrnInvalid
                            End If
                        ElseIf myAccount.GLPL.TrnAllow = 1 And (CrDr = EnumClass.TransactionNatureEnum.DebitContraPayment Or CrDr = EnumClass.TransactionNatureEnum.DebitContraReceipt Or CrDr = EnumClass.TransactionNatureEnum.DebitPayment) Then
                            ' TrnAllow 1 rejects a debit that would take the closing balance below
                            ' zero; for example, 200 less a 300 debit gives -100 and fails.
                            If (brGLCode.ClosingBalance - Amount) < 0 Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0658") & "|"
                                blnValidAc = False
                                GoTo TrnInvalid
                            End If
                        End If

                    End If
                End If
            End If

            ' The same balance-sign rule as the regional rural bank block, driven by BalanceAllow
            ' instead of TrnAllow and reported with literal messages.
            If (_BankNature = EnumClass.BankNatureEnum.Forcbb Or _BankNature = EnumClass.BankNatureEnum.Isalami) AndAlso myAccount.BaseType = EnumClass.SchemeBaseTypeEnum.GlAdvancePL Then
                If myAccount.GLPL.BalanceAllow Then
                    Dim brGLCode As bBranchGLPL
                    brGLCode = New bBranchGLPL
                    If brGLCode.GetRecord(BranchCode, AcNo) Then
                        If myAccount.GLPL.BalanceAllow = 2 And (CrDr = EnumClass.TransactionNatureEnum.CreditReceipt Or CrDr = EnumClass.TransactionNatureEnum.CreditContraReceipt Or CrDr = EnumClass.TransactionNatureEnum.CreditTransferReveral) Then
                            If (brGLCode.ClosingBalance + Amount) > 0 Then
                                ErrorStr = ErrorStr & "Credit balance not allow in this account " & "|"
                                blnValidAc = False
                                GoTo TrnInvalid
                            End If
                        ElseIf myAccount.GLPL.BalanceAllow = 1 And (CrDr = EnumClass.TransactionNatureEnum.DebitContraPayment Or CrDr = EnumClass.TransactionNatureEnum.DebitContraReceipt Or CrDr = EnumClass.TransactionNatureEnum.DebitPayment) Then
                            If (brGLCode.ClosingBalance - Amount) < 0 Then
                                ErrorStr = ErrorStr & "Debit balance not allow in this account " & "|"
                                blnValidAc = False
                                GoTo TrnInvalid
                            End If
                        End If

                    End If
                End If
            End If

            ' External A/c Transactions
            If (myAccount.BaseType = EnumClass.SchemeBaseTypeEnum.AbstractAnnuity Or myAccount.BaseType = EnumClass.SchemeBaseTypeEnum.PurwaAnnuity) AndAlso (mvarCrDr >= 4) Then
                If myAccount.AccountMaster.CallBackStatus = 1 Then
                    blnValidAc = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0025") & "|"
                    GoTo TrnInvalid
                End If
            End If

            ' InterBranch Account
            If myAccount.BaseType <> EnumClass.SchemeBaseTypeEnum.GlAdvancePL AndAlso myAccount.AllowAccessFromOtherBranch = 0 And VoucherType <> EnumClass.VoucherTypesEnum.CancelVoucher And VoucherTakenFrom <> EnumClass.ModuleTypesEnum.CashDepNonHo Then
                If gBranchCode(AcNo) <> BranchCode Then
                    blnValidAc = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0026") & "|"
                    GoTo TrnInvalid
                End If
            End If

            ' The in-active message is only added when an earlier check has already failed; an
            ' in-active account with no other failure gets no message from this check.
            If Not blnValidAc Then
                If myAccount.IsInActive = 1 Then ' In-Active
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0027") & "|"
                End If
            End If

            ' Unauthorised Account
            If myAccount.Authorised <> 0 And Not DirectAcOpen Then

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0028") & "|"
                blnValidAc = False
            End If

            If myAccount.BaseType <> EnumClass.SchemeBaseTypeEnum.GlAdvancePL Then

                ' Deleted Account
                If myAccount.ProcessOver = 0 Then
                    blnValidAc = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0029") & "|"
                    GoTo TrnInvalid
                End If

                objJointNames = New bJointNames
                blnJointNameExists = False
                ' The joint-holder table is used only for its row count, then cleared and
                ' disposed; a Nothing result leaves blnJointNameExists False.
                dt = objJointNames.GetValidJointList(mvarAcNo, mvarDepositNumber)
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then blnJointNameExists = True
                    dt.Clear()
                    dt.Dispose()
                    dt = Nothing
                End If

                ' Customer validation receives whether joint holders exist; a failure stops the
                ' chain, and no message is added here.
                If Not IsValidCustomer(myAccount.CustomerNumber, blnJointNameExists) Then
                    blnValidAc = False
                    GoTo TrnInvalid
                End If

            End If

            If Not IsNothing(MySplTrnObj) Then
                ' The MOF cheque check runs only for MOF savings or current accounts with a
                ' positive cheque number and a nature above 3. And is used here, so every operand
                ' is evaluated even when an earlier one is False.
                If (myAccount.IsMOF = 1 AndAlso MySplTrnObj.ChequeNo > 0 AndAlso CrDr > 3) And (myAccount.BaseType = SchemeBaseTypeEnum.SbPassbook Or myAccount.BaseType = SchemeBaseTypeEnum.CaPassbook) Then
                    objTrans = New bTrnSpl
                    If Not objTrans.IsValidMOfCheque(MySplTrnObj.ChequeNo, TrnAuto, BranchCode) Then
                        blnValidAc = False
                        ErrorStr = ErrorStr & objTrans.strError
                        GoTo TrnInvalid
                    End If
                End If
            End If

            ' Based on the start date and end date defined in the bank reference number control
            If PurposeCode > 0 Then
                If objTrans Is Nothing Then
                    objTrans = New bTrnSpl
                End If
                ' Passes 0 when the transaction is waiting for authorisation from the back office
                ' screen, and the mvarAuto value in every other case.
                Dim IsNotVoiceBankingTrn As Integer
                If TrnProcessType = EnumClass.TransProcessEnum.TrnWaitingAuth_FromBS Then
                    IsNotVoiceBankingTrn = 0
                Else
                    IsNotVoiceBankingTrn = mvarAuto
                End If
                ' The same transaction date is passed as both the start and end of the range.
                If Not objTrans.IsValidBankRefNo(mvarTrnDate, mvarTrnDate, PurposeCode, BankRefNo, IsNotVoiceBankingTrn, mvarTransactionCode) Then
                    blnValidAc = False
                    ErrorStr = ErrorStr & objTrans.strError
                    GoTo TrnInvalid
                Else
                    ' On success, whatever strError holds is still appended as a warning, followed
                    ' by a separator even when that text is empty.
                    WarningMessages = WarningMessages & objTrans.strError & "|"
                End If
            End If

            ' Off-branch postings awaiting back-office authorisation must be allowed in the
            ' account's branch; failure adds Trn0030, with an empty first argument and the
            ' account's branch as the second, and does not stop the chain.
            If TrnProcessType = EnumClass.TransProcessEnum.TrnWaitingAuth_FromBS Then
                If Not (gBranchCode(mvarAcNo) = mvarBranchCode) Then
                    If Not IsPostingAllowedInAccountBranch(mvarAcNo) Then
                        blnValidAc = False
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0030"), "", gBranchCode(mvarAcNo)) & "|"
                    End If
                End If
            End If


            If myAccount.BaseType <> EnumClass.SchemeBaseTypeEnum.GlAdvancePL Then
                If gBranchCode(mvarAcNo) <> mvarBranchCode Then
                    ' A login user without inter-branch rights is stopped before any inter-branch
                    ' warning is produced.
                    If Not IBEntryAllowedForUser() Then
                        ErrorStr = ErrorStr & "Inter Branch Transactions Not Allowed For Login User" & "|"
                        blnValidAc = False
                        GoTo TrnInvalid
                    End If

                    If _BankNature = EnumClass.BankNatureEnum.Isalami Then

                        ' Under the Isalami bank nature, the warning wording depends on which side
                        ' has a branch code of at least 5000; for example, posting branch 5002 and
                        ' account branch 1001 gives the first literal message. Every path still
                        ' marks the transaction as inter-branch.
                        If gBranchCode(mvarAcNo) >= 5000 Or mvarBranchCode >= 5000 Then
                            If mvarBranchCode >= 5000 AndAlso gBranchCode(mvarAcNo) < 5000 Then
                                blnWarningForInterBranchTrn = True
                                WarningMessages = WarningMessages & "Isalmic banking to conventional banking transaction" & "|"
                            ElseIf gBranchCode(mvarAcNo) >= 5000 AndAlso mvarBranchCode < 5000 Then
                                blnWarningForInterBranchTrn = True
                                WarningMessages = WarningMessages & "Conventional banking to isalmic banking transaction" & "|"
                            Else
                                blnWarningForInterBranchTrn = True
                                WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0031") & "|"
                            End If
                        Else
                            blnWarningForInterBranchTrn = True
                            WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0031") & "|"
                        End If
                    Else
                        blnWarningForInterBranchTrn = True
                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0031") & "|"
                    End If
                End If
            Else
                ' GL/PL accounts are instead checked by isValidGLPLAcForTrans for this branch and
                ' never set the inter-branch flag.
                If Not isValidGLPLAcForTrans(mvarBranchCode, mvarAcNo) Then
                    blnValidAc = False
                    GoTo TrnInvalid
                End If
            End If

            ' Special credit payment is not allowed for accounts other than system accounts
            If mvarCrDr = TransactionNatureEnum.CreditPayment And myAccount.BaseType <> SchemeBaseTypeEnum.GlAdvancePL Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0032") & "|"
                blnValidAc = False
            End If

            Select Case myAccount.BaseType
                Case EnumClass.SchemeBaseTypeEnum.SpecialDeposit
                    ' Special deposit accounts accept only system-generated entries.
                    If SystemGenerated = 0 Then
                        blnValidAc = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0033") & "|"
                    End If
                Case EnumClass.SchemeBaseTypeEnum.GlAdvancePL
                    ' For GL/PL accounts the voucher type must match the GL's account nature;
                    ' voucher types not listed pass without a nature check.
                    Select Case VoucherType

                        Case EnumClass.VoucherTypesEnum.SavingsReceipt
                            If myAccount.GLPL.AccountNature <> EnumClass.AccountNatureEnum.SavingBankAccount Then
                                blnValidAc = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0034") & "|"
                            End If
                        Case EnumClass.VoucherTypesEnum.CurrentPayment
                            If myAccount.GLPL.AccountNature <> EnumClass.AccountNatureEnum.CurrentBankAccount Then
                                blnValidAc = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0035") & "|"
                            End If
                        Case EnumClass.VoucherTypesEnum.DepositReceipt
                            If myAccount.GLPL.AccountNature <> EnumClass.AccountNatureEnum.DepositsForPl Then
                                blnValidAc = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0036") & "|"
                            End If
                        Case EnumClass.VoucherTypesEnum.GeneralReceipt, EnumClass.VoucherTypesEnum.GeneralPayment
                            ' The agricultural bank posting for a constituent bank also accepts
                            ' the IncomeDepition nature; all other cases accept only
                            ' BankingAProfitLossAccount.
                            If RemitDetails.IsForConstituentBank = 1 And _BankNature = EnumClass.BankNatureEnum.ForAgriculturalBank Then
                                If myAccount.GLPL.AccountNature <> EnumClass.AccountNatureEnum.BankingAProfitLossAccount And myAccount.GLPL.AccountNature <> EnumClass.AccountNatureEnum.IncomeDepition Then
                                    blnValidAc = False
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0037") & "|"
                                End If
                            Else
                                If myAccount.GLPL.AccountNature <> EnumClass.AccountNatureEnum.BankingAProfitLossAccount Then
                                    blnValidAc = False
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0037") & "|"
                                End If
                            End If
                        Case EnumClass.VoucherTypesEnum.CommissionAndExchangeReceipt
                            If myAccount.GLPL.AccountNature <> EnumClass.AccountNatureEnum.Commision Then
                                blnValidAc = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0037") & "|"
                            End If
                        Case EnumClass.VoucherTypesEnum.DtahKharchPayment
                            If myAccount.GLPL.AccountNature <> EnumClass.AccountNatureEnum.OtherExpensesMinor Then
                                blnValidAc = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0038") & "|"
                            End If
                        Case EnumClass.VoucherTypesEnum.UnclaimedDeposittoGhatak
                            ' Relies on enum ordering: natures strictly above Others and up to
                            ' Deposition qualify and then go through IsValidPointerTrans, which
                            ' adds no message here.
                            If ((myAccount.GLPL.AccountNature > EnumClass.AccountNatureEnum.Others) And (myAccount.GLPL.AccountNature <= EnumClass.AccountNatureEnum.Deposition)) Then
                                If Not IsValidPointerTrans() Then blnValidAc = False
                            Else
                                blnValidAc = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0039") & "|"
                            End If
                        Case EnumClass.VoucherTypesEnum.TodInterestRecovery
                            ' TOD interest recovery needs one of two natures, and the GL must be
                            ' operated by the posting branch.
                            If myAccount.GLPL.AccountNature = EnumClass.AccountNatureEnum.Todaly Or myAccount.GLPL.AccountNature = EnumClass.AccountNatureEnum.OemiumA Then
                                If myAccount.GLPL.OperatedByBranchCode <> mvarBranchCode Then
                                    blnValidAc = False
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0040") & "|"
                                End If
                            Else
                                blnValidAc = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0041") & "|"
                            End If

                        Case EnumClass.VoucherTypesEnum.ComputerCharges
                            ' Natures at or above DebitContraPayment count as debits here; such
                            ' debits are refused unless the GL nature value is 52.
                            If CrDr >= TransactionNatureEnum.DebitContraPayment And Not myAccount.GLPL.AccountNature = 52 Then
                                blnValidAc = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0655") & "|"
                            End If

                        Case EnumClass.VoucherTypesEnum.CashReceiptVoucher
                            ' IDA deposits and government transactions are not checked here
                            If mvarVoucherTakenFrom = ModuleTypesEnum.IdaDeposits OrElse mvarVoucherTakenFrom = ModuleTypesEnum.GovtTrn Then
                            Else
                                If mvarVoucherTakenFrom = ModuleTypesEnum.HoModule AndAlso _BankNature = EnumClass.BankNatureEnum.Forcbb Then
                                Else
                                    If mvarVoucherTakenFrom = ModuleTypesEnum.HoInterBranch Then
                                        ' For HO inter-branch vouchers, the GL must have one of
                                        ' three natures or be an HO inter-branch account.
                                        If Not (myAccount.GLPL.AccountNature = EnumClass.AccountNatureEnum.CashGl Or myAccount.GLPL.AccountNature = EnumClass.AccountNatureEnum.MiscrlAnouss Or myAccount.GLPL.AccountNature = EnumClass.AccountNatureEnum.BadDoubtfulDebts) And Not myAccount.IsHoInterBranchAccount(AcNo) Then
                                            blnValidAc = False
                                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0042") & "|"
                                        End If
                                    Else
                                        If mvarVoucherTakenFrom <> ModuleTypesEnum.PencnSucss Then
                                            ' Inside this GL/PL branch the base type always equals
                                            ' GlAdvancePL, so this condition reduces to lngProgid
                                            ' being anything but 79762.
                                            If lngProgid <> 79762 OrElse myAccount.BaseType <> SchemeBaseTypeEnum.GlAdvancePL Then
                                                If myAccount.GLPL.AccountNature = EnumClass.AccountNatureEnum.OtherExpenses Then
                                                    ' OtherExpenses GLs accept the CreditReceipt and
                                                    ' CreditTransferReveral natures, and the
                                                    ' DebitContraPayment and DebitTransferReversal
                                                    ' natures, each with warning Trn0043; every other
                                                    ' nature is an error.
                                                    If CrDr = EnumClass.TransactionNatureEnum.CreditReceipt Or CrDr = EnumClass.TransactionNatureEnum.CreditTransferReveral Then
                                                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0043") & "|"
                                                    ElseIf CrDr = EnumClass.TransactionNatureEnum.DebitContraPayment Or CrDr = EnumClass.TransactionNatureEnum.DebitTransferReversal Then
                                                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0043") & "|"
                                                    Else
                                                        blnValidAc = False
                                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0044") & "|"
                                                    End If
                                                Else
                                                    ' Any other GL nature must be CashInHand,
                                                    ' BadDoubtfulDebts or LoanAccount, otherwise Trn0046
                                                    ' is raised.
                                                    If myAccount.GLPL.AccountNature <> EnumClass.AccountNatureEnum.CashInHand Then
                                                        If myAccount.GLPL.AccountNature <> EnumClass.AccountNatureEnum.BadDoubtfulDebts Then
                                                            If myAccount.GLPL.AccountNature <> EnumClass.AccountNatureEnum.LoanAccount Then
                                                                blnValidAc = False
                                                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0046") & "|"
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                    End Select
                Case EnumClass.SchemeBaseTypeEnum.FixedDeposit
                    ' Term deposit rules live in IsValidTermDepositAccount; a failure stops the
                    ' chain without a message from this method.
                    If Not IsValidTermDepositAccount() Then
                        blnValidAc = False
                        GoTo TrnInvalid
                    End If
                Case EnumClass.SchemeBaseTypeEnum.LoanAgainstDeposit
                    blnValidAc = True
                Case EnumClass.SchemeBaseTypeEnum.SbPassbook, EnumClass.SchemeBaseTypeEnum.CaPassbook, EnumClass.SchemeBaseTypeEnum.CcOverdraft, EnumClass.SchemeBaseTypeEnum.Overdraft
                    ' Petty cash voucher types are refused outright for savings, current,
                    ' cash-credit and overdraft accounts.
                    If mvarVoucherType = EnumClass.VoucherTypesEnum.PettyCashPayment Or mvarVoucherType = EnumClass.VoucherTypesEnum.PettyCashReceipt Or mvarVoucherType = EnumClass.VoucherTypesEnum.PettyJrnl Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0047") & "|"
                        blnValidAc = False
                        GoTo TrnInvalid
                    End If

                    ' PPF vouchers need a savings account whose scheme nature is "P", compared
                    ' case-insensitively; a non-savings account gets two error messages before the
                    ' jump.
                    If mvarVoucherType = EnumClass.VoucherTypesEnum.PpfDeposit Or mvarVoucherType = EnumClass.VoucherTypesEnum.PPFDepositWithdrawal Or mvarVoucherType = EnumClass.VoucherTypesEnum.PpfInterestCredit Or mvarVoucherType = EnumClass.VoucherTypesEnum.PpfInterestDebit Or mvarVoucherType = EnumClass.VoucherTypesEnum.PpfClosurePayment Or mvarVoucherType = EnumClass.VoucherTypesEnum.PpfClosureReceipt Then
                        If myAccount.BaseType <> SchemeBaseTypeEnum.SbPassbook Then
                            blnValidAc = False
                            ErrorStr = ErrorStr & "PPF A/c must be of Savings Type only" & "|"
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0048") & "|"
                            GoTo TrnInvalid
                        Else
                            If UCase(myAccount.AccountType.SchemeNature) <> "P" Then
                                blnValidAc = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0049") & "|"
                                GoTo TrnInvalid
                            End If
                        End If
                    End If

                    ' These three voucher types are accepted only on Overdraft accounts, and the
                    ' literal message is appended without a separator.
                    If mvarVoucherType = VoucherTypesEnum.CollectionDelete Or mvarVoucherType = VoucherTypesEnum.CollectedPenalOd Or mvarVoucherType = VoucherTypesEnum.InterestPenalOd Then
                        If myAccount.BaseType <> SchemeBaseTypeEnum.Overdraft Then
                            ErrorStr = ErrorStr & "Only loan account is applicable for the selected operation"
                            blnValidAc = False
                            GoTo TrnInvalid
                        End If
                    End If

                    If myAccount.BaseType = EnumClass.SchemeBaseTypeEnum.Overdraft Then
                        Select Case mvarVoucherType
                            Case EnumClass.VoucherTypesEnum.LoanRepayment, EnumClass.VoucherTypesEnum.LoanAditionsDebit, EnumClass.VoucherTypesEnum.LoanAdditionsCredit, EnumClass.VoucherTypesEnum.LoanInterestRecovery, EnumClass.VoucherTypesEnum.LoanInterestWaved, EnumClass.VoucherTypesEnum.LoanOverDueAddition, EnumClass.VoucherTypesEnum.LoanInterestTransferToOverDue, EnumClass.VoucherTypesEnum.LoanOverDueDueRepayment, EnumClass.VoucherTypesEnum.CashDeposit, EnumClass.VoucherTypesEnum.LoanInsuranceOutstadingDebit, EnumClass.VoucherTypesEnum.OverdraftDisburseMent, EnumClass.VoucherTypesEnum.CollectionDelete, EnumClass.VoucherTypesEnum.OverDraftNPATransfer, EnumClass.VoucherTypesEnum.CollectedPenalOd, EnumClass.VoucherTypesEnum.InterestPenalOd
                                ' Cash deposits and the two penal vouchers need a nonzero
                                ' principal. The exception is a CentralCoopBank borrower-type
                                ' account, which skips this check entirely.
                                If mvarVoucherType = EnumClass.VoucherTypesEnum.CashDeposit Or mvarVoucherType = EnumClass.VoucherTypesEnum.CollectedPenalOd Or mvarVoucherType = EnumClass.VoucherTypesEnum.InterestPenalOd Then
                                    If _BankNature = EnumClass.BankNatureEnum.CentralCoopBank And myAccount.AccountType.IsBorrowerType = 1 Then
                                    ElseIf myAccount.LoanDetails.Principle = 0 Then
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0050") & "|"
                                        blnValidAc = False
                                        GoTo TrnInvalid
                                    End If
                                ElseIf mvarVoucherType = EnumClass.VoucherTypesEnum.OverdraftDisburseMent Then
                                    ' A disbursement is refused once the account master shows any
                                    ' nonzero clear balance.
                                    If myAccount.AccountMaster.ClearBalance <> 0 Then
                                        ErrorStr = ErrorStr & "Loan is disbursed for this A/c, Transaction not possible" & "|"
                                        blnValidAc = False
                                        GoTo TrnInvalid
                                    End If
                                End If
                            Case Else
                                ' And binds tighter than Or, so this accepts a cash receipt with
                                ' TrnType 15, or either processing fee voucher type; any other
                                ' unlisted voucher on an overdraft stops the chain.
                                If VoucherType = EnumClass.VoucherTypesEnum.CashReceiptVoucher And TrnType = 15 Or VoucherType = VoucherTypesEnum.ProcessingFeeDebit Or VoucherType = VoucherTypesEnum.ProcessingFeeCredit Then
                                Else
                                    blnValidAc = False
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0051") & "|"
                                    GoTo TrnInvalid

                                End If
                        End Select
                    End If

                    ' Only PPF vouchers are allowed on a PPF savings account
                    If myAccount.BaseType = SchemeBaseTypeEnum.SbPassbook AndAlso UCase(myAccount.AccountType.SchemeNature) = "P" Then

                        Select Case mvarVoucherType
                            Case EnumClass.VoucherTypesEnum.PpfDeposit
                            Case EnumClass.VoucherTypesEnum.PPFDepositWithdrawal
                            Case EnumClass.VoucherTypesEnum.PpfInterestCredit
                            Case EnumClass.VoucherTypesEnum.PpfInterestDebit
                            Case EnumClass.VoucherTypesEnum.PpfClosurePayment
                            Case EnumClass.VoucherTypesEnum.PpfClosureReceipt
                            Case Else
                                blnValidAc = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0052") & "|"
                                GoTo TrnInvalid
                        End Select

                    End If

                    ' This branch never handles GL/PL accounts, so the due lookup always runs
                    ' here; the text it returns is appended as-is, with no separator added.
                    If myAccount.BaseType <> SchemeBaseTypeEnum.GlAdvancePL Then
                        Dim strCustomerThatYReferred As String
                        strCustomerThatYReferred = ""
                        If GetCustomerHavingAnyDue(myAccount.CustomerNumber, myAccount.AcNo, strCustomerThatYReferred) Then
                            WarningMessages = WarningMessages & strCustomerThatYReferred
                        End If
                    End If

                    If Not (IsDBNull(myAccount.OpeningDate)) Then

                        ' Whole days from account opening to the transaction date; for example, an
                        ' account opened nine days earlier with NewAccountPeriod 15 gets warning
                        ' Trn0053 and blnNewAcPeriod set to True.
                        intDay = DateDiff(Microsoft.VisualBasic.DateInterval.Day, CDate(myAccount.OpeningDate), CDate(mvarTrnDate))
                        If intDay <= myAccount.AccountType.NewAccountPeriod Then
                            WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0053") & "|"
                            blnNewAcPeriod = True
                        End If

                    End If

                    ' When both dates exist and the last operation is not before the opening,
                    ' intDay is replaced by the days since that last operation; otherwise it keeps
                    ' the days since opening.
                    If Not (IsDBNull(myAccount.AccountMaster.LastOperationDate)) And Not (IsDBNull(myAccount.OpeningDate)) Then

                        If myAccount.OpeningDate <= myAccount.AccountMaster.LastOperationDate Then
                            intDay = DateDiff(Microsoft.VisualBasic.DateInterval.Day, CDate(myAccount.AccountMaster.LastOperationDate), CDate(mvarTrnDate))
                        End If

                    End If

                    Dim intAllowTransInDormentAC As Short
                    intAllowTransInDormentAC = New dBankParameters().IsDormantOprationNotAllowed

                    ' A positive dormant-operation parameter enforces status-based rules. A value
                    ' of 2 makes an Inactive status an error, while any other positive value makes
                    ' it a warning. A dormant status is an error unless TrnType is 15 or 21.
                    If intAllowTransInDormentAC > 0 Then

                        If myAccount.Status = AccountStatusEnum.Inactive Then
                            If intAllowTransInDormentAC = 2 Then
                                blnValidAc = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0054") & "|"

                            Else
                                WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0054") & "|"
                            End If
                        ElseIf myAccount.Status = AccountStatusEnum.dormantAccounts Then
                            If TrnType <> 15 AndAlso TrnType <> 21 Then
                                blnValidAc = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0055") & "|"
                            End If
                        End If
                    Else
                        ' With the parameter at zero only warnings are produced, either from the
                        ' status or from intDay; for example, InoperativePeriod 365 and intDay 400
                        ' gives Trn0054 even when the status is not Inactive.
                        If myAccount.Status = AccountStatusEnum.Inactive Or intDay > myAccount.AccountType.InoperativePeriod Then
                            WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0054") & "|"

                        End If

                        If myAccount.Status = AccountStatusEnum.dormantAccounts Or intDay > myAccount.AccountType.DormentPeriod Then
                            WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0055") & "|"

                        End If
                    End If

                    objOperationMode = New bOperationMode
                    ' Looks up the account's operation mode; a minor mode is only reported as a
                    ' warning.
                    blnAccountExists = objOperationMode.GetRecord(myAccount.OperationMode)
                    If blnAccountExists Then
                        If objOperationMode.Minor = 1 Then
                            ' A wrong operation mode is a warning, not an error
                            WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0056") & "|"
                        End If
                    End If

                    objOperationMode = Nothing
                    ' A PassingIndicator value of 4 only adds warning Trn0057.
                    If myAccount.StatisticsCodes.PassingIndicator = 4 Then
                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0057") & "|"

                    End If

                    ' Deposit Recovery
                    If mvarCrDr > TransactionNatureEnum.CreditTransferReveral AndAlso mvarVoucherType = VoucherTypesEnum.DepositRecovery And mvarChequeNumber > 0 Then
                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0058") & "|"

                    End If

                    ' The offline check runs last for these account types; a failure clears the
                    ' flag without stopping the chain.
                    If Not IsValidForOffLine() Then blnValidAc = False

            End Select

            ' Account currency check
            If sAccountCurrency = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0059") & "|"
                blnValidAc = False
                GoTo TrnInvalid
            End If

            ' For forex charges, and for VikashVihar postings after day end, the transaction
            ' currency is simply forced to the account currency.
            If mvarVoucherTakenFrom = ModuleTypesEnum.ForexCharges Or (mvarVoucherTakenFrom = ModuleTypesEnum.VikashVihar And TrnProcessType = EnumClass.TransProcessEnum.AfterDayEndProcess) Then
                mvarCurrencyCode = sAccountCurrency
            Else

                ' The branch base currency is only looked up when it is still empty, so a value
                ' set earlier in the object is reused; an unresolved value stops the chain.
                If sBrBaseCurrency = "" Then sBrBaseCurrency = Trim(gBranchBaseCurrency(mvarBranchCode))
                If sBrBaseCurrency = "" Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0060") & "|"
                    blnValidAc = False
                    GoTo TrnInvalid
                End If
            End If

            ' A back-office transaction awaiting authorisation with no currency takes the currency
            ' of its entry terminal.
            If TrnProcessType = EnumClass.TransProcessEnum.TrnWaitingAuth_FromBS AndAlso mvarCurrencyCode = "" Then mvarCurrencyCode = gTerminalCurrency(mvarEntryNode)

            ' The converted amount starts equal to the entered amount; only the conversion branch
            ' further down changes it.
            curConverAmt = mvarAmount

            ' Forex module transactions go through isValidForForex alone, which skips every check
            ' in the Else block, including SetRemarksWarningMessages.
            If mvarVoucherTakenFrom = ModuleTypesEnum.ForeignExchange Then
                If Not isValidForForex() Then blnValidAc = False
            Else
                ' System Account

                If mvarCrDr = EnumClass.TransactionNatureEnum.DebitTransferReversal And (TrnProcessType = TransProcessEnum.TrnWaitingAuth_FromBS Or TrnProcessType = TransProcessEnum.TrnWaitingAuth_FromFS) Then
                    mvarCurrencyCode = sAccountCurrency
                    If TrfDrCurrencyCode <> "" Then
                        If TrfDrCurrencyCode <> sAccountCurrency Then
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0061"), TrfDrCurrencyCode) & "|"
                            blnValidAc = False
                            GoTo TrnInvalid
                        End If
                    End If

                End If

                ' A transfer credit awaiting authorisation adopts the debit leg's currency when
                ' one is known, so the cross-currency checks below compare the account currency
                ' against it.
                If mvarCrDr = EnumClass.TransactionNatureEnum.CreditTransferTo Then
                    If (TrnProcessType = EnumClass.TransProcessEnum.TrnWaitingAuth_FromFS) Or (TrnProcessType = EnumClass.TransProcessEnum.TrnWaitingAuth_FromBS) Then
                        If TrfDrCurrencyCode <> "" Then
                            mvarCurrencyCode = TrfDrCurrencyCode
                        End If
                    End If
                End If

                If mvarVoucherType = EnumClass.VoucherTypesEnum.ClearingDebit Or mvarVoucherType = EnumClass.VoucherTypesEnum.ClearingCredit Then
                    If mvarCurrencyCode <> sAccountCurrency Then
                        ' Only clearing entries with a nature below 1 are refused on a currency
                        ' mismatch.
                        If mvarCrDr < 1 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.AccountResource, "Msg0159") & "|"
                            blnValidAc = False
                            GoTo TrnInvalid
                        End If
                    End If
                End If

                If (myAccount.BaseType = SchemeBaseTypeEnum.CaPassbook Or myAccount.BaseType = SchemeBaseTypeEnum.SbPassbook Or myAccount.BaseType = SchemeBaseTypeEnum.CcOverdraft Or myAccount.BaseType = SchemeBaseTypeEnum.Overdraft) And mvarCrDr > TransactionNatureEnum.CreditTransferReveral Then

                    ' Debit natures on savings, current, cash-credit and overdraft accounts must
                    ' pass IsValidForBalanceShort. The exception is loan-type accounts with
                    ' TrnType 15 or 32 at the four listed bank natures.
                    If (_BankNature = EnumClass.BankNatureEnum.CentralCoopBank OrElse _BankNature = EnumClass.BankNatureEnum.ForeignBank OrElse _BankNature = EnumClass.BankNatureEnum.ForAgriculturalBank OrElse _BankNature = EnumClass.BankNatureEnum.BankOf11) And (myAccount.BaseType = SchemeBaseTypeEnum.CcOverdraft Or myAccount.BaseType = SchemeBaseTypeEnum.Overdraft) And (mvarTrnType = 15 OrElse mvarTrnType = 32) Then
                    Else

                        If Not IsValidForBalanceShort() Then blnValidAc = False
                    End If

                End If

                ' Appending an empty string keeps ToUpper from failing when the BankShortName
                ' setting is absent. For these banks, credits to Overdraft accounts are
                ' balance-checked too.
                If _BankNature = EnumClass.BankNatureEnum.RegionalRuralBank OrElse _BankNature = EnumClass.BankNatureEnum.ForAgriculturalBank OrElse (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "MIDETIA" Then
                    If mvarCrDr <= TransactionNatureEnum.CreditTransferReveral Then
                        If (myAccount.BaseType = SchemeBaseTypeEnum.Overdraft) Then
                            If Not IsValidForBalanceShort() Then blnValidAc = False
                        End If

                    End If
                End If


                If myAccount.BaseType <> EnumClass.SchemeBaseTypeEnum.GlAdvancePL And gBranchCode(mvarAcNo) <> mvarBranchCode Then

                    ' The first four characters of the account number are converted with Val, so
                    ' "0123..." gives 123 and non-numeric text gives 0. That value is passed with
                    ' the currency and posting branch to CheckInterBrAcExists.
                    If Not CheckInterBrAcExists(mvarCurrencyCode, mvarBranchCode, CInt(Val(Left(mvarAcNo, 4)))) Then
                        blnValidAc = False
                        GoTo TrnInvalid
                    End If
                End If

                curConverAmt = mvarAmount
                If Not mvarCurrencyCode Is Nothing Then
                    ' Currencies are compared trimmed and upper-cased; every rule inside this
                    ' block applies only to cross-currency postings.
                    If sAccountCurrency.Trim.ToUpper <> mvarCurrencyCode.Trim.ToUpper Then
                        If mvarCrDr = EnumClass.TransactionNatureEnum.CreditReceipt Or mvarCrDr = EnumClass.TransactionNatureEnum.DebitContraPayment Then
                            ' Cross-currency cash receipts and payments are refused for operators
                            ' flagged in dUsers.
                            If New dUsers().IsStopCrossCurrencyCashTrn(mvarOperator) Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0666") & "|"
                                blnValidAc = False
                                GoTo TrnInvalid
                            End If
                        End If

                        ' Exchange transactions jump to the end, skipping the remaining checks,
                        ' and return whatever blnValidAc already holds.
                        If mvarVoucherType = EnumClass.VoucherTypesEnum.ExchangeTransactions Then
                            GoTo TrnInvalid
                        Else
                            ' Term deposit account

                            If myAccount.BaseType = SchemeBaseTypeEnum.FixedDeposit Then
                                ' Term deposit debits awaiting authorisation are refused when the
                                ' currencies differ; this inner comparison is exact, without
                                ' trimming or case folding.
                                If mvarCrDr > TransactionNatureEnum.CreditTransferReveral And (TrnProcessType = EnumClass.TransProcessEnum.TrnWaitingAuth_FromBS Or TrnProcessType = EnumClass.TransProcessEnum.TrnWaitingAuth_FromFS) Then
                                    If mvarCurrencyCode <> sAccountCurrency Then
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0062") & "|"
                                        blnValidAc = False
                                        GoTo TrnInvalid
                                    End If

                                End If
                                If mvarCrDr = EnumClass.TransactionNatureEnum.CreditReceipt Or mvarCrDr = EnumClass.TransactionNatureEnum.CreditTransferTo Then

                                    If mvarVoucherType = EnumClass.VoucherTypesEnum.DepositUnclaimedVoucher Then
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0063") & "|"
                                        blnValidAc = False
                                        GoTo TrnInvalid
                                    End If

                                End If

                            End If

                            ' A loan repayment on an overdraft cannot be a cash debit in a foreign
                            ' currency, and a DebitTransferTo in a foreign currency is always
                            ' refused.
                            If myAccount.BaseType = SchemeBaseTypeEnum.Overdraft And mvarVoucherType = EnumClass.VoucherTypesEnum.LoanRepayment AndAlso (mvarCrDr = EnumClass.TransactionNatureEnum.DebitContraPayment Or mvarCrDr = EnumClass.TransactionNatureEnum.DebitPayment) Then
                                blnValidAc = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0064") & "|"
                                GoTo TrnInvalid
                            Else
                                If mvarCrDr = EnumClass.TransactionNatureEnum.DebitTransferTo Then
                                    blnValidAc = False
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0065") & "|"
                                    GoTo TrnInvalid
                                Else

                                    ' At cooperative banks, cheque-based cash receipt debits
                                    ' awaiting authorisation are refused in a foreign currency
                                    ' with the same message.
                                    If (TrnProcessType = EnumClass.TransProcessEnum.TrnWaitingAuth_FromBS Or TrnProcessType = EnumClass.TransProcessEnum.TrnWaitingAuth_FromFS) AndAlso mvarVoucherType = EnumClass.VoucherTypesEnum.CashReceiptVoucher And mvarChequeNumber > 0 And mvarCrDr > TransactionNatureEnum.CreditTransferReveral And _BankNature = EnumClass.BankNatureEnum.CooperativeBank Then

                                        blnValidAc = False
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0065") & "|"
                                        GoTo TrnInvalid
                                    End If

                                    ' A nostro account must exist for the account and transaction
                                    ' currency pair; a failure stops the chain without a message
                                    ' from this method.
                                    If Not CheckNostroAcExists(sAccountCurrency, mvarCurrencyCode, mvarAcNo) Then
                                        blnValidAc = False
                                        GoTo TrnInvalid
                                    End If
                                    ' Conversion happens only at these authorisation stages or for
                                    ' the two listed modules. decCrossCurrRate starts as the
                                    ' transaction rate and is read back after the call into
                                    ' crCrossCurrNotRate. The converted amount then feeds the
                                    ' passing-limit and KYC checks.
                                    If TrnProcessType = EnumClass.TransProcessEnum.TrnWaitingAuth_FromBS Or TrnProcessType = EnumClass.TransProcessEnum.TrnWaitingAuth_FromFS Or TrnProcessType = EnumClass.TransProcessEnum.OtherBranchTransAuth Or VoucherTakenFrom = ModuleTypesEnum.ForexDeposited OrElse VoucherTakenFrom = ModuleTypesEnum.PencnSucss Then
                                        blnWarningForSmeConversionInTrn = True
                                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0066") & "|"
                                        decCrossCurrRate = mvarCurrencyRate
                                        decConverAmt = GetTransAmtConverToAcCurrency(mvarAmount, sBrBaseCurrency, mvarCurrencyCode, sAccountCurrency, decCrossCurrRate, mvarCrDr, mvarCurrencyBuyingRate, mvarCurrencySellingRate)
                                        crCrossCurrNotRate = decCrossCurrRate
                                        curConverAmt = decConverAmt
                                    Else
                                        ' Without conversion the amount is unchanged, and the
                                        ' buying and selling rates are both overwritten with the
                                        ' single transaction rate.
                                        decConverAmt = mvarAmount
                                        crCrossCurrNotRate = mvarCurrencyRate
                                        mvarCurrencyBuyingRate = crCrossCurrNotRate
                                        mvarCurrencySellingRate = crCrossCurrNotRate

                                    End If
                                    If blnWarningForInterBranchTrn = True Then
                                        ' An inter-branch cash deposit that was currency-converted
                                        ' is refused.
                                        If blnWarningForSmeConversionInTrn AndAlso VoucherType = EnumClass.VoucherTypesEnum.CashDeposit Then
                                            blnValidAc = False
                                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0661") & "|"
                                            GoTo TrnInvalid
                                        End If
                                    End If
                                    If TrnProcessType = EnumClass.TransProcessEnum.TrnWaitingAuth_FromBS Or TrnProcessType = EnumClass.TransProcessEnum.TrnWaitingAuth_FromFS Or TrnProcessType = EnumClass.TransProcessEnum.OtherBranchTransAuth Then
                                        ' Commercial bank transfer legs show the rates to seven
                                        ' decimals via ToString; every other case formats amount
                                        ' and rates to four decimals with the VB6 Format helper.
                                        If (CrDr = EnumClass.TransactionNatureEnum.CreditTransferTo Or CrDr = EnumClass.TransactionNatureEnum.DebitTransferReversal) AndAlso _BankNature = EnumClass.BankNatureEnum.CommercialBank Then
                                            WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0067"), decConverAmt.ToString("0.0000"), mvarCurrencyBuyingRate.ToString("0.0000000"), mvarCurrencySellingRate.ToString("0.0000000")) & "|"
                                        Else

                                            WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0067"), Compatibility.VB6.Format(decConverAmt, "0.0000"), Compatibility.VB6.Format(mvarCurrencyBuyingRate, "0.0000"), Compatibility.VB6.Format(mvarCurrencySellingRate, "0.0000")) & "|"

                                        End If
                                    End If

                                End If

                            End If
                        End If

                    End If

                End If

                ' For foreign banks, each pending security document of a non-GL/PL account is
                ' listed in the warnings on a debit. Apostrophes are replaced with backquotes in
                ' the combined text.
                If CrDr >= EnumClass.TransactionNatureEnum.DebitContraPayment And _BankNature = EnumClass.BankNatureEnum.ForeignBank And myAccount.BaseType <> SchemeBaseTypeEnum.GlAdvancePL Then
                    Dim dDoc As dDocumentReceiveMaster
                    Dim Str As String = ""
                    Dim dSecDoc As DataTable
                    dDoc = New dDocumentReceiveMaster
                    dSecDoc = dDoc.GetPendingDocumentDetails(AcNo)
                    If dSecDoc.Rows.Count > 0 Then
                        Str = "Account's Documents are pending |"
                        For Each dr As DataRow In dSecDoc.Rows
                            Str = Str & "Sec. Nature :" & dr.Item("SecurityNature") & " Doc. Code :" & dr.Item("DocId") & " Descr.:" & dr.Item("Description") & "|"
                        Next
                        Str = Str.Replace("'", "`")
                        WarningMessages = WarningMessages & Str
                    End If
                End If

                ' Crossing limit check for inter-branch transactions
                If blnWarningForInterBranchTrn = True Then
                    ' The inter-branch amount limit is enforced only at the two authorisation
                    ' stages, and uses the unconverted amount; its message comes back through
                    ' strErrorMessage.
                    If TrnProcessType = EnumClass.TransProcessEnum.TrnWaitingAuth_FromBS Or TrnProcessType = EnumClass.TransProcessEnum.TrnWaitingAuth_FromFS Then
                        If Not CheckInterBranchTrnLimit(mvarAcNo, mvarCrDr, mvarAcType, mvarCurrencyCode, mvarAmount, strErrorMessage) Then
                            ErrorStr = ErrorStr & strErrorMessage
                            blnValidAc = False
                            GoTo TrnInvalid
                        End If
                    End If
                End If

                If Not mvarVoucherTakenFrom = ModuleTypesEnum.ChequeInvestmentAccountOpen Then
                    If myAccount.BaseType = EnumClass.SchemeBaseTypeEnum.GlAdvancePL Then
                        If myAccount.GLPL.CheckPassingLimit = 1 Then
                            ' check here GL Passing Limit
                            If isValidForGLPLPassingLimit(mvarAcNo, sAccountCurrency, mvarOperator, mvarCrDr, curConverAmt, isGLPLInterBranchAc(mvarBranchCode, mvarAcNo)) = False Then
                                blnValidAc = False
                                GoTo TrnInvalid
                            End If
                        End If
                    End If
                End If

                If CrDr <= EnumClass.TransactionNatureEnum.CreditTransferReveral Then
                    If myAccount.BaseType = EnumClass.SchemeBaseTypeEnum.SbPassbook Then
                        ' Appending an empty string before Val makes an absent value count as 0.
                        ' Credits to savings accounts of a type that opens without KYC are then
                        ' checked against the balance and monthly credit limits, using the
                        ' converted amount and OldTrnAmount.
                        If Val(myAccount.AccountType.AcOpenWithoutKYC & "") > 0 Then
                            If myAccount.AllowTrnInCaseOfKYCNormsAcOpen(myAccount.CustomerNumber, curConverAmt, myAccount.AccountType.MaxBalanceLmt, myAccount.AccountType.MaxCrLimitPerMonth, strKYCErrorMessage, TrnProcessType, OldTrnAmount, CDate(TrnDate), False, myAccount.AccountType.AcOpenWithoutKYC) = False Then
                                ErrorStr = ErrorStr & strKYCErrorMessage
                                blnValidAc = False
                                GoTo TrnInvalid
                            End If
                        End If
                    End If
                End If

                If CrDr <= EnumClass.TransactionNatureEnum.CreditTransferReveral Then
                    If _BankNature = EnumClass.BankNatureEnum.CoopCS2 Then
                        If (myAccount.BaseType = SchemeBaseTypeEnum.Overdraft Or myAccount.BaseType = SchemeBaseTypeEnum.CcOverdraft) Then
                            ' A CoopCS2 credit to a loan account whose two interest indicators sum
                            ' above zero gets warning Trn0656.
                            If myAccount.AccountMaster.InterestInd7 + myAccount.AccountMaster.PenalInterestInd7 > 0 Then
                                WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0656") & "|"
                            End If
                        End If
                    End If
                End If

                ' An unauthorised loan schedule correction is an error
                If myAccount.BaseType = SchemeBaseTypeEnum.Overdraft Then
                    ' Any overdraft whose loan schedule correction is unauthorised is stopped,
                    ' whatever the voucher type.
                    If New dLoanDetails().IsLoanDetailsUnAuthorised(AcNo) Then
                        ErrorStr = ErrorStr & "Loan Repayments Schedule Correction is UnAuthorised"
                        blnValidAc = False
                        GoTo TrnInvalid
                    End If
                End If

                ' Posting to an ATM account is allowed only for the head cashier
                If _BankNature = EnumClass.BankNatureEnum.ForeignBank Then
                    If myAccount.BaseType = EnumClass.SchemeBaseTypeEnum.GlAdvancePL Then

                        If VoucherTakenFrom <> ModuleTypesEnum.CashDepNonHo Then
                            iCashierType = New dUsers
                            ' For foreign banks, posting to a GL/PL ATM account requires the
                            ' operator's cashier type to be 1. The CashDepNonHo module is exempt.
                            If New dATMDetails().IsATMAccount(myAccount.AcNo) AndAlso iCashierType.GetUserCashierType(OperatorID) <> 1 Then
                                ErrorStr = ErrorStr & "Only head cashier is allowed to post voucher in this account"
                                blnValidAc = False
                                GoTo TrnInvalid
                            End If
                        End If
                    End If
                End If
                ' Runs only when the non-forex path completes without any jump; a jump to
                ' TrnInvalid skips it.
                SetRemarksWarningMessages()
            End If

        Catch excep As Exception
            blnValidAc = False
            ' On any exception the result is never returned; the wrapped exception, tagged with
            ' this method's name, propagates to the caller instead.
            Throw LANVOVEXError(excep, "IsValidAccount", g_modName)
        End Try
' Every GoTo in the chain lands here, so the function returns the flag as it stood at the jump.
TrnInvalid:
        IsValidAccount = blnValidAc
    End Function
End Class
