' Checks and posts the paired ledger entries for CPCS bills (a margin transfer on payment, an
' interest charge on receipt) and for ECS transaction charges, and lists the return reason codes
' that apply to an inward cheque. The IsValid functions build a scratch bDailyTransactions that
' carries the debit a later posting would make, run its IsValid, and append its errors and
' warnings to this object's own. The Generate functions post two legs through one
' bDailyTransactions instance. The debit is inserted first; then TrnAuto is reset to 0, the
' account and side are switched, and the credit is inserted only if the debit succeeded. The CPCS
' lookups all go from a transaction to its bill by the bill's auto number, then from the bill's
' CPCS account to its account mapping.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Partial Public Class bDailyTransactions
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Checks, without posting anything, that the margin for the CPCS bill linked to CPCSTrn could
    ''' be debited from the mapped current account. It returns False with a resource message when
    ''' the bill reference is 0 or when the bill or its mapping cannot be loaded; otherwise the
    ''' result is the IsValid of the scratch transaction.
    ''' </summary>
    Private Function IsValidCPCSPayment() As Boolean
        Const methodName As String = "IsValidCPCSPayment"

        Dim mvarIsValid As Boolean

        Dim cpcsAcNoMap As bCPCSAccountsMapping
        Dim cpcsObj As bCPCSBills
        Dim dailyTrns As bDailyTransactions

        Try
            mvarIsValid = False

            ' A zero CPCSAuto means no bill is attached, and it is reported with the same message
            ' as a bill that fails to load.
            If CPCSTrn.CPCSAuto = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0624")
                Return False
            End If

            cpcsObj = New bCPCSBills
            If Not cpcsObj.GetRecord(CPCSTrn.CPCSAuto) Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0624")
                Return False
            End If

            cpcsAcNoMap = New bCPCSAccountsMapping
            If Not cpcsAcNoMap.GetRecord(cpcsObj.CPCSAcNo) Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0625")
                Return False
            End If

            ' This transaction is only validated, never inserted. It uses the same account and
            ' margin amount as the debit leg that GenerateCPCSTransactions posts for an internal
            ' payment.
            dailyTrns = New bDailyTransactions
            With dailyTrns
                .AcNo = cpcsAcNoMap.CurrentAcNo
                .BranchCode = mvarBranchCode
                .TrnDate = mvarTrnDate
                .Amount = cpcsObj.MarginAmount
                .ChequeNumber = 0
                .ChequeDate = mvarTrnDate
                .CrDr = EnumClass.TransactionNatureEnum.Debit
                .TrnType = EnumClass.TransactionTypeEnum.Intrabranch
                .VoucherType = EnumClass.VoucherTypesEnum.CashPayment
                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.CashModule
                .OperatorID = mvarOperator
                .EntryNode = mvarAuthorisationNode
                .Supervisor = mvarSupervisor
                .AuthorisationNode = mvarAuthorisationNode
                .AuthorisationTime = DateTime.Now
                .Particulars = ""
                .ServiceTaxVoucherInfo = ""
                .TrnProcessType = EnumClass.TransProcessEnum.CPCSPayment
                If Not .IsValid Then
                    mvarIsValid = False
                    ' The child's error is appended after any existing ErrorStr, separated by "|"
                    ' and tagged with the current account number, so several messages can build up
                    ' in one string.
                    Me.ErrorStr = Me.ErrorStr & "| For Current A/c No " & cpcsAcNoMap.CurrentAcNo & " " & .ErrorStr
                    ' On failure the child's warnings are appended without a tag, while on success
                    ' they get the account prefix. Concatenating with "" lets a Nothing warning
                    ' string pass the length test as empty.
                    If CStr(.WarningMessages & "").Trim.Length > 0 Then
                        Me.WarningMessages = Me.WarningMessages & .WarningMessages
                    End If
                Else
                    If CStr(.WarningMessages & "").Trim.Length > 0 Then
                        Me.WarningMessages = Me.WarningMessages & "| For Current A/c No " & cpcsAcNoMap.CurrentAcNo & " " & .WarningMessages
                    End If
                    mvarIsValid = True
                End If
            End With

            Return mvarIsValid

        Catch ex As Exception
            ' Every exception is rethrown wrapped by LANVOVEXError with the method name and
            ' g_modName; the Finally block only drops the local references, on every exit path.
            Throw LANVOVEXError(ex, methodName, g_modName)
        Finally
            cpcsObj = Nothing
            cpcsAcNoMap = Nothing
            dailyTrns = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Posts the ledger entries for the CPCS voucher found by mvarAuto, mvarBranchCode and
    ''' mvarTrnDate, branching on the voucher type. An internal payment moves the bill's margin from
    ''' the mapped current account to the CPCS account; an internal receipt charges interest on the
    ''' purchase amount to the current account. Any other voucher type returns False.
    ''' </summary>
    Private Function GenerateCPCSTransactions() As Boolean

        Const methodName As String = "GenerateCPCSTransactions"

        Dim mvarIsSuccessfull As Boolean

        Dim mvarCPCSAcNo As Long
        Dim mvarCurrentAcNo As Long

        Dim mvarAccounts As bAccounts

        Dim cpcsAcNoMap As bCPCSAccountsMapping
        Dim cpcsObj As bCPCSBills
        Dim cpcstrn As bTrnCPCS

        Dim interestCalAmount As Decimal
        Dim dailyTransactions As bDailyTransactions

        Try
            mvarIsSuccessfull = False

            '----- GET THE CPCS VOUCHER TRANSACTION
            cpcstrn = New bTrnCPCS
            ' A missing voucher, bill or mapping returns True, so a transaction without CPCS data
            ' is treated as having nothing to post rather than as a failure.
            If Not cpcstrn.GetRecord(mvarAuto, mvarBranchCode, CDate(mvarTrnDate)) Then Return True

            cpcsObj = New bCPCSBills
            If Not cpcsObj.GetRecord(cpcstrn.CPCSAuto) Then
                Return True
            End If

            cpcsAcNoMap = New bCPCSAccountsMapping
            If Not cpcsAcNoMap.GetRecord(cpcsObj.CPCSAcNo) Then
                Return True
            End If

            ' Both account numbers come from the mapping record, and each leg's Particulars names
            ' the opposite account.
            mvarCPCSAcNo = cpcsAcNoMap.CPCSAcNo
            mvarCurrentAcNo = cpcsAcNoMap.CurrentAcNo

            dailyTransactions = New bDailyTransactions

            '-----TO CREATE DAILY TRANSACTIONS

            With dailyTransactions
                If mvarVoucherType = EnumClass.VoucherTypesEnum.InternalPayment Then

                    '---- TRANSFER THE CPCS MARGIN LINKED ACCOUNT TO CPCS ACCOUNT
                    .AcNo = mvarCurrentAcNo
                    .BranchCode = mvarBranchCode
                    .TrnDate = mvarTrnDate
                    .Amount = cpcsObj.MarginAmount
                    .CrDr = EnumClass.TransactionNatureEnum.Debit
                    .TrnType = EnumClass.TransactionTypeEnum.Intrabranch
                    .VoucherType = EnumClass.VoucherTypesEnum.CashPayment
                    .VoucherTakenFrom = EnumClass.ModuleTypesEnum.CPCSModule
                    .OperatorID = mvarSupervisor
                    .EntryNode = mvarAuthorisationNode
                    .Supervisor = mvarSupervisor
                    .AuthorisationNode = mvarAuthorisationNode
                    .AuthorisationTime = DateTime.Now
                    .Particulars = "CPCS Margin Transfer For CPCS A/c No : " & mvarCPCSAcNo
                    .ServiceTaxVoucherInfo = ""
                    .TrnProcessType = EnumClass.TransProcessEnum.CPCSPayment
                    ' The debit on the current account is inserted first. Its TrnAuto, branch,
                    ' scroll and TD batch are stored on the bill as payment references before the
                    ' same object is reused for the credit leg.
                    If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                        cpcsObj.PaymentDailyAuto = .TrnAuto
                        cpcsObj.PaymentBranchCode = .BranchCode

                        cpcsObj.PaymentScrollID = .ScrollID
                        cpcsObj.PaymentTDBatchID = .TDBatchNumber

                        ' Resetting TrnAuto to 0 makes the next InsertUpdateRecord create a new
                        ' row. Amount, date, branch, type and authorisation fields carry over, so
                        ' the credit on the CPCS account equals the debit. If the debit insert
                        ' fails, no credit is attempted and mvarIsSuccessfull stays False.
                        .TrnAuto = 0
                        .AcNo = mvarCPCSAcNo
                        .CrDr = EnumClass.TransactionNatureEnum.Credit
                        .VoucherType = EnumClass.VoucherTypesEnum.CashPayment
                        .Particulars = "CPCS Margin Transfer From A/c No : " & mvarCurrentAcNo
                        .ServiceTaxVoucherInfo = ""
                        mvarIsSuccessfull = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End If

                    '----- UPDATE CPCS DETAILS TABLE
                    ' The bill goes Live only when both legs of the margin transfer were posted.
                    If mvarIsSuccessfull Then
                        cpcsObj.Status = EnumClass.CPCSStatus.Live

                        cpcsObj.PaymentDate = mvarTrnDate
                        cpcsObj.PaymentNode = mvarAuthorisationNode
                        cpcsObj.PaymentOpr = mvarSupervisor

                        cpcsObj.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    End If

                ElseIf VoucherType = EnumClass.VoucherTypesEnum.InternalReceipt Then

                    '---- UPDATE CPCS DETAILS TABLE
                    cpcsObj.Status = EnumClass.CPCSStatus.Received
                    ' The Received status and receive details set here are only in memory. Every
                    ' later exit from this branch saves them, the error exits included, so the
                    ' bill is marked received even when no interest is posted.
                    cpcsObj.ReceiveDate = mvarTrnDate
                    cpcsObj.ReceiveNode = mvarAuthorisationNode
                    cpcsObj.ReceiveOpr = mvarSupervisor

                    Dim mvarIntDays As Integer
                    Dim mvarIntRate As Decimal
                    Dim mvarRateFlag As String
                    mvarRateFlag = ""
                    ' GetIntDaysRateAmount supplies the interest days, rate, amount and rate flag
                    ' for the bill up to mvarTrnDate. On failure the bill is still saved and the
                    ' flag text becomes ErrorStr.
                    If Not cpcsObj.GetIntDaysRateAmount(cpcsObj.AutoNo, mvarTrnDate, mvarIntDays, mvarIntRate, interestCalAmount, mvarRateFlag) Then
                        cpcsObj.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                        ErrorStr = mvarRateFlag
                        Return False
                    End If

                    ' Zero interest needs no voucher, so the bill is saved and the receipt counts
                    ' as successful.
                    If interestCalAmount = 0 Then
                        cpcsObj.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                        Return True
                    End If

                    mvarAccounts = New bAccounts
                    ' The account type of the CPCS account must name an interest-received account,
                    ' which becomes the credit side. When it is 0, the bill is saved and Trn0633
                    ' is returned.
                    mvarAccounts.GetRecord(mvarCPCSAcNo, Nothing, 0, 0, True, True)
                    If mvarAccounts.AccountType.InterestReceivedAccount = 0 Then
                        cpcsObj.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                        ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0633")
                        Return False
                    End If

                    ' The interest details are put on the bill before posting, so the final update
                    ' saves them whether or not the postings succeed.
                    cpcsObj.IntDays = mvarIntDays
                    cpcsObj.IntRate = mvarIntRate
                    cpcsObj.IntAmount = interestCalAmount


                    '----- POST INTEREST FOR PURCHASE AMOUNT
                    .AcNo = mvarCurrentAcNo
                    .BranchCode = mvarBranchCode
                    .TrnDate = mvarTrnDate
                    .Amount = interestCalAmount
                    .CrDr = EnumClass.TransactionNatureEnum.Debit
                    .TrnType = EnumClass.TransactionTypeEnum.Intrabranch
                    .VoucherType = EnumClass.VoucherTypesEnum.CashPayment
                    .VoucherTakenFrom = EnumClass.ModuleTypesEnum.CPCSModule
                    .OperatorID = mvarSupervisor
                    .EntryNode = mvarAuthorisationNode
                    .Supervisor = mvarSupervisor
                    .AuthorisationNode = mvarAuthorisationNode
                    .AuthorisationTime = DateTime.Now
                    ' For example, 30 days at 12.5 on a purchase amount of 10000 reads "Dr. Int.
                    ' for 30 Days @12.50% for CPCS purchase amount 10000.00 for CPCS a/c no "
                    ' followed by the CPCS account.
                    .Particulars = "Dr. Int. for " & mvarIntDays.ToString & " Days @" & mvarIntRate.ToString("0.00") & "% for CPCS purchase amount " & cpcsObj.PurchaseAmount.ToString("0.00") & " for CPCS a/c no " & cpcsObj.CPCSAcNo
                    .ServiceTaxVoucherInfo = ""
                    .TrnProcessType = EnumClass.TransProcessEnum.CPCSPayment
                    ' As with the payment, the debit on the current account goes first and its
                    ' references are stored on the bill as receive references; only then is the
                    ' same amount credited to the interest-received account.
                    If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                        cpcsObj.ReceiveDailyAuto = .TrnAuto
                        cpcsObj.ReceiveBranchCode = .BranchCode

                        cpcsObj.ReceiveScrollID = .ScrollID
                        cpcsObj.ReceiveTDBatchID = .TDBatchNumber

                        .TrnAuto = 0
                        .AcNo = mvarAccounts.AccountType.InterestReceivedAccount
                        .CrDr = EnumClass.TransactionNatureEnum.Credit
                        .VoucherType = EnumClass.VoucherTypesEnum.CashPayment
                        .Particulars = "Cr. Int. for " & mvarIntDays.ToString & " Days @" & mvarIntRate.ToString("0.00") & "% for CPCS purchase amount " & cpcsObj.PurchaseAmount.ToString("0.00") & " from a/c no " & mvarCurrentAcNo
                        .ServiceTaxVoucherInfo = ""
                        mvarIsSuccessfull = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End If

                    ' The bill is saved here whatever the outcome of the postings, with its
                    ' Received status, interest details and any receive references that were set.
                    cpcsObj.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

                End If

            End With

            ' mvarIsSuccessfull is True only when the final credit insert of the chosen branch
            ' succeeded. For a voucher type that is neither internal payment nor internal receipt
            ' it stays False.
            Return mvarIsSuccessfull

        Catch ex As Exception
            Throw LANVOVEXError(ex, methodName, g_modName)
        Finally
            cpcstrn = Nothing
            cpcsObj = Nothing
            cpcsAcNoMap = Nothing
            dailyTransactions = Nothing
            mvarAccounts = Nothing

        End Try
    End Function
    ''' <summary>
    ''' Charges account mvarAcNo the run-time charge set up under charge code 9022, debiting it and
    ''' crediting the charge account that the charge calculation returns. When pBaseType is 5, the
    ''' debit is posted as a Delayed transaction with a Charges voucher. When no charge applies, it
    ''' returns True without posting.
    ''' </summary>
    Private Function GenerateECSTrnChargesVch(ByVal pBaseType As Integer) As Boolean

        Const methodName As String = "GenerateECSTrnChargesVch"

        Dim mvarIsSuccess As Boolean

        Dim mvarTrnCharges As Decimal
        Dim mvarAccountNo As Double
        Dim mvarPatternNo As String
        Dim mvarSubPatternNo As String
        Dim mvarWithdrawableFund As Decimal
        Dim mvarOSFromPending As Decimal
        Dim cChg As New bChargeCalc
        Dim dChargeCalc As dChargeCalc
        Dim dailyTrns As bDailyTransactions
        Dim strServTaxVchInfo As String = ""
        Dim dt As DataTable

        Try

            dChargeCalc = New dChargeCalc
            ' The first row of this lookup supplies the charge pattern, and no rows means nothing
            ' is posted. A null PatternNo falls back to "0", and the sub-pattern is always "001".
            dt = dChargeCalc.GetAcNoBrGradeAcTypeChg(AcNo, 9022, mvarBranchCode, 0, 0)

            If dt.Rows.Count = 0 Then Return True
            mvarPatternNo = IIf(IsDBNull(dt.Rows(0)("PatternNo")), "0", dt.Rows(0)("PatternNo"))
            mvarSubPatternNo = "001"


            ' The call receives the transaction amount mvarAmount twice. Its result is the charge,
            ' and the code after it relies on mvarAccountNo and strServTaxVchInfo having been
            ' filled with the account to credit and the service-tax voucher info.
            mvarTrnCharges = cChg.GetRunTimeChgForPatternSubPattern( _
            Me.mvarAcNo, 9022, mvarPatternNo, mvarSubPatternNo, _
            mvarAccountNo, mvarAmount, mvarAmount, mvarBranchCode, _
            False, False, 0, 0, "", strServTaxVchInfo, 0, False, 0, 0)

            ' A non-positive charge account or charge amount leaves nothing to post, and this
            ' still counts as success.
            If mvarAccountNo <= 0 Or mvarTrnCharges <= 0 Then Return True
            Dim mvarMaster As New bAccountMaster
            mvarMaster.GetRecord(AcNo, True)
            mvarWithdrawableFund = mvarMaster.WithdrawableFund
            ' A charge larger than the withdrawable fund is split: the shortfall goes to pending
            ' charges and only the available fund is debited. For example, a charge of 50 with 30
            ' withdrawable puts 20 into pending and posts 30; with 0 or less withdrawable, all 50
            ' go to pending and no voucher is posted.
            If mvarTrnCharges > mvarWithdrawableFund Then
                If mvarWithdrawableFund <= 0 Then
                    mvarOSFromPending = mvarTrnCharges
                    AddRecToPendingCharges(mvarOSFromPending, 9022, mvarAccountNo)
                    Return True
                Else
                    mvarOSFromPending = mvarTrnCharges - mvarWithdrawableFund
                    AddRecToPendingCharges(mvarOSFromPending, 9022, mvarAccountNo)
                    mvarTrnCharges = mvarWithdrawableFund
                End If
            End If

            dailyTrns = New bDailyTransactions
            With dailyTrns
                .AcNo = mvarAcNo
                .BranchCode = mvarBranchCode
                .TrnDate = mvarTrnDate
                .Amount = mvarTrnCharges
                .CrDr = EnumClass.TransactionNatureEnum.Debit
                .TrnType = EnumClass.TransactionTypeEnum.Intrabranch
                .VoucherType = EnumClass.VoucherTypesEnum.CashPayment
                ' Only the debit is set up as Delayed/Charges here. The credit leg later resets
                ' VoucherType to CashPayment but leaves TrnType unchanged, so it stays Delayed as
                ' well.
                If pBaseType = 5 Then
                    .TrnType = EnumClass.TransactionTypeEnum.Delayed
                    .VoucherType = EnumClass.VoucherTypesEnum.Charges
                End If
                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.ECSTransationModule
                .OperatorID = mvarSupervisor
                .EntryNode = mvarAuthorisationNode
                .Supervisor = mvarSupervisor
                .AuthorisationNode = mvarAuthorisationNode
                .AuthorisationTime = DateTime.Now
                .Particulars = "ECS Transaction From A/c No : " & mvarAcNo
                ' The service-tax info goes on the debit only; the credit leg clears it.
                .ServiceTaxVoucherInfo = strServTaxVchInfo
                .TrnProcessType = EnumClass.TransProcessEnum.CPCSPayment
                ' Both legs take this object's TDBatchNumber and ScrollID, so the charge entries
                ' share the batch and scroll of the transaction that triggered them.
                .TDBatchNumber = TDBatchNumber
                .ScrollID = ScrollID
                If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then

                    '--INSERT EC PAYMENT CHARGES
                    .TrnAuto = 0
                    ' With TrnAuto reset, the credit to the charge account becomes a new row for
                    ' the same amount. It is inserted only if the debit succeeded, and its result
                    ' is the function's result.
                    .AcNo = mvarAccountNo
                    .CrDr = EnumClass.TransactionNatureEnum.Credit
                    .VoucherType = EnumClass.VoucherTypesEnum.CashPayment
                    .Particulars = "EC Charges From A/c No : " & mvarAcNo
                    .ServiceTaxVoucherInfo = ""
                    .TDBatchNumber = TDBatchNumber
                    .ScrollID = ScrollID
                    mvarIsSuccess = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                End If
            End With

            Return mvarIsSuccess

        Catch ex As Exception
            Throw LANVOVEXError(ex, methodName, g_modName)
        Finally
            dailyTrns = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Checks, without posting, that the interest due on the CPCS bill linked to CPCSTrn could be
    ''' debited from the mapped current account. It fails with Trn0626 when there is no bill,
    ''' Trn0625 when there is no mapping, and the bill's own error when interest cannot be computed.
    ''' Zero interest is valid with no further check.
    ''' </summary>
    Private Function IsValidCPCSReceive() As Boolean
        Const methodName As String = "IsValidCPCSReceive"

        Dim mvarIsValid As Boolean

        Dim cpcsAcNoMap As bCPCSAccountsMapping
        Dim cpcsObj As bCPCSBills
        Dim dailyTrns As bDailyTransactions

        Dim interestCalAmount As Decimal
        Dim mvarIntRate As Decimal
        Dim mvarIntDays As Integer
        Dim mvarRateFlag As String

        Try
            mvarIsValid = False

            If CPCSTrn.CPCSAuto = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0626")
                Return False
            End If

            cpcsObj = New bCPCSBills
            If Not cpcsObj.GetRecord(CPCSTrn.CPCSAuto) Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0626")
                Return False
            End If

            cpcsAcNoMap = New bCPCSAccountsMapping
            If Not cpcsAcNoMap.GetRecord(cpcsObj.CPCSAcNo) Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0625")
                Return False
            End If

            ' Interest is computed up to mvarTrnDate, the same call and date that
            ' GenerateCPCSTransactions uses for the receipt posting.
            If Not cpcsObj.GetIntDaysRateAmount(cpcsObj.AutoNo, mvarTrnDate, mvarIntDays, mvarIntRate, interestCalAmount, mvarRateFlag) Then
                ErrorStr = cpcsObj.ErrorStr
                Return False
            End If

            If interestCalAmount = 0 Then
                Return True
            End If

            dailyTrns = New bDailyTransactions
            With dailyTrns
                .AcNo = cpcsAcNoMap.CurrentAcNo
                .BranchCode = mvarBranchCode
                .TrnDate = mvarTrnDate
                .Amount = interestCalAmount
                .ChequeNumber = 0
                .ChequeDate = mvarTrnDate
                .CrDr = EnumClass.TransactionNatureEnum.Debit
                .TrnType = EnumClass.TransactionTypeEnum.Intrabranch
                .VoucherType = EnumClass.VoucherTypesEnum.CashPayment
                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.CashModule
                .OperatorID = mvarOperator
                .EntryNode = mvarAuthorisationNode
                .Supervisor = mvarSupervisor
                .AuthorisationNode = mvarAuthorisationNode
                .AuthorisationTime = DateTime.Now
                .Particulars = ""
                .ServiceTaxVoucherInfo = ""
                .TrnProcessType = EnumClass.TransProcessEnum.CPCSPayment
                If Not .IsValid Then
                    mvarIsValid = False
                    ' The error names the interest amount, days and rate of the rejected debit.
                    ' These use default formatting, unlike the two-decimal format in the posted
                    ' Particulars.
                    Me.ErrorStr = Me.ErrorStr & "| For Current A/c No " & cpcsAcNoMap.CurrentAcNo & " Dr. Int. " & interestCalAmount & " for " & mvarIntDays & " Days @" & mvarIntRate & "% " & .ErrorStr
                    If CStr(.WarningMessages & "").Trim.Length > 0 Then
                        Me.WarningMessages = Me.WarningMessages & .WarningMessages
                    End If
                Else
                    If CStr(.WarningMessages & "").Trim.Length > 0 Then
                        Me.WarningMessages = Me.WarningMessages & "| For Current A/c No " & cpcsAcNoMap.CurrentAcNo & " " & .WarningMessages
                    End If
                    mvarIsValid = True
                End If
            End With

            Return mvarIsValid

        Catch ex As Exception
            Throw LANVOVEXError(ex, methodName, g_modName)
        Finally
            cpcsObj = Nothing
            cpcsAcNoMap = Nothing
            dailyTrns = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Collects, as strings and in the order checked, the inward clearing return reason codes that
    ''' apply to this cheque. With no account number, only "24" and the date codes can be returned;
    ''' otherwise the customer, account status, balance and stop-payment checks run first. An empty
    ''' list means no reason was found.
    ''' </summary>
    Public Function GetInwardReturnReasons(ByVal pWorkingDate As Date) As ArrayList
        Const methodName As String = "GetInwardReturnReasons"

        ' The list is new on each call, so the Contains guards keep each code to at most one
        ' entry.
        Dim mvarReturnReasons As New ArrayList
        Try
            If AcNo <= 0 Then
                If Not mvarReturnReasons.Contains("24") Then
                    mvarReturnReasons.Add("24")
                End If
            Else
                With New bCustomer
                    If .GetRecord(Accounts.CustomerNumber) = True Then
                        ' Both conditions must hold: AuthorityToOperate 9 together with Death 1
                        ' adds "44".
                        If (.AuthorityToOperate = 9 And .Death = 1) Then ' Customer Death and Joint Account
                            If Not mvarReturnReasons.Contains("44") Then
                                mvarReturnReasons.Add("44")
                            End If
                        End If
                    End If
                End With

                '-----CHECK FOR ACCOUNT STATUS: FROZEN, DORMANT
                If (Accounts.Status = EnumClass.AccountStatusEnum.Frozen Or Accounts.Status = EnumClass.AccountStatusEnum.dormantAccounts) = True Then
                    If Not mvarReturnReasons.Contains("16") Then
                        mvarReturnReasons.Add("16")
                    End If
                ElseIf Accounts.Status = EnumClass.AccountStatusEnum.Suspense Then
                    If Not mvarReturnReasons.Contains("49") Then
                        mvarReturnReasons.Add("49")
                    End If
                End If

                '-----CHECK FOR REFER TO DRAWER/SIGNATORIES
                If Amount > Accounts.AccountMaster.ClearBalance And Amount < (Accounts.AccountMaster.ClearBalance + Accounts.AccountMaster.PendingClg) Then
                    ' Code "2" applies when the amount exceeds the clear balance but falls below
                    ' the clear balance plus pending clearing, with both bounds exclusive. For
                    ' example, with clear 1000 and pending 500, an amount of 1200 qualifies, but
                    ' 1000 and 1500 do not.
                    If Not mvarReturnReasons.Contains("2") Then
                        mvarReturnReasons.Add("2")
                    End If
                End If
                '-----CHECK FOR BALANCE SHORT
                If IsValidForBalanceShort() = False Then
                    ' Balance shortage is decided by IsValidForBalanceShort, independently of the
                    ' check above.
                    If Not mvarReturnReasons.Contains("1") Then
                        mvarReturnReasons.Add("1")
                    End If
                End If

                '-----CHECK FOR STOP PAYMENT STATUS
                If IsChequeAlreadyStopPayed(BranchCode, AcNo, ChequeNumber, ChequeAlpha) Then
                    If Not mvarReturnReasons.Contains("12") Then
                        mvarReturnReasons.Add("12")
                    End If
                Else
                    ' When the stop-payment lookup finds nothing, the cheque book is also
                    ' consulted, and a leaf marked StopPayment there gives the same code "12". The
                    ' ChequeBook member is created on first use and kept on this object.
                    If ChequeBook Is Nothing Then
                        ChequeBook = New bChequeBook
                    End If
                    If ChequeBook.GetRecordForTransaction(BranchCode, AcNo, ChequeNumber, ChequeAlpha) Then
                        Select Case ChequeBook(ChequeNumber)
                            Case EnumClass.ChequeBookStatusEnum.StopPayment
                                If Not mvarReturnReasons.Contains("12") Then
                                    mvarReturnReasons.Add("12")
                                End If
                        End Select
                    End If
                End If
            End If

            '-----CHECK FOR DATE : STALE CHEQUE
            If Not IsDate(ChequeDate) Then
                ' The date checks run even without an account number, and a cheque date that
                ' cannot be parsed gets the stale code "8".
                If Not mvarReturnReasons.Contains("8") Then
                    mvarReturnReasons.Add("8")
                End If
            Else
                ' A cheque dated exactly six months before the working date is already stale,
                ' because the test is <=. A date after the working date gives "7" instead, and the
                ' two codes never occur together.
                If CDate(ChequeDate).AddMonths(6) <= pWorkingDate Then
                    If Not mvarReturnReasons.Contains("8") Then
                        mvarReturnReasons.Add("8")
                    End If
                ElseIf CDate(ChequeDate) > pWorkingDate Then
                    If Not mvarReturnReasons.Contains("7") Then
                        mvarReturnReasons.Add("7")
                    End If
                End If
            End If

            Return (mvarReturnReasons)

        Catch ex As Exception
            Throw LANVOVEXError(ex, methodName, g_modName)
        End Try
    End Function
End Class
