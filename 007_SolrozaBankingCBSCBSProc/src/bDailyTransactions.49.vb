' Checks a daily transaction against its account's balance and limits.
' IsValidForBalanceShortCharges loads the account if needed and converts the amount to the account
' currency. It then tests the amount against clear and flexi balance, withdrawal limit, drawing
' power, the against-clearing limit and outside funds. It appends reasons to ErrorStr and
' WarningMessages and records any shortfall in mvarIsBalanceShort and BalanceShortAmt. The private
' helpers apply per-transaction amount caps and inter-branch limits from the account-type record,
' or pass queries to dDailytransactions. Every method wraps failures with LANVOVEXError under
' g_modName.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' The message is passed ByRef, so a handler can replace the text the caller sees afterwards.
    ''' </summary>
    Public Delegate Sub DeleteTransactionEventHandler(ByRef strMsg As String)
    Public Delegate Sub NotifyEventMsgEventHandler(ByRef strEventMsg As String)

#Region "Member variables"
#End Region

#Region "Properties"

    ''' <summary>
    ''' Returns True when the transaction may pass, sometimes with warnings in WarningMessages, and
    ''' False with a reason in ErrorStr or WarningMessages otherwise. It reads mvarAmount, mvarCrDr,
    ''' TrnProcessType and the account's balances, and it may set mvarCurrencyCode,
    ''' mvarIsBalanceShort and BalanceShortAmt as side effects.
    ''' </summary>
    Public Function IsValidForBalanceShortCharges() As Boolean
        Dim BalanceLmt As Decimal, tmpAmt As Decimal, LoanRecAmt As Decimal
        Dim MyAcType As New bAccountTypeBr
        Dim bAccntType As Boolean
        Dim intAcCode As Short
        Dim DrPowr As Decimal, AcStd As PassingIndicatorEnum, PassingBetweenTrn As PassingIndicatorEnum
        Dim DDRefNo As Decimal, strCurrencyCode As String, strBaseCurrencyCode As String
        Dim cPCPSBills As bCPCSBills
        Dim dEquivalentRate As Decimal
        Dim strMsg As String

        Try

            IsValidForBalanceShortCharges = False

            ' The account is loaded only when no caller has set myAccount, so an account object
            ' that is already loaded is reused as it is.
            If myAccount Is Nothing Then
                myAccount = New bAccounts
                myAccount.GetRecord(AcNo, DepositNumber, 0, 0, True, True)
            End If

            ' Both temporary-overdraft sub-types pass at once, before any currency or balance
            ' check.
            If myAccount.AccountType.SubTypeIND = SubAcTypeIND.TempOverdraftAdv OrElse myAccount.AccountType.SubTypeIND = SubAcTypeIND.TempODLoanAcNo Then
                IsValidForBalanceShortCharges = True
                Exit Function
            End If

            strCurrencyCode = myAccount.CurrencyCode

            Select Case strCurrencyCode
                Case ""
                    ErrorStr += GetBusinessMessage(BusinessResource.TransResource, "Trn0059") & "|"
                    IsValidForBalanceShortCharges = False
                    Exit Function
            End Select

            strBaseCurrencyCode = gBranchBaseCurrency(mvarBranchCode)

            ' The transaction currency is forced to the account currency for the SixPractice
            ' module. Otherwise an empty currency falls back first to the terminal currency and
            ' then to the account currency.
            If mvarVoucherTakenFrom = ModuleTypesEnum.SixPracticeModule Then
                mvarCurrencyCode = strCurrencyCode
            Else
                '---added 090103
                If mvarCurrencyCode = "" Then
                    mvarCurrencyCode = gTerminalCurrency(mvarEntryNode)
                End If
                '---end 090103
                Select Case mvarCurrencyCode
                    Case ""
                        mvarCurrencyCode = strCurrencyCode

                End Select
            End If

            ' For DR and DRCoop banks, or when BankShortName is MIDETIA, ADPC loan accounts go on
            ' to the checks even for credits. That is the only way the credit-balance rule for
            ' ADPC below can be reached.
            If (_BankNature = BankNatureEnum.DR Or _BankNature = BankNatureEnum.DRCoop OrElse (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "MIDETIA") And myAccount.BaseType = BaseTypeEnum.byLoanNatureADPC Then

            ElseIf mvarCrDr < TransactionNatureEnum.CashDebit Or myAccount.BaseType < BaseTypeEnum.byLoanNatureTL0 Or myAccount.BaseType > BaseTypeEnum.byLoanNatureADPC Then
                IsValidForBalanceShortCharges = True
                Exit Function
            End If

            ' For voucher type 1067 the amount checked is the purchase amount of the CPCS bill,
            ' not mvarAmount. If no bill is found the check fails.
            If mvarVoucherType = 1067 Then
                cPCPSBills = New bCPCSBills
                If cPCPSBills.GetRecord(CPCSTrn.CPCSAuto) Then
                    tmpAmt = cPCPSBills.PurchaseAmount
                Else
                    ErrorStr += " CPCS bills not found|"
                    IsValidForBalanceShortCharges = False
                    Exit Function
                End If
            Else
                tmpAmt = mvarAmount
            End If

            ' Conversion happens only for Normal and JournalForeign processing when the
            ' transaction and account currencies differ. The converted amount and the buying and
            ' selling rates are echoed as a warning.
            If strCurrencyCode <> mvarCurrencyCode AndAlso (TrnProcessType = TransProcessEnum.Normal Or TrnProcessType = TransProcessEnum.JournalForeign) Then
                tmpAmt = GetTransAmtConverToAcCurrency(tmpAmt, strBaseCurrencyCode, mvarCurrencyCode, strCurrencyCode, dEquivalentRate, mvarCrDr, mvarCurrencyBuyingRate, mvarCurrencySellingRate)
                WarningMessages += String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0066"), VB6.Format(tmpAmt, "0.00"), VB6.Format(mvarCurrencyBuyingRate, "0.00"), VB6.Format(mvarCurrencySellingRate, "0.0000")) & "|"

            End If

            intAcCode = Me(mvarAcNo)
            With myAccount.AccountMaster
                AcStd = myAccount.StatisticsCodes.PassingIndicator
                MyAcType = New bAccountTypeBr

                ' PassingBetweenTrn comes from the branch-level account type and is weighed
                ' alongside the account's own passing indicator AcStd in the final decisions.
                bAccntType = MyAcType.GetRecord(intAcCode, gBranchCode(mvarAcNo), myAccount.CurrencyCode, True)
                PassingBetweenTrn = MyAcType.WithdrawalPassing
                MyAcType = Nothing

                ' For ADPC credits under the default passing indicator, the credit must not leave
                ' a credit balance. The loan principal is used when it is set, otherwise the
                ' amount. Example: ClearBalance -1000 with a credit of 1200 gives 200 > 0, so it
                ' is rejected.
                If myAccount.BaseType = BaseTypeEnum.byLoanNatureADPC And (CrDr = TransactionNatureEnum.CashCredit Or CrDr = TransactionNatureEnum.ClearingCredit Or CrDr = TransactionNatureEnum.TransferCredit) Then
                    If AcStd = StandardCodesEnum.DefaultPassingEnum Then  'Default Passing Indicator For OD Loan 
                        LoanRecAmt = Me.LoanRecPrinciple
                        If LoanRecAmt = 0 Then LoanRecAmt = tmpAmt
                        If .ClearBalance + LoanRecAmt > 0 Then
                            ErrorStr += " Credit Balance " & (.ClearBalance + LoanRecAmt).ToString("0.00") & " Not Allowed In Loan.|"
                            Return False
                        Else
                            Return True
                        End If
                    Else
                        Return True
                    End If
                End If

                ' Mandal banks also deduct the frozen amount, and for loan accounts the sign of
                ' ClearBalance is flipped. Example: a non-loan account with ClearBalance 500,
                ' Freezing 100 and amount 450 gives -50.
                If _BankNature = BankNatureEnum.Mandal Then

                    If myAccount.AccountType.IsBorrowerType = BorrowerTypeEnum.LoanAccount Then
                        BalanceLmt = -.ClearBalance - CDec(.FreezingAmount) - (tmpAmt)
                    Else
                        BalanceLmt = .ClearBalance - CDec(.FreezingAmount) - (tmpAmt)
                    End If


                Else
                    BalanceLmt = .ClearBalance - (tmpAmt)
                End If

                BalanceLmt = BalanceLmt + .FlexiBalance
                ' Meeting the withdrawal balance limit passes outright. With passing indicator 6,
                ' a balance that is non-negative but below the limit fails with a warning.
                ' Otherwise, with no drawing power, it only warns and then passes at the next
                ' test.
                If BalanceLmt >= .WithBalLimit Then
                    Return True
                ElseIf AcStd = 6 AndAlso Convert.ToDouble(BalanceLmt) >= -0.001 Then
                    WarningMessages += String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0306"), VB6.Format((.WithBalLimit), "#####0.00")) & "|"
                    Return False

                ElseIf Convert.ToDouble(BalanceLmt) >= -0.001 And .DrawingPower = 0 Then
                    WarningMessages += String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0306"), VB6.Format((.WithBalLimit), "#####0.00")) & "|"
                End If


                ' The -0.001 tolerance lets a result of zero, or a rounding residue just below it,
                ' count as sufficient.
                If Convert.ToDouble(BalanceLmt) >= -0.001 Then
                    Return True
                End If

                ' Cherat cash debits use the account's total limit as of the transaction date from
                ' dLimitAccount in place of the DrawingPower field.
                If CrDr = TransactionNatureEnum.CashDebit AndAlso _BankNature = BankNatureEnum.Cherat Then
                    Dim AdvanceLimitAC As New dLimitAccount
                    DrPowr = AdvanceLimitAC.getAcTotalLimit(mvarAcNo, mvarTrnDate, False)
                Else
                    DrPowr = .DrawingPower
                End If


                ' Renewal and due dates on or before the transaction date only add warnings and
                ' never block the transaction.
                If Not IsDateNull(.LimitRenewalDate) AndAlso .LimitRenewalDate <= mvarTrnDate Then
                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0307") & "|"
                End If

                If Not IsDateNull(.DocumentRenewalDate) AndAlso .DocumentRenewalDate <= mvarTrnDate Then
                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0308") & "|"
                End If

                If Not IsDateNull(.StockDueDate) AndAlso .StockDueDate <= mvarTrnDate Then
                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0309") & "|"
                End If

                If Not IsDateNull(.InsuranceDueDate) AndAlso Not IsDateNull(mvarTrnDate) AndAlso .InsuranceDueDate <= mvarTrnDate Then
                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0310") & "|"
                End If

                ' Continuing the Mandal example, -50 plus a drawing power of 100 gives 50, which
                ' passes.
                BalanceLmt = BalanceLmt + DrPowr

                If Convert.ToDouble(BalanceLmt) >= -0.001 Then
                    Return True
                End If

                ' The against-clearing limit counts only while its renewal date is on or after the
                ' transaction date. It adds the smaller of the limit and the pending clearing.
                ' Example: limit 300 and pending 200 add 200.
                If (TrnProcessType = TransProcessEnum.Normal OrElse TrnProcessType = TransProcessEnum.FromEOD) And .PendingClg > 0 And .AgainstClgLimit > 0 And _
                (Not IsDateNull(.AgainstClgLmtRenewDate) AndAlso .AgainstClgLmtRenewDate >= CDate(mvarTrnDate)) Then
                    DDRefNo = IIf(.AgainstClgLimit > .PendingClg, .PendingClg, .AgainstClgLimit)
                    If Convert.ToDouble(BalanceLmt + DDRefNo) > -0.001 Then
                        WarningMessages += "Passing With Against Clearing Limit: " & Trim$(VB6.Format(.AgainstClgLimit, "#########0.00")) & " Pending Clg: " & Trim$(VB6.Format(.PendingClg, "#########0.00")) & "|"
                        Return True
                    End If
                End If


                ' This warns that the shortfall is covered by the frozen amount, but it does not
                ' let the transaction pass.
                If BalanceLmt + .FreezingAmount >= 0 Then
                    WarningMessages += String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0311"), Trim$(VB6.Format(.FreezingAmount, "#########0.00"))) & "|"

                End If

                ' The shortfall is recomputed without the frozen amount or the against-clearing
                ' limit. Example: ClearBalance 200, amount 500, drawing power 100 and flexi 0 give
                ' -200, so BalanceShortAmt is 200.
                BalanceLmt = .ClearBalance - tmpAmt + DrPowr
                BalanceLmt = BalanceLmt + .FlexiBalance
                ' The flag is set before the remaining outcomes, so it stays True even when a
                ' later branch returns True.
                mvarIsBalanceShort = True

                WarningMessages += String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0312"), _
                                           Trim$(VB6.Format(Math.Abs(BalanceLmt), "##########0.00"))) & "|"

                BalanceShortAmt = Math.Abs(BalanceLmt)

                If .FreezingAmount <> 0 Then
                    WarningMessages += String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0314"), _
                                           Trim$(VB6.Format(.FreezingAmount, "##########0.00"))) & "|"

                End If


                strMsg = ""

                ' When outside funds can cover BalanceShortAmt the transaction passes, with the
                ' same message code used for the frozen-amount note.
                If getFundsForVchPassing(AcNo, BranchCode, BalanceShortAmt, TrnDate, strMsg) Then
                    WarningMessages += GetBusinessMessage(BusinessResource.TransResource, "Trn0314") & "|"
                    Return True
                End If

                ' The order matters here. Loan_Passing_With_Balance_Short rejects even a clearing
                ' debit, and a clearing debit passes in Normal or Batch processing before the
                ' no-debit-balance rule is checked.
                If AcStd = StandardCodesEnum.Loan_Passing_With_Balance_Short Then
                    Return False
                ElseIf CrDr = TransactionNatureEnum.ClearingDebit And (TrnProcessType = TransProcessEnum.Normal Or TrnProcessType = TransProcessEnum.FromBatch) Then
                    Return True
                ElseIf AcStd = StandardCodesEnum.NoDebitBalanceAllowedinAc AndAlso PassingBetweenTrn = StandardCodesEnum.NoDebitBalanceAllowedinAc Then
                    Return False
                End If

                ' From here on tmpAmt holds the pending clearing amount, not the transaction
                ' amount, and it is used again below.
                tmpAmt = .PendingClg


                If (PassingBetweenTrn = StandardCodesEnum.PassingWithPendingClgRestrictionEnum Or AcStd = StandardCodesEnum.PassingWithPendingClgRestrictionEnum) And BalanceLmt + .PendingClg >= 0 Then
                    WarningMessages += GetBusinessMessage(BusinessResource.TransResource, "Trn0315") & "|"
                    Return True
                ElseIf Not PassingBetweenTrn = StandardCodesEnum.PartPassPermitted And Not AcStd = StandardCodesEnum.PartPassPermitted Then
                    Return False
                End If

            End With

            ' Example: BalanceLmt -200 with pending clearing 150 leaves -50. The warnings report
            ' 150 passed against clearing and 50 still short, and the result is still True.
            If tmpAmt > 0 Then
                If tmpAmt + BalanceLmt >= 0 Then
                    WarningMessages += String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0318"), _
                                       Trim$(VB6.Format(Math.Abs(BalanceLmt), "##########0.00"))) & "|"

                Else
                    WarningMessages += String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0318"), _
                                       Trim$(VB6.Format(tmpAmt, "##########0.00"))) & "|"

                    WarningMessages += String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0319"), _
                                       Trim$(VB6.Format(Math.Abs(tmpAmt + BalanceLmt), "##########0.00"))) & "|"

                End If

            End If

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForBalanceShortCharges", g_modName)
        Finally
            MyAcType = Nothing
            cPCPSBills = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Delegates to the data layer. The result and msg come straight from
    ''' GetCustomerHavingLoanAdvAccounts.
    ''' </summary>
    Private Function GetCustomerHavingAnyDue(ByVal custId As Long, ByVal AcNo As Long, ByRef msg As String) As Boolean
        Dim objDlytrn As New dDailytransactions
        Try
            If objDlytrn.GetCustomerHavingLoanAdvAccounts(custId, AcNo, msg) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerHavingAnyDue", g_modName)
        Finally
            objDlytrn = Nothing
        End Try
    End Function

    Private Function GetMarginAmountForRefAcno(ByVal pRefAcNo As Double) As Decimal
        Dim objDlytrn As New dDailytransactions
        Try
            Return objDlytrn.GetMarginAmountForRefAcno(pRefAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMarginAmountForRefAcno", g_modName)
        Finally
            objDlytrn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Starts as True and also stays True when no account-type record exists for the type and
    ''' currency. The two nature tests cannot both apply, because one needs a value below 4 and the
    ''' other a value above 3. A limit of 0 rejects any positive amount.
    ''' </summary>
    Private Function isTrnValidForCASHLimit(ByVal intAcType As Short, ByVal intCrDr As Short, ByVal crAmount As Decimal, ByVal lgTrnBranch As Integer, ByVal pCurrencyCode As String) As Boolean
        Dim objAcType As New bAccountType
        Try
            isTrnValidForCASHLimit = True
            objAcType = New bAccountType
            If objAcType.GetRecord(intAcType, pCurrencyCode) Then
                If intCrDr <> TransactionNatureEnum.ClearingCredit And intCrDr < 4 Then
                    If crAmount > objAcType.CrCashTrnsLimit Then
                        isTrnValidForCASHLimit = False
                        ErrorStr = ErrorStr & "Trn amount cannot be greater than Cr Cash/Trns Limit |"
                    End If
                End If

                If intCrDr <> TransactionNatureEnum.ClearingDebit And intCrDr > 3 Then

                    If crAmount > objAcType.DrCashTrnsLimit Then

                        isTrnValidForCASHLimit = False
                        ErrorStr = ErrorStr & "Trn amount cannot be greater than Dr Cash/Trns Limit |"
                    End If
                End If

            End If
            objAcType = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isTrnValidForCASHLimit", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes when the account-type record is missing, CheckIBLimit is not 1, or the data layer
    ''' reports no inter-branch activity. Otherwise it compares that activity with the type's
    ''' limits. The working date is read from myAccount.BranchCode, so myAccount must already be
    ''' set.
    ''' </summary>
    Private Function CheckInterBranchTrnLimit(ByVal pAcno As Double, _
            ByVal pCRDr As Short, _
            ByVal pAcType As Short, _
            ByVal pCurrencyCode As String, _
            ByVal pTrnAmount As Decimal, _
            ByRef mMsg As String) As Boolean
        Dim mAcTypeObj As bAccountType
        Dim mIBPeriod As Date
        Dim afType As Short
        Dim amount As Decimal
        Dim mDailyTrnObj As dDailytransactions
        Try
            mAcTypeObj = New bAccountType
            If mAcTypeObj.GetRecord(pAcType, pCurrencyCode) Then
                mIBPeriod = CDate(FetchWorkingDate(myAccount.BranchCode))
                If mAcTypeObj.CheckIBLimit = 1 Then
                    mDailyTrnObj = New dDailytransactions
                    ' The data call fills amount with the total so far within IBPeriod and afType
                    ' with the value compared to the record limits.
                    If mDailyTrnObj.IsValidForInterBrTransaction(pAcno, pCRDr, mAcTypeObj.IBPeriod, mIBPeriod, amount, afType) Then
                        Select Case pCRDr
                            Case TransactionNatureEnum.CashCredit, TransactionNatureEnum.CashDebit
                                ' The limit is reached when either the record limit or the amount
                                ' limit is met, but only if at least one of the two is non-zero.
                                ' Example: limit 100000, prior 80000 and new 20000 give 100000 >=
                                ' 100000, which is over.
                                If (afType >= mAcTypeObj.IBCashRec Or (amount + pTrnAmount >= mAcTypeObj.IBCashLimit)) And ((mAcTypeObj.IBCashRec <> 0) Or (mAcTypeObj.IBCashLimit <> 0)) Then
                                    mMsg = "Inter Branch Cash Transaction Limit For the A/c is Over."
                                    Return False
                                Else
                                    Return True
                                End If
                            Case TransactionNatureEnum.ClearingCredit, TransactionNatureEnum.ClearingDebit
                                If (afType >= mAcTypeObj.IBClgRec Or (amount + pTrnAmount >= mAcTypeObj.IBClgLimit)) And ((mAcTypeObj.IBClgRec <> 0) Or (mAcTypeObj.IBClgLimit <> 0)) Then
                                    mMsg = "Inter Branch Clearing Transaction Limit For the A/c is Over."
                                    Return False
                                Else
                                    Return True
                                End If
                            ' A nature outside these three pairs leaves the Select without a
                            ' Return, so the function returns Boolean's default, False.
                            Case TransactionNatureEnum.TransferCredit, TransactionNatureEnum.TransferDebit
                                If (afType >= mAcTypeObj.IBTrfRec Or (amount + pTrnAmount >= mAcTypeObj.IBTrfLimit)) And ((mAcTypeObj.IBTrfRec <> 0) Or (mAcTypeObj.IBTrfLimit <> 0)) Then
                                    mMsg = "Inter Branch Transfer Transaction Limit For the A/c is Over."
                                    Return False
                                Else
                                    Return True
                                End If
                        End Select
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckInterBranchTrnLimit", g_modName)
        Finally
            mAcTypeObj = Nothing
            mDailyTrnObj = Nothing
        End Try
    End Function

#End Region

End Class
