' Decides whether tax is deducted at source on a deposit's interest, and posts the general-ledger
' vouchers for interest provision, provision reversal, interest receipt and cumulative paid
' transfers. Each posting method fills one bDailyTransactions object field by field and inserts
' it. For a paired entry it reuses the same object for the second leg, so the date, branch and
' amount carry over unless they are reassigned. All posting methods read GL account numbers from
' objAcType and stamp entries with WorkingDate, Operator_Renamed and the shared vlngDailyScrollId,
' so that class state must be set before any posting call. Each posting method returns without
' posting when PartyEffect is False or the amount is zero. PostForCummPaidApply fills the shared
' vlngTDBatchNumber from its first insert, and PostForApply stamps entries with that same field.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Math
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSDataAccess
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.CBSUtilityFunction
Imports Solroza.Banking.CBS.Utility
Partial Public Class bFDInteresEVBEFEN

    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed with the method name to LANVOVEXError, so every rethrown error carries
    ''' its source.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bFDInteresEVBEFEN"
    ''' <summary>
    ''' Loads the deposit row and the tax pattern for its ITCode as of IntDate, then decides TDS in
    ''' three stages: over the pattern's limit, or else a group check when a deposit number is
    ''' given, and finally a customer exemption that can cancel either. pRetRate is written only
    ''' when TDS applies. For example, with a limit of 10000 and a rate of 10, a total of 12000
    ''' returns True and a rate of 10. A total of 8000 with pDepositNumber 0 returns False.
    ''' </summary>
    Public Function IsTDSApplicable(ByVal pAcNo As Double, ByVal pTotalFiscalAmt As Decimal, ByRef pRetRate As Single, Optional ByVal pDepositNumber As Short = 0, Optional ByVal mIsForNewAc As Boolean = False, Optional ByRef mApplicableAmt As Decimal = 0) As Boolean
        Try
            Dim objITaxPattern As bITaxPattern
            Dim objTDS As bTDSExemption
            Dim objDeposit As New dDepositmaster
            Dim vblnIsTDSApplicable As Boolean
            Dim vscheme As Integer
            vblnIsTDSApplicable = False
            objITaxPattern = New bITaxPattern
            objTDS = New bTDSExemption
            ' Check for Product Code Here
            Dim rsDepositmaster As DataTable
            vscheme = Mid(pAcNo, 5, 3)
            ' Only the first returned row is used. With no rows, nothing below sets the flag, the
            ' exemption check is skipped and False is returned.
            rsDepositmaster = objDeposit.GetValidDataForTDS(pAcNo, 0, False, 0)
            If rsDepositmaster.Rows.Count > 0 Then
                ' When no pattern is found for the ITCode on IntDate, the flag stays False and
                ' mApplicableAmt keeps its incoming value.
                If (objITaxPattern.GetRecordByDateCondition(rsDepositmaster.Rows(0)("ITCode"), IntDate)) Then
                    ' The limit is handed back even when TDS ends up not applicable, so callers
                    ' always see the threshold that was tested.
                    mApplicableAmt = objITaxPattern.Limit
                    ' VB's And evaluates both sides. A zero rate means no TDS at any amount,
                    ' because it goes straight to the Else branch.
                    If Not (IsDBNull(objITaxPattern.ITAXRate)) And (objITaxPattern.ITAXRate <> 0) Then
                        If Not IsDBNull(objITaxPattern.Limit) Then
                            ' The comparison is strict, so a total exactly equal to the limit is
                            ' not taxed here and falls through to the group check.
                            If (pTotalFiscalAmt > objITaxPattern.Limit) Then
                                vblnIsTDSApplicable = True
                                pRetRate = objITaxPattern.ITAXRate
                            Else
                                ' Check TDS Group Here
                                If (pDepositNumber <> 0) Then
                                    ' Existing deposits are judged by IsValidForTDSCalculation and
                                    ' new ones by IsValidTDScalcForNewAc. Both get the same
                                    ' customer number, fiscal total, limit and TDSGroup, and a
                                    ' True result applies the pattern's rate.
                                    If (mIsForNewAc = False) Then
                                        If (Me.IsValidForTDSCalculation(pAcNo, pDepositNumber, rsDepositmaster.Rows(0)("CustomerNumber"), pTotalFiscalAmt, objITaxPattern.Limit, rsDepositmaster.Rows(0)("TDSGroup"))) Then
                                            vblnIsTDSApplicable = True
                                            pRetRate = objITaxPattern.ITAXRate
                                        End If
                                    Else
                                        If (Me.IsValidTDScalcForNewAc(pAcNo, pDepositNumber, rsDepositmaster.Rows(0)("CustomerNumber"), pTotalFiscalAmt, objITaxPattern.Limit, rsDepositmaster.Rows(0)("TDSGroup"))) Then
                                            vblnIsTDSApplicable = True
                                            pRetRate = objITaxPattern.ITAXRate
                                        End If

                                    End If

                                End If

                            End If
                        End If
                    Else
                        vblnIsTDSApplicable = False
                    End If
                End If
            End If

            ' TDS Exemption Check
            If vblnIsTDSApplicable = True Then
                'If it is Exempted
                If objTDS.GetRecord(rsDepositmaster.Rows(0)("CustomerNumber")) Then
                    vblnIsTDSApplicable = False
                End If
            End If


            objITaxPattern = Nothing
            objTDS = Nothing
            objDeposit = Nothing
            rsDepositmaster = Nothing
            Return vblnIsTDSApplicable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsTDSApplicable", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Posts the aggregate branch and scheme provision to objAcType.GLAccountNumber. Pass 1 credits
    ''' the new amount and pass 2 debits the old provision as a reversal. In apply mode each
    ''' successful leg gets a contra entry on InterestPaidAccount and a line in vstrVchStr. The
    ''' result is the outcome of the last insert performed.
    ''' </summary>
    Private Function PostAcForProv(ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, Optional ByVal pIsFromApplyPrg As Boolean = False, Optional ByVal pCurOldProvAmt As Decimal = 0) As Boolean
        Try
            ' Every leg is posted with deposit number 0, so these entries are not tied to a single
            ' deposit.
            Const vcnt As Integer = 0
            Dim rsDeposit As dDepositmaster
            Dim objTran As bDailyTransactions
            Dim i As Short
            Dim vIntUOB_Provision As Decimal
            Dim vintGLPaidAccount As Double
            Dim vintGLForInt As Double
            Dim vintGLPayableAccount As Double
            Dim vintPLAcNo As Double
            Dim bRevVch = False
            Dim bResult As Boolean
            objTran = New bDailyTransactions
            If PartyEffect = False Then
                Exit Function
            End If
            objTran = New bDailyTransactions
            vintGLPaidAccount = objAcType.TDSPayableGLAccount
            vintGLForInt = objAcType.InterestPaidAccount

            vintGLPayableAccount = objAcType.InterestPayableAccount
            vintPLAcNo = objAcType.GLAccountNumber
            ' A zero current amount exits before the loop. The old provision is then not reversed
            ' either, even when pCurOldProvAmt is nonzero.
            If pCurAmt = 0 Then Exit Function
            ' For example, with pCurAmt 500 and pCurOldProvAmt 300, pass 1 credits 500 and pass 2
            ' debits 300 on the GL account.
            For i = 1 To 2
                If i = 1 Then
                    vIntUOB_Provision = pCurAmt
                Else
                    vIntUOB_Provision = pCurOldProvAmt
                End If
                ' The empty Then branch skips a pass whose amount is zero, so no zero-value
                ' voucher is written.
                If vIntUOB_Provision = 0 Then
                Else
                    With objTran
                        If i = 1 Then
                            .CrDr = TransactionNatureEnum.Credit
                            .Particulars = " Agg. Interest Provision for Branch " & pBrCode & " Scheme : " & objDeposit.Scheme
                        Else
                            .CrDr = TransactionNatureEnum.Debit
                            .Particulars = " Reversal of Old Interest Provision for Branch " & pBrCode & " Scheme : " & objDeposit.Scheme

                        End If
                        .TrnType = 21
                        .AcNo = vintPLAcNo
                        .DepositNumber = vcnt
                        .TrnDate = WorkingDate
                        .Amount = vIntUOB_Provision
                        .VoucherType = VoucherTypesEnum.SystemVoucher
                        .VoucherTakenFrom = ModuleTypesEnum.InterestProcessing
                        .OperatorID = Operator_Renamed
                        .Supervisor = Operator_Renamed
                        .Authorised = True
                        .BranchCode = pBrCode
                        .SystemGenerated = True
                        .DenominationFlag = True
                        .TrnProcessType = TransProcessEnum.ExecutionThroughTrialBal
                        .ScrollID = vlngDailyScrollId

                        If pIsFromApplyPrg = True Then
                            ' In apply mode a negative new provision turns pass 1 into a debit of
                            ' its absolute value, and bRevVch makes the contra leg a credit. For
                            ' example, -200 gives Dr 200 on the GL account and Cr 200 on the
                            ' interest paid account. Because pCurAmt is overwritten with its
                            ' absolute value, this branch cannot fire again on pass 2.
                            If pCurAmt < 0 Then
                                bRevVch = True
                                pCurAmt = Abs(pCurAmt)
                                .Amount = pCurAmt
                                .CrDr = TransactionNatureEnum.Debit
                                .Particulars = " Reverse of Agg. Interest Provision for Branch " & pBrCode & " Scheme : " & objDeposit.Scheme & "Old Prov. = " & vCurOldBrSchProvAmount & " New.Prov. " & vCurBrProvision
                            End If
                        End If
                        ' This insert's result gates the contra leg below and becomes the return
                        ' value if nothing later overwrites it.
                        bResult = .InsertUpdateRecord(DataUpdateEnum.Insert)
                        If pIsFromApplyPrg = True Then
                            If .CrDr = TransactionNatureEnum.Credit Then
                                ' Builds the voucher summary one line per posted leg: account
                                ' name, account number in brackets, side and amount.
                                vstrVchStr = vstrVchStr & gAccountName(objTran.AcNo) & " (" & objTran.AcNo & ") Cr  " & .Amount & vbCrLf
                            Else
                                vstrVchStr = vstrVchStr & gAccountName(objTran.AcNo) & " (" & objTran.AcNo & ") Dr  " & .Amount & vbCrLf
                            End If

                        End If
                    End With
                    If pIsFromApplyPrg = True Then
                        If bResult = True Then
                            With objTran
                                If i = 1 Then
                                    ' The contra side is opposite to pass 1: a debit normally, and
                                    ' a credit when bRevVch marked a reversed negative provision.
                                    .CrDr = IIf(bRevVch = True, TransactionNatureEnum.Credit, TransactionNatureEnum.Debit)
                                    .Particulars = " Paid A/c - Agg. Interest Provision for Branch " & pBrCode & " Scheme : " & objDeposit.Scheme
                                Else
                                    .CrDr = TransactionNatureEnum.Credit
                                    .Particulars = " Reverse of Agg. Interest Provision for Branch " & pBrCode & " Scheme : " & objDeposit.Scheme & "Old Prov. = " & vCurOldBrSchProvAmount & " New.Prov. " & vCurBrProvision
                                End If
                                .TrnType = 21
                                .AcNo = vintGLForInt
                                .DepositNumber = vcnt
                                .TrnDate = WorkingDate
                                ' Pass 1 uses pCurAmt, already made positive on a reversal. Pass 2
                                ' uses the old provision amount.
                                .Amount = IIf(i = 1, pCurAmt, vIntUOB_Provision)
                                .VoucherType = VoucherTypesEnum.SystemVoucher
                                .VoucherTakenFrom = ModuleTypesEnum.InterestProcessing
                                .OperatorID = Operator_Renamed
                                .Supervisor = Operator_Renamed
                                .Authorised = True
                                .BranchCode = pBrCode
                                .SystemGenerated = True
                                .DenominationFlag = True
                                .TrnProcessType = TransProcessEnum.ExecutionThroughTrialBal
                                If vlngDailyScrollId <> 0 Then
                                    .ScrollID = vlngDailyScrollId
                                End If
                                bResult = .InsertUpdateRecord(DataUpdateEnum.Insert)
                                If pIsFromApplyPrg = True Then
                                    If .CrDr = TransactionNatureEnum.Debit Then
                                        vstrVchStr = vstrVchStr & gAccountName(objTran.AcNo) & " - (" & objTran.AcNo & ") Dr  " & .Amount & vbCrLf
                                    Else
                                        vstrVchStr = vstrVchStr & gAccountName(objTran.AcNo) & " - (" & objTran.AcNo & ") Cr  " & .Amount & vbCrLf
                                    End If

                                End If
                            End With
                        End If
                    End If
                End If
            Next
            ' If pass 2 was skipped as zero, this is pass 1's last insert result. Before the
            ' loop's exits it stays False.
            PostAcForProv = bResult
            objTran = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostAcForProv", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Posts one deposit's interest provision against InterestPaidAccount, tagged with objDeposit's
    ''' deposit number. With pReverseProv True (the default) it credits that account. It then debits
    ''' InterestPayableAccount for the same amount, but only if the first insert succeeded. With
    ''' pReverseProv False only the single debit is posted.
    ''' </summary>
    Private Function PostForPartyProv(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, Optional ByVal pReverseProv As Boolean = True, Optional ByVal pIsFromApplyPrg As Boolean = False) As Boolean
        Try
            Const vcnt As Integer = 0
            Dim objTran As bDailyTransactions
            Dim vIntUOB_NewProvision As Double
            Dim vIntOB_OldProvision As Double
            Dim vIntUOB_Provision As Double
            Dim vintGLPaidAccount As Double
            Dim vintGLPayableAccount As Double
            Dim vintGLForInt As Double
            Dim vintPLAcNo As Double
            Dim vintGLForProv As Double
            objTran = New bDailyTransactions
            If PartyEffect = False Then
                Exit Function
            End If
            objTran = New bDailyTransactions

            vintGLPaidAccount = objAcType.TDSPayableGLAccount
            vintGLForInt = objAcType.InterestPaidAccount
            vintGLPayableAccount = objAcType.InterestPayableAccount
            vintPLAcNo = objAcType.GLAccountNumber
            If pCurAmt = 0 Then Exit Function
            With objTran
                ' For example, reversing 150 gives Cr 150 on the interest paid account, then Dr
                ' 150 on the interest payable account.
                If pReverseProv = True Then
                    .CrDr = TransactionNatureEnum.Credit
                    .Particulars = " Reverse for Interest Provision on Int. Apply in " & objDeposit.Acno & "/" & objDeposit.DepositNumber
                Else
                    .CrDr = TransactionNatureEnum.Debit
                    .Particulars = " Interest Provision for " & vintPLAcNo & "/" & objDeposit.DepositNumber & " :" & objDeposit.ReceiptNumber
                End If
                .TrnType = 21
                .AcNo = vintGLForInt
                ' Unlike the aggregate postings, this uses the real deposit number from
                ' objDeposit, so the entry can be traced to that deposit.
                .DepositNumber = objDeposit.DepositNumber
                .TrnDate = WorkingDate
                .Amount = pCurAmt
                .VoucherType = VoucherTypesEnum.SystemVoucher
                .VoucherTakenFrom = ModuleTypesEnum.InterestProcessing
                .OperatorID = Operator_Renamed
                .Supervisor = Operator_Renamed
                .Authorised = True
                .BranchCode = pBrCode
                .SystemGenerated = True
                .DenominationFlag = True
                .TrnProcessType = TransProcessEnum.ExecutionThroughTrialBal
                If vlngDailyScrollId <> 0 Then
                    .ScrollID = vlngDailyScrollId
                End If
                If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                    ' The second leg reuses objTran and reassigns every field it relies on, so
                    ' nothing from the first leg's side or particulars leaks through.
                    If pReverseProv = True Then
                        .CrDr = TransactionNatureEnum.Debit
                        .Particulars = " Reverse for Interest Provision on Int. Apply in " & vintPLAcNo & "/" & objDeposit.DepositNumber
                        .TrnType = 21
                        .AcNo = vintGLPayableAccount
                        .DepositNumber = objDeposit.DepositNumber
                        .TrnDate = WorkingDate
                        .Amount = pCurAmt
                        .VoucherType = VoucherTypesEnum.SystemVoucher
                        .VoucherTakenFrom = ModuleTypesEnum.InterestProcessing
                        .OperatorID = Operator_Renamed
                        .Supervisor = Operator_Renamed
                        .Authorised = True
                        .BranchCode = pBrCode
                        .SystemGenerated = True
                        .DenominationFlag = True
                        .TrnProcessType = TransProcessEnum.ExecutionThroughTrialBal
                        If vlngDailyScrollId <> 0 Then
                            .ScrollID = vlngDailyScrollId
                        End If
                        .InsertUpdateRecord(DataUpdateEnum.Insert)

                    End If
                End If
            End With
            objTran = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostForPartyProv", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Posts a single credit of pCurAmt to InterestPayableAccount with deposit number 0, tagged
    ''' with the shared scroll id and TD batch number.
    ''' </summary>
    Private Function PostForApply(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, Optional ByVal pTDSPct As Single = 0, Optional ByVal pIsFromApplyPrg As Boolean = False) As Boolean
        Try

            Const vcnt As Integer = 0
            Dim objTran As bDailyTransactions
            Dim vintGLPaidAccount As Double
            Dim vintGLPayableAccount As Double
            Dim vintGLForInt As Double
            Dim vintPLAcNo As Double
            objTran = New bDailyTransactions
            If PartyEffect = False Then
                Exit Function
            End If

            objTran = New bDailyTransactions
            vintGLPaidAccount = objAcType.TDSPayableGLAccount
            vintGLForInt = objAcType.InterestPaidAccount
            vintGLPayableAccount = objAcType.InterestPayableAccount
            vintPLAcNo = objAcType.GLAccountNumber
            If pCurAmt = 0 Then Exit Function
            With objTran
                .CrDr = TransactionNatureEnum.Credit

                .TrnType = 21
                .AcNo = vintGLPayableAccount
                .DepositNumber = vcnt
                .TrnDate = WorkingDate
                .Amount = pCurAmt
                .VoucherType = VoucherTypesEnum.SystemVoucher
                .VoucherTakenFrom = ModuleTypesEnum.InterestProcessing
                .OperatorID = Operator_Renamed
                .Supervisor = Operator_Renamed
                .Authorised = True
                .BranchCode = pBrCode
                .Particulars = " Interest Receive "
                .SystemGenerated = True
                .DenominationFlag = True
                ' Scroll id and batch number are assigned even when zero. The other posting
                ' methods set them only when nonzero.
                .ScrollID = vlngDailyScrollId
                ' Uses whatever batch number the shared field holds at call time.
                ' PostForCummPaidApply fills that field from its first insert when it is zero.
                .TDBatchNumber = vlngTDBatchNumber
                'Net flow arrangement is there so we have to insert data as Offline
                .TrnProcessType = TransProcessEnum.ExecutionThroughTrialBal
                .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
            objTran = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostForApply", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' pGLPLAcNoFor picks the account: 1 gives InterestPaidAccount, 2 gives InterestPayableAccount
    ''' and 3 gives TDSPayableGLAccount. Any other value leaves AcNo as the new object holds it.
    ''' pCrDr is the caller's side code, swapped between 6 and 3 for a negative amount. In apply
    ''' mode a mirrored second leg follows a successful first insert.
    ''' </summary>
    Private Function PostForCummPaidApply(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, ByVal pCrDr As Short, ByVal pGLPLAcNoFor As Short, Optional ByVal pTDSPct As Single = 0, Optional ByVal pIsFromApplyPrg As Boolean = False) As Boolean
        Try

            Dim objTran As bDailyTransactions
            Dim vintGLPaidAccount As Double
            Dim vintGLPayableAccount As Double
            Dim vintGLForInt As Double
            Dim vintPLAcNo As Double
            objTran = New bDailyTransactions
            If PartyEffect = False Then
                Exit Function
            End If
            objTran = New bDailyTransactions
            vintGLPaidAccount = objAcType.TDSPayableGLAccount
            vintGLForInt = objAcType.InterestPaidAccount

            vintGLPayableAccount = objAcType.InterestPayableAccount
            vintPLAcNo = objAcType.GLAccountNumber


            If pCurAmt = 0 Then
                Exit Function
            End If

            With objTran
                .TrnType = 3
                If pGLPLAcNoFor = 1 Then
                    .AcNo = vintGLForInt
                    If vblnIsCalledFromDayBegin = True Then
                        ' Day-begin postings name only the source account and deposit. Other runs
                        ' also append the target account and deposit, using the mvarFrom and
                        ' mvarTo fields.
                        .Particulars = " Interest Paid for AcNo :" & mvarFromAc & "/" & mvarFromDeposit & " Day-Begin"
                    Else
                        .Particulars = " Interest Paid from AcNo :" & mvarFromAc & "/" & mvarFromDeposit & mvarToAc & "/" & mvarToDeposit
                    End If
                ElseIf pGLPLAcNoFor = 2 Then
                    .AcNo = vintGLPayableAccount
                    .Particulars = " Interest Payable for AcNo :" & pAcNo & "/" & objDeposit.DepositNumber & " from Paid Ac "
                ElseIf pGLPLAcNoFor = 3 Then
                    .AcNo = vintGLPaidAccount
                    .Particulars = " Tax Receivable for AcNo :" & objDeposit.Acno & "/" & objDeposit.DepositNumber & "Cr.To Ac" & pAcNo & " Tax Rt." & pTDSPct
                End If
                .CrDr = pCrDr
                .DepositNumber = 0
                .TrnDate = WorkingDate
                ' Only the magnitude is posted. The sign is expressed through the side swap just
                ' below.
                .Amount = Abs(pCurAmt)
                ' For a negative amount, code 6 becomes 3 and code 3 becomes 6, and the
                ' particulars are replaced with a reversal text. Other codes keep pCrDr unchanged.
                If (pCurAmt < 0) Then
                    If (pCrDr = 6) Then
                        .Particulars = " Interest Paid Reversed for AcNo :" & mvarFromAc & "/" & mvarFromDeposit
                        .CrDr = 3
                    ElseIf (pCrDr = 3) Then
                        .Particulars = " Interest Paid Reversed for AcNo :" & mvarFromAc & "/" & mvarFromDeposit
                        .CrDr = 6
                    End If

                End If
                .VoucherType = VoucherTypesEnum.SystemVoucher
                .VoucherTakenFrom = ModuleTypesEnum.InterestProcessing
                .OperatorID = Operator_Renamed
                .Supervisor = Operator_Renamed
                .Authorised = True
                .BranchCode = pBrCode
                .SystemGenerated = True
                .DenominationFlag = True
                ' The cheque date is set to the transaction date, which is WorkingDate.
                .ChequeDate = .TrnDate
                .TrnProcessType = TransProcessEnum.ExecutionThroughTrialBal
                .TrnType = 21
                If vlngDailyScrollId <> 0 Then
                    .ScrollID = vlngDailyScrollId
                End If
                ' A nonzero shared batch number is applied. When it is zero, the TDBatchNumber the
                ' object holds after the insert is stored below, so later legs and later calls
                ' share one batch.
                If vlngTDBatchNumber <> 0 Then
                    .TDBatchNumber = vlngTDBatchNumber
                End If
                If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                    If vlngTDBatchNumber = 0 Then
                        vlngTDBatchNumber = .TDBatchNumber
                    End If
                    ' In apply mode a second leg posts to the TDS payable account, or the interest
                    ' payable account for code 1. It reuses the amount and branch already set on
                    ' objTran. It takes the side opposite to the first leg.
                    If pIsFromApplyPrg = True Then
                        .TrnType = 21
                        .AcNo = vintGLPaidAccount

                        If pGLPLAcNoFor = 1 Then
                            .AcNo = vintGLPayableAccount
                            ' When the payable account and objAcType's GL account are the same
                            ' number, no second leg is posted. GoTo jumps straight to releasing
                            ' objTran, and the batch number captured above is kept.
                            If vintGLPayableAccount = vintPLAcNo Then
                                GoTo CummPaidAplyExit
                            End If
                        End If
                        ' The side is mirrored from the side actually posted, after any
                        ' negative-amount swap. A comparison against TransactionNatureEnum.Credit
                        ' chooses the opposite.
                        .CrDr = IIf(.CrDr = TransactionNatureEnum.Credit, TransactionNatureEnum.Debit, TransactionNatureEnum.Credit)
                        ' Characters 5 to 7 of objDeposit's account number are written as the
                        ' account type in the narration.
                        .Particulars = " Agg. Trsf. of Interest from AcNo. -  :" & vintGLForInt & " for Branch " & pBrCode & " A/c Type : " & Mid(objDeposit.Acno, 5, 3)
                        .TrnProcessType = TransProcessEnum.ExecutionThroughTrialBal
                        If vlngDailyScrollId <> 0 Then
                            .ScrollID = vlngDailyScrollId
                        End If
                        If vlngTDBatchNumber <> 0 Then
                            .TDBatchNumber = vlngTDBatchNumber
                        End If
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                            If vlngTDBatchNumber = 0 Then
                                vlngTDBatchNumber = .TDBatchNumber
                            End If
                        End If
                    End If
                End If
            End With
' Reached both by normal fall-through and by the GoTo that skips the second leg.
CummPaidAplyExit:
            objTran = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostForCummPaidApply", g_modName)
        End Try
    End Function


End Class
