' Business-layer routines for clearing transactions. They cover outward-return charges, interest
' recovery postings on loan accounts, and saving system-generated daily transactions. The charge
' helpers work as a set: one checks whether an account can bear a charge, one records a pending
' charge when it cannot, and one writes a service-tax log row for each record held in the
' class-level ServiceTaxVouchInfo string. GenerateInterestRecPayVoucher applies a collected amount
' across overdue components in a fixed order, then updates the account master, the loan details
' and the caller's row. Every routine rethrows failures through LANVOVEXError, tagged with its own
' name and g_modName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums.EnumCharges
Imports Solroza.Banking.CBS.CBSData
Partial Public Class uCleringTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Writes one service-tax log row for each record in ServiceTaxVouchInfo. Every row gets the
    ''' same branch, reference date, reference number, amount, party account, terminal and operator.
    ''' Only the six charge fields vary from record to record. Nothing in the body assigns the
    ''' function result.
    ''' </summary>
    Private Function ApplyServiceTaxLog(ByVal pUpdateMode As DataUpdateEnum, ByVal pBranchId As Integer, ByVal pAcno As Double, ByRef pAmount As Decimal, ByVal pAuto As Integer, ByVal pRefDate As Object, ByVal pNode As Integer, ByVal pOpr As Integer) As Boolean
        Dim I As Short
        Dim ChgArr As Object
        Dim TempArr As Object
        Dim objSTApplyLog As New bSTaxApplyLog
        Dim objSTaxApplyLeg As New dSTaxApplyLog
        Try
            objSTApplyLog = New bSTaxApplyLog
            ' Records are separated by "|" and fields by "^", in this order: charges type, pattern
            ' number, tax code, charges, ledger code, and P&L account.
            TempArr = Split(ServiceTaxVouchInfo, "|")
            ' The trailing "|" leaves an empty last element, so a final record without it is
            ' skipped. A record with fewer than six fields raises an index error, rethrown through
            ' LANVOVEXError.
            For I = 0 To UBound(TempArr) - 1 'Last Array is Empty
                ChgArr = Split(TempArr(I), "^")
                ' One log object is reused for every record. Each pass overwrites all of its
                ' fields before InsertUpdateRecord(1), so no value carries over from the previous
                ' record.
                With objSTApplyLog
                    .BranchCode = pBranchId
                    .RefDate = pRefDate
                    .RefNo = pAuto
                    .Amount = pAmount
                    ' Val turns a non-numeric field into 0 instead of raising. Charges, by
                    ' contrast, is assigned the raw field text.
                    .ChargesType = Val(ChgArr(0))
                    .PatternNo = Val(ChgArr(1))
                    .TaxCode = Val(ChgArr(2))
                    .Charges = ChgArr(3)
                    .LedgerCode = Val(ChgArr(4))
                    .PLAcNo = Val(ChgArr(5))
                    .PartyAcno = pAcno
                    .TerminalID = pNode
                    .OprRunDate = Now
                    .OprUserId = pOpr
                    .InsertUpdateRecord(1)
                End With
            Next
            objSTaxApplyLeg = Nothing
            objSTApplyLog = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyServiceTaxLog", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Decides whether the account can bear a charge of pChgAmt. It returns the usable balance
    ''' through crAvailBal and any reason text through sOutAcMsg, with each message ending in "|" so
    ''' the caller can split them. It returns True only when the account exists and the usable
    ''' balance covers the charge.
    ''' </summary>
    Private Function BalanceAvailForOutRtnChg(ByVal pAcno As Object, ByRef sOutAcMsg As Object, ByVal pChgAmt As Object, ByRef crAvailBal As Decimal) As Boolean
        Dim ObjBankParam As bBankParameters
        Dim mOK As Boolean
        Dim obj As bAccounts
        Try
            mOK = False
            obj = New bAccounts
            ' If the account cannot be loaded, sOutAcMsg is replaced rather than appended to, and
            ' crAvailBal is left as the caller passed it.
            mOK = obj.GetRecord(pAcno, Nothing, 0, 0.0F, True, True)
            If mOK = False Then
                sOutAcMsg = GetBusinessMessage(BusinessResource.TransResource, "Trn0527") & "|"
                Return False
            End If
            With obj.AccountMaster
                ' Example: clear 500, flexi 0, drawing power 200 and freeze 100 give 600 usable.
                ' The result is floored at 0 on the next line, so an overdrawn account never
                ' reports a negative balance.
                crAvailBal = .ClearBalance + .FlexiBalance + .DrawingPower - .FreezingAmount
                If crAvailBal < 0 Then crAvailBal = 0
                If crAvailBal < pChgAmt Then
                    ObjBankParam = New bBankParameters
                    ' When the bank parameter is set, a balance too small for the whole charge
                    ' counts as nothing available. The caller then sees 0 usable, and the
                    ' shortfall in the message becomes the full charge.
                    If ObjBankParam.CheckBalanceForPendingCharges() = True Then crAvailBal = 0
                    ' The formatted figure is usable minus charge, so it is negative. With 600
                    ' usable and a 750 charge it is -150, or -750 if the parameter above zeroed
                    ' the balance.
                    sOutAcMsg = sOutAcMsg & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0528"), crAvailBal - pChgAmt) & "|"
                    Return False
                End If
            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "BalanceAvailForOutRtnChg", g_modName)
        Finally
            obj = Nothing
            ObjBankParam = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts a pending-charge row for a charge that could not be taken now. pChgAmt is the full
    ''' charge and pPendingAmt is the part still owed. The function returns True once the insert
    ''' call completes without an exception.
    ''' </summary>
    Private Function MarkPendingChgForOutRtnChg(ByVal pBranchId As Integer, ByVal pAcno As Double, ByVal pTrnDate As Object, ByVal pPLAc As Double, ByVal pChgAmt As Decimal, ByVal pChargesNo As ChargesEnum, ByVal pChgDate As Object, ByVal pEntryNode As Integer, ByVal pPendingAmt As Decimal, ByVal pOpr As Integer, ByVal pSpr As Integer) As Boolean
        Dim obj As New bPendingCharges
        Try
            obj = New bPendingCharges
            With obj
                .Acno = pAcno
                .BranchCode = pBranchId
                .PLAcNo = pPLAc
                .Amount = pChgAmt
                .ChargesNo = pChargesNo
                .ChargesDate = pChgDate
                .EntryNode = pEntryNode
                .PendingAmount = pPendingAmt
                .OperatorID = pOpr
                .Supervisor = pSpr
                ' The transaction type is always outward-clearing transfer, whatever the caller's
                ' context.
                .TrnType = TransactionTypeEnum.TransferOutClearing
                .InsertUpdateRecord(1)
            End With
            obj = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkPendingChgForOutRtnChg", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Thin pass-through to the data layer. It returns that layer's result, or False if the result
    ''' was never obtained, and rethrows any exception wrapped.
    ''' </summary>
    Public Function UpdateDailyAutoForSlipBooking(ByVal ClgAuto As Integer, ByVal mClgTrnDate As Object, ByVal mDailyAuto As Integer, ByVal mDailyTrnDate As Object, ByVal mBranchCode As Integer) As Boolean
        Dim objData As dClearingTransactions
        Dim mOK As Boolean
        mOK = False
        Try
            objData = New dClearingTransactions
            mOK = objData.UpdateDailyAutoForSlipBooking(ClgAuto, mClgTrnDate, mDailyAuto, mDailyTrnDate, mBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDailyAutoForSlipBooking", g_modName)
        End Try
        Return mOK
    End Function

    ''' <summary>
    ''' Spends rsLoan("Amount") across the account's overdue components, posting a voucher for each
    ''' part taken. It then lowers the matching balances on the account master and, for loan
    ''' accounts, shifts them from silent to due and adjusts the recovery columns of rsLoan.
    ''' decCurrentInt and decExCurrentInt are the current-period portions already included in
    ''' InterestInd7 and PenalInterestInd7. Nothing in the body assigns the function result.
    ''' </summary>
    Public Function GenerateInterestRecPayVoucher(ByRef rsLoan As DataRow, Optional ByVal decCurrentInt As Decimal = 0, Optional ByVal decExCurrentInt As Decimal = 0) As Boolean
        Dim lRecPayAmt As Decimal
        Dim lblnAmtForCharges As Decimal, lblnAmtForPenal As Decimal
        Dim lblnAmtForCom As Decimal, lblnAmtForPenalInt As Decimal, lblnAmtForInsurance As Decimal, lblnAmtForNPAInt As Decimal
        Dim lCurIntPayacno As Double, lCurIntGLAcno As Double, lCurIntRecAcno As Double, lRecableChargesAcno As Double, lPaybleChargesAcno As Double, lChargesAcno As Double, lPayPenalInterestAcno As Double, lPenalInterestGLAcno As Double, lRecNPAIntAcno As Double, lPayNPAIntAcno As Double, lRecInsuranceAcno As Double, lPayInsuranceAcno As Double
        Dim objDailyTrn As bDailyTransactions
        Dim aCharges As Decimal, ePenal As Decimal, iCharges As Decimal, Com As Decimal, dInts As Decimal, NPAInts As Decimal
        Dim LoanAmount As Decimal
        Dim bFlgDrRecPay As Boolean
        Dim objLoanPara As dLoanAccountTypePara = Nothing
        Dim Obj As bAccounts, ObjAcType As bAccountType
        Dim objLoanDetails As bLoanDetails

        Try
            LoanAmount = rsLoan.Item("Amount")
            ' Early exits skip all postings and updates. These happen for a zero amount, an
            ' unknown account, non-simple interest, a building-society account with NPA code above
            ' 4, a missing account-type record, or a type that does not generate these vouchers.
            If LoanAmount = 0 Then Exit Function
            Obj = New bAccounts
            ObjAcType = New bAccountType
            If Obj.GetRecord(rsLoan.Item("Acno"), Nothing, 0, 0.0F, True, True) = False Then Exit Function
            If Obj.AccountMaster.InterestIndDr <> IntIndDrEnum.SimpleInterest Then Exit Function
            If GetBankNature = BankNatureEnum.BuildingSocietyBank And Obj.AccountMaster.NPACode > 4 Then Exit Function

            objLoanPara = New dLoanAccountTypePara
            ' Picks the voucher builder used at every step below: subGenVoucherFORAB when the
            ' receivable is debited to the party, otherwise subGenVoucher.
            bFlgDrRecPay = objLoanPara.IsReceivablePartyDebit(Obj.AcType, Obj.CurrencyCode)

            If ObjAcType.GetRecord(Obj.AcType, Obj.CurrencyCode) = True Then
                lCurIntPayacno = ObjAcType.InterestPayableAccount
                lCurIntGLAcno = ObjAcType.InterestReceivableGLAcno
                lCurIntRecAcno = ObjAcType.InterestReceivedAccount

                lRecableChargesAcno = ObjAcType.ChargesReceivableAcno
                lPaybleChargesAcno = ObjAcType.ChargesPayableAcno
                lChargesAcno = ObjAcType.ChargeReceivedAccount

                lRecNPAIntAcno = ObjAcType.NPAReceivable
                lPayNPAIntAcno = ObjAcType.NPAPayable

                lRecInsuranceAcno = ObjAcType.InsuranceChgReceivableAcno
                lPayInsuranceAcno = ObjAcType.InsuranceChgPaybleAcno

                lPayPenalInterestAcno = ObjAcType.PenalIntPayableAccount
                lPenalInterestGLAcno = ObjAcType.PenalIntReceivableGLAcno
            Else
                Exit Function
            End If
            If ObjAcType.GenerateInt7RecPayVch = False Then Exit Function
            ' Keeps the original amount, because LoanAmount is consumed step by step.
            lRecPayAmt = LoanAmount

            ' Steps run in this order: unrecovered charges, insurance, earlier penal, earlier
            ' interest, current penal (Com), current interest (dInts), then NPA interest. Example:
            ' amount 1000, charges 100, no insurance, penal 50 with decExCurrentInt 20, interest
            ' 400 with decCurrentInt 150, and NPA 500. This gives 100, 30, 250, 20, 150, then 450
            ' of NPA, leaving nothing. When the remainder equals the due exactly, the else branch
            ' takes it all and ends the run.
            If LoanAmount <> 0 And Obj.AccountMaster.UnrecoverCharg <> 0 Then
                If LoanAmount > Math.Abs(Obj.AccountMaster.UnrecoverCharg) Then
                    aCharges = Math.Abs(Obj.AccountMaster.UnrecoverCharg)
                    ' The signed due is subtracted, while the absolute value is recorded as taken.
                    ' The two only differ when the stored due is negative.
                    LoanAmount = LoanAmount - Obj.AccountMaster.UnrecoverCharg
                Else
                    aCharges = LoanAmount
                    LoanAmount = 0
                End If
                ' A voucher is posted only when the needed accounts are configured and something
                ' was taken. The balance reductions further down happen either way.
                If lChargesAcno > 0 And lRecableChargesAcno > 0 And aCharges > 0 Then
                    If bFlgDrRecPay = True Then
                        subGenVoucherFORAB(rsLoan, lPaybleChargesAcno, lRecableChargesAcno, lChargesAcno, aCharges, VouchersEnum.CollectCharges, Operator_Renamed, ObjAcType.BaseType, False, "", False, bFlgDrRecPay)
                    Else
                        subGenVoucher(objDailyTrn, lPaybleChargesAcno, lRecableChargesAcno, lChargesAcno, aCharges, VouchersEnum.CollectCharges, rsLoan, ObjAcType.BaseType)
                    End If
                End If
            End If
            'Code Inserted on 22-06-2007
            If LoanAmount <> 0 And Obj.AccountMaster.InsuranceChg <> 0 Then
                If LoanAmount > Math.Abs(Obj.AccountMaster.InsuranceChg) Then
                    lblnAmtForInsurance = Math.Abs(Obj.AccountMaster.InsuranceChg)
                    LoanAmount = LoanAmount - Obj.AccountMaster.InsuranceChg
                Else
                    lblnAmtForInsurance = LoanAmount
                    LoanAmount = 0
                End If
                If lChargesAcno > 0 And lRecInsuranceAcno > 0 And lblnAmtForInsurance > 0 Then
                    If bFlgDrRecPay = True Then
                        subGenVoucherFORAB(rsLoan, lPayInsuranceAcno, lRecInsuranceAcno, lChargesAcno, lblnAmtForInsurance, VouchersEnum.CollectInsurance, Operator_Renamed, ObjAcType.BaseType, False, "", False, bFlgDrRecPay)
                    Else
                        subGenVoucher(objDailyTrn, lPayInsuranceAcno, lRecInsuranceAcno, lChargesAcno, lblnAmtForInsurance, VouchersEnum.CollectInsurance, rsLoan, ObjAcType.BaseType)
                    End If
                End If
            End If

            ' Only the penal beyond the current portion is taken here. The current portion is
            ' collected later as Com under a different voucher type.
            If LoanAmount <> 0 And (Obj.AccountMaster.PenalInterestInd7 - decExCurrentInt) <> 0 Then
                If LoanAmount > Math.Abs(Obj.AccountMaster.PenalInterestInd7 - decExCurrentInt) Then
                    ePenal = Math.Abs(Obj.AccountMaster.PenalInterestInd7 - decExCurrentInt)
                    LoanAmount = LoanAmount - (Obj.AccountMaster.PenalInterestInd7 - decExCurrentInt)
                Else
                    ePenal = LoanAmount
                    LoanAmount = 0
                End If
                If lCurIntPayacno > 0 And lCurIntGLAcno > 0 And lCurIntRecAcno > 0 And ePenal > 0 Then
                    If lPayPenalInterestAcno > 0 And lPenalInterestGLAcno > 0 And lCurIntRecAcno > 0 And ePenal > 0 Then
                        If bFlgDrRecPay = True Then
                            subGenVoucherFORAB(rsLoan, lPayPenalInterestAcno, lPenalInterestGLAcno, lCurIntRecAcno, ePenal, VouchersEnum.Int7PenalIntColl, Operator_Renamed, ObjAcType.BaseType, False, "", False, bFlgDrRecPay)
                        Else
                            subGenVoucher(objDailyTrn, lPayPenalInterestAcno, lPenalInterestGLAcno, lCurIntRecAcno, ePenal, VouchersEnum.Int7PenalIntColl, rsLoan, ObjAcType.BaseType)
                        End If
                    End If
                End If
            End If

            ' Same split for interest: the part beyond decCurrentInt is taken here as iCharges,
            ' and the current part is taken later as dInts.
            If LoanAmount <> 0 And (Obj.AccountMaster.InterestInd7 - decCurrentInt) <> 0 Then
                If LoanAmount > Math.Abs(Obj.AccountMaster.InterestInd7 - decCurrentInt) Then
                    iCharges = Math.Abs(Obj.AccountMaster.InterestInd7 - decCurrentInt)
                    LoanAmount = LoanAmount - (Obj.AccountMaster.InterestInd7 - decCurrentInt)
                Else
                    iCharges = LoanAmount
                    LoanAmount = 0
                End If
                If lCurIntPayacno > 0 And lCurIntGLAcno > 0 And lCurIntRecAcno > 0 And iCharges > 0 Then
                    If bFlgDrRecPay = True Then
                        subGenVoucherFORAB(rsLoan, lCurIntPayacno, lCurIntGLAcno, lCurIntRecAcno, iCharges, VouchersEnum.Int7IntColl, Operator_Renamed, ObjAcType.BaseType, False, "", False, bFlgDrRecPay)
                    Else
                        subGenVoucher(objDailyTrn, lCurIntPayacno, lCurIntGLAcno, lCurIntRecAcno, iCharges, VouchersEnum.Int7IntColl, rsLoan, ObjAcType.BaseType)
                    End If
                End If
            End If

            ' Uses the same penal accounts as the earlier penal step but posts as
            ' PenalIntCollection.
            If LoanAmount <> 0 And decExCurrentInt <> 0 Then
                If LoanAmount > Math.Abs(decExCurrentInt) Then
                    Com = (Math.Abs(decExCurrentInt))
                    LoanAmount = LoanAmount - (decExCurrentInt)
                Else
                    Com = LoanAmount
                    LoanAmount = 0
                End If
                If lPayPenalInterestAcno > 0 And lPenalInterestGLAcno > 0 And lCurIntRecAcno > 0 And Com > 0 Then
                    If bFlgDrRecPay = True Then
                        subGenVoucherFORAB(rsLoan, lPayPenalInterestAcno, lPenalInterestGLAcno, lCurIntRecAcno, Com, VouchersEnum.PenalIntCollection, Operator_Renamed, ObjAcType.BaseType, False, "", False, bFlgDrRecPay)
                    Else
                        subGenVoucher(objDailyTrn, lPayPenalInterestAcno, lPenalInterestGLAcno, lCurIntRecAcno, Com, VouchersEnum.PenalIntCollection, rsLoan, ObjAcType.BaseType)
                    End If
                End If
            End If

            ' Uses the same interest accounts as the earlier interest step but posts as
            ' Int30IntColl.
            If LoanAmount <> 0 And decCurrentInt <> 0 Then
                If LoanAmount > Math.Abs(decCurrentInt) Then
                    dInts = (Math.Abs(decCurrentInt))
                    LoanAmount = LoanAmount - (decCurrentInt)
                Else
                    dInts = LoanAmount
                    LoanAmount = 0
                End If
                If lCurIntPayacno > 0 And lCurIntGLAcno > 0 And lCurIntRecAcno > 0 And dInts > 0 Then
                    If bFlgDrRecPay = True Then
                        subGenVoucherFORAB(rsLoan, lCurIntPayacno, lCurIntGLAcno, lCurIntRecAcno, dInts, VouchersEnum.Int30IntColl, Operator_Renamed, ObjAcType.BaseType, False, "", False, bFlgDrRecPay)
                    Else
                        subGenVoucher(objDailyTrn, lCurIntPayacno, lCurIntGLAcno, lCurIntRecAcno, dInts, VouchersEnum.Int30IntColl, rsLoan, ObjAcType.BaseType)
                    End If
                End If
            End If

            ' NPA interest is the last step and gets whatever remains.
            If LoanAmount <> 0 And Obj.AccountMaster.NPAInterest <> 0 Then
                If LoanAmount > Math.Abs(Obj.AccountMaster.NPAInterest) Then
                    NPAInts = Math.Abs(Obj.AccountMaster.NPAInterest)
                    LoanAmount = LoanAmount - Obj.AccountMaster.NPAInterest
                Else
                    NPAInts = LoanAmount
                    LoanAmount = 0
                End If
                If lCurIntRecAcno > 0 And lRecNPAIntAcno > 0 And lPayNPAIntAcno > 0 And NPAInts > 0 Then
                    If bFlgDrRecPay = True Then
                        subGenVoucherFORAB(rsLoan, lPayNPAIntAcno, lRecNPAIntAcno, lCurIntRecAcno, NPAInts, VouchersEnum.NpaIntCollection, Operator_Renamed, ObjAcType.BaseType, False, "", False, bFlgDrRecPay)
                    Else
                        subGenVoucher(objDailyTrn, lPayNPAIntAcno, lRecNPAIntAcno, lCurIntRecAcno, NPAInts, VouchersEnum.NpaIntCollection, rsLoan, ObjAcType.BaseType)
                    End If
                End If
            End If

            ' The master is read again before the subtractions, so they apply to the values stored
            ' at this point rather than the ones loaded at the start. With the example above,
            ' penal 50 - 30 - 20 and interest 400 - 250 - 150 both come to 0.
            If Obj.AccountMaster.GetRecord(rsLoan.Item("acno"), True) Then
                With Obj
                    If lRecPayAmt <> 0 Then
                        If .AccountMaster.PenalInterestInd7 <> 0 Then
                            .AccountMaster.PenalInterestInd7 = .AccountMaster.PenalInterestInd7 - ePenal - Com
                        End If
                        If .AccountMaster.InterestInd7 <> 0 Then
                            .AccountMaster.InterestInd7 = .AccountMaster.InterestInd7 - (iCharges) - (dInts)
                        End If

                        If Not .AccountMaster.UnrecoverCharg = 0 Then
                            .AccountMaster.UnrecoverCharg = .AccountMaster.UnrecoverCharg - (aCharges)
                        End If
                        'Code Inserted on 22-06-2007
                        If Not .AccountMaster.InsuranceChg = 0 Then
                            .AccountMaster.InsuranceChg = .AccountMaster.InsuranceChg - (lblnAmtForInsurance)
                        End If

                        If Not .AccountMaster.NPAInterest = 0 Then
                            .AccountMaster.NPAInterest = .AccountMaster.NPAInterest - NPAInts
                        End If
                        ' A single write saves every reduced balance together.
                        .AccountMaster.InsertUpdateRecord(2)
                    End If
                End With
            End If

            If ObjAcType.BaseType = BaseTypeEnum.LoanAccounts Then
                objLoanDetails = New bLoanDetails
                If objLoanDetails.GetRecord(Obj.AccountMaster.Acno) Then
                    ' The amounts taken move from the silent buckets to the due buckets, so each
                    ' pair's total stays the same.
                    objLoanDetails.DueSilentCharges = objLoanDetails.DueSilentCharges - aCharges
                    objLoanDetails.DueSilentInterest = objLoanDetails.DueSilentInterest - (iCharges) - (dInts)
                    objLoanDetails.DueSilentPenal = objLoanDetails.DueSilentPenal - ePenal - Com

                    objLoanDetails.DueCharges = objLoanDetails.DueCharges + aCharges
                    objLoanDetails.DueInterest = objLoanDetails.DueInterest + (iCharges) + (dInts)
                    objLoanDetails.DuePenal = objLoanDetails.DuePenal + ePenal + Com

                    ' Uses the Com and dInts actually taken, and leaves NPA interest out.
                    lblnAmtForCom = ePenal + iCharges + aCharges + lblnAmtForInsurance + dInts + Com

                    ' The lblnAmtFor names do not match their columns. lblnAmtForPenalInt holds
                    ' LoanRecPrinciple, lblnAmtForCharges holds LoanRecInterest, and
                    ' lblnAmtForNPAInt holds LoanRecCharges. A DBNull value reads as 0.
                    lblnAmtForPenalInt = IIf(IsDBNull(rsLoan.Item("LoanRecPrinciple")), 0, rsLoan.Item("LoanRecPrinciple"))
                    lblnAmtForCharges = IIf(IsDBNull(rsLoan.Item("LoanRecInterest")), 0, rsLoan.Item("LoanRecInterest"))
                    lblnAmtForPenal = IIf(IsDBNull(rsLoan.Item("LoanRecPenal")), 0, rsLoan.Item("LoanRecPenal"))
                    lblnAmtForNPAInt = IIf(IsDBNull(rsLoan.Item("LoanRecCharges")), 0, rsLoan.Item("LoanRecCharges"))

                    ' The total taken is used up against the recovery columns in the order
                    ' charges, penal, interest. Example: 300 taken against charges 50, penal 100
                    ' and interest 400 leaves charges 0, penal 0 and interest 250, with nothing
                    ' left for principal.
                    If lblnAmtForCom > 0 Then
                        If lblnAmtForNPAInt > 0 And lblnAmtForNPAInt <= lblnAmtForCom Then
                            lblnAmtForCom = lblnAmtForCom - lblnAmtForNPAInt
                            rsLoan.Item("LoanRecCharges") = 0
                        ElseIf lblnAmtForNPAInt > 0 And lblnAmtForNPAInt > lblnAmtForCom Then
                            rsLoan.Item("LoanRecCharges") = lblnAmtForNPAInt - lblnAmtForCom
                            lblnAmtForCom = 0
                        End If
                    End If
                    If lblnAmtForCom > 0 Then
                        If lblnAmtForPenal > 0 And lblnAmtForPenal <= lblnAmtForCom Then
                            lblnAmtForCom = lblnAmtForCom - lblnAmtForPenal
                            rsLoan.Item("LoanRecPenal") = 0
                        ElseIf lblnAmtForPenal > 0 And lblnAmtForPenal > lblnAmtForCom Then
                            rsLoan.Item("LoanRecPenal") = lblnAmtForPenal - lblnAmtForCom
                            lblnAmtForCom = 0
                        End If
                    End If
                    If lblnAmtForCom > 0 Then
                        If lblnAmtForCharges > 0 And lblnAmtForCharges <= lblnAmtForCom Then
                            lblnAmtForCom = lblnAmtForCom - lblnAmtForCharges
                            rsLoan.Item("LoanRecInterest") = 0
                        ElseIf lblnAmtForCharges > 0 And lblnAmtForCharges > lblnAmtForCom Then
                            rsLoan.Item("LoanRecInterest") = lblnAmtForCharges - lblnAmtForCom
                            lblnAmtForCom = 0
                        End If
                    End If
                    ' A positive principal no larger than the step becomes 0; otherwise the step
                    ' is subtracted. This branch reads rsLoan directly, after setting a DBNull
                    ' principal to 0.
                    If GetBankNature = BankNatureEnum.BuildingSocietyBank Then
                        If IsDBNull(rsLoan("LoanRecPrinciple")) Then rsLoan("LoanRecPrinciple") = 0
                        ' Example: principal 100 with ePenal 30, iCharges 250 and decExCurrentInt
                        ' 20 goes 70, then 0, then 0 - 20 = -20. The final step subtracts the
                        ' argument decExCurrentInt rather than Com.
                        If ((rsLoan("LoanRecPrinciple") > 0) And (rsLoan("LoanRecPrinciple") <= ePenal)) Then
                            rsLoan("LoanRecPrinciple") = 0
                        Else
                            rsLoan("LoanRecPrinciple") = rsLoan("LoanRecPrinciple") - ePenal
                        End If
                        If ((rsLoan("LoanRecPrinciple") > 0) And (rsLoan("LoanRecPrinciple") <= iCharges)) Then
                            rsLoan("LoanRecPrinciple") = 0
                        Else
                            rsLoan("LoanRecPrinciple") = rsLoan("LoanRecPrinciple") - iCharges
                        End If
                        If ((rsLoan("LoanRecPrinciple") > 0) And rsLoan("LoanRecPrinciple") <= decExCurrentInt) Then
                            rsLoan("LoanRecPrinciple") = 0
                        Else
                            rsLoan("LoanRecPrinciple") = rsLoan("LoanRecPrinciple") - decExCurrentInt
                        End If
                    Else
                        ' Whatever total remains after the three columns reduces the recovery
                        ' principal, but it never goes below 0 in this branch.
                        If lblnAmtForCom > 0 Then
                            If lblnAmtForPenalInt > 0 And lblnAmtForPenalInt <= lblnAmtForCom Then
                                lblnAmtForCom = lblnAmtForCom - lblnAmtForPenalInt
                                rsLoan.Item("LoanRecPrinciple") = 0
                            ElseIf lblnAmtForPenalInt > 0 And lblnAmtForPenalInt > lblnAmtForCom Then
                                rsLoan.Item("LoanRecPrinciple") = lblnAmtForPenalInt - lblnAmtForCom
                                lblnAmtForCom = 0
                            End If
                        End If
                    End If
                    ' These use the values read before the reductions above. The three columns
                    ' therefore end as their earlier values plus the amounts taken, and of all the
                    ' reductions only the one to LoanRecPrinciple remains in rsLoan.
                    rsLoan.Item("LoanRecInterest") = lblnAmtForCharges + iCharges + dInts
                    rsLoan.Item("LoanRecPenal") = lblnAmtForPenal + ePenal + Com
                    rsLoan.Item("LoanRecCharges") = lblnAmtForNPAInt + aCharges
                    objLoanDetails.InsertUpdateRecord(2)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateInterestRecPayVoucher", g_modName)
        Finally
            Obj = Nothing
            ObjAcType = Nothing
            objDailyTrn = Nothing
            objLoanDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fills in the system fields of a caller-prepared daily transaction and inserts it. Nothing in
    ''' the body assigns the function result. On a failed insert it appends the object's ErrorStr to
    ''' the class-level ErrorStr.
    ''' </summary>
    Private Function sSaveDailyTrn(ByVal objDailyTrans As bDailyTransactions) As Boolean
        Try
            If objDailyTrans Is Nothing Then objDailyTrans = New bDailyTransactions
            With objDailyTrans
                ' TrnAuto 0 lets the insert assign the number. The row is stamped as authorised
                ' and system-generated at the current time.
                .TrnAuto = 0
                .EntryTime = Now
                .AuthorisationTime = Now
                .Authorised = 1
                .SystemGenerated = 1
                .DenominationFlag = 0
                .TrnProcessType = TransProcessEnum.GeneralTransaction
                ' A zero-amount transaction is never inserted and leaves ErrorStr unchanged.
                If .Amount <> 0 Then
                    If .InsertUpdateRecord(1) = True Then Exit Function
                    ErrorStr = ErrorStr & .ErrorStr
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sSaveDailyTrn", g_modName)
        Finally
            ' This clears only the local parameter. The caller's reference to the object is
            ' unaffected, because the parameter is passed ByVal.
            objDailyTrans = Nothing
        End Try
    End Function


End Class
