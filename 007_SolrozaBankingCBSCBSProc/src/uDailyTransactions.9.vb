' Validation and posting helpers for daily transactions. They check utility, pay order and
' other-payment details, and add each failure as a resource message to the shared ErrorStr,
' followed by a "|" separator. They also write the side records for cash and clearing debits,
' clearing credits and remittances. All of them read class state (CrDr, TrnProcessType,
' VoucherTakenFrom, AcNo, Amount, RemitDetails, ClearingDetails, PayOrderDetails), which must be
' filled before they run. Debit paths can create a temporary overdraft through
' CheckAndGenerateTODEntry, and the pay order payment check reads status fields that
' UpdateRemitDetails writes.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Each missing utility field adds its own message to ErrorStr, so one call reports every blank
    ''' field instead of stopping at the first. An empty string counts as missing.
    ''' </summary>
    Private Function IsValidForUtility() As Boolean
        Try
            IsValidForUtility = True
            With UtilityDetailsObj
                ' A ServiceType of None means no utility service was chosen.
                If .ServiceType = (TrnUtilityTypes.None) Then
                    IsValidForUtility = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0144") & "|"
                End If
                If .PartyName = "" Then
                    IsValidForUtility = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0145") & "|"
                End If
                If .BillNo = "" Then
                    IsValidForUtility = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0146") & "|"
                End If
                If .BillDate = "" Then
                    IsValidForUtility = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0147") & "|"
                End If
                If .RefNo = "" Then
                    IsValidForUtility = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0493") & "|"
                End If
                If .RefDate = "" Then
                    IsValidForUtility = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0148") & "|"
                End If
            End With
            IsValidForUtility = True
        Catch ex As Exception
            ' Exceptions are wrapped with the method and module name and rethrown to the caller.
            Throw LANVOVEXError(ex, "IsValidForUtility", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Checks a pay order being paid out: its instrument number, cheque age and cash ceiling, the
    ''' stored pay order record and amount, lost-draft status, and any remittance already booked for
    ''' the instrument. Checks keep running after a failure so several messages can collect in
    ''' ErrorStr. The cash ceiling is the exception and returns at once.
    ''' </summary>
    Private Function IsValidPayOrderPayment() As Boolean
        Dim objPayOrder As bPayOrderTransactions
        Dim objDraftLost As bDraftLost
        Dim objRemitTran As bRemitTransaction
        Dim objRemitParam As bRemitBrParameters
        Dim ValidityPeriod As Int16
        Dim ChrgStr As String
        Try
            objPayOrder = New bPayOrderTransactions
            objDraftLost = New bDraftLost
            objRemitTran = New bRemitTransaction
            objDraftLost = New bDraftLost
            objRemitTran = New bRemitTransaction
            IsValidPayOrderPayment = True
            ' An instrument number of zero means none was entered. Every other check depends on
            ' it, so they all sit in the Else branch.
            If RemitDetails.InstrumentNumber = 0 Then
                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0149") & "|"
                IsValidPayOrderPayment = False
            Else
                ' Cheques dated after a fixed cutoff take their validity period in months from
                ' GetValidChqPeriod. Older cheques keep six months.
                If CDate(ChequeDate) > CDate("31-Mar-2012") Then
                    ValidityPeriod = GetValidChqPeriod()
                Else
                    ValidityPeriod = 6
                End If
                ' A cheque is stale when dated before TrnDate minus ValidityPeriod months. With 3
                ' months, a cheque dated four months before TrnDate fails and one dated two months
                ' before passes. The period is also put into the message text.
                If CDate(ChequeDate) < DateAdd(DateInterval.Month, -ValidityPeriod, CDate(TrnDate)) Then
                    IsValidPayOrderPayment = False
                    ErrorStr = ErrorStr + String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0150"), ValidityPeriod) & "|"
                End If

                If CrDr = TransactionNatureEnum.CashOut Then
                    objRemitParam = New bRemitBrParameters
                    ' The ceiling comes from the branch remittance parameters for pay orders. A
                    ' MaxAmountCashWithdraw of zero means no cap, so only a positive limit that
                    ' the amount exceeds fails.
                    If objRemitParam.GetRecord(mvarBranchCode, RemittanceParam.PayOrder, mvarAcNo) Then
                        If objRemitParam.MaxAmountCashWithdraw > 0 And mvarAmount > objRemitParam.MaxAmountCashWithdraw Then
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0177") & "|"
                            IsValidPayOrderPayment = False
                            ' Returns immediately, so the record, lost-draft and remittance checks
                            ' below are not run for an over-limit cash payment.
                            Exit Function
                        End If
                    End If

                End If
                objPayOrder = New bPayOrderTransactions
                ' The pay order is looked up by branch, account, cheque date and instrument
                ' number. Not finding it fails the payment.
                If objPayOrder.GetRecordForTrans(BranchCode, AcNo, ChequeDate, RemitDetails.InstrumentNumber) = False Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0151") & "|"
                    IsValidPayOrderPayment = False
                Else
                    ChrgStr = ""
                    ' Instrument validity is checked only for real transactions and for pay order
                    ' clearing-out vouchers. IsValidInstrument returns its reason in ChrgStr,
                    ' which is appended as the message.
                    If TrnProcessType = TransProcessEnum.RealTransaction Or (TrnProcessType = TransProcessEnum.Vouchers And VoucherTakenFrom = ModuleTypesEnum.PAY_ORDER And CrDr = TransactionNatureEnum.ClearingOut) Then
                        If TrnProcessType = TransProcessEnum.Vouchers And VoucherTakenFrom = ModuleTypesEnum.PAY_ORDER And CrDr = TransactionNatureEnum.ClearingOut Then
                            ' Status 1 with no paid supervisor is the state UpdateRemitDetails
                            ' leaves after a non-voucher payment. The voucher that completes that
                            ' payment therefore does not run the instrument check.
                            If (objPayOrder.Status = 1 And objPayOrder.PaidSupervisor = 0) Then

                            ElseIf objPayOrder.IsValidInstrument(ChrgStr) = False Then
                                ErrorStr = ErrorStr + ChrgStr & "|"
                                IsValidPayOrderPayment = False
                            End If
                        Else
                            If objPayOrder.IsValidInstrument(ChrgStr) = False Then
                                ErrorStr = ErrorStr + ChrgStr & "|"
                                IsValidPayOrderPayment = False
                            End If
                        End If

                    End If
                    ' The paid amount must match the amount stored on the pay order exactly.
                    If objPayOrder.Amount <> Amount Then
                        IsValidPayOrderPayment = False
                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0152") & "|"
                    End If
                    ChrgStr = ""
                End If

                ' A lost-draft record for this instrument blocks payment. Cancellation, encashment
                ' and bank revalidation share one message, while reissue-lost, back-later advice
                ' and indemnity received share another. Other operation types do not block.
                If objDraftLost.GetRecordOnInstNo("", RemitDetails.InstrumentNumber, RemittanceParam.PayOrder, False, "", Nothing) = True Then
                    If objDraftLost.DBOperationType = RemitTransOperationType.Cancellation Or objDraftLost.DBOperationType = RemitTransOperationType.Encashment Or objDraftLost.DBOperationType = RemitTransOperationType.BankRevalidated Then
                        IsValidPayOrderPayment = False
                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0153") & "|"
                    ElseIf objDraftLost.DBOperationType = RemitTransOperationType.ReIssueLost Or objDraftLost.DBOperationType = RemitTransOperationType.BackLaterAdvice Or objDraftLost.DBOperationType = RemitTransOperationType.IndemnityReceived Then
                        IsValidPayOrderPayment = False
                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0154") & "|"
                    End If
                End If
                With RemitDetails
                    ' Any remittance transaction already recorded for this instrument on TrnDate
                    ' fails the check. A different message is used when that transaction is itself
                    ' a pay order payment.
                    If objRemitTran.GetRecord(BranchCode, .InstrumentNumber, TrnDate, RemittanceParam.PayOrder, "", "") Then
                        If objRemitTran.TrnType = RemitTrnTypeEnum.PayOrderPayment Then
                            IsValidPayOrderPayment = False
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0155") & "|"
                        Else
                            IsValidPayOrderPayment = False
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0156") & "|"
                        End If
                    End If
                End With
            End If
            objPayOrder = Nothing
            objDraftLost = Nothing
            objRemitTran = Nothing
        Catch ex As Exception
            ' An exception makes the check fail without adding a message.
            IsValidPayOrderPayment = False
        End Try
    End Function
    ''' <summary>
    ''' Fills OtherPayment.TDSAmount from bOthPayGLPLMaster for this account, amount and date. When
    ''' pIsForVchUpadte is set, the amount is recalculated even if one is already present; otherwise
    ''' an existing nonzero amount is kept.
    ''' </summary>
    Private Function IsValidForOthPay(Optional ByVal pIsForVchUpadte As Boolean = False) As Boolean
        Dim objOthPay As bOthPayGLPLMaster
        Dim TDSAmt As Decimal
        Try
            objOthPay = New bOthPayGLPLMaster
            IsValidForOthPay = True
            objOthPay = New bOthPayGLPLMaster
            If OtherPayment.TDSAmount = 0 Or pIsForVchUpadte Then
                If objOthPay.GetTDSAmount(AcNo, Amount, TrnDate, TDSAmt) Then
                    OtherPayment.TDSAmount = TDSAmt
                Else
                    ' On failure the master's own error text is appended to ErrorStr unchanged.
                    IsValidForOthPay = False
                    ErrorStr += objOthPay.ErrorStr
                End If
            End If
            objOthPay = Nothing
        Catch ex As Exception
            ' An exception makes the check fail without adding a message.
            IsValidForOthPay = False
        End Try
    End Function
    ''' <summary>
    ''' Works out whether a debit takes a savings or current account past its available funds. When
    ''' blnGenTODEntry is set, it records the shortfall as a temporary overdraft: an unauthorised
    ''' customer credit line, a pending limit on the account, and an SBCA TOD entry tied to the
    ''' transaction. Reasons that block the overdraft come back in poutErrMsg.
    ''' </summary>
    Private Function CheckAndGenerateTODEntry(ByVal blnGenTODEntry As Boolean, ByVal pAutoNo As Long, ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pAcno As Double, ByVal pCrDr As TransactionNatureEnum, ByVal pTransAmt As Decimal, ByVal pOpr As Int32, ByVal pEntryNode As Int32, ByRef poutErrMsg As String) As Boolean
        Dim TODAmount As Decimal = 0
        Dim TODDP As Decimal = 0
        Dim TODCB As Decimal = 0
        Dim TODFreezeAmt As Decimal = 0
        Dim TODValidPeriod As Int16 = 0
        Dim objAcc As bAccounts
        Dim objCrLine As bCustomerCreditLine
        Dim objLimitAccount As bLimitAccount
        Dim TypeOfAcc As BaseTypeEnum
        Try
            ' Only savings and current accounts are handled; other base types go straight to the
            ' end.
            TypeOfAcc = gBaseType(pAcno)
            If TypeOfAcc = BaseTypeEnum.SavingAccounts Or TypeOfAcc = BaseTypeEnum.CurrentAccount Then
                objAcc = New bAccounts
                If objAcc.GetRecord(pAcno, Nothing, 0, 0, True, True) Then
                    ' Accounts whose type does not pass debits under the drawing limit skip the
                    ' check entirely.
                    If objAcc.AccountTypeBranch.PassUnderDisWithLimit = 0 Then
                        CheckAndGenerateTODEntry = True
                        Exit Function
                    End If
                    TODCB = objAcc.AccountMaster.ClearBalance
                    TODDP = objAcc.AccountMaster.DrawingPower
                    TODFreezeAmt = objAcc.AccountMaster.FreezingAmount
                    ' Available funds are clear balance, minus frozen amount, minus this debit,
                    ' plus drawing power. Balance 1000, frozen 200, drawing power 300 and a debit
                    ' of 1500 give -400, so a TOD of 400 is needed. A result of zero or more needs
                    ' none.
                    TODAmount = TODCB - TODFreezeAmt - pTransAmt + TODDP
                    If TODAmount >= 0 Then
                        CheckAndGenerateTODEntry = True
                        Exit Function
                    Else
                        TODAmount = Math.Abs(TODAmount)
                    End If
                    ' A shortfall on an account type that does not allow TOD is rejected with a
                    ' message.
                    If objAcc.AccountTypeBranch.TODAllowed = False Then
                        poutErrMsg = GetBusinessMessage(BusinessResource.TransResource, "Trn0157")
                        CheckAndGenerateTODEntry = False
                        Exit Function
                    End If
                    ' The overdraft lasts MaxLimitPeriodDays. Zero days is rejected because no
                    ' validity period is configured.
                    TODValidPeriod = objAcc.AccountTypeBranch.MaxLimitPeriodDays
                    If TODValidPeriod = 0 Then
                        poutErrMsg = GetBusinessMessage(BusinessResource.TransResource, "Trn0158")
                        CheckAndGenerateTODEntry = False
                        Exit Function
                    End If
                    If blnGenTODEntry Then
                        'generate creditline and generate TOD entry in SBCA limit
                        With objAcc
                            objCrLine = New bCustomerCreditLine
                            objCrLine.CustNo = .CustomerNumber
                            objCrLine.BranchCode = .BranchCode
                            objCrLine.BankCrLineNo = 1
                            objCrLine.Amount = TODAmount
                            objCrLine.CreateDate = pTrnDate
                            objCrLine.Startdate = pTrnDate
                            ' The end date counts the transaction day itself, so a 30-day period
                            ' starting on TrnDate ends 29 days later.
                            objCrLine.EndDate = DateAdd(DateInterval.Day, TODValidPeriod - 1, pTrnDate)
                            objCrLine.Authorised = YesNoEnum.No
                            objCrLine.OperatorID = pOpr
                            objCrLine.Supervisor = pOpr
                            ' The credit line is inserted first because the limit below takes its
                            ' CrLineNo.
                            objCrLine.InsertUpdateRecord(DataUpdateEnum.Insert)
                        End With
                        objLimitAccount = New bLimitAccount
                        With objLimitAccount
                            .Acno = pAcno
                            .BranchCode = objAcc.BranchCode
                            ' Links the limit to the credit line just inserted.
                            .CustCreditLineNo = objCrLine.CrLineNo
                            .SecurityBaseCode = 0
                            .EffectiveDate = pTrnDate
                            .LimitNature = LimitLoanBase.LimitCrLine
                            .SecurityCode = LimitSecurity.UnSecurity
                            .Amount = TODAmount
                            .DrawingPower = TODAmount
                            .StockValue = TODAmount
                            .SanctionDate = pTrnDate
                            .DocEffectiveDate = pTrnDate
                            .DPEffectiveDate = pTrnDate
                            .DocumentDate = pTrnDate
                            .EffectiveDate = pTrnDate
                            .StockEffectiveDate = pTrnDate
                            .RenewalDate = DateAdd(DateInterval.Day, TODValidPeriod - 1, pTrnDate)
                            .DocRenewalDate = .RenewalDate
                            .StockRenewalDate = .RenewalDate
                            ' The limit is pending and unauthorised. Its amount, drawing power and
                            ' stock value all equal the shortfall, and its renewal dates follow
                            ' the credit line period.
                            .Status = LimitsStatusEnum.EnumLimit_Pending
                            .Authorised = YesNoEnum.No
                            .MarginPercentage = 0
                            .Operator_Renamed = pOpr
                            .Supervisor = pOpr
                            .EntryNode = pEntryNode
                            .AuthorisationNode = pEntryNode
                            .CreatedOn = pTrnDate
                            ' The TOD entry is written only once the limit row is inserted,
                            ' because it needs the new LimitNumber. objTrans is created on first
                            ' use.
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                If objTrans Is Nothing Then
                                    objTrans = New dDailytransactions
                                End If
                                objTrans.InsertSBCATODEntry(pAutoNo, pBranchCode, pTrnDate, pAcno, .LimitNumber, .CustCreditLineNo, pOpr, pEntryNode, AuthorisedEnum.UnAuthorised, 1)
                            End If
                        End With
                    End If

                End If
            End If

        Catch ex As Exception
            ' Exceptions are wrapped with the method and module name and rethrown.
            Throw LANVOVEXError(ex, "CheckAndGenerateTODEntry", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Posts the side effects of a cash withdrawal: TOD generation, cheque details, token release
    ''' and weekly debit turnover. Only CashOut transactions do anything here.
    ''' </summary>
    Private Sub UpdateDebitCash(ByRef UpdateMode As DataUpdateEnum)
        Dim blnRetCode As Boolean
        Dim CurrTokenID As String
        Dim objBankParam As bBankParameters
        Dim objDailyTrans As dDailytransactions
        Dim objTok As New bTokenMaster
        Dim ErrMsg As String = ""
        Try

            CurrTokenID = TokenID


            If CrDr = TransactionNatureEnum.CashOut Then
                objBankParam = New bBankParameters
                ' Bank parameters are read once here and used both for the TOD check and for the
                ' turnover update below.
                objBankParam.GetRecord()
                ' A TOD is generated only for authorised vouchers being inserted or updated, and
                ' not for mutual banks. The supervisor is recorded when present, otherwise the
                ' operator.
                If TrnProcessType = TransProcessEnum.Vouchers And mvarAuthorised = YesNoEnum.Yes And (UpdateMode = DataUpdateEnum.Insert Or UpdateMode = DataUpdateEnum.Update) Then
                    If objBankParam.BankNature <> BankNatureEnum.Mutual Then
                        CheckAndGenerateTODEntry(True, mvarAuto, mvarBranchCode, mvarTrnDate, mvarAcNo, TransactionNatureEnum.CashOut, mvarAmount, IIf(mvarSupervisor = 0, mvarOperator, mvarSupervisor), mvarEntryNode, ErrMsg)
                    End If
                End If
                ' Cheque details are written for vouchers and for offline postings.
                If TrnProcessType = TransProcessEnum.Vouchers Or PostOffLine Then
                    UpdateChequeDetails(UpdateMode)
                End If
                ' When UpdateMode is 1, the transaction's token is looked up by branch and set to
                ' status 1. With no token the method returns here, which also skips the weekly
                ' turnover update below.
                If UpdateMode = 1 Then
                    If CurrTokenID = "" Then
                        Exit Sub
                    End If
                    objTok = New bTokenMaster
                    If objTok.GetRecord(BranchCode, CurrTokenID) Then
                        objTok.Status = 1
                        blnRetCode = objTok.InsertUpdateRecord(DataUpdateEnum.Update)
                    End If
                End If
                ' Weekly debit turnover grows only for regular banks, and only when an authorised
                ' voucher is posted.
                If objBankParam.BankNature = BankNatureEnum.Regular Then
                    If TrnProcessType = TransProcessEnum.Vouchers And mvarAuthorised = YesNoEnum.Yes Then
                        objDailyTrans = New dDailytransactions
                        objDailyTrans.UpdateWeeklyDrTurnOver(mvarAcNo, mvarAmount)
                        objDailyTrans = Nothing
                    End If
                End If
            End If


            objTok = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDebitCash", g_modName)
        Finally
            ' Cleared in Finally so the reference is released on both normal exit and rethrow.
            objBankParam = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Writes the clearing detail row for a clearing credit in two cases: it comes from the
    ''' clearing or pay order modules, or it is a pay order cancel, pay order payment or DD cancel
    ''' voucher. The transaction must also be real, simulated or auto-booked, and not posted
    ''' offline. A failed write appends a message.
    ''' </summary>
    Public Sub UpdateCreditClearing(ByRef UpdateMode As DataUpdateEnum, Optional ByVal pOrgAcNo As Double = 0)
        Dim blnRetCode As Boolean
        Try
            If CrDr = TransactionNatureEnum.ClearingIn And (VoucherTakenFrom = ModuleTypesEnum.ClearingVoucherWithUpdation Or VoucherTakenFrom = ModuleTypesEnum.ClearingModule Or VoucherTakenFrom = ModuleTypesEnum.PAY_ORDER Or VoucherType = VoucherTypesEnum.PayOrderCancel Or VoucherType = VoucherTypesEnum.PayOrderPayment Or VoucherType = VoucherTypesEnum.DDCancel) Then
                If (TrnProcessType = TransProcessEnum.RealTransaction Or TrnProcessType = TransProcessEnum.Simulator Or TrnProcessType = TransProcessEnum.AutoBooking) And PostOffLine = False Then
                    ' ClearingDetails is created on demand, so a caller may fill it beforehand or
                    ' leave it empty.
                    If ClearingDetails Is Nothing Then
                        ClearingDetails = New bTrnClgDetails
                    End If
                    With ClearingDetails
                        ' A nonzero pOrgAcNo is recorded instead of AcNo.
                        .Acno = IIf(pOrgAcNo <> 0, pOrgAcNo, AcNo)
                        .BranchCode = BranchCode
                        .TrnAuto = Auto_Renamed
                        .TrnDate = TrnDate
                        blnRetCode = .InsertUpdateRecord(UpdateMode)
                        If blnRetCode = False Then
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0159") & "|"
                        End If
                    End With
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Handles a clearing debit. It first writes the clearing detail row for real or simulated
    ''' transactions not posted offline. For vouchers it then generates any TOD, updates cheque
    ''' details and, on insert, records the constituent-bank DD cheque.
    ''' </summary>
    Private Sub UpdateDebitClearing(ByRef UpdateMode As DataUpdateEnum)
        Dim blnRetCode As Boolean
        Dim ErrMsg As String = ""
        Try
            If CrDr = TransactionNatureEnum.ClearingOut Then
                If (TrnProcessType = TransProcessEnum.RealTransaction Or TrnProcessType = TransProcessEnum.Simulator) And PostOffLine = False Then
                    If ClearingDetails Is Nothing Then
                        ClearingDetails = New bTrnClgDetails
                    End If
                    With ClearingDetails
                        .Acno = AcNo
                        .BranchCode = BranchCode
                        .TrnAuto = Auto_Renamed
                        .TrnDate = TrnDate
                        blnRetCode = .InsertUpdateRecord(UpdateMode)
                        If blnRetCode = False Then
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0159") & "|"
                            ' A failed clearing row ends the method, so the TOD, cheque and
                            ' constituent-bank steps below do not run.
                            Exit Sub
                        End If
                    End With
                End If
                If TrnProcessType = TransProcessEnum.Vouchers And mvarAuthorised = YesNoEnum.Yes And (UpdateMode = DataUpdateEnum.Insert Or UpdateMode = DataUpdateEnum.Update) Then
                    ' Uses the same TOD rule as cash debits, with no bank nature test. The
                    ' supervisor is used when set, otherwise the operator.
                    CheckAndGenerateTODEntry(True, mvarAuto, mvarBranchCode, mvarTrnDate, mvarAcNo, TransactionNatureEnum.ClearingOut, mvarAmount, IIf(mvarSupervisor = 0, mvarOperator, mvarSupervisor), mvarEntryNode, ErrMsg)
                End If
                If TrnProcessType = TransProcessEnum.Vouchers Or PostOffLine Then
                    UpdateChequeDetails(UpdateMode)
                End If

                ' The constituent-bank special entry is made only on insert, and only when
                ' IsChqOfConstituentBank is 1.
                If IsDBNull(IsChqOfConstituentBank) = False Then
                    If IsChqOfConstituentBank = 1 Then
                        If UpdateMode = DataUpdateEnum.Insert Then
                            UpdateTrnSplForConstBankDDChq()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Writes remittance rows for demand drafts, pay orders and utility payments, then maintains
    ''' the pay order register. A voucher issue adds a new pay order record, a not-satisfactory run
    ''' sets status 2, and a pay order cashed or cleared out is marked paid.
    ''' </summary>
    Private Sub UpdateRemitDetails(ByRef UpdateMode As DataUpdateEnum)
        Dim blnRetCode As Boolean
        Dim IsUtility As Boolean
        Try
            ' A utility payment is recognised from RemitDetails.ModuleType, not from the voucher
            ' type.
            If Not RemitDetails Is Nothing Then
                If RemitDetails.ModuleType = ModuleTypesEnum.Utility Then
                    IsUtility = True
                End If
            End If
            If VoucherType = VoucherTypesEnum.DemandDraft Or VoucherType = VoucherTypesEnum.PayOrder Or IsUtility Then
                ' Remittance rows are written for utility payments, real and simulated
                ' transactions, and vouchers from the SBCA or CACASA modules. They are never
                ' written for offline posting.
                If (IsUtility Or TrnProcessType = TransProcessEnum.RealTransaction Or TrnProcessType = TransProcessEnum.Simulator Or (TrnProcessType = TransProcessEnum.Vouchers And (VoucherTakenFrom = ModuleTypesEnum.SBCA Or VoucherTakenFrom = ModuleTypesEnum.CACASA))) And PostOffLine = False Then
                    If RemitDetails Is Nothing Then
                        RemitDetails = New bTrnRemitDetails
                    End If
                    ' Vouchers reload the stored remittance details before rewriting them.
                    If TrnProcessType = TransProcessEnum.Vouchers Then
                        GetRemitDetails(Nothing)
                    End If
                    With RemitDetails
                        .Acno = AcNo
                        .BranchCode = BranchCode
                        .AutoID = Auto_Renamed
                        .TrnDate = TrnDate
                        ' The sub-transaction code is "DD" for demand drafts and utility payments,
                        ' and "BC" for the remaining case here, pay orders.
                        .SUBTRCODE = IIf(VoucherType = VoucherTypesEnum.DemandDraft Or RemitDetails.ModuleType = ModuleTypesEnum.Utility, "DD", "BC")
                        blnRetCode = .InsertUpdateRecord(UpdateMode)
                        If blnRetCode = False Then
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0160") & "|"
                            Exit Sub
                        End If
                    End With
                End If
            End If
            If VoucherType = VoucherTypesEnum.PayOrder Then
                If PayOrderDetails Is Nothing Then
                    PayOrderDetails = New bPayOrderTransactions
                End If
                ' Pay order issue is handled for CrDr values 1 to 3.
                If CrDr >= 1 And CrDr <= 3 Then
                    If TrnProcessType = TransProcessEnum.Vouchers Then
                        With PayOrderDetails
                            .Acno = AcNo
                            .BranchCode = BranchCode
                            .Auto_Renamed = Auto_Renamed
                            .TrnDate = TrnDate
                            .Amount = Amount
                            .Operator_Renamed = Operator_Renamed
                            .Supervisor = Supervisor
                            .Favouring = RemitDetails.Favouring
                            .AuthoSign1 = RemitDetails.AuthoriseSign1
                            .AuthoSign2 = RemitDetails.AuthoriseSign2
                            .CrossingMarking = RemitDetails.CrossMarking
                            .Commission = RemitDetails.Commission
                            .RemmitterName = RemitDetails.RemmiterName
                            .AccountParticular = RemitDetails.BCRemarks
                            .InstrumentFrom = RemitDetails.InstrumentFrom
                            .ProtectionNumber = RemitDetails.ProtectionNumber
                            ' New pay orders start with status 0 and unprinted. If an instrument
                            ' number is already assigned, the record is marked printed and carries
                            ' the alpha series.
                            .Status = 0
                            .PrintedStatus = 0
                            .CrDr = CrDr

                            If VoucherType = VoucherTypesEnum.PayOrder AndAlso RemitDetails.InstrumentNumber <> 0 Then
                                .InstrumentNumber = RemitDetails.InstrumentNumber
                                .alphaseries = RemitDetails.InstrumentAlpha
                                .PrintedStatus = 1
                            End If

                            blnRetCode = .InsertUpdateRecord(DataUpdateEnum.Insert)
                            If blnRetCode = False Then
                                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0161") & "|"
                                Exit Sub
                            End If
                        End With
                        ' After the pay order is inserted, the remittance details are reloaded. If
                        ' an instrument number exists, they are stamped as printed by the
                        ' supervisor from the authorisation node.
                        If VoucherType = VoucherTypesEnum.PayOrder Then
                            If TrnProcessType = TransProcessEnum.Vouchers Then
                                GetRemitDetails(Nothing)
                                With RemitDetails
                                    If .InstrumentNumber <> 0 Then
                                        .PrintedBy = Supervisor
                                        .PrintedFromNode = mvarAuthorisationNode
                                        .PrintStatus = 1
                                        blnRetCode = .InsertUpdateRecord(UpdateMode)
                                        If blnRetCode = False Then
                                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0160") & "|"
                                            Exit Sub
                                        End If
                                    End If
                                End With
                            End If
                        End If
                    ElseIf TrnProcessType = TransProcessEnum.NotSatisfactory Then
                        With PayOrderDetails
                            ' A not-satisfactory transaction marks the existing pay order with
                            ' status 2.
                            .Status = 2
                            blnRetCode = .InsertUpdateRecord(DataUpdateEnum.Update)
                        End With
                    End If
                End If
                ' On payout, the issued pay order is found by branch, account, cheque date and
                ' instrument number. It is marked paid with status 1, the paying operator and the
                ' date. The paying supervisor is filled only for vouchers, which
                ' IsValidPayOrderPayment relies on.
                If CrDr = TransactionNatureEnum.CashOut Or CrDr = TransactionNatureEnum.ClearingOut Or CrDr = TransactionNatureEnum.LocalClearingOut Then
                    With PayOrderDetails
                        If .GetRecordForTrans(BranchCode, AcNo, ChequeDate, RemitDetails.InstrumentNumber) Then
                            .Status = 1
                            .PaidOperator = Operator_Renamed
                            .PaymentDate = TrnDate
                            If TrnProcessType = TransProcessEnum.Vouchers Then
                                .PaidSupervisor = Supervisor
                            End If
                            ' Inquiry and not-satisfactory runs undo the payment: status goes back
                            ' to 0, the payment date becomes DBNull and the paid supervisor
                            ' becomes 0.
                            If TrnProcessType = TransProcessEnum.Inquiry Or TrnProcessType = TransProcessEnum.NotSatisfactory Then
                                .Status = 0
                                .PaymentDate = System.DBNull.Value
                                .PaidSupervisor = 0
                            End If
                            blnRetCode = .InsertUpdateRecord(DataUpdateEnum.Update)
                            If blnRetCode = False Then
                                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0162") & "|"
                                Exit Sub
                            End If
                        End If
                    End With
                End If
                ' Cleared so the next transaction builds its pay order details from scratch.
                PayOrderDetails = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
