' Checks whether an account may take part in a clearing booking and loads the pieces the booking
' needs: account name, account type, voucher type, currency and warnings. It also saves the lines
' of a multiple-credit clearing, and passes lock and list requests for clearing batches on to
' dClearingTransactions. IsValidAccount reads and writes shared class state that the rest of the
' class also uses: MyTrnOption, TrnProcessType, mvarAmount, mvarBranchCode, ErrorStr,
' WarningMessages and mvarVoucherType. AddMultipleCrTrns copies the header fields Acno,
' BranchCode, TrnAuto and TrnDate onto every credit line, so those fields must be set before it
' runs.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bClearingTransactions
    Inherits BusinessCommon
    'The current trn type
    'Object of the TrnClgMultipleCr it contains a collection of multiple credits

    Public Function IsValidAccount(ByVal dblAcNo As Double, Optional ByRef SerialNumber As Object = Nothing) As Boolean
        ' The result starts as True and is only ever switched to False by a failed check. AcType
        ' and the name are cleared first so that values from an earlier call do not survive a
        ' failed lookup.
        IsValidAccount = True
        AcType = 0
        mvarAcName = ""
        Dim objAccounts As bAccounts
        Dim bln As Boolean

        Dim strStatus As String
        Dim dblTrnAmt As Decimal
        Dim decCurrencyRate As Decimal
        Dim strCurr, strTrnCurr As String
        Dim objBankParameters As bBankParameters
        Dim dblAmount As Double
        Dim lngTempSerialNo As Short
        Dim objTerminals As bTerminals
        Try
            objAccounts = New bAccounts
            objBankParameters = New bBankParameters
            dblAmount = 0

            'When booking clearing through general options then also fetch data from default clearing GL account.
            If objBankParameters.GetRecord() And MyTrnOption = EnumClass.BookingClgTrnOption.MulipleCreditAcBookingClearing Then
                ' `And` does not short-circuit, so bank parameters are always read. Only for the
                ' multiple-credit option is the passed account replaced by the configured clearing
                ' GL account, and the class field Acno is overwritten to match.
                dblAcNo = objBankParameters.MutipleCreditGLAcForClg
                Acno = dblAcNo
            End If
            objBankParameters = Nothing

            ' The branch base currency is read here and compared with the account currency at the
            ' end. If it comes back empty it is read again there.
            strCurr = gBranchBaseCurrency(mvarBranchCode)

            ' The terminal record for the entry node is loaded only for counter booking, with or
            ' without workflow.
            If TrnProcessType = EnumClass.TransProcessEnum.BooingCounter Or TrnProcessType = EnumClass.TransProcessEnum.BookingCounterWrkFlow Then
                objTerminals = New bTerminals
                objTerminals.GetRecord(mvarEntryNode, False)
            End If

            With objAccounts
                ' A missing serial becomes 0, which means no serial. Otherwise Val converts it, so
                ' "12" gives 12 and a non-numeric text gives 0.
                If IsNothing(SerialNumber) Then lngTempSerialNo = 0 Else lngTempSerialNo = Val(SerialNumber)

                If .GetRecord(dblAcNo, lngTempSerialNo) Then
                    bln = True
                Else
                    bln = False
                End If

                ' Here ErrorStr is assigned, not appended, so any earlier text is replaced. When a
                ' serial was given the message is always "invalid serial", whatever the trn
                ' option.
                If Not bln Then
                    IsValidAccount = False
                    If lngTempSerialNo > 0 Then
                        ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0334") '"Invalid Serial Number!"
                        Exit Function
                    End If

                    ' Only the multiple-credit option gets its own message, and it ends with the
                    ' "|" separator that the other branch lacks.
                    If Not MyTrnOption = EnumClass.BookingClgTrnOption.MulipleCreditAcBookingClearing Then
                        ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0171") '"Invalid Account Number!"
                    Else
                        'Validation message for multiple credit accounts collection (Particular Account No.) 
                        ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0335") & "|"
                    End If
                    Exit Function
                End If
                ' For accounts of base type 5 the loan repayment pattern is copied into the class
                ' before the remaining checks.
                If .BaseType = 5 Then LoanRepPattern = .LoanDetails.LoanRepPattern

                mvarAcName = Trim(.Name)
                AcType = .AcType

                ' The flag is set on the account object before its own IsValidAccount call below,
                ' so that call sees it when CrDr is below 4.
                If CrDr < 4 Then .CreditEntry = True

                ' Errors from the account's own validation are appended. On success the display
                ' alpha code comes from the account type, but only when one is loaded.
                If Not .IsValidAccount() Then
                    IsValidAccount = False
                    ErrorStr = ErrorStr & .ErrorStr
                    Exit Function
                Else
                    If Not .AccountType Is Nothing Then
                        mvarDisplayAcAlphaCode = .AccountType.AlphaCode
                    End If
                End If

                'check whether dormant and freeze operation is allowed or not. On this condition transaction is not allow
                Select Case .BaseType
                    ' For base types 2 to 5 the bank setting decides the check. 0 skips it, 1 lets
                    ' a dormant account pass with a warning, and 2 blocks it. For example, with
                    ' setting 1 a dormant account adds the Trn0054 warning and validation
                    ' continues.
                    Case 2, 3, 4, 5
                        Dim intRes As Short
                        intRes = New dBankParameters().IsDormantOprationNotAllowed()
                        ' A frozen account is blocked under both settings 1 and 2. With setting 0
                        ' neither the dormant nor the frozen status is checked here.
                        If intRes > 0 Then '1=Posting allow with Warning Message,2=Posting not allow with Warning Message
                            If .Status = EnumClass.AccountStatusEnum.dormantAccounts Then
                                If intRes = 2 Then
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0054") & "|" 'Account is Dormant, Operation is not allowed!
                                    IsValidAccount = False
                                    Exit Function
                                Else
                                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0054") & "|" 'Account is Dormant!
                                End If
                            ElseIf .Status = EnumClass.AccountStatusEnum.Frozen Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0055") & "|" 'Account is Freezed, Operation is not allowed!
                                IsValidAccount = False
                                Exit Function
                            End If
                        End If
                End Select

                ' The branch check applies only to non-GL accounts and only when a branch code is
                ' set. The account's branch, derived from its number by gBranchCode, must equal
                ' the current branch unless AllowAccessFromOtherBranch is nonzero.
                If .BaseType <> BaseTypeEnum.GeneralLedgerAccount And mvarBranchCode > 0 Then
                    If gBranchCode(dblAcNo) <> mvarBranchCode And .AllowAccessFromOtherBranch = 0 Then
                        IsValidAccount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0336") & "|" 'Account does not belong to this branch!
                        Exit Function
                    End If
                End If

                ' Current accounts opened under the reduced-KYC setting (1 or 2) must keep Amount
                ' within the type's balance and monthly credit limits. strStatus carries the
                ' rejection text back.
                If objAccounts.BaseType = BaseTypeEnum.CurrentAccount Then
                    If objAccounts.AccountType.AcOpenWithoutKYC = 1 OrElse objAccounts.AccountType.AcOpenWithoutKYC = 2 Then
                        If Not objAccounts.AllowTrnInCaseOfKYCNormsAcOpen(objAccounts.CustomerNumber, Amount, objAccounts.AccountType.MaxBalanceLmt, objAccounts.AccountType.MaxCrLimitPerMonth, strStatus, TrnProcessType, Nothing, CDate(TrnDate), True, objAccounts.AccountType.AcOpenWithoutKYC) Then
                            ErrorStr = ErrorStr & strStatus
                            IsValidAccount = False
                            Exit Function
                        End If
                    End If
                End If

                ' The four cash-note and metals options each set their own voucher type and
                ' require base type 1. These failures do not exit, so later checks still run and
                ' their errors accumulate.
                If MyTrnOption = EnumClass.BookingClgTrnOption.BookingClgcashnote Then
                    mvarVoucherType = EnumClass.VoucherTypesEnum.CashNoteClearing
                    If Not .BaseType = 1 Then
                        IsValidAccount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0467") & "|"
                    End If
                End If
                If MyTrnOption = EnumClass.BookingClgTrnOption.bookingClgMetals Then
                    mvarVoucherType = EnumClass.VoucherTypesEnum.MetalsClearing
                    If Not .BaseType = 1 Then
                        IsValidAccount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0467") & "|"
                    End If
                End If
                If MyTrnOption = EnumClass.BookingClgTrnOption.BookingClgCashNotePayment Then
                    mvarVoucherType = EnumClass.VoucherTypesEnum.CashNotePayment
                    If Not .BaseType = 1 Then
                        IsValidAccount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0467") & "|"
                    End If
                End If
                If MyTrnOption = EnumClass.BookingClgTrnOption.BookingClgMetalsPayment Then
                    mvarVoucherType = EnumClass.VoucherTypesEnum.MetalsPayment
                    If Not .BaseType = 1 Then
                        IsValidAccount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0467") & "|"
                    End If
                End If

                'Booking Clearing  Or Bookin Clearing - 2
                If MyTrnOption = EnumClass.BookingClgTrnOption.BookingClearing1 OrElse MyTrnOption = EnumClass.BookingClgTrnOption.bookingClearing2 OrElse MyTrnOption = EnumClass.BookingClgTrnOption.MulipleCreditAcBookingClearing Then
                    ' Booking clearing 1, 2 and multiple credit accept only these five base types.
                    ' Loans get LoanAdjustment and the rest get TransferDebit.
                    If .BaseType = BaseTypeEnum.CurrentAccount Or .BaseType = BaseTypeEnum.DepositLoan Or .BaseType = BaseTypeEnum.SchemeAccounts Or .BaseType = BaseTypeEnum.LoanAccounts Or .BaseType = BaseTypeEnum.GeneralLedgerAccount Then
                        mvarVoucherType = EnumClass.VoucherTypesEnum.TransferDebit
                        If .BaseType = BaseTypeEnum.LoanAccounts Then mvarVoucherType = EnumClass.VoucherTypesEnum.LoanAdjustment
                    Else
                        IsValidAccount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0337") & "|" 'Invalid account base type!
                    End If
                End If

                ' A payment order needs a GL base type, a GL account type and GL nature 6, in that
                ' order. Only the last failure exits at once, and the voucher type is set only
                ' when all three pass.
                If MyTrnOption = EnumClass.BookingClgTrnOption.bookingClgCurrenyPaymentOrder Then
                    If Not .BaseType = BaseTypeEnum.GeneralLedgerAccount Then
                        IsValidAccount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0338") & "|" 'Invalid account base type!
                    Else
                        If Not .AcType = AccountTypeEnum.GL Then
                            IsValidAccount = False '"Invalid account base type!"
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0338") & "|"
                        Else
                            If Not .GLPL.AccountNature = 6 Then
                                IsValidAccount = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0338") & "|"
                                Exit Function
                            End If
                            mvarVoucherType = EnumClass.VoucherTypesEnum.PaymentOrder
                        End If
                    End If
                End If

                ' When Service Cash Note clearing
                If MyTrnOption = EnumClass.BookingClgTrnOption.ServiceCashNote Then
                    ' Service cash note accepts GL base type or base type 3. A GL base-type
                    ' account is rejected when its account type is not GL, yet BCSN is still set
                    ' as the voucher type. An account of base type 3 passes both tests.
                    If Not (.BaseType = BaseTypeEnum.GeneralLedgerAccount) And Not (.BaseType = 3) Then
                        IsValidAccount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0339") & "|" 'Invalid account type, Service Cash Note allow in only Cash or Loan Deposit(COD) account
                    Else
                        If Not (.AcType = AccountTypeEnum.GL) And Not (.BaseType = 3) Then
                            IsValidAccount = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0339") & "|" 'Invalid account type, Service Cash Note allow in only Cash or Loan Deposit(COD) account
                        End If
                        mvarVoucherType = EnumClass.VoucherTypesEnum.BCSN
                    End If
                End If

                If MyTrnOption = EnumClass.BookingClgTrnOption.RecurringClg Then
                    ' Recurring clearing requires a serial number above 0, otherwise it fails with
                    ' Msg0180. The account's scheme nature must also be "R".
                    If lngTempSerialNo > 0 Then
                        If Not .SchemeNature = "R" Then
                            IsValidAccount = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0340") & "|" 'Account type mismatch!
                        Else
                            If .DepositMaster.Status = DepositStatusEnum.Closed Then
                                IsValidAccount = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0182") & "|" ' "Account is already closed!"
                                Exit Function
                            End If

                            If Not .DepositMaster.IsValidForRecurringInstalment() Then
                                IsValidAccount = False
                                ErrorStr = ErrorStr & .DepositMaster.ErrorStr
                                Exit Function
                            Else
                                ' Nonzero late instalment charges only add a warning, formatted to
                                ' two decimals.
                                If Not .DepositMaster.LateInstallmentCharges = 0 Then
                                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0074"), VB6.Format(.DepositMaster.LateInstallmentCharges, "##########0.00"))
                                End If

                                'Maturity date is equal to due instalment then only show warning message.
                                If CDate(.DepositMaster.MaturityDate) <= CDate(mvarTrnDate) And .DepositMaster.DueInstallament = .DepositMaster.PaidInstallment Then
                                    ' A warning is shown only when maturity has been reached on
                                    ' mvarTrnDate and every due instalment is already paid.
                                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0075") & "|"
                                End If
                            End If


                            ' An amount below the instalment is rejected unless the account type
                            ' allows a changed instalment (flag 1). For example, instalment 500,
                            ' amount 400 and flag 0 gives Trn0076 with 500 in the text.
                            If mvarAmount < .DepositMaster.InstallmentAmount And Not .AccountType.InstallmentIncreaseDescrese = 1 Then
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0076"), CStr(.DepositMaster.InstallmentAmount)) & "|"
                                IsValidAccount = False
                                Exit Function
                            End If

                            ' An account with a zero instalment amount is rejected outright.
                            If .DepositMaster.InstallmentAmount = 0 Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0572") & "|"
                                IsValidAccount = False
                                Exit Function
                            End If

                            ' An amount that differs from the instalment but passed the check
                            ' above only warns, for example 600 against 500.
                            If mvarAmount <> .DepositMaster.InstallmentAmount Then
                                WarningMessages = WarningMessages & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0077") & "|"
                            End If

                            ' This warning uses TrnDate, while the maturity checks before and
                            ' after use mvarTrnDate.
                            If CDate(TrnDate) >= CDate(.DepositMaster.MaturityDate) Then
                                WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0078"), VB6.Format(.DepositMaster.MaturityDate, "dd-MMM-yyyy")) & "|"
                            End If

                            ' On or after maturity, a deposit that would exceed PeriodMonth ×
                            ' instalment is refused. For example, 12 × 500 = 6000, and 5800 + 500
                            ' = 6300 is over 6000, so it is refused.
                            If CDate(mvarTrnDate) >= CDate(.DepositMaster.MaturityDate) And (.DepositMaster.DepositAmount + mvarAmount > .DepositMaster.PeriodMonth * .DepositMaster.InstallmentAmount) Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0079") & "|" ' Additional Installment amount is Not Allow
                                IsValidAccount = False
                                Exit Function
                            End If


                            ' For bank nature 11 the total is capped by instalment frequency on
                            ' any date. Codes 0 and 1 use PeriodMonth × instalment, code 5 uses
                            ' ceiling(PeriodMonth/2) and code 3 uses ceiling(PeriodMonth/3). For
                            ' example, 12 months at code 3 with 1000 gives 4000, so 3500 + 1000 is
                            ' refused.
                            If GetBankNature() = 11 Then
                                Dim decMatVal As Decimal = 0
                                If .DepositMaster.InstallmentFrequency = 0 Or .DepositMaster.InstallmentFrequency = 1 Then ' Monthly
                                    decMatVal = .DepositMaster.PeriodMonth * .DepositMaster.InstallmentAmount
                                ElseIf .DepositMaster.InstallmentFrequency = 5 Then ' Fortnighty
                                    decMatVal = Math.Ceiling(.DepositMaster.PeriodMonth / 2) * .DepositMaster.InstallmentAmount
                                ElseIf .DepositMaster.InstallmentFrequency = 3 Then ' Quarterly
                                    decMatVal = Math.Ceiling(.DepositMaster.PeriodMonth / 3) * .DepositMaster.InstallmentAmount
                                End If
                                ' Any other frequency code leaves decMatVal at 0, which skips this
                                ' cap.
                                If decMatVal > 0 And (.DepositMaster.DepositAmount + mvarAmount > decMatVal) Then
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0079") & "|" ' Additional Installment amount is Not Allowed over Maturity"
                                    IsValidAccount = False
                                    Exit Function
                                End If
                            End If
                            ' This point is reached only after every recurring check above has
                            ' passed.
                            mvarVoucherType = EnumClass.VoucherTypesEnum.RecurringDeposit
                        End If
                    Else
                        IsValidAccount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0180") & "|"
                    End If

                End If

                If MyTrnOption = EnumClass.BookingClgTrnOption.BookingClearing2 Then
                    ' VB names ignore case, so this is the same option as in the earlier
                    ' booking-clearing check. For it, a GL account must also have a GL account
                    ' type, and a loan account ends with TransferDebit instead of LoanAdjustment.
                    If .BaseType = BaseTypeEnum.CurrentAccount Or .BaseType = BaseTypeEnum.DepositLoan Or .BaseType = BaseTypeEnum.SchemeAccounts Or .BaseType = BaseTypeEnum.LoanAccounts Or _
                       (.BaseType = BaseTypeEnum.GeneralLedgerAccount And .AcType = AccountTypeEnum.GL) Then
                        mvarVoucherType = EnumClass.VoucherTypesEnum.TransferDebit
                    Else
                        IsValidAccount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0337") & "|" 'Invalid account base type!
                    End If
                End If

                ' An account found in the IBIT details is refused. An exception from this lookup
                ' is ignored and validation goes on.
                Try
                    Dim objibit As New bibitdetails
                    If objibit.GetRecordByAcNo(dblAcNo) Then
                        IsValidAccount = False
                        ErrorStr = ErrorStr & "Booking Clearing is Not Allowed in IBIT Accounts.|"
                    End If

                Catch ex As Exception

                End Try

                ' With a zero amount the method returns here, keeping whatever result has been
                ' built so far, and the currency comparison is skipped.
                If mvarAmount = 0 Then Exit Function '-----Zero amount is allowed


                'Check currency code
                strTrnCurr = .CurrencyCode.Trim
                ' If the branch base currency came back empty earlier it is read again, trimmed.
                ' It then becomes mvarCurrencyCode.
                If strCurr = "" Then
                    strCurr = Trim(gBranchBaseCurrency(mvarBranchCode))
                End If
                mvarCurrencyCode = strCurr
                ' When the account currency differs from the branch base currency, the notes go to
                ' WarningMsg rather than WarningMessages. Counter booking converts the amount and
                ' gets the rate. Other process types show mvarAmount with mvarCurrencyRate.
                If strTrnCurr = mvarCurrencyCode Then
                    'Base Currency Transaction
                Else
                    'Currency transaction
                    WarningMsg = WarningMsg & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0341") & "|"
                    If TrnProcessType = EnumClass.TransProcessEnum.BooingCounter Then
                        dblTrnAmt = GetTransAmtConverToAcCurrency(mvarAmount, strCurr, mvarCurrencyCode, strTrnCurr, decCurrencyRate)
                    Else
                        dblTrnAmt = mvarAmount
                        decCurrencyRate = mvarCurrencyRate
                    End If
                    WarningMsg = WarningMsg & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0342"), VB6.Format(dblTrnAmt, "0.0000"), VB6.Format(decCurrencyRate, "0.0000")) & "|"
                End If

            End With 'objAccounts
        Catch ex As Exception
            ' Any exception is rethrown through LANVOVEXError, tagged with the method name and
            ' gModuleName.
            Throw LANVOVEXError(ex, "IsValidAccount", gModuleName)
        Finally
            objAccounts = Nothing
            objTerminals = Nothing
        End Try
    End Function
    ''' <summary>
    ''' One bTrnClgMultipleCredit object is reused for every collection item. Each pass sets the
    ''' header fields from this class, then copies the item's account, amount, date, nature and
    ''' particulars. It stops at the first item that fails IsValid or InsertUpdateRecord, so items
    ''' before it have already been passed to InsertUpdateRecord.
    ''' </summary>
    Private Function AddMultipleCrTrns(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim i As Short
        Dim objTrnClgMultipleCr As bTrnClgMultipleCredit
        AddMultipleCrTrns = True
        Try
            With ObjTrnClgMultipleCrColl
                objTrnClgMultipleCr = New bTrnClgMultipleCredit
                ' The collection is read from 1 to Count. An empty collection writes nothing and
                ' returns True.
                For i = 1 To .Count
                    With objTrnClgMultipleCr
                        .Acno = Acno
                        .BranchCode = BranchCode
                        .Auto_Renamed = TrnAuto
                        .TrnDate = TrnDate
                    End With
                    objTrnClgMultipleCr.CreditAcno = .Item(i).CreditAcno
                    objTrnClgMultipleCr.Amount = .Item(i).Amount
                    objTrnClgMultipleCr.CreditDate = .Item(i).CreditDate
                    objTrnClgMultipleCr.CreditVoucherNature = .Item(i).CreditVoucherNature
                    objTrnClgMultipleCr.Particulars = .Item(i).Particulars
                    With objTrnClgMultipleCr
                        ' A validation failure appends the item's own ErrorStr. A failed save
                        ' appends only the generic Msg0343.
                        If .IsValid() Then
                            If Not .InsertUpdateRecord(UpdateMode) Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0343") & "|" '"Cannot Add Transaction Details, Due to invalid data exist."
                                AddMultipleCrTrns = False
                                Exit Function
                            End If
                        Else
                            AddMultipleCrTrns = False
                            ErrorStr = ErrorStr & .ErrorStr & "|"
                            Exit Function
                        End If
                    End With
                Next
            End With 'ObjTrnClgMultipleCrColl
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddMultipleCrTrns", gModuleName)
        Finally
            objTrnClgMultipleCr = Nothing
        End Try
    End Function
    'Mark As Setcomplete
    Public Function MarkSetComplete() As Boolean
        ' No work is done here; the call always reports success.
        Return True
    End Function
    ''' <summary>
    ''' The lock or unlock is handed to the data layer, and its result is returned unchanged.
    ''' </summary>
    Public Function Lock_UnLockBankBranch(ByVal blnLock As Boolean, ByRef EnForPostCr As EnumClass.ClearingPostCreditEnum, ByVal BranchID As Integer, ByVal ClgBank As Integer, Optional ByRef ClgBranch As Object = Nothing) As Boolean
        Dim objdClearingTransactions As dClearingTransactions
        Try
            objdClearingTransactions = New dClearingTransactions
            Lock_UnLockBankBranch = False
            ' The clearing branch is passed only when the caller supplied one. Otherwise the
            ' data-layer call without it is used.
            If IsNothing(ClgBranch) Then
                Lock_UnLockBankBranch = objdClearingTransactions.Lock_UnLockBankBranch(blnLock, EnForPostCr, BranchID, ClgBank)

            Else
                Lock_UnLockBankBranch = objdClearingTransactions.Lock_UnLockBankBranch(blnLock, EnForPostCr, BranchID, ClgBank, ClgBranch)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Lock_UnLockBankBranch", gModuleName)
        Finally
            objdClearingTransactions = Nothing
        End Try
    End Function
    Public Function GetNormalClearingList( _
        ByVal BranchID As Integer, _
        ByRef EnForPosting_Cr As EnumClass.ClearingPostCreditEnum, _
        Optional ByVal pClgType As Short = 0, _
        Optional ByVal blnIsClgThroughServiceBranch As Boolean = False) As DataTable
        Try
            Dim objdClearingTransactions As New dClearingTransactions()

            ' The home-clearing settings are copied onto the data object before the query so that
            ' the list it returns reflects them.
            objdClearingTransactions.blnIsEnableHomeClearing = blnIsEnableHomeClearing
            objdClearingTransactions.bytHomeLocal = bytHomeLocal

            Return objdClearingTransactions.GetNormalClearingList(BranchID, EnForPosting_Cr, pClgType, blnIsClgThroughServiceBranch)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNormalClearingList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Each row becomes "date^type^amount^vouchers|". For example, a row with clgtype 3, total 1500
    ''' and 4 vouchers gives "&lt;date&gt;^HighValue^1500.00^4|". An empty table returns "".
    ''' </summary>
    Public Function GetUnAuthorisedListForDayEnd(ByVal lgBranchId As Integer, ByRef EnForPosting_Cr As EnumClass.ClearingPostCreditEnum) As String
        Dim objdClearingTransactions As dClearingTransactions
        Dim dtblMain As DataTable
        Dim dtrddbList As DataRow
        Dim strList As String = ""
        Try
            GetUnAuthorisedListForDayEnd = ""
            objdClearingTransactions = New dClearingTransactions
            dtblMain = objdClearingTransactions.GetUnAuthorisedListForDayEnd(lgBranchId, EnForPosting_Cr)
            If dtblMain.Rows.Count > 0 Then
                For Each dtrddbList In dtblMain.Rows
                    ' A null date adds no field. A clgtype of 0 or outside 1 to 5 adds no type
                    ' name either, so the number of fields per row can vary.
                    If Not IsDBNull(dtrddbList("trndate")) Then
                        strList = strList & dtrddbList("TrnDate") & "^"
                    End If
                    If dtrddbList("clgtype") > 0 Then
                        Select Case Val(dtrddbList("clgtype"))
                            Case 1
                                strList = strList & "Normal Clearing" & "^"
                            Case 2
                                strList = strList & "Clearing Type-2" & "^"
                            Case 3
                                strList = strList & "HighValue" & "^"
                            Case 4
                                strList = strList & "Instrument" & "^"
                            Case 5
                                strList = strList & "Special" & "^"
                        End Select
                    End If
                    ' The total is always formatted with two decimals, and "|" ends each row.
                    strList = strList & Format(dtrddbList("TotalAmount"), "0.00") & "^"
                    strList = strList & dtrddbList("totalvouchers") & "|" 'Concatinates next row
                Next dtrddbList
            End If

            GetUnAuthorisedListForDayEnd = strList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedListForDayEnd", gModuleName)
        Finally
            dtblMain = Nothing
            objdClearingTransactions = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The data layer is always called with False as its third argument.
    ''' </summary>
    Public Function GetLockTransactionsList( _
    ByVal BranchID As Integer, ByRef EnForPosting_Cr As EnumClass.ClearingPostCreditEnum) As DataTable

        Dim objdClearingTransactions As dClearingTransactions
        Try
            objdClearingTransactions = New dClearingTransactions
            Return objdClearingTransactions.GetLockTransactionsList(BranchID, EnForPosting_Cr, False)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLockTransactionsList", gModuleName)
        Finally
            objdClearingTransactions = Nothing
        End Try
    End Function

End Class
