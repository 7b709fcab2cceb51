' Validation checks for a voucher in the daily transaction class: cheque numbers against the
' account's cheque book or the branch's loose cheques, credit-side rules chosen by voucher type,
' and the detail records behind government and utility payments. The checks read voucher state
' already loaded on the instance (VoucherType, CrDr, TrnProcessType, ChequeNumber, AcNo,
' BranchCode and the myAccount record), so that state must be filled before any check runs.
' Blocking problems are appended to ErrorStr and make the check return False. Non-blocking notes
' go to WarningMessages and leave the result True. Each message ends with "|", so several can pile
' up in one string. Unexpected exceptions are rethrown through LANVOVEXError, tagged with the
' method name and g_modName.
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bDailyTransactions
    Inherits BusinessCommon
    Implements IDisposable

#Region "Variable Declaration"
#End Region
#Region "CheckFunctions"
    ''' <summary>
    ''' Decides whether the voucher's cheque may be used and returns False only on a blocking error.
    ''' Many cheque problems are raised as errors when the voucher is being passed
    ''' (IsCalledFromPassing) or is a clearing debit, and only as warnings otherwise. For example, a
    ''' stopped cheque on an ordinary receipt voucher adds Trn0120 to WarningMessages and still
    ''' returns True, but the same cheque during passing adds it to ErrorStr and returns False. As a
    ''' side effect it also sets ChequeBook and NoofTimesChequeReturned.
    ''' </summary>
    Private Function IsValidChequeNumber() As Boolean
        Dim dt As DataTable
        Dim ReturnValue As Boolean = True
        Dim odLooseChequeBook As bLooseChequeBook = New bLooseChequeBook
        Try
            Dim odbparemter As bBankParameters
            Dim i As Short
            ' Banker's cheques and payment vouchers go through cheque checks only for banks of
            ' Banking nature. For those banks IsValidCredits skips the instrument-issue check on
            ' the same two voucher types.
            If VoucherType = VoucherTypesEnum.ReceiptVoucher Or VoucherType = VoucherTypesEnum.UncalledTransaction Or VoucherType = VoucherTypesEnum.LooseChequeWithdrawal Or VoucherType = VoucherTypesEnum.InwardClearing OrElse (_BankNature = BankNatureEnum.Banking AndAlso (VoucherType = VoucherTypesEnum.BankersCheque Or VoucherType = VoucherTypesEnum.PaymentVoucher)) Then
                ' And binds tighter than Or here, so CCAC and LNAC accounts always skip the cheque
                ' checks, while GLAc3 accounts skip them only when mvarChequeNumber is 0.
                If myAccount.BaseType = BaseTypeEnum.CCAC Or myAccount.BaseType = BaseTypeEnum.LNAC Or myAccount.BaseType = BaseTypeEnum.GLAc3 And mvarChequeNumber = 0 Then
                Else
                    ChequeBook = New bChequeBook
                    ' No cheque number given: inward clearing taken from outside the transaction
                    ' modules needs no cheque. Otherwise the account is looked up for a valid
                    ' cheque book.
                    If ChequeNumber = 0 Then
                        If VoucherTakenFrom = ModuleTypesEnum.OtherThanTransactions AndAlso _
                        VoucherType = VoucherTypesEnum.InwardClearing Then
                            Exit Try
                        Else
                            dt = ChequeBook.GetValidChequeBookList(mvarAcNo)
                        End If
                        ' Without a valid cheque book, a missing cheque number is accepted
                        ' silently. With one, it only draws the Trn0114 warning, and during
                        ' passing nothing is added at all.
                        If dt.Rows.Count = 0 Then Exit Try
                        If IsCalledFromPassing = False Then
                            WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0114") & "|"
                        End If
                    Else
                        If VoucherType = VoucherTypesEnum.ReceiptVoucher OrElse VoucherType = VoucherTypesEnum.UncalledTransaction OrElse VoucherType = VoucherTypesEnum.InwardClearing OrElse VoucherType = VoucherTypesEnum.BankersCheque OrElse VoucherType = VoucherTypesEnum.PaymentVoucher Then
                            ' The cheque must exist in the account's cheque book for this branch,
                            ' number and alpha series. Otherwise the check fails at once with
                            ' Trn0115.
                            If ChequeBook.GetRecordForTransaction(BranchCode, AcNo, ChequeNumber, ChequeAlpha) = False Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0115") & "|"
                                ReturnValue = False
                                Exit Try
                            End If
                            ' When the cheque book's Indicator is 9, the remaining cheque-status
                            ' checks are skipped. The book is rejected during passing or on a
                            ' clearing debit, and otherwise only warned about.
                            If ChequeBook.Indicator = 9 Then
                                If IsCalledFromPassing Or mvarCrDr = TransactionNatureEnum.ClearingDebit Then
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0116") & "|" & GetBusinessMessage(BusinessResource.TransResource, "Trn0117") & "|"
                                    ReturnValue = False
                                    Exit Try
                                End If
                                WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0116") & "|" & GetBusinessMessage(BusinessResource.TransResource, "Trn0117") & "|"
                                Exit Try
                            End If
                            i = 0
                            ' Reads the status of this cheque leaf through the cheque book's
                            ' default indexed property.
                            Select Case ChequeBook(ChequeNumber)
                                Case ChequeBookStatusEnum.Cancelled
                                    If IsCalledFromPassing Or mvarCrDr = TransactionNatureEnum.ClearingDebit Then
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0118") & "|"
                                        ReturnValue = False
                                        Exit Try
                                    End If
                                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0118") & "|"
                                Case ChequeBookStatusEnum.Used
                                    ' A used cheque is ignored when the voucher is being deleted.
                                    ' For transfer debits it is also blocking in regional rural
                                    ' banks, as well as in the passing and clearing-debit cases.
                                    If TrnProcessType <> TransProcessEnum.Deletion Then
                                        If IsCalledFromPassing Or mvarCrDr = TransactionNatureEnum.ClearingDebit Or (mvarCrDr = TransactionNatureEnum.TransferDebit AndAlso GetBankNature() = BankNatureEnum.RegionalRuralBank) Then
                                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0119") & "|"
                                            ReturnValue = False
                                            Exit Try
                                        End If
                                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0119") & "|"
                                    End If
                                Case ChequeBookStatusEnum.StopPayment
                                    ' The flag records that a stop payment was already reported
                                    ' from the leaf status, so the separate stop-payment lookup
                                    ' further down does not add Trn0120 a second time.
                                    i = 1
                                    If IsCalledFromPassing Or mvarCrDr = TransactionNatureEnum.ClearingDebit Then
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0120") & "|"
                                        ReturnValue = False
                                        Exit Try
                                    End If
                                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0120") & "|"
                            End Select
                            ' IsValidChequeDate is expected to add its own message, because no
                            ' text is appended here when the cheque's validity date fails.
                            If IsValidChequeDate(ChequeBook.ChequeValidity) = False Then
                                ReturnValue = False
                                Exit Try
                            End If
                            If i = 0 AndAlso IsChequeAlreadyStopPayed(BranchCode, AcNo, ChequeNumber, ChequeAlpha) Then
                                If IsCalledFromPassing Or mvarCrDr = TransactionNatureEnum.ClearingDebit Then
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0120") & "|"
                                    ReturnValue = False
                                    Exit Try
                                End If
                                WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0120") & "|"
                            End If
                            ' In urban cooperative banks, a cheque whose ChequeType is not 1 may
                            ' only be used at the account's own branch. Appending "" turns an
                            ' empty ChequeType into a string that Val reads as 0, so such cheques
                            ' are branch-bound too.
                            If GetBankNature() = BankNatureEnum.UrbanCooperativeBank AndAlso Val(ChequeBook.ChequeType & "") <> 1 AndAlso myAccount.BranchCode <> BranchCode Then
                                ErrorStr &= "Inter branch transaction is not allowed for this cheque.|"
                                ReturnValue = False
                                Exit Try
                            End If
                        End If
                        ' Loose cheque withdrawals are allowed only on SBAC accounts. The leaf is
                        ' looked up in the branch's loose cheque book instead of the account's own
                        ' book.
                        If VoucherType = VoucherTypesEnum.LooseChequeWithdrawal Then
                            If ChequeNumber = 0 Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0121") & "|"
                                ReturnValue = False
                                Exit Try
                            End If
                            odbparemter = New bBankParameters
                            odbparemter.GetRecord()
                            If myAccount.BaseType <> BaseTypeEnum.SBAC Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0122") & "|"
                                ReturnValue = False
                                Exit Try
                            End If
                            dt = ChequeBook.GetValidChequeBookList(mvarAcNo)
                            ' Having a regular valid cheque book does not block a loose cheque
                            ' withdrawal. It only adds the Trn0114 warning.
                            If dt.Rows.Count <> 0 Then
                                WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0114") & "|"
                            End If
                            odLooseChequeBook = New bLooseChequeBook
                            With odLooseChequeBook
                                ' The loose leaf must exist for the branch, number and alpha
                                ' series (Trn0124 if not) and must not be used already (Trn0123).
                                ' A stop-payment or any other status is let through.
                                If .GetRecordForMarking(BranchCode, ChequeNumber, ChequeAlpha) Then
                                    Select Case odLooseChequeBook(ChequeNumber)
                                        Case ChequeBookStatusEnum.Used
                                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0123") & "|"
                                            ReturnValue = False
                                            Exit Try
                                        Case ChequeBookStatusEnum.StopPayment
                                        Case Else
                                    End Select
                                Else
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0124") & "|"
                                    ReturnValue = False
                                    Exit Try
                                End If
                            End With
                            ' A successful loose cheque withdrawal always carries the Trn0125
                            ' warning.
                            WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0125") & "|"
                        End If
                        ' The duplicate-use check runs only on add and modification, and only when
                        ' the number differs from OldChequeNumber. This way, editing a voucher
                        ' that keeps cheque 1234 does not match its own earlier entry.
                        If (TrnProcessType = TransProcessEnum.Add Or TrnProcessType = TransProcessEnum.Modification) AndAlso ChequeNumber <> OldChequeNumber AndAlso IsChequeInTransaction(AcNo, ChequeNumber) Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0126") & "|" & GetBusinessMessage(BusinessResource.TransResource, "Trn0117") & "|"
                            ReturnValue = False
                            Exit Try
                        End If
                        If ChequeNumber > 0 Then
                            ' Stores the account's return count for this cheque number in
                            ' NoofTimesChequeReturned for use outside this check.
                            NoofTimesChequeReturned = getHowManyTimesChequeReturn(AcNo, ChequeNumber)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidChequeNumber", g_modName)
        Finally
            ' Releases the data table whichever path left the Try block, including the early Exit
            ' Try exits.
            odLooseChequeBook = Nothing
            If Not dt Is Nothing Then
                dt.Rows.Clear()
                dt.Dispose()
            End If
            dt = Nothing
        End Try
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Runs the credit-side rules: first a check picked by VoucherType, then rules common to every
    ''' voucher type. The result starts True. After the Select, later steps only ever set it to
    ''' False or return False, so a False result from a type-specific check is never turned back to
    ''' True. Several branches exit at the first failure, so later rules and their messages are then
    ''' not reached.
    ''' </summary>
    Private Function IsValidCredits() As Boolean
        Dim IBITValid As Boolean
        Try
            IsValidCredits = True
            Select Case VoucherType
                Case VoucherTypesEnum.Government
                    IsValidCredits = IsValidForGovt()
                Case VoucherTypesEnum.DemandDraft, VoucherTypesEnum.PayOrder, VoucherTypesEnum.PaymentVoucher, VoucherTypesEnum.BankersCheque, VoucherTypesEnum.GiftCheque
                    ' Banker's cheques and payment vouchers at Banking-nature banks are validated
                    ' as cheques in IsValidChequeNumber, so the instrument-issue check is skipped
                    ' for them.
                    If (VoucherType = VoucherTypesEnum.BankersCheque Or VoucherType = VoucherTypesEnum.PaymentVoucher) And _BankNature = BankNatureEnum.Banking Then
                    Else
                        IsValidCredits = IsValidInstrumentIssue()
                    End If
                Case VoucherTypesEnum.UtilityPayment
                    IsValidCredits = IsValidForUtility()
                Case VoucherTypesEnum.IBITCredit, VoucherTypesEnum.IBITDebit
                    ' The reference branch name is filled in even when the inter-branch entry
                    ' fails. Any IBIT errors are carried over into this object's ErrorStr.
                    IBITValid = IBIT.IsValid()
                    mvarRefBranchName = gBranchName(IBIT.RefBranch)
                    If Not IBITValid Then
                        ErrorStr &= IBIT.ErrorStr
                    End If
                    IsValidCredits = IBITValid
                Case VoucherTypesEnum.LockerRent
                    IsValidCredits = IsValidLocker()
                Case VoucherTypesEnum.SecondCredit, VoucherTypesEnum.LoanRepayment, VoucherTypesEnum.LoanPenalCredit, VoucherTypesEnum.LoanInterestCredit, VoucherTypesEnum.LoanChargesCredit
                    ' Second credits and loan repayment, penal, interest and charges credits are
                    ' accepted only on CCAC accounts.
                    If myAccount.BaseType <> BaseTypeEnum.CCAC Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0106") & "|"
                        IsValidCredits = False
                        Exit Function
                    End If
                    If myAccount.BaseType = BaseTypeEnum.CCAC AndAlso VoucherType = VoucherTypesEnum.SecondCredit Then
                        Dim dbLoanAccountTypePara As New dLoanAccountTypePara
                        ' When the loan account type parameters restrict this, a second credit is
                        ' refused while unauthorised credit entries for the account are still
                        ' waiting in the queue.
                        If dbLoanAccountTypePara.IsUnauthorisedSecondCreditEntryRestrict(myAccount.AcType, myAccount.CurrencyCode) = True Then
                            Dim dbDailyTransaction As dDailytransactions = New dDailytransactions
                            If dbDailyTransaction.IsUnAuthoTrnInQueueForLoanAdv(myAccount.AcNo, 1) = True Then
                                ErrorStr = ErrorStr & "There are un-authorised credit entries in the queue for this account, Further credits are not allowed until unauthorised entries are cleared" & "|".ToString
                                IsValidCredits = False
                                Exit Function
                            End If
                        End If
                    End If
                ' Disbursement, debit-side loan vouchers and loan closure debits are always
                ' refused by this credit validation.
                Case VoucherTypesEnum.LoanDisbursementVoucher, VoucherTypesEnum.LoanPenalDebit, VoucherTypesEnum.LoanInterestDebit, VoucherTypesEnum.LoanChargesDebit, VoucherTypesEnum.LoanClosureDebit
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0104") & "|"
                    IsValidCredits = False
                    Exit Function
                ' Receipt and uncalled vouchers cannot be posted to CCAC or SBLN accounts.
                Case VoucherTypesEnum.ReceiptVoucher, VoucherTypesEnum.UncalledTransaction
                    If myAccount.BaseType = BaseTypeEnum.CCAC Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0102") & "|"
                        IsValidCredits = False
                        Exit Function
                    ElseIf myAccount.BaseType = BaseTypeEnum.SBLN Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1021") & "|"
                        IsValidCredits = False
                        Exit Function
                    End If
                Case VoucherTypesEnum.PPFDeposit, VoucherTypesEnum.PPFDepositTransfer, VoucherTypesEnum.PPFDepositWithdrawal
                    IsValidCredits = IsValidPPF()
                Case VoucherTypesEnum.TppTransfer
                    IsValidCredits = IsValidForTPPTrn()
                Case VoucherTypesEnum.CashPensionPayment, VoucherTypesEnum.ClearingPensionPayment
                    IsValidCredits = IsValidPensionPayment()
                Case VoucherTypesEnum.TransactionKAVACHpay
                    IsValidCredits = IsValidCPCSReceive()
            End Select
            ' A debit reaching the credit rules is allowed only on a GLAc3 account of Income
            ' nature. The one exception is a trading-account GL at a district cooperative bank.
            ' For example, a debit to an SB account fails with Trn0127, and a debit to an expense
            ' GL fails with Trn0128.
            If (CrDr = EnumClass.TransactionNatureEnum.Debit) Then
                If myAccount.BaseType <> BaseTypeEnum.GLAc3 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0127") & "|"
                    IsValidCredits = False
                    Exit Function
                ElseIf myAccount.GLPL.AccountNature <> PLNatureEnum.Income Then
                    If GetBankNature() = BankNatureEnum.DistrictCoopBank And myAccount.GLPL.AccountNature = PLNatureEnum.TradingAccount Then
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0128") & "|"
                        IsValidCredits = False
                        Exit Function
                    End If
                End If
            End If
            If myAccount.BaseType = BaseTypeEnum.GLAc3 Then
                ' For these bank natures, GL accounts whose TrnAllow is neither Credit nor No need
                ' an access right granting the operator credit on the account. A failure of the
                ' access lookup itself is treated the same as a denial.
                If (_BankNature = BankNatureEnum.NABard OrElse _BankNature = BankNatureEnum.NABardFCI OrElse _BankNature = BankNatureEnum.Bharti OrElse _BankNature = BankNatureEnum.RegionalRuralBank OrElse _BankNature = BankNatureEnum.EBA) Then
                    If myAccount.GLPL.TrnAllow <> trnalw.Credit AndAlso myAccount.GLPL.TrnAllow <> trnalw.No Then
                        Dim dbAcAccessRights As New dAcAccessRights
                        Try
                            If dbAcAccessRights.IsValidAcForAccess(OperatorID, AcNo, AcAccessEnum.Credit) = False Then
                                ErrorStr = ErrorStr & "Credit entry not allowed in this account|"
                                IsValidCredits = False
                                Exit Function
                            End If
                        Catch ex As Exception
                            ErrorStr = ErrorStr & "Credit entry not allowed in this account|"
                            IsValidCredits = False
                            Exit Function
                        Finally
                            dbAcAccessRights = Nothing
                        End Try

                    End If
                End If
            End If
            ' The PAN rule applies only to new or authorised cash or receipt credits on non-GL
            ' accounts. The comparison is >=, so an amount exactly equal to
            ' MaxPANAmtForCashDeposit already needs a PAN. A blank PAN is then an error when
            ' IsPANNoReqd is set, and only a warning when it is not.
            If (CrDr = EnumClass.TransactionNatureEnum.Credit) And (VoucherType = VoucherTypesEnum.ReceiptVoucher OrElse VoucherType = VoucherTypesEnum.CashTransaction) And (TrnProcessType = TransProcessEnum.Add OrElse TrnProcessType = TransProcessEnum.Authorisation) Then
                If myAccount.BaseType <> BaseTypeEnum.GLAc3 Then
                    If IsPANNoReqd Then
                        If Amount >= MaxPANAmtForCashDeposit Then
                            If String.IsNullOrEmpty(CustomerPANNo) OrElse CustomerPANNo.Trim = String.Empty Then
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0129"), MaxPANAmtForCashDeposit) & "|" & GetBusinessMessage(BusinessResource.TransResource, "Trn0130") & "|"
                                IsValidCredits = False
                                Exit Function
                            End If
                        End If
                    Else
                        If Amount >= MaxPANAmtForCashDeposit Then
                            If String.IsNullOrEmpty(CustomerPANNo) OrElse CustomerPANNo.Trim = String.Empty Then
                                WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0131") & "|"
                            End If
                        End If
                    End If
                End If
            End If
            ' Teller GL checks run on add or modification when the voucher comes from the teller
            ' or transaction module. A failure returns False without adding any text here.
            If (TrnProcessType = TransProcessEnum.Add Or TrnProcessType = TransProcessEnum.Modification) AndAlso (mvarVoucherTakenFrom = ModuleTypesEnum.TellerVoucher Or mvarVoucherTakenFrom = ModuleTypesEnum.TRANSACTIONMODULE) Then
                If Not isValidTellerGLEntry() Then
                    Return False
                End If
            End If

            ' Third-party credits carrying a scroll ID on SBAC or CDAC accounts need the separate
            ' third-party transfer check.
            If mvarCrDr = TransactionNatureEnum.ThirdPartyCredit And mvarScrollID > 0 And (myAccount.BaseType = BaseTypeEnum.SBAC Or myAccount.BaseType = BaseTypeEnum.CDAC) Then
                If isValidThirdPartyTransfer() = False Then
                    Return False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidCredits", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Checks the government payment details in GovtDetailsObj. Unlike the utility check, it does
    ''' not stop at the first problem, so every failing field adds its own message and the result is
    ''' False if any one fails.
    ''' </summary>
    Private Function IsValidForGovt() As Boolean
        Dim odbBankParameters As New bBankParameters
        odbBankParameters = New bBankParameters
        Try
            With GovtDetailsObj
                IsValidForGovt = True
                If .Head = Nothing Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0132") & "|"
                    IsValidForGovt = False
                End If

                If .SubHead = Nothing Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0133") & "|"
                    IsValidForGovt = False
                End If
                If .PartyName = "" Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0134") & "|"
                    IsValidForGovt = False
                End If
                If .RefNo = "" Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0135") & "|"
                    IsValidForGovt = False
                End If
                If .RefDescr = "" Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0136") & "|"
                    IsValidForGovt = False
                End If
                ' Tax period rules: both ends must be dates or neither. From may not be later than
                ' To, and From may not be later than the transaction date. Each one-sided case has
                ' its own message.
                If IsDate(.TaxPeriodFrom) And IsDate(.TaxPeriodTo) Then
                    If CDate(.TaxPeriodFrom) > CDate(.TaxPeriodTo) Then
                        IsValidForGovt = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0137") & "|"
                    End If
                End If
                If IsDate(.TaxPeriodFrom) And Not IsDate(.TaxPeriodTo) Then
                    IsValidForGovt = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0138") & "|"
                End If
                If IsDate(.TaxPeriodTo) And Not IsDate(.TaxPeriodFrom) Then
                    IsValidForGovt = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0139") & "|"
                End If
                If IsDate(.TaxPeriodFrom) Then
                    If CDate(.TaxPeriodFrom) > CDate(TrnDate) Then
                        IsValidForGovt = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0140") & "|"
                    End If
                End If
                ' A PAN or TAN may be left blank. When given, it must be exactly 10 characters
                ' after trimming, so both "ABCDE1234" (9) and an 11-character value fail.
                If (Trim(.PanNo) <> "") Then
                    If (Len(Trim(.PanNo)) < 10 Or Len(Trim(.PanNo)) > 10) Then
                        IsValidForGovt = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0141") & "|"
                    End If
                End If
                If (Trim(.TANNo) <> "") Then
                    If (Len(Trim(.TANNo)) < 10 Or Len(Trim(.TANNo)) > 10) Then
                        IsValidForGovt = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0142") & "|"
                    End If
                End If
                ' The tax period end is checked against the financial year end only when the bank
                ' parameters record loads. If it does not load, this rule is skipped without a
                ' message.
                If odbBankParameters.GetRecord = True Then

                    If IsDate(.TaxPeriodTo) Then
                        If CDate(.TaxPeriodTo) > CDate(odbBankParameters.YearEndDate) Then
                            IsValidForGovt = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0143") & "|"
                        End If
                    End If
                End If
            End With
            odbBankParameters = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForGovt", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Checks the utility payment details in UtilityDetailsObj. It returns False at the first
    ''' missing field, so a missing service type hides any problem with the party name.
    ''' </summary>
    Private Function IsValidForUtility() As Boolean
        Try
            With UtilityDetailsObj
                IsValidForUtility = True
                If .ServiceType = Nothing Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0144") & "|"
                    IsValidForUtility = False
                    Exit Function
                End If
                If .PartyName = "" Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0145") & "|"
                    IsValidForUtility = False
                    Exit Function
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForUtility", g_modName)

        End Try
    End Function
#End Region

End Class
