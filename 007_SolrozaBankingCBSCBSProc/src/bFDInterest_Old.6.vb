' Posts a fixed deposit's interest or tax amount to the party's account. For non-cumulative
' payouts it then passes the net interest on, either in one credit to the bank's ECS deposit
' ledger or split by percentage across a list of target accounts, and balances those credits with
' a debit. A single bDailyTransactions object is filled and inserted again and again, so each
' entry overwrites only the properties it sets and the others carry over from the previous
' posting. The first successful insert records the scroll ID and batch number in the shared fields
' vlngDailyScrollId and vlngTDBatchNumber, and later entries are stamped with that scroll ID. The
' fields objDeposit and objAcType must be loaded before the call, and the total actually
' distributed is left in vnTotDistAmt.
Option Explicit On
Imports System.Transactions
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Configuration
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Partial Public Class bFDInterest_Old
    Inherits BusinessCommon
#Region "Common"
#End Region
#Region "Procedures"
#Region "Post for Cumm. - Int. Paid for Party's - with Apply Facility at Maturity"
    ''' <summary>
    ''' Returns False when party effect is off, when the amount is zero or when the first posting
    ''' fails. It becomes True once the first posting, and any day-begin payable mirror, succeeds,
    ''' and goes back to False only if the closing debit fails. pCurAmt is ByVal, so the tax
    ''' deduction and over-interest addition below change only the local copy. mRecoverableint is
    ''' ByRef and receives the amount to recover when the net amount turns non-positive.
    ''' </summary>
    Private Function PostForCummPartyApply(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, ByVal pIsTDSEntry As Short, Optional ByVal pIsForNonCum As Boolean = False, Optional ByVal pIsForLastInt As Boolean = False, Optional ByVal pCurAmtOverInt As Decimal = 0, Optional ByVal pCurTaxAmt As Decimal = 0, Optional ByVal pIsPayThroughECS As Boolean = False, Optional ByVal bECSClientRefno As Integer = 0, Optional ByRef mRecoverableint As Double = 0, Optional ByVal mIsLienAc As Boolean = False) As Boolean
        Dim objDailyTran As New bDailyTransactions
        Dim eResumeIndex As String
        Dim mOK As Boolean
        Dim mPartyName As String = ""
        Dim mInterestAc As Double
        Dim mIntPayableAc As Double
        Dim mDepositGLAc As Double
        Dim mChargesReceivableAcno As Double
        Dim mTDSAc As Double
        Dim mPaycrCode As Short
        Dim mBankName As String
        Dim mECSCode As String
        Dim mDepositAc As Double
        Dim mFitCode As String
        Dim mBenfAcNo As String
        Dim mFDAc As String
        Dim mFDNo As Short
        Dim mFDoB As Object
        Dim mAmount As Decimal
        Dim mPayableAmt As Decimal
        Dim mIntRate As Decimal
        Dim mIntCategory As Short
        Dim mDOM As Object
        Dim mProductCode As Integer
        Dim eCurAmount As Decimal
        Dim eTotalTransAmount As Decimal
        Dim mCurCode As Short
        Dim mCircleCode As Integer
        Dim mCRNo As String
        Dim mFeeAcno As Double
        Dim objCurrency As bCurrency
        Dim mECSClientAcno As Double
        Dim mVoucherGenerated As Boolean
        Dim mLineItem As String
        Dim vntArrlineItem As Object
        Dim vntSplitItem As Object
        Dim intArrLoop As Integer
        Dim cnt As Integer
        Dim eInterestRate() As Double
        Dim ePercentage() As Single
        Dim eSplitItem() As String
        Dim eArrLoop As Object
        Dim eCustNo() As String
        Dim ePayableAmount() As Decimal
        Try

            ' Leaving here before the result is set returns False and posts nothing.
            If Not Me.PartyEffect Then Exit Function

            objDailyTran = New bDailyTransactions

            ' These account type GL numbers steer the rest of the flow. Whether mIntPayableAc
            ' equals mDepositGLAc decides between mirroring entries on a separate payable ledger
            ' and debiting the deposit account itself.
            mTDSAc = Me.objAcType.TDSPayableGLAccount              '=== TDS Account
            mInterestAc = Me.objAcType.InterestPaidAccount         '=== Which Ac to be Debited   ====
            mIntPayableAc = Me.objAcType.InterestPayableAccount    '=== Which Ac to be Credited Interest Provision Payable Account --- Auto Renewal Account (if Not Zero)
            mDepositGLAc = Me.objAcType.GLAccountNumber            '==== Which Ac to be Debited   Principle Amount
            mChargesReceivableAcno = Me.objAcType.ChargesReceivableAcno
            '===== Principle Amount  ===== 
            If pCurAmt = 0 Then Exit Function
            ' A zero amount has already stopped with a False result. A negative amount is posted
            ' below as a reversal debit, and the method then stops after the party entry.
            With objDailyTran
                .CrDr = TransactionNatureEnum.Credit
                .DepositNumber = Me.objDeposit.DepositNumber
                ' A tax entry against an account whose base type is not Deposits clears the
                ' deposit number and posts as Cash_Deposit. Otherwise a separate payable ledger
                ' makes the entry OtherRecovery, and a payable ledger equal to the deposit GL
                ' makes it Cash_Deposit.
                If pIsTDSEntry = 1 And Me.gBaseType(pAcNo) <> AccountBaseEnum.Deposits Then
                    .DepositNumber = 0
                    .TrnType = TransactionTypeEnum.Cash_Deposit
                ElseIf mIntPayableAc <> mDepositGLAc Then
                    .TrnType = TransactionTypeEnum.OtherRecovery
                Else
                    .TrnType = TransactionTypeEnum.Cash_Deposit
                End If
                .AcNo = pAcNo
                .TrnDate = Me.WorkingDate
                .Amount = pCurAmt
                .VoucherType = VoucherTypesEnum.OTHERSVOUCHER
                .VoucherTakenFrom = ModuleTypesEnum.DepositModule
                .OperatorID = Me.Operator_Renamed
                .Supervisor = Me.Operator_Renamed
                .Authorised = 1
                .BranchCode = pBrCode
                ' Tax entries are debits on the party account. Interest entries are credits unless
                ' the amount is negative, in which case the absolute value is debited as a
                ' reversal; for example, -25 posts a debit of 25.
                If pIsTDSEntry = 1 Then
                    .Particulars = " Tax Payable - by party " & Me.objDeposit.Acno & "/" & Me.objDeposit.DepositNumber
                    .CrDr = TransactionNatureEnum.Debit
                Else
                    .Particulars = " Interest Receive  Int.Rate = " & Me.objDeposit.InterestRate & " on " & Me.objDeposit.DepositAmount & " from Int.Paid A/c " & mInterestAc
                    If pCurAmt < 0 Then
                        .CrDr = TransactionNatureEnum.Debit
                        .Amount = Math.Abs(pCurAmt)
                        .Particulars = "Reversal of Excess Interest = " & Me.objDeposit.InterestRate & " on " & Me.objDeposit.DepositAmount & " from Int.Paid A/c " & mInterestAc
                    End If
                End If
                .SystemGenerated = 1
                .DenominationFlag = 1
                .Authorised = 1
                .TrnProcessType = TransProcessEnum.Posting
                .ScrollID = vlngDailyScrollId
                ' On success the party name is taken from the loaded account for the remittance
                ' details used later. The scroll and batch numbers are stored only if none were
                ' set yet, so every posting in this run shares them.
                If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                    mPartyName = .Accounts.Name
                    mOK = True
                    If vlngDailyScrollId = 0 Then
                        vlngDailyScrollId = .ScrollID
                    End If
                    If vlngTDBatchNumber = 0 Then
                        vlngTDBatchNumber = .TDBatchNumber
                    End If
                    ' When run from day begin with a separate payable ledger, the same entry is
                    ' repeated on mIntPayableAc with no deposit number, keeping the same amount
                    ' and credit or debit side. If that insert fails the method returns False,
                    ' even though the party entry is already inserted.
                    If Not pIsTDSEntry = 1 Then
                        If vblnIsCalledFromDayBegin Then
                            If mIntPayableAc <> mDepositGLAc Then
                                .TrnType = TransactionTypeEnum.Cash_Deposit
                                .AcNo = mIntPayableAc
                                .ScrollID = vlngDailyScrollId
                                .DepositNumber = 0
                                .TrnProcessType = TransProcessEnum.Posting
                            End If
                            If mIntPayableAc <> mDepositGLAc Then
                                If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                Else
                                    mOK = False
                                End If
                            End If
                        End If
                    End If
                Else
                    mOK = False
                End If
                ' Reaching the tax section depends on mOK being True.
                If Not mOK Then Exit Function
                ' From here on the result stays True unless the closing debit fails. The outcome
                ' of the tax mirror entry below is not checked.
                PostForCummPartyApply = True
                '--------- TDS Section - Reverse Transaction - Separate Entry  -------------------
                If pIsTDSEntry = 1 Then
                    ' For a CBS bank posting tax to a non-deposit account nothing more is posted.
                    ' Otherwise a separate payable ledger receives a matching Transfer debit with
                    ' the same tax narration.
                    If GetBankNature() = BankNatureEnum.CBS And Me.gBaseType(pAcNo) <> AccountBaseEnum.Deposits Then

                    Else
                        If mIntPayableAc <> mDepositGLAc Then
                            .CrDr = TransactionNatureEnum.Debit
                            .DepositNumber = 0
                            .Particulars = " Tax Payable - by party " & Me.objDeposit.Acno & "/" & Me.objDeposit.DepositNumber
                            .TrnType = TransactionTypeEnum.Transfer
                            .AcNo = mIntPayableAc
                            .ScrollID = vlngDailyScrollId
                            .TrnProcessType = TransProcessEnum.Posting
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            End If
                        End If
                    End If
                End If
                '=============== Interest Amount Expense Accounts
            End With
            '-----------------
            If pCurAmt < 0 Then Exit Function
            ' Like reversals, tax entries end here with a True result, so only positive interest
            ' goes on to distribution.
            If pIsTDSEntry = 1 Then Exit Function
            '=======
            If pIsForNonCum Then

                ' Tax is deducted only when it is non-zero and smaller than the amount, which
                ' keeps the net positive. For example, 1000 with tax 100 leaves 900, while a tax
                ' of 1200 is ignored and the full 1000 goes forward.
                If pCurTaxAmt <> 0 And pCurTaxAmt < pCurAmt Then
                    pCurAmt = pCurAmt - pCurTaxAmt
                End If
                '=================================================================================
                '                        ECS Entry Start
                '=================================================================================
                If pIsPayThroughECS Then
                    ' The ECS ledger account comes from the INR currency record. If that record or
                    ' the account is missing, or the account is closed, nothing is credited, the
                    ' total stays zero and no closing debit is posted.
                    objCurrency = New bCurrency
                    If objCurrency.GetRecord("INR") Then
                        mDepositAc = objCurrency.ECSDepositGLAc
                        If objDailyTran.Accounts.GetRecord(mDepositAc, Nothing, 0, 0, True, True) AndAlso Not objDailyTran.Accounts.Status = AccountStatusEnum.AccountClosed Then
                            ' The over-interest amount is added to the net interest so the whole
                            ' sum reaches the ECS ledger in one credit; for example, 800 and 20
                            ' give a credit of 820.
                            pCurAmt = pCurAmt + pCurAmtOverInt
                            eCurAmount = pCurAmt
                            With objDailyTran
                                .CrDr = TransactionNatureEnum.Credit
                                .AcNo = mDepositAc
                                .TrnType = TransactionTypeEnum.Cash_Deposit
                                .TrnDate = Me.WorkingDate
                                .Amount = eCurAmount
                                .VoucherType = VoucherTypesEnum.OTHERSVOUCHER
                                .VoucherTakenFrom = ModuleTypesEnum.DepositModule
                                .OperatorID = Me.Operator_Renamed
                                .Supervisor = Me.Operator_Renamed
                                .Authorised = 1
                                .BranchCode = pBrCode
                                .Particulars = Me.objDeposit.Acno & "/" & Me.objDeposit.DepositNumber & " - Interest from " & Me.objDeposit.Acno & "/" & Me.objDeposit.DepositNumber & " FD Rt." & Me.objDeposit.InterestRate & " on " & Me.objDeposit.DepositAmount & " through ECS "
                                .SystemGenerated = 1
                                .DenominationFlag = 1
                                .Authorised = 1
                                .TrnProcessType = TransProcessEnum.Posting
                                .ScrollID = vlngDailyScrollId
                                ' A profit-and-loss account of expense or income nature needs
                                ' remittance details. Expense accounts post a bank commission
                                ' voucher with code BC. Income accounts post a DD commission
                                ' voucher with code DD and the account's constituent bank code.
                                If .Accounts.BaseType = AccountBaseEnum.PL AndAlso (.Accounts.GLPL.AccountNature = AccountNatureEnum.Expendeture Or .Accounts.GLPL.AccountNature = AccountNatureEnum.Income) Then
                                    If .RemitDetails Is Nothing Then .RemitDetails = New bTrnRemitDetails
                                    If .Accounts.GLPL.AccountNature = AccountNatureEnum.Expendeture Then                       'Expence Account
                                        .VoucherType = VoucherTypesEnum.BankCommisionVoucher
                                        .RemitDetails.SUBTRCODE = "BC"
                                    Else                                                                                        'Income Account
                                        .VoucherType = VoucherTypesEnum.DD_Commission
                                        .RemitDetails.SUBTRCODE = "DD"
                                        .RemitDetails.RemConstituentBankCode = GetConstBankCode(.AcNo)
                                    End If
                                    .RemitDetails.RemmiterName = mPartyName 'RemmiterName
                                    ' eSplitItem is filled only in the distribution branch, so
                                    ' here it is still Nothing and the favouring name falls back
                                    ' to the party name captured by the first posting.
                                    If eSplitItem Is Nothing OrElse Trim(eSplitItem(eArrLoop)) = "" Then                              'Favouring Name
                                        .RemitDetails.Favouring = mPartyName  'RemmiterName
                                    Else
                                        .RemitDetails.Favouring = Trim(eSplitItem(eArrLoop))
                                    End If
                                    .RemitDetails.BCRemarks = Me.objDeposit.Acno & "/" & Me.objDeposit.DepositNumber       'Remarks
                                    ' The remarks get the provision due date, formatted
                                    ' day-month-year, only when that value is a valid date.
                                    If IsDate(Me.objDeposit.ProvisionDueDate) Then
                                        .RemitDetails.BCRemarks = .RemitDetails.BCRemarks & ".Interest Applied Upto " & VB6.Format(Me.objDeposit.ProvisionDueDate, "dd-MM-yyyy")
                                    End If
                                    .RemitDetails.AuthoriseSign1 = Me.Operator_Renamed
                                    .RemitDetails.AuthoriseSign2 = Me.Operator_Renamed
                                    .RemitDetails.Commission = 0
                                End If
                                ' Term loan accounts post as transfer vouchers, replacing any
                                ' voucher type chosen above.
                                If .Accounts.BaseType = AccountBaseEnum.TermLoans Then
                                    .VoucherType = VoucherTypesEnum.TransferVoucher
                                End If
                                ' Only a successful insert adds to the total and to the narration
                                ' list, which records the ECS ledger at 100 percent. The result of
                                ' GenerateFDIntthroughECS is not checked.
                                If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                    eTotalTransAmount = eTotalTransAmount + eCurAmount
                                    vntArrlineItem = vntArrlineItem & mDepositAc & "=" & 100 & " / "
                                    If GenerateFDIntthroughECS(bECSClientRefno, Me.objDeposit.Acno, pBrCode, .Amount, Me.objDeposit.DepositNumber) Then
                                    End If
                                End If
                            End With
                        End If
                    End If
                Else
#Region " if Int lien AC is there do not change Interest in other Accounts and consider it as Npa. "
                    ' A lien account whose type is NPA-exempted ends here with a True result and
                    ' no distribution, and vnTotDistAmt is left unchanged.
                    If mIsLienAc AndAlso objAcType.IsNPAExempted = 1 Then
                        Exit Function
                    End If
#End Region
                    ' fGetMultipleIntAplAc returns one record per target, with records separated
                    ' by "|" and fields by "^". An empty result jumps to ExitFunction, which skips
                    ' both assignments to vnTotDistAmt, so it keeps its previous value.
                    eResumeIndex = fGetMultipleIntAplAc(pAcNo)
                    If eResumeIndex = "" Then
                        GoTo ExitFunction
                    End If
                    ' vnTotDistAmt holds the net amount before over-interest only until the end,
                    ' where it is replaced by the total actually posted.
                    vnTotDistAmt = pCurAmt
                    ' The appended "|" makes Split return one extra element, and the arrays are
                    ' sized to UBound - 1. For example, "A|B" becomes "A|B|", splits into three
                    ' elements and yields two targets at indexes 0 and 1.
                    eResumeIndex = eResumeIndex + "|"
                    vntArrlineItem = Split(eResumeIndex, "|")
                    ReDim eInterestRate(UBound(vntArrlineItem) - 1)
                    ReDim ePercentage(UBound(vntArrlineItem) - 1)
                    ReDim eSplitItem(UBound(vntArrlineItem) - 1)
                    ReDim eCustNo(UBound(vntArrlineItem) - 1)
                    ' Field 0 is the target account number, which is used later as AcNo despite
                    ' the array name. Field 1 is its percentage, field 5 goes into eCustNo and
                    ' field 9 is the favouring name. A record with fewer than ten fields raises an
                    ' index error, which the Catch block rethrows.
                    For eArrLoop = 0 To UBound(vntArrlineItem) - 1
                        vntSplitItem = Split(vntArrlineItem(eArrLoop), "^")
                        eInterestRate(eArrLoop) = vntSplitItem(0)
                        ePercentage(eArrLoop) = vntSplitItem(1)
                        eSplitItem(eArrLoop) = vntSplitItem(9)
                        eCustNo(eArrLoop) = vntSplitItem(5)
                    Next
                    ' The variable is cleared and reused to build the narration listing each
                    ' posted target and its percentage.
                    vntArrlineItem = ""
                    ' The over-interest amount is added once, so every target's share is taken
                    ' from the same total. With 900 and 50, each target splits 950.
                    pCurAmt = pCurAmt + pCurAmtOverInt
                    For eArrLoop = 0 To UBound(eInterestRate)
                        ' Deposit targets are looked up with 1 as the second argument and all
                        ' other targets with 0. A target that is not found, or is closed, gets no
                        ' entry.
                        If objDailyTran.Accounts.GetRecord(eInterestRate(eArrLoop), IIf(Me.gBaseType(eInterestRate(eArrLoop)) = AccountBaseEnum.Deposits, 1, 0), 0, 0, True, True) AndAlso Not objDailyTran.Accounts.Status = AccountStatusEnum.AccountClosed Then
                            ' Prematurely closed deposit targets and the deposit's own account
                            ' number are skipped. Their percentages are not passed to other
                            ' targets, so the total posted is smaller than the amount.
                            If (objDailyTran.Accounts.BaseType = AccountBaseEnum.Deposits And objDailyTran.Accounts.DepositMaster.Status = DepositStatusEnum.PreMatured) = True Then
                                'Do not Apply interest In PremAtured Accounts
                            Else
                                If eInterestRate(eArrLoop) = Me.objDeposit.Acno Then
                                    '-----7.4.2024, Dont apply Interest again for delay days followed by bValidate---
                                Else
                                    ' The net amount can only be zero or negative here when the
                                    ' over-interest amount is negative enough. Its absolute value
                                    ' is then debited once to the charges receivable account,
                                    ' returned through mRecoverableint, and the loop stops. For
                                    ' example, 100 with over-interest -130 debits 30 and sets
                                    ' mRecoverableint to 30. No share is posted, so the closing
                                    ' debit is skipped.
                                    If pCurAmt <= 0 Then
                                        With objDailyTran
                                            .CrDr = TransactionNatureEnum.Debit
                                            .AcNo = mChargesReceivableAcno
                                            .TrnType = TransactionTypeEnum.Cash_Deposit
                                            .TrnDate = Me.WorkingDate
                                            .Amount = Math.Abs(pCurAmt)
                                            .VoucherType = VoucherTypesEnum.OTHERSVOUCHER
                                            .VoucherTakenFrom = ModuleTypesEnum.DepositModule
                                            .OperatorID = Me.Operator_Renamed
                                            .Supervisor = Me.Operator_Renamed
                                            .Authorised = 1
                                            .BranchCode = pBrCode
                                            .Particulars = "TDS Amount to be recover from " & Me.objDeposit.Acno & "/" & Me.objDeposit.DepositNumber & " FD Rt." & Me.objDeposit.InterestRate & " on " & Me.objDeposit.DepositAmount & " %  :" & Me.objDeposit.ReceiptNumber
                                            .SystemGenerated = 1
                                            .DenominationFlag = 1
                                            .Authorised = 1
                                            .TrnProcessType = TransProcessEnum.Posting
                                            .ScrollID = vlngDailyScrollId
                                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                                mRecoverableint = Math.Abs(pCurAmt)
                                            End If
                                        End With
                                        Exit For
                                    Else
                                        ' Each share is the current amount times the percentage
                                        ' over 100, computed in Decimal. For example, 950 at
                                        ' 40 gives 380. Shares are not rounded or balanced to the
                                        ' total; eTotalTransAmount sums only the shares actually
                                        ' inserted.
                                        eCurAmount = pCurAmt * CDec(ePercentage(eArrLoop)) / 100
                                        With objDailyTran
                                            .CrDr = TransactionNatureEnum.Credit
                                            .AcNo = eInterestRate(eArrLoop)
                                            .TrnType = TransactionTypeEnum.Cash_Deposit
                                            .TrnDate = Me.WorkingDate
                                            .Amount = eCurAmount
                                            .VoucherType = VoucherTypesEnum.OTHERSVOUCHER
                                            .VoucherTakenFrom = ModuleTypesEnum.DepositModule
                                            .OperatorID = Me.Operator_Renamed
                                            .Supervisor = Me.Operator_Renamed
                                            .Authorised = 1
                                            .BranchCode = pBrCode
                                            ' The default narration carries the deposit account
                                            ' and number, the rate, the principal, the target's
                                            ' percentage and the receipt number.
                                            .Particulars = "Interest from " & Me.objDeposit.Acno & "/" & Me.objDeposit.DepositNumber & " FD Rt." & Me.objDeposit.InterestRate & " on " & Me.objDeposit.DepositAmount & "  PCT :" & ePercentage(eArrLoop) & " %  :" & Me.objDeposit.ReceiptNumber
                                            ' For one configured BankShortName value, the
                                            ' narration is replaced by a short form. It is built
                                            ' from the account type's alpha code, the numeric
                                            ' value of the last six characters of the deposit
                                            ' account number and the deposit number.
                                            If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "VALVATIA" Then
                                                .Particulars = objAcType.AlphaCode & "-" & Val(Strings.Right(objDeposit.Acno, 6)) & "/" & objDeposit.DepositNumber & " Int."
                                            End If
                                            .SystemGenerated = 1
                                            .DenominationFlag = 1
                                            .Authorised = 1
                                            .TrnProcessType = TransProcessEnum.Posting
                                            .ScrollID = vlngDailyScrollId
                                            ' The same remittance rules as the ECS branch apply,
                                            ' except that a non-empty field 9 in the target's
                                            ' record replaces the party name as the favouring
                                            ' name.
                                            If .Accounts.BaseType = AccountBaseEnum.PL AndAlso (.Accounts.GLPL.AccountNature = AccountNatureEnum.Expendeture Or .Accounts.GLPL.AccountNature = AccountNatureEnum.Income) Then
                                                If .RemitDetails Is Nothing Then .RemitDetails = New bTrnRemitDetails
                                                If .Accounts.GLPL.AccountNature = AccountNatureEnum.Expendeture Then                       'Expence Account
                                                    .VoucherType = VoucherTypesEnum.BankCommisionVoucher
                                                    .RemitDetails.SUBTRCODE = "BC"
                                                Else                                                                                        'Income Account
                                                    .VoucherType = VoucherTypesEnum.DD_Commission
                                                    .RemitDetails.SUBTRCODE = "DD"
                                                    .RemitDetails.RemConstituentBankCode = GetConstBankCode(.AcNo)
                                                End If
                                                .RemitDetails.RemmiterName = mPartyName 'RemmiterName
                                                If Trim(eSplitItem(eArrLoop)) = "" Then                              'Favouring Name
                                                    .RemitDetails.Favouring = mPartyName  'RemmiterName
                                                Else
                                                    .RemitDetails.Favouring = Trim(eSplitItem(eArrLoop))
                                                End If
                                                .RemitDetails.BCRemarks = Me.objDeposit.Acno & "/" & Me.objDeposit.DepositNumber       'Remarks
                                                If IsDate(Me.objDeposit.ProvisionDueDate) Then
                                                    .RemitDetails.BCRemarks = .RemitDetails.BCRemarks & ".Interest Applied Upto " & VB6.Format(Me.objDeposit.ProvisionDueDate, "dd-MM-yyyy")
                                                End If
                                                .RemitDetails.AuthoriseSign1 = Me.Operator_Renamed
                                                .RemitDetails.AuthoriseSign2 = Me.Operator_Renamed
                                                .RemitDetails.Commission = 0
                                            End If
                                            If .Accounts.BaseType = AccountBaseEnum.TermLoans Then
                                                .VoucherType = VoucherTypesEnum.TransferVoucher
                                            End If
                                            ' Recurring deposit targets, with scheme nature "R",
                                            ' post as an RD closure voucher with deposit number 1.
                                            If .Accounts.BaseType = AccountBaseEnum.Deposits And .Accounts.SchemeNature = "R" Then
                                                .VoucherType = VoucherTypesEnum.RDClosure
                                                .DepositNumber = 1
                                            End If
                                            ' Only inserted shares are added to the total and
                                            ' appended to the narration list as "account=percent /
                                            ' ".
                                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                                eTotalTransAmount = eTotalTransAmount + eCurAmount
                                                vntArrlineItem = vntArrlineItem & eInterestRate(eArrLoop) & "=" & ePercentage(eArrLoop) & " / "
                                            End If
                                        End With
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
                ' The voucher type is reset because the last credit may have set it to a
                ' commission, transfer or RD closure voucher.
                objDailyTran.VoucherType = VoucherTypesEnum.OTHERSVOUCHER
                ' When nothing was posted no balancing debit is made. This happens when there are
                ' no targets, every target was skipped, the recovery case applied or the ECS
                ' credit failed.
                If eTotalTransAmount > 0 Then
                    ' The posted total is debited from the payable ledger when it is separate, and
                    ' otherwise from the deposit account with its deposit number, which balances
                    ' the credits above. A failed insert sets the result to False.
                    If mIntPayableAc <> mDepositGLAc Then       'Auto Renewal Principle amount transfer into Pledge Account
                        objDailyTran.AcNo = mIntPayableAc
                    Else
                        objDailyTran.AcNo = pAcNo
                        objDailyTran.DepositNumber = Me.objDeposit.DepositNumber
                    End If
                    objDailyTran.Amount = eTotalTransAmount
                    objDailyTran.CrDr = TransactionNatureEnum.Debit
                    objDailyTran.Particulars = Me.objDeposit.Acno & "- Interest distributed on " & Me.objDeposit.DepositAmount & " from Int.Paid A/c " & mInterestAc
                    objDailyTran.TrnProcessType = TransProcessEnum.Posting
                    If Not objDailyTran.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        PostForCummPartyApply = False
                    End If
                    ' When a non-zero, separate payable ledger was used, the same total is also
                    ' debited from the deposit account as OtherRecovery. Its narration lists each
                    ' target and percentage, and the result of this insert is not checked.
                    If mIntPayableAc <> 0 And mIntPayableAc <> mDepositGLAc Then
                        objDailyTran.AcNo = pAcNo
                        objDailyTran.DepositNumber = Me.objDeposit.DepositNumber
                        objDailyTran.TrnDate = Me.WorkingDate
                        objDailyTran.VoucherTakenFrom = ModuleTypesEnum.DepositModule
                        objDailyTran.OperatorID = Me.Operator_Renamed
                        objDailyTran.Supervisor = Me.Operator_Renamed
                        objDailyTran.BranchCode = pBrCode
                        objDailyTran.SystemGenerated = 1
                        objDailyTran.DenominationFlag = 1
                        objDailyTran.Authorised = 1
                        objDailyTran.TrnProcessType = TransProcessEnum.Posting
                        objDailyTran.ScrollID = vlngDailyScrollId
                        objDailyTran.Amount = eTotalTransAmount
                        objDailyTran.CrDr = TransactionNatureEnum.Debit
                        objDailyTran.Particulars = Me.objDeposit.Acno & "- Interest distributed into" & vntArrlineItem
                        objDailyTran.TrnType = TransactionTypeEnum.OtherRecovery
                        objDailyTran.TrnProcessType = TransProcessEnum.Posting
                        If objDailyTran.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        End If
                    End If
                End If

                '                        ECS Entry End
                '=================================================================================
            End If
            ' Without the non-cumulative flag no share is posted, so vnTotDistAmt becomes 0.
            ' Otherwise it holds the sum of the inserted credits; for example, shares of 380 and
            ' 570 give 950.
            vnTotDistAmt = eTotalTransAmount
' Reached at the normal end and by the jump taken when no distribution list exists; the
' transaction object is released here.
ExitFunction:
            objDailyTran = Nothing
        Catch ex As Exception
            ' Any error, including a short record in the distribution list, is wrapped by
            ' LANVOVEXError with the method and module names and rethrown. Entries already
            ' inserted are not undone in this method.
            Throw LANVOVEXError(ex, "PostForCummPartyApply", g_modName)
        End Try
    End Function
#End Region
#End Region
End Class
