' Posts interest-application ledger entries: a debit of tax on debit interest and a debit of TDS
' on credit interest for each qualifying account row in rsAcMst, plus aggregate credits and
' optional reversal pairs for indicator-7 interest and penal interest taken from the account type
' row drAcType. Every posting method stages one entry in the shared vnDT* fields and then calls
' sSaveDailyTrn, which copies them onto a single reused bDailyTransactions object and saves it, so
' all vnDT* fields must be set before each call. The tax methods also add each rounded amount into
' the branch totals vnBrTaxOnDrInt and vnBrTaxAmount. Exceptions are rethrown wrapped by
' LANVOVEXError with the method name and g_modName, while save failures are appended to ErrorStr.
Imports System.Data.SqlClient

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.DataFetchIUD

Partial Public Class bIntApply
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError with each method name, so a wrapped exception identifies
    ''' where it arose.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIntApply"
    
    'This variable does not bring a TDS into force. The next value in the scroll
    'No. is used in case of the Daily Transactions
    
    'Currency Code to be used in Business Layer
    
    Private Function fApplyTaxOnDrInt()
        ' Posts a debit of the stored TaxOnDrInt amount to every account whose InterestIndDr is
        ' below 3 and whose TaxOnDrInt is positive, typed as Interest on a payment voucher, and
        ' returns Nothing.
        Try
            Dim mvarInterestInDr As Int16
            Dim mvarTaxOnDrInt As Decimal
            Dim lintIndex As Int32
            Dim lintRoundOff As Int32

            Dim FilteredView As DataView

            FilteredView = rsAcMst.DefaultView
            ' The filter stays on the shared rsAcMst.DefaultView after this method returns, so any
            ' later reader of that view sees only these rows until another RowFilter is set;
            ' isnull makes a missing indicator count as 0, and so that row qualifies.
            FilteredView.RowFilter = " isnull(InterestIndDr,0) < 3 and isnull(TaxOnDrInt,0) > 0 "
            For lintIndex = 0 To FilteredView.Count - 1
                ' Both values are read again with DBNull taken as 0 and tested again below, which
                ' is the same rule the row filter applies.
                mvarInterestInDr = IIf(IsDBNull(FilteredView.Item(lintIndex).Item("InterestIndDr")), 0, FilteredView.Item(lintIndex).Item("InterestIndDr"))
                mvarTaxOnDrInt = IIf(IsDBNull(FilteredView.Item(lintIndex).Item("TaxOnDrInt")), 0, FilteredView.Item(lintIndex).Item("TaxOnDrInt"))

                If mvarInterestInDr < 3 And mvarTaxOnDrInt > 0 Then
                    vnDTAmount = FilteredView.Item(lintIndex).Item("TaxOnDrInt")
                    
                    ' The number of decimal places comes from the DebitInterestRoundOff column of
                    ' dr, not from the filtered row, so one setting applies to every account;
                    ' DBNull gives 0 places. Example: a tax of 12.346 with 2 places posts 12.35,
                    ' and with 0 places posts 12.
                    lintRoundOff = IIf(IsDBNull(dr.Item("DebitInterestRoundOff")), 0, dr.Item("DebitInterestRoundOff"))
                    vnDTAmount = Math.Round(vnDTAmount, lintRoundOff)
                    ' Running branch total of tax on debit interest; it is not reset in this
                    ' method, so repeated calls keep adding to it.
                    vnBrTaxOnDrInt = vnBrTaxOnDrInt + vnDTAmount
                    vnDTCrDr = TransactionNatureEnum.Debit
                    vsDTParticular = "Tax On Dr. Int. "
                    vnDTAcNo = FilteredView.Item(lintIndex).Item("AcNo")
                    vnDTTrnType = TransactionTypeEnum.Interest
                    vnDTBrCode = FilteredView.Item(lintIndex).Item("BranchCode")
                    vnDTVchType = VoucherTypesEnum.PaymentVoucher
                    ' sSaveDailyTrn reads all the vnDT* fields set above; a save failure is only
                    ' appended to ErrorStr, and the loop goes on to the next row.
                    sSaveDailyTrn()
                End If
            Next 'For FilteredView.Count
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fApplyTaxOnDrInt", g_modName)
        Finally

        End Try
    End Function
    Private Function fApplyTaxOnCrInt()
        ' Follows the same pattern for credit interest: each account with InterestIndCr below 3
        ' and a positive TaxOnCrInt gets a TDS-typed debit, an InfoMsg event and a TDS master
        ' record.
        Try
            Dim mvarInterestInCr As Int16
            Dim mvarTDSCrint As Decimal
            Dim lintIndex As Int32
            Dim lintRoundOff As Int32
            Dim FilteredView As DataView

            FilteredView = rsAcMst.DefaultView
            FilteredView.RowFilter = " isnull(InterestIndCr,0) < 3 and isnull(TaxOnCrInt,0) > 0 "
            For lintIndex = 0 To FilteredView.Count - 1
                mvarInterestInCr = IIf(IsDBNull(FilteredView.Item(lintIndex).Item("InterestIndCr")), 0, FilteredView.Item(lintIndex).Item("InterestIndCr"))
                mvarTDSCrint = IIf(IsDBNull(FilteredView.Item(lintIndex).Item("TaxOnCrInt")), 0, FilteredView.Item(lintIndex).Item("TaxOnCrInt"))
                If mvarInterestInCr < 3 And mvarTDSCrint > 0 Then
                    vnDTAmount = FilteredView.Item(lintIndex).Item("TaxOnCrInt")
                    ' Rounding here also uses dr's DebitInterestRoundOff, so both the posted debit
                    ' and the amount added to vnBrTaxAmount use that precision.
                    lintRoundOff = IIf(IsDBNull(dr.Item("DebitInterestRoundOff")), 0, dr.Item("DebitInterestRoundOff"))
                    vnDTAmount = Math.Round(vnDTAmount, lintRoundOff)
                    vnBrTaxAmount = vnBrTaxAmount + vnDTAmount
                    vnDTCrDr = TransactionNatureEnum.Debit
                    vsDTParticular = "Tax On Cr. Int. -TDS "
                    vnDTAcNo = FilteredView.Item(lintIndex).Item("AcNo")
                    vnDTTrnType = TransactionTypeEnum.TDS
                    vnDTBrCode = FilteredView.Item(lintIndex).Item("BranchCode")
                    vnDTVchType = VoucherTypesEnum.PaymentVoucher

                    ' The message shows the account number, the trimmed name and the currency
                    ' code, with an empty string when the currency is DBNull; it is raised before
                    ' the save, so it appears even if the save then fails.
                    RaiseEvent InfoMsg("TDS : " & FilteredView.Item(lintIndex).Item("AcNo") & " - " & _
                                        FilteredView.Item(lintIndex).Item("Name").ToString.Trim & " Currency : " & _
                                        IIf(IsDBNull(FilteredView.Item(lintIndex).Item("CurrencyCode")), "", FilteredView.Item(lintIndex).Item("CurrencyCode")))
                    ' The TDS master record that follows receives the unrounded mvarTDSCrint and
                    ' the account's crInterest (0 when DBNull), while the daily transaction
                    ' carries the rounded amount; that record is added even when this save fails,
                    ' because sSaveDailyTrn does not throw on a failed save.
                    sSaveDailyTrn()

                    'Insert the rec into the TDS Table
                    AddRecToTDSMaster(vnDTAcNo, IIf(IsDBNull(FilteredView.Item(lintIndex).Item("crInterest")), 0, FilteredView.Item(lintIndex).Item("crInterest")) _
                                        , mvarTDSCrint, 0, 0, 0)
                End If
            Next
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fApplyTaxOnCrInt", g_modName)
        Finally

        End Try
    End Function
    Private Function sSaveDailyTrn()
        ' Copies the staged vnDT* fields onto objDailyTrans, which is created on first use and
        ' then reused for every entry, fills in fixed audit values, and saves the entry only when
        ' its amount is nonzero.
        Try
            'Add to the collection of the daily transactions
            'This sub-routine deals with Daily transactions which are net Deposit / Withdrawal
            'As such the purpose attached to the trans is the net Dr / Cr in the A/C
            'This need not be true in all cases.
            If objDailyTrans Is Nothing Then objDailyTrans = New bDailyTransactions
            With objDailyTrans
                ' TrnAuto is cleared before each save; after a successful save, the value left in
                ' TrnAuto is copied to lngDailyAuto.
                .TrnAuto = 0
                .Amount = vnDTAmount
                .CrDr = vnDTCrDr
                .Particulars = vsDTParticular
                .AcNo = vnDTAcNo
                .TrnType = vnDTTrnType
                .BranchCode = vnDTBrCode

                ' Because the object is reused, a batch number or scroll ID is overwritten only
                ' when positive; when it is zero, whatever an earlier call set stays on the
                ' object.
                If dblTDBatchNumber > 0 Then
                    .TDBatchNumber = dblTDBatchNumber
                End If

                If dblscrollId > 0 Then
                    .ScrollID = dblscrollId
                End If
            
                .VoucherType = vnDTVchType
                .VoucherTakenFrom = ModuleTypesEnum.TermDepositModule
            
                ' Entry and authorisation use the same node, the same operator and Today's date,
                ' which carries no time of day, and Authorised is 1, so the entry is recorded as
                ' already authorised.
                .EntryNode = mvarEntryNode
                .EntryTime = Today
                .AuthorisationNode = mvarEntryNode
                .AuthorisationTime = Today
                .Supervisor = OperatorID
                .OperatorID = OperatorID
                .Authorised = 1
                .TrnDate = mVarWorkingDate
                .ChequeDate = mVarWorkingDate
                .ValueDate = mVarWorkingDate
            
                ' When blnSysGenNotMark is set, the entry is marked as not system generated.
                If blnSysGenNotMark Then
                    .SystemGenerated = 0
                Else
                    .SystemGenerated = 1
                End If
                .DispAcCurrency = mVarCurrencyCode
                .DenominationFlag = 1
                ' The currency amount always equals the posted amount, displayed in
                ' mVarCurrencyCode.
                .CurrencyAmount = vnDTAmount

                ' When called from a transaction with a nonzero mTransCode, that transaction code
                ' is attached and InsertUpdateRecord is called with Update; otherwise the entry
                ' goes through InsertThruSP.
                If blnIntAppyFromTrans = True And mTransCode <> 0 Then
                    .TransactionCode = mTransCode
                    .TrnProcessType = TransProcessEnum.TDIntApplication
                    If .Amount <> 0 Then
                        If .InsertUpdateRecord(DataUpdateEnum.Update) Then
                            lngDailyAuto = .TrnAuto
                        Else
                            ErrorStr = ErrorStr & .ErrorStr
                            ' On failure this path appends the object's error text and leaves at
                            ' once, returning Nothing; callers in this class do not check
                            ' ErrorStr, so posting continues with the next entry.
                            Exit Function
                        End If
                    End If
                Else
                    .TrnProcessType = TransProcessEnum.TDIntApplication
                    If .Amount <> 0 Then
                        If InsertThruSP(objDailyTrans) Then
                            lngDailyAuto = objDailyTrans.TrnAuto
                        Else
                            ' The InsertThruSP path appends the error in the same way but does not
                            ' exit; both paths end by returning Nothing.
                            ErrorStr = ErrorStr & objDailyTrans.ErrorStr
                        End If
                    End If
                End If
            End With
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sSaveDailyTrn", g_modName)
        Finally

        End Try
    End Function

    Private Sub sPostAggIntInd7Entry()
        Try
            ' Posts aggregate indicator-7 amounts from the branch totals vnBrInd7 and
            ' vnBrInd7Penal, using account numbers from the drAcType row; a total of zero posts
            ' nothing.
            Dim varAcTDly As Byte, varIntRecPayEntry As Byte
            Dim varIntPayBranch As Double, varIntReceiveAccount As Double, blnDoesSweep As Boolean
            If objDailyTrans Is Nothing Then objDailyTrans = New bDailyTransactions

            Dim varIntPayGL As Double, varPenalIntCrAcNo As Double
            With rsAcType
                
                ' Column lookups fall back to 0 on DBNull, and an account number of 0 skips the
                ' entry that would use it; InterestReceivedAccount is read without that fallback.
                varIntPayGL = IIf(IsDBNull(drAcType.Item("interestreceivableglacno")), 0, drAcType.Item("interestreceivableglacno"))
                varIntPayBranch = IIf(IsDBNull(drAcType.Item("InterestPayableAccount")), 0, drAcType.Item("InterestPayableAccount"))
                varIntReceiveAccount = drAcType.Item("InterestReceivedAccount")
                varPenalIntCrAcNo = IIf(IsDBNull(drAcType.Item("penalinterestaccount")), 0, drAcType.Item("penalinterestaccount"))
                varAcTDly = IIf(IsDBNull(drAcType.Item("GenerateInt7RecPayVch")), 0, drAcType.Item("GenerateInt7RecPayVch"))
                varIntRecPayEntry = IIf(IsDBNull(drAcType.Item("odintondeposit")), 0, drAcType.Item("odintondeposit"))
                ' blnDoesSweep is always True here, so only a zero amount stops each block.
                blnDoesSweep = True
                vnDTAmount = vnBrInd7
                vsDTParticular = "Application for Ind7 Int Payable A/c"
                vnDTVchType = VoucherTypesEnum.PaymentVoucher
                If blnDoesSweep And vnDTAmount <> 0 Then
                    ' Example: vnBrInd7 = 500 posts a credit of 500 to InterestReceivedAccount;
                    ' vnDTAmount is not changed between the calls, so the reversal pair below also
                    ' posts 500.
                    If varIntReceiveAccount > 0 Then
                        vnDTAcNo = varIntReceiveAccount
                        vnDTVchType = VoucherTypesEnum.PaymentVoucher
                        vnDTCrDr = TransactionNatureEnum.Credit
                        vnDTTrnType = TransactionTypeEnum.IntRec7Dep
                        sSaveDailyTrn()
                    End If
                    ' The pair runs only when both InterestPayableAccount and
                    ' interestreceivableglacno are set and GenerateInt7RecPayVch is 1; it posts a
                    ' debit to the payable account and an equal credit to the receivable GL, both
                    ' typed TDS.
                    If varIntPayBranch > 0 And varIntPayGL > 0 And varAcTDly = 1 Then
                        vnDTAcNo = varIntPayBranch
                        vnDTVchType = VoucherTypesEnum.PaymentVoucher
                        vnDTCrDr = TransactionNatureEnum.Debit
                        vnDTTrnType = TransactionTypeEnum.TDS
                        vsDTParticular = "Interest Ind 7 Payble Revers voucher"
                        sSaveDailyTrn()

                        vnDTAcNo = varIntPayGL
                        vnDTVchType = VoucherTypesEnum.PaymentVoucher
                        vnDTCrDr = TransactionNatureEnum.Credit
                        vnDTTrnType = TransactionTypeEnum.TDS
                        vsDTParticular = "Interest Ind 7 Rece. Revers voucher"
                        sSaveDailyTrn()
                    End If
                End If

                ' vsDTParticular is set again here, so the penal credit entry carries its own
                ' penal description.
                vnDTAmount = vnBrInd7Penal
                vsDTParticular = "Application for Ind7 Penal Int A/c"
                If blnDoesSweep And vnDTAmount <> 0 Then
                    ' The penal total goes through the same steps: the credit goes to
                    ' penalinterestaccount, followed by the same optional reversal pair for the
                    ' penal amount.
                    If varPenalIntCrAcNo > 0 Then
                        vnDTAcNo = varPenalIntCrAcNo
                        vnDTVchType = VoucherTypesEnum.PaymentVoucher
                        vnDTCrDr = TransactionNatureEnum.Credit
                        vnDTTrnType = TransactionTypeEnum.IntRec7Dep
                        sSaveDailyTrn()
                    End If
                    If varIntPayBranch > 0 And varIntPayGL > 0 And varAcTDly = 1 Then
                        vnDTAcNo = varIntPayBranch
                        vnDTVchType = VoucherTypesEnum.PaymentVoucher
                        vnDTCrDr = TransactionNatureEnum.Debit
                        vnDTTrnType = TransactionTypeEnum.TDS
                        vsDTParticular = "Interest Ind 7 Payble Revers voucher"
                        sSaveDailyTrn()

                        vnDTAcNo = varIntPayGL
                        vnDTVchType = VoucherTypesEnum.PaymentVoucher
                        vnDTCrDr = TransactionNatureEnum.Credit
                        vnDTTrnType = TransactionTypeEnum.TDS
                        vsDTParticular = "Interest Ind 7 Rece. Revers voucher"
                        sSaveDailyTrn()
                    End If
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sPostAggIntInd7Entry", g_modName)
        Finally

        End Try
    End Sub

End Class
