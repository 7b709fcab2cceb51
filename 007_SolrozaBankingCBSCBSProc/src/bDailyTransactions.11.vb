' Validates and posts parts of a daily transaction: pay order payments, tax deducted on other
' payments, third-party insurance sales, cash and clearing debits, clearing credits, and TOD
' limits for loan and advance accounts. Validation methods set their Boolean result and append
' pipe-terminated messages to the shared ErrorStr instead of throwing, so one pass can report
' several failed rules. The update methods read the class's current transaction state (account,
' branch, date, amount, CrDr nature, process type, PostOffLine) and write detail records through
' helper business objects. UpdateDebitCash and UpdateDebitClearing both run
' CheckAndGenerateTODEntry for payment processing before cheque details are updated. Unexpected
' exceptions are rethrown after wrapping with LANVOVEXError and the module name.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData


Partial Public Class bDailyTransactions
       Inherits BusinessCommon
	Implements System.IDisposable
	

#Region "New Class Added For Other PAyment Transaction"
#End Region
	
       ''' <summary>
       ''' Checks a pay order payment against the instrument records and returns False if any rule
       ''' fails. Only a missing instrument number or a cash refund over the branch cap exits early;
       ''' every other check keeps going and adds its own message, so the result can carry several
       ''' errors.
       ''' </summary>
       Private Function IsValidPayOrderPayment() As Boolean
           Dim objPayOrderTrn As bPayOrderTransactions
           Dim objRemitMstr As bDraftLost
           Dim objRemitTrn As bRemitTransaction
           Dim ErrMsg As String = ""
           Dim RemitInstrument As Short

           Try
               objRemitMstr = New bDraftLost

               objRemitTrn = New bRemitTransaction

               Dim OBJRemitBrParam As bRemitBrParameters

               objPayOrderTrn = New bPayOrderTransactions

               IsValidPayOrderPayment = True

               If RemitDetails.InstrumentNumber = 0 Then
                   ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0149") & "|" 'Instrument Number is Missing.
                   IsValidPayOrderPayment = False
                   Exit Function
               End If

               ' The validity period in months depends on the cheque date. After a fixed cutoff,
               ' GetValidChqPeriod supplies the period; before it, the period is six months.
               If CDate(ChequeDate) > CDate("31-Mar-2012") Then
                   RemitInstrument = GetValidChqPeriod()
               Else
                   RemitInstrument = 6
               End If

               'Cheque Validity is passed only for remit/DD type of trn in Tran process.
               If CDate(ChequeDate) < DateAdd(Microsoft.VisualBasic.DateInterval.Month, -RemitInstrument, CDate(TrnDate)) Then
                   IsValidPayOrderPayment = False
                   ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0150"), RemitInstrument) & "|" 'Out Dated Cheque
               End If

               '- Pay Order Refund Transaction Flow
               If CrDr = TransactionNatureEnum.CashDebit Then
                   OBJRemitBrParam = New bRemitBrParameters

                   'Check Maximum Allowed Amt for Cash Withdraw
                   If OBJRemitBrParam.GetRecord(mvarBranchCode, RemittanceParam.isRemitPayOrder, mvarAcNo) Then
                       ' A cap of zero means no limit. Only a positive cap that the amount exceeds
                       ' blocks the refund.
                       If OBJRemitBrParam.MaxAmountCashWithdraw > 0 And mvarAmount > OBJRemitBrParam.MaxAmountCashWithdraw Then
                           ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0177") & "|" 'PO pYMT Refund not allowed
                           IsValidPayOrderPayment = False
                           Exit Function
                       End If
                   End If
               End If

               objPayOrderTrn = New bPayOrderTransactions

               ' Looks up the issued pay order by branch, account, cheque date and instrument
               ' number. If it is not found, only the instrument and amount checks inside this If
               ' are skipped; the later checks still run.
               If Not objPayOrderTrn.GetRecordForTrans(PayOrderDetails.BranchCode, AcNo, ChequeDate, RemitDetails.InstrumentNumber) Then
                   ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0151") & "|" 'Invalid Instrument Detail
                   IsValidPayOrderPayment = False
               Else
                   ErrMsg = ""

                   ' In VB, And binds tighter than Or. So this block runs for any cash process, or
                   ' for a payment process that is a clearing debit of a voucher from pay order
                   ' sale.
                   If TrnProcessType = TransProcessEnum.ProcTransCash Or TrnProcessType = TransProcessEnum.ProcTransPayment And VoucherTakenFrom = ModuleTypesEnum.PayOrderSale And CrDr = TransactionNatureEnum.ClearingDebit Then
                       If TrnProcessType = TransProcessEnum.ProcTransPayment And VoucherTakenFrom = ModuleTypesEnum.PayOrderSale And CrDr = TransactionNatureEnum.ClearingDebit Then
                           ' For the payment/clearing case, a pay order that is still issued with
                           ' no paying supervisor is accepted without calling IsValidInstrument.
                           ' In every other case, IsValidInstrument decides and supplies the
                           ' message.
                           If objPayOrderTrn.Status = PayOrderStatusEnum.POIssued And objPayOrderTrn.PaidSupervisor = 0 Then
                           ElseIf Not objPayOrderTrn.IsValidInstrument(ErrMsg) Then
                               ErrorStr = ErrorStr & ErrMsg & "|"
                               IsValidPayOrderPayment = False
                           End If
                       ElseIf Not objPayOrderTrn.IsValidInstrument(ErrMsg) Then
                           ErrorStr = ErrorStr & ErrMsg & "|"
                           IsValidPayOrderPayment = False
                       End If
                   End If

                   ' The entered amount must equal the pay order amount exactly; any difference
                   ' fails.
                   If objPayOrderTrn.Amount <> Amount Then
                       IsValidPayOrderPayment = False
                       ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0152") & "|" 'Given Amount doesnot match with actual payorder number
                   End If

                   ErrMsg = ""
               End If

               ' The crossing-type check applies only to cash withdrawals under cash processing.
               ' IsValidPOCrossingType adds its own messages, so only the result is cleared here.
               If TrnProcessType = TransProcessEnum.ProcTransCash And CrDr = TransactionNatureEnum.CashDebit Then
                   If Not IsValidPOCrossingType() Then
                       IsValidPayOrderPayment = False
                   End If
               End If

               'Is Paid Instrument
               If objRemitMstr.GetRecordOnInstNo("", RemitDetails.InstrumentNumber, RemittanceParam.isRemitPayOrder, False, "", Nothing) Then
                   If objRemitMstr.DBOperationType = RemitTransOperationType.PaidDrafts Or objRemitMstr.DBOperationType = RemitTransOperationType.ManualDrafts Or objRemitMstr.DBOperationType = RemitTransOperationType.ElectronicIssuedDrafts Then

                       IsValidPayOrderPayment = False
                       ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0153") & "|"
                   ElseIf objRemitMstr.DBOperationType = RemitTransOperationType.LostDraftsRepayment Or objRemitMstr.DBOperationType = RemitTransOperationType.ManualLostDraftRepaymentClaim Or objRemitMstr.DBOperationType = RemitTransOperationType.ElectronicLostDraftRepaymentClaim Then
                       IsValidPayOrderPayment = False
                       ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0154") & "|" 'Invalid PayOrder Payment 
                   End If
               End If

               'Is Paid Instrument
               If objRemitTrn.GetRecord(PayOrderDetails.BranchCode, RemitDetails.InstrumentNumber, TrnDate, RemittanceParam.isRemitPayOrder, "", "") Then
                   If objRemitTrn.TrnType = RemitTrnTypeEnum.PayOrderPayment Then
                       IsValidPayOrderPayment = False
                       ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0155") & "|" 'Invalid PayOrder Payment
                   Else
                       IsValidPayOrderPayment = False
                       ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0156") & "|" 'Invalid Instrument Detail
                   End If
               End If

           Catch ex As Exception
               Throw LANVOVEXError(ex, "IsValidPayOrderPayment", g_modName)
           Finally
               objPayOrderTrn = Nothing
               objRemitMstr = Nothing
               objRemitTrn = Nothing
           End Try

       End Function
	
       ''' <summary>
       ''' Fills OtherPayment.TDSAmount from the GL/PL master's tax rule when tax applies.
       ''' pIsForVchUpadte forces recalculation even when an amount is already set. On failure, it
       ''' copies the master's ErrorStr and returns False.
       ''' </summary>
       Private Function IsValidForOthPay(Optional ByVal pIsForVchUpadte As Boolean = False) As Boolean
           Dim objOthPayGLPL As bOthPayGLPLMaster
           Dim mTDSAmt As Decimal

           IsValidForOthPay = True

           Try
               objOthPayGLPL = New bOthPayGLPLMaster

               ' Recalculates only when no TDS amount is set yet, or when a voucher is being
               ' updated, and only if the master reports IsTaxApplicable = 1.
               If (OtherPayment.TDSAmount = 0 Or pIsForVchUpadte) AndAlso objOthPayGLPL.IsTaxApplicable = 1 Then
                   With objOthPayGLPL
                       If .GetTDSAmount(AcNo, Amount, TrnDate, mTDSAmt) Then
                           OtherPayment.TDSAmount = mTDSAmt
                       Else
                           ErrorStr = ErrorStr & objOthPayGLPL.ErrorStr
                           IsValidForOthPay = False
                           ' Jumps to the label just before Catch, which leaves the method with
                           ' False already set.
                           GoTo EndIsValidForOthPay
                       End If
                   End With
               End If

EndIsValidForOthPay:
           Catch ex As Exception
               Throw LANVOVEXError(ex, "IsValidForOthPay", g_modName)
           Finally
               objOthPayGLPL = Nothing
           End Try

       End Function
	
	''' <summary>
	''' Records the third-party product transaction for an insurance sale credited by cash or
	''' transfer, under cash, clearing or transfer-voucher processing. In every other case the
	''' function returns the Boolean default, False, and writes nothing.
	''' </summary>
	Private Function UpdateThirdPartyProdTrans(ByVal UpdateMode As DataUpdateEnum) As Boolean
           Try
               If mvarVoucherType = VoucherTypesEnum.SellInsurance And (mvarCrDr = TransactionNatureEnum.CashCredit Or mvarCrDr = TransactionNatureEnum.TrnNatureTransferCredit) Then
                   If TrnProcessType = TransProcessEnum.ProcTransCash Or TrnProcessType = TransProcessEnum.ClearingTransaction Or TrnProcessType = TransProcessEnum.TransferVoucher Then
                       With ThirdPartyProdTrn
                           .BranchCode = mvarBranchCode
                           .TrnDate = mvarTrnDate
                           .AutoID = mvarAuto

                           ' Only transfer vouchers move the product to sent-to-company. For cash
                           ' and clearing, the status already on ThirdPartyProdTrn is kept.
                           If TrnProcessType = TransProcessEnum.TransferVoucher Then
                               .Status = ThirdPartyProductStatus.TP_SENTTOCOMPANY
                           End If

                           UpdateThirdPartyProdTrans = .InsertUpdateRecord(UpdateMode)
                       End With
                   End If
               End If
           Catch ex As Exception
               Throw LANVOVEXError(ex, "UpdateThirdPartyProdTrans", g_modName)
           End Try

       End Function
       

       '**** for  DAilytransaction TOD ********
       Private Function CheckAndGenerateTODEntry(ByVal blnGenTODEntry As Boolean, ByVal pAutoNo As Long, ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pAcno As Double, ByVal pCrDr As TransactionNatureEnum, ByVal pTransAmt As Decimal, ByVal pOpr As Integer, ByVal pEntryNode As Integer, ByRef poutErrMsg As String) As Boolean
           Dim ObjAcs As bAccounts

           Dim clrBal As Decimal = 0
           Dim DP As Decimal = 0
           Dim ReqiAvlBal As Decimal = 0
           Dim mFreezAmt As Decimal = 0
           Dim MaxTODDays As Short = 0

           Try
               Select Case gBaseType(pAcno)
                   Case BaseTypeEnum.LoanAccounts, BaseTypeEnum.Advance
                       ObjAcs = New bAccounts
                       With ObjAcs
                           If .GetRecord(pAcno, Nothing) Then
                               clrBal = .AccountMaster.ClearBalance
                               DP = .AccountMaster.DrawingPower
                               mFreezAmt = .AccountMaster.FreezingAmount

                               ' Available balance is the clear balance minus the frozen amount,
                               ' minus this debit, plus drawing power. Example: clear 1000, frozen
                               ' 200, debit 1500, DP 300 gives 800 - 1500 + 300 = -400, a
                               ' shortfall of 400.
                               ReqiAvlBal = (clrBal - mFreezAmt) - pTransAmt + DP

                               ' A non-negative balance needs no TOD. So does an account type with
                               ' PassUnderDisWithLimit = 0, where the shortfall is not handled
                               ' here.
                               If ReqiAvlBal >= 0 Or .AccountTypeBranch.PassUnderDisWithLimit = 0 Then
                                   CheckAndGenerateTODEntry = True
                                   Exit Function
                               Else
                                   ' The shortfall becomes positive (400 in the example above) and
                                   ' is used as the credit line, limit, drawing power and stock
                                   ' value amounts.
                                   ReqiAvlBal = Math.Abs(ReqiAvlBal)

                                   If .AccountTypeBranch.TODAllowed = 0 Then
                                       poutErrMsg = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0157") & "|"
                                       CheckAndGenerateTODEntry = False
                                       Exit Function
                                   End If

                                   MaxTODDays = .AccountTypeBranch.MaxLimitPeriodDays

                                   ' A TOD needs a positive maximum period. Zero days is rejected
                                   ' before anything is inserted.
                                   If MaxTODDays = 0 Then
                                       poutErrMsg = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0158") & "|"
                                       CheckAndGenerateTODEntry = False
                                       Exit Function
                                   End If

                                   If blnGenTODEntry Then
                                       Dim objcust As New bCustomerCreditLine
                                       With objcust
                                           .CustNo = ObjAcs.CustomerNumber
                                           .BranchCode = ObjAcs.BranchCode
                                           .BankCrLineNo = 1
                                           .Amount = ReqiAvlBal
                                           .CreateDate = pTrnDate
                                           .Startdate = pTrnDate
                                           ' The line runs MaxTODDays days including TrnDate. With
                                           ' 30 days, EndDate is TrnDate plus 29 days. The limit
                                           ' renewal dates below use the same span.
                                           .EndDate = DateAdd(DateInterval.Day, MaxTODDays - 1, pTrnDate)

                                           .Authorised = AuthorisedEnum.UnAuthorised
                                           .OperatorID = pOpr
                                           .Supervisor = pOpr

                                           .InsertUpdateRecord(DataUpdateEnum.Insert)
                                       End With

                                       Dim objLimitAcs As New bLimitAccount
                                       With objLimitAcs
                                           .Acno = pAcno
                                           .BranchCode = ObjAcs.BranchCode
                                           ' The limit links to the credit line through
                                           ' objcust.CrLineNo, read after that line's insert.
                                           .CustCreditLineNo = objcust.CrLineNo
                                           .SecurityBaseCode = 0
                                           .EffectiveDate = pTrnDate
                                           .LimitNature = LimitsTypeEnum.RenewableLimitType
                                           .SecurityCode = 1 'clean 
                                           .Amount = ReqiAvlBal
                                           .DrawingPower = ReqiAvlBal
                                           .StockValue = ReqiAvlBal
                                           .SanctionDate = pTrnDate
                                           .DocEffectiveDate = pTrnDate
                                           .DPEffectiveDate = pTrnDate
                                           .DocumentDate = pTrnDate
                                           .EffectiveDate = pTrnDate
                                           .StockEffectiveDate = pTrnDate
                                           .RenewalDate = DateAdd(DateInterval.Day, MaxTODDays - 1, pTrnDate)
                                           .DocRenewalDate = .RenewalDate
                                           .StockRenewalDate = .RenewalDate
                                           .Status = LimitsStatusEnum.EnumLimit_Pending
                                           .Authorised = AuthorisedEnum.UnAuthorised
                                           .MarginPercentage = 0
                                           .Operator_Renamed = pOpr
                                           .Supervisor = pOpr
                                           .EntryNode = pEntryNode
                                           .AuthorisationNode = pEntryNode
                                           .CreatedOn = pTrnDate
                                           ' The TOD entry row is written only when the limit
                                           ' insert succeeds. objTrans is created on first use.
                                           If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                               If objTrans Is Nothing Then objTrans = New dDailytransactions
                                               objTrans.InsertSBCATODEntry(pAutoNo, pBranchCode, pTrnDate, pAcno, .LimitNumber, CShort(.CustCreditLineNo), pOpr, pEntryNode, AuthorisedEnum.UnAuthorised, AuthorisedEnum.UnAuthorised)
                                           End If
                                       End With

                                   End If
                               End If
                           End If
                       End With
               End Select
           Catch ex As Exception
               Throw LANVOVEXError(ex, "CheckAndGenerateTODEntry", g_modName)
           End Try
       End Function
       ''' <summary>
       ''' Posts the side effects of a cash debit: TOD generation and cheque details for payment
       ''' processing, then marking the withdrawal token as used on insert.
       ''' </summary>
       Private Sub UpdateDebitCash(ByRef UpdateMode As DataUpdateEnum)
           Dim lret As Boolean
           Dim mToken As String
           Dim objToken As New bTokenMaster
           Dim ErrMsg As String = ""
           Try
               mToken = TokenID

               If CrDr = TransactionNatureEnum.CashDebit Then
                   ' Because And binds tighter than Or, this means payment processing on either
                   ' insert or update. The Boolean result and ErrMsg from the TOD check are not
                   ' used here.
                   If UpdateMode = DataUpdateEnum.Insert And TrnProcessType = TransProcessEnum.ProcTransPayment Or UpdateMode = DataUpdateEnum.Update And TrnProcessType = TransProcessEnum.ProcTransPayment Then ''--for TOD Generation
                       ' The supervisor is recorded as the TOD operator when one is set; otherwise
                       ' the operator is.
                       CheckAndGenerateTODEntry(True, mvarAuto, mvarBranchCode, mvarTrnDate, mvarAcNo, TransactionNatureEnum.CashDebit, mvarAmount, IIf(mvarSupervisor = 0, mvarOperator, mvarSupervisor), mvarEntryNode, ErrMsg) '**TOD 
                   End If

                   ' Cheque details are written for payment processing, or whenever the posting is
                   ' offline.
                   If TrnProcessType = TransProcessEnum.ProcTransPayment Or PostOffLine = True Then
                       UpdateChequeDetails(UpdateMode)
                   End If

                   If UpdateMode = DataUpdateEnum.Insert Then
                       ' A debit without a token leaves here, so no token lookup is attempted.
                       If mToken = "" Then Exit Sub ''******* for self a/c transfer
                       objToken = New bTokenMaster
                       If objToken.GetRecord(BranchCode, mToken) Then
                           objToken.Status = 1 ''TokenStatus.Consumed
                           lret = objToken.InsertUpdateRecord(DataUpdateEnum.Update)
                       End If
                   End If

               End If
               objToken = Nothing

           Catch ex As Exception
               Throw LANVOVEXError(ex, "UpdateDebitCash", g_modName)
           End Try
       End Sub
	
	''' <summary>
	''' Saves the clearing detail record for a clearing credit. It covers vouchers from clearing,
	''' remittance or pay order sale, and inward clearing or return voucher types, under cash,
	''' clearing or voucher processing and only when not posting offline. A failed save adds Trn0159
	''' to ErrorStr rather than throwing.
	''' </summary>
	Public Sub UpdateCreditClearing(ByRef UpdateMode As DataUpdateEnum)
           Try
               Dim ret As Boolean
               If CrDr <> TransactionNatureEnum.ClearingCredit Then
                   Exit Sub
               End If

               If (VoucherTakenFrom = ModuleTypesEnum.ClearingModule Or VoucherTakenFrom = ModuleTypesEnum.RemittanceModule Or VoucherTakenFrom = ModuleTypesEnum.PayOrderSale Or VoucherType = VoucherTypesEnum.InwardClgCredit Or VoucherType = VoucherTypesEnum.InwardInwardClg Or VoucherType = VoucherTypesEnum.ReturnOutwardClg) Then
                   If TrnProcessType = TransProcessEnum.ProcTransCash Or TrnProcessType = TransProcessEnum.ClearingTransaction Or TrnProcessType = TransProcessEnum.ProcTransVoucher Then
                       If Not PostOffLine Then
                           With ClearingDetails
                               .Acno = AcNo
                               .BranchCode = BranchCode
                               .TrnAuto = TrnAuto
                               .TrnDate = TrnDate
                               ret = .InsertUpdateRecord(UpdateMode) 'RETURN IS BOOLEAN NOW

                               If Not ret Then
                                   ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0159") & "|" 'Cannot save Clearing Details
                               End If
                           End With
                       End If
                   End If
               End If
		Catch ex As Exception
               Throw LANVOVEXError(ex, "UpdateCreditClearing", g_modName)
		End Try
       End Sub

       ''' <summary>
       ''' Posts the side effects of a clearing debit in order: clearing detail save, an optional
       ''' customer alert, TOD generation, cheque details, and a constituent-bank transfer entry. A
       ''' failed clearing detail save adds Trn0159 and skips every later step.
       ''' </summary>
       Private Sub UpdateDebitClearing(ByRef UpdateMode As DataUpdateEnum)
           Dim ret As Boolean
           Dim ErrMsg As String = ""
           Try
               If CrDr <> TransactionNatureEnum.ClearingDebit Then
                   Exit Sub
               End If

               If TrnProcessType = TransProcessEnum.ProcTransCash Or TrnProcessType = TransProcessEnum.ClearingTransaction Then
                   If Not PostOffLine Then
                       With ClearingDetails
                           .Acno = AcNo
                           .BranchCode = BranchCode
                           .TrnAuto = TrnAuto
                           .TrnDate = TrnDate
                           ret = .InsertUpdateRecord(UpdateMode) 'RETURN BOOLEAN NOW
                           If Not ret Then
                               ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0159") & "|" 'Cannot save Clearing Details
                               Exit Sub
                           End If
                       End With
                   End If
               End If

               ' An alert is raised only for unauthorised, online, cash-processed debits on
               ' accounts that are not joint-operated. The configured BankShortName, compared in
               ' upper case, must equal one specific value.
               If Not PostOffLine And TrnProcessType = TransProcessEnum.ProcTransCash And Authorised = AuthorisedEnum.UnAuthorised Then
                   If AcType <> AccountOperationTypes.JointAcType1Operate And AcType <> AccountOperationTypes.JoinAcType2Operate Then
                       If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "ZALVOTOR" Then
                           Dim objCustAlert As New dCustomerAlerts
                           objCustAlert.GenerateInwardClgReturnAlerts(ChequeNumber, Amount, AcNo, 0, EntryNode, OperatorID, 0, False, True)
                       End If
                   End If
               End If

               ' As in UpdateDebitCash, this means payment processing on either insert or update.
               ' The TOD result and message are not used here.
               If UpdateMode = DataUpdateEnum.Insert And TrnProcessType = TransProcessEnum.ProcTransPayment Or UpdateMode = DataUpdateEnum.Update And TrnProcessType = TransProcessEnum.ProcTransPayment Then  ''--for TOD Generation
                   CheckAndGenerateTODEntry(True, mvarAuto, mvarBranchCode, mvarTrnDate, mvarAcNo, TransactionNatureEnum.ClearingDebit, mvarAmount, IIf(mvarSupervisor = 0, mvarOperator, mvarSupervisor), mvarEntryNode, ErrMsg) '**TOD 
               End If

               If TrnProcessType = TransProcessEnum.ProcTransPayment Or PostOffLine = True Then
                   UpdateChequeDetails(UpdateMode)
               End If

               ' Only a new insert of a cheque marked as drawn on a constituent bank (value 1)
               ' writes the special transfer entry. Updates never write it.
               If Not IsDBNull(IsChqOfConstituentBank) And IsChqOfConstituentBank = 1 Then
                   '-- For Consticuent Bank CBS Transfer
                   If UpdateMode = DataUpdateEnum.Insert Then
                       UpdateTrnSplForConstBankDDChq()
                   End If
               End If
           Catch ex As Exception
               Throw LANVOVEXError(ex, "UpdateDebitClearing", g_modName)
           End Try
       End Sub
   End Class
