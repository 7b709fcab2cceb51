' Posts system-generated commission or exchange vouchers for remittance transactions (demand
' draft, pay order, mail and telegraphic transfer), and adds helpers that clear instrument fields,
' release tokens, check the branch cashier window, list scroll transactions with their remittance
' charges, and check the branch maximum slip withdrawal. GenerateComm_ExchgVch builds the voucher
' on a separate uDailyTransactions instance. It checks the remittance parameter, looks up the
' runtime charge and its account, inserts the voucher (plus a credit leg for MICR mail and
' telegraphic transfers), records income leakage and raises NotifyEventMsg. Failures append
' resource messages to ErrorStr with a "|" separator. Exceptions are wrapped by LANVOVEXError with
' the method name and rethrown.
Option Explicit On

Imports Solroza.Banking.CBS.Interface
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class uDailyTransactions
    Inherits BusinessCommon
    '---------------------------------------------------------------------------------------------
    'Summary of MODULE

    '---------------------------------------------------------------------------------------------
    '---------------------------------------------------------------------------------------------
    'Summary of MODULE Global Constants / Enums
    '---------------------------------------------------------------------------------------------
    Function GenerateComm_ExchgVch(ByVal dblAcNo As Double, ByVal iVchTp As Int16, ByVal crVchAmt As Decimal, _
                                    ByVal iCmExch As Int16, ByVal pAgstAutoNo As Integer, ByVal pPatNo As String, _
                                    ByVal pSubPatNo As String, ByVal crTrnAmt As Decimal, ByVal dblRemitAc As Double) As Boolean
        '-------------------------------------------------------------------------------------------------------------
        '1 for commission, 2 for exchange
        Dim bRemitOpt As Boolean
        Dim iCRDR As Integer
        Dim CommWithdrawCharge As Decimal
        Dim iCharge As Integer
        Dim dblChargeAc As Double
        Dim bRemitParameter As New bRemitParameters
        Dim objRunTimeCharge As New bChargeCalc
        ' The voucher is built and inserted on this separate instance, seeded by
        ' SetCurrentvaluestoDailyForLocker, so the field resets below act on ochgDailyTr and not
        ' on this object.
        Dim ochgDailyTr As New uDailyTransactions
        Try
            '~~>This subroutine insert Bank Debit for Commissions
            SetCurrentvaluestoDailyForLocker(ochgDailyTr)
            ' The seeded direction is saved before any change, because MICR mail and telegraphic
            ' transfers flip CrDr to Debit for the charge voucher and restore it after the insert.
            iCRDR = ochgDailyTr.CrDr
            Dim bResult As Boolean = True
            '************************************************************
            'this loop will execute whtever the vch is 
            '************************************************************
            bRemitParameter = New bRemitParameters
            objRunTimeCharge = New bChargeCalc
            'Ofcourse if Charge is based of payment then this is ZERO
            '********************************************************
            'Instead get the following charges:  30-Cash , 31-transfer in general
            'or get it based on services
            '********************************************************
            With bRemitParameter
                ' Only types 2, 3, 4 and 20 can set bRemitOpt. Any other voucher type leaves it
                ' False and fails with Trn0263. MICR banks skip the parameter lookup for mail and
                ' telegraphic transfers and accept them directly.
                Select Case iVchTp

                    Case 2, 3, 4, 20    '~~>2-DD 3-PO 4-MT 20-TT
                        If iVchTp = 2 Then
                            bRemitOpt = .GetRecord(ochgDailyTr.BranchCode, RemittanceParam.DemandDraft, dblRemitAc)
                        ElseIf iVchTp = 4 Then
                            If GetBankNature() = BankNatureEnum.MICR Then
                                bRemitOpt = True
                            Else
                                bRemitOpt = .GetRecord(ochgDailyTr.BranchCode, RemittanceParam.Mail_Transfer, dblRemitAc)
                            End If
                        ElseIf iVchTp = 20 Then
                            If GetBankNature() = BankNatureEnum.MICR Then
                                bRemitOpt = True
                            Else
                                bRemitOpt = .GetRecord(ochgDailyTr.BranchCode, RemittanceParam.Telegraphic_Transfer, dblRemitAc)
                            End If
                        ElseIf iVchTp = 3 Then
                            bRemitOpt = .GetRecord(ochgDailyTr.BranchCode, RemittanceParam.StockPayOrder, dblRemitAc)
                        End If
                End Select
                If bRemitOpt = False Then
                    'Unable to find matching record
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0263") & "|"
                    Return False
                End If
            End With
            '---------------------------------------------------------------------------------
            'Get the charge for the Transfer
            'with this method parameter for commission, cr gl number can be passed
            '---------------------------------------------------------------------------------
            Select Case iVchTp
                Case 2
                    If iCmExch = 1 Then
                        'if commission
                        'deduct the charges to be applied on Demand Draft
                        ' Charge codes used here are 31 for DD commission, 175 for DD
                        ' exchange, 35 for pay order, 39 for MT or TT commission and 176 for
                        ' MT or TT exchange.
                        iCharge = 31
                    ElseIf iCmExch = 2 Then
                        'if exchange
                        'get the charge of exchange to be applied
                        'deduct the charges to be applied on Demand Draft
                        iCharge = 175

                    End If
                Case 3
                    'deduct the charges to be applied on Pay Order
                    iCharge = 35
                ' Unlike a demand draft, any iCmExch other than 1 is treated as exchange here and
                ' gets charge 176.
                Case 4, 20
                    If iCmExch = 1 Then
                        'if commission
                        'deduct the charges to be applied on Mail Transfer
                        iCharge = 39
                    Else
                        'if exchange
                        'get the charge of exchange to be applied
                        'deduct the charges to be applied on Mail Transfer
                        iCharge = 176
                    End If

            End Select
            ' iCharge stays 0 for a DD whose iCmExch is neither 1 nor 2 and for any other
            ' voucher type; no charge lookup runs for those.
            If iCharge <> 0 Then
                ' dblChargeAc is a local that is never assigned elsewhere, so this call is its
                ' only source of a nonzero value. CommWithdrawCharge is the looked-up charge,
                ' later stored as ActualCharge, separate from the voucher amount crVchAmt.
                CommWithdrawCharge = objRunTimeCharge.GetRunTimeChgForPatternSubPattern(dblAcNo _
                                                                   , iCharge, pPatNo, pSubPatNo, dblChargeAc, _
                                                                   crTrnAmt, crTrnAmt, ochgDailyTr.BranchCode, _
                                                                   False, False, 0, 0, "", "", 0, False, 0, 0)
            End If
            ' The check also catches the case where iCharge stayed 0, since no lookup ran and the
            ' account is still 0, so such vouchers fail with Trn0264.
            If dblChargeAc = 0 Then
                'Charge A/c is not available.
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0264") & "|"
                Return False
            End If


            ' Instrument, correction and passbook fields are reset so the charge voucher does not
            ' inherit cheque or correction details. When VoucherTakenFrom is 13, the seeded
            ' cashier and deposit fields are kept.
            ochgDailyTr.Auto_Renamed = 0
            ochgDailyTr.AdviceFlag = 0
            If ochgDailyTr.VoucherTakenFrom <> 13 Then
                ochgDailyTr.CashierAuto = 0                 'Added on 01/01/2008
                ochgDailyTr.CashierOption = 0
                ochgDailyTr.DenominationFlag = 0
                ochgDailyTr.DepositNumber = 0
            End If
            ochgDailyTr.ChequeAlpha = ""
            ochgDailyTr.ChequeDate = DBNull.Value
            ochgDailyTr.ChequeNumber = 0
            ochgDailyTr.CorrectionAuthoriser = 0
            ochgDailyTr.CorrectionInd = 0
            ochgDailyTr.CorrectionNode = 0
            ochgDailyTr.CorrectionOperator = 0
            ochgDailyTr.LedgerNumber = 0
            ochgDailyTr.LoanAdjIndicator = 0
            ochgDailyTr.PrintedInPassBook = 0
            ' TDBatchNumber is kept only for commission vouchers on remittance types. Exchange
            ' vouchers and other cases have it zeroed.
            If (iVchTp = 3 Or iVchTp = 2 Or iVchTp = 4 Or iVchTp = 20) And (iCmExch = 1) Then
            Else
                ochgDailyTr.TDBatchNumber = 0
            End If

            ochgDailyTr.TokenID = 0
            ochgDailyTr.ValueDate = DBNull.Value
            ochgDailyTr.TrnType = TransactionTypeEnum.PurchaseOfDemandDraft
            ochgDailyTr.AcNo = dblChargeAc
            ochgDailyTr.Amount = crVchAmt
            ochgDailyTr.ActualCharge = CommWithdrawCharge
            ' Example: a non-MICR demand draft commission against transaction 57 ends with
            ' Particulars "DD Commission Voucher,against Trans# 57".
            If iCmExch = 1 Then
                ochgDailyTr.Particulars = "Commission Voucher"
            ElseIf iCmExch = 2 Then
                ochgDailyTr.Particulars = "Exchange Voucher"
            End If
            'add [Inst No] to particulars
            If iVchTp = 2 Then
                ochgDailyTr.Particulars = "DD " & ochgDailyTr.Particulars
            ElseIf iVchTp = 4 Then
                ochgDailyTr.Particulars = "MT " & ochgDailyTr.Particulars
            ElseIf iVchTp = 20 Then
                ochgDailyTr.Particulars = "TT " & ochgDailyTr.Particulars
            ElseIf iVchTp = 3 Then
                ochgDailyTr.Particulars = "PayOrder " & ochgDailyTr.Particulars
            End If
            If GetBankNature() = BankNatureEnum.MICR Then
                ' Example: at a MICR bank, a mail transfer seeded as Credit against account 1001,
                ' transaction 57, becomes a Debit with "MT Commission Voucher,against A/c No 1001
                ' Trans# 57". A seeded Debit keeps its direction but gets the same account text.
                If (iVchTp = 4 Or iVchTp = 20) And ochgDailyTr.CrDr = TransactionNatureEnum.Credit Then
                    ochgDailyTr.CrDr = TransactionNatureEnum.Debit
                    ochgDailyTr.Particulars &= ",against A/c No " & dblAcNo & " Trans# " & pAgstAutoNo
                ElseIf (iVchTp = 4 Or iVchTp = 20) And ochgDailyTr.CrDr = TransactionNatureEnum.Debit Then
                    ochgDailyTr.Particulars &= ",against A/c No " & dblAcNo & " Trans# " & pAgstAutoNo
                Else
                    ochgDailyTr.Particulars &= ",against Trans# " & pAgstAutoNo
                End If
            Else
                ochgDailyTr.Particulars &= ",against Trans# " & pAgstAutoNo
            End If
            ' The inserted record is always classified as a system-generated transfer voucher from
            ' the daily transactions module, whatever module the seeded values came from.
            ochgDailyTr.VoucherType = VoucherTypesEnum.TransferVoucher
            ochgDailyTr.VoucherTakenFrom = ModuleTypesEnum.DailyTransactions
            ochgDailyTr.TrnProcessType = TransProcessEnum.TransferVoucher
            ochgDailyTr.Status = 0
            ochgDailyTr.DenominationFlag = 1
            ochgDailyTr.SystemGenerated = 1
            ' On a failed insert the method returns False before income leakage, the MICR credit
            ' leg or the event message are produced.
            If ochgDailyTr.InsertUpdateRecord(DataUpdateEnum.i) = False Then
                Return False
            End If
            ' Restores the Credit direction flipped earlier, so the leakage record and the credit
            ' leg below see the seeded direction.
            If GetBankNature() = BankNatureEnum.MICR And iCRDR = TransactionNatureEnum.Credit And (iVchTp = 4 Or iVchTp = 20) Then
                ochgDailyTr.CrDr = iCRDR
            End If

            ' Income leakage is recorded from the voucher's Auto_Renamed, CrDr, Particulars,
            ' ActualCharge and Amount as they stand after the insert, together with the charge
            ' code and the pattern and sub-pattern.
            AddRecToIncomeLekage(iCmExch, ochgDailyTr.BranchCode, ochgDailyTr.TrnDate, ochgDailyTr.Auto_Renamed, dblAcNo, dblChargeAc _
                                   , ochgDailyTr.CrDr, ochgDailyTr.Particulars, iCharge, pPatNo, pSubPatNo, ochgDailyTr.ActualCharge _
                                   , ochgDailyTr.Amount, _
                                   crTrnAmt, 0)
            ' For MICR mail and telegraphic transfers seeded as Debit or Credit, the same object
            ' is reused for a second insert that credits the customer account dblAcNo as a
            ' transfer withdrawal for the same amount and particulars.
            If GetBankNature() = BankNatureEnum.MICR Then
                If (iCRDR = TransactionNatureEnum.Debit Or iCRDR = TransactionNatureEnum.Credit) And (iVchTp = 4 Or iVchTp = 20) Then

                    ochgDailyTr.AcNo = dblAcNo
                    ochgDailyTr.TrnType = TransactionTypeEnum.TransferWithdraw
                    ochgDailyTr.CrDr = TransactionNatureEnum.Credit
                    If ochgDailyTr.InsertUpdateRecord(DataUpdateEnum.i) = False Then
                        Return False
                    End If
                End If
            End If

            If iCmExch = 1 Then
                strEventMsg = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0272")
            ElseIf iCmExch = 2 Then
                strEventMsg = "Exchange"
                strEventMsg = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0273")
            End If
            ' Trn0503 is used as a format string filled with the voucher's Auto_Renamed and
            ' Amount. The text is added to DisplayEventMsg with a "|" separator and raised to
            ' listeners.
            strEventMsg = strEventMsg & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0503"), ochgDailyTr.Auto_Renamed, ochgDailyTr.Amount)
            DisplayEventMsg = DisplayEventMsg & strEventMsg & "|"
            RaiseEvent NotifyEventMsg(strEventMsg)
            '---------------------------------------------------------------------------------
            bRemitParameter = Nothing
            objRunTimeCharge = Nothing
            Return bResult
        Catch ex As Exception
            ' Every method here wraps exceptions the same way, passing its own name and g_modName
            ' to LANVOVEXError and rethrowing the result.
            Throw LANVOVEXError(ex, "GenerateComm_ExchgVch", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Resets, on this instance, the instrument, cashier, correction and date fields that
    ''' GenerateComm_ExchgVch resets on its copy. Here the cashier and deposit fields are cleared
    ''' unconditionally and TDBatchNumber is always zeroed.
    ''' </summary>
    Private Sub ClearSpecificValues()
        Try
            Auto_Renamed = 0
            AdviceFlag = 0
            CashierAuto = 0
            CashierOption = 0
            ChequeAlpha = ""
            ChequeDate = DBNull.Value
            ChequeNumber = 0
            CorrectionAuthoriser = 0
            CorrectionInd = 0
            CorrectionNode = 0
            CorrectionOperator = 0
            DenominationFlag = 0
            DepositNumber = 0
            LedgerNumber = 0
            LoanAdjIndicator = 0
            PrintedInPassBook = 0
            TDBatchNumber = 0
            TokenID = 0
            ValueDate = DBNull.Value
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ClearSpecificValues", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the result of bTokenMaster.ReleaseToken for the branch and token without further
    ''' checks.
    ''' </summary>
    Private Function ReleaseToken(ByVal iBranchId As Integer, ByVal sTokenId As String) As Boolean
        Dim oTokenMast As New bTokenMaster
        Try
            oTokenMast = New bTokenMaster
            ReleaseToken = oTokenMast.ReleaseToken(iBranchId, sTokenId)
            oTokenMast = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReleaseToken", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' True only when the branch record is found and its CashierWindowOption equals 2. A missing
    ''' branch record gives False.
    ''' </summary>
    Public Function LiveCashierWindow(ByVal iBranchId As Integer) As Boolean
        Dim oBrnCounterOption As New bBranchMaster
        Try
            oBrnCounterOption = New bBranchMaster
            LiveCashierWindow = False
            If oBrnCounterOption.GetRecord(iBranchId) = True Then
                If oBrnCounterOption.CashierWindowOption = 2 Then LiveCashierWindow = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "LiveCashierWindow", g_modName)
        Finally
            oBrnCounterOption = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the query straight to the data layer with a fixed False as the last argument and
    ''' returns its table.
    ''' </summary>
    Public Function GetAutoNoListByScrollID(ByVal vTrnDate As Object, ByVal lgBranchId As Integer, ByVal lgScrollID As Integer, ByVal tAuthoStat As TransactionAuthoriseEnum) As DataTable
        'Purpose: to list AutoNo for the selected scroll as combination
        Dim odDailyTrans As New dDailytransactions
        Try
            odDailyTrans = New dDailytransactions
            Return odDailyTrans.GetAutoNoListByScrollID(vTrnDate, lgBranchId, lgScrollID, tAuthoStat, False)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNoListByScrollID", g_modName)
        Finally
            odDailyTrans = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletion_ID is passed ByRef to the data layer, so any value it sets there reaches the
    ''' caller.
    ''' </summary>
    Public Function GetTrnLstForTransferByScroll(ByVal lgScrollID As Integer, ByVal lgBranchId As Integer, Optional ByRef Deletion_ID As Short = 0) As DataTable
        Dim odDailyTrans As New dDailytransactions
        Dim oTrnRemitDtl As New bTrnRemitDetails
        Try
            Dim odtTrnLst As DataTable
            Dim iTmpAutoNo As Integer
            Dim vTmpTrnDt As Object
            Dim dblTotLekage As Decimal
            odDailyTrans = New dDailytransactions
            oTrnRemitDtl = New bTrnRemitDetails
            odtTrnLst = odDailyTrans.GetTrnLstForTransferByScroll(lgScrollID, lgBranchId, Deletion_ID)
            If Not odtTrnLst Is Nothing Then
                If odtTrnLst.Rows.Count <> 0 Then
                    ' Each row's cmexch column is overwritten with the remittance Exchange plus
                    ' Commission for that branch, date and Auto number, for example 20 + 50 = 70.
                    ' Rows without a remittance record get 0.
                    For Each dTRow As DataRow In odtTrnLst.Rows
                        dblTotLekage = 0
                        ' Concatenating with "" before Val turns a DBNull Auto into 0 instead of
                        ' throwing.
                        iTmpAutoNo = CInt(Val(dTRow("Auto") & ""))
                        vTmpTrnDt = dTRow("TrnDate")
                        dTRow("cmexch") = 0
                        With oTrnRemitDtl
                            ' CDate on a DBNull TrnDate throws, and the exception is surfaced
                            ' through LANVOVEXError.
                            If .GetRecord(lgBranchId, CDate(vTmpTrnDt), iTmpAutoNo) = True Then
                                dTRow("cmexch") = .Exchange + .Commission
                            End If
                        End With
                    Next
                End If
            End If
            ' A Nothing or empty result is returned unchanged, without remittance lookups.
            Return odtTrnLst

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTrnLstForTransferByScroll", g_modName)
        Finally
            odDailyTrans = Nothing
            oTrnRemitDtl = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Validates mvarAmount against the branch MaxSlipWithdraw. Unlike GenerateComm_ExchgVch, it
    ''' replaces ErrorStr rather than appending to it.
    ''' </summary>
    Private Function IsValidDebitMaxSlipAmount() As Boolean
        Try
            Dim bBranchMaster As New bBranchMaster
            bBranchMaster = New bBranchMaster
            IsValidDebitMaxSlipAmount = True

            ' A missing branch record for mvarBranchCode fails with Trn0504 before the limit is
            ' checked.
            If bBranchMaster.GetRecord(mvarBranchCode) = False Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0504") & "|" '"Branch Master record not defined"
                IsValidDebitMaxSlipAmount = False
                Exit Function
            End If

            ' The comparison is strict, so an amount equal to the limit passes. With a limit of
            ' 10000, an amount of 10000 is valid and 10000.01 fails with Trn0275.
            If mvarAmount > bBranchMaster.MaxSlipWithdraw Then
                '" Amount > Branch Defined Limit"
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0275") & "|"
                IsValidDebitMaxSlipAmount = False
                Exit Function
            End If

            bBranchMaster = Nothing
            IsValidDebitMaxSlipAmount = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDebitMaxSLipAmount", g_modName)
        End Try
    End Function
End Class
