' Runs three batch jobs for the working date over rows fetched into the shared rsMain table. The
' first pays lien accounts out of the deposits that carry the lien, the second moves loan
' instalments forward and records what is overdue on them, and the third sweeps surplus balances
' of linked accounts into new fixed deposits. Each posting leg sets the shared fields AcNo,
' BranchCode, Amount, CreditDebit, TrnType, VoucherType, Particulars and DepositNumber, then calls
' DailyTransaction. objDaily.Accounts holds one loaded account at a time, so the order of
' GetRecord calls decides whose master, deposit and link data later lines read.
Imports System.Configuration
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bNewDate
    Inherits BusinessCommon

#Region "Declarations"
    ' Transaction type 3 is the transfer within the bank that the other postings of this class
    ' (overdue GL transfers) also use.
    Private Const vbTransferWithin As Short = 3
    ' Voucher types of the lien payment and deposit transfer postings, taken as the voucher types
    ' of the same meaning.
    Private Const vcNewDeposit As Short = VoucherTypesEnum.VchrDailyDeposit
    Private Const vcDDSMatured As Short = VoucherTypesEnum.DailyDepositPayment
    Private Const vcFDMatured As Short = VoucherTypesEnum.MaturedDepositPayment
    Private Const vcTDMatured As Short = VoucherTypesEnum.Term_Deposit_Maturity_Transfer
    Private Const vcFDInterestAdvance As Short = VoucherTypesEnum.Term_Deposit_Interest_Payment
    Private Const vcAdvisory As Short = VoucherTypesEnum.cDebitAdvice

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' For each lien deposit returned for the working date, debits the deposit in one or more
    ''' postings and credits the account named on the lien. It then reduces or cancels the lien
    ''' record. A row is skipped without any posting when its deposit, its lien or the lien's
    ''' account cannot be loaded.
    ''' </summary>
    Public Sub LienPayment()

        Dim dblOriInst As Decimal
        Dim AmtReturned As Decimal
        Dim blnFound As Boolean
        Dim mintSerialNo As Short
        Dim objIntApply As bIntApply
        Dim objIntCalc As bIntCalc
        Dim bLien As bLien
        Dim IntTax, IntAmount As Decimal
        Dim IntNature As TransactionNatureEnum
        Dim IntPaid As Decimal

        Try
            Dim DepAcNo As Double
            bLien = New bLien
            TrnFieldINI()
            rsMain = objNewDate.GetRecordsForLienDeposit(WorkingDate)
            If rsMain Is Nothing Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            TotalRecords = rsMain.Rows.Count
            Dim intCount As Integer

            With rsMain
                For intCount = 0 To rsMain.Rows.Count - 1

                    DepAcNo = rsMain.Rows(intCount)!AcNo
                    mintSerialNo = rsMain.Rows(intCount)!DepositNumber

                    CurrentRecord = intCount
                    ' Reports progress and pumps the Windows message loop three times per row so a
                    ' UI host stays responsive; every loop in this class does the same.
                    RaiseEvent Process("Processing " & DepAcNo & "/" & mintSerialNo, CurrentRecord, TotalRecords)
                    Dim i As Byte
                    For i = 1 To 3
                        System.Windows.Forms.Application.DoEvents()
                    Next
                    If objDaily.Accounts.GetRecord(DepAcNo, mintSerialNo, 0, 0, True, True) Then

                        ' Scheme nature is read while the deposit is the loaded record: "D"
                        ' selects the daily-deposit voucher types, "F" the fixed-deposit ones, and
                        ' any other value the term-deposit ones.
                        Dim CaseType As String = objDaily.Accounts.AccountType.SchemeNature

                        If bLien.GetRecordAcno(DepAcNo, mintSerialNo, False) Then

                            ' AcNo now holds the account named on the lien. RDAmount keeps a copy
                            ' for the particulars text, because AcNo is later set to the deposit
                            ' account.
                            AcNo = bLien.LienForAccount

                            ' NetPayable is taken while the deposit is still the loaded record,
                            ' before objDaily.Accounts is reloaded with the lien account.
                            Amount = objDaily.Accounts.DepositMaster.NetPayable
                            Dim RDAmount As Double = AcNo

                            If objDaily.Accounts.GetRecord(AcNo, Nothing, 0, 0, True, True) Then
                                ' The outstanding on the lien account is clear balance plus
                                ' accumulated interest. It is compared by magnitude through
                                ' Math.Abs from here on.
                                AmtReturned = objDaily.Accounts.AccountMaster.ClearBalance + objDaily.Accounts.AccountMaster.AccumulatedInt
                                ' Interest is brought up to the working date only when the deposit
                                ' could pay more than the current outstanding; the outstanding is
                                ' then re-read and truncated with Int. Example: clear balance
                                ' -5,000 and accumulated interest -200 give 5,200 against a net
                                ' payable of 8,000, so interest is applied first.
                                If Amount > Math.Abs(AmtReturned) Then
                                    'Calculate and apply interest till this date
                                    objIntCalc = New bIntCalc
                                    ' The interest figures this call receives (IntNature,
                                    ' IntAmount, IntTax, IntPaid) are not read again in this
                                    ' method.
                                    objIntCalc.FindIntForAcClosing(AcNo, gBaseType(AcNo), WorkingDate, IntNature, IntAmount, IntTax, IntPaid, Nothing, 0, 0, True, False, False, False, Nothing, 0, 0, 0)
                                    objIntApply = New bIntApply
                                    ' The apply run is narrowed to this one account: the account
                                    ' range is AcNo to AcNo, the branch is the first four digits
                                    ' of the account number, and the account type is digits five
                                    ' to seven, passed as both bounds.
                                    objIntApply.ConsiderRange = True
                                    objIntApply.txtFromAcNo = AcNo
                                    objIntApply.txtToAcNo = AcNo
                                    objIntApply.txtFromBr = CInt(Mid(CStr(AcNo), 1, 4))
                                    objIntApply.txtToBr = CInt(Mid(CStr(AcNo), 1, 4))
                                    objIntApply.mvarBasetype = gBaseType(AcNo)
                                    objIntApply.mVarWorkingDate = WorkingDate
                                    objIntApply.EntryNode = NodeID
                                    objIntApply.OperatorID = UserId
                                    objIntApply.ApplyDate = WorkingDate
                                    objIntApply.fBrAcTypeWise(CInt(Mid(CStr(AcNo), 5, 3)), CInt(Mid(CStr(AcNo), 5, 3)), "", False, Nothing, Nothing)
                                    objIntCalc = Nothing
                                    objIntApply = Nothing
                                    'get updated balance
                                    blnFound = objDaily.Accounts.GetRecord(AcNo, Nothing, 0, 0, True, True)
                                    AmtReturned = Int(objDaily.Accounts.AccountMaster.ClearBalance + objDaily.Accounts.AccountMaster.AccumulatedInt)
                                End If

                                ' objDaily.Accounts still holds the lien account, so the deposit
                                ' is loaded again; every DepositMaster value used below must come
                                ' from the deposit.
                                blnFound = objDaily.Accounts.GetRecord(DepAcNo, mintSerialNo, 0, 0, True, True)
                                BranchCode = CInt(rsMain.Rows(intCount)!BranchCode)
                                AcNo = objDaily.Accounts.DepositMaster.Acno
                                DepositNumber = objDaily.Accounts.DepositMaster.DepositNumber
                                ' Debit leg on the deposit. The scheme-based voucher type chosen
                                ' next is replaced in branch 2.
                                CreditDebit = EnumClass.TransactionNatureEnum.Debit
                                TrnType = vbTransferWithin

                                If CaseType = "D" Then
                                    VoucherType = vcNewDeposit
                                Else
                                    VoucherType = IIf(CaseType = "F", VoucherTypesEnum.FixedDepositClosure, VoucherTypesEnum.TDClosing)
                                End If

                                ' RDAmount holds the lien account number captured above, not an
                                ' amount.
                                Particulars = "Amount transferred to Lien Account " & RDAmount
                                TransferBatchNumber = 0
                                TDBatchNumber = 0
                                ' Branch 1 (strictly less, so equality goes to branch 2): the net
                                ' payable is below the outstanding. The deposit is debited with
                                ' its remaining principal, deposit amount less part withdrawals,
                                ' while dblOriInst keeps the net payable for the credit. Example:
                                ' net payable 3,000 against 5,200 outstanding credits 3,000.
                                If Amount < Math.Abs(AmtReturned) Then
                                    '1

                                    dblOriInst = Amount

                                    Amount = objDaily.Accounts.DepositMaster.DepositAmount - objDaily.Accounts.DepositMaster.PartWithdrawal
                                    DailyTransaction(False)
                                    objDaily.SaveDepositTransaction(0, False, 0)

                                Else
                                    '2
                                    Amount = Int(Math.Abs(AmtReturned))


                                    ' Branch 2: the deposit covers the outstanding, so only the
                                    ' truncated outstanding is taken, using matured-payment
                                    ' voucher types.
                                    If CaseType = "D" Then
                                        VoucherType = vcDDSMatured
                                    Else
                                        VoucherType = IIf(CaseType = "F", vcFDMatured, vcTDMatured)
                                    End If

                                    dblOriInst = Amount
                                    ' An outstanding below the remaining principal goes out as one
                                    ' debit. Example: 5,200 against a remaining principal of
                                    ' 10,000 is posted once as 5,200.
                                    If Amount < (objDaily.Accounts.DepositMaster.DepositAmount - objDaily.Accounts.DepositMaster.PartWithdrawal) Then
                                        Amount = dblOriInst
                                        DailyTransaction(False)

                                        ' WithdrawalWithInterest is zeroed on the loaded account
                                        ' type only on this principal-only path, before the
                                        ' deposit transaction is saved.
                                        objDaily.Accounts.AccountType.WithdrawalWithInterest = 0


                                        objDaily.SaveDepositTransaction(0, False, 0)
                                    Else

                                        ' The amount has now reached the remaining principal and
                                        ' is compared with the unpaid interest net of tax
                                        ' (InterestAmount - InterestPaid - CummulativeTax). If it
                                        ' is below that figure, it is posted once with the
                                        ' interest voucher type.
                                        If Amount < ((objDaily.Accounts.DepositMaster.InterestAmount - objDaily.Accounts.DepositMaster.InterestPaid) - objDaily.Accounts.DepositMaster.CummulativeTax) Then
                                            VoucherType = vcFDInterestAdvance
                                            Amount = dblOriInst
                                            DailyTransaction(False)

                                            objDaily.SaveDepositTransaction(0, False, 0)
                                        Else

                                            ' Otherwise the payment is split. All unpaid net
                                            ' interest is posted with the interest voucher type,
                                            ' then the rest of the truncated outstanding with the
                                            ' matured voucher type. Example: outstanding 12,000
                                            ' and unpaid net interest 800 give postings of 800 and
                                            ' 11,200.
                                            Amount = (objDaily.Accounts.DepositMaster.InterestAmount - objDaily.Accounts.DepositMaster.InterestPaid) - objDaily.Accounts.DepositMaster.CummulativeTax

                                            dblOriInst = Amount
                                            'post interest
                                            VoucherType = vcFDInterestAdvance
                                            DailyTransaction(False)

                                            objDaily.SaveDepositTransaction(0, False, 0)

                                            Amount = Int(Math.Abs(AmtReturned)) - dblOriInst
                                            dblOriInst = Amount
                                            'post cap
                                            If CaseType = "D" Then
                                                VoucherType = vcDDSMatured
                                            Else
                                                VoucherType = IIf(CaseType = "F", vcFDMatured, vcTDMatured)
                                            End If

                                            DailyTransaction(False)
                                            objDaily.SaveDepositTransaction(0, False, 0)

                                        End If
                                        Amount = dblOriInst
                                    End If
                                End If
                                'Credit the lien account
                                AcNo = bLien.LienForAccount
                                ' The credit leg's branch is derived from the lien account number,
                                ' not read from rsMain as it was for the deposit leg.
                                BranchCode = gBranchCode(bLien.LienForAccount)
                                DepositNumber = 0
                                CreditDebit = EnumClass.TransactionNatureEnum.Credit
                                TrnType = vbTransferWithin
                                ' DepositMaster still holds the deposit reloaded above, so the
                                ' particulars name the paying deposit.
                                Particulars = "Payment from " & objDaily.Accounts.DepositMaster.Acno & "/" & CStr(objDaily.Accounts.DepositMaster.DepositNumber)

                                ' The credit equals dblOriInst: the net payable in branch 1, and
                                ' in branch 2 the amount of the last debit posting.
                                Amount = dblOriInst
                                DailyTransaction(True)

                                ' A lien smaller than the credit is cancelled with the working
                                ' date, a remark and the operator. Otherwise the credit is
                                ' subtracted from the lien amount. Example: lien 4,000 with credit
                                ' 5,200 cancels it; lien 6,000 leaves 800; an equal lien is
                                ' reduced to zero, not cancelled. Both paths set Authorised to 2
                                ' before the single update.
                                If bLien.Amount < Amount Then
                                    bLien.CancelDate = WorkingDate
                                    bLien.CancelRemark = "payment done from " & objDaily.Accounts.DepositMaster.Acno & "/" & CStr(objDaily.Accounts.DepositMaster.DepositNumber)
                                    bLien.CancelOpr = UserId
                                    bLien.Authorised = 2
                                Else
                                    bLien.Amount = bLien.Amount - Amount
                                    bLien.Authorised = 2


                                End If
                                'force lien authorization
                                bLien.InsertUpdateRecord(DataUpdateEnum.Update)

                            End If
                        End If
                    End If
                Next
            End With
            Exit Sub

        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "LienPayment", gModuleName)
        Finally
            bLien = Nothing
            objIntCalc = Nothing
            objIntApply = Nothing
            rsMain = Nothing
        End Try
    End Sub


    'Shifting to Overdue

    Public Sub LoanInstallmentDueDate()

        ' Finds loans whose next instalment is due, stores the overdue on that instalment and
        ' moves NextInstDate to the following instalment. BJA switches the due-principal rule for
        ' one instalment type.
        Dim BJA As Boolean
        Dim BLoan As bLoanDetails
        Dim AA As DataTable


        Try
            ' Appending an empty string turns a missing BankShortName key into "", so ToUpper does
            ' not fail. The comparison ignores case.
            If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "NORTHBANK" OrElse (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "EASTBANK" Then
                BJA = True
            Else
                BJA = False
            End If

            ' On SQL Server one data-layer call does the whole job and the row loop is skipped;
            ' the loop serves other database types.
            If objNewDate.DBType = DataBaseTypeEnum.SQLSERVER Then
                objNewDate.UpdateLoanInstallmenDueDate(WorkingDate, BJA)
                Exit Sub
            End If

            rsMain = objNewDate.GetRecordsForLoanInstalmentDueDate(WorkingDate)
            If rsMain Is Nothing Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            TotalRecords = rsMain.Rows.Count
            Dim intCount As Integer


            BLoan = New bLoanDetails

            For intCount = 0 To rsMain.Rows.Count - 1

                'Working Date Inst. Date
                'DueDate+1<=Working Date
                CurrentRecord = intCount
                RaiseEvent Process("Processing " & rsMain.Rows(intCount)!AcNo, CurrentRecord, TotalRecords)
                Dim i As Byte
                For i = 1 To 3
                    System.Windows.Forms.Application.DoEvents()
                Next

                ' Rows whose loan details cannot be loaded are skipped.
                If BLoan.GetRecord(rsMain.Rows(intCount)!AcNo) Then 'instalment overdue handling

                    With BLoan
                        ' AA holds repayment instalments looked up from the loan's current
                        ' NextInstDate. Row 0 is treated as the instalment now due, and row 1,
                        ' when present, as the next one.
                        AA = objNewDate.GetRecordsForLoanRepayInstalment(.Acno, .NextInstDate)
                        If AA.Rows.Count > 0 Then
                            ' Due principal is recomputed only when row 0 falls exactly on
                            ' NextInstDate; otherwise the loan's stored DuePrinciple is used. For
                            ' NewBajaj loans, banks flagged by BJA call GetDuePrinciple with 0 and
                            ' other banks take BalancePrincipal less DueInterest. All other types
                            ' call it with 1.
                            If .NextInstDate = AA.Rows(0)!InstalmentDate Then
                                If BLoan.InstallmentType = LoanInstallmentTypeEnum.NewBajaj Then

                                    If BJA Then
                                        .DuePrinciple = objNewDate.GetDuePrinciple(.Acno, AA.Rows(0)!SerialNo, 0)
                                    Else
                                        .DuePrinciple = AA.Rows(0)!BalancePrincipal - .DueInterest
                                    End If

                                Else
                                    .DuePrinciple = objNewDate.GetDuePrinciple(.Acno, AA.Rows(0)!SerialNo, 1)
                                End If
                            End If

                            ' A negative due principal, as when DueInterest exceeds
                            ' BalancePrincipal on the NewBajaj path, is set to zero.
                            If .DuePrinciple < 0 Then .DuePrinciple = 0

                            .DueInstalment = AA.Rows(0)!SerialNo

                            ' The overdue is dues minus receipts for principal, interest and
                            ' charges. Example: principal due 10,000 with 4,000 received, interest
                            ' due 500 with 500 received, and charges due 100 with none received
                            ' give 6,100.
                            AA.Rows(0)!OverdueOnDueDate = (.DuePrinciple - .RecPrinciple) + .DueInterest - .RecInterest + .DueCharges - .RecCharges

                            ' With only one instalment row left, NextInstDate stays on the current
                            ' date.
                            If AA.Rows.Count > 1 Then
                                .NextInstDate = AA.Rows(1)!InstalmentDate
                            End If


                            ' The changed instalment row and the loan record, with DueInstalment,
                            ' DuePrinciple and NextInstDate, are both saved.
                            objNewDate.UpdateRecord(AA, True)
                            .InsertUpdateRecord(DataUpdateEnum.Update)    'Updating Next Instalment Date
                        End If
                    End With
                End If
            Next

        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "LoanInstallmentDueDate", gModuleName)
        Finally

            rsMain = Nothing
            AA = Nothing
            BLoan = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Opens a fixed deposit for the shared Amount under the linked deposit account, then credits
    ''' that deposit and debits the source account of row pRowNo. objDaily.Accounts must hold the
    ''' source account with its TDLink on entry. Returns True once SaveDeposit succeeds, and False
    ''' when no rate is found or the save fails.
    ''' </summary>
    Private Function MakeDeposit(ByVal pRowNo As Integer) As Boolean

        Dim objDepositMaster As bDepositMaster
        Dim BATR As bAccountTypeBr
        Dim BlnATBR As Boolean
        Dim rateType As Short
        Try
            objDepositMaster = New bDepositMaster
            With objDaily.Accounts
                ' The period comes from the link. When the link has no days, the account type's
                ' minimum period is used, counted as 30 days per month unless its unit is "D".
                Days = .TDLink.PeriodDaysForFD
                TMonth = .TDLink.PeriodMonthsForFD
                If Days = 0 Then
                    If .AccountType.DepositPeriodUnit = "D" Then
                        Days = .AccountType.MinimumPeriod
                    Else
                        Days = .AccountType.MinimumPeriod * 30
                    End If
                End If
                ' NORTHBANK keeps the day count. Other banks turn a whole number of 30-day blocks
                ' above 30 days into months, overwriting TMonth. Example: a minimum of 6 months
                ' gives 180 days, then TMonth 6 and Days 0, so maturity falls six calendar months
                ' after the working date.
                If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "NORTHBANK" Then
                Else
                    'If days are more than 30d and its multiple then convert them to months
                    If Days > 30 And Days Mod 30 = 0 Then
                        TMonth = Days \ 30
                        Days = 0
                    End If
                End If
                ' Days are added first, then months.
                MaturityDate = DateAdd(DateInterval.Day, Days, WorkingDate)
                MaturityDate = DateAdd(DateInterval.Month, TMonth, MaturityDate)

                'calc FD Rates
                rateType = .TDLink.FDRatePattern

                ' A link rate pattern of 0 falls back to the pattern on the branch-level account
                ' type of the linked account. It stays 0 when that record is missing.
                If rateType = 0 Then
                    BATR = New bAccountTypeBr
                    BlnATBR = BATR.GetRecord(Me(.TDLink.TDLinkAccount), .BranchCode, objDaily.Accounts.CurrencyCode, True)
                    If BlnATBR = True Then
                        rateType = BATR.InterestRatePattern
                    Else
                        rateType = 0
                    End If
                    BATR = Nothing
                End If

                ' A zero rate ends the function before any deposit is saved, so it returns False.
                deciRate = objDepositMaster.FindRate(rateType, WorkingDate, Amount, TMonth, Days, False)
                If deciRate = 0 Then
                    Exit Function
                End If

                ' When unset, the account type gets FD interest calculation and a monthly interest
                ' rest, and the maturity amount is computed with those values.
                If .AccountType.CummulativeNoncummulative = 0 Then .AccountType.CummulativeNoncummulative = InterestCalcType.FD
                If .AccountType.InterestRest = 0 Then .AccountType.InterestRest = InterestPaymentRestFD.Monthly

                MaturityAmount = objDepositMaster.GetMaturity(TDNatureEnum.FixedDeposit, Me(.TDLink.TDLinkAccount), Amount, TMonth, Days, WorkingDate, MaturityDate, deciRate, .AccountType.CummulativeNoncummulative, .AccountType.InterestRest, False, 0, objDaily.Accounts.CurrencyCode, False, True)

                DepNo = 0

                objDepositMaster = Nothing

                ' After a successful save, the shared DepositNumber locates the deposit under the
                ' linked account for the credit. True is returned even if either account lookup
                ' fails and its posting is skipped.
                If SaveDeposit(pRowNo) Then
                    'Credit the linked deposit account
                    If .GetRecord(rsMain.Rows(pRowNo)!TDLinkAccount, DepositNumber, 0, 0, True, True) Then
                        AcNo = rsMain.Rows(pRowNo)!TDLinkAccount
                        BranchCode = gBranchCode(rsMain.Rows(pRowNo)!TDLinkAccount)
                        CreditDebit = EnumClass.TransactionNatureEnum.Credit
                        TrnType = vbTransferWithin
                        Particulars = "Balance Trf From " & rsMain.Rows(pRowNo)!AcNo
                        LedgerNumber = objDaily.Accounts.Ledger
                        DailyTransaction(False)
                    End If

                    'Debit the source account
                    If .GetRecord(rsMain.Rows(pRowNo)!AcNo, Nothing, 0, 0, True, True) Then
                        AcNo = rsMain.Rows(pRowNo)!AcNo
                        BranchCode = gBranchCode(rsMain.Rows(pRowNo)!AcNo)
                        CreditDebit = EnumClass.TransactionNatureEnum.Debit
                        TrnType = vbTransferWithin
                        'Amount : Balance amount to be carried to tdlinked a/c
                        LedgerNumber = .Ledger
                        ' The particulars are built before DepositNumber is cleared, so they carry
                        ' the new deposit's number; TDLink belongs to the source account reloaded
                        ' just above.
                        Particulars = "Balance Trf to " & .TDLink.TDLinkAccount & "/" & DepositNumber
                        VoucherType = vcAdvisory
                        DepositNumber = 0
                        DailyTransaction(False)
                    End If
                    Return True
                End If


            End With
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "MakeDeposit", gModuleName)
        Finally
            objDepositMaster = Nothing
        End Try

    End Function


    ''' <summary>
    ''' For each account with a deposit link, moves the balance above the link's retained amount
    ''' into a new fixed deposit through MakeDeposit, then charges the sweep fee.
    ''' </summary>
    Public Sub NewDeposit()

        Dim minAllowed, minBalFlexi As Decimal
        Dim objAccountTypeBr As bAccountTypeBr
        Dim deciSweepCharges As Decimal
        Dim dblSweepTo As Double
        Dim ObjBCh As New bChargeCalc

        Try
            rsMain = objNewDate.GetRecordsForTDLinkDeposit()
            If rsMain Is Nothing Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            TotalRecords = rsMain.Rows.Count
            Dim intCount As Integer
            With rsMain
                For intCount = 0 To .Rows.Count - 1

                    CurrentRecord = intCount
                    RaiseEvent Process("Processing " & .Rows(intCount)!AcNo, CurrentRecord, TotalRecords)
                    Dim i As Byte
                    For i = 1 To 3
                        System.Windows.Forms.Application.DoEvents()
                    Next

                    ' Rows whose account cannot be loaded are skipped.
                    If objDaily.Accounts.GetRecord(.Rows(intCount)!AcNo, Nothing, 0, 0, True, True) Then
                        minAllowed = objDaily.Accounts.AccountType.FirstTimeMinBalForFd
                        minBalFlexi = objDaily.Accounts.AccountType.RegMinBalForFlexi

                        ' SweepCharges returns the fee and sets dblSweepTo to the account that
                        ' receives it. The account type's charge-received account is the fallback,
                        ' and with no target at all the fee is set to zero.
                        deciSweepCharges = ObjBCh.SweepCharges(.Rows(intCount)!AcNo, "A", dblSweepTo)

                        If dblSweepTo = 0 Then dblSweepTo = objDaily.Accounts.AccountType.ChargeReceivedAccount

                        If dblSweepTo = 0 Or IsDBNull(dblSweepTo) Then
                            deciSweepCharges = 0
                        End If

                        ' This reload switches the account type to the linked deposit's type,
                        ' which is why both minimums were read earlier, while it still described
                        ' the source account.
                        If objDaily.Accounts.AccountType.GetRecord(Me(objDaily.Accounts.TDLink.TDLinkAccount), objDaily.Accounts.CurrencyCode) Then

                            objAccountTypeBr = objDaily.Accounts.AccountTypeBranch

                            If objAccountTypeBr.GetRecord(Me(objDaily.Accounts.TDLink.TDLinkAccount), gBranchCode(objDaily.Accounts.TDLink.TDLinkAccount), objDaily.Accounts.CurrencyCode, True) Then
                                ' The surplus is clear balance less the withdrawal-balance limit
                                ' and the link's BalanceOver. Only a surplus above 0.01 proceeds,
                                ' and the sweep fee is taken off the amount invested.
                                If (CDbl(objDaily.Accounts.AccountMaster.ClearBalance - objDaily.Accounts.AccountMaster.WithBalLimit - objDaily.Accounts.TDLink.BalanceOver)) > 0.01 Then
                                    Amount = objDaily.Accounts.AccountMaster.ClearBalance - objDaily.Accounts.AccountMaster.WithBalLimit - objDaily.Accounts.TDLink.BalanceOver - deciSweepCharges

                                    ' A multiple above 0.5 rounds the amount down to that
                                    ' multiple. Example: clear 25,300, limit 0, BalanceOver 10,000
                                    ' and fee 50 give 15,250, and a multiple of 1,000 turns it
                                    ' into 15,000.
                                    If objDaily.Accounts.AccountType.MultipleOfAmount > 0.5 Then
                                        Amount = (Amount \ objDaily.Accounts.AccountType.MultipleOfAmount) * objDaily.Accounts.AccountType.MultipleOfAmount
                                    End If

                                    If Amount >= 100 Then
                                        ' And binds tighter than Or, so the row is skipped in
                                        ' three cases: a first deposit (FDOn 0) below
                                        ' FirstTimeMinBalForFd, a later one below
                                        ' RegMinBalForFlexi, or any amount below the link's
                                        ' AmountForFD.
                                        If IIf(IsDBNull(objDaily.Accounts.TDLink.FDOn), 0, objDaily.Accounts.TDLink.FDOn) = 0 And Amount < minAllowed _
                                            Or IIf(IsDBNull(objDaily.Accounts.TDLink.FDOn), 0, objDaily.Accounts.TDLink.FDOn) <> 0 And Amount < minBalFlexi _
                                             Or Amount < objDaily.Accounts.TDLink.AmountForFD Then
                                            Continue For
                                        Else

                                            ' Batch numbers are cleared per row, so values from
                                            ' the previous row are not reused.
                                            TransferBatchNumber = 0
                                            TDBatchNumber = 0

                                            If MakeDeposit(intCount) Then
                                                ' Setting FDOn to 1 makes later runs apply the
                                                ' regular flexi minimum instead of the first-time
                                                ' one. MakeDeposit's last lookup leaves the source
                                                ' account loaded, so this update reaches this row's
                                                ' link.
                                                objDaily.Accounts.TDLink.FDOn = 1
                                                objDaily.Accounts.TDLink.TdLinkDate = objDaily.Accounts.TDLink.TdLinkDate
                                                objDaily.Accounts.TDLink.InsertUpdateRecord(DataUpdateEnum.Update)
                                                ' The fee is charged only after a deposit was made.
                                                ' The source account is reloaded and debited, and
                                                ' the receiving account is credited only when that
                                                ' debit's DailyTransaction returns True.
                                                If deciSweepCharges <> 0 Then
                                                    TransferBatchNumber = 0
                                                    If objDaily.Accounts.GetRecord(.Rows(intCount)!AcNo, Nothing, 0, 0, True, True) Then
                                                        Amount = deciSweepCharges
                                                        AcNo = .Rows(intCount)!AcNo
                                                        BranchCode = gBranchCode(.Rows(intCount)!AcNo)
                                                        CreditDebit = EnumClass.TransactionNatureEnum.Debit
                                                        TrnType = vbTransferWithin
                                                        Particulars = "Sweep charges "
                                                        LedgerNumber = objDaily.Accounts.Ledger
                                                        VoucherType = 1
                                                        If DailyTransaction(True) Then
                                                            If objDaily.Accounts.GetRecord(dblSweepTo, Nothing, 0, 0, True, True) Then
                                                                AcNo = dblSweepTo
                                                                CreditDebit = EnumClass.TransactionNatureEnum.Credit
                                                                TrnType = vbTransferWithin
                                                                LedgerNumber = objDaily.Accounts.Ledger
                                                                Particulars = "Sweep charges from " & .Rows(intCount)!AcNo
                                                                VoucherType = 1
                                                                DailyTransaction(True)
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        End If

                    End If
                Next
            End With
            Exit Sub

        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "NewDeposit", gModuleName)
        Finally
            rsMain = Nothing
            ObjBCh = Nothing
        End Try
    End Sub

#End Region

End Class
