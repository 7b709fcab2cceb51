' Checks whether deleting a transaction batch would leave any teller short of cash or of a note or
' coin denomination, and loads the detail records that hang off the current voucher: clearing,
' government, utility, remittance or pay order, and inter-branch. It also creates a new deposit
' record for a fresh opening, a renewal or a conversion. The detail loaders and AddNewDeposit read
' shared class state (BranchCode, TrnDate, Auto_Renamed, VoucherType, CrDr, DepositNumber,
' Accounts), so that state must be set before they run. The lazily created detail objects stay on
' the instance for later calls, and failures add text to ErrorStr rather than replace it.
Imports Solroza.Banking.CBS.BussBase
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Text

Partial Public Class uDailyTransactions
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

#Region "Properties"

#End Region

#Region "Data Members"

#End Region
    ''' <summary>
    ''' Returns True unless the first teller row found with a problem fails one of three checks, in
    ''' this order: a denomination shortage, a closing balance below the batch amount, or a clearing
    ''' balance that would turn positive. It appends the reason to ErrorStr and stops at that row.
    ''' An empty result table leaves the default True.
    ''' </summary>
    Public Function IsValidForDeletion(ByVal vTrnDate As Date, ByVal lgBranchId As Integer, ByVal lgTDBatchNumber As Integer) As Boolean
        Dim dt As DataTable
        Dim sbMessage As New StringBuilder
        Dim dr As DataRow
        Dim objTeller As dCashierTransactions
        Dim IsDenoShort As Boolean
        Try
            IsValidForDeletion = True
            objTeller = New dCashierTransactions
            dt = objTeller.GetTellerBalanceAfterDeletion(vTrnDate, lgBranchId, lgTDBatchNumber, TransactionAuthoriseEnum.AllAuthorised, False)
            ' Each row pairs a teller's current count of a denomination (the cX column) with the
            ' count this batch takes back (the ctX column). Val turns a null or blank cell into 0,
            ' so a missing count never marks a shortage.
            For Each dr In dt.Rows
                'check denomination shortage

                If Val(dr("ctC1").ToString) > 0 And (Val(dr("cC1").ToString) - Val(dr("ctC1").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("1,")
                End If
                If Val(dr("ctC10").ToString) > 0 And (Val(dr("cC10").ToString) - Val(dr("ctC10").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("10,")
                End If
                If Val(dr("ctC100").ToString) > 0 And (Val(dr("cC100").ToString) - Val(dr("ctC100").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("100,")
                End If
                If Val(dr("ctC1000").ToString) > 0 And (Val(dr("cC1000").ToString) - Val(dr("ctC1000").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("1000,")
                End If
                If Val(dr("ctC10000").ToString) > 0 And (Val(dr("cC10000").ToString) - Val(dr("ctC10000").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("10000,")
                End If
                If Val(dr("ctC2").ToString) > 0 And (Val(dr("cC2").ToString) - Val(dr("ctC2").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("2,")
                End If
                If Val(dr("ctC20").ToString) > 0 And (Val(dr("cC20").ToString) - Val(dr("ctC20").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("20,")
                End If
                If Val(dr("ctC25").ToString) > 0 And (Val(dr("cC25").ToString) - Val(dr("ctC25").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("25,")
                End If
                If Val(dr("ctC200").ToString) > 0 And (Val(dr("cC200").ToString) - Val(dr("ctC200").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("200,")
                End If
                If Val(dr("ctC2000").ToString) > 0 And (Val(dr("cC2000").ToString) - Val(dr("ctC2000").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("2000,")
                End If
                If Val(dr("ctC5").ToString) > 0 And (Val(dr("cC5").ToString) - Val(dr("ctC5").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("5,")
                End If
                If Val(dr("ctC50").ToString) > 0 And (Val(dr("cC50").ToString) - Val(dr("ctC50").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("50,")
                End If
                If Val(dr("ctC500").ToString) > 0 And (Val(dr("cC500").ToString) - Val(dr("ctC500").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("500,")
                End If
                If Val(dr("ctC5000").ToString) > 0 And (Val(dr("cC5000").ToString) - Val(dr("ctC5000").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("5000,")
                End If
                If Val(dr("ctCoins").ToString) > 0 And (Val(dr("cCoins").ToString) - Val(dr("ctCoins").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("Coins,")
                End If
                If Val(dr("ctC250").ToString) > 0 And (Val(dr("cC250").ToString) - Val(dr("ctC250").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("250,")
                End If
                If Val(dr("ctCoin1").ToString) > 0 And (Val(dr("cCoin1").ToString) - Val(dr("ctCoin1").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("Coin 1,")
                End If
                If Val(dr("ctCoin2").ToString) > 0 And (Val(dr("cCoin2").ToString) - Val(dr("ctCoin2").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("Coin 2,")
                End If
                If Val(dr("ctCoin5").ToString) > 0 And (Val(dr("cCoin5").ToString) - Val(dr("ctCoin5").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("Coin 5,")
                End If
                If Val(dr("ctCoin10").ToString) > 0 And (Val(dr("cCoin10").ToString) - Val(dr("ctCoin10").ToString) < 0) Then
                    IsDenoShort = True
                    sbMessage.Append("Coin 10,")
                End If
                ' All denominations of the row are checked first, so the message names every short
                ' one. The trailing comma is trimmed, which turns "100,500," into "100,500".
                If IsDenoShort = True Then
                    ErrorStr = ErrorStr & "Denomination Short For Deletion " & dr("AlphaCode") & " " & dr("currencycode") & " Denominations:" & sbMessage.ToString.TrimEnd(","c)
                    IsValidForDeletion = False
                    Exit For
                End If
                ' Removing the batch must not push the closing balance below zero. For example,
                ' Closingbalance 800 with Amount 1000 gives -200 and fails with Trn0659.
                If Val(dr("Closingbalance").ToString) - Val(dr("Amount").ToString) < 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0659") & ": " & dr("AlphaCode") & " " & dr("currencycode")
                    IsValidForDeletion = False
                    Exit For
                End If
                ' The clearing balance plus the batch amount must stay at or below zero. For
                ' example, Clearbalance -500 with Amount 600 gives 100 and fails with Trn0660,
                ' which also names the teller GL account.
                If Val(dr("Clearbalance").ToString) + Val(dr("Amount").ToString) > 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0660") & ": " & dr("AlphaCode") & " " & dr("currencycode") & " " & dr("TellerGLAcNo")
                    IsValidForDeletion = False
                    Exit For
                End If
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClgDetails", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Loads clearing details only for credit or debit transactions. Any other transaction nature
    ''' returns True without a lookup.
    ''' </summary>
    Private Function GetClgDetails(Optional ByVal dt As DataTable = Nothing) As Boolean

        Try
            If CrDr = TransactionNatureEnum.Credit Or CrDr = TransactionNatureEnum.Debit Then
                ' The object is created once and reused, so a later call only reloads it with
                ' GetRecord.
                If ClearingDetails Is Nothing Then ClearingDetails = New bTrnClgDetails
                With ClearingDetails
                    ' Clearing records are keyed by branch, transaction date and the transaction's
                    ' auto number. A failed lookup returns False and adds nothing to ErrorStr.
                    If .GetRecord(BranchCode, TrnDate, Auto_Renamed) = False Then
                        GetClgDetails = False
                        Exit Function
                    End If

                End With
            End If
            GetClgDetails = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClgDetails", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loads the government-payment record for this transaction and fills the description
    ''' properties from its Head and SubHead codes. It returns False when no record is found.
    ''' </summary>
    Private Function GetGovtDetails(Optional ByVal dt As DataTable = Nothing) As Boolean

        Try
            If GovtDetailsObj Is Nothing Then GovtDetailsObj = New bTrnGovernment
            With GovtDetailsObj
                If .GetRecord(Auto_Renamed, TrnDate, BranchCode) = False Then
                    GetGovtDetails = False
                    Exit Function
                End If
                FillGovtPropertiesDescr(.Head, .SubHead)
            End With
            GetGovtDetails = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGovtDetails", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loads the utility-payment record for this transaction and caches the description of its
    ''' service type under the utility category statistics list.
    ''' </summary>
    Private Function GetUtilityDetails(Optional ByVal dt As DataTable = Nothing) As Boolean

        Try
            If UtilityDetailsObj Is Nothing Then UtilityDetailsObj = New bTrnUtility
            With UtilityDetailsObj
                If .GetRecord(Auto_Renamed, TrnDate, BranchCode) = False Then
                    GetUtilityDetails = False
                    Exit Function
                End If
                mvarUtilServiceTypeDesc = gStatisticsDescr(Enums.iEnumClass.spStatictics.heUtilityCategory, .ServiceType)
            End With
            GetUtilityDetails = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUtilityDetails", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Clears the reference branch name first, so a non-remittance voucher never keeps a branch
    ''' name from an earlier transaction.
    ''' </summary>
    Private Function GetRemitDetails(Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim remitProceed As Boolean
        remitProceed = True
        Try
            mvarRefBranchName = ""
            GetRemitDetails = True
            ' Only draft, draft generation, draft payment, travellers cheque and BCTC vouchers
            ' have a remittance record. Other voucher types skip straight to the pay-order check.
            If VoucherType = VoucherTypesEnum.DraftGenerationTrn Or VoucherType = VoucherTypesEnum.DraftTrn Or _
                VoucherType = VoucherTypesEnum.DraftPayment Or VoucherType = VoucherTypesEnum.TravellersCheque Or _
                VoucherType = VoucherTypesEnum.BCTCTrn Then

                If RemitDetails Is Nothing Then RemitDetails = New bTrnRemitDetails
                With RemitDetails

                    ' remitProceed records this outcome, and the Finally block assigns it back to
                    ' the function's result.
                    GetRemitDetails = .GetRecord(BranchCode, TrnDate, Auto_Renamed)
                    remitProceed = GetRemitDetails
                    If GetRemitDetails = False Then Exit Function
                    ' Draft generation, draft payment and travellers cheque vouchers fill the
                    ' draft properties and the remitting branch name. A plain draft voucher fills
                    ' the BC/PO properties instead.
                    If mvarVoucherType = VoucherTypesEnum.DraftGenerationTrn Or mvarVoucherType = VoucherTypesEnum.DraftPayment Or mvarVoucherType = VoucherTypesEnum.TravellersCheque Then

                        FillAutho1and2Name()
                        FillDraftRelatedProperties()
                        mvarRefBranchName = gBranchName(.RemBranchCode)
                    ElseIf mvarVoucherType = VoucherTypesEnum.DraftTrn Then
                        FillAutho1and2Name()
                        FillBCPORelatedProperties()
                    End If
                End With

            End If
            ' A plain draft voucher also has a pay-order record. It has already passed through the
            ' remittance block, so RemitDetails is loaded when the second lookup needs its
            ' InstrumentNumber.
            If VoucherType = VoucherTypesEnum.DraftTrn Then
                If PayOrderDetails Is Nothing Then PayOrderDetails = New bPayOrderTransactions
                With PayOrderDetails
                    ' A CrDr value below 4 finds the pay order by the transaction's auto number.
                    ' Otherwise it is found by branch, account, date and the remittance instrument
                    ' number.
                    If CInt(mvarCrDr) < 4 Then
                        GetRemitDetails = .GetRecord(Auto_Renamed, TrnDate, BranchCode)
                    Else
                        GetRemitDetails = .GetRecordForTrans(mvarBranchCode, mvarAcNo, mvarTrnDate, RemitDetails.InstrumentNumber)
                    End If
                End With
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRemitDetails", g_modName)
        Finally
            GetRemitDetails = remitProceed
        End Try
    End Function

    ''' <summary>
    ''' Only IBTrn and ibitcom vouchers are looked up, and every other voucher type returns True.
    ''' </summary>
    Private Function GetIBITDetails(Optional ByVal dt As DataTable = Nothing) As Boolean
        Try

            GetIBITDetails = True
            If mvarVoucherType = VoucherTypesEnum.IBTrn Then
                If IBIT Is Nothing Then IBIT = New bibit
                With IBIT
                    ' A CrDr value below 4 reads the originating side and otherwise the responding
                    ' side. For example, a value of 2 selects heOriginating. The reference branch
                    ' name is set only when the lookup succeeds.
                    GetIBITDetails = .GetRecordByAutoNo(IIf(CInt(CrDr) < 4, IBITOrgRespEnum.heOriginating, IBITOrgRespEnum.heResponding), BranchCode, TrnDate, Auto_Renamed)
                    If GetIBITDetails Then
                        mvarRefBranchName = gBranchName(.RefBranch)
                    End If
                End With
            ElseIf mvarVoucherType = VoucherTypesEnum.ibitcom Then
                If IBIT Is Nothing Then IBIT = New bibit
                With IBIT
                    ' For commission entries the mapping is reversed: below 4 reads the responding
                    ' commission side. The branch name here comes from the record's own BranchCode
                    ' and is set even when the lookup fails.
                    GetIBITDetails = .GetRecordByAutoNo(IIf(CInt(CrDr) < 4, IBITOrgRespEnum.heRespondingComm, IBITOrgRespEnum.heOriginatingComm), BranchCode, TrnDate, Auto_Renamed)
                    mvarRefBranchName = gBranchName(.BranchCode)
                End With
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIBITDetails", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Inserts the deposit master row, then for non-conversions adds a print-queue entry and a
    ''' daily-transaction row. After that it marks the source deposit converted or copies its
    ''' distribution details, and stamps nominees and remarks with the new deposit number.
    ''' </summary>
    Private Function AddNewDeposit(Optional ByVal pIsFDRenewal As Boolean = False, Optional ByVal pIsFDConversion As Boolean = False) As Boolean
        Try
            If objTrans Is Nothing Then
                objTrans = New dDailytransactions
            End If

            Dim lngACNo As Short
            With Accounts.DepositMaster
                .BranchCode = Accounts.BranchCode
                .Acno = Accounts.AcNo
                If Not pIsFDRenewal Then
                    ' A renewal inserts its new deposit as closed, while a fresh opening inserts
                    ' it as open. Both start with no closing amount or closing date.
                    .Status = AccountStatusEnum.OpenAccount
                Else
                    .Status = AccountStatusEnum.AccountClosed
                End If

                .ClosingAmount = 0
                .ClosingDate = DBNull.Value

                ' Interest and maturity distribution strings are taken from this transaction only
                ' for a fresh opening. A renewal copies them from the old deposit at the end
                ' instead.
                If Not pIsFDRenewal And Not pIsFDConversion Then
                    .TDIntDistributionStr = TDIntDistributionStr
                    .TDMatDistributionStr = TDMatDistributionStr
                End If

                ' A conversion links the new deposit to the source account and its current deposit
                ' number, and rewrites Particulars for the daily-transaction entry.
                If pIsFDConversion Then
                    .ExtConvRenInd = TDIntRepatMat.heExternal
                    .OldAcNo = ConvFromAcNo
                    .OldDepositNumber = DepositNumber
                    .ReceiptNumber = NewReceiptNumber
                    Particulars = "Deposit Converted From : " & ConvFromAcNo

                End If

                ' If the master insert fails, nothing else is written and the error is appended to
                ' ErrorStr.
                AddNewDeposit = .InsertUpdateRecord(DataUpdateEnum.Insert)
                If AddNewDeposit = False Then
                    ErrorStr = ErrorStr & " Cannot create new deposit Record" & "|"
                    AddNewDeposit = False
                    Exit Function
                End If
                If pIsFDConversion Then
                ElseIf .AddFDInPrintQ(Operator_Renamed, IIf(pIsFDRenewal, TrnFDOptionEnum.AccountRenewed, TrnFDOptionEnum.OpenWithoutReceiptPrint), mvarTransactionCode) Then
                End If


                ' Holds the deposit number from before the insert, which is the source deposit in
                ' a conversion or renewal. The conversion status update and the distribution copy
                ' both use it.
                lngACNo = DepositNumber

                ' The insert assigns the new deposit number, and later steps must use that number.
                DepositNumber = .DepositNumber
                If pIsFDConversion Then
                Else
                    DepositNumber = .DepositNumber
                    ' For a renewal, rsMain is reloaded as an empty result and given a blank row,
                    ' so FillRs writes a new daily-transaction row rather than editing a loaded
                    ' one.
                    If pIsFDRenewal Then
                        rsMain = Nothing
                        rsMain = objTrans.GetRecord(BranchCode, TrnDate, 0, "", Nothing)
                        rsMain.Rows.Add(rsMain.NewRow())
                    End If
                    FillRs()
                    AddNewDeposit = objTrans.InsertUpdateRecord(rsMain)
                End If

                ' A failed daily-transaction insert only adds Trn0243 to ErrorStr. The steps that
                ' follow still run.
                If AddNewDeposit = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0243") & "|"
                End If

                If pIsFDConversion Then
                    ' The source deposit is looked up by the conversion account and the saved old
                    ' deposit number, and is saved again with status heConverted. The result of
                    ' this update becomes the function's result.
                    If .GetRecord(ConvFromAcNo, lngACNo, Nothing, Nothing, 0, 0) Then
                        .Status = AccountStatusEnum.heConverted
                        AddNewDeposit = .InsertUpdateRecord(DataUpdateEnum.Update)
                        If AddNewDeposit = False Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0243") & "|"
                        End If
                    End If
                End If
            End With

            ' Joint holders are cleared only for a fresh opening, while a renewal or conversion
            ' keeps them.
            If Not pIsFDConversion And Not pIsFDRenewal Then
                Accounts.JointNames.RemoveContents()
            End If
            If Not pIsFDConversion Then
                With Accounts.Nominees
                    If .Count > 0 Then
                        ' Every nominee, and in the next block every remark, is stamped with the
                        ' new deposit number, operator and account before one save adds them all.
                        ' Empty collections are not saved.
                        For i As Short = 1 To .Count
                            .Item(i).DepositNumber = DepositNumber
                            .intSrNo = DepositNumber
                            .lngUserID = Operator_Renamed
                            .dblAcNo = AcNo
                        Next
                        .Save(AcAddEditEnum.Add)
                    End If
                End With
                With Accounts.Remarks
                    If .Count > 0 Then
                        For i As Short = 1 To .Count
                            .Item(i).DepositNumber = DepositNumber
                            .intSrNo = DepositNumber
                            .lngUserID = Operator_Renamed
                            .dblAcNo = AcNo
                        Next
                        .Save(AcAddEditEnum.Add, False)
                    End If
                End With
            End If
            ' For a renewal, the distribution details are copied from the old deposit (lngACNo) to
            ' the new one under the same account.
            If pIsFDRenewal Then
                With Accounts.DepositMaster
                    .CopyDistributionDetails(AcNo, lngACNo, AcNo, DepositNumber, True, True)
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddNewDeposit", g_modName)
        End Try
    End Function

End Class
