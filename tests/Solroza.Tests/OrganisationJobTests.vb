Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J01 login and J02 bank, branch and calendar set-up, run as the client runs them on the SQL Server
' stand-in with the database folder's starting data (bank, branch 1 on 14-Dec-2026, user admin).
Public Class OrganisationJobTests

    <Fact>
    Public Sub AdminLogsInWithTheRightPasswordOnly()
        Client.Run(AddressOf LoginScenario)
    End Sub

    Private Shared Sub LoginScenario()
        Dim user As New bUsers
        Assert.True(user.GetRecordbyAlphacode("admin"))
        user.LogInBranch = 1
        Assert.Equal(EnumClass.LoginStatusEnum.cIncorrectPassword, user.DoLogin("wrong", 3S))
        Assert.Equal(user.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0014"), user.ErrorStr)
        Assert.Equal(EnumClass.LoginStatusEnum.cSuccess, user.DoLogin("Admin@123", 3S))

        Dim again As New bUsers
        Assert.True(again.GetRecordbyAlphacode("admin"))
        Assert.Equal(1S, again.LoggedIn)
        Assert.Equal(3S, again.Node)
    End Sub

    <Fact>
    Public Sub BankAndBranchOneAreReadBack()
        Client.Run(AddressOf BankScenario)
    End Sub

    Private Shared Sub BankScenario()
        Dim bank As New bBankParameters
        Assert.True(bank.GetRecord())
        Assert.Equal(#12/14/2026#, bank.WorkingDate)
        Dim branch As New bBranchMaster
        Assert.True(branch.GetRecord(1))
        Assert.Equal(#12/14/2026#, branch.WorkingDate)
        Assert.False(branch.GetRecord(2))
    End Sub

    <Fact>
    Public Sub AHolidayIsMarkedOnceReadBackAndDeleted()
        Client.Run(AddressOf HolidayScenario)
    End Sub

    Private Shared Sub HolidayScenario()
        Dim cal As New bCalender
        cal.HolidayCode = 1
        cal.HolidayDate = #12/25/2026#
        Assert.True(cal.IsValid("1|", #12/25/2026#, 1))
        Assert.True(cal.MarkHolidays("1"))

        Dim check As New bCalender
        Assert.False(check.IsValid("1|", #12/25/2026#, 1))
        Assert.Equal(check.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0121") & "|", check.ErrorStr)
        Assert.True(check.GetRecordByHolidayDate(1, #12/25/2026#))
        Assert.Equal(1S, check.HolidayCode)
        Assert.False(check.GetRecordByHolidayDate(1, #12/26/2026#))

        Assert.True(check.DeleteHoliday("1", #12/25/2026#))
        Assert.False(New bCalender().GetRecordByHolidayDate(1, #12/25/2026#))
    End Sub

End Class
