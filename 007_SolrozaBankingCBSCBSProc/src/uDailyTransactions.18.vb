' Decides whether the pending transaction held in this class's fields can be passed by a given
' user, returning True or False while appending pipe-separated explanations to PassingMessages and
' pipe-separated numeric status codes to PassTrnMessages. IsPassing first rejects on amount, user
' rank and the bank-wide and user-level passing limits for the transaction nature, then collects
' account-status warnings. For debits it walks a balance cascade: clear balance, drawing power or
' total limit, against-clearing limit, freezing, funds-transfer vouchers, and finally the passing
' indicators and the user level's overdrawn and against-clearing allowances. Every non-exception
' path ends at one label that releases helper objects and returns the flag, so pReason and both
' message strings must be read together with the result.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Configuration
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Partial Public Class uDailyTransactions
	Inherits BusinessCommon

#Region "Function to Check the passing of the transaction"

    ''' <summary>
    ''' pReason is reset to 0 and later set to 1 for most rejections and many warnings, or 6 when
    ''' the only-non-cash indicator blocks a user above level 1. PassingMessages is cleared here,
    ''' but PassTrnMessages is only appended to, so it keeps whatever it held before the call.
    ''' vrFundsTrfAcnos_Amt is only handed on ByRef to getFundsForVchPassing.
    ''' </summary>
    Function IsPassing(ByRef pReason As Short, ByVal pUserID As Integer, ByRef vrFundsTrfAcnos_Amt As String) As Boolean
        Try
            Dim PassingLevel As New bPassingLevel
            Dim Users As New bUsers
            Dim OperationMode As New bOperationMode
            Dim ChequeBook As New bChequeBook
            Dim rsChequeBook As New DataTable
            Dim PassingIndicator As PassingIndicatorEnum
            Dim WithdrawalPassing As PassingIndicatorEnum
            Dim BankPassAmt, OperatorPassAmt, AcPassingAmount, OverDraw, AgainstClearing As Decimal
            Dim diff As Integer
            Dim UserPassLevel As Short
            Dim rsFunc As Boolean
            Dim BranchGrade As Integer
            Dim ACTotalLimit As Decimal
            Dim flg As Boolean
            Dim CappedAgnstClrMinAmt As Decimal
            Dim AdjVal As Decimal

            ' flg starts False, so any jump to the exit label that does not set it rejects the
            ' transaction.
            flg = False
            PassingMessages = ""
            pReason = 0 : Dim strpassing As String

            strpassing = ""
            'If the amount of the transaction is negative or zero, the
            'Rs.0.00 amount transaction cannot be passed. If the user has
            'the option of 'Force Pass', he can then pass the transaction.
            If mvarAmount <= 0 Then
                ' Zero or negative amounts are refused with reason 1 before any lookup is made.
                pReason = 1
                PassingMessages &= GetBusinessMessage(BusinessResource.TransResource, "Trn0300") & "|"
                flg = False
                GoTo IsPassing

            End If

            Users = New bUsers
            ' The same bUsers object is reused; a failed load of the passing user means an unknown
            ' user and is rejected.
            rsFunc = Users.GetRecord(pUserID)
            If rsFunc = False Then
                pReason = 1
                PassingMessages &= GetBusinessMessage(BusinessResource.TransResource, "Trn0301") & "|"
                flg = False
                GoTo IsPassing
            End If
            ' The level is captured now because the next GetRecord reloads the object with the
            ' operator's record, after which Users.PassingLevel reports the operator's level.
            UserPassLevel = Users.PassingLevel

            rsFunc = Users.GetRecord(mvarOperator)
            If rsFunc = True Then
                ' The passing user's level number may not exceed the operator's: a user at level 3
                ' cannot pass an operator at level 2. If the operator's record is not found this
                ' check is skipped.
                If UserPassLevel > Users.PassingLevel Then
                    pReason = 1
                    PassingMessages &= GetBusinessMessage(BusinessResource.TransResource, "Trn0302") & "|"
                    flg = False
                    GoTo IsPassing

                End If
            End If
            Users = Nothing

            PassingLevel = New bPassingLevel
            ' Passing limits are looked up by branch grade and currency; level 1 is read first as
            ' the ceiling that applies to every user.
            BranchGrade = New dBranchMaster().GetBranchGrade(mvarBranchCode)
            rsFunc = PassingLevel.GetRecord(1, BranchGrade, mvarCurrencyCode)

            If rsFunc = True Then
                ' PassingLimit is indexed by mvarCrDr, so debits and credits carry separate
                ' ceilings; the level-1 ceiling is inserted into the message.
                If mvarAmount > PassingLevel.PassingLimit(mvarCrDr) Then
                    pReason = 1
                    flg = False
                    PassingMessages &= String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0303"), PassingLevel.PassingLimit(mvarCrDr)) & "|"
                    flg = False
                    GoTo IsPassing
                End If
            End If
            ' The object is reloaded with the user's own level, and this record stays loaded for
            ' the later OverDrawn and AgainstClearing reads.
            rsFunc = PassingLevel.GetRecord(UserPassLevel, BranchGrade, mvarCurrencyCode)

            Dim BankPassAmtBasedOnTrnNature As Decimal
            BankPassAmtBasedOnTrnNature = PassingLevel.PassingLimit(mvarCrDr)
            ' For program id 79762 when the BankShortName setting is "PB", the user-level ceiling
            ' is not applied; appending "" lets a missing setting be compared as a string.
            If (lngProgid = 79762 And ConfigurationManager.AppSettings("BankShortName") & "" = "PB") Then
                ''nothing to do here
            Else
                If mvarAmount > BankPassAmtBasedOnTrnNature Then
                    PassingMessages = Me.PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0511") & "|" & GetBusinessMessage(BusinessResource.TransResource, "Trn0512") & "|"
                    pReason = 1
                    flg = False
                    GoTo IsPassing

                End If
            End If

            ' This is true when the base type is below Limit or above RecurringDeposits; such
            ' accounts pass at once with reason 0 and skip every later check.
            If Not Accounts.BaseType >= AccountBaseTypeEnum.AccountBaseTypeLimit Or Not Accounts.BaseType <= AccountBaseTypeEnum.AccountBaseTypeRecurringDeposits Then
                pReason = 0
                flg = True
                GoTo IsPassing
            End If


            ' Only base types strictly between LoanAccount and RecurringDeposits get these status
            ' checks; they add messages and codes but, apart from the dormant case, never reject.
            If Accounts.BaseType > AccountBaseTypeEnum.AccountBaseTypeLoanAccount And Accounts.BaseType < AccountBaseTypeEnum.AccountBaseTypeRecurringDeposits Then
                If Not IsDBNull(Accounts.OpeningDate) Then
                    ' diff first holds days since opening; for example an account opened 10 days
                    ' ago with a NewAccountPeriod of 30 gets the new-account warning.
                    diff = DateDiff(DateInterval.Day, CDate(Accounts.OpeningDate), CDate(mvarTrnDate))
                    If diff <= Accounts.AccountType.NewAccountPeriod Then
                        PassingMessages &= GetBusinessMessage(BusinessResource.TransResource, "Trn0053") & "|"
                        PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusNotAvailable) & "|"
                    End If
                End If

                If Not IsDBNull(Accounts.AccountMaster.LastOperationDate) Then
                    ' diff is replaced by days since the last operation only when that date is not
                    ' before opening; otherwise it keeps the days since opening, or 0 if the
                    ' opening date was null, for the inactivity tests below.
                    If Accounts.OpeningDate <= Accounts.AccountMaster.LastOperationDate Then
                        diff = DateDiff(DateInterval.Day, Accounts.AccountMaster.LastOperationDate, CDate(mvarTrnDate))
                    End If
                End If

                Dim clsBP As New dBankParameters
                ' When this parameter returns 1, only the stored status counts: inoperative status
                ' just warns, while dormant status rejects unless the transaction type is 15 or
                ' 21, with pReason still 0.
                If clsBP.IsDormantOprationNotAllowed() = 1 Then
                    If Accounts.Status = AccountStatusEnum.InOperativeAccount Then
                        PassingMessages &= GetBusinessMessage(BusinessResource.TransResource, "Trn0054") & "|"
                        PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.InOperativeAccount) & "|"
                    ElseIf Accounts.Status = AccountStatusEnum.dormantAccounts Then
                        If mvarTrnType <> 15 And mvarTrnType <> 21 Then
                            PassingMessages &= GetBusinessMessage(BusinessResource.TransResource, "Trn0055") & "|"
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.dormantAccounts) & "|"
                            flg = False
                            GoTo IsPassing

                        End If
                    End If
                Else
                    ' Otherwise elapsed days also flag the account: with an InoperativePeriod of
                    ' 180 and diff 200 the inoperative warning is added even for a normal status,
                    ' and both warnings can appear together.
                    If (Accounts.Status = AccountStatusEnum.InOperativeAccount) Or (diff > Accounts.AccountType.InoperativePeriod) Then
                        PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0054") & "|"
                        PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.InOperativeAccount) & "|"
                    End If
                    If (Accounts.Status = AccountStatusEnum.dormantAccounts) Or (diff > Accounts.AccountType.DormentPeriod) Then
                        PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0055") & "|"
                        PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.dormantAccounts) & "|"
                    End If
                End If


                OperationMode = New bOperationMode
                rsFunc = OperationMode.GetRecord(Accounts.OperationMode)
                If rsFunc = True Then
                    ' A minor operation mode always adds the message, but the status code only for
                    ' debits.
                    If OperationMode.Minor = 1 Then
                        PassingMessages &= GetBusinessMessage(BusinessResource.TransResource, "Trn0056") & "|"
                        If mvarCrDr > TransactionNatureEnum.Credit Then
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusMinorStd) & "|"
                        End If
                    End If
                End If
                OperationMode = Nothing

                If mvarCrDr > TransactionNatureEnum.Credit Then
                    ' For a debit with no cheque number, the book-not-handed warning is added for
                    ' Limit accounts only when a valid cheque book exists, and always for base
                    ' types strictly between Limit and RecurringDeposits.
                    If ChequeNumber = 0 Then
                        ChequeBook = New bChequeBook
                        rsChequeBook = ChequeBook.GetValidChequeBookList(mvarAcNo)
                        ChequeBook = Nothing
                        If (Accounts.BaseType = AccountBaseTypeEnum.AccountBaseTypeLimit And rsChequeBook.Rows.Count <> 0) _
                            Or (Accounts.BaseType > AccountBaseTypeEnum.AccountBaseTypeLimit And Accounts.BaseType < AccountBaseTypeEnum.AccountBaseTypeRecurringDeposits) Then
                            PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0114") & "|"
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusBookNotHanded) & "|"
                        End If
                    End If
                End If
            End If


            ' Credits end here and pass with reason 0, carrying whatever status warnings were
            ' collected above.
            If mvarCrDr < TransactionNatureEnum.Debit Then
                'The credit transaction will be passed.
                flg = True
                pReason = 0
                GoTo IsPassing
            End If

            'Allow loan amort.schedule in FC account
            If (GetBankNature() = BankNatureEnum.FC AndAlso (mvarTrnType = TransactionTypeEnum.TransactionLoanScheduleChequeDeposit Or mvarTrnType = TransactionTypeEnum.LoanRecoveryThroughTransfer)) Then

                ' In an FC bank, loan-schedule cheque deposits and loan recovery through transfer
                ' pass without any balance check.
                flg = True
                pReason = 0
                GoTo IsPassing
            End If

            ' The only-non-cash indicator always adds a warning; only a level-1 user may continue
            ' past it, others are rejected with reason 6.
            If Accounts.StatisticsCodes.PassingIndicator = PassingIndicatorEnum.PassingIndicatorAllowOnlyNonCashTransaction Then
                PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0305") & "|"

                PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusOnlyNonCashTrn) & "|"

                If UserPassLevel <> 1 Then
                    pReason = 6
                    flg = False
                    GoTo IsPassing

                End If
            End If

            With Accounts.AccountMaster
                'Calculation of actual balance
                AcPassingAmount = .ClearBalance - .FreezingAmount - mvarAmount
                ' Available amount is clear balance minus freezing minus this amount plus flexi
                ' balance. Example: clear 10,000, freezing 2,000, amount 5,000, flexi 0 gives
                ' 3,000; with WithBalLimit 1,000 it passes, falling through to the exit with no
                ' message.
                AcPassingAmount = AcPassingAmount + .FlexiBalance

                If AcPassingAmount >= .WithBalLimit Then
                    flg = True

                Else
                    ' Between zero (with a 0.001 rounding tolerance) and the withdrawal limit, the
                    ' minimum-balance message and code 4 are added only when there is no drawing
                    ' power, and the transaction passes anyway at the next test.
                    If AcPassingAmount >= -0.001 And .DrawingPower = 0 Then
                        PassingMessages = PassingMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0306"), VB6.Format(.WithBalLimit, "#####0.00")) & "|"

                        PassTrnMessages = PassTrnMessages & CStr(4) & "|"

                    End If
                    If AcPassingAmount >= -0.001 Then
                        flg = True
                        GoTo IsPassing
                    End If

                    ' FC bank debits use the account's total limit as of the transaction date; all
                    ' other cases use the drawing power.
                    If Me.CrDr = TransactionNatureEnum.Debit AndAlso GetBankNature() = BankNatureEnum.FC Then


                        ACTotalLimit = New dLimitAccount().getAcTotalLimit(mvarAcNo, mvarTrnDate, False)

                    Else
                        ACTotalLimit = .DrawingPower
                    End If
                    ' Each of the four renewal or due dates that falls on or before the
                    ' transaction date adds a warning; null dates are skipped and none of them
                    ' blocks.
                    If Not IsDBNull(.LimitRenewalDate) Then
                        If .LimitRenewalDate <= mvarTrnDate Then
                            PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0307") & "|"
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusRenewal) & "|"
                        End If

                    End If
                    If Not IsDBNull(.DocumentRenewalDate) Then
                        If .DocumentRenewalDate <= mvarTrnDate Then
                            PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0308") & "|"
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusSanctionRen) & "|"
                        End If
                    End If
                    If Not IsDBNull(.StockDueDate) Then
                        If .StockDueDate <= mvarTrnDate Then
                            PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0309") & "|"
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusStockDue) & "|"
                        End If
                    End If
                    If Not IsDBNull(.InsuranceDueDate) Then
                        If .InsuranceDueDate <= mvarTrnDate Then
                            PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0310") & "|"
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusInsuranceDue) & "|"
                        End If
                    End If
                    'Calculation of actual balance with Drawing Power
                    AcPassingAmount = AcPassingAmount + ACTotalLimit
                    ' Example: clear 1,000 and amount 4,000 give -3,000; adding a limit of 5,000
                    ' gives 2,000, which passes.
                    If AcPassingAmount >= -0.001 Then
                        flg = True
                        GoTo IsPassing

                    End If
                    'Final cut-off for against clearing limit
                    Dim PCA As Boolean
                    ' PCA needs both pending clearing and the against-clearing limit to be
                    ' positive; NotExp is 0 when the limit's renewal date is null or before the
                    ' transaction date.
                    PCA = .PendingClg > 0 And .AgainstClgLimit > 0
                    Dim NotExp As Integer
                    If (IsDateNull(.AgainstClgLmtRenewDate)) OrElse (.AgainstClgLmtRenewDate < CDate(mvarTrnDate)) Then
                        NotExp = 0
                    Else
                        NotExp = 1
                    End If
                    ' With Option Strict Off, PCA becomes -1 or 0 and is combined bitwise with
                    ' NotExp, so the test is nonzero only when both hold.
                    If PCA And NotExp Then
                        ' The capped amount is the smaller of limit and pending clearing. Example:
                        ' shortfall -1,500, limit 2,000, pending 1,000 gives a cap of 1,000 and
                        ' -500, which stays short and falls through.
                        CappedAgnstClrMinAmt = IIf(.AgainstClgLimit > .PendingClg, .PendingClg, .AgainstClgLimit)
                        If AcPassingAmount + CappedAgnstClrMinAmt > -0.001 Then
                            PassingMessages = PassingMessages & "Passing With Against Clearing Limit: " & Trim(VB6.Format(.AgainstClgLimit, "#########0.00")) & " Pending Clg: " & Trim(VB6.Format(.PendingClg, "#########0.00")) & "|"
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountPassingWithAgainstClearing) & "|"
                            flg = True
                            GoTo IsPassing
                        End If
                    End If

                    ' If releasing the freezing amount alone would cover the shortfall, a message
                    ' naming it and reason 1 are set, but the transaction is not passed here.
                    If AcPassingAmount + .FreezingAmount >= 0 Then
                        PassingMessages = PassingMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0311"), Trim(VB6.Format(.FreezingAmount, "#########0.00"))) & "|"
                        PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusDebit) & "|"
                        pReason = 1
                    End If


                    'Calculation of Balance Short
                    AcPassingAmount = .ClearBalance - mvarAmount - .FreezingAmount + ACTotalLimit
                    ' This recomputes the same figure as before, which is negative at this point;
                    ' its absolute value is the shortfall shown in the message and stored in
                    ' BalanceShortAmt.
                    AcPassingAmount = AcPassingAmount + .FlexiBalance
                    mvarIsBalanceShort = True
                    PassingMessages = PassingMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0312"), Trim(VB6.Format(Math.Abs(AcPassingAmount), "##########0.00"))) & "|"


                    BalanceShortAmt = Math.Abs(AcPassingAmount)

                    ' Pending WarningMessages are moved into PassingMessages and cleared before
                    ' rejecting.
                    If IsValidForOffLine() = False Then
                        PassingMessages = PassingMessages & WarningMessages

                        WarningMessages = ""
                        flg = False
                        GoTo IsPassing

                    End If

                    ' Only when not offline, getFundsForVchPassing is asked to find funds for the
                    ' exact shortfall; on success the transaction passes with the
                    ' voucher-generated status code.
                    If mvarOffLineInd <> 1 Then
                        If getFundsForVchPassing(Me.AcNo, Me.BranchCode, Math.Abs(AcPassingAmount), TrnDate, vrFundsTrfAcnos_Amt) = True Then
                            flg = True
                            PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0313") & "|"
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusVoucherGen) & "|"
                            GoTo IsPassing

                        End If
                    End If

                    If .FreezingAmount <> 0 Then
                        PassingMessages = PassingMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0314"), Trim(VB6.Format(.FreezingAmount, "##########0.00"))) & "|"
                    End If
                    'Now check the account passing indicator
                    PassingIndicator = Accounts.StatisticsCodes.PassingIndicator
                    ' Stop payment rejects without adding a further message.
                    If PassingIndicator = PassingIndicatorEnum.PassingIndicatorStopPayment Then
                        flg = False
                        GoTo IsPassing
                    End If

                    WithdrawalPassing = Accounts.AccountTypeBranch.WithdrawalPassing
                    ' The transaction is rejected when both the account's indicator and the
                    ' account-type branch's withdrawal passing equal TPAnyAmount; the
                    ' NonTPLimitedAmount case takes no action here.
                    Select Case CInt(PassingIndicator)

                        Case PassingIndicatorEnum.PassingIndicatorTPAnyAmount, PassingIndicatorEnum.PassingIndicatorNonTPLimitedAmount
                            If WithdrawalPassing = PassingIndicatorEnum.PassingIndicatorTPAnyAmount And _
                                  PassingIndicator = PassingIndicatorEnum.PassingIndicatorTPAnyAmount Then
                                flg = False
                                GoTo IsPassing

                            End If

                    End Select

                    ' The restriction code is appended on every path that reaches this point.
                    PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusPassingIndRestrict) & "|"


                    ' AdjVal keeps the pending clearing amount for the messages at MakeDecision.
                    AdjVal = .PendingClg

                    ' When the user level's against-clearing allowance covers the shortfall with
                    ' margin, a NonTPLimitedAmount indicator on either side plus enough pending
                    ' clearing passes with reason 1; otherwise control falls to MakeDecision.
                    If AcPassingAmount + PassingLevel.AgainstClearing > 0.001 Then

                        If (WithdrawalPassing = PassingIndicatorEnum.PassingIndicatorNonTPLimitedAmount Or PassingIndicator = PassingIndicatorEnum.PassingIndicatorNonTPLimitedAmount) And AcPassingAmount + .PendingClg >= 0 Then
                            PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0315") & "|"
                            PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusPendingClearing) & "|"
                            pReason = 1
                            flg = True
                            GoTo IsPassing

                        End If

                    Else

                        ' When the allowance does not cover it, the transaction is rejected
                        ' without a message unless either indicator is 3. With 3, if pending
                        ' clearing covers the shortfall but the positive allowance does not,
                        ' Trn0317 is added and control jumps to the final indicator test, skipping
                        ' the overdrawn check.
                        If WithdrawalPassing <> 3 And _
                        PassingIndicator <> 3 Then
                            flg = False
                            GoTo IsPassing

                        Else

                            If AcPassingAmount + .PendingClg >= 0 And AcPassingAmount + PassingLevel.AgainstClearing < -0.001 And PassingLevel.AgainstClearing > 0 Then
                                PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0317") & "|"
                                pReason = 1
                                GoTo ValidateBalanceshort
                            End If

                        End If
                    End If
MakeDecision:

                    ' Example: shortfall -800 with pending 500 gives Trn0318 with 500 and Trn0319
                    ' with the remaining 300; with pending 1,000 it gives Trn0318 with 800.
                    If AdjVal > 0 Then
                        If AcPassingAmount + AdjVal >= -0.001 Then
                            PassingMessages = PassingMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0318"), Trim(VB6.Format(Math.Abs(AcPassingAmount), "##########0.00"))) & "|"
                            pReason = 1
                        Else
                            PassingMessages = PassingMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0318"), Trim(VB6.Format(AdjVal, "##########0.00"))) & "|"
                            PassingMessages = PassingMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0319"), Trim(VB6.Format(Math.Abs(AcPassingAmount + AdjVal), "##########0.00"))) & "|"
                            pReason = 1
                        End If
                    End If

                    AgainstClearing = PassingLevel.AgainstClearing
                    ' The allowance is capped at pending clearing, while zero stays zero. Example:
                    ' -800 + OverDrawn 300 + min(1,000, 500) = 0, which is not below -0.001, so
                    ' processing continues.
                    If (AgainstClearing <> 0) AndAlso (AgainstClearing > Accounts.AccountMaster.PendingClg) Then AgainstClearing = Accounts.AccountMaster.PendingClg

                    If AcPassingAmount + PassingLevel.OverDrawn + AgainstClearing < -0.001 Then
                        PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0320") & "|"
                        flg = False
                        GoTo IsPassing
                    Else
                        ' Base types 2 and 3 skip the pending-clearing and overdrawn messages and
                        ' the early pass for indicator 3.
                        If Accounts.BaseType = 2 Or Accounts.BaseType = 3 Then


                            GoTo ValidateBalanceshort

                        Else

                            ' Other accounts get the pending-clearing message when pending
                            ' clearing covers the shortfall, else the overdrawn message; both set
                            ' reason 1.
                            If (Accounts.AccountMaster.PendingClg + AcPassingAmount > 0.001) Then
                                PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0321") & "|"
                                pReason = 1
                                PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusPendingClearing) & "|"

                            Else
                                PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0322") & "|"
                                PassTrnMessages = PassTrnMessages & CStr(AccountStatusEnum.AccountStatusOverDrawn) & "|"
                                pReason = 1
                            End If
                        End If
                        'OverDrawn processing will involve the & (bitwise and) of balance short, overdraft passing indicator
                        'passing indicator and force pass. Note that, precedence is given to the pending clearing for all 
                        '(borrowing and deposit) accounts.
                        If PassingIndicator = 3 Then
                            ' Indicator 3 on the account passes regardless of the withdrawal
                            ' passing value.
                            flg = True
                            GoTo IsPassing
                        End If
ValidateBalanceshort:
                        ' Reached from the overdrawn branch or the Trn0317 jump, the transaction
                        ' is rejected only when both values are below 3.
                        If WithdrawalPassing < 3 And PassingIndicator < 3 Then
                            PassingMessages = PassingMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0323") & "|"
                            flg = False
                            GoTo IsPassing
                        Else
                            flg = True
                            GoTo IsPassing
                        End If
                    End If
                End If

            End With

IsPassing:
            ' Helpers are released here, and assigning flg to the function name sets the return
            ' value; the label shares the function's name.
            PassingLevel = Nothing
            Users = Nothing
            OperationMode = Nothing
            ChequeBook = Nothing
            IsPassing = flg
            Exit Function
        Catch ex As Exception
            ' Any exception is wrapped with the method and module names and rethrown, so the
            ' messages and pReason may be left half built.
            Throw LANVOVEXError(ex, "IsPassing", g_modName)
        End Try
    End Function
#End Region


End Class
