Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J34 budget and KPI, J36 CMS collections and J35 passbook, statement and voucher reprint log, run as
' the client runs them on the SQL Server stand-in with the database folder's starting data (branch 1001,
' user admin = 1).
Public Class ReturnsJobTests

    <Fact>
    Public Sub ABudgetGroupWithTwoHeadsIsBudgetedForAYearAndKPIValuesAreEntered()
        Client.Run(AddressOf BudgetScenario)
    End Sub

    Private Shared Sub BudgetScenario()
        ' A main group, numbered by the server, in the list of main groups.
        Dim main As New bBUDGETMAINGROUPMASTER With {.MainGroupNAME = "EXPENDITURE", .Opr = 1, .EntryDate = #12/14/2026#}
        Dim mainCode As Integer = main.GetNextAutoNo()
        Assert.True(main.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal("EXPENDITURE", New bBUDGETMAINGROUPMASTER().GetList(0).Select("Code = " & mainCode).Single()("MainGroupNAME"))

        ' A GL head's yearly budget at branch 1001, entered once and amended after.
        Dim budget As New bBudget
        Dim known As Boolean = budget.GetRecord(30000000001, 1001, 2027)
        budget.AcNo = 30000000001 : budget.BranchCode = 1001 : budget.FinancialYear = 2027 : budget.Freq = 12
        budget.Balance = 600000D : budget.Particulars = "RENT" : budget.EntryOpr = 1 : budget.EntryTime = #12/14/2026#
        Assert.True(budget.InsertUpdateRecord(If(known, EnumClass.DataUpdateEnum.Update, EnumClass.DataUpdateEnum.Insert)))
        Dim budgetBack As New bBudget
        Assert.True(budgetBack.GetRecord(30000000001, 1001, 2027))
        Assert.Equal(600000D, budgetBack.Balance)

        ' A group numbered as the client shows it (GetNextAutoNo), the server numbering the row.
        Dim group As New bBudgetGroupMaster
        Dim groupId As Integer = group.GetNextAutoNo()
        group.BudgetGroupName = "OFFICE EXPENSES" : group.BudgetMainGrpcode = 1 : group.Opr = 1 : group.EntryDate = #12/14/2026#
        Assert.True(group.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim groupBack As New bBudgetGroupMaster
        Assert.True(groupBack.GetRecord(groupId))
        Assert.Equal("OFFICE EXPENSES", groupBack.BudgetGroupName)
        ' The group renamed from a fresh screen that sets its number and the new name keeps the new name.
        Dim groupEdit As New bBudgetGroupMaster With {.BudgetGroupId = groupId, .BudgetGroupName = "OFFICE AND ADMIN EXPENSES",
                                                      .BudgetMainGrpcode = 1, .Opr = 1, .EntryDate = #12/14/2026#}
        Assert.True(groupEdit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Assert.True(groupBack.GetRecord(groupId))
        Assert.Equal("OFFICE AND ADMIN EXPENSES", groupBack.BudgetGroupName)
        ' A second group entered from that screen is added beside the first, which stays as it was.
        Dim staffId As Integer = groupEdit.GetNextAutoNo()
        groupEdit.BudgetGroupName = "STAFF EXPENSES"
        Assert.True(groupEdit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(groupBack.GetRecord(groupId))
        Assert.Equal("OFFICE AND ADMIN EXPENSES", groupBack.BudgetGroupName)
        Assert.True(groupBack.GetRecord(staffId))
        Assert.Equal("STAFF EXPENSES", groupBack.BudgetGroupName)
        Call New bBudgetGroupMaster().DeleteBudgetGroup(staffId)

        ' Two heads of the group, each budgeted for 2027 at branch 1001.
        Dim heads As New List(Of Integer)
        For Each item In {Tuple.Create("STATIONERY", 120000D), Tuple.Create("ELECTRICITY", 480000D)}
            Dim head As New bBudgetMaster
            Dim headId As Integer = head.GetNextAutoNo()
            head.BudgetGroupId = groupId : head.BudgetName = item.Item1 : head.Opr = 1 : head.EntryDate = #12/14/2026#
            Assert.True(head.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            heads.Add(headId)

            Dim prop As New bBudgetPraposal
            prop.BudgetDetailId = prop.GetNextAutoNo()
            prop.BranchCode = 1001 : prop.BudgetYear = 2027 : prop.BudgetId = headId
            prop.PrevYearBudget = item.Item2 - 20000D : prop.CurrYearApprovedBudget = item.Item2
            prop.IncreaseDecrease = 20000D : prop.PlusMinus = 0 : prop.IncreaseDecreaseReason = "NEW BRANCH"
            prop.NextYearEstimatedBudget = item.Item2 + 20000D : prop.Opr = 1 : prop.EntryDate = #12/14/2026#
            Assert.True(prop.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Next
        Dim list As DataTable = New bBudgetMaster().GetListForBudgetGroup(groupId)
        Assert.Equal(heads, list.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("BudgetId"))).ToList())

        Dim back As New bBudgetPraposal
        Assert.True(back.GetRecord(2027, 1001, heads(1)))
        Assert.Equal(480000D, CDec(back.CurrYearApprovedBudget))
        Assert.Equal(500000D, CDec(back.NextYearEstimatedBudget))
        Assert.Equal("NEW BRANCH", back.IncreaseDecreaseReason)
        Assert.False(New bBudgetPraposal().GetRecord(2028, 1001, heads(1)))

        ' The electricity budget split into halves; the half-yearly view shows the split beside its head.
        Dim split As New bBudgetAppropriation With {.BudgetDetailId = back.BudgetDetailId, .FirstHalf = 200000,
                                                    .SecondHalf = 280000, .Opr = 1, .EntryDate = #12/14/2026#}
        Assert.True(split.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim view As DataTable = New bBudgetPraposal().GetBudgetViewDate(2027, #4/1/2026#, 1001, groupId, "H")
        Dim viewRow As DataRow = view.Select("budgetid = " & heads(1)).Single()
        Assert.Equal(200000D, CDec(viewRow("FirstHalf")))
        Assert.Equal(280000D, CDec(viewRow("SecondHalf")))
        ' The view without a split (the default) shows the head too.
        Assert.Single(New bBudgetPraposal().GetBudgetViewDate(2027, #4/1/2026#, 1001, groupId).Select("budgetid = " & heads(1)))

        ' A deleted head leaves the group's list; the group itself leaves the list of groups.
        Call New bBudgetMaster().DeleteBudget(heads(0))
        Assert.Equal(1, New bBudgetMaster().GetListForBudgetGroup(groupId).Rows.Count)
        Call New bBudgetGroupMaster().DeleteBudgetGroup(groupId)
        Assert.Equal(0, New bBudgetGroupMaster().GetListByMainGroupcode(1).Select("BudgetGroupId = " & groupId).Length)

        ' A KPI numbered by the data layer, with our and the industry's value for two factors.
        Dim kpi As New bKPIMst With {.Description = "COST OF DEPOSITS", .Frequency = 4, .IndustryDate = #12/1/2026#,
                                     .EntryDate = #12/14/2026#, .EntryOpr = 1, .EntryNode = 3}
        Assert.True(kpi.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(kpi.Code > 0)
        For factor As Integer = 1 To 2
            Dim entry As New bKPIEntry With {.KPIMstCode = kpi.Code, .KPIFactor = factor, .Desirable = 1, .Unit = 1,
                                             .Industryvalue = 5.25D * factor, .Ourvalue = 4.75D * factor,
                                             .EntryDate = #12/14/2026#, .EntryOpr = 1, .EntryNode = 3}
            Assert.True(entry.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Next
        Dim value As New bKPIEntry
        Assert.True(value.GetRecord(kpi.Code, 2))
        Assert.Equal(9.5D, value.Ourvalue)
        Assert.Equal(10.5D, value.Industryvalue)
        Dim kpiBack As New bKPIMst
        Assert.True(kpiBack.GetRecord(kpi.Code))
        Assert.Equal("COST OF DEPOSITS", kpiBack.Description)

        ' An indicator that does not exist comes back with the code's own message.
        Dim missing As New bKPIMst
        Assert.False(missing.GetRecord(kpi.Code + 1000))
        Assert.Equal(missing.GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551"), missing.ErrorStr)
    End Sub

    ' The budget screen shows a head's proposal for 2027, and the next year's proposal is added from
    ' it: the shown one stays as it was and the new one is saved beside it.
    <Fact>
    Public Sub AProposalAddedAfterOneIsShownLeavesTheShownOneAsItWas()
        Client.Run(AddressOf ProposalScenario)
    End Sub

    Private Shared Sub ProposalScenario()
        Dim head As New bBudgetMaster With {.BudgetName = "POSTAGE", .Opr = 1, .EntryDate = #12/14/2026#}
        Dim headId As Integer = head.GetNextAutoNo()
        Assert.True(head.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim prop As New bBudgetPraposal With {.BranchCode = 1001, .BudgetYear = 2027, .BudgetId = headId,
                                              .CurrYearApprovedBudget = 90000, .Opr = 1, .EntryDate = #12/14/2026#}
        prop.BudgetDetailId = prop.GetNextAutoNo()
        Assert.True(prop.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))

        Dim screen As New bBudgetPraposal
        Assert.True(screen.GetRecord(2027, 1001, headId))
        screen.BudgetDetailId = screen.GetNextAutoNo() : screen.BudgetYear = 2028 : screen.CurrYearApprovedBudget = 95000
        Assert.True(screen.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim shown As New bBudgetPraposal, added As New bBudgetPraposal
        Assert.True(shown.GetRecord(2027, 1001, headId))
        Assert.Equal(90000.0, shown.CurrYearApprovedBudget)
        Assert.True(added.GetRecord(2028, 1001, headId))
        Assert.Equal(95000.0, added.CurrYearApprovedBudget)
    End Sub

    ' A budget head linked to one ledger account, then to a second by the same screen object: both
    ' links are stored.
    <Fact>
    Public Sub ASecondAccountLinkedToABudgetIsStoredBesideTheFirst()
        Client.Run(AddressOf BudgetAccountsScenario)
    End Sub

    Private Shared Sub BudgetAccountsScenario()
        Dim head As New bBudgetMaster With {.BudgetName = "TRAVEL", .Opr = 1, .EntryDate = #12/14/2026#}
        Dim headId As Integer = head.GetNextAutoNo()
        Assert.True(head.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim link As New bBudgetAccounts With {.BudgetId = headId, .AcNo = 9999001001602}
        Assert.True(link.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        link.AcNo = 9999001001603
        Assert.True(link.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim stored As DataTable = New bBudgetAccounts().GetList(headId)
        Assert.Equal({9999001001602.0, 9999001001603.0}, stored.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("AcNo"))).OrderBy(Function(a) a).ToArray())
    End Sub

    ' A KPI's value for one factor is shown and the next factor is added from it: the shown one stays
    ' as it was. A value then saved for the first factor on a fresh object is stored as set.
    <Fact>
    Public Sub AKPIFactorAddedAfterOneIsShownLeavesTheShownOneAsItWas()
        Client.Run(AddressOf KPIEntryScenario)
    End Sub

    Private Shared Sub KPIEntryScenario()
        Dim kpi As New bKPIMst With {.Description = "CD RATIO", .Frequency = 4, .IndustryDate = #12/1/2026#,
                                     .EntryDate = #12/14/2026#, .EntryOpr = 1, .EntryNode = 3}
        Assert.True(kpi.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim first As New bKPIEntry With {.KPIMstCode = kpi.Code, .KPIFactor = 1, .Desirable = 1, .Unit = 1, .Industryvalue = 70D,
                                         .Ourvalue = 65D, .EntryDate = #12/14/2026#, .EntryOpr = 1, .EntryNode = 3}
        Assert.True(first.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))

        Dim screen As New bKPIEntry
        Assert.True(screen.GetRecord(kpi.Code, 1))
        screen.KPIFactor = 2 : screen.Ourvalue = 68D
        Assert.True(screen.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim shown As New bKPIEntry, added As New bKPIEntry
        Assert.True(shown.GetRecord(kpi.Code, 1))
        Assert.Equal(65D, shown.Ourvalue)
        Assert.True(added.GetRecord(kpi.Code, 2))
        Assert.Equal(68D, added.Ourvalue)

        Dim edit As New bKPIEntry With {.KPIMstCode = kpi.Code, .KPIFactor = 1, .Desirable = 1, .Unit = 1, .Industryvalue = 70D,
                                        .Ourvalue = 66D, .EntryDate = #12/14/2026#, .EntryOpr = 1, .EntryNode = 3}
        Assert.True(edit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim edited As New bKPIEntry
        Assert.True(edited.GetRecord(kpi.Code, 1))
        Assert.Equal(66D, edited.Ourvalue)
    End Sub

    <Fact>
    Public Sub ACMSAgentAndPickupPointArePassedAndTheirDailyCollectionsEnteredAndAuthorised()
        Client.Run(AddressOf CollectionScenario)
    End Sub

    Private Shared Sub CollectionScenario()
        ' The agent is a corporate customer of the bank (J05).
        Dim custNo As Integer = New Solroza.Banking.CBS.CBSData.dCustomer().GetNextCustomerNo()
        Dim cust As New bCustomer With {.Code = custNo, .CustomerBaseType = EnumClass.CustomerTypesEnum.Corporate,
            .CustomerType = EnumClass.CustomerTypesEnum.Corporate - 4S, .BranchCode = 1001, .Name = "SWIFT COURIERS", .OpenDate = #12/14/2026#, .OperatorID = 1}
        Assert.True(cust.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))

        Dim agent As New bCMSCollAgentMast
        Dim agentNo As Integer = agent.AutoNo()
        agent.CollectionAgentCode = agentNo : agent.CustomerNumber = custNo : agent.CommissionCurrency = "INR"
        agent.Remark = "CITY CASH PICKUP" : agent.OpenDate = #12/14/2026# : agent.OperatorId = 1 : agent.EntryNode = 3 : agent.EntryTime = Now
        Assert.True(agent.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim point As New bCMSPickupPointMst
        Dim pointNo As Integer = point.AutoNo()
        point.Code = pointNo : point.Name = "DOCK GATE" : point.Add1 = "PORT ROAD" : point.City = 1 : point.PickUpCash = 1
        point.ContactName = "R DAS" : point.OperatorId = 1 : point.EntryNode = 3 : point.EntryTime = Now
        Assert.True(point.InsertUpdateRecord(EnumClass.DataUpdateEnum.InsertUpdate))
        Assert.True(New bCMSCollAgentMast().Pass(agentNo, 2, 3, 0))
        Assert.True(New bCMSPickupPointMst().Pass(pointNo, 2, 3, 0))
        Dim agentBack As New bCMSCollAgentMast
        Assert.True(agentBack.GetRecord(agentNo))
        Assert.Equal(1, agentBack.Authorised)
        Assert.Equal(custNo, agentBack.CustomerNumber)

        ' Two days' collections: cash, then cash, clearing and a transfer; both wait for authorisation.
        Dim batches As New List(Of Integer)
        For Each day As Date In {#12/14/2026#, #12/15/2026#}
            Dim coll As New bCMSDailyCollection With {.BranchCode = 1001, .CurrencyCode = "inr", .CollAgentCode = agentNo,
                .PickupPointCode = pointNo, .CollDate = day, .CashVouchers = 4, .CashAmount = 10000D,
                .EntryOpr = 1, .EntryNode = 3, .EntryDate = #12/14/2026#}
            If day = #12/15/2026# Then coll.ClgVouchers = 2 : coll.ClgAmount = 7500D : coll.TrfVouchers = 1 : coll.TrfAmount = 1500D
            Assert.True(coll.IsValid(), coll.ErrorStr)
            Assert.True(coll.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            batches.Add(coll.BatchID)
        Next
        Dim pending = New bCMSDailyCollection().GetUnAuthoEntryList(1001).Rows.Cast(Of DataRow).Where(Function(r) CInt(r("CollAgent")) = agentNo)
        Assert.Equal(batches, pending.Select(Function(r) CInt(r("BatchID"))).ToList())
        Assert.Equal("SWIFT COURIERS", pending.First()("AgentName"))

        ' The entering operator may not pass his own entry; another passes both.
        Dim own As New bCMSDailyCollection
        Assert.False(own.Pass(batches(0), 1, 3))
        Assert.Equal(own.GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0586"), own.ErrorStr)
        For Each batch As Integer In batches
            Assert.True(New bCMSDailyCollection().Pass(batch, 2, 4))
        Next
        Dim back As New bCMSDailyCollection
        Assert.True(back.GetRecord(batches(1)))
        Assert.Equal(1S, back.Authorised)
        Assert.Equal(2S, back.EntrySpr)
        Assert.Equal("INR", back.CurrencyCode)
        Assert.Equal(7500D, back.ClgAmount)
        Assert.Equal(0, New bCMSDailyCollection().GetUnAuthoEntryList(1001).Select("CollAgent = " & agentNo).Length)

        ' The first day's cash, four vouchers of 2500 for the corporate account, entered, saved against
        ' the batch (counts and total agree) and passed: each entry is posted and linked to its voucher.
        Dim corporate As Double = OpenAccountAt(1001, "SWIFT COURIERS CMS", otherBranch:=True)
        For i As Integer = 1 To 4
            Dim e As New bCMSCollectionTrans With {.TrnDate = #12/14/2026#, .BranchCode = 1001, .BatchId = batches(0), .CollAgentCode = agentNo,
                .TrnType = EnumClass.BookingTrnTypeEnum.Cash, .CrDR = EnumClass.TransactionNatureEnum.Credit, .AcNo = CLng(corporate),
                .Amount = 2500D, .Particulars = "CMS CASH " & i, .OPR = 1, .EntryNode = 3, .EntryTime = Now}
            Assert.True(e.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Next
        Dim head As Double = CDbl(Rows("select glaccountnumber from accounttype where code = 10 and currencycode = 'INR'").Rows(0)(0))
        Dim head0 As Decimal = Balance(head, True)
        Dim cms As New bCMSCollectionTrans
        Assert.True(cms.SaveBatch(batches(0), EnumClass.BookingTrnTypeEnum.Cash), cms.ErrorStr)
        Assert.True(cms.PassRejectBatch(1, batches(0), EnumClass.BookingTrnTypeEnum.Cash, 2, 4, Now), cms.ErrorStr)
        Dim posted As New bCMSDailyCollection
        Assert.True(posted.GetRecord(batches(0)))
        Assert.Equal(2S, posted.CashStatus)
        Dim vouchers As DataTable = Rows("select d.amount, d.type, d.crdr from cmscollectiontrans c, dailytransactions d where c.batchid = " & batches(0) &
            " and c.authorised = 1 and d.auto = c.dailyauto and d.branchcode = 1001 and d.trndate = c.trndate and d.acno = " & corporate)
        Assert.Equal(4, vouchers.Rows.Count)
        Assert.Equal(10000D, vouchers.Rows.Cast(Of DataRow).Sum(Function(r) CDec(r("amount"))))
        ' Each is a cash credit (CrDr 1) to the corporate account, which the pass moves with its control head.
        Assert.All(vouchers.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(1, CInt(r("crdr"))))
        Assert.Equal(10000D, Balance(corporate))
        Assert.Equal(head0 + 10000D, Balance(head, True))

        ' The second day's transfer of 1500 from the corporate account to the agent's, entered, saved and
        ' passed: the corporate account is debited, the entry linked to its voucher, and the agent's account
        ' credited.
        Dim payee As Double = OpenAccountAt(1001, "SWIFT COURIERS AGENT", otherBranch:=True)
        Dim trf As New bCMSCollectionTrans With {.TrnDate = #12/14/2026#, .BranchCode = 1001, .BatchId = batches(1), .CollAgentCode = agentNo,
            .TrnType = EnumClass.BookingTrnTypeEnum.TransactionByTransfer, .CrDR = EnumClass.TransactionNatureEnum.Credit, .AcNo = CLng(corporate),
            .TrfAcNo = CLng(payee), .Amount = 1500D, .Particulars = "CMS TRANSFER", .OPR = 1, .EntryNode = 3, .EntryTime = Now}
        Assert.True(trf.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(cms.SaveBatch(batches(1), EnumClass.BookingTrnTypeEnum.TransactionByTransfer), cms.ErrorStr)
        Assert.True(cms.PassRejectBatch(1, batches(1), EnumClass.BookingTrnTypeEnum.TransactionByTransfer, 2, 4, Now), cms.ErrorStr)
        Dim debit As DataTable = Rows("select d.amount from cmscollectiontrans c, dailytransactions d where c.batchid = " & batches(1) &
            " and c.trntype = 3 and d.auto = c.dailyauto and d.branchcode = 1001 and d.trndate = c.trndate and d.acno = " & corporate)
        Assert.Equal(1500D, CDec(Assert.Single(debit.Rows.Cast(Of DataRow))("amount")))
        Assert.Equal(8500D, Balance(corporate))
        Assert.Equal(1500D, Balance(payee))

        ' The second day's cash, whose first voucher names an account that does not exist (type 99 at
        ' branch 1001) and the other three the corporate account: the pass notes the unknown account,
        ' skips that entry and posts the three after it.
        For i As Integer = 1 To 4
            Dim e As New bCMSCollectionTrans With {.TrnDate = #12/14/2026#, .BranchCode = 1001, .BatchId = batches(1), .CollAgentCode = agentNo,
                .TrnType = EnumClass.BookingTrnTypeEnum.Cash, .CrDR = EnumClass.TransactionNatureEnum.Credit, .AcNo = If(i = 1, 1001099999999L, CLng(corporate)),
                .Amount = 2500D, .Particulars = "CMS CASH DAY 2 " & i, .OPR = 1, .EntryNode = 3, .EntryTime = Now}
            Assert.True(e.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Next
        Dim day2 As New bCMSCollectionTrans
        Assert.True(day2.SaveBatch(batches(1), EnumClass.BookingTrnTypeEnum.Cash), day2.ErrorStr)
        Assert.True(day2.PassRejectBatch(1, batches(1), EnumClass.BookingTrnTypeEnum.Cash, 2, 4, Now), day2.ErrorStr)
        Assert.Contains("Account Number not found|", day2.ErrorStr)
        Dim linked As DataTable = Rows("select d.amount from cmscollectiontrans c, dailytransactions d where c.batchid = " & batches(1) &
            " and c.trntype = 1 and d.auto = c.dailyauto and d.branchcode = 1001 and d.trndate = c.trndate and d.acno = " & corporate)
        Assert.Equal(3, linked.Rows.Count)
        Assert.Equal(16000D, Balance(corporate))
    End Sub

    <Fact>
    Public Sub ADepositBookedFromSalaryKeepsItsAnticipatedTdsInRupeesAndPaise()
        Client.Run(AddressOf BookingScenario)
    End Sub

    Private Shared Sub BookingScenario()
        Dim booking As New bDepositBooking With {.EnticipatedInterest = 7500D, .EnticipatedTDS = 750.25D}
        Assert.Equal(750.25D, booking.EnticipatedTDS)
    End Sub

    <Fact>
    Public Sub AnSbAccountGetsAPassbookAHeadItsStatementOfThreeCreditsAndAReprintIsLogged()
        Client.Run(AddressOf StatementScenario)
    End Sub

    Private Shared Sub StatementScenario()
        Dim cust As Integer = NewCustomer(1001, "LATA IYER", "MS")
        Dim acno As Double = OpenAccountAt(1001, "LATA IYER", 10, cust, Checker(), processOver:=False)
        Dim book As New bPassBook With {.BranchCode = 1001, .Acno = acno, .DepositNumber = 0, .PassBookType = "SB",
            .PassBookIssued = 1, .TotalPassBookIssued = 1, .PassBookFormat = 1, .PassBookPages = 20, .CurrentPage = 1}
        Assert.True(book.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))

        Dim printed As New bPassBook
        Assert.True(printed.GetRecord(acno, 0))
        printed.LinesPrinted = 3 : printed.LastPrintedDate = WorkingDate
        Assert.True(printed.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim bookBack As New bPassBook
        Assert.True(bookBack.GetRecord(acno, 0))
        Assert.Equal(3S, bookBack.LinesPrinted)
        Assert.Equal(20S, bookBack.PassBookPages)

        CreatePostingProcedures()
        OpenHead(DrHead, "J35 SALARIES PAYABLE")
        OpenHead(CrHead, "J35 SALARY CLEARING")
        SetPassingLimit(9, 100000D)

        ' The branch prints passbooks for SB: a transfer to her SB account (process over), once passed, is
        ' a line of its passbook, waiting to be printed.
        Dim sbBr As New bAccountTypeBr
        Dim exists As Boolean = sbBr.GetRecord(10, 1001, "INR")
        sbBr.Code = 10 : sbBr.BranchCode = 1001 : sbBr.CurrencyCode = "INR" : sbBr.PassbookPrintingAllow = 1
        sbBr.AddEdit = If(exists, EnumClass.AcAddEditEnum.Modify, EnumClass.AcAddEditEnum.Add) : sbBr.LastCorrectionOpr = 1 : sbBr.CorrectedNode = 3
        Assert.True(sbBr.InsertUpdateRecord(If(exists, EnumClass.DataUpdateEnum.Update, EnumClass.DataUpdateEnum.Insert)))
        FirstEntryByTransfer()
        Dim sb As Double = OpenAccountAt(1001, "LATA IYER", 10, cust, Checker())
        TransferAt(1001, DrHead, sb, 450D, "J35 PASSBOOK")
        Dim lines = New bPassBook().GetRecordsForPassbook(sb, WorkingDate, True).Rows.Cast(Of DataRow).ToList()
        Assert.Equal({"3|450.00|J35 PASSBOOK"}, lines.Select(Function(r) CInt(r("CrDr")) & "|" & CDec(r("Amount")).ToString("0.00") & "|" & CStr(r("Particulars")).Trim()).ToArray())

        ' Three credits to a GL head in one transfer scroll, passed (as J07 posts them); the day's
        ' statement of the head runs its balance on by each credit.
        Dim dr As bDailyTransactions = Voucher(1001, DrHead, EnumClass.TransactionNatureEnum.TransferDebit, 600D, "J35 SALARY")
        Assert.True(dr.IsValid(), dr.ErrorStr)
        Assert.True(dr.InsertUpdateRecord(), dr.ErrorStr)
        For Each amount As Decimal In {100D, 200D, 300D}
            Dim cr As bDailyTransactions = Voucher(1001, CrHead, EnumClass.TransactionNatureEnum.Credit, amount, "J35 SALARY")
            cr.ScrollID = dr.ScrollID : cr.TDBatchNumber = dr.TDBatchNumber
            Assert.True(cr.IsValid(), cr.ErrorStr)
            Assert.True(cr.InsertUpdateRecord(), cr.ErrorStr)
        Next
        Dim autho As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, dr.ScrollID, 1001), autho.ErrorStr)

        Dim stmt As DataTable = New bPartyStatement().GetPartyStatementForDab(1001, WorkingDate, CLng(CrHead), CLng(CrHead), WorkingDate, WorkingDate, 0, False, 3, False, 0, 1)
        Dim rows = stmt.Rows.Cast(Of DataRow).ToList()
        Dim amounts = rows.Select(Function(r) CDec(r("Amount"))).ToList()
        Assert.Equal({100D, 200D, 300D}, amounts.Distinct().OrderBy(Function(a) a).ToArray())
        Assert.Equal(CDec(rows(0)("opbal")) + amounts.Sum(), CDec(rows.Last()("Balance")))
        Assert.All(rows, Sub(r) Assert.Equal("By - ", Left(CStr(r("Particulars")), 5)))
        Assert.EndsWith("J35 SALARY", CStr(rows(0)("Particulars")))

        ' A voucher reprinted is logged; a log entry that does not exist comes back with the code's message.
        Dim reprint As New bVoucherRePrintHistory With {.Acno = acno, .Type = 1, .Opr = 1, .EntryNode = 3, .EntryTime = Now}
        Assert.True(reprint.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim reprintBack As New bVoucherRePrintHistory
        Assert.True(reprintBack.GetRecord(reprint.Auto))
        Assert.Equal(acno, reprintBack.Acno)
        Dim missing As New bVoucherRePrintHistory
        Assert.False(missing.GetRecord(reprint.Auto + 1000))
        Assert.Equal(missing.GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551"), missing.strError)
    End Sub

    Private Const DrHead As Double = 9999001003501
    Private Const CrHead As Double = 9999001003502
    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#




    <Fact>
    Public Sub AnInspectionWithANegativeFindingIsPassedAndMarksTheCustomer()
        Client.Run(AddressOf InspectionScenario)
    End Sub

    ' An inspection of an account entered by admin waits in the account's list, is passed by the
    ' checker and then gives its customer a negative inspection status; a second one is rejected.
    Private Shared Sub InspectionScenario()
        Dim cust As Integer = NewCustomer(1001, "RAJ KUMAR", customerType:=1)
        Dim ac As bAccounts = AccountJobTests.OpenSb(cust, "RAJ KUMAR", 0)
        Dim supervisor As Integer = Checker()
        For Each finding As Short In {2S, 1S}
            Dim entry As New bInspectionTransaction With {.BranchCode = 1001, .Acno = ac.AcNo, .CustNo = cust, .LimitNo = 1,
                .DoneBy = "BRANCH AUDIT", .Remark1 = "STOCK CHECKED", .InspectionDate = #12/14/2026#, .Status = finding, .Operator_Renamed = 1}
            Assert.True(entry.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Next
        Dim waiting As DataTable = New bInspectionTransaction().GetListForAuthorisation(ac.AcNo)
        Assert.Equal(2, waiting.Rows.Count)
        Assert.False(New bInspectionTransaction().GetInspectionStatus(#12/14/2026#, cust))
        For Each row As DataRow In waiting.Rows
            Dim autho As New bInspectionTransaction
            Dim decision = If(CShort(row("Status")) = 2S, EnumClass.TransactionPassRejectEnum.Pass, EnumClass.TransactionPassRejectEnum.Reject)
            Assert.True(autho.PassReject(supervisor, CInt(row("Auto")), decision))
            Assert.True(autho.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Next
        Assert.Equal(0, New bInspectionTransaction().GetListForAuthorisation(ac.AcNo).Rows.Count)
        Assert.True(New bInspectionTransaction().GetInspectionStatus(#12/14/2026#, cust))

        ' The questions asked at a branch grade are saved and read back.
        Dim mapping As New bQuestionMapping With {.BrGrade = 4, .Ques1 = 1, .Ques2 = 2, .opr = 1}
        Assert.True(mapping.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim mapped As New bQuestionMapping
        Assert.True(mapped.GetRecord(mapping.Auto))
        Assert.Equal(2S, mapped.Ques2)
    End Sub

    <Fact>
    Public Sub AStaffSalaryFileIsPostedFromAGLHeadToTwoStaffAccounts()
        Client.Run(AddressOf SalaryScenario)
    End Sub

    ' A salary file of two staff SB accounts entered by admin, listed for the checker, posted as one
    ' transfer batch (Dr the salaries head, Cr each account) and marked passed by the file's name.
    Private Shared Sub SalaryScenario()
        CreatePostingProcedures()
        OpenHead(SalaryHead, "J36 STAFF SALARIES")
        SetPassingLimit(9, 100000D)
        Dim supervisor As Integer = Checker()
        Dim file As String = "SAL" & Now.Ticks
        Dim staff As New Dictionary(Of Double, Decimal)
        For Each item In {Tuple.Create("MEERA NAIR", 25000D), Tuple.Create("JOHN DSOUZA", 31000D)}
            Dim ac As bAccounts = AccountJobTests.OpenSb(NewCustomer(1001, item.Item1, customerType:=1), item.Item1, 0)
            Dim pass As New bAccounts With {.Supervisor = supervisor, .AuthoNode = 3}
            Assert.True(pass.Pass(ac.AcNo), pass.ErrorStr)
            Dim sal As New bStaffSalary With {.IsNewAcc = True, .AcNo = CStr(ac.AcNo), .Name = item.Item1, .Salary = item.Item2,
                .TrnDate = WorkingDate, .FileName = file, .FileType = 1, .Oprator = 1, .BranchCode = 1001, .DebitAcno = SalaryHead}
            Assert.True(sal.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            staff.Add(ac.AcNo, item.Item2)
        Next
        Dim waiting As DataTable = New bStaffSalary().GetRSUnAuthoByFileName(1, supervisor, 1001, file)
        Assert.Equal(staff.Keys.ToList(), waiting.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("AccountNo"))).ToList())

        Dim dr As bDailyTransactions = Voucher(1001, SalaryHead, EnumClass.TransactionNatureEnum.TransferDebit, staff.Values.Sum(), "J35 SALARY")
        Assert.True(dr.InsertUpdateRecord(), dr.ErrorStr)
        For Each row As DataRow In waiting.Rows
            Dim cr As bDailyTransactions = Voucher(1001, CDbl(row("AccountNo")), EnumClass.TransactionNatureEnum.Credit, CDec(row("Salary")), "J35 SALARY")
            cr.ScrollID = dr.ScrollID : cr.TDBatchNumber = dr.TDBatchNumber
            Assert.True(cr.InsertUpdateRecord(), cr.ErrorStr)
        Next
        Dim autho As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, dr.ScrollID, 1001), autho.ErrorStr)
        Assert.True(New bStaffSalary().UpdateUnAuthoByFileName(1, supervisor, 1001, file))

        Assert.Equal(0, New bStaffSalary().GetRSUnAuthoByFileName(1, supervisor, 1001, file).Rows.Count)
        For Each item In staff
            Dim back As New bStaffSalary
            Assert.True(back.GetRecord(CLng(item.Key), WorkingDate, 1))
            Assert.Equal(1S, back.Authorised)
            Assert.Equal(supervisor, back.Supervisor)
            Dim credited As New bAccounts
            Assert.True(credited.GetRecord(item.Key))
            Assert.Equal(item.Value, credited.AccountMaster.ClearBalance)
        Next

        ' A salary line of no amount is refused by the code's own check.
        Dim nil As New bStaffSalary
        Assert.False(nil.IsValidSalary(Voucher(1001, staff.Keys.First(), EnumClass.TransactionNatureEnum.Credit, 0D, "J35 SALARY"), False, 9))
        Assert.Equal(nil.GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0005") & "|", nil.ErrorStr)
    End Sub

    Private Const SalaryHead As Double = 9999001003601

    ' Two staff of an organisation entered one after the other from the same screen: both are stored
    ' as entered.
    <Fact>
    Public Sub ASecondEmployeeEnteredFromTheSameScreenIsStoredBesideTheFirst()
        Client.Run(AddressOf EmployeeScenario)
    End Sub

    Private Shared Sub EmployeeScenario()
        Dim org As Integer = 1 + CInt(Rows("select coalesce(max(OrgCode), 36000) from EmployeeMaster").Rows(0)(0))
        Dim screen As New bEmployeeMaster With {.Code = "E1", .DepartmentCode = 1, .OrgCode = org, .OrgMobileNo = "9820000001", .CustNo = 11}
        Assert.True(screen.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        screen.Code = "E2" : screen.OrgMobileNo = "9820000002" : screen.CustNo = 12
        Assert.True(screen.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim staff As DataTable = New bEmployeeMaster().GetList(1, org)
        Assert.Equal({"E1:9820000001:11", "E2:9820000002:12"}, staff.Rows.Cast(Of DataRow).Select(Function(r) r("Code") & ":" & r("OrgMobileNo") & ":" & r("CustNo")).ToArray())

        ' A code kept at no department and organisation, entered for this organisation from a fresh
        ' screen, is stored with the values entered; the kept one stays as it was.
        Dim code As String = "J36-" & org
        Assert.True(New bEmployeeMaster With {.Code = code, .OrgMobileNo = "9820000003"}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(New bEmployeeMaster With {.Code = code, .DepartmentCode = 1, .OrgCode = org, .OrgMobileNo = "9820000004", .CustNo = 13}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim kept As DataTable = Rows("select OrgCode, OrgMobileNo, CustNo from EmployeeMaster where Code = '" & code & "' order by OrgCode")
        Assert.Equal({"0:9820000003:", org & ":9820000004:13"}, kept.Rows.Cast(Of DataRow).Select(Function(r) r(0) & ":" & r(1) & ":" & r(2)).ToArray())
    End Sub

    <Fact>
    Public Sub TwoCustomerRequestsWaitAndTheDeliveredOneIsNoLongerPending()
        Client.Run(AddressOf RequestScenario)
    End Sub

    ' A cheque-book and a statement request of one account wait in the queue; the first is delivered.
    Private Shared Sub RequestScenario()
        Dim cust As Integer = NewCustomer(1001, "NITA SEN", customerType:=1)
        Dim ac As bAccounts = AccountJobTests.OpenSb(cust, "NITA SEN", 0)
        Dim codes As New List(Of Integer)
        For Each request As Short In {1S, 2S}
            Dim q As New bRequestQueue With {.BranchCode = 1001, .CustID = cust, .Acno = ac.AcNo, .ChannelID = 1, .RequestID = request,
                .RequestDesc = "CHEQUE BOOK OF 25 LEAVES      025", .ReqRecDate = WorkingDate}
            Assert.True(q.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            codes.Add(q.Code)
        Next
        Dim listed = New bRequestQueue().GetRecordForCheque().Rows.Cast(Of DataRow).Where(Function(r) CDbl(r("AcNo")) = ac.AcNo)
        Assert.Equal(codes, listed.Select(Function(r) CInt(r("Code"))).OrderBy(Function(c) c).ToList())
        Assert.Equal("NITA SEN", listed.First()("AccountName"))
        Assert.True(New bRequestQueue().IsReqeustPending(CLng(ac.AcNo), 1))

        Dim delivered As New bRequestQueue
        Assert.True(delivered.GetRecord(CShort(codes(0))))
        delivered.DelDate = WorkingDate : delivered.DelThru = "COUNTER" : delivered.DelOperator = 1 : delivered.Status = 1
        Assert.True(delivered.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Assert.False(New bRequestQueue().IsReqeustPending(CLng(ac.AcNo), 1))
        Assert.True(New bRequestQueue().IsReqeustPending(CLng(ac.AcNo), 2))
        Dim back As New bRequestQueue
        Assert.True(back.GetRecord(CShort(codes(0))))
        Assert.Equal("COUNTER", back.DelThru)
        Assert.Equal(WorkingDate, CDate(back.DelDate))
        Assert.Equal({codes(1)}, New bRequestQueue().GetRecordForCheque().Select("AcNo = " & ac.AcNo).Select(Function(r) CInt(r("Code"))).ToArray())
    End Sub

    <Fact>
    Public Sub AnALMReportSpreadsAGLHeadsConsolidatedBalanceOverItsBuckets()
        Client.Run(AddressOf AlmScenario)
    End Sub

    ' A GL head funded by a passed transfer, the day's balances taken over at bank level (branch 9999,
    ' as the day end does), and an ALM report mapping the head 40/60 into the first two buckets; the
    ' code gives each bucket's share of the balance in lakhs.
    Private Shared Sub AlmScenario()
        CreatePostingProcedures()
        OpenHead(AlmHead, "J34 CALL MONEY LENT")
        OpenHead(AlmFunding, "J34 ALM FUNDING")
        SetPassingLimit(9, 100000D)
        Dim dr As bDailyTransactions = Voucher(1001, AlmHead, EnumClass.TransactionNatureEnum.TransferDebit, 90000D, "J35 SALARY")
        Assert.True(dr.InsertUpdateRecord(), dr.ErrorStr)
        Dim cr As bDailyTransactions = Voucher(1001, AlmFunding, EnumClass.TransactionNatureEnum.Credit, 90000D, "J35 SALARY")
        cr.ScrollID = dr.ScrollID : cr.TDBatchNumber = dr.TDBatchNumber
        Assert.True(cr.InsertUpdateRecord(), cr.ErrorStr)
        Dim autho As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, dr.ScrollID, 1001), autho.ErrorStr)
        Assert.True(New Solroza.Banking.CBS.CBSData.dBalances().BalTransferFromAccounts(WorkingDate))
        Dim head As New bGLPL
        Assert.True(head.GetRecord(AlmHead))
        Dim lakhs As Decimal = Math.Abs(head.ClearBalance + head.PendingClg) / 100000D

        ' A report without a name is refused with the code's message.
        Dim nameless As New bALM With {.ALMRepTitle = "LIQUIDITY"}
        Assert.False(nameless.GetDataUpdateALMRepMast(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal(" Report Name Must Not Be Empty ... ", nameless.strErr)
        Dim alm As New bALM With {.ALMRepName = "J34 ALM", .ALMRepTitle = "STRUCTURAL LIQUIDITY"}
        Assert.True(alm.GetDataUpdateALMRepMast(EnumClass.DataUpdateEnum.Insert))
        Dim repNo As Integer = alm.GetALMRepMasterList().Rows.Cast(Of DataRow).Max(Function(r) CInt(r("ALMRepNo")))
        Assert.True(New bALM().GetALMMapingInsertUpdate(1, repNo, 1, 0, "CALL MONEY", 3, "", 1, AlmHead & ":" & AlmHead & ";", dbl1_15:=40, dbl16_30:=60))
        Assert.True(New bALM().GetALMMapingInsertUpdate(1, repNo, 2, 0, "TERM DEPOSITS", 3, "", 6, ""))
        Assert.Equal(2, New bALM().GetALMMapingList(CShort(repNo)).Rows.Count)

        Dim has As Boolean
        Dim doc = New bALM().GetALMReport(has, WorkingDate, repNo, 0, "", "", "", "", "", "", "BANK", "HO", "CITY", WorkingDate, "admin", 3)
        Assert.True(has)
        Dim rows As DataRowCollection = DirectCast(doc.DataSource, DataTable).Rows
        Assert.Equal("CALL MONEY", rows(0)("Description"))
        Assert.Equal(lakhs * 0.4D, CDec(rows(0)("B0_15")))
        Assert.Equal(lakhs * 0.6D, CDec(rows(0)("B16_30")))
        Assert.Equal(0D, CDec(rows(0)("B31_60")))
    End Sub

    <Fact>
    Public Sub AnALMReportWritesALineForEachDepositMapping()
        Client.Run(AddressOf AlmLinesScenario)
    End Sub

    ' Two deposit lines of one ALM report: each mapping row gives its own line.
    Private Shared Sub AlmLinesScenario()
        Dim alm As New bALM With {.ALMRepName = "J34 ALM LINES", .ALMRepTitle = "MATURITY PROFILE"}
        Assert.True(alm.GetDataUpdateALMRepMast(EnumClass.DataUpdateEnum.Insert))
        Dim repNo As Integer = alm.GetALMRepMasterList().Rows.Cast(Of DataRow).Max(Function(r) CInt(r("ALMRepNo")))
        Assert.True(New bALM().GetALMMapingInsertUpdate(1, repNo, 1, 0, "TERM DEPOSITS", 3, "", 6, ""))
        Assert.True(New bALM().GetALMMapingInsertUpdate(1, repNo, 2, 0, "RECURRING DEPOSITS", 3, "", 6, ""))

        Dim has As Boolean
        Dim doc = New bALM().GetALMReport(has, WorkingDate, repNo, 0, "", "", "", "", "", "", "BANK", "HO", "CITY", WorkingDate, "admin", 3)
        Assert.True(has)
        Assert.Equal({"TERM DEPOSITS", "RECURRING DEPOSITS"}, DirectCast(doc.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Description"))).ToArray())
    End Sub

    ' A balance-sheet subgroup entered, then renamed from a fresh screen that sets the stored keys and
    ' the new name: the new name is saved.
    <Fact>
    Public Sub ASubgroupRenamedFromAFreshScreenKeepsTheNewName()
        Client.Run(AddressOf SubGroupRenameScenario)
    End Sub

    Private Shared Sub SubGroupRenameScenario()
        Dim entered As New bBalanceSheetSubGroupMst With {.GroupID = 9341, .Descr = "J34 CASH IN HAND"}
        Assert.True(entered.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim screen As New bBalanceSheetSubGroupMst With {.Auto = entered.Auto, .GroupID = 9341, .SubGroupCode = entered.SubGroupCode,
                                                         .IndexID = entered.IndexID, .Descr = "J34 CASH AND BANK"}
        Assert.True(screen.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim back As New bBalanceSheetSubGroupMst
        Assert.True(back.GetRecord(9341, entered.SubGroupCode))
        Assert.Equal("J34 CASH AND BANK", back.Descr)
    End Sub

    ' A balance-sheet subgroup entry without a schedule number, loaded and saved again, keeps no schedule number.
    <Fact>
    Public Sub ASubgroupEntryWithoutAScheduleIsSavedAgainWithoutOne()
        Client.Run(AddressOf SubGrpEntryScheduleScenario)
    End Sub

    Private Shared Sub SubGrpEntryScheduleScenario()
        Dim entered As New bBalanceSheetSubGrpEntry With {.GroupID = 9342, .Descr = "J34 RESERVES"}
        Assert.True(entered.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim code As Object = Rows("select max(SubGroupCode) from BalanceSheetSubGrpEntry where GroupID = 9342").Rows(0)(0)
        Dim screen As New bBalanceSheetSubGrpEntry
        Assert.True(screen.GetRecord(9342, CLng(code)))
        screen.Descr = "J34 GENERAL RESERVES"
        Assert.True(screen.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim saved As DataRow = Rows("select Descr, ScheduleNo from BalanceSheetSubGrpEntry where GroupID = 9342 and SubGroupCode = " & code).Rows(0)
        Assert.Equal("J34 GENERAL RESERVES", saved("Descr"))
        Assert.True(IsDBNull(saved("ScheduleNo")))
    End Sub

    Private Const AlmHead As Double = 9999001003401
    Private Const AlmFunding As Double = 9999001003402

End Class
