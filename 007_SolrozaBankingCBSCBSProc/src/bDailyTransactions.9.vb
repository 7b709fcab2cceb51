' Validates the debit side of a daily transaction, with one routine for each mode: cash, transfer
' and clearing. Each routine starts from True and only ever sets False, and it picks its checks
' from the source module (VoucherTakenFrom), the voucher type and the base type of the loaded
' myAccount. Failures add resource messages to ErrorStr, each ending in "|". Non-blocking notices
' go to WarningMessages the same way, so callers can split both lists on "|". The shared helpers
' IsValidChequeDate and IsValidForInwardReturn read and write the same member state, such as the
' branch code, cheque fields and InwardReturnTrn, so myAccount and the voucher fields must be set
' before any routine is called.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.DAL
Imports Solroza.Banking.CBS.CBSBusiness.CBSBusinessImports.Facade
Imports Solroza.Banking.CBS.CBSData.CBSDataImports.Facade

Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Imports System.Web
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.WebResources

Partial Public Class bDailyTransactions
    Inherits BusinessCommon
    Implements IDisposable



    ''' <summary>
    ''' Validates a cash debit. Most failed checks set the result to False and then let later checks
    ''' run, so several errors can pile up in ErrorStr in one pass. Only some voucher types return
    ''' at once. myAccount must already be loaded because its BaseType is read first; if it is
    ''' Nothing, the resulting exception is wrapped by the Catch below.
    ''' </summary>
    Private Function IsValidDebitsCash() As Boolean
        Try
            Dim ChrChgPerc As Decimal
            Dim ChrChgAmt As Double
            Dim ChrChgAppTax As Single
            Dim ChrChg As Decimal
            Dim IsTokenRequired As Boolean
            Dim BaseType As EnumClass.BaseTypeEnum
            Dim IsDepChrChk As Boolean
            IsValidDebitsCash = True
            BaseType = myAccount.BaseType

            ' Currency exchange vouchers skip the whole body, so they always return True.
            If mvarVoucherTakenFrom <> EnumClass.ModuleTypesEnum.CurrencyExchange Then
                ' Remittance payments and the remittance module skip the token rules and the
                ' charge warning, but still reach the cheque and voucher-type checks below.
                If mvarVoucherTakenFrom <> EnumClass.ModuleTypesEnum.RemittancePayment And mvarVoucherTakenFrom <> EnumClass.ModuleTypesEnum.RemittanceModule Then
                    ' The token requirement is worked out only when TokenID is blank. It defaults
                    ' to required and is switched off only when the branch record has
                    ' TokenInputReqd = 0. If GetRecord fails, the token stays required. The branch
                    ' object is stored in BranchMaster on first use and reused on later calls
                    ' without being reloaded.
                    If Trim(TokenID) = "" Then
                        IsTokenRequired = True
                        If BranchMaster Is Nothing Then
                            BranchMaster = New bBranchMaster
                            If BranchMaster.GetRecord(mvarBranchCode) Then
                                If BranchMaster.TokenInputReqd = 0 Then
                                    IsTokenRequired = False
                                End If
                            End If
                        Else
                            If BranchMaster.TokenInputReqd = 0 Then
                                IsTokenRequired = False
                            End If
                        End If
                    End If
                    ' A missing token is an error only when one is required and the voucher is not
                    ' from the STD module and is not an HOPayment or CUSTODIAN_COMM voucher.
                    If Trim(TokenID) = "" And VoucherTakenFrom <> EnumClass.ModuleTypesEnum.STD And VoucherType <> EnumClass.VoucherTypesEnum.HOPayment And VoucherType <> VoucherTypesEnum.CUSTODIAN_COMM Then
                        If IsTokenRequired Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0098") & "|"
                            IsValidDebitsCash = False
                        End If
                    End If

                    ' A token that is given is checked only for on-day transactions that do not
                    ' come from a society, and only when it differs from OldTokenNumber, so saving
                    ' a voucher again with its old token skips the check. A token that fails
                    ' IsValidTokenForTrn gives Trn0100. A valid token that IsTokenInTrn reports as
                    ' already in use gives Trn0099.
                    If Trim(mvarTokenID) <> "" Then
                        If TrnProcessType = EnumClass.TransProcessEnum.OnDayTransaction Then
                            If mvarTrnFromSociety = False Then
                                If OldTokenNumber <> TokenID Then
                                    If IsValidTokenForTrn(BranchCode, Trim(mvarTokenID), Nothing) = True Then
                                        If IsTokenInTrn() = True Then
                                            IsValidDebitsCash = False
                                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0099") & "|"
                                        End If
                                    Else
                                        IsValidDebitsCash = False
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0100") & "|"
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' A nonzero charge from GetBCCTCharges only adds a warning and never fails
                    ' validation. The message is formatted with the charge, ChrChgPerc and
                    ' ChrChgAppTax as they stand after the call.
                    Dim chargeDal As New dBCTTParameters
                    ChrChg = chargeDal.GetBCCTCharges(mvarAcNo, mvarDepositNumber, mvarAmount, ChrChgAmt, ChrChgPerc, ChrChgAppTax)
                    If ChrChg <> 0 Then
                        WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0101"), ChrChg, ChrChgPerc.ToString, ChrChgAppTax.ToString) & "|"
                    End If
                End If

                ' When lngProgid is 79762 and the account is a KhataBook, the jump skips
                ' IsValidChequeDate. Every other combination runs the cheque date check before the
                ' voucher-type checks.
                If lngProgid = 79762 Then
                    If BaseType = EnumClass.BaseTypeEnum.KhataBook Then
                        GoTo wteltevia
                    End If
                End If
                If IsValidChequeDate() = False Then
                    IsValidDebitsCash = False
                End If
wteltevia:
                Select Case VoucherType
                    ' For debit vouchers, a DailyDeposit account with cheque number 0 must also
                    ' pass the maximum slip amount check. A loan account cannot take a cash debit
                    ' voucher at all (Trn0102), but checking continues. The cheque number is
                    ' checked for every base type.
                    Case EnumClass.VoucherTypesEnum.DebitVoucher, VoucherTypesEnum.DebitConsolidated
                        Select Case BaseType
                            Case EnumClass.BaseTypeEnum.DailyDeposit
                                If mvarChequeNumber = 0 Then
                                    If IsValidDebitMaxSlipAmount() = False Then
                                        IsValidDebitsCash = False
                                    End If
                                End If
                            Case EnumClass.BaseTypeEnum.LoanAccounts
                                IsValidDebitsCash = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0102") & "|"
                        End Select
                        If IsValidChequeNumber() = False Then
                            IsValidDebitsCash = False
                        End If
                    Case EnumClass.VoucherTypesEnum.CashPayment, VoucherTypesEnum.TotalAmount
                        If IsValidChequeNumber() = False Then
                            IsValidDebitsCash = False
                        End If
                    Case EnumClass.VoucherTypesEnum.InterestPayment
                        If IsValidChequeNumber() = False Then
                            IsValidDebitsCash = False
                        End If
                    Case EnumClass.VoucherTypesEnum.PayOrderPayment
                        If IsValidPayOrderPayment() = False Then
                            IsValidDebitsCash = False
                        End If
                    Case EnumClass.VoucherTypesEnum.DraftPayment
                        If IsValidDraftPayment() = False Then
                            IsValidDebitsCash = False
                        End If
                    Case EnumClass.VoucherTypesEnum.HOPayment
                        If IsValidHOPayment() = False Then
                            IsValidDebitsCash = False
                        End If
                    ' IBIT's own ErrorStr is appended unchanged; no "|" is added here, so any
                    ' separator must already be part of that text.
                    Case EnumClass.VoucherTypesEnum.MTSOPurchase, EnumClass.VoucherTypesEnum.MTSOPayment
                        If IBIT.IsValid = False Then
                            IsValidDebitsCash = False
                            ErrorStr = ErrorStr & IBIT.ErrorStr
                        End If

                    ' These voucher types are allowed only on loan accounts; any other account
                    ' returns at once. Ecs_Lcp must also pass the loan disbursement amount check,
                    ' and a failure there also returns at once.
                    Case EnumClass.VoucherTypesEnum.Ecs_Lcp, EnumClass.VoucherTypesEnum.Loan_Credit
                        If BaseType <> EnumClass.BaseTypeEnum.LoanAccounts Then
                            IsValidDebitsCash = False
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0103") & "|"
                            Exit Function
                        End If
                        If IsValidChequeNumber() = False Then
                            IsValidDebitsCash = False
                        End If
                        If mvarVoucherType = EnumClass.VoucherTypesEnum.Ecs_Lcp Then
                            If isValidLoanDisbAmount() = False Then
                                IsValidDebitsCash = False
                                Exit Function
                            End If
                        End If
                    ' These voucher types are never allowed as cash debits. Returning here also
                    ' skips the CashPayment, fixed deposit limit and teller GL checks below.
                    Case EnumClass.VoucherTypesEnum.GoldOrnamentDr, EnumClass.VoucherTypesEnum.GoldOrnamentCr, EnumClass.VoucherTypesEnum.YearlyPurchase, EnumClass.VoucherTypesEnum.MPBS_Reimbersement, EnumClass.VoucherTypesEnum.BKCCS_Udhaar, EnumClass.VoucherTypesEnum.BKCCS_NijMasodaVikri
                        IsValidDebitsCash = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0104") & "|"
                        Exit Function
                    ' A failed PPF or CPCS check returns at once, like the rejected types above,
                    ' instead of letting more errors pile up.
                    Case VoucherTypesEnum.VKP_RECEIPT, VoucherTypesEnum.VKP_PMT, VoucherTypesEnum.FDR_CLOS_INT
                        If IsValidPPF() = False Then
                            IsValidDebitsCash = False
                            Exit Function
                        End If
                    Case VoucherTypesEnum.CPCSTransaction
                        If IsValidCPCSPayment() = False Then
                            IsValidDebitsCash = False
                            Exit Function
                        End If

                End Select
                ' Vouchers from the CashPayment module must also pass IsValidForOthPay, whatever
                ' their voucher type.
                If VoucherTakenFrom = EnumClass.ModuleTypesEnum.CashPayment
                    If IsValidForOthPay(False) = False Then
                        IsValidDebitsCash = False
                    End If
                End If

                ' Fixed deposits are checked against the scheme's cash withdrawal limit. With
                ' OtherDepInTDCashLimit = 1 in a credit society, the total is this amount plus
                ' today's FD cash withdrawals for the customer. Example: 20,000 plus 35,000
                ' already withdrawn is 55,000, which exceeds a 50,000 limit, so the error is shown
                ' with 55000.00 in front of it. Other bank natures use the customer's total
                ' deposit amount without adding mvarAmount. Without that flag, only this amount is
                ' compared.
                If BaseType = EnumClass.BaseTypeEnum.FixedDeposit Then
                    IsDepChrChk = True
                    ' For schemes whose nature is "D" (compared in upper case), the limit check is
                    ' switched off only when the daily deposit control record for the account type
                    ' is found and its CashWithdrawLimitChecking is 0. If no record is found, the
                    ' check stays on.
                    If myAccount.DepositMaster.SchemeNature.ToUpper = "D" Then
                        Dim DailyDepCtrlDal As New bDailyDepositControl
                        If DailyDepCtrlDal.GetRecordByAccountType(myAccount.AcType, EnumClass.GetRecordConditionEnum.whereAcType, EnumClass.GetRecordReasonEnum.ForViewing, Nothing) Then
                            If DailyDepCtrlDal.CashWithdrawLimitChecking = 0 Then
                                IsDepChrChk = False
                            End If
                        End If
                        DailyDepCtrlDal = Nothing
                    End If
                    If IsDepChrChk Then
                        If myAccount.DepositMaster.OtherDepInTDCashLimit = 1 Then
                            Dim TotDepAmtCus As Decimal
                            If _BankNature = BankNatureEnum.CreditSociety Then
                                TotDepAmtCus = mvarAmount + New dDepositmaster().GetTotalTodayCashWithdrawFD(myAccount.CustomerNumber)
                            Else
                                TotDepAmtCus = myAccount.DepositMaster.GetTotalDepositAmountForCustomer(myAccount.CustomerNumber)
                            End If
                            If TotDepAmtCus > myAccount.DepositMaster.CashWithdrawalLimit Then
                                ErrorStr = ErrorStr & TotDepAmtCus.ToString("#########0.00") & " " & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0105"), VB6.Format(myAccount.DepositMaster.CashWithdrawalLimit, "#########0.00")) & "|"
                                IsValidDebitsCash = False
                            End If
                        Else
                            If mvarAmount > myAccount.DepositMaster.CashWithdrawalLimit Then
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0105"), VB6.Format(myAccount.DepositMaster.CashWithdrawalLimit, "#########0.00")) & "|"
                                IsValidDebitsCash = False
                            End If
                        End If
                    End If
                End If
                ' The teller GL entry check runs only during on-day entry or on-day passing, and
                ' only for vouchers from the STD or deposit module.
                If TrnProcessType = EnumClass.TransProcessEnum.OnDayTransaction Or TrnProcessType = EnumClass.TransProcessEnum.OnDayPassing Then
                    If mvarVoucherTakenFrom = EnumClass.ModuleTypesEnum.STD Or mvarVoucherTakenFrom = EnumClass.ModuleTypesEnum.DepositModule Then
                        If isValidTellerGLEntry() = False Then
                            IsValidDebitsCash = False
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Exceptions are rethrown through LANVOVEXError with the method name and g_modName.
            Throw LANVOVEXError(ex, "IsValidDebitsCash", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Validates a transfer debit with the same start-True pattern. It has no token, charge or
    ''' deposit limit checks. Its loan-only voucher types are a wider set than in cash mode, and it
    ''' adds MT/TT and third-party transfer checks.
    ''' </summary>
    Private Function IsValidDebitsTransfer() As Boolean
        Try
            Dim BaseType As EnumClass.BaseTypeEnum

            IsValidDebitsTransfer = True
            BaseType = myAccount.BaseType
            ' The cheque date is checked only for modules outside this list. VB's And does not
            ' short-circuit, so the inner conditions convert the first four characters of AcNo
            ' with CDbl whenever the outer test passes. A non-numeric start such as "AB12" throws,
            ' and the Catch wraps it. Guarantee and SMS alert vouchers on accounts starting with
            ' 9999 skip the date check.
            If VoucherTakenFrom <> EnumClass.ModuleTypesEnum.CashPayment And VoucherTakenFrom <> EnumClass.ModuleTypesEnum.RTGS And VoucherTakenFrom <> EnumClass.ModuleTypesEnum.NEFT And VoucherTakenFrom <> EnumClass.ModuleTypesEnum.LoanModule And VoucherTakenFrom <> EnumClass.ModuleTypesEnum.FILE_LOAD_TRN And VoucherTakenFrom <> EnumClass.ModuleTypesEnum.ABBA_Trn And VoucherTakenFrom <> EnumClass.ModuleTypesEnum.PIGMY_Trn And VoucherTakenFrom <> EnumClass.ModuleTypesEnum.FundsTransfer And VoucherTakenFrom <> EnumClass.ModuleTypesEnum.RemittanceModule And VoucherTakenFrom <> EnumClass.ModuleTypesEnum.Investment And VoucherTakenFrom <> EnumClass.ModuleTypesEnum.Bulk_Transfer Then
                If VoucherTakenFrom = EnumClass.ModuleTypesEnum.Guarantee_Trn And CDbl(VB.Left(AcNo, 4)) = 9999 Then
                Else
                    If VoucherTakenFrom = EnumClass.ModuleTypesEnum.sms_alerts And CDbl(VB.Left(AcNo, 4)) = 9999 Then
                    Else
                        If IsValidChequeDate() = False Then
                            IsValidDebitsTransfer = False
                        End If
                    End If
                End If

            End If

            Select Case VoucherType
                ' These voucher types need a loan account and return at once otherwise. For
                ' Ecs_Lcp in a Thrift bank, the disbursement amount check is skipped when the
                ' account type is a borrower type (BorrowerAcType nonzero or IsBorrowerType = 1).
                ' Every other bank nature always runs it.
                Case EnumClass.VoucherTypesEnum.Ecs_Lcp, EnumClass.VoucherTypesEnum.GoldOrnamentCr, EnumClass.VoucherTypesEnum.MPBS_Reimbersement, EnumClass.VoucherTypesEnum.BankOverdraft, EnumClass.VoucherTypesEnum.Loan_Credit
                    If BaseType <> EnumClass.BaseTypeEnum.LoanAccounts Then
                        IsValidDebitsTransfer = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0106") & "|"
                        Exit Function
                    Else
                        If VoucherType = EnumClass.VoucherTypesEnum.Ecs_Lcp Then
                            If _BankNature = BankNatureEnum.Thrift Then
                                If myAccount.AccountType.BorrowerAcType <> 0 Or myAccount.AccountType.IsBorrowerType = 1 Then
                                Else
                                    If isValidLoanDisbAmount() = False Then
                                        IsValidDebitsTransfer = False
                                        Exit Function
                                    End If
                                End If
                            Else
                                If isValidLoanDisbAmount() = False Then
                                    IsValidDebitsTransfer = False
                                    Exit Function
                                End If
                            End If
                        End If

                    End If
                ' These voucher types are never allowed as transfer debits and return at once.
                Case EnumClass.VoucherTypesEnum.GoldOrnamentDr, EnumClass.VoucherTypesEnum.BKCCS_NijMasodaVikri, EnumClass.VoucherTypesEnum.YearlyPurchase, EnumClass.VoucherTypesEnum.BKCCS_Udhaar
                    IsValidDebitsTransfer = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0107") & "|"
                    Exit Function
                ' A KhataBook debit with cheque number 0 returns at once with the result so far.
                ' The ABBA and PIGMY modules, and KhataBook debits that do carry a cheque number,
                ' skip the cheque number check. The CashPayment module's IsValidForOthPay check
                ' runs first in every case.
                Case EnumClass.VoucherTypesEnum.DebitVoucher, VoucherTypesEnum.Debit_Reversal, EnumClass.VoucherTypesEnum.DebitConsolidated
                    If VoucherTakenFrom = EnumClass.ModuleTypesEnum.CashPayment Then
                        If IsValidForOthPay(False) = False Then
                            IsValidDebitsTransfer = False
                        End If
                    End If
                    If BaseType = EnumClass.BaseTypeEnum.KhataBook And ChequeNumber = 0 Then
                        Exit Function
                    Else
                        If VoucherTakenFrom = EnumClass.ModuleTypesEnum.ABBA_Trn Or VoucherTakenFrom = EnumClass.ModuleTypesEnum.PIGMY_Trn Or BaseType = EnumClass.BaseTypeEnum.KhataBook Then
                        Else
                            If IsValidChequeNumber() = False Then
                                IsValidDebitsTransfer = False
                            End If
                        End If
                    End If
                Case EnumClass.VoucherTypesEnum.PayOrderPayment
                    If IsValidPayOrderPayment() = False Then
                        IsValidDebitsTransfer = False
                    End If
                Case EnumClass.VoucherTypesEnum.DraftPayment
                    If IsValidDraftPayment() = False Then
                        IsValidDebitsTransfer = False
                    End If
                ' Both the MT/TT transfer check and the cheque number check run, so both errors
                ' can be reported together.
                Case EnumClass.VoucherTypesEnum.CashPayment, EnumClass.VoucherTypesEnum.TotalAmount
                    If IsValidMTTTFORTransfer() = False Then
                        IsValidDebitsTransfer = False
                    End If
                    If IsValidChequeNumber() = False Then
                        IsValidDebitsTransfer = False
                    End If
                Case EnumClass.VoucherTypesEnum.MTSOPurchase, EnumClass.VoucherTypesEnum.MTSOPayment
                    If IBIT.IsValid = False Then
                        IsValidDebitsTransfer = False
                        ErrorStr = ErrorStr & IBIT.ErrorStr
                    End If

                Case EnumClass.VoucherTypesEnum.VKP_RECEIPT, EnumClass.VoucherTypesEnum.VKP_PMT, EnumClass.VoucherTypesEnum.FDR_CLOS_INT
                    If IsValidPPF() = False Then
                        IsValidDebitsTransfer = False
                        Exit Function
                    End If
                Case EnumClass.VoucherTypesEnum.CPCSTransaction
                    If IsValidCPCSPayment() = False Then
                        IsValidDebitsTransfer = False
                        Exit Function
                    End If

            End Select
            ' The third-party transfer check runs only for the credit nature, a positive scroll
            ' ID, and an Accounts object (not myAccount) with base type 2 or 3.
            If mvarCrDr = EnumClass.TransactionNatureEnum.Credit And mvarScrollID > 0 And (Accounts.BaseType = 2 Or Accounts.BaseType = 3) Then
                If isValidThirdPartyTransfer() = False Then
                    IsValidDebitsTransfer = False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDebitsTransfer", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Validates a clearing debit. Unlike the other two modes, most failures here return at once,
    ''' so usually only the first error is reported. The MTSO branch and the cheque-number warning
    ''' are exceptions.
    ''' </summary>
    Private Function IsValidDebitsClearing() As Boolean
        Dim bBranchMasterRecord As bBranchMaster
        Try
            IsValidDebitsClearing = True
            ' Accounts with base type 5 accept only Loan_Credit vouchers in clearing.
            If myAccount.BaseType = 5 Then
                If mvarVoucherType <> EnumClass.VoucherTypesEnum.Loan_Credit Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0108") & "|"
                    IsValidDebitsClearing = False
                    Exit Function
                End If
            End If
            ' A fresh branch record is loaded on each call; the BranchMaster object cached by the
            ' cash check is not used. When the branch needs a bank code during clearing, a code of
            ' 0 gets the literal message. Any other code must pass ValidBankCode. HOPayment
            ' vouchers skip both checks.
            bBranchMasterRecord = New bBranchMaster
            bBranchMasterRecord.GetRecord(BranchCode)
            If VoucherType <> EnumClass.VoucherTypesEnum.HOPayment Then
                If bBranchMasterRecord.BankCodeDuringClg = 1 Then
                    If ClearingDetails.BankCode = 0 Then
                        ErrorStr = ErrorStr & " Bank Code is Wrong" & "|"
                        IsValidDebitsClearing = False
                        Exit Function
                    Else
                        If ValidBankCode(BranchCode, ClearingDetails.BankCode) = False Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0109") & "|"
                            IsValidDebitsClearing = False
                            Exit Function
                        End If
                    End If
                End If
            End If
            ' The cheque date is checked before the voucher-type checks and ends validation if it
            ' fails.
            If IsValidChequeDate() = False Then
                IsValidDebitsClearing = False
                Exit Function
            End If
            Select Case VoucherType
                Case EnumClass.VoucherTypesEnum.DebitVoucher, VoucherTypesEnum.DebitConsolidated
                    ' A missing cheque number (0) only adds a warning, and no warning at all for
                    ' KhataBook accounts. A given number must pass IsValidChequeNumber.
                    If ChequeNumber = 0 Then
                        If myAccount.BaseType <> EnumClass.BaseTypeEnum.KhataBook Then
                            WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0110") & "|"
                        End If
                    Else
                        If IsValidChequeNumber() = False Then
                            IsValidDebitsClearing = False
                            Exit Function
                        End If
                    End If
                    ' Inward return checks run only during on-day reversal when MakeEntryInIR is
                    ' set and an InwardReturnTrn object exists.
                    If MakeEntryInIR = True And TrnProcessType = EnumClass.TransProcessEnum.OnDayReversal Then
                        If Not InwardReturnTrn Is Nothing Then
                            If IsValidForInwardReturn() = False Then
                                IsValidDebitsClearing = False
                                Exit Function
                            End If
                        End If
                    End If
                Case EnumClass.VoucherTypesEnum.PayOrderPayment
                    If IsValidPayOrderPayment() = False Then
                        IsValidDebitsClearing = False
                        Exit Function
                    End If
                Case EnumClass.VoucherTypesEnum.DraftPayment
                    If IsValidDraftPayment() = False Then
                        IsValidDebitsClearing = False
                        Exit Function
                    End If
                Case EnumClass.VoucherTypesEnum.MTSOPurchase, EnumClass.VoucherTypesEnum.MTSOPayment
                    ' The result comes straight from IBIT.IsValid. There is no early return, so
                    ' the function ends with that value after IBIT's errors are appended.
                    IsValidDebitsClearing = IBIT.IsValid
                    If IsValidDebitsClearing = False Then
                        IsValidDebitsClearing = False
                        ErrorStr = ErrorStr & IBIT.ErrorStr
                    End If
                Case EnumClass.VoucherTypesEnum.VKP_RECEIPT, EnumClass.VoucherTypesEnum.VKP_PMT, EnumClass.VoucherTypesEnum.FDR_CLOS_INT
                    If IsValidPPF() = False Then
                        IsValidDebitsClearing = False
                        Exit Function
                    End If
                Case EnumClass.VoucherTypesEnum.CPCSTransaction
                    If IsValidCPCSPayment() = False Then
                        IsValidDebitsClearing = False
                        Exit Function
                    End If

            End Select

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDebitsClearing", g_modName)
        Finally
            ' The Finally block runs on every path, including each Exit Function above.
            bBranchMasterRecord = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills InwardReturnTrn with the names of the clearing bank and branch, computes its return
    ''' charges, and sets CalcServiceTaxInfoDisp and ServiceTaxVoucherInfo, so it both validates and
    ''' changes state. The local BranchMaster declared here hides the one IsValidDebitsCash caches,
    ''' so that object is neither read nor replaced.
    ''' </summary>
    Private Function IsValidForInwardReturn() As Boolean
        Dim bChargeCalcRecord As New bChargeCalc
        Dim ItemServiceTaxInfo As String = ""
        Dim ItemServiceTaxApplTaxInfoForVoucher As String = ""

        Dim bClearingBanksRecord As New bClearingBanks
        Dim bClearingBranchesRecord As New bClearingBranches
        Dim ReturnCharges As Decimal
        Dim BranchMaster As New bBranchMaster
        Try
            BranchMaster.GetRecord(BranchCode)
            If BranchMaster.BankCodeDuringClg = 1 Then
                ' Both lookups are keyed by BranchCityCode. A missing bank leaves ClgBankName
                ' unchanged and still passes. A missing branch clears ClgBranchName and fails with
                ' Trn0112. A branch code of 0 is rejected before any lookup.
                If InwardReturnTrn.ClgBranchCode = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0111") & "|"
                    IsValidForInwardReturn = False
                    Exit Function
                Else
                    bClearingBanksRecord = New bClearingBanks
                    bClearingBranchesRecord = New bClearingBranches
                    If bClearingBanksRecord.GetRecordByCity_BankCode(BranchCityCode, InwardReturnTrn.BankCode) Then
                        InwardReturnTrn.ClgBankName = bClearingBanksRecord.Name
                    End If
                    If bClearingBranchesRecord.GetRecordByCity_Bank_BrCode(BranchCityCode, InwardReturnTrn.BankCode, InwardReturnTrn.ClgBranchCode) Then
                        InwardReturnTrn.ClgBranchName = bClearingBranchesRecord.Name
                    Else
                        InwardReturnTrn.ClgBranchName = ""
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0112") & "|"
                        IsValidForInwardReturn = False
                        Exit Function
                    End If

                End If
            End If

            With InwardReturnTrn
                ' Charges are computed only when none are set yet (ReturnCharges <= 0) and both
                ' the pattern and the sub-pattern are non-empty. The result is written back, so a
                ' second validation keeps it. Example: ReturnCharges 0 becomes, say, 50, and the
                ' next call sees 50 > 0 and skips the calculation.
                If .ReturnCharges <= 0 And .ReturnPattern <> "" And .ReturnSubPattern <> "" Then
                    bChargeCalcRecord = New bChargeCalc
                    ReturnCharges = bChargeCalcRecord.GetRunTimeChgForPatternSubPattern(mvarAcNo, EnumClass.ModuleTypesEnum.InwardReturn, .ReturnPattern, .ReturnSubPattern, Nothing, mvarAmount, mvarAmount, Nothing, Nothing, Nothing, Nothing, Nothing, ItemServiceTaxInfo, ItemServiceTaxApplTaxInfoForVoucher, Nothing, Nothing, 0, 0)
                    .ReturnCharges = ReturnCharges
                    CalcServiceTaxInfoDisp = ItemServiceTaxInfo
                    ServiceTaxVoucherInfo = ItemServiceTaxApplTaxInfoForVoucher
                End If
            End With
            ' True is reached only when every required lookup has passed; each earlier exit leaves
            ' the result False.
            IsValidForInwardReturn = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForInwardReturn", g_modName)
        Finally
            bClearingBanksRecord = Nothing
            bClearingBranchesRecord = Nothing
            bChargeCalcRecord = Nothing
            BranchMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks the cheque date against the branch's working date from FetchWorkingDate, not the
    ''' system date. pChequeValidity is passed on to IsDateValid unchanged and is 0 when omitted, as
    ''' in every call in these routines. Only channel 0 is checked, and currency exchange vouchers
    ''' are skipped.
    ''' </summary>
    Private Function IsValidChequeDate(Optional ByVal pChequeValidity As Int32 = 0) As Boolean

        Dim strMessage As String = ""
        Try
            IsValidChequeDate = True
            If ChannelID = 0 Then
                If mvarVoucherTakenFrom = EnumClass.ModuleTypesEnum.CurrencyExchange Then
                Else
                    ' Applies to the debit voucher types in every bank, and to CashPayment and
                    ' TotalAmount vouchers only in Thrift banks.
                    If (VoucherType = EnumClass.VoucherTypesEnum.DebitVoucher Or VoucherType = VoucherTypesEnum.DebitConsolidated Or VoucherType = VoucherTypesEnum.Debit_Reversal Or (_BankNature = BankNatureEnum.Thrift And (VoucherType = EnumClass.VoucherTypesEnum.CashPayment Or VoucherType = VoucherTypesEnum.TotalAmount))) Then
                        If IsDateNull(ChequeDate) Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0113") & "|"
                            IsValidChequeDate = False
                            Exit Function
                        End If
                        ' A date that IsDateValid rejects is an error during passing or on debit
                        ' nature. Otherwise it is only a warning and the function still returns
                        ' True. Example: a credit voucher saved outside passing with a rejected
                        ' date adds strMessage to WarningMessages and passes.
                        If IsDateValid(ChequeDate, FetchWorkingDate(mvarBranchCode), strMessage, pChequeValidity) = False Then
                            If IsCalledFromPassing = True Or mvarCrDr = EnumClass.TransactionNatureEnum.Debit Then
                                ErrorStr = ErrorStr & strMessage & "|"
                                IsValidChequeDate = False
                                Exit Function
                            Else
                                WarningMessages = WarningMessages & strMessage & "|"
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidChequeDate", g_modName)
        End Try
    End Function
End Class
