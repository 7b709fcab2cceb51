' Writes the side records that go with a daily transaction voucher: remittance instruments (demand
' drafts, pay orders, MT/TT and pointer entries), other-payment TDS entries, government challans
' and utility payments. Each Update method checks the voucher type, the transaction nature in
' CrDr, the processing stage in TrnProcessType and the PostOffLine flag, and only then copies the
' voucher's account, branch, auto number and date into a detail object and calls its
' InsertUpdateRecord. Most failures add a resource message followed by "|" to ErrorStr and leave
' the method; any exception is rethrown through LANVOVEXError with the method name. BlnDelTDSChBk
' is the state shared across calls, and GenerateUtilityPLVoucher posts a follow-up charges voucher
' through a second bDailyTransactions instance.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSProc.BusinessCommon
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bDailyTransactions
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Re-entry guard for UpdateOthPayDetails. It is True only while a TDS voucher is being posted
    ''' or the other-payment record is being updated for verification or deletion, and a call that
    ''' arrives during that time returns at once instead of processing the record a second time.
    ''' </summary>
    Private BlnDelTDSChBk As Boolean

    ''' <summary>
    ''' Works in four phases in a fixed order: the counter remittance record, the instrument record
    ''' with its protection number, the pay order register entry at authorisation, and the paid
    ''' marking for transfer pay orders. The later phases read values from RemitDetails, so it must
    ''' already be filled before they run.
    ''' </summary>
    Private Sub UpdateRemitDetails(ByRef UpdateMode As EnumClass.DataUpdateEnum)
        Try

            Dim Recordfound As Boolean
            Dim Status As Boolean
            Dim GetNewProtectionNo As Boolean
            Dim ParamRecordFound As Boolean

            ' Counter case: the voucher comes from AccountsEntry with nature Both, and the stage
            ' is data entry, verification, or an insert during authorisation. VB's And/Or evaluate
            ' every operand here.
            If VoucherTakenFrom = EnumClass.ModuleTypesEnum.AccountsEntry _
                And mvarCrDr = EnumClass.TransactionNatureEnum.Both _
                And (TrnProcessType = EnumClass.TransProcessEnum.DataEntry _
                Or TrnProcessType = EnumClass.TransProcessEnum.Verification _
                Or (UpdateMode = EnumClass.DataUpdateEnum.Insert _
                And TrnProcessType = EnumClass.TransProcessEnum.Authorisation)) Then 'If Demand Draft is done at AccountsEntry (Counter)

                ' Defaults to True, so the record is reloaded only for an update during
                ' verification. In every other matching case the fields already held in
                ' RemitDetails are written directly.
                Recordfound = True

                ' Created lazily so the later phases, which use RemitDetails without a Nothing
                ' check, find an object to work with.
                If RemitDetails Is Nothing Then
                    RemitDetails = New bTrnRemitDetails
                End If

                If UpdateMode = EnumClass.DataUpdateEnum.Update _
                    And TrnProcessType = EnumClass.TransProcessEnum.Verification Then
                    ' The reload uses the mvar key fields, not the TrnAuto used by the instrument
                    ' phase below.
                    Recordfound = RemitDetails.GetRecord(mvarBranchCode, mvarTrnDate, mvarAuto)
                End If
                If Recordfound Then
                    With RemitDetails
                        .Acno = AcNo
                        .BranchCode = BranchCode
                        .AutoID = mvarAuto
                        .TrnDate = TrnDate
                        ' The counter case always stamps this fixed sub-code. The instrument phase
                        ' sets "DD", "BC", "MT" or "TT" instead.
                        .SUBTRCODE = "PTR"
                        ' The commission comes from PointerTrans only when that object exists.
                        ' Otherwise RemitDetails keeps the commission it already holds.
                        If PointerTrans IsNot Nothing Then
                            .Commission = PointerTrans.Commission
                        End If
                        Status = .InsertUpdateRecord(UpdateMode)
                        If Status = False Then
                            ' The message key is appended with a "|" separator, so several
                            ' failures from one save collect in ErrorStr. Exit Sub skips the
                            ' phases that remain.
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0160") + "|"
                            Exit Sub
                        End If
                    End With
                End If
            End If

            ' AndAlso keeps ModuleType from being read when RemitDetails is Nothing. A voucher
            ' whose type is neither DD nor PO still enters this phase if the remittance module is
            ' DD.
            If VoucherType = EnumClass.VoucherTypesEnum.DemandDraft _
                Or VoucherType = EnumClass.VoucherTypesEnum.PayOrder _
                Or (Not RemitDetails Is Nothing AndAlso RemitDetails.ModuleType = EnumClass.ModuleTypesEnum.DemandDraft) Then
                'To insert the instrument details for remittances
                If (TrnProcessType = EnumClass.TransProcessEnum.DataEntry _
                    Or TrnProcessType = EnumClass.TransProcessEnum.Verification _
                    Or (TrnProcessType = EnumClass.TransProcessEnum.Authorisation _
                    And (VoucherTakenFrom = EnumClass.ModuleTypesEnum.CashDepositVoucher _
                    Or VoucherTakenFrom = EnumClass.ModuleTypesEnum.CreditTransfer _
                    Or VoucherTakenFrom = EnumClass.ModuleTypesEnum.ChequeDebit _
                    Or VoucherTakenFrom = EnumClass.ModuleTypesEnum.POSv1_System_CashPayment _
                    Or VoucherTakenFrom = EnumClass.ModuleTypesEnum.POSInstrument _
                    Or VoucherTakenFrom = EnumClass.ModuleTypesEnum.CashPayment _
                    Or VoucherTakenFrom = EnumClass.ModuleTypesEnum.CashWithDraw))) _
                    And Not PostOffLine Then
                    ' Authorisation is allowed only for the listed counter and cash modules, and
                    ' nothing is written when PostOffLine is set.
                    With RemitDetails

                        .Acno = AcNo
                        .BranchCode = BranchCode
                        ' This phase keys the record by TrnAuto, whereas the counter phase uses
                        ' mvarAuto.
                        .AutoID = TrnAuto
                        .TrnDate = TrnDate
                        ' "DD" when either the voucher or the remittance module is a demand draft,
                        ' otherwise "BC". For example, a PayOrder whose module is not DD gets
                        ' "BC".
                        .SUBTRCODE = IIf(VoucherType = EnumClass.VoucherTypesEnum.DemandDraft _
                            Or RemitDetails.ModuleType = EnumClass.ModuleTypesEnum.DemandDraft, "DD", "BC")

                        ' A protection number is drawn only at data entry. Verification and
                        ' authorisation keep the number already stored on the record.
                        If TrnProcessType = EnumClass.TransProcessEnum.DataEntry Then 'To get next branch running no.for DD &PO

                            ' Appending "" lets Val turn Nothing or an empty value into 0. Zero
                            ' follows the normal remittance-parameter path, and any other value
                            ' follows the constituent-bank path.
                            If Val(.IsForConstituentBank & "") = 0 Then

                                Dim ObjRemitParameters As New bRemitParameters

                                ' Each voucher type reads its own remittance-parameter row for the
                                ' account, always with the same first argument. Voucher types
                                ' outside this list leave GetNewProtectionNo False.
                                Select Case VoucherType
                                    Case EnumClass.VoucherTypesEnum.DemandDraft, EnumClass.VoucherTypesEnum.PayOrder, EnumClass.VoucherTypesEnum.Telegraphic _
                                        , EnumClass.VoucherTypesEnum.Pointer, EnumClass.VoucherTypesEnum.DraftTelegraphicTransfer

                                        If VoucherType = EnumClass.VoucherTypesEnum.DemandDraft Then
                                            ParamRecordFound = ObjRemitParameters.GetRecord(9999, EnumClass.RemittanceParam.DDCommission, .Acno)
                                        ElseIf VoucherType = EnumClass.VoucherTypesEnum.Telegraphic Then
                                            ParamRecordFound = ObjRemitParameters.GetRecord(9999, EnumClass.RemittanceParam.LocalChequeCommission, .Acno)
                                        ElseIf VoucherType = EnumClass.VoucherTypesEnum.DraftTelegraphicTransfer Then
                                            ParamRecordFound = ObjRemitParameters.GetRecord(9999, EnumClass.RemittanceParam.BCCommission, .Acno)
                                        ElseIf VoucherType = EnumClass.VoucherTypesEnum.PayOrder Then
                                            ParamRecordFound = ObjRemitParameters.GetRecord(9999, EnumClass.RemittanceParam.OnUsChequeCommission, .Acno)
                                        ElseIf VoucherType = EnumClass.VoucherTypesEnum.Pointer Then
                                            ParamRecordFound = ObjRemitParameters.GetRecord(9999, EnumClass.RemittanceParam.OnLineCommission, .Acno)
                                        End If

                                        If ParamRecordFound = True Then  'Account found in parameters 
                                            ' Val gives 1 only for a numeric setting of 1. Any
                                            ' other value, and an account with no parameter row,
                                            ' issues no protection number.
                                            If Val(ObjRemitParameters.ProtectionNoApplicable & "") = 1 Then  ' Protection no. is applicable.
                                                GetNewProtectionNo = True
                                            End If
                                        End If
                                End Select

                                ObjRemitParameters = Nothing

                            Else

                                Dim objConstitBank As New bConstituentBank

                                ' AndAlso reads ProtectionNoYN only after the constituent-bank
                                ' record for the bank code and account has been found.
                                If objConstitBank.GetRecord(Val(.RemConstituentBankCode & ""), .Acno) = True _
                                  AndAlso Val(objConstitBank.ProtectionNoYN & "") = 1 Then
                                    GetNewProtectionNo = True

                                End If
                                objConstitBank = Nothing
                            End If


                            If GetNewProtectionNo Then
                                'Protection number auto-generation
                                If CrDr <= EnumClass.TransactionNatureEnum.Both Or Not GetBankNature() = EnumClass.BankNatureEnum.cbsSystemOnly Then
                                    Dim dataCommon As New DataCommon
                                    If VoucherType = EnumClass.VoucherTypesEnum.DemandDraft Then
                                        ' Demand drafts draw from their own branch counter. Every
                                        ' other voucher type that reaches this point, a Pointer
                                        ' for example, draws from the second counter key.
                                        .ProtectionNumber = dataCommon.GetNextBranchRunningNo(BranchCode, "BRDDPROTNO")
                                    Else
                                        .ProtectionNumber = dataCommon.GetNextBranchRunningNo(BranchCode, "BRPOPROTNO")
                                    End If
                                    dataCommon = Nothing
                                End If
                            End If
                        End If

                        ' Writes with the caller's mode, so the same code inserts at data entry
                        ' and updates at verification.
                        Status = .InsertUpdateRecord(UpdateMode)
                        If Status = False Then
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0160") + "|"
                            Exit Sub
                        End If
                    End With
                End If
            End If 'Updating remittance details is completed here

            ' At authorisation, in either Insert or Update mode, a credit-to-Both pay order gets a
            ' new entry in the pay order register.
            If (CrDr >= EnumClass.TransactionNatureEnum.Credit _
                And CrDr <= EnumClass.TransactionNatureEnum.Both _
                And VoucherType = EnumClass.VoucherTypesEnum.PayOrder) _
                And ((UpdateMode = EnumClass.DataUpdateEnum.Update _
                And TrnProcessType = EnumClass.TransProcessEnum.Authorisation) _
                Or (UpdateMode = EnumClass.DataUpdateEnum.Insert _
                And TrnProcessType = EnumClass.TransProcessEnum.Authorisation)) Then
                'To insert the payorder details

                With PayOrderDetails
                    ' Copies the voucher's own identifiers. OperatorID and Supervisor record who
                    ' issued the instrument.
                    .Acno = AcNo
                    .BranchCode = BranchCode
                    .Auto_Renamed = TrnAuto
                    .TrnDate = TrnDate
                    .Amount = Amount
                    .Operator_Renamed = OperatorID
                    .Supervisor = Supervisor

                    ' The payee, signatories, crossing, commission, remitter, remarks and
                    ' instrument number all come from RemitDetails. It must already hold the
                    ' instrument saved by the phase above.
                    .Favouring = RemitDetails.Favouring
                    .AuthoSign1 = RemitDetails.AuthoriseSign1
                    .AuthoSign2 = RemitDetails.AuthoriseSign2
                    .CrossingMarking = RemitDetails.CrossMarking
                    .Commission = RemitDetails.Commission
                    .RemmitterName = RemitDetails.RemmiterName
                    .AccountParticular = RemitDetails.BCRemarks
                    .InstrumentNumber = RemitDetails.InstrumentNumber
                    ' A status of 0 marks the instrument as not yet paid; the payment phase below
                    ' sets it to 1. PrintedStatus also starts at 0.
                    .Status = 0
                    .PrintedStatus = 0

                    ' This call always inserts, whatever UpdateMode the caller passed.
                    Status = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    If Status = False Then
                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0161") + "|"
                        Exit Sub
                    End If
                End With
            End If

            ' For transfer natures this phase pays an existing pay order instead of creating one.
            If (CrDr = EnumClass.TransactionNatureEnum.TransferCredit _
                Or CrDr = EnumClass.TransactionNatureEnum.TransferDebit _
                Or CrDr = EnumClass.TransactionNatureEnum.TransferContra) _
                And VoucherType = EnumClass.VoucherTypesEnum.PayOrder Then
                'PostOnlineTransfer

                With PayOrderDetails
                    ' The lookup uses the branch already held on PayOrderDetails when it is
                    ' positive, and the current branch otherwise. The remaining key is the
                    ' account, the cheque date and the instrument number.
                    If PayOrderDetails.BranchCode > 0 Then
                        Recordfound = .GetRecordForTrans(PayOrderDetails.BranchCode, _
                            AcNo, ChequeDate, RemitDetails.InstrumentNumber)
                    Else
                        Recordfound = .GetRecordForTrans(BranchCode, _
                            AcNo, ChequeDate, RemitDetails.InstrumentNumber)
                    End If

                    If Recordfound Then
                        ' Marks the instrument paid and records who paid it, which branch, and the
                        ' transaction date.
                        .Status = 1
                        .PaidOperator = OperatorID
                        .PaidByBranch = RemitDetails.PaidByBranch
                        .PaymentDate = TrnDate
                        If TrnProcessType = EnumClass.TransProcessEnum.Authorisation Then
                            .PaidSupervisor = Supervisor
                        End If
                        ' Deletion and undo-delete run after the lines above and overwrite them.
                        ' The result is an unpaid status with a null payment date and supervisor
                        ' 0, though PaidOperator and PaidByBranch keep their new values.
                        If TrnProcessType = EnumClass.TransProcessEnum.Deletion _
                            Or TrnProcessType = EnumClass.TransProcessEnum.UndoDelete Then
                            .Status = 0
                            .PaymentDate = DBNull.Value
                            .PaidSupervisor = 0
                        End If
                        Status = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                        If Status = False Then
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0162") + "|"
                            Exit Sub
                        End If
                    End If
                End With
            End If

        Catch ex As Exception
            ' Every exception, including one from a detail object's InsertUpdateRecord, is wrapped
            ' together with this method's name.
            Throw LANVOVEXError(ex, "UpdateRemitDetails", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Handles vouchers from the OtherPayment module. At data entry it saves the payment with its
    ''' tax pattern, and on insert it also posts the matching TDS voucher. At verification and
    ''' deletion it updates the record and links or unlinks the tax voucher.
    ''' </summary>
    Private Sub UpdateOthPayDetails(ByRef UpdateMode As EnumClass.DataUpdateEnum)
        Dim ObjOthPayGLPLMaster As New bOthPayGLPLMaster
        Try
            Dim InsertStatus As Boolean
            Dim lPLAcno As Double
            Dim lTDSAmount As Decimal

            ' The guard stops a nested call made during TDS posting or the linking steps.
            If BlnDelTDSChBk Then Exit Sub
            If VoucherTakenFrom = EnumClass.ModuleTypesEnum.OtherPayment Then
                ObjOthPayGLPLMaster = New bOthPayGLPLMaster
                ' The master is loaded by account so that its tax pattern number can be stamped on
                ' the payment entry.
                ObjOthPayGLPLMaster.GetRecord(AcNo)

                If TrnProcessType = EnumClass.TransProcessEnum.DataEntry And Not PostOffLine Then
                    With OtherPayment
                        .BranchCode = BranchCode
                        .DailyTrnNo = TrnAuto
                        .TrnDate = TrnDate
                        .TDSTaxPatternNo = ObjOthPayGLPLMaster.TaxPatternNo
                        ' The TDS amount is captured before the insert because the GetRecord below
                        ' reloads the object's fields.
                        lTDSAmount = .TDSAmount
                        InsertStatus = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                        If InsertStatus = False Then
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0163") + "|"
                        Else
                            ' Only a fresh insert posts the TDS voucher. An update at data entry
                            ' just rewrites the payment record.
                            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                                ' TrnAuto is read once before posting as the debit number and once
                                ' after posting as the credit number.
                                OthPayDrAuto = TrnAuto
                                'if no record found then
                                If Not .GetRecord(TrnAuto, TrnDate, BranchCode) Then Exit Sub
                                ' AcNo is saved here and restored after posting, so the caller
                                ' sees the original account whatever the posting leaves in AcNo.
                                lPLAcno = AcNo
                                ' A zero or negative TDS amount posts no tax voucher.
                                If lTDSAmount > 0 Then
                                    ' The guard is set around the posting so a nested call into
                                    ' this method does nothing. It is cleared again whether the
                                    ' posting succeeds or fails.
                                    BlnDelTDSChBk = True
                                    If PostOthPayTDSVoucher(AcNo, lTDSAmount, False, 0) = True Then
                                        OthPayCrAuto = TrnAuto
                                    Else
                                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0164") + "|"
                                    End If
                                    BlnDelTDSChBk = False
                                End If

                                AcNo = lPLAcno
                            End If
                        End If
                    End With

                ElseIf TrnProcessType = EnumClass.TransProcessEnum.Verification And Not PostOffLine Then
                    ' At verification the record is updated and the tax voucher number is fetched
                    ' against it, with the guard held for both steps.
                    BlnDelTDSChBk = True
                    OtherPayment.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    GetTaxVchNoAgainstOthPay()
                    BlnDelTDSChBk = False
                ElseIf (TrnProcessType = EnumClass.TransProcessEnum.UndoDelete _
                    Or TrnProcessType = EnumClass.TransProcessEnum.Deletion) And Not PostOffLine Then
                    ' Deletion and undo-delete update the record and remove the tax voucher link
                    ' under the same guard.
                    BlnDelTDSChBk = True
                    OtherPayment.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    DelTaxVchNoAgainstOthPay()
                    BlnDelTDSChBk = False
                End If
            End If

            ObjOthPayGLPLMaster = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateOthPayDetails", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the government payment record for credit-to-Both Government vouchers. A challan
    ''' number is assigned at authorisation or account entry, and the record is marked invalid on
    ''' undo-delete.
    ''' </summary>
    Private Sub UpdateGovtDetails(ByRef UpdateMode As EnumClass.DataUpdateEnum)
        Try
            Dim Status As Boolean

            If ((CrDr >= EnumClass.TransactionNatureEnum.Credit) And (CrDr <= EnumClass.TransactionNatureEnum.Both)) And VoucherType = EnumClass.VoucherTypesEnum.Government Then
                ' When PostOffLine is set, nothing is written at these stages.
                If (TrnProcessType = EnumClass.TransProcessEnum.DataEntry Or TrnProcessType = EnumClass.TransProcessEnum.Verification Or TrnProcessType = EnumClass.TransProcessEnum.AccountEntry) And Not PostOffLine Then 'if bank is not using post off line
                    With GovtDetailsObj
                        .Acno = AcNo
                        .BranchCode = BranchCode
                        .Auto_Renamed = TrnAuto
                        .TrnDate = TrnDate

                        ' Vouchers from UserExit keep whatever Valid value the object already has.
                        ' All other sources mark the record valid.
                        If VoucherTakenFrom <> EnumClass.ModuleTypesEnum.UserExit Then
                            .Valid = 1
                        End If
                        Status = .InsertUpdateRecord(UpdateMode)

                        If Status = False Then
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0165") + "|"
                            Exit Sub
                        End If
                    End With
                End If
                ' AccountEntry matches both this block and the one above, so the record is first
                ' written as usual and then written again with a challan number.
                If TrnProcessType = EnumClass.TransProcessEnum.Authorisation Or TrnProcessType = EnumClass.TransProcessEnum.AccountEntry Then
                    With GovtDetailsObj
                        ' This block uses the mvar key fields, not the AcNo, BranchCode and
                        ' TrnAuto used above.
                        .Acno = mvarAcNo
                        .BranchCode = mvarBranchCode
                        .Auto_Renamed = mvarAuto
                        .TrnDate = TrnDate

                        ' The next challan number is computed for the account, date and branch.
                        ' CShort throws for values above 32767, and the Catch below wraps that
                        ' exception.
                        .ChallanNo = CShort(.GetNextChallanNo(.Acno, .TrnDate, .BranchCode))

                        Status = .InsertUpdateRecord(UpdateMode)
                    End With
                ElseIf TrnProcessType = EnumClass.TransProcessEnum.UndoDelete Then
                    ' Undo-delete sets Valid to 0 and always writes in Update mode.
                    With GovtDetailsObj
                        .Valid = 0
                        Status = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    End With
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateGovtDetails", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Saves the remittance record for Pointer vouchers at data entry and verification, and also at
    ''' authorisation when the voucher comes from head office transaction entry. It sets only the
    ''' key fields and no sub-code or protection number.
    ''' </summary>
    Private Sub UpdateHOTransactions(ByRef UpdateMode As EnumClass.DataUpdateEnum)
        Try
            Dim Status As Boolean

            If VoucherType = EnumClass.VoucherTypesEnum.Pointer _
                And (TrnProcessType = EnumClass.TransProcessEnum.DataEntry _
                Or TrnProcessType = EnumClass.TransProcessEnum.Verification _
                Or (TrnProcessType = EnumClass.TransProcessEnum.Authorisation _
                And VoucherTakenFrom = EnumClass.ModuleTypesEnum.HeadOfficeTransactionEntry)) Then

                If Not PostOffLine Then
                    With RemitDetails
                        .Acno = AcNo
                        .BranchCode = BranchCode
                        .AutoID = TrnAuto
                        .TrnDate = TrnDate
                        Status = .InsertUpdateRecord(UpdateMode)
                        If Status = False Then
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0166") + "|"
                            Exit Sub
                        End If
                    End With
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateHOTransactions", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Saves the remittance record for Telegraphic and DraftTelegraphicTransfer vouchers at data
    ''' entry and verification. The record is tagged "MT" or "TT", and a new protection number is
    ''' drawn at data entry.
    ''' </summary>
    Private Sub UpdateMTTT_Transactions(ByRef UpdateMode As EnumClass.DataUpdateEnum)
        Try
            Dim Status As Boolean
            Dim ObjDataCommonx As DataCommon
            If (VoucherType = EnumClass.VoucherTypesEnum.Telegraphic _
                Or VoucherType = EnumClass.VoucherTypesEnum.DraftTelegraphicTransfer) _
                And (TrnProcessType = EnumClass.TransProcessEnum.DataEntry _
                Or TrnProcessType = EnumClass.TransProcessEnum.Verification) _
                    And Not PostOffLine Then
                With RemitDetails
                    .Acno = AcNo
                    .BranchCode = BranchCode
                    .AutoID = TrnAuto
                    .TrnDate = TrnDate
                    .SUBTRCODE = IIf(VoucherType = EnumClass.VoucherTypesEnum.Telegraphic, "MT", "TT")

                    'To get next branch running no.for MT &TT after updation
                    If TrnProcessType = EnumClass.TransProcessEnum.DataEntry Then
                        ObjDataCommonx = New DataCommon
                        If VoucherType = EnumClass.VoucherTypesEnum.Telegraphic Then
                            ' The two voucher types use separate branch counters, so MT and TT
                            ' numbers advance independently of each other and of the DD and PO
                            ' numbers.
                            .ProtectionNumber = ObjDataCommonx.GetNextBranchRunningNo(BranchCode, "BRMTPROTNO")
                        Else
                            .ProtectionNumber = ObjDataCommonx.GetNextBranchRunningNo(BranchCode, "BRTTPROTNO")
                        End If
                        ObjDataCommonx = Nothing
                    End If

                    ' Writes with the caller's mode, so the protection number drawn at data entry
                    ' is saved with the insert.
                    Status = .InsertUpdateRecord(UpdateMode)
                    If Status = False Then
                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0167") + "|"
                        Exit Sub
                    End If
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateMTTT_Transactions", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Saves the utility payment record for credit-to-Both UtilityPayment vouchers. For co-banking
    ''' it then posts any charges to the utility's charges P&amp;L account.
    ''' </summary>
    Private Sub UpdateUtilityDetails(ByRef UpdateMode As EnumClass.DataUpdateEnum)
        Try
            Dim Status As Boolean
            Dim lPLAcno As Long
            Dim ObjUtilityMaster As bUtilityMaster

            If ((CrDr >= EnumClass.TransactionNatureEnum.Credit) _
                And (CrDr <= EnumClass.TransactionNatureEnum.Both)) _
                And VoucherType = EnumClass.VoucherTypesEnum.UtilityPayment Then
                If (TrnProcessType = EnumClass.TransProcessEnum.DataEntry _
                    Or TrnProcessType = EnumClass.TransProcessEnum.Verification _
                    Or TrnProcessType = EnumClass.TransProcessEnum.AccountEntry _
                    Or (UpdateMode = EnumClass.DataUpdateEnum.Insert _
                    And TrnProcessType = EnumClass.TransProcessEnum.Authorisation)) _
                    And Not PostOffLine Then 'if bank is not using post off line
                    ' Fills the same key fields as the other detail writers. A voucher from
                    ' UserExit keeps its existing Valid value.
                    With UtilityDetailsObj
                        .Acno = AcNo
                        .BranchCode = BranchCode
                        .AutoID = TrnAuto
                        .TrnDate = TrnDate
                        If VoucherTakenFrom <> EnumClass.ModuleTypesEnum.UserExit Then
                            .Valid = 1
                        End If
                        Status = .InsertUpdateRecord(UpdateMode)
                        If Status = False Then
                            ' Unlike the other writers, a failed save raises an error. The Catch
                            ' below wraps it, so the caller gets an exception instead of a message
                            ' in ErrorStr.
                            Err.Raise(vbObjectError, GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0168"), GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0169"))
                            Exit Sub
                        Else
                            If _BankNature = EnumClass.BankNatureEnum.CoBanking Then
                                ' Authorisation reaches this point only in Insert mode, so the
                                ' charges voucher is posted once, when the authorised record is
                                ' first inserted. Zero charges post nothing.
                                If .Charges > 0 AndAlso TrnProcessType = EnumClass.TransProcessEnum.Authorisation Then
                                    lPLAcno = 0
                                    ObjUtilityMaster = New bUtilityMaster
                                    ' The charges P&L account is looked up from the utility master
                                    ' for this account.
                                    lPLAcno = ObjUtilityMaster.GetChargesPLAcNo(CLng(AcNo))
                                    ObjUtilityMaster = Nothing

                                    GenerateUtilityPLVoucher(lPLAcno, .Charges)
                                End If
                            End If
                        End If
                    End With
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateUtilityDetails", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Posts the utility charges as an authorised credit voucher through a fresh bDailyTransactions
    ''' instance. The new voucher copies this voucher's date, branch, scroll, batch and
    ''' authorisation node, and Supervisor serves as both operator and supervisor.
    ''' </summary>
    Private Sub GenerateUtilityPLVoucher(ByVal pAcNo As Long, ByVal pAmount As Double)
        Dim UpdateStatus As Boolean
        Dim objBDT As bDailyTransactions

        Try
            objBDT = New bDailyTransactions
            With objBDT
                .TrnDate = TrnDate
                .BranchCode = BranchCode
                .AcNo = pAcNo
                .Amount = CDec(pAmount)
                .CrDr = EnumClass.TransactionNatureEnum.Credit
                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.Utility
                .TrnType = EnumClass.TransactionTypeEnum.PayInstruments

                ' The particulars tie the charge to the source voucher. For example, TrnAuto 1045
                ' gives "Utility Charges Voucher Against Trans# 1045".
                .Particulars = "Utility Charges Voucher Against Trans# " & CStr(TrnAuto)
                .VoucherType = EnumClass.VoucherTypesEnum.UtilityCharges
                ' The voucher is created already at the authorisation stage with Authorised = 1,
                ' so it skips data entry and verification.
                .TrnProcessType = EnumClass.TransProcessEnum.Authorisation
                .Authorised = 1
                .DenominationFlag = 0
                .SystemGenerated = 0
                .OperatorID = Supervisor
                .Supervisor = Supervisor
                .EntryNode = AuthorisationNode
                .EntryTime = DateTime.Now
                .AuthorisationNode = AuthorisationNode
                .AuthorisationTime = DateTime.Now
                .ScrollID = ScrollID
                .TDBatchNumber = TDBatchNumber
                If .TrnType = EnumClass.TransactionTypeEnum.CashReceipt Then
                    .ScrollID = 0
                End If

                ' Insert mode is used because this always creates a new voucher.
                UpdateStatus = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateUtilityPLVoucher", g_modName)
        Finally
            ' Finally disposes the helper instance even when the insert throws.
            If objBDT IsNot Nothing Then
                objBDT.Dispose()
                objBDT = Nothing
            End If
        End Try
    End Sub

End Class
