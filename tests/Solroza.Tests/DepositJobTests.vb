Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J16 term deposits, run as the client runs them on the SQL Server stand-in with the database folder's
' starting data (branch 1 working on 14-Dec-2026, FD account type 20): an interest rate pattern with its
' slab of 12 months (bFDInterestRate) read by the deposit's FindRate for two amounts.
Public Class DepositJobTests

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Const Pattern As Short = 16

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

End Class
