Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums
Imports SI = Solroza.Banking.CBS.CBSProc.bStandingInstruction

' J15 standing instructions and sweeps, run as the client runs them on the SQL Server stand-in with the
' database folder's starting data (branch 1 working on 14-Dec-2026, RD account type 25), at the deposit
' branch of four digits (DailyDepositJobTests.OpenBranch): two monthly instructions SB -> RD of 100 entered
' and passed by the checker (their execution waits on placeholder enum values: see the report); a sweep
' from one SB account into another entered and passed; an SB account's flexi link to an FD account activated.
Public Class StandingInstructionJobTests

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Const Br As Integer = DailyDepositJobTests.Br

    <Fact>
    Public Sub MonthlyInstructionsFromSBToRDAreEnteredAndPassed()
        Client.Run(AddressOf InstructionScenario)
    End Sub

    Private Shared Sub InstructionScenario()
        DailyDepositJobTests.OpenBranch()
        Dim cust As Integer = DailyDepositJobTests.NewCustomer("LATA NAIR")
        ' An instruction without its expiry date is refused by the code's check.
        Dim bad As SI = NewSI(DailyDepositJobTests.OpenAccount(cust, "LATA NAIR", 10), OpenRD(cust))
        bad.ExpiryDate = Nothing
        Assert.False(bad.IsValid())
        Assert.Equal(bad.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1344") & "|", bad.ErrorStr)
        For i As Integer = 1 To 2
            Dim si As SI = NewSI(DailyDepositJobTests.OpenAccount(cust, "LATA NAIR", 10), OpenRD(cust))
            Assert.True(si.IsValid(), si.ErrorStr)
            Assert.True(si.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim code As Integer = si.Code
            Assert.NotEqual(0, code)
            Dim pass As New SI With {.Code = code, .Supervisor = Checker()}
            Assert.True(pass.Pass(Br, EnumClass.AuthoIDEnum.StandingInstructionAdd), pass.ErrorStr)
            Dim back As New SI
            Assert.True(back.GetRecord(code))
            Assert.Equal(1S, back.Authorised)
            Assert.Equal(100D, back.Amount)
            Assert.Equal(WorkingDate, CDate(back.NextMaturityDate))
        Next
    End Sub

    <Fact>
    Public Sub ASweepBetweenTwoAccountsIsEnteredAndPassed()
        Client.Run(AddressOf SweepScenario)
    End Sub

    Private Shared Sub SweepScenario()
        DailyDepositJobTests.OpenBranch()
        Dim cust As Integer = DailyDepositJobTests.NewCustomer("ANIL JOSHI")
        Dim source As Double = DailyDepositJobTests.OpenAccount(cust, "ANIL JOSHI", 10)
        Dim dest As Double = DailyDepositJobTests.OpenAccount(cust, "ANIL JOSHI", 10)
        ' A sweep without its source account is refused by the code's check. (Its account checks refuse an
        ' SB source too: they compare the base type with EnumClass.BaseType.Passbook, a placeholder value 2.)
        Dim bad As New bFundsSweeping With {.BranchCode = Br, .DestinationAcno = dest, .MaxAmtForTrf = 5000D,
            .EffectiveFrom = WorkingDate, .ValidUpto = WorkingDate.AddYears(1), .Operator_Renamed = 1}
        Assert.False(bad.IsValid())
        Assert.Equal(bad.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0690") & "|", bad.ErrorStr)
        Dim sweep As New bFundsSweeping With {.BranchCode = Br, .SourceAcno = source, .DestinationAcno = dest, .DestMinBal = 1000D,
            .MaxAmtForTrf = 5000D, .InMultipleOf = 100D, .EffectiveFrom = WorkingDate, .ValidUpto = WorkingDate.AddYears(1), .Operator_Renamed = 1}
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
        Dim cust As Integer = DailyDepositJobTests.NewCustomer("RAJ MEHTA")
        Dim sb As Double = DailyDepositJobTests.OpenAccount(cust, "RAJ MEHTA", 10)
        Dim fd As Double = DailyDepositJobTests.OpenAccount(cust, "RAJ MEHTA", 20)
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

    ' An RD account (type 25) of 100 a month for 12 months, with its deposit row.
    Private Shared Function OpenRD(ByVal custNo As Integer) As Double
        Dim acno As Double = DailyDepositJobTests.OpenAccount(custNo, "LATA NAIR", 25)
        Dim dm As New bDepositMaster With {.BranchCode = Br, .Acno = acno, .Scheme = 25, .DepositDate = WorkingDate, .DateOfDeposit = WorkingDate,
            .PeriodMonth = 12, .InstallmentFrequency = 1, .InstallmentAmount = 100D, .MaturityDate = WorkingDate.AddMonths(12),
            .Status = EnumClass.AccountStatusEnum.OpenAccount}
        Assert.True(dm.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Return acno
    End Function

End Class
