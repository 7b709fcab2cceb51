' Validates remittance instrument-issue vouchers (open DD, open TC, MT receipt, payment and advice
' reversal) and maintains the IBIT record for demand draft, instrument sales and instrument
' clearing charge vouchers. Both methods work from the voucher state held on the class, such as
' voucher type, branch, account, amount, CrDr and RemitDetails. The validator never stops at the
' first failure: it lowers a Boolean result and appends a "|"-terminated message to ErrorStr for
' each failed rule. It also writes calculated commission and exchange back into RemitDetails and
' sets IsPANNoReqd. UpdateIBITDetails sets indicator, status and response fields on the shared
' IBIT object, saves it, and raises an error when the save returns False.
#Region " Imports "

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS
Imports System.Web
Imports System.Math
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions

#End Region

#Region " uDailyTransactions"

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

#Region " Enums"

#End Region

#Region " Variables & Properties"

#Region " Daily Transaction"

#Region "Public Properties"

#End Region

#End Region

#End Region

#Region " Remittance"

    ' For Instrument Purchase


    Private Function IsValidInstrumentIssue() As Boolean

        ' Receives the total from GetTotalDDIssueOrPaymentAmt for the remittee branch, which is
        ' added to this voucher's amount for the branch-wise limit check.
        Dim OtherBankCharges As Decimal
        ' Remittance code passed to the commission and exchange calculation, the schedule check
        ' and the parameter lookups; it stays 0 for voucher types not mapped below.
        Dim RemitCode As Short
        Dim Result As Boolean
        Dim objRemitPar As New bRemitParameters
        Dim ObjRemitBrPar As New bRemitBrParameters
        Dim ObjConstituentBank As New bConstituentBank
        Dim ObjConstituentBranch As New bConstituentBranch
        ObjConstituentBank = New bConstituentBank
        ObjConstituentBranch = New bConstituentBranch

        Try
            ' Result starts True and each failed rule sets it False, so every rule still runs and
            ' all of their messages collect in ErrorStr.
            Result = True
            ' Reset on each call; only the cash PAN rule for open DDs sets it True again.
            IsPANNoReqd = False
            With RemitDetails

                ' Maps the voucher type to a remittance code: OpenDD 1, MTReceipt 2, MTPayment 3,
                ' MTAdviceReversal 4, OpenTC 5.
                If mvarVoucherType = VoucherTypesEnum.OpenDD Then
                    RemitCode = 1
                ElseIf mvarVoucherType = VoucherTypesEnum.OpenTC Then
                    RemitCode = 5
                ElseIf mvarVoucherType = VoucherTypesEnum.MTReceipt Then
                    RemitCode = 2
                ElseIf mvarVoucherType = VoucherTypesEnum.MTPayment Then
                    RemitCode = 3
                ElseIf mvarVoucherType = VoucherTypesEnum.MTAdviceReversal Then
                    RemitCode = 4
                End If

                If .Commission < 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0193") & "|"
                    Result = False
                End If

                If .Exchange < 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0194") & "|"
                    Result = False
                End If

                If Trim(.Favouring) = "" Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0195") & "|"
                    Result = False
                End If

                ' Commission may not exceed the transaction amount; for example, a commission of
                ' 150 on an amount of 100 fails.
                If .Commission > Amount Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0196") & "|"
                    Result = False
                End If

                ' The exchange upper bound applies only to open DD and MT receipt or payment; open
                ' TC and advice reversal get only the non-negative check.
                If mvarVoucherType = VoucherTypesEnum.OpenDD Or mvarVoucherType = VoucherTypesEnum.MTReceipt Or mvarVoucherType = VoucherTypesEnum.MTPayment Then
                    If .Exchange > Amount Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0197") & "|"
                        Result = False
                    End If
                End If

                ' Calculated only when both pattern and sub-pattern are filled. The first argument
                ' selects commission (1) or exchange (2), and cash transactions pass 0 instead of
                ' InstrumentFrom. The results are stored on RemitDetails and are not compared here
                ' with the entered Commission or Exchange.
                If .CommPattern <> "" And .CommSubPattern <> "" Then
                    .CalculatedComm = CalculateCommission_Exchange(1, RemitCode, IIf(CrDr = TransactionNatureEnum.Cash, 0, RemitDetails.InstrumentFrom), .CommPattern, .CommSubPattern, Amount)
                End If

                If .ExchPattern <> "" And .ExchSubPattern <> "" Then
                    .CalculatedExch = CalculateCommission_Exchange(2, RemitCode, IIf(CrDr = TransactionNatureEnum.Cash, 0, RemitDetails.InstrumentFrom), .ExchPattern, .ExchSubPattern, Amount)
                End If

                If mvarVoucherType = VoucherTypesEnum.OpenDD Or mvarVoucherType = VoucherTypesEnum.OpenTC Then
                    If .RemmiterName = "" Then
                        Result = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0198") & "|"
                    End If
                End If

                If mvarVoucherType = VoucherTypesEnum.MTReceipt Or mvarVoucherType = VoucherTypesEnum.MTPayment Then
                    If .InstrumentNumber = 0 Then
                        Result = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0494") & "|"
                    End If
                End If

                If mvarVoucherType = VoucherTypesEnum.MTAdviceReversal Then
                    If IsDateNull(.AdviceDate) = True Then
                        Result = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0199") & "|"
                    End If
                End If

                ' A failure here only lowers Result; this method adds no message for it.
                If IsValidAutho1_2() = False Then
                    Result = False
                End If

                ' Open TC vouchers skip the schedule check and all remittee bank and branch
                ' checks.
                If mvarVoucherType <> VoucherTypesEnum.OpenTC Then
                    If .ScheduleType = "" Then
                        Result = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0174") & "|"
                    ElseIf (IsValidScheduleNumber(mvarBranchCode, .ScheduleType, mvarAcNo, "CR", RemitCode) = False) Then
                        Result = False
                    End If

                    ' For our own bank, the remittee branch must be non-zero, different from the
                    ' issuing branch, and exist. A code of 0 yields only Trn0200, because the
                    ' existence check needs a code above 0.
                    If RemitDetails.IsForConstituentBank = RemitteeBankEnum.OurBank Then                 '0-Our 1- Constituent Bank
                        If .RemBranchCode = 0 Then
                            Result = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0200") & "|"
                        End If
                        If .RemBranchCode = mvarBranchCode Then
                            Result = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0201") & "|"
                        End If
                        If .RemBranchCode > 0 And (IsRemitBrExists(.RemBranchCode) = False) Then
                            Result = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0495") & "|"
                        End If
                    Else
                        ' For a constituent bank, the bank code must be non-zero and found before
                        ' the branch code is checked for zero and then looked up under that bank.
                        If .RemConstituentBankCode = 0 Then
                            Result = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0202") & "|"
                        ElseIf (ObjConstituentBank.GetRecord(CShort(.RemConstituentBankCode))) Then
                            If .RemConstituentBranchCode = 0 Then
                                Result = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0204") & "|"
                            ElseIf Not ObjConstituentBranch.GetRecord(RemitDetails.RemConstituentBankCode, RemitDetails.RemConstituentBranchCode) Then
                                Result = False
                                ErrorStr = ErrorStr & "Constituent Branch cannot be blank|"
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0205") & "|"
                            End If
                        Else
                            Result = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0203") & "|"
                        End If
                    End If
                End If

                'Checking for amount exceeding max.DD issue    
                objRemitPar = New bRemitParameters
                ' Both parameter objects are re-created before the limit lookups that follow.
                ObjRemitBrPar = New bRemitBrParameters

                ' For TC and MT vouchers, the branch maximum issue amount applies only when both
                ' the general and the branch-level parameter records are found. This rule compares
                ' mvarAmount, while the earlier rules use Amount.
                If (mvarVoucherType = VoucherTypesEnum.OpenTC Or mvarVoucherType = VoucherTypesEnum.MTReceipt Or _
                    mvarVoucherType = VoucherTypesEnum.MTPayment) Then
                    If objRemitPar.GetRecord(mvarBranchCode, RemitCode, mvarAcNo) Then
                        If ObjRemitBrPar.GetRecord(mvarBranchCode, RemitCode, mvarAcNo) Then
                            If (mvarAmount > ObjRemitBrPar.MaxIssueAmount) Then
                                Result = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0208") & "|"
                            End If
                        End If
                    End If
                End If

                ' The constituent bank's single-issue limit applies to any voucher type marked for
                ' a constituent bank. For example, a limit of 50000 and an amount of 60000 fail,
                ' and 50000 is formatted into the message. Only non-constituent open DDs reach the
                ' branch checks in the ElseIf.
                If RemitDetails.IsForConstituentBank = RemitteeBankEnum.ConstituentBank Then                 '0-Our 1- Constituent Bank
                    With ObjConstituentBank
                        If .GetRecord(CShort(RemitDetails.RemConstituentBankCode)) Then
                            If (Amount > .LimitOnSingleDDIssue) Then
                                Result = False
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0211"), .LimitOnSingleDDIssue) & "|"
                            End If
                        End If
                    End With
                ElseIf mvarVoucherType = VoucherTypesEnum.OpenDD Then
                    ' Looks up parameters with RemittanceParam.OpenDD rather than RemitCode, again
                    ' requiring both the general and the branch record.
                    If (objRemitPar.GetRecord(mvarBranchCode, RemittanceParam.OpenDD, mvarAcNo)) Then
                        If (ObjRemitBrPar.GetRecord(mvarBranchCode, RemittanceParam.OpenDD, mvarAcNo)) Then
                            If (mvarAmount > ObjRemitBrPar.MaxIssueAmount) Then
                                Result = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0212") & "|"
                            End If
                            ' Cash open DDs need a PAN above PANforCashAmount when DDPANNo is
                            ' empty; that case alone sets IsPANNoReqd. They are also capped at
                            ' MaxAmountCashIssue.
                            If (mvarCrDr = TransactionNatureEnum.Cash) Then 'By Cash
                                If (mvarAmount > objRemitPar.PANforCashAmount) And (RemitDetails.DDPANNo = "") Then
                                    Result = False
                                    IsPANNoReqd = True
                                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0213"), objRemitPar.PANforCashAmount) & "|"
                                End If
                                If (mvarAmount > ObjRemitBrPar.MaxAmountCashIssue) Then
                                    Result = False
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0214") & "|"
                                End If
                            End If

                            'Branch limit
                            If objRemitPar.BranchwiselimitCheck = 1 Then
                                ' When the flag is 1, the existing total for the remittee branch
                                ' plus this amount must not exceed RemmitBrDDIssueLmt. For
                                ' example, 90000 plus 20000 is 110000, which fails against a limit
                                ' of 100000.
                                OtherBankCharges = GetTotalDDIssueOrPaymentAmt(1, RemitDetails.RemBranchCode)
                                If (CDec(mvarAmount) + CDec(OtherBankCharges)) > RemmitBrDDIssueLmt Then
                                    Result = False
                                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0215"), RemitDetails.RemBranchCode) & "|"
                                End If
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            ' An exception lowers Result and appends its message after any messages already
            ' collected.
            Result = False
            ErrorStr = ErrorStr & ex.Message & "|"
        End Try
        Return Result
    End Function


#Region "Remittance currency Exchange"
#End Region
#End Region

#Region " IBit Details "


    ''' <summary>
    ''' Sets and saves IBIT fields according to the voucher type and the current TrnProcessType.
    ''' mSupervisor is recorded as the respond or issue supervisor in the supervisor and front-desk
    ''' paths.
    ''' </summary>
    Private Sub UpdateIBITDetails(ByRef UpdateMode As DataUpdateEnum, Optional ByVal mSupervisor As Integer = 0)
        Dim i As Boolean

        ' Exits unless the voucher is a demand draft, an instrument sale or an instrument clearing
        ' charge, and also exits for offline posting.
        If (VoucherType <> VoucherTypesEnum.DemandDraft And VoucherType <> VoucherTypesEnum.InstrumentSales And VoucherType <> VoucherTypesEnum.InstruClearingChrg) Then Exit Sub

        If PostOffLine Then Exit Sub

        ' Created only when absent; otherwise only the fields assigned below change, and the
        ' others keep the values already on the object.
        If (IBIT Is Nothing) Then
            IBIT = New bibit
        End If

        With IBIT
            ' On authorisation, a clearing charge stamps the response fields and sets Ind to 5
            ' when CrDr is below 4, otherwise 6. Status is then set from Ind, replacing the Copied
            ' value assigned just before.
            If (VoucherType = VoucherTypesEnum.InstruClearingChrg) Then
                If TrnProcessType = TransProcessEnum.Authorisation Or TrnProcessType = TransProcessEnum.BackDatedAuthorisation Then
                    .RespondAuto = mvarAuto
                    .RespondDate = mvarTrnDate
                    .RespondOperator = mvarOperator
                    .Status = PendingTransactionEnum.Copied
                    If (.CrDr < 4) Then
                        .Ind = 5
                    Else
                        .Ind = 6
                    End If
                    .Status = .Ind
                End If

                If UpdateMode = DataUpdateEnum.Update Then
                    If TrnProcessType = TransProcessEnum.Supervisor Then
                        .Authorised = AuthorisedEnum.Authorised
                        .RespondSupervisor = mSupervisor
                    End If

                    ' Revoking clears the response fields, with the date set to DBNull, and
                    ' returns Ind to 2 (CrDr below 4) or 1, mirrored into Status.
                    If TrnProcessType = TransProcessEnum.RevokeAuthorisation Then
                        .RespondAuto = 0
                        .RespondDate = DBNull.Value
                        .RespondOperator = 0
                        If (.CrDr < 4) Then
                            .Ind = 2
                        Else
                            .Ind = 1
                        End If
                        .Status = .Ind
                    End If
                End If

                ' Clearing-charge records are always saved in Update mode, whatever UpdateMode was
                ' passed.
                i = .InsertUpdateRecord(DataUpdateEnum.Update)
            End If

            If (VoucherType = VoucherTypesEnum.DemandDraft) Then
                If TrnProcessType = TransProcessEnum.Authorisation Or TrnProcessType = TransProcessEnum.BackDatedAuthorisation Then
                    .AcNo = AcNo
                    .BranchCode = BranchCode
                    .TrnDate = TrnDate
                    .Amount = Amount
                    .CrDr = CShort(CrDr)
                    .TrnType = TrnType
                End If

                ' A new demand draft record starts unauthorised with Ind 2 for CrDr below 4,
                ' otherwise 1, and Number 0. It copies the voucher's date, auto number, operator
                ' and currency details.
                If (UpdateMode = DataUpdateEnum.Insert) Then
                    .Authorised = AuthorisedEnum.UnAuthorised
                    If (CrDr < 4) Then
                        .Ind = 2
                    Else
                        .Ind = 1
                    End If

                    .Status = .Ind
                    .Amount = Amount
                    .IssueOperator = Operator_Renamed
                    .Number = 0

                    .IBITdate = TrnDate
                    .DailyAuto = mvarAuto
                    .CurrencyAmount = mvarCurrencyAmount
                    .CurrencyCode = mvarCurrencyCode
                    .CurrencyRate = mvarCurrencyRate
                End If

                If UpdateMode = DataUpdateEnum.Update Then
                    ' Supervisor and front-desk updates both mark the draft authorised, and front
                    ' desk also sets the FrontDesk status.
                    If TrnProcessType = TransProcessEnum.Supervisor Or TrnProcessType = TransProcessEnum.FrontDesk Then
                        .IssueSupervisor = mSupervisor
                        .Authorised = AuthorisedEnum.Authorised
                        If TrnProcessType = TransProcessEnum.FrontDesk Then .Status = PendingTransactionEnum.FrontDesk
                    End If

                    If TrnProcessType = TransProcessEnum.RefNonAuthorisation Then
                        .Status = PendingTransactionEnum.ReversedTransaction
                    End If
                End If

                ' Only the demand draft path saves with the caller's UpdateMode.
                i = .InsertUpdateRecord(UpdateMode)
            ElseIf VoucherType = VoucherTypesEnum.InstrumentSales Then
                If TrnProcessType = TransProcessEnum.Authorisation Or TrnProcessType = TransProcessEnum.BackDatedAuthorisation Then
                    .RespondAuto = mvarAuto
                    .RespondDate = mvarTrnDate
                    .RespondOperator = Operator_Renamed
                    .CrDr = CShort(CrDr)
                    .TrnType = TrnType

                    ' Authorising an instrument sale sets Ind 4 when CrDr is below 4, otherwise 3,
                    ' and copies it to Status.
                    If .CrDr < 4 Then
                        .Ind = 4
                    Else
                        .Ind = 3
                    End If
                    .Status = .Ind
                End If

                If UpdateMode = DataUpdateEnum.Update Then

                    If TrnProcessType = TransProcessEnum.Supervisor Then
                        .RespondSupervisor = mSupervisor
                        .IsAuthoInRefBranch = 1
                    End If
                    ' Revoking clears all response fields and swaps CrDr 1 with 4 and 3 with 6,
                    ' leaving other values unchanged. Ind is chosen from CrDr before the swap and
                    ' is inverted when mvarVoucherType is InstrumentSales. For example, CrDr 1
                    ' becomes 4 with Ind and Status 1.
                    If TrnProcessType = TransProcessEnum.RevokeAuthorisation Then
                        .RespondAuto = 0
                        .RespondDate = DBNull.Value
                        .RespondSupervisor = 0
                        .RespondOperator = 0
                        .RespondRemark1 = ""
                        .RespondRemark2 = ""
                        .RespondRemark3 = ""
                        .RespondRemark4 = ""
                        .RespondRemark5 = ""
                        If (.CrDr < 4) Then
                            If (.CrDr = 1) Then .CrDr = 4
                            If (.CrDr = 3) Then .CrDr = 6
                            .Ind = 2
                            If (mvarVoucherType = VoucherTypesEnum.InstrumentSales) Then .Ind = 1
                        Else
                            If (.CrDr = 4) Then .CrDr = 1
                            If (.CrDr = 6) Then .CrDr = 3
                            .Ind = 1
                            If (mvarVoucherType = VoucherTypesEnum.InstrumentSales) Then .Ind = 2
                        End If
                        .Status = .Ind
                        .TrnType = TrnType
                    End If

                    ' Reference non-authorisation clears the reference-branch flag and the
                    ' response fields and resets Ind, but leaves CrDr unchanged.
                    If TrnProcessType = TransProcessEnum.RefNonAuthorisation Then
                        .IsAuthoInRefBranch = 0
                        .RespondAuto = 0
                        .RespondDate = DBNull.Value
                        .RespondSupervisor = 0
                        .RespondOperator = 0
                        .RespondRemark1 = ""
                        .RespondRemark2 = ""
                        .RespondRemark3 = ""
                        .RespondRemark4 = ""
                        .RespondRemark5 = ""
                        If (.CrDr < 4) Then
                            .Ind = 2
                            If (mvarVoucherType = VoucherTypesEnum.InstrumentSales) Then .Ind = 1
                        Else
                            .Ind = 1
                            If (mvarVoucherType = VoucherTypesEnum.InstrumentSales) Then .Ind = 2
                        End If
                        .Status = .Ind
                    End If
                End If
                i = .InsertUpdateRecord(DataUpdateEnum.Update)
            End If

            ' A False result from InsertUpdateRecord is raised as an error with vbObjectError so
            ' that the caller's save fails instead of continuing silently.
            If Not i Then
                Err.Raise(vbObjectError, "IBIT Details Save", "IBIT Details Not Saved Properly")
                Exit Sub
            End If
        End With

    End Sub

#End Region

End Class

#End Region
