' Validates daily transactions against two concerns: offline limits when the account's branch is
' offline, and voucher-type-specific rules for term and recurring deposit accounts.
' IsValidForOffLine calls IsBranchOffLine, which calls IsAccountBranchOffLine and returns the
' pending offline total, both limits and the host side through ByRef arguments. IsValidForOffLine
' then works out an available balance from these values and compares it with the transaction
' amount. Failures and notices are added to the shared ErrorStr and WarningMessages strings as
' pipe-terminated entries, so callers read those strings after a False or True result.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns True when the account branch is online. When it is offline, returns True only if the
    ''' amount stays within the offline available balance. A debit over that balance returns False
    ''' with a warning that gives the shortfall.
    ''' </summary>
    Public Function IsValidForOffLine() As Boolean
        Const ProcName As String = "IsValidForOffLine"
        'EntryPoint
        Dim retValue As Boolean
        Try

            Dim iAcBal As Decimal
            Dim iAvailBal As Decimal
            Dim iOfflineLimit As Decimal
            Dim iOfflineBranchLimit As Decimal
            Dim PendOfflineTrnTotal As Decimal

            Dim iHostID As dCommon.HostEnum
            ' When the branch is online, retValue is set to True further down, so only offline
            ' branches go through the limit checks.
            retValue = IsBranchOffLine(PendOfflineTrnTotal, iOfflineLimit, iOfflineBranchLimit, iHostID)
            If retValue Then
                With myAccount.AccountMaster
                    ' Usable balance is clear balance minus frozen funds plus drawing power. For
                    ' example, 5000 - 1000 + 2000 gives 7000.
                    iAcBal = (.ClearBalance - .FreezingAmount) + .DrawingPower
                End With


                ' These four warnings always appear when the branch is offline, so the user sees
                ' the balance, both limits and the pending total, whether or not the check passes.
                WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0068"), VB6.Format(iAcBal, "##########0.00")) & "|"
                WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0069"), VB6.Format(iOfflineBranchLimit, "##########0.00")) & "|"
                WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0070"), VB6.Format(iOfflineLimit, "##########0.00")) & "|"
                WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0071"), VB6.Format(PendOfflineTrnTotal, "##########0.00")) & "|"

                ' The host value comes from IsBranchOffLine. It is eHostBank when the transaction
                ' branch differs from the account's branch, and eHostBranch otherwise.
                If iHostID = dCommon.HostEnum.eHostBranch Then
                    iAvailBal = iAcBal + PendOfflineTrnTotal
                    ' Example with balance 1000, pending 200, offline limit 500 and branch limit
                    ' 300: 1200 exceeds 800, so 700 is available. With 600 the total is not above
                    ' 800 but is above 300, so it is capped at 300. With 250 it is left unchanged.
                    If iAvailBal > iOfflineLimit + iOfflineBranchLimit Then
                        iAvailBal = iAvailBal - iOfflineLimit
                    ElseIf iAvailBal > iOfflineBranchLimit Then
                        iAvailBal = iOfflineBranchLimit
                    End If
                ElseIf iHostID = dCommon.HostEnum.eHostBank Then
                    ' Example with balance 1000, branch limit 300 and pending 200: this gives 900.
                    ' Offline limit 500 plus pending 200 is 700, which is below 900, so the result
                    ' is capped at 700.
                    iAvailBal = iAcBal - iOfflineBranchLimit + PendOfflineTrnTotal
                    If iOfflineLimit + PendOfflineTrnTotal < iAvailBal Then iAvailBal = iOfflineLimit + PendOfflineTrnTotal
                End If

                ' Only mvarCrDr values above 3 are checked against the limit; other values pass
                ' whatever the balance.
                If mvarCrDr > 3 Then
                    ' A tolerance of 0.001 keeps rounding noise from rejecting an amount that
                    ' equals the available balance.
                    If iAvailBal - mvarAmount < -1 * (0.001) Then
                        WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0072"), "Exceeding Offline Limit BY     " & VB6.Format(System.Math.Abs(iAvailBal - mvarAmount), "##########0.00")) & "|"
                        retValue = False
                        ' Exit Function returns the implicit function value, which is False here,
                        ' so the caller gets False.
                        Exit Function
                    End If
                End If
            End If
            retValue = True

            'ExitPoint

        Catch ex As Exception
            'ErrorPoint
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
        Return retValue
    End Function

    ''' <summary>
    ''' Returns True only when the account branch is offline and fills the four ByRef outputs. When
    ''' the branch is online it returns False and leaves the outputs unchanged.
    ''' </summary>
    Public Function IsBranchOffLine(ByRef PendingOffLineAmount As Decimal, ByRef OffLineBankLimit As Decimal, ByRef OffLineBranchLimit As Decimal, ByRef HostID As dCommon.HostEnum) As Boolean
        Const ProcName As String = "IsBranchOffLine"
        'EntryPoint
        Dim retValue As Boolean
        Dim impData As dDailytransactions = New dDailytransactions
        Dim myOffLimit As bOfflineLimits = New bOfflineLimits
        Dim isOffLimit As Boolean = False
        Try

            ' Exit Function returns the default False, so the outputs stay at whatever the caller
            ' passed in.
            If Not IsAccountBranchOffLine(mvarAcNo) Then retValue = False : Exit Function

            impData = New dDailytransactions
            ' The pending offline total starts with unauthorised offline transactions for this
            ' branch and account.
            PendingOffLineAmount = impData.GetPendingOffLineTrnTotal(mvarBranchCode, mvarAcNo, AuthoriseStatusEnum.Unauthorised)

            ' For any process type other than Present_Trn, authorised offline transactions are
            ' added as well. The offline check then counts both.
            If TrnProcessType <> TransProcessEnum.Present_Trn Then _
                PendingOffLineAmount = PendingOffLineAmount + impData.GetPendingOffLineTrnTotal(mvarBranchCode, mvarAcNo, AuthoriseStatusEnum.Authorised)
            impData = Nothing
            myOffLimit = New bOfflineLimits
            ' A per-account offline limit record, when found, overrides the limits defined on the
            ' account type.
            isOffLimit = myOffLimit.GetRecord(mvarAcNo)
            If (isOffLimit = True) Then
                OffLineBankLimit = myOffLimit.BankLimit
                OffLineBranchLimit = myOffLimit.BranchLimit
            Else
                OffLineBankLimit = myAccount.AccountType.OffLineBankLimit
                OffLineBranchLimit = myAccount.AccountType.OffLineBranchLimit
            End If


            myOffLimit = Nothing
            ' The host side depends only on whether the transaction branch matches the branch
            ' derived from the account number.
            If gBranchCode(mvarAcNo) <> mvarBranchCode Then HostID = dCommon.HostEnum.eHostBank Else HostID = dCommon.HostEnum.eHostBranch
            retValue = True
            'ExitPoint

        Catch ex As Exception
            'ErrorPoint
            Throw LANVOVEXError(ex, ProcName, g_modName)
        Finally
            impData = Nothing
            myOffLimit = Nothing
        End Try
        Return retValue
    End Function

    ''' <summary>
    ''' Returns True only when the account's branch record exists and allows posting at HO. A
    ''' missing branch record or disallowed posting returns False.
    ''' </summary>
    Public Function IsPostingAllowedInAccountBranch(ByRef iAcno As Double) As Boolean
        Const ProcName As String = "IsPostingAllowedInAccountBranch"
        'EntryPoint
        Dim retValue As Boolean
        Dim code As Integer
        Dim flag As Boolean
        Dim bbm As New bBranchMaster
        Dim brStatus As BranchStatusEnum = Nothing
        Try
            ' gBranchCode derives the branch code from the account number, as it does in the other
            ' methods of this class.
            code = gBranchCode(iAcno)
            bbm = New bBranchMaster
            flag = bbm.GetRecord(code)
            If flag = True Then
                ' Exit Function on the disallowed path returns the default False, which matches
                ' retValue.
                If bbm.AllowPostingAtHO = PostingStatusEnum.Allowed Then
                    retValue = True
                Else
                    retValue = False
                    Exit Function
                End If
            End If

            'ExitPoint

        Catch ex As Exception
            'ErrorPoint
            Throw LANVOVEXError(ex, ProcName, g_modName)
        Finally
            bbm = Nothing
        End Try
        Return retValue
    End Function

    ''' <summary>
    ''' Looks up the account's branch and asks the branch data layer whether it is offline.
    ''' IsBranchOffLine uses this result as its entry gate.
    ''' </summary>
    Public Function IsAccountBranchOffLine(ByRef iAcno As Double) As Boolean
        Const ProcName As String = "IsAccountBranchOffLine"
        'EntryPoint
        Dim retValue As Boolean
        Dim iBranchCode As Integer
        Dim cData As dBranchMaster
        Try

            ' For a Double, Nothing compares as zero, so account number 0 returns False without
            ' any lookup.
            If iAcno = Nothing Then
                Return False
            End If
            iBranchCode = gBranchCode(iAcno)
            cData = New dBranchMaster
            retValue = cData.IsAccountBranchOffLine(iBranchCode)

            'ExitPoint

        Catch ex As Exception
            'ErrorPoint
            Throw LANVOVEXError(ex, ProcName, g_modName)
        Finally
            cData = Nothing
        End Try
        Return retValue
    End Function

    'validating TD Deposit Sub account
    Private Function IsValidTermDepositAccount() As Boolean
        ' Checks deposit-related vouchers in two passes. The first applies per-type rules to the
        ' deposit record. The second accepts only the listed voucher types and validates interest
        ' and maturity distribution strings. Errors accumulate without stopping, so several
        ' messages can come back together.
        Const ProcName As String = "IsValidTermDepositAccount"
        'EntryPoint
        Dim retValue As Boolean
        Try
            ' The method starts from True, and any failing rule clears it. Later rules still run
            ' so that every error message is collected.
            retValue = True
            With myAccount
                Select Case VoucherType
                    Case VoucherTypesEnum.Term_Deposit_RD
                        ' A zero deposit number means no sub-account is selected, so none of the
                        ' deposit master rules can apply.
                        If DepositNumber = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0073") & "|"
                            retValue = False
                        Else
                            'RD deposit
                            Dim mul As Decimal

                            If _BankNature = BankNatureEnum.GraminBank Then

                                ' Under the GraminBank nature, an instalment dated the same day as
                                ' the deposit date and taken from the Recurring module is
                                ' rejected.
                                If DateDiff(DateInterval.Day, CDate(TrnDate), CDate(.DepositMaster.DepositDate)) = 0 Then
                                    If VoucherTakenFrom = ModuleTypesEnum.Recurring Then
                                        ErrorStr = ErrorStr & "can not deposit first instllment from cashier window" & "|"
                                        retValue = False
                                    End If
                                End If

                            End If
                            ' The deposit master's own instalment check runs first, and its error
                            ' text is copied into this class's ErrorStr.
                            If Not .DepositMaster.IsValidForRecurringInstalment Then
                                ErrorStr = ErrorStr & .DepositMaster.ErrorStr
                                retValue = False
                            Else
                                'Install multiplier
                                If .DepositMaster.InstallmentAmount <> 0 Then
                                    mul = mvarAmount / .DepositMaster.InstallmentAmount
                                End If
                                If .DepositMaster.LateInstallmentCharges <> 0 Then
                                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0074"), VB6.Format(.DepositMaster.LateInstallmentCharges, "##########0.00"))
                                End If
                                ' This only warns when maturity has passed and all due instalments
                                ' are already paid. It does not block the transaction.
                                If CDate(.DepositMaster.MaturityDate) <= CDate(mvarTrnDate) And .DepositMaster.DueInstallament = .DepositMaster.PaidInstallment Then
                                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0075") & "|"
                                End If
                                ' An amount below the instalment is rejected unless the account
                                ' type allows instalments to increase or decrease.
                                If mvarAmount < .DepositMaster.InstallmentAmount And Not .AccountType.InstallmentIncreaseDescrese = LiberalFlexibleEnum.YES Then
                                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0076"), CStr(.DepositMaster.InstallmentAmount)) & "|"
                                    retValue = False
                                Else
                                    ' A zero instalment is reported as an error here. This branch
                                    ' also stops the Mod below from running with a zero divisor.
                                    If .DepositMaster.InstallmentAmount = 0 Then
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0572") & "|"
                                        retValue = False
                                    ElseIf (mvarAmount Mod .DepositMaster.InstallmentAmount) <> 0 Then
                                        If .AccountType.InMultipleOfInstAmt = LiberalFlexibleEnum.YES Then
                                            ErrorStr = ErrorStr & " Entered Amount must be in multiple of " & .DepositMaster.InstallmentAmount.ToString("0.00") & "|"
                                            retValue = False
                                        End If
                                    End If
                                    ' Any amount different from the instalment, such as an
                                    ' accepted multiple, still produces a warning.
                                    If mvarAmount <> .DepositMaster.InstallmentAmount Then
                                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0077") & "|"
                                    End If
                                End If
                                If CDate(TrnDate) >= CDate(.DepositMaster.MaturityDate) Then
                                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0078"), VB6.Format(.DepositMaster.MaturityDate, "dd-MMM-yyyy")) & "|"
                                    If (mvarAmount + .DepositMaster.DepositAmount) > (CDec(.DepositMaster.DueInstallament) * .DepositMaster.InstallmentAmount) Then
                                    End If
                                End If
                                ' After maturity, total deposits may not exceed the period in
                                ' months times the instalment. For example, 12 × 500 = 6000, so
                                ' deposited 5800 plus 500 is rejected.
                                If CDate(mvarTrnDate) >= CDate(.DepositMaster.MaturityDate) And (.DepositMaster.DepositAmount + mvarAmount) > CDec(.DepositMaster.PeriodMonth) * .DepositMaster.InstallmentAmount Then
                                    retValue = False
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0079") & "|"
                                End If
                                If _BankNature = BankNatureEnum.VELBEBEX Then
                                    Dim m As Decimal = Nothing
                                    ' The cap depends on the frequency code: codes 0 and 1 use
                                    ' PeriodMonth, code 5 uses PeriodMonth/2 rounded up, and code
                                    ' 3 uses PeriodMonth/3 rounded up, each multiplied by the
                                    ' instalment. For example, 12 months at code 3 gives 4
                                    ' instalments.
                                    If .DepositMaster.InstallmentFrequency = 0 Or .DepositMaster.InstallmentFrequency = 1 Then
                                        m = (CDec(.DepositMaster.PeriodMonth) * .DepositMaster.InstallmentAmount)
                                    ElseIf .DepositMaster.InstallmentFrequency = 5 Then
                                        m = (System.Math.Ceiling(.DepositMaster.PeriodMonth / 2) * CDec(.DepositMaster.InstallmentAmount))
                                    ElseIf .DepositMaster.InstallmentFrequency = 3 Then
                                        m = (System.Math.Ceiling(.DepositMaster.PeriodMonth / 3) * CDec(.DepositMaster.InstallmentAmount))
                                    End If

                                    ' For any other frequency code, m stays zero and this cap is
                                    ' skipped.
                                    If m > 0 And (.DepositMaster.DepositAmount + mvarAmount) > m Then
                                        retValue = False
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0079") & "|"
                                    End If
                                End If
                            End If

                        End If
                    Case VoucherTypesEnum.Term_Deposit_Cash_Withdrawal, VoucherTypesEnum.Term_Deposit_Withdrawal_With_Int_Transfer_To_Sb
                        If DepositNumber = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0080") & "|"
                            retValue = False
                        Else
                            ' IsValidForPartWithdrawal reports its own errors, so only the result
                            ' flag is set here.
                            If Not IsValidForPartWithdrawal() Then
                                retValue = False
                            End If
                        End If
                    Case VoucherTypesEnum.Term_Deposit_Withdrawal_with_Interest_transfer_To_SB_TDS, VoucherTypesEnum.Cumulative_Deposits_Premature_Withdrawal_with_tds
                        If DepositNumber = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0080") & "|"
                            retValue = False
                        ' A matured deposit is rejected for these vouchers except when the
                        ' transaction is being deleted.
                        ElseIf .DepositMaster.Status = DepositStatusEnum.Matured And Not TrnProcessType = TransProcessEnum.Deletion Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0081") & "|"
                            retValue = False
                        End If

                    Case VoucherTypesEnum.Term_Deposit_Interest_Payment_With_TDS
                        If DepositNumber = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0080") & "|"
                            retValue = False
                        Else
                            If Not .DepositMaster.IsValidForInterestPayment(mvarAuto) Then
                                ErrorStr = ErrorStr & .DepositMaster.ErrorStr
                                retValue = False
                            Else
                                ' Payments may not exceed interest minus cumulative tax. With
                                ' interest 1000, tax 100 and 600 already paid, at most 300 more is
                                ' allowed.
                                If mvarAmount + .DepositMaster.InterestPaid > CDec(.DepositMaster.InterestAmount - .DepositMaster.CummulativeTax) Then
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0082") & "|"
                                    retValue = False
                                End If
                            End If
                        End If
                    Case VoucherTypesEnum.Term_Deposit_Interest_Payment
                        If DepositNumber = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0080") & "|"
                            retValue = False
                        Else
                            ' Interest payment without TDS uses the same part-withdrawal check as
                            ' cash withdrawal.
                            If Not IsValidForPartWithdrawal() Then
                                retValue = False
                            End If
                        End If
                    Case VoucherTypesEnum.Term_Deposit_Premature_Transfer_to_SB
                        If DepositNumber = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0080") & "|"
                            retValue = False
                        ElseIf .DepositMaster.Status = DepositStatusEnum.Matured And Not TrnProcessType = TransProcessEnum.Deletion Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0081") & "|"
                            retValue = False
                        End If
                    Case VoucherTypesEnum.Certificate_Of_Deposit_Premature_Withdrawal_with_tds
                        If DepositNumber = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0080") & "|"
                            retValue = False
                        ElseIf .DepositMaster.Status = DepositStatusEnum.Matured And Not TrnProcessType = TransProcessEnum.Deletion Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0081") & "|"
                            retValue = False
                        End If

                End Select

                ' This second pass acts as an allow-list. Every voucher type named in a Case
                ' passes, and any other type gets the Trn0047 error. Types handled in the first
                ' pass must also appear here, or they will be rejected.
                Select Case VoucherType
                    Case VoucherTypesEnum.Term_Deposit_Cash_Deposit, VoucherTypesEnum.Term_Deposit_RD, VoucherTypesEnum.Term_Deposit_Withdrawal_with_Interest_transfer_To_SB_TDS, _
                    VoucherTypesEnum.Term_Deposit_Cash_Withdrawal, VoucherTypesEnum.Term_Deposit_Interest_Payment_With_TDS, VoucherTypesEnum.Term_Deposit_Interest_Payment, VoucherTypesEnum.Certificate_Of_Deposit_Premature_Withdrawal_with_tds, VoucherTypesEnum.Term_Deposit_Premature_Transfer_to_SB, VoucherTypesEnum.Cumulative_DPT_Interest_Accrued
                    Case VoucherTypesEnum.Term_Deposit_Interest_Provision
                    Case VoucherTypesEnum.Term_Deposit_Transfer_Deposit
                    Case VoucherTypesEnum.Term_Deposit_Maturity_Transfer, VoucherTypesEnum.VchrDailyDeposit
                    Case VoucherTypesEnum.InterestPayment
                        ' The interest distribution string is checked with mode 1, but only when
                        ' the deposit pays interest, the process is not a modification and the
                        ' string is not blank.
                        If Accounts.DepositMaster.InterestPayment = LiberalFlexibleEnum.YES Then
                            If TrnProcessType <> TransProcessEnum.Modification Then
                                If Trim(TDIntDistributionStr) <> "" Then
                                    If Not IsValidIntMatDistributionPct(TDIntDistributionStr, 1) Then
                                        retValue = False
                                    End If
                                End If
                            End If
                        End If
                        ' The maturity distribution string is checked with mode 2 and skipped when
                        ' it is blank.
                        If Trim(TDMatDistributionStr) = "" Then Exit Select
                        If Not IsValidIntMatDistributionPct(TDMatDistributionStr, 2) Then
                            retValue = False
                        End If
                    Case VoucherTypesEnum.Cumulative_Deposite_Interest_Payment_with_tds
                    Case VoucherTypesEnum.Term_Deposit_Withdrawal_With_Int_Transfer_To_Sb
                    Case VoucherTypesEnum.Cumulative_Deposits_Premature_Withdrawal_with_tds
                    Case VoucherTypesEnum.Term_Deposit_Renewal
                    Case VoucherTypesEnum.TransferVoucher
                    Case VoucherTypesEnum.MIS_Deposits_Premature_Withdrawal_with_tds

                    Case Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0047") & "|"
                        retValue = False
                End Select
            End With
            'ExitPoint

        Catch ex As Exception
            'ErrorPoint
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
        ' This reports the combined result of both passes. Details are in ErrorStr and
        ' WarningMessages.
        Return retValue
    End Function

End Class
