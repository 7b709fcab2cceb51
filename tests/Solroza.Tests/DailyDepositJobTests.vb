Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J17 daily deposits, run as the client runs them on the SQL Server stand-in with the database folder's
' starting data (branch 1 working on 14-Dec-2026, daily deposit type 30), at a branch of four digits
' entered as a copy of branch 1 (the code reads an account's branch from the top of a 13-digit number,
' gBranchCode, so branch 1's 10-digit accounts would read as another branch's): the daily deposit
' scheme's control entered and passed; an agent with its SB collection account, passed; two daily deposit
' accounts mapped to it; the day's collection entered from the agent's list and passed by the checker;
' the agent's totals read back. The PPF parameters and the master a PPF account's opening makes.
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
        Dim cust As Integer = NewCustomer("GOPAL RAO")
        Dim sb As Double = OpenAccount(cust, "GOPAL RAO", 10)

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

        ' The agent's totals of the day: the two passed collections (the entry generation that posts them,
        ' GenerateEntry, waits on placeholder enum values: see the report).
        Dim fields As String = ""
        Dim totals As DataTable = trn.GetListGroupedByAgentDate(AgentCode, AgentCode, WorkingDate, Br, EnumClass.GetRecordConditionEnum.Only_Authorised, fields)
        Assert.Equal(120D, CDec(totals.Compute("SUM(Amount)", "Acno = " & dd1 & " or Acno = " & dd2)))
        Assert.Equal("J17 AGENT", CStr(totals.Rows(0)("AgentName")))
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
        Dim ppf As Double = OpenAccount(NewCustomer("MEERA IYER"), "MEERA IYER", 31)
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

    Friend Shared Function NewCustomer(ByVal name As String, Optional ByVal email As String = "") As Integer
        Dim no As Integer = New dCustomer().GetNextCustomerNo()
        Dim cust As New bCustomer With {.Code = no, .CustomerBaseType = EnumClass.CustomerTypesEnum.Individual,
            .BranchCode = Br, .TITLE = "MR", .Name = name, .OpenDate = WorkingDate, .OperatorID = 1, .Authorised = 1,
            .EmailID = email, .EmailAllowed = If(email = "", 0S, 1S)}
        Assert.True(cust.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(cust.Pass(no, EnumClass.AuthoIDEnum.CustomerAccountPass, 2, 3, WorkingDate))
        Return no
    End Function

    ' An account of the type for the customer, entered by admin and passed by the checker.
    Friend Shared Function OpenAccount(ByVal custNo As Integer, ByVal name As String, ByVal acType As Short) As Double
        Dim ac As New bAccounts
        ac.NewAccountInitialise()
        Dim last As Long = ac.GetLastAccountNo(Br, acType)
        ac.AcNo = If(last = 0, Br * 1000000000L + acType * 1000000L + 1, last + 1)
        ac.BranchCode = Br : ac.AcType = acType : ac.CurrencyCode = "INR" : ac.BaseType = ac.gBaseTypeByAcType(acType, "INR")
        ac.CustomerNumber = custNo : ac.Name = name
        ac.OpeningDate = WorkingDate : ac.OperatorID = 1 : ac.Authorised = 1 : ac.BalanceVisibleLevel = "0" : ac.ProcessOver = 1 : ac.AllowAccessFromOtherBranch = 1
        Assert.True(ac.SaveGeneralDetails(EnumClass.AcAddEditEnum.Add), ac.ErrorStr)
        ac.StatisticsCodes.Acno = ac.AcNo : ac.StatisticsCodes.BranchCode = Br
        Assert.True(ac.SaveStatCodes(EnumClass.AcAddEditEnum.Add))
        Dim pass As New bAccounts With {.Supervisor = Checker(), .AuthoNode = 3}
        Assert.True(pass.Pass(ac.AcNo), pass.ErrorStr)
        Return ac.AcNo
    End Function

    ' A daily deposit account (type 30) of 50 a day for 12 months, with its deposit row.
    Private Shared Function OpenDailyDeposit(ByVal custNo As Integer, ByVal name As String) As Double
        Dim acno As Double = OpenAccount(custNo, name, 30)
        Dim dm As New bDepositMaster With {.BranchCode = Br, .Acno = acno, .Scheme = 30, .DepositDate = WorkingDate, .DateOfDeposit = WorkingDate,
            .PeriodMonth = 12, .InstallmentFrequency = 3, .InstallmentAmount = 50D, .Agent = AgentCode, .MaturityDate = WorkingDate.AddMonths(12),
            .Status = EnumClass.AccountStatusEnum.OpenAccount}
        Assert.True(dm.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Return acno
    End Function

    ' Branch Br (and head office 9999) entered once as copies of branch 1, admin's passing limits there;
    ' savings accounts may take their first entry by transfer.
    Friend Shared Sub OpenBranch()
        CopyBranch(9999, "HEAD OFFICE", "HO")
        CopyBranch(Br, "DEPOSIT BRANCH", "DEP")
        SetPassingLimit(9, 100000D, Br)
        FirstEntryByTransfer()
    End Sub

End Class
