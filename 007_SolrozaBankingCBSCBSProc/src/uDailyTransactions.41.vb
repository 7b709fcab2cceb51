' Posts already-authorised ledger vouchers that go with the main transaction this partial class
' holds: commission reversal and charges on a daily deposit memo payment, a loan service charge,
' locker penal entries and a utility charge PL entry. Most of these methods fill one
' bDailyTransactions record from the instance's mvar fields (branch, date, supervisor,
' authorisation node, scroll, batch) and insert it with AuthoriseRecord. They then change the
' account, side and particulars on that same object and insert it again as the counter leg. Every
' method wraps any exception with its own name and g_modName and rethrows it. ValidBankCode caches
' the branch city on the instance, and SetCurrentvaluestoDailyForLocker copies this instance's
' state into another uDailyTransactions.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Transactions
Imports Solroza.Banking.CBS.DBProcess
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class uDailyTransactions
    Inherits BusinessCommon

    'table and the subid provides the sub channel id if required.

    Public Function GenerateDailyDepoPaymentCommVouchers(ByVal curMaturityAmount As Decimal) As Boolean
        ' Reverses the daily deposit agent's commission as a debit and credit pair. It returns
        ' True without posting when the voucher is not a memo payment, when reversal is switched
        ' off, or when the computed commission is not positive. It returns False with ErrorStr
        ' when the PL account or the agent is missing.
        Dim DailyAgent As bDailyAgent
        Dim curCommAmt As Decimal
        Dim objChgCalc As bChargeCalc
        Dim objChgsbpattern As bChargesSubPattern
        Dim objDBAcc As bDailyTransactions
        Dim objDailyDepositControl As bDailyDepositControl

        Try

            ' Only daily deposit memo payments carry a commission to reverse; any other voucher
            ' type counts as success.
            If Me.VoucherType <> VoucherTypesEnum.Voucher_Daily_Deposit_Memo_Payment Then
                GenerateDailyDepoPaymentCommVouchers = True
                Exit Function
            End If

            objDailyDepositControl = New bDailyDepositControl
            ' The control record is found by the deposit's account type, and its return value is
            ' not checked before its flags are read below.
            objDailyDepositControl.GetRecordByAccountType(Me.Accounts.DepositMaster.AccountType, GetRecordConditionEnum.byExactValue, GetRecordReasonEnum.GetRecordForDataModification, Nothing)

            ' A ReverseAgentCommOnPremature of 0 means reversal is turned off for this account
            ' type, so the method succeeds with nothing posted.
            If objDailyDepositControl.ReverseAgentCommOnPremature = 0 Then
                GenerateDailyDepoPaymentCommVouchers = True
                Exit Function
            End If

            ' PremPtyRecPLAc is the account for the credit leg, so the pair cannot balance without
            ' it; this failure happens before any insert.
            If objDailyDepositControl.PremPtyRecPLAc = 0 Then
                ErrorStr = "Premature party receive PL account not set in daily deposit control"
                GenerateDailyDepoPaymentCommVouchers = False
                Exit Function
            End If

            DailyAgent = New bDailyAgent
            ' The agent is looked up by branch and by the deposit's Agent code. It supplies the
            ' commission pattern, the collection account and the branch used for charge
            ' calculation, and for bank nature 20 possibly the account to debit.
            If DailyAgent.GetRecord(mvarBranchCode, Me.Accounts.DepositMaster.Agent, GetRecordConditionEnum.byValue, GetRecordReasonEnum.GetRecordForDataModification, Nothing) = False Then
                ErrorStr = "Daily Deposit Agent Not Found"
                GenerateDailyDepoPaymentCommVouchers = False
                Exit Function
            End If


            objChgCalc = New bChargeCalc
            Dim strPattern As String
            Dim strSubPattern As String


            ' The lien pattern is used only when bank nature is 11, the deposit has Lien 1, and
            ' both lien pattern fields are non-empty. For example, a lien deposit whose
            ' CommSubPatternNoForLien is "" falls back to CommPattern and CommSubPatternNo.
            If GetBankNature() = 11 And Me.Accounts.DepositMaster.Lien = 1 And DailyAgent.CommPatternForLien <> "" And DailyAgent.CommSubPatternNoForLien <> "" Then
                strPattern = DailyAgent.CommPatternForLien
                strSubPattern = DailyAgent.CommSubPatternNoForLien
            Else
                strPattern = DailyAgent.CommPattern
                strSubPattern = DailyAgent.CommSubPatternNo
            End If
            ' The commission is computed at run time on the maturity amount passed in, which is
            ' given for both amount arguments. It is charged against the agent's collection
            ' account and branch under the payment-commission charge reason.
            curCommAmt = objChgCalc.GetRunTimeChgForPatternSubPattern(DailyAgent.CollectionAccount, enumChargeReason.chargeRsn_DailyDeposit_Payment_Commission, strPattern, strSubPattern, 0, curMaturityAmount, curMaturityAmount, DailyAgent.BranchCode, False, False, 0, 0, "", "", 0, False, 0, 0)

            objChgsbpattern = New bChargesSubPattern

            ' Rounding is applied only when the sub-pattern record is found and its RoundOff1 is
            ' positive; otherwise the computed amount is used as is.
            If objChgsbpattern.GetRecord(strPattern, strSubPattern, Nothing) Then
                If objChgsbpattern.RoundOff1 > 0 Then
                    curCommAmt = AmountRoundOff(curCommAmt, objChgsbpattern.RoundOff1, False)
                End If
            End If

            ' This test comes after rounding, so an amount that rounds down to 0 also posts
            ' nothing and returns True.
            If curCommAmt <= 0 Then
                GenerateDailyDepoPaymentCommVouchers = True
                Exit Function
            End If

            Dim lAcNo As Double

            ' The debit goes to the deposit account by default; only bank nature 20 can redirect
            ' it.
            lAcNo = Me.mvarAcNo

            If GetBankNature() = 20 Then

                ' Under bank nature 20, a PrdInMonth of 0 ends the method with success and no
                ' voucher.
                If objDailyDepositControl.PrdInMonth = 0 Then
                    GenerateDailyDepoPaymentCommVouchers = True
                    Exit Function
                End If
                Dim curDepositDate As Date

                curDepositDate = Accounts.DepositMaster.DepositDate

                If curDepositDate.AddMonths(objDailyDepositControl.PrdInMonth) > mvarTrnDate Then
                End If
                ' RevFromAgent 1 takes the reversal from the agent's own AccountCode instead of
                ' the deposit account.
                If objDailyDepositControl.RevFromAgent = 1 Then
                    lAcNo = DailyAgent.AccountCode
                Else
                    lAcNo = mvarAcNo
                End If
            End If

            ' One record object carries both legs. The debit is inserted first; then only AcNo,
            ' CrDr, DepositNumber and Particulars change for the credit insert. Amount, dates,
            ' scroll and batch are therefore shared, which keeps the legs equal.
            objDBAcc = New bDailyTransactions
            With objDBAcc
                .BranchCode = mvarBranchCode
                .TrnDate = mvarTrnDate
                .Amount = curCommAmt
                .AcNo = lAcNo
                .DepositNumber = Me.Accounts.DepositMaster.DepositNumber
                .CrDr = TransactionNatureEnum.Debit
                .TrnType = 3
                .TrnProcessType = TransProcessEnum.TransTypeBalancing
                .VoucherTakenFrom = ModuleTypesEnum.Deposit_Transaction
                .VoucherType = VoucherTypesEnum.JournalVoucher
                .EntryNode = Me.mvarAuthorisationNode
                ' Entry and authorisation are stamped together with the supervisor as operator.
                ' The voucher is inserted already authorised through AuthoriseRecord.
                .EntryTime = System.DateTime.Now
                .OperatorID = Me.mvarSupervisor
                .AuthorisationNode = Me.mvarAuthorisationNode
                .AuthorisationTime = System.DateTime.Now
                .Supervisor = Me.mvarSupervisor
                .ChequeDate = mvarTrnDate
                .Particulars = "Daily Deposit Agent Commission Reverse"
                .SystemGenerated = 1

                ' The generated pair carries the same ScrollID and TDBatchNumber as the
                ' transaction being processed.
                .ScrollID = Me.mvarScrollID
                .TDBatchNumber = Me.mvarTDBatchNumber

                ' Validation runs before each insert. A failure here returns False before either
                ' leg is written.
                If .IsValid = False Then
                    ErrorStr = objDBAcc.ErrorStr
                    GenerateDailyDepoPaymentCommVouchers = False
                    Exit Function
                Else
                    .InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord)
                End If

                ' The credit leg goes to the premature-party PL account with DepositNumber 0. Its
                ' particulars name the source, e.g. account 1050 and deposit 3 give "... Reverse
                ' 1050/3".
                .AcNo = objDailyDepositControl.PremPtyRecPLAc
                .CrDr = TransactionNatureEnum.Credit
                .DepositNumber = 0
                .Particulars = "Daily Deposit Agent Commission Reverse " & Accounts.DepositMaster.Acno & "/" & Accounts.DepositMaster.DepositNumber

                ' By this point the debit leg has already been inserted; a failed validation still
                ' returns False with the record's ErrorStr.
                If .IsValid = False Then
                    ErrorStr = objDBAcc.ErrorStr
                    GenerateDailyDepoPaymentCommVouchers = False
                    Exit Function
                Else
                    .InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord)
                End If
            End With


            GenerateDailyDepoPaymentCommVouchers = True

        Catch ex As Exception
            ' The exception is rethrown wrapped with this method's name and g_modName, so the
            ' caller gets it rather than a False result.
            Throw LANVOVEXError(ex, "GenerateDailyDepoPaymentCommVouchers", g_modName)
        Finally
            ' The references are released on both the success path and the exception path.
            DailyAgent = Nothing
            objDailyDepositControl = Nothing
            objDBAcc = Nothing
            objChgCalc = Nothing
            objChgsbpattern = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Charges the account's old working balance as premature payment charges. It debits the
    ''' deposit account and credits the account type's closing-charges PL account.
    ''' </summary>
    Public Function GenerateDailyDepoPaymentChargesVouchers() As Boolean
        Dim ChgPLAcNo As Double
        Dim MActype As bAccountType
        Dim objDBAcc As bDailyTransactions
        Try

            ' The same memo-payment gate as the commission method: other voucher types succeed
            ' without posting.
            If Me.VoucherType <> VoucherTypesEnum.Voucher_Daily_Deposit_Memo_Payment Then GenerateDailyDepoPaymentChargesVouchers = True : Exit Function

            ' A zero or negative old working balance leaves nothing to charge. For example, a
            ' balance of 250 debits 250 on mvarAcNo and credits 250 to ChgPLAcNo.
            If Me.mvarOldWorkingBalance <= 0 Then GenerateDailyDepoPaymentChargesVouchers = True : Exit Function

            MActype = New bAccountType
            ' The account type is looked up by mvarAcType and the currency code, and its return
            ' value is not checked.
            MActype.GetRecord(mvarAcType, Me.mvarCurrencyCode)
            ChgPLAcNo = MActype.AccountClosingChargesAccount
            MActype = Nothing

            ' The return value is never assigned on this path, so the function returns the Boolean
            ' default False with ErrorStr set.
            If ChgPLAcNo <= 0 Then
                ErrorStr = "Account closing charges a/c no not set"
                Exit Function
            End If

            objDBAcc = New bDailyTransactions
            With objDBAcc
                .BranchCode = mvarBranchCode
                .TrnDate = mvarTrnDate
                ' The charge is the whole old working balance; no rate or pattern is applied.
                .Amount = Me.mvarOldWorkingBalance
                .AcNo = mvarAcNo
                .DepositNumber = Me.Accounts.DepositMaster.DepositNumber
                .CrDr = TransactionNatureEnum.Debit
                .TrnType = 3
                .TrnProcessType = TransProcessEnum.TransTypeBalancing
                .VoucherTakenFrom = ModuleTypesEnum.Deposit_Transaction
                .VoucherType = VoucherTypesEnum.JournalVoucher
                .EntryNode = Me.mvarAuthorisationNode
                .EntryTime = System.DateTime.Now
                .OperatorID = Me.mvarSupervisor
                .AuthorisationNode = Me.mvarAuthorisationNode
                .AuthorisationTime = System.DateTime.Now
                .Supervisor = Me.mvarSupervisor
                .ChequeDate = mvarTrnDate
                .Particulars = "Daily Deposit Premature Payment Charges"
                .SystemGenerated = 1

                .ScrollID = Me.mvarScrollID
                .TDBatchNumber = Me.mvarTDBatchNumber

                If .IsValid = False Then
                    ErrorStr = objDBAcc.ErrorStr
                    GenerateDailyDepoPaymentChargesVouchers = False
                    Exit Function
                Else
                    .InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord)
                End If

                ' The credit leg reuses the inserted record's amount and other fields, changing
                ' only the account, side, deposit number and particulars.
                .AcNo = ChgPLAcNo
                .CrDr = TransactionNatureEnum.Credit
                .DepositNumber = 0
                .Particulars = "Daily Deposit Premature Payment Charges " & Accounts.DepositMaster.Acno & "/" & Accounts.DepositMaster.DepositNumber

                If .IsValid = False Then
                    ErrorStr = objDBAcc.ErrorStr
                    GenerateDailyDepoPaymentChargesVouchers = False
                    Exit Function
                Else
                    .InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord)
                End If

            End With


            GenerateDailyDepoPaymentChargesVouchers = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateDailyDepoPaymentChargesVouchers", g_modName)
        Finally
            objDBAcc = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns True unless a branch city is known and the clearing bank code is not found for that
    ''' city. When no city resolves (0 or less), any bank code passes.
    ''' </summary>
    Private Function ValidBankCode(ByVal pBranchCode As Integer, ByVal pClgBankCode As Short) As Boolean
        Try

            Dim objClearingBanks As bClearingBanks

            ValidBankCode = True

            objClearingBanks = New bClearingBanks

            ' BranchCityCode is held on the instance and looked up only while it is 0. Later calls
            ' reuse the cached city even if they pass a different pBranchCode.
            If BranchCityCode = 0 Then
                BranchCityCode = getBranchCityId(pBranchCode)
            End If

            If BranchCityCode > 0 Then
                If objClearingBanks.GetRecordByCity_BankCode(BranchCityCode, pClgBankCode) = False Then
                    ValidBankCode = False
                End If
            End If

            objClearingBanks = Nothing


        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidBankCode", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Posts a loan service charge as a percentage of mvarAmount. The loan account is debited, and
    ''' unless the call is for a transfer, the account type's charge-received account is credited.
    ''' If any lookup fails, nothing is posted and the function returns the default False without
    ''' setting ErrorStr.
    ''' </summary>
    Public Function GenerateVoucherForLoanServiceCharge(ByVal mIsForTransfer As Boolean) As Boolean
        Dim LnSerChgPLAcNo As Double
        Dim LnSerChgPer As Decimal
        Dim SercvChgAmount As Decimal
        Dim objAccount As bAccounts
        Dim objAccountType As bAccountType
        Dim objDailyTrans As bDailyTransactions
        Dim objLoanDetails As bLoanDetails
        Try

            objAccountType = New bAccountType
            objAccount = New bAccounts
            ' Four checks are nested: account type, PL account record, IsValidAccount and loan
            ' details. All four must succeed before anything is posted.
            If objAccountType.GetRecord(AcType, CurrencyCode) Then
                LnSerChgPLAcNo = objAccountType.ChargeReceivedAccount
                If objAccount.GetRecord(LnSerChgPLAcNo, Nothing, 0, 0, True, True) Then
                    If IsValidAccount() = True Then
                        objLoanDetails = New bLoanDetails
                        If objLoanDetails.GetRecord(AcNo) Then
                            LnSerChgPer = objLoanDetails.ServiceChgPer

                            ' The percentage comes from the loan details and the result is rounded
                            ' to 0 decimals. For example, ServiceChgPer 1.5 on mvarAmount 20000
                            ' gives 300.
                            SercvChgAmount = RoundOff((LnSerChgPer * mvarAmount) / 100, 0)

                            objDailyTrans = New bDailyTransactions

                            With objDailyTrans
                                .BranchCode = mvarBranchCode
                                .TrnDate = mvarTrnDate
                                .Amount = SercvChgAmount
                                .AcNo = mvarAcNo
                                .DepositNumber = 0
                                .CrDr = TransactionNatureEnum.Debit
                                .TrnType = 15 'now it will generate as utility charges
                                .TrnProcessType = TransProcessEnum.TransTypeBalancing
                                .VoucherTakenFrom = ModuleTypesEnum.Loan_Sevice_Charge
                                .VoucherType = VoucherTypesEnum.Voucher_Service_Charge
                                .EntryNode = Me.mvarAuthorisationNode
                                .EntryTime = System.DateTime.Now
                                .OperatorID = Me.mvarSupervisor
                                .AuthorisationNode = Me.mvarAuthorisationNode
                                .AuthorisationTime = System.DateTime.Now
                                .Supervisor = Me.mvarSupervisor
                                .ChequeDate = mvarTrnDate
                                .Particulars = "Service Charges For Loan @ " & LnSerChgPer & "% "
                                .SystemGenerated = 1
                                .ScrollID = Me.mvarScrollID
                                .TDBatchNumber = Me.mvarTDBatchNumber

                                If .IsValid = False Then
                                    ErrorStr = objDailyTrans.ErrorStr
                                    GenerateVoucherForLoanServiceCharge = False
                                    Exit Function
                                Else
                                    .InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord)
                                End If

                                'if called for transfer then no need to generate pl voucher
                                If mIsForTransfer = True Then

                                Else
                                    ' The credit leg switches to a transfer voucher from the daily
                                    ' transfer module, while the debit leg stays a service charge
                                    ' voucher.
                                    .AcNo = LnSerChgPLAcNo
                                    .CrDr = TransactionNatureEnum.Credit
                                    .DepositNumber = 0
                                    .VoucherTakenFrom = ModuleTypesEnum.Daily_transfer
                                    .VoucherType = VoucherTypesEnum.TransferVoucher
                                    .Particulars = "Service Charges For Loan A/c " & mvarAcNo & " @ " & LnSerChgPer & "% "

                                    If .IsValid = False Then
                                        ErrorStr = objDailyTrans.ErrorStr
                                        GenerateVoucherForLoanServiceCharge = False
                                        Exit Function
                                    Else
                                        .InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord)
                                    End If
                                End If
                                ' The charge amount is kept on the instance for the caller; this
                                ' happens whether or not the PL leg was posted.
                                mvarServicechgAmt = SercvChgAmount
                                GenerateVoucherForLoanServiceCharge = True
                            End With

                        End If

                    End If
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateVoucherForLoanServiceCharge", g_modName)
        Finally
            objDailyTrans = Nothing
            objLoanDetails = Nothing
            objAccountType = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies this instance's transaction fields into objDaily, including its private mvar fields
    ''' for channel, printing, codes and currency. The second instance then carries the same context
    ''' as this one.
    ''' </summary>
    Private Sub SetCurrentvaluestoDailyForLocker(ByRef objDaily As uDailyTransactions)
        Try

            objDaily.Auto_Renamed = Me.Auto_Renamed
            objDaily.TrnDate = Me.TrnDate
            objDaily.BranchCode = Me.BranchCode
            objDaily.AcNo = Me.AcNo
            objDaily.DepositNumber = Me.DepositNumber
            objDaily.Status = Me.Status
            objDaily.TrnType = Me.TrnType
            objDaily.CrDr = Me.CrDr
            objDaily.Amount = Me.Amount
            objDaily.WorkingBalance = Me.WorkingBalance
            objDaily.Particulars = Me.Particulars
            objDaily.AcType = Me.AcType
            objDaily.LedgerNumber = Me.LedgerNumber
            objDaily.ChequeNumber = Me.ChequeNumber
            objDaily.ChequeAlpha = Me.ChequeAlpha
            objDaily.ChequeDate = Me.ChequeDate
            objDaily.PassingIndicator = Me.PassingIndicator
            objDaily.LoanAdjIndicator = Me.LoanAdjIndicator
            objDaily.FriTransIndicator = Me.FriTransIndicator
            objDaily.VoucherNumber = Me.VoucherNumber
            objDaily.VoucherTakenFrom = Me.VoucherTakenFrom
            objDaily.VoucherType = Me.VoucherType
            objDaily.ScrollID = Me.ScrollID
            objDaily.TokenID = Me.TokenID
            objDaily.CashierOption = Me.CashierOption
            objDaily.DenominationFlag = Me.DenominationFlag
            objDaily.TDBatchNumber = Me.TDBatchNumber
            objDaily.CashierAuto = Me.CashierAuto
            objDaily.AdviceFlag = Me.AdviceFlag
            objDaily.SystemGenerated = Me.SystemGenerated
            objDaily.CorrectionInd = Me.CorrectionInd
            objDaily.CorrectionTime = Me.CorrectionTime
            objDaily.CorrectionOperator = Me.CorrectionOperator
            objDaily.CorrectionAuthoriser = Me.CorrectionAuthoriser
            objDaily.CorrectionNode = Me.CorrectionNode
            objDaily.ValueDate = Me.ValueDate
            objDaily.PrintedInPassBook = Me.PrintedInPassBook
            objDaily.EntryTime = Me.EntryTime
            objDaily.EntryNode = Me.EntryNode
            objDaily.AuthorisationTime = Me.AuthorisationTime
            objDaily.AuthorisationNode = Me.AuthorisationNode
            objDaily.Operator_Renamed = Me.Operator_Renamed
            objDaily.Supervisor = Me.Supervisor
            objDaily.Authorised = Me.Authorised

            ' Private fields can be set here because objDaily is the same class.
            objDaily.mvarChannelID = mvarChannelID
            objDaily.mvarChannelSubID = mvarChannelSubID
            objDaily.mvarPrintAdvice = mvarPrintAdvice
            objDaily.mvarPrintVoucher = mvarPrintVoucher
            objDaily.mvarPrintReceipt = mvarPrintReceipt
            objDaily.mvarPrintImmediate = mvarPrintImmediate
            objDaily.mvarTransactionCode = mvarTransactionCode
            objDaily.mvarRejectCode = mvarRejectCode
            objDaily.mvarActualCharge = mvarActualCharge
            objDaily.mvarOffLineInd = mvarOffLineInd
            objDaily.mvarFundsTrf = mvarFundsTrf
            objDaily.mvarDeleteFlag = mvarDeleteFlag
            objDaily.mvarCurrencyCode = mvarCurrencyCode
            objDaily.mvarCurrencyRate = mvarCurrencyRate
            objDaily.mvarCurrencyAmount = mvarCurrencyAmount

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetCurrentvaluestoDailyForLocker", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Posts the locker penal amount in up to three records. The first goes to the branch's locker
    ''' penal PL account and the second to the locker account with TrnType 45. For a transfer credit
    ''' whose locker account has a reference account, a third record debits that reference account.
    ''' </summary>
    Private Sub GenerateLockerPenalVoucher()
        Dim bSuccess As Boolean
        Dim objDbAcc As bDailyTransactions
        Try
            ' Nothing is posted for a zero or negative penal amount, or when no penal PL account
            ' is set for the branch and locker type. Both cases return without any error text.
            If LockerDetails.PenalAmount <= 0 Then
                Exit Sub
            End If

            Dim objLockerBP As bLockerBranchParameter
            objLockerBP = New bLockerBranchParameter
            objLockerBP.GetRecord(LockerDetails.BranchCode, LockerDetails.LockerType)

            If objLockerBP.PenalPLAcNo = 0 Then
                Exit Sub
            End If

            objDbAcc = New bDailyTransactions
            With objDbAcc

                .TrnDate = Me.TrnDate
                .BranchCode = Me.BranchCode
                .AcNo = objLockerBP.PenalPLAcNo

                .Amount = LockerDetails.PenalAmount
                ' The PL record's TrnType follows the main transaction: cash credit gives 1,
                ' transfer credit gives 3. Other natures leave TrnType as the new object holds it.
                If Me.CrDr = TransactionNatureEnum.CashCredit Then
                    .TrnType = 1
                ElseIf Me.CrDr = TransactionNatureEnum.Credit Then
                    .TrnType = 3
                End If
                .Particulars = "Locker Penal PL Voucher Against Trans# " & Me.Auto_Renamed & "  " & LockerDetails.LockerType & " - " & LockerDetails.LockerNumber
                .VoucherType = VoucherTypesEnum.TransferVoucher
                .VoucherTakenFrom = ModuleTypesEnum.Sanchay_Transaction
                .TrnProcessType = TransProcessEnum.TransTypeBalancing
                ' The PL leg takes the same CrDr as the main transaction.
                .CrDr = Me.CrDr
                .Authorised = 1
                .DenominationFlag = Me.DenominationFlag
                .SystemGenerated = 0
                .OperatorID = Me.Supervisor
                .Supervisor = Me.Supervisor
                .EntryNode = AuthorisationNode
                .EntryTime = System.DateTime.Now
                .AuthorisationNode = AuthorisationNode
                .AuthorisationTime = System.DateTime.Now
                .ScrollID = Me.ScrollID
                .TDBatchNumber = Me.TDBatchNumber

                ' A record with TrnType 1, the cash-credit case, is inserted with ScrollID 0
                ' instead of the main transaction's scroll.
                If .TrnType = 1 Then
                    .ScrollID = 0
                End If
                bSuccess = .InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord)

                ' The second record keeps the amount and CrDr and changes only the account and
                ' TrnType, so the penal is also recorded on the locker account itself.
                .AcNo = Me.AcNo
                .TrnType = 45
                If .TrnType = 1 Then
                    .ScrollID = 0
                End If
                bSuccess = .InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord)
                If Me.CrDr = TransactionNatureEnum.Credit Then
                    ' The locker account is loaded on demand and kept on Accounts, so later use on
                    ' this instance skips the lookup.
                    If Me.Accounts.LockerAccount Is Nothing Then
                        Me.Accounts.LockerAccount = New bLockerAccount
                        Me.Accounts.LockerAccount.GetRecord(Me.AcNo)
                    End If
                    ' The third record is posted only when a positive RefAcNo exists and the main
                    ' transaction is a transfer credit; it debits that account for the same penal
                    ' amount.
                    If Me.Accounts.LockerAccount.RefAcNo > 0 Then
                        .AcNo = Me.Accounts.LockerAccount.RefAcNo
                        .TrnType = 3
                        .CrDr = TransactionNatureEnum.Debit
                        If .TrnType = 1 Then
                            .ScrollID = 0
                        End If
                        bSuccess = .InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord)
                    End If
                End If

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateLockerPenalVoucher", g_modName)
        Finally
            ' The record object is disposed here, where the deposit and loan methods only drop the
            ' reference.
            If Not objDbAcc Is Nothing Then
                objDbAcc.Dispose()
                objDbAcc = Nothing
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Posts one record with TrnType 15 for pAmount on pAcNo. Its side mirrors the main
    ''' transaction: cash credit comes from the online module and transfer credit from daily
    ''' transfer. No counter leg is written in this method.
    ''' </summary>
    Private Sub GenerateUtilityPLVoucher(ByVal pAcNo As Long, ByVal pAmount As Double)
        Dim bSuccess As Boolean
        Dim objDbAcc As bDailyTransactions
        Try
            objDbAcc = New bDailyTransactions
            With objDbAcc

                .TrnDate = Me.TrnDate
                .BranchCode = Me.BranchCode
                .AcNo = pAcNo

                .Amount = pAmount
                ' For any other nature of the main transaction, CrDr and VoucherTakenFrom are left
                ' as the new object holds them.
                If Me.CrDr = TransactionNatureEnum.CashCredit Then
                    .CrDr = TransactionNatureEnum.CashCredit
                    .VoucherTakenFrom = ModuleTypesEnum.Online_Transaction
                ElseIf Me.CrDr = TransactionNatureEnum.Credit Then
                    .CrDr = TransactionNatureEnum.Credit
                    .VoucherTakenFrom = ModuleTypesEnum.Daily_transfer
                End If

                ' TrnType 15 is the same type the loan service charge debit uses.
                .TrnType = 15
                .Particulars = "Utility Charges Voucher Against Trans# " & Me.Auto_Renamed
                .VoucherType = VoucherTypesEnum.JournalVoucher
                .TrnProcessType = TransProcessEnum.TransTypeBalancing
                .Authorised = 1
                .DenominationFlag = 0
                .SystemGenerated = 0
                .OperatorID = Me.Supervisor
                .Supervisor = Me.Supervisor
                .EntryNode = AuthorisationNode
                .EntryTime = System.DateTime.Now
                .AuthorisationNode = AuthorisationNode
                .AuthorisationTime = System.DateTime.Now
                .ScrollID = Me.ScrollID
                .TDBatchNumber = Me.TDBatchNumber

                If .TrnType = 1 Then
                    .ScrollID = 0
                End If
                ' The insert result is stored in bSuccess, and the method ends without reading it.
                bSuccess = .InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord)

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateUtilityPLVoucher", g_modName)
        Finally
            If Not objDbAcc Is Nothing Then
                objDbAcc.Dispose()
                objDbAcc = Nothing
            End If

        End Try

    End Sub

End Class
