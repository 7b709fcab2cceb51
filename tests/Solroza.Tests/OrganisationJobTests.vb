Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J01 users and login and J02 bank, branch and calendar set-up, run as the client runs them on the SQL
' Server stand-in with the database folder's starting data (bank, branch 1 on 14-Dec-2026, user admin,
' menus 1-2).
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
    Public Sub J01_AUserIsCreatedPassedAttachedToATerminalAndLogsIn()
        Client.Run(AddressOf UserScenario)
    End Sub

    ' A new teller each run (teller1, teller2, ...): entered by admin, refused at login until the
    ' checker passes it, then logged in on its own terminal with a wrong and the right password.
    Private Shared Sub UserScenario()
        Dim no As Integer = 1
        While New bUsers().GetRecordbyAlphacode("teller" & no)
            no += 1
        End While
        Dim user As New bUsers With {.AlphaCode = "teller" & no, .Name = "TELLER " & no, .Designation = "CLERK",
            .IdentityNumber = "T" & no, .BranchCode = 1, .LogInBranch = 1, .PassingLevel = 3, .ChangeFrequency = 30,
            .CreatedBy = "1", .Password = "Teller@123"}
        Assert.True(user.IsValid(False), user.ErrorStr)
        Assert.True(user.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))

        Dim login As New bUsers With {.LogInBranch = 1}
        Assert.True(login.GetRecordbyAlphacode("teller" & no))
        Assert.Equal(EnumClass.LoginStatusEnum.cUnauthorised, login.DoLogin("Teller@123", 3S))
        Assert.Equal(login.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0247"), login.ErrorStr)
        ' The same alpha code again is refused.
        Dim twin As New bUsers With {.AlphaCode = "teller" & no, .Name = "TWIN", .Designation = "CLERK", .IdentityNumber = "T",
            .BranchCode = 1, .LogInBranch = 1, .ChangeFrequency = 30}
        Assert.False(twin.IsValid(False))
        Assert.Equal(twin.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0024") & "|", twin.ErrorStr)

        login.AuthorisedBy = CStr(Checker())
        Assert.True(login.Pass(1))

        Dim term As New bTerminals
        Dim node As Short = term.GetTerminalNo("TELLER-PC" & no, 1)
        Assert.True(term.GetRecord(node))
        term.USERCODE1 = login.code : term.Attached = 1 : term.AttachedBy = 1 : term.Level = 3
        Assert.True(term.IsValid(), term.ErrorStr)
        Assert.True(term.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))

        Dim teller As New bUsers With {.LogInBranch = 1}
        Assert.True(teller.GetRecordbyAlphacode("teller" & no))
        Assert.Equal(1S, teller.Authorised)
        Assert.Equal(EnumClass.LoginStatusEnum.cIncorrectPassword, teller.DoLogin("teller@123", node))
        Assert.Equal(EnumClass.LoginStatusEnum.cSuccess, teller.DoLogin("Teller@123", node))
        Dim attached As New bTerminals
        Assert.True(attached.GetRecord(node))
        Assert.Equal(teller.code, attached.UserId)
        Assert.Equal(teller.code, attached.USERCODE1)

        Dim hist As New bLoginHistory
        Assert.True(hist.GetRecord(CInt(node), teller.code))
        Assert.Equal(1S, hist.Status)
        Assert.True(teller.DoLogOut(node))
        Assert.True(hist.GetRecord(CInt(node), teller.code))
        Assert.IsType(Of Date)(hist.EndTime)

        ' Menu rights: the user master (program 101) opened to level 3, closed to level 4.
        Dim menus As New bMenuList
        Dim menu As DataTable = menus.GetMenu(2)
        menu.Rows(0)("UserRights") = "1110111111"
        Assert.True(menus.UpdateMenuRights(menu))
        Assert.True(menus.IsFunctionAllow(3S, 101))
        Assert.False(menus.IsFunctionAllow(4S, 101))
        Assert.Equal(1, menus.GetAllMenus(4, EnumClass.BranchTypeEnum.BranchYN).Rows.Count)
        Assert.Equal("USER MASTER", menus.GetAllMenus(3, EnumClass.BranchTypeEnum.BranchYN).Select("Code = 2")(0)("FunctionName"))
    End Sub

    ' The checker as AccountJobTests enters it (level 1).
    Private Shared Function Checker() As Integer
        Dim user As New bUsers
        If Not user.GetRecordbyAlphacode("checker") Then
            user = New bUsers With {.AlphaCode = "checker", .Name = "CHECKER", .BranchCode = 1, .LogInBranch = 1,
                .PassingLevel = 1, .ChangeFrequency = 30, .Password = "Checker@123"}
            Assert.True(user.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(user.GetRecordbyAlphacode("checker"))
        End If
        Return user.code
    End Function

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
