Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J16 term deposits, run as the client runs them on the SQL Server stand-in with the database folder's
' starting data (branch 1001 working on 14-Dec-2026, FD account type 20): an interest rate pattern with its
' slab of 12 months (bFDInterestRate) read by the deposit's FindRate, and one in two amount bands; two fixed deposits (10000 for 12
' months, 5000 for 6) on FD accounts with the rate and maturity the code computes, saved and read back;
' a matured deposit renewed at the pattern's rate; a series of FD receipts taken into stock and passed, and a
' branch's share of it; an overdraft against an FD activated at the rate entered for it; a reprint reason, and a
' rejected reprint request that stops another;
' at the deposit branch, two FDs opened from SB by transfer, a month end's interest provision (bFDInterest)
' and the older one's premature closure values.
Public Class DepositJobTests

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Const Pattern As Short = 16
    Private Const Br As Integer = DailyDepositJobTests.Br
    Friend Const FundsHead As Double = 9999001001601
    Private Const PayableHead As Double = 9999001001602 ' FD type 20's interest payable head (starting data)
    Private Const PaidHead As Double = 9999001001603 ' and its interest paid head

    <Fact>
    Public Sub AnFDRatePatternGivesTheRateOfItsSlab()
        Client.Run(AddressOf RateScenario)
    End Sub

    Private Shared Sub RateScenario()
        EnterRatePattern()
        Dim dm As New bDepositMaster
        Assert.Equal(7.5F, dm.FindRate(Pattern, WorkingDate, 10000D, 12, 0))
        Assert.Equal(6.5F, dm.FindRate(Pattern, WorkingDate, 10000D, 12, 0, True))
        Assert.Equal(6.0F, dm.FindRate(Pattern, WorkingDate, 25000D, 6, 0))
    End Sub

    ' Pattern 16 from 1-Apr-2026: up to 6 months 6%, up to 12 months 7.5% (premature 6.5%); entered once.
    Private Shared Sub EnterRatePattern()
        If New bFDInterestRate().GetInterestRate(Pattern, WorkingDate, 10000D, 0, 12) <> 0 Then Return
        Dim p As New bFDInterestRate With {.PatternNumber = Pattern, .EffectiveDate = #4/1/2026#, .ExpiryDate = #3/31/2027#, .UpToLimit = 99999999D,
            .Opr = 1, .CreatedOn = WorkingDate}
        p.Months(1) = 6 : p.Operator_Renamed(1) = "=" : p.RegularRate(1) = 6D : p.PrematureRate(1) = 5D
        p.Months(2) = 12 : p.Operator_Renamed(2) = "=" : p.RegularRate(2) = 7.5D : p.PrematureRate(2) = 6.5D
        Assert.True(p.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
    End Sub

    <Fact>
    Public Sub AnFDAboveThePatternsFirstAmountBandGetsItsOwnBandsRate()
        Client.Run(AddressOf BandScenario)
    End Sub

    ' Pattern 26 from 1-Apr-2026 in two amount bands, 12 months: below 100000 7%, above it 8%.
    Private Shared Sub BandScenario()
        Const Banded As Short = 26
        If New bFDInterestRate().GetInterestRate(Banded, WorkingDate, 10000D, 0, 12) = 0 Then
            EnterBand(Banded, 100000D, 7D)
            EnterBand(Banded, 99999999D, 8D)
        End If
        Assert.Equal(7D, New bFDInterestRate().GetInterestRate(Banded, WorkingDate, 10000D, 0, 12))
        Assert.Equal(8D, New bFDInterestRate().GetInterestRate(Banded, WorkingDate, 500000D, 0, 12))
    End Sub

    Private Shared Sub EnterBand(ByVal pattern As Short, ByVal upTo As Decimal, ByVal rate As Decimal)
        Dim p As New bFDInterestRate With {.PatternNumber = pattern, .EffectiveDate = #4/1/2026#, .ExpiryDate = #3/31/2027#, .UpToLimit = upTo,
            .MainOperator = "=", .Opr = 1, .CreatedOn = WorkingDate}
        p.Months(1) = 12 : p.Operator_Renamed(1) = "=" : p.RegularRate(1) = rate
        Assert.True(p.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
    End Sub

    <Fact>
    Public Sub FixedDepositsAreOpenedOnFDAccountsAndReadBack()
        Client.Run(AddressOf OpeningScenario)
    End Sub

    ' Two deposits of one customer on FD accounts (type 20), each with the pattern's rate and the
    ' maturity the code computes (simple interest) and an anticipated TDS of 312.50, saved as the FD opening voucher saves them
    ' (Accounts.DepositMaster.InsertUpdateRecord), read back and kept as they stand before an interest voucher
    ' (bDepositTransactions); an interest payment is refused while the receipt is in custody.
    Private Shared Sub OpeningScenario()
        EnterRatePattern()
        Dim cust As Integer = NewCustomer(1001, "USHA MENON", "MS")
        For Each d In {New With {.Amount = 10000D, .Months = 12S, .Rate = 7.5D, .Maturity = 10750D},
                       New With {.Amount = 5000D, .Months = 6S, .Rate = 6D, .Maturity = 5150D}}
            Dim fd As Double = OpenAccountAt(1001, "USHA MENON", 20, cust, Checker(), True)
            Dim dm As New bDepositMaster
            With dm
                .BranchCode = 1001 : .Acno = fd : .DepositAmount = d.Amount : .DepositDate = WorkingDate : .DateOfDeposit = WorkingDate
                .PeriodMonth = d.Months : .InterestPattern = Pattern : .Status = EnumClass.AccountStatusEnum.OpenAccount
                .InterestRate = CDec(dm.FindRate(Pattern, WorkingDate, d.Amount, d.Months, 0))
                .MaturityDate = WorkingDate.AddMonths(d.Months) : .InterestIndicator = 2 : .EnticipatedTDS = 312.5D
                .MaturityAmount = .GetMaturity(EnumClass.TDNatureEnum.FixedDeposit, 20, d.Amount, d.Months, 0, WorkingDate,
                    CDate(.MaturityDate), .InterestRate, 2, 0, False, 0D, "INR")
            End With
            Assert.Equal(d.Rate, dm.InterestRate)
            Assert.Equal(d.Maturity, dm.MaturityAmount)
            Assert.True(dm.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.Equal(1S, dm.DepositNumber)
            Dim back As New bDepositMaster
            Assert.True(back.GetRecord(fd, dm.DepositNumber))
            Assert.Equal(d.Amount, back.DepositAmount)
            Assert.Equal(d.Rate, back.InterestRate)
            Assert.Equal(d.Maturity, back.MaturityAmount)
            Assert.Equal(WorkingDate.AddMonths(d.Months), CDate(back.MaturityDate))
            Assert.Equal(312.5D, back.EnticipatedTDS)
            ' Its values kept as they stand before an interest or TDS voucher (bDepositTransactions) keep the anticipated TDS.
            Dim kept As New bDepositTransactions With {.BranchCode = 1001, .TrnDate = WorkingDate, .TDBatchNumber = 1, .Acno = fd, .DepositNumber = 1,
                .DepositAmount = back.DepositAmount, .DepositDate = back.DepositDate, .PartWithdrawalDate = back.PartWithdrawalDate, .ProvisionDate = back.ProvisionDate,
                .ProvisionDueDate = back.ProvisionDueDate, .InterestPaidDate = back.InterestPaidDate, .MaturityDate = back.MaturityDate, .EnticipatedTDS = back.EnticipatedTDS}
            Assert.True(kept.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            kept = New bDepositTransactions
            Assert.True(kept.GetRecordByDepAcNo(1001, WorkingDate, 1, fd, 1))
            Assert.Equal(312.5D, kept.EnticipatedTDS)
            ' Its interest may be paid, but not while the receipt is held in custody.
            Assert.True(back.IsValidForInterestPayment(0), back.ErrorStr)
            back.ReceiptInCustody = 1
            Assert.False(back.IsValidForInterestPayment(0))
            Assert.Equal(back.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0526") & "|", back.ErrorStr)
        Next
    End Sub

    <Fact>
    Public Sub ADepositsSecondInsuranceCoverIsStoredBesideTheFirst()
        Client.Run(AddressOf InsuranceScenario)
    End Sub

    ' Two insurance covers of an FD account's deposit 1 (securities 1 and 2, serial 1) entered one after
    ' the other (bDepositInsurance): both are stored, each with its own policy and amount.
    Private Shared Sub InsuranceScenario()
        Dim fd As Double = OpenAccountAt(1001, "LATA RAO", 20, NewCustomer(1001, "LATA RAO", "MS"), Checker(), True)
        For Each sec As Short In {1S, 2S}
            Dim cover As New bDepositInsurance With {.BranchCode = 1001, .Acno = fd, .LimitNumber = 1, .SecurityCode = sec, .SecuritySrNo = 1,
                .PolicyNo = "J16 POLICY " & sec, .InsuranceAmount = 10000D * sec, .InsuranceDate = WorkingDate, .RenewalDate = WorkingDate.AddYears(1),
                .CreatedOn = WorkingDate, .Flag = 9, .Operator_Renamed = 1}
            Assert.True(cover.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert, False, Nothing, Nothing, True))
        Next
        Dim covers As DataTable = New Db().Table("select PolicyNo, InsuranceAmount from InsuranceMaster where Acno = " & fd & " order by SecurityCode")
        Assert.Equal({"J16 POLICY 1", "J16 POLICY 2"}, {CStr(covers.Rows(0)("PolicyNo")), CStr(covers.Rows(1)("PolicyNo"))})
        Assert.Equal(20000D, CDec(covers.Rows(1)("InsuranceAmount")))
    End Sub

    <Fact>
    Public Sub AMaturedFDIsRenewedAtThePatternsRate()
        Client.Run(AddressOf RenewalScenario)
    End Sub

    ' A deposit of 10000 for 6 months made on 14-Jun-2026 matures on the working date with 10300; its
    ' renewal for another 6 months (bTrnFixedDeposit.GetRenewalMaturityAmount) takes the pattern's rate
    ' for 6 months and matures on 14-Jun-2027 with 10609.
    Private Shared Sub RenewalScenario()
        EnterRatePattern()
        Dim fd As Double = OpenAccountAt(1001, "SUDHA PAI", 20, NewCustomer(1001, "SUDHA PAI", "MS"), Checker(), True)
        Dim opened As Date = WorkingDate.AddMonths(-6)
        Dim dm As New bDepositMaster With {.BranchCode = 1001, .Acno = fd, .Scheme = 20, .DepositAmount = 10000D, .DepositDate = opened,
            .DateOfDeposit = opened, .PeriodMonth = 6, .InterestPattern = Pattern, .Status = EnumClass.AccountStatusEnum.OpenAccount,
            .InterestRate = 6D, .MaturityDate = WorkingDate, .InterestIndicator = 2, .MaturityAmount = 10300D}
        Assert.True(dm.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim trn As New bTrnFixedDeposit
        Dim rate As Single, matDate As Object = Nothing, matAmount As Decimal
        Assert.True(trn.GetRenewalMaturityAmount(Pattern, WorkingDate, 10300D, 0, 6, fd, 1, rate, matDate, matAmount))
        Assert.Equal(6.0F, rate)
        Assert.Equal(WorkingDate.AddMonths(6), CDate(matDate))
        Assert.Equal(10609D, matAmount)
    End Sub

    <Fact>
    Public Sub TheInterestRunStoresTheDepositsTdsAtMaturityApartFromItsRecoverableTds()
        Client.Run(AddressOf InterestUpdateScenario)
    End Sub

    ' The interest run's write-back of a deposit (UpdateDepMasterForIntCalc, as bFDInterest calls it)
    ' with 30 of recoverable TDS and 12 of TDS at maturity keeps each in its own column.
    Private Shared Sub InterestUpdateScenario()
        Dim fd As Double = OpenAccountAt(1001, "REKHA RAO", 20, NewCustomer(1001, "REKHA RAO", "MS"), Checker(), True)
        Dim dm As New bDepositMaster With {.BranchCode = 1001, .Acno = fd, .Scheme = 20, .DepositAmount = 10000D, .DepositDate = WorkingDate,
            .DateOfDeposit = WorkingDate, .PeriodMonth = 12, .InterestPattern = Pattern, .Status = EnumClass.AccountStatusEnum.OpenAccount,
            .InterestRate = 7.5D, .MaturityDate = WorkingDate.AddMonths(12), .InterestIndicator = 2, .MaturityAmount = 10750D}
        Assert.True(dm.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(New bDepositMaster().UpdateDepMasterForIntCalc(fd, 1, 300D, WorkingDate, 0D, 0D, DBNull.Value, 0D, 0D, 0D, 0D, 0D,
            30D, 12D, WorkingDate, 0D))
        Dim back As New bDepositMaster
        Assert.True(back.GetRecord(fd, 1))
        Assert.Equal(30D, back.TDSRecoverable)
        Assert.Equal(12D, back.TdsMaturity)
    End Sub

    <Fact>
    Public Sub FDReceiptStockIsTakenInAndPassed()
        Client.Run(AddressOf StockScenario)
    End Sub

    ' A series of 100 FD receipts (after those of earlier runs) entered and passed by the checker; a
    ' range not starting on a number ending in 1 is refused by the code's check.
    Private Shared Sub StockScenario()
        DailyDepositJobTests.OpenBranch()
        Dim start As Integer = New dFDStock().GetRecord(0, "select * from fdstock where series='J16'").Rows.Count * 100 + 1
        Dim bad As New bFDStock With {.Series = "J16", .StartingNo = start + 1, .EndingNo = start + 99, .Operator_Renamed = 1}
        Assert.False(bad.IsValid())
        Assert.Equal(bad.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0458") & "|", bad.ErrorStr)
        Dim stock As New bFDStock With {.Series = "J16", .StartingNo = start, .EndingNo = start + 99, .Operator_Renamed = 1, .SchemeCode = 20}
        Assert.True(stock.IsValid(), stock.ErrorStr)
        Assert.True(stock.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.False(New bFDStock().CheckFDSTock(True, 1001, "J16", start + 50))
        Assert.True(stock.GetRecordBySeries_No("J16", start))
        Assert.True(New bFDStock().PassReject(stock.Auto_Renamed, Checker(), EnumClass.TransactionPassRejectEnum.Pass))
        Assert.True(New bFDStock().CheckFDSTock(True, 1001, "J16", start + 50))
        Assert.False(New bFDStock().CheckFDSTock(True, 1001, "J16", start + 100))
        ' A branch's share of the series: one within it goes in; one running past the series' end is
        ' refused with the highest end allowed, and nothing of it is saved.
        Dim share As New bFDBranchStock With {.BranchCode = Br, .SchemeCode = 20, .Series = "J16", .StartingNo = start, .EndingNo = start + 49, .DispatchOpr = 1}
        Assert.True(share.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), share.ErrorStr)
        Dim beyond As New bFDBranchStock With {.BranchCode = Br, .SchemeCode = 20, .Series = "J16", .StartingNo = start + 50, .EndingNo = start + 199, .DispatchOpr = 1}
        Assert.False(beyond.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal(String.Format(beyond.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0466"), start + 99) & "|", beyond.ErrorStr)
        Assert.Equal(0, New dFDBranchStock().GetRecord(0, "select * from fdbranchstock where series='J16' and endingno=" & (start + 199)).Rows.Count)
    End Sub

    <Fact>
    Public Sub AnODAgainstAnFDIsActivatedAtTheRateEnteredForIt()
        Client.Run(AddressOf ActivationScenario)
    End Sub

    ' An overdraft of 8000 against an FD (rate 7.5, OD rate 9.5) entered at a rate of 11 (rate type 3,
    ' bFDODActivation.CreateFDODActivation): the batch row keeps 11, the rate its authorisation applies.
    Private Shared Sub ActivationScenario()
        Dim cust As Integer = NewCustomer(1001, "KAVYA NAIR", "MS")
        Dim od As Double = OpenAccountAt(1001, "KAVYA NAIR", 10, cust, Checker())
        Dim fd As Double = OpenAccountAt(1001, "KAVYA NAIR", 20, cust, Checker())
        Dim act As New bFDODActivation With {.Acno = od, .BranchCode = 1001, .CustNo = cust, .BankCrLineNo = 1, .FDODInd = 1,
            .InterestTypeInd = 3, .InterestRate = 11, .Operator_Renamed = 1}
        Dim dep As New bFDODActivation.FDODData With {.dblDepAcno = fd, .intDepNo = 1, .CrDepAmt = 10000D, .crDepIntRate = 7.5,
            .crAvailAmt = 9000D, .crActivatedAmt = 8000D, .crDepODRate = 9.5D, .Margin = 10D}
        Assert.True(act.CreateFDODActivation({dep}))
        Dim row As New bFDODActivationTable
        Assert.True(row.GetRecord(CInt(New Db().Scalar("select max(BatchID) from FDODActivation where Acno = " & od)), 1))
        Assert.Equal(8000D, row.ActivateAmt)
        Assert.Equal(11D, row.FDODIntRate)
    End Sub

    <Fact>
    Public Sub AReprintReasonIsEnteredAndARejectedReprintRequestStopsAnother()
        Client.Run(AddressOf ReprintScenario)
    End Sub

    ' A reason for reprinting FD receipts entered on a fresh object (bFDReprintReason) and read back; a reprint
    ' request for a deposit, rejected by the checker (bFDReprint.PassReject): a new request for the deposit is
    ' refused with the message for a rejected one.
    Private Shared Sub ReprintScenario()
        Dim code As Short = CShort(New Db().Scalar("select isnull(max(FDPrintCode),0)+1 from FDReprintReason"))
        Assert.True(New bFDReprintReason With {.FDPrintCode = code, .FDPrintReason = "RECEIPT TORN", .Operator_Renamed = 1}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim reason As New bFDReprintReason
        Assert.True(reason.GetRecord(code))
        Assert.Equal("RECEIPT TORN", reason.FDPrintReason)
        Dim fd As Double = OpenAccountAt(1001, "NEHA JOSHI", 20, NewCustomer(1001, "NEHA JOSHI", "MS"), Checker(), True)
        Assert.True(New bFDReprint With {.Acno = fd, .DepositNo = 1, .ReprintCode = code, .Remark = "RECEIPT TORN", .Operator_Renamed = 1}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim auto As Integer = CInt(New Db().Scalar("select max(Auto) from FDReprint where Acno = " & fd))
        Assert.True(New bFDReprint().PassReject(Checker(), auto, EnumClass.TransactionPassRejectEnum.Reject))
        Dim again As New bFDReprint With {.Acno = fd, .DepositNo = 1, .ReprintCode = code, .Operator_Renamed = 1}
        Assert.False(again.IsValid())
        Assert.Contains(again.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0665") & "|", again.ErrorStr)
    End Sub

    <Fact>
    Public Sub FDsOpenedFromSBByTransferAreClosedPrematurelyAtThePatternsPrematureRate()
        Client.Run(AddressOf TransferScenario)
    End Sub

    <Fact>
    Public Sub AnFDInterestRunThatEndsNormallyReportsSuccess()
        Client.Run(AddressOf RunResultScenario)
    End Sub

    ' A provision run of FD type 20 over a branch code that holds no accounts (both interest classes) posts
    ' nothing and ends with its completion message: it reports success.
    Private Shared Sub RunResultScenario()
        Const Empty As Integer = 9998
        Assert.True(New bFDInterest With {.IsForProvision = True, .FromAcType = 20, .ToAcType = 20, .FromBranchCode = Empty, .ToBranchCode = Empty,
            .IntDate = WorkingDate, .WorkingDate = WorkingDate, .Operator_Renamed = 1}.CalculateInt())
        Assert.True(New bFDInteresEVBEFEN With {.IsForProvision = True, .FromAcType = 20, .ToAcType = 20, .FromBranchCode = Empty, .ToBranchCode = Empty,
            .IntDate = WorkingDate, .WorkingDate = WorkingDate, .Operator_Renamed = 1}.CalculateInt())
    End Sub

    <Fact>
    Public Sub ACumulativeDepositsInterestIsItsCompoundedBalanceLessThePrincipal()
        Client.Run(AddressOf CumulativeInterestScenario)
    End Sub

    ' 100000 on FD type 20 at 8% compounded quarterly for 12 months and no days: 100000 * 1.02^4 - 100000
    ' = 8243.22 (at a branch with no type parameters, so to the paisa).
    Private Shared Sub CumulativeInterestScenario()
        Dim from As Date = #4/1/2026#
        Assert.Equal(8243.22D, New bFDInteresEVBEFEN().GetInterestNonCumm(EnumClass.TDNatureEnum.FixedDeposit, 20, 100000D, 12, 0, from,
            from.AddMonths(12), 8D, 1, 2, False, 0D, branchcode:=9998))
    End Sub

    ' At the deposit branch (DailyDepositJobTests.Br): an SB account funded with 20000 from a GL head by
    ' transfer; two FDs of 12 months on pattern 16, each entered with its deposit row and credited by a
    ' passed transfer from the SB account: 10000 made today, 5000 made 7 months ago. Both balances follow.
    ' The older one read back as of the working date is premature: the pattern's premature rate for 12
    ' months (6.5 against 7.5, the code's penalty) on its 214 days, 190.55, rounded to the rupee as the
    ' branch's type parameters ask: 191; its principal goes back to SB by a premature transfer voucher,
    ' whose SaveDepositTransaction posts the interest legs (paid at the cash counter) and closes the row.
    ' A plain credit voucher on an FD account is refused.
    Private Shared Sub TransferScenario()
        EnterRatePattern()
        DailyDepositJobTests.OpenBranch()
        OpenHead(FundsHead, "J16 FD FUNDS", Br)
        Dim cust As Integer = NewCustomer(Br, "KIRAN DAS")
        Dim sb As Double = OpenAccountAt(Br, "KIRAN DAS", 10, cust, Checker(), True)
        GovernmentJobTests.Transfer(Br, FundsHead, sb, 20000D, "J16 FUNDS")
        Dim fds As New List(Of Double)
        For Each d In {New With {.Amount = 10000D, .Opened = WorkingDate}, New With {.Amount = 5000D, .Opened = WorkingDate.AddMonths(-7)}}
            Dim sbBefore As Decimal = Balance(sb)
            Dim fd As Double = OpenFd("KIRAN DAS", cust, sb, d.Amount, d.Opened)
            Assert.Equal(sbBefore - d.Amount, Balance(sb))
            ' A term deposit's balance is its deposit row (the code sums DepositAmount for base type 6).
            Dim back As New bDepositMaster
            Assert.True(back.GetRecord(fd, 1))
            Assert.Equal(d.Amount, back.DepositAmount)
            fds.Add(fd)
        Next
        ' The month-end provision (30-Nov) of the FD interest run: the older FD's interest from its deposit
        ' date as the code computes it (the newer one is not yet due), the branch's total to the payable head.
        Dim provided As New Dictionary(Of Double, Decimal)
        Dim run As New bFDInterest With {.IsForProvision = True, .PartyEffect = True, .FromAcType = 20, .ToAcType = 20, .FromBranchCode = Br,
            .ToBranchCode = Br, .IntDate = #11/30/2026#, .WorkingDate = WorkingDate, .Operator_Renamed = 1}
        AddHandler run.ApplProvAcAmount, Sub(ac As Double, k As Short, dep As Short, amt As Decimal) provided(ac) = amt
        Dim payable As Decimal = Balance(PayableHead, True)
        run.CalculateInt()
        Assert.Equal(205D, provided(fds(1)))
        Assert.False(provided.ContainsKey(fds(0)))
        Assert.Equal(payable + provided.Values.Sum(), Balance(PayableHead, True))
        ' The provision is kept on the deposit row, so a second run for the same date reverses it and provides nothing new.
        Dim prov As New bDepositMaster
        Assert.True(prov.GetRecord(fds(1), 1))
        Assert.Equal(205D, prov.InterestProvision)
        payable = Balance(PayableHead, True)
        run.CalculateInt()
        Assert.Equal(205D, provided(fds(1)))
        Assert.Equal(payable, Balance(PayableHead, True))
        Dim early As New bDepositMaster
        Assert.True(early.GetRecord(fds(1), 1))
        Assert.True(early.IsPreMature)
        Assert.Equal(7S, early.PreMatureMonths)
        Assert.Equal(6.5F, early.PreMatureInterestRate)
        Assert.Equal(191D, early.PreMatureInterest)
        ' Its premature closure: Dr the deposit (premature transfer to SB) / Cr SB, passed.
        Dim sb0 As Decimal = Balance(sb)
        Dim dr As bDailyTransactions = Voucher(Br, fds(1), EnumClass.TransactionNatureEnum.TransferDebit, 5000D, "J16 FD CLOSURE")
        dr.VoucherType = EnumClass.VoucherTypesEnum.Term_Deposit_Premature_Transfer_to_SB : dr.DepositNumber = 1
        Assert.True(dr.IsValid(), dr.ErrorStr)
        Assert.True(dr.InsertUpdateRecord(), dr.ErrorStr)
        Assert.True(dr.SaveDepositTransaction(), dr.ErrorStr)
        Dim cr As bDailyTransactions = Voucher(Br, sb, EnumClass.TransactionNatureEnum.Credit, 5000D, "J16 FD CLOSURE")
        cr.ScrollID = dr.ScrollID : cr.TDBatchNumber = dr.TDBatchNumber
        Assert.True(cr.IsValid(), cr.ErrorStr)
        Assert.True(cr.InsertUpdateRecord(), cr.ErrorStr)
        Dim autho As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, dr.ScrollID, Br), autho.ErrorStr)
        Assert.Equal(sb0 + 5000D, Balance(sb))
        ' The deposit row is closed (status 9) with its closing date and amount: principal and premature interest.
        Dim closed As New bDepositMaster
        Assert.True(closed.GetRecord(fds(1), 1))
        Assert.Equal(9S, closed.Status)
        Assert.Equal(WorkingDate, CDate(closed.ClosingDate))
        Assert.Equal(5191D, closed.ClosingAmount)
        ' A TD account's balance is its open deposit rows: none is left (the newer FD's account keeps its own).
        Assert.False(New bAcClosing().IsLiveDeposit(fds(1)))
        Assert.True(New bAcClosing().IsLiveDeposit(fds(0)))
    End Sub

    <Fact>
    Public Sub ANewMonthEndsProvisionMovesThePaidHeadAgainstThePayableHead()
        Client.Run(AddressOf ReprovisionScenario)
    End Sub

    ' An FD of 5000 made 7 months ago, provided for at 31-Oct and again at 30-Nov: the second run books the
    ' new provision and reverses the old one on the payable head, and the paid head takes each leg at its own
    ' amount, so it moves by the payable head's change the other way. The deposit is closed after, pass or
    ' fail, so later runs at the branch do not see it.
    Private Shared Sub ReprovisionScenario()
        EnterRatePattern()
        DailyDepositJobTests.OpenBranch()
        OpenHead(FundsHead, "J16 FD FUNDS", Br)
        Dim cust As Integer = NewCustomer(Br, "ASHA ROY")
        Dim sb As Double = OpenAccountAt(Br, "ASHA ROY", 10, cust, Checker(), True)
        GovernmentJobTests.Transfer(Br, FundsHead, sb, 5000D, "J16 FUNDS")
        Dim fd As Double = OpenFd("ASHA ROY", cust, sb, 5000D, WorkingDate.AddMonths(-7))
        Try
            For Each monthEnd In {#10/31/2026#, #11/30/2026#}
                Dim payable As Decimal = Balance(PayableHead, True), paid As Decimal = Balance(PaidHead, True)
                Dim run As New bFDInterest With {.IsForProvision = True, .PartyEffect = True, .FromAcType = 20, .ToAcType = 20, .FromBranchCode = Br,
                    .ToBranchCode = Br, .IntDate = monthEnd, .WorkingDate = WorkingDate, .Operator_Renamed = 1}
                run.CalculateInt()
                Dim moved As Decimal = Balance(PayableHead, True) - payable
                Assert.NotEqual(0D, moved)
                Assert.Equal(-moved, Balance(PaidHead, True) - paid)
            Next
        Finally
            Dim done As New bDepositMaster
            Assert.True(done.GetRecord(fd, 1))
            done.Status = EnumClass.AccountStatusEnum.AccountClosed
            Assert.True(done.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End Try
    End Sub

    Private Shared Function OpenFd(ByVal name As String, ByVal cust As Integer, ByVal sb As Double, ByVal amount As Decimal, ByVal opened As Date) As Double
        Dim fd As Double = OpenAccountAt(Br, name, 20, cust, Checker(), True)
        Dim dm As New bDepositMaster With {.BranchCode = Br, .Acno = fd, .Scheme = 20, .DepositAmount = amount, .DepositDate = opened,
            .DateOfDeposit = opened, .ProvisionDate = opened, .PeriodMonth = 12, .InterestPattern = Pattern, .Status = EnumClass.AccountStatusEnum.OpenAccount,
            .InterestRate = 7.5D, .MaturityDate = opened.AddMonths(12), .InterestIndicator = 2, .MaturityAmount = amount * 1.075D}
        Assert.True(dm.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        OpenByTransfer(sb, fd, amount)
        Return fd
    End Function

    ' Dr SB / Cr the FD's deposit 1 (a term deposit transfer voucher) as one transfer scroll, passed.
    Private Shared Sub OpenByTransfer(ByVal sb As Double, ByVal fd As Double, ByVal amount As Decimal)
        Dim dr As bDailyTransactions = Voucher(Br, sb, EnumClass.TransactionNatureEnum.TransferDebit, amount, "J16 FD OPENING")
        Assert.True(dr.IsValid(), dr.ErrorStr)
        Assert.True(dr.InsertUpdateRecord(), dr.ErrorStr)
        Dim cr As bDailyTransactions = Voucher(Br, fd, EnumClass.TransactionNatureEnum.Credit, amount, "J16 FD OPENING")
        cr.ScrollID = dr.ScrollID : cr.TDBatchNumber = dr.TDBatchNumber : cr.DepositNumber = 1
        ' A plain credit voucher on a term deposit account is refused by the code's check.
        Assert.False(cr.IsValid())
        Assert.Equal(cr.GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0047") & "|", cr.ErrorStr)
        cr.VoucherType = EnumClass.VoucherTypesEnum.Term_Deposit_Transfer_Deposit
        Assert.True(cr.IsValid(), cr.ErrorStr)
        Assert.True(cr.InsertUpdateRecord(), cr.ErrorStr)
        Dim autho As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, dr.ScrollID, Br), autho.ErrorStr)
    End Sub


End Class
