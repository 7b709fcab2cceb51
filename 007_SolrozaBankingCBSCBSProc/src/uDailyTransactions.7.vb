' Validates term-deposit vouchers and debit postings for the daily-transaction business class, and
' reports problems by appending "|"-terminated messages to the shared ErrorStr, with non-blocking
' notices going to WarningMessages. IsValidTermDepositAccount runs deposit-specific checks chosen
' by VoucherType, which rely on Accounts.DepositMaster and on IsValidForPartWithdrawal. A second
' pass over the voucher type accepts a fixed set of types and runs the interest and maturity
' distribution checks in IsValidIntMatDistributionPct. IsValidDebits applies account-level gates
' and then hands off by CrDr to the cash, clearing or transfer debit checks. Accounts,
' VoucherType, DepositNumber and mvarAmount must be loaded before any of these run.
#Region " Imports "
Imports System.data
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Functions.GeneralFunctions
#End Region

Partial Public Class uDailyTransactions
    Inherits BusinessCommon


#Region " Private Variables "

    Private c As Boolean

#Region " Object References "

#End Region

#End Region

#Region " Private Methods "


    ''' <summary>
    ''' Returns True only if no check cleared blnNoError. Every message is appended to ErrorStr, and
    ''' warnings go to WarningMessages. An exception is caught and swallowed before the return value
    ''' is assigned, so the function then returns the Boolean default, False, and adds no message.
    ''' </summary>
    Private Function IsValidTermDepositAccount() As Boolean
        Try
            Dim jj As Decimal
            Dim blnNoError As Boolean


            ' Each failing check only clears this flag, so later checks still run and every
            ' message is gathered in one pass.
            blnNoError = True

            With Accounts
                ' The first pass applies rules specific to each deposit kind. Voucher types not
                ' listed here skip straight to the second pass.
                Select Case VoucherType
                    Case VoucherTypesEnum.RDInstallment 'RDI     
                        ' A deposit number of zero means no deposit is selected, and every deposit
                        ' case below rejects it with the same message.
                        If DepositNumber = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0073") & "|"
                            blnNoError = False
                        Else
                            ' Recurring-instalment eligibility is decided by DepositMaster, and
                            ' its own ErrorStr is appended as it stands.
                            If Not .DepositMaster.IsValidForRecurringInstalment Then
                                ErrorStr = ErrorStr & .DepositMaster.ErrorStr
                                blnNoError = False
                            Else
                                ' This guard avoids dividing by zero when the deposit has no
                                ' instalment amount set.
                                If .DepositMaster.InstallmentAmount <> 0 Then
                                    jj = mvarAmount / .DepositMaster.InstallmentAmount
                                End If
                                ' Outstanding late-instalment charges produce only a warning,
                                ' shown with two decimals.
                                If .DepositMaster.LateInstallmentCharges <> 0 Then
                                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0074"), VB6.Format(.DepositMaster.LateInstallmentCharges, "##########0.00")) & "|"

                                End If 'Signed Late Installment

                                'Signed Maturity date
                                If CDate(.DepositMaster.MaturityDate) <= CDate(mvarTrnDate) And .DepositMaster.DueInstallament = .DepositMaster.PaidInstallment Then
                                    ' This is reached when the maturity date is on or before the
                                    ' transaction date and the due and paid instalment counts are
                                    ' equal. It is a warning, not an error.
                                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0075") & "|"
                                End If

                                ' On or after maturity, a warning showing the maturity date as
                                ' dd-MMM-yyyy is added.
                                If CDate(TrnDate) >= CDate(.DepositMaster.MaturityDate) Then
                                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0078"), VB6.Format(.DepositMaster.MaturityDate, "dd-MMM-yyyy")) & "|"
                                    ' This warns when the deposit would exceed its full schedule.
                                    ' Example: 12 due instalments of 500 give 6000; a balance of
                                    ' 5500 plus an amount of 1000 makes 6500, which is over 6000,
                                    ' so Trn0487 is added.
                                    If mvarAmount + .DepositMaster.DepositAmount > .DepositMaster.DueInstallament * .DepositMaster.InstallmentAmount Then
                                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0487") & "|"

                                    End If
                                End If
                            End If
                        End If
                    ' Both types are checked by IsValidForPartWithdrawal, which writes its own
                    ' messages to ErrorStr.
                    Case VoucherTypesEnum.FixedDeposit, VoucherTypesEnum.vchFixedDepositPartWithdrawal
                        If DepositNumber = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0073") & "|"
                            blnNoError = False
                        Else
                            If Not IsValidForPartWithdrawal() Then
                                blnNoError = False
                            End If 'PartWithdrawal
                        End If

                    Case VoucherTypesEnum.vchFixedDepositInstalment, VoucherTypesEnum.vchFixedDepositInstalmentPartWithdrawal 'FDI 
                        If DepositNumber = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0073") & "|"
                            blnNoError = False
                        Else
                            ' A closed deposit is rejected unless the transaction is processed as
                            ' an instruction.
                            If .DepositMaster.Status = DepositClosureENum.dpsTDClosed And TrnProcessType <> TransProcessEnum.prcInstruction Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0081") & "|"
                                blnNoError = False
                            End If
                        End If
                    ' For maturity interest, the amount plus interest already paid must equal
                    ' interest less cumulative tax exactly.
                    Case VoucherTypesEnum.vchDepositMaturity
                        If DepositNumber = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0073") & "|"
                            blnNoError = False
                        Else
                            If Not .DepositMaster.IsValidForInterestPayment(mvarAuto) Then
                                ErrorStr = ErrorStr & .DepositMaster.ErrorStr
                                blnNoError = False
                            Else
                                ' Example: interest 1200, tax 120 and paid 300 require an amount
                                ' of 780. An amount of 800 gives Trn0082, while 700 gives Trn0083.
                                If mvarAmount + .DepositMaster.InterestPaid > .DepositMaster.InterestAmount - .DepositMaster.CummulativeTax Then
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0082") & "|"
                                    blnNoError = False
                                ElseIf mvarAmount + .DepositMaster.InterestPaid < .DepositMaster.InterestAmount - .DepositMaster.CummulativeTax Then
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0083") & "|"
                                    blnNoError = False
                                End If
                            End If
                        End If
                    ' This type uses the same part-withdrawal rules as the fixed-deposit case
                    ' above.
                    Case VoucherTypesEnum.vchFixedDepositPartWithdrawalC 'FDP
                        If DepositNumber = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0073") & "|"
                            blnNoError = False
                        Else
                            If Not IsValidForPartWithdrawal() Then
                                blnNoError = False
                            End If 'PartWithdrawal

                        End If
                    ' As with instalment deposits, a closed deposit is refused unless the
                    ' transaction comes from an instruction.
                    Case VoucherTypesEnum.vchRecurringDepositPartWithdrawal
                        If DepositNumber = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0073") & "|"
                            blnNoError = False
                        Else
                            If .DepositMaster.Status = DepositClosureENum.dpsTDClosed And TrnProcessType <> TransProcessEnum.prcInstruction Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0081") & "|"
                                blnNoError = False
                            End If
                        End If
                    ' This applies the same closed-deposit rule to cumulative deposit withdrawals.
                    Case VoucherTypesEnum.vchCumulativeDepositWithdrawal
                        If DepositNumber = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0073") & "|"
                            blnNoError = False
                        Else
                            If .DepositMaster.Status = DepositClosureENum.dpsTDClosed And TrnProcessType <> TransProcessEnum.prcInstruction Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0081") & "|"
                                blnNoError = False
                            End If
                        End If
                End Select
                ' The second pass works as an allow-list. Listed types pass with no further check,
                ' and any other voucher type gets Trn0047 and fails, even when the first pass
                ' accepted it.
                Select Case VoucherType
                    Case VoucherTypesEnum.FixedDeposit, VoucherTypesEnum.RDInstallment, VoucherTypesEnum.vchFixedDepositInstalment _
                    , VoucherTypesEnum.vchDepositMaturity, VoucherTypesEnum.vchCumulativeDeposit, VoucherTypesEnum.vchFixedDepositPartWithdrawalC _
                    , VoucherTypesEnum.vchRecurringDepositPartWithdrawal, VoucherTypesEnum.vchCumulativeDepositWithdrawal _
                    , VoucherTypesEnum.vchCashDepositMachineDeposits

                    Case VoucherTypesEnum.vchInterestPayable

                    Case VoucherTypesEnum.vchLnDepIntersetPayable

                    Case VoucherTypesEnum.vchInterestTDS

                    Case VoucherTypesEnum.InterestPayment

                        ' The interest split is checked only when the deposit's InterestPayment is
                        ' 1 and a split string is present. Blank strings are skipped here, so the
                        ' blank-input branch of IsValidIntMatDistributionPct is not reached from
                        ' this path.
                        If Accounts.DepositMaster.InterestPayment = 1 Then
                            If Trim(TDIntDistributionStr) <> "" Then
                                If Not IsValidIntMatDistributionPct(TDIntDistributionStr, 1) Then
                                    blnNoError = False
                                End If
                            End If
                        End If
                        ' The maturity split is checked whenever a string is supplied, whatever
                        ' the interest-payment setting.
                        If Trim(TDMatDistributionStr) <> "" Then
                            If Not IsValidIntMatDistributionPct(TDMatDistributionStr, 2) Then
                                blnNoError = False
                            End If
                        End If

                    Case VoucherTypesEnum.vchMoneyBackPayment

                    Case Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0047") & "|"
                        blnNoError = False
                End Select

            End With

            ' The return value is set only here, after both passes have completed.
            IsValidTermDepositAccount = blnNoError

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' pStr holds entries of the form account^percent, each ended by "|". ChkForInt selects the
    ''' interest-split messages when it is 1 and the maturity-split messages when it is 2. The
    ''' function checks that every account exists, that no account repeats, that at least one
    ''' non-zero account is given, and that the percentages total 100 or less.
    ''' </summary>
    Private Function IsValidIntMatDistributionPct(ByVal pStr As String, ByVal ChkForInt As Byte) As Boolean
        Try
            Dim aStr1 As Object
            Dim aStr2 As Object
            Dim ii As Short
            Dim jj As Short
            Dim dblAcno As Double
            Dim blntotApplicable As Boolean
            Dim TotPct As Short
            Dim m_Accounts As bAccounts

            m_Accounts = New bAccounts

            IsValidIntMatDistributionPct = True

            ' A blank string is an error, and the message wording depends on ChkForInt.
            If Trim(pStr) = "" Then

                If ChkForInt = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0084") & "|"
                ElseIf ChkForInt = 2 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0085") & "|"
                End If
                IsValidIntMatDistributionPct = False
            Else
                ' A fresh instance replaces the one created above and is used for every lookup in
                ' the loop.
                m_Accounts = New bAccounts
                aStr1 = Split(pStr, "|")

                ' The loop stops at UBound - 1, so the empty piece after the trailing "|" is
                ' ignored. Example: "101^60|102^40|" splits into three pieces, and only the first
                ' two are examined.
                For ii = 0 To UBound(aStr1) - 1
                    aStr2 = Split((aStr1(ii)), "^")
                    ' The account text is converted implicitly to Double. Non-numeric text throws,
                    ' and the Catch below then returns False.
                    dblAcno = aStr2(0)
                    ' Rows with account zero are skipped entirely, so they add nothing to the
                    ' total and do not count as an applicable entry.
                    If dblAcno = 0 Then
                        GoTo nextInstr3
                    End If
                    blntotApplicable = True
                    ' The percentage is added before the account lookup, so a row whose account
                    ' fails the lookup still counts toward the total.
                    TotPct += aStr2(1)

                    ' If the account record cannot be fetched, a message is added containing the
                    ' account number and the lookup's own error text.
                    If Not m_Accounts.GetRecord(dblAcno, Nothing, 0, 0, True, True) Then

                        If ChkForInt = 1 Then
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0087"), dblAcno, m_Accounts.ErrorStr) & "|"

                        Else
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0088"), dblAcno, m_Accounts.ErrorStr) & "|"

                        End If
                        IsValidIntMatDistributionPct = False
                        GoTo nextInstr3
                    End If

nextInstr3:
                Next

                ' This is a pairwise duplicate scan in which each row is compared with every later
                ' row. Example: with accounts A, B, A, row 0 matches row 2 and one Trn0089 message
                ' is added.
                For ii = 0 To UBound(aStr1) - 1
                    aStr2 = Split((aStr1(ii)), "^")
                    dblAcno = aStr2(0)

                    ' Zero or negative account numbers are not checked for duplicates.
                    If dblAcno = 0 Or aStr2(0) <= 0 Then
                        GoTo NextSrl2
                    End If
                    For jj = ii + 1 To UBound(aStr1) - 1
                        aStr2 = Split((aStr1(jj)), "^")

                        If jj <> ii Then
                            If dblAcno = aStr2(0) Then
                                IsValidIntMatDistributionPct = False
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0089"), dblAcno) & "|"


                            End If
                        End If
                    Next

NextSrl2:
                Next

                ' A total above 100 fails, and exactly 100 or less passes. Example: 60 + 50 = 110,
                ' so the message is built from several resource pieces ending with the total.
                If TotPct > 100 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0090")
                    If ChkForInt = 1 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0091")
                    ElseIf ChkForInt = 2 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0092")
                    End If
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0093")
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0094"), TotPct)
                    IsValidIntMatDistributionPct = False
                ElseIf Not blntotApplicable Then
                    If ChkForInt = 1 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0488") & "|"
                    ElseIf ChkForInt = 2 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0489") & "|"
                    End If
                    IsValidIntMatDistributionPct = False

                End If

            End If

            m_Accounts = Nothing
            Exit Function


        Catch ex As Exception
            ' Any conversion or lookup exception makes the result False without adding a message.
            IsValidIntMatDistributionPct = False
        End Try
    End Function


    ''' <summary>
    ''' Checks a deposit part-withdrawal in two stages. DepositMaster's own eligibility test comes
    ''' first, followed by the product limits read for the account type, branch and currency derived
    ''' from mvarAcNo. If that product record cannot be read, no limit is applied and the result
    ''' stays True.
    ''' </summary>
    Private Function IsValidForPartWithdrawal() As Boolean
        Try
            Dim m_AccountType As New bAccountTypeBr
            Dim aNawalog As Boolean
            Dim bNawalog As Boolean
            Dim cNawalog As Decimal


            bNawalog = True
            If Not Accounts.DepositMaster.IsValidForPartWithdrawal(Accounts.CurrencyCode) Then
                ErrorStr = ErrorStr & Accounts.DepositMaster.ErrorStr
                bNawalog = False
            Else
                m_AccountType = New bAccountTypeBr
                With m_AccountType
                    ' gAccountType and gBranchCode take their values from the account number, and
                    ' together with the currency they select the product record.
                    aNawalog = .GetRecord(gAccountType(mvarAcNo), gBranchCode(mvarAcNo), Accounts.CurrencyCode)
                    If aNawalog Then
                        ' An amount below the product's minimum withdrawal is rejected, but the
                        ' later limit checks still run.
                        If mvarAmount < .MinAmountWithdrawal Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0095") & "|"
                            bNawalog = False
                        End If
                        If .MaxAmountPartWithdrawal <> 0 Then
                            ' The remaining allowance is the floored percentage of the deposit
                            ' minus what has already been withdrawn. Example: a deposit of 10000
                            ' at 50% with 2000 withdrawn gives 5000 - 2000 = 3000, so an amount of
                            ' 3500 fails.
                            cNawalog = Int((Accounts.DepositMaster.DepositAmount * .MaxAmountPartWithdrawal) / 100) - Accounts.DepositMaster.PartWithdrawal
                            If mvarAmount > cNawalog Then
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0096"), Trim(VB6.Format(cNawalog, "##########0.00"))) & "|"
                                bNawalog = False

                            End If

                        End If
                        ' The amount above the minimum must be a whole number of multiples.
                        ' Example: minimum 1000 and multiple 500 allow 2500, because 1500 / 500 =
                        ' 3, but reject 2600, because 1600 / 500 = 3.2.
                        If .InMultipleOfAmount <> 0 Then

                            If .InMultipleOfAmount < 1 Then
                                ' For a multiple below one, such as 0.5, both sides are scaled by
                                ' 100 before dividing.
                                cNawalog = ((mvarAmount - .MinAmountWithdrawal) * 100) / (.InMultipleOfAmount * 100)
                            Else
                                cNawalog = (mvarAmount - .MinAmountWithdrawal) / .InMultipleOfAmount
                            End If
                            If cNawalog - Fix(cNawalog) <> 0 Then
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0097"), Trim(VB6.Format(.InMultipleOfAmount, "##########0.00"))) & "|"

                                bNawalog = False
                            End If

                        End If
                    End If
                End With
                m_AccountType = Nothing
            End If

            IsValidForPartWithdrawal = bNawalog

        Catch ex As Exception
            ' Exceptions are wrapped with the method name and rethrown, so the caller sees the
            ' failure rather than a False result.
            Throw LANVOVEXError(ex, "IsValidForPartWithdrawal", g_modName)

        End Try

    End Function

    ''' <summary>
    ''' Runs the account-level debit gates in a fixed order, and the first hard failure exits with
    ''' False. It then delegates to the cash, clearing or transfer check chosen by CrDr. A CrDr
    ''' value matching none of those cases keeps the True result from the gates.
    ''' </summary>
    Private Function IsValidDebits() As Boolean
        Dim BankNature As Short = 0
        Dim cDailyTrn As Solroza.Banking.CBS.CBSData.dDailytransactions

        Try

            IsValidDebits = True
            If Accounts.BaseType = TypeOfProductEnum.InsuranceAc Then
                ' A debit on an expired insurance account is refused when the product forbids it.
                ' No message is added here.
                If isInsuranceExpired(AcNo, BranchCode) Then
                    If Not isDrTrnAllowedAfterInsExp(Accounts.AcType, Accounts.CurrencyCode) Then
                        IsValidDebits = False
                        Exit Function
                    End If
                End If
            End If
            ' The bank nature decides which of the bank-specific checks below apply.
            BankNature = getBankNature


            'Check for Inspection for all the accounts of a customer
            If BankNature = BankConstantEnum.SBAnkConstants.bnkSellanix Then
                Dim WorkingDate As Object

                WorkingDate = FetchWorkingDate(Accounts.BranchCode)
                Dim objInspectionTran As New bInspectionTransaction
                ' The inspection and valuation findings only append text to ErrorStr. They do not
                ' change the result.
                If objInspectionTran.GetInspectionStatus(WorkingDate, Accounts.CustomerNumber) Then
                    ErrorStr &= "Inspection Status is Negative in Some of the A/c for Customer " & Accounts.CustomerNumber
                End If
                If objInspectionTran.CheckValuationDateExpire(WorkingDate, Accounts.AcNo) Then
                    ErrorStr &= "Security Valuation is Due for Some Security "
                End If

                objInspectionTran = Nothing

            End If
            ' For the listed bank natures, general-ledger accounts accept debits only when
            ' TrnAllow is 0 or 2.
            If BankNature = BankConstantEnum.SBAnkConstants.bnkSellanix OrElse BankNature = BankConstantEnum.SBAnkConstants.bnkFields OrElse BankNature = BankConstantEnum.SBAnkConstants.bnkZenvifen OrElse BankNature = BankConstantEnum.SBAnkConstants.bnkTelvobex OrElse BankNature = BankConstantEnum.SBAnkConstants.bnkHealth Then
                If Accounts.BaseType = BaseTypeEnum.GeneralLedgerAccount Then
                    If Accounts.GLPL.TrnAllow <> 0 AndAlso Accounts.GLPL.TrnAllow <> 2 Then

                        ErrorStr = ErrorStr & "Debit entry not allowed in this account|"
                        IsValidDebits = False
                        Exit Function
                    End If
                End If
            End If
            ' Products that require a thanks-letter acknowledgement block debits until the letter
            ' is recorded as received.
            If Accounts.AccountType.ThanksLetterAckReq = 1 Then
                If Accounts.AccountMaster.LetterReceived = 0 Then
                    ErrorStr &= "Thanks, Letter Acknowledgement not Received.|"
                    IsValidDebits = False
                    Exit Function
                End If
            End If
            ' The withdrawal-limit checks run only when CrDr is greater than Credit, and only for
            ' accounts whose base type is BaseSB or BaseCA.
            If CrDr > TransactionNatureEnum.Credit Then
                'chk the minimum limit for individual withdrawal limit
                If Accounts.BaseType = BaseTypeEnum.BaseSB OrElse Accounts.BaseType = BaseTypeEnum.BaseCA Then
                    ' This rejects amounts below a positive DailyWithLimit. A limit of zero
                    ' disables the check.
                    If Accounts.AccountMaster.DailyWithLimit > 0 AndAlso mvarAmount < Accounts.AccountMaster.DailyWithLimit Then
                        ErrorStr &= "Transaction amount less than party's daily withdrawal limit."
                        cDailyTrn = Nothing
                        IsValidDebits = False
                        Exit Function
                    End If
                    If Accounts.AccountMaster.WeeklyWithLimit > 0 Then
                        cDailyTrn = New Solroza.Banking.CBS.CBSData.dDailytransactions
                        ' Today's debits are fetched for the account and added to this amount.
                        ' Example: a limit of 50000, today's debits of 45000 and an amount of 6000
                        ' give 51000, which fails.
                        If (mvarAmount + (cDailyTrn.GetTodaysDebit(CLng(Accounts.AcNo)))) > Accounts.AccountMaster.WeeklyWithLimit Then
                            ErrorStr &= "Transaction amount more than party's max withdrawal limit."
                            cDailyTrn = Nothing
                            IsValidDebits = False
                            Exit Function
                        End If
                    End If
                End If
            End If
            ' The channel-specific checks decide the final result once all the gates above have
            ' passed.
            Select Case CrDr
                Case TransactionNatureEnum.Cash 'CASH
                    IsValidDebits = IsValidDebitsCash()
                Case TransactionNatureEnum.Clearing 'CLEARING
                    IsValidDebits = IsValidDebitsClearing()
                Case TransactionNatureEnum.Transfer 'TRANSFER
                    IsValidDebits = IsValidDebitsTransfer()
            End Select

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDebits", g_modName)
        Finally
            ' Releases the data object on every path out of the method, including an exit after an
            ' exception.
            cDailyTrn = Nothing
        End Try

    End Function

#End Region

End Class
