' Builds automatic two-sided transfer postings and a loan overdue table for the
' transfer-transaction class. Three routines read rows from a dFriTrans query and look up each
' account through a bDailyTransactions object's Accounts member. IBC and arbitration contra post
' by setting class-level fields such as Acno, Amount, CreditDebit, LedgerNumber and Particulars
' and then calling DailyTransaction. The FD-to-savings reversal sets the daily-transaction object
' directly and calls InsertUpdateRecord and SaveDepositTransaction. The overdue routine recomputes
' each loan's dues and writes the overdue amount, overdue instalments and balance back through
' UpdateRecordSet; every routine rethrows failures wrapped by LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bFriTrans
    Inherits BusinessCommon
    '
    '**   This class sill provide functionality of
    '**   Tranfer transaction which will credit one
    '**   account and debit another account.
    '
    '** Error Constant
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bFriTrans"
    '
    '** Trun Transfer
    '

    '** IBC Contra -- Provide funtion for IBC Contra.
    Public Function IbcContra(ByVal acnos As Double, ByVal acnoe As Double, ByVal fyn As String, ByVal Hcg As String, ByVal FriTransTrn As Boolean) As Boolean
        '
        Dim amtiss As Decimal
        Dim Amtrel As Decimal
        Dim Amtcanc As Decimal
        '
        Dim Ienum As System.Collections.IEnumerator, Irow As DataRow
        Dim Itab As DataTable
        Try
            '
            Rvrs = fyn
            optFriTrans = Hcg
            FriTransTable = FriTransTrn
            '
            '** Create Network class for this work
            objFriTrans = New dFriTrans
            objDaily = New bDailyTransactions
            '
            '** Get Recordset
            rsMain = objFriTrans.IbcContra(WorkingDate)
            '
            TrnType = TransactionTypeEnum.TTType
            '
            Itab = rsMain
            ' Each row carries a BranchCode and three amounts, issued, released and cancelled, and
            ' each amount is posted to both accounts.
            Ienum = rsMain.Rows.GetEnumerator
            While Ienum.MoveNext
                Irow = CType(Ienum.Current, DataRow)
                With Irow

                    ' Batch and scroll ids are reset to zero for each row before its entries are
                    ' posted.
                    FritransBatch = 0
                    ScrollId = 0
                    BranchCode = .Item("BranchCode")
                    ' Appending an empty string lets a DBNull column convert without an exception,
                    ' and Val then gives 0 for it.
                    amtiss = Val(.Item("AmtIss") & "")
                    Amtrel = Val(.Item("AmtRel") & "")
                    Amtcanc = Val(.Item("amtCanc") & "")

                    ' On the start account, booking is credited and receipt and cancellation are
                    ' debited, and a negative amount flips the side. For example, AmtIss = -500
                    ' posts a 500 debit here.
                    Acno = acnos
                    If objDaily.Accounts.GetRecord(Acno) Then
                        LedgerNumber = objDaily.Accounts.Ledger
                        Amount = Math.Abs(amtiss)
                        CreditDebit = TransactionNatureEnum.Credit
                        If amtiss < 0 Then CreditDebit = TransactionNatureEnum.Debit
                        Particulars = "IBC contra booking"
                        ' DailyTransaction posts using the field values set just above, so each
                        ' call differs only in Amount, CreditDebit and Particulars. There is no
                        ' zero check, so three entries are attempted for every account that is
                        ' found.
                        DailyTransaction()
                        Amount = Math.Abs(Amtrel)
                        CreditDebit = TransactionNatureEnum.Debit
                        If Amtrel < 0 Then CreditDebit = TransactionNatureEnum.Credit
                        Particulars = "IBC contra recv"
                        DailyTransaction()
                        Amount = Math.Abs(Amtcanc)
                        CreditDebit = TransactionNatureEnum.Debit
                        If Amtcanc < 0 Then CreditDebit = TransactionNatureEnum.Credit
                        Particulars = "IBC Cancellation contra "
                        DailyTransaction()
                    End If

                    ' The end account takes the opposite side of each of the three amounts. With
                    ' AmtIss = -500, acnos gets a 500 debit and acnoe gets a 500 credit.
                    Acno = acnoe
                    ' Each account is looked up on its own, so if only one account is found, only
                    ' its three entries are posted for that row.
                    If objDaily.Accounts.GetRecord(Acno) Then
                        LedgerNumber = objDaily.Accounts.Ledger
                        Amount = Math.Abs(amtiss)
                        CreditDebit = TransactionNatureEnum.Debit
                        If amtiss < 0 Then CreditDebit = TransactionNatureEnum.Credit
                        Particulars = "IBC contra booking"
                        DailyTransaction()
                        Amount = Math.Abs(Amtrel)
                        CreditDebit = TransactionNatureEnum.Credit
                        If Amtrel < 0 Then CreditDebit = TransactionNatureEnum.Debit
                        Particulars = "IBC contra recv"
                        DailyTransaction()
                        Amount = Math.Abs(Amtcanc)
                        CreditDebit = TransactionNatureEnum.Credit
                        If Amtcanc < 0 Then CreditDebit = TransactionNatureEnum.Debit
                        Particulars = "IBC Cancellation contra "
                        DailyTransaction()
                    End If
                    '
                End With
            End While
            Itab = Nothing
            ''
            rsMain = Nothing
            objDaily = Nothing
            objFriTrans = Nothing
            ' True is returned only after every row has been processed without an exception.
            IbcContra = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IccContra", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Tops savings accounts back up to their minimum balance by debiting linked term deposits and
    ''' crediting the savings account. It also moves any reverse sweep charge to the account that
    ''' receives those charges.
    ''' </summary>
    Public Function SaviFixFD2SBReversal() As Boolean
        Dim blnResult As Boolean
        Dim drDepositMain As DataRow
        Dim rsFDDetails As DataTable = New DataTable
        Dim decMinBalance, decAmount As Decimal
        Dim objChargeCalc As New bChargeCalc
        Dim strhead As String = ""
        Dim Irow As DataRow
        Dim objFlexiDeposits As dAccountType
        Dim decFlexiDepositBlockAmount As Decimal
        Dim dblFDSweepReceivable As Double
        Dim decReverseSweepAmount As Decimal
        Dim Ienum As System.Collections.IEnumerator

        Try
            objChargeCalc = New bChargeCalc
            objFriTrans = New dFriTrans
            objDaily = New bDailyTransactions
            rsFDDetails = New DataTable

            ' The daily-transaction object is initialised once, and every insert in the loop
            ' reuses it.
            objDaily.InitTrn()
            FriTransTable = False
            rsMain = objFriTrans.SaviFixFD2SBReversal()
            With objDaily.Accounts
                Ienum = rsMain.Rows.GetEnumerator()
                While Ienum.MoveNext()
                    drDepositMain = CType(Ienum.Current, DataRow)
                    ' GetRecord repositions the shared Accounts object on the savings account. At
                    ' the deposit lookup further down, the same object moves to the deposit, so
                    ' members read through it after that point describe the deposit.
                    If .GetRecord(CDbl(drDepositMain("Acno"))) Then
                        mvarBranchCode = .BranchCode
                        dblFDSweepReceivable = .AccountType.ChargeReceivedAccount
                        decReverseSweepAmount = 0
                        ' A reverse sweep charge is computed only when the account type names a
                        ' charge-received account. Otherwise it stays 0 and no charge entries are
                        ' posted.
                        If Not dblFDSweepReceivable = 0 Then
                            decReverseSweepAmount = objChargeCalc.SweepCharges(CDbl(drDepositMain("Acno")), "R", dblFDSweepReceivable)
                        End If
                        ' The deposits are fetched by the row's TDLinkAccount and are visited in
                        ' the order the query returns them.
                        rsFDDetails = objFriTrans.SaviFixFD2SBDeposits(CDbl(drDepositMain("TDLinkAccount")))
                        For Each Irow In rsFDDetails.Rows
                            ' The savings master is reloaded for each deposit, so the balance test
                            ' is made again before every deposit is touched.
                            objDaily.Accounts.AccountMaster.GetRecord(drDepositMain("Acno"), True)
                            If IsDBNull(drDepositMain("MinBalForWithdrawal")) Then
                                decMinBalance = 0
                            Else
                                decMinBalance = drDepositMain("MinBalForWithdrawal")
                            End If
                            ' The minimum is the larger of the row's MinBalForWithdrawal (0 when
                            ' null) and the account's WithBalLimit.
                            If decMinBalance < objDaily.Accounts.AccountMaster.WithBalLimit Then decMinBalance = objDaily.Accounts.AccountMaster.WithBalLimit
                            If objDaily.Accounts.AccountMaster.NetBalance < decMinBalance Then
                                ' The shortfall is the minimum less the net balance, plus the
                                ' sweep charge, rounded up. For example, a minimum of 1000, a net
                                ' balance of 250.40 and a charge of 10 give 759.60, which becomes
                                ' 760.
                                decAmount = decMinBalance - objDaily.Accounts.AccountMaster.NetBalance + decReverseSweepAmount
                                decAmount = System.Math.Ceiling(decAmount)
                                If .GetRecord(CDbl(Irow("Acno")), Irow("DepositNumber")) Then
                                    objFlexiDeposits = New dAccountType
                                    decFlexiDepositBlockAmount = objFlexiDeposits.GetFlexiRevFdInMultipleOff(CInt(Irow("Scheme")), .CurrencyCode)
                                    ' A scheme block amount above 0.5 rounds the shortfall up to a
                                    ' whole multiple. For example, 760 with a block of 100 gives
                                    ' Ceiling(7.6) × 100 = 800.
                                    If decFlexiDepositBlockAmount > 0.5 Then
                                        decAmount = System.Math.Ceiling(decAmount / decFlexiDepositBlockAmount) * decFlexiDepositBlockAmount
                                    End If
                                    ' The debit on the deposit is built here with the savings
                                    ' account number in its particulars. Only the amount and
                                    ' voucher type change in the branches below.
                                    With objDaily
                                        .TrnDate = WorkingDate
                                        .BranchCode = mvarBranchCode
                                        .AcNo = CDbl(Irow("Acno"))
                                        .DepositNumber = CShort(Irow("DepositNumber"))
                                        .CrDr = TransactionNatureEnum.Debit
                                        .TrnType = TransactionTypeEnum.TTType
                                        .VoucherTakenFrom = ModuleTypesEnum.Upload
                                        .VoucherType = VoucherTypesEnum.TransfertoAccount
                                        .SystemGenerated = 1
                                        .Authorised = AuthorisedEnum.Authorised
                                        .EntryNode = mvarNodeID
                                        .OperatorID = mvarUserId
                                        .Supervisor = mvarUserId
                                        .AuthorisationNode = mvarNodeID
                                        .TrnProcessType = TransProcessEnum.SystemProcess
                                        .Particulars = "Payment transfer to " & drDepositMain("Acno")
                                    End With
                                    objDaily.isForSafixReversal = True
                                    .DepositMaster.IsForSafixReversal = True
                                    ' Four cases follow. If the deposit pays out less than the
                                    ' shortfall, its whole deposit amount is taken and the
                                    ' shortfall is reduced. If the principal still free after part
                                    ' withdrawals covers it, principal is taken. If the unpaid net
                                    ' interest covers it, interest is taken. Otherwise interest is
                                    ' taken first and the rest comes from principal.
                                    If .DepositMaster.NetPayable < decAmount Then
                                        decAmount = decAmount - .DepositMaster.NetPayable
                                        Amount = .DepositMaster.DepositAmount
                                        objDaily.Amount = Amount
                                        blnResult = objDaily.InsertUpdateRecord(DataUpdateEnum.Insert)
                                        objDaily.isForSafixReversal = True
                                        blnResult = objDaily.SaveDepositTransaction(0, False, 0)
                                        '
                                    ElseIf decAmount < .DepositMaster.DepositAmount - .DepositMaster.PartWithdrawal Then
                                        Amount = decAmount
                                        objDaily.VoucherType = VoucherTypesEnum.ReceiptalaccountofCash
                                        objDaily.Amount = decAmount
                                        blnResult = objDaily.InsertUpdateRecord(DataUpdateEnum.Insert)
                                        ' WithdrawalWithInterest is cleared on the account type
                                        ' before this principal-only withdrawal is saved.
                                        .AccountType.WithdrawalWithInterest = 0
                                        objDaily.isForSafixReversal = True
                                        blnResult = objDaily.SaveDepositTransaction(0, False, 0)
                                    ElseIf decAmount < .DepositMaster.InterestAmount - .DepositMaster.PartWithdrawalDue - (.DepositMaster.InterestPaid - .DepositMaster.PartWithdrawalPaid) - (.DepositMaster.CummulativeTax - .DepositMaster.PartWithdrawalTax) Then
                                        objDaily.VoucherType = VoucherTypesEnum.InterestPaidoninvestments
                                        Amount = decAmount
                                        objDaily.Amount = decAmount
                                        blnResult = objDaily.InsertUpdateRecord(DataUpdateEnum.Insert)
                                        objDaily.isForSafixReversal = True
                                        blnResult = objDaily.SaveDepositTransaction(0, False, 0)
                                    Else
                                        ' In the mixed case the interest portion is the whole
                                        ' unpaid net interest. Its entry is skipped when that is
                                        ' zero, and the remainder is posted as a principal
                                        ' receipt.
                                        Amount = .DepositMaster.InterestAmount - .DepositMaster.PartWithdrawalDue - (.DepositMaster.InterestPaid - .DepositMaster.PartWithdrawalPaid) - (.DepositMaster.CummulativeTax - .DepositMaster.PartWithdrawalTax)
                                        objDaily.VoucherType = VoucherTypesEnum.InterestPaidoninvestments
                                        objDaily.Amount = Amount
                                        If objDaily.Amount <> 0 Then
                                            blnResult = objDaily.InsertUpdateRecord(DataUpdateEnum.Insert)
                                        End If
                                        Amount = decAmount - Amount
                                        objDaily.VoucherType = VoucherTypesEnum.ReceiptalaccountofCash
                                        objDaily.Amount = Amount
                                        blnResult = objDaily.InsertUpdateRecord(DataUpdateEnum.Insert)
                                        objDaily.isForSafixReversal = True
                                        blnResult = objDaily.SaveDepositTransaction(0, False, 0)
                                        ' The full shortfall is restored on the object so that the
                                        ' credit below posts the whole amount, not the principal
                                        ' remainder.
                                        objDaily.Amount = decAmount
                                    End If
                                    Particulars = "Payment from " & .DepositMaster.Acno & "/" & CInt(.DepositMaster.DepositNumber)
                                    Acno = CDbl(drDepositMain("Acno"))

                                    ' Amount is not set in this block, so the credit carries the
                                    ' last objDaily.Amount from the branch above. That is the
                                    ' deposit amount in the first case and the shortfall in the
                                    ' other three.
                                    With objDaily
                                        .TrnDate = WorkingDate
                                        .BranchCode = mvarBranchCode
                                        .AcNo = Acno
                                        ' AcType is read through the class's default indexer for
                                        ' the account number, and this is repeated for the sweep
                                        ' account below.
                                        .AcType = Me(Acno)
                                        .DepositNumber = 0
                                        .CrDr = TransactionNatureEnum.Credit
                                        .TrnType = TransactionTypeEnum.TTType
                                        .VoucherTakenFrom = ModuleTypesEnum.Upload
                                        .VoucherType = VoucherTypesEnum.SystemVoucher
                                        .Particulars = Particulars
                                        .Authorised = AuthorisedEnum.Authorised
                                        .EntryNode = mvarNodeID
                                        .OperatorID = mvarUserId
                                        .Supervisor = mvarUserId
                                        .AuthorisationNode = mvarNodeID
                                        .TrnProcessType = TransProcessEnum.SystemProcess
                                        blnResult = .InsertUpdateRecord(DataUpdateEnum.Insert)
                                        ' A nonzero sweep charge adds a debit on the savings
                                        ' account and a matching credit on the charge-received
                                        ' account, both for the same amount.
                                        If decReverseSweepAmount = 0 Then
                                        Else
                                            .Amount = decReverseSweepAmount
                                            .CrDr = TransactionNatureEnum.Debit
                                            .Particulars = "Reverse Sweep charges "
                                            blnResult = .InsertUpdateRecord(DataUpdateEnum.Insert)
                                            .AcNo = dblFDSweepReceivable
                                            .AcType = Me(.AcNo)
                                            .CrDr = TransactionNatureEnum.Credit
                                            .Particulars = "Reverse Sweep charges from " & drDepositMain("Acno")
                                            blnResult = .InsertUpdateRecord(DataUpdateEnum.Insert)
                                        End If
                                    End With
                                End If
                            End If
                        Next
                    End If
                End While
            End With
            SaviFixFD2SBReversal = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaviFixFD2SBReversal", g_modName)
        Finally
            ' Shared objects are released in Finally, so they are cleared whether the loop
            ' completes or throws.
            rsMain = Nothing
            rsFDDetails = Nothing
            objDaily = Nothing
            objFriTrans = Nothing
            objChargeCalc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Recomputes each loan account's overdue amount, overdue instalment count and outstanding
    ''' balance in the table the query returns, then saves the table. The caller gets Nothing back.
    ''' </summary>
    Public Function CreateLoanOverDueTable(ByVal sAcno As Double, ByVal eAcno As Double, ByVal strTableName As String) As DataTable
        Dim decBalance As System.Decimal, OD As System.Decimal, OI As System.Decimal
        Dim drMain As DataRow
        Dim Ienum As System.Collections.IEnumerator

        Try
            Dim objAccounts As New bAccounts
            objFriTrans = New dFriTrans
            objAccounts = New bAccounts
            With objAccounts
                ' The account range is narrowed to Long before the query, so any fractional part
                ' of the bounds is dropped.
                rsMain = objFriTrans.GetLoanOverDueTable(CLng(sAcno), CLng(eAcno), strTableName)
                Ienum = rsMain.Rows.GetEnumerator
                While Ienum.MoveNext
                    drMain = CType(Ienum.Current, DataRow)
                    Acno = CDbl(drMain("Acno"))
                    ' The output columns are zeroed first, so a row whose account is not found
                    ' keeps zeros.
                    drMain("OverDue") = 0
                    drMain("overdueinstalment") = 0
                    drMain("Balance") = 0

                    OD = 0
                    OI = 0 : decBalance = 0
                    ' These locals have initialisers and so are reset on every row.
                    Dim m As Decimal = 0, n As Short = 0, overduee As Decimal = 0, intOverDueInstalment As Integer = 0

                    If .GetRecord(Acno) Then
                        With .LoanDetails
                            OI = 0
                            ' A negative principal due is treated as none due.
                            If .DuePrinciple < 0 Then
                                .DuePrinciple = 0
                            End If
                            ' For simple-interest loans, principal due above the loan principal is
                            ' moved into interest due.
                            If .InstallmentType = LoanTypeEnum.SimpleInterest Then
                                'Reducing Balance 
                                OI = .DuePrinciple
                                If OI > .Principle Then
                                    .DueInterest = .DueInterest + (OI - .Principle)
                                    OI = .Principle
                                End If
                                If OI > .DuePrinciple Then .DuePrinciple = OI
                            End If
                            ' Recovered principal beyond what is due covers shortfalls in penal,
                            ' interest and charges, in that order. For example, with RecPrinciple
                            ' 1200, DuePenal 50 and RecPenal 20, the result is RecPenal 50 and
                            ' RecPrinciple 1170.
                            If .RecPrinciple > .DuePrinciple Then
                                If .DuePenal > .RecPenal And .RecPrinciple > 0 Then
                                    If .RecPenal + .RecPrinciple > .DuePenal Then
                                        .RecPrinciple = .RecPrinciple + .RecPenal - .DuePenal
                                        .RecPenal = .DuePenal
                                    Else
                                        .RecPenal = .RecPenal + .RecPrinciple
                                        .RecPrinciple = 0
                                    End If
                                End If
                                If .DueInterest > .RecInterest And .RecPrinciple > 0 Then
                                    If .RecInterest + .RecPrinciple > .DueInterest Then
                                        .RecPrinciple = .RecPrinciple + .RecInterest - .DueInterest
                                        .RecInterest = .DueInterest
                                    Else
                                        .RecInterest = .RecInterest + .RecPrinciple
                                        .RecPrinciple = 0
                                    End If
                                End If
                                If .DueCharges > .RecCharges And .RecPrinciple > 0 Then
                                    If .RecCharges + .RecPrinciple > .DueCharges Then
                                        .RecPrinciple = .RecPrinciple + .RecCharges - .DueCharges
                                        .RecCharges = .DueCharges
                                    Else
                                        .RecCharges = .RecCharges + .RecPrinciple
                                        .RecPrinciple = 0
                                    End If
                                End If
                            End If
                            ' Over-recovery of penal, interest or charges is moved back into
                            ' recovered principal, so no head shows more recovered than due.
                            If .RecPenal > .DuePenal Then
                                .RecPrinciple = .RecPrinciple + .RecPenal - .DuePenal
                                .RecPenal = .DuePenal
                            End If
                            If .RecInterest > .DueInterest Then
                                .RecPrinciple = .RecPrinciple + .RecInterest - .DueInterest
                                .RecInterest = .DueInterest
                            End If
                            If .RecCharges > .DueCharges Then
                                .RecPrinciple = .RecPrinciple + .RecCharges - .DueCharges
                                .RecCharges = .DueCharges
                            End If
                            ' There is no overdue when clear balance plus pending clearing is
                            ' positive, or when no instalment has fallen due yet.
                            Dim blnNoOverdue As Boolean = objAccounts.AccountMaster.ClearBalance + objAccounts.AccountMaster.PendingClg > 0 Or .DueInstalment = 0
                            n = 0
                            ' The loop runs at most twice. The second pass happens only when every
                            ' instalment has fallen due, and it re-reads totals after the
                            ' adjustments.
                            Do
                                m = .DuePrinciple + .DueInterest + .DueCharges + .DuePenal
                                overduee = .RecPrinciple + .RecInterest + .RecCharges + .RecPenal
                                OD = m - overduee
                                If OD < 0 Or blnNoOverdue Then OD = 0
                                ' The balance includes accumulated interest. A zero or positive
                                ' balance skips to writing the row, leaving the instalment count
                                ' at 0 and the balance unnegated.
                                decBalance = objAccounts.AccountMaster.ClearBalance + objAccounts.AccountMaster.PendingClg + objAccounts.AccountMaster.AccumulatedInt
                                If decBalance >= 0 Then GoTo WriteRow
                                ' An overdue larger than the debit balance is capped at that
                                ' balance by lowering principal due until due minus recovered
                                ' equals it.
                                If OD > 0 And Not .DueInstalment = 0 Then
                                    If OD > System.Math.Abs(decBalance) Then
                                        .DuePrinciple = overduee - .DueInterest - .DueCharges - .DuePenal + System.Math.Abs(decBalance)
                                        m = .DuePrinciple + .DueInterest + .DueCharges + .DuePenal
                                        OD = System.Math.Abs(decBalance)
                                    End If
                                End If
                                ' After the first pass, the loop continues only when all
                                ' instalments are due.
                                If Not (.DueInstalment >= .NumberOfInst And n = 0) Then Exit Do
                                If OD < System.Math.Abs(decBalance) Then
                                    ' For a loan with every instalment due, the overdue is raised
                                    ' to the whole debit balance through charges due. For example,
                                    ' a balance of -5000 with an overdue of 4000 adds 1000 to
                                    ' DueCharges.
                                    .DueCharges = .DueCharges + System.Math.Abs(decBalance) - OD
                                    OD = OD + System.Math.Abs(decBalance) - OD
                                End If
                                If decBalance < 0 Then
                                    OD = -decBalance
                                Else
                                    OD = 0
                                End If
                                n = 1
                            Loop
                            ' The value set inside the loop is replaced here by due minus
                            ' recovered, using whatever the loop changed, and floored at zero again.
                            OD = m - overduee
                            If OD < 0 Or blnNoOverdue Then OD = 0
                            ' Paid instalments are derived from the gap between due and recovered,
                            ' using all heads for EMI loans and principal only otherwise. For
                            ' example, 6 due with a gap of 2000 and an instalment of 1000 gives 4
                            ' paid.
                            If (.InstalmentAmount <> 0) Then
                                If .InstallmentType = LoanTypeEnum.EMI Then
                                    m = .DuePrinciple + .DueInterest + .DueCharges + .DuePenal
                                    overduee = .RecPrinciple + .RecInterest + .RecCharges + .RecPenal
                                Else
                                    m = .DuePrinciple
                                    overduee = .RecPrinciple
                                End If
                                If m >= overduee Then
                                    .PaidInstalment = .DueInstalment - ((m - overduee) / .InstalmentAmount)

                                Else
                                    .PaidInstalment = .DueInstalment + ((overduee - m) / .InstalmentAmount)

                                End If
                            End If
                            ' Overdue instalments are due minus paid. In the example above that is
                            ' 2.
                            intOverDueInstalment = .DueInstalment - .PaidInstalment
                            ' The debit balance is negated so that the table holds outstanding as
                            ' a positive figure.
                            decBalance = -decBalance
                        End With
                    End If
' Every path through the row, including a failed lookup and the early jump, ends here to write the
' three columns.
WriteRow:
                    drMain("OverDue") = OD
                    drMain("overdueinstalment") = intOverDueInstalment
                    drMain("Balance") = decBalance
                End While
                ' The table is saved once after all rows have been updated.
                objFriTrans.UpdateRecordSet(rsMain)
                rsMain = Nothing
            End With
            objAccounts = Nothing
            objFriTrans = Nothing
            CreateLoanOverDueTable = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateLoanOverDueTable", g_modName)
        End Try
    End Function
    '*****************************************************************
    '**
    '**   Name: ArbitrationContra
    '**   Input: Nothing
    '**   Output: Boolean
    '**   Description: Create entries of Arbitration Contra
    '**
    '
    Public Function ArbitrationContra(ByVal Hcg As String, ByVal FriTransTrn As Boolean) As Boolean
        Dim Irow As DataRow
        Dim Itab As DataTable
        Dim Ienum As System.Collections.IEnumerator
        ' Posts, for each row with a nonzero total, a credit to the arbitration GL account and a
        ' debit of the same amount to the contra account.
        Try
            '
            optFriTrans = Hcg
            FriTransTable = FriTransTrn
            '
            '** Create Network class for this work
            objFriTrans = New dFriTrans
            objDaily = New bDailyTransactions
            '
            '** Get Recordset
            rsMain = objFriTrans.ArbitrationContra()
            '
            TrnType = TransactionTypeEnum.TTType
            '
            Itab = rsMain
            Ienum = rsMain.Rows.GetEnumerator
            While Ienum.MoveNext
                Irow = CType(Ienum.Current, DataRow)
                With Irow

                    ' Batch and scroll ids are reset to zero for each row before posting.
                    FritransBatch = 0
                    ScrollId = 0
                    BranchCode = .Item("BranchCode")

                    Acno = .Item("ArbitrationGLAcno")
                    '** if amount is not cant trn then only proceed
                    Amount = CDec(Math.Abs(.Item("totbal")))
                    ' Rows with a zero total post nothing.
                    If Amount <> 0 Then
                        If objDaily.Accounts.GetRecord(Acno) Then
                            Particulars = "Arbitration Balance "
                            LedgerNumber = objDaily.Accounts.Ledger
                            CreditDebit = TransactionNatureEnum.Credit
                            DailyTransaction()

                            ' Amount and Particulars carry over from the credit, so the debit
                            ' matches it. The debit is skipped if the contra account is not found,
                            ' even though the credit has already been posted.
                            Acno = .Item("contraacno")
                            If objDaily.Accounts.GetRecord(Acno) Then
                                CreditDebit = TransactionNatureEnum.Debit
                                LedgerNumber = objDaily.Accounts.Ledger
                                DailyTransaction()
                            End If
                        End If
                    End If
                End With
            End While
            Itab = Nothing
            ''
            rsMain = Nothing
            objDaily = Nothing
            objFriTrans = Nothing
            ' True is returned only after every row has been processed without an exception.
            ArbitrationContra = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ArbitrationContra", g_modName)
        End Try
    End Function

End Class
