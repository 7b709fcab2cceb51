' Validation and voucher-generation helpers for a daily transaction: a balance-shortfall check for
' charge debits, debit and customer checks, a same-day cash deposit total, follow-on agent
' commission and loan instalment vouchers for a recurring deposit credit, a branch cash-limit
' warning and small delegations to the data layer. They all read and write the instance's
' transaction fields (account number, amount, currency, transaction date, CrDr, TrnProcessType),
' and the shortfall check loads the shared myAccount object only when it is not already set.
' Problems are reported by appending pipe-terminated messages to ErrorStr or WarningMessages
' instead of throwing. Any exception is wrapped by LANVOVEXError with the method name and
' rethrown.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bDailyTransactions
    Inherits BusinessCommon

    'Functions related methods
    '***Variables

    Public Function IsValidForBalanceShortForCharges() As Boolean

        ' Starts as mvarAmount and is replaced by the converted amount only when the currencies
        ' differ and the process type is 0 or 1.
        Dim CashAmount As Decimal 'Transaction amount in account currency
        Dim RecordCount As Boolean
        Dim AcTypeCode As Short
        Dim accountTypeRec As bAccountTypeBr = New bAccountTypeBr

        Dim sChargeCurrency As Decimal

        Dim sacTypeCurrency As String
        Dim sBranchBaseCurrency As String

        Dim mCurrentBalance As Decimal

        ' Withdrawal passing rule from the branch account-type record, checked alongside the
        ' account's own passing indicator further down.
        Dim dWithdwalpassingIndicator As Solroza.Banking.CBS.Enums.EnumClass.PassingIndicatorEnum 'Variable for storing the withdrawal passing indicator

        '....................................for against clearing check
        Dim sPassingIndicator As Solroza.Banking.CBS.Enums.EnumClass.PassingIndicatorEnum
        Dim sClearingLimit As Decimal ' for passing in cash of amount >0
        Dim sStockDrwPower As Decimal
        ' Filled only on the shortfall path, so it stays zero and the closing pending-clearing
        ' warnings are skipped unless that path reaches the end of the With block.
        Dim sPendingClearing As Decimal 'for passing in loan a/c
        Dim oCPCSBills As bCPCSBills

        Try
            IsValidForBalanceShortForCharges = False

            ' Reuses an account already loaded by the caller. Otherwise it loads the record once,
            ' and later calls in this class see that same object.
            If myAccount Is Nothing Then
                myAccount = New bAccounts
                myAccount.GetRecord(AcNo, DepositNumber, 0, 0.0F, True, True)
            End If

            ' Accounts whose sub-type is ACTOD or ACTL are accepted here, before any currency or
            ' balance check.
            If myAccount.AccountType.SubTypeIND = SubAcTypeIND.ACTOD OrElse myAccount.AccountType.SubTypeIND = SubAcTypeIND.ACTL Then
                IsValidForBalanceShortForCharges = True
                Exit Function
            End If

            sacTypeCurrency = myAccount.CurrencyCode

            '~~~check if the account currency code is available or not
            If sacTypeCurrency = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0059") & "|"
                IsValidForBalanceShortForCharges = False
                Exit Function
            End If

            sBranchBaseCurrency = gBranchBaseCurrency(mvarBranchCode)

            ' For voucher passing, the transaction currency is forced to the account currency, so
            ' the conversion below never runs. Otherwise an existing code is kept, then the
            ' terminal currency is tried, then the account currency.
            If mvarVoucherTakenFrom = ModuleTypesEnum.vchPassing Then
                mvarCurrencyCode = sacTypeCurrency
            Else
                If mvarCurrencyCode = "" Then
                    mvarCurrencyCode = gTerminalCurrency(mvarEntryNode)
                End If

                If mvarCurrencyCode = "" Then
                    mvarCurrencyCode = sacTypeCurrency
                End If
            End If

            ' Only entries with mvarCrDr of 4 or more on accounts whose BaseType is between 2 and
            ' 5 go on to the balance test. Every other entry passes here.
            If mvarCrDr < 4 Or myAccount.BaseType < 2 Or myAccount.BaseType > 5 Then
                IsValidForBalanceShortForCharges = True
                Exit Function
            End If
            CashAmount = mvarAmount


            If sacTypeCurrency <> mvarCurrencyCode Then
                If TrnProcessType = 1 Or TrnProcessType = 0 Then

                    ' sChargeCurrency is never assigned before this call, so it is passed as zero.
                    ' The buying and selling rates that appear in the warning are the instance
                    ' fields handed to the conversion.
                    CashAmount = GetTransAmtConverToAcCurrency(mvarAmount, sBranchBaseCurrency, mvarCurrencyCode, sacTypeCurrency, sChargeCurrency, mvarCrDr, mvarCurrencyBuyingRate, mvarCurrencySellingRate)

                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0066"), VB6.Format(CashAmount, "0.00"), VB6.Format(mvarCurrencyBuyingRate, "0.00"), VB6.Format(mvarCurrencySellingRate, "0.0000")) & "|"

                End If
            End If

            AcTypeCode = Me(mvarAcNo)


            With myAccount.AccountMaster

                ' The account's own passing indicator decides how a shortfall is treated in the
                ' branches below.
                sPassingIndicator = myAccount.StatisticsCodes.PassingIndicator

                accountTypeRec = New bAccountTypeBr

                RecordCount = accountTypeRec.GetRecord(AcTypeCode, gBranchCode(mvarAcNo), myAccount.CurrencyCode, True)
                dWithdwalpassingIndicator = accountTypeRec.WithdrawalPassing

                accountTypeRec = Nothing


                ' Balance available after the debit is clear balance minus frozen amount minus
                ' debit, plus flexi balance. Example: 5000 - 1000 - 4500 + 0 = -500.
                mCurrentBalance = ((.ClearBalance - .FreezingAmount) - CashAmount)
                ' +Flex
                mCurrentBalance = mCurrentBalance + .FlexiBalance
                ' check if the withdrawal power is excceding the balance, if not give the warning message
                If mCurrentBalance >= .WithBalLimit Then
                    IsValidForBalanceShortForCharges = True
                    Exit Function
                Else
                    ' check if the with balance amount is less than the curentbalance + difference
                    If sPassingIndicator = PassingIndicatorEnum.WARNING AndAlso System.Convert.ToDouble(mCurrentBalance) >= (-0.001) Then
                        WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0306"), VB6.Format(.WithBalLimit, "#####0.00")) & "|"

                        Return False
                    ElseIf System.Convert.ToDouble(mCurrentBalance) >= (-0.001) And .DrawingPower = 0 Then
                        WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0306"), VB6.Format(.WithBalLimit, "#####0.00")) & "|"

                    End If


                    If System.Convert.ToDouble(mCurrentBalance) >= (-0.001) Then
                        IsValidForBalanceShortForCharges = True
                        Exit Function
                    End If
                End If


                ' Cash entries when getBankNature returns 11 take the account's total limit from
                ' dLimitAccount as drawing power. All other entries use the account's DrawingPower
                ' field.
                If CrDr = TransactionNatureEnum.Cash AndAlso getBankNature() = 11 Then
                    sStockDrwPower = New dLimitAccount().getAcTotalLimit(mvarAcNo, mvarTrnDate, False)

                Else
                    sStockDrwPower = .DrawingPower
                End If

                'Validate limit expiry
                If Not IsDateNull(.LimitRenewalDate) Then
                    If .LimitRenewalDate <= mvarTrnDate Then
                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0307") & "|"
                    End If
                End If

                'End Check for Expired Limits
                If Not IsDateNull(.DocumentRenewalDate) Then
                    If .DocumentRenewalDate <= mvarTrnDate Then
                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0308") & "|"
                    End If
                End If

                If Not IsDateNull(.StockDueDate) Then
                    If .StockDueDate <= mvarTrnDate Then
                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0309") & "|"
                    End If
                End If
                'Check for Insurance Due
                If Not IsDateNull(.InsuranceDueDate) Then
                    If Not IsDateNull(mvarTrnDate) Then
                        If .InsuranceDueDate <= mvarTrnDate Then
                            WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0310") & "|"
                        End If
                    End If
                End If

                ' Drawing power is added only now, after the minimum-balance test. Example: -500 +
                ' 300 drawing power = -200, which is still short.
                mCurrentBalance = mCurrentBalance + sStockDrwPower

                If System.Convert.ToDouble(mCurrentBalance) >= (-0.001) Then
                    IsValidForBalanceShortForCharges = True
                    Exit Function
                Else
                    'In case of cash / clearing passing if the a/c is against clearing then allow passing upto clearing limit

                    If (TrnProcessType = 1 Or TrnProcessType = 5) And .PendingClg > 0 And .AgainstClgLimit > 0 Then
                        'Check for againstclearing limit validity date

                        If Not IsDateNull(.AgainstClgLmtRenewDate) Then
                            If CDate(.AgainstClgLmtRenewDate) >= CDate(mvarTrnDate) Then
                                sClearingLimit = CDec(IIf(.AgainstClgLimit > .PendingClg, .PendingClg, .AgainstClgLimit))
                                If (mCurrentBalance + sClearingLimit) > -0.001 Then
                                    WarningMessages = WarningMessages & "Passing With Against Clearing Limit: " & Trim(VB6.Format(.AgainstClgLimit, "#########0.00")) & " Pending Clg: " & Trim(VB6.Format(.PendingClg, "#########0.00")) & "|"
                                    IsValidForBalanceShortForCharges = True
                                    Exit Function
                                End If
                            End If
                        End If
                    End If
                    'Now check the freezing of account
                    If mCurrentBalance + .FreezingAmount >= 0 Then
                        WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0311"), (Trim(VB6.Format(.FreezingAmount, "#########0.00")))) & "|"
                        'warning msg display
                    End If

                    mCurrentBalance = (((.ClearBalance - CashAmount) - .FreezingAmount) + sStockDrwPower)
                    ' +Flex
                    mCurrentBalance = mCurrentBalance + .FlexiBalance

                    ' The shortfall flag and BalanceShortAmt are set here and are not cleared by
                    ' the later checks. Those checks only decide the Boolean result.
                    mvarIsBalanceShort = True
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0312"), Trim(VB6.Format(System.Math.Abs(mCurrentBalance), "##########0.00"))) & "|"
                    BalanceShortAmt = System.Math.Abs(mCurrentBalance)
                    'Display the freezing amount as a warning message
                    If .FreezingAmount <> 0 Then
                        WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0314"), Trim(VB6.Format(.FreezingAmount, "##########0.00"))) & "|"
                    End If

                    'Call manager - check if manager has passed this tranasction, if yes, return true, else return false
                    If getFundsForVchPassing(AcNo, BranchCode, BalanceShortAmt, TrnDate, "") Then

                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0314") & "|"
                        IsValidForBalanceShortForCharges = True
                        Exit Function

                    End If

                    'If passing indicator is pass with supervisor when balance short return false
                    If sPassingIndicator = PassingIndicatorEnum.PASSSUPERVISOR Then
                        IsValidForBalanceShortForCharges = False
                        Exit Function


                    End If


                    If CrDr = TransactionNatureEnum.Clearing And (TrnProcessType = 1 Or TrnProcessType = 4) Then
                        IsValidForBalanceShortForCharges = True
                        Exit Function
                    End If

                    If sPassingIndicator = PassingIndicatorEnum.CHECK_CLEARBALANCE_DRAWINGPOWER AndAlso dWithdwalpassingIndicator = PassingIndicatorEnum.CHECK_CLEARBALANCE_DRAWINGPOWER Then
                        IsValidForBalanceShortForCharges = False
                        Exit Function
                    End If

                    sPendingClearing = .PendingClg

                    ' If either indicator allows pending clearing and pending clearing covers the
                    ' shortfall, the debit passes. Example: -200 with 300 pending passes.
                    If (dWithdwalpassingIndicator = PassingIndicatorEnum.CHECK_CLEARBALANCE_PENDINGCLG Or sPassingIndicator = PassingIndicatorEnum.CHECK_CLEARBALANCE_PENDINGCLG) And mCurrentBalance + .PendingClg >= 0 Then

                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0315") & "|"
                        'display message
                        IsValidForBalanceShortForCharges = True
                        Exit Function

                    End If


                    ' Unless one of the indicators is the continuous pending-clearing rule, the
                    ' debit fails. Only that rule reaches the code after the With block.
                    If dWithdwalpassingIndicator <> PassingIndicatorEnum.CHECK_CONTINUOSLY_PENDING_CLEARING And sPassingIndicator <> PassingIndicatorEnum.CHECK_CONTINUOSLY_PENDING_CLEARING Then
                        IsValidForBalanceShortForCharges = False
                        Exit Function

                    End If

                End If
            End With
            'Now we have covered all condition so returning true

            If sPendingClearing > 0 Then
                If sPendingClearing + mCurrentBalance >= 0 Then
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0318"), Trim(VB6.Format(Math.Abs(mCurrentBalance), "##########0.00"))) & "|"
                Else
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0318"), Trim(VB6.Format(sPendingClearing, "##########0.00"))) & "|"
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0319"), Trim(VB6.Format(Math.Abs(sPendingClearing + mCurrentBalance), "##########0.00"))) & "|"
                End If
            End If

            IsValidForBalanceShortForCharges = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForBalanceShortForCharges", g_modName)
        Finally
            accountTypeRec = Nothing
            oCPCSBills = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Only cash and clearing debits get specific checks. Limit payments and every other nature
    ''' pass.
    ''' </summary>
    Private Function IsValidDebitsForChg() As Boolean
        Try
            Select Case CrDr
                Case TransactionNatureEnum.Cash
                    Return IsValidDebitsCash()
                Case TransactionNatureEnum.Clearing
                    Return IsValidDebitsClearing()
                Case TransactionNatureEnum.LimitPayment
                    'Account products are not deleted for inspecting,
                    'charges are raised for  improper maintenance of account product
                    Return True
                Case Else
                    Return True
            End Select

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDebitsForChg", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The account's customer must have a record. A customer marked dead stays valid only while
    ''' the account has a valid joint holder (blnJointNameExists).
    ''' </summary>
    ' Called by IsValidAccount.
    Private Function IsValidCustomer(ByVal lgCustNo As Integer, ByVal blnJointNameExists As Boolean) As Boolean
        Dim objCustomer As New bCustomer
        Try
            ' A customer with no record fails at once, before the death flag is read.
            If Not objCustomer.GetRecord(lgCustNo) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0607") & "|"
                Return False
            End If
            If objCustomer.Death = 1 And Not blnJointNameExists Then
                ErrorStr = ErrorStr & "Customer is marked as dead|"
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidCustomer", g_modName)
        Finally
            objCustomer = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Existence is judged by the data layer returning at least one row for the customer number.
    ''' Zero rows adds the error and returns False.
    ''' </summary>
    Private Function IsValidCustomerForharges(lgCustNo As Integer) As Boolean
        Dim customer As dCustomer = New dCustomer
        Try
            customer = New dCustomer
            If customer.GetRecord(lgCustNo, "").Rows.Count = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0339") & "|"
                'Warning Msg
                Return False
            End If

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidCustomer", g_modName)
        Finally
            customer = Nothing
        End Try
    End Function

    'Improved verification of transaction count & amounts
    Private Function GetTodaysCashDeposit(mBranchCode As Integer, dblAcNo As Double) As Decimal
        Dim dtDailyTrans As DataTable
        Dim objDailyTrans As dDailytransactions = New dDailytransactions
        Dim drDr As DataRow
        Dim decAmt As Decimal
        Try
            objDailyTrans = New dDailytransactions

            dtDailyTrans = objDailyTrans.GetListToMarkSuspiciousTrans(mBranchCode, 1, 1, 0, 9999999999999.99D, mvarTrnDate, mvarTrnDate, "", 0, dblAcNo)

            For Each drDr In dtDailyTrans.Rows
                ' Each row's amount is added as Decimal, so a null amount in a row raises and is
                ' rethrown by the Catch.
                decAmt = decAmt + drDr("amount")
            Next

            Return decAmt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTodaysCashDeposit", g_modName)
        Finally
            If dtDailyTrans IsNot Nothing Then
                dtDailyTrans.Rows.Clear()
                dtDailyTrans.Clear()
                dtDailyTrans = Nothing
            End If
            objDailyTrans = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Posts up to two system-generated vouchers that split this transaction: agent commission and
    ''' a loan instalment. Any amount left over is written back to the other-details record. It
    ''' returns True only when the loan voucher is validated and inserted.
    ''' </summary>
    Private Function GenerateOtherVouchers(pBranchCode As Integer, pTrnAuto As Integer, pTrnDate As Date, mAcno As Double, mPDepositno As Short, mCRDR As Short, ByRef mErrorstr As String) As Boolean
        Dim oRdOtherDet As bRDOtherDet
        Dim lgAgentAcno As Double
        Dim lgLoanAcno As Double
        Dim curCommission As Decimal
        Dim curLoanAmt As Decimal
        Dim oAgent As bRDAgent
        Dim oDailyVch As bDailyTransactions
        Dim oDRD As Solroza.Banking.CBS.CBSData.dRDOtherDet
        Try


            oRdOtherDet = New bRDOtherDet
            ' If no other-details record exists, both account numbers and both amounts stay zero,
            ' and the account lookups below then decide the outcome.
            If oRdOtherDet.GetRecord(pBranchCode, pTrnAuto, pTrnDate) Then
                lgAgentAcno = oRdOtherDet.AgentCommAcno
                lgLoanAcno = oRdOtherDet.LoanAcNo
                curCommission = oRdOtherDet.Commission
                curLoanAmt = oRdOtherDet.LoanInstAmt
            End If

            ' One voucher object is used for both vouchers. A property set for the agent voucher
            ' and not reassigned for the loan voucher, such as ScrollID on the debit path, carries
            ' over.
            oDailyVch = New bDailyTransactions
            ' The agent commission voucher is raised only for a non-zero branch code. Its failures
            ' are recorded in mErrorstr but do not stop the loan voucher, which can overwrite that
            ' message.
            If Not pBranchCode = 0 Then
                'generate debit customer
                oAgent = New bRDAgent
                With oDailyVch
                    'Get Agent Account Details
                    If .Accounts.GetRecord(lgAgentAcno, Nothing, 0, 0.0F, True, True) Then
                        .AcNo = lgAgentAcno
                        .DepositNumber = 0 'Hardcoded because agent accounts can not have depositnumber
                        .Amount = curCommission
                        .BranchCode = gBranchCode(lgAgentAcno)
                        .Particulars = " Agent Commission from " & mAcno
                        .TrnDate = pTrnDate
                        ' A CRDR value of 2 makes both vouchers credits that carry this
                        ' transaction's scroll and batch numbers. Any other value makes them
                        ' debits.
                        If mCRDR = 2 Then
                            oDailyVch.CrDr = TransactionNatureEnum.Credit
                            oDailyVch.ScrollID = ScrollID
                            oDailyVch.TDBatchNumber = TDBatchNumber
                            .TrnType = Solroza.Banking.CBS.Enums.EnumClass.TransactionTypeEnum.Credit
                        Else
                            oDailyVch.CrDr = TransactionNatureEnum.Debit
                            .TrnType = Solroza.Banking.CBS.Enums.EnumClass.TransactionTypeEnum.Debit

                        End If

                        .VoucherTakenFrom = ModuleTypesEnum.RDIntOrAgentComm
                        .VoucherType = VoucherTypesEnum.RDAgentComm
                        .OperatorID = Me.OperatorID
                        .EntryNode = Me.EntryNode
                        .SystemGenerated = 1
                        .Supervisor = Me.Supervisor
                        .AuthorisationNode = Me.AuthorisationNode
                        .TrnProcessType = TransProcessEnum.AdhocTrn
                        ' A voucher is inserted only after IsValid passes. In either failure case,
                        ' the voucher's ErrorStr is copied to the caller's reference parameter.
                        If .IsValid Then
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            Else
                                mErrorstr = .ErrorStr
                            End If

                        Else
                            mErrorstr = .ErrorStr
                        End If
                    Else
                        mErrorstr = .Accounts.ErrorStr
                    End If
                End With
            End If

            'Get Loan Account Details
            With oDailyVch.Accounts
                ' A missing loan account ends the method with the default False and the account's
                ' error text.
                If .GetRecord(lgLoanAcno, Nothing, 0, 0.0F, True, True) Then
                Else
                    mErrorstr = .ErrorStr : Exit Function
                End If
            End With
            oDailyVch.AcNo = lgLoanAcno
            oDailyVch.DepositNumber = 0 'Hardcoded because only one installment is allowed to be paid agains the RD Accountin a day
            oDailyVch.Amount = curLoanAmt
            oDailyVch.BranchCode = gBranchCode(lgLoanAcno)
            oDailyVch.Particulars = "Installment Received From A/c " & mAcno
            oDailyVch.TrnDate = pTrnDate
            If mCRDR = 2 Then
                oDailyVch.CrDr = TransactionNatureEnum.Credit
                oDailyVch.ScrollID = ScrollID
                oDailyVch.TDBatchNumber = TDBatchNumber
                oDailyVch.TrnType = Solroza.Banking.CBS.Enums.EnumClass.TransactionTypeEnum.Credit
            Else
                oDailyVch.CrDr = TransactionNatureEnum.Debit
                oDailyVch.TrnType = Solroza.Banking.CBS.Enums.EnumClass.TransactionTypeEnum.Debit

            End If
            oDailyVch.VoucherTakenFrom = ModuleTypesEnum.RDIntOrAgentComm
            oDailyVch.VoucherType = VoucherTypesEnum.RDInstallmentPayment
            oDailyVch.OperatorID = Me.OperatorID
            oDailyVch.EntryNode = Me.EntryNode
            oDailyVch.SystemGenerated = 1
            oDailyVch.Supervisor = Me.Supervisor
            oDailyVch.AuthorisationNode = Me.AuthorisationNode
            oDailyVch.TrnProcessType = TransProcessEnum.AdhocTrn
            If oDailyVch.IsValid Then
                If oDailyVch.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                Else
                    mErrorstr = oDailyVch.ErrorStr : Exit Function
                End If

            Else
                mErrorstr = oDailyVch.ErrorStr : Exit Function
            End If

            'Check for amount still due
            If Me.Amount - curCommission - curLoanAmt > 0 Then

                oDRD = New dRDOtherDet
                oDRD.updateAmountForTrn(pBranchCode, pTrnAuto, pTrnDate, (Me.Amount - curCommission - curLoanAmt))
            End If
            GenerateOtherVouchers = True


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateOtherVouchers", g_modName)
        Finally
            oAgent = Nothing
            oDailyVch = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Compares the branch's available cash plus this transaction's amount with the branch's
    ''' maximum cash limit for the currency, and adds a warning when the limit is exceeded. The
    ''' transaction itself is not blocked.
    ''' </summary>
    Private Function IsBranchCashExceedsLimit() As Boolean
        Dim lgava As Double
        Dim dtLimitChk As DataTable
        Dim objBrLimit As dDailytransactions = New dDailytransactions
        Try


            ' Falls back to the branch base currency only when the currency is Nothing. An empty
            ' string is passed through unchanged.
            If IsNothing(mvarCurrencyCode) Then mvarCurrencyCode = gBranchBaseCurrency(mvarBranchCode)

            dtLimitChk = objBrLimit.GetBranchCashLimits(mvarBranchCode, mvarCurrencyCode)

            'If dtLimitCheck is Empty then there is no limit defined for the branch, so exit the function.
            If dtLimitChk.Rows.Count > 0 Then
                'Balance Should be fetched after Trn Date Effect as well
                lgava = objBrLimit.GetAvailableCash(mvarTrnDate, mvarBranchCode, mvarCurrencyCode)
                ' Val turns a non-numeric MaxCashLimit into zero. Example: 90000 available + 15000
                ' amount = 105000 > 100000 limit, so the warning shows both figures.
                If (lgava + CDec(mvarAmount)) > Val(dtLimitChk.Rows(0).Item("MaxCashLimit").ToString()) Then
                    'Raise a warning to the user. Transaction will be effected after his Concurrence.
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0663"), (lgava + CDec(mvarAmount)).ToString("0.00"), Val(dtLimitChk.Rows(0).Item("MaxCashLimit").ToString()).ToString("0.00")) & "|"
                End If
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsBranchCashExceedsLimit", g_modName)
        Finally
            objBrLimit = Nothing
            If dtLimitChk IsNot Nothing Then
                dtLimitChk.Rows.Clear()
                dtLimitChk.Clear()
                dtLimitChk.Dispose()
                dtLimitChk = Nothing
            End If
        End Try
    End Function

    Public Function GenerateIntRecForEMI(ByVal workingdate As Date) As Boolean
        Try
            ' Passes this transaction object, the working date and the operator to
            ' GenerateInterestRecPayVoucher. True means only that no exception was raised.
            GenerateInterestRecPayVoucher(Me, workingdate, OperatorID)

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateIntRecForEMI", g_modName)
        End Try
    End Function

    Public Function updateForwardintChqDetailsByDepAcno(ByVal pTrnDate As Date, ByVal pAcno As Double, ByVal pChequeNo As Integer, ByVal pOpr As Integer, ByVal pDepno As Integer) As Short
        Dim objDailyTran As dDailytransactions
        Try
            objDailyTran = New dDailytransactions
            ' Returns the data layer's Short result unchanged.
            Return objDailyTran.updateForwardintChqDetailsByDepAcno(pTrnDate, pAcno, pChequeNo, pOpr, pDepno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "updateForwardintChqDetailsByDepAcno", g_modName)
        End Try
    End Function

    Public Function GetPrematurePLacForDailyDeposit(ByVal pActype As Short) As Double
        'This is checked for others only.
        'To deal with daily deposits.
        Dim bActypeInfo As bDailyDepositControl

        Try
            bActypeInfo = New bDailyDepositControl
            ' Loads the scheme-level daily deposit control record for the account type and returns
            ' its PremPtyRecPLAc value.
            bActypeInfo.GetRecordByAccountType(pActype, GetRecordConditionEnum.GetSchemeRecord)
            Return bActypeInfo.PremPtyRecPLAc

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPrematurePLacForDailyDeposit", g_modName)
        Finally
            bActypeInfo = Nothing
        End Try
    End Function

End Class
