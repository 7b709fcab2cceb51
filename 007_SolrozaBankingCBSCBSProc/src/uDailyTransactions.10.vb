' Records the side details of a daily transaction and validates draft payments. Each Update method
' reads the voucher state already set on the instance (AcNo, BranchCode, Auto_Renamed, TrnDate,
' VoucherType, TrnProcessType, PostOffLine) and branches on TrnProcessType. Depending on the
' voucher, it writes other-payment, government, utility, remittance or cheque-paid records.
' Failures are reported mostly by appending a resource message and "|" to ErrorStr, and each
' method catches its own exceptions. IsValidDraftPayment checks RemitDetails against the stock,
' paid, lost and remittance records, and uses IsValidScheduleNumber to accept the schedule code.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Interfaces


Partial Public Class uDailyTransactions
    Inherits BusinessCommon


    ''' <summary>
    ''' Acts only when VoucherTakenFrom equals 1022. On an online insert it writes the OtherPayment
    ''' row, tagged with the GL/PL master's tax pattern for AcNo. In Insert mode it may then post a
    ''' TDS voucher for the captured TDS amount. Voucher-number generation and deletion are handed
    ''' to GetTaxVchNoAgainstOthPay and DelTaxVchNoAgainstOthPay.
    ''' </summary>
    Private Sub UpdateOthPayDetails(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum)
        ' A Static flag keeps its value between calls on the same instance. While it is True, the
        ' first branch does nothing, so a call back into this method during the nested posting or
        ' voucher-number work has no effect.
        Static bLoadingOthPay As Boolean
        Dim bRetStatus As Boolean, bOthPayGLPLMasterObj As New bOthPayGLPLMaster, I As Double
        Try
            If bLoadingOthPay Then
            ElseIf (VoucherTakenFrom = 1022) Then
                bOthPayGLPLMasterObj = New bOthPayGLPLMaster
                bOthPayGLPLMasterObj.GetRecord(AcNo)

                If TrnProcessType = TransProcessEnum.TransInserted And PostOffLine = False Then
                    'Insert OTHER PAYMENT DETAILS *************************
                    If OtherPayment Is Nothing Then OtherPayment = New bTrnOthPayment

                    With OtherPayment
                        .BranchCode = BranchCode
                        .DailyTrnNo = Auto_Renamed
                        .TrnDate = TrnDate
                        .TDSTaxPatternNo = bOthPayGLPLMasterObj.TaxPatternNo
                        ' The TDS amount is captured before the insert and the later GetRecord
                        ' reload. This keeps the amount that was set on OtherPayment, and that
                        ' amount decides whether a TDS voucher is posted.
                        Dim TDSAmount As Decimal = .TDSAmount
                        bRetStatus = .InsertUpdateRecord(DataUpdateEnum.Insert)

                        If bRetStatus = False Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0163") & "|"
                        Else
                            If UpdateMode = DataUpdateEnum.Insert Then
                                ' OthPayDrAuto takes this voucher's Auto_Renamed before any TDS
                                ' posting. OthPayCrAuto is read from Auto_Renamed only after
                                ' PostOthPayTDSVoucher returns.
                                OthPayDrAuto = Auto_Renamed
                                If .GetRecord(Auto_Renamed, TrnDate, BranchCode) Then
                                    I = AcNo
                                    ' A zero or negative TDS amount posts no TDS voucher and
                                    ' leaves OthPayCrAuto untouched.
                                    If TDSAmount > 0 Then
                                        ' The guard is raised only around the nested posting and
                                        ' is cleared right after it.
                                        bLoadingOthPay = True
                                        If PostOthPayTDSVoucher(AcNo, TDSAmount, False, 0) Then
                                            OthPayCrAuto = Auto_Renamed
                                        Else
                                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0164") & "|"
                                        End If
                                        bLoadingOthPay = False
                                    End If
                                    AcNo = I
                                End If
                            End If
                            'END INSERT *************************************
                        End If
                    End With

                ElseIf TrnProcessType = TransProcessEnum.TransGenVchNo And PostOffLine = False Then
                    '****************  VOUCHER NO GENERATION *********************
                    bLoadingOthPay = True
                    ' The guard is set around this call, so any path that reaches
                    ' UpdateOthPayDetails again during voucher-number generation returns without
                    ' doing anything.
                    GetTaxVchNoAgainstOthPay()
                    bLoadingOthPay = False
                    '*************************************************************

                ElseIf TrnProcessType = TransProcessEnum.Deletion And PostOffLine = False Then
                    '****** DELETION IN OTHER PAYMENT *******

                    bLoadingOthPay = True
                    ' The same guard protects deletion of the linked tax voucher.
                    DelTaxVchNoAgainstOthPay()
                    bLoadingOthPay = False
                    '***************************************

                End If
            End If
            bOthPayGLPLMasterObj = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Acts only on government vouchers whose mvarCrDr is 3 or less. On insert, voucher-number
    ''' generation or change (online only), it writes the detail row with the caller's UpdateMode.
    ''' Authorisation or change then assigns the next challan number, and deletion marks the row
    ''' invalid. A TransChanged call runs both blocks: first the write, then the challan update.
    ''' </summary>
    Private Sub UpdateGovtDetails(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum)

        Dim bRetStatus As Boolean
        Try
            If VoucherType <> VoucherTypesEnum.Government Or mvarCrDr > 3 Then Exit Sub

            ' An existing GovtDetailsObj is reused, so detail fields already placed on it are
            ' kept. Only the key fields below are overwritten.
            If GovtDetailsObj Is Nothing Then GovtDetailsObj = New bTrnGovernment

            If (TrnProcessType = TransProcessEnum.TransInserted Or TrnProcessType = TransProcessEnum.TransGenVchNo Or TrnProcessType = TransProcessEnum.TransChanged) And PostOffLine = False Then
                'Insert GOVERNMENT DETAILS *************************
                With GovtDetailsObj
                    .Acno = AcNo
                    .BranchCode = BranchCode
                    .Auto_Renamed = Auto_Renamed
                    .TrnDate = TrnDate
                    ' When VoucherTakenFrom is 182, Valid keeps whatever value the object already
                    ' holds.
                    If VoucherTakenFrom <> 182 Then
                        .Valid = 1
                    End If
                    bRetStatus = .InsertUpdateRecord(UpdateMode)


                    If bRetStatus = False Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0165") & "|"
                        ' Leaving here skips the challan and deletion steps, and GovtDetailsObj
                        ' stays set.
                        Exit Sub
                    End If
                End With
                'END INSERT *************************************
            End If

            If TrnProcessType = TransProcessEnum.Authorisation Or TrnProcessType = TransProcessEnum.TransChanged Then
                With GovtDetailsObj
                    ' The challan number is derived from the account, date and branch already
                    ' stored on the object, then saved with an Update.
                    .ChallanNo = .GetNextChallanNo(.Acno, .TrnDate, .BranchCode)
                    bRetStatus = .InsertUpdateRecord(DataUpdateEnum.Update)
                End With
            ElseIf TrnProcessType = TransProcessEnum.Deletion Then
                With GovtDetailsObj
                    ' Deletion does not remove the row. It sets Valid to 0 and saves.
                    .Valid = 0
                    bRetStatus = .InsertUpdateRecord(DataUpdateEnum.Update)
                End With
            End If
            ' Clearing the reference makes the next call start from a new bTrnGovernment.
            GovtDetailsObj = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Pointer vouchers only. On an online insert or voucher-number generation it stamps the key
    ''' fields onto RemitDetails and saves it with the caller's UpdateMode. RemitDetails is not
    ''' cleared afterwards, so the same object stays on the instance for later calls such as
    ''' IsValidDraftPayment.
    ''' </summary>
    Private Sub UpdateHOTransactions(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum)

        Dim bRetStatus As Boolean
        Try

            If VoucherType <> VoucherTypesEnum.Pointer Then Exit Sub

            If (TrnProcessType = TransProcessEnum.TransInserted Or TrnProcessType = TransProcessEnum.TransGenVchNo) And PostOffLine = False Then
                'Insert HO REMIT TRANSACTION DETAILS *************************
                If RemitDetails Is Nothing Then RemitDetails = New bTrnRemitDetails
                With RemitDetails
                    .Acno = AcNo
                    .BranchCode = BranchCode
                    .AutoID = Auto_Renamed
                    .TrnDate = TrnDate
                    bRetStatus = .InsertUpdateRecord(UpdateMode)

                    If bRetStatus = False Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0166") & "|"
                        Exit Sub
                    End If
                End With
                'END INSERT *************************************
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' For telegraphic and draft-telegraphic-transfer vouchers it writes the shared RemitDetails
    ''' record. This happens only on an online insert or voucher-number generation, and only for
    ''' CrDr codes 1 to 3.
    ''' </summary>
    Private Sub UpdateMTTT_Transactions(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum)

        Dim bRetStatus As Boolean
        Try

            If (VoucherType = VoucherTypesEnum.Telegraphic Or VoucherType = VoucherTypesEnum.DraftTelegraphicTransfer) Then
                If (TrnProcessType = TransProcessEnum.TransInserted Or TrnProcessType = TransProcessEnum.TransGenVchNo) And PostOffLine = False Then
                    ' CrDr codes outside 1 to 3 leave without writing anything.
                    If (CrDr >= 1 And CrDr <= 3) Then
                        'Insert HO REMIT TRANSACTION DETAILS *************************
                        If RemitDetails Is Nothing Then RemitDetails = New bTrnRemitDetails
                        With RemitDetails
                            .Acno = AcNo
                            .BranchCode = BranchCode
                            .AutoID = Auto_Renamed
                            .TrnDate = TrnDate
                            ' SUBTRCODE separates the two voucher types: Telegraphic gives "MT",
                            ' and DraftTelegraphicTransfer gives "TT".
                            .SUBTRCODE = IIf(VoucherType = VoucherTypesEnum.Telegraphic, "MT", "TT")
                            bRetStatus = .InsertUpdateRecord(UpdateMode)
                            If bRetStatus = False Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0167") & "|"
                                Exit Sub
                            End If
                        End With
                    Else
                        Exit Sub
                    End If
                    'END INSERT *************************************
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same pattern as UpdateGovtDetails for utility-payment vouchers, with mvarCrDr of
    ''' 3 or less. It has no authorisation or deletion step.
    ''' </summary>
    Private Sub UpdateUtilityDetails(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum)

        Dim bRetStatus As Boolean
        Try
            If VoucherType <> VoucherTypesEnum.UtilityPayment Or mvarCrDr > 3 Then Exit Sub

            If UtilityDetailsObj Is Nothing Then UtilityDetailsObj = New bTrnUtility

            If (TrnProcessType = TransProcessEnum.TransInserted Or TrnProcessType = TransProcessEnum.TransGenVchNo Or TrnProcessType = TransProcessEnum.TransChanged) And PostOffLine = False Then
                With UtilityDetailsObj
                    .Acno = AcNo
                    .BranchCode = BranchCode
                    .AutoID = Auto_Renamed
                    .TrnDate = TrnDate
                    If VoucherTakenFrom <> 182 Then
                        .Valid = 1
                    End If
                    bRetStatus = .InsertUpdateRecord(UpdateMode)

                    If bRetStatus = False Then
                        ' A save failure raises an error instead of appending to ErrorStr. That
                        ' error is handled by this method's own Catch, so it does not reach the
                        ' caller and UtilityDetailsObj is left set.
                        Err.Raise(-2147221504, GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0168"), GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0169"))
                        Exit Sub
                    End If
                End With
                'END INSERT *************************************
            End If

            UtilityDetailsObj = Nothing
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Marks a cheque leaf as paid and logs a bChequePaid row. A Utility source does nothing, and
    ''' VoucherTakenFrom 183 jumps to ExitPart. Voucher types 1, 1050, 1074, 3 and the two
    ''' telegraphic types go through the account's cheque book. Voucher type 1029 goes through the
    ''' loose cheque book.
    ''' </summary>
    Private Sub UpdateChequeDetails(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum)

        Dim bRetStatus As Boolean, ChequePaidObj As New bChequePaid, ChequeSeries As String, LooseChequeObj1 As New bLooseChequeBook

        Try
            If VoucherTakenFrom = ModuleTypesEnum.Utility Then

            ElseIf (VoucherTakenFrom = 183) Then
                GoTo ExitPart
            Else
                ' A zero ChequeNumber or a manual offline indicator skips the cheque-book marking
                ' entirely.
                If (VoucherType = 1 Or VoucherType = 1050 Or VoucherType = 1074 Or VoucherType = VoucherTypesEnum.Telegraphic Or VoucherType = VoucherTypesEnum.DraftTelegraphicTransfer _
                Or VoucherType = 3) And ChequeNumber <> 0 And mvarOffLineInd <> OffLineIndEnum.TransactionMannual Then
                    'Mark the cheque as PAID
                    If ChequeBook Is Nothing Then
                        ChequeBook = New bChequeBook
                    End If
                    With ChequeBook
                        ' The cheque book is looked up under the branch that gBranchCode returns
                        ' for AcNo, not under the transaction's BranchCode.
                        If .GetRecordForTransaction(gBranchCode(AcNo), AcNo, ChequeNumber, ChequeAlpha) Then
                            ChequeSeries = .ChequeAlpha
                            ' UsedPages is raised in memory before MarkPaid. If MarkPaid returns
                            ' False, nothing is saved, so the count changes only together with a
                            ' successful mark.
                            .UsedPages = .UsedPages + 1
                            If .MarkPaid(ChequeNumber) = True Then
                                bRetStatus = .InsertUpdateRecord(DataUpdateEnum.Update)
                                If bRetStatus = False Then
                                    ' The raised error goes to the Catch below, so the GoTo and
                                    ' ExitPart are not reached on this path.
                                    Err.Raise(-2147221504,  , GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0170"), GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0171"))
                                    GoTo ExitPart
                                End If
                                If bRetStatus Then
                                    ChequePaidObj = New bChequePaid
                                    With ChequePaidObj
                                        .Acno = AcNo
                                        ' A blank or all-space series, for example "  ", trims to
                                        ' "". In that case the paid record uses gBranchCode(AcNo)
                                        ' as its ChequeAlpha.
                                        .ChequeAlpha = IIf(Trim(ChequeSeries) = "", gBranchCode(AcNo), ChequeSeries)
                                        .ChequeNo = ChequeNumber
                                        .Amount = Amount
                                        .PaidDate = TrnDate
                                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                                    End With
                                End If
                            End If
                        End If
                    End With
                    'END MARKING
                End If

                ' This check is separate from the block above, not an alternative to it. It has no
                ' ChequeNumber or offline-indicator condition.
                If VoucherType = 1029 Then
                    LooseChequeObj1 = New bLooseChequeBook
                    With LooseChequeObj1
                        ' Loose cheques are looked up under the transaction's BranchCode.
                        If .GetRecordForMarking(BranchCode, ChequeNumber, ChequeAlpha) Then
                            ChequeSeries = .Series
                            If .MarkPaid(ChequeNumber) Then
                                bRetStatus = .InsertUpdateRecord(DataUpdateEnum.Update)
                                If bRetStatus Then
                                    ChequePaidObj = New bChequePaid
                                    ChequePaidObj.Acno = AcNo
                                    ChequePaidObj.ChequeAlpha = IIf(Trim(ChequeSeries) = "", gBranchCode(AcNo), ChequeSeries)
                                    ChequePaidObj.ChequeNo = ChequeNumber
                                    ChequePaidObj.Amount = Amount
                                    ChequePaidObj.PaidDate = TrnDate
                                    bRetStatus = ChequePaidObj.InsertUpdateRecord(DataUpdateEnum.Insert)
                                End If
                            End If
                        End If
                    End With
                End If
            End If
' Reached by the GoTo jumps and also by normal fall-through.
ExitPart:
            ChequePaidObj = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Validates RemitDetails before a draft is paid. Most failed checks append a message and clear
    ''' bRetStatus, and later checks still run, so every message is collected in one pass. The
    ''' result is bRetStatus. The function's own name serves only as an internal flag for "remitting
    ''' branch exists", which gates the stock and paid-draft checks. If RemitDetails is Nothing, the
    ''' first member access throws, and the Catch makes the result False.
    ''' </summary>
    Public Function IsValidDraftPayment() As Boolean

        Dim bRetStatus As Boolean, mvarInstrumentAmt As Decimal
        Dim DDPOStockObj As New bDDPOStock, RemitBrParametersObj As New bRemitBrParameters, OldPaidDDObj As New bDDPaid
        Dim DraftLostObj As New bDraftLost, ValidFromDate As DateTime, ValidityPeriod As Short
        Dim RemitTransactionObj As New bTrnRemitDetails, RemitTransactionObj1 As New bRemitTransaction


        Try


            ' Starts as True, and each failing check below sets it False.
            bRetStatus = True

            DDPOStockObj = New bDDPOStock

            RemitBrParametersObj = New bRemitBrParameters

            OldPaidDDObj = New bDDPaid

            DraftLostObj = New bDraftLost

            RemitTransactionObj1 = New bRemitTransaction

            IsValidDraftPayment = False
            With RemitDetails


                If .InstrumentAlpha = "" Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0172") & "|"
                    bRetStatus = False
                End If


                If .InstrumentNumber = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0173") & "|"
                    bRetStatus = False
                End If


                If .ScheduleType = "" Then
                    bRetStatus = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0174") & "|"
                Else
                    ' The schedule type is checked as a debit ("DR") against the MT_TT_FC
                    ' remittance parameters. IsValidScheduleNumber adds its own messages.
                    If IsValidScheduleNumber(mvarBranchCode, .ScheduleType, mvarAcNo, "DR", RemittanceParam.MT_TT_FC) = False Then bRetStatus = False
                End If
                If IsDateNull(.AdviceDate) = False Then
                    If .AdviceDate = "" Then
                        bRetStatus = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0176") & "|"
                    Else
                        ' Advice dates after a fixed cutoff use the period from GetValidChqPeriod.
                        ' Earlier advice dates use 6 months.
                        If CDate(.AdviceDate) > CDate("31-Mar-2012") Then
                            ValidityPeriod = GetValidChqPeriod()
                        Else
                            ValidityPeriod = 6
                        End If
                        ' Example with a period of 3: a transaction on day 15 gives ValidFromDate
                        ' on day 15 three months earlier. Adding one day means the advice must be
                        ' dated day 16 of that month or later, so an advice dated day 15 fails.
                        ValidFromDate = DateAdd(DateInterval.Month, -ValidityPeriod, CDate(mvarTrnDate))
                        If CDate(.AdviceDate) < Date.FromOADate(ValidFromDate.ToOADate() + 1) Then
                            bRetStatus = False
                            ErrorStr = ErrorStr & System.String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0175"), ValidityPeriod) & "|"
                        End If
                    End If
                Else
                    bRetStatus = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0176") & "|"
                End If

                ' The cash-withdrawal cap applies only to debits. If no branch remit parameter
                ' record exists, no cap is checked.
                If CrDr = TransactionNatureEnum.Debit Then
                    If RemitBrParametersObj.GetRecord(mvarBranchCode, RemittanceParam.MT_TT_FC, mvarAcNo) Then
                        If mvarAmount > RemitBrParametersObj.MaxAmountCashWithdraw Then
                            bRetStatus = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0177") & "|"
                        End If
                    End If
                End If


                ' The remitting branch must differ from the paying branch.
                If .RemBranchCode = mvarBranchCode Then
                    bRetStatus = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0178") & "|"
                End If

                If IsRemitBrExists(.RemBranchCode) = False Then
                    IsValidDraftPayment = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0179") & "|"
                Else
                    IsValidDraftPayment = True

                    If (.InstrumentAlpha <> "" And .InstrumentNumber > 0) And IsValidDraftPayment = True Then
                        ' The stock check is called with its second argument True. Core-bank
                        ' branches repeat it below with False.
                        If DDPOStockObj.CheckDDSTock(1, True, .RemBranchCode, .InstrumentAlpha, .InstrumentNumber, Nothing) = False Then
                            bRetStatus = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0180") & "|"
                        End If


                        If BranchInCoreBank Then
                            If DDPOStockObj.CheckDDSTock(1, False, .RemBranchCode, .InstrumentAlpha, .InstrumentNumber, Nothing) = False Then
                                bRetStatus = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0181") & "|"
                            Else
                                RemitTransactionObj = New bTrnRemitDetails

                                ' The issuing remittance is located by account, instrument number,
                                ' alpha, remitting branch and advice date. Its RemBranchCode must
                                ' then equal the current BranchCode.
                                If RemitTransactionObj.GetRecordByInstrNo_Alpha_Date(AcNo, 1, .InstrumentNumber, _
                                     .InstrumentAlpha, .RemBranchCode, .AdviceDate, mvarInstrumentAmt) = False Then

                                    bRetStatus = False
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0182") & "|"

                                Else
                                    If BranchCode <> RemitTransactionObj.RemBranchCode Then
                                        bRetStatus = False
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0183") & "|"
                                    End If

                                End If
                            End If


                        End If

                    End If


                    If IsValidDraftPayment Then
                        ' If a draft with this alpha and number is already recorded as paid, the
                        ' message shows the earlier paid date. A second message is added when it
                        ' was paid at another branch.
                        If OldPaidDDObj.GetRecordForDDNo(BranchCode, .InstrumentAlpha, .InstrumentNumber, Nothing) Then
                            bRetStatus = False
                            ErrorStr = ErrorStr & System.String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0184"), OldPaidDDObj.PaidDate) & "|"

                            If OldPaidDDObj.BranchCode <> mvarBranchCode Then
                                ErrorStr = ErrorStr & System.String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0185"), OldPaidDDObj.BranchCode) & "|"
                            End If
                        Else
                            ' For new entries only, drafts already in the authorised list are also
                            ' rejected.
                            If TrnProcessType = TransProcessEnum.TransInserted Or TrnProcessType = TransProcessEnum.TransGenVchNo Then
                                If CheckDDPaidInAuthorisedLst(.RemBranchCode, .InstrumentAlpha, .InstrumentNumber) Then
                                    bRetStatus = False
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0186") & "|"
                                End If
                            End If
                        End If
                    End If

                End If


                ' Two groups of lost-register operation types produce two different messages. Any
                ' other operation type found here is allowed.
                If DraftLostObj.GetRecordOnInstNo(.InstrumentAlpha, .InstrumentNumber, RemittanceParam.MT_TT_FC, False, "", Nothing) Then
                    If DraftLostObj.DBOperationType = RemitTransOperationType.RemitAdvicePaid Or DraftLostObj.DBOperationType = RemitTransOperationType.RemitAdviceActivated Or DraftLostObj.DBOperationType = RemitTransOperationType.RemitAdviceCancelled Then
                        bRetStatus = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0153") & "|"
                    ElseIf DraftLostObj.DBOperationType = RemitTransOperationType.DraftLostSOc Or DraftLostObj.DBOperationType = RemitTransOperationType.DraftLostPurged Or DraftLostObj.DBOperationType = RemitTransOperationType.DraftLostStopped Then
                        bRetStatus = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0154") & "|"
                    End If
                End If


                ' An existing remittance transaction for the same branch, number, alpha and
                ' TrnDate rejects the payment.
                If RemitTransactionObj1.GetRecord(.RemBranchCode, .InstrumentNumber, TrnDate, RemittanceParam.MT_TT_FC, .InstrumentAlpha, "") Then
                    bRetStatus = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0156") & "|"
                End If
            End With
            DDPOStockObj = Nothing
            RemitBrParametersObj = Nothing
            OldPaidDDObj = Nothing
            RemitTransactionObj = Nothing
        Catch ex As Exception
            bRetStatus = False
        End Try
        Return bRetStatus
    End Function

    ''' <summary>
    ''' Accepts a two-character schedule code in one of two modes, chosen by a bank parameter. In
    ''' master mode the code must exist in the schedule master, match RemitTp, and allow the
    ''' direction: CR needs ORGCR or RESPCR non-zero, and DR needs ORGDR or RESPDR non-zero.
    ''' Otherwise the code must appear in the branch's concatenated CreditSchNo or DebitSchNo
    ''' string.
    ''' </summary>
    Private Function IsValidScheduleNumber(ByVal lgBranchId As Integer, ByVal strSchNo As String, ByVal dblAcNo As Double, _
                                            ByVal sCrDr As String, ByVal RemitTp As Solroza.Banking.CBS.Enums.EnumClass.RemittanceParam) As Boolean
        Dim ftnRetStatus As Boolean, ISValidSch As Boolean,
         i As Short, RemitParamVariable As String

        Dim RemitParamObj As New bRemitParameters

        Dim bScheduleMasterObj As bScheduleTypeMst

        Try
            RemitParamVariable = ""
            ISValidSch = True


            ' A new dBankParameters is queried on every call, and only the value 1 selects master
            ' mode.
            If New dBankParameters().IsScheduleAsperMaster() = 1 Then
                bScheduleMasterObj = New bScheduleTypeMst
                If bScheduleMasterObj.GetRecordByAlphaCode(strSchNo) = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0189") & "|"
                    ISValidSch = False
                    GoTo ExitPart
                Else
                    If bScheduleMasterObj.InstrumentType <> RemitTp Then
                        ErrorStr = ErrorStr & "Schedule type is not Set for HO Transactions" & "|"
                        ISValidSch = False
                        GoTo ExitPart
                    Else
                        If sCrDr = "CR" And bScheduleMasterObj.ORGCR = 0 And bScheduleMasterObj.RESPCR = 0 Then
                            ErrorStr = ErrorStr & "HO Transaction Type Not Allow Credit" & "|"
                            ISValidSch = False
                            GoTo ExitPart

                        ElseIf sCrDr = "DR" And bScheduleMasterObj.ORGDR = 0 And bScheduleMasterObj.RESPDR = 0 Then
                            ErrorStr = ErrorStr & "HO Transaction Type Not Allow Debit" & "|"
                            ISValidSch = False
                            GoTo ExitPart
                        End If
                    End If
                End If
            Else

                RemitParamObj = New bRemitParameters
                ftnRetStatus = RemitParamObj.GetRecord(lgBranchId, RemitTp, dblAcNo)

                If ftnRetStatus Then
                    If sCrDr = "CR" Then
                        RemitParamVariable = RemitParamObj.CreditSchNo
                    ElseIf sCrDr = "DR" Then
                        RemitParamVariable = RemitParamObj.DebitSchNo
                    End If

                    ' The list is scanned in two-character steps. Example: DebitSchNo "AABBCC"
                    ' with "BB" stops at i=3, which is within the length of 6, so the code is
                    ' valid. "DD" runs i to 7, which is greater than 6, so it is rejected.
                    For i = 1 To VB.Len(RemitParamVariable) Step 2
                        If Mid(RemitParamVariable, i, 2) = strSchNo Then Exit For
                    Next

                    ' An empty list, or an sCrDr other than "CR" or "DR", leaves the string empty.
                    ' The loop then never runs, and i=1 exceeds a length of 0, so the schedule is
                    ' rejected.
                    If (i > Len(RemitParamVariable)) Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0189") & "|"
                        ISValidSch = False
                        GoTo ExitPart
                    End If
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0190") & "|"
                    ISValidSch = False
                    GoTo ExitPart
                End If

                RemitParamObj = Nothing
            End If

        Catch ex As Exception
            ISValidSch = False
        End Try

' Reached from every GoTo, from normal completion and after the Catch. The function always returns
' ISValidSch.
ExitPart:
        IsValidScheduleNumber = ISValidSch
        Exit Function

    End Function

End Class
