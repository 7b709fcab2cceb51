Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J06 account opening, run as the client runs it on the SQL Server stand-in: two authorised
' customers, an SB account (type 10) for the first with the second as joint holder and a nominee,
' passed by a second user, read back with balance 0; a second account, then frozen for 500; a joint
' holder who is the account's own customer refused.
Public Class AccountJobTests

    <Fact>
    Public Sub SbAccountsAreOpenedWithJointHolderAndNomineeAndPassed()
        Client.Run(AddressOf AccountScenario)
    End Sub

    <Fact>
    Public Sub AnAccountIsNotPassedByWhoEnteredItNorLienedUnpassed()
        Client.Run(AddressOf MakerCheckerScenario)
    End Sub

    Private Shared Sub MakerCheckerScenario()
        Dim ac As bAccounts = OpenSb(NewCustomer("MEERA DAS"), "MEERA DAS", 0)
        Dim pass As New bAccounts With {.Supervisor = 1, .AuthoNode = 3}
        Assert.False(pass.Pass(ac.AcNo))
        Assert.Equal(pass.GetBusinessMessage(BusinessCommon.BusinessResource.AccountResource, "Msg0073") & "|", pass.ErrorStr)
        Dim check As New bAccounts
        Assert.True(check.GetRecord(ac.AcNo))
        Assert.Equal(1S, check.Authorised)
        ' Nor does it take a lien before it is passed.
        Dim lien As New bLien With {.BranchCode = 1, .AcNo = ac.AcNo, .Amount = 100D}
        Assert.False(lien.IsValid())
        Assert.Equal(lien.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1008") & "|", lien.ErrorStr)
    End Sub

    Private Shared Function NewCustomer(ByVal name As String) As Integer
        Dim no As Integer = New Solroza.Banking.CBS.CBSData.dCustomer().GetNextCustomerNo()
        Dim cust As New bCustomer With {.Code = no, .CustomerBaseType = EnumClass.CustomerTypesEnum.Individual,
            .BranchCode = 1, .TITLE = "MR", .Name = name, .OpenDate = #12/14/2026#, .OperatorID = 1, .Authorised = 1}
        Assert.True(cust.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(cust.Pass(no, EnumClass.AuthoIDEnum.CustomerAccountPass, 2, 3, #12/14/2026#))
        Return no
    End Function

    ' A checker with passing level 1 (the starting admin, level 9, enters the accounts).
    Private Shared Function Checker() As Integer
        Dim user As New bUsers
        If Not user.GetRecordbyAlphacode("checker") Then
            user = New bUsers With {.AlphaCode = "checker", .Name = "CHECKER", .BranchCode = 1, .LogInBranch = 1,
                .PassingLevel = 1, .ChangeFrequency = 30, .Password = "Checker@123"}
            Assert.True(user.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(user.GetRecordbyAlphacode("checker"))
        End If
        Return user.Code
    End Function

    Private Shared Function OpenSb(ByVal custNo As Integer, ByVal name As String, ByVal jointCustNo As Integer) As bAccounts
        Dim ac As New bAccounts
        ac.NewAccountInitialise()
        Dim last As Long = ac.GetLastAccountNo(1, 10)
        ac.AcNo = If(last = 0, 1010000001L, last + 1)
        ac.BranchCode = 1 : ac.AcType = 10 : ac.CurrencyCode = "INR" : ac.BaseType = ac.gBaseTypeByAcType(10, "INR")
        ac.CustomerNumber = custNo : ac.Name = name
        ac.OpeningDate = #12/14/2026# : ac.OperatorID = 1 : ac.Authorised = 1 : ac.BalanceVisibleLevel = "0"
        ac.AccountMaster.Joint = If(jointCustNo = 0, 0S, 1S)
        Assert.True(ac.SaveGeneralDetails(EnumClass.AcAddEditEnum.Add))
        ac.StatisticsCodes.Acno = ac.AcNo : ac.StatisticsCodes.BranchCode = 1
        Assert.True(ac.SaveStatCodes(EnumClass.AcAddEditEnum.Add))
        If jointCustNo <> 0 Then
            ac.JointNames.Add(1, ac.AcNo, "JOINT HOLDER", #1/1/1980#, 0, jointCustNo, 0)
            Assert.True(ac.SaveJointNames(EnumClass.AcAddEditEnum.Add), ac.ErrorStr)
        End If
        ac.Nominees.Add(0, 1, ac.AcNo, "NOMINEE ONE", "SON", #5/5/2010#, 0, 0, 1, 0, 100D)
        Assert.True(ac.SaveNominees(EnumClass.AcAddEditEnum.Add), ac.ErrorStr)
        Return ac
    End Function

    Private Shared Sub AccountScenario()
        Dim cust As Integer = NewCustomer("ASHA RAO")
        Dim joint As Integer = NewCustomer("RAVI RAO")
        Dim supervisor As Integer = Checker()

        Dim first As bAccounts = OpenSb(cust, "ASHA RAO", joint)
        Dim second As bAccounts = OpenSb(cust, "ASHA RAO SECOND", 0)
        Assert.Equal(first.AcNo + 1, second.AcNo)
        For Each ac As bAccounts In {first, second}
            Dim pass As New bAccounts With {.Supervisor = supervisor, .AuthoNode = 3}
            Assert.True(pass.Pass(ac.AcNo), pass.ErrorStr)
        Next

        Dim check As New bAccounts
        Assert.True(check.GetRecord(first.AcNo))
        Assert.Equal(0S, check.Authorised)
        Assert.Equal(cust, check.CustomerNumber)
        Assert.Equal(10S, check.AcType)
        Assert.Equal(2S, check.BaseType)
        Assert.Equal(0D, check.AccountMaster.ClearBalance)
        Assert.True(check.GetJointRecords(EnumClass.AccountGetOptionsEnum.AccountGetAuthorise, first.AcNo, 0))
        Assert.Equal(joint, check.JointNames.Item(1).CustNo)
        Assert.True(check.GetNomineesRecords(EnumClass.AccountGetOptionsEnum.AccountGetAuthorise, first.AcNo, 0))
        Assert.Equal("NOMINEE ONE", check.Nominees.Item(1).Name)

        ' A freeze of 500 on the second account, entered by admin and passed by the checker.
        Dim freeze As New bAccountFreez With {.AcNo = CLng(second.AcNo), .FreezingInd = 1, .FreezingAmount = 500D,
            .FreezDate = #12/14/2026#, .FreezReason = "COURT ORDER", .FreezOperator = 1, .FreezEntryNode = 3, .Freezbranchcode = 1,
            .Status = EnumClass.AcFreezEnum.FreezeAc}
        Assert.True(freeze.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(freeze.PassRejectFreez(EnumClass.TransactionPassRejectEnum.Pass, freeze.Auto, supervisor, 3), freeze.ErrorStr)
        Dim frozen As New bAccounts
        Assert.True(frozen.GetRecord(second.AcNo))
        Assert.Equal(EnumClass.AccountStatusEnum.Frozen, frozen.Status)
        Assert.Equal(500D, frozen.AccountMaster.FreezingAmount)

        ' The account's own customer can't be its joint holder.
        second.JointNames.Add(1, second.AcNo, "ASHA RAO", #1/1/1980#, 0, cust, 0)
        Assert.False(second.SaveJointNames(EnumClass.AcAddEditEnum.Add))
        Assert.Equal(String.Format(second.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0954"), cust) & "|", second.ErrorStr)
    End Sub

End Class
