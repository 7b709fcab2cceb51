' Runs the batch postings for a new working date: interest on deposits settled by advance interest
' cheques, amortisation of interest charges between GL/PL accounts, and minimum-balance charges.
' Each batch routine resets the shared posting fields with TrnFieldINI, fetches its rows, fills
' fields such as AcNo, Amount, CreditDebit and TrnType, and calls DailyTransaction once per ledger
' leg. DailyTransaction turns those fields into an authorised, system-generated record on objDaily
' and copies the batch numbers back so the following legs share them. Rows fetched through
' objNewDate are flagged in memory and written back in one UpdateRecord call after the loop.
' Progress goes out through the Process event, with DoEvents calls between rows.
Imports VB = Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OleDb

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData



Partial Public Class bNewDate
    Inherits BusinessCommon

    ''' <summary>
    ''' Data-access object that fetches the rows for the interest-cheque and amortisation batches
    ''' and saves their flags back; MinBalanceCharges declares a local of the same name that hides
    ''' this field.
    ''' </summary>
    Private objNewDate As New dNewDate


    ''' <summary>
    ''' Posts one ledger leg from the class-level fields and returns whether the insert succeeded.
    ''' It returns False without posting when Amount is 0, and also returns False early when the
    ''' account is a GL cash account whose GLPL record is not loaded. pThroughSP matters only when
    ''' CreditDebit is below Transfer; every other leg is written with InsertUpdateRecord.
    ''' </summary>
    Private Function DailyTransaction(Optional ByVal pThroughSP As Boolean = True) As Boolean
        Try
            If Amount = 0 Then
                DailyTransaction = False
                Exit Function
            End If
            With objDaily
                .InitTrn()
                .TransactionCode = 0
                .AcNo = AcNo
                .AcType = Me.gAccountType(AcNo)
                .DepositNumber = DepositNumber
                .BranchCode = BranchCode
                .TrnDate = WorkingDate
                ' A caller that never set ValueDate leaves it as DBNull, as TrnFieldINI does, so
                ' the value date falls back to the working date; the substitute is written back to
                ' the field, so later legs reuse it until TrnFieldINI runs again.
                If IsDBNull(ValueDate) Then ValueDate = .TrnDate
                .ValueDate = ValueDate
                .CrDr = CreditDebit
                .TrnType = TrnType
                .Amount = Amount
                .Particulars = Particulars
                .LedgerNumber = LedgerNumber
                .ScrollID = TransferBatchNumber
                .TDBatchNumber = TDBatchNumber
                .EntryNode = NodeID
                .EntryTime = VB.Now
                .OperatorID = UserId
                ' Entries go in already authorised, with the current user as both operator and
                ' supervisor and NodeID as both entry and authorisation node.
                .Authorised = True
                .AuthorisationNode = NodeID
                .AuthorisationTime = VB.Now
                .Supervisor = UserId
                .SystemGenerated = True
                .VoucherTakenFrom = ModuleTypesEnum.NewDate
                .TrnProcessType = TransProcessEnum.DayEndProcess
                ' VoucherType applies to one leg only: a nonzero value is used here and then reset
                ' to 0, so a later leg that does not set it gets PaymentVoucher.
                If VoucherType <> 0 Then .VoucherType = VoucherType Else .VoucherType = VoucherTypesEnum.PaymentVoucher
                VoucherType = 0

                'Only in Sub Trns................
                If Me.gAccountType(.AcNo) = AccountTypeEnum.GLCash Then
                    If objDaily.Accounts.GLPL Is Nothing Then Exit Function

                    ' For a GL cash account whose nature is InstrumentIssue, the remittance and
                    ' pay-order details are filled now from the instrument fields but saved only
                    ' after the main record is inserted, further down.
                    If objDaily.Accounts.GLPL.AccountNature = AccountNatureEnum.InstrumentIssue Then
                        .RemitDetails.Acno = .AcNo
                        .RemitDetails.AuthoriseSign1 = UserId
                        .RemitDetails.AuthoriseSign2 = UserId
                        .RemitDetails.BCRemarks = BCRemarks
                        .RemitDetails.BranchCode = BranchCode
                        .RemitDetails.Favouring = Favouring
                        .RemitDetails.RemmiterName = RemiterName
                        .RemitDetails.SUBTRCODE = SUBTRCODE
                        .RemitDetails.InstrumentNumber = mInstrumentNo
                        .RemitDetails.PrintStatus = True
                        .RemitDetails.TrnDate = .TrnDate

                        .PayOrderDetails.Acno = .AcNo
                        .PayOrderDetails.AccountParticular = BCRemarks
                        .PayOrderDetails.Amount = Amount
                        .PayOrderDetails.AuthoSign1 = UserId
                        .PayOrderDetails.AuthoSign2 = UserId
                        .PayOrderDetails.BranchCode = BranchCode
                        .PayOrderDetails.CrDr = .CrDr
                        .PayOrderDetails.CrossingMarking = 1
                        .PayOrderDetails.Favouring = Favouring
                        .PayOrderDetails.Operator_Renamed = UserId
                        .PayOrderDetails.PrintedStatus = False
                        .PayOrderDetails.RemmitterName = RemiterName
                        .PayOrderDetails.Status = 0
                        .PayOrderDetails.Supervisor = UserId
                        .PayOrderDetails.TrnDate = WorkingDate
                        .PayOrderDetails.InstrumentNumber = mInstrumentNo
                        .PayOrderDetails.PrintedStatus = True
                    End If
                End If
                'Only in Sub Trns.................

                If .Amount = 0 Then Exit Function
                ' InsertThruSP is used only when CreditDebit is below Transfer and pThroughSP is
                ' left True; all other legs use the record's own insert.
                If CreditDebit < TransactionNatureEnum.Transfer And pThroughSP = True Then
                    DailyTransaction = InsertThruSP(objDaily)
                Else
                    DailyTransaction = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                End If

                'Only in Sub Trns
                If Me.gAccountType(.AcNo) = AccountTypeEnum.GLCash Then
                    If objDaily.Accounts.GLPL Is Nothing Then Exit Function

                    If objDaily.Accounts.GLPL.AccountNature = AccountNatureEnum.InstrumentIssue Then
                        ' The instrument detail rows are inserted only after the main entry, since
                        ' they take its TrnAuto as their AutoID and Auto_Renamed.
                        .RemitDetails.AutoID = .TrnAuto
                        .RemitDetails.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        .PayOrderDetails.Auto_Renamed = .TrnAuto
                        .PayOrderDetails.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End If
                End If
                ' The batch numbers on objDaily are copied back into the fields, so the next
                ' DailyTransaction call in the same sequence posts under the same scroll and TD
                ' batch; callers set TransferBatchNumber to 0 to start a new posting.
                TransferBatchNumber = .ScrollID
                TDBatchNumber = .TDBatchNumber
            End With
            Exit Function
        Catch ex As Exception
            ' Any failure is passed to LANVOVEXError with the method and module name, and the
            ' result is thrown to the caller.
            Throw LANVOVEXError(ex, "DailyTransaction", gModuleName)
        End Try
    End Function

    Private Sub DepositNetValues()
        With objDaily.Accounts.DepositMaster
            Dim NetPriAmt As Decimal = (.DepositAmount - .PartWithdrawal)
            Dim MPriAmt As Decimal = (.DepositAmount - .PartWithdrawal) + (.InterestAmount - .PartWithdrawalDue) - (.InterestPaid - .PartWithdrawalPaid) - (.CummulativeTax - .PartWithdrawalTax) - .PenalAmount + .ExcessInterest
            Dim NetPriDue As Decimal
            If MPriAmt < (.DepositAmount - .PartWithdrawal) Then
                NetPriDue = (.DepositAmount - .PartWithdrawal) - MPriAmt
            End If

            Dim NetIntAmt As Decimal = 0 'InterestBalance
            Dim NIntPaid As Decimal = 0
            Dim NetInt As Decimal = 0

            Dim NOverDue As Decimal = 0
            Dim MIntAmt As Decimal = 0
            Dim NOverDueP As Decimal
            Dim NOverDueI As Decimal = 0
            Dim NetIPaid As Decimal

            ' calculate overdue interest if any
            'Show net values including overdue interest...
            NetIntAmt = .InterestAmount - .PartWithdrawalDue - (.InterestPaid - .PartWithdrawalPaid) - (.CummulativeTax - .PartWithdrawalTax) + .ExcessInterest
            NIntPaid = NetIntAmt

            If IsDBNull(.overduedate) = False Then
                NOverDueP = MPriAmt
                NetIPaid = 0
                If objDaily.Accounts.AccountType.OverdueIntGLAccount <> 0# And _
                  objDaily.Accounts.AccountType.OverdueGLAccount <> objDaily.Accounts.AccountType.OverdueIntGLAccount Then
                    NetIPaid = .InterestAmount - .PartWithdrawalDue - (.InterestPaid - .PartWithdrawalPaid) - (.CummulativeTax - .PartWithdrawalTax) + .ExcessInterest
                    NOverDueP = NOverDueP - NetIPaid
                End If
            End If
        End With
    End Sub


    ''' <summary>
    ''' Rounds Amountin to the nearest multiple of Round, halves going away from zero. Dim1 is half
    ''' of Round truncated to three decimals and takes the amount's sign; Dim2 is the number of
    ''' steps per unit, so a Round of 0 fails on the division. For Round 0.05 and 12.37: fraction
    ''' 0.37 + 0.025 = 0.395, times 20 truncates to 7, 7/20 is 0.35, result 12.35; 12.38 gives
    ''' 0.405, 8 steps, 12.40.
    ''' </summary>
    Private Function RoundOff(ByVal Amountin As Decimal, ByVal Round As Decimal) As Decimal
        Dim Dim1 As Decimal = (Fix(Round * 500)) * 0.001
        Dim Dim2 As Decimal = (1 / Round)
        If Amountin < 0 Then
            Dim1 = -Dim1
        End If

        ' Below 1 only the fractional part is rounded and then added back to the truncated whole
        ' part; the hundredths step keeps the result at two decimals.
        If Round < 1 Then ' For Paise
            'Only Fix works only with 0.01 values
            RoundOff = (Amountin - Fix(Amountin)) + Dim1
            RoundOff = VB.Fix(RoundOff * Dim2)
            RoundOff = VB.Int((RoundOff / Dim2) * 100)
            RoundOff = (VB.Fix(Amountin) + (RoundOff / 100.0))
        Else
            ' For Round of 1 or more the whole amount is shifted: Round 10 and 127 give 127 + 5 =
            ' 132, times 0.1 truncates to 13, back to 130. The added 0.1 lets Int tolerate a
            ' product lying just under a whole number of hundredths.
            RoundOff = (Amountin + Dim1)
            RoundOff = VB.Fix(RoundOff * Dim2)
            RoundOff = VB.Int(((RoundOff / Dim2) * 100) + 0.1)
            RoundOff = (RoundOff / 100.0)
        End If
    End Function

    ''' <summary>
    ''' For each advance interest cheque listed for WorkingDate, loads the deposit, posts the cheque
    ''' amount to the account type's interest-paid account and to the deposit account, and adds a
    ''' leg on the interest-payable account when the type has a distinct one. It then marks the row
    ''' paid and raises the deposit's interest figures by the same amount. Rows are saved only after
    ''' the loop, so an exception leaves every paid flag unsaved even where postings were made.
    ''' </summary>
    Public Sub FDInterestFutureAdvChequesPaid()
        Try
            Dim k As Byte
            Dim InterestAcno As Double
            Dim I As Integer
            Dim InterestPayableAcno As Double
            Dim InterestPaidAcno As Double
            Dim Ledgerno As Short

            ' Resets the shared posting fields and makes sure objDaily exists before any leg is
            ' built.
            TrnFieldINI()

            rsMain = objNewDate.GetFDInterestFutureAdvChequesPaid(WorkingDate)
            ' Nothing or an empty list ends the routine through Exit Try, which still runs the
            ' Finally block.
            If rsMain Is Nothing Then
                Exit Try
            ElseIf rsMain.Rows.Count = 0 Then
                Exit Try
            End If
            TotalRecords = rsMain.Rows.Count
            For I = 0 To rsMain.Rows.Count - 1
                ' CurrentRecord is 1-based here, so the Process event reports 1 of N for the first
                ' row.
                CurrentRecord = I + 1
                RaiseEvent Process("Processing " & rsMain.Rows(I).Item("AcNo") & "/" & rsMain.Rows(I).Item("DepositNo"), CurrentRecord, TotalRecords)
                ' Yields to the message loop three times per row so the progress display can
                ' repaint during a long batch.
                For k = 1 To 3
                    System.Windows.Forms.Application.DoEvents()
                Next
                ' The account-type GL numbers are read while the deposit is loaded, before the
                ' cheque GL account is loaded into the same Accounts object.
                If objDaily.Accounts.GetRecord(rsMain.Rows(I).Item("AcNo"), rsMain.Rows(I).Item("DepositNo")) Then
                    Favouring = objDaily.Accounts.Name
                    InterestPayableAcno = objDaily.Accounts.AccountType.InterestPayableAccount
                    InterestPaidAcno = objDaily.Accounts.AccountType.InterestPaidAccount
                    InterestAcno = objDaily.Accounts.AccountType.GLAccountNumber
                    ' The With target is evaluated once, here, so the dot members below keep using
                    ' the DepositMaster reference taken while the deposit was loaded.
                    With objDaily.Accounts.DepositMaster
                        Ledgerno = objDaily.Accounts.Ledger
                        If objDaily.Accounts.GetRecord(rsMain.Rows(I).Item("ChqGLAcNo")) Then
                            ' Postings happen only when NetPayable strictly exceeds the cheque
                            ' amount; with NetPayable 1000 and a cheque of 1000 the row is skipped
                            ' and stays unpaid.
                            If .NetPayable - rsMain.Rows(I).Item("ChequeAmount") > 0 Then
                                ' A zero batch number starts a new batch; the legs below then
                                ' share the one DailyTransaction copies back.
                                TransferBatchNumber = 0
                                TrnType = 21
                                CreditDebit = TransactionNatureEnum.Debit
                                AcNo = InterestPaidAcno
                                DepositNumber = .DepositNumber
                                BranchCode = .BranchCode
                                Amount = rsMain.Rows(I).Item("ChequeAmount")
                                Particulars = "Interest Paid For Deposit A/c " & .Acno & "/" & .DepositNumber
                                LedgerNumber = Ledgerno
                                VoucherType = VoucherTypesEnum.FDChequeInterestPayment
                                DailyTransaction()

                                ' TrnType 26 is used when the account type has its own
                                ' interest-payable account different from its GL account; with a
                                ' payable number of 0 or equal to the GL number the deposit leg
                                ' uses 21 and the third leg is skipped.
                                TrnType = 26
                                If InterestPayableAcno = 0# Or InterestPayableAcno = InterestAcno Then
                                    TrnType = 21
                                End If
                                CreditDebit = TransactionNatureEnum.Credit
                                AcNo = .Acno
                                DepositNumber = .DepositNumber
                                BranchCode = .BranchCode
                                Amount = rsMain.Rows(I).Item("ChequeAmount")
                                Particulars = "Interest Received "
                                LedgerNumber = Ledgerno
                                VoucherType = VoucherTypesEnum.FDChequeInterestPayment
                                DailyTransaction()

                                ' DepositNumber is cleared so the payable-account leg carries no
                                ' deposit number; that leg reuses the Amount and CreditDebit set
                                ' for the deposit leg.
                                DepositNumber = Nothing
                                If TrnType = 26 Then
                                    AcNo = InterestPayableAcno
                                    Particulars = "Int trfr from " & .Acno & "/" & .DepositNumber
                                    TrnType = 3
                                    VoucherType = VoucherTypesEnum.PaymentVoucher
                                    DailyTransaction()
                                End If
                                ' Writes back the deposit master held by the With block, flags the
                                ' row in memory, then adds the cheque amount to the deposit
                                ' through UpdateDepositMst.
                                .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                                rsMain.Rows(I).Item("paidstatus") = 1
                                Call UpdateDepositMst(rsMain.Rows(I).Item("AcNo"), CShort(rsMain.Rows(I).Item("DepositNo")), WorkingDate, CDec(rsMain.Rows(I).Item("ChequeAmount")))
                            End If
                        End If
                    End With
                End If
            Next
            ' All row flags are saved together here, after every row has been handled.
            objNewDate.UpdateRecord(rsMain)
            Exit Try
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FDInterestFutureAdvChequesPaid", gModuleName)
        Finally
            ' rsMain is cleared on every exit path, normal or exceptional.
            rsMain = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Loads the deposit afresh, adds pIntAmt to InterestAmount, AccumulateInterest and
    ''' FiscalAmount, sets ProvisionDate to PDate and moves ProvisionDueDate forward by the interest
    ''' frequency; a deposit that is not found is left untouched.
    ''' </summary>
    Private Function UpdateDepositMst(ByVal pAcno As Double, ByVal pDepositNo As Short, ByVal PDate As DateTime, ByVal pIntAmt As Decimal) As Boolean
        Try
            Dim objDeposit As New bDepositMaster
            With objDeposit
                If .GetRecord(pAcno, pDepositNo) Then
                    .InterestAmount += pIntAmt
                    .ProvisionDate = PDate
                    .AccumulateInterest = .AccumulateInterest + pIntAmt
                    .FiscalAmount += pIntAmt
                    .ProvisionDate = PDate
                    ' Frequencies 1 to 4 add 1, 3, 6 and 12 months and 5 adds one day; any other
                    ' value leaves ProvisionDueDate as stored. DateAdd clamps month-end days, so a
                    ' date on the 31st moved into a 30-day month lands on the 30th.
                    Select Case .InterestFrequency
                        Case 1
                            .ProvisionDueDate = DateAdd(DateInterval.Month, 1, PDate)
                        Case 2
                            .ProvisionDueDate = DateAdd(DateInterval.Month, 3, PDate)
                        Case 3
                            .ProvisionDueDate = DateAdd(DateInterval.Month, 6, PDate)
                        Case 4
                            .ProvisionDueDate = DateAdd(DateInterval.Month, 12, PDate)
                        Case 5
                            .ProvisionDueDate = DateAdd(DateInterval.Day, 1, PDate)
                    End Select
                    ' The due date never passes maturity: a 12-month step from a date two months
                    ' before maturity is cut back to MaturityDate.
                    If (CDate(.ProvisionDueDate) > CDate(.MaturityDate)) Then .ProvisionDueDate = .MaturityDate
                    .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDepositMst", gModuleName)
        End Try
    End Function

    Private Sub PendingChargesAtCredit()
    End Sub

    ''' <summary>
    ''' Posts each interest-charge amortisation listed for WorkingDate as a pair of legs between the
    ''' row's base and target GL/PL accounts, and flags the row with the date, the second leg's
    ''' voucher number and IsAmortised.
    ''' </summary>
    Public Sub AmortiseInterestCharges()
        ' On any error the rows already marked are saved with UpdateRecord and the error is
        ' raised to the caller.
        On Error GoTo ErrLine
        TrnFieldINI()
        ' A Nothing result ends the routine at once; an empty table is released before exiting.
        rsMain = objNewDate.GetListToAmortiseForDate(WorkingDate)
        If rsMain Is Nothing Then Exit Sub
        If rsMain.Rows.Count = 0 Then
            rsMain = Nothing
            Exit Sub
        End If
        Dim I As Integer
        TotalRecords = rsMain.Rows.Count
        For I = 0 To rsMain.Rows.Count - 1
            ' CurrentRecord is 0-based here, unlike in the interest-cheque routine.
            CurrentRecord = I
            RaiseEvent Process("Processing " & rsMain.Rows(I).Item("BaseGlPlAc"), CurrentRecord, TotalRecords)
            Dim yX As Byte
            For yX = 1 To 3
                System.Windows.Forms.Application.DoEvents()
            Next

            With objDaily.Accounts
                ' Both GetRecord lookups must succeed and CurrentAmount must be positive before
                ' anything is posted; a row failing any check stays unflagged.
                If .GetRecord(rsMain.Rows(I).Item("BaseGlPlAc")) Then
                    If .GetRecord(rsMain.Rows(I).Item("ToGlPlAc")) Then
                        If (rsMain.Rows(I).Item("CurrentAmount") > 0) Then
                            TransferBatchNumber = 0
                            Amount = rsMain.Rows(I).Item("CurrentAmount")
                            TrnType = rsMain.Rows(I).Item("TrnType")
                            CreditDebit = rsMain.Rows(I).Item("CrDr")
                            AcNo = rsMain.Rows(I).Item("BaseGlPlAc")
                            BranchCode = rsMain.Rows(I).Item("BranchCode")
                            Particulars = rsMain.Rows(I).Item("Particulars")
                            VoucherType = VoucherTypesEnum.PaymentVoucher
                            ' The target leg is posted only if the base leg succeeded, and the row
                            ' is flagged only if both did; a failed second leg leaves the first
                            ' one posted and the row unflagged.
                            If DailyTransaction() Then
                                AcNo = rsMain.Rows(I).Item("ToGlPlAc")
                                ' The target leg takes the opposite code: a row CrDr of 3 becomes
                                ' 6, and any other value, 6 included, becomes 3.
                                If CreditDebit = 3 Then CreditDebit = 6 Else CreditDebit = 3
                                VoucherType = VoucherTypesEnum.PaymentVoucher
                                If DailyTransaction() Then
                                    rsMain.Rows(I).Item("TreatedOn") = WorkingDate
                                    ' VoucherNumber is read after the second insert, so the row
                                    ' records the target leg's voucher.
                                    rsMain.Rows(I).Item("AmortiseVoucherNo") = objDaily.VoucherNumber
                                    rsMain.Rows(I).Item("IsAmortised") = 1
                                End If
                            End If
                        End If
                    End If
                End If
            End With
        Next
        ' Flags for every row are saved in one call; the error path below does the same for rows
        ' flagged before the failure.
        objNewDate.UpdateRecord(rsMain)
        rsMain = Nothing
        Exit Sub
ErrLine:
        ' Err.GetException recovers the exception raised under On Error so it can be wrapped like
        ' the other routines' errors.
        Dim errEx As Exception = Err.GetException()
        If rsMain IsNot Nothing Then objNewDate.UpdateRecord(rsMain)
        rsMain = Nothing
        Throw LANVOVEXError(errEx, "AmortiseInterestCharges", gModuleName)
    End Sub
    ''' <summary>
    ''' Levies minimum-balance charges for the accounts listed for LastDate when the bank parameters
    ''' enable it. Each charge comes from bChargeCalc and, by the account type's ChargeMinBalance
    ''' setting, is posted in full or posted up to the net balance with the shortfall kept as a
    ''' pending charge. Each charge is posted as a leg on the customer account and a leg on the
    ''' row's charge PL account, followed by service-tax and income-leakage logging.
    ''' </summary>
    Public Sub MinBalanceCharges()
        Dim BankPara As bBankParameters
        ' This local hides the objNewDate field, so the method works with its own data-access
        ' instance.
        Dim objNewDate As dNewDate
        Dim objPendingCharges As bPendingCharges
        Dim objchargecal As bChargeCalc
        Try
            Dim Interval As Byte
            Dim STax As Decimal
            Dim sErrorLine As Object
            Dim OdR As DataRow
            Dim MinBal As Decimal
            Dim ChgAcNo As Double
            Dim MinBalBR As Decimal
            BankPara = New bBankParameters
            ' A missing parameter record or MinBalOnDayBegin of 0 ends the routine; Exit Sub
            ' inside Try still runs the Finally block.
            If BankPara.GetRecord = False Then Exit Sub
            If BankPara.MinBalOnDayBegin = 0 Then Exit Sub
            BankPara = Nothing
            objNewDate = New dNewDate
            objPendingCharges = New bPendingCharges
            objchargecal = New bChargeCalc
            ' objDaily is replaced with a fresh instance and set to Nothing in Finally, so later
            ' routines rely on TrnFieldINI or the constructor to create it again.
            objDaily = New bDailyTransactions
            TrnFieldINI()

            ' Rows are fetched by LastDate, while postings and pending charges are dated
            ' WorkingDate.
            rsMain = objNewDate.GetRecordMinBalanceChargesForDayBegin(LastDate)
            For Each OdR In rsMain.Rows
                MinBal = 0
                objchargecal.ForDayBegin = True
                MinBal = objchargecal.FindMinBalCharges(OdR.Item("Acno"), LastDate)
                MinBalBR = 0
                Amount = 0
                For Interval = 1 To 2
                    System.Windows.Forms.Application.DoEvents()
                Next
                ' A zero charge jumps to the ErrLine label just before Next, moving on to the next
                ' account without posting.
                If MinBal = 0 Then GoTo ErrLine
                With objDaily.Accounts
                    ' The charge PL account is checked first and the customer account loaded
                    ' second, so .AcNo, .BranchCode and .Ledger below are the customer's.
                    If .GetOnlyAccountsRecord(OdR.Item("chgplac")) Then
                        If .GetRecord(OdR.Item("Acno")) Then
                            ' With O the whole charge is posted regardless of balance; with B it
                            ' is capped at a positive NetBalance. For a charge of 100 and
                            ' NetBalance 60, 60 is posted and 40 kept pending; with NetBalance 0
                            ' or less nothing is posted and all 100 is pending. Any other setting
                            ' posts and records nothing.
                            If .AccountTypeBranch.ChargeMinBalance = "O" Then
                                Amount = MinBal
                                MinBalBR = 0
                            ElseIf .AccountTypeBranch.ChargeMinBalance = "B" Then
                                If .AccountMaster.NetBalance > MinBal Then
                                    Amount = MinBal
                                ElseIf .AccountMaster.NetBalance > 0 Then
                                    'FOR PARTIAL AMOUNT
                                    Amount = .AccountMaster.NetBalance
                                    MinBalBR = MinBal - Amount
                                Else
                                    MinBalBR = MinBal
                                End If
                            End If
                            ' The unposted part becomes a pending charge row dated WorkingDate,
                            ' against the charge PL account, with nothing collected yet.
                            If MinBalBR <> 0 Then
                                With objPendingCharges
                                    .Acno = objDaily.Accounts.AcNo
                                    .Amount = MinBalBR
                                    .Auto_Renamed = 0
                                    .TrnType = 15
                                    .BranchCode = objDaily.Accounts.BranchCode
                                    .ChargesDate = WorkingDate
                                    .ChargesNo = 158
                                    .CollectedAmount = 0
                                    .CollectionDate = System.DBNull.Value
                                    .CollectOperator = 0
                                    .CollectSupervisor = 0
                                    .EntryNode = NodeID
                                    .IsCollected = 0
                                    .OperatorID = UserId
                                    .PendingAmount = MinBalBR
                                    .PLAcNo = OdR.Item("chgplac")
                                    .Supervisor = UserId
                                    .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                End With
                            End If
                            ' ChgAcNo keeps the customer account number for the income-leakage
                            ' record, because AcNo is switched to the charge PL account for the
                            ' second leg.
                            If Amount <> 0 Then
                                TrnType = 15
                                CreditDebit = 6
                                AcNo = .AcNo
                                BranchCode = .BranchCode
                                Particulars = "Min Bal Charges"
                                LedgerNumber = .Ledger
                                ChgAcNo = .AcNo
                                DailyTransaction()
                                AcNo = OdR.Item("chgplac")
                                CreditDebit = 3
                                TrnType = 3
                                Particulars = "Min Bal charges from " & .AcNo
                                DailyTransaction()
                                ' AcNo is the charge PL account here, so the check and the tax
                                ' computation apply to it; tax is computed only when
                                ' IsServiceTaxApplicableInAc returns False, using objchargecal's
                                ' Pattern and SubPattern.
                                If IsServiceTaxApplicableInAc(AcNo) = False Then
                                    Dim objServiceTaxMst As New bChargesSubPatternSTaxMst
                                    If objServiceTaxMst.GetRecord(objchargecal.Pattern, objchargecal.SubPattern) Then
                                        STax = objchargecal.GetServicetaxNew(objServiceTaxMst.STaxCode, objServiceTaxMst.STaxPatCode, AcNo, WorkingDate, Amount, sErrorLine, False, 0, False, 0D, False)
                                        Call ApplyServiceTaxLog(BranchCode, WorkingDate, objDaily.TrnAuto, Amount, _
                                       .AcNo, NodeID, objDaily.EntryTime, UserId, sErrorLine)
                                    End If
                                End If
                                ' objDaily.TrnAuto here belongs to the charge PL leg, the last one
                                ' inserted.
                                Call AddRecToIncomeLekage(158, BranchCode, WorkingDate, objDaily.TrnAuto, ChgAcNo, OdR.Item("chgplac"), TransactionNatureEnum.Credit, Particulars, 158, 0, 0, Amount, Amount, 0, 0)
                                ' ChgAcNo is cleared so its value cannot carry into the next
                                ' account.
                                ChgAcNo = 0
                            End If
                        End If
                    End If
                End With
ErrLine:
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MinBalanceCharges", gModuleName)
        Finally
            ' Every object this routine created, and the shared objDaily, is released whether it
            ' finishes, exits early or throws.
            rsMain = Nothing
            objchargecal = Nothing
            objPendingCharges = Nothing
            objNewDate = Nothing
            objDaily = Nothing
            BankPara = Nothing
        End Try
    End Sub

    Private Sub BackDatedInterest()
    End Sub

    ''' <summary>
    ''' Resets every class-level field DailyTransaction reads and creates objDaily when it is
    ''' Nothing, so each batch starts without values left by an earlier routine; ValueDate becomes
    ''' DBNull so DailyTransaction falls back to the working date.
    ''' </summary>
    Private Sub TrnFieldINI()
        If IsNothing(objDaily) Then objDaily = New bDailyTransactions
        objDaily.InitTrn()
        AcNo = 0#
        CreditDebit = 0
        TransferBatchNumber = 0
        TDBatchNumber = 0
        TrnType = 0
        Amount = 0
        DepositNumber = 0
        Particulars = ""
        BranchCode = 0
        LedgerNumber = 0
        VoucherType = 0
        ValueDate = DBNull.Value
        BCRemarks = ""
        Favouring = ""
        RemiterName = ""
        SUBTRCODE = ""
        mInstrumentNo = 0
    End Sub
    Public Sub New()
        ' The shared transaction object exists from construction; TrnFieldINI creates it again if
        ' a routine has released it.
        objDaily = New bDailyTransactions
    End Sub
End Class
