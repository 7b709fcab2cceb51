' Checks whether the account on the current transaction may be posted. Problems are collected as
' pipe-terminated texts, errors in ErrorStr and advisories in WarningMessages, instead of stopping
' at the first one. IsValidAccount loads the shared Accounts object, then checks status,
' authorisation, branch access, GL balance rules, per-base-type voucher rules, dormancy,
' balance-short and offline limits. The offline chain runs IsValidForOffLine, then
' IsBranchOffLine, then IsAccountBranchOffLine: branch status first, then pending offline totals
' and limits, and finally the available offline amount against the transaction amount. Every
' method reads the class's transaction fields (account, branch, amount, nature, voucher type,
' date), so these must be set before validation is called.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6


Partial Public Class uDailyTransactions
    Inherits BusinessCommon
    'Variable Declaration


    Private Function IsValidAccount() As Boolean

        ' AllowedPeriod holds a day count, first the days since opening and then possibly the days
        ' since the last operation. It stays 0 when neither date is present, so the period-based
        ' inoperative and dormant warnings cannot fire then.
        Dim AllowedPeriod As Short
        Dim isValid As Boolean
        Dim ModuleTypeEnum As New bOperationMode
        Dim BankNature As BankNatureEnum
        Dim ObjGLPL As bBranchGLPL
        Dim objBranchGLPL As bBranchGLPL

        Try
            BankNature = GetBankNature()
            isValid = True
            ' blnNewAcPeriod is reset on every call and set only when the new-account warning is
            ' raised, so callers see the flag for this call alone.
            blnNewAcPeriod = False  ' 3072 @ 19 Jun 2014
            ' Accounts is created once and then reused across calls; the offline methods further
            ' down read the same object directly.
            If Accounts Is Nothing Then
                Accounts = New bAccounts
            End If

            With Accounts
                Dim bSelectResult As Boolean
                ' For the two cash-deposit voucher types the record fetch is skipped and treated
                ' as a success, so every later check reads whatever the Accounts object already
                ' holds from an earlier load.
                If mvarVoucherType = VoucherTypesEnum.cashdeposit Or mvarVoucherType = VoucherTypesEnum.CashDepositPost Then      ' #Changes 1269
                    bSelectResult = True                                    ' #Changes 1269
                Else                                                        ' #Changes 1269
                    If .GetRecord(AcNo, DepositNumber, , , True, True) Then  ' #Changes 1269
                        bSelectResult = True
                    Else
                        bSelectResult = False
                    End If
                End If                                                  ' #Changes 1269
                ' When the account is not found, only the Trn0021 text is added; all other checks
                ' sit in the Else branch and are skipped.
                If Not bSelectResult Then
                    ' Every message ends with a pipe, so ErrorStr builds up as a pipe-separated
                    ' list over all failed checks.
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0021") & "|"
                    isValid = False
                Else
                    'Check for account status
                    Select Case .Status        'Check for 153 Old system
                        ' Dead accounts are refused unless the voucher comes from the
                        ' account-close module, and closed accounts are always refused. Frozen
                        ' accounts refuse the three debit natures unless TrnType is 15. None of
                        ' these cases returns early.
                        Case AccountStatusEnum.Dead
                            If mvarVoucherTakenFrom <> ModuleTypesEnum.AccountClose Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0022") & "|"
                                isValid = False
                            End If

                        Case AccountStatusEnum.AccountClosed
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0400") & "|"
                            isValid = False

                        Case AccountStatusEnum.Frozen
                            If ((CrDr = TransactionNatureEnum.TransferDebit Or CrDr = TransactionNatureEnum.ContraDebit Or CrDr = TransactionNatureEnum.Debit) And (Not (TrnType = 15))) Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0486") & "|"
                                isValid = False
                            End If

                    End Select

                    ' The inactive text is only added on top of a status failure above; an
                    ' inactive account whose status passed gets no message from this block.
                    If Not (isValid) Then
                        If .IsInActive = 1 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0027") & "|"
                        End If
                    End If

                    'Second Step Is Authoristaion
                    If .Authorised <> AuthoriseStatusEnum.Authorised Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0028") & "|"
                        isValid = False
                    End If
                    If .BaseType = 1 Then
                        ' For base type 1 the branch must be allowed to use the GL head; a refusal
                        ' adds a literal text and returns at once.
                        If Not (New dGLPL).IsAccessAllowByBranch(AcNo, BranchCode) Then
                            isValid = False
                            ErrorStr = ErrorStr & "Access of Branch " & BranchCode & " Not Allowed For The Specified A/c|"
                            Exit Function
                        End If
                    End If
                    ' For cooperative banks, a nonzero TrnAllow restricts the side on which the
                    ' branch balance may end. Example: TrnAllow 2, closing balance -500, credit
                    ' 600 gives -500 + 600 = 100 > 0, so the credit is refused. TrnAllow 1,
                    ' balance 300, debit 400 gives 300 - 400 = -100 < 0, also refused. No branch
                    ' GLPL row means no check.
                    If BankNature = BankNatureEnum.CoOperativeBank Then
                        If .BaseType = 1 AndAlso .GLPL.TrnAllow <> 0 Then
                            ObjGLPL = New bBranchGLPL
                            If ObjGLPL.GetRecord(BranchCode, AcNo) Then
                                If .GLPL.TrnAllow = 2 And (CrDr = TransactionNatureEnum.TransferCredit Or CrDr = TransactionNatureEnum.ContraCredit Or CrDr = TransactionNatureEnum.Credit) Then
                                    If ObjGLPL.ClosingBalance + Amount > 0 Then
                                        ErrorStr = ErrorStr & "Credit balance not allow in this account |"
                                        isValid = False
                                        Exit Function
                                    End If
                                ElseIf .GLPL.TrnAllow = 1 And (CrDr = TransactionNatureEnum.TransferDebit Or CrDr = TransactionNatureEnum.ContraDebit Or CrDr = TransactionNatureEnum.Debit) Then
                                    If ObjGLPL.ClosingBalance - Amount < 0 Then
                                        ErrorStr = ErrorStr & "Debit balance not allow in this account |"
                                        isValid = False
                                        Exit Function
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' The same projected-balance test is repeated for BalanceAllow using resource
                    ' texts, and it covers commercial banks too. A cooperative bank with both
                    ' flags set is therefore tested twice against the same closing balance.
                    If BankNature = BankNatureEnum.CoOperativeBank Or BankNature = BankNatureEnum.CommercialBank Then
                        If .BaseType = 1 AndAlso .GLPL.BalanceAllow <> 0 Then
                            objBranchGLPL = New bBranchGLPL
                            If objBranchGLPL.GetRecord(BranchCode, AcNo) Then
                                If .GLPL.BalanceAllow = 2 And (CrDr = TransactionNatureEnum.TransferCredit Or CrDr = TransactionNatureEnum.ContraCredit Or CrDr = TransactionNatureEnum.Credit) Then
                                    If objBranchGLPL.ClosingBalance + Amount > 0 Then
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0657") & "|"
                                        isValid = False
                                        Exit Function
                                    End If
                                ElseIf .GLPL.BalanceAllow = 1 And (CrDr = TransactionNatureEnum.TransferDebit Or CrDr = TransactionNatureEnum.ContraDebit Or CrDr = TransactionNatureEnum.Debit) Then
                                    If objBranchGLPL.ClosingBalance - Amount < 0 Then
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0658") & "|"
                                        isValid = False
                                        Exit Function
                                    End If
                                End If
                            End If
                        End If
                    End If

                    'GLPL_Trn_Allow = 0			'YOJNA ACCOUNTS
                    'GLPL_Trn_Allow = 1 			'DEBIT
                    'GLPL_Trn_Allow = 2 			'CREDIT
                    'GLPL_Trn_Allow = 3 			'DOUBLE

                    If .BaseType <> 1 Then
                        ' For base types other than 1, a ProcessOver of 0 is refused outright;
                        ' otherwise the customer record must exist. Either failure returns
                        ' immediately.
                        If .ProcessOver = 0 Then
                            isValid = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0029") & "|"
                            Exit Function
                        Else
                            If Not (IsValidCustomer(.CustomerNumber)) Then
                                isValid = False
                                Exit Function
                            End If
                        End If
                    End If
                    'Hard Coded will change later on..
                    If mvarCrDr = TransactionNatureEnum.ContraCredit And .BaseType <> 1 Then
                        ' Contra credit is refused on any account whose base type is not 1. This
                        ' check does not return, so later texts still accumulate.
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0032") & "|"
                        isValid = False
                    End If
                    ' The base type picks the rule set. 12 needs a system-generated posting, 1
                    ' matches voucher type to the GL's account nature, 6 goes to
                    ' IsValidTermDepositAccount and 11 passes. Every other type goes through the
                    ' customer-account checks in Case Else.
                    Select Case .BaseType
                        Case 12
                            If Me.SystemGenerated = 0 Then
                                isValid = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0033") & "|"
                            End If
                        Case 1
                            Select Case VoucherType
                                Case VoucherTypesEnum.CashReceiptVoucher
                                    If Not (.GLPL.AccountNature = 6) Then
                                        isValid = False
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0034") & "|"
                                    End If
                                Case VoucherTypesEnum.CashPayment
                                    If Not (.GLPL.AccountNature = 10) Then
                                        isValid = False
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0035") & "|"
                                    End If
                                Case VoucherTypesEnum.TransferCredit
                                    If Not (.GLPL.AccountNature = 8) Then
                                        isValid = False
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0036") & "|"
                                    End If
                                Case VoucherTypesEnum.TransferVoucher, VoucherTypesEnum.ContraCredit, VoucherTypesEnum.Adjustment
                                    If Not (.GLPL.AccountNature = 2) Then
                                        isValid = False
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0037") & "|"
                                    End If
                                Case VoucherTypesEnum.transferdebit
                                    If Not (.GLPL.AccountNature = 5) Then
                                        isValid = False
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0038") & "|"
                                    End If
                                Case VoucherTypesEnum.CashVoucher
                                    ' Outside the clearing module, nature 5 only warns for the
                                    ' plain and transfer credit and debit natures and errors for
                                    ' any other nature, such as the contra ones. Natures other
                                    ' than 1 and 5 error with the same Trn0037 text used for
                                    ' transfer vouchers.
                                    If VoucherTakenFrom <> ModuleTypesEnum.ClearingModule Then
                                        If .GLPL.AccountNature = 5 Then
                                            If CrDr = TransactionNatureEnum.TransferCredit Or CrDr = TransactionNatureEnum.Credit Then
                                                WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0043") & "|"
                                            ElseIf CrDr = TransactionNatureEnum.TransferDebit Or CrDr = TransactionNatureEnum.Debit Then
                                                WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0043") & "|"
                                            Else
                                                isValid = False
                                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0044") & "|"
                                            End If
                                        ElseIf .GLPL.AccountNature <> 1 Then
                                            isValid = False
                                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0037") & "|"
                                        End If
                                    End If
                            End Select
                        Case 6          'TermDeposit
                            If Not (IsValidTermDepositAccount()) Then isValid = False
                        Case 11
                            'Bank Guarntee and LC issue deposit is related to base type 1
                        Case Else
                            Select Case VoucherType
                                ' Self and cash deposit vouchers are refused for every base type
                                ' that reaches Case Else.
                                Case VoucherTypesEnum.SelfDeposit, VoucherTypesEnum.cashdeposit, VoucherTypesEnum.CashDepositPost
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0047") & "|"
                                    isValid = False
                            End Select
                            If .BaseType = 5 Then   'Loan Account
                                ' On loan accounts, only the listed repayment and issue vouchers,
                                ' including the literal 1086, pass without further checks.
                                ' Interest generation needs a nonzero principal. Any other voucher
                                ' returns False at once.
                                Select Case mvarVoucherType
                                    Case VoucherTypesEnum.PrimaryRepayment, VoucherTypesEnum.EstimatedRepayment, VoucherTypesEnum.NormalRepayment, VoucherTypesEnum.InstallRepayment, VoucherTypesEnum.ExceptionalRepayment, VoucherTypesEnum.EmergentRepayment, VoucherTypesEnum.ChequeRepayment, VoucherTypesEnum.ChradiRepayment, VoucherTypesEnum.LoanIssue, 1086 ' DoNothing as it is normal Transaction posting
                                    Case VoucherTypesEnum.InterestGeneration '32 'Interest Generation
                                        If .LoanDetails.Principle = 0 Then
                                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0050") & "|"
                                            isValid = False
                                            Exit Function
                                        End If
                                    Case Else
                                        isValid = False
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0051") & "|"
                                        Exit Function
                                End Select

                            End If

                            If .BaseType <> 1 Then
                                Dim strMsg As String
                                strMsg = ""
                                ' The helper fills strMsg with its own text, which is appended as
                                ' returned, with no separator added here.
                                If Me.GetCustomerHavingAnyDue(.CustomerNumber, .AcNo, strMsg) Then
                                    WarningMessages = WarningMessages & strMsg
                                End If
                            End If
                            If Not (IsDBNull(.OpeningDate)) Then
                                ' AllowedPeriod is a Short, so a gap above 32767 days overflows
                                ' and the error is rethrown through LANVOVEXError. Example: opened 1
                                ' March, posting 11 March gives 10, which raises the warning when
                                ' NewAccountPeriod is 30.
                                AllowedPeriod = DateDiff(Microsoft.VisualBasic.DateInterval.Day, CDate(.OpeningDate), CDate(mvarTrnDate))
                                If AllowedPeriod <= .AccountType.NewAccountPeriod Then
                                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0053") & "|"
                                    blnNewAcPeriod = True ' 3072 @ 19 Jun 2014
                                End If
                            End If
                            ' When a last operation date exists and is not before the opening
                            ' date, AllowedPeriod is replaced by the days since that operation,
                            ' and this value feeds the thresholds below. Example: 400 days with
                            ' InoperativePeriod 365 gives 400 > 365 and the Trn0054 warning.
                            If Not (IsDBNull(.AccountMaster.LastOperationDate)) Then
                                If Not (IsDBNull(.OpeningDate)) Then
                                    If .OpeningDate <= .AccountMaster.LastOperationDate Then
                                        AllowedPeriod = DateDiff(Microsoft.VisualBasic.DateInterval.Day, CDate(.AccountMaster.LastOperationDate), CDate(mvarTrnDate))
                                    End If
                                End If
                            End If
                            ' With the parameter at 1, only the stored status counts: inoperative
                            ' warns, and dormant is an error unless TrnType is 15 or 21. Otherwise
                            ' both status and elapsed days only warn, so a dormant account can
                            ' still post.
                            If (New dBankParameters).IsDormantOprationNotAllowed() = 1 Then  ' If Dormant Operation is not allowed then No Warning Message Should be generated
                                If .Status = AccountStatusEnum.InOperativeAccount Then
                                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0054") & "|"
                                ElseIf .Status = AccountStatusEnum.dormantAccounts AndAlso TrnType <> 15 AndAlso TrnType <> 21 Then
                                    isValid = False
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0055") & "|"
                                End If
                            Else
                                If .Status = AccountStatusEnum.InOperativeAccount Or AllowedPeriod > .AccountType.InoperativePeriod Then
                                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0054") & "|"
                                End If

                                If .Status = AccountStatusEnum.dormantAccounts Or AllowedPeriod > .AccountType.DormentPeriod Then
                                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0055") & "|"
                                End If
                            End If

                            ' The operation mode row is looked up again with bSelectResult reused.
                            ' A Minor flag of 1 adds Trn0056, and a missing row adds nothing.
                            ModuleTypeEnum = New bOperationMode
                            bSelectResult = ModuleTypeEnum.GetRecord(Accounts.OperationMode)
                            If bSelectResult Then
                                If ModuleTypeEnum.Minor = 1 Then  'OK
                                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0056") & "|"
                                End If
                            End If
                            ModuleTypeEnum = Nothing

                            'Warning About Passing of the Account
                            If .StatisticsCodes.PassingIndicator = 4 Then
                                WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0057") & "|"
                            End If

                            ' The setting is joined with an empty string, so a missing
                            ' BankShortName becomes empty before ToUpper instead of failing. For
                            ' these banks, natures at or below Credit on loan accounts get the
                            ' balance-short check.
                            If BankNature = BankNatureEnum.JclCooperativeBank Or BankNature = BankNatureEnum.MCoreCoOperativeBank OrElse (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "RCBL" Then
                                If mvarCrDr <= TransactionNatureEnum.Credit And .BaseType = BaseTypeEnum.cusAccountLoan Then
                                    If Not (IsValidForBalanceShort(False)) Then
                                        isValid = False
                                    End If
                                End If
                            End If

                            ' Natures numerically above Credit get the balance-short check for all
                            ' banks. The exception is margin or loan accounts posting one of the
                            ' two loan-issue due types under the two bank natures named, where the
                            ' empty Then branch skips it.
                            If mvarCrDr > TransactionNatureEnum.Credit Then
                                'To stop the balance short validation for bankers payment post
                                If ((BankNature = BankNatureEnum.StandardChartered Or BankNature = BankNatureEnum.MCoreCoOperativeBank) And (.BaseType = BaseTypeEnum.CusAccountMargin Or .BaseType = BaseTypeEnum.cusAccountLoan) And (mvarTrnType = TransactionTypeEnum.LoanIssueDue Or mvarTrnType = TransactionTypeEnum.LoanIssueWithMarginDue)) Then
                                Else
                                    If Not (IsValidForBalanceShort(False)) Then
                                        isValid = False
                                    End If
                                End If
                            End If
                            ' The offline check runs for every Case Else account. It only changes
                            ' the result when the account's branch is offline.
                            If Not (IsValidForOffLine()) Then
                                isValid = False
                            End If
                    End Select

                    Dim oDocReceiveMaster As dDocumentReceiveMaster
                    Dim rsPendingDocsList As DataTable
                    Dim sPendingDocsMessage As String
                    ' For natures at TransferDebit and above at this bank nature, non-regular
                    ' accounts get one warning line per pending document row, after a header line.
                    If CrDr >= TransactionNatureEnum.TransferDebit And BankNature = BankNatureEnum.StandardChartered And Not (Accounts.BaseType = BaseTypeEnum.cusAccountRegular) Then

                        oDocReceiveMaster = New dDocumentReceiveMaster
                        sPendingDocsMessage = ""
                        rsPendingDocsList = oDocReceiveMaster.GetPendingDocumentDetails(AcNo)

                        If rsPendingDocsList.Rows.Count > 0 Then
                            sPendingDocsMessage = "Account's Documents are pending |"
                            For Each objDataRow As DataRow In rsPendingDocsList.Rows
                                sPendingDocsMessage = sPendingDocsMessage & "Sec. Nature :" & objDataRow("SecurityNature") & " Doc. Code :" & objDataRow("DocId") & " Descr.:" & objDataRow("Description") & "|"
                            Next
                            ' Single quotes are swapped for backticks, so the combined
                            ' pending-documents text carries none.
                            sPendingDocsMessage = sPendingDocsMessage.Replace("'", "`")
                            WarningMessages = WarningMessages & sPendingDocsMessage
                        End If
                    End If

                    ' Remarks warnings come last, and only on a path that found the account and
                    ' did not return early.
                    setRemarksWarningMessages()
                End If
            End With
            ' The result is assigned only here. Every Exit Function above therefore returns the
            ' Boolean default False and also skips the remarks warnings.
            IsValidAccount = isValid
            ModuleTypeEnum = Nothing
        Catch ex As Exception
            ' Any exception is wrapped with the method and module names and rethrown, so callers
            ' see failures as exceptions rather than as False.
            Throw LANVOVEXError(ex, "IsValidAccount", g_modName)
        End Try
    End Function

    ' Called by IsValidAccount; as bDailyTransactions.IsValidCustomer, the account's customer must
    ' have a record; no text is added here.
    Private Function IsValidCustomer(ByVal lgCustNo As Integer) As Boolean
        Dim objCustomer As New bCustomer
        Try
            ' The customer lookup's result is returned unchanged; the reference is cleared in
            ' Finally on both the normal and the exception path.
            Return objCustomer.GetRecord(lgCustNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidCustomer", g_modName)
        Finally
            objCustomer = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True with no warnings when the account's branch is not offline. Otherwise it reports
    ''' balance, limits and pending amount, and returns False when a nature above Credit needs more
    ''' than the available offline amount.
    ''' </summary>
    Public Function IsValidForOffLine() As Boolean
        Dim Ans As Boolean
        Dim AvailableOffLimits As Decimal
        Dim PendingOffLineAmount As Decimal
        Dim OffLineBankLimit As Decimal
        Dim OffLineBranchLimit As Decimal
        Dim HostID As CBSData.dCommon.HostEnum
        Dim Balance As Decimal
        Try
            Ans = IsBranchOffLine(PendingOffLineAmount, OffLineBankLimit, OffLineBranchLimit, HostID)
            If Ans = True Then
                With Accounts.AccountMaster
                    ' Example: clear balance 10000, freezing 2000 and drawing power 5000 give
                    ' (10000 - 2000) + 5000 = 13000.
                    Balance = (.ClearBalance - .FreezingAmount) + .DrawingPower
                End With
                ' Each figure is shown with two decimals and at least one integer digit, so 0.5
                ' appears as 0.50.
                WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0068"), VB6.Format(Balance, "##########0.00")) & "|"
                WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0069"), VB6.Format(OffLineBranchLimit, "##########0.00")) & "|"
                WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0070"), VB6.Format(OffLineBankLimit, "##########0.00")) & "|"
                WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0071"), VB6.Format(PendingOffLineAmount, "##########0.00")) & "|"
                ' Bank host: 13000 plus pending 1000 gives 14000. With bank limit 3000 and branch limit
                ' 5000, 14000 exceeds 8000, so 11000 remains. If it exceeds only the branch limit,
                ' it is capped at the branch limit.
                If HostID = CBSData.dCommon.HostEnum.eHostBank Then
                    ' If HostID matches neither branch of this If, AvailableOffLimits stays 0 and
                    ' any amount above the tolerance fails below.
                    AvailableOffLimits = Balance + PendingOffLineAmount
                    If AvailableOffLimits > (OffLineBankLimit + OffLineBranchLimit) Then
                        AvailableOffLimits = AvailableOffLimits - OffLineBankLimit
                    ElseIf AvailableOffLimits > OffLineBranchLimit Then
                        AvailableOffLimits = OffLineBranchLimit
                    End If
                ElseIf HostID = CBSData.dCommon.HostEnum.eHostBranch Then
                    ' Branch host: the branch limit is subtracted and the pending total added, then
                    ' the result is capped at pending plus bank limit.
                    AvailableOffLimits = Balance - OffLineBranchLimit + PendingOffLineAmount
                    If OffLineBankLimit + PendingOffLineAmount < AvailableOffLimits Then
                        AvailableOffLimits = OffLineBankLimit + PendingOffLineAmount
                    End If
                End If
                'Transaction Amount is more than available off line limit Then
                If mvarCrDr > TransactionNatureEnum.Credit And (AvailableOffLimits - mvarAmount) < -0.001 Then
                    ' The -0.001 tolerance lets an amount equal to the available figure pass
                    ' despite rounding. Example: available 11000 and amount 11500 give -500, so
                    ' 500.00 is shown and False returned. Natures at or below Credit never fail
                    ' here.
                    WarningMessages = WarningMessages & "Exceeding Offline Limit BY     " & VB6.Format(Math.Abs(AvailableOffLimits - mvarAmount), "##########0.00") & "|"
                    IsValidForOffLine = False
                    Exit Function
                End If
            End If
            IsValidForOffLine = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForOffLine", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The outputs are filled only when the account's branch is offline. Otherwise it returns the
    ''' Boolean default False and the ByRef arguments keep their incoming values. Accounts must
    ''' already be loaded, because the fallback limits come from its account type.
    ''' </summary>
    Public Function IsBranchOffLine(ByRef PendingOffLineAmount As Decimal, ByRef OffLineBankLimit As Decimal, ByRef OffLineBranchLimit As Decimal, ByRef HostID As CBSData.dCommon.HostEnum) As Boolean
        Dim ans As Boolean
        Dim ObjdDailyTransactions As New dDailytransactions
        Dim BranchOffLineLimit As New bOfflineLimits
        Try
            If Not IsAccountBranchOffLine(mvarAcNo) Then
                Exit Function
            End If
            ObjdDailyTransactions = New dDailytransactions
            ' The pending total counts authorised entries. Unless processing is by parameter, it
            ' also counts entries still in NotInitialize status, so parameter-driven runs leave
            ' those out.
            PendingOffLineAmount = ObjdDailyTransactions.GetPendingOffLineTrnTotal(mvarBranchCode, mvarAcNo, AuthoriseStatusEnum.Authorised)
            If (TrnProcessType <> TransProcessEnum.byParameter) Then
                PendingOffLineAmount = PendingOffLineAmount + ObjdDailyTransactions.GetPendingOffLineTrnTotal(mvarBranchCode, mvarAcNo, AuthoriseStatusEnum.NotInitialize)
            End If
            ObjdDailyTransactions = Nothing
            BranchOffLineLimit = New bOfflineLimits
            ' A per-account offline limit row takes precedence. Without one, the account type's
            ' limits are used.
            ans = BranchOffLineLimit.GetRecord(mvarAcNo)
            If ans Then
                OffLineBankLimit = BranchOffLineLimit.BankLimit
                OffLineBranchLimit = BranchOffLineLimit.BranchLimit
            Else
                OffLineBankLimit = Accounts.AccountType.OffLineBankLimit
                OffLineBranchLimit = Accounts.AccountType.OffLineBranchLimit
            End If
            BranchOffLineLimit = Nothing
            ' An account held at a branch other than the posting branch is treated as branch host,
            ' otherwise as bank host. This choice selects the formula used in IsValidForOffLine.
            If gBranchCode(mvarAcNo) <> mvarBranchCode Then
                HostID = CBSData.dCommon.HostEnum.eHostBranch
            Else
                HostID = CBSData.dCommon.HostEnum.eHostBank
            End If
            IsBranchOffLine = True
            Exit Function

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "IsBranchOffLine", g_modName))
        End Try
    End Function

    ''' <summary>
    ''' The branch comes from mvarAcNo through gBranchCode. The result is True only when that
    ''' branch's HO designated status is HODayBegin, and otherwise keeps the Boolean default False.
    ''' </summary>
    Public Function IsAccountBranchOffLine(ByRef iAcno As Double) As Boolean
        Dim objBranchMaster As New bBranchMaster
        Dim ans As Boolean
        Dim BranchStatus As BranchStatusEnum
        Try


            'Is this account's Branch offline
            Dim lngBranchCode As Integer
            lngBranchCode = gBranchCode(mvarAcNo)
            objBranchMaster = New bBranchMaster
            ans = objBranchMaster.GetRecord(lngBranchCode)
            ' If the branch row is missing, BranchStatus keeps its default enum value, and the
            ' outcome then depends on whether that value equals HODayBegin.
            If ans Then
                BranchStatus = objBranchMaster.HODesignatedStatus
            End If
            objBranchMaster = Nothing
            If BranchStatus = BranchStatusEnum.HODayBegin Then
                IsAccountBranchOffLine = True
            End If
        Catch ex As Exception
            ' Lookup failures are wrapped with the method and module names and rethrown, so the
            ' offline chain above stops with an exception instead of treating the branch as
            ' online.
            Throw LANVOVEXError(ex, "IsAccountBranchOffLine", g_modName)
        End Try
    End Function
End Class
