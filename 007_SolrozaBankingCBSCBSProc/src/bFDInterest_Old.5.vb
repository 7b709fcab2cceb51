' Decides whether tax is deducted at source on a fixed deposit's interest, and posts the day-end
' journal entries for interest provision, provision reversal and interest apply. Each posting
' method fills one bDailyTransactions object and saves it with InsertUpdateRecord. For a double
' entry it then changes the side, account and particulars on that same object and saves it again.
' The posting methods read GL account numbers from objAcType and deposit details from objDeposit,
' so both must be loaded before any of them is called. They also share WorkingDate,
' Operator_Renamed, vlngDailyScrollId, vlngTDBatchNumber and the voucher text vstrVchStr. Every
' posting method does nothing unless PartyEffect is set, and every method rethrows errors through
' LANVOVEXError tagged with its own name.
Option Strict Off
Option Explicit On

Imports iCBSPrimary.Eventlog

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class bFDInterest_Old
    Inherits BusinessCommon

    '-----------------------------------------------------------------------------
    'Created        : 5th Aug 2000
    'Last modified  : 5th Aug 2000
    'Reason         : Main class containing the logic to apply interest to the 
    '                 account for FD and also create/reverse Accrual Entry.
    '-----------------------------------------------------------------------------


    '' Date 09/11/2010

    '' Date 04/08/2012
    '' End Date 04/08/2012




    Public Function IsTDSApplicable(ByVal pAcNo As Double, ByVal pTotalFiscalAmt As Decimal, ByRef pRetRate As Single, Optional ByVal pDepositNumber As Short = 0, Optional ByVal mIsForNewAc As Boolean = False, Optional ByRef mApplicableAmt As Decimal = 0.0R, Optional mCurAcIntAmt As Decimal = 0) As Boolean
        '-----------------------------------------------------------------------------------
        'Function       : IsTDSApplicable
        'Input Parms    : pAcNo - Account No to be chksd
        '                 pTotalFiscalAmt- Curr Year Fiscal Int Amount
        'Output Value   : is Applicable - True/False
        'Created        : 20th Sep 2001
        'Last modified  : 20th Sep 2001
        'Reason         : Checks if the i/p account is applicable for Tax Deduction at Source
        '-----------------------------------------------------------------------------------

        Dim rITaxPattern As bITaxPattern
        ' Used at the end of the method to override a positive result when the customer is listed
        ' as exempt.
        Dim objTDSExemption As bTDSExemption
        Dim objDepositMaster As dDepositmaster
        Dim mAcTypeCode As Integer
        Dim rsDepositMaster As DataTable


        Dim vIsTDSApplicable As Boolean
        Try
            rITaxPattern = New bITaxPattern
            objTDSExemption = New bTDSExemption
            objDepositMaster = New dDepositmaster

            '''find the ac type for this a/c
            mAcTypeCode = Mid(pAcNo, 5, 3)

            ' Loads the deposit's TDS data for the account and its branch, which supplies ITCode,
            ' CustomerNumber and TDSGroup for the checks below.
            rsDepositMaster = objDepositMaster.GetValidDataForTDS(pAcNo, gBranchCode(pAcNo), False, 0)
            ' The tax pattern is chosen by the deposit's ITCode and the date in IntDate; if the
            ' deposit has no row or no pattern is in force on that date, the result stays False.
            If rsDepositMaster.Rows.Count > 0 AndAlso rITaxPattern.GetRecordByDateCondition(CShort(rsDepositMaster.Rows(0)("ITCode")), IntDate) Then
                ' The threshold is handed back through mApplicableAmt as soon as a pattern is
                ' found, even when TDS later turns out not to apply.
                mApplicableAmt = rITaxPattern.Limit
                ' TDS is considered only when the pattern carries a rate other than zero;
                ' otherwise the Else branch below sets False.
                If Not IsDBNull(rITaxPattern.ITAXRate) And rITaxPattern.ITAXRate <> 0 Then

                    If Not IsDBNull(rITaxPattern.Limit) Then
                        ' The comparison is strict, so an amount exactly at the limit is not
                        ' enough on its own. With a limit of 10000, a fiscal total of 12000
                        ' applies the rate here, while a total of 10000 falls through to the
                        ' per-deposit checks.
                        If pTotalFiscalAmt > rITaxPattern.Limit Then
                            vIsTDSApplicable = True
                            pRetRate = rITaxPattern.ITAXRate
                        Else
                            ' A nonzero deposit number is taken as True because Option Strict is
                            ' Off. With deposit number 0, a total at or below the limit never
                            ' attracts TDS.
                            If pDepositNumber Then

                                ' An existing deposit is checked along with its current interest
                                ' amount, mCurAcIntAmt, while a new account uses a separate check
                                ' that does not take the branch or the current interest.
                                If Not mIsForNewAc Then

                                    ''''check if Total Value is below Limit
                                    ''''but (total - curraccrued) value if higher !!!!
                                    '''No TDS for this Month but from next month onwards
                                    '''if below Limit

                                    If IsValidForTDSCalculation(pAcNo, pDepositNumber, CInt(rsDepositMaster.Rows(0)("CustomerNumber")), pTotalFiscalAmt, rITaxPattern.Limit, CShort(rsDepositMaster.Rows(0)("TDSGroup")), gBranchCode(pAcNo), mCurAcIntAmt) Then
                                        ' The per-deposit check passed even though this deposit's
                                        ' total alone is within the limit, so the pattern's rate
                                        ' is returned.
                                        vIsTDSApplicable = True
                                        pRetRate = rITaxPattern.ITAXRate
                                    End If

                                Else 'For New Account
                                    ' For a new account the customer's TDS group and the limit
                                    ' decide whether the deposit is taxed, again with the same
                                    ' pattern rate.
                                    If IsValidTDScalcForNewAc(pAcNo, pDepositNumber, CInt(rsDepositMaster.Rows(0)("CustomerNumber")), pTotalFiscalAmt, rITaxPattern.Limit, CShort(rsDepositMaster.Rows(0)("TDSGroup"))) Then
                                        vIsTDSApplicable = True
                                        pRetRate = rITaxPattern.ITAXRate
                                    End If


                                End If
                            End If

                        End If
                    End If
                Else
                    ' A zero rate means no deduction, whatever the amount.
                    vIsTDSApplicable = False
                End If
            End If
            ''''check whether this acounts cust no is in TDS Exemption

            If vIsTDSApplicable Then
                ' An exemption record for the customer number cancels the deduction. This runs
                ' only when applicability is True, which means a deposit row was found.
                If objTDSExemption.GetRecord(CInt(rsDepositMaster.Rows(0)("CustomerNumber"))) Then
                    vIsTDSApplicable = False
                End If
            End If

            rITaxPattern = Nothing
            objTDSExemption = Nothing
            objDepositMaster = Nothing
            rsDepositMaster = Nothing

        Catch ex As Exception
            ' Any failure is wrapped with the method name and module name and rethrown, so callers
            ' never get a partial True or False.
            Throw LANVOVEXError(ex, "IsTDSApplicable", g_modName)
        End Try
        ' pRetRate is written only on the True paths, so on False the caller's value passes back
        ' unchanged.
        IsTDSApplicable = vIsTDSApplicable
    End Function



    ''' <summary>
    ''' Posts branch-level aggregate provision entries in two passes. Pass 1 credits pCurAmt to the
    ''' scheme's GL account, and pass 2 debits pCurOldProvAmt to the same account as the reversal of
    ''' the old provision. When called from the apply program, each successful leg gets a contra
    ''' entry to the Interest Paid account, and a line is added to vstrVchStr. The method returns
    ''' the result of the last insert it made.
    ''' </summary>
    Private Function PostAcForProv(ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, Optional ByVal pIsFromApplyPrg As Boolean = False, Optional pCurOldProvAmt As Decimal = 0.0R) As Boolean
        '-----------------------------------------------------------------------------------
        'Function       : PostAcForProv
        'Input Parms    : pAcno - aCCNo & DepNo
        '                 pCurAmt - Current Amt
        'Output Value   : True/False .
        'Created        : 11th Oct 2001
        'Last modified  : 11th Oct 2001
        'Reason         : TO post for Provision entries of the Accounts in the branchs
        '-----------------------------------------------------------------------------------
        Const cMod As String = "PostAcForProv"

        Dim vblnPostSuccess As Boolean
        Try
            Dim objDailyTrn As bDailyTransactions
            objDailyTrn = New bDailyTransactions
            '''' Posting entries for PartyEffect in Month End Int. Apply
            Dim IsReversed As Boolean
            ' With PartyEffect off the function returns False and nothing is posted.
            If Not PartyEffect Then Exit Function

            objDailyTrn = New bDailyTransactions

            ' Only mGLAcNo and mInterestPaidAcNo are posted to here. The other two account numbers
            ' are read but not used in this method.
            Dim mTDSPayableAcNo, mInterestPaidAcNo, mInterestPayAcNo, mGLAcNo As Double

            Dim llngCount As Short
            Dim vCurVal As Decimal
            mTDSPayableAcNo = objAcType.TDSPayableGLAccount
            mInterestPaidAcNo = objAcType.InterestPaidAccount
            mInterestPayAcNo = objAcType.InterestPayableAccount
            mGLAcNo = objAcType.GLAccountNumber
            ' A zero new provision ends the method before the loop, so an old provision amount
            ' passed with it is not reversed either.
            If pCurAmt = 0 Then Exit Function

            ' Pass 1 handles the new provision and pass 2 the old one. A pass whose amount is zero
            ' is skipped.
            For llngCount = 1 To 2
                If llngCount = 1 Then
                    vCurVal = pCurAmt
                Else
                    vCurVal = pCurOldProvAmt
                End If
                If vCurVal <> 0 Then
                    With objDailyTrn
                        If llngCount = 1 Then
                            .CrDr = TransactionNatureEnum.Credit
                            .Particulars = " Agg. Interest Provision for Branch " & pBrCode & " Scheme : " & CStr(objDeposit.Scheme)
                        Else
                            .CrDr = TransactionNatureEnum.Debit
                            .Particulars = " Reversal of Old Interest Provision for Branch " & pBrCode & " Scheme : " & CStr(objDeposit.Scheme)
                        End If

                        .TrnType = TransactionTypeEnum.Provision
                        .AcNo = mGLAcNo
                        .DepositNumber = 0
                        .TrnDate = WorkingDate
                        .Amount = vCurVal
                        .VoucherType = VoucherTypesEnum.JournalVoucher
                        .VoucherTakenFrom = ModuleTypesEnum.DayEndProcess
                        .OperatorID = Operator_Renamed
                        .Supervisor = Operator_Renamed
                        .Authorised = BooleanEnum.BYes
                        .BranchCode = pBrCode
                        .SystemGenerated = BooleanEnum.BYes
                        .DenominationFlag = BooleanEnum.BYes

                        .TrnProcessType = TransProcessEnum.DayEndProcess
                        .ScrollID = vlngDailyScrollId
                        ' When the apply program passes a negative provision, the leg becomes a
                        ' debit of the absolute value. Because pCurAmt itself is overwritten, the
                        ' contra entry posts the positive figure. For example, -500 gives a GL
                        ' debit of 500 and an Interest Paid credit of 500. IsReversed stays True
                        ' for the rest of the call.
                        If pIsFromApplyPrg AndAlso pCurAmt < 0 Then

                            IsReversed = True
                            pCurAmt = Math.Abs(pCurAmt)
                            .Amount = pCurAmt
                            .CrDr = TransactionNatureEnum.Debit
                            .Particulars = " Reverse of Agg. Interest Provision for Branch " & pBrCode & " Scheme : " & CStr(objDeposit.Scheme) & "Old Prov. = " & vCurOldBrSchProvAmount & " New.Prov. " & vCurBrProvision
                        End If
                        ' The result is kept so that the contra entry is only posted when this leg
                        ' was saved.
                        vblnPostSuccess = .InsertUpdateRecord(DataUpdateEnum.Success)
                        ' Adds a voucher line with the account name, number and amount to the
                        ' shared vstrVchStr text built during the apply run.
                        If pIsFromApplyPrg Then
                            If IsReversed Then
                                vstrVchStr = vstrVchStr & gAccountName(.AcNo) & " (" & .AcNo & ") Cr  " & pCurAmt & vbCrLf
                            Else
                                vstrVchStr = vstrVchStr & gAccountName(.AcNo) & " (" & .AcNo & ") Dr  " & pCurAmt & vbCrLf
                            End If
                        End If

                    End With
                    ' The contra leg reuses the same transaction object. Its fields still hold the
                    ' first leg's values until they are overwritten below.
                    If pIsFromApplyPrg Then
                        If vblnPostSuccess Then
                            With objDailyTrn
                                If llngCount = 1 Then
                                    ' In pass 1 the Interest Paid leg takes the side opposite the
                                    ' GL leg. In pass 2 the GL leg is a debit, so this leg is a
                                    ' credit.
                                    .CrDr = If(IsReversed, TransactionNatureEnum.Credit, TransactionNatureEnum.Debit)
                                    .Particulars = " Paid A/c - Agg. Interest Provision for Branch " & pBrCode & " Scheme : " & CStr(objDeposit.Scheme)
                                Else
                                    .CrDr = TransactionNatureEnum.Credit
                                    .Particulars = " Reverse of Agg. Interest Provision for Branch " & pBrCode & " Scheme : " & CStr(objDeposit.Scheme) & "Old Prov. = " & vCurOldBrSchProvAmount & " New.Prov. " & vCurBrProvision
                                End If

                                .TrnType = TransactionTypeEnum.Provision
                                .AcNo = mInterestPaidAcNo
                                .DepositNumber = 0
                                .TrnDate = WorkingDate
                                ' Pass 1 uses pCurAmt, which is already positive if it was flipped
                                ' above. Pass 2 uses the old provision amount.
                                .Amount = If(llngCount = 1, pCurAmt, vCurVal)
                                .VoucherType = VoucherTypesEnum.JournalVoucher
                                .VoucherTakenFrom = ModuleTypesEnum.DayEndProcess
                                .OperatorID = Operator_Renamed
                                .Supervisor = Operator_Renamed
                                .Authorised = BooleanEnum.BYes
                                .BranchCode = pBrCode
                                .SystemGenerated = BooleanEnum.BYes
                                .DenominationFlag = BooleanEnum.BYes

                                .TrnProcessType = TransProcessEnum.DayEndProcess
                                ' The scroll id is applied only when one has been allocated
                                ' (nonzero). Otherwise the value left from the GL leg stays on the
                                ' object.
                                If vlngDailyScrollId Then .ScrollID = vlngDailyScrollId
                                vblnPostSuccess = .InsertUpdateRecord(DataUpdateEnum.Success)

                                If pIsFromApplyPrg Then
                                    If IsReversed Then
                                        vstrVchStr = vstrVchStr & gAccountName(.AcNo) & " - (" & .AcNo & ") Dr  " & pCurAmt & vbCrLf
                                    Else
                                        vstrVchStr = vstrVchStr & gAccountName(.AcNo) & " - (" & .AcNo & ") Cr  " & pCurAmt & vbCrLf
                                    End If
                                End If
                            End With
                        End If
                    End If
                End If
            Next llngCount

            ' Only the outcome of the final insert is returned. Zero amounts or a disabled
            ' PartyEffect give False.
            PostAcForProv = vblnPostSuccess

            objDailyTrn = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, cMod, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Posts a provision for a single deposit against the Interest Paid account. With pReverseProv
    ''' True (the default), it credits Interest Paid and, once that is saved, debits Interest
    ''' Payable for the same amount, tagged with the deposit number. With pReverseProv False, it
    ''' posts a single Interest Paid debit.
    ''' </summary>
    Private Function PostForPartyProv(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, Optional ByVal pReverseProv As Boolean = True, Optional ByVal pIsFromApplyPrg As Boolean = False) As Boolean
        '-----------------------------------------------------------------------------------
        'Function       : PostForPartyProv
        'Input Parms    : pAcno - aCCNo & DepNo
        '                 pCurAmt - Current Amt
        'Output Value   : True/False .
        'Created        : 11th Oct 2001
        'Last modified  : 11th Oct 2001
        'Reason         : TO post for Provision entries of the Accounts in the branchs
        '-----------------------------------------------------------------------------------
        Const cMod As String = "PostForPartyProv"

        Try
            Dim objDailyTrn As bDailyTransactions

            objDailyTrn = New bDailyTransactions

            ' Skips all posting when PartyEffect is off.
            If Not PartyEffect Then Exit Function

            objDailyTrn = New bDailyTransactions

            Dim mTDSPayableAcNo, mInterestPaidAcNo, mInterestPayAcNo, mGLAcNo As Double

            mTDSPayableAcNo = objAcType.TDSPayableGLAccount
            mInterestPaidAcNo = objAcType.InterestPaidAccount
            mInterestPayAcNo = objAcType.InterestPayableAccount
            mGLAcNo = objAcType.GLAccountNumber
            ' A zero amount posts nothing.
            If pCurAmt = 0 Then Exit Function
            With objDailyTrn

                If pReverseProv Then
                    .CrDr = TransactionNatureEnum.Credit
                    ' The particulars name objDeposit's account and deposit number, so objDeposit
                    ' must be positioned on the deposit being processed.
                    .Particulars = " Reverse for Interest Provision on Int. Apply in " & objDeposit.Acno & "/" & CStr(objDeposit.DepositNumber)
                Else
                    .CrDr = TransactionNatureEnum.Debit
                    .Particulars = " Interest Provision for " & mGLAcNo & "/" & CStr(objDeposit.DepositNumber) & " :" & objDeposit.ReceiptNumber
                End If

                .TrnType = TransactionTypeEnum.Provision
                .AcNo = mInterestPaidAcNo
                .DepositNumber = objDeposit.DepositNumber
                .TrnDate = WorkingDate
                .Amount = pCurAmt
                .VoucherType = VoucherTypesEnum.JournalVoucher
                .VoucherTakenFrom = ModuleTypesEnum.DayEndProcess
                .OperatorID = Operator_Renamed
                .Supervisor = Operator_Renamed
                .Authorised = BooleanEnum.BYes
                .BranchCode = pBrCode
                .SystemGenerated = BooleanEnum.BYes
                .DenominationFlag = BooleanEnum.BYes

                .TrnProcessType = TransProcessEnum.DayEndProcess
                If vlngDailyScrollId Then .ScrollID = vlngDailyScrollId
                ' The Interest Payable leg is written only when the Interest Paid leg was saved,
                ' so a failed first insert leaves no one-sided reversal.
                If .InsertUpdateRecord(DataUpdateEnum.Success) Then

                    If pReverseProv Then
                        .CrDr = TransactionNatureEnum.Debit
                        .Particulars = " Reverse for Interest Provision on Int. Apply in " & mGLAcNo & "/" & CStr(objDeposit.DepositNumber)
                        .TrnType = TransactionTypeEnum.Provision
                        ' Everything except side, particulars and account is set to the same
                        ' values as the first leg, so both legs carry the same amount, date,
                        ' branch and scroll id.
                        .AcNo = mInterestPayAcNo
                        .DepositNumber = objDeposit.DepositNumber
                        .TrnDate = WorkingDate
                        .Amount = pCurAmt
                        .VoucherType = VoucherTypesEnum.JournalVoucher
                        .VoucherTakenFrom = ModuleTypesEnum.DayEndProcess
                        .OperatorID = Operator_Renamed
                        .Supervisor = Operator_Renamed
                        .Authorised = BooleanEnum.BYes
                        .BranchCode = pBrCode
                        .SystemGenerated = BooleanEnum.BYes
                        .DenominationFlag = BooleanEnum.BYes

                        .TrnProcessType = TransProcessEnum.DayEndProcess
                        If vlngDailyScrollId Then .ScrollID = vlngDailyScrollId
                        .InsertUpdateRecord(DataUpdateEnum.Success)
                    End If

                End If


            End With
            objDailyTrn = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, cMod, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Posts one provision credit of pCurAmt to the Interest Payable GL account for the branch. The
    ''' entry has deposit number 0, is marked authorised and system generated, and carries the
    ''' current scroll id and TD batch number.
    ''' </summary>
    Private Function PostForApply(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, Optional ByVal pTDSPct As Single = 0, Optional ByVal pIsFromApplyPrg As Boolean = False) As Boolean
        '-----------------------------------------------------------------------------------
        'Function       : PostForApply
        'Input Parms    : pAcno - aCCNo & DepNo
        '                 pCurAmt - Current Amt
        'Output Value   : True/False .
        'Created        : 11th Oct 2001
        'Last modified  : 11th Oct 2001
        'Reason         : TO post for Provision entries of the Accounts in the branchs
        '-----------------------------------------------------------------------------------
        Const cMod As String = "PostForApply"

        Try
            Dim objDailyTrn As bDailyTransactions


            '' Posting entries for PartyEffect in Month End Int. Apply
            objDailyTrn = New bDailyTransactions
            ' Posting happens only when PartyEffect is on, and a zero amount (checked below) also
            ' skips it.
            If Not PartyEffect Then Exit Function

            objDailyTrn = New bDailyTransactions

            Dim mTDSPayableAcNo, mInterestPaidAcNo, mInterestPayAcNo, mGLAcNo As Double

            mTDSPayableAcNo = objAcType.TDSPayableGLAccount
            mInterestPaidAcNo = objAcType.InterestPaidAccount
            mInterestPayAcNo = objAcType.InterestPayableAccount
            mGLAcNo = objAcType.GLAccountNumber

            If pCurAmt = 0 Then Exit Function

            With objDailyTrn

                .CrDr = TransactionNatureEnum.Credit
                .TrnType = TransactionTypeEnum.Provision
                .AcNo = mInterestPayAcNo
                .DepositNumber = 0
                .TrnDate = WorkingDate
                .Amount = pCurAmt
                .VoucherType = VoucherTypesEnum.JournalVoucher
                .VoucherTakenFrom = ModuleTypesEnum.DayEndProcess
                .OperatorID = Operator_Renamed
                .Supervisor = Operator_Renamed
                .Authorised = BooleanEnum.BYes
                .BranchCode = pBrCode
                .Particulars = " Interest Receive "
                .SystemGenerated = BooleanEnum.BYes
                .DenominationFlag = BooleanEnum.BYes
                ' Unlike the other methods here, the scroll id is assigned even when it is zero.
                .ScrollID = vlngDailyScrollId
                ' The shared TD batch number links this entry to the batch of the apply run;
                ' PostForCummPaidApply can fill that number in when it is still zero.
                .TDBatchNumber = vlngTDBatchNumber


                .TrnProcessType = TransProcessEnum.DayEndProcess


                .InsertUpdateRecord(DataUpdateEnum.Success)
            End With

            objDailyTrn = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, cMod, g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Posts an interest-paid transfer leg of pCurAmt with the side given by pCrDr. pGLPLAcNoFor
    ''' picks the account: 1 is Interest Paid, 2 is Interest Payable and 3 is TDS Payable. When
    ''' called from the apply program and the first leg is saved, a second credit moves the amount
    ''' on to Interest Payable (case 1) or to TDS Payable (cases 2 and 3).
    ''' </summary>
    Private Function PostForCummPaidApply(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, ByVal pCrDr As Short, ByVal pGLPLAcNoFor As Short, Optional ByVal pTDSPct As Single = 0, Optional ByVal pIsFromApplyPrg As Boolean = False) As Boolean
        '-----------------------------------------------------------------------------------
        'Function       : PostForCummPaidApply
        'Input Parms    : pAcno - aCCNo & DepNo
        '                 pCurAmt - Current Amt
        'Output Value   : True/False .
        'Created        : 11th Oct 2001
        'Last modified  : 11th Oct 2001
        'Reason         : TO post for Provision entries of the Accounts in the branchs
        '-----------------------------------------------------------------------------------
        Const cMod As String = "PostForCummPaidApply"
        Try
            Dim objDailyTrn As bDailyTransactions


            '' Posting entries for PartyEffect in Month End Int. Apply
            objDailyTrn = New bDailyTransactions
            If Not PartyEffect Then Exit Function
            objDailyTrn = New bDailyTransactions
            Dim mTDSPayableAcNo, mInterestPaidAcNo, mInterestPayAcNo, mGLAcNo As Double
            mTDSPayableAcNo = objAcType.TDSPayableGLAccount
            mInterestPaidAcNo = objAcType.InterestPaidAccount
            mInterestPayAcNo = objAcType.InterestPayableAccount
            mGLAcNo = objAcType.GLAccountNumber

            ' A zero amount jumps to ExitProc, which sits at the end of the Try block, so the
            ' function returns False without posting.
            If pCurAmt = 0 Then GoTo ExitProc

            With objDailyTrn

                .TrnType = TransactionTypeEnum.Transfer


                If pGLPLAcNoFor = 1 Then
                    .AcNo = mInterestPaidAcNo
                    If vblnIsCalledFromDayBegin Then
                        ' The particulars use the shared transfer source (and target) fields; the
                        ' day-begin wording depends on vblnIsCalledFromDayBegin.
                        .Particulars = " Interest Paid for AcNo :" & mvarFromAc & "/" & mvarFromDeposit & " Day-Begin"
                    Else
                        .Particulars = " Interest Paid from AcNo :" & mvarFromAc & "/" & mvarFromDeposit & mvarToAc & "/" & mvarToDeposit
                    End If
                ElseIf pGLPLAcNoFor = 2 Then
                    .AcNo = mInterestPayAcNo
                    .Particulars = " Interest Payable for AcNo :" & pAcNo & "/" & objDeposit.DepositNumber & " from Paid Ac "
                ElseIf pGLPLAcNoFor = 3 Then
                    .AcNo = mTDSPayableAcNo
                    .Particulars = " Tax Receivable for AcNo :" & objDeposit.Acno & "/" & objDeposit.DepositNumber & "Cr.To Ac" & pAcNo & " Tax Rt." & pTDSPct


                End If

                .CrDr = pCrDr
                .DepositNumber = 0
                .TrnDate = WorkingDate
                ' The amount is always posted as positive. A negative input is shown by swapping
                ' the side below.
                .Amount = Math.Abs(pCurAmt)

                ' For example, pCurAmt = -200 with pCrDr = Debit posts a credit of 200 with
                ' "Reversed" particulars. The same swap happens the other way for a credit.
                If pCurAmt < 0 Then
                    If pCrDr = TransactionNatureEnum.Debit Then
                        .Particulars = " Interest Paid Reversed for AcNo :" & mvarFromAc & "/" & mvarFromDeposit
                        .CrDr = TransactionNatureEnum.Credit
                    ElseIf pCrDr = TransactionNatureEnum.Credit Then
                        .Particulars = " Interest Paid Reversed for AcNo :" & mvarFromAc & "/" & mvarFromDeposit
                        .CrDr = TransactionNatureEnum.Debit
                    End If
                End If
                .VoucherType = VoucherTypesEnum.JournalVoucher


                .VoucherTakenFrom = ModuleTypesEnum.DayEndProcess
                .OperatorID = Operator_Renamed
                .Supervisor = Operator_Renamed
                .Authorised = BooleanEnum.BYes
                .BranchCode = pBrCode
                .SystemGenerated = BooleanEnum.BYes
                .DenominationFlag = BooleanEnum.BYes
                .ChequeDate = .TrnDate
                .TrnProcessType = TransProcessEnum.DayEndProcess

                ' This replaces the Transfer type set at the top, so the entry is saved with the
                ' Provision type.
                .TrnType = TransactionTypeEnum.Provision

                If vlngDailyScrollId Then .ScrollID = vlngDailyScrollId
                ' When no TD batch number has been set yet, the transaction object's value is
                ' copied into the shared vlngTDBatchNumber so later entries in the run can reuse
                ' it.
                If vlngTDBatchNumber = 0 Then vlngTDBatchNumber = .TDBatchNumber
                If .InsertUpdateRecord(DataUpdateEnum.Success) Then


                    ' The second leg is posted only by the apply program, and only after the first
                    ' leg was saved.
                    If pIsFromApplyPrg Then

                        .TrnType = TransactionTypeEnum.Provision

                        ''''interest payable or tds
                        .AcNo = mTDSPayableAcNo

                        ''' get the GL Account & post the prov entry again
                        If pGLPLAcNoFor = 1 Then
                            ' For case 1 the payable side is Interest Payable. If that account is
                            ' the same as the scheme GL account, the second leg is skipped by
                            ' jumping to ExitCloseProc.
                            .AcNo = mInterestPayAcNo
                            If mInterestPayAcNo = mGLAcNo Then
                                GoTo ExitCloseProc
                            End If
                        End If
                        ' The second leg is always a credit of the same positive amount as the
                        ' first, whatever side the first leg took.
                        .CrDr = TransactionNatureEnum.Credit
                        .Particulars = " Agg. Trsf. of Interest from AcNo. -  :" & mInterestPaidAcNo & " for Branch " & pBrCode & " A/c Type : " & Me(objDeposit.Acno)

                        .TrnProcessType = TransProcessEnum.DayEndProcess
                        If vlngDailyScrollId Then .ScrollID = vlngDailyScrollId
                        If .InsertUpdateRecord(DataUpdateEnum.Success) Then
                        End If


                    End If
                End If

' Target of the case-1 skip. It leaves the With block and releases the transaction object.
ExitCloseProc:

            End With
            objDailyTrn = Nothing

            ' Returns here on the normal path so that the ExitProc label is reached only by the
            ' zero-amount jump.
            Exit Function
ExitProc:

        Catch ex As Exception
            ' Errors from either leg are wrapped with this method's name and rethrown. A first leg
            ' that was already saved is not undone here.
            Throw LANVOVEXError(ex, cMod, g_modName)
        End Try

    End Function

End Class
