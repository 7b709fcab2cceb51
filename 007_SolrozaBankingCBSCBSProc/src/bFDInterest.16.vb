' Posts the customer-side interest entries for one fixed deposit, using the deposit and
' account-type records held by the class. The first ledger entry goes to the given account as an
' interest credit, a negative-amount reversal, or a tax debit. Follow-up entries go to the
' interest-payable account. For non-cumulative calls, the net interest is then credited to one ECS
' GL account or split by ratio across linked accounts. The sum that was actually credited is
' debited back in one combined entry. Two posting paths are used: one dTransactions record that is
' refilled and reinserted for direct entries, and a bDailyTransactions object for credits that
' need a voucher type or remittance details. Both paths share the class-level scroll id, working
' date, node and operator, and the result is also left in vnTotDistAmt.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Public Class bFDInterest
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns False when PartyEffect is off, the amount is zero or the first insert fails.
    ''' Otherwise the result starts True and becomes False only if the day-begin reversal, the tax
    ''' debit to the payable account or the combined distribution debit fails. Failed distribution
    ''' credits, the ECS credit and the last interest-paid debit do not change the result.
    ''' mRecoverableint is written only on the non-positive-amount path.
    ''' </summary>
    Private Function PostForCummPartyApplyNewFORDrINTGB(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, ByVal pIsTDSEntry As Short, Optional ByVal pIsForNonCum As Boolean = False, Optional ByVal pIsForLastInt As Boolean = False, Optional ByVal pCurAmtOverInt As Decimal = 0, Optional ByVal pCurTaxAmt As Decimal = 0, Optional ByVal pIsPayThroughECS As Boolean = False, Optional ByVal bECSClientRefno As Integer = 0, _
    Optional ByRef mRecoverableint As Double = 0, Optional ByVal mIsLienAc As Boolean = False) As Boolean

        ' A single record serves every direct insert below. Any field not reassigned before a
        ' later insert, such as dlyDepositNumber or dlyTrnType, keeps the value from the previous
        ' entry.
        Dim mTransactions As dTransactions
        Dim mITDRL As dDailytransactions
        ' Used for the ECS credit and for remittance-style credits posted through
        ' InsertUpdateRecord. The same object serves every linked account, so RemitDetails and
        ' DepositNumber stay as the last account left them unless assigned again.
        Dim mdTrans As bDailyTransactions
        Dim mAccounts As dAccounts

        Dim TDSPayGlNo As Double
        Dim IntPaidAcNo As Double
        Dim IncomeAcNo As Double
        Dim RecoverCustA As Double
        Dim mLienAcIntDetails As String
        Dim vLenAcs() As String
        Dim I As Object
        Dim vArrEleDetail As Object
        ' Only grows when an insert succeeds. It sets the amount of the combined debit and the
        ' final vnTotDistAmt.
        Dim mTotalCompoundAmt As Decimal = 0
        Dim vACNos() As Double
        Dim vLienratios() As Single
        Dim vIsRemitRtnNode As Boolean
        ' Holds two different things in turn: first the array from splitting the linked-account
        ' string, then a text list of "account=ratio / " pairs used in the final narration.
        Dim mCustomerDetailsLUT As Object
        Dim mAcInfo() As String
        Dim mAcCombination As String = ""
        Dim mAccountTitle As String = ""
        Dim BaseType As Byte
        Dim CustA_Nature As Byte
        Dim CustABase_Type As Byte
        Dim vstrTranMode As String
        Dim mDistAmt As Decimal

        Dim mForRemitChargeAc As Double
        Try
            ' The result stays False until the first insert succeeds, so every early exit before
            ' that returns False.
            PostForCummPartyApplyNewFORDrINTGB = False

            If PartyEffect = False Then Exit Function
            If pCurAmt = 0 Then Exit Function

            mdTrans = New bDailyTransactions

            ' When IncomeAcNo equals RecoverCustA, the extra income-account entries are skipped
            ' and the combined debit falls on pAcNo instead.
            TDSPayGlNo = objAcType.TDSPayableGLAccount
            IntPaidAcNo = objAcType.InterestPaidAccount
            IncomeAcNo = objAcType.InterestPayableAccount
            RecoverCustA = objAcType.GLAccountNumber
            mForRemitChargeAc = objAcType.ChargesReceivableAcno
            mTransactions = New dTransactions
            With mTransactions

                .dlyCrDr = TransactionNatureEnum.Credit
                ' The deposit number is kept except for a tax entry on a non-loan account. That
                ' case carries deposit 0 and type RefTDS.
                .dlyDepositNumber = objDeposit.DepositNumber
                'incase of tds entry deposit number is 0 for TDS payable account
                If pIsTDSEntry = 1 And Not (gBaseType(pAcNo) = BaseTypeEnum.LoanAccounts) Then
                    .dlyDepositNumber = 0
                    .dlyTrnType = DailyTrnTypeEnum.RefTDS
                ElseIf IncomeAcNo <> RecoverCustA Then
                    .dlyTrnType = DailyTrnTypeEnum.RefInterestPaid
                Else
                    .dlyTrnType = 21
                End If

                .dlyAcno = pAcNo
                .Acno = pAcNo
                .BranchCode = pBrCode
                .dlyBranchCode = pBrCode
                .dlyTrnDate = WorkingDate
                .Amount = pCurAmt
                .dlyTrnAmount = pCurAmt
                .dlyVoucherType = VoucherTypesEnum.Voucher
                .dlyVoucherTakenFrom = ModuleTypesEnum.ModBegin
                .dlyOperator = Operator_Renamed
                .dlySupervisor = Operator_Renamed
                .dlyAuthorised = 1
                .dlyChequeDate = WorkingDate
                .dlyValueDate = WorkingDate
                .dlyCurrencyCode = objDeposit.DispAcCurrency
                .CurrencyCode = objDeposit.DispAcCurrency
                ' The Credit direction set above is overridden to Debit for tax entries. Interest
                ' entries keep Credit even when the amount is negative.
                If pIsTDSEntry = 1 Then
                    .dlyParticulars = " Tax Payable - by party " & objDeposit.Acno & "/" & CStr(objDeposit.DepositNumber)
                    .dlyCrDr = TransactionNatureEnum.Debit
                Else
                    .dlyParticulars = " Interest Receive  Int.Rate = " & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & " from Int.Paid A/c " & IntPaidAcNo
                    ' A negative amount is posted as its absolute value with a reversal narration.
                    ' Example: -150 becomes a 150 entry. The function stops after the ledger
                    ' entries, so a negative amount is never distributed.
                    If pCurAmt < 0 Then
                        .Amount = System.Math.Abs(pCurAmt)
                        .dlyTrnAmount = System.Math.Abs(pCurAmt)
                        .dlyParticulars = "Reversal of Excess Interest = " & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & " from Int.Paid A/c " & IntPaidAcNo
                    End If
                End If
                .dlySystemGenerated = 1
                .dlyDenominationFlag = 1 'For Denominational Balance
                .dlyAuthorised = 1
                .dlyTrnProcessType = TransProcessEnum.OnlineProcess
                .dlyScrollID = vlngDailyScrollId
                .dlyEntryNode = mvarNodeid
                .dlyAuthoNode = mvarNodeid
                .EntryNode = mvarNodeid
                ' The currency amount mirrors the transaction amount at rate 1. It is set after
                ' the absolute-value step, so it is never negative.
                .CurrencyAmount = .dlyTrnAmount
                .CurrencyRate = 1
                .dlyCurrencyAmt = .dlyTrnAmount
                .dlyCurrencyRate = 1

                mITDRL = New dDailytransactions
                ' Nothing else is posted when the first insert fails.
                If mITDRL.Proc_InsertTrans_SP(mTransactions, 0, Nothing) Then
                    PostForCummPartyApplyNewFORDrINTGB = True
                    ' The scroll id and batch number are read back from the record after the
                    ' insert. Every later entry uses vlngDailyScrollId, so all entries of this
                    ' call share one scroll.
                    vlngDailyScrollId = .dlyScrollID
                    vlngTDBatchNumber = .dlyTDBatchNo
                    If Not pIsTDSEntry = 1 Then
                        If vblnIsCalledFromDayBegin Then
                            ' Runs only on day-begin calls for interest entries. It adds a second
                            ' entry of the same amount and direction to the interest-payable
                            ' account, with deposit 0 and type 21.
                            If Not IncomeAcNo = RecoverCustA Then
                                'Reversal of Interest before 3rd(or so) level Debit
                                .dlyTrnType = 21
                                .dlyAcno = IncomeAcNo
                                .Acno = IncomeAcNo
                                .dlyScrollID = vlngDailyScrollId
                                .dlyDepositNumber = 0
                                .dlyTrnProcessType = TransProcessEnum.OnlineProcess
                                .dlyEntryNode = mvarNodeid
                                .dlyAuthoNode = mvarNodeid
                                .EntryNode = mvarNodeid
                                .CurrencyAmount = .dlyTrnAmount
                                .CurrencyRate = 1
                                .dlyCurrencyAmt = .dlyTrnAmount
                                .dlyCurrencyRate = 1
                                If mITDRL.Proc_InsertTrans_SP(mTransactions, 0, Nothing) Then
                                Else
                                    PostForCummPartyApplyNewFORDrINTGB = False
                                End If
                            End If
                        End If
                    End If
                Else
                    PostForCummPartyApplyNewFORDrINTGB = False
                    Exit Function
                End If

                If pIsTDSEntry = 1 Then
                    ' The tax debit to the payable account is skipped when bank nature is 11 and
                    ' the account is not a loan. A failed insert makes the result False.
                    If Not (GetBankNature() = 11 And Not (gBaseType(pAcNo) = BaseTypeEnum.LoanAccounts)) Then
                        If Not IncomeAcNo = RecoverCustA Then
                            ' Posts the same tax amount to the interest-payable account as a debit
                            ' transfer without a deposit number.
                            .dlyCrDr = TransactionNatureEnum.Debit
                            .dlyDepositNumber = 0
                            .dlyParticulars = " Tax Payable - by party " & objDeposit.Acno & "/" & CStr(objDeposit.DepositNumber)
                            .dlyTrnType = DailyTrnTypeEnum.DebitTransfer
                            .dlyAcno = IncomeAcNo
                            .Acno = IncomeAcNo
                            .dlyScrollID = vlngDailyScrollId
                            .dlyTrnProcessType = TransProcessEnum.OnlineProcess
                            .EntryNode = mvarNodeid
                            .dlyEntryNode = mvarNodeid
                            .dlyAuthoNode = mvarNodeid
                            .CurrencyAmount = .dlyTrnAmount
                            .CurrencyRate = 1
                            .dlyCurrencyAmt = .dlyTrnAmount
                            .dlyCurrencyRate = 1
                            If Not mITDRL.Proc_InsertTrans_SP(mTransactions, 0, Nothing) Then
                                PostForCummPartyApplyNewFORDrINTGB = False
                            End If
                        End If
                    End If
                End If
            End With

            With mdTrans
                ' Negative and tax entries end here. Exit Function inside Try still runs the
                ' Finally block and returns the result set so far.
                If pCurAmt < 0 Then Exit Function
                If pIsTDSEntry = 1 Then Exit Function
                ' Only non-cumulative calls distribute. Otherwise control goes straight to the
                ' final assignment with a total of zero.
                If pIsForNonCum Then
                    ' Tax is taken out only when it is nonzero and smaller than the amount.
                    ' Example: 1000 with tax 100 leaves 900. A tax of 1000 or more leaves 1000
                    ' unchanged.
                    If pCurTaxAmt <> 0 And pCurTaxAmt < pCurAmt Then
                        pCurAmt = pCurAmt - pCurTaxAmt
                    End If
                    ' ECS path: the whole net amount goes to one GL account instead of being
                    ' split.
                    If pIsPayThroughECS Then
                        Dim objCur As New bCurrency
                        ' The ECS deposit GL account comes from the INR currency record. A failed
                        ' currency or account lookup, or a closed account, posts nothing, so no
                        ' combined debit follows.
                        If objCur.GetRecord("INR") Then
                            Dim pAcNoECS As Double
                            pAcNoECS = objCur.ECSDepositGLAc
                            If .Accounts.GetRecord(pAcNoECS, Nothing, 0, 0, True, True) Then
                                If .Accounts.Status <> AccountStatusEnum.AccountClosed Then

                                    ' The over-interest amount is added before crediting. Example:
                                    ' net 900 plus 50 is credited as 950.
                                    pCurAmt = pCurAmt + pCurAmtOverInt
                                    mDistAmt = pCurAmt
                                    .CrDr = TransactionNatureEnum.Credit
                                    .AcNo = pAcNoECS
                                    .TrnType = DailyTrnTypeEnum.CreditWithInDebitAc
                                    .TrnDate = WorkingDate
                                    .Amount = mDistAmt
                                    .VoucherType = VoucherTypesEnum.Voucher
                                    .VoucherTakenFrom = ModuleTypesEnum.ModBegin
                                    .OperatorID = Operator_Renamed
                                    .Supervisor = Operator_Renamed
                                    .Authorised = 1
                                    .BranchCode = pBrCode
                                    .Particulars = objDeposit.Acno & "/" & CStr(objDeposit.DepositNumber) & " - Interest from " & objDeposit.Acno & "/" & CStr(objDeposit.DepositNumber) & " FD Rt." & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & " through ECS "
                                    .SystemGenerated = 1
                                    .DenominationFlag = 1 'For Denominational Balance
                                    .Authorised = 1
                                    .TrnProcessType = TransProcessEnum.OnlineProcess
                                    .ScrollID = vlngDailyScrollId
                                    .EntryNode = mvarNodeid
                                    .AuthorisationNode = mvarNodeid
                                    ' Base type 1 with account nature 8 or 5 gets remittance
                                    ' details. Nature 8 uses a cash voucher with sub-code BC.
                                    ' Nature 5 uses a transfer voucher with sub-code DD and the
                                    ' constituent bank code of the ECS account.
                                    If .Accounts.BaseType = 1 Then
                                        If (.Accounts.GLPL.AccountNature = 8) Or (.Accounts.GLPL.AccountNature = 5) Then
                                            If .RemitDetails Is Nothing Then .RemitDetails = New bTrnRemitDetails
                                            If .Accounts.GLPL.AccountNature = 8 Then
                                                .VoucherType = VoucherTypesEnum.CashVoucher
                                                .RemitDetails.SUBTRCODE = "BC"
                                            Else
                                                .VoucherType = VoucherTypesEnum.TransferVoucher
                                                .RemitDetails.SUBTRCODE = "DD"
                                                .RemitDetails.RemConstituentBankCode = GetConstBankCode(.AcNo)
                                            End If
                                            .RemitDetails.RemmiterName = mAcCombination
                                            ' mAcInfo is filled only in the linked-account path,
                                            ' so here it is Nothing. OrElse stops before
                                            ' mAcInfo(I) is indexed, and Favouring falls back to
                                            ' mAcCombination.
                                            If mAcInfo Is Nothing OrElse Trim(mAcInfo(I)) = "" Then
                                                .RemitDetails.Favouring = mAcCombination
                                            Else
                                                .RemitDetails.Favouring = Trim(mAcInfo(I))
                                            End If
                                            .RemitDetails.BCRemarks = objDeposit.Acno & "/" & CStr(objDeposit.DepositNumber)
                                            ' The remark gets the provision due date as dd-MM-yyyy
                                            ' only when that value parses as a date.
                                            If IsDate(objDeposit.ProvisionDueDate) Then
                                                .RemitDetails.BCRemarks = .RemitDetails.BCRemarks & ".Interest Applied Upto " & VB6.Format(objDeposit.ProvisionDueDate, "dd-MM-yyyy")
                                            End If
                                            .RemitDetails.AuthoriseSign1 = Operator_Renamed
                                            .RemitDetails.AuthoriseSign2 = Operator_Renamed
                                            .RemitDetails.Commission = 0
                                        End If
                                    End If
                                    ' Base type 5 forces the voucher type, even over one set in
                                    ' the remittance block above.
                                    If .Accounts.BaseType = 5 Then
                                        .VoucherType = VoucherTypesEnum.PCWith2BrS
                                    End If
                                    .EntryNode = mvarNodeid
                                    .AuthorisationNode = mvarNodeid
                                    ' The full amount counts toward the total only after a
                                    ' successful insert. It is listed at ratio 100 in the
                                    ' narration text.
                                    If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                        mTotalCompoundAmt = mTotalCompoundAmt + mDistAmt
                                        mCustomerDetailsLUT = mCustomerDetailsLUT & pAcNoECS & "=" & 100 & " / "

                                        ' The result of the ECS generation call does not affect
                                        ' the return value.
                                        If GenerateFDIntthroughECS(bECSClientRefno, objDeposit.Acno, pBrCode, .Amount, objDeposit.DepositNumber) Then
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else

                        '*** if a/c is lienlabel a/c then do not calculate interest in npa exempted a/c
                        vnTotDistAmt = 0
                        ' For a lien account whose type is NPA-exempted, nothing is distributed.
                        ' The jump leaves the Try block, so Finally runs. The function returns the
                        ' result of the ledger entries with vnTotDistAmt at 0.
                        If mIsLienAc AndAlso (objAcType.IsNPAExempted = 1) Then GoTo HandleSkip

                        ' An empty string means there are no linked accounts. That takes the same
                        ' exit as the lien case.
                        mLienAcIntDetails = fGetMultipleIntAplAc(pAcNo)
                        If mLienAcIntDetails = "" Then

                            GoTo HandleSkip
                        End If

                        ' This provisional value is replaced by the actually credited total at the
                        ' end, when that end is reached.
                        vnTotDistAmt = pCurAmt
                        ' The added pipe leaves an empty last element after Split, so the upper
                        ' bound minus one counts the records. Example: "A|B" becomes "A|B|", which
                        ' splits into 3 elements, so the arrays hold indexes 0 and 1.
                        mLienAcIntDetails = mLienAcIntDetails & "|"
                        mCustomerDetailsLUT = Split(mLienAcIntDetails, "|")
                        ReDim vACNos(UBound(mCustomerDetailsLUT) - 1)
                        ReDim vLienratios(UBound(mCustomerDetailsLUT) - 1)
                        ReDim mAcInfo(UBound(mCustomerDetailsLUT) - 1)
                        ReDim vLenAcs(UBound(mCustomerDetailsLUT) - 1)

                        For I = 0 To UBound(mCustomerDetailsLUT) - 1
                            ' Each record is split on "^". Field 0 is the account number, field 1
                            ' the ratio, field 9 the favouring name, and field 5 is kept in
                            ' vLenAcs. A record with fewer than ten fields throws an error, which
                            ' the Catch wraps and rethrows.
                            vArrEleDetail = Split(mCustomerDetailsLUT(I), "^")
                            vACNos(I) = vArrEleDetail(0)
                            vLienratios(I) = vArrEleDetail(1)
                            mAcInfo(I) = vArrEleDetail(9)
                            vLenAcs(I) = vArrEleDetail(5)
                        Next

                        ' Cleared here so it can collect the narration list of credited accounts.
                        mCustomerDetailsLUT = ""
                        'Here Adding Interest Amount which will be deducted for next try on it...
                        pCurAmt = pCurAmt + pCurAmtOverInt
                        For I = 0 To UBound(vACNos)
                            ' The deposit's own account is never credited a share.
                            If vACNos(I) = objDeposit.Acno Then
                                Continue For
                            End If

                            mAccounts = New dAccounts
                            ' Accounts whose details cannot be loaded are skipped without
                            ' affecting the result.
                            If Not mAccounts.GetAcDetailsForFDInt(vACNos(I), CustA_Nature, CustABase_Type, vstrTranMode, BaseType, mAccountTitle) Then
                                Continue For
                            End If
                            If CustABase_Type = AccountStatusEnum.AccountClosed Then Continue For
                            ' Loan accounts with transaction mode 9 are skipped.
                            If CustA_Nature = BaseTypeEnum.LoanAccounts AndAlso vstrTranMode = 9 Then
                                Continue For
                            End If
                            ' pCurAmt is positive after the tax step, so this branch is reached
                            ' only when the over-interest is negative enough. Example: 500 +
                            ' (-800) = -300 debits 300 to the charges-receivable account. The loop
                            ' continues, so each later eligible account repeats this debit.
                            If pCurAmt <= 0 Then
                                With mTransactions
                                    .dlyCrDr = TransactionNatureEnum.Debit
                                    .dlyAcno = mForRemitChargeAc
                                    .Acno = mForRemitChargeAc
                                    .dlyTrnType = DailyTrnTypeEnum.CreditWithInDebitAc
                                    .dlyTrnDate = WorkingDate
                                    .Amount = Math.Abs(pCurAmt)
                                    .dlyTrnAmount = Math.Abs(pCurAmt)
                                    .dlyVoucherType = VoucherTypesEnum.Voucher
                                    .dlyVoucherTakenFrom = ModuleTypesEnum.ModBegin
                                    .dlyOperator = Operator_Renamed
                                    .dlySupervisor = Operator_Renamed
                                    .dlyAuthorised = 1
                                    .dlyBranchCode = pBrCode
                                    .BranchCode = pBrCode
                                    .dlyParticulars = "TDS Amount to be recover from " & objDeposit.Acno & "/" & CStr(objDeposit.DepositNumber) & " FD Rt." & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & " %  :" & objDeposit.ReceiptNumber
                                    .dlySystemGenerated = 1
                                    .dlyDenominationFlag = 1 'For Denominational Balance
                                    .dlyAuthorised = 1
                                    .dlyTrnProcessType = TransProcessEnum.OnlineProcess
                                    .dlyScrollID = vlngDailyScrollId
                                    .dlyEntryNode = mvarNodeid
                                    .dlyAuthoNode = mvarNodeid
                                    .EntryNode = mvarNodeid
                                    .CurrencyAmount = .dlyTrnAmount
                                    .CurrencyRate = 1
                                    .dlyCurrencyAmt = .dlyTrnAmount
                                    .dlyCurrencyRate = 1
                                    ' The recoverable amount is passed back to the caller only
                                    ' when this debit succeeds.
                                    If mITDRL.Proc_InsertTrans_SP(mTransactions, 0, Nothing) Then
                                        mRecoverableint = System.Convert.ToDouble(Math.Abs(pCurAmt))
                                    End If
                                End With
                                Continue For
                            End If
                            ' The share is the ratio percentage of the current amount, rounded to
                            ' 2 decimals in Decimal arithmetic.
                            ' Example: 1000 at 33.33 gives 333.30. Rounded
                            ' shares need not add up to the amount, so the combined debit uses the
                            ' summed shares.
                            mDistAmt = Math.Round(pCurAmt * CDec(vLienratios(I)) / 100, 2)
                            ' The flag is reset for each account; the three tests below decide
                            ' whether this account's credit goes through the remittance-capable
                            ' posting path.
                            vIsRemitRtnNode = False
                            .VoucherType = VoucherTypesEnum.Voucher
                            ' Savings or current-nature accounts whose base type is Deposit or
                            ' INVENTORY get remittance details. Deposit uses a cash voucher with
                            ' BC. INVENTORY uses a transfer voucher with DD and the account's
                            ' constituent bank code.
                            If CustA_Nature = BaseTypeEnum.Saving_Bank_Current AndAlso (BaseType = BaseTypeEnum.Deposit Or BaseType = BaseTypeEnum.INVENTORY) Then
                                vIsRemitRtnNode = True
                                If .RemitDetails Is Nothing Then .RemitDetails = New bTrnRemitDetails
                                If BaseType = BaseTypeEnum.Deposit Then
                                    .VoucherType = VoucherTypesEnum.CashVoucher
                                    .RemitDetails.SUBTRCODE = "BC"
                                Else
                                    .VoucherType = VoucherTypesEnum.TransferVoucher
                                    .RemitDetails.SUBTRCODE = "DD"
                                    .RemitDetails.RemConstituentBankCode = GetConstBankCode(vACNos(I))
                                End If
                                .RemitDetails.RemmiterName = mAcCombination
                                ' Favouring comes from field 9 of the account's record when it is
                                ' not blank. Otherwise it falls back to mAcCombination.
                                If Trim(mAcInfo(I)) = "" Then
                                    .RemitDetails.Favouring = mAcCombination
                                Else
                                    .RemitDetails.Favouring = Trim(mAcInfo(I))
                                End If
                                .RemitDetails.BCRemarks = objDeposit.Acno & "/" & CStr(objDeposit.DepositNumber)
                                If IsDate(objDeposit.ProvisionDueDate) Then
                                    .RemitDetails.BCRemarks = .RemitDetails.BCRemarks & ".Interest Applied Upto " & VB6.Format(objDeposit.ProvisionDueDate, "dd-MM-yyyy")
                                End If
                                .RemitDetails.AuthoriseSign1 = Operator_Renamed
                                .RemitDetails.AuthoriseSign2 = Operator_Renamed
                                .RemitDetails.Commission = 0
                            End If
                            If CustA_Nature = BaseTypeEnum.PayOrderAc Then
                                vIsRemitRtnNode = True
                                .VoucherType = VoucherTypesEnum.PCWith2BrS
                            End If
                            ' A loan account whose returned title is "R" is also posted through
                            ' the remittance path, with the AnyReport voucher type and deposit
                            ' number 1.
                            If (CustA_Nature = BaseTypeEnum.LoanAccounts) AndAlso mAccountTitle.ToUpper = "R" Then
                                vIsRemitRtnNode = True
                                .VoucherType = VoucherTypesEnum.AnyReport
                                .DepositNumber = 1
                            End If
                            ' The flag is cleared for each account above, so only an account that
                            ' sets it goes through this path.
                            If vIsRemitRtnNode Then
                                .CrDr = TransactionNatureEnum.Credit
                                .AcNo = vACNos(I)
                                .TrnType = DailyTrnTypeEnum.CreditWithInDebitAc
                                .TrnDate = WorkingDate
                                .Amount = mDistAmt
                                .VoucherTakenFrom = ModuleTypesEnum.ModBegin
                                .OperatorID = Operator_Renamed
                                .Supervisor = Operator_Renamed
                                .Authorised = 1
                                .BranchCode = pBrCode
                                .Particulars = "Interest from " & objDeposit.Acno & "/" & CStr(objDeposit.DepositNumber) & " FD Rt." & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & "  PCT :" & vLienratios(I) & " %  :" & objDeposit.ReceiptNumber
                                ' For the VALVATIA bank the narration is shortened to the type's
                                ' alpha code, the last six digits of the account number as a
                                ' number with leading zeros dropped, and the deposit number.
                                ' Example: an account ending in 012345 shows as 12345.
                                If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "VALVATIA" Then
                                    .Particulars = objAcType.AlphaCode & "-" & Val(Microsoft.VisualBasic.Right(CStr(objDeposit.Acno), 6)) & "/" & objDeposit.DepositNumber & " Int."
                                End If
                                .SystemGenerated = 1
                                .DenominationFlag = 1 'For Denominational Balance
                                .Authorised = 1
                                .TrnProcessType = TransProcessEnum.OnlineProcess
                                .ScrollID = vlngDailyScrollId
                                .EntryNode = mvarNodeid
                                .AuthorisationNode = mvarNodeid
                                ' A failed insert skips the total and the narration list, so that
                                ' share is neither credited nor debited back.
                                If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                    mTotalCompoundAmt = mTotalCompoundAmt + mDistAmt
                                    mCustomerDetailsLUT = mCustomerDetailsLUT & vACNos(I) & "=" & vLienratios(I) & " / "
                                End If

                            Else
                                ' Direct insert for all other accounts. dlyDepositNumber is not
                                ' set here, so it keeps the value from the earlier entries.
                                With mTransactions
                                    .dlyCrDr = TransactionNatureEnum.Credit
                                    .dlyAcno = vACNos(I)
                                    .Acno = vACNos(I)
                                    .dlyTrnType = DailyTrnTypeEnum.CreditWithInDebitAc
                                    .dlyTrnDate = WorkingDate
                                    .Amount = mDistAmt
                                    .dlyTrnAmount = mDistAmt
                                    .dlyVoucherType = VoucherTypesEnum.Voucher
                                    .dlyVoucherTakenFrom = ModuleTypesEnum.ModBegin
                                    .dlyOperator = Operator_Renamed
                                    .dlySupervisor = Operator_Renamed
                                    .dlyAuthorised = 1
                                    .dlyBranchCode = pBrCode
                                    .BranchCode = pBrCode
                                    .dlyParticulars = "Interest from " & objDeposit.Acno & "/" & CStr(objDeposit.DepositNumber) & " FD Rt." & objDeposit.InterestRate & " on " & objDeposit.DepositAmount & "  PCT :" & vLienratios(I) & " %  :" & objDeposit.ReceiptNumber
                                    ' Uses the same shortened narration rule as the remittance
                                    ' path above.
                                    If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "VALVATIA" Then
                                        .dlyParticulars = objAcType.AlphaCode & "-" & Val(Microsoft.VisualBasic.Right(CStr(objDeposit.Acno), 6)) & "/" & objDeposit.DepositNumber & " Int."
                                    End If
                                    .dlySystemGenerated = 1
                                    .dlyDenominationFlag = 1 'For Denominational Balance
                                    .dlyAuthorised = 1
                                    .dlyTrnProcessType = TransProcessEnum.OnlineProcess
                                    .dlyScrollID = vlngDailyScrollId
                                    .dlyEntryNode = mvarNodeid
                                    .dlyAuthoNode = mvarNodeid
                                    .EntryNode = mvarNodeid
                                    .CurrencyAmount = .dlyTrnAmount
                                    .CurrencyRate = 1
                                    .dlyCurrencyAmt = .dlyTrnAmount
                                    .dlyCurrencyRate = 1
                                    ' Only successful credits are added to the total. Example:
                                    ' shares of 600.33 and 400.22 make a total of 1000.55.
                                    If mITDRL.Proc_InsertTrans_SP(mTransactions, 0, Nothing) Then
                                        mTotalCompoundAmt = mTotalCompoundAmt + mDistAmt
                                        mCustomerDetailsLUT = mCustomerDetailsLUT & vACNos(I) & "=" & vLienratios(I) & " / "
                                    End If
                                End With
                            End If
                        Next
                    End If

                    With mTransactions
                        .dlyVoucherType = VoucherTypesEnum.Voucher
                        ' When nothing was credited, no debit is posted and the result is
                        ' unchanged.
                        If mTotalCompoundAmt > 0 Then
                            ' The debit goes to the interest-payable account, or to pAcNo when
                            ' that account equals RecoverCustA. The transaction type is not
                            ' reassigned, so it keeps the last value used on this record.
                            If IncomeAcNo <> RecoverCustA Then
                                .dlyAcno = IncomeAcNo
                                .Acno = IncomeAcNo
                            Else
                                .dlyAcno = pAcNo
                                .Acno = pAcNo
                            End If
                            .Amount = mTotalCompoundAmt
                            .dlyTrnAmount = mTotalCompoundAmt
                            .dlyCrDr = TransactionNatureEnum.Debit
                            .dlyParticulars = objDeposit.Acno & "- Interest distributed on " & objDeposit.DepositAmount & " from Int.Paid A/c " & IntPaidAcNo
                            .dlyTrnProcessType = TransProcessEnum.OnlineProcess
                            .dlyEntryNode = mvarNodeid
                            .dlyAuthoNode = mvarNodeid
                            .EntryNode = mvarNodeid
                            .CurrencyAmount = .dlyTrnAmount
                            .CurrencyRate = 1
                            .dlyCurrencyAmt = .dlyTrnAmount
                            .dlyCurrencyRate = 1
                            ' A failure here makes the result False, but processing continues to
                            ' the next entry.
                            If Not mITDRL.Proc_InsertTrans_SP(mTransactions, 0, Nothing) Then
                                PostForCummPartyApplyNewFORDrINTGB = False
                            End If

                            ' The second debit goes to the deposit account with its deposit number
                            ' and type RefInterestPaid. Its narration lists the credited accounts,
                            ' for example "1001=60 / 1002=40 / ". A failed insert does not change
                            ' the result.
                            If Not IncomeAcNo = 0 And Not IncomeAcNo = RecoverCustA Then
                                .dlyAcno = pAcNo
                                .Acno = pAcNo
                                .dlyDepositNumber = objDeposit.DepositNumber
                                .dlyTrnDate = WorkingDate
                                .dlyVoucherTakenFrom = ModuleTypesEnum.ModBegin
                                .dlyOperator = Operator_Renamed
                                .dlySupervisor = Operator_Renamed
                                .dlyBranchCode = pBrCode
                                .dlySystemGenerated = 1
                                .dlyDenominationFlag = 1 'For Denominational Balance
                                .dlyAuthorised = 1
                                .dlyTrnProcessType = TransProcessEnum.OnlineProcess
                                .dlyScrollID = vlngDailyScrollId
                                .Amount = mTotalCompoundAmt
                                .dlyTrnAmount = mTotalCompoundAmt
                                .dlyCrDr = TransactionNatureEnum.Debit
                                .dlyParticulars = objDeposit.Acno & "- Interest distributed into" & mCustomerDetailsLUT
                                .dlyTrnType = DailyTrnTypeEnum.RefInterestPaid
                                .dlyTrnProcessType = TransProcessEnum.OnlineProcess
                                .dlyEntryNode = mvarNodeid
                                .dlyAuthoNode = mvarNodeid
                                .EntryNode = mvarNodeid
                                .CurrencyAmount = .dlyTrnAmount
                                .CurrencyRate = 1
                                .dlyCurrencyAmt = .dlyTrnAmount
                                .dlyCurrencyRate = 1
                                If mITDRL.Proc_InsertTrans_SP(mTransactions, 0, Nothing) Then
                                End If
                            End If
                        End If
                    End With
                End If
                ' The credited total is left for the caller. It is zero when nothing was
                ' distributed, including every call that is not non-cumulative.
                vnTotDistAmt = mTotalCompoundAmt
            End With
            mdTrans = Nothing
        Catch ex As Exception
            ' Any error is wrapped with the function and module names and rethrown, so no result
            ' is returned in that case.
            Throw LANVOVEXError(ex, "PostForCummPartyApplyNewFORDrINTGB", g_modName)
        Finally
            mAccounts = Nothing
        End Try
' Reached both by normal fall-through and by the skip jumps from the linked-account path.
HandleSkip:
        Return PostForCummPartyApplyNewFORDrINTGB
    End Function

End Class
