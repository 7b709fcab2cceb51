Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J31 third-party products, run as the client runs it on the SQL Server stand-in with the database
' folder's starting data (working date 14-Dec-2026), at a branch of four digits (a copy of branch 1001):
' an insurer's scheme and two premiums due, each debited from the holder's SB account and marked
' received; a mutual-fund purchase passed; the day's gold rate, 50 g bought and 10 g sold; a
' commemorative coin with its stock and sale heads.
Public Class ThirdPartyJobTests

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Const Br As Integer = 1031
    Private Const InsurerHead As Double = 1031001003101, FundHead As Double = 1031001003102
    Private Const CoinStock As Double = 1031001003103, CoinIncome As Double = 1031001003104
    Private Const Insurer As Integer = 31

    <Fact>
    Public Sub PremiumsAreDebitedFromSbAndFundsBullionAndCoinsAreRecorded()
        Client.Run(AddressOf ThirdPartyScenario)
    End Sub

    Private Shared Sub ThirdPartyScenario()
        CreatePostingProcedures()
        CopyBranch(Br, "J31 BRANCH", "J31")
        SetPassingLimit(9, 1000000D, Br)
        OpenHead(InsurerHead, "J31 INSURER PREMIUMS", Br)
        OpenHead(FundHead, "J31 FUNDING", Br)
        OpenHead(CoinStock, "J31 COIN STOCK", Br)
        OpenHead(CoinIncome, "J31 COIN SALE INCOME", Br)
        FirstEntryByTransfer()

        ' The insurer's scheme.
        Dim scheme As New bInsuranceType With {.Code = 1, .CompCode = Insurer}
        If Not scheme.GetRecord(0) Then
            scheme = New bInsuranceType With {.Code = 1, .CompCode = Insurer, .Name = "J31 TERM PLAN"}
            Assert.True(scheme.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Assert.Equal(1, scheme.GetList(Insurer, EnumClass.myListOptions.ByDescr).Rows.Count)

        ' A bond sold for others, its limits saved and read back by the code it is numbered with.
        Dim bond As New bThirdPartyProductMaster With {.Descriptioin = "J31 BOND", .ShortName = "BOND", .MinPrinAmt = 1000D, .MaxPrinAmt = 100000D,
            .MinRate = 7.5D, .Authorised = 1}
        Assert.True(bond.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim product As New bThirdPartyProductMaster
        Assert.True(product.GetRecord(bond.Code))
        Assert.Equal("J31 BOND", product.Descriptioin)
        Assert.Equal(100000D, product.MaxPrinAmt)

        ' The holder's SB account, funded with 5000.
        Dim sb As Double = SharesJobTests.OpenAccount("MEERA NAIR", 10, Br)
        GovernmentJobTests.Transfer(Br, FundHead, sb, 5000D, "J31 FUNDING")

        ' A premium debit dated a day the branch is not working on is refused by the code's own check.
        Dim late As bDailyTransactions = Voucher(Br, sb, EnumClass.TransactionNatureEnum.TransferDebit, 1200D, "J31 PREMIUM")
        late.TrnDate = WorkingDate.AddDays(1)
        Assert.False(late.IsValid())
        Assert.Equal(late.GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0017") & "|", late.ErrorStr)

        ' Two premiums due, each debited from SB to the insurer and marked received with its voucher.
        Dim policy0 As Long = CLng(sb) Mod 100000000L * 10
        For Each p As Object() In {New Object() {1L, 1200D}, New Object() {2L, 800D}}
            Dim policy As Long = policy0 + CLng(p(0))
            Dim req As New bInsurancePremiumRequest With {.PolicyNumber = policy, .DueDate = WorkingDate, .PremiumAmount = CDec(p(1)),
                .PolicyHolderName = "MEERA NAIR", .DebitAccountNo = sb, .BranchCode = Br, .InsuranceType = 1, .Sumassure = 500000D,
                .InsurancePartyCrAcNo = InsurerHead, .Premiumtype = "P", .Status = 0}
            Assert.True(req.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim auto As Integer
            GovernmentJobTests.Transfer(Br, sb, InsurerHead, CDec(p(1)), "J31 PREMIUM " & policy, auto)
            Dim rec As New bInsurancePremiumRequest
            Assert.True(rec.GetRecord(policy, WorkingDate))
            rec.DailyAuto = auto : rec.RecDate = WorkingDate : rec.RecAmount = CDec(p(1)) : rec.IsProcess = 1 : rec.ProcessDate = WorkingDate
            Assert.True(rec.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
            Dim back As New bInsurancePremiumRequest
            Assert.True(back.GetRecordbyDailyAuto(auto, WorkingDate, Br))
            Assert.Equal(policy, back.PolicyNumber)
            Assert.Equal(CByte(1), back.IsProcess)
        Next
        Dim ac As New bAccounts
        Assert.True(ac.GetRecord(sb))
        Assert.Equal(3000D, ac.AccountMaster.ClearBalance)

        ' A mutual-fund purchase of 100 units at 25 for the client, passed.
        Dim dp As String = "J31DP" & CLng(sb) Mod 100000L
        Dim mf As New bMutualFundTrans With {.TrnDate = WorkingDate, .BranchCode = Br, .CRDR = 1, .DPID = dp, .ClientId = sb, .Fund = 1,
            .Scheme = 1, .Units = 100, .Rate = 25, .Amount = 2500, .EntryOpr = 1, .EntryNode = 3, .EntryDate = WorkingDate}
        Assert.True(mf.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim mfPass As New bMutualFundTrans
        Assert.True(mfPass.GetRecord(mf.Auto_Renamed, WorkingDate))
        mfPass.Authorised = 1 : mfPass.EntrySpr = CShort(SharesJobTests.Officer())
        Assert.True(mfPass.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Assert.True(mf.GetRecord(mf.Auto_Renamed, WorkingDate))
        Assert.Equal(1S, mf.Authorised)
        Assert.Equal(2500D, CDec(mf.Amount))

        ' The day's gold rate; 50 g bought and 10 g sold at it leave 40 g.
        Dim rate As New bBullionRates
        If Not rate.GetRecord(1, WorkingDate) Then
            rate = New bBullionRates With {.BullionType = 1, .RateDate = WorkingDate, .Rate = 6500D, .CurrencyCode = "INR", .EntryOpr = 1,
                .EntryNode = 3, .EntryTime = Now, .CorrectedOpr = 1, .CorrectedNode = 3}
            Assert.True(rate.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(rate.GetRecord(1, WorkingDate))
        End If
        For Each t As Object() In {New Object() {1S, 50.0}, New Object() {2S, 10.0}}
            Dim bt As New bBullionTrans With {.TrnDate = WorkingDate, .BranchCode = Br, .CRDR = CShort(t(0)), .DPID = dp, .ClientId = sb,
                .PurchaseDate = WorkingDate, .Qty = CDbl(t(1)), .Rate = CDbl(rate.Rate), .Type = 1, .Authorised = 1, .EntryOpr = 1,
                .EntrySpr = CShort(SharesJobTests.Officer()), .EntryNode = 3, .EntryDate = WorkingDate}
            Assert.True(bt.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Next
        Assert.Equal(40.0, New bBullionTrans().GetStockValue(dp, sb, 1))

        ' A commemorative coin, entered once.
        Dim coin As New bCommemoRativeMst
        If Not coin.GetRecordCode("J31C", Nothing) Then
            coin = New bCommemoRativeMst With {.code = "J31C", .Currency = "INR", .Description = "J31 JUBILEE COIN", .FaceValue = 100D,
                .SellValue = 1500D, .BalanceGlAcno = CoinStock, .IncomeGlAcno = CoinIncome, .CreditGLAcno = CoinStock, .OperatorId = 1,
                .EntryNode = 3, .EntryTime = Now}
            coin.Auto = coin.AutoNo()
            Assert.True(coin.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(coin.GetRecordCode("J31C", Nothing))
        End If
        Assert.Equal(1500D, coin.SellValue)
        Assert.Equal(CoinStock, coin.BalanceGlAcno)

        ' The branch returns 2 coins to head office and a checker passes the return once; passing the
        ' same return again is refused and posts nothing more.
        Dim brCoin As New bCurrWiseBranchDtl
        If Not brCoin.GetRecord(Br, "INR") Then
            brCoin = New bCurrWiseBranchDtl With {.BranchCode = Br, .CurrencyCode = "INR", .ReceivedGLACNO = CoinIncome}
            Assert.True(brCoin.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Dim ret As New bCommemoStockReturn With {.CommemoCode = "J31C", .BranchCode = Br, .TrnDate = WorkingDate, .NoOfUnits = 2,
            .Amount = 3000D, .OPR = 1, .EntryNode = 3, .EntryTime = Now}
        Assert.True(ret.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim retAuto As Integer = CInt(Rows("select max(auto) from CommemoStockReturn where branchcode = " & Br).Rows(0)(0))
        Dim returnLegs As String = "select count(*) from dailytransactions where particulars like 'Commemorative%Return To Ho%' and branchcode = " & Br
        Dim before As Integer = CInt(Rows(returnLegs).Rows(0)(0))
        Dim pass As New bCommemoStockReturn
        Assert.True(pass.Pass(retAuto, Checker(), 3, 3000D, Br), pass.strError)
        Dim legs As Integer = CInt(Rows(returnLegs).Rows(0)(0))
        Assert.Equal(before + 2, legs)
        Dim again As New bCommemoStockReturn
        Assert.False(again.Pass(retAuto, Checker(), 3, 3000D, Br))
        Assert.Equal(legs, CInt(Rows(returnLegs).Rows(0)(0)))
    End Sub

    ' A capital note bidder added for an account that already has a bidder row: the new row is stored
    ' with its own status beside the first.
    <Fact>
    Public Sub ASecondBidderRowForAnAccountIsStoredWithItsStatus()
        Client.Run(AddressOf BidderScenario)
    End Sub

    Private Shared Sub BidderScenario()
        Const acno As Double = 1031001003199
        Assert.True(New bCapitalBidderMst With {.Acno = acno, .Status = 1}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim second As New bCapitalBidderMst With {.Acno = acno, .Status = 3}
        Assert.True(second.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal(3, second.Status)
        Dim stored As DataTable = Rows("select Status from CapitalBidderMst where Acno = " & acno & " order by Auto")
        Call New Db().Execute("delete from CapitalBidderMst where Acno = " & acno)
        Assert.Equal({1, 3}, stored.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("Status"))).ToArray())
    End Sub

    ' Two lots of a script bought by a customer, saved one after the other by the same object: both
    ' lots are stored as bought.
    <Fact>
    Public Sub ASecondLotSavedByTheSameObjectIsStoredBesideTheFirst()
        Client.Run(AddressOf ScriptLotsScenario)
    End Sub

    Private Shared Sub ScriptLotsScenario()
        Dim cust As Integer = 1 + CInt(Rows("select coalesce(max(CustomerCode), 31000) from CustScriptBalanceMst").Rows(0)(0))
        Dim lot As New bCustScriptBalanceMst With {.PISAuto = 1, .CustomerCode = cust, .TrnDate = WorkingDate, .ScriptCode = "J31SCRIPT",
            .Qty = 100, .PurchaseRate = 20D, .Balance = 100}
        Assert.True(lot.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        lot.PISAuto = 2 : lot.Qty = 80 : lot.PurchaseRate = 25D : lot.Balance = 80
        Assert.True(lot.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim lots As DataTable = Rows("select PISAuto, Qty, Balance from CustScriptBalanceMst where CustomerCode = " & cust & " order by PISAuto")
        Assert.Equal({"1:100:100", "2:80:80"}, lots.Rows.Cast(Of DataRow).Select(Function(r) r(0) & ":" & r(1) & ":" & CInt(r(2))).ToArray())
    End Sub

    ' A broker's last commission date, and nothing else, edited and saved: the change is logged with
    ' its old and new dates.
    <Fact>
    Public Sub ABrokersLastCommissionDateChangeIsLogged()
        Client.Run(AddressOf BrokerScenario)
    End Sub

    Private Shared Sub BrokerScenario()
        Dim code As Object = Rows("select code from BrokerMaster where descr = 'J31 BROKER'").Rows.Cast(Of DataRow).Select(Function(r) r(0)).FirstOrDefault()
        If code Is Nothing Then
            Dim added As New bBrokerMaster With {.Descr = "J31 BROKER", .BrokerType = 1, .LastCommApplDate = #11/30/2026#, .Operator_Renamed = 1}
            Assert.True(added.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            code = Rows("select code from BrokerMaster where descr = 'J31 BROKER'").Rows(0)(0)
        End If
        Dim broker As New bBrokerMaster
        Assert.True(broker.GetRecord(CInt(code)))
        Dim oldDate As Date = CDate(broker.LastCommApplDate)
        Dim newDate As Date = If(oldDate = #11/30/2026#, #12/14/2026#, #11/30/2026#)
        broker.LastCommApplDate = newDate : broker.Operator_Renamed = 1 : broker.NodeId = 3
        Assert.True(broker.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim logged As DataTable = Rows("select OldValue, NewValue from ChangeHistory where FirstCode = " & CInt(code) &
            " and NewDesc like 'New LastCommApplDate%' and NewValue = '" & newDate.ToString("dd/MM/yyyy") & "'")
        Assert.Contains(oldDate.ToString("dd/MM/yyyy"), logged.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("OldValue"))))
    End Sub

End Class
