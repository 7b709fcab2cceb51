Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums
Imports SI = Solroza.Banking.CBS.CBSProc.bStandingInstruction

' J15 standing instructions and sweeps, run as the client runs them on the SQL Server stand-in with the
' database folder's starting data (branch 1001 working on 14-Dec-2026, RD account type 25), at the deposit
' branch of four digits (DailyDepositJobTests.OpenBranch): two monthly instructions SB -> RD of 100 entered,
' passed by the checker and executed for their due date (bStandingInstruction.siExecute): from an SB account
' with 1000 the 100 is posted (as the RD's recovery, its instalment paid on the deposit row of the RD kept at
' another branch), from one without funds an alert is logged; both move on a month; a sweep
' from one SB account into another entered and passed; an SB account's flexi link to an FD account activated.
Public Class StandingInstructionJobTests

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Const Br As Integer = DailyDepositJobTests.Br, RdBr As Integer = 1015

    <Fact>
    Public Sub MonthlyInstructionsFromSBToRDAreEnteredAndPassed()
        Client.Run(AddressOf InstructionScenario)
    End Sub

    Private Shared Sub InstructionScenario()
        DailyDepositJobTests.OpenBranch()
        OpenHead(DepositJobTests.FundsHead, "J16 FD FUNDS", Br)
        AlertOnSINotExecuted()
        Dim cust As Integer = NewCustomer(Br, "LATA NAIR", email:="lata@example.com")
        ' An instruction without its expiry date is refused by the code's check.
        Dim bad As SI = NewSI(OpenAccountAt(Br, "LATA NAIR", 10, cust, Checker(), True), OpenRD(cust))
        bad.ExpiryDate = Nothing
        Assert.False(bad.IsValid())
        Assert.Equal(bad.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1344") & "|", bad.ErrorStr)
        FourDigitBranch(RdBr, "J15 BRANCH")
        For Each funds As Decimal In {1000D, 0D}
            ' The funded instruction pays into an RD kept at another branch.
            Dim sb As Double = OpenAccountAt(Br, "LATA NAIR", 10, cust, Checker(), True), rd As Double = OpenRD(cust, If(funds > 0, RdBr, Br))
            If funds > 0 Then GovernmentJobTests.Transfer(Br, DepositJobTests.FundsHead, sb, funds, "J15 FUNDS")
            Dim si As SI = NewSI(sb, rd)
            Assert.True(si.IsValid(), si.ErrorStr)
            Assert.True(si.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim code As Integer = si.Code
            Assert.NotEqual(0, code)
            Dim pass As New SI With {.Code = code, .Supervisor = Checker()}
            Assert.True(pass.Pass(Br, EnumClass.AuthoIDEnum.StandingInstructionAdd), pass.ErrorStr)
            Dim back As New SI
            Assert.True(back.GetRecord(code))
            Assert.Equal(0S, back.Authorised)
            Assert.Equal(100D, back.Amount)
            Assert.Equal(WorkingDate, CDate(back.NextMaturityDate))
            ' Executed for its due date: 100 moves from SB to the RD; without funds it is logged as not executed.
            Assert.True(New SI().siExecute(Br, code, 3, Checker()))
            Assert.True(back.GetRecord(code))
            Assert.Equal(WorkingDate.AddMonths(1), CDate(back.NextMaturityDate))
            Dim alerts As DataTable = New dAlerts().GetRecord(0, "select * from alerts where acno=" & sb)
            If funds > 0 Then
                Assert.Equal(funds - 100D, Balance(sb))
                Assert.Equal(WorkingDate, CDate(back.LastExecutedOn))
                ' The RD's credit is the recurring deposit's recovery voucher (its scheme nature R read for the deposit
                ' base type), and the RD of the other branch has its instalment paid on its deposit row.
                Dim leg As DataRow = Rows("select vouchertype, amount from dailytransactions where acno=" & rd).Rows(0)
                Assert.Equal(CInt(EnumClass.VoucherTypesEnum.DEPOSITRECOVERY), CInt(leg("vouchertype")))
                Assert.Equal(100D, CDec(leg("amount")))
                Dim dm As New bDepositMaster
                Assert.True(dm.GetRecord(rd, 1))
                Assert.Equal(100D, dm.DepositAmount)
                Assert.Equal(1S, dm.PaidInstallment)
                Assert.Equal(0, alerts.Rows.Count)
            Else
                Assert.Equal(0D, Balance(sb))
                Assert.Equal("SI Not Executed For A/c " & sb & " SI Code " & code & " Reason Balance short 100.00 in A/c " & sb & ".Balance less than SI Amount. ",
                             alerts.Rows(0)("Message"))
            End If
        Next
    End Sub

    ' The SB type's alert when an instruction is not executed, by e-mail (the account type's alert parameters); set once.
    Private Shared Sub AlertOnSINotExecuted()
        Dim t As New dAccountType
        Dim para As DataTable = t.GetAcTypeAlertParameters(10, "INR")
        If para.Select("AlertCode=" & EnumClass.AlertType.ScheduleInstructionnotExecuted).Length > 0 Then Return
        Dim r As DataRow = para.NewRow()
        r("AcType") = 10 : r("CurrencyCode") = "INR" : r("AlertCode") = EnumClass.AlertType.ScheduleInstructionnotExecuted : r("IsLive") = 1 : r("EmailAlert") = 1
        para.Rows.Add(r)
        Assert.True(t.SaveAcTypeAlertParameters(para))
    End Sub

    <Fact>
    Public Sub AnInstructionDueOnAMissedDayIsExecutedByItsCode()
        Client.Run(AddressOf MissedDayScenario)
    End Sub

    ' An instruction due on the 12th, a day after the branch's last transaction date (the 11th) and past its
    ' grace, executed on its own by its code on the 14th: the missed day's 100 is posted.
    Private Shared Sub MissedDayScenario()
        DailyDepositJobTests.OpenBranch()
        OpenHead(DepositJobTests.FundsHead, "J16 FD FUNDS", Br)
        Dim cust As Integer = NewCustomer(Br, "USHA RAO")
        Dim sb As Double = OpenAccountAt(Br, "USHA RAO", 10, cust, Checker(), True)
        GovernmentJobTests.Transfer(Br, DepositJobTests.FundsHead, sb, 1000D, "J15 FUNDS")
        Dim si As SI = NewSI(sb, OpenRD(cust))
        si.NextMaturityDate = WorkingDate.AddDays(-2)
        Assert.True(si.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(New SI With {.Code = si.Code, .Supervisor = Checker()}.Pass(Br, EnumClass.AuthoIDEnum.StandingInstructionAdd))
        Assert.True(New SI().siExecute(Br, si.Code, 3, Checker()))
        Assert.Equal(900D, Balance(sb))
    End Sub

    <Fact>
    Public Sub ASweepBetweenTwoAccountsIsEnteredAndPassed()
        Client.Run(AddressOf SweepScenario)
    End Sub

    Private Shared Sub SweepScenario()
        DailyDepositJobTests.OpenBranch()
        Dim cust As Integer = NewCustomer(Br, "ANIL JOSHI")
        Dim source As Double = OpenAccountAt(Br, "ANIL JOSHI", 10, cust, Checker(), True)
        Dim dest As Double = OpenAccountAt(Br, "ANIL JOSHI", 10, cust, Checker(), True)
        ' A sweep without its source account is refused by the code's check; one from an SB account is valid.
        Dim bad As New bFundsSweeping With {.BranchCode = Br, .DestinationAcno = dest, .MaxAmtForTrf = 5000D,
            .EffectiveFrom = WorkingDate, .ValidUpto = WorkingDate.AddYears(1), .Operator_Renamed = 1}
        Assert.False(bad.IsValid())
        Assert.Equal(bad.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0690") & "|", bad.ErrorStr)
        Dim sweep As New bFundsSweeping With {.BranchCode = Br, .SourceAcno = source, .DestinationAcno = dest, .DestMinBal = 1000D,
            .MaxAmtForTrf = 5000D, .InMultipleOf = 100D, .EffectiveFrom = WorkingDate, .ValidUpto = WorkingDate.AddYears(1), .Operator_Renamed = 1}
        Assert.True(sweep.IsValid(), sweep.ErrorStr)
        Assert.True(sweep.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim auto As Integer = CInt(sweep.GetList(source).Rows(0)("Auto"))
        Assert.True(New bFundsSweeping().PassReject(EnumClass.TransactionPassRejectEnum.Pass, auto, Checker()))
        Dim back As New bFundsSweeping
        Assert.True(back.GetRecord(auto))
        Assert.Equal(1S, back.Authorised)
        Assert.Equal(dest, back.DestinationAcno)
        Assert.Equal(5000D, back.MaxAmtForTrf)
        ' A second sweep between the same two accounts is refused.
        Assert.True(New bFundsSweeping().SweepInstrExists(source, dest))
    End Sub

    <Fact>
    Public Sub AFlexiLinkOfAnSBAccountToAnFDIsActivated()
        Client.Run(AddressOf FlexiScenario)
    End Sub

    ' An SB account linked to an FD account (balance over 5000 goes into deposits of 12 months), entered
    ' and activated by the checker; a link asked for on the FD account itself is refused by the code's check.
    Private Shared Sub FlexiScenario()
        DailyDepositJobTests.OpenBranch()
        Dim cust As Integer = NewCustomer(Br, "RAJ MEHTA")
        Dim sb As Double = OpenAccountAt(Br, "RAJ MEHTA", 10, cust, Checker(), True)
        Dim fd As Double = OpenAccountAt(Br, "RAJ MEHTA", 20, cust, Checker(), True)
        Dim bad As New bFlexiActivate With {.Acno = fd}
        Assert.False(bad.IsValid())
        Assert.Equal(bad.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0668") & "|", bad.ErrorStr)
        Dim flexi As New bFlexiActivate With {.BranchCode = Br, .Acno = sb, .FlexiAcNo = fd, .BalanceOver = 5000D, .PeriodMonthsForFD = 12,
            .AmountForFD = 1000D, .FDRatePattern = 16, .FlexiOperator = 1}
        Assert.True(flexi.IsValid(), flexi.ErrorStr)
        Assert.True(flexi.InsertUpdate(False, WorkingDate))
        Assert.True(New bFlexiActivate().PassReject(Checker(), sb, WorkingDate, EnumClass.TransactionPassRejectEnum.Pass, 1, 3))
        Assert.True(flexi.IsAcNoAlreadyActive(sb))
        Dim link As New bFlexiActivate
        Assert.True(link.GetRecord(sb))
        Assert.Equal(fd, link.FlexiAcNo)
        Assert.Equal(1S, link.IsFlexiAuthorised)
        Assert.Equal(WorkingDate, CDate(link.TdLinkDate))
    End Sub

    ' A monthly instruction of 100 from the SB account to the RD's deposit 1, due on the working date.
    Private Shared Function NewSI(ByVal sb As Double, ByVal rd As Double) As SI
        Return New SI With {.BranchCode = Br, .DebitAcno = sb, .CreditAcno = rd, .CreditTO = 1, .DepositNumber = 1,
            .FixedVariable = EnumClass.eSIAmountInstructions.eAmount, .Amount = 100D, .Period = 30, .NextMaturityDate = WorkingDate,
            .ExpiryDate = WorkingDate.AddYears(1), .Operator_Renamed = 1, .DebitParticulars = "TO RD", .CreditParticulars = "FROM SB"}
    End Function

    ' An RD account (type 25) of 100 a month for 12 months at the branch, with its deposit row.
    Private Shared Function OpenRD(ByVal custNo As Integer, Optional ByVal branch As Integer = Br) As Double
        Dim acno As Double = OpenAccountAt(branch, "LATA NAIR", 25, custNo, Checker(), True)
        Dim dm As New bDepositMaster With {.BranchCode = branch, .Acno = acno, .Scheme = 25, .DepositDate = WorkingDate, .DateOfDeposit = WorkingDate,
            .PeriodMonth = 12, .InstallmentFrequency = 1, .InstallmentAmount = 100D, .MaturityDate = WorkingDate.AddMonths(12),
            .Status = EnumClass.AccountStatusEnum.OpenAccount}
        Assert.True(dm.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Return acno
    End Function

End Class
