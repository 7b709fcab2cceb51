' Validates and approves standing instructions (SIs) on the partial bStandingInstruction class,
' using account, currency-parameter, constituent-bank and charge lookups. IsValid checks the
' fields already set on the object against the SI branch's working date and the loaded credit and
' debit accounts. It gathers every failure into ErrorStr as "|"-separated messages, and returns
' early only when a later check could not run. Pass reloads the record by Code, applies the
' operator/supervisor rule and updates the last correction batch. It can post creation-charge
' entries, and then saves the record through InsertUpdateRecord with blnPass raised for that call
' only.
Imports System.Configuration
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums.EnumCharges

Partial Public Class bStandingInstruction : Inherits BusinessCommon

#Region " Declarations "
#End Region
#Region "Validation"
    ''' <summary>
    ''' Returns True only if no rule failed. Most failures set IsValid to False and let the checks
    ''' go on, so one call can report several problems. The early exits happen when the branch,
    ''' credit account, debit account or a locker rule makes later checks meaningless. Besides
    ''' validating, it sets the name, currency and alpha-code properties of both accounts from the
    ''' loaded records.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            ' The bank nature is read once here and decides the debit-account exceptions, the
            ' minimum-balance exception, the cross-branch rule, the currency rule and the
            ' creation-charge rule further down.
            Dim BankNature As BankNatureEnum = GetBankNature()
            ' ErrorStr starts empty on each call, so messages from an earlier validation do not
            ' carry over.
            ErrorStr = ""
            IsValid = True

            Dim SICreditAcc As bAccounts
            Dim SIDebitAcc As bAccounts
            Dim bResult As Boolean
            Dim sDrCur As String
            Dim sCrCur As String ' the SI credit account must be of the same currency as the SI source account
            ' The cached names are cleared first, so an account that fails to load leaves an empty
            ' name and not the name from a previous call.
            mvarCrAcName = ""
            mvarDrAcName = ""
            mvarRemBrName = ""

            sDrCur = ""
            sCrCur = ""
            ' A branch code is needed to fetch the working date, so validation cannot go on
            ' without one.
            If mvarBranchCode = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0836") & "|"
                IsValid = False
                Exit Function
            End If
            Dim dtWD As Object
            ' The SI branch's working date is the lower bound for both the expiry date and the
            ' next maturity date.
            dtWD = FetchWorkingDate(mvarBranchCode)
            'Expiry date must not be less than the working date, or the SI will expire immediately after creation.
            If IsDateNull(mvarExpiryDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1344") & "|"
                IsValid = False
            ElseIf CDate(mvarExpiryDate) < CDate(dtWD) Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1345") & "|"
            End If
            ' A missing Credit To choice is reported, but the checks continue.
            If mvarCreditTO = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1346") & "|"
                IsValid = False
            End If
            ' Every credit-side rule and the branch comparison need the credit account number, so
            ' a zero number ends validation here.
            If mvarCreditAcno = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1347") & "|"
                IsValid = False
                Exit Function
            End If

            ' For Credit To 2 no credit account is loaded. sCrCur then stays empty, and the
            ' currency comparison further down is skipped.
            If mvarCreditTO <> 2 Then
                SICreditAcc = New bAccounts
                ' When a deposit number is given, the two-argument GetRecord also fills
                ' DepositMaster, which the recurring-deposit checks below read.
                If mvarDepositNumber = 0 Then
                    bResult = SICreditAcc.GetRecord(mvarCreditAcno)
                Else
                    'Populate the deposit properties
                    bResult = SICreditAcc.GetRecord(mvarCreditAcno, mvarDepositNumber)
                End If
                If bResult Then
                    'Locker
                    If SICreditAcc.BaseType = BaseTypeEnum.Locker Then
                        ' A locker credit account must be either allotted or operative. Any other
                        ' status stops validation immediately, with a literal message.
                        If SICreditAcc.LockerAccount.Status <> bLockerAccount.eLockerAcStatus.eAlloted And _
                            SICreditAcc.LockerAccount.Status <> bLockerAccount.eLockerAcStatus.eOperative Then
                            IsValid = False
                            ErrorStr &= "Locker Is Not Alloted To SI Credit Account."
                            Exit Function
                        End If
                    End If
                    ' Currency, alpha code and name are captured before IsValidAccount is tested,
                    ' so they are filled even when the account turns out to be invalid.
                    sCrCur = SICreditAcc.CurrencyCode
                    CrAcAlpha = SICreditAcc.AccountType.AlphaCode
                    CrAcCurrency = sCrCur
                    mvarCrAcName = SICreditAcc.Name
                    If SICreditAcc.IsValidAccount Then
                        ' Each Credit To value sets its own rule for the credit account's base
                        ' type and, for GL accounts, its AccountNature. Case 2 has no rule, and
                        ' values outside 1 to 5 pass unchecked.
                        Select Case mvarCreditTO
                            '1 = credit to Constituent A/c
                            '2 = hold for clearance
                            '3 = pay to third Party
                            '4 = Transfer to Standing Instruction
                            Case 1 'If "Constituent Ac" is selected
                                ' A constituent credit must not go to a GL account. A deposit
                                ' credit must carry a deposit number and must belong to a
                                ' recurring scheme nature "R".
                                If SICreditAcc.BaseType = BaseTypeEnum.GLPL Then
                                    ' "An SI cannot be credited to a GL Account. Please Select another Credit To Account."
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1348") & "|"
                                    IsValid = False
                                ElseIf SICreditAcc.BaseType = BaseTypeEnum.Deposit Then
                                    If mvarDepositNumber = 0 Then IsValid = False : ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0180") & "|"
                                    'Please specify Deposit Number for the selected deposit account"
                                    If SICreditAcc.SchemeNature <> "R" Then
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1349") & "|"
                                        ' "SI Credit Account number must be for Deposit Recurring Scheme Type only"
                                        IsValid = False
                                    End If
                                    If SICreditAcc.SchemeNature = "R" Then
                                        If SICreditAcc.DepositMaster.Status = DepositStatusEnum.PreMatured Then
                                            IsValid = False
                                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0182") & "|"
                                            ' "SI Credit Account number of the selected deposit account has been premature."
                                        End If
                                        ' For a fixed amount (mvarFixedVariable 1), a positive
                                        ' amount cannot feed a recurring deposit whose installment
                                        ' is zero.
                                        If mvarFixedVariable = 1 And SICreditAcc.DepositMaster.InstallmentAmount = 0 And mvarAmount > 0 Then
                                            IsValid = False
                                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1350"), VB6.Format(SICreditAcc.DepositMaster.InstallmentAmount, "0.00")) & "|"
                                        End If
                                        ' The Mod is evaluated only when the installment is
                                        ' nonzero. Example: with an installment of 500, an amount
                                        ' of 1500 leaves 0 and passes, while 1200 leaves 200 and
                                        ' fails, with the message formatted as "500.00".
                                        If mvarFixedVariable = 1 And SICreditAcc.DepositMaster.InstallmentAmount <> 0 AndAlso mvarAmount Mod SICreditAcc.DepositMaster.InstallmentAmount <> 0 Then
                                            IsValid = False
                                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1350"), VB6.Format(SICreditAcc.DepositMaster.InstallmentAmount, "0.00")) & "|"
                                        End If
                                    End If
                                End If

                            Case 3 'If "Third Party A/c" is selected
                                ' A third-party credit must be a GL account with AccountNature 5.
                                ' A non-GL account adds both a literal message and Msg1351.
                                If SICreditAcc.BaseType = BaseTypeEnum.GLPL Then
                                    If SICreditAcc.GLPL.AccountNature <> 5 Then
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1352") & "|"
                                        IsValid = False
                                    End If
                                Else
                                    ErrorStr = ErrorStr & " - SI Credit Account Number must be of GLPL type|"
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1351") & "|"
                                    IsValid = False
                                End If
                            Case 5
                                ' Credit To 5 needs a GL account with AccountNature 2, and a
                                ' non-GL account is rejected.
                                If SICreditAcc.BaseType = BaseTypeEnum.GLPL Then
                                    If SICreditAcc.GLPL.AccountNature <> 2 Then
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1353") & "|"
                                        IsValid = False
                                    End If
                                Else
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1351") & "|"
                                    IsValid = False
                                End If
                            Case 2 'If "Hold For Clearance" is selected

                            Case 4 'Standing instruction 
                                ' Credit To 4 needs a GL account with AccountNature 8.
                                If SICreditAcc.BaseType <> BaseTypeEnum.GLPL Then
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1351") & "|"
                                    IsValid = False
                                Else
                                    If SICreditAcc.GLPL.AccountNature <> 8 Then
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1354") & "|"
                                        IsValid = False
                                    End If
                                End If
                        End Select
                    Else
                        ' When the account exists but IsValidAccount is False, the account
                        ' object's own ErrorStr explains why.
                        IsValid = False
                        ErrorStr = ErrorStr & SICreditAcc.ErrorStr & "|"
                    End If
                Else
                    ' A credit account number that does not load ends validation, because the
                    ' later checks would compare against an empty record.
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1355") & "|"
                    IsValid = False
                    Exit Function
                End If
                SICreditAcc = Nothing
            End If

            'NextMaturityDate Should be Greater than Working Date
            If IsDateNull(mvarNextMaturityDate) Then
                ' A missing next maturity date is reported here, and the date range checks below
                ' are skipped for it.
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1356") & "|"
                IsValid = False
            End If
            ' When both dates are present, the next maturity date must fall between the working
            ' date and the expiry date, both inclusive. Example: with a working date of the 10th
            ' and expiry on the 30th, the 10th and the 30th pass, and the 9th and the 31st fail.
            If Not IsDateNull(mvarExpiryDate) Then
                If Not IsDateNull(mvarNextMaturityDate) Then
                    If CDate(mvarNextMaturityDate) < CDate(dtWD) Then
                        IsValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1357") & "|"
                    End If

                    'The next maturity date must not be after the SI Expiry Date
                    If CDate(mvarNextMaturityDate) > CDate(mvarExpiryDate) Then
                        IsValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1358") & "|"
                    End If

                End If
            End If

            'Error message if SI Debit A/c no. is given as 0
            If mvarDebitAcno = 0 Then
                ' A zero debit account is reported and validation continues. A negative number
                ' gets neither this message nor a lookup.
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1359") & "|"
                IsValid = False
            End If
            If mvarDebitAcno > 0 Then
                SIDebitAcc = New bAccounts
                ' A debit account number that does not load ends validation.
                If Not SIDebitAcc.GetRecord(mvarDebitAcno) Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1360") & "|"
                    Exit Function
                Else
                    ' Lockers can never be debited, whatever the bank nature.
                    If SIDebitAcc.BaseType = BaseTypeEnum.Locker Then
                        IsValid = False
                        ErrorStr &= "SI Debit A/c can not be Locker Type. |"
                        Exit Function
                    End If
                    ' The debit currency feeds both the currency match and the creation-charge P&L
                    ' check below.
                    sDrCur = SIDebitAcc.CurrencyCode
                    DrAcCurrency = sDrCur
                    DrAcAlpha = SIDebitAcc.AccountType.AlphaCode
                    mvarDrAcName = SIDebitAcc.Name
                    If SIDebitAcc.IsValidAccount Then
                        ' The empty branches are deliberate passes. IXVIVEX and ELLELIA may debit
                        ' a deposit whose scheme nature is "D", and ELLELIA may also debit a GL
                        ' account. Every other GL or deposit debit is rejected.
                        If (BankNature = BankNatureEnum.IXVIVEX Or BankNature = BankNatureEnum.ELLELIA) And SIDebitAcc.BaseType = BaseTypeEnum.Deposit And SIDebitAcc.SchemeNature = "D" Then
                            'Inward clearing

                        ElseIf BankNature = BankNatureEnum.ELLELIA And SIDebitAcc.BaseType = BaseTypeEnum.GLPL Then
                            'Self employed scheme: GL debit allowed

                        ElseIf SIDebitAcc.BaseType = BaseTypeEnum.GLPL Or SIDebitAcc.BaseType = BaseTypeEnum.Deposit Then
                            IsValid = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1362") & "|"
                            ' "SI Debit Account number cannot be of GLPL or of Deposit Type.
                        End If
                    Else
                        ' As on the credit side, an account that fails IsValidAccount contributes
                        ' its own ErrorStr.
                        IsValid = False
                        ErrorStr = ErrorStr & SIDebitAcc.ErrorStr & "|"
                    End If
                End If
            End If
            ' The period must lie between 1 and 365, so 0 and 366 are both rejected.
            If mvarPeriod = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1363") & "|"
            End If

            If mvarPeriod > 365 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1364") & "|"
            End If

            ' Only the two instruction kinds, a fixed amount or a minimum balance, are accepted.
            If mvarFixedVariable <> eSIAmountInstructions.eAmount And mvarFixedVariable <> eSIAmountInstructions.eBalanceMinimum Then    'FIXED OR VARIABLE AMOUNT
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1365") & "|"
                IsValid = False
            End If
            ' The amount, charges and grace-period checks apply only to fixed-amount instructions.
            If mvarFixedVariable = eSIAmountInstructions.eAmount Then
                ' The amount must be at least 0.01 once converted to Double, so zero and negative
                ' amounts fail.
                If CDbl(mvarAmount) < 0.01 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0299") & "|"
                    IsValid = False
                End If
                ' The five charges together must not exceed the amount. Example: commission 20,
                ' postage 5 and SI charges 10 make 35, which fails against an amount of 30 and
                ' passes against 35.
                If (mvarCommission + mvarPostage + mvarExchange + mvarSICharges + mvarTTcharges) > mvarAmount Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1366") & "|"
                    IsValid = False
                End If
                'Grace period should not be greater than Period
                If mvarGracePeriod > mvarPeriod Then
                    ' For example, a period of 30 with a grace period of 31 fails, while a grace
                    ' period of 30 passes.
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1367") & "|"
                End If
            End If
            'Input validation for Fixed/Variable= Minimum Balance
            If mvarFixedVariable = eSIAmountInstructions.eBalanceMinimum Then
                ' SIDebitAcc is only created when a positive debit account number was given, so it
                ' is tested for Nothing first. A ELLELIA GL debit needs neither an amount nor a
                ' minimum balance.
                If BankNature = BankNatureEnum.ELLELIA AndAlso SIDebitAcc IsNot Nothing AndAlso SIDebitAcc.BaseType = BaseTypeEnum.GLPL Then
                    'IBR debit within the same bank
                ElseIf mvarAmount = 0 And mvarMinBalance = 0 Then
                    ' A minimum-balance instruction needs either an amount or a minimum balance.
                    ' Only both being zero fails.
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1369") & "|"
                End If
            End If
            ' An operator is required, and Pass later compares it against the supervisor.
            If mvarOperator = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1370") & "|"
                IsValid = False
            End If

            'CreditTo = 2 ie "Hold for clearance", then Locker Details Should be Entered
            Select Case mvarCreditTO
                ' This Credit To value requires both a non-blank locker alpha code and a nonzero
                ' locker number.
                Case eSIAutoCreditDebit.eLiabilitySuspense
                    If Trim(mvarLockerAlpha) = "" Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1371") & "|"
                        IsValid = False
                    End If
                    If mvarLockerNumber = 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1372") & "|"
                        IsValid = False
                    End If
                Case eSIAutoCreditDebit.eOtherAccountPayment, 5, 6
                    ' A payment to another account needs a remitting branch that exists and
                    ' differs from the SI branch. For a constituent bank, it needs a bank code and
                    ' a branch code that both resolve through their lookups.
                    If mvarCreditTO = eSIAutoCreditDebit.eOtherAccountPayment Then
                        If mvarIsForConstituentBank = 0 Then
                            If mvarRemBranchCode = 0 Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1373") & "|"
                                IsValid = False
                            End If
                            If mvarRemBranchCode = mvarBranchCode Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1374") & "|"
                                IsValid = False
                            End If
                            ' The existence lookup runs only for a positive code, so a zero code
                            ' produces only the missing-branch message.
                            If mvarRemBranchCode > 0 And Not IsRemitBrExists(mvarRemBranchCode) Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0179") & "|"
                                IsValid = False
                            End If
                        Else
                            If mvarRemConstituentBankCode = 0 Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0202") & "|"
                                IsValid = False
                            Else
                                Dim objBankInOperation As New bConstituentBank
                                ' The constituent branch is looked up only after the bank itself
                                ' is found. A missing bank yields only Trn0203.
                                If objBankInOperation.GetRecord(mvarRemConstituentBankCode) Then
                                    If mvarRemConstituentBranchCode = 0 Then
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0204") & "|"
                                        IsValid = False
                                    Else
                                        Dim objBrInOperation As New bConstituentBranch
                                        If Not objBrInOperation.GetRecord(mvarRemConstituentBankCode, mvarRemConstituentBranchCode) Then
                                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0205") & "|"
                                            IsValid = False
                                        End If

                                    End If
                                Else
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0203") & "|"
                                    IsValid = False
                                End If
                            End If
                        End If
                    Else
                        'for remittance new screen
                        If mvarRemBranchCode = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1373") & "|"
                            IsValid = False
                        ElseIf mvarRemBranchCode = mvarBranchCode Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1374") & "|"
                            IsValid = False
                        End If

                    End If
            End Select

            Dim intDrBrCode As Integer
            Dim intCrBrCode As Integer
            ' Both account numbers are mapped to branches with gBranchCode, even when Credit To 2
            ' skipped loading the credit account.
            intCrBrCode = CInt(gBranchCode(mvarCreditAcno))
            intDrBrCode = CInt(gBranchCode(mvarDebitAcno))
            ' When neither branch is 9999, at least one account must belong to BranchCode.
            ' Example: with BranchCode 3, debit branch 3 and credit branch 4 pass, while 4 and 5
            ' fail. When exactly one side is 9999, the other must be BranchCode, except for
            ' ELLELIA banks.
            If intDrBrCode <> 9999 And intCrBrCode <> 9999 Then  'Inward Clearing
                If intDrBrCode <> BranchCode And intCrBrCode <> BranchCode Then
                    ErrorStr &= String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0649")) & "|"
                    IsValid = False
                End If
            ElseIf (intCrBrCode = 9999 And intDrBrCode <> BranchCode) Or (intDrBrCode = 9999 And intCrBrCode <> BranchCode) Then    'Inward Clearing
                If BankNature <> BankNatureEnum.ELLELIA Then
                    ErrorStr &= String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0649")) & "|" 'Debit Account and Credit Account should be of same Branch"
                    IsValid = False
                End If
            End If
            ' Currencies are compared only when both accounts were loaded. Different currencies
            ' are allowed for ZENRONIX banks or when the BankShortName setting is "ABC". Appending
            ' "" means a missing setting does not match and the mismatch is rejected.
            If sDrCur <> sCrCur And sDrCur <> "" And sCrCur <> "" Then

                'Multi currency banks allow different currencies
                If BankNature <> BankNatureEnum.ZENRONIX AndAlso _
                    UCase(ConfigurationManager.AppSettings("BankShortName") & "") <> "ABC" Then
                    ErrorStr &= String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1375"), sCrCur, sDrCur) & "|"
                    IsValid = False
                End If
            End If
            ' This applies only while Code is 0. A creation charge then needs a P&L account in the
            ' currency parameters of the debit currency. IXVIVEX banks get their P&L account from
            ' bChargeCalc in Pass instead.
            If Code = 0 AndAlso CreationCharges > 0 AndAlso sDrCur <> "" AndAlso BankNature <> BankNatureEnum.IXVIVEX Then
                ' The P&L account for creation charges is read from the currency parameters of the
                ' debit currency, and a zero account number is rejected.
                Dim objCurPmt As New bCurrencyParameters
                objCurPmt.GetRecord(sDrCur)
                If objCurPmt.SICreateChgPLAcNo = 0 Then
                    ErrorStr &= GetBusinessMessage(BusinessResource.TransResource, "Trn0645") & "|"
                    IsValid = False
                End If
            End If
            ' Related properties are filled only when validation reaches this point. Early exits
            ' skip it.
            FillRelatedProperties()

        Catch ex As Exception
            ' Any exception is rethrown through LANVOVEXError, tagged with the method and module
            ' name.
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Approves the SI with this Code. It returns True only when the record is found, the checks
    ''' pass and the final update succeeds. Any earlier exit returns False, with the reason in
    ''' ErrorStr where one is written.
    ''' </summary>
    Public Function Pass(ByVal BranchID As Int32, ByVal AuthoId As AuthoIDEnum) As Boolean
        Dim objCurrencyPmt As bCurrencyParameters
        Dim bResult As Boolean
        ' The change-history data object supplies the correction batches recorded for this SI.
        Dim dStandingInstruction As New dChangeHistory
        ' bChargeCalc is used only for IXVIVEX banks, to find the P&L account for creation
        ' charges.
        Dim objChargeCalculation As New bChargeCalc
        Try
            Dim objDT As DataTable
            Dim SIChgPLAcNo As Decimal

            bResult = False
            ' The supervisor is read before GetRecord(Code), so it is the value present on the
            ' object when Pass is called. That value becomes the supervisor of every posting and
            ' of the saved record.
            Dim BatchSupervisor As Int32 = Supervisor
            ' Both flags start False, and blnPass is raised only around the final update.
            blnPass = False
            blnReject = False

            ErrorStr = ""
            ' If the record cannot be loaded, nothing is posted or saved and the method returns
            ' False.
            If GetRecord(Code) Then
                ' IB Pass
                If IsFromIB <> eIBTransaction.NonIB Then
                    BatchSupervisor = Operator_Renamed
                Else
                    ' For non-IB instructions, the operator who entered the SI cannot pass it.
                    If Operator_Renamed = BatchSupervisor Then
                        bResult = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0293") & "|"
                        Exit Function
                    End If
                End If
                objDT = dStandingInstruction.GetListForCorrectionByFirstCode(Code, dStandingInstruction.GetTableCode("STANDINGINSTRUCTION"))

                ' Only the most recent correction batch, the last row returned, is stamped with
                ' the branch and supervisor.
                If objDT.Rows.Count > 0 Then
                    dStandingInstruction.UpdateCorrectionBatch(CInt(objDT.Rows(objDT.Rows.Count - 1).Item("batchid")), BranchCode, BatchSupervisor)
                End If

                'SI Creation Charges
                If Indicator <> 9 Then
                    ' For non-IXVIVEX banks, the P&L account comes from the debit account's
                    ' currency parameters. If the debit account does not load, those parameters
                    ' are never fetched.
                    If CreationCharges > 0 And Not GetBankNature() = BankNatureEnum.IXVIVEX Then
                        Dim objDrAcc As New bAccounts
                        objCurrencyPmt = New bCurrencyParameters
                        If objDrAcc.GetRecord(DebitAcno) Then objCurrencyPmt.GetRecord(objDrAcc.CurrencyCode)
                        SIChgPLAcNo = objCurrencyPmt.SICreateChgPLAcNo
                        ' The charge entries are posted only when the loaded record has Authorised
                        ' = 1.
                        If Authorised = 1 Then
                            Dim oTrans As New bDailyTransactions
                            Dim oNewTrans As bDailyTransactions
                            With oTrans
                                .TrnAuto = 0
                                .Amount = CreationCharges
                                .CrDr = TransactionNatureEnum.Debit
                                .Particulars = "SI Creation Charges Against SI No " & Code
                                .AcNo = DebitAcno
                                .TrnType = TransFieldTypeEnum.TrnTypeSICharges
                                .BranchCode = BranchCode
                                .VoucherType = VoucherTypesEnum.TransferVoucher
                                .VoucherTakenFrom = ModuleTypesEnum.eSICreationCharges
                                .TrnDate = FetchWorkingDate(BranchCode)
                                .OperatorID = BatchSupervisor
                                .Supervisor = BatchSupervisor
                                .Authorised = AuthorisedEnum.Authorised
                                .SystemGenerated = 1
                                .DenominationFlag = DenominationFlagEnum.eWithoutDenomination
                                .TrnProcessType = TransProcessEnum.SystemGeneratedTransaction
                                .ValueDate = .TrnDate
                                .ScrollID = 0
                                .TDBatchNumber = 0
                            End With
                            ' Both legs are validated before either is inserted, so a validation
                            ' failure posts nothing. The debit is then inserted before the credit.
                            If oTrans.IsValid Then
                                oNewTrans = New bDailyTransactions
                                With oNewTrans
                                    .TrnAuto = 0
                                    .Amount = CreationCharges
                                    .CrDr = TransactionNatureEnum.Credit
                                    .Particulars = "SI Creation Charges Against SI No " & Code
                                    .AcNo = SIChgPLAcNo
                                    .TrnType = TransFieldTypeEnum.TrnTypeSICharges
                                    ' The credit leg copies branch, date and operator from the
                                    ' debit leg, so both entries of the transfer match.
                                    .BranchCode = oTrans.BranchCode
                                    .VoucherType = VoucherTypesEnum.TransferVoucher
                                    .VoucherTakenFrom = ModuleTypesEnum.eSICreationCharges
                                    .TrnDate = oTrans.TrnDate
                                    .OperatorID = oTrans.OperatorID
                                    .Supervisor = oTrans.Supervisor
                                    .Authorised = AuthorisedEnum.Authorised
                                    .SystemGenerated = 1
                                    .DenominationFlag = DenominationFlagEnum.eWithoutDenomination
                                    .TrnProcessType = TransProcessEnum.SystemGeneratedTransaction
                                    .ValueDate = .TrnDate
                                    .ScrollID = 0
                                    .TDBatchNumber = 0
                                End With
                                If oNewTrans.IsValid Then
                                    If oTrans.InsertUpdateRecord(DataUpdateEnum.ePass) Then
                                    Else
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0646") & oTrans.ErrorStr & "|"
                                        Exit Function
                                    End If
                                    If oNewTrans.InsertUpdateRecord(DataUpdateEnum.ePass) Then
                                    Else
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0531") & oNewTrans.ErrorStr
                                        Exit Function
                                    End If
                                Else
                                    ErrorStr = ErrorStr & oNewTrans.ErrorStr
                                    Exit Function
                                End If
                            Else
                                ErrorStr = ErrorStr & oTrans.ErrorStr
                                Exit Function
                            End If
                        End If

                    ElseIf CreationCharges > 0 AndAlso GetBankNature() = BankNatureEnum.IXVIVEX Then
                        ' For IXVIVEX banks, the P&L account is resolved by bChargeCalc from the
                        ' debit account and branch held in dr.
                        SIChgPLAcNo = objChargeCalculation.GetPlAcNoForChg(ChargesEnum.chgSICreationCharges, dr("DebitAcno"), dr("BranchCode"))
                        ' Posting happens only when dr holds a non-null, nonzero creation charge
                        ' and a P&L account was found.
                        If Not IsDBNull(dr("CreationCharges")) AndAlso dr("CreationCharges") <> 0 And _
                            SIChgPLAcNo <> 0 Then

                            'Debit Account debit the amount 
                            Dim obj4 As New bDailyTransactions()
                            ' The debit leg is posted only if the debit account loads into obj4's
                            ' Accounts, which also supplies the ledger number.
                            If obj4.Accounts.GetRecord(dr("DebitAcno")) Then
                                obj4.Amount = dr("CreationCharges")
                                obj4.AcNo = dr("DebitAcno")
                                obj4.BranchCode = dr("BranchCode")
                                obj4.AcType = gAccountType(dr("DebitAcno"))
                                obj4.TrnType = TransFieldTypeEnum.TrnTypeCharges
                                obj4.TrnDate = FetchWorkingDate(BranchCode)
                                obj4.LedgerNumber = obj4.Accounts.Ledger
                                obj4.CrDr = TransactionNatureEnum.Debit
                                obj4.Particulars = "SI Creation Charges Against SI No " & Code
                                obj4.VoucherType = VoucherTypesEnum.TransferVoucher
                                obj4.VoucherTakenFrom = ModuleTypesEnum.eSICreationCharges
                                obj4.OperatorID = BatchSupervisor
                                obj4.Supervisor = BatchSupervisor
                                obj4.Authorised = AuthorisedEnum.Authorised
                                obj4.SystemGenerated = 1
                                'Assuming that all these will be done in Local Currency
                                obj4.DenominationFlag = DenominationFlagEnum.eWithoutDenomination
                                obj4.TrnProcessType = TransProcessEnum.SystemGeneratedTransaction
                                obj4.ValueDate = obj4.TrnDate
                                obj4.CurrencyAmount = dr("CreationCharges")
                                ' Amount and CurrencyAmount are the same value at a rate of 1, in
                                ' line with the local-currency note above.
                                obj4.CurrencyRate = 1

                                obj4.InsertUpdateRecord(DataUpdateEnum.ePass)

                            End If
                            ' obj4 is reused for the credit leg. Only the fields set here change,
                            ' so date, operator, supervisor, authorised and process flags carry
                            ' over from the debit leg.
                            If obj4.Accounts.GetRecord(SIChgPLAcNo) Then
                                obj4.Amount = dr("CreationCharges")
                                obj4.AcNo = SIChgPLAcNo
                                obj4.BranchCode = dr("BranchCode")
                                obj4.AcType = gAccountType(SIChgPLAcNo)
                                obj4.LedgerNumber = obj4.Accounts.Ledger
                                obj4.CrDr = TransactionNatureEnum.Credit
                                obj4.Particulars = "SI Creation Charges Against SI No " & Code
                                obj4.TrnType = TransFieldTypeEnum.TrnTypeCharges

                                obj4.VoucherType = VoucherTypesEnum.TransferVoucher
                                ' Service-tax voucher information goes only on the credit leg, and
                                ' is cleared right after the insert so it does not stay on the
                                ' object.
                                obj4.ServiceTaxVoucherInfo = dr("STCreatChgVoucherInfo") & ""
                                obj4.InsertUpdateRecord(DataUpdateEnum.ePass)
                                obj4.ServiceTaxVoucherInfo = ""

                            End If
                        End If
                    End If
                End If

                ' The record is saved with Authorised 0 and the batch supervisor, and with blnPass
                ' True while InsertUpdateRecord runs.
                Authorised = 0
                Supervisor = BatchSupervisor
                blnPass = True

                If InsertUpdateRecord(DataUpdateEnum.Update) Then
                    bResult = True
                End If
            End If

            ' The flags are lowered again after the save, whether or not it succeeded.
            blnPass = False
            blnReject = False

        Catch ex As Exception
            ' Exceptions are rethrown through LANVOVEXError with the method and module name.
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
        Return bResult
    End Function
End Class
