Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J28 cards and delivery channels, run as the client runs it on the SQL Server stand-in (branch 1001
' working on 14-Dec-2026): the bank-wide channel rights (entered once, other-account transfers up to
' 50000 at level 2); two customers with an SB account each ask for a debit card, the request is
' authorised, the card bureau's answer entered and passed (the card is issued); each account gets
' ATM and internet rights with a transfer limit within or over the bank's, and an internet-banking
' user with its limits; a customer's channel login, checked by user id and password.
Public Class CardJobTests

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Const NewCard As Integer = 100
    Private Const Institution As Long = 2801

    <Fact>
    Public Sub DebitCardsAreIssuedAndChannelLimitsFollowTheBanks()
        Client.Run(AddressOf CardScenario)
    End Sub

    Private Shared Sub CardScenario()
        Dim checker As Integer = ClientSetup.Checker()
        Dim ho As New bDelCnlHoRights
        If Not ho.GetRecord() Then
            ho.ATM = 1 : ho.eBanking = 1 : ho.Trn2OtherAcs = 1 : ho.Trn2OtherLimit = 50000D : ho.Trn2OtherLevel = 2
            Assert.True(ho.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If

        For Each limit As Decimal In {20000D, 80000D}
            Dim name As String = If(limit < 50000D, "ANIL VERMA", "REKHA PILLAI")
            Dim cust As Integer = NewCustomer(1001, name)
            Dim acno As Long = CLng(OpenAccountAt(1001, name, 10, cust, checker))

            ' The card request, entered and authorised.
            Dim req As New bCustomerCardRequest With {.BranchCode = 1001, .CustNo = cust, .AcNo = acno, .RecordDate = WorkingDate,
                .InstitutionNumber = Institution, .EmbossLine1 = name, .CardProdStatus = NewCard, .OperatorId = 1, .EntryTime = WorkingDate, .EntryNode = 3}
            Assert.True(req.InsertUpdateRecord(EnumClass.DataUpdateEnum.InsertUpdate))
            req.Authorised = 1 : req.Supervisor = checker : req.AuthoNode = 3 : req.AuthorisedTime = WorkingDate
            Assert.True(req.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
            ' The authorised new-card request goes into the file for the card bureau.
            Dim file As DataTable = New bCustomerCardRequest().GetListForFileGenerate(1001, WorkingDate, WorkingDate, cust, cust, req.Auto_Renamed, req.Auto_Renamed, 0)
            Assert.Equal(1, file.Rows.Count)
            Assert.Equal(CDbl(acno), CDbl(file.Rows(0)("AcNo")))

            ' The bureau's answer names the card; passing it issues the card on the account.
            Dim cardNo As Decimal = 4000000000000000D + acno
            Dim resp As New bCustomerCardResponse With {.RecordDate = WorkingDate, .AccountNumber = acno, .BankAcNo = acno, .CardNumber = cardNo,
                .EmbossLine1 = name, .ExpiryDate = WorkingDate.AddYears(5), .InstitutionNumber = Institution, .CardEvent = NewCard,
                .IDNumber = req.Auto_Renamed, .OperatorId = 1, .EntryTime = WorkingDate, .EntryNode = 3}
            Assert.True(resp.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim own As New bCustomerCardResponse
            Assert.False(own.PassReject(EnumClass.TransactionPassRejectEnum.Pass, resp.Auto_Renamed, 1, 3))
            Assert.Equal(own.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0026") & "|", own.ErrorStr)
            Dim pass As New bCustomerCardResponse
            Assert.True(pass.PassReject(EnumClass.TransactionPassRejectEnum.Pass, resp.Auto_Renamed, checker, 3), pass.ErrorStr)
            Dim card As New bCustomerCards
            Assert.True(card.GetRecord(cardNo, acno))
            Assert.Equal(acno, card.AcNo)
            Assert.Equal(NewCard, card.CardProdStatus)
            Assert.Equal(1S, card.RespAuthorised)

            ' ATM and internet rights; the transfer limit granted is the account's, capped by the bank's.
            Dim rights As New bDeliveryChannelRights With {.CustNo = cust, .Acno = acno, .ATM = 1, .eBanking = 1,
                .Trn2OtherAcs = 1, .Trn2OtherLimit = limit, .Trn2OtherLevel = 1}
            Assert.True(rights.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim granted As Decimal, level As Short
            Dim check As New bDeliveryChannelRights
            Assert.True(check.GetLimits(EnumClass.eDeliveryChannels.DelChnlATM, EnumClass.eDeliveryChnlOpts.TRN2OTHER, acno, 1, granted, level))
            Assert.Equal(Math.Min(limit, 50000D), granted)
            Assert.Equal(1S, level)
            If limit > 50000D Then
                Assert.Equal("|" & check.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0475"), check.WarningStr)
            Else
                Assert.Equal("", check.WarningStr)
            End If

            ' The internet-banking user and its limits on the account.
            Dim userId As String = "J28U" & cust
            Dim ib As New bIBUserMaster With {.UserId = userId, .CustID = cust, .AcNo = CStr(acno), .BranchCode = "1001", .Name = name,
                .UsrType = "P", .IsActive = "1", .PrimUser = "1", .EntryOperator = 1, .EntryDateTime = WorkingDate}
            Assert.True(ib.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim lim As New bIBTrnLmtMaster With {.UserId = userId, .AcNo = CStr(acno), .TrnLimit1 = granted, .DayLimit1 = granted, .MonthLimit1 = granted * 10}
            Assert.True(lim.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim user As New bIBUserMaster
            Assert.True(user.GetRecord(userId))
            Assert.Equal(name, user.Name)
            Dim read As New bIBTrnLmtMaster
            Assert.True(read.GetRecord(userId, CStr(acno)))
            Assert.Equal(granted, read.DayLimit1)
        Next
    End Sub

    ' A balance enquiry through the ATM on an FD account (base type 6) with deposits of 10000 and 5000
    ' gives their sum as the clear balance, with the account's name.
    <Fact>
    Public Sub ABalanceEnquiryOnAnFDAccountGivesItsDepositsTogether()
        Client.Run(AddressOf FdBalanceScenario)
    End Sub

    Private Shared Sub FdBalanceScenario()
        Dim ho As New bDelCnlHoRights
        If Not ho.GetRecord() Then
            ho.ATM = 1 : ho.eBanking = 1 : ho.Trn2OtherAcs = 1 : ho.Trn2OtherLimit = 50000D : ho.Trn2OtherLevel = 2
            Assert.True(ho.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Dim cust As Integer = NewCustomer(1001, "MEERA NAIR", "MS")
        Dim fd As Double = OpenAccountAt(1001, "MEERA NAIR", 20, cust, ClientSetup.Checker(), True)
        For Each amount As Decimal In {10000D, 5000D}
            Dim dm As New bDepositMaster With {.BranchCode = 1001, .Acno = fd, .Scheme = 20, .DepositAmount = amount, .DepositDate = WorkingDate,
                .DateOfDeposit = WorkingDate, .PeriodMonth = 12, .Status = EnumClass.AccountStatusEnum.OpenAccount,
                .InterestRate = 7.5D, .MaturityDate = WorkingDate.AddMonths(12), .InterestIndicator = 2, .MaturityAmount = amount * 1.075D}
            Assert.True(dm.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Next
        Assert.True(New bDeliveryChannelRights With {.CustNo = cust, .Acno = fd, .ATM = 1}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim clear, clg, dp, shCr, shDr, wFund, net, limit As Decimal
        Dim sanc As Object = Nothing, renew As Object = Nothing, name As Object = Nothing
        Dim enquiry As New bDeliveryChennels
        Assert.True(enquiry.GetBalance(EnumClass.eDeliveryChannels.DelChnlATM, 0, fd, clear, clg, dp, shCr, shDr, wFund, net, limit, sanc, renew, name), enquiry.ErrorStr)
        Assert.Equal(15000D, clear)
        Assert.Equal("MEERA NAIR", CStr(name))
    End Sub

    ' Two mobile providers added one after the other from the same screen object: each is stored with
    ' its own name, and the first is renamed from a fresh screen.
    <Fact>
    Public Sub ASecondProviderAddedFromTheSameScreenLeavesTheFirstAsItWas()
        Client.Run(AddressOf ProviderScenario)
    End Sub

    Private Shared Sub ProviderScenario()
        Dim screen As New bCellProviderMaster With {.Descr = "J28 FIRST NET", .Operator_Renamed = 1, .NodeId = 3}
        Assert.True(screen.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim first As Short = screen.Code
        screen.Descr = "J28 SECOND NET"
        Assert.True(screen.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim second As Short = screen.Code
        ' The first renamed from a fresh screen that sets its code and the new name keeps the new name.
        Assert.True(New bCellProviderMaster With {.Code = first, .Descr = "J28 FIRST NET 4G", .Operator_Renamed = 1, .NodeId = 3}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim stored As DataTable = Rows("select Code, Descr from CellProviderMaster where Code in (" & first & ", " & second & ") order by Code")
        Call New Db().Execute("delete from CellProviderMaster where Code in (" & first & ", " & second & ")")
        Assert.Equal({"J28 FIRST NET 4G", "J28 SECOND NET"}, stored.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Descr"))).ToArray())
    End Sub

    <Fact>
    Public Sub AChannelLoginNeedsTheCustomersUserIdAndPassword()
        Client.Run(AddressOf LoginScenario)
    End Sub

    ' A customer with only the first-level channel login set up (the other two levels left empty) logs
    ' in with it at level 1; a login with an empty user id and an empty password is refused.
    Private Shared Sub LoginScenario()
        Dim cust As Integer = NewCustomer(1001, "SUNIL RAO")
        Dim logins As New bCustomerDelChnls With {.Code = cust, .ActivationDate = WorkingDate, .Level1 = "SUNIL", .Password1 = "S1234",
            .AccessDate1 = DBNull.Value, .AccessDate2 = DBNull.Value, .AccessDate3 = DBNull.Value}
        Assert.True(logins.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim custId As Short = CShort(cust), level As Short, br As Integer
        Dim ok As New bDeliveryChannelRights
        Assert.True(ok.CheckUser(EnumClass.eDeliveryChannels.DelChnlATM, custId, 0, "SUNIL", "S1234", level, br), ok.ErrorStr)
        Assert.Equal(1S, level)
        Assert.Equal(1001, br)
        level = 0
        Dim blank As New bDeliveryChannelRights
        Assert.False(blank.CheckUser(EnumClass.eDeliveryChannels.DelChnlATM, custId, 0, "", "", level, br))
        Assert.Equal(0S, level)
        Assert.Equal(blank.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0471"), blank.ErrorStr)
    End Sub

    ' A mobile-channel credit card with 10000 of credit: a purchase of 12000 is refused, and refused
    ' again when the same screen saves it a second time; the card's limits stay as they were.
    <Fact>
    Public Sub APurchaseAboveTheCardsCreditIsRefusedEachTimeItIsSaved()
        Client.Run(AddressOf CreditCardScenario)
    End Sub

    Private Shared Sub CreditCardScenario()
        Dim cardNo As Decimal = CDec("52" & Now.ToString("MMddHHmmssfff"))
        Dim card As New bGPRSCreditCardMaster With {.BranchCode = 1001, .CustNo = 1, .CardType = 1, .CardNumber = cardNo, .Currency = "INR",
            .CreditLimit = 10000D, .AvailableCreditLimit = 10000D, .CashLimit = 2000D, .AvailableCashLimit = 2000D,
            .ActivationDate = WorkingDate, .ExpiryDate = WorkingDate.AddYears(3), .PaymentDueDate = WorkingDate.AddMonths(1)}
        Assert.True(card.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim purchase As New bGPRSCreditCardTrn With {.CardNo = cardNo, .TrnDate = WorkingDate, .CRDR = 6, .Amount = 12000D, .Particulars = "J28 PURCHASE"}
        Assert.False(purchase.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal("Available Credit Limit is 10000.00", purchase.ErrorStr)
        Assert.False(purchase.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim back As New bGPRSCreditCardMaster
        Assert.True(back.GetRecordByCardNo(cardNo))
        Assert.Equal(10000D, back.AvailableCreditLimit)
        Assert.Empty(Rows("select Auto from GPRSCreditCardTrn where CardNumber = '" & cardNo & "'").Rows)
    End Sub

End Class
