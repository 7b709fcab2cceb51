Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J01 users and login and J02 bank, branch and calendar set-up, run as the client runs them on the SQL
' Server stand-in with the database folder's starting data (bank, branch 1001 on 14-Dec-2026, user admin,
' menus 1-2).
Public Class OrganisationJobTests

    <Fact>
    Public Sub AdminLogsInWithTheRightPasswordOnly()
        Client.Run(AddressOf LoginScenario)
    End Sub

    Private Shared Sub LoginScenario()
        Dim user As New bUsers
        Assert.True(user.GetRecordbyAlphacode("admin"))
        user.LogInBranch = 1001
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
        ' The checker first: the other jobs' tests take user 2 for it.
        Dim supervisor As Integer = Checker()
        Dim no As Integer = 1
        While New bUsers().GetRecordbyAlphacode("teller" & no)
            no += 1
        End While
        Dim user As New bUsers With {.AlphaCode = "teller" & no, .Name = "TELLER " & no, .Designation = "CLERK",
            .IdentityNumber = "T" & no, .BranchCode = 1001, .LogInBranch = 1001, .PassingLevel = 3, .ChangeFrequency = 30,
            .CreatedBy = "1", .Password = "Teller@123"}
        Assert.True(user.IsValid(False), user.ErrorStr)
        Assert.True(user.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))

        Dim login As New bUsers With {.LogInBranch = 1001}
        Assert.True(login.GetRecordbyAlphacode("teller" & no))
        Assert.Equal(EnumClass.LoginStatusEnum.cUnauthorised, login.DoLogin("Teller@123", 3S))
        Assert.Equal(login.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0247"), login.ErrorStr)
        ' The same alpha code again is refused.
        Dim twin As New bUsers With {.AlphaCode = "teller" & no, .Name = "TWIN", .Designation = "CLERK", .IdentityNumber = "T",
            .BranchCode = 1001, .LogInBranch = 1001, .ChangeFrequency = 30}
        Assert.False(twin.IsValid(False))
        Assert.Equal(twin.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0024") & "|", twin.ErrorStr)

        login.AuthorisedBy = CStr(supervisor)
        Assert.True(login.Pass(1001))

        Dim term As New bTerminals
        Dim node As Short = term.GetTerminalNo("TELLER-PC" & no, 1001)
        Assert.True(term.GetRecord(node))
        term.USERCODE1 = login.code : term.Attached = 1 : term.AttachedBy = 1 : term.Level = 3
        Assert.True(term.IsValid(), term.ErrorStr)
        Assert.True(term.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        ' The count of terminals comes back from the CountTotalTerminals procedure.
        Assert.Equal(CInt(Rows("select count(code) from terminals").Rows(0)(0)), CInt(term.TotalTermials))

        Dim teller As New bUsers With {.LogInBranch = 1001}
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
        ' An update of the terminal from a fresh object, not loaded first, saves the caller's values.
        Dim relevel As New bTerminals With {.Code = node, .BranchCode = 1001, .NodeAddress = "TELLER-PC" & no, .Level = 4}
        Assert.True(relevel.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Assert.True(attached.GetRecord(node))
        Assert.Equal(4, CInt(attached.Level))

        ' Menu rights: the user master (program 101) opened to level 3, closed to level 4.
        Dim menus As New bMenuList
        Dim menu As DataTable = menus.GetMenu(2)
        menu.Rows(0)("UserRights") = "1110111111"
        Assert.True(menus.UpdateMenuRights(menu))
        Assert.True(menus.IsFunctionAllow(3S, 101))
        Assert.False(menus.IsFunctionAllow(4S, 101))
        Assert.Equal(1, menus.GetAllMenus(4, EnumClass.BranchTypeEnum.BranchYN).Rows.Count)
        Assert.Equal("USER MASTER", menus.GetAllMenus(3, EnumClass.BranchTypeEnum.BranchYN).Select("Code = 2")(0)("FunctionName"))

        ' A function of the user master that asks for a password (a new sub code each run), saved and read back.
        Dim subCode As Integer = 7001 + New bPasswordReqMaster().GetList().Rows.Count
        Assert.True(New bPasswordReqMaster With {.MenuGroup = 3, .Code = 2, .SubCode = subCode, .FunctionOption = "TELLER" & no}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim req As New bPasswordReqMaster
        Assert.True(req.GetRecord(subCode))
        Assert.Equal("TELLER" & no, req.FunctionOption)
        ' The teller's password change kept in its history, old and new.
        Assert.True(teller.AddInPasswordHistory("teller" & no, "Teller@123", "Teller@124", #12/14/2026#))
        Assert.Equal(1, Rows("select newpassword from passwordhistory where userid='teller" & no & "' and newpassword is not null").Rows.Count)
    End Sub

    ' The code of the master row of that name in the list, entered first when missing.
    Private Shared Function CodeOf(ByVal list As Func(Of DataTable), ByVal name As String, ByVal insert As Func(Of Boolean)) As Short
        If list().Select("Name = '" & name & "'").Length = 0 Then Assert.True(insert())
        Return CShort(list().Select("Name = '" & name & "'")(0)("Code"))
    End Function


    <Fact>
    Public Sub TheHeadCashierListOfAllBranchesLoads()
        Client.Run(AddressOf HeadCashierListScenario)
    End Sub

    Private Shared Sub HeadCashierListScenario()
        Assert.NotNull(New bUsers().GetTellerListForHeadCashier(0, "INR"))
    End Sub

    <Fact>
    Public Sub BankAndTheStartingBranchAreReadBack()
        Client.Run(AddressOf BankScenario)
    End Sub

    Private Shared Sub BankScenario()
        Dim bank As New bBankParameters
        Assert.True(bank.GetRecord())
        Assert.Equal(#12/14/2026#, bank.WorkingDate)
        Dim branch As New bBranchMaster
        Assert.True(branch.GetRecord(1001))
        Assert.Equal(#12/14/2026#, branch.WorkingDate)
    End Sub

    ' A branch grade entered once is found by its id.
    <Fact>
    Public Sub AStoredBranchGradeIsFoundByItsId()
        Client.Run(AddressOf GradeScenario)
    End Sub

    Private Shared Sub GradeScenario()
        Dim found As DataRow() = New bBranchGrade().GetList().Select("GradeDesc = 'J02 GRADE'")
        Dim id As Integer
        If found.Length = 0 Then
            Dim grade As New bBranchGrade
            id = grade.AutoNo()
            grade.GradeId = id : grade.GradeDesc = "J02 GRADE" : grade.CorrectedOpr = 1 : grade.CorrectedNode = 3
            Assert.True(grade.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Else
            id = CInt(found(0)("GradeId"))
        End If
        Assert.True(New bBranchGrade().IsExisting(CShort(id)))
    End Sub

    <Fact>
    Public Sub J02_ASecondBranchWithItsMastersIsSetUpAndItsChangeLogged()
        Client.Run(AddressOf MastersScenario)
    End Sub

    ' Zone, region, state and city found by name or entered; branch 2 entered once and modified on
    ' every run (the change is logged); its departments, Sunday offs and a program option.
    ' Branch 1001 stays the working branch of the other jobs.
    Private Shared Sub MastersScenario()
        Dim zone As Short = CodeOf(Function() New bZones().GetList(EnumClass.myListOptions.AllRecords), "J02 ZONE",
            Function() New bZones With {.Name = "J02 ZONE"}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim region As Short = CodeOf(Function() New bRegions().GetList(EnumClass.myListOptions.AllRecords), "J02 REGION",
            Function() New bRegions With {.Name = "J02 REGION", .Zone = zone}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim regionBack As New bRegions
        Assert.True(regionBack.GetRecord(region))
        Assert.Equal(zone, regionBack.Zone)
        Dim state As Short = CodeOf(Function() New bStates().GetList(EnumClass.myListOptions.AllRecords), "KARNATAKA",
            Function() New bStates With {.Name = "KARNATAKA", .ShortName = "KA", .Countrycode = 1}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim city As Short = CodeOf(Function() New bCities().GetCityByState(state), "BENGALURU",
            Function() New bCities With {.Name = "BENGALURU", .State = state, .Region = region}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal("KARNATAKA", New bCities().GetStateName(CStr(city)))
        ' A city under a code already taken is refused.
        Dim twin As New bCities With {.Code = 1, .Name = "MUMBAI AGAIN", .State = 1}
        Assert.False(twin.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal(twin.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0294") & "|", twin.ErrorStr)
        ' A city whose code is edited to a free one is stored under the new code, with its edited head
        ' office branch.
        Dim moved As Short = CodeOf(Function() New bCities().GetCityByState(state), "J02 MOVED CITY",
            Function() New bCities With {.Name = "J02 MOVED CITY", .State = state}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim edit As New bCities With {.AddEdit = EnumClass.AcAddEditEnum.Modify, .LastCorrectionOpr = 1, .NodeId = 3}
        Assert.True(edit.GetRecord(moved))
        Dim newCode As Short = CShort(Rows("select max(code) + 1 from cities").Rows(0)(0))
        edit.Code = newCode : edit.HOBranchCode = 1001
        Assert.True(edit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim editBack As New bCities
        Assert.True(editBack.GetRecord(newCode))
        Assert.Equal(1001D, editBack.HOBranchCode)
        Assert.False(New bCities().GetRecord(moved))

        Dim branch As New bBranchMaster
        Dim exists As Boolean = branch.GetRecord(2)
        If Not exists Then
            branch = New bBranchMaster With {.Code = 2, .Name = "BENGALURU BRANCH", .AlphaCode = "BLR", .Address1 = "MG ROAD",
                .City = "BENGALURU", .CityCode = city, .State = "KARNATAKA", .StateCode = "KA", .RegionCode = region,
                .WorkingDate = #12/14/2026#, .LastTrnDate = #12/11/2026#, .CurrencyCode = "INR", .CoreBankingStatus = 1,
                .LastCorrectionOpr = 1, .CorrectedNode = 3}
            Assert.True(branch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(branch.GetRecord(2))
        End If
        Dim phone As String = If(branch.Phone1 = "080-1111", "080-2222", "080-1111")
        Dim oldPhone As String = branch.Phone1
        branch.Phone1 = phone : branch.AddEdit = EnumClass.AcAddEditEnum.Modify : branch.LastCorrectionOpr = 1 : branch.CorrectedNode = 3
        Assert.True(branch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim branchBack As New bBranchMaster
        Assert.True(branchBack.GetRecord(2))
        Assert.Equal("BENGALURU BRANCH", branchBack.Name)
        Assert.Equal(phone, branchBack.Phone1)
        Assert.Equal(region, branchBack.RegionCode)
        Dim log As DataTable = New bChangeHistory().GetChangeHistory(2, "20", 0, 0, #12/14/2026#, #12/14/2026#, 1, 3)
        ' (The log holds the day's earlier runs too, in no order within the day: the change is the one from the old phone.)
        Dim change As DataRow = log.Select("NewValue = '" & phone & "' AND ISNULL(OldValue, '') = '" & oldPhone & "'").Last()
        Assert.Equal("admin", change("Supervisor"))

        For Each d In {New With {.Descr = "CASH"}, New With {.Descr = "LOANS"}}
            If New bBranchDepartments().GetBranchDepartmentList(2).Select("Descr = '" & d.Descr & "'").Length = 0 Then
                Assert.True(New bBranchDepartments With {.BranchCode = 2, .Descr = d.Descr}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            End If
        Next
        Assert.Equal(2, New bBranchDepartments().GetBranchDepartmentList(2).Rows.Count)

        Dim cal As New bCalender
        Assert.True(cal.MarkWeeklyOff(2, "1", #1/1/2027#, #1/31/2027#))
        Assert.True(cal.GetRecordByHolidayDate(2, #1/3/2027#))
        Assert.Equal(999S, cal.HolidayCode)
        Assert.True(cal.GetRecordByHolidayDate(2, #1/31/2027#))
        Assert.False(New bCalender().GetRecordByHolidayDate(2, #1/4/2027#))
        ' Mondays and Saturdays off in February (weekday digits 2 and 7) for branches 2 and 3: both are
        ' marked, and each branch's change log names both days once.
        Assert.True(cal.MarkWeeklyOffInMutlipleBranchs("2,3", "27", #2/1/2027#, #2/28/2027#))
        Assert.True(cal.GetRecordByHolidayDate(2, #2/1/2027#))
        Assert.True(cal.GetRecordByHolidayDate(2, #2/6/2027#))
        Dim weekly As Func(Of Integer, String) = Function(b) CStr(Rows("select newdesc from changehistory where acno = " & b &
            " and newdesc like 'New Weekly from 01-Feb-2027%' order by auto desc").Rows(0)(0))
        Assert.Equal("New Weekly from 01-Feb-2027 to 28-Feb-2027:Monday,Saturday", weekly(2))
        Assert.Equal("New Weekly from 01-Feb-2027 to 28-Feb-2027:Monday,Saturday", weekly(3))

        ' A program option open to levels 1-3 at every terminal, and a user of level 4 refused it.
        Dim opt As New bOptionList
        Dim mode = If(opt.GetRecord(501), EnumClass.DataUpdateEnum.Update, EnumClass.DataUpdateEnum.Insert)
        opt.Code = 501 : opt.FunctionName = "BRANCH MASTER" : opt.ProgID = 501 : opt.AllowedByBank = 1
        opt.UserRights = "1110000000" : opt.TermRights = "1111111111"
        Assert.True(opt.InsertUpdateRecord(mode))
        Dim user As New bUsers
        Assert.True(user.AllowRun(501, 3, 1, 0))
        Assert.False(user.AllowRun(501, 4, 1, 0))
        Assert.Equal(user.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0037") & "|", user.ErrorStr)

        ' Running numbers: the next number is one above the counter's value.
        Dim counter As New bRunningNumbers
        Assert.True(counter.GetRecord("RECPAYNO"))
        Assert.Equal(counter.Value + 1, counter.NextNumber(EnumClass.RunningNumbersEnum.RecPayNo))
        Dim after As New bRunningNumbers
        Assert.True(after.GetRecord("RECPAYNO"))
        Assert.Equal(counter.Value + 1, after.Value)
    End Sub

    <Fact>
    Public Sub AHolidayIsMarkedOnceReadBackAndDeleted()
        Client.Run(AddressOf HolidayScenario)
    End Sub

    Private Shared Sub HolidayScenario()
        Dim cal As New bCalender
        cal.HolidayCode = 1
        cal.HolidayDate = #12/25/2026#
        Assert.True(cal.IsValid("1001|", #12/25/2026#, 1))
        Assert.True(cal.MarkHolidays("1001"))

        Dim check As New bCalender
        Assert.False(check.IsValid("1001|", #12/25/2026#, 1))
        Assert.Equal(check.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0121") & "|", check.ErrorStr)
        Assert.True(check.GetRecordByHolidayDate(1001, #12/25/2026#))
        Assert.Equal(1S, check.HolidayCode)
        Assert.False(check.GetRecordByHolidayDate(1001, #12/26/2026#))

        Assert.True(check.DeleteHoliday("1001", #12/25/2026#))
        Assert.False(New bCalender().GetRecordByHolidayDate(1001, #12/25/2026#))
    End Sub

End Class
