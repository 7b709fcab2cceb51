' Posts the paired contra vouchers for a bank guarantee when it is invoked or revoked, as private
' members of the bGuaranteeIssue partial class. Both methods follow the same path. They read the
' branch working date, confirm that the customer account AcNo exists, and look up the guarantee
' control record by VoucherType to get its asset and liability accounts. Through one reused
' bDailyTransactions object they then insert a credit to the asset account, a customer voucher on
' AcNo and a debit to the liability account, each for Amount. They read class state such as
' BranchCode, AcNo, Amount, VoucherType, EntryNode and pCurrencyCode, and write AssetVchRecNo,
' LiabilityVchRecNo and vScrollId back to it. Failures append pipe-terminated text to ErrorStr and
' return False, while successes append messages to FlashMsg.
#Region "Imports"

Imports System
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.iCBSData
Imports System.Transactions

#End Region

Partial Public Class bGuaranteeIssue
    Inherits BusinessCommon


#Region "Global Declaration Section"

#End Region

#Region "Methods for Charge Application On Account Opening"

    ''' <summary>
    ''' Posts a credit to the guarantee asset account and a debit of the same Amount to the
    ''' liability account, with a customer voucher after the asset entry. It returns False after
    ''' appending to ErrorStr on a lookup, validation or insert failure, and wraps any exception
    ''' with the method and module name.
    ''' </summary>
    Private Function PostAcEntriesOnBGInvoke() As Boolean
        Dim iDailyTransactions As bDailyTransactions
        Dim iBGCtrl As bGuaranteeCtrl
        Dim vTrnDate As Object = Nothing
        Dim iBrGradeAcTypeCharges As bBrGradeAcTypeCharges

        Dim vDrAssetAcNo As Double
        Dim vCrAssetAcNo As Double
        Dim iAccountmaster As bAccountMaster
        Dim iChargeCalc As bChargeCalc
        Dim iBranchMaster As bBranchMaster
        Try
            ' Set True up front so that the only way to return True is to reach the end of the
            ' With block. Each failure branch sets False before Exit Function.
            PostAcEntriesOnBGInvoke = True
            iDailyTransactions = New bDailyTransactions
            iBGCtrl = New bGuaranteeCtrl
            iChargeCalc = New bChargeCalc
            iBrGradeAcTypeCharges = New bBrGradeAcTypeCharges
            iBranchMaster = New bBranchMaster
            iAccountmaster = New bAccountMaster
            '********************************************************************************
            If iBranchMaster.GetRecord(BranchCode) = True Then
                ' If the branch record is not found, vTrnDate stays Nothing and is handed to every
                ' entry as TrnDate, leaving any rejection to IsValid. No error is raised here.
                vTrnDate = iBranchMaster.WorkingDate
            End If

            ' A missing customer account stops the method with Msg0742 before anything is
            ' inserted.
            If iAccountmaster.GetRecord(AcNo, True) = False Then
                ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0742") & "|"
                PostAcEntriesOnBGInvoke = False
                Exit Function
            End If

            ' The guarantee control record is keyed by this object's VoucherType, and its
            ' AssetAcNo and LiabilityAcNo are the two contra accounts used below. If it is not
            ' found, Msg0743 is appended and nothing is posted.
            If iBGCtrl.GetRecord(VoucherType, EnumClass.GetRecordConditionEnum.None, EnumClass.GetRecordReasonEnum.VoucherTypeNotInBGCCharge, Nothing) = True Then
                vDrAssetAcNo = iBGCtrl.AssetAcNo
                vCrAssetAcNo = iBGCtrl.LiabilityAcNo
            Else
                ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0743") & "|"
                PostAcEntriesOnBGInvoke = False
                Exit Function
            End If
            'Debit Memorandum Asset Account
            With iDailyTransactions
                ' The asset-side contra entry is a Credit for the full Amount on
                ' iBGCtrl.AssetAcNo. It is marked system generated, batch-wise, taken from the
                ' guarantee module, and printed immediately.
                .TrnProcessType = EnumClass.TransProcessEnum.tpBatchWise
                .AcNo = iBGCtrl.AssetAcNo
                .BranchCode = BranchCode
                .TrnDate = vTrnDate
                .TrnType = EnumClass.TransactionTypeEnum.Transfer
                .CrDr = EnumClass.TransactionNatureEnum.Credit
                .Particulars = " Contra for BG Invoke Against " & AcNo
                .SystemGenerated = 1
                .OperatorID = Me.InvokeOperator
                .Supervisor = Me.InvokeSupervisor
                .Amount = Amount
                .EntryNode = EntryNode
                .EntryTime = Now
                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.BankGuaranteeModule ' added 01-01-08
                .VoucherType = EnumClass.VoucherTypesEnum.ContraVoucher
                .PrintImmediate = 1
                ' TransactionCode is set to the branch code only here. The customer voucher and
                ' the liability entry inherit it because the object is reused and the value is
                ' never reassigned.
                .TransactionCode = .BranchCode
                .CurrencyCode = Me.pCurrencyCode
                If .IsValid() = True Then
                    If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) = True Then
                        ' The new record's TrnAuto is kept in AssetVchRecNo. vScrollId is recorded
                        ' now, but the liability entry's ScrollID replaces it if that insert
                        ' succeeds.
                        AssetVchRecNo = .TrnAuto
                        vScrollId = .ScrollID
                        ' Msg0744 is formatted with the account, amount and TrnAuto. For an Amount
                        ' of 5000, the asset posting and the liability posting each add one such
                        ' message, so FlashMsg gains two pipe-terminated entries.
                        FlashMsg += String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0744"), .AcNo, .Amount, .TrnAuto) & "|"
                        ' The customer voucher reuses the object just inserted, so CrDr stays
                        ' Credit and Amount, dates, operator and TransactionCode carry over. Only
                        ' the account, particulars, type 28 and printing change.
                        .AcNo = AcNo
                        .Particulars = "BG Invoke Voucher"
                        .TrnType = 28
                        .TrnProcessType = EnumClass.TransProcessEnum.tpBatchWise
                        .PrintImmediate = 0
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    Else
                        ' The transaction object's own ErrorStr is appended to this object's
                        ' ErrorStr, so the caller sees the validation or insert reason.
                        ErrorStr += iDailyTransactions.ErrorStr
                        PostAcEntriesOnBGInvoke = False
                        Exit Function
                    End If
                Else
                    ErrorStr += iDailyTransactions.ErrorStr
                    PostAcEntriesOnBGInvoke = False
                    Exit Function
                End If

                'Credit LiabilityAc Of Group
                .TrnProcessType = EnumClass.TransProcessEnum.tpBatchWise
                ' Every field the customer voucher changed is set again here, because the same
                ' object is reused. An asset entry that fails IsValid or its insert stops before
                ' this block.
                .AcNo = iBGCtrl.LiabilityAcNo
                .BranchCode = BranchCode
                .TrnDate = vTrnDate
                .TrnType = EnumClass.TransactionTypeEnum.Transfer
                ' A Debit on the liability account for the same Amount balances the asset credit
                ' above, so the contra pair nets to zero.
                .CrDr = EnumClass.TransactionNatureEnum.Debit
                .Particulars = " Contra for BG Invoke Against " & AcNo
                .SystemGenerated = 1
                .OperatorID = Me.InvokeOperator
                .Supervisor = Me.InvokeSupervisor
                .Amount = Amount
                .EntryNode = EntryNode
                .EntryTime = Now
                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.BankGuaranteeModule ' added 01-01-08
                .VoucherType = EnumClass.VoucherTypesEnum.ContraVoucher
                .PrintImmediate = 1
                .CurrencyCode = Me.pCurrencyCode
                If .IsValid() = True Then
                    If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) = True Then
                        ' LiabilityVchRecNo and the final vScrollId come from this entry. If this
                        ' insert fails, the asset entry and customer voucher already inserted stay
                        ' in place, since this method does not remove them.
                        LiabilityVchRecNo = .TrnAuto
                        vScrollId = .ScrollID
                        FlashMsg += String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0744"), .AcNo, .Amount, .TrnAuto) & "|"
                    Else
                        ErrorStr += iDailyTransactions.ErrorStr
                        PostAcEntriesOnBGInvoke = False
                        Exit Function
                    End If
                Else
                    ErrorStr += iDailyTransactions.ErrorStr
                    PostAcEntriesOnBGInvoke = False
                    Exit Function
                End If

            End With

        Catch ex As Exception
            ' Any exception, including one from GetRecord or InsertUpdateRecord, is wrapped with
            ' the method name and g_modName and rethrown. The caller therefore gets an exception
            ' rather than a False result.
            Throw basGen.LANVOVEXError(ex, "PostAcEntriesOnBGInvoke", g_modName)
        Finally
            ' Releases the local business objects on every exit path, including the early Exit
            ' Function returns and the rethrow.
            iDailyTransactions = Nothing
            iBGCtrl = Nothing
            iChargeCalc = Nothing
            iBrGradeAcTypeCharges = Nothing
            iBranchMaster = Nothing
            iAccountmaster = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Mirrors PostAcEntriesOnBGInvoke for a revoke, with the same lookups and the same asset
    ''' credit, customer voucher and liability debit for Amount. It differs in its revoke
    ''' particulars and in recording RevokeOperator and RevokeSupervisor. Its result is set True
    ''' only after both lookups succeed, and exceptions are wrapped with this method's name.
    ''' </summary>
    Private Function PostAcEntriesOnBGRevoke() As Boolean
        Dim iDailyTransactions As bDailyTransactions
        Dim iBGCtrl As bGuaranteeCtrl
        Dim vTrnDate As Object = Nothing
        Dim iBrGradeAcTypeCharges As bBrGradeAcTypeCharges

        Dim vDrAssetAcNo As Double
        Dim vCrAssetAcNo As Double
        Dim iAccountmaster As bAccountMaster
        Dim iChargeCalc As bChargeCalc
        Dim iBranchMaster As bBranchMaster
        Try
            iDailyTransactions = New bDailyTransactions
            iBGCtrl = New bGuaranteeCtrl
            iChargeCalc = New bChargeCalc
            iBrGradeAcTypeCharges = New bBrGradeAcTypeCharges
            iBranchMaster = New bBranchMaster
            iAccountmaster = New bAccountMaster
            '**********************************************************************************
            If iBranchMaster.GetRecord(BranchCode) = True Then
                vTrnDate = iBranchMaster.WorkingDate
            End If

            ' Same existence check as the invoke path: a missing customer account returns False
            ' with Msg0742 before any posting.
            If iAccountmaster.GetRecord(AcNo, True) = False Then
                ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0742") & "|"
                PostAcEntriesOnBGRevoke = False
                Exit Function
            End If

            ' VoucherType selects the guarantee control record whose asset and liability accounts
            ' receive the revoke contra pair.
            If iBGCtrl.GetRecord(VoucherType, EnumClass.GetRecordConditionEnum.None, EnumClass.GetRecordReasonEnum.VoucherTypeNotInBGCCharge, Nothing) = True Then
                vDrAssetAcNo = iBGCtrl.AssetAcNo
                vCrAssetAcNo = iBGCtrl.LiabilityAcNo
            Else
                ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0743") & "|"
                PostAcEntriesOnBGRevoke = False
                Exit Function
            End If
            'Debit MemorandumAsset Account
            PostAcEntriesOnBGRevoke = True
            ' From here every path either reaches the end of the With block and returns True, or
            ' sets False before exiting.
            With iDailyTransactions
                .TrnProcessType = EnumClass.TransProcessEnum.tpBatchWise
                .AcNo = iBGCtrl.AssetAcNo
                .BranchCode = BranchCode
                .TrnDate = vTrnDate
                .TrnType = EnumClass.TransactionTypeEnum.Transfer
                .CrDr = EnumClass.TransactionNatureEnum.Credit
                .Particulars = " Contra for BG Revoke Against " & AcNo
                .SystemGenerated = 1
                ' Revoke entries record the revoke operator and supervisor instead of the invoke
                ' ones, on both the asset entry and the liability entry below.
                .OperatorID = Me.RevokeOperator
                .Supervisor = Me.RevokeSupervisor
                .Amount = Amount
                .EntryNode = EntryNode
                .EntryTime = Now
                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.BankGuaranteeModule ' added 01-01-08
                .VoucherType = EnumClass.VoucherTypesEnum.ContraVoucher
                .PrintImmediate = 1
                .TransactionCode = .BranchCode
                .CurrencyCode = Me.pCurrencyCode
                If .IsValid() = True Then
                    If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) = True Then
                        AssetVchRecNo = .TrnAuto
                        vScrollId = .ScrollID
                        FlashMsg += String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0744"), .AcNo, .Amount, .TrnAuto) & "|"
                        ' As on the invoke path, the customer voucher keeps the Credit nature,
                        ' Amount and TransactionCode of the asset entry just inserted.
                        .AcNo = AcNo
                        .Particulars = "BG Revoke Voucher"
                        .TrnType = 28
                        .TrnProcessType = EnumClass.TransProcessEnum.tpBatchWise
                        .PrintImmediate = 0
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    Else
                        ErrorStr += iDailyTransactions.ErrorStr
                        PostAcEntriesOnBGRevoke = False
                        Exit Function
                    End If
                Else
                    ErrorStr += iDailyTransactions.ErrorStr
                    PostAcEntriesOnBGRevoke = False
                    Exit Function
                End If

                'Credit LiabilityAc Of Group
                .TrnProcessType = EnumClass.TransProcessEnum.tpBatchWise
                .AcNo = iBGCtrl.LiabilityAcNo
                .BranchCode = BranchCode
                .TrnDate = vTrnDate
                .TrnType = EnumClass.TransactionTypeEnum.Transfer
                ' A Debit for Amount on the liability account, which balances the asset credit:
                ' for example, a 5000 credit against a 5000 debit.
                .CrDr = EnumClass.TransactionNatureEnum.Debit
                .Particulars = " Contra for BG Revoke Against " & AcNo
                .SystemGenerated = 1
                .OperatorID = Me.RevokeOperator
                .Supervisor = Me.RevokeSupervisor
                .Amount = Amount
                .EntryNode = EntryNode
                .EntryTime = Now
                .VoucherTakenFrom = EnumClass.ModuleTypesEnum.BankGuaranteeModule ' added 01-01-08
                .VoucherType = EnumClass.VoucherTypesEnum.ContraVoucher
                .PrintImmediate = 1
                .CurrencyCode = Me.pCurrencyCode
                If .IsValid() = True Then
                    If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) = True Then
                        ' Sets LiabilityVchRecNo and replaces vScrollId with this entry's
                        ' ScrollID, as in the invoke path.
                        LiabilityVchRecNo = .TrnAuto
                        vScrollId = .ScrollID
                        FlashMsg += String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0744"), .AcNo, .Amount, .TrnAuto) & "|"
                    Else
                        ErrorStr += iDailyTransactions.ErrorStr
                        PostAcEntriesOnBGRevoke = False
                        Exit Function
                    End If
                Else
                    ErrorStr += iDailyTransactions.ErrorStr
                    PostAcEntriesOnBGRevoke = False
                    Exit Function
                End If

            End With

        Catch ex As Exception
            ' Wraps any exception with this method's name and g_modName and rethrows it. With no
            ' Finally block, the local objects are simply left to go out of scope.
            Throw basGen.LANVOVEXError(ex, "PostAcEntriesOnBGRevoke", g_modName)
        End Try

    End Function

#End Region

End Class
