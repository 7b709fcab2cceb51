' Validates a remittance instrument issue (demand draft, pay order, MTT, mail transfer or Fxr) and
' records the state of an IBIT entry for the current voucher. IsValidInstrumentIssue reads the
' voucher's type, amount, account and RemitDetails fields and checks them against the branch
' master, branch-level remittance parameters, general remittance parameters and constituent bank
' records. Each failed check appends a message and a "|" to ErrorStr and returns False. Along the
' way it writes the calculated commission, exchange and service tax into RemitDetails and sets
' IsPANNoReqd. UpdateIBITDetails sets indicator, status and operator fields on IBIT from the
' voucher type, processing step and update mode, saves the record, and raises an error if the save
' fails.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.ClearingEnums
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Data.DevConst
Imports Solroza.Banking.CBS.RepConstants
Imports Solroza.Banking.CBS.Data
Partial Public Class bDailyTransactions
    Inherits BusinessCommon

#Region "Declarations"

#End Region

#Region "Properties"
#End Region

    ''' <summary>
    ''' The checks run in a fixed order and the first one that fails ends the method. Commission and
    ''' exchange are calculated early, so RemitDetails keeps those values even when a later check
    ''' rejects the voucher. The only rule that does not fail is the pay-order PAN rule, which adds
    ''' to WarningMessages instead.
    ''' </summary>
    Private Function IsValidInstrumentIssue() As Boolean
        ' Picks which remittance parameter set the lookups use. A voucher type that matches none
        ' of the branches below leaves it at the enum's default zero value.
        Dim ParamsType As RemittanceParam
        Dim CanIssueInstrument As Boolean
        ' Receives the service tax from both the commission pass and the exchange pass. It is
        ' reset before the exchange pass.
        Dim calculatedServiceTaxComm As Decimal

        Dim branchData As bBranchMaster
        Dim MTTTIssue As Decimal, MTTTPayment As Decimal, TotalDDIssue As Decimal
        Dim bankData As bConstituentBank
        Dim branchBankData As bConstituentBranch
        ' GenRemitData is loaded with code 9999 instead of the branch code. RemitBackData is
        ' loaded for this branch, parameter set and account.
        Dim GenRemitData As New bRemitParameters
        Dim RemitBackData As New bRemitBrParameters
        Dim CalcServiceTaxCommInfo As String = "", CalcServiceTaxVoucherInfo As String = ""

        bankData = New bConstituentBank
        branchBankData = New bConstituentBranch
        bankData = New bConstituentBank
        branchBankData = New bConstituentBranch

        Try
            ' This default True is what Exit Function returns when every check passes. IsPANNoReqd
            ' is cleared so a value left from an earlier call does not carry over. Only the two DD
            ' PAN failures set it again.
            IsValidInstrumentIssue = True
            IsPANNoReqd = False
            With RemitDetails
                If mvarVoucherType = VoucherTypesEnum.DemandDraft Then
                    ParamsType = RemittanceParam.DDByBranch
                ElseIf mvarVoucherType = VoucherTypesEnum.PayOrder Then
                    ParamsType = RemittanceParam.POByBranch
                ElseIf mvarVoucherType = VoucherTypesEnum.MTT Then
                    ' For an MTT issued on a constituent bank by an apex bank, the DD parameter
                    ' set is used instead of the MTT set. The mail transfer branch below follows
                    ' the same rule.
                    If RemitDetails.IsForConstituentBank = 1 And _BankNature = BankNatureEnum.ApexBank Then
                        ParamsType = RemittanceParam.DDByBranch
                    Else
                        ParamsType = RemittanceParam.MTTByBranch
                    End If
                ElseIf mvarVoucherType = VoucherTypesEnum.MailTransfer Then
                    If RemitDetails.IsForConstituentBank = 1 And _BankNature = BankNatureEnum.ApexBank Then
                        ParamsType = RemittanceParam.DDByBranch
                    Else
                        ParamsType = RemittanceParam.Mail_Transfer
                    End If
                ElseIf mvarVoucherType = VoucherTypesEnum.Fxr Then
                    ParamsType = RemittanceParam.Fxr
                End If
                branchData = New bBranchMaster

                ' The branch must exist in the branch master. A pay order or demand draft is also
                ' refused when the branch's CanIssuePO or CanIssueDD flag is 0.
                If branchData.GetRecord(BranchCode) = True Then
                    If mvarVoucherType = VoucherTypesEnum.PayOrder And branchData.CanIssuePO = 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0191") & "|"
                        Return False
                    End If
                    If mvarVoucherType = VoucherTypesEnum.DemandDraft And branchData.CanIssueDD = 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0192") & "|"
                        Return False
                    End If
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0014") & "|"
                    Return False
                End If
                branchData = Nothing
                ' Records whether branch-level parameters exist for this branch, parameter set and
                ' account. The result is only acted on later, for the voucher types listed in the
                ' Select Case.
                CanIssueInstrument = RemitBackData.GetRecord(mvarBranchCode, ParamsType, mvarAcNo)
                ' Only negative commission or exchange is rejected. Zero passes.
                If .Commission < 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0193") & "|"
                    Return False
                End If
                If .Exchange < 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0194") & "|"
                    Return False
                End If
                If _BankNature <> BankNatureEnum.AlviRel And _BankNature <> BankNatureEnum.UrbanCooperativeBank Then
                    ' Urban cooperative banks, AlviRel banks, service-branch transactions and
                    ' branches allowing few details skip the favouring-name check.
                    If RemitBackData.AllowFewDetails = 0 And (.ModuleType <> ModuleTypesEnum.ServiceBranchTransactions) Then
                        ' Trim makes a favouring name made only of spaces count as blank. A pay
                        ' order taken from reissue is exempt from this check.
                        If Trim(.Favouring) = "" Then
                            If mvarVoucherType = VoucherTypesEnum.PayOrder And (mvarVoucherTakenFrom = ModuleTypesEnum.ForReissue) Then
                            Else
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0195") & "|"
                                Return False
                            End If
                        End If
                    End If
                End If

                ' Commission is calculated only when both the pattern and the sub-pattern are set.
                ' The first argument is 1 for this pass and 2 for the exchange pass. The account
                ' passed is mvarAcNo when CrDr is 1 and the instrument's source account otherwise.
                If .CommPattern <> "" And .CommSubPattern <> "" Then
                    'Code for Service tax on commission
                    .CalculatedComm = CalculateCommission_Exchange(1, ParamsType, IIf(CrDr = 1, mvarAcNo, RemitDetails.InstrumentFrom), .CommPattern, .CommSubPattern, Amount, .Commission, calculatedServiceTaxComm, CalcServiceTaxCommInfo, CalcServiceTaxVoucherInfo)
                    .CalculatedServiceTaxComm = calculatedServiceTaxComm
                    .CalcServiceTaxCommInfo = CalcServiceTaxCommInfo
                    .CalcServiceTaxVoucherInfo = CalcServiceTaxVoucherInfo
                End If

                'service tax on Exchange

                If .ExchPattern <> "" And .ExchSubPattern <> "" Then

                    ' The outputs of the commission pass are cleared so the exchange pass starts
                    ' from empty values.
                    calculatedServiceTaxComm = 0
                    CalcServiceTaxCommInfo = ""
                    CalcServiceTaxVoucherInfo = ""
                    .CalculatedExch = CalculateCommission_Exchange(2, ParamsType, IIf(CrDr = 1, mvarAcNo, RemitDetails.InstrumentFrom), .ExchPattern, .ExchSubPattern, Amount, .Exchange, calculatedServiceTaxComm, CalcServiceTaxCommInfo, CalcServiceTaxVoucherInfo)
                    .CalculatedServiceTaxExch = calculatedServiceTaxComm
                    .CalcServiceTaxExchInfo = CalcServiceTaxCommInfo
                    ' The voucher info is appended to the commission pass's string, not replaced.
                    ' After both passes it holds the two strings joined together.
                    .CalcServiceTaxVoucherInfo = .CalcServiceTaxVoucherInfo & CalcServiceTaxVoucherInfo

                End If

                ' A remitter name is required for DD and PO, except for a pay order taken from
                ' reissue, a branch that allows few details, or the service-branch module.
                If mvarVoucherType = VoucherTypesEnum.DemandDraft Or mvarVoucherType = VoucherTypesEnum.PayOrder Then
                    If mvarVoucherType = VoucherTypesEnum.PayOrder And (mvarVoucherTakenFrom = ModuleTypesEnum.ForReissue) Then
                    Else
                        If .RemmiterName = "" And RemitBackData.AllowFewDetails = 0 And (.ModuleType <> ModuleTypesEnum.ServiceBranchTransactions) Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0198") & "|"
                            Return False
                        End If
                    End If
                End If

                ' Mail transfers and MTTs need a non-zero instrument number.
                If (mvarVoucherType = VoucherTypesEnum.MailTransfer Or mvarVoucherType = VoucherTypesEnum.MTT) And (.InstrumentNumber = 0) Then

                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0149") & "|"
                    Return False
                End If


                ' For service-branch vouchers the advice date must be accepted by IsDate.
                If mvarVoucherType = VoucherTypesEnum.ServiceBranchTransactions Then
                    If Not IsDate(.AdviceDate) Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0199") & "|"
                        Return False
                    End If
                End If

                ' This method adds no message of its own when this check fails.
                If IsValidAutho1_2() = False Then Return False

                ' Everything in this block, including schedule and remitting-branch checks, is
                ' skipped for pay orders.
                If mvarVoucherType <> VoucherTypesEnum.PayOrder Then
                    ' A blank schedule type is allowed only with the DD parameter set, a
                    ' few-details branch or the service-branch module. A non-blank schedule is
                    ' validated as a credit ("CR") against the chosen parameter set.
                    If .ScheduleType = "" Then
                        If (ParamsType <> RemittanceParam.DDByBranch) And RemitBackData.AllowFewDetails = 0 Then
                            If (.ModuleType <> ModuleTypesEnum.ServiceBranchTransactions) Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0174") & "|"
                                Return False
                            End If
                        End If
                    Else
                        If IsValidScheduleNumber(mvarBranchCode, .ScheduleType, mvarAcNo, "CR", ParamsType) = False Then Return False
                    End If


                    ' For an instrument drawn on the bank's own branches, a remitting branch is
                    ' required. It may equal the issuing branch only when AllowIssueSameBranch is
                    ' set or in the service-branch module, and it must pass IsRemitBrExists.
                    If RemitDetails.IsForConstituentBank = 0 Then
                        If .RemBranchCode = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0200") & "|"
                            Return False
                        Else
                            If .RemBranchCode = mvarBranchCode And RemitBackData.AllowIssueSameBranch = 0 And (.ModuleType <> ModuleTypesEnum.ServiceBranchTransactions) Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0201") & "|"
                                Return False
                            End If
                        End If
                        If .RemBranchCode > 0 And IsRemitBrExists(.RemBranchCode) = False Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0179") & "|"
                            Return False
                        End If

                    Else
                        ' For a constituent bank instrument the checks run in this order: a bank
                        ' code is present (Trn0202), the bank record is found (Trn0203), a branch
                        ' code is present (Trn0204), and the branch record is found (Trn0205).
                        If RemitDetails.RemConstituentBankCode = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0202") & "|"
                            Return False
                        End If
                        If bankData.GetRecord(RemitDetails.RemConstituentBankCode) = True Then
                            If RemitDetails.RemConstituentBranchCode = 0 Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0204") & "|"
                                Return False
                            End If

                            If branchBankData.GetRecord(RemitDetails.RemConstituentBankCode, RemitDetails.RemConstituentBranchCode) = True Then
                            Else
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0205") & "|"
                                Return False

                            End If
                        Else
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0203") & "|"
                            Return False
                        End If

                    End If

                End If

                ' This rule only warns. A bank-charges pay order above TRFLimitForPAN with no PAN
                ' gets a warning with the limit shown to two decimals, e.g. a limit of 50000 shows
                ' as "50000.00". An amount equal to the limit passes.
                If mvarVoucherType = VoucherTypesEnum.PayOrder And mvarCrDr = TransactionNatureEnum.BankCharges Then
                    If GenRemitData.GetRecord(9999, ParamsType, mvarAcNo) = True Then
                        If mvarAmount > GenRemitData.TRFLimitForPAN And RemitDetails.DDPANNo = "" Then
                            WarningMessages = WarningMessages & "PO Amount > PAN Transfer Amount:" & GenRemitData.TRFLimitForPAN.ToString("0.00") & "|"
                        End If
                    End If
                End If

                ' All limit checks below are skipped for vouchers taken from SripurTransfer and
                ' for the service-branch module. GenRemitData is replaced with a new object before
                ' it is reloaded.
                If VoucherTakenFrom <> ModuleTypesEnum.SripurTransfer And .ModuleType <> ModuleTypesEnum.ServiceBranchTransactions Then
                    GenRemitData = New bRemitParameters
                    Select Case mvarVoucherType
                        ' For these types both the general parameters (code 9999) and the
                        ' branch-level parameters loaded earlier must exist. Other voucher types
                        ' skip both checks.
                        Case VoucherTypesEnum.DemandDraft, VoucherTypesEnum.PayOrder, VoucherTypesEnum.MTT, VoucherTypesEnum.ReIssue, VoucherTypesEnum.MailTransfer
                            If GenRemitData.GetRecord(9999, ParamsType, mvarAcNo) = False Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0206") & "|"
                                Return False
                            End If
                            If CanIssueInstrument = False Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0207") & "|"
                                Return False
                            End If

                    End Select

                    ' Pay orders, MTTs and mail transfers are each capped at MaxIssueAmount. An
                    ' amount equal to the cap passes.
                    If mvarVoucherType = VoucherTypesEnum.PayOrder Or mvarVoucherType = VoucherTypesEnum.MTT Or mvarVoucherType = VoucherTypesEnum.MailTransfer Then
                        If (mvarAmount > RemitBackData.MaxIssueAmount) Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0208") & "|"
                            Return False
                        Else
                            If mvarVoucherType <> VoucherTypesEnum.PayOrder Then
                                ' When branch-wise limits are on, the amount plus the existing
                                ' total from GetTotalMTTTIssueOrPaymentAmt must not exceed
                                ' BrInstrIssueAmount. For example, with a limit of 100000 and an
                                ' existing total of 90000, an amount of 15000 gives 105000 and
                                ' fails, while 10000 gives exactly 100000 and passes. The message
                                ' is formatted with the remitting branch code.
                                If GenRemitData.BranchwiselimitCheck = 1 Then
                                    If mvarVoucherType = VoucherTypesEnum.MTT Then
                                        MTTTIssue = GetTotalMTTTIssueOrPaymentAmt(1, 1, RemitDetails.RemBranchCode)
                                        If mvarAmount + MTTTIssue > RemitBackData.BrInstrIssueAmount Then
                                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0209"), RemitDetails.RemBranchCode) & "|"
                                            Return False
                                        End If
                                    Else
                                        ' Mail transfers use the same cumulative rule, but the
                                        ' total is fetched with 2 as the first argument instead of
                                        ' 1.
                                        MTTTPayment = GetTotalMTTTIssueOrPaymentAmt(2, 1, RemitDetails.RemBranchCode)
                                        If mvarAmount + MTTTPayment > RemitBackData.BrInstrIssueAmount Then
                                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0210"), RemitDetails.RemBranchCode) & "|"
                                            Return False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' A bank-charges DD above TRFLimitForPAN without a PAN fails and sets
                        ' IsPANNoReqd. Its message text is built here instead of read from the
                        ' resources. In a regional rural bank the amount is also capped at
                        ' MaxAmountCashIssue.
                        If mvarVoucherType = VoucherTypesEnum.DemandDraft Then
                            If mvarCrDr = TransactionNatureEnum.BankCharges Then
                                If mvarAmount > GenRemitData.TRFLimitForPAN And RemitDetails.DDPANNo = "" Then

                                    IsPANNoReqd = True
                                    ErrorStr = ErrorStr & "Please enter PAN No,DD Amount > PAN Transfer Amount:" & GenRemitData.TRFLimitForPAN & "|"
                                    Return False

                                End If
                                If getBankNature = BankNatureEnum.RegionalRuralBank Then
                                    If mvarAmount > RemitBackData.MaxAmountCashIssue Then
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0214") & "|"
                                        Return False
                                    End If
                                End If

                            End If
                        End If
                        ' For a constituent bank the only cap is the bank's LimitOnSingleDDIssue,
                        ' compared with Amount. If the bank record is not found, no limit is
                        ' applied here. This branch is reached by every voucher type that is not
                        ' PO, MTT or mail transfer.
                        If RemitDetails.IsForConstituentBank = 1 Then
                            With bankData
                                If .GetRecord(RemitDetails.RemConstituentBankCode) = True Then
                                    If Amount > .LimitOnSingleDDIssue Then
                                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0211"), .LimitOnSingleDDIssue) & "|"
                                        Return False
                                    End If
                                End If
                            End With
                        ElseIf mvarVoucherType = VoucherTypesEnum.DemandDraft Then
                            ' Own-bank DDs are checked in this order: MaxIssueAmount, then the
                            ' cash PAN threshold, then the cash cap, then the cumulative branch
                            ' limit.
                            If mvarAmount > RemitBackData.MaxIssueAmount Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0212") & "|"
                                Return False
                            Else
                                If mvarCrDr = TransactionNatureEnum.Cash Then
                                    ' Example: with PANforCashAmount at 50000, a 60000 cash DD
                                    ' with no PAN sets IsPANNoReqd and fails with Trn0213. The
                                    ' same DD with a PAN entered goes on to be compared with
                                    ' MaxAmountCashIssue.
                                    If mvarAmount > GenRemitData.PANforCashAmount And RemitDetails.DDPANNo = "" Then

                                        IsPANNoReqd = True
                                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0213"), GenRemitData.PANforCashAmount) & "|"
                                        Return False
                                    Else
                                        If mvarAmount > RemitBackData.MaxAmountCashIssue Then
                                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0214") & "|"
                                            Return False
                                        End If
                                    End If
                                End If
                                ' The cumulative DD limit is RemmitBrDDIssueLmt, not a
                                ' RemitBackData field. The amount plus the existing total from
                                ' GetTotalDDIssueOrPaymentAmt must not exceed it.
                                If GenRemitData.BranchwiselimitCheck = 1 Then
                                    TotalDDIssue = GetTotalDDIssueOrPaymentAmt(1, RemitDetails.RemBranchCode)
                                    If mvarAmount + TotalDDIssue > RemmitBrDDIssueLmt Then
                                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0215"), RemitDetails.RemBranchCode) & "|"
                                        Return False
                                    End If

                                End If
                            End If
                        End If
                    End If
                End If
            End With

            ' Returns the True set at the start, because no check returned False.
            Exit Function
        Catch ex As Exception
            ' Any failure inside, including lookup errors, is rethrown through LANVOVEXError tagged
            ' with this method and module name.
            Throw LANVOVEXError(ex, "IsValidInstrumentIssue", g_modName)
        Finally
            ' Runs on every exit, including the early Return False paths and the rethrow, so all
            ' lookup objects are released.
            branchData = Nothing
            bankData = Nothing
            branchBankData = Nothing
            RemitBackData = Nothing
            GenRemitData = Nothing
        End Try
    End Function

    '----------------------------------------------------------------
    '----------------------------------------------------------------
    Private Sub UpdateIBITDetails(ByRef UpdateMode As DataUpdateEnum)
        ' Holds the result of the one InsertUpdateRecord call made for the voucher type. A False
        ' here makes the method raise Trn0216 and Trn0217.
        Dim Result As Boolean
        Try

            ' Only IBIT issue, IBIT response and DD payment vouchers touch the IBIT record. Every
            ' other voucher returns at once.
            If VoucherType <> VoucherTypesEnum.IBITIssue And VoucherType <> VoucherTypesEnum.IBITResponse And VoucherType <> ModuleTypesEnum.DDPayment Then Exit Sub

            If PostOffLine Then Exit Sub 'No need to update IBIT Table as DD/PO was Pre-printed.

            With IBIT

                ' DD payment: on entry, Ind becomes 5 when CrDr is below 4 and 6 otherwise.
                ' Deletion resets it to 2 or 1 and clears the responder fields. Status always
                ' mirrors Ind. For example, CrDr 2 gives Ind 5 on entry and 2 after deletion.
                If VoucherType = ModuleTypesEnum.DDPayment Then
                    If TrnProcessType = TransProcessEnum.VoucherEntry Or TrnProcessType = TransProcessEnum.TransactionSequence Then
                        .RespondAuto = mvarAuto
                        .RespondDate = mvarTrnDate
                        .RespondOperator = mvarOperator
                        If .CrDr < 4 Then .Ind = 5 Else .Ind = 6
                        .Status = .Ind
                    End If

                    If UpdateMode = DataUpdateEnum.Update Then
                        ' Authorisation marks the record authorised and stores the supervisor as
                        ' text.
                        If TrnProcessType = TransProcessEnum.Authorisation Then .Authorised = 1 : .RespondSupervisor = CStr(mvarSupervisor)
                        If TrnProcessType = TransProcessEnum.Deletion Then
                            .RespondAuto = 0
                            .RespondDate = DBNull.Value
                            .RespondOperator = 0
                            If .CrDr < 4 Then .Ind = 2 Else .Ind = 1
                            .Status = .Ind
                        End If
                    End If
                    ' The DD payment record is always saved as an update, whatever UpdateMode the
                    ' caller passed.
                    Result = .InsertUpdateRecord(DataUpdateEnum.Update)
                End If

                ' Issue is the only path that saves with the caller's UpdateMode, so it is the
                ' only one that can insert a new IBIT record.
                If VoucherType = VoucherTypesEnum.IBITIssue Then
                    If TrnProcessType = TransProcessEnum.VoucherEntry Or TrnProcessType = TransProcessEnum.TransactionSequence Then
                        .AcNo = AcNo
                        .BranchCode = BranchCode
                        .TrnDate = TrnDate
                        .Amount = Amount
                        .CrDr = CrDr
                        .TrnType = TrnType
                    End If
                    ' A new issue starts unauthorised with Number 0. Ind is 2 when the voucher's
                    ' CrDr is below 4 and 1 otherwise, and Status copies Ind.
                    If UpdateMode = DataUpdateEnum.Insert Then
                        .Authorised = 0
                        If CrDr < 4 Then .Ind = 2 Else .Ind = 1
                        .Status = .Ind
                        .Amount = Amount
                        .IssueOperator = OperatorID
                        .Number = 0
                        .IBITdate = TrnDate
                        .DailyAuto = mvarAuto
                        .CurrencyAmount = mvarCurrencyAmount
                        .CurrencyCode = mvarCurrencyCode
                        .CurrencyRate = mvarCurrencyRate
                    End If

                    ' Authorisation and deletion both set Authorised to 1 and record the
                    ' supervisor. Deletion and voucher cancel set Status to 9 but leave Ind
                    ' unchanged.
                    If UpdateMode = DataUpdateEnum.Update Then
                        If TrnProcessType = TransProcessEnum.Authorisation Or TrnProcessType = TransProcessEnum.Deletion Then
                            .IssueSupervisor = CStr(Supervisor)
                            .Authorised = 1
                            If TrnProcessType = TransProcessEnum.Deletion Then .Status = 9
                        End If
                        If TrnProcessType = TransProcessEnum.vouchercancel Then .Status = 9
                    End If
                    Result = .InsertUpdateRecord(UpdateMode)
                ElseIf VoucherType = VoucherTypesEnum.IBITResponse Then
                    ' Response entry sets Ind to 4 when CrDr is below 4 and 3 otherwise, then
                    ' copies it to Status.
                    If TrnProcessType = TransProcessEnum.VoucherEntry Or TrnProcessType = TransProcessEnum.TransactionSequence Then
                        .RespondAuto = mvarAuto
                        .RespondDate = mvarTrnDate
                        .RespondOperator = OperatorID
                        .CrDr = CrDr
                        .TrnType = TrnType
                        If .CrDr < 4 Then .Ind = 4 Else .Ind = 3
                        .Status = .Ind
                    End If
                    If UpdateMode = DataUpdateEnum.Update Then
                        If TrnProcessType = TransProcessEnum.Authorisation Or TrnProcessType = TransProcessEnum.Deletion Then

                            If TrnProcessType = TransProcessEnum.Authorisation Then
                                .RespondSupervisor = CStr(Supervisor)
                                ' An authorised response is flagged through IsAuthoInRefBranch.
                                .IsAuthoInRefBranch = 1
                            End If

                            ' Deletion clears the responder details and all five remarks. It then
                            ' swaps the record's CrDr between its cash and clearing forms, in a
                            ' direction chosen by whether CrDr was below 4 before the swap.
                            If TrnProcessType = TransProcessEnum.Deletion Then
                                .RespondAuto = 0
                                .RespondDate = DBNull.Value
                                .RespondSupervisor = 0
                                .RespondOperator = 0
                                .RespondRemark1 = ""
                                .RespondRemark2 = ""
                                .RespondRemark3 = ""
                                .RespondRemark4 = ""
                                .RespondRemark5 = ""
                                If .CrDr < 4 Then
                                    If .CrDr = TransactionNatureEnum.CashDebit Then
                                        .CrDr = TransactionNatureEnum.ClearingDebit
                                    ElseIf .CrDr = TransactionNatureEnum.CashCredit Then
                                        .CrDr = TransactionNatureEnum.ClearingCredit
                                    End If
                                    ' The Ind set first is overridden when mvarVoucherType is
                                    ' IBITResponse: it becomes 1 instead of 2 in this branch and 2
                                    ' instead of 1 in the other.
                                    .Ind = 2
                                    If mvarVoucherType = VoucherTypesEnum.IBITResponse Then .Ind = 1
                                Else
                                    If .CrDr = TransactionNatureEnum.ClearingDebit Then
                                        .CrDr = TransactionNatureEnum.CashDebit
                                    ElseIf .CrDr = TransactionNatureEnum.ClearingCredit Then
                                        .CrDr = TransactionNatureEnum.CashCredit
                                    End If
                                    .Ind = 1
                                    If mvarVoucherType = VoucherTypesEnum.IBITResponse Then .Ind = 2
                                End If
                                .Status = .Ind
                                .TrnType = TrnType
                            End If
                        End If
                    End If

                    ' Response records are always saved as an update.
                    Result = .InsertUpdateRecord(DataUpdateEnum.Update)
                End If

                ' The raised error is caught by the Catch below and rethrown through LANVOVEXError.
                If Result = False Then
                    Err.Raise(-2147221504, GetBusinessMessage(BusinessResource.TransResource, "Trn0216"), GetBusinessMessage(BusinessResource.TransResource, "Trn0217"))
                    Exit Sub
                End If
            End With

            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateIBITDetails", g_modName)
        End Try
    End Sub

End Class
