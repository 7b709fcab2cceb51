Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J11 outward and J12 inward clearing, run as the client runs them on the SQL Server stand-in:
' the clearing masters of city 1 (lot size, two other banks with a branch each, return reasons),
' cheques lodged for collection, lotted, one realised and one returned; inward items loaded.
Public Class ClearingJobTests

    Private Shared Insufficient As Short

    ' Other banks of city 1 and one branch of each, entered once and re-used.
    Private Shared Sub ClearingMasters()
        Dim city As New bCities
        Assert.True(city.GetRecord(1S))
        If city.ClgType1Lotsize = 0 Then
            city.ClgType1Lotsize = 10
            Assert.True(city.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
        For Each code As Integer In {101, 102}
            Dim bank As New bClearingBanks
            If Not bank.CheckDuplicate(1S, code) Then
                bank.CityCode = 1 : bank.Code = code : bank.Name = "CITY BANK " & code : bank.City = "MUMBAI"
                bank.ClgHouse1 = "1"c : bank.ClgHouse2 = "0"c : bank.ClgHouse3 = "0"c : bank.ClgHouse4 = "0"c
                bank.CorrectedOpr = 1 : bank.CorrectedNode = 3
                Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            End If
            Dim branch As New bClearingBranches
            If Not branch.CheckDuplicate(1S, code, 1) Then
                branch.CityCode = 1 : branch.BankCode = code : branch.Code = 1 : branch.Name = "FORT"
                branch.ClearingApplicable = "111111" : branch.CorrectedOpr = 1 : branch.CorrectedNode = 3
                Assert.True(branch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            End If
        Next
        ' Return reasons are kept per UI language; the client runs in en-US.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("en-US")
        Try
            For Each head As String In {"REFER TO DRAWER", "FUNDS INSUFFICIENT"}
                If ReasonCode(head) < 0 Then
                    Dim reason As New breturnreason With {.reasonhead = head, .subpatternNo = ""}
                    Assert.True(reason.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
                End If
            Next
            Insufficient = ReasonCode("FUNDS INSUFFICIENT")
        Finally
            Threading.Thread.CurrentThread.CurrentUICulture = culture
        End Try
    End Sub

    Private Shared Function ReasonCode(ByVal head As String) As Short
        Dim list As DataTable = New breturnreason().GetList(EnumClass.myListOptions.ListCodeAndDescription)
        If list IsNot Nothing Then
            For Each row As DataRow In list.Rows
                If row("reasonhead").ToString() = head Then Return CShort(row("code"))
            Next
        End If
        Return -1
    End Function

    <Fact>
    Public Sub ChequesLodgedForCollectionAreLottedRealisedAndReturned()
        Client.Run(AddressOf OutwardScenario)
    End Sub

    Private Shared Sub OutwardScenario()
        ClearingMasters()
        Dim checker As Integer = Setup()
        Dim acs As Double() = {OpenSb("NINA PAI", checker), OpenSb("OMAR SHAH", checker)}
        Dim recs As New List(Of Integer)
        For i As Integer = 0 To 1
            Dim chq As bClearingTransactions = Cheque(acs(i), 101 + i, 2000D + i * 500D, 501 + i)
            Assert.True(chq.IsValid(), chq.ErrorStr)
            Assert.True(chq.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), chq.ErrorStr)
            recs.Add(chq.TrnAuto)
            Dim pass As New bClearingTransactions With {.Supervisor = checker, .AuthorisationNode = 3}
            Assert.True(pass.PassTrn(1, chq.TrnAuto, WorkingDate), pass.ErrorStr)
        Next
        ' A cheque on a branch the clearing bank does not have is refused.
        Dim wrong As bClearingTransactions = Cheque(acs(0), 101, 100D, 503)
        wrong.ClgBranch = 9
        Assert.False(wrong.IsValid())
        Assert.Equal(wrong.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0310") & "|", wrong.ErrorStr)

        Dim lot As New bClearingTransactions
        Assert.True(lot.GenerateLotEntry(1, 1S, "12/14/2026^" & recs(0) & "^0^2|", 1), lot.ErrorStr)
        Dim post As New bClearingTransactions With {.OperatorID = 1, .EntryNode = 3}
        Assert.True(post.PostClearing(1, WorkingDate), post.ErrorStr)
        For i As Integer = 0 To 1
            Assert.Equal(2000D + i * 500D, Balance(acs(i)).AccountMaster.ShadowCr)
        Next

        ' The second cheque comes back unpaid for insufficient funds; the first is realised.
        Dim ret As New bClearingTransactions With {.OperatorID = 1, .Supervisor = checker, .EntryNode = 3}
        Assert.True(ret.PostReturnMarking("1^12/14/2026^" & recs(1) & "^" & Insufficient & "|"), ret.ErrorStr)
        Dim release As New bClearingTransactions With {.OperatorID = 1, .EntryNode = 3}
        Assert.True(release.ReleaseClearing(1, WorkingDate, Nothing, recs(0)), release.ErrorStr)
        Dim realised As bAccounts = Balance(acs(0))
        Assert.Equal(2000D, realised.AccountMaster.ClearBalance)
        Dim returned As bAccounts = Balance(acs(1))
        Assert.Equal(0D, returned.AccountMaster.ClearBalance)
        Dim back As New bOutwardReturn
        Assert.True(back.GetRecord(recs(1), WorkingDate, 1))
        Assert.Equal(2500D, back.Amount)
        Assert.Equal(CInt(Insufficient), back.Reason1)
    End Sub

    Private Shared Function Balance(ByVal acno As Double) As bAccounts
        Dim ac As New bAccounts
        Assert.True(ac.GetRecord(acno))
        Return ac
    End Function

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Const ClearingHead As Double = 9999001001101

    Private Shared Function Cheque(ByVal acno As Double, ByVal bank As Integer, ByVal amount As Decimal, ByVal no As Integer) As bClearingTransactions
        Return New bClearingTransactions With {.BranchCode = 1, .Acno = acno, .Amount = amount, .ClgType = 1, .BankCode = bank,
            .ClgBranch = 1, .TrnType = 2, .CrDr = EnumClass.TransactionNatureEnum.ClearingCredit, .ChequeNumber = no, .ChequeDate = #12/10/2026#, .drawername = "DRAWER " & no,
            .VoucherType = EnumClass.VoucherTypesEnum.Clg_Transfer, .VoucherTakenFrom = EnumClass.ModuleTypesEnum.ClearingModule,
            .CurrencyCode = "INR", .OperatorID = 1, .EntryNode = 3, .Particulars = "CLEARING"}
    End Function

    ' The posting procedures (created by the client with the bank in day-end mode), the clearing GL
    ' head of city 1, branch 1's presentation date and a checker; gives the checker's user code.
    Private Shared Function Setup() As Integer
        Dim bank As New bBankParameters
        Assert.True(bank.GetRecord())
        bank.SystemLock = 1
        Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Try
            Dim msg As String = ""
            Dim db As New Solroza.Banking.CBS.CBSData.dDailytransactions
            Assert.True(db.CreateGetNextDailyAutoProc(msg), msg)
            Assert.True(db.CreateDailyTransStoredProc(msg), msg)
        Finally
            Assert.True(New bDayBegin().OpenBankSystemLock())
        End Try
        Dim head As New bGLPL
        If Not head.GetRecord(ClearingHead) Then
            Dim ac As New bAccounts With {.AcNo = ClearingHead, .BranchCode = 1, .AcType = 1, .BaseType = 1, .CurrencyCode = "INR",
                .Name = "CLEARING ACCOUNT", .OpeningDate = WorkingDate, .ProcessOver = 1, .BalanceVisibleLevel = "0", .AllowAccessFromOtherBranch = 1}
            Assert.True(ac.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), ac.ErrorStr)
            Assert.True(New bAccountCodes With {.Acno = ClearingHead, .BranchCode = 1}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            head.AcNo = ClearingHead : head.BranchCode = 1 : head.IsNewGLPLEntry_UPdate = True
            Assert.True(head.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Dim city As New bCities
        Assert.True(city.GetRecord(1S))
        If city.ClearingGLAc <> ClearingHead Then
            city.ClearingGLAc = ClearingHead
            Assert.True(city.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
        Dim branch As New bBranchMaster
        Assert.True(branch.GetRecord(1))
        If Not IsDate(branch.ClgPresentationDt) Then
            branch.ClgPresentationDt = WorkingDate
            Assert.True(branch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
        Dim user As New bUsers
        If Not user.GetRecordbyAlphacode("checker") Then
            user = New bUsers With {.AlphaCode = "checker", .Name = "CHECKER", .BranchCode = 1, .LogInBranch = 1,
                .PassingLevel = 1, .ChangeFrequency = 30, .Password = "Checker@123"}
            Assert.True(user.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(user.GetRecordbyAlphacode("checker"))
        End If
        Return user.Code
    End Function

    ' An authorised customer with a passed SB account (type 10).
    Private Shared Function OpenSb(ByVal name As String, ByVal checker As Integer) As Double
        Dim no As Integer = New Solroza.Banking.CBS.CBSData.dCustomer().GetNextCustomerNo()
        Dim cust As New bCustomer With {.Code = no, .CustomerBaseType = EnumClass.CustomerTypesEnum.Individual,
            .BranchCode = 1, .TITLE = "MR", .Name = name, .OpenDate = WorkingDate, .OperatorID = 1, .Authorised = 1}
        Assert.True(cust.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(cust.Pass(no, EnumClass.AuthoIDEnum.CustomerAccountPass, 2, 3, WorkingDate))
        Dim ac As New bAccounts
        ac.NewAccountInitialise()
        Dim last As Long = ac.GetLastAccountNo(1, 10)
        ac.AcNo = If(last = 0, 1010000001L, last + 1)
        ac.BranchCode = 1 : ac.AcType = 10 : ac.CurrencyCode = "INR" : ac.BaseType = ac.gBaseTypeByAcType(10, "INR")
        ac.CustomerNumber = no : ac.Name = name
        ac.OpeningDate = WorkingDate : ac.OperatorID = 1 : ac.Authorised = 1 : ac.BalanceVisibleLevel = "0"
        ac.AllowAccessFromOtherBranch = 1 ' its number does not carry branch 1 (gBranchCode reads 13-digit numbers)
        Assert.True(ac.SaveGeneralDetails(EnumClass.AcAddEditEnum.Add))
        ac.StatisticsCodes.Acno = ac.AcNo : ac.StatisticsCodes.BranchCode = 1
        Assert.True(ac.SaveStatCodes(EnumClass.AcAddEditEnum.Add))
        ' The opening screens are done: the client marks the process over.
        ac.ProcessOver = 1
        Assert.True(ac.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim pass As New bAccounts With {.Supervisor = checker, .AuthoNode = 3}
        Assert.True(pass.Pass(ac.AcNo), pass.ErrorStr)
        Return ac.AcNo
    End Function

End Class
