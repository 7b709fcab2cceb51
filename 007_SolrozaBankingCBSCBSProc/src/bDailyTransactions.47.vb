' Records pending charges, posts locker penal vouchers, passes or rejects back-dated transactions
' and validates charges transactions for the daily transaction business object. Most members read
' or write the instance's own transaction fields (AcNo, TrnDate, CrDr, Amount, BranchCode and the
' mvar fields), so the callers must fill those before calling. Data-layer work goes through
' dDailytransactions, bPendingCharges, bLockerBranchParameter and bAccounts. Validation is split:
' IsValidForCharges runs general, function and account checks in turn and stops at the first
' failure. It then chooses debit or credit checks by CrDr and folds any warnings into ErrorStr
' when the result is False. Every method wraps its exceptions through LANVOVEXError with its
' procedure name and g_modName.
#Region " Imports "

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSMiscellaneous
Imports System.Data.SqlClient
Imports System.Data

#End Region

Partial Public Class bDailyTransactions
    Inherits BusinessCommon
    Implements IDisposable


#Region " Private Functions "

    ''' <summary>
    ''' Builds one pending-charge row from this transaction's account, date, branch, operator,
    ''' supervisor and entry node, and returns the result of the insert. The charge is both the
    ''' original Amount and the PendingAmount, so a new row starts fully unpaid. For example, a
    ''' charge of 50 gives Amount 50, PendingAmount 50 and CollectedAmount 0.
    ''' </summary>
    Private Function AddRecToPendingCharges(ByVal mPendingChg As Decimal, ByVal mChargesNo As Integer, _
                                            ByVal mChargesPlAcNo As Double) As Boolean

        Const conProcName As String = "AddRecToPendingCharges"
        Dim mvarPendingCharges As bPendingCharges
        Dim mReturn As Boolean
        Try
            mvarPendingCharges = New bPendingCharges
            With mvarPendingCharges
                .Acno = AcNo
                .ChargesDate = TrnDate
                .Amount = mPendingChg
                .PendingAmount = mPendingChg
                .ChargesNo = mChargesNo
                .OperatorID = OperatorID
                .Supervisor = Supervisor
                .EntryNode = EntryNode
                .PLAcNo = mChargesPlAcNo
                .BranchCode = BranchCode
                ' Nothing has been collected when the row is created; the collected and pending
                ' amounts are set apart from each other here.
                .CollectedAmount = 0
                mReturn = .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
            Return mReturn
        Catch ex As Exception
            ' Any failure, including one raised inside InsertUpdateRecord, surfaces as the wrapped
            ' error instead of a False return.
            Throw LANVOVEXError(ex, conProcName, g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Passes straight to the data layer, and any error is wrapped by LANVOVEXError with this
    ''' procedure's name.
    ''' </summary>
    Public Function GetLoanDisbursementList(ByVal acNo As Long, ByVal trnAuto As Long, ByVal branchCode As Integer, ByVal trnDate As DateTime) As DataTable
        Const conProcName As String = "GetLoanDisbursementList"
        Dim objDaily As New dDailytransactions
        Try
            Return objDaily.GetLoanDisbursementList(acNo, trnAuto, branchCode, trnDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, conProcName, g_modName)
        Finally
            objDaily = Nothing
        End Try

    End Function

    'Function to set the current class's properties to the daily transaction object passed
    Private Sub SetCurrentvaluestoDailyForLocker(ByRef objDaily As bDailyTransactions)
        ' Copies this instance's transaction, cheque, voucher, correction, entry, authorisation,
        ' channel, print and currency state onto another bDailyTransactions, so that object can
        ' post with the same context.
        Const conProcName As String = "SetCurrentvaluestoDailyForLocker"
        Try
            objDaily.TrnAuto = TrnAuto
            objDaily.TrnDate = TrnDate
            objDaily.BranchCode = BranchCode
            objDaily.AcNo = AcNo
            objDaily.DepositNumber = DepositNumber
            objDaily.Status = Status
            objDaily.TrnType = TrnType
            objDaily.CrDr = CrDr
            objDaily.Amount = Amount
            objDaily.OldTrnAmount = OldTrnAmount
            objDaily.WorkingBalance = WorkingBalance
            objDaily.Particulars = Particulars
            objDaily.AcType = AcType
            objDaily.LedgerNumber = LedgerNumber
            objDaily.ChequeNumber = ChequeNumber
            objDaily.ChequeAlpha = ChequeAlpha
            objDaily.ChequeDate = ChequeDate
            objDaily.PassingIndicator = PassingIndicator
            objDaily.LoanAdjIndicator = LoanAdjIndicator
            objDaily.FriTransIndicator = FriTransIndicator
            objDaily.VoucherNumber = VoucherNumber
            objDaily.VoucherTakenFrom = VoucherTakenFrom
            objDaily.VoucherType = VoucherType
            objDaily.ScrollID = ScrollID
            objDaily.TokenID = TokenID
            objDaily.CashierOption = CashierOption
            objDaily.DenominationFlag = DenominationFlag
            objDaily.TDBatchNumber = TDBatchNumber
            objDaily.CashierAuto = CashierAuto
            objDaily.AdviceFlag = AdviceFlag
            objDaily.SystemGenerated = SystemGenerated
            objDaily.CorrectionInd = CorrectionInd
            objDaily.CorrectionTime = CorrectionTime
            objDaily.CorrectionOperator = CorrectionOperator
            objDaily.CorrectionAuthoriser = CorrectionAuthoriser
            objDaily.CorrectionNode = CorrectionNode
            objDaily.ValueDate = ValueDate
            objDaily.PrintedInPassBook = PrintedInPassBook

            objDaily.EntryTime = EntryTime
            objDaily.EntryNode = EntryNode
            objDaily.AuthorisationTime = AuthorisationTime
            objDaily.AuthorisationNode = AuthorisationNode
            objDaily.OperatorID = OperatorID
            objDaily.Supervisor = Supervisor
            objDaily.Authorised = Authorised
            ' The private mvar fields of the other instance can be set directly because both
            ' objects are of the same class.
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
            Throw LANVOVEXError(ex, conProcName, g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Posts a locker penalty as a chain of entries on one reused bDailyTransactions object. The
    ''' first entry goes to the branch's penal PL account. The second goes to this transaction's
    ''' locker account with TrnType 45. When CrDr is 3 and the locker account has a reference
    ''' account, a third entry credits that reference account. Nothing is posted when the penal
    ''' amount is zero or less, or when no penal PL account is configured.
    ''' </summary>
    Private Sub GenerateLockerPenalVoucher()
        Const conProcName As String = "GenerateLockerPenalVoucher"
        Dim blnPostSubs As Boolean
        Dim mDailytransaction As bDailyTransactions
        Try
                Dim objLockerBranchParam As bLockerBranchParameter
                If LockerDetails.PenalAmount > 0 Then
                    objLockerBranchParam = New bLockerBranchParameter
                    objLockerBranchParam.GetRecord(LockerDetails.BranchCode, LockerDetails.LockerType)
                    ' A zero PL account ends the method before any posting; the Finally block
                    ' skips Dispose because the object was never created.
                    If objLockerBranchParam.PenalPLAcNo = 0 Then
                        Exit Sub
                    End If

                    mDailytransaction = New bDailyTransactions

                    With mDailytransaction
                    .TrnDate = TrnDate
                    .BranchCode = BranchCode
                    .AcNo = objLockerBranchParam.PenalPLAcNo
                    .Amount = LockerDetails.PenalAmount
                    ' CrDr 1 gives TrnType 1 and CrDr 3 gives TrnType 3; any other CrDr leaves
                    ' TrnType unassigned by this method.
                    If CrDr = 1 Then  'Credit(So debit =3)
                        .TrnType = 1
                    ElseIf CrDr = 3 Then
                        .TrnType = 3
                    End If

                    ' The particulars tie the voucher back to the originating transaction number,
                    ' the locker type and the locker number.
                    .Particulars = "Locker Penal PL Voucher Against Trans# " & TrnAuto & "  " & LockerDetails.LockerType & " - " & LockerDetails.LockerNumber
                    .VoucherType = VoucherTypesEnum.ContraVoucher
                    .VoucherTakenFrom = ModuleTypesEnum.Locker
                    .TrnProcessType = TransProcessEnum.Posting
                    .CrDr = CrDr
                    .Authorised = 1             'Authorised
                    .DenominationFlag = DenominationFlag
                    .SystemGenerated = 0
                    ' System postings are entered and authorised in one step, so the supervisor
                    ' stands as operator and the authorisation node as entry node, with both times
                    ' set to now.
                    .OperatorID = Supervisor
                    .Supervisor = Supervisor
                    .EntryNode = AuthorisationNode
                    .EntryTime = DateTime.Now
                    .AuthorisationNode = AuthorisationNode
                    .AuthorisationTime = DateTime.Now
                    .ScrollID = ScrollID
                    .TDBatchNumber = TDBatchNumber
                    ' When the entry type is 1, the scroll is cleared so the voucher does not keep
                    ' the source scroll number.
                    If .TrnType = 1 Then
                        .ScrollID = 0
                    End If

                    ' The object is reused, so the amount, particulars, voucher type, CrDr and
                    ' operator fields of the first post carry into the second. Only AcNo and
                    ' TrnType change before the next insert.
                    blnPostSubs = .InsertUpdateRecord()

                    .AcNo = AcNo
                    .TrnType = 45

                    If .TrnType = 1 Then
                        .ScrollID = 0
                    End If

                    blnPostSubs = .InsertUpdateRecord()

                    If CrDr = 3 Then  'We have debited from locker, so we have to credit the same to locker

                        ' The locker account record is loaded only when Accounts has none yet, and
                        ' the loaded record is then kept on Accounts.
                        If Accounts.LockerAccount Is Nothing Then
                            Accounts.LockerAccount = New bLockerAccount
                            Accounts.LockerAccount.GetRecord(AcNo)
                        End If

                        If Accounts.LockerAccount.RefAcNo > 0 Then
                            .AcNo = Accounts.LockerAccount.RefAcNo
                            .TrnType = 3  'Credit
                            ' The reference-account entry uses CrDr 6 with TrnType 3, unlike the
                            ' two earlier posts, which keep the source CrDr.
                            .CrDr = 6
                            If .TrnType = 1 Then
                                .ScrollID = 0
                            End If

                            blnPostSubs = .InsertUpdateRecord()

                        End If
                    End If

                    End With
                End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, conProcName, g_modName)
        Finally
            ' The posting object is disposed whether the posts succeed or an exception is wrapped
            ' and rethrown.
            If Not mDailytransaction Is Nothing Then
                mDailytransaction.Dispose()
                mDailytransaction = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Passes the record key string and the supervisor to the data layer and returns its result.
    ''' </summary>
    Public Function UpdateValidTransactions(ByVal iRecNo As String, ByVal iSupervisor As Integer) As Boolean
        Const conProcName As String = "UpdateValidTransactions"
        Dim objODailyTrans As New dDailytransactions
        Try
            objODailyTrans = New dDailytransactions
            Return objODailyTrans.UpdateValidTransactions(iRecNo, iSupervisor)
        Catch ex As Exception
            Throw LANVOVEXError(ex, conProcName, g_modName)
        Finally
            objODailyTrans = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Loads the back-dated transaction row for pAutoNo. When the option is Pass, it first posts
    ''' the debit and credit legs through InsertUpdateBackDatedTrn using the stored row values. A
    ''' reject posts nothing and counts as success. Only when that step succeeds does it stamp the
    ''' row with the authorisation fields and save it.
    ''' </summary>
    Public Function PassRejectBackDatedTrn(ByVal OptionForAutho As EnumClass.TransactionPassRejectEnum, ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pAuthNode As Integer, ByVal pWorkingDate As DateTime) As Boolean
        Const conProcName As String = "PassRejectBackDatedTrn"
        Dim objDaily As dDailytransactions
        Dim myDataTable As DataTable
        Dim myDailyRow As DataRow
        Dim mPost As Boolean

        Try
            objDaily = New dDailytransactions
            myDataTable = objDaily.GetBackDateTransRecord(pAutoNo)
                ' The lookup must return at least one row; with none, Rows(0) raises an exception
                ' that the Catch wraps.
                myDailyRow = myDataTable.Rows(0)
            If OptionForAutho = TransactionPassRejectEnum.Pass Then
                ' Null debit or credit particulars are passed as empty strings; the remaining
                ' columns are converted directly, so a null in any of them raises an exception.
                mPost = InsertUpdateBackDatedTrn(CInt(myDailyRow("BranchCode")), CDate(myDailyRow("TrnDate")), CDec(myDailyRow("Amount")), CLng(myDailyRow("DebitAcNo")), CStr(IIf(IsDBNull(myDailyRow("DebitParti")), "", myDailyRow("DebitParti"))), CLng(myDailyRow("CreditAcNo")), CStr(IIf(IsDBNull(myDailyRow("CreditParti")), "", myDailyRow("CreditParti"))), CInt(myDailyRow("EntryNode")), CInt(myDailyRow("EntryOpr")), CDate(myDailyRow("EntryDate")), CType(myDailyRow("ModuleType"), ModuleTypesEnum), False, pSpr)

            Else
                mPost = True
            End If

            If mPost = True Then
                myDailyRow("Authorised") = 1
                If OptionForAutho = TransactionPassRejectEnum.Pass Then
                    ' Both outcomes mark the row as authorised; the status tells them apart: 0 for
                    ' a pass and 9 for a reject.
                    myDailyRow("StatuS") = 0
                Else
                    myDailyRow("StatuS") = 9
                End If

                myDailyRow("AuthOpr") = pSpr
                myDailyRow("AuthNode") = pAuthNode
                myDailyRow("AuthDate") = pWorkingDate
                ' The scroll and TD batch numbers come from this instance's fields, not from the
                ' stored row.
                myDailyRow("ScrollId") = mvarScrollID
                myDailyRow("TDBatchNo") = mvarTDBatchNumber
                mPost = objDaily.PassRejectBackDatedTrn(myDataTable)
            End If
            Return mPost
        Catch ex As Exception
            PassRejectBackDatedTrn = False
            Throw LANVOVEXError(ex, conProcName, g_modName)
        Finally
            objDaily = Nothing
        End Try
        Return PassRejectBackDatedTrn
    End Function

#End Region

#Region "Validations Check for charges transactions other than Customer charges"

    ''' <summary>
    ''' Clears ErrorStr and WarningMessages, then runs the general, function and charges-account
    ''' checks in that order. The first failure decides the result, and any later check is not run.
    ''' </summary>
    Public Function IsValidForCharges() As Boolean
        Const conProcName As String = "InsertUpdateRecord"
        Dim mReturn As Boolean

        Try
            ErrorStr = ""
            WarningMessages = ""

            mReturn = True


            If isValidGeneral() = False Then
                mReturn = False
            ElseIf IsValidFunction() = False Then
                mReturn = False
            ElseIf IsValidAccountForCharges() = False Then              ' check the valid account
                mReturn = False
            Else
                ' A CrDr outside both listed groups leaves the result True once the account checks
                ' have passed.
                Select Case CrDr
                    Case TransactionNatureEnum.dtChargesDebit, TransactionNatureEnum.ContraDebit, TransactionNatureEnum.Debit
                        mReturn = IsValidDebitsforchg()
                    Case TransactionNatureEnum.Credit, TransactionNatureEnum.dtChargesCredit, TransactionNatureEnum.ContraCredit
                        mReturn = IsValidCredits()
                End Select
            End If

            ' On failure the warnings are appended to the errors. For example, ErrorStr "A|" and
            ' WarningMessages "B|" become "A|B|" with no warnings left.
            If mReturn = False Then
                ErrorStr = ErrorStr & WarningMessages
                WarningMessages = ""
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, conProcName, g_modName)
        End Try
        Return mReturn
    End Function

    ''' <summary>
    ''' Loads the account into myAccount, sets the display fields and checks status, branch access,
    ''' authorisation and currency, appending "|"-terminated messages to ErrorStr. Most checks only
    ''' clear isValidAccount and go on, so several messages can add up. Each Exit Function returns
    ''' False, because the function's return value has not been assigned at those points.
    ''' </summary>
    Private Function IsValidAccountForCharges() As Boolean


        Const conProcName As String = "IsValidAccountForCharges"
        Dim objOperationMode As New bOperationMode

        Dim BankNature As BankNatureEnum
        Dim isCustHead As Boolean = False
        Dim curConverAmt As Decimal
        Dim crCrossCurrNotRate As Decimal
        Dim mtempBalance As Decimal

        Dim isValidAccount As Boolean
        Dim RecordFound As Boolean
        Try
            isValidAccount = True
            ' The new-account-period flag is cleared on every call, before any check can fail.
            blnNewAcPeriod = False
            myAccount = New bAccounts
            BankNature = CType(GetBankNature(), BankNatureEnum)
            With myAccount

                ' The instalment amount is the transaction amount only for a deposit transaction;
                ' otherwise it is zero.
                If DepositNumber <> 0 Then
                    .InstAmt = Amount
                Else
                    .InstAmt = 0
                End If

                ' An unknown account stops all further checks at once.
                RecordFound = .GetOnlyAccountsRecord(AcNo)
                If RecordFound = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0021") & "|"
                    Return False
                End If

                If Not .AccountType Is Nothing Then     'Account Code
                    DispAcAlpha = .AccountType.AlphaCode
                End If

                DispAcCurrency = .CurrencyCode
                DispAcName = Trim(.Name)
                sAccountCurrency = Trim(.CurrencyCode)

                Select Case .Status
                    Case AccountStatusEnum.asTransactionStopped
                        ' A transaction-stopped account is still allowed when the voucher comes
                        ' from the new deposits module.
                        If mvarVoucherTakenFrom <> ModuleTypesEnum.mtNewDeposits Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0022") & "|"
                            isValidAccount = False
                        End If
                    Case AccountStatusEnum.InOperativeAccount
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0023") & "|"
                        isValidAccount = False
                    Case AccountStatusEnum.asPartialFreezed
                        If CrDr = TransactionNatureEnum.Debit Or CrDr = TransactionNatureEnum.dtChargesDebit Or CrDr = TransactionNatureEnum.ContraDebit Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0024") & "|"
                            isValidAccount = False
                        End If
                    Case AccountStatusEnum.asMatured
                        ' A matured account only raises a warning for an Islamic bank; otherwise
                        ' the same message is an error.
                        If _BankNature = BankNatureEnum.IslamicBank Then
                            WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0658") & "|"
                        Else
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0658") & "|"
                            isValidAccount = False
                        End If
                End Select

                ' For base types 4 and 5, a charges-side entry (CrDr of 4 or more) is refused
                ' while the account master's call-back status is 1.
                If .BaseType = 4 Or .BaseType = 5 Then
                    If CInt(mvarCrDr) >= 4 Then
                        If (.AccountMaster.CallBackStatus = 1) Then
                            isValidAccount = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0025") & "|"
                        End If
                    End If
                End If

                If .BaseType <> Solroza.Banking.CBS.Enums.EnumClass.BaseTypeEnum.GeneralLedgerAccount Then
                    If .AllowAccessFromOtherBranch = 0 Then
                        If gBranchCode(AcNo) <> BranchCode Then
                            isValidAccount = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0026") & "|"
                        End If
                    End If
                End If

                ' The inactive-account message is added only when an earlier check has already
                ' failed.
                If isValidAccount = False Then
                    If .IsInActive = Solroza.Banking.CBS.Enums.EnumClass.YesNoEnum.Yes Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0027") & "|"
                    End If
                End If
                If .Authorised <> 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0028") & "|"
                    isValidAccount = False
                End If

                ' Non-GL accounts must have ProcessOver set before the customer is checked; a
                ' customer failure ends the method at once.
                If .BaseType <> BaseTypeEnum.GeneralLedgerAccount Then
                    If .ProcessOver = 0 Then
                        isValidAccount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0029") & "|"
                    Else
                        isCustHead = False
                        If IsValidCustomerForharges(.CustomerNumber) = False Then
                            isValidAccount = False
                            Exit Function
                        End If
                    End If
                End If

                ' During authorisation, an account from another branch needs posting to be allowed
                ' in that account's branch.
                If TrnProcessType = TransProcessEnum.Authorisation And gBranchCode(mvarAcNo) <> mvarBranchCode Then
                    If IsPostingAllowedInAccountBranch(mvarAcNo) = False Then
                        isValidAccount = False
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0030"), "", gBranchCode(mvarAcNo)) & "|"
                    End If
                End If

                ' A non-GL account from another branch needs inter-branch rights for the user and
                ' then only adds a warning. Base type 1 accounts are checked as GL/PL accounts
                ' instead.
                If myAccount.BaseType <> 1 Then
                    If gBranchCode(mvarAcNo) <> mvarBranchCode Then
                        If IBEntryAllowedForUser() = False Then
                            ErrorStr = ErrorStr & "Inter Branch Transactions Not Allowed For Login User" & "|"
                            isValidAccount = False
                            Exit Function
                        End If
                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0031") & "|"
                    End If
                Else
                    If isValidGLPLAcForTrans(mvarBranchCode, mvarAcNo) = False Then
                        isValidAccount = False
                        Exit Function
                    End If
                End If

                ' Loan, overdraft, customer and external loan accounts must also pass the offline
                ' check.
                Select Case .BaseType      ' OFFLine GL, Loans And Customer Posting Not Allowed
                    Case BaseTypeEnum.LoanAccounts, BaseTypeEnum.btOverDraftLoans, BaseTypeEnum.CustomerAccounts, BaseTypeEnum.btExternalLoans
                        If IsValidForOffLine() = False Then
                            isValidAccount = False
                        End If
                End Select
                'Regular Account Checks

                If sAccountCurrency = "" Then
                    ' An account with no currency stops validation, since every later currency
                    ' rule depends on it.
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0059") & "|"
                    isValidAccount = False
                    Exit Function
                End If

                ' Remittance vouchers and negotiated-instrument postings take the account
                ' currency. Every other voucher needs the branch base currency, which is looked up
                ' once and kept in sBrBaseCurrency.
                If (mvarVoucherTakenFrom = Solroza.Banking.CBS.Enums.EnumClass.ModuleTypesEnum.RemittanceModule) Or (mvarVoucherTakenFrom = ModuleTypesEnum.mtNegotiatedInstruments _
                            And TrnProcessType = TransProcessEnum.Posting) Then
                    mvarCurrencyCode = sAccountCurrency

                Else
                    If sBrBaseCurrency = "" Then
                        sBrBaseCurrency = Trim(gBranchBaseCurrency(mvarBranchCode))
                    End If
                    If sBrBaseCurrency = "" Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0060") & "|"
                        isValidAccount = False
                        Exit Function
                    End If
                End If

                If TrnProcessType = Solroza.Banking.CBS.Enums.EnumClass.TransProcessEnum.Authorisation Then
                    If mvarCurrencyCode = "" Then
                        ' An authorisation with no currency yet falls back to the entry terminal's
                        ' currency.
                        mvarCurrencyCode = gTerminalCurrency(mvarEntryNode)
                    End If
                End If

                'Check TRansfer, trn currency
                'specially for transfer credits
                If mvarCrDr = Solroza.Banking.CBS.Enums.EnumClass.TransactionNatureEnum.ContraDebit And (TrnProcessType = TransProcessEnum.Authorisation _
                    Or TrnProcessType = TransProcessEnum.tsRestore) Then
                    ' A contra debit at authorisation or restore is moved into the account
                    ' currency, and it must match the transfer debit currency whenever that is
                    ' set.
                    mvarCurrencyCode = sAccountCurrency
                    If TrfDrCurrencyCode <> "" Then
                        If TrfDrCurrencyCode <> sAccountCurrency Then
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0061"), TrfDrCurrencyCode) & "|"
                            isValidAccount = False
                            Exit Function
                        End If
                    End If
                End If
                If mvarCrDr = Solroza.Banking.CBS.Enums.EnumClass.TransactionNatureEnum.ContraCredit And (TrnProcessType = TransProcessEnum.Authorisation _
                    Or TrnProcessType = TransProcessEnum.tsRestore) Then
                    If TrfDrCurrencyCode <> "" Then
                        ' A contra credit takes the transfer debit currency, so both legs of a
                        ' transfer carry the same currency.
                        mvarCurrencyCode = TrfDrCurrencyCode
                    End If
                End If

                'Currency will be Enterd or Identified 
                'When TrnProcessType = CashierAuthorization 
                'Cashier does not enter trn Currency
                If mvarVoucherType = Solroza.Banking.CBS.Enums.EnumClass.VoucherTypesEnum.ptBulkCash Or mvarVoucherType = Solroza.Banking.CBS.Enums.EnumClass.VoucherTypesEnum.ptExcessCash Then
                    ' Bulk and excess cash vouchers always use the account currency.
                    mvarCurrencyCode = sAccountCurrency
                End If

                'check for balance short for charges trn
                With myAccount
                    ' Charges-side entries (CrDr above 3) on base types 2 to 5 must pass the
                    ' balance-short check for charges.
                    If CInt(mvarCrDr) > 3 Then
                        If .BaseType = 2 Or .BaseType = 3 Or .BaseType = 4 Or .BaseType = 5 Then
                            If Not IsValidForBalanceShortForCharges() Then
                                isValidAccount = False
                            End If
                        End If
                    End If
                End With

                'More Checks
                'Currency will be Enterd or Identified 
                If myAccount.BaseType <> BaseTypeEnum.GeneralLedgerAccount Then
                    If gBranchCode(mvarAcNo) <> mvarBranchCode Then
                        ' The inter-branch account check uses the first four digits of the account
                        ' number. For example, account 123456789 gives 1234.
                        If Not CheckInterBrAcExists(mvarCurrencyCode, mvarBranchCode, Val(Left(CStr(mvarAcNo), 4))) Then
                            isValidAccount = False
                            Exit Function
                        End If
                    End If
                End If

                ' The converted amount starts as the entered amount and changes only on the
                ' cross-currency path below.
                curConverAmt = mvarAmount
                'Cross Currency Transaction
                If Not mvarCurrencyCode Is Nothing Then
                    If sAccountCurrency <> mvarCurrencyCode Then

                        ' A narration voucher in a different currency ends validation here and
                        ' returns False.
                        If mvarVoucherType = VoucherTypesEnum.NARRATION Then
                            Exit Function
                        End If

                        If TrnProcessType = TransProcessEnum.Authorisation Or TrnProcessType = TransProcessEnum.tsRestore Then
                            ' At authorisation or restore, a cross-currency contra voucher with a
                            ' cheque on a charges-side entry is refused unless the remittance is a
                            ' demand draft.
                            If mvarVoucherType = VoucherTypesEnum.ContraVoucher And mvarChequeNumber > 0 And CInt(mvarCrDr) > 3 And RemitDetails.ModuleType <> ModuleTypesEnum.DemandDraft Then
                                isValidAccount = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0065") & "|"
                                Exit Function
                            End If
                        End If

                        If TrnProcessType = TransProcessEnum.Authorisation Or TrnProcessType = TransProcessEnum.tsRestore Or TrnProcessType = TransProcessEnum.tsCashAuthorisation Then

                            ' mtempBalance is seeded with the current rate, and its value after
                            ' the conversion call is taken as the cross-currency rate.
                            WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0066") & "|"
                            mtempBalance = mvarCurrencyRate
                            curConverAmt = GetTransAmtConverToAcCurrency(mvarAmount, sBrBaseCurrency, mvarCurrencyCode, sAccountCurrency, mtempBalance, mvarCrDr, mvarCurrencyBuyingRate, mvarCurrencySellingRate)
                            crCrossCurrNotRate = mtempBalance
                        Else
                            curConverAmt = mvarAmount
                            ' Outside authorisation, no conversion is done, and the entered rate
                            ' serves as both the buying and the selling rate.
                            crCrossCurrNotRate = mvarCurrencyRate
                            mvarCurrencyBuyingRate = crCrossCurrNotRate
                            mvarCurrencySellingRate = crCrossCurrNotRate
                        End If


                        'Warning Message Remittance Rate Used
                        If TrnProcessType = TransProcessEnum.Authorisation Or TrnProcessType = TransProcessEnum.tsRestore Or TrnProcessType = TransProcessEnum.tsCashAuthorisation Then
                            ' Demand-draft debits show the rates to seven decimals and other
                            ' entries to four. For example, a rate of 1.2345678 shows as 1.2345678
                            ' or as 1.2346.
                            If (CrDr = TransactionNatureEnum.Debit Or CrDr = TransactionNatureEnum.ContraDebit) And RemitDetails.ModuleType = ModuleTypesEnum.DemandDraft Then
                                WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0067"), curConverAmt.ToString("0.0000"), _
                                                            mvarCurrencyBuyingRate.ToString("0.0000000"), mvarCurrencySellingRate.ToString("0.0000000")) & "|"
                            Else
                                WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0067"), Format(curConverAmt, "0.0000"), _
                                                                Format(mvarCurrencyBuyingRate, "0.0000"), Format(mvarCurrencySellingRate, "0.0000")) & "|"
                            End If
                        End If

                    End If
                End If      ' trnCurrency <>'' Or Nothing

            End With

            ' Reached only when no early exit ran; the result reflects every failed check along
            ' the way.
            Return isValidAccount

        Catch ex As Exception
            Throw LANVOVEXError(ex, conProcName, g_modName)
        End Try

    End Function

#End Region

End Class
