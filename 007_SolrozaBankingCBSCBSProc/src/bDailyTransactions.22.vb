' Checks whether a transaction may pass against an account's balance and fills remittance display
' fields on a daily transaction voucher. IsValidForBalanceShort loads the account if needed and
' converts the amount into the account currency. It then tests clear balance, freezing, flexi
' balance, drawing power or limit, against-clearing limit, pending clearing and available funds in
' turn, and returns at the first test that decides. Results travel through instance state:
' ErrorStr and WarningMessages collect pipe-terminated messages, and mvarIsBalanceShort and
' BalanceShortAmt record a shortfall. CheckDiscriationEntryAllowed runs last with the negative
' remainder, and the Fill methods and IsValidAutho1_2 resolve names and descriptions from
' RemitDetails.
Option Strict Off
Option Explicit On

Imports System.Configuration
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bDailyTransactions
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Returns True when the transaction may pass. On False, the reason may be only in
    ''' WarningMessages or already written earlier, so callers should read both ErrorStr and
    ''' WarningMessages.
    ''' </summary>
    Public Function IsValidForBalanceShort() As Boolean
        Dim lARecs As New bAccountTypeBr
        Dim blnAcTypeBrExist As Boolean
        Dim TrnAmount As Decimal
        Dim AvailableAmt As Decimal
        Dim LimitAmt As Decimal
        Dim pAcTypeBr As Short
        Dim AgainstCollection As Decimal
        Dim lBills As bCPCSBills
        Dim lexchRate As Decimal
        Dim lPassingIndicator As PassingIndicatorEnum
        Dim BasePassingIndicator As PassingIndicatorEnum
        Const Procname As String = "IsValidForBalanceShort", blnThrowException As Boolean = False
        Try

            ' Loads the account only when no account is set yet, so later steps can use
            ' AccountMaster, AccountType and StatisticsCodes; an account the caller already loaded
            ' is reused as it is.
            If myAccount Is Nothing Then
                myAccount = New bAccounts
                myAccount.GetRecord(AcNo, DepositNumber, 0, 0, True, True)
            End If
            ' Gold loan and guarantee sub-types skip every balance test.
            If myAccount.AccountType.SubTypeIND = SubAcTypeIND.GoldLoan OrElse myAccount.AccountType.SubTypeIND = SubAcTypeIND.Guarantee Then
                Return True
            End If

            Dim acCurrencyCode As String
            Dim strBaseCurr As String
            acCurrencyCode = myAccount.CurrencyCode
            ' Without a currency the amount cannot be converted or compared with limits, so the
            ' check fails here.
            If acCurrencyCode = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0059") & "|"
                Return False
            End If

            strBaseCurr = gBranchBaseCurrency(mvarBranchCode)
            ' Clearing vouchers always use the account currency. Other vouchers fall back first to
            ' the entry node's terminal currency and then to the account currency, so
            ' mvarCurrencyCode is set to something after this block.
            If mvarVoucherTakenFrom = ModuleTypesEnum.ClearingModule Then
                mvarCurrencyCode = acCurrencyCode
            Else
                If mvarCurrencyCode = "" Then
                    mvarCurrencyCode = gTerminalCurrency((mvarEntryNode))
                End If
                If mvarCurrencyCode = "" Then
                    mvarCurrencyCode = acCurrencyCode
                End If
            End If
            ' The empty branch lets borrower accounts under the listed bank natures, or when the
            ' BankShortName setting matches, go on to the loan credit-balance test. In all other
            ' cases, natures below CashAvailable and base types outside 2 through Borrowers pass
            ' without checks.
            If ((_BankNature = BankNatureEnum.Goa Or _BankNature = BankNatureEnum.EvnoRix) OrElse (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "MIDETIA") And myAccount.BaseType = BaseTypeEnum.Borrowers Then

            ElseIf mvarCrDr < TransactionNatureEnum.CashAvailable Or myAccount.BaseType < 2 Or myAccount.BaseType > BaseTypeEnum.Borrowers Then
                'verify the account only for debit transaction
                Return True
            End If

            ' A CPCS transaction is tested on the bill's purchase amount, not the voucher amount.
            ' If the bill is missing, the voucher is rejected.
            If mvarVoucherType = VoucherTypesEnum.CPCSTransaction Then
                lBills = New bCPCSBills
                If lBills.GetRecord(CPCSTrn.CPCSAuto) Then
                    TrnAmount = lBills.PurchaseAmount
                Else
                    ErrorStr = ErrorStr & " CPCS bills not found|"
                    Return False
                End If
            Else
                TrnAmount = mvarAmount
            End If

            ' Conversion happens only for Normal and Cleared processing. For other process types
            ' the unconverted amount is compared with the balance. The conversion call also
            ' returns the rates it used, and the warning reports them.
            If (acCurrencyCode <> mvarCurrencyCode) AndAlso (TrnProcessType = TransProcessEnum.Normal Or TrnProcessType = TransProcessEnum.Cleared) Then
                'Currency Conversion
                TrnAmount = GetTransAmtConverToAcCurrency((TrnAmount), strBaseCurr, mvarCurrencyCode, acCurrencyCode, lexchRate, mvarCrDr, mvarCurrencyBuyingRate, mvarCurrencySellingRate)
                WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0066"), VB6.Format((TrnAmount), "0.00"), VB6.Format(mvarCurrencyBuyingRate, "0.00"), VB6.Format(mvarCurrencySellingRate, "0.0000")) & "|"

            End If

            ' The default indexed property, keyed by account number, gives the account type used
            ' to find the branch-level account type record.
            pAcTypeBr = Me(mvarAcNo)
            With myAccount.AccountMaster
                lPassingIndicator = myAccount.StatisticsCodes.PassingIndicator
                lARecs = New bAccountTypeBr
                ' Two indicators drive the later decisions. lPassingIndicator comes from the
                ' account's statistics codes, and BasePassingIndicator is the account type's
                ' withdrawal passing for this branch and currency.
                blnAcTypeBrExist = lARecs.GetRecord(pAcTypeBr, gBranchCode(mvarAcNo), myAccount.CurrencyCode, True)
                BasePassingIndicator = lARecs.WithdrawalPassing
                lARecs = Nothing
                ' A credit to a borrower account is checked only under
                ' CHECK_CREDITLIMIT_CREDITABLEAMT, and then it must not push the loan into credit.
                ' Example: a clear balance of -1000 plus a credit of 1200 gives 200, which is
                ' rejected; a credit of 800 gives -200, which passes.
                If myAccount.BaseType = BaseTypeEnum.Borrowers And (CrDr = TransactionNatureEnum.MiscCredits Or CrDr = TransactionNatureEnum.InterestCredited Or CrDr = TransactionNatureEnum.Receipt) Then
                    If lPassingIndicator <> PassingIndicatorEnum.CHECK_CREDITLIMIT_CREDITABLEAMT Then
                        Return True
                    Else
                        Dim CrAmt As Decimal
                        ' Uses the principal part of a loan recovery when it is set, and the whole
                        ' amount otherwise.
                        CrAmt = LoanRecPrinciple
                        If CrAmt = 0 Then
                            CrAmt = TrnAmount
                        End If
                        If (.ClearBalance + CrAmt) > 0 Then
                            ErrorStr = ErrorStr & " Credit Balance " & (.ClearBalance + CrAmt).ToString("0.00") & " Not Allowed In Loan.|"
                            Return False
                        Else
                            Return True
                        End If
                    End If
                Else
                    ' For District Central Cooperative Banks, borrower-type accounts flip the sign
                    ' of the clear balance. Example: a balance of 5000, freezing of 1000 and an
                    ' amount of 3000 leave 1000, plus any flexi balance.
                    If _BankNature = BankNatureEnum.DistrictCentralCooperativeBank Then
                        If myAccount.AccountType.IsBorrowerType = 1 Then
                            AvailableAmt = (-.ClearBalance) - .FreezingAmount - TrnAmount
                        Else
                            AvailableAmt = .ClearBalance - .FreezingAmount - TrnAmount
                        End If
                    Else
                        AvailableAmt = .ClearBalance - .FreezingAmount - TrnAmount
                    End If
                    AvailableAmt = AvailableAmt + .FlexiBalance
                    ' balance available ****
                    If AvailableAmt >= .WithBalLimit Then
                        Return True
                    ElseIf lPassingIndicator = PassingIndicatorEnum.WARNING Then
                        If AvailableAmt >= -0.001 Then
                            WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0306"), VB6.Format(.WithBalLimit, "#####0.00")) & "|"
                            Return False
                        End If
                    End If
                    ' With no drawing power, a non-negative remainder below the limit still passes
                    ' at the next test but carries the limit warning. The -0.001 tolerance absorbs
                    ' rounding.
                    If AvailableAmt >= -0.001 And .DrawingPower = 0 Then
                        WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0306"), VB6.Format(.WithBalLimit, "#####0.00")) & "|"
                    End If
                End If

                ' Borrower credits have all returned by now. From here on only a real shortfall
                ' remains.
                If AvailableAmt >= -0.001 Then
                    Return True
                End If

                ' LORRATO internal debits use the account's total limit as of the transaction
                ' date instead of the drawing power.
                If CrDr = TransactionNatureEnum.InternalDebits AndAlso _BankNature = BankNatureEnum.LORRATO Then
                    ' LimitAmt is how far the account may go below zero.
                    LimitAmt = New dLimitAccount().getAcTotalLimit(mvarAcNo, CDate(mvarTrnDate), False)
                Else
                    LimitAmt = .DrawingPower
                End If

                ' Expired limit renewal, document renewal, stock and insurance dates only add
                ' warnings; they never block the transaction.
                If IsDateNull(.LimitRenewalDate) = False AndAlso .LimitRenewalDate <= mvarTrnDate Then
                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0307") & "|"
                End If
                If IsDateNull(.DocumentRenewalDate) = False AndAlso .DocumentRenewalDate <= mvarTrnDate Then
                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0308") & "|"
                End If
                If IsDateNull(.StockDueDate) = False AndAlso .StockDueDate <= mvarTrnDate Then
                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0309") & "|"
                End If
                If IsDateNull(.InsuranceDueDate) = False AndAlso IsDateNull(mvarTrnDate) = False AndAlso .InsuranceDueDate <= mvarTrnDate Then
                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0310") & "|"
                End If

                ' Example: a clear balance of 2000, an amount of 5000 and no freezing give -3000.
                ' A drawing power of 4000 lifts this to 1000, so the voucher passes.
                AvailableAmt = AvailableAmt + LimitAmt

                If AvailableAmt >= -0.001 Then
                    Return True
                End If

                ' The against-clearing limit counts only while its renewal date has not passed and
                ' clearing is pending, and then only the smaller of the limit and the pending
                ' clearing. Example: a shortfall of -500 with a limit of 300 and 800 pending
                ' counts 300, which leaves -200, so checking goes on.
                If (TrnProcessType = TransProcessEnum.Normal Or TrnProcessType = TransProcessEnum.Verified) And .PendingClg > 0 And .AgainstClgLimit > 0 And (IsDateNull(.AgainstClgLmtRenewDate) = False AndAlso .AgainstClgLmtRenewDate >= CDate(mvarTrnDate)) Then
                    AgainstCollection = IIf(.AgainstClgLimit > .PendingClg, .PendingClg, .AgainstClgLimit)
                    If (AvailableAmt + AgainstCollection) > -0.001 Then
                        Me.WarningMessages = Me.WarningMessages & "Passing With Against Clearing Limit: " & Trim(VB6.Format(.AgainstClgLimit, "#########0.00")) & " Pending Clg: " & Trim(VB6.Format(.PendingClg, "#########0.00")) & "|"
                        Return True
                    End If
                End If

                ' Warns when releasing the frozen amount would cover the shortfall.
                If (AvailableAmt + .FreezingAmount) >= 0 Then
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0311"), Trim(VB6.Format(.FreezingAmount, "#########0.00"))) & "|"
                End If

                ' Rebuilds from the master fields the same sum built up above: the signed clear
                ' balance, less the amount and freezing, plus the limit and flexi balance. The
                ' shortfall reported below comes from this value.
                AvailableAmt = If(_BankNature = BankNatureEnum.DistrictCentralCooperativeBank AndAlso myAccount.AccountType.IsBorrowerType = 1, -.ClearBalance, .ClearBalance) - TrnAmount - .FreezingAmount + LimitAmt
                AvailableAmt = AvailableAmt + .FlexiBalance
                mvarIsBalanceShort = True
                ' These two bank natures get the shortfall message without an amount, but
                ' BalanceShortAmt is still set.
                If GetBankNature() = BankNatureEnum.CoopBankRalnonor1 Or GetBankNature() = BankNatureEnum.CyvelixMahilaSahakariCooperativeBank Then
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0312"), "") & "|"
                Else
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0312"), Trim(VB6.Format(Math.Abs(AvailableAmt), "##########0.00"))) & "|"
                End If
                ' Stored as a positive amount, for example 1200 for a remainder of -1200, and used
                ' for the funds lookup.
                BalanceShortAmt = Math.Abs(AvailableAmt)

                If .FreezingAmount <> 0 Then
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0314"), Trim(VB6.Format(.FreezingAmount, "##########0.00"))) & "|"
                End If

                ' If getFundsForVchPassing finds funds to cover the shortfall, the voucher passes,
                ' though mvarIsBalanceShort stays True.
                If Me.getFundsForVchPassing(AcNo, BranchCode, BalanceShortAmt, TrnDate, "") Then
                    'if funds are available
                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0314") & "|"
                    Return True
                ElseIf lPassingIndicator = PassingIndicatorEnum.CHECK_CREDITLIMIT_CREDITABLEAMT Then
                    'debiting from face value account is  not allowed
                    Return False
                End If

                ' Suspense credits under Normal or CPCSPosted processing pass despite the
                ' shortfall.
                If CrDr = TransactionNatureEnum.SuspenseCredits And (TrnProcessType = TransProcessEnum.Normal Or TrnProcessType = TransProcessEnum.CPCSPosted) Then
                    Return True
                End If

                ' The shortfall is final here only when both indicators require clear balance plus
                ' drawing power.
                If ((lPassingIndicator = PassingIndicatorEnum.CHECK_CLEARBALANCE_DRAWINGPOWER) AndAlso (BasePassingIndicator = PassingIndicatorEnum.CHECK_CLEARBALANCE_DRAWINGPOWER)) Then
                    Return False
                End If

                'Available amt should include against Clg Amount If Any
                AgainstCollection = .PendingClg

                ' Pending clearing may cover the shortfall if either indicator allows it.
                If (BasePassingIndicator = PassingIndicatorEnum.CHECK_CLEARBALANCE_PENDINGCLG Or lPassingIndicator = PassingIndicatorEnum.CHECK_CLEARBALANCE_PENDINGCLG) And (AvailableAmt + .PendingClg >= 0) Then
                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0315") & "|"
                    Return True
                End If

                ' Execution leaves the With block only when one indicator is
                ' CHECK_CONTINUOSLY_PENDING_CLEARING; every other case is rejected here.
                If (BasePassingIndicator <> PassingIndicatorEnum.CHECK_CONTINUOSLY_PENDING_CLEARING) And (lPassingIndicator <> PassingIndicatorEnum.CHECK_CONTINUOSLY_PENDING_CLEARING) Then
                    Return False
                End If
            End With

            ' Reports how much of the shortfall pending clearing covers. Example: a shortfall of
            ' -1000 with 600 pending shows 600 under Trn0318 and the uncovered 400 under Trn0319.
            If AgainstCollection > 0 Then
                If (AgainstCollection + AvailableAmt) >= 0 Then
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0318"), Trim(VB6.Format(Math.Abs(AvailableAmt), "##########0.00"))) & "|"
                Else
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0318"), Trim(VB6.Format(AgainstCollection, "##########0.00"))) & "|"
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0319"), Trim(VB6.Format(Math.Abs(AgainstCollection + AvailableAmt), "##########0.00"))) & "|"
                End If
            End If

            ' The discretion check gets the negative remainder; cash-in-transit accounts skip it.
            If blnCheckForDiscriationLimit And myAccount.BaseType <> BaseTypeEnum.CashInTransit Then
                If CheckDiscriationEntryAllowed((AvailableAmt)) = False Then
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            ' Wraps any failure with the procedure and module names and rethrows it, so an
            ' exception never turns into a False result.
            Throw LANVOVEXError(ex, Procname, g_modName)
        Finally
            lARecs = Nothing
            lBills = Nothing
        End Try
    End Function

    '*** IMP : Not taking into considerations limit on CashTran & Bank 
    's own balance for checking the discremination power
    Public Function CheckDiscriationEntryAllowed(ByVal iDiff As Decimal)

        ' No return type is declared, so under Option Strict Off the method returns an Object
        ' holding a Boolean.
        Dim lBranchGrade As Integer
        Dim blnIsOverDraw As Decimal
        Dim PassingL As bPassingLevel
        Dim lOperatorObj As bUsers
        Dim AgainstClearingAmount As Decimal
        Const Procname As String = "CheckDiscriationEntryAllowed", blnThrowException As Boolean = False
        Try

            'gCurrentOperator refers to the Global Context object which May/May Not have any value,
            'so a new User object is instantiated for the operator
            lOperatorObj = New bUsers
            ' Loads the operator from OperatorID. Only operators with PreventDiscreationEntry set
            ' to 1 are limited; every other operator passes.
            lOperatorObj.GetRecord(OperatorID)

            ''' Value for PreventDiscreationEntry will be Either 0 or 1
            If lOperatorObj.PreventDiscreationEntry = 1 Then
                '*** Get the Passing Level of Account Holder
                lBranchGrade = New dBranchMaster().GetBranchGrade(mvarBranchCode)
                PassingL = New bPassingLevel
                ' The allowances come from the operator's passing level, the grade of the
                ' transaction branch and the transaction currency.
                PassingL.GetRecord(lOperatorObj.PassingLevel, lBranchGrade, mvarCurrencyCode)

                AgainstClearingAmount = PassingL.AgainstClearing

                ' Caps the against-clearing allowance at the account's pending clearing. This
                ' needs myAccount already loaded, which IsValidForBalanceShort ensures before
                ' calling here.
                If AgainstClearingAmount <> 0 Then
                    If AgainstClearingAmount > myAccount.AccountMaster.PendingClg Then
                        AgainstClearingAmount = myAccount.AccountMaster.PendingClg
                    End If
                End If
                ' Uses the inter-branch allowance when the account belongs to a different branch
                ' than the transaction.
                blnIsOverDraw = IIf(myAccount.BranchCode <> mvarBranchCode, PassingL.IBOverDrawn, PassingL.OverDrawn)

                ' Example: an allowance of 5000, a remainder of -6000 and 500 against clearing
                ' total -500, so the entry is refused with Trn0320.
                If (CDec(blnIsOverDraw) + iDiff + AgainstClearingAmount) < -0.001 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0320") & "|"
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Function : FillDraftRelatedProperties
    ''' Purpose  : This function is used to get Draft Voucher related Public properties fields to assign Data.    
    ''' </summary>
    Private Sub FillDraftRelatedProperties()
        Dim lPatRec As bChargesSubPattern
        Const Procname As String = "FillDraftRelatedProperties", blnThrowException As Boolean = False
        Try

            ' Clears both descriptions first, so a blank or unmatched pattern leaves an empty
            ' description instead of a previous voucher's value.
            lPatRec = New bChargesSubPattern
            mvarCommPatternDesc = ""
            mvarExchPatternDesc = ""

            ' Only natures below CashAvailable look up patterns, and one bChargesSubPattern
            ' instance serves both lookups.
            If mvarCrDr < TransactionNatureEnum.CashAvailable Then
                lPatRec = New bChargesSubPattern
                If Trim(Me.RemitDetails.CommPattern) <> "" Then
                    If lPatRec.GetRecord(Me.RemitDetails.CommPattern, Me.RemitDetails.CommSubPattern, Nothing) Then
                        mvarCommPatternDesc = lPatRec.Description
                    End If
                End If

                If Trim(Me.RemitDetails.ExchPattern) <> "" Then
                    If lPatRec.GetRecord(Me.RemitDetails.ExchPattern, Me.RemitDetails.ExchSubPattern, Nothing) Then
                        mvarExchPatternDesc = lPatRec.Description
                    End If
                End If
            End If

            lPatRec = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Function : FillBCPORelatedProperties
    ''' Purpose  : This function is used to get BCPO Voucher related Public properties fields to assign Data.    
    ''' </summary>
    Private Sub FillBCPORelatedProperties()
        Dim lPatRec As bChargesSubPattern
        Const Procname As String = "FillBCPORelatedProperties", blnThrowException As Boolean = False
        Try

            ' Works like the draft variant but resolves only the commission pattern, so the
            ' exchange description is always empty after this call.
            lPatRec = New bChargesSubPattern
            mvarCommPatternDesc = ""
            mvarExchPatternDesc = ""

            If mvarCrDr < TransactionNatureEnum.CashAvailable Then
                lPatRec = New bChargesSubPattern
                If Trim(Me.RemitDetails.CommPattern) <> "" Then
                    If lPatRec.GetRecord(Me.RemitDetails.CommPattern, Me.RemitDetails.CommSubPattern, Nothing) Then
                        mvarCommPatternDesc = lPatRec.Description
                    End If
                End If
            End If

            lPatRec = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        End Try
    End Sub

    Public Sub FillAutho1and2Name()
        Dim lUser As bUsers
        Const Procname As String = "FillAutho1and2Name", blnThrowException As Boolean = False
        Try

            lUser = New bUsers
            lUser = New bUsers
            ' Resets both names, then for natures below CashAvailable fills each with the
            ' AlphaCode of the signatory found. A signatory that is not found leaves its name
            ' empty.
            mvarAutho1Name = ""
            mvarAutho2Name = ""
            If mvarCrDr < TransactionNatureEnum.CashAvailable Then

                If lUser.GetRecord(RemitDetails.AuthoriseSign1) Then
                    mvarAutho1Name = lUser.AlphaCode
                End If

                ' The same bUsers object is reused, so the second GetRecord replaces the first
                ' signatory's data.
                If lUser.GetRecord(RemitDetails.AuthoriseSign2) Then
                    mvarAutho2Name = lUser.AlphaCode
                End If
            End If
            lUser = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        End Try
    End Sub

    Public Function GetTotalDDIssueOrPaymentAmt(ByVal pDDIssuePayTp As Short, ByVal lgBranchId As Integer) As Decimal
        'gives total DD Issue Amount and Total DD Payment of Same Branch DD So amount is already Rs. In Base Currency
        Dim lParaObjects As New dDailytransactions
        Const Procname As String = "GetTotalDDIssueOrPaymentAmt", blnThrowException As Boolean = False
        Try
            lParaObjects = New dDailytransactions
            ' Returns the data layer's result for the same issue/payment type and branch id,
            ' unchanged.
            GetTotalDDIssueOrPaymentAmt = lParaObjects.GetTotalDDIssueOrPaymentAmt(pDDIssuePayTp, lgBranchId)
            lParaObjects = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        End Try
    End Function
    Public Function IsValidAutho1_2() As Boolean
        Dim lUser As New bUsers
        Const Procname As String = "IsValidAutho1_2", blnThrowException As Boolean = False
        Try
            lUser = New bUsers
            ' The result starts as True and only ever turns False, so each failing signatory adds
            ' its own message instead of the check stopping at the first.
            IsValidAutho1_2 = True
            ' Only transfer and HO transfer vouchers with a nature up to Receipt are checked; all
            ' others return True.
            If mvarVoucherType = VoucherTypesEnum.TransferVoucher Or mvarVoucherType = VoucherTypesEnum.HOTrfVoucher Then
                If mvarCrDr <= TransactionNatureEnum.Receipt Then
                    ' An id of zero or less means no signatory and is skipped. A given id must
                    ' exist and belong to the transaction branch.
                    If Me.RemitDetails.AuthoriseSign1 > 0 Then
                        If lUser.GetRecord(RemitDetails.AuthoriseSign1) Then
                            ' The name is filled even when the branch does not match, so the name
                            ' field may be set while the method returns False.
                            mvarAutho1Name = lUser.AlphaCode
                            If lUser.BranchCode <> mvarBranchCode Then
                                IsValidAutho1_2 = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0325") & "|"
                            End If
                        Else
                            IsValidAutho1_2 = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0326") & "|"
                        End If
                    End If

                    If Me.RemitDetails.AuthoriseSign2 > 0 Then
                        If lUser.GetRecord(RemitDetails.AuthoriseSign2) Then
                            mvarAutho2Name = lUser.AlphaCode
                            If lUser.BranchCode <> mvarBranchCode Then
                                IsValidAutho1_2 = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0327") & "|"
                            End If
                        Else
                            IsValidAutho1_2 = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0328") & "|"
                        End If
                    End If
                End If

            End If

            lUser = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, Procname, g_modName)
        End Try
    End Function
End Class
