' Checks one transaction entry already loaded into the class's fields, such as VoucherType,
' Accounts, ChequeNumber, TokenID, CrDr and the branch record. Three debit validators differ in
' which voucher types and account checks they apply. Each one starts with IsValidMain set to True,
' clears it on every failed check, and sends the voucher type to shared helpers for the cheque
' date, cheque number, pay orders, drafts and inter-branch items. IsValidCredits and
' IsValidForGovt cover the other side of the entry. Failures append resource messages to ErrorStr,
' each followed by "|", and advisory text goes to WarningMessages, so one call can report several
' problems.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Math

Partial Public Class uDailyTransactions

    Inherits BusinessCommon



#Region "Validating A Debit - Part"

    ''' <summary>
    ''' Runs its checks in a fixed order: token, cheque date, rules for the voucher type, the
    ''' source-1022 check, then the term-deposit cash limit. Most failures only clear IsValidMain,
    ''' so later checks still add their messages. The Exit Function calls inside the voucher-type
    ''' branches return False at once, because the function result has not been assigned yet.
    ''' </summary>
    Private Function IsValidDebitsCash() As Boolean
        Try
            Dim IsValidMain As Boolean
            Dim tBaseType As BaseTypeEnum
            Dim TokenInputMandt As Boolean
            Dim DepositAmount As Decimal
            IsValidMain = True
            tBaseType = Accounts.BaseType
            ' A token is mandatory by default when none was given, and the branch record can waive
            ' it. The class-level BranchMaster is loaded only if it is still Nothing. If GetRecord
            ' fails, the token stays mandatory.
            If Trim(TokenID) = "" Then
                TokenInputMandt = True
                If BranchMaster Is Nothing Then
                    BranchMaster = New bBranchMaster
                    If BranchMaster.GetRecord(mvarBranchCode) Then
                        If BranchMaster.TokenInputReqd = BranchMastTokenTypesEnum.gNo Then TokenInputMandt = False
                    End If
                Else
                    If BranchMaster.TokenInputReqd = BranchMastTokenTypesEnum.gNo Then TokenInputMandt = False
                End If
            End If

            ' A missing token is an error only when it is mandatory and the entry is not from the
            ' food coupon module, not an HO payment and not voucher type 1028.
            If Trim(TokenID) = "" And VoucherTakenFrom <> ModuleTypesEnum.gFoodCouponVoucher And VoucherType <> VoucherTypesEnum.HOPayment And VoucherType <> 1028 Then
                If TokenInputMandt Then ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0098") & "|" : IsValidMain = False
            End If
            ' On additions, a token is looked up with IsTokenInTrn only when it differs from
            ' OldTokenNumber. An unchanged token is never checked for reuse.
            If Trim(mvarTokenID) <> "" Then
                If TrnProcessType = TransProcessEnum.Add Then
                    If OldTokenNumber <> TokenID Then
                        If IsTokenInTrn() Then
                            IsValidMain = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0099") & "|"
                        End If
                    End If
                End If
            End If

            ' Runs for every voucher type. IsValidChequeDate ignores the types it does not cover,
            ' and it returns True for entries with a nonzero ChannelID.
            If IsValidChequeDate() = False Then IsValidMain = False

            Select Case VoucherType
                Case VoucherTypesEnum.DebitVoucher
                    ' A debit voucher on a loan account is rejected. After the inner Select, the
                    ' cheque number is validated for every debit voucher, including the loan case,
                    ' so both messages can appear together.
                    Select Case tBaseType
                        Case BaseTypeEnum.gClientDeposits
                            ' Client-deposit debits with no cheque are checked against the maximum
                            ' slip amount. Here the result is combined with IsValidMain, like
                            ' the other checks.
                            If mvarChequeNumber = 0 Then
                                If IsValidDebitMaxSlipAmount() = False Then IsValidMain = False
                            End If
                        Case BaseTypeEnum.LoansAndAdvances
                            IsValidMain = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0102") & "|"
                    End Select
                    If IsValidChequeNumber = False Then IsValidMain = False
                ' Type 1029 goes straight to IsValidChequeNumber, which for this type needs a
                ' loose cheque book leaf on a client-deposit account.
                Case 1029 'Loose Cash Book Payment
                    If IsValidChequeNumber = False Then IsValidMain = False
                Case VoucherTypesEnum.PayOrderPayment
                    If IsValidPayOrderPayment() = False Then IsValidMain = False
                Case VoucherTypesEnum.DraftPayment
                    If IsValidDraftPayment() = False Then IsValidMain = False
                Case VoucherTypesEnum.HOPayment
                    If IsValidHOPayment() = False Then IsValidMain = False
                ' The IBIT object validates itself and keeps its own ErrorStr. That text is
                ' appended as returned, with no separator added here.
                Case VoucherTypesEnum.gVchIBITPayment, VoucherTypesEnum.gVchIBITReversal
                    If IBIT.IsValid = False Then IsValidMain = False : ErrorStr = ErrorStr & IBIT.ErrorStr
                ' These voucher types are allowed only on loan accounts. For Ecs_Lcp, a failed
                ' disbursement-amount check returns False at once, so the source-1022 check below
                ' never runs for that entry.
                Case VoucherTypesEnum.Ecs_Lcp, VoucherTypesEnum.gVchBulkPayment
                    If tBaseType <> BaseTypeEnum.LoansAndAdvances Then
                        IsValidMain = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0103") & "|"
                        Exit Function
                    Else
                        If IsValidChequeNumber = False Then IsValidMain = False
                        If mvarVoucherType = VoucherTypesEnum.Ecs_Lcp Then
                            If isValidLoanDisbAmount() = False Then IsValidMain = False : Exit Function
                        End If
                    End If
                ' On this path these loan voucher types are always rejected, and the function
                ' returns False with no further checks.
                Case VoucherTypesEnum.gVchBLInterestServiced, VoucherTypesEnum.gVchBLInterestCharged, VoucherTypesEnum.gVchBLInterestReversal, VoucherTypesEnum.gVchBLPartialPayment, VoucherTypesEnum.gVchBLPrincipalReversal, VoucherTypesEnum.gVchBLServicingReversal, VoucherTypesEnum.gVchARBReleasePayment
                    IsValidMain = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0104") & "|"
                    Exit Function
            End Select

            ' Applies whatever the voucher type, and runs after the Select, so an early exit above
            ' skips it.
            If VoucherTakenFrom = 1022 Then
                If IsValidForOthPay(False) = False Then IsValidMain = False
            End If
            'Check the limit allowed for a cash withdrawal if the account is a Dep A/C
            If tBaseType = BaseTypeEnum.Term_Deposits Then
                ' There are two limit modes. When OtherDepInTDCashLimit is 1, the customer's total
                ' deposits across accounts are compared with CashWithdrawalLimit and this entry's
                ' amount is not used. Otherwise mvarAmount itself is compared. Example: with a
                ' limit of 20000.00, an entry of 25000.00 fails in the second mode. In the first
                ' mode it fails only if the customer total is above 20000.00. An amount exactly
                ' equal to the limit passes, because the test is strictly greater.
                If Accounts.DepositMaster.OtherDepInTDCashLimit = 1 Then
                    'calculate amount for given customer  in all accounts
                    DepositAmount = Accounts.DepositMaster.GetTotalDepositAmountForCustomer(Accounts.CustomerNumber)
                    If DepositAmount > (Accounts.DepositMaster.CashWithdrawalLimit) Then
                        ' The format "#########0.00" gives two decimals with no grouping, so
                        ' 1234.5 is shown as 1234.50.
                        ErrorStr = ErrorStr & DepositAmount.ToString("#########0.00") & "  " & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0105"), VB6.Format((Accounts.DepositMaster.CashWithdrawalLimit), "#########0.00"))
                        IsValidMain = False
                    End If
                Else
                    If mvarAmount > Accounts.DepositMaster.CashWithdrawalLimit Then
                        'alert the user...
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0105"), VB6.Format((Accounts.DepositMaster.CashWithdrawalLimit), "#########0.00")) & "|"
                        IsValidMain = False
                    End If
                End If
            End If
            If IsValidMain = False Then
                'alert the user...
            End If
            IsValidDebitsCash = IsValidMain
        Catch ex As Exception
            ' Any exception is wrapped by LANVOVEXError with the method name and g_modName and
            ' then rethrown. Callers therefore see an exception, never a False result, for a
            ' runtime failure.
            Throw LANVOVEXError(ex, "IsValidDebitsCash", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Has no token check and no deposit limit. No branch exits early, so every message that
    ''' applies is collected before the result is returned.
    ''' </summary>
    Private Function IsValidDebitsTransfer() As Boolean
        Try
            Dim IsValidMain As Boolean
            Dim tBaseType As BaseTypeEnum
            IsValidMain = True
            tBaseType = Accounts.BaseType
            ' All six inequalities must hold for the cheque date to be checked. Entries from any
            ' of the listed source modules skip it.
            If VoucherTakenFrom <> 1022 And VoucherTakenFrom <> ModuleTypesEnum.CashWithDraw And VoucherTakenFrom <> 171 And VoucherTakenFrom <> ModuleTypesEnum.LoanDisbursement And VoucherTakenFrom <> 301 And VoucherTakenFrom <> ModuleTypesEnum.gPayOrderCancel Then
                If IsValidChequeDate() = False Then IsValidMain = False
            End If

            Select Case VoucherType
                ' These voucher types need a loan account here, and only Ecs_Lcp also checks the
                ' disbursement amount. A non-loan account adds two messages: a literal one and the
                ' Trn0106 resource text.
                Case VoucherTypesEnum.Ecs_Lcp, VoucherTypesEnum.gVchBLInterestCharged, VoucherTypesEnum.gVchBLPartialPayment, VoucherTypesEnum.gVchBLServicingReversal, VoucherTypesEnum.gVchBulkPayment
                    Select Case tBaseType
                        Case BaseTypeEnum.LoansAndAdvances
                            If VoucherType = VoucherTypesEnum.Ecs_Lcp Then
                                If isValidLoanDisbAmount() = False Then IsValidMain = False
                            End If
                        Case Else
                            IsValidMain = False
                            ErrorStr = ErrorStr & "Given A/c is not of Loan A/c, Please select Loan A/c." & "|"
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0106") & "|"
                    End Select
                ' These are rejected on this path. By contrast, BLInterestCharged,
                ' BLPartialPayment, BLServicingReversal, Ecs_Lcp and bulk payment are accepted
                ' above for loan accounts.
                Case VoucherTypesEnum.gVchBLInterestServiced, VoucherTypesEnum.gVchBLInterestReversal, VoucherTypesEnum.gVchBLPrincipalReversal, VoucherTypesEnum.gVchARBReleasePayment
                    IsValidMain = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0107") & "|"
                Case VoucherTypesEnum.DebitVoucher
                    If VoucherTakenFrom = 1022 Then
                        'if other payment the validate the account no 
                        If IsValidForOthPay(False) = False Then IsValidMain = False
                    End If
                    'If A/c is GL type then no need to check chq no.
                    If Not (tBaseType = BaseTypeEnum.GeneralLedgerAccount And ChequeNumber = 0) Then
                        If IsValidChequeNumber() = False Then IsValidMain = False
                    End If

                Case VoucherTypesEnum.PayOrderPayment 'pay order
                    If IsValidPayOrderPayment() = False Then IsValidMain = False
                Case VoucherTypesEnum.DraftPayment 'draft
                    If IsValidDraftPayment() = False Then IsValidMain = False
                Case VoucherTypesEnum.gVchIBITPayment, VoucherTypesEnum.gVchIBITReversal
                    If IBIT.IsValid = False Then IsValidMain = False : ErrorStr = ErrorStr & IBIT.ErrorStr
            End Select
            IsValidDebitsTransfer = IsValidMain
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDebitsTransfer", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Accounts of base type 5 are refused unless the voucher is a bulk payment. Then the branch
    ''' record decides whether a bank code must be given and valid. These early failures return
    ''' False at once. The later checks only clear IsValidMain.
    ''' </summary>
    Private Function IsValidDebitsClearing() As Boolean
        Try
            Dim BranchMaster As bBranchMaster

            Dim IsValidMain As Boolean
            IsValidMain = True

            If Accounts.BaseType = 5 And mvarVoucherType <> VoucherTypesEnum.gVchBulkPayment Then
                IsValidMain = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0108") & "|"
                Exit Function
            End If
            ' The branch record is read into the local BranchMaster, which hides the class member
            ' of the same name inside this method. The cached member is neither read nor changed
            ' here.
            BranchMaster = New bBranchMaster
            Call BranchMaster.GetRecord(BranchCode)
            If (BranchMaster.BankCodeDuringClg = BranchMastYesNoEnum.gYes) Then
                ' A bank code of zero counts as missing.
                If (ClearingDetails.BankCode = 0) Then
                    ErrorStr = ErrorStr & " Bank Code is Wrong" & "|"
                    IsValidMain = False
                    Exit Function
                Else
                    ' CShort throws an overflow if the bank code is above 32767. The catch block
                    ' then re-raises it through LANVOVEXError.
                    If Not ValidBankCode(BranchCode, CShort(ClearingDetails.BankCode)) Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0109") & "|"
                        IsValidMain = False
                        Exit Function
                    End If
                End If
            End If


            ' Runs for all voucher types before the type-specific checks below.
            If IsValidChequeDate = False Then IsValidMain = False
            Select Case VoucherType
                Case VoucherTypesEnum.DebitVoucher
                    ' For a debit voucher, the cheque number is checked only when one was given. A
                    ' debit voucher without a cheque number passes this step.
                    If ChequeNumber <> 0 Then
                        If IsValidChequeNumber = False Then IsValidMain = False
                    End If
                Case VoucherTypesEnum.PayOrderPayment 'pay order
                    If IsValidPayOrderPayment() = False Then IsValidMain = False
                Case VoucherTypesEnum.DraftPayment 'draft
                    If IsValidDraftPayment() = False Then IsValidMain = False
                Case VoucherTypesEnum.gVchIBITPayment, VoucherTypesEnum.gVchIBITReversal
                    Dim IsValid As Boolean
                    IsValid = IBIT.IsValid
                    If IsValid = False Then IsValidMain = False : ErrorStr = ErrorStr & IBIT.ErrorStr
            End Select
            IsValidDebitsClearing = IsValidMain
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDebitsClearing", g_modName)
        End Try


    End Function
    ''' <summary>
    ''' Returns True at once when ChannelID is nonzero. The date is required only for debit
    ''' vouchers, types 1050 and 1074, and FDI payments in a central co-operative bank. IsDateValid
    ''' checks the date against the branch working date and the optional validity period, and its
    ''' message is appended on failure. IsValidChequeNumber passes the cheque book's ChequeValidity,
    ''' and the other callers use the default of 0.
    ''' </summary>
    Private Function IsValidChequeDate(Optional ByVal pChequeValidity As Integer = 0) As Boolean
        Dim strErr As String = ""
        Try
            If ChannelID <> 0 Then Return True
            If VoucherType = VoucherTypesEnum.DebitVoucher Or VoucherType = 1050 Or VoucherType = 1074 Or ((GetBankNature() = BankNatureEnum.CentralCoopBank) And (VoucherType = VoucherTypesEnum.gVchFDIPayment Or VoucherType = VoucherTypesEnum.gVchDailyFDIPayment)) Then
                If IsDateNull(ChequeDate) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0113") & "|"
                    Return False
                Else
                    ' Reads WorkingDate from the class-level BranchMaster, so that record must
                    ' already be loaded. A Nothing value raises an exception, which the Catch
                    ' rethrows.
                    If IsDateValid(ChequeDate, BranchMaster.WorkingDate, strErr, pChequeValidity) = False Then
                        ErrorStr = ErrorStr & strErr & "|"
                        Return False
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidChequeDate", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Starts as True and clears the result on each failure. Each GoTo to Exit_IsValidChequeNumber
    ''' keeps the result assigned so far. Unlike the other validators, exceptions are not rethrown:
    ''' the Catch appends the exception message to ErrorStr and returns False. As side effects, it
    ''' replaces the class member ChequeBook and may set NoofTimesChequeReturned.
    ''' </summary>
    Private Function IsValidChequeNumber() As Boolean
        Dim dttblChqBookList As New DataTable
        Dim objLooseChqBook As New bLooseChequeBook
        Try
            IsValidChequeNumber = True
            ' Only debit vouchers and types 1029, 1050 and 1074 are checked, plus FDI payments
            ' when the bank is a central co-operative bank. Every other voucher type passes at
            ' once.
            If (VoucherType = VoucherTypesEnum.DebitVoucher Or VoucherType = 1029 Or VoucherType = 1050 Or VoucherType = 1074) = False Then
                If GetBankNature() <> BankNatureEnum.CentralCoopBank Then GoTo Exit_IsValidChequeNumber
                If (VoucherType = VoucherTypesEnum.gVchFDIPayment Or VoucherType = VoucherTypesEnum.gVchDailyFDIPayment) = False Then GoTo Exit_IsValidChequeNumber
            End If
            If VoucherTakenFrom = ModuleTypesEnum.gDepositLoanLinking Or VoucherTakenFrom = ModuleTypesEnum.gPrematureFDClosure Then GoTo Exit_IsValidChequeNumber
            ' Accounts of base type 5 or 6 pass without checks, and so do base type 1 accounts
            ' with no cheque number.
            If Accounts.BaseType = 5 Or Accounts.BaseType = 6 Or (Accounts.BaseType = 1 And mvarChequeNumber = 0) Then
                GoTo Exit_IsValidChequeNumber
            End If
            ChequeBook = New bChequeBook
            ' With no cheque number the entry still passes. If the account has any valid cheque
            ' books, a warning is added as well.
            If ChequeNumber = 0 Then
                dttblChqBookList = ChequeBook.GetValidChequeBookList(mvarAcNo)
                If dttblChqBookList.Rows.Count = 0 Then GoTo Exit_IsValidChequeNumber
                WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0114") & "|"
                GoTo Exit_IsValidChequeNumber
            End If
            ' The cheque must exist in the account's regular cheque book. A book that is found is
            ' then checked for its own cancellation, and after that for the status of the single
            ' leaf in ChequeBook(ChequeNumber).
            If (VoucherType = VoucherTypesEnum.DebitVoucher Or VoucherType = 1050 Or VoucherType = 1074 Or VoucherType = VoucherTypesEnum.gVchFDIPayment Or VoucherType = VoucherTypesEnum.gVchDailyFDIPayment) = True Then
                If ChequeBook.GetRecordForTransaction(gBranchCode(AcNo), AcNo, ChequeNumber, ChequeAlpha) = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0115") & "|"
                    IsValidChequeNumber = False
                Else
                    If ChequeBook.Indicator = ChequeBookIndicatorEnum.Cancelled Then
                        IsValidChequeNumber = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0116") & "|" & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0117") & "|"
                        ' When the whole book is cancelled, the function returns at once. The
                        ' status of the single cheque and the duplicate check are skipped.
                        Exit Function
                    End If
                    Select Case ChequeBook(ChequeNumber)
                        Case ChequeBookStatusEnum.Cancelled
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0118") & "|"
                            IsValidChequeNumber = False
                        Case ChequeBookStatusEnum.gChqIssued
                            ' A leaf with status gChqIssued is accepted only while the entry is
                            ' being deleted.
                            If TrnProcessType <> TransProcessEnum.Deletion Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0119") & "|"
                                IsValidChequeNumber = False
                            End If
                        Case ChequeBookStatusEnum.Used
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0120") & "|"
                            IsValidChequeNumber = False
                    End Select
                End If
                ' The date is checked again, now with the cheque book's validity period. A failure
                ' jumps past the stop-payment check, the duplicate check and the return count.
                If IsValidChequeDate(ChequeBook.ChequeValidity) = False Then IsValidChequeNumber = False : GoTo Exit_IsValidChequeNumber
                ' Central co-operative banks also look for a stop-payment on this cheque. A match
                ' fails the cheque and skips the remaining steps.
                If GetBankNature() = BankNatureEnum.CentralCoopBank Then
                    If ChequeBook.GetRecordForStopPayTrn(BranchCode, AcNo, ChequeNumber, "") = True Then
                        ErrorStr = ErrorStr & " Cheque Number is Stop-Paid In Given A/c" & " " & "(Multiple)|"
                        IsValidChequeNumber = False
                        GoTo Exit_IsValidChequeNumber
                    End If
                End If
            End If
            ' For type 1029, the cheque number must be nonzero and the account must be a client
            ' deposit. The leaf must also exist in the loose cheque book for BranchCode. A loose
            ' leaf that is already issued fails, while one marked Used passes with no message.
            If VoucherType = 1029 Then ''Loose Cash Book Payment 
                If ChequeNumber = 0 Then
                    IsValidChequeNumber = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0121") & "|"
                    Exit Function
                End If
                If Accounts.BaseType <> BaseTypeEnum.gClientDeposits Then
                    IsValidChequeNumber = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0122") & "|"
                    Exit Function
                End If
                ' A warning is added when the account also has regular cheque books. The Trn0125
                ' warning below is added on every call that reaches it.
                dttblChqBookList = ChequeBook.GetValidChequeBookList(mvarAcNo)
                If dttblChqBookList.Rows.Count <> 0 Then
                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0114") & "|"
                End If

                objLooseChqBook = New bLooseChequeBook
                With objLooseChqBook
                    If .GetRecordForMarking(BranchCode, ChequeNumber, ChequeAlpha) Then
                        Select Case .CheqStatus(ChequeNumber)
                            Case ChequeBookStatusEnum.gChqIssued
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0123") & "|"
                                IsValidChequeNumber = False
                            Case ChequeBookStatusEnum.Used
                        End Select
                    Else
                        IsValidChequeNumber = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0124") & "|"
                    End If
                End With

                WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0125") & "|"
            End If
            ' The duplicate check runs only on additions and modifications, and only when the
            ' number differs from OldChequeNumber. An unchanged number is never looked up again.
            If (TrnProcessType = TransProcessEnum.Add Or _
                 TrnProcessType = TransProcessEnum.Modification) And _
                OldChequeNumber <> ChequeNumber Then
                If IsChequeInTransaction(AcNo, ChequeNumber) Then
                    IsValidChequeNumber = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0126") & "|" & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0491") & "|"
                End If
            End If
            ' For any positive cheque number, the number of earlier returns is stored in
            ' NoofTimesChequeReturned. This happens even when checks above have already failed, as
            ' long as no jump skipped it.
            If ChequeNumber > 0 Then
                NoofTimesChequeReturned = getHowManyTimesChequeReturn(AcNo, ChequeNumber)
            End If
Exit_IsValidChequeNumber:
        Catch Ex As Exception
            'alert the user...
            IsValidChequeNumber = False
            ErrorStr = ErrorStr & Ex.Message & "|"
        End Try
    End Function
    ''' <summary>
    ''' Runs the voucher-type checks first. Several failures return False at once through Exit
    ''' Function, before the result is assigned. After that, an entry with CrDr set to Credit must
    ''' be on a general ledger account of liability nature. GL accounts in the listed bank natures
    ''' must allow cash or transfer. The PAN rule applies to added debit vouchers marked Debit on
    ''' non-GL accounts.
    ''' </summary>
    Private Function IsValidCredits() As Boolean
        Try

            Dim IsValidMain As Boolean

            IsValidMain = True
            Select Case VoucherType
                Case VoucherTypesEnum.Government
                    If IsValidForGovt() = False Then IsValidMain = False
                Case VoucherTypesEnum.DraftPayment, VoucherTypesEnum.PayOrderPayment, VoucherTypesEnum.gVchFDIPayment, VoucherTypesEnum.HOPayment, VoucherTypesEnum.gVchDailyFDIPayment
                    If IsValidInstrumentIssue() = False Then IsValidMain = False
                Case VoucherTypesEnum.UtilityPayment
                    If IsValidForUtility() = False Then IsValidMain = False
                Case VoucherTypesEnum.gVchIBITPayment, VoucherTypesEnum.gVchIBITReversal
                    Dim IsValid As Boolean
                    IsValid = IBIT.IsValid
                    ' The reference branch name is filled from IBIT.RefBranch whether or not the
                    ' item is valid. IsValidMain then takes IBIT's verdict directly.
                    mvarRefBranchName = gBranchName(IBIT.RefBranch)
                    If IsValid = False Then ErrorStr = ErrorStr & IBIT.ErrorStr
                    IsValidMain = IsValid
                Case VoucherTypesEnum.LockerRent
                    ' IsValidMain is still True at this point, so assigning IsValidLocker's result
                    ' gives the same outcome as combining it.
                    IsValidMain = IsValidLocker()
                Case VoucherTypesEnum.gVchBLPrincipalRepayment, VoucherTypesEnum.gVchBLInterestServiced, VoucherTypesEnum.gVchBLInterestReversal, VoucherTypesEnum.gVchBLPrincipalReversal, VoucherTypesEnum.gVchARBReleasePayment
                    If Accounts.BaseType <> BaseTypeEnum.LoansAndAdvances Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0106") & "|"
                        IsValidMain = False
                        Exit Function
                    End If
                ' On this path these voucher types are always rejected, with an immediate False.
                Case VoucherTypesEnum.Ecs_Lcp, VoucherTypesEnum.gVchBLInterestCharged, VoucherTypesEnum.gVchBLPartialPayment, VoucherTypesEnum.gVchBLServicingReversal, VoucherTypesEnum.gVchBulkPayment
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0492") & "|"
                    IsValidMain = False
                    Exit Function
                Case VoucherTypesEnum.DebitVoucher
                    If Accounts.BaseType = BaseTypeEnum.LoansAndAdvances Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0102") & "|"
                        IsValidMain = False
                        Exit Function
                    End If
            End Select
            If CrDr = TransactionNatureEnum.Credit Then
                If Accounts.BaseType <> BaseTypeEnum.GeneralLedgerAccount Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0127") & "|"
                    IsValidMain = False
                    Exit Function
                End If
                ' Both the base type and the GL account nature must match. A failure of either one
                ' returns False at once.
                If Accounts.GLPL.AccountNature <> ASLiLBalAccNatEnum.gLiability Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0128") & "|"
                    IsValidMain = False
                    Exit Function
                End If
            End If
            If Accounts.BaseType = BaseTypeEnum.GeneralLedgerAccount Then
                ' The allowed-transaction rule applies only to the five listed bank natures. For
                ' any other nature, a GL account passes whatever its TrnAllow is. OrElse stops
                ' calling GetBankNature at the first match.
                If GetBankNature() = BankNatureEnum.gIndependentBank OrElse GetBankNature() = BankNatureEnum.PrimaryAgriculturalCoOpBank OrElse GetBankNature() = BankNatureEnum.gPrimaryCoOpBank OrElse GetBankNature() = BankNatureEnum.UrbanCooperativeBank OrElse GetBankNature() = BankNatureEnum.StateCooperative Then
                    ' The Then branch is left empty on purpose: cash-allowed or transfer-allowed
                    ' passes, and any other TrnAllow value fails at once.
                    If Accounts.GLPL.TrnAllow = TransactionAllowTypeEnum.gCashAllowed Or Accounts.GLPL.TrnAllow = TransactionAllowTypeEnum.gTransferAllowed Then
                    Else
                        ErrorStr = ErrorStr & "Credit entry not allowed in this account" & "|"
                        IsValidMain = False
                        Exit Function
                    End If
                End If
            End If
            'PAN Number is required
            If CrDr = TransactionNatureEnum.Debit And VoucherType = VoucherTypesEnum.DebitVoucher And TrnProcessType = TransProcessEnum.Add And Accounts.BaseType <> BaseTypeEnum.GeneralLedgerAccount Then
                ' When IsPANNoReqd is set, an amount at or above MaxPANAmtForCashDeposit with no
                ' CustomerPANNo fails and returns at once. Otherwise the same condition only adds
                ' a warning. Example: with a threshold of 50000, an amount of exactly 50000
                ' triggers the rule because the test is >=, while 49999.99 does not.
                If IsPANNoReqd = True Then
                    If Amount >= MaxPANAmtForCashDeposit Then
                        If CustomerPANNo = "" Then
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0129"), MaxPANAmtForCashDeposit) & "|" & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0130") & "|"
                            IsValidMain = False
                            Exit Function
                        End If
                    End If
                Else
                    If Amount >= MaxPANAmtForCashDeposit Then
                        If CustomerPANNo = "" Then
                            WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0131") & "|"
                        End If
                    End If
                End If
            End If

            IsValidCredits = IsValidMain
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidCredits", g_modName)
        End Try

End Function
    ''' <summary>
    ''' Checks the government details field by field and stops at the first missing value, so each
    ''' call reports at most one message. Every failure returns False, because the result is set to
    ''' True only after all five checks pass.
    ''' </summary>
    Private Function IsValidForGovt() As Boolean
        Dim GovtDtls As bTrnGovernment
        Try
            GovtDtls = GovtDetailsObj
            With GovtDtls
                ' A Head or SubHead of zero counts as missing.
                If .Head = 0 Then ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0132") & "|" : Exit Function
                If .SubHead = 0 Then ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0133") & "|" : Exit Function
                If .PartyName = "" Then ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0134") & "|" : Exit Function
                If .RefNo = "" Then ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0135") & "|" : Exit Function
                If .RefDescr = "" Then ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0136") & "|" : Exit Function
            End With
            IsValidForGovt = True
        Catch ex As Exception
            ' Exceptions, including a Nothing GovtDetailsObj reached through the With block, are
            ' wrapped and rethrown like in the other validators.
            Throw LANVOVEXError(ex, "IsValidForGovt", g_modName)
        End Try

    End Function

#End Region

End Class
