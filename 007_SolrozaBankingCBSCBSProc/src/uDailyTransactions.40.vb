' Posts paired ledger entries for loan recovery and preclosure charges, BCTT tax vouchers and CPCS
' bill purchase and redemption, and also queues FD receipt prints and reads the passbook-printing
' flag. Each posting method fills a bDailyTransactions object (or this instance's own mvar fields)
' for a credit leg and inserts it. When that insert succeeds, it clears or changes the account and
' direction on the same object and inserts the balancing debit leg, so the two legs share amount,
' date, branch, operator and nodes. The CPCS and silent-interest methods read the current
' transaction's own fields (mvarAuto, mvarBranchCode, mvarTrnDate, voucher type).
' GenerateBCTTVouchers overwrites those same fields, so the instance no longer describes its
' earlier transaction after that call. Most methods wrap any exception with LANVOVEXError, passing
' the method and module name, and rethrow it.
Imports System.Math
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSVouchers
Imports Solroza.Banking.CBS.DataAccess
Imports Solroza.Banking.CBS.CBSConfiguration
Imports Solroza.Banking.CBS.CBSBusinessEntities
Imports Solroza.Banking.CBS.CBSMessages
Imports Microsoft.VisualBasic.DateAndTime

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Credits the loan advance charges to the loan account and debits the same amount to the
    ''' configured P&amp;L account. For example, Charges of 150 give a credit of 150 on AcNo and a
    ''' debit of 150 on the P&amp;L account. It returns False without posting when the object is
    ''' Nothing, when Charges is zero or negative, or when no P&amp;L account is mapped.
    ''' </summary>
    Private Function GenLoanAdvanceRecoveryCharges(ByVal vNodeId As Int16, ByVal Supervisor As Integer, ByVal objLoanAdv As bLoanAdvRecovery) As Boolean
        Dim objChargesOb As New bBrGradeAcTypeCharges
        Dim objDT As New bDailyTransactions
        Try
            If IsNothing(objLoanAdv) Then Return False
            If objLoanAdv.Charges <= 0 Then Return False
            ' Looks up the P&L account for this account and the LoanChargesReceivable charge
            ' product; a result of 0 means none is mapped and stops the method at the check below.
            Dim lngPlAcNo As Double = objChargesOb.GetPlAcForAcNoandChargeNo(objLoanAdv.AcNo, EnumClass.enumProducts.LoanChargesReceivable)
            ' Both legs are dated with the working date of the account's branch rather than the
            ' system clock; only AuthorisationTime uses Now.
            Dim dtWorkingdate = FetchWorkingDate(objLoanAdv.BranchCode)
            If lngPlAcNo = 0 Then Return False

            With objDT
                .AcNo = objLoanAdv.AcNo
                .BranchCode = objLoanAdv.BranchCode
                .TrnDate = dtWorkingdate
                .Amount = objLoanAdv.Charges
                .CrDr = EnumClass.TransactionNatureEnum.Credit
                .TrnType = EnumClass.TransactionTypeEnum.CASH
                .VoucherType = EnumClass.VoucherTypesEnum.GeneralCharges
                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.LoanModule
                .OperatorID = Supervisor
                .EntryNode = vNodeId
                .Supervisor = Supervisor
                .AuthorisationNode = vNodeId
                .AuthorisationTime = Now
                .Particulars = "Advance Loan Recovery Charges"
                .ServiceTaxVoucherInfo = objLoanAdv.STChargesVoucherInfo
                .TrnProcessType = EnumClass.TransProcessEnum.Authorised_Transaction
                ' The debit leg reuses this object, so amount, branch, date, TrnType, operator and
                ' nodes carry over unchanged from the credit leg; only the fields reset below
                ' differ.
                If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                    ' TrnAuto is cleared before the second insert so that the debit leg is not
                    ' sent with the credit leg's auto number; the value it holds after that insert
                    ' is what is passed to AddRecToIncomeLekage.
                    .TrnAuto = 0
                    .AcNo = lngPlAcNo
                    .CrDr = EnumClass.TransactionNatureEnum.Debit
                    .VoucherType = EnumClass.VoucherTypesEnum.Adjustment
                    .Particulars = "Advance Loan Recovery Charges For A/c:" & objLoanAdv.AcNo
                    ' Service tax voucher information stays only on the credit leg.
                    .ServiceTaxVoucherInfo = ""
                    If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                        ' The income leakage record is written only when both legs were inserted.
                        ' It carries the debit leg's branch, date, auto number, direction and
                        ' particulars, the charge pattern and sub-pattern, the system-calculated
                        ' and actual charges and the transaction amount.
                        AddRecToIncomeLekage(1, .BranchCode, .TrnDate, .TrnAuto, objLoanAdv.AcNo, lngPlAcNo, .CrDr, .Particulars, EnumClass.enumProducts.LoanChargesReceivable, objLoanAdv.ChargesCommPattern, objLoanAdv.ChargesCommSubPattern, objLoanAdv.SysCalcCharges, objLoanAdv.Charges, objLoanAdv.Amount, 0)
                    End If
                End If
            End With
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenLoanAdvanceRecoveryCharges", g_modName)
        Finally
            objChargesOb = Nothing
            objDT = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Posts up to two credit/debit pairs against the loan account: legal charges from Charges and
    ''' preclosure charges from PrecloserCharges. Either amount may be zero and only that pair is
    ''' skipped. It returns False without posting only when both amounts are zero or negative, or
    ''' when neither a P&amp;L account nor a charges receivable GL exists.
    ''' </summary>
    Private Function GenLoanPreCloserCharges(ByVal vNodeId As Int16, ByVal Supervisor As Integer, ByVal objLoanPreCloser As bLoanPrecloser) As Boolean
        Dim objChargesOb As New bBrGradeAcTypeCharges
        Dim objDT As New bDailyTransactions
        Dim TmpAcType As New bAccountType
        Try
            If IsNothing(objLoanPreCloser) Then Return False
            If objLoanPreCloser.Charges <= 0 And objLoanPreCloser.PrecloserCharges <= 0 Then Return False

            TmpAcType.GetRecord(Me(objLoanPreCloser.AcNo), gAcCurrency(objLoanPreCloser.AcNo))
            ' The account type's charges receivable account serves as the fallback debit account
            ' when the charge product has no P&L mapping, and the reverse.
            Dim lngGlNo As Long = TmpAcType.ChargesReceivableAcno

            Dim lngPlAcNo As Double = objChargesOb.GetPlAcForAcNoandChargeNo(objLoanPreCloser.AcNo, EnumClass.enumProducts.LoanPreCloserLegalCharges)
            Dim dtWorkingdate = FetchWorkingDate(objLoanPreCloser.BranchCode)
            If lngPlAcNo = 0 And lngGlNo = 0 Then Return False

            If lngPlAcNo = 0 Then lngPlAcNo = lngGlNo

            With objDT
                If objLoanPreCloser.Charges > 0 Then
                    .AcNo = objLoanPreCloser.AcNo
                    .BranchCode = objLoanPreCloser.BranchCode
                    .TrnDate = dtWorkingdate
                    .Amount = objLoanPreCloser.Charges
                    .CrDr = EnumClass.TransactionNatureEnum.Credit
                    .TrnType = EnumClass.TransactionTypeEnum.CASH
                    .VoucherType = EnumClass.VoucherTypesEnum.GeneralCharges
                    .VoucherTakenFrom = EnumClass.ModuleTypesEnum.LoanModule
                    .OperatorID = Supervisor
                    .EntryNode = vNodeId
                    .Supervisor = Supervisor
                    .AuthorisationNode = vNodeId
                    .AuthorisationTime = Now
                    .Particulars = "Loan Precloser Legal Charges"
                    .ServiceTaxVoucherInfo = objLoanPreCloser.STChargesVoucherInfo
                    .TrnProcessType = EnumClass.TransProcessEnum.Authorised_Transaction
                    ' Scroll ID and TD batch number come from this instance, tying these vouchers
                    ' to the current batch; the advance recovery method does not set them.
                    .ScrollID = Me.ScrollID
                    .TDBatchNumber = TDBatchNumber
                    If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                        .TrnAuto = 0
                        .AcNo = lngPlAcNo
                        .CrDr = EnumClass.TransactionNatureEnum.Debit
                        .VoucherType = EnumClass.VoucherTypesEnum.Adjustment
                        .Particulars = "Loan Precloser Legal Charges For A/c:" & objLoanPreCloser.AcNo
                        .ServiceTaxVoucherInfo = ""
                        If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                            ' Only the legal charges pair produces an income leakage record; the
                            ' preclosure pair below writes none.
                            AddRecToIncomeLekage(1, .BranchCode, .TrnDate, .TrnAuto, objLoanPreCloser.AcNo, lngPlAcNo, .CrDr, .Particulars, EnumClass.enumProducts.LoanPreCloserLegalCharges, objLoanPreCloser.ChargesCommPattern, objLoanPreCloser.ChargesCommSubPattern, objLoanPreCloser.SysCalcCharges, objLoanPreCloser.Charges, objLoanPreCloser.Amount, 0)
                        End If
                    End If
                End If

                ' Every field is set again here because objDT still holds the values of the legal
                ' charges pair when that pair ran.
                If objLoanPreCloser.PrecloserCharges > 0 Then
                    If lngGlNo = 0 Then lngGlNo = lngPlAcNo
                    .AcNo = objLoanPreCloser.AcNo
                    .BranchCode = objLoanPreCloser.BranchCode
                    .TrnDate = dtWorkingdate
                    .Amount = objLoanPreCloser.PrecloserCharges
                    .CrDr = EnumClass.TransactionNatureEnum.Credit
                    .TrnType = EnumClass.TransactionTypeEnum.CASH
                    .VoucherType = EnumClass.VoucherTypesEnum.GeneralCharges
                    .VoucherTakenFrom = EnumClass.ModuleTypesEnum.LoanModule
                    .OperatorID = Supervisor
                    .EntryNode = vNodeId
                    .Supervisor = Supervisor
                    .AuthorisationNode = vNodeId
                    .AuthorisationTime = Now
                    .Particulars = "Loan PreCloser Charges"
                    .ServiceTaxVoucherInfo = objLoanPreCloser.STChargesVoucherInfo
                    .TrnProcessType = EnumClass.TransProcessEnum.Authorised_Transaction
                    .ScrollID = Me.ScrollID
                    .TDBatchNumber = TDBatchNumber
                    If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                        .TrnAuto = 0
                        .AcNo = lngGlNo
                        .CrDr = EnumClass.TransactionNatureEnum.Debit
                        .VoucherType = EnumClass.VoucherTypesEnum.Adjustment
                        .Particulars = "Loan PreCloser Charges For A/c:" & objLoanPreCloser.AcNo
                        .ServiceTaxVoucherInfo = ""
                        ' The debit leg's insert result is not examined, and the method returns
                        ' True either way.
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End If
                End If
            End With
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenLoanPreCloserCharges", g_modName)
        Finally
            objChargesOb = Nothing
            objDT = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds an FD receipt print request that is already marked authorised, with the operator also
    ''' recorded as supervisor, and returns the result of the insert. TransactionCode defaults to 0
    ''' when omitted.
    ''' </summary>
    Private Function ADDInFDReceiptPrintQueue(ByVal pAcno As Double, ByVal pDepNo As Integer, ByVal pOpr As Integer, Optional ByVal TransactionCode As Int32 = 0) As Boolean
        Try
            Dim objFDReprint As New bFDReprint
            With objFDReprint
                .Acno = pAcno
                .DepositNo = pDepNo
                .IsAuthorised = 1 'As no authorisation needed
                .Remark = "New FD "
                .Status = 1
                .Operator_Renamed = pOpr
                .Supervisor = pOpr
                .ReprintFromModule = enumTransationModuleType.OpenFD
                .ReprintCode = enumTransationModuleType.OpenFD
                .TransactionCode = TransactionCode
                Return .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ADDInFDReceiptPrintQueue", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Generates silent interest vouchers for this transaction's amount only when the account type
    ''' at this branch and currency allows silent interest. It passes this instance itself along
    ''' with the working date, terminal and operator.
    ''' </summary>
    Public Function GenerateSilent_InterestVouchers(ByVal mWorkingDate As Object, ByVal mOperator As Integer, ByVal mTerminalId As Integer) As Boolean
        Dim objAdvDetails As bTrnAdvanceDetails
        Try
            Dim objActype As New bAccountTypeBr
            If objActype.IsSilentIntApplicable(Me(mvarAcNo), mvarBranchCode, mvarCurrencyCode) Then
                objAdvDetails = New bTrnAdvanceDetails
                objAdvDetails.Silent_Interest_Vouchers(mvarAmount, Me, mWorkingDate, mvarBranchCode, mTerminalId, mOperator, mvarCurrencyCode, False)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateSilent_InterestVouchers", g_modName)
        Finally
            objAdvDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Posts the BCTT tax pair by overwriting this instance's own mvar fields and calling its
    ''' InsertUpdateRecord twice: pAmount is credited to pAcno, then debited to pPayableAcno. After
    ''' both inserts succeed, a bBCTTTransactions row records the taxed amount, the tax and the
    ''' rate.
    ''' </summary>
    Private Function GenerateBCTTVouchers(ByVal pIsAuthorised As Boolean, ByVal pAcno As Double, ByVal pTrnDate As Object, ByVal pCurrencyCode As String, ByVal pAmount As Decimal, ByVal pintOrgCrDr As Integer, ByVal plgScrollID As Long, ByVal pTDBatchNo As Long, ByVal pParticulars As String, ByVal pOpr As Long, ByVal pSpr As Long, ByVal pEntryNode As Long, ByVal pAuthoNode As Long, ByVal plgOrgAutoNo As Double, ByVal pOrgVchType As Integer, ByVal pOrgVchTakenFrom As Integer, ByVal pPayableAcno As Double, ByVal AmountForTax As Decimal, ByVal TaxRate As Single) As Boolean

        Dim objBCTT As bBCTTTransactions

        Try
            ' The flag is raised for the length of this call and cleared in Finally, even when an
            ' exception occurs.
            IsCalledFromBCTTTransactions = True
            ' No voucher is posted if either account number or the amount is zero or negative, and
            ' the method still returns True.
            If pAcno > 0 And pPayableAcno > 0 And pAmount > 0 Then
                mvarTrnDate = pTrnDate
                mvarAcNo = pAcno
                mvarAmount = pAmount
                mvarTrnType = EnumClass.TransactionTypeEnum.GL_AC_NO_CASH_TRN
                mvarParticulars = pParticulars & GetBusinessMessage(BusinessResource.TransResource, "Trn0466")
                mvarVoucherType = EnumClass.VoucherTypesEnum.TransferVoucher
                mvarVoucherTakenFrom = pOrgVchTakenFrom
                mvarCrDr = EnumClass.TransactionNatureEnum.Credit
                mvarScrollID = plgScrollID
                mvarTDBatchNumber = pTDBatchNo
                mvarSystemGenerated = 1
                ' Status is always Authorised, while mvarAuthorised and TrnProcessType depend on
                ' pIsAuthorised; without it the pair is left as under entry.
                mvarStatus = EnumClass.StatusEnum.Authorised
                mvarAuthorised = EnumClass.AuthorisedEnum.UnAuthorised
                TrnProcessType = EnumClass.TransProcessEnum.TransactionUnderEntry

                If pIsAuthorised Then
                    mvarAuthorised = EnumClass.AuthorisedEnum.Authorised
                    TrnProcessType = EnumClass.TransProcessEnum.Authorised_Transaction
                End If

                mvarCurrencyCode = pCurrencyCode
                mvarCurrencyAmount = pAmount
                mvarCurrencyRate = 1

                mvarOperator = pOpr
                ' A supervisor of 0 falls back to the operator; for example, pSpr 0 and pOpr 17
                ' give supervisor 17.
                mvarSupervisor = IIf(pSpr = 0, pOpr, pSpr)
                mvarEntryNode = pEntryNode
                mvarAuthorisationNode = pAuthoNode

                If InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then

                    mvarAcNo = pPayableAcno
                    mvarTrnType = EnumClass.TransactionTypeEnum.GL_AC_NO_CASH_TRN
                    mvarVoucherType = EnumClass.VoucherTypesEnum.IncomeLeak
                    mvarCrDr = EnumClass.TransactionNatureEnum.Debit
                    ' Appends the credited account number to the particulars built for the credit
                    ' leg, so the debit leg names its source account.
                    mvarParticulars = mvarParticulars & " " & CStr(pAcno)

                    If InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                        objBCTT = New bBCTTTransactions
                        With objBCTT
                            .Acno = pAcno
                            ' Amount is the base the tax was worked on (AmountForTax), while
                            ' TaxAmount below is mvarAmount, which equals pAmount posted in both
                            ' legs.
                            .Amount = AmountForTax
                            ' Links the BCTT row to mvarAuto as it stands after the debit leg's
                            ' insert.
                            .Auto_Renamed = mvarAuto
                            .BranchCode = mvarBranchCode
                            .DepositNumber = mvarDepositNumber
                            .GLACNO = pPayableAcno
                            .Particulars = GetBusinessMessage(BusinessResource.TransResource, "Trn0466")
                            .TaxAmount = mvarAmount
                            .TaxPercent = TaxRate
                            .TrnDate = mvarTrnDate
                            GenerateBCTTVouchers = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End With
                        objBCTT = Nothing
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            ' Errors are reported as False here rather than rethrown through LANVOVEXError as in the
            ' other methods, so callers must check the result.
            Return False
        Finally
            objBCTT = Nothing
            IsCalledFromBCTTTransactions = False
        End Try

    End Function

    ''' <summary>
    ''' Reads the passbook-printing setting of the account type for this branch and currency. A
    ''' missing record, or a setting of zero or less, gives False.
    ''' </summary>
    Private Function IsPassbookPrintingAllow(ByVal pBranchCode As Integer, ByVal pAcType As Integer, ByVal pCurrencyCode As String) As Boolean
        Dim objActTyp As bAccountTypeBr
        Try
            IsPassbookPrintingAllow = False
            objActTyp = New bAccountTypeBr
            If objActTyp.GetRecord(pAcType, pBranchCode, pCurrencyCode, True) Then
                IsPassbookPrintingAllow = IIf(objActTyp.PassbookPrintingAllow <= 0, False, True)
            End If
            objActTyp = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsPassbookPrintingAllow", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the CPCS entry, bill and account mapping from this transaction's auto number,
    ''' branch and date; if any lookup fails, it returns True with nothing posted. A purchase posts
    ''' the margin transfer and marks the bill paid (Status 1). A redemption marks the bill received
    ''' (Status 2), computes interest and posts it between the current account and the interest
    ''' received account.
    ''' </summary>
    Private Function GenerateCPCSTransactions(ByVal mSupervisor As Integer, ByVal mAuthoNode As Integer) As Boolean

        Dim objTrnCPCS As bTrnCPCS
        Dim objCBills As bCPCSBills
        Dim objCAcMap As bCPCSAccountsMapping
        Dim objDT As bDailyTransactions
        Dim ObjActype As bAccounts
        Dim lngCPCSNO As Long
        Dim lngCurrentAcNo As Long
        Dim intIntDays As Integer
        Dim dblIntRate As Decimal
        Dim dblInterest As Decimal
        Dim strMessage As String
        Dim mOk As Boolean

        Try
            objTrnCPCS = New bTrnCPCS
            ' The stored transaction date is converted with CDate for the lookup.
            If Not objTrnCPCS.GetRecord(mvarAuto, mvarBranchCode, CDate(mvarTrnDate)) Then Return True

            objCBills = New bCPCSBills
            If Not objCBills.GetRecord(objTrnCPCS.CPCSAuto) Then Return True

            objCAcMap = New bCPCSAccountsMapping
            If Not objCAcMap.GetRecord(objCBills.CPCSAcNo) Then Return True

            lngCPCSNO = objCAcMap.CPCSAcNo
            lngCurrentAcNo = objCAcMap.CurrentAcNo


            ' If the voucher type is neither a CPCS purchase nor a redemption, nothing is posted
            ' and the function's default result, False, is returned.
            objDT = New bDailyTransactions
            'CPCS Purchase
            If mvarVoucherType = EnumClass.VoucherTypesEnum.CPCSPurchase Then
                ' Generating the Margin CPCS transaction
                With objDT
                    .AcNo = lngCurrentAcNo
                    .BranchCode = mvarBranchCode
                    .TrnDate = mvarTrnDate
                    .Amount = objCBills.MarginAmount
                    .CrDr = EnumClass.TransactionNatureEnum.Credit
                    .TrnType = EnumClass.TransactionTypeEnum.CASH
                    .VoucherType = EnumClass.VoucherTypesEnum.Adjustment
                    .VoucherTakenFrom = EnumClass.ModuleTypesEnum.CPCSBills
                    .OperatorID = mSupervisor
                    .EntryNode = mAuthoNode
                    .Supervisor = mSupervisor
                    .AuthorisationNode = mAuthoNode
                    .AuthorisationTime = Now
                    .Particulars = "CPCS Margin Transfer For CPCS A/c No : " & CStr(lngCPCSNO)
                    .ServiceTaxVoucherInfo = ""
                    .TrnProcessType = EnumClass.TransProcessEnum.Authorised_Transaction
                    If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                        ' The payment references are taken from the credit leg before TrnAuto is
                        ' cleared for the debit leg.
                        objCBills.PaymentDailyAuto = .TrnAuto
                        objCBills.PaymentBranchCode = .BranchCode
                        objCBills.PaymentScrollID = .ScrollID
                        objCBills.PaymentTDBatchID = .TDBatchNumber

                        .TrnAuto = 0
                        .AcNo = lngCPCSNO
                        .CrDr = EnumClass.TransactionNatureEnum.Debit
                        .VoucherType = EnumClass.VoucherTypesEnum.Adjustment
                        .Particulars = "CPCS Margin Transfer From A/c No : " & CStr(lngCurrentAcNo)
                        .ServiceTaxVoucherInfo = ""
                        ' The result is the debit leg's insert, and it stays False if the credit
                        ' leg fails. Only when it is True is the bill saved as paid below.
                        GenerateCPCSTransactions = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                    End If

                End With

                If GenerateCPCSTransactions Then
                    With objCBills
                        .Status = 1
                        .PaymentDate = mvarTrnDate
                        .PaymentNode = mAuthoNode
                        .PaymentOpr = mSupervisor
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    End With
                End If

            ElseIf Me.VoucherType = EnumClass.VoucherTypesEnum.CPCSRedemption Then
                objCBills.Status = 2
                objCBills.ReceiveDate = mvarTrnDate
                objCBills.ReceiveNode = mAuthoNode
                objCBills.ReceiveOpr = mSupervisor

                strMessage = ""

                ' Interest days, rate, amount and any error message come back through the
                ' variables passed in and are used below.
                mOk = objCBills.GetIntDaysRateAmount(objCBills.AutoNo, mvarTrnDate, intIntDays, dblIntRate, dblInterest, strMessage)

                ' Even when the interest calculation fails, the bill is saved with Status 2 and
                ' the receive details; the message goes to ErrorStr and False is returned.
                If Not mOk Then
                    objCBills.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    ErrorStr = strMessage
                    Return False
                End If

                ' A redemption with zero interest saves the bill and succeeds without posting any
                ' voucher.
                If dblInterest = 0 Then
                    objCBills.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    Return True
                End If

                ObjActype = New bAccounts
                ObjActype.GetRecord(lngCPCSNO, Nothing, 0, 0, True, True)
                ' Without an interest received account on the CPCS account's type, the bill is
                ' saved, error Trn0633 is set and False is returned.
                If ObjActype.AccountType.InterestReceivedAccount = 0 Then
                    objCBills.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0633")
                    Return False
                End If

                objCBills.IntDays = intIntDays
                objCBills.IntRate = dblIntRate
                objCBills.IntAmount = dblInterest

                ' Credits the interest to the current account and debits it to the interest
                ' received account. For example, 30 days at 12.5 on a purchase of 50000 gives
                ' particulars reading "Dr. Int. for 30 Days @12.50% for CPCS purchase amount
                ' 50000.00 for CPCS a/c no …".
                With objDT
                    .AcNo = lngCurrentAcNo
                    .BranchCode = mvarBranchCode
                    .TrnDate = mvarTrnDate
                    .Amount = dblInterest
                    .CrDr = EnumClass.TransactionNatureEnum.Credit
                    .TrnType = EnumClass.TransactionTypeEnum.CASH
                    .VoucherType = EnumClass.VoucherTypesEnum.Adjustment
                    .VoucherTakenFrom = EnumClass.ModuleTypesEnum.CPCSBills
                    .OperatorID = mSupervisor
                    .EntryNode = mAuthoNode
                    .Supervisor = mSupervisor
                    .AuthorisationNode = mAuthoNode
                    .AuthorisationTime = Now
                    .Particulars = "Dr. Int. for " & CStr(intIntDays) & " Days @" & dblIntRate.ToString("0.00") & "% for CPCS purchase amount " & objCBills.PurchaseAmount.ToString("0.00") & " for CPCS a/c no " & CStr(objCBills.CPCSAcNo)
                    .ServiceTaxVoucherInfo = ""
                    .TrnProcessType = EnumClass.TransProcessEnum.Authorised_Transaction
                    .ScrollID = Me.ScrollID
                    .TDBatchNumber = TDBatchNumber
                    If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                        ' The receive references are filled only when the credit leg was inserted.
                        objCBills.ReceiveDailyAuto = .TrnAuto
                        objCBills.ReceiveBranchCode = .BranchCode
                        objCBills.ReceiveScrollID = .ScrollID
                        objCBills.ReceiveTDBatchID = .TDBatchNumber

                        .TrnAuto = 0
                        .AcNo = ObjActype.AccountType.InterestReceivedAccount
                        .CrDr = EnumClass.TransactionNatureEnum.Debit
                        .VoucherType = EnumClass.VoucherTypesEnum.Adjustment
                        .Particulars = "Cr. Int. for " & CStr(intIntDays) & " Days @" & dblIntRate.ToString("0.00") & "% for CPCS purchase amount " & objCBills.PurchaseAmount.ToString("0.00") & " from a/c no " & CStr(lngCurrentAcNo)
                        .ServiceTaxVoucherInfo = ""
                        GenerateCPCSTransactions = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End If
                End With
                ' The bill is saved with its Status 2, receive details and interest figures
                ' whatever the voucher inserts returned.
                objCBills.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateCPCSTransactions", g_modName)
        Finally
            objTrnCPCS = Nothing
            objCBills = Nothing
            objCAcMap = Nothing
            objDT = Nothing
            ObjActype = Nothing
        End Try


    End Function


End Class
