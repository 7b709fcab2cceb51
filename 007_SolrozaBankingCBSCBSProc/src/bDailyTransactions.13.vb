' Marks a voucher's cheque as paid and validates a demand draft payment before it is posted.
' UpdateChequeDetails loads the cheque leaf through ChequeBook or a loose cheque book, marks it
' paid, saves the book, and only then writes a paid-cheque row. IsValidDraftPayment reads
' RemitDetails and this instance's voucher fields, checking them against remittance parameters,
' draft stock, issue records, earlier payments, lost-draft records and remittance transactions.
' Each failed check appends a message and a "|" separator to ErrorStr and makes the result False;
' IsValidScheduleNumber appends to the same ErrorStr. Most checks return at the first failure, but
' a zero instrument number and a schedule failure let validation continue, so several messages can
' pile up.
Imports System.Configuration
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Failures in any step are wrapped by LANVOVEXError and rethrown, so callers see one error
    ''' type for this method.
    ''' </summary>
    Public Sub UpdateChequeDetails(ByRef UpdateMode As DataUpdateEnum)
        Try
            ' Cheque payment and funds transfer vouchers return at once, so no cheque leaf is
            ' marked for them here.
            If Me.VoucherTakenFrom = ModuleTypesEnum.ChequePayment Or Me.VoucherTakenFrom = ModuleTypesEnum.FundsTransfer Then Exit Sub

            Select Case Me.VoucherTakenFrom
                ' These modules fall into an empty branch, so their vouchers never mark a cheque
                ' or loose cheque as paid.
                Case ModuleTypesEnum.LoanAmountDisbursement, ModuleTypesEnum.LoanInstallmentCollection, ModuleTypesEnum.ForeignInwardRemittance, ModuleTypesEnum.ForeignOutwardRemittance, ModuleTypesEnum.ForeignCurrencyPurchase, ModuleTypesEnum.ForeignCurrencySale, ModuleTypesEnum.EBankingFundTransfer, ModuleTypesEnum.CardSettlementVoucher
                Case Else
                    ' The cheque book object is created when absent, so the With block below
                    ' always has an instance to load into.
                    If Me.ChequeBook Is Nothing Then Me.ChequeBook = New bChequeBook
                    Dim blnCondition1 As Boolean, intTransReversal As Integer
                    ' These voucher types are the ones whose cheque number refers to a leaf issued
                    ' on the voucher's account.
                    blnCondition1 = (Me.VoucherType = VoucherTypesEnum.PaymentVoucher _
                                Or Me.VoucherType = VoucherTypesEnum.ContraVoucher _
                                Or Me.VoucherType = VoucherTypesEnum.JournalVoucher _
                                Or Me.VoucherType = VoucherTypesEnum.FundTransferDr _
                                Or Me.VoucherType = VoucherTypesEnum.PostageChargesEntry)
                    ' Option Strict is off, so the Boolean and Integer values below combine
                    ' bitwise, with True taken as -1. For a reversal at an urban bank with a
                    ' cheque number, 0 Or 1 gives 1, and 1 And -1 And -1 gives 1, which is
                    ' nonzero, so the block runs. Offline vouchers and a zero cheque number always
                    ' give 0 and skip it.
                    If Me.VoucherType = VoucherTypesEnum.Reversal And _BankNature = BankNatureEnum.Urban Then intTransReversal = 1 Else intTransReversal = 0
                    If (blnCondition1 Or intTransReversal) And Me.ChequeNumber <> 0 And Me.mvarOffLineInd <> OffLineIndEnum.Yes Then
                        With Me.ChequeBook
                            ' When no cheque book holds this number for the branch and account,
                            ' nothing is marked and no error is raised.
                            If .GetRecordForTransaction(Me.BranchCode, Me.AcNo, Me.ChequeNumber, Me.ChequeAlpha) Then
                                Dim objChqPaid As bChequePaid, chqAlpha As String
                                ' The alpha series is taken from the loaded book rather than from
                                ' the voucher, so the paid row carries the book's series.
                                chqAlpha = .ChequeAlpha
                                If .MarkPaid(Me.ChequeNumber) Then
                                    If .InsertUpdateRecord(DataUpdateEnum.Update) Then
                                        objChqPaid = New bChequePaid
                                        objChqPaid.Acno = Me.AcNo
                                        objChqPaid.ChequeAlpha = chqAlpha
                                        objChqPaid.ChequeNo = Me.ChequeNumber
                                        objChqPaid.Amount = Me.Amount
                                        objChqPaid.PaidDate = Me.TrnDate

                                        ' An existing paid row for this account, number and series
                                        ' is overwritten with this voucher's amount and date;
                                        ' otherwise a new row is inserted. The results of both
                                        ' writes are ignored.
                                        If objChqPaid.GetRecord(Me.AcNo, Me.ChequeNumber, chqAlpha) Then
                                            If objChqPaid.InsertUpdateRecord(DataUpdateEnum.Update) Then

                                            End If
                                        Else
                                            objChqPaid.InsertUpdateRecord(DataUpdateEnum.Insert)
                                        End If
                                    Else
                                        ' Err.Raise throws, so the Catch below wraps this message;
                                        ' the paid row is never written when the book update
                                        ' fails.
                                        Err.Raise(-2147221504, GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0170"), GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0171"))
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End With
                    End If
                    ' Loose cheque withdrawals are handled separately from the block above. The
                    ' cheque is looked up by branch, number and alpha, and the loose book's Series
                    ' becomes the paid row's alpha.
                    If Me.VoucherType = VoucherTypesEnum.LooseChequeWithdrawal Then
                        Dim objLsChq As New bLooseChequeBook

                        If objLsChq.GetRecordForMarking(Me.BranchCode, Me.ChequeNumber, Me.ChequeAlpha) Then
                            Dim objChqPaid As bChequePaid, chqAlpha As String
                            chqAlpha = objLsChq.Series

                            If objLsChq.MarkPaid(Me.ChequeNumber) Then
                                If objLsChq.InsertUpdateRecord(DataUpdateEnum.Update) Then
                                    objChqPaid = New bChequePaid
                                    objChqPaid.Acno = Me.AcNo
                                    objChqPaid.ChequeAlpha = chqAlpha
                                    objChqPaid.ChequeNo = Me.ChequeNumber
                                    objChqPaid.Amount = Me.Amount
                                    objChqPaid.PaidDate = Me.TrnDate

                                    ' Unlike the cheque book path, this path always inserts and
                                    ' never checks first for an existing paid row.
                                    objChqPaid.InsertUpdateRecord(DataUpdateEnum.Insert)
                                End If
                            End If
                        End If
                    End If
            End Select
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateChequeDetails", g_modName)
        End Try
    End Sub

    Public Function IsValidDraftPayment() As Boolean
        Dim objDraftStock As New bDDPOStock, blnRemitParam As Boolean, blnStockAvail As Boolean, objRemitParam As New bRemitBrParameters
        Dim objDrPaid As New bDDPaid, objDLost As New bDraftLost
        Dim objTrnRemitDetails As New bTrnRemitDetails, objRemitTrans As New bRemitTransaction, intDrNo As Decimal
        Try
            ' Validation starts out True; each failed check sets it False, and most checks also
            ' return at once.
            IsValidDraftPayment = True
            objDraftStock = New bDDPOStock()
            objRemitParam = New bRemitBrParameters
            objDrPaid = New bDDPaid
            objDLost = New bDraftLost
            objRemitTrans = New bRemitTransaction()
            ' blnRemitParam records whether demand draft parameters exist for this branch and
            ' account. Later in this method, only the cash withdrawal limit check is guarded by
            ' this flag.
            blnRemitParam = objRemitParam.GetRecord(Me.mvarBranchCode, RemittanceParam.DemandDraft, Me.mvarAcNo)
            blnStockAvail = False

            With Me.RemitDetails
                ' An empty instrument alpha ends validation at once, but a zero instrument number
                ' only records its message and checks continue.
                If .InstrumentAlpha = "" Then
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0172") & "|"
                    IsValidDraftPayment = False
                    Exit Function
                End If
                If .InstrumentNumber = 0 Then
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0173") & "|"
                    IsValidDraftPayment = False
                End If
                ' The schedule is required only when the bank nature is not AnGramin and
                ' AllowFewDetails is 0; a failed schedule check lets validation go on.
                If Not (Me._BankNature = BankNatureEnum.AnGramin) And objRemitParam.AllowFewDetails = 0 Then
                    If .ScheduleType = "" Then
                        IsValidDraftPayment = False
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0174") & "|"
                    Else
                        If Not Me.IsValidScheduleNumber(Me.mvarBranchCode, .ScheduleType, Me.mvarAcNo, "DR", RemittanceParam.DemandDraft) Then
                            IsValidDraftPayment = False
                        End If
                    End If
                End If
                Dim byMonths As Short
                ' The validity period is GetValidChqPeriod months for advice dates after the fixed
                ' date in the code and six months for earlier ones. A draft is stale when its
                ' advice date falls before the transaction date minus those months plus one day.
                ' With six months, the last accepted advice date is the day after the same
                ' calendar day six months before the transaction.
                If Not IsDateNull(.AdviceDate) Then
                    If CDate(.AdviceDate) > CDate("31-Mar-2012") Then
                        byMonths = GetValidChqPeriod()
                    Else
                        byMonths = 6
                    End If
                    If CDate(.AdviceDate) < DateAdd(DateInterval.Month, -byMonths, CDate(Me.mvarTrnDate)).AddDays(1) Then
                        Me.ErrorStr = Me.ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0175"), byMonths) & "|"
                        IsValidDraftPayment = False
                        Exit Function
                    End If
                Else
                    ' A missing advice date fails validation, because no period can be checked.
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0176") & "|"
                    IsValidDraftPayment = False
                    Exit Function
                End If

                ' Only credit entries are capped by MaxAmountCashWithdraw, and only when the
                ' branch parameters were found.
                If Me.CrDr = TransactionNatureEnum.Credit Then
                    If blnRemitParam AndAlso Me.mvarAmount > objRemitParam.MaxAmountCashWithdraw Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0177") & "|"
                        IsValidDraftPayment = False
                        Exit Function
                    End If
                End If
                ' A draft for this bank that was issued by the paying branch is refused unless the
                ' parameters allow same-branch issue.
                If .IsForConstituentBank = 0 And .RemBranchCode = Me.mvarBranchCode And objRemitParam.AllowIssueSameBranch = 0 Then 'IsForConstituentBank - Otherbank '1 - yes '0 - no
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0178") & "|"
                    IsValidDraftPayment = False
                    Exit Function
                End If
                If .IsForConstituentBank = 0 Then
                    ' For drafts of this bank, the issuing branch must exist as a remittance
                    ' branch.
                    If Not Me.IsRemitBrExists(.RemBranchCode) Then
                        blnStockAvail = False
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0179") & "|"
                        IsValidDraftPayment = False
                        Exit Function
                    End If
                End If

                Dim remBankBranch As Integer
                ' The flag is set True just before use, so every path that reaches this point runs
                ' the stock and already-paid checks below.
                blnStockAvail = True
                Dim objTrnRemitDetailsOld As bTrnRemitDetails
                If Not .InstrumentAlpha = "" And .InstrumentNumber > 0 And blnStockAvail Then
                    ' Drafts of a constituent bank are checked against this branch's stock; drafts
                    ' of this bank are checked against the issuing branch's stock.
                    If .IsForConstituentBank = 1 Then
                        remBankBranch = Me.BranchCode
                    Else
                        remBankBranch = .RemBranchCode
                    End If

                    ' The stock check with True as the second argument must pass for every draft
                    ' with an alpha and a positive number.
                    If Not objDraftStock.CheckDDSTock(1, True, remBankBranch, .InstrumentAlpha, .InstrumentNumber, Nothing) Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0180") & "|"
                        IsValidDraftPayment = False
                        Exit Function
                    End If

                    ' And binds tighter than Or, so this runs for this bank's drafts whose issuing
                    ' branch is in the core bank, and for all constituent bank drafts.
                    If .IsForConstituentBank = 0 And blnRemitBranchInCoreBank Or .IsForConstituentBank = 1 Then
                        If Not objDraftStock.CheckDDSTock(1, False, remBankBranch, .InstrumentAlpha, .InstrumentNumber, Nothing) Then
                            Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0181") & "|"
                            IsValidDraftPayment = False
                            Exit Function
                        End If

                        objTrnRemitDetailsOld = New bTrnRemitDetails()
                        Dim dteAdvDate As DateTime
                        ' When the BankShortName setting matches this value, in any letter case,
                        ' constituent bank drafts are matched on the voucher's cheque date instead
                        ' of the advice date.
                        If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "GARLARIA" AndAlso .IsForConstituentBank = 1 Then
                            dteAdvDate = CDate(Me.ChequeDate)
                        Else
                            dteAdvDate = CDate(.AdviceDate)
                        End If
                        ' When no issue record is found, only this bank's core-branch drafts and
                        ' non-urban constituent drafts fail; urban constituent drafts pass. When a
                        ' record is found, its RemBranchCode must equal this branch for this
                        ' bank's drafts, or the draft's RemBranchCode for constituent drafts.
                        If Not objTrnRemitDetailsOld.GetRecordByInstrNo_Alpha_Date(Me.AcNo, 1, .InstrumentNumber, .InstrumentAlpha, remBankBranch, dteAdvDate, intDrNo) Then
                            If .IsForConstituentBank = 0 And Me.blnRemitBranchInCoreBank _
                            Or (.IsForConstituentBank = 1 And Not _BankNature = BankNatureEnum.Urban) Then
                                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0182") & "|"
                                IsValidDraftPayment = False
                                Exit Function
                            End If
                        Else
                            If (.IsForConstituentBank = 0 And Me.BranchCode <> objTrnRemitDetailsOld.RemBranchCode) Or _
                               (.IsForConstituentBank = 1 And .RemBranchCode <> objTrnRemitDetailsOld.RemBranchCode) Then
                                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0183") & "|"
                                IsValidDraftPayment = False
                                Exit Function
                            End If
                        End If
                    End If
                End If

                If blnStockAvail Then
                    ' For a draft already paid, the message names the paid date and, when the
                    ' draft was paid elsewhere, the paying branch. During authorisation, drafts in
                    ' the authorised list are refused as well.
                    If objDrPaid.GetRecordForDDNo(.RemBranchCode, .InstrumentAlpha, .InstrumentNumber, Nothing) Then
                        Me.ErrorStr = Me.ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0184"), objDrPaid.PaidDate) & "|"
                        If objDrPaid.BranchCode <> Me.mvarBranchCode Then
                            Me.ErrorStr = Me.ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0185"), objDrPaid.BranchCode) & "|"
                        End If
                        IsValidDraftPayment = False
                        Exit Function
                    ElseIf Me.TrnProcessType = TransProcessEnum.Authorisation AndAlso Me.CheckDDPaidInAuthorisedLst(.RemBranchCode, .InstrumentAlpha, .InstrumentNumber) Then
                        Me.ErrorStr = Me.ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0186"), Me.mvarBranchCode) & "|"
                        IsValidDraftPayment = False
                        Exit Function
                    End If

                End If
                ' A lost-draft record blocks payment only for reissue or substitute operations,
                ' each with its own message; other operation types pass.
                If objDLost.GetRecordOnInstNo(.InstrumentAlpha, .InstrumentNumber, 1, False, "", Nothing) Then
                    If objDLost.DBOperationType = RemitTransOperationType.Issue_DD_Reissue _
                    Or objDLost.DBOperationType = RemitTransOperationType.Payment_DD_Reissue _
                    Or objDLost.DBOperationType = RemitTransOperationType.Cancel_DD_Reissue Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0153") & "|"
                        IsValidDraftPayment = False
                        Exit Function
                    ElseIf objDLost.DBOperationType = RemitTransOperationType.Issue_DD_Substitute _
                    Or objDLost.DBOperationType = RemitTransOperationType.Payment_DD_Substitute _
                    Or objDLost.DBOperationType = RemitTransOperationType.Cancel_DD_Substitute Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0154") & "|"
                        IsValidDraftPayment = False
                        Exit Function
                    End If
                End If
                ' A remittance transaction found for this instrument on the transaction date
                ' blocks payment unless its TrnType is 5; TrnType 8 gets its own message.
                If objRemitTrans.GetRecord(.RemBranchCode, CStr(.InstrumentNumber), Me.TrnDate, 1, .InstrumentAlpha, "") Then
                    If objRemitTrans.TrnType <> 5 Then
                        If objRemitTrans.TrnType = 8 Then
                            Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0187") & "|"
                        Else
                            Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0188") & "|"
                        End If
                        IsValidDraftPayment = False
                        Exit Function
                    End If
                End If
            End With
            ' References are released only on the path where every check passed, since each
            ' failure exits before this line.
            objDraftStock = Nothing : objRemitParam = Nothing : objDrPaid = Nothing : objTrnRemitDetails = Nothing : blnStockAvail = False

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDraftPayment", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Validates whether the Schedule is allowed to the Selected Branch or not
    ''' </summary>
    ''' <param name="lgBranchId"></param>Branch Code
    ''' <param name="strSchNo"></param>schedule Code
    ''' <param name="dblAcNo"></param>Account No
    ''' <param name="sCrDr"></param>Either Credit or Debit
    ''' <remarks></remarks>    
    Private Function IsValidScheduleNumber(ByVal lgBranchId As Integer, ByVal strSchNo As String, _
                                            ByVal dblAcNo As Double, ByVal sCrDr As String, _
                                            ByVal RemitTp As RemittanceParam) As Boolean

        ' Two sources of rules are used. When the bank parameter IsScheduleAsperMaster is 1, the
        ' schedule master is checked; otherwise the branch's remittance parameter lists are used.
        Dim objmst As bScheduleTypeMst
        Dim objRemitParam As New bRemitParameters, strSchArr As String = ""
        IsValidScheduleNumber = True
        Try
            If (New dBankParameters).IsScheduleAsperMaster = 1 Then 'Schedule As per Master
                objmst = New bScheduleTypeMst
                ' The schedule code must exist in the master and match the remittance type. A
                ' credit needs ORGCR or RESPCR to be nonzero, and a debit needs ORGDR or RESPDR to
                ' be nonzero.
                If Not objmst.GetRecordByAlphaCode(strSchNo) Then
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0189") & "|"
                    IsValidScheduleNumber = False : Exit Function
                ElseIf objmst.InstrumentType <> RemitTp Then
                    Me.ErrorStr = Me.ErrorStr & "Schedule type is not Set for HO Transactions|"
                    IsValidScheduleNumber = False : Exit Function
                ElseIf sCrDr = "CR" And (objmst.ORGCR = 0 And objmst.RESPCR = 0) Then
                    Me.ErrorStr = Me.ErrorStr & "HO Transaction Type Not Allow Credit|"
                    IsValidScheduleNumber = False : Exit Function
                ElseIf sCrDr = "DR" And (objmst.ORGDR = 0 And objmst.RESPDR = 0) Then
                    Me.ErrorStr = Me.ErrorStr & "HO Transaction Type Not Allow Debit|"
                    IsValidScheduleNumber = False : Exit Function
                End If
            Else
                ' Parameters are looked up by branch, remittance type and account, and a missing
                ' record fails with its own message.
                objRemitParam = New bRemitParameters
                If objRemitParam.GetRecord(lgBranchId, RemitTp, dblAcNo) Then
                    Dim i As Short, blnMatchFound As Boolean
                    If sCrDr = "CR" Then
                        strSchArr = objRemitParam.CreditSchNo
                    ElseIf sCrDr = "DR" Then
                        strSchArr = objRemitParam.DebitSchNo
                    End If
                    ' The allowed list is two-character codes packed end to end and read in steps
                    ' of 2. With the list "0105" and code "05", i=1 reads "01" and i=3 matches
                    ' "05". An sCrDr other than "CR" or "DR" leaves the list empty, so the code
                    ' always fails.
                    For i = 1 To Len(strSchArr) Step 2
                        If Mid(strSchArr, i, 2) = strSchNo Then
                            blnMatchFound = True : Exit For
                        End If
                    Next

                    If blnMatchFound = True Then
                    Else
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0189") & "|"
                        IsValidScheduleNumber = False : Exit Function
                    End If
                Else 'Demand Draft Parameter is not set.
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0190") & "|"
                    IsValidScheduleNumber = False : Exit Function
                End If
            End If

            objRemitParam = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidScheduleNumber", g_modName)
        End Try
    End Function
End Class
