Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J20 limits, run as the client runs it on the SQL Server stand-in at the loan test's branch 1019: a
' borrower's security (10 g of gold at the day's gold rate of 6000, 60000) in the security master, her
' credit line of 500000 under the bank's line, a limit of 50000 under it on her cash-credit account
' (type 40, base type 4) against the gold at a margin of 10%, whose drawing power the code raises to
' 54000, passed; a debit of 30000 within it passes, a second one of 30000 beyond it is refused when passed.
' Then the gold is revalued to 70000 (bSecurityValueUpdation), and a gold loan limit (bLimit) gets her
' gold weighed against it (bGoldSecurity) once passed; a freeze on her limit (bFrozenLimit) reads as frozen
' until its cancel is passed.
Public Class LimitJobTests

    <Fact>
    Public Sub ADebitWithinTheDrawingPowerPassesAndOneBeyondIsRefused()
        Client.Run(AddressOf LimitScenario)
    End Sub

    ' A limit against its own securities passes them with the limit's AuthoId (bLimit.Pass sends
    ' LimitAuthorisation on to dSecurityDetails.Pass): that limit's pending security is passed, another
    ' limit's pending security stays pending.
    <Fact>
    Public Sub PassingALimitsSecuritiesLeavesAnotherLimitsPendingSecurityAlone()
        Client.Run(AddressOf SecurityPassScenario)
    End Sub

    Private Shared Sub SecurityPassScenario()
        Dim acs() As Double = {1019040900001, 1019040900002}
        For Each ac As Double In acs
            Assert.True(New bSecurityDetails With {.BranchCode = LoanJobTests.Br, .Acno = ac, .LimitNo = 1, .Code = 1, .StockValue = 50000D,
                .TotalValue = 50000D, .Status = 1, .Authorised = 1, .Operator_Renamed = 1}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert, False))
        Next
        Assert.True(New bSecurityDetails().Pass(EnumClass.AuthoIDEnum.LimitAuthorisation, LoanJobTests.Br, acs(0), 1, 0, 2))
        Dim passed As New bSecurityDetails, other As New bSecurityDetails
        Assert.True(passed.GetRecord(acs(0), 1, 1, False))
        Assert.True(other.GetRecord(acs(1), 1, 1, False))
        Assert.Equal({0S, 1S}, {passed.Authorised, other.Authorised})
    End Sub

    Private Const CcType As Short = 40

    Private Shared Sub LimitScenario()
        CreatePostingProcedures()
        CopyBranch(LoanJobTests.Br, "J19 BRANCH", "J19", True)
        SetPassingLimit(9, 1000000D, LoanJobTests.Br)
        FirstEntryByTransfer(10) : FirstEntryByTransfer(CcType)
        LoanJobTests.MaxLimitPerAccount(CcType, 500000D)
        Dim sb As Double = LoanJobTests.OpenAccount("MEERA PATEL", 10, 0)
        Dim adv As Double = LoanJobTests.OpenAccount("MEERA PATEL", CcType, 0)
        Dim custNo As Integer = New bAccounts().gCustomerID(adv)

        ' The day's gold rate, 6000 a gram, entered once in the gold-rate master and read back for the date.
        Dim rate As New bGoldRate
        If Not rate.GetRecord(LoanJobTests.WorkingDate) Then
            Assert.True(New bGoldRate With {.EffectiveDate = LoanJobTests.WorkingDate, .Rate_Renamed = 6000D}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(rate.GetRecord(LoanJobTests.WorkingDate))
        End If
        Assert.Equal(6000D, rate.Rate_Renamed)
        ' Her 10 g of gold at that rate is entered as a security.
        Dim sec As New bSecurityMaster
        sec.CustomerNo = custNo : sec.BranchCode = LoanJobTests.Br : sec.SecurityBaseCode = 1 : sec.SecurityId = sec.GetNextSecurityID()
        sec.SecurityAmount = 10 * rate.Rate_Renamed : sec.EntryOpr = 1 : sec.EntryNode = 3 : sec.EntryTime = LoanJobTests.WorkingDate
        Assert.True(sec.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim secBack As New bSecurityMaster
        Assert.True(secBack.GetRecordBySecurityID(sec.SecurityId))
        Assert.Equal(60000D, secBack.SecurityAmount)

        ' Her credit line of 500000 under the bank's line; one of no amount is refused.
        Dim bankLine As Integer = BankCreditLine()
        Dim nilLine As New bCustomerCreditLine With {.CustNo = custNo, .BankCrLineNo = bankLine, .BranchCode = LoanJobTests.Br,
            .Startdate = LoanJobTests.WorkingDate, .EndDate = LoanJobTests.WorkingDate.AddYears(1)}
        Assert.False(nilLine.IsValid())
        Assert.Equal(nilLine.GetBusinessMessage(BusinessCommon.BusinessResource.CustomerResource, "CustMsg0056") & "|", nilLine.ErrorString)
        Dim line As New bCustomerCreditLine With {.CustNo = custNo, .BankCrLineNo = bankLine, .BranchCode = LoanJobTests.Br, .Amount = 500000D,
            .Startdate = LoanJobTests.WorkingDate, .EndDate = LoanJobTests.WorkingDate.AddYears(1), .OperatorID = 1, .Authorised = 1}
        Assert.True(line.IsValid(), line.ErrorString)
        Assert.True(line.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), line.ErrorString)
        Assert.True(New bCustomerCreditLine().PassCrLine(1S, custNo, 2S))

        ' The limit of 50000 against the gold (stock 60000, margin 10%), under her credit line: the code
        ' raises its drawing power to the stock less margin, 54000, which the account then carries.
        Dim lmt As bLimitAccount = LoanJobTests.Limit(adv, 50000D)
        lmt.CustCreditLineNo = 1 : lmt.StockValue = secBack.SecurityAmount : lmt.MarginPercentage = 10D
        Assert.True(lmt.IsValid(), lmt.ErrorStr)
        Assert.True(lmt.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal(54000D, lmt.DrawingPower)
        Assert.True(New bLimitAccount With {.AuthorisationNode = 3}.Pass(EnumClass.AuthoIDEnum.Limit_Acc, LoanJobTests.Br, adv, 1S, 2))
        ' The gold's insurance cover of 60000 as the limit's first premium slab (numbered 1).
        Dim slab As New bInsuranceSlabDetails With {.BranchCode = LoanJobTests.Br, .Acno = adv, .LimitNumber = 1, .SecurityCode = 1,
            .SecuritySrNo = 1, .SlabAmount = 60000D, .Remarks = "J20 GOLD COVER", .Operator_Renamed = 1}
        Assert.True(slab.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim slabBack As New bInsuranceSlabDetails
        Assert.True(slabBack.GetRecord(adv, 1, 1, 1, 1))
        Assert.Equal(60000D, slabBack.SlabAmount)
        Dim ac As New bAccounts
        Assert.True(ac.GetRecord(adv))
        Assert.Equal(54000D, ac.AccountMaster.DrawingPower)
        Dim lineBack As New bCustomerCreditLine
        Assert.True(lineBack.GetRecord(1, custNo))
        Assert.Equal(50000D, lineBack.UsedAmount)
        ' The line saved back as it stands through her list of lines (bCustomerCreditLineColl), which lists
        ' it with the 50000 it has used: the 50000 stays.
        Dim lines As New bCustomerCreditLineColl
        With lineBack
            Assert.True(lines.Add(1S, custNo, .BranchCode, .BankCrLineNo, .Purpose1From, .Purpose2From, .Purpose3From, .Purpose1To, .Purpose2To,
                .Purpose3To, .Scheme1From, .Scheme2From, .Scheme3From, .Scheme1To, .Scheme2To, .Scheme3To, .Industry1From, .Industry2From,
                .Industry3From, .Industry1To, .Industry2To, .Industry3To, .Amount, .Startdate, .EndDate, .UsedAmount, .Remarks, .CreateDate,
                .LastModifiedDate, .Status, .Authorised, .OperatorID, .Supervisor, 1S, .NonFundAmount, .UsedNonFundAmt, .GuaranteeMode))
        End With
        Assert.Equal({50000D}, lines.Cast(Of bCustomerCreditLine)().Select(Function(l) l.UsedAmount).ToArray())
        Assert.True(lines.InsertUpdateRecord(), lines.ErrorStr)
        Assert.True(lineBack.GetRecord(1, custNo))
        Assert.Equal(50000D, lineBack.UsedAmount)

        ' 30000 within the drawing power passes; 30000 more would overdraw it and is refused as it is entered.
        Dim within As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(within.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, LoanJobTests.Transfer(adv, sb, 30000D), LoanJobTests.Br), within.ErrorStr)
        Dim beyond As bDailyTransactions = Voucher(LoanJobTests.Br, adv, EnumClass.TransactionNatureEnum.TransferDebit, 30000D, "J19 LOAN")
        Assert.False(beyond.IsValid())
        ' The code's own balance-short message names the 6000 the debit lacks.
        Assert.Contains(String.Format(beyond.GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0312"), "6000.00") & "|", beyond.ErrorStr)
        Assert.True(ac.GetRecord(adv))
        Assert.Equal(-30000D, ac.AccountMaster.ClearBalance)

        ' The gold's value (field 99) in the limit's security data is revalued from 60000 to 70000; its
        ' enterer can't pass the revision; another supervisor's pass moves the security data, and the limit
        ' by the 10000 (amount 60000, stock 70000), whose drawing power the code raises to 63000.
        Assert.True(New bSecurityData With {.BranchCode = LoanJobTests.Br, .Acno = adv, .LimitNumber = 1, .SerialNumber = 1, .SecurityBaseCode = 1,
            .SecurityCode = 1, .FieldNumber = 99, .ValueN = 60000D, .Status = 1}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(New bSecurityValueUpdation With {.BranchCode = LoanJobTests.Br, .Acno = adv, .LimitNo = 1, .SecurityType = "1", .SecuritySrNo = 1,
            .OldValue = "60000", .NewValue = "70000", .OperatorID = "1", .ValuationDate = LoanJobTests.WorkingDate}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim reval As New bSecurityValueUpdation
        Assert.False(reval.PassReject(1, adv, EnumClass.TransactionPassRejectEnum.Pass, 1, LoanJobTests.Br, 1))
        Assert.Equal(reval.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0026") & "|", reval.strError)
        Assert.True(reval.PassReject(2, adv, EnumClass.TransactionPassRejectEnum.Pass, 1, LoanJobTests.Br, 1), reval.strError)
        Dim data As New bSecurityData
        Assert.True(data.GetRecord(LoanJobTests.Br, adv, 1, 1, 99))
        Assert.Equal(70000D, data.ValueN)
        ' The limit's security list (bSecurityDataColl), whole and by serial, holds that one field row.
        Dim secs As New bSecurityDataColl
        secs.GetRecords(adv, 1)
        Assert.Equal(1S, secs.Count)
        Assert.Equal(70000D, secs.Item(1).ValueN)
        secs.GetRecords(adv, 1, 1S)
        Assert.Equal(1S, secs.Count)
        Assert.True(lmt.GetRecord(adv, 1))
        Assert.Equal({60000D, 70000D, 63000D}, {lmt.Amount, lmt.StockValue, lmt.DrawingPower})

        ' Her gold loan: a limit of 40000 against her security line at a margin of 25% (bLimit), whose stock the
        ' code takes at the amount and its drawing power at 30000; her gold (10 g net, 12 g gross, at the day's
        ' rate) is weighed against it only once the limit is passed, which draws her credit line to 90000.
        ' (Its dates as its date boxes give them, as text: FillRs tests the stock dates it copies from them against "".)
        Dim wd As Date = LoanJobTests.WorkingDate
        Dim gl As New bLimit With {.BranchCode = LoanJobTests.Br, .Acno = adv, .Amount = 40000D, .MarginPercentage = 25, .SecurityCode = 1,
            .CustCreditLineNo = 1, .AgainstSecurityLine = 1, .SanctionDate = wd, .EffectiveDate = wd.ToString("yyyy-MM-dd"), .RenewalDate = wd.AddYears(1).ToString("yyyy-MM-dd"),
            .DocEffectiveDate = wd, .DocRenewalDate = wd.AddYears(1), .DocumentDate = wd, .DPEffectiveDate = wd, .Operator_Renamed = 1, .NodeID = 3}
        Assert.True(gl.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), gl.ErrorStr)
        Assert.Equal({40000D, 30000D}, {gl.StockValue, gl.DrawingPower})
        Dim gold As New bGoldSecurity With {.Acno = adv, .LimitNo = gl.LimitNumber}
        Dim found As Boolean
        Assert.False(gold.IsValidGoldMain(found))
        Assert.Equal(gold.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0599") & "|", gold.ErrorStr)
        Assert.True(New bLimit().Pass(EnumClass.AuthoIDEnum.LimitAuthorisation, LoanJobTests.Br, adv, gl.LimitNumber, 2))
        Assert.True(gold.IsValidGoldMain(found), gold.ErrorStr)
        Assert.False(found)
        gold.BranchCode = LoanJobTests.Br : gold.GrossWeight = 12 : gold.NetWeight = 10 : gold.Rate_Renamed = rate.Rate_Renamed
        gold.TotalValue = gold.NetWeight * gold.Rate_Renamed : gold.TotalItems = 2 : gold.Category = "ORNAMENTS" : gold.Operator_Renamed = 1
        Assert.True(gold.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim goldBack As New bGoldSecurity With {.Acno = adv, .LimitNo = gl.LimitNumber}
        Assert.True(goldBack.IsValidGoldMain(found))
        Assert.True(found)
        Assert.Equal({10D, 6000D, 60000D}, {goldBack.NetWeight, goldBack.Rate_Renamed, goldBack.TotalValue})
        Assert.True(lineBack.GetRecord(1, custNo))
        Assert.Equal(90000D, lineBack.UsedAmount)

        ' 5000 of her cash-credit limit frozen for a month (bFrozenLimit), passed, reads as frozen; once its
        ' cancel is marked and passed, nothing reads as frozen.
        Dim frz As New bFrozenLimit With {.BranchCode = LoanJobTests.Br, .Acno = adv, .LimitNo = 1, .FrozenFrom = wd,
            .FrozenUpto = wd.AddMonths(1), .FrozenAmount = 5000D, .Operator_Renamed = 1}
        Assert.True(frz.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim frzAuto As Integer = CInt(frz.GetAvailableListByAcno_LmtNo(adv, 1).Rows(0)("auto"))
        Assert.True(New bFrozenLimit().PassReject(frzAuto, 2, EnumClass.TransactionPassRejectEnum.Pass))
        Dim frzRead As New bLimitAccount With {.BranchCode = LoanJobTests.Br}
        Assert.Equal(5000D, frzRead.GetFrozenLimit(adv, 1))
        Dim cancel As New bFrozenLimit
        Assert.True(cancel.GetRecord(frzAuto))
        cancel.MarkForCancel = True
        Assert.True(cancel.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Assert.True(New bFrozenLimit().PassRejectForCancel(frzAuto, 2, EnumClass.TransactionPassRejectEnum.Pass))
        Assert.Equal(0D, frzRead.GetFrozenLimit(adv, 1))
        ' A second freeze, passed and then marked for cancel on the same object: the save records the cancel
        ' request (status 9, back to unauthorised for its approval).
        Dim frz2 As New bFrozenLimit With {.BranchCode = LoanJobTests.Br, .Acno = adv, .LimitNo = 1, .FrozenFrom = wd,
            .FrozenUpto = wd.AddMonths(1), .FrozenAmount = 2000D, .Operator_Renamed = 1}
        Assert.True(frz2.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim frz2Auto As Integer = CInt(frz2.GetAvailableListByAcno_LmtNo(adv, 1).Rows(0)("auto"))
        Dim same As New bFrozenLimit
        Assert.True(same.PassReject(frz2Auto, 2, EnumClass.TransactionPassRejectEnum.Pass))
        same.MarkForCancel = True
        Assert.True(same.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Assert.True(frz2.GetRecord(frz2Auto))
        Assert.Equal({9S, 0S}, {frz2.Status, frz2.Authorised})
    End Sub

    ' A new non-fund bank credit line waiting to be passed (Authorised 1) is passed by a second user: it
    ' is saved as passed (Authorised 0) with its supervisor.
    <Fact>
    Public Sub ANewBankCreditLinePassedByASecondUserIsSavedAsPassed()
        Client.Run(AddressOf BankLinePassScenario)
    End Sub

    Private Shared Sub BankLinePassScenario()
        BankCreditLine()
        Dim l As New bBankCreditLine With {.TITLE = "J20 NON FUND LINE", .NonFundAmount = 200000D, .CurrencyCode = "INR",
            .SanctionDate = #4/1/2026#, .Startdate = #4/1/2026#, .EndDate = #3/31/2028#, .Operator1 = 1}
        Assert.True(l.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), l.ErrorStr)
        Call New Db().Execute("update BankCreditLine set Authorised = 1 where Auto = " & l.Auto)
        Assert.True(New bBankCreditLine().PassRejectCreditLine(l.Auto, 2, EnumClass.TransactionPassRejectEnum.Pass))
        Dim passed As New bBankCreditLine
        Assert.True(passed.GetRecord(l.Auto))
        Assert.Equal({0S, 2}, {passed.Authorised, passed.Supervisor})
    End Sub

    ' The bank's credit line of 100 lakh for two years from 1-Apr-2026, entered once (the bank's total for
    ' sanction raised to cover it); it is dated with the head office's working date (branch 0 is read as
    ' 9999, the starting head office).
    Friend Shared Function BankCreditLine() As Integer
        Dim l As New bBankCreditLine
        If l.GetRecord(1) Then Return 1
        Dim bank As New bBankParameters
        Assert.True(bank.GetRecord())
        If bank.TotalLimitForSanction < 10000000D Then
            bank.TotalLimitForSanction = 10000000D
            Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
        l = New bBankCreditLine With {.TITLE = "J20 BANK LINE", .Amount = 10000000D, .CurrencyCode = "INR", .SanctionDate = #4/1/2026#,
            .Startdate = #4/1/2026#, .EndDate = #3/31/2028#, .Operator1 = 1}
        Assert.True(l.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), l.ErrorStr)
        Return l.Auto
    End Function

End Class
