Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J17 daily deposits, run as the client runs them on the SQL Server stand-in with the database folder's
' starting data (branch 1001 working on 14-Dec-2026, daily deposit type 30), at a branch of four digits
' entered as a copy of branch 1001: the daily deposit
' scheme's control entered and passed; an agent with its SB collection account, passed; two daily deposit
' accounts mapped to it; the day's collection entered from the agent's list and passed by the checker;
' the agent's totals read back and the day's vouchers generated. The PPF parameters and the master a PPF
' account's opening makes. The penalty of late RD instalments.
Public Class DailyDepositJobTests

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Const AgentCode As Integer = 71
    Private Const CommissionHead As Double = 9999001001702
    Friend Const Br As Integer = 1016

    <Fact>
    Public Sub ADaysCollectionOfAnAgentIsEnteredPassedAndTotalled()
        Client.Run(AddressOf CollectionScenario)
    End Sub

    Private Shared Sub CollectionScenario()
        OpenBranch()
        Dim cust As Integer = NewCustomer(Br, "GOPAL RAO")
        Dim sb As Double = OpenAccountAt(Br, "GOPAL RAO", 10, cust, Checker(), True)

        ' The daily deposit scheme (type 30): commission to a PL head, 2% penalty on premature closure; one
        ' naming a commission head that does not exist is refused by the code's check.
        OpenHead(CommissionHead, "J17 DD COMMISSION", Br)
        Dim scheme As New bDailyDepositControl With {.AcType = 30, .PLCommissionAc = CommissionHead + 99, .PenaltyOnPremCl = 2, .OperatorID = 1}
        Assert.False(scheme.IsValid())
        Assert.Equal(scheme.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0416") & "|", scheme.ErrorStr)
        If Not New bDailyDepositControl().GetRecordByAccountType(30, EnumClass.GetRecordConditionEnum.All_Records) Then
            scheme.PLCommissionAc = CommissionHead
            Assert.True(scheme.IsValid(), scheme.ErrorStr)
            Assert.True(scheme.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(New bDailyDepositControl().PassReject(EnumClass.TransactionPassRejectEnum.Pass, CShort(Checker())))
        End If
        scheme = New bDailyDepositControl
        Assert.True(scheme.GetRecordByAccountType(30, EnumClass.GetRecordConditionEnum.All_Records))
        Assert.Equal(CommissionHead, scheme.PLCommissionAc)
        Assert.Equal(Checker(), scheme.Supervisor)
        ' Passed, the scheme is authorised, listed as such, and cannot be passed again.
        Assert.Equal(CByte(EnumClass.AuthorisedEnum.Authorised), scheme.Status)
        Assert.Single(scheme.GetList().Select("PLCommissionAc = " & CommissionHead))
        Assert.False(New bDailyDepositControl().PassReject(EnumClass.TransactionPassRejectEnum.Pass, CShort(Checker())))

        ' An agent without a name is refused by the code's check; then entered and passed by the checker.
        Dim agent As New bDailyAgent With {.BranchCode = Br, .Code = 9071, .AccountCode = sb, .CollectionAccount = sb}
        Assert.False(agent.IsValid())
        Assert.Equal(agent.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0413") & "|", agent.ErrorStr)
        agent = New bDailyAgent
        If Not agent.GetRecord(Br, AgentCode) Then
            agent = New bDailyAgent With {.BranchCode = Br, .Code = AgentCode, .AgentName = "J17 AGENT", .EntryDate = WorkingDate, .Operator_Renamed = 1}
            agent.AccountCode = sb : agent.CollectionAccount = sb
            Assert.True(agent.IsValid(), agent.ErrorStr)
            Assert.True(agent.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(New bDailyAgent().PassReject(EnumClass.TransactionPassRejectEnum.Pass, AgentCode, Br, CShort(Checker()), 0))
        End If
        Assert.True(agent.GetRecord(Br, AgentCode))
        Assert.Equal(1, CInt(agent.IsAuthorised))
        ' A second agent entered under the same code is refused by the code's check.
        Dim twin As New bDailyAgent With {.BranchCode = Br, .Code = AgentCode, .AgentName = "J17 AGENT TWO", .AccountCode = sb, .CollectionAccount = sb}
        Assert.False(twin.IsValid())
        Assert.Equal(twin.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0431") & "|", twin.ErrorStr)

        ' Two daily deposits of 50 a day, mapped to the agent and the mapping authorised.
        Dim dd1 As Double = OpenDailyDeposit(cust, "GOPAL RAO")
        Dim dd2 As Double = OpenDailyDeposit(cust, "GOPAL RAO")
        For Each ac In {dd1, dd2}
            Assert.True(New bAgentAccountMapping With {.AgentId = AgentCode, .AcNo = CLng(ac), .EntryBy = 1, .EntryTime = WorkingDate}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Next
        Assert.True(New bAgentAccountMapping().AuthorisRecordForAgent(AgentCode, CShort(Checker()), WorkingDate))

        ' The day's collection from the agent's list: 50 and 70.
        Dim trn As New bDailyDepositTransaction
        Dim list As DataTable = trn.GetDistributionListForAgentNew(AgentCode, WorkingDate, 0, Br)
        Dim rows As DataRow() = list.Select("Acno = " & dd1 & " or Acno = " & dd2, "Acno")
        Assert.Equal(2, rows.Length)
        rows(0)("TransactionAmount") = 50D : rows(1)("TransactionAmount") = 70D
        Dim day As DataTable = list.Clone()
        For Each r In rows : day.ImportRow(r) : Next
        Assert.True(trn.InsertUpdateForDistribuion(day, AgentCode, WorkingDate, 1, Br))
        Dim entered As DataTable = trn.GetList(AgentCode, WorkingDate, Br, EnumClass.GetRecordConditionEnum.Only_UnAuthorised)
        Dim autos As String = String.Join(",", entered.Select("Acno = " & dd1 & " or Acno = " & dd2).Select(Function(r) CStr(r("Auto"))))
        Assert.True(New bDailyDepositTransaction().PassReject(EnumClass.TransactionPassRejectEnum.Pass, autos, CShort(Checker()), Br))

        ' The agent's totals of the day: the two passed collections.
        Dim fields As String = ""
        Dim totals As DataTable = trn.GetListGroupedByAgentDate(AgentCode, AgentCode, WorkingDate, Br, EnumClass.GetRecordConditionEnum.Only_Authorised, fields)
        Assert.Equal(120D, CDec(totals.Compute("SUM(Amount)", "Acno = " & dd1 & " or Acno = " & dd2)))
        Assert.Equal("J17 AGENT", CStr(totals.Rows(0)("AgentName")))

        ' The day's entries (GenerateEntry), once the collection account holds the day's total: a daily
        ' deposit voucher (cash credit) on each deposit, its instalment paid there (a deposit's balance
        ' is its row), and one debiting the day's total to the collection account, all saved passed.
        CreatePostingProcedures()
        Dim coll As Double = agent.CollectionAccount
        GovernmentJobTests.Transfer(Br, CommissionHead, coll, 120D, "J17 FLOAT")
        Dim held As Decimal = Balance(coll)
        Assert.True(trn.GenerateEntry(AgentCode, AgentCode, WorkingDate, Br, True), trn.ErrorStr)
        Assert.Equal(held - 120D, Balance(coll))
        Dim vch As DataTable = BranchSetup.Rows("select acno, crdr, amount from dailytransactions where vouchertype = " & CInt(EnumClass.VoucherTypesEnum.VchrDailyDeposit) &
            " and authorised = 1 and acno in (" & dd1 & ", " & dd2 & ", " & coll & ") order by auto desc")
        Dim got As String = String.Join(" ", vch.Select().Take(3).Select(Function(r) CDbl(r("acno")) & "/" & CInt(r("crdr")) & "/" & CDec(r("amount")).ToString("0")))
        Assert.Equal(coll & "/" & CInt(EnumClass.TransactionNatureEnum.AgentCredit) & "/120 " & dd2 & "/1/70 " & dd1 & "/1/50", got)
        Dim dm As New bDepositMaster
        Assert.True(dm.GetRecord(dd2, 1))
        Assert.Equal(70D, dm.DepositAmount)
        Assert.Equal(1S, dm.PaidInstallment)

        ' A collection row saved without its import date loads, the date left empty.
        Call New Db().Execute("delete from DailyDepositTransaction where Auto = 32001")
        Call New Db().Execute("insert into DailyDepositTransaction (Auto, TransactionAmount, Status) values (32001, 10, 9)")
        trn = New bDailyDepositTransaction
        Assert.True(trn.GetRecord(32001S))
        Assert.True(IsDBNull(trn.EntryDate))

        ' One collection row saved through its properties is stored under a number of its own.
        Dim one As New bDailyDepositTransaction With {.BranchCode = Br, .Acno = dd1, .SerialNumber = 1, .TransactionAmount = 5D, .Status = 9, .Operator_Renamed = 1}
        Assert.True(one.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        trn = New bDailyDepositTransaction
        Assert.True(trn.GetRecord(CShort(one.Auto_Renamed)))
        Assert.Equal(dd1, trn.Acno)
        Assert.Equal(5D, trn.TransactionAmount)
    End Sub

    <Fact>
    Public Sub AnAgentWithALoginIdAndNoPasswordCannotLogInWithAnEmptyOne()
        Client.Run(AddressOf AgentLoginScenario)
    End Sub

    ' Daily deposit agents 72 (a login id, no password) and 73 (a login id and a password), RD agent 74
    ' (a login id, no password): an empty password logs none of them in; 73 logs in with its own.
    Private Shared Sub AgentLoginScenario()
        OpenBranch()
        For Each a In {New With {.Code = 72, .Psw = ""}, New With {.Code = 73, .Psw = "Agent@73"}}
            If Not New bDailyAgent().GetRecord(Br, a.Code) Then
                Assert.True(New bDailyAgent With {.BranchCode = Br, .Code = a.Code, .AgentName = "J17 AGENT " & a.Code, .EntryDate = WorkingDate,
                    .Operator_Renamed = 1, .LoginID = "J17AGENT" & a.Code, .LoginPSW = a.Psw}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            End If
        Next
        If Not New bRDAgent().GetRecord(Br, 74) Then
            Assert.True(New bRDAgent With {.BranchCode = Br, .Code = 74, .AgentName = "J17 RD AGENT 74", .EntryDate = WorkingDate,
                .Operator_Renamed = 1, .LoginID = "J17RDAGENT74"}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Assert.False(New bDailyAgent().GetRecordByLoginId("J17AGENT72", ""))
        Assert.False(New bDailyAgent().GetRecordByLoginId("J17AGENT73", ""))
        Assert.True(New bDailyAgent().GetRecordByLoginId("J17AGENT73", "Agent@73"))
        Assert.False(New bRDAgent().GetRecordByLoginId("J17RDAGENT74", ""))
    End Sub

    ' RD agent 75 entered; a second RD agent under code 75 is refused by the code's check, and one under
    ' a free code goes on to the account checks, which refuse it for want of a deposit account.
    <Fact>
    Public Sub AnRDAgentUnderACodeAlreadyTakenIsRefused()
        Client.Run(AddressOf RDAgentCodeScenario)
    End Sub

    Private Shared Sub RDAgentCodeScenario()
        OpenBranch()
        If Not New bRDAgent().GetRecord(Br, 75) Then
            Assert.True(New bRDAgent With {.BranchCode = Br, .Code = 75, .AgentName = "J17 RD AGENT 75", .EntryDate = WorkingDate,
                .Operator_Renamed = 1}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Dim rdTwin As New bRDAgent With {.BranchCode = Br, .Code = 75, .AgentName = "J17 RD AGENT TWO"}
        Assert.False(rdTwin.IsValid())
        Assert.Equal(rdTwin.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0431") & "|", rdTwin.ErrorStr)
        rdTwin.Code = 9074
        Assert.False(rdTwin.IsValid())
        Assert.EndsWith(rdTwin.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0405") & "|", rdTwin.ErrorStr)
    End Sub

    <Fact>
    Public Sub APPFAccountKeepsItsMaster()
        Client.Run(AddressOf PPFScenario)
    End Sub

    ' The PPF parameters for INR (one without its interest rate is refused by the code's check), then a
    ' PPF account (type 31) with the master its opening makes.
    Private Shared Sub PPFScenario()
        OpenBranch()
        Dim ctl As New bPPFControl With {.CurrencyCode = "INR", .MinDepositAmt = 500D, .MaxDepositAmt = 150000D, .AmtMultipleof = 50,
            .MinInstYear = 1, .MaxInstYear = 12, .LoanAmtPercentage = 25D, .WithdrawAmtPercentage = 50D, .AcTenure = 15, .Penalty = 50D}
        Assert.False(ctl.IsValid())
        Assert.Equal(ctl.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1253") & vbCrLf, ctl.ErrorStr)
        ctl.InterestRate = 7.1D
        Assert.True(ctl.IsValid(), ctl.ErrorStr)
        If Not New bPPFControl().GetRecord("INR") Then Assert.True(ctl.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim back0 As New bPPFControl
        Assert.True(back0.GetRecord("INR"))
        Assert.Equal(7.1D, back0.InterestRate)
        ' The account's opening makes its master from the parameters: maturity after 15 years (extended 20),
        ' the year's deposit limit; a deposit of the year is recorded on it.
        Dim ppf As Double = OpenAccountAt(Br, "MEERA IYER", 31, NewCustomer(Br, "MEERA IYER"), Checker(), True)
        Dim m As New bPPFMaster
        Assert.True(m.GetRecord(ppf))
        Assert.Equal(WorkingDate.AddYears(15), CDate(m.MaturityDate))
        Assert.Equal(WorkingDate.AddYears(20), CDate(m.ExtdMaturityDate))
        Assert.Equal(150000D, m.AvailableDeposit)
        Assert.Equal(12S, m.AvailableDepositInstallment)
        m.CurrentYearDeposit = 500D : m.CurrentYearNoOfDeposit = 1 : m.AvailableDeposit -= 500D
        Assert.True(m.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim back As New bPPFMaster
        Assert.True(back.GetRecord(ppf))
        Assert.Equal(500D, back.CurrentYearDeposit)
        Assert.Equal(149500D, back.AvailableDeposit)
    End Sub

    <Fact>
    Public Sub ALateRDInstalmentCarriesThePenaltyOfItsPattern()
        Client.Run(AddressOf RDPenaltyScenario)
    End Sub

    ' The RD penal charge (53) on the overdue instalments' amount (sub-pattern 17/1: 10 up to 150, 25
    ' above), set for RD accounts (type 25) of the branch's grade; two RDs of 100 a month, one and two
    ' instalments behind since 10 days, read back with the penalty the code computes.
    Private Shared Sub RDPenaltyScenario()
        OpenBranch()
        RDPenalCharge()
        For Each late In {New With {.Behind = 1S, .Penalty = 10D}, New With {.Behind = 2S, .Penalty = 25D}}
            Dim rd As Double = OpenAccountAt(Br, "ASHA NAIR", 25, NewCustomer(Br, "ASHA NAIR"), Checker(), True)
            Dim dm As New bDepositMaster With {.BranchCode = Br, .Acno = rd, .Scheme = 25, .DepositDate = WorkingDate.AddMonths(-3),
                .DateOfDeposit = WorkingDate.AddMonths(-3), .PeriodMonth = 12, .InstallmentAmount = 100D, .DepositAmount = 100D * (3 - late.Behind),
                .PaidInstallment = 3S - late.Behind, .DueInstallament = 3S, .InstallmentDueDate = WorkingDate.AddDays(-10), .PenalPattern = 1,
                .MaturityDate = WorkingDate.AddMonths(9), .Status = EnumClass.AccountStatusEnum.OpenAccount}
            Assert.True(dm.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim back As New bDepositMaster
            Assert.True(back.GetRecord(rd, 1))
            Assert.Equal(late.Penalty, back.LateInstallmentCharges)
        Next
    End Sub

    ' Charge 53 passed; sub-pattern 17/1 by the instalment amount (apply amount type 6, base type
    ' TransAmount) with two flat slabs; the charge set for RD accounts of the branch's grade. Once.
    Private Shared Sub RDPenalCharge()
        Const Pattern As String = "17"
        Dim chg As New bChargesMaster
        If Not chg.GetRecord(EnumCharges.ChargesEnum.chgRDPenalCharges) Then
            chg = New bChargesMaster With {.ChargesNo = EnumCharges.ChargesEnum.chgRDPenalCharges, .Description = "RD LATE INSTALMENT",
                .IsApplicable = 1, .IsPeriodical = "0", .Operator1 = 1}
            Assert.True(chg.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(New bChargesMaster().PassReject(2, chg.ChargesNo, EnumClass.TransactionPassRejectEnum.Pass))
        End If
        If Not New bChargesSubPattern().GetRecord(Pattern, "1") Then
            Dim sp As New bChargesSubPattern With {.PatternNo = Pattern, .SubPatternNo = "1", .Description = "J17 RD PENALTY",
                .ApplyAmtType = 6, .BaseType = EnumClass.ChgCalBaseTypeEnum.TransAmount, .Operator1 = 1}
            Assert.True(sp.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), sp.ErrorStr)
            Dim slab As New bChargesSubPatternSlab
            Dim slabs As DataTable = slab.GetEmptySlab()
            For Each s In {New With {.From = 0D, .Upto = 150D, .Flat = 10D}, New With {.From = 150.01D, .Upto = 1000000D, .Flat = 25D}}
                Dim row As DataRow = slabs.NewRow()
                row("PatternNo") = Pattern : row("SubPatternNo") = "1" : row("EffFrom") = WorkingDate.AddYears(-1) : row("EffTo") = #12/31/2099#
                row("SlabFrom") = s.From : row("SlabTo") = s.Upto : row("Fixed") = 0 : row("Flat") = s.Flat : row("Free") = 0
                row("PerUnitCharge") = 0 : row("BlockNo") = 0 : row("BlockCharge") = 0 : row("Percentage") = 0 : row("Minimum") = 0 : row("Maximum") = 0
                slabs.Rows.Add(row)
            Next
            Assert.True(slab.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert, slabs))
        End If
        Dim branch As New bBranchMaster
        Assert.True(branch.GetRecord(Br))
        Dim setFor As New bBrGradeAcTypeCharges
        If setFor.GetRecord(CShort(Val(branch.BranchGrade)), 25, EnumCharges.ChargesEnum.chgRDPenalCharges) Then Return
        Dim applied As New DataTable
        For Each c As String In {"ChargesNo", "PatternNo", "Frequency", "PLAcNo", "CurrencyCode"}
            applied.Columns.Add(c)
        Next
        applied.Rows.Add(CInt(EnumCharges.ChargesEnum.chgRDPenalCharges), Pattern, 0, CommissionHead, "INR")
        setFor.BranchGrade = branch.BranchGrade
        setFor.AcType = 25
        setFor.LetAppliedChargesNo(applied)
        Assert.True(setFor.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
    End Sub

    ' A daily deposit account (type 30) of 50 a day for 12 months, with its deposit row.
    Private Shared Function OpenDailyDeposit(ByVal custNo As Integer, ByVal name As String) As Double
        Dim acno As Double = OpenAccountAt(Br, name, 30, custNo, Checker(), True)
        Dim dm As New bDepositMaster With {.BranchCode = Br, .Acno = acno, .Scheme = 30, .DepositDate = WorkingDate, .DateOfDeposit = WorkingDate,
            .PeriodMonth = 12, .InstallmentFrequency = 3, .InstallmentAmount = 50D, .Agent = AgentCode, .MaturityDate = WorkingDate.AddMonths(12),
            .Status = EnumClass.AccountStatusEnum.OpenAccount}
        Assert.True(dm.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Return acno
    End Function

    ' Branch Br entered once as a copy of branch 1001, admin's passing limits there;
    ' savings accounts may take their first entry by transfer.
    Friend Shared Sub OpenBranch()
        CopyBranch(Br, "DEPOSIT BRANCH", "DEP")
        SetPassingLimit(9, 100000D, Br)
        FirstEntryByTransfer()
    End Sub

End Class
