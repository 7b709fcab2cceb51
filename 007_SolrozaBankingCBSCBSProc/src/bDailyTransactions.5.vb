' Validates one daily transaction before posting. IsValid runs three stages in order: general,
' function and account checks, and stops at the first stage that fails. It then applies rules
' chosen by _BankNature and by the BankShortName app setting. Each rule either adds a blocking
' pipe-terminated message to ErrorStr or a non-blocking one to WarningMessages. The outcome then
' comes from IsValidCredits or IsValidDebits according to CrDr. isValidGeneral must run first
' because it fills shared state that IsValid reads later: the currency code, sBrBaseCurrency,
' IsPANNoReqd and BranchMaster.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Configuration

Partial Public Class bDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Every failure path sets IsValid False and jumps to ValidationEnd. A transaction that passes
    ''' the early stages gets its final result from the Select Case on CrDr, which overwrites
    ''' IsValid.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            Dim ErrStr1 As String
            Dim bUtility As bUtilityMaster
            Dim thresholdlimit As Double
            Dim bPassingLevel As dPassingLevel
            Dim x As Decimal
            Dim bPendingchargeQuery As bPendingCharges
            Dim _PendingChargesAsOnForAcNo As Decimal

            ' Both buffers are cleared so messages from an earlier call on the same object are not
            ' reported again; IsValid starts True and each step can only clear it.
            ErrorStr = ""
            WarningMessages = ""
            IsValid = True

            'General Validations
            If Not isValidGeneral() Then
                ' isValidGeneral has to come first because it sets mvarCurrencyCode,
                ' sBrBaseCurrency, IsPANNoReqd and MaxPANAmtForCashDeposit, which later checks
                ' read.
                IsValid = False
                GoTo ValidationEnd
            End If

            'Valid Function Validation
            If Not IsValidFunction() Then
                IsValid = False
                GoTo ValidationEnd
            End If

            'Account Validations

            If Not IsValidAccount() Then
                ' Everything below reads myAccount, so an account failure ends validation here
                ' rather than letting later checks run.
                IsValid = False
                GoTo ValidationEnd
            End If

            ' The first-entry, minimum-deposit, PAN-limit and cash-limit checks apply only to base
            ' types 2 and 3.
            If myAccount.BaseType = 2 Or myAccount.BaseType = 3 Then
                If IsFirstTrnEntryofTheAc(AcNo) Then
                    If Not isTrnValidForFirstEntry(myAccount.AcType, CrDr, BranchCode, Amount, myAccount.CurrencyCode) Then
                        IsValid = False
                        GoTo ValidationEnd
                    End If
                End If
                '#Region "CASH Deposit Minimum Limit"
                If myAccount.BaseType = 2 And (mvarCrDr = 1 Or (mvarCrDr = 3)) _
            And (TrnProcessType = TransProcessEnum.Entry _
            Or TrnProcessType = TransProcessEnum.Confirm _
            Or TrnProcessType = TransProcessEnum.Authorisation And mvarVoucherTakenFrom = ModuleTypesEnum.BatchPosting) Then

                    ' The enclosing condition groups as Entry, or Confirm, or (Authorisation and
                    ' batch posting), because And binds tighter than Or. A zero minimum disables
                    ' the check; with a minimum of 500 and curConverAmt of 300, Trn0001 is raised
                    ' with 500 filled in.
                    If myAccount.AccountType.MinimumAmount > 0 Then
                        If curConverAmt < myAccount.AccountType.MinimumAmount Then
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0001"), myAccount.AccountType.MinimumAmount) & "|"
                            IsValid = False
                            GoTo ValidationEnd
                        End If
                    End If

                    '#End Region

                    '#Region "PAN REQUIRED OR NOT"
                    If _BankNature <> BankNatureEnum.GBank Then
                        ' This runs only when isValidGeneral set IsPANNoReqd and the customer has
                        ' no PAN. Today's cash deposits are added to this amount: with a limit of
                        ' 50000, 30000 already deposited and 25000 now, the total is 55000, which
                        ' is over 50000 and fails.
                        If myAccount.AccountType.PanLimitForDay > 0 Then
                            If (IsPANNoReqd = True) Then 'JUST TO CHK FOR CASH DEPOSIT AMT
                                If String.IsNullOrEmpty(CustomerPANNo) OrElse CustomerPANNo.Trim = String.Empty Then
                                    If (curConverAmt + GetTodaysCashDeposit(BranchCode, AcNo)) > myAccount.AccountType.PanLimitForDay Then
                                        ErrorStr = ErrorStr & "Trans Amount Greater Than Or Equal To Maximum PAN Limit For Deposit (Day):" & myAccount.AccountType.PanLimitForDay & "| Please Enter PAN Number In Customer Master" & "|"
                                        IsValid = False
                                        GoTo ValidationEnd
                                    End If
                                End If
                            End If
                        End If
                    End If
                    '#End Region
                End If

                If _BankNature = BankNatureEnum.GBank Then
                    ' For GBank the same day limit only raises a warning, uses an inclusive
                    ' comparison on this amount alone, and applies to any CrDr inside the base
                    ' type 2/3 block.
                    If myAccount.AccountType.PanLimitForDay > 0 And curConverAmt >= myAccount.AccountType.PanLimitForDay Then
                        WarningMessages = WarningMessages & "Large Cash Transaction – Please notify your branch manager" & "|"
                    End If
                End If

                '#Region "New A/c Period Validation"

                'New A/c Period validation
                If blnNewAcPeriod Then
                    ' String.Concat with an empty string turns a missing setting into an empty
                    ' string, so ToUpper cannot fail on Nothing; the cash limit check runs only
                    ' for MHC and only outside the new account period.
                    If Not isTrnValidDuringNewAcPeriod(myAccount.AcType, CrDr, Amount, BranchCode, myAccount.CurrencyCode) Then
                        IsValid = False
                        GoTo ValidationEnd
                    End If
                Else
                    If String.Concat(ConfigurationManager.AppSettings("BankShortName"), "").ToUpper() = "MHC" Then
                        If Not isTrnValidForCASHLimit(myAccount.AcType, CrDr, Amount, BranchCode, myAccount.CurrencyCode) Then
                            IsValid = False
                            GoTo ValidationEnd
                        End If
                    End If
                End If

            End If
            ' This account-type PAN rule applies to every base type and transaction nature; a PAN
            ' that is empty or only spaces fails with Trn0131.
            If myAccount.AccountType.PANNoRequired = 1 Then
                If String.IsNullOrEmpty(CustomerPANNo) OrElse CustomerPANNo.Trim = String.Empty Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0131") & "|"
                    IsValid = False
                    GoTo ValidationEnd

                End If
            End If
            ' For Credit or CashWithdrawal, a positive threshold is looked up for the operator,
            ' currency, branch and nature. The raw mvarAmount is compared against it, not the
            ' converted amount, and exceeding it only adds warning Trn0667.
            If _BankNature = BankNatureEnum.IBank Or _BankNature = BankNatureEnum.HBBank Then
                '#Region "CHEQUEBOOK AND OPERATIVE PASSING VALIDATION"
                If (mvarCrDr = Enums.EnumClass.TransactionNatureEnum.Credit Or mvarCrDr = Enums.EnumClass.TransactionNatureEnum.CashWithdrawal) Then
                    bPassingLevel = New dPassingLevel
                    thresholdlimit = Convert.ToDouble(bPassingLevel.GetThresholdLimit(mvarOperator, mvarCurrencyCode, mvarBranchCode, mvarCrDr))
                    If (thresholdlimit > 0) And Convert.ToDouble(mvarAmount) > thresholdlimit Then
                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0667") & "|"
                    End If

                End If
            End If

            ' For PB, base types 2 and 3 get quarterly cash turnover warnings. Credits (CrDr 1 to
            ' 3) project this amount onto the credit total and compare the debit total as it
            ' stands; debits do the reverse. With MaxCr 100000, CrQtrCashTurnOver 95000 and a
            ' credit of 10000, Trn0644 shows 105000.00 against 100000.00.
            If String.Concat(ConfigurationManager.AppSettings("BankShortName"), "").ToUpper() = "PB" Then
                If myAccount.BaseType = 2 OrElse myAccount.BaseType = 3 Then
                    If CrDr <= 3 Then 'Credits
                        If (myAccount.AccountMaster.MaxCr > 0) AndAlso myAccount.AccountMaster.CrQtrCashTurnOver + curConverAmt > myAccount.AccountMaster.MaxCr Then
                            WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0644"), (myAccount.AccountMaster.CrQtrCashTurnOver + curConverAmt).ToString("0.00"), myAccount.AccountMaster.MaxCr.ToString("0.00")) & "|"
                        End If
                        If (myAccount.AccountMaster.MaxDr > 0) AndAlso myAccount.AccountMaster.DrQtrCashTurnOver > myAccount.AccountMaster.MaxDr Then
                            WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0665"), myAccount.AccountMaster.DrQtrCashTurnOver.ToString("0.00"), myAccount.AccountMaster.MaxDr.ToString("0.00")) & "|"
                        End If
                    Else ' Debits 4, 5, 6
                        If (myAccount.AccountMaster.MaxDr > 0) AndAlso myAccount.AccountMaster.DrQtrCashTurnOver + curConverAmt > myAccount.AccountMaster.MaxDr Then
                            WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0665"), (myAccount.AccountMaster.DrQtrCashTurnOver + curConverAmt).ToString("0.00"), myAccount.AccountMaster.MaxDr.ToString("0.00")) & "|"
                        End If
                        If (myAccount.AccountMaster.MaxCr > 0) AndAlso myAccount.AccountMaster.CrQtrCashTurnOver > myAccount.AccountMaster.MaxCr Then
                            WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0644"), myAccount.AccountMaster.CrQtrCashTurnOver.ToString("0.00"), myAccount.AccountMaster.MaxCr.ToString("0.00")) & "|"
                        End If
                    End If
                    ' Jumping past the GBank quarter checks keeps PB accounts from getting the
                    ' same Trn0644 or Trn0665 warning twice.
                    GoTo CheckAnnualBalance
                End If
            End If

            '#Region "CHECK QUARTER TURNOVER"
            If _BankNature = BankNatureEnum.GBank Then
                ' For GBank only the side matching the transaction is projected: credits (CrDr 3
                ' or less) against MaxCr, debits (4 or more) against MaxDr, and only for base
                ' types 2 and 3.
                If CrDr <= 3 Then
                    If myAccount.AccountMaster.MaxCr > 0 AndAlso myAccount.AccountMaster.CrQtrCashTurnOver + curConverAmt > myAccount.AccountMaster.MaxCr Then
                        If myAccount.BaseType = 2 OrElse myAccount.BaseType = 3 Then
                            WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0644"), (myAccount.AccountMaster.CrQtrCashTurnOver + curConverAmt).ToString("0.00"), myAccount.AccountMaster.MaxCr.ToString("0.00")) & "|"
                        End If
                    End If
                End If
            End If
            If _BankNature = BankNatureEnum.GBank Then
                If CrDr >= 4 Then
                    If myAccount.AccountMaster.MaxDr > 0 AndAlso myAccount.AccountMaster.DrQtrCashTurnOver + curConverAmt > myAccount.AccountMaster.MaxDr Then
                        If myAccount.BaseType = 2 OrElse myAccount.BaseType = 3 Then
                            WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0665"), (myAccount.AccountMaster.DrQtrCashTurnOver + curConverAmt).ToString("0.00"), myAccount.AccountMaster.MaxDr.ToString("0.00")) & "|"
                        End If
                    End If
                End If
            End If
            '#End Region

CheckAnnualBalance:
            '#Region "CHECK ANNUAL BALANCE"
            If (String.Concat(ConfigurationManager.AppSettings("BankShortName"), "").ToUpper() = "VALVATIA") Then
                ' For VALVATIA credits on base type 2, both limits must be positive. Clear balance
                ' plus this amount is compared against the first limit and yearly credit turnover
                ' plus this amount against the second, both inclusively.
                If myAccount.BaseType = 2 Then
                    If CrDr <= 3 Then 'Credits
                        If myAccount.AccountType.MaxWithdrawalAmount1 > 0 AndAlso myAccount.AccountType.MaxWithdrawalAmount2 > 0 Then
                            If (myAccount.AccountMaster.ClearBalance + curConverAmt) >= myAccount.AccountType.MaxWithdrawalAmount1 Then
                                WarningMessages = WarningMessages & "Balance " & (myAccount.AccountMaster.ClearBalance + curConverAmt).ToString("0.00") & " Exceeds Limit " & myAccount.AccountType.MaxWithdrawalAmount1.ToString("0.00") & "|"
                            End If
                            If (myAccount.AccountMaster.CrTurnOver + curConverAmt) >= myAccount.AccountType.MaxWithdrawalAmount2 Then
                                WarningMessages = WarningMessages & "Credit In Year " & (myAccount.AccountMaster.CrTurnOver + curConverAmt).ToString("0.00") & " Exceeds Limit " & myAccount.AccountType.MaxWithdrawalAmount2.ToString("0.00") & "|"
                            End If
                        End If
                    End If
                End If
            End If

            If _BankNature = BankNatureEnum.IBank OrElse _BankNature = BankNatureEnum.GBank Then

                ' x is the monthly credit turnover plus today's credit total plus this amount,
                ' converted with NotRate when the account currency differs from the branch base
                ' currency and rounded to 2 places. For example, 40000 + 5000 + 6000 = 51000
                ' against mTurnOver 50000 gives Trn0644.
                If CrDr <= 3 And mTurnOver > 0 Then
                    Dim T As Decimal
                    T = New dAccountMaster().GetTodaysCreditTotal(myAccount.AcNo)
                    x = myAccount.AccountMaster.CrMonthlyTurnOver + T
                    x = x + curConverAmt
                    Dim bCurr1 As bCurrency
                    If Not sBrBaseCurrency = myAccount.CurrencyCode Then
                        bCurr1 = New bCurrency
                        bCurr1.GetRecord(myAccount.CurrencyCode)
                        ' A zero rate is treated as 1 so the projected turnover is not reduced to
                        ' zero, which would hide the warning.
                        If bCurr1.NotRate = 0 Then bCurr1.NotRate = 1
                        x = x * bCurr1.NotRate
                    End If
                    x = Math.Round(x, 2)

                    If x > mTurnOver Then
                        WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0644"), sBrBaseCurrency & " " & x.ToString("0.00"), sBrBaseCurrency & " " & mTurnOver.ToString("0.00")) & "|"
                    End If
                    ' bCurr1 is created only for foreign-currency accounts, so it is disposed only
                    ' when it exists.
                    If bCurr1 IsNot Nothing Then
                        bCurr1.Dispose()
                        bCurr1 = Nothing
                    End If

                End If
            End If
            '#End Region

            '#Region "PENDING CHARGES"

            If _BankNature = BankNatureEnum.IBank Then
                bPendingchargeQuery = New bPendingCharges
                ' Charges pending as on TrnDate are looked up for IBank accounts; any positive
                ' total is reported as warning Trn0668 in the account currency.
                _PendingChargesAsOnForAcNo = bPendingchargeQuery.GetPendingChargesAsOnForAcNo(TrnDate, AcNo)
                If _PendingChargesAsOnForAcNo > 0 Then
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0668"), myAccount.CurrencyCode & " " & _PendingChargesAsOnForAcNo.ToString("0.00")) & "|"
                End If
            End If
            ' This second check reads PendingCharges from the account master for credits of any
            ' bank nature, so an IBank credit can show Trn0668 twice with different amounts.
            If CrDr <= 3 And myAccount.AccountMaster.PendingCharges > 0 Then
                WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0668"), myAccount.CurrencyCode & " " & myAccount.AccountMaster.PendingCharges.ToString("0.00")) & "|"

            End If
            '#Region "Maximum limit validation for open ended vendor FD"
            If _BankNature = BankNatureEnum.CKGBBank And (myAccount.BaseType = 4 Or myAccount.BaseType = 5) Then
                ' For CKGBBank open-ended FDs of base type 4 or 5, a False result from the limit
                ' check appends ErrStr1, the text passed into that call, as a warning rather than
                ' an error.
                If myAccount.AccountType.IsOpenEndedFD Then 'IF OPEN ENDED VENDOR FD 
                    '#Region "Check Maximum Fd Limit For Customer Vendor Fd"
                    Dim bDailyTransactionsObj As New dDailytransactions

                    If bDailyTransactionsObj.CheckSecureUnSecureAndCustomerShareLimit(myAccount.AcNo, myAccount.AccountMaster.Limit, mvarTrnDate, myAccount.CustomerNumber, myAccount.AcType, myAccount.AccountType.IsOpenEndedFD, ErrStr1) = False Then
                        WarningMessages = WarningMessages & ErrStr1 & "|"
                    End If
                End If
            End If

            '#Region "Load Branch Cash During Day"
            If (_BankNature = BankNatureEnum.CKPBank) Then
                ' The result of IsBranchCashExceedsLimit is not used here; only whatever the
                ' method itself does takes effect.
                If CrDr = TransactionNatureEnum.Credit Then
                    IsBranchCashExceedsLimit()
                End If
            End If
            '#End Region
            Select Case CrDr
                ' isValidGeneral has already restricted CrDr to 1 to 6, so one of these two
                ' branches always runs and replaces IsValid. Warnings added above are kept either
                ' way.
                Case TransactionNatureEnum.Credit, TransactionNatureEnum.CashDeposit, TransactionNatureEnum.ContraCredit
                    IsValid = IsValidCredits()

                Case TransactionNatureEnum.Debit, TransactionNatureEnum.CashWithdrawal, TransactionNatureEnum.ContraDebit
                    ' When teller GL entry is off (TellerGLAcEntryReqd = 0), authorising a cash
                    ' withdrawal needs enough cash on hand for the date, branch and currency,
                    ' otherwise the transaction fails before debit validation.
                    If (TrnProcessType = TransProcessEnum.Authorisation) AndAlso (CrDr = TransactionNatureEnum.CashWithdrawal) Then
                        Dim BankParam As New bBankParameters
                        BankParam.GetRecord()
                        Dim TellerGLAcEntryReqd As Short
                        TellerGLAcEntryReqd = BankParam.TellerGLAcEntryReqd
                        If TellerGLAcEntryReqd = 0 Then
                            Dim dailyTransactionsObj As New dDailytransactions()
                            Dim availableCash As Double = dailyTransactionsObj.GetAvailableCash(mvarTrnDate, mvarBranchCode, mvarCurrencyCode)
                            If mvarAmount > availableCash Then
                                ErrorStr = ErrorStr & "Transaction amount more than Cash On Hand. Authorisation not possible" & "|"
                                IsValid = False
                                dailyTransactionsObj = Nothing
                                GoTo ValidationEnd
                            End If
                        End If
                        BankParam = Nothing
                    End If
                    IsValid = IsValidDebits()

            End Select
            ' This runs after the credit or debit check whatever its result: for GBank utility
            ' charges, a charges PL account number of 0 means none is set and the transaction
            ' fails.
            If UtilityDetailsObj.Charges > 0 AndAlso _BankNature = BankNatureEnum.GBank Then 'CHARGES PL AC NO VALIDATION
                bUtility = New bUtilityMaster
                If bUtility.GetChargesPLAcNo(AcNo) = 0 Then
                    ErrorStr = ErrorStr & " Charges PL Account is not set" & "|"
                    IsValid = False
                    bUtility = Nothing
                    GoTo ValidationEnd
                Else
                    bUtility = Nothing
                End If
            End If

ValidationEnd:
            ' On failure, warnings are moved into ErrorStr, except for remittance vouchers where
            ' they are dropped. WarningMessages is cleared in both cases, so a failed call reports
            ' errors only, while a successful call keeps its warnings.
            If Not IsValid Then
                If mvarVoucherTakenFrom = ModuleTypesEnum.BankToBranchRemittance Or mvarVoucherTakenFrom = ModuleTypesEnum.BranchToBankRemittance Then
                Else
                    ErrorStr = ErrorStr & WarningMessages
                End If
                WarningMessages = ""
            End If
        Catch ex As Exception
            ' Any exception raised by the checks is rethrown wrapped by LANVOVEXError together
            ' with g_modName.
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The check is skipped when mvarModuleCode is 0. For process type 5 the supervisor and
    ''' authorisation node are checked, for any other type the operator and entry node; the bUsers
    ''' error text is passed through.
    ''' </summary>
    Private Function IsValidFunction() As Boolean
        Dim bUserTrnLimit As New bUsers

        Try
            IsValidFunction = True
            If mvarModuleCode <> 0 Then
                'Validation for user transactions limit for day
                bUserTrnLimit = New bUsers
                Dim userVal As Boolean
                userVal = bUserTrnLimit.IsFunctionValid(mvarModuleCode, IIf(TrnProcessType = 5, mvarSupervisor, mvarOperator), IIf(TrnProcessType = 5, mvarAuthorisationNode, mvarEntryNode), mvarBranchCode, mvarAcNo)
                If userVal = False Then
                    ErrorStr = ErrorStr & bUserTrnLimit.ErrorStr & "|"
                    IsValidFunction = False
                End If
                bUserTrnLimit = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidFunction", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The field checks collect every missing or bad value into ErrorStr before returning, while
    ''' the branch checks further down exit at the first failure. The method also sets
    ''' MaxPANAmtForCashDeposit, the terminal currency and access flag, IsPANNoReqd, BranchMaster,
    ''' BranchInCoreBank, sBrBaseCurrency and BranchCityCode.
    ''' </summary>
    Private Function isValidGeneral() As Boolean
        Dim bBankParam As New bBankParameters
        Dim blnSuccess As Boolean
        Dim TellerGLAcEntryReqd As Short
        Dim bTerminal As New bTerminals
        Dim bUser As New bUsers
        Try
            isValidGeneral = True

            If TrnProcessType = TransProcessEnum.None Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0002") & "|"
                isValidGeneral = False
            End If
            If BranchCode <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0003") & "|"
                isValidGeneral = False
            End If
            If AcNo <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0004") & "|"
                isValidGeneral = False
            End If
            ' Zero and negative amounts fail, as does any amount under one hundredth.
            If Amount < 0.01 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0005") & "|"
                isValidGeneral = False
            End If
            ' IsValid depends on this range when it treats 3 or less as credits and 4 or more as
            ' debits.
            If CrDr < 1 Or CrDr > 6 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0006") & "|"
                isValidGeneral = False
            End If
            If TrnType = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0007") & "|"
                isValidGeneral = False
            End If
            If VoucherTakenFrom = ModuleTypesEnum.None Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0008") & "|"
                isValidGeneral = False
            End If
            If VoucherType = VoucherTypesEnum.NotSet Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0009") & "|"
                isValidGeneral = False
            End If
            ' AndAlso binds looser than And, so bank-to-branch remittances are exempt; every other
            ' voucher needs either an operator or a channel.
            If mvarVoucherTakenFrom <> ModuleTypesEnum.BankToBranchRemittance AndAlso OperatorID = 0 And ChannelID = 0 Then 'Entry operator or Channel id - any one has to be given
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0010") & "|"
                isValidGeneral = False
            End If

            'Branch Level checks
            bBankParam = New bBankParameters()
            blnSuccess = bBankParam.GetRecord()
            TellerGLAcEntryReqd = bBankParam.TellerGLAcEntryReqd
            MaxPANAmtForCashDeposit = bBankParam.PANCashAmount

            ' On Entry or Confirm a blank currency is taken from the terminal. The exception is
            ' batch posting with teller GL entry = 1, where the currency must come from the caller
            ' and is checked below with Msg0135.
            If TrnProcessType = TransProcessEnum.Entry Or TrnProcessType = TransProcessEnum.Confirm Then
                bTerminal = New bTerminals
                If bTerminal.GetRecord(mvarEntryNode, False) Then
                    If mvarVoucherTakenFrom = ModuleTypesEnum.BatchPosting And TellerGLAcEntryReqd = 1 Then
                    ElseIf mvarCurrencyCode = "" Then
                        mvarCurrencyCode = bTerminal.CurrencyCode
                    End If
                    intOtherCurrAcAccessOnTerminal = bTerminal.OtherCurrencyAcAccess
                End If
            End If

            ' With TellerGLAcEntryReqd = 1, processes other than Entry and Confirm skip the
            ' cashier checks. For Credit or CashWithdrawal, a cashier account must exist for the
            ' branch, operator and currency.
            If TellerGLAcEntryReqd <> 0 Then
                If (TellerGLAcEntryReqd = 1 And (TrnProcessType <> TransProcessEnum.Confirm) _
                    And (TrnProcessType <> TransProcessEnum.Entry)) Then
                    GoTo ValidationForBranch
                End If
                If (TellerGLAcEntryReqd = 1 And (mvarCrDr = TransactionNatureEnum.Credit Or mvarCrDr = TransactionNatureEnum.CashWithdrawal)) Then
                    If mvarVoucherTakenFrom = ModuleTypesEnum.BatchPosting AndAlso mvarCurrencyCode = "" Then 'batch cash entry
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0135") & "|" 'Please Select Currency Code 
                        isValidGeneral = False
                        Exit Function
                    End If
                    Dim dbCashierAccounts As New bCashierAccounts
                    If dbCashierAccounts.GetRecord(mvarBranchCode, mvarOperator, mvarCurrencyCode) = False Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0011") & "|"    'Cashier account does not exist
                        isValidGeneral = False
                    End If
                End If

            End If

ValidationForBranch:
            'PAN NO
            If (CrDr = TransactionNatureEnum.Credit And (VoucherType = VoucherTypesEnum.CashDeposit Or VoucherType = VoucherTypesEnum.CashDeposit_Multiple)) Then
                If TrnProcessType = TransProcessEnum.Confirm Then
                    If bBankParam.PANNoRequired = 1 Then
                        IsPANNoReqd = True
                    End If
                End If
            End If

            ' A system lock blocks every voucher except branch receipts, branch payments and
            ' bank-to-branch remittances. In the ElseIf, Or binds looser than And, so offline mode
            ' 2 blocks every source while mode 1 exempts branch payments and bank-to-branch
            ' remittances.
            If bBankParam.SystemLock = 1 And VoucherTakenFrom <> ModuleTypesEnum.BrReceipts And VoucherTakenFrom <> ModuleTypesEnum.BrPayments And VoucherTakenFrom <> ModuleTypesEnum.BankToBranchRemittance Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0013") & "|"
                isValidGeneral = False
            ElseIf bBankParam.GetOffLineMode() = 1 And VoucherTakenFrom <> ModuleTypesEnum.BrPayments And VoucherTakenFrom <> ModuleTypesEnum.BankToBranchRemittance Or bBankParam.GetOffLineMode() = 2 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0016") & "|"
                isValidGeneral = False
            End If
            bBankParam = Nothing

            ' BranchInCoreBank and sBrBaseCurrency are assigned before the success check, so they
            ' are already set even when the branch lookup fails.
            BranchMaster = New bBranchMaster
            With BranchMaster
                blnSuccess = .GetRecord(BranchCode)
                BranchInCoreBank = (.CoreBankingStatus <> CoreBankingStatusEnum.None)
                sBrBaseCurrency = .CurrencyCode
                If blnSuccess = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0014") & "|"
                    isValidGeneral = False
                    Exit Function
                End If
                BranchCityCode = .CityCode

                'Branch Office Validations

                'EXCEPT ALLOW DAY END TRN OR INTER BANK TRN WHEN IN MAINTENANCE MODE
                If .MaintainanceMode <> MaintainanceModeEnum.No Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0016") & "|"
                    isValidGeneral = False
                    Exit Function
                End If
                'Allowing batch posting of at least charges for a branch even if it is closed.
                If .SystemLock <> 0 And VoucherTakenFrom <> ModuleTypesEnum.BrReceipts And VoucherTakenFrom <> ModuleTypesEnum.DayEndProcess And Not blnChargesAtDayEndTime Then
                    ' A closed branch still accepts branch receipts, day-end vouchers, day-end
                    ' charges, branch payments and bank-to-branch remittances.
                    If (VoucherTakenFrom <> ModuleTypesEnum.BrPayments) And (VoucherTakenFrom <> ModuleTypesEnum.BankToBranchRemittance) Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0015") & "|"
                        isValidGeneral = False
                        Exit Function
                    End If
                ElseIf CDate(.WorkingDate) <> CDate(TrnDate) Then
                    ' Because this is an ElseIf, a locked branch posting a branch payment or
                    ' bank-to-branch remittance skips the working date comparison; every other
                    ' passing case needs TrnDate to equal the branch working date.
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0017") & "|"
                    isValidGeneral = False
                    Exit Function
                End If

                'Transaction Authorization Validations
                If (mvarBranchCode <> gBranchCode(mvarAcNo) And .AllowPostingAtHO = PostingStatusEnum.No) Or (mvarBranchCode = gBranchCode(mvarAcNo) And .AllowPostingAtBranch = PostingStatusEnum.No) Then
                    ' A transaction branch different from gBranchCode(mvarAcNo) needs HO posting
                    ' allowed, and a matching one needs branch posting allowed; a breach is
                    ' rejected only at Confirm.
                    If TrnProcessType = TransProcessEnum.Confirm Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0018") & "|"
                        isValidGeneral = False
                        Exit Function
                    End If
                End If

                ' An HO-designated branch that allows HO posting but has no WAN connection is
                ' rejected with both Trn0019 and Trn0020.
                If .HODesignatedStatus = BranchStatusEnum.Yes And .AllowPostingAtHO = PostingStatusEnum.Yes And _
                        .WANConnected = WanConnectionEnum.No Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0019") & "|"
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0020") & "|"
                    isValidGeneral = False
                    Exit Function
                End If

            End With
        Catch ex As Exception
            ' The Finally block releases the bank parameter reference on both the normal and the
            ' exception path.
            Throw LANVOVEXError(ex, "isValidGeneral", g_modName)
        Finally
            bBankParam = Nothing
        End Try
    End Function

End Class
