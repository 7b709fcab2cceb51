Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J08 cash counter, run as the client runs it on the SQL Server stand-in with the database folder's
' starting data (branch 1001 working on 14-Dec-2026): a teller user at a terminal, the teller's INR
' account passed and the drawer opened with notes; a cash deposit of 1000 (two notes of 500) and a
' withdrawal of 500 (five notes of 100) on an SB account, each diverted and passed by a supervisor;
' the drawer's notes and totals and the account's balance read back; then a withdrawal of 200 by token
' (the officer's voucher passed, paid by the teller) and one over the balance, refused at passing.
Public Class CashJobTests

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Const TellerGL As Double = 9999001000801

    <Fact>
    Public Sub ACashierOpenedWithNotesTakesADepositAndPaysAWithdrawal()
        Client.Run(AddressOf CashScenario)
    End Sub

    Private Shared Sub CashScenario()
        CreatePostingProcedures()
        SetPassingLimit(9, 100000D)
        Dim terminal As Short
        Dim teller As Integer = OpenTeller("j08cash", terminal)
        ' Under Mono an OleDb object left to the collector ends the client process.
        GC.Collect() : GC.WaitForPendingFinalizers()
        Dim drawer As New bCashier With {.UserId = teller, .TellerCurrency = "INR"}
        Assert.True(drawer.IsValidCashier(1001, terminal, EnumClass.eReceiptPayment.AcToAcReceipt, False, "INR"), drawer.ErrorStr)
        Assert.Equal(teller, drawer.TCashierNumber)
        Assert.Equal(TellerGL, drawer.TellerGLAcno)
        Assert.Equal("INR", drawer.CurrencyCode)
        Dim before As New bCashier
        Assert.True(before.GetRecordByCurrCode(1001, "INR", teller))

        Dim sb As Double = OpenAccountAt(1001, "LATA IYER", 10, NewCustomer(1001, "LATA IYER", "MS"), teller)
        Dim dep As bCashierTransactions = CashEntry(teller, terminal, sb, EnumClass.eReceiptPayment.AcToAcReceipt, 1000D)
        dep.C500 = 2
        dep.DivertForAutho = True
        Assert.True(dep.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), dep.ErrorStr)
        Dim autho As New bCashierTransactions
        Assert.True(autho.Pass(1001, WorkingDate, dep.DailyAuto, teller, 1, 3), autho.ErrorStr)

        Dim after As New bCashier
        Assert.True(after.GetRecordByCurrCode(1001, "INR", teller))
        Assert.Equal(before.C500 + 2, after.C500)
        Assert.Equal(before.Credit + 1000D, after.Credit)
        Assert.Equal(before.ClosingBalance + 1000D, after.ClosingBalance)
        ' A reject of the passed deposit fails at its passed voucher, and so does a second try: the drawer
        ' keeps the notes.
        For i As Integer = 1 To 2
            Assert.False(New bCashierTransactions().Reject(1001, WorkingDate, dep.DailyAuto, dep.Auto, 1, 3))
        Next
        Dim kept As New bCashier
        Assert.True(kept.GetRecordByCurrCode(1001, "INR", teller))
        Assert.Equal(after.C500, kept.C500)
        Dim ac As New bAccounts
        Assert.True(ac.GetRecord(sb))
        Assert.Equal(1000D, ac.AccountMaster.ClearBalance)
        ' The receipt, a cash voucher (type 1), is on the cash scroll (option 8) and in the day book.
        Dim found As Boolean = True
        Dim scroll = New clsReport5().GetTransactionScroll(found, 0, 99999, "", "", 0, 0, 0, 0, "", "ALL", "ALL", False, 0, 1000D, 1000D,
                                                          sb, sb, 0, 999999999, 8, 9999, 1, WorkingDate, 1001, "admin", 3)
        Assert.Equal("J08 CASH", CStr(Assert.Single(DirectCast(scroll.DataSource, DataTable).Rows.Cast(Of DataRow))("particulars")).Trim())
        Dim book = New clsSociety().GetDCBSubsidiaryDayBook(found, WorkingDate, sb, sb, "admin", 3, 1001, WorkingDate, 1)
        Assert.Equal(1000D, CDec(Assert.Single(DirectCast(book.DataSource, DataTable).Rows.Cast(Of DataRow))("amount")))

        ' A withdrawal of 500 in five notes of 100, passed in the same way.
        Dim wdl As bCashierTransactions = CashEntry(teller, terminal, sb, EnumClass.eReceiptPayment.AcToAcPayment, 500D)
        wdl.C100 = 5
        wdl.DivertForAutho = True
        Assert.True(wdl.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), wdl.ErrorStr)
        Assert.True(New bCashierTransactions().Pass(1001, WorkingDate, wdl.DailyAuto, teller, 1, 3))
        Dim paid As New bCashier
        Assert.True(paid.GetRecordByCurrCode(1001, "INR", teller))
        Assert.Equal(after.C100 - 5, paid.C100)
        Assert.Equal(after.Debit + 500D, paid.Debit)
        Assert.Equal(after.ClosingBalance - 500D, paid.ClosingBalance)
        Assert.True(ac.GetRecord(sb))
        Assert.Equal(500D, ac.AccountMaster.ClearBalance)

        ' A withdrawal of 200 by token 801: the officer's voucher, passed, holds the token until the
        ' teller pays it in two notes of 100 and frees it.
        Dim token As New bTokenMaster
        If Not token.GetRecord(1001, "801") Then
            token = New bTokenMaster With {.BranchCode = 1001, .Number = "801", .Description = "J08 TOKEN"}
            Assert.True(token.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), token.ErrorStr)
        End If
        Dim byToken As bDailyTransactions = Withdrawal(sb, 200D, teller, "801")
        Assert.False(New bDailyTransactions().IsValidTokenForTrn(1001, "801"))
        Dim officer As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(officer.PassTrn(1001, byToken.TrnAuto, EnumClass.AuthoIDEnum.Authorisation1), officer.ErrorStr)
        Dim pay As bCashierTransactions = CashEntry(teller, terminal, sb, EnumClass.eReceiptPayment.AcToAcPayment, 200D)
        pay.TokenID = "801"
        pay.C100 = 2
        Assert.True(pay.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), pay.ErrorStr)
        Assert.True(New bDailyTransactions().IsValidTokenForTrn(1001, "801"))
        Dim tokenPaid As New bCashier
        Assert.True(tokenPaid.GetRecordByCurrCode(1001, "INR", teller))
        Assert.Equal(paid.C100 - 2, tokenPaid.C100)
        Assert.True(ac.GetRecord(sb))
        Assert.Equal(300D, ac.AccountMaster.ClearBalance)

        ' A withdrawal by token 801 rejected by the officer gives the token back.
        Dim dropped As bDailyTransactions = Withdrawal(sb, 100D, teller, "801")
        Assert.False(New bDailyTransactions().IsValidTokenForTrn(1001, "801"))
        Dim rejecter As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(rejecter.RejectTrn(1001, dropped.TrnAuto, EnumClass.DeleteSourceEnum.AuthorisationScreen), rejecter.ErrorStr)
        Assert.True(New bDailyTransactions().IsValidTokenForTrn(1001, "801"))

        ' A withdrawal of 5000 over the 300 left is not passed: the shortfall comes first.
        Dim over As bDailyTransactions = Withdrawal(sb, 5000D, teller, "")
        Dim refuse As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.False(refuse.PassTrn(1001, over.TrnAuto, EnumClass.AuthoIDEnum.Authorisation1))
        Assert.StartsWith(String.Format(refuse.GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0312"), "4700.00") & "|", refuse.ErrorStr)

        ' A reject of a cashier entry that is not on the day's file does nothing and says so.
        Assert.False(New bCashierTransactions().Reject(1001, WorkingDate, 0, -1, 1, 3))
    End Sub

    ' With teller vouchers kept (bank parameters), the teller takes a cash deposit (option 1) in the
    ' currency the branch names as base for other-currency deposits. Both settings are put back after.
    <Fact>
    Public Sub ADepositInTheBranchBaseCurrencyIsTakenWhenTellerVouchersAreKept()
        Client.Run(AddressOf BaseCurrencyDepositScenario)
    End Sub

    Private Shared Sub BaseCurrencyDepositScenario()
        CreatePostingProcedures()
        SetPassingLimit(9, 100000D)
        Dim terminal As Short
        Dim teller As Integer = OpenTeller("j08cash", terminal)
        GC.Collect() : GC.WaitForPendingFinalizers()
        Dim bank As New bBankParameters
        Assert.True(bank.GetRecord())
        Dim tellerVoucher As Short = bank.TellerGLAcEntryReqd
        bank.TellerGLAcEntryReqd = 1
        Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim branch As New bBranchMaster
        Assert.True(branch.GetRecord(1001))
        Dim baseCcy As String = branch.BaseCCyForOthCCy
        branch.BaseCCyForOthCCy = "INR"
        Assert.True(branch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Try
            Dim drawer As New bCashier With {.UserId = teller, .TellerCurrency = "INR"}
            Assert.True(drawer.IsValidCashier(1001, terminal, EnumClass.TransTypeEnum.CashDepositToOtherCurrency, False, "INR"), drawer.ErrorStr)
        Finally
            bank = New bBankParameters
            Assert.True(bank.GetRecord())
            bank.TellerGLAcEntryReqd = tellerVoucher
            Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
            branch = New bBranchMaster
            Assert.True(branch.GetRecord(1001))
            branch.BaseCCyForOthCCy = baseCcy
            Assert.True(branch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End Try
    End Sub

    ' The officer's cash withdrawal voucher on the account, with the customer's token.
    Private Shared Function Withdrawal(ByVal acno As Double, ByVal amount As Decimal, ByVal teller As Integer, ByVal token As String) As bDailyTransactions
        Dim v As New bDailyTransactions With {.TrnProcessType = EnumClass.TransProcessEnum.Entry, .BranchCode = 1001, .TrnDate = WorkingDate,
            .AcNo = acno, .CrDr = EnumClass.TransactionNatureEnum.CashDebit, .Amount = amount, .TrnType = EnumClass.TransactionTypeEnum.CASH,
            .VoucherType = EnumClass.VoucherTypesEnum.DebitVoucher, .VoucherTakenFrom = EnumClass.ModuleTypesEnum.CASHIERMODULE,
            .CurrencyCode = "INR", .CurrencyRate = 1, .CurrencyAmount = amount, .Particulars = "J08 TOKEN", .TokenID = token,
            .OperatorID = teller, .EntryNode = 3}
        Assert.True(v.InsertUpdateRecord(), v.ErrorStr)
        Return v
    End Function

    <Fact>
    Public Sub J03_ACurrencyConversionIsTakenInDollarsAndPaidInRupees()
        Client.Run(AddressOf ConversionScenario)
    End Sub

    ' J03: the teller takes 100 US dollars (cashier option 14, the conversion voucher filled with the
    ' rate) and pays out the 8300 rupees (option 15, the conversion settled); each leg posts a voucher
    ' to its currency's nostro head, and the nostro and teller heads move; then 100 dollars of an auction
    ' bid taken out of the vault (option 18). The teller voucher the bank parameters ask for is set for the
    ' scenario and put back after it.
    Private Shared Sub ConversionScenario()
        CreatePostingProcedures()
        SetPassingLimit(9, 100000D)
        Dim terminal As Short
        Dim teller As Integer = OpenTeller("j08cash", terminal)
        OpenHead(UsdNostro, "J03 NOSTRO USD")
        OpenHead(InrNostro, "J03 NOSTRO INR")
        OpenHead(UsdTellerGL, "J03 TELLER USD", 1001, EnumClass.eAccountNature.ccTellerType)
        For Each c In {New With {.Code = "USD", .Nostro = UsdNostro}, New With {.Code = "INR", .Nostro = InrNostro}}
            Dim cur As New bCurrency
            If Not cur.GetRecord(c.Code) Then
                cur = New bCurrency With {.Code = c.Code, .NumCode = 840S, .Name = "US DOLLAR", .ShortName = c.Code, .FracName = "CENTS",
                    .InterestDays = 360, .IsLive = 1, .RateRoundOff = 0.01D, .NotRate = 83D, .BuyingRate = 83D, .SellingRate = 84D}
                Assert.True(cur.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
                Assert.True(cur.GetRecord(c.Code))
            End If
            If cur.NostroGLAcno <> c.Nostro Then
                cur.NostroGLAcno = c.Nostro
                Assert.True(cur.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
            End If
        Next
        Dim ca As New bCashierAccounts
        If Not ca.GetRecord(1001, teller, "USD") Then
            ca = New bCashierAccounts With {.BranchCode = 1001, .CashierId = teller, .CurrencyCode = "USD", .TellerGLAcNo = CLng(UsdTellerGL), .EntryOpr = 1, .EntryNode = 3}
            Assert.True(ca.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            ca.EntrySupervisor = 1
            Assert.True(ca.Pass(1001, teller, "USD"))
        End If

        Dim bank As New bBankParameters
        Assert.True(bank.GetRecord())
        Dim tellerVoucher As Short = bank.TellerGLAcEntryReqd
        bank.TellerGLAcEntryReqd = 1
        Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim heads As Double() = {UsdNostro, UsdTellerGL, InrNostro, TellerGL}
        Dim was As Decimal() = heads.Select(Function(h) Balance(h, True)).ToArray()
        Try
            Dim take As bCashierTransactions = Counter(teller, terminal, 14, "USD", 100D)
            take.C100 = 1
            take.MyTrnCurrConvObj = New bTrnCurrencyConversion With {.BranchCode = 1001, .TrnDate = WorkingDate, .Amount = 100D, .CurrencyCode = "USD",
                .CurrencyAmount = 100D, .CurrencyRate = 83D, .ToCurrencyCode = "INR", .ToCurrencyRate = 1D, .ConvertRate = 83D, .ConvertAmount = 8300D,
                .OperatorID = teller, .EntryNode = terminal, .Particulars = "J03 CONVERSION"}
            Assert.True(take.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), take.ErrorStr)
            Dim conv As New bTrnCurrencyConversion
            Assert.True(conv.GetRecordByReceiptCashierAuto(take.Auto, WorkingDate, 1001))
            Assert.Equal(8300D, conv.ConvertAmount)
            Assert.Equal(0S, conv.PaymentDone)

            Dim pay As bCashierTransactions = Counter(teller, terminal, 15, "INR", 8300D)
            pay.C500 = 16 : pay.C100 = 3
            pay.MyTrnCurrConvObj = conv
            Assert.True(pay.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), pay.ErrorStr)
            Dim settled As New bTrnCurrencyConversion
            Assert.True(settled.GetRecordByPaymentCashierAuto(pay.Auto, WorkingDate, 1001))
            Assert.Equal(1S, settled.PaymentDone)
            Assert.Equal(conv.AutoID, settled.AutoID)

            ' Each leg's voucher on its nostro head, in its own currency.
            For Each leg In {New With {.Cash = take, .Acno = UsdNostro, .Currency = "USD", .Amount = 100D},
                             New With {.Cash = pay, .Acno = InrNostro, .Currency = "INR", .Amount = 8300D}}
                Dim v As New bDailyTransactions
                Assert.True(v.GetRecord(1001, WorkingDate, leg.Cash.DailyAuto, Nothing, Nothing))
                Assert.Equal(leg.Acno, v.AcNo)
                Assert.Equal(leg.Currency, v.CurrencyCode)
                Assert.Equal(leg.Amount, v.Amount)
            Next
            ' The legs, passed as they go in, move their heads: the dollar nostro credited and the dollar teller
            ' head debited with the 100 taken, the rupee nostro debited and the rupee teller head credited with the 8300 paid.
            Assert.Equal({was(0) + 100D, was(1) - 100D, was(2) - 8300D, was(3) + 8300D}, heads.Select(Function(h) Balance(h, True)).ToArray())

            ' 100 dollars of a selected auction bid taken out of the vault (option 18): the auction head
            ' is credited and the dollar teller head debited.
            OpenHead(UsdAuction, "J03 AUCTION USD")
            Dim usd As New bCurrency
            Assert.True(usd.GetRecord("USD"))
            If usd.AuctionGLAcNo <> UsdAuction Then
                usd.AuctionGLAcNo = UsdAuction
                Assert.True(usd.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
            End If
            Dim bid As New bTrnSelectedBid With {.AuctionDate = WorkingDate, .AuctionNumber = 3, .LicenseNumber = "J03 LICENCE", .Amount = 100, .Rate = 83, .BranchCode = 1001}
            Assert.True(bid.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim auction0 As Decimal = Balance(UsdAuction, True), teller0 As Decimal = Balance(UsdTellerGL, True)
            Dim auction As bCashierTransactions = Counter(teller, terminal, 18, "USD", 100D)
            auction.C100 = 1
            auction.MYTrnSelectedBidObj = bid
            Assert.True(auction.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), auction.ErrorStr)
            Assert.Equal({auction0 + 100D, teller0 - 100D}, {Balance(UsdAuction, True), Balance(UsdTellerGL, True)})
        Finally
            bank = New bBankParameters
            Assert.True(bank.GetRecord())
            bank.TellerGLAcEntryReqd = tellerVoucher
            Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End Try
    End Sub

    Private Const UsdNostro As Double = 9999001000301, InrNostro As Double = 9999001000302, UsdTellerGL As Double = 9999001000303, UsdAuction As Double = 9999001000304

    ' A counter entry of the teller in a currency, as the client fills it for an option without an account.
    Private Shared Function Counter(ByVal teller As Integer, ByVal terminal As Short, ByVal optionId As Short, ByVal currency As String, ByVal amount As Decimal) As bCashierTransactions
        Return New bCashierTransactions With {.BranchCode = 1001, .TrnDate = WorkingDate, .CashierNumber = CShort(teller), .CashierID = CShort(teller),
            .EntryNode = terminal, .OptionId = optionId, .Amount = amount, .CurrencyCode = currency,
            .CrDr = If(optionId = 14, EnumClass.TransactionNatureEnum.ClearingCredit, EnumClass.TransactionNatureEnum.CashDebit)}
    End Function

    ' A branch's teller that has no drawer yet is listed, with cashier code 0.
    <Fact>
    Public Sub TheCashierListNamesATellerWithoutADrawer()
        Client.Run(AddressOf CashierListScenario)
    End Sub

    Private Shared Sub CashierListScenario()
        Dim user As New bUsers
        If Not user.GetRecordbyAlphacode("j08new") Then
            user = New bUsers With {.AlphaCode = "j08new", .Name = "J08 NEW TELLER", .BranchCode = 1001, .LogInBranch = 1001,
                .PassingLevel = 9, .CashierType = 3, .ChangeFrequency = 30, .CreatedBy = 1}
            Assert.True(user.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), user.ErrorStr)
            Assert.True(user.GetRecordbyAlphacode("j08new"))
        End If
        Dim listed = New bCashier().GetListByCurruency(1001, "INR").Rows.Cast(Of DataRow)
        Assert.Contains(listed, Function(r) CInt(r("code")) = user.code AndAlso CInt(r("CashierCode")) = 0)
    End Sub

    ' A teller (cashier type 3: receipts and payments) at its terminal, the teller's INR account passed
    ' and the drawer opened with 10 notes of 100; all entered once and re-used.
    Friend Shared Function OpenTeller(ByVal alpha As String, ByRef terminal As Short) As Integer
        Dim branch As New bBranchMaster
        Assert.True(branch.GetRecord(1001))
        If branch.CashierWindowOption <> EnumClass.CashierWindowEnumClass.LivewithCashReg Then
            branch.CashierWindowOption = EnumClass.CashierWindowEnumClass.LivewithCashReg
            Assert.True(branch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
        OpenHead(TellerGL, "J08 TELLER CASH", 1001, EnumClass.eAccountNature.ccTellerType)

        Dim user As New bUsers
        If Not user.GetRecordbyAlphacode(alpha) Then
            user = New bUsers With {.AlphaCode = alpha, .Name = "J08 TELLER", .BranchCode = 1001, .LogInBranch = 1001,
                .PassingLevel = 9, .CashierType = 3, .ChangeFrequency = 30, .CreatedBy = 1}
            Assert.True(user.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), user.ErrorStr)
            user.AuthorisedBy = 1
            Assert.True(user.Pass(1001))
            Assert.True(user.GetRecordbyAlphacode(alpha))
        End If
        Dim teller As Integer = user.code

        ' The client's terminal, found or entered by its node address.
        terminal = New bTerminals().GetTerminalNo("J08-COUNTER", 1001, teller)
        Assert.NotEqual(0S, terminal)

        Dim ca As New bCashierAccounts
        If Not ca.GetRecord(1001, teller, "INR") Then
            ca = New bCashierAccounts With {.BranchCode = 1001, .CashierId = teller, .CurrencyCode = "INR", .TellerGLAcNo = CLng(TellerGL), .EntryOpr = 1, .EntryNode = 3}
            Assert.True(ca.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            ca.EntrySupervisor = 1
            Assert.True(ca.Pass(1001, teller, "INR"))
        End If

        Dim drawer As New bCashier
        If Not drawer.GetRecordByCurrCode(1001, "INR", teller) Then
            drawer = New bCashier With {.BranchCode = 1001, .Code = teller, .CurrencyCode = "INR",
                .OpeningBalance = 1000D, .ClosingBalance = 1000D, .C100 = 10}
            Assert.True(drawer.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Return teller
    End Function



    ' A cash receipt (option 1) or payment (option 2) at the teller's counter with its daily voucher,
    ' as the client fills them after the account check.
    Friend Shared Function CashEntry(ByVal teller As Integer, ByVal terminal As Short, ByVal acno As Double,
                                      ByVal optionId As EnumClass.eReceiptPayment, ByVal amount As Decimal) As bCashierTransactions
        ' The voucher is a cash credit (1) or cash debit (4); the drawer reads receipts and payments under
        ' the names this class compares with.
        Dim receipt As Boolean = optionId = EnumClass.eReceiptPayment.AcToAcReceipt
        Dim crdr As Short = If(receipt, EnumClass.TransactionNatureEnum.CashCredit, EnumClass.TransactionNatureEnum.CashDebit)
        Dim t As New bCashierTransactions With {.BranchCode = 1001, .TrnDate = WorkingDate, .CashierNumber = CShort(teller),
            .CashierID = CShort(teller), .EntryNode = terminal, .OptionId = optionId, .AcNo = acno,
            .CrDr = If(receipt, EnumClass.TransactionNatureEnum.ClearingCredit, EnumClass.TransactionNatureEnum.CashDebit),
            .Amount = amount, .CurrencyCode = "INR", .TrnSubOption = bCashierTransactions.CashierTrnSubOptionEnum.cshCrGeneral}
        Assert.True(t.IsValidAccount(acno, CShort(optionId)), t.ErrorStr)
        With t.MyDailyTrn
            .AcNo = acno : .BranchCode = 1001 : .TrnDate = WorkingDate : .CrDr = crdr : .Amount = amount
            .TrnType = EnumClass.TransactionTypeEnum.CASH : .VoucherType = t.VoucherType
            .VoucherTakenFrom = EnumClass.ModuleTypesEnum.CASHIERMODULE : .CurrencyCode = "INR" : .CurrencyRate = 1
            .CurrencyAmount = amount : .Particulars = "J08 CASH" : .OperatorID = teller : .EntryNode = terminal
        End With
        Return t
    End Function


End Class
