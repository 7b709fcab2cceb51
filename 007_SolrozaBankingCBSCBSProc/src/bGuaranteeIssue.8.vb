' Posts the ledger vouchers for a bank guarantee when it is cancelled, expires or is retired, and
' when it is issued. The cancel routine posts a contra pair on the guarantee control accounts,
' then any cancellation charges, then releases the margin. The margin is released either from a
' fixed deposit held under lien, which is also closed, or, for two bank natures, through the
' margin control account. Every voucher is built on one reused bDailyTransactions object, so any
' field not reassigned carries over to the next voucher. Results are reported through shared class
' state: ErrorStr and FlashMsg collect pipe-separated messages, and AssetVchRecNo,
' LiabilityVchRecNo and vScrollId keep the posted voucher numbers. Option Strict Off allows the
' late-bound conversions used here.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bGuaranteeIssue
    Inherits BusinessCommon

#Region "Functions beow this part"

    ''' <summary>
    ''' Returns True unless a lookup fails, a contra or margin insert fails, or a voucher fails
    ''' IsValid while its amount and account are both positive. Either pAutoExpire or blnForRetire
    ''' switches the particulars to "Expire"; only blnForRetire switches to the retire operator and
    ''' supervisor. With pValidateOnly set, every lookup and IsValid check still runs, but nothing
    ''' is inserted or updated.
    ''' </summary>
    Private Function PostAcEntriesONBGCancel(Optional ByVal pAutoExpire As Boolean = False, Optional ByVal blnForRetire As Boolean = False, Optional ByVal pValidateOnly As Boolean = False) As Boolean
        Dim ObjDep As bDepositMaster
        Dim objAcMaster As bAccounts
        Dim oTxn As bDailyTransactions = New bDailyTransactions
        Dim oGtCtrl As bGuaranteeCtrl = New bGuaranteeCtrl
        Dim ochgCalc As bChargeCalc = New bChargeCalc
        Dim oChgMst As bBrGradeAcTypeCharges = New bBrGradeAcTypeCharges
        Dim oBranch As bBranchMaster = New bBranchMaster
        ' Stays Nothing when the branch record is not found, and is then passed as TrnDate on
        ' every voucher; being Object, it is converted late-bound.
        Dim pOperative As Object = Nothing
        Dim objAcMst1 As bAccountMaster = New bAccountMaster
        Dim objAType As bAccountType
        Dim pGtAcAsset As Double
        Dim pGtAcLiability As Double
        Dim pGtAcMargin As Double
        Dim objBgDtls As bGuaranteeIssue
        Dim ObjLien As bLien
        Try
            ' Assumed successful until a failing path below sets False; the charge section's
            ' insert failures never do.
            PostAcEntriesONBGCancel = True
            If oBranch.GetRecord(Me.BranchCode) Then
                pOperative = oBranch.WorkingDate
            End If
            'Get Customer Acno Details
            If objAcMst1.GetRecord(AcNo, True) = False Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0742") & "|"
                PostAcEntriesONBGCancel = False
                Exit Function
            End If
            ' The control accounts are chosen by this guarantee's VoucherType; the margin account
            ' is used only by the bank-nature margin reversal at the end.
            If oGtCtrl.GetRecord(Me.VoucherType, GetRecordConditionEnum.ConFetch, GetRecordReasonEnum.ConForEdit, Nothing) = True Then
                pGtAcAsset = oGtCtrl.AssetAcNo
                pGtAcLiability = oGtCtrl.LiabilityAcNo
                pGtAcMargin = oGtCtrl.MarginAcNo
            Else
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0743") & "|"
                PostAcEntriesONBGCancel = False
                Exit Function
            End If

            objBgDtls = New bGuaranteeIssue
            ' The return value is not tested; CancelCharges, ReferenceAcNo and FDAcno below are
            ' read from this loaded copy rather than from Me.
            objBgDtls.GetRecord(AcNo, GuaranteeNo, 0)

            ' One transaction object serves every voucher in this method, so settings made once,
            ' such as Authorised = 1 and TransactionCode, stay on all the later vouchers.
            With oTxn
                '********************Account- Asset Account ( Debit )*********************
                .TrnProcessType = 5
                ' Posted at the pass (PassCancel, PassRetire), with the passing user as supervisor: every
                ' voucher below goes in passed, as the other entries inserted with process type 5 do.
                .Authorised = 1
                .AcNo = oGtCtrl.AssetAcNo
                .BranchCode = Me.BranchCode
                .TrnDate = pOperative
                .TrnType = 3
                ' The asset leg takes CrDr 3 and the liability leg CrDr 6, both for the full
                ' guarantee Amount: the reverse of the pair that PostAcEntriesOnBGIssue posts.
                .CrDr = 3
                .Particulars = " Contra for BG Cancel Against " & AcNo
                ' "=" binds tighter than Or, so this reads pAutoExpire Or (blnForRetire = True),
                ' and either flag gives the expire wording.
                If pAutoExpire Or blnForRetire = True Then
                    .Particulars = " Contra for BG Expire Against " & AcNo
                End If
                .SystemGenerated = 1
                ' Cancel and auto-expire both post under the cancel operator and supervisor; only
                ' retirement uses the retire pair.
                If blnForRetire = False Then
                    .OperatorID = CancelOperator
                    .Supervisor = CancelSupervisor
                Else
                    .OperatorID = RetireOperator
                    .Supervisor = RetireSupervisor
                End If
                .Amount = Amount
                .EntryNode = EntryNode
                .EntryTime = Now
                .VoucherTakenFrom = ModuleTypesEnum.BankGuaranteeModule
                .VoucherType = VoucherTypesEnum.Savings
                .PrintImmediate = 1
                .TransactionCode = .BranchCode
                .CurrencyCode = pCurrencyCode
                ' When this voucher fails IsValid, nothing is posted and no error is recorded, and
                ' the routine goes on to the liability leg.
                If .IsValid Then
                    If pValidateOnly = False Then
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            ' Keeps the asset voucher's TrnAuto for the caller; it stays unset in
                            ' validate-only mode.
                            AssetVchRecNo = .TrnAuto
                            vScrollId = .ScrollID
                            ' Msg0744 is filled with account, amount and TrnAuto, and then
                            ' appended to the pipe-separated FlashMsg.
                            FlashMsg = FlashMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0744"), .AcNo, .Amount, .TrnAuto) & "|"
                            '*****************************************************************
                            .AcNo = AcNo
                            .Particulars = "BG Cancel Voucher"
                            If (pAutoExpire Or blnForRetire) = True Then
                                .Particulars = "BG Expire Voucher"
                            End If
                            ' A memo voucher on the customer account with type 28. It keeps CrDr 3
                            ' and Amount from the asset leg, and printing is turned off for it.
                            .TrnType = 28
                            .TrnProcessType = 5
                            .PrintImmediate = False
                            ' The result of this insert is not tested, so the function carries on
                            ' whether or not the memo voucher is written.
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                            '*****************************************************************
                        Else
                            ErrorStr = ErrorStr & oTxn.ErrorStr
                            PostAcEntriesONBGCancel = False
                            Exit Function
                        End If
                    End If
                End If
                '**************Account-Liability Account( Credit )*******************
                .TrnProcessType = 5
                ' TrnType is set back to 3 because the memo voucher left 28 on the object.
                ' TransactionCode is not reassigned and keeps the BranchCode value from the asset
                ' leg.
                .AcNo = oGtCtrl.LiabilityAcNo
                .BranchCode = Me.BranchCode
                .TrnDate = pOperative
                .TrnType = 3
                .CrDr = 6
                .Particulars = " Contra for BG Cancel Against " & AcNo
                If pAutoExpire Or blnForRetire = True Then
                    .Particulars = " Contra for BG Expire Against " & AcNo
                End If
                .SystemGenerated = 1
                If blnForRetire = False Then
                    .OperatorID = CancelOperator
                    .Supervisor = CancelSupervisor
                Else
                    .OperatorID = RetireOperator
                    .Supervisor = RetireSupervisor
                End If
                .Amount = Amount
                .EntryNode = EntryNode
                .EntryTime = Now
                .VoucherTakenFrom = ModuleTypesEnum.BankGuaranteeModule
                .VoucherType = VoucherTypesEnum.Savings
                ' Turns printing back on, because the memo voucher had switched it off.
                .PrintImmediate = 1
                .CurrencyCode = pCurrencyCode
                If .IsValid Then
                    If pValidateOnly = False Then
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            LiabilityVchRecNo = .TrnAuto
                            vScrollId = .ScrollID
                            FlashMsg = FlashMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0744"), .AcNo, .Amount, .TrnAuto) & "|"
                        Else
                            ErrorStr = ErrorStr & oTxn.ErrorStr
                            PostAcEntriesONBGCancel = False
                            Exit Function
                        End If
                    End If
                End If
            End With

            'If BG is cancelled before expiry charge cancellation charge
            If objBgDtls.CancelCharges > 0 AndAlso objBgDtls.ReferenceAcNo > 0 Then
                objAType = New bAccountType
                ' The account type is found through Me(objBgDtls.AcNo) and the account's currency.
                ' If the lookup fails, or the type has no charge-received account, charges are
                ' skipped and no error is raised.
                If objAType.GetRecord(Me(objBgDtls.AcNo), gAcCurrency(objBgDtls.AcNo)) = False Then GoTo ChargesDone
                If objAType.ChargeReceivedAccount = 0 Then GoTo ChargesDone

                With oTxn
                    .TrnProcessType = 5
                    ' The first charge leg goes on the guarantee's reference account with CrDr 6.
                    ' ChequeDate is set here and carries over into every later voucher.
                    .AcNo = objBgDtls.ReferenceAcNo
                    .BranchCode = Me.BranchCode
                    .TrnDate = pOperative
                    .TrnType = 3
                    .ChequeDate = .TrnDate
                    .CrDr = 6
                    .Particulars = " BG cancellation charges " & AcNo
                    .SystemGenerated = 1
                    ' Charges always post under the cancel operator and supervisor with the
                    ' "cancellation" wording, even on the expire and retire paths.
                    .OperatorID = CancelOperator
                    .Supervisor = CancelSupervisor
                    .Amount = objBgDtls.CancelCharges
                    .EntryNode = EntryNode
                    .EntryTime = Now
                    .VoucherTakenFrom = ModuleTypesEnum.BankGuaranteeModule
                    .VoucherType = VoucherTypesEnum.Savings
                    .PrintImmediate = 1
                    .TransactionCode = .BranchCode
                    .CurrencyCode = pCurrencyCode
                    If .IsValid Then
                        If pValidateOnly = False Then
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                vScrollId = .ScrollID
                            Else
                                ' An insert failure is logged, but the jump to ChargesDone leaves
                                ' the result True. A failure on this first leg also skips the
                                ' charge-received leg.
                                ErrorStr = ErrorStr & oTxn.ErrorStr
                                GoTo ChargesDone
                            End If
                        End If
                    ' The outer test makes both Amount and AcNo positive here, so a voucher that
                    ' fails IsValid always ends the function with False.
                    ElseIf .Amount > 0 And .AcNo > 0 Then
                        ErrorStr = ErrorStr & .AcNo & " " & oTxn.ErrorStr
                        PostAcEntriesONBGCancel = False
                        Exit Function
                    End If

                    .TrnProcessType = 5
                    ' The opposite leg credits the account type's charge-received account with
                    ' CrDr 3. For example, CancelCharges of 500 posts 500 at CrDr 6 on the
                    ' reference account and 500 at CrDr 3 here.
                    .AcNo = objAType.ChargeReceivedAccount
                    .BranchCode = Me.BranchCode
                    .TrnDate = pOperative
                    .TrnType = 3
                    .CrDr = 3
                    .Particulars = " BG cancellation charges " & AcNo
                    .SystemGenerated = 1
                    .OperatorID = CancelOperator
                    .Supervisor = CancelSupervisor
                    .Amount = objBgDtls.CancelCharges
                    .EntryNode = EntryNode
                    .EntryTime = Now
                    .VoucherTakenFrom = ModuleTypesEnum.BankGuaranteeModule
                    .VoucherType = VoucherTypesEnum.Savings
                    .PrintImmediate = 1
                    .CurrencyCode = pCurrencyCode
                    If .IsValid Then
                        If pValidateOnly = False Then
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                vScrollId = .ScrollID
                            Else
                                ErrorStr = ErrorStr & oTxn.ErrorStr
                                GoTo ChargesDone
                            End If
                        End If
                    ' Amount is positive here, so an invalid voucher is fatal when the
                    ' charge-received account number is positive; otherwise the leg is dropped
                    ' without an error.
                    ElseIf .Amount > 0 And .AcNo > 0 Then
                        ErrorStr = ErrorStr & .AcNo & " " & oTxn.ErrorStr
                        PostAcEntriesONBGCancel = False
                        Exit Function
                    End If
                End With
            End If
' Reached after the charge legs, or by the GoTo jumps when charges are skipped or an insert fails.
ChargesDone:

            ' And does not short-circuit, so Me(objBgDtls.FDAcno) is evaluated even when FDAcno is
            ' 0. This path handles a margin held as a fixed deposit.
            If objBgDtls.FDAcno > 0 And Me(objBgDtls.FDAcno) > 0 Then
                ObjDep = New bDepositMaster
                If ObjDep.GetRecord(objBgDtls.FDAcno, 1, TrnFDOptionEnum.NoOption, Nothing, 0, 0) = False Then
                    ' If the deposit record is missing, Exit Try leaves the function with True and
                    ' no margin is reversed by either path.
                    Exit Try
                End If
                With oTxn
                    .TrnProcessType = 5
                    ' The margin returns to the reference account at CrDr 3 for the whole
                    ' DepositAmount, not for a percentage of the guarantee.
                    .AcNo = objBgDtls.ReferenceAcNo
                    .BranchCode = Me.BranchCode
                    .TrnDate = pOperative
                    .TrnType = 3
                    .CrDr = 3
                    .Particulars = " Bank Guarantee Cancellation Reverse Margin Money " & AcNo
                    If pAutoExpire Or blnForRetire = True Then
                        .Particulars = " Bank Guarantee Expire Reverse Margin Money " & AcNo
                    End If
                    .SystemGenerated = 1
                    If blnForRetire = False Then
                        .OperatorID = CancelOperator
                        .Supervisor = CancelSupervisor
                    Else
                        .OperatorID = RetireOperator
                        .Supervisor = RetireSupervisor
                    End If
                    .Amount = ObjDep.DepositAmount
                    .EntryNode = EntryNode
                    .EntryTime = Now
                    .VoucherTakenFrom = ModuleTypesEnum.BankGuaranteeModule
                    .VoucherType = VoucherTypesEnum.Savings
                    .PrintImmediate = 1
                    .TransactionCode = .BranchCode
                    .CurrencyCode = pCurrencyCode
                    If .IsValid Then
                        If pValidateOnly = False Then
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                vScrollId = .ScrollID
                                ' The message reports the deposit account number, although this
                                ' voucher is on the reference account.
                                FlashMsg = FlashMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0744"), ObjDep.Acno, ObjDep.DepositAmount, .TrnAuto) & "|"
                            Else
                                ErrorStr = ErrorStr & oTxn.ErrorStr
                                PostAcEntriesONBGCancel = False
                                Exit Function
                            End If
                        End If
                    ElseIf .Amount > 0 And .AcNo > 0 Then
                        ErrorStr = ErrorStr & .AcNo & " " & oTxn.ErrorStr
                        PostAcEntriesONBGCancel = False
                        Exit Function
                    End If
                    .TrnProcessType = 5
                    ' The opposite leg takes CrDr 6 on the deposit account itself, with its
                    ' deposit number and the FixedDeposit voucher type.
                    .AcNo = ObjDep.Acno
                    .DepositNumber = ObjDep.DepositNumber
                    .BranchCode = Me.BranchCode
                    .TrnDate = pOperative
                    .TrnType = 3
                    .CrDr = 6
                    .Particulars = " Bank Guarantee Cancellation Reverse Margin Money " & AcNo
                    If pAutoExpire Or blnForRetire = True Then
                        .Particulars = " Bank Guarantee Expire Reverse Margin Money " & AcNo
                    End If
                    .SystemGenerated = 1
                    If blnForRetire = False Then
                        .OperatorID = CancelOperator
                        .Supervisor = CancelSupervisor
                    Else
                        .OperatorID = RetireOperator
                        .Supervisor = RetireSupervisor
                    End If
                    .Amount = ObjDep.DepositAmount
                    .EntryNode = EntryNode
                    .EntryTime = Now
                    .VoucherTakenFrom = ModuleTypesEnum.BankGuaranteeModule
                    .VoucherType = VoucherTypesEnum.FixedDeposit
                    .PrintImmediate = 1
                    .TransactionCode = .BranchCode
                    .CurrencyCode = pCurrencyCode
                    If .IsValid Then
                        If pValidateOnly = False Then
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                vScrollId = .ScrollID
                                FlashMsg = FlashMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0744"), ObjDep.Acno, ObjDep.DepositAmount, .TrnAuto) & "|"
                            Else
                                ErrorStr = ErrorStr & oTxn.ErrorStr
                                PostAcEntriesONBGCancel = False
                                Exit Function
                            End If
                        End If
                    ElseIf .Amount > 0 And .AcNo > 0 Then
                        ErrorStr = ErrorStr & .AcNo & " " & oTxn.ErrorStr
                        PostAcEntriesONBGCancel = False
                        Exit Function
                    End If
                    objAcMaster = New bAccounts
                    ' The return value is not tested. The account is marked closed with
                    ' Operator_Renamed as supervisor on both the cancel and retire paths.
                    objAcMaster.GetRecord(ObjDep.Acno, Nothing, 0, 0, True, True)
                    objAcMaster.Status = AccountStatusEnum.AccountClosed
                    objAcMaster.Supervisor = Operator_Renamed
                    ' In validate-only mode the closed status is set only in memory and is never
                    ' written.
                    If pValidateOnly = False Then
                        objAcMaster.InsertUpdateRecord(DataUpdateEnum.Update)
                    End If
                    ObjDep.Status = AccountStatusEnum.AccountClosed
                    ' The deposit's closing date is the branch working date read at the start, so
                    ' it is Nothing if the branch lookup failed.
                    ObjDep.ClosingDate = pOperative
                    If pValidateOnly = False Then
                        ObjDep.InsertUpdateRecord(DataUpdateEnum.Update)
                    End If
                    ObjLien = New bLien
                    ' The lien is found by deposit account and deposit number; if there is none,
                    ' nothing is released and the deposit is still closed.
                    If ObjLien.GetRecordAcno(ObjDep.Acno, ObjDep.DepositNumber, False) Then
                        ObjLien.CancelDate = pOperative
                        ObjLien.Indicator = AccountLienEnum.Released
                        If blnForRetire = False Then
                            ' The same supervisor value goes into both CancelOpr and CancelSpr.
                            ObjLien.CancelOpr = CancelSupervisor
                            ObjLien.CancelSpr = CancelSupervisor
                        Else
                            ObjLien.CancelOpr = RetireSupervisor
                            ObjLien.CancelSpr = RetireSupervisor
                        End If
                        ObjLien.Remark = "Reverse Margin Money " & AcNo & "/" & GuaranteeNo
                        ObjLien.Authorised = 1
                        ObjLien.blnIsCalledFromBGCancellation = True
                        If pValidateOnly = False Then
                            ObjLien.InsertUpdateRecord(DataUpdateEnum.Update)
                        End If
                    End If
                End With
                ' Leaving here makes the FD margin release and the bank-nature margin reversal
                ' below exclusive of each other.
                Exit Try
            End If

            'Reverse Margin Money
            If (getBankNature() = BankNatureEnum.InvestorServicesTORRELIA OrElse getBankNature() = BankNatureEnum.GALTETRA) And (Math.Round((Me.Amount * Me.MarginPct) / 100, 2) > 0 Or mvarMarginAmt > 0) Then
                With oTxn
                    .TrnProcessType = 5
                    .AcNo = objBgDtls.ReferenceAcNo
                    .BranchCode = Me.BranchCode
                    .TrnDate = pOperative
                    .TrnType = 3
                    .CrDr = 3
                    .Particulars = " Bank Guarantee Cancellation Reverse Margin Money " & AcNo
                    If pAutoExpire Or blnForRetire = True Then
                        .Particulars = " Bank Guarantee Expire Reverse Margin Money " & AcNo
                    End If
                    .SystemGenerated = 1
                    If blnForRetire = False Then
                        .OperatorID = CancelOperator
                        .Supervisor = CancelSupervisor
                    Else
                        .OperatorID = RetireOperator
                        .Supervisor = RetireSupervisor
                    End If
                    ' A stored margin amount overrides the percentage. With mvarMarginAmt 18000
                    ' and the 25000.00 above, 18000 is posted; with mvarMarginAmt 0, Amount
                    ' 1234.57 at 15% gives 185.19 after rounding 185.1855.
                    If mvarMarginAmt > 0 Then
                        .Amount = mvarMarginAmt
                    Else
                        .Amount = Math.Round((Me.Amount * Me.MarginPct) / 100, 2)
                    End If
                    .EntryNode = EntryNode
                    .EntryTime = Now
                    .VoucherTakenFrom = ModuleTypesEnum.BankGuaranteeModule
                    .VoucherType = VoucherTypesEnum.Savings
                    .PrintImmediate = 1
                    .TransactionCode = .BranchCode
                    .CurrencyCode = pCurrencyCode
                    If .IsValid Then
                        If pValidateOnly = False Then
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                vScrollId = .ScrollID
                                FlashMsg = FlashMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0744"), .AcNo, .Amount, .TrnAuto) & "|"
                            Else
                                ErrorStr = ErrorStr & oTxn.ErrorStr
                                PostAcEntriesONBGCancel = False
                                Exit Function
                            End If
                        End If
                    ElseIf .Amount > 0 And .AcNo > 0 Then
                        ErrorStr = ErrorStr & .AcNo & " " & oTxn.ErrorStr
                        PostAcEntriesONBGCancel = False
                        Exit Function
                    End If
                    ' Only the account and side change, so the margin control account receives the
                    ' same amount, particulars, operator and TransactionCode at CrDr 6.
                    .AcNo = pGtAcMargin
                    .CrDr = 6
                    If .IsValid Then
                        If pValidateOnly = False Then
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                vScrollId = .ScrollID
                                FlashMsg = FlashMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0744"), .AcNo, .Amount, .TrnAuto) & "|"
                            Else
                                ErrorStr = ErrorStr & oTxn.ErrorStr
                                PostAcEntriesONBGCancel = False
                                Exit Function
                            End If
                        End If
                    ElseIf .Amount > 0 And .AcNo > 0 Then
                        ErrorStr = ErrorStr & .AcNo & " " & oTxn.ErrorStr
                        PostAcEntriesONBGCancel = False
                        Exit Function
                    End If
                End With
            End If
        Catch ex As Exception
            ' Any exception is wrapped with the method name and thrown again; vouchers already
            ' inserted are not undone here.
            Throw LANVOVEXError(ex, "PostAcEntriesONBGCancel", g_modName)
        Finally
            ' Objects with Dispose are disposed; the control, charge and lien objects are only set
            ' to Nothing.
            If oTxn Is Nothing = False Then
                oTxn.Dispose()
                oTxn = Nothing
            End If
            oGtCtrl = Nothing
            ochgCalc = Nothing
            oChgMst = Nothing
            If oBranch Is Nothing = False Then
                oBranch.Dispose()
                oBranch = Nothing
            End If
            If objAcMst1 Is Nothing = False Then
                objAcMst1.Dispose()
                objAcMst1 = Nothing
            End If
            If objAcMaster Is Nothing = False Then
                objAcMaster.Dispose()
                objAcMaster = Nothing
            End If
            If ObjDep Is Nothing = False Then
                ObjDep.Dispose()
                ObjDep = Nothing
            End If
            ObjLien = Nothing
            objBgDtls = Nothing
        End Try
    End Function

#End Region
    ' The contra pair of PostAcEntriesONBGCancel the other way round. On issue the asset control
    ' account takes CrDr 6 and the liability control account CrDr 3, both for Amount, on the branch
    ' working date, passed (PassIssue posts them).
    Private Function PostAcEntriesOnBGIssue() As Boolean
        ' One transaction object is reused for both legs, so the liability leg keeps every field
        ' set for the asset leg.
        Dim oTxn As New bDailyTransactions
        Dim oGtCtrl As New bGuaranteeCtrl
        Dim lAcNo As Double
        Dim lCrDr As Short
        Try
            ' Same control record lookup, keyed by VoucherType, and the same Msg0743 error as the
            ' cancel path.
            If Not oGtCtrl.GetRecord(Me.VoucherType, GetRecordConditionEnum.ConFetch, GetRecordReasonEnum.ConForEdit, Nothing) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0743") & "|"
                Return False
            End If
            ' The asset leg is posted first and the liability leg second.
            For Each lAcNo In New Double() {oGtCtrl.AssetAcNo, oGtCtrl.LiabilityAcNo}
                ' IIf returns Object, which is narrowed to Short under Option Strict Off. If both
                ' control accounts have the same number, both legs take CrDr 6 and
                ' LiabilityVchRecNo is never set.
                lCrDr = IIf(lAcNo = oGtCtrl.AssetAcNo, 6, 3)
                With oTxn
                    .TrnProcessType = 5
                    .Authorised = 1
                    .AcNo = lAcNo
                    .BranchCode = Me.BranchCode
                    ' The working date is read again for each leg, not once for the pair.
                    .TrnDate = FetchWorkingDate(Me.BranchCode)
                    .TrnType = 3
                    .CrDr = lCrDr
                    .Particulars = " Contra for BG Issue Against " & AcNo
                    .SystemGenerated = 1
                    .OperatorID = Operator_Renamed
                    .Supervisor = Supervisor
                    .Amount = Amount
                    .EntryNode = EntryNode
                    .EntryTime = Now
                    .VoucherTakenFrom = ModuleTypesEnum.BankGuaranteeModule
                    .VoucherType = VoucherTypesEnum.Savings
                    .PrintImmediate = 1
                    .CurrencyCode = pCurrencyCode
                    ' OrElse means the insert is tried only on a valid voucher. If the liability
                    ' leg fails, the asset voucher already inserted stays, and this method does
                    ' not remove it.
                    If Not .IsValid OrElse Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        ErrorStr = ErrorStr & oTxn.ErrorStr
                        Return False
                    End If
                    ' The voucher number is routed by side: CrDr 6 is the asset leg and any other
                    ' value is the liability leg.
                    If lCrDr = 6 Then AssetVchRecNo = .TrnAuto Else LiabilityVchRecNo = .TrnAuto
                    vScrollId = .ScrollID
                    FlashMsg = FlashMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0744"), .AcNo, .Amount, .TrnAuto) & "|"
                End With
            Next
            ' True is returned only after both legs have been inserted.
            Return True
        Catch ex As Exception
            ' Exceptions are wrapped with the method name and thrown again; this method does not
            ' dispose oTxn.
            Throw LANVOVEXError(ex, "PostAcEntriesOnBGIssue", g_modName)
        End Try
    End Function
End Class
