' Marks a batch of outward clearing cheques as returned and posts what follows from each return.
' The caller passes items separated by "|", each holding "^"-separated branch code, transaction
' date, auto number, reason code and optional lek and postage charge overrides. For each item that
' GetRecord finds, the method saves the record as returned and debits the party for the cheque. It
' then levies return and postage charges, limited by the account balance, and updates the source
' module: loans, RD, ICC, IBC or bills. Last, it records the return through bOutwardReturn and
' raises a customer alert. Posting helpers read the instance properties that GetRecord fills, so
' each item's steps must run after its own load and before the next item's load; the amounts of
' updated items are summed and credited to GL in one posting after the last item.
Option Strict Off
Option Explicit On

Imports System.Configuration
Partial Public Class uCleringTransactions
    Inherits BusinessCommon

#Region "Data Members"

#End Region

#Region "Member Functions"
    ''' <summary>
    ''' Returns the result of the last posting helper that ran, not a combined result of all of
    ''' them. A positive lngOperatorId replaces the loaded record's operator for the party posting
    ''' and the outward return record. Exceptions are wrapped and rethrown, so postings already made
    ''' for earlier items stay in place.
    ''' </summary>
    Function PostReturnMarking(ByVal vrTrnInfo As Object, Optional ByRef lgCrBranchId As Object = Nothing, Optional ByRef lngOperatorId As Long = 0) As Boolean
        Const ThisFunction As String = "PostReturnMarking"
        Dim nBaseType As Integer
        Dim bParameters As New bRunningNumbers
        Dim vrCharges As Decimal
        Dim vrPostageCharges, vrPostageChargesReceivable As Decimal
        Dim vrChargesReceivable As Decimal
        Dim vrTotalChargesForParty As Decimal
        Dim lVoucherNo As Integer
        Dim vrTotValLcp As Decimal
        Dim dtGl As DateTime
        Dim vrLekChgAmt As Decimal
        Dim vrActualChargeAmt As Double
        Dim vrCutOffCharge As Decimal
        Dim strCutOffError As String = ""
        Dim TaxInfo As String = ""
        Dim TaxInfoPostage As String
        Dim vrPostageChgAmt As Decimal
        Dim vrPostageChargeAmt As Double
        Dim vrActualPostageChargeAmt As Decimal
        Dim strTaxInfoPostage2 As String
        Dim strRMessage As String
        Dim AmountAllowed As Decimal
        Dim lBranchCode, lAuto As Integer
        Dim nReasonCode As Short
        Const LoanRepayByClearing As String = "MHC"
        Dim dLoanDetails As CBSData.dLoanDetails

        Dim oAlert As bAlerts
        Dim oBankParams As bBankParameters
        Dim oCustCellDetails As bCustCellDetails
        Dim oOutwardReturn As New bOutwardReturn
        Dim oBICC As New bicc, oBIBC As New bibc, oCCRec As New bOCCOBCReceive
        Dim lItemIndex As Integer

        Dim strReturnPattern As String
        Dim strReturnSubPattern As String
        Dim strPostageReturnPattern As String
        Dim strPostageReturnSubPattern As String

        oCustCellDetails = Nothing

        strTaxInfoPostage2 = ""
        TaxInfoPostage = ""

        Dim bBaseType As Short
        Dim CorrUpdateSuccess As Boolean

        PostReturnMarking = True

        Try

            PostReturnMarking = True
            CorrUpdateSuccess = True 'to avoid TranReversals during monthly settlements for deleting the voucher for the AcMode Disb as 2

            Dim VrGroupInfo, VrLocalInfo, VrParticularInfo, vTrnDate, vCrBranchDate As Object

            VrLocalInfo = Split(vrTrnInfo, "|")

            vrTotValLcp = 0
            vrTotalChargesForParty = 0

            ' dLCPAcno is cleared only here, before the loop, and is otherwise set only by
            ' GenerateLCPVoucherReturn in the credit advice branch.
            dLCPAcno = 0

            bParameters = New bRunningNumbers
            oOutwardReturn = New bOutwardReturn

            'Generating series of Operator wise consecutive voucher numbers
            dblTrfBatchNo = bParameters.NextNumber(Enums.EnumClass.RunningNumbersEnum.InterBranchTransferBatchNo)
            If Not IsNothing(lgCrBranchId) Then  'multiple voucher
                vCrBranchDate = FetchWorkingDate(Val(lgCrBranchId))
            End If

            ' The caller's patterns are captured once, so every item gets the values the instance
            ' held on entry, whatever the record load leaves in those properties.
            strReturnPattern = ReturnPattern
            strReturnSubPattern = ReturnSubPattern
            strPostageReturnPattern = PostageReturnPattern
            strPostageReturnSubPattern = PostageReturnSubPattern

            ' Bank nature is read once per call and passed to every party debit posting.
            bBaseType = GetBankNature()

            For lItemIndex = 0 To UBound(VrLocalInfo)

                'Initializing Service Tax voucher Info variable
                ServiceTaxVouchInfo = ""

                ' An item with fewer than two fields stops the loop. If it is the last item, the
                ' GL total is posted first, so a trailing "|" still closes the batch; an earlier
                ' short item ends the loop with no GL total.
                VrGroupInfo = Split(VrLocalInfo(lItemIndex), "^")
                If UBound(VrGroupInfo) < 1 Then
                    If lItemIndex <> UBound(VrLocalInfo) Then
                        Exit For
                    Else
                        CorrUpdateSuccess = DailyInsForGLCrTotalClgAmt_Return(vrTotValLcp, lngOperatorId)
                        Exit For
                    End If
                End If

                ' Fields are read by position: branch, date, auto, reason. Val turns a non-numeric
                ' field into 0, so bad input loads no record rather than failing.
                lBranchCode = Val(VrGroupInfo(0))
                vTrnDate = VrGroupInfo(1)
                lAuto = Val(VrGroupInfo(2))
                nReasonCode = Val(VrGroupInfo(3))

                vrLekChgAmt = 0
                ' The charge overrides are optional trailing fields; when absent they stay 0.
                If UBound(VrGroupInfo) > 3 Then
                    vrLekChgAmt = Val(VrGroupInfo(4))   'lek charge
                End If

                vrPostageChgAmt = 0
                If UBound(VrGroupInfo) > 4 Then
                    vrPostageChgAmt = Val(VrGroupInfo(5))   'postage charge
                End If

                ' Everything below works on the record GetRecord just loaded into this instance.
                ' An item whose record is not found is skipped, but it can still trigger the GL
                ' total if it is the last one.
                If GetRecord(lAuto, vTrnDate, lBranchCode, Nothing) Then
                    ' These return fields reach storage only through the
                    ' InsertUpdateRecord(Update) call further down.
                    Status = 3
                    ReasonCode = nReasonCode
                    ReturnIndicator = 1
                    ReturnPattern = strReturnPattern
                    ReturnSubPattern = strReturnSubPattern

                    ' STD closing, STD disbursement interest and payment vouchers on AcType 1
                    ' compute no charges. The same condition is checked again before totalling and
                    ' before posting charges.
                    If VoucherType = Enums.EnumClass.VoucherTypesEnum.vtSTDClosing Or VoucherType = Enums.EnumClass.VoucherTypesEnum.vtSTDDisbursementInterest Or (AcType = 1 And VoucherType = Enums.EnumClass.VoucherTypesEnum.PaymentVoucher) Then
                    ElseIf mvarVoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.enuCreditAdvices And mvarVoucherType = Enums.EnumClass.VoucherTypesEnum.vtCreditAdvices And UtilBillNo <> "" Then
                        ' UtilBillNo must split on "@" into at least three parts.
                        ' GenerateLCPVoucherReturn fills dLCPAcno, and charges are then computed
                        ' against that account instead of AcNo.
                        Dim strUlcpVoucher() As String
                        ReDim strUlcpVoucher(3)
                        If Trim(UtilBillNo & "") <> "" Then
                            strUlcpVoucher = Split(UtilBillNo, "@")
                            GenerateLCPVoucherReturn(BranchCode, strUlcpVoucher(0), strUlcpVoucher(1), strUlcpVoucher(2), dLCPAcno)
                        End If
                        ReturnCharges = GetReturnCharges(dLCPAcno, BranchCode, Amount, vrActualChargeAmt, strReturnPattern, strReturnSubPattern, vrCutOffCharge, strCutOffError, TaxInfo)
                        ' vrCharges keeps the computed charge before any override, so it can be
                        ' written back into ReturnCharges at LABBEL.
                        vrCharges = ReturnCharges

                        ' In the credit advice branch a lek override replaces the computed charge
                        ' only when positive; for example, a computed 50 with override 30 levies
                        ' 30.
                        If vrLekChgAmt > 0 Then
                            ReturnCharges = vrLekChgAmt
                        End If
                        ServiceTaxVouchInfo = TaxInfo
                        ' When CreditMultiIndicator is 1, no service tax voucher info is carried
                        ' for the return charge.
                        If CreditMultiIndicator = 1 Then
                            ServiceTaxVouchInfo = ""
                        End If

                        'insert  postreturncharge here
                        PostReturnCharges = GetReturnPostage(dLCPAcno, BranchCode, Amount, vrPostageChargeAmt, strPostageReturnPattern, strPostageReturnSubPattern, vrActualPostageChargeAmt, strTaxInfoPostage2, TaxInfoPostage)
                        ' vrPostageCharges plays the same role for postage that vrCharges plays
                        ' for the return charge.
                        vrPostageCharges = PostReturnCharges

                        If vrPostageChgAmt > 0 Then
                            PostReturnCharges = vrPostageChgAmt
                        End If
                        If CreditMultiIndicator = 1 Then
                            TaxInfoPostage = ""

                        End If
                    Else
                        ' AcNo is passed in parentheses, so the callee receives a copy even if it
                        ' takes the argument by reference.
                        ReturnCharges = GetReturnCharges((AcNo), BranchCode, Amount, vrActualChargeAmt, strReturnPattern, strReturnSubPattern, vrCutOffCharge, strCutOffError, TaxInfo)
                        vrCharges = ReturnCharges
                        If vrLekChgAmt >= 0 Then
                            ReturnCharges = vrLekChgAmt
                        End If
                        ServiceTaxVouchInfo = TaxInfo
                        'If not multiple Cr then charge data for Service Tax will be shown in 1 cb
                        If CreditMultiIndicator = 1 Then
                            ServiceTaxVouchInfo = ""
                        End If

                        'insert  postreturncharge here
                        PostReturnCharges = GetReturnPostage((AcNo), BranchCode, Amount, vrPostageChargeAmt, strPostageReturnPattern, strPostageReturnSubPattern, vrActualPostageChargeAmt, strTaxInfoPostage2, TaxInfoPostage)
                        vrPostageCharges = PostReturnCharges

                        If vrPostageChgAmt >= 0 Then
                            PostReturnCharges = vrPostageChgAmt
                        End If
                        If CreditMultiIndicator = 1 Then
                            TaxInfoPostage = ""

                        End If
                    End If

                    ' All follow-up postings depend on this update; if it fails, only the outward
                    ' return record and alert below still run for the item.
                    If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) Then

                        ' The bank short name from app settings is compared in upper case. Only
                        ' for that bank are this transaction's salary-due loan payment rows
                        ' updated.
                        If UCase(ConfigurationManager.AppSettings("BankShortName") & "") = LoanRepayByClearing Then

                            dLoanDetails = New CBSData.dLoanDetails
                            dLoanDetails.executeQueryNew("Update LoanPaymentFromSalaryDue  Set ReceivedInd=9 where RefDate='" & dLoanDetails.GetDateStringForSQL(TrnDate, False) & "'  and ReceivedCrDr=2 and RefAuto=" & Auto_Renamed & " and RefBranchCode=" & BranchCode, True, 180)

                        End If

                        ' Any error while resetting a booking status is rethrown and stops the
                        ' batch, though the cheque row is already saved as returned. These calls
                        ' expect rsMain to hold a row with an FDBookingAuto column.
                        'That code was needed for RBI
                        If VoucherType = Enums.EnumClass.VoucherTypesEnum.FixedDeposit Or VoucherType = Enums.EnumClass.VoucherTypesEnum.vtOverdueFDClosing Then
                            Call New CBSData.dDepositBooking().UpdateFDBookingStatus(Val(rsMain.Rows(0)("FDBookingAuto").ToString), 4)
                        End If
                        ' Voucher types 1088 and 1089 use the same FDBookingAuto column and status
                        ' value as fixed deposits, through their own data classes.
                        If VoucherType = 1088 Then
                            Call New CBSData.dLoanPreCloser().UpdateBookingStatus(Val(rsMain.Rows(0)("FDBookingAuto").ToString), 4)
                        End If

                        If VoucherType = 1089 Then
                            Call New CBSData.dLoanSubsidyTrn().UpdateBookingStatus(Val(rsMain.Rows(0)("FDBookingAuto").ToString), 4)
                        End If

                        ' vrTotValLcp sums the amounts of updated items for the single GL credit;
                        ' for example, returns of 1000 and 2500 give a 3500 credit after the last
                        ' item.
                        UpdateTrnClgDetails()
                        vrTotValLcp = vrTotValLcp + Amount

                        'if special clearing then don't insert record to incomeLekage
                        If VoucherType = Enums.EnumClass.VoucherTypesEnum.vtSTDClosing Or VoucherType = Enums.EnumClass.VoucherTypesEnum.vtSTDDisbursementInterest Or (AcType = 1 And VoucherType = Enums.EnumClass.VoucherTypesEnum.PaymentVoucher) Then
                        Else
                            vrTotalChargesForParty = vrTotalChargesForParty + ReturnCharges + PostReturnCharges 'Day End Posting of non financial transactions
                        End If
                        If lngOperatorId > 0 Then
                            mvarReturnOperator = lngOperatorId
                        Else
                            mvarReturnOperator = Operator_Renamed
                        End If
                        ' Debits the party for the returned cheque amount, using the operator
                        ' chosen just above.
                        CorrUpdateSuccess = DailyInsForPartyDrClgAmt_Return(bBaseType)  'Day End Utility

                        'if special clearing then don't insert record to incomeLekage
                        If VoucherType = Enums.EnumClass.VoucherTypesEnum.vtSTDClosing Or VoucherType = Enums.EnumClass.VoucherTypesEnum.vtSTDDisbursementInterest Or (AcType = 1 And VoucherType = Enums.EnumClass.VoucherTypesEnum.PaymentVoucher) Or VoucherType = Enums.EnumClass.VoucherTypesEnum.RDInstallment Then
                        Else

                            ' Fixed deposits, overdue FD closing and types 1088 and 1089 skip
                            ' balance checks, charge postings and leakage records. At LABBEL they
                            ' still pass on whatever ReturnCharges holds as the receivable amount.
                            If VoucherType = Enums.EnumClass.VoucherTypesEnum.FixedDeposit Or VoucherType = Enums.EnumClass.VoucherTypesEnum.vtOverdueFDClosing Then
                                GoTo LABBEL
                            End If

                            If VoucherType = 1088 Then
                                GoTo LABBEL
                            End If
                            If VoucherType = 1089 Then
                                GoTo LABBEL
                            End If

                            ' Only base types 2 and 3 are checked for balance before a charge;
                            ' other base types have the full charge posted.
                            nBaseType = gBaseType(AcNo)
                            Dim bBalAvlFlag As Boolean = True
                            ' The branch working date is used for both pending charge marking and
                            ' leakage records.
                            dtGl = FetchWorkingDate((BranchCode))
                            If ReturnCharges > 0 And (nBaseType = 2 Or nBaseType = 3) Then
                                strRMessage = ""
                                bBalAvlFlag = True
                                AmountAllowed = 0
                                'update pending charge
                                If IsBalAvailableForChg(AcNo, ReturnCharges) Then 'there is adequate balance in acno 
                                    bBalAvlFlag = True
                                Else
                                    If Not BalanceAvailForOutRtnChg(AcNo, strRMessage, ReturnCharges, AmountAllowed) Then
                                        MarkPendingChgForOutRtnChg(BranchCode, AcNo, dtGl, vrActualChargeAmt, ReturnCharges - AmountAllowed, Enums.EnumCharges.ChargesEnum.chgOutwardClearingReturn, dtGl, AuthorisationNode, ReturnCharges - AmountAllowed, Supervisor, Supervisor)
                                        ReturnCharges = AmountAllowed

                                        If strRMessage <> "" Then WarningMsg = strRMessage
                                        If AmountAllowed = 0 Then bBalAvlFlag = False
                                    End If
                                End If
                            End If

                            If ReturnCharges > 0 And bBalAvlFlag Then
                                ' vrActualChargeAmt and lVoucherNo are shared with the leakage
                                ' record below, so that record refers to this posting.
                                CorrUpdateSuccess = DailyInsForPartyDrChgAmt_Return(vrActualChargeAmt, False, lVoucherNo)

                            End If

                            ' The leakage record is written whenever the last posting succeeded,
                            ' even if no charge was posted. It stores both the computed amount
                            ' (vrCharges) and the levied amount (ReturnCharges), so any difference
                            ' is kept.
                            If CorrUpdateSuccess Then
                                AddRecToIncomeLekage(1, BranchCode, dtGl, lVoucherNo, AcNo, vrActualChargeAmt, CrDr, Particulars, 11, strReturnPattern, strReturnSubPattern, vrCharges, ReturnCharges, Amount, 0)
                            End If

                            'Postage
                            If PostReturnCharges > 0 And (nBaseType = 2 Or nBaseType = 3) Then
                                strRMessage = ""
                                bBalAvlFlag = True
                                AmountAllowed = 0
                                'update pending charge
                                If IsBalAvailableForChg(AcNo, PostReturnCharges) Then 'there is adequate balance in acno 
                                    bBalAvlFlag = True
                                Else
                                    If Not BalanceAvailForOutRtnChg(AcNo, strRMessage, PostReturnCharges, AmountAllowed) Then
                                        MarkPendingChgForOutRtnChg(BranchCode, AcNo, dtGl, vrPostageChargeAmt, PostReturnCharges - AmountAllowed, Enums.EnumCharges.ChargesEnum.chgOutwardClgReturnPostages, dtGl, AuthorisationNode, PostReturnCharges - AmountAllowed, Supervisor, Supervisor)
                                        PostReturnCharges = AmountAllowed

                                        If strRMessage <> "" Then WarningMsg = strRMessage
                                        If AmountAllowed = 0 Then bBalAvlFlag = False
                                    End If
                                End If
                            End If
                            If PostReturnCharges > 0 And bBalAvlFlag Then
                                ' The postage tax info replaces the service tax voucher info
                                ' before the postage posting, so it must be set here and not
                                ' earlier.
                                ServiceTaxVouchInfo = TaxInfoPostage
                                CorrUpdateSuccess = DailyInsForPartyDrChgAmt_Return(vrPostageChargeAmt, True, lVoucherNo)
                            End If

                            If CorrUpdateSuccess Then
                                AddRecToIncomeLekage(1, BranchCode, dtGl, lVoucherNo, AcNo, vrPostageChargeAmt, CrDr, Particulars, Enums.EnumCharges.ChargesEnum.chgOutwardClgReturnPostages, strPostageReturnPattern, strPostageReturnSubPattern, vrPostageCharges, PostReturnCharges, Amount, 0)
                            End If

                        End If
' From here every updated item continues, including those that jumped past charge posting. The
' levied amounts are saved as receivables for the outward return record, and the computed amounts
' are written back into the properties.
LABBEL:
                        vrChargesReceivable = ReturnCharges
                        vrPostageChargesReceivable = PostReturnCharges
                        ReturnCharges = vrCharges
                        PostReturnCharges = vrPostageCharges

                        ' Both loan recovery reversals run; only the second call's result is kept
                        ' in CorrUpdateSuccess.
                        If VoucherType = Enums.EnumClass.VoucherTypesEnum.vtOverdueLoanRecovery Then
                            CorrUpdateSuccess = LoanReturnEffects()
                            CorrUpdateSuccess = MarkUsedAmountInDisbSchd(2)
                        End If
                        If VoucherType = Enums.EnumClass.VoucherTypesEnum.RDInstallment Then
                            CorrUpdateSuccess = ReverseRDInstlEffects()
                        End If
                        ' For ICC vouchers, Particulars must hold at least three "@"-separated
                        ' parts: branch, node and the number used to find the ICC record. That
                        ' record is given this branch's working date as its return date.
                        If mvarVoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.enuICC Then
                            VrParticularInfo = Split(Particulars, "@")
                            Dim brnchcode As Short, Node, mcn As Integer

                            brnchcode = Val(VrParticularInfo(0))
                            Node = Val(VrParticularInfo(1))
                            mcn = Val(VrParticularInfo(2))

                            oBICC = New bicc
                            With oBICC
                                .OperationType = Enums.EnumClass.EnICCOperationType.UpdateICCReturn
                                If .GetRecord(BranchCode, brnchcode, Node, mcn, Nothing) Then
                                    .ReturnDate = FetchWorkingDate(BranchCode)
                                    .ReturnOperator = Operator_Renamed
                                    .ReturnNode = EntryNode
                                    .ReturnReason = ReasonCode

                                    .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)

                                End If
                            End With
                        End If

                        ' For IBC vouchers, Particulars must hold at least four "@"-separated
                        ' parts, passed in order with the operator and entry node fields.
                        If mvarVoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.enuIBC Then

                            oBIBC = New bibc

                            VrParticularInfo = Split(Particulars, "@")

                            With oBIBC
                                .ChqReturnedFromClearing(Val(VrParticularInfo(0)), Val(VrParticularInfo(1)), Val(VrParticularInfo(2)), Val(VrParticularInfo(3)), mvarOperator, mvarEntryNode)
                            End With
                        End If

                        ' Only bills BOBC credits and payment vouchers from the clearing or bills
                        ' modules update an OCC/OBC receive record. The first two "@" parts of
                        ' Particulars are passed to GetRecord in reverse order.
                        If (mvarVoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.ClearingModule Or mvarVoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.enuBills) And (mvarVoucherType = Enums.EnumClass.VoucherTypesEnum.vtCreditBILLSBOBC Or mvarVoucherType = Enums.EnumClass.VoucherTypesEnum.PaymentVoucher) Then

                            oCCRec = New bOCCOBCReceive
                            With oCCRec

                                .OperationType = Enums.EnumClass.OCCOBCReceiveOperations.ReturnCCBC
                                .ReturnCode = ReasonCode
                                .returned = 1

                                VrParticularInfo = Split(mvarParticulars, "@")
                                If .GetRecord(VrParticularInfo(1), VrParticularInfo(0), True, False) Then
                                    ' The return fields are assigned both before and after
                                    ' GetRecord, so the values present at InsertUpdateRecord are
                                    ' the ones set after the load.
                                    .OperationType = Enums.EnumClass.OCCOBCReceiveOperations.ReturnCCBC
                                    .ReturnCode = ReasonCode
                                    .returned = 1
                                    .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                                    .SaveAll()
                                End If
                            End With
                        End If

                    End If

                    ' This block is outside the update check, so it runs for every item GetRecord
                    ' found. The return is dated with the branch working date, and the original
                    ' transaction date is kept as the clearing date.
                    With oOutwardReturn
                        .Auto_Renamed = Auto_Renamed
                        .BranchCode = BranchCode
                        .TrnDate = FetchWorkingDate((BranchCode))
                        .Acno = AcNo
                        .ClgDate = TrnDate
                        .BankCode = BankCode
                        .ClgBranchCode = ClgBranch
                        .Particulars = Particulars
                        .VoucherNumber = VoucherNumber
                        .Amount = Amount
                        .ChequeDate = ChequeDate
                        .ChequeNo = ChequeNumber
                        If lngOperatorId > 0 Then
                            .Operator_Renamed = lngOperatorId
                        Else
                            .Operator_Renamed = Operator_Renamed
                        End If
                        .Supervisor = Supervisor
                        .Reason1 = ReasonCode
                        .Authorised = 1   'Approval Status
                        ' The charges stored are the amounts actually levied, not the computed
                        ' ones.
                        .ReturnCharges = vrChargesReceivable

                        'Return Info for correcting Service Charges
                        .ReturnPattern = ReturnPattern
                        .ReturnSubPattern = ReturnSubPattern
                        .CurrencyCode = CurrencyCode
                        .CurrencyAmount = CurrencyAmount
                        .CurrencyRate = CurrencyRate

                        'Postage
                        .PostagePattern = strPostageReturnPattern
                        .PostageSubPattern = strPostageReturnSubPattern
                        .ReturnPostage = vrPostageChargesReceivable
                        .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                    End With

                    ' One customer alert is raised for each returned cheque, using the loaded
                    ' cheque number, amount and account.
                    Call New CBSData.dCustomerAlerts().GenerateOutwardClgReturnAlerts(ChequeNumber, Amount, AcNo, AuthorisationNode, Supervisor)

                End If

                ' After the last item the batch total is credited to GL once. A short last item
                ' instead reaches the same posting through the early exit above.
                If lItemIndex = UBound(VrLocalInfo) Then
                    CorrUpdateSuccess = DailyInsForGLCrTotalClgAmt_Return(vrTotValLcp, lngOperatorId)
                End If
            Next

            PostReturnMarking = CorrUpdateSuccess
            bParameters = Nothing
            oBICC = Nothing
            oBIBC = Nothing

        Catch exc As Exception
            ' The exception is wrapped with the function and module names before being rethrown to
            ' the caller.
            Throw LANVOVEXError(exc, ThisFunction, g_modName)

        Finally
            oAlert = Nothing
            oBankParams = Nothing
            oCustCellDetails = Nothing
        End Try

    End Function

#End Region


End Class
