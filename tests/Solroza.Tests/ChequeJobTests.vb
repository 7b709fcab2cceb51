Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J10 cheque books, run as the client runs them on the SQL Server stand-in: two 25-leaf books of a new
' series taken into HO stock (branch 9999), despatched to branch 1001, passed, received and passed at the
' branch; the first issued from branch stock to an SB account and passed; a leaf paid, a leaf stopped, one
' stopped through a delivery channel.
Public Class ChequeJobTests

    Private Const Series As String = "J10"
    Private Const Head As Double = 9999001001001

    <Fact>
    Public Sub BooksGoFromHOStockToTheBranch()
        Client.Run(AddressOf StockScenario)
    End Sub

    Private Shared Sub StockScenario()
        Dim supervisor As Integer = Checker()
        ' Each run takes two new books after those of earlier runs.
        Dim start As Integer = New dChequeBookStockTrnHO().GetRecord(0, "select * from chequebookstocktrnho where series='" & Series & "'").Rows.Count * 25 + 1
        For i As Integer = 0 To 1
            Dim stockBook As New bChequeBookStockTrnHO With {.Pages = 25, .Series = Series, .StartPage = start + i * 25, .CurrencyCode = "INR"}
            Assert.True(stockBook.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Next

        Dim summary As New bChequeBookSummary
        summary.GetRecord(1001)
        Dim held As Integer = summary.Pages25
        Dim despatch As New bChequeBookStockTrnHO With {.BranchCode = 1001, .Pages = 25, .Series = Series, .StartPage = start,
            .lngNoOfBooks = 2, .CurrencyCode = "INR", .DispatchThru = "COURIER", .lngUserID = 1}
        Assert.True(despatch.IsValidIssueToBranchMain(), despatch.ErrorStr)
        Assert.True(despatch.IsValidIssueToBranchDtl(), despatch.ErrorStr)
        Assert.True(despatch.MakeBranchQueueTrn())
        Dim queue As Integer = QueueAuto(despatch.GetListForDespatchAutho(), start)
        Assert.True(despatch.PassRejectDespatch(queue, 1, EnumClass.TransactionPassRejectEnum.Pass))

        ' The same books can't be despatched twice.
        Dim again As New bChequeBookStockTrnHO With {.BranchCode = 1001, .Pages = 25, .Series = Series, .StartPage = start,
            .lngNoOfBooks = 2, .CurrencyCode = "INR"}
        Assert.False(again.IsValidIssueToBranchDtl())
        Assert.Equal(again.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0277") & "|" &
                     again.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0278") & "|", again.ErrorStr)

        Dim inward As New bBranchInwardChqTrn
        Assert.Equal(queue, QueueAuto(inward.GetListToMarkReceived(1001), start))
        Assert.True(inward.MarkAsReceived(queue, 1))
        Assert.True(inward.PassRejectForMarkReceived(queue, supervisor, EnumClass.TransactionPassRejectEnum.Pass))
        Assert.True(summary.GetRecord(1001))
        Assert.Equal(held + 2, summary.Pages25)
        Dim stock As DataTable = New bChequeBookStockTrnBr().GetAvailableSeriesForIssue(1001, 25, 0, "INR")
        Assert.Single(stock.Select("series='" & Series & "'"))

        ' The first book goes to a new SB account, marked by the maker and passed by a checker (its charge
        ' head is found by the branch's grade, which SetPassingLimit gives the branch).
        SetPassingLimit(9, 100000D)
        ChequeBooksForSb()
        Dim custNo As Integer = NewCustomer(1001, "MEERA NAIR")
        Dim acno As Double = OpenAccountAt(1001, "MEERA NAIR", 10, custNo, supervisor)
        Dim issue As New bChequeBookStockTrnBr With {.BranchCode = 1001, .Acno = acno, .CustCode = custNo, .Pages = 25, .Series = Series,
            .StartPage = start, .lngNoOfBooks = 1, .CurrencyCode = "INR", .lngUserID = 1, .DispatchThru = "BY HAND"}
        Assert.True(issue.MarkChequeBookForCustomer(False), issue.ErrorStr)
        Dim request() As DataRow = issue.GetListForCustomerDespatchAutho(1001, 0).Select("acno=" & acno)
        Assert.Single(request)
        Assert.True(issue.PassRejectForCustomerDespatch(CInt(request(0)("auto")), supervisor, False, EnumClass.TransactionPassRejectEnum.Pass), issue.ErrorStr)

        Dim book As New bChequeBook
        Assert.True(book.GetRecordForTransaction(1001, acno, start + 24, Series))
        Assert.Equal(start, book.ChequeNumber)
        Assert.Equal(1S, book.Authorised)
        Assert.Equal(New String("0"c, 25), book.PaidInd)
        Assert.True(book.IsValidChequeNumber(acno, start, 1001, Series, False), book.ErrorStr)

        ' Leaf 1 paid by a transfer withdrawal that quotes it (J07: the account is funded from a GL head
        ' first, each batch passed), leaf 2 stopped; a number outside the book is not found.
        CreatePostingProcedures()
        OpenHead(Head, "J10 CHEQUE PAYMENTS")
        Transfer(Head, acno, 1000D, 0)
        Transfer(acno, Head, 400D, start)
        Assert.True(book.GetRecordForTransaction(1001, acno, start, Series))
        Assert.Equal("1" & New String("0"c, 24), book.PaidInd)
        ' The passed debit's particulars corrected (a modify of a passed entry marks its leaf again and updates
        ' the leaf's paid row rather than adding one).
        Dim paidDr As New bDailyTransactions
        Assert.True(paidDr.GetRecord(1001, #12/14/2026#, CInt(Rows("select auto from dailytransactions where acno = " & acno & " and chequenumber = " & start).Rows(0)(0)), Nothing, Nothing))
        paidDr.TrnProcessType = EnumClass.TransProcessEnum.Modification : paidDr.Particulars = "J10 CHEQUE 1"
        Assert.True(paidDr.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update), paidDr.ErrorStr)
        Dim paid As New bChequePaid
        Assert.True(paid.GetRecord(acno, start, Series))
        Assert.Equal(400D, paid.Amount)
        Assert.True(book.ChequeStatusMarking(1, acno, start + 1, Series))
        Dim check As New bChequeBook
        Assert.False(check.IsValidChequeNumber(acno, start, 1001, Series, False))
        Assert.Equal(check.GetBusinessMessage(BusinessCommon.BusinessResource.AccountResource, "Msg0153") & "|", check.ErrorStr)
        check = New bChequeBook
        Assert.False(check.IsValidChequeNumber(acno, start + 1, 1001, Series, False))
        Assert.Equal(check.GetBusinessMessage(BusinessCommon.BusinessResource.AccountResource, "Msg0152") & "|", check.ErrorStr)
        check = New bChequeBook
        Assert.False(check.IsValidChequeNumber(acno, start + 25, 1001, Series, False))
        Assert.Equal(check.GetBusinessMessage(BusinessCommon.BusinessResource.AccountResource, "Msg0148") & "|", check.ErrorStr)
        ' Leaf 3 stopped through a delivery channel: the book marks it, and the channel's status lookup says so.
        Assert.True(New dDeliveryChennels().StopPayCheque(EnumClass.eDeliveryChannels.DelChnlATM, CLng(acno), start + 2, 0D, "J10 ATM STOP"))
        Assert.True(book.GetRecordForTransaction(1001, acno, start, Series))
        Assert.Equal("122" & New String("0"c, 22), book.PaidInd)
        Assert.StartsWith("Stop Pay|", New bDeliveryChennels().GetChequeStatus(EnumClass.eDeliveryChannels.DelChnlATM, acno, start + 2))
        ' Leaf 4 quoted by a debit entered at the account's branch and not yet passed is in transaction for a
        ' voucher of another branch (whose entries number on their own, so it may carry the same auto), not for
        ' the debit itself.
        Transfer(acno, Head, 100D, start + 3,
                 Sub(waiting)
                     Assert.True(New bDailyTransactions With {.BranchCode = 1002, .TrnAuto = waiting.TrnAuto}.IsChequeInTransaction(acno, start + 3))
                     Assert.False(New bDailyTransactions With {.BranchCode = 1001, .TrnAuto = waiting.TrnAuto}.IsChequeInTransaction(acno, start + 3))
                 End Sub)

        ' The second book issued to the account too and deleted unused: asked by the maker, passed by the
        ' checker, it leaves the account's books for the deleted books' history.
        Dim second As New bChequeBookStockTrnBr With {.BranchCode = 1001, .Acno = acno, .CustCode = custNo, .Pages = 25, .Series = Series,
            .StartPage = start + 25, .lngNoOfBooks = 1, .CurrencyCode = "INR", .lngUserID = 1, .DispatchThru = "BY HAND"}
        Assert.True(second.MarkChequeBookForCustomer(False), second.ErrorStr)
        Dim secondAuto As Integer = CInt(second.GetListForCustomerDespatchAutho(1001, 0).Select("acno=" & acno)(0)("auto"))
        Assert.True(second.PassRejectForCustomerDespatch(secondAuto, supervisor, False, EnumClass.TransactionPassRejectEnum.Pass), second.ErrorStr)
        Dim del As New bChequeBook
        Assert.True(del.GetRecord(1001, acno, Series, CStr(start + 25), 25))
        del.DeleteChqBook = True : del.RefOperator = 1
        Assert.True(del.IsValidDeleteChqBook(), del.ErrorStr)
        Assert.True(del.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim passDel As New bChequeBook With {.Acno = acno, .ChequeAlpha = Series, .ChequeNumber = start + 25, .Pages = 25, .DeleteChqBook = True, .RefSupervisor = supervisor}
        Assert.True(passDel.Pass(1001))
        Assert.False(New bChequeBook().GetRecord(1001, acno, Series, CStr(start + 25), 25))
        Dim deleted As New bChequeBookDeleteHistory
        Assert.True(deleted.GetRecord(CInt(Rows("select max(auto) from chequebookdeletehistory where acno = " & acno).Rows(0)(0))))
        Assert.Equal({start + 25, 1, supervisor}, {deleted.StartNo, deleted.DelOpr, deleted.DelSpr})
    End Sub

    ' A transfer batch Dr drAcno / Cr crAcno, passed (after beforePass, when given, has seen the entered debit);
    ' the debit quotes leaf chq of the series when given.
    Private Shared Sub Transfer(ByVal drAcno As Double, ByVal crAcno As Double, ByVal amount As Decimal, ByVal chq As Integer,
                                Optional ByVal beforePass As Action(Of bDailyTransactions) = Nothing)
        Dim dr As New bDailyTransactions With {.TrnProcessType = EnumClass.TransProcessEnum.Entry, .BranchCode = 1001, .TrnDate = #12/14/2026#,
            .AcNo = drAcno, .CrDr = EnumClass.TransactionNatureEnum.TransferDebit, .Amount = amount, .TrnType = EnumClass.TransactionTypeEnum.Transfer,
            .VoucherTakenFrom = EnumClass.ModuleTypesEnum.Transfer, .VoucherType = EnumClass.VoucherTypesEnum.PaymentVoucher,
            .ChequeNumber = chq, .ChequeAlpha = If(chq = 0, "", Series), .ChequeDate = #12/14/2026#,
            .CurrencyCode = "INR", .CurrencyRate = 1, .CurrencyAmount = amount, .Particulars = "J10 CHEQUE", .OperatorID = 1, .EntryNode = 3}
        Assert.True(dr.InsertUpdateRecord(), dr.ErrorStr)
        Dim cr As New bDailyTransactions With {.TrnProcessType = EnumClass.TransProcessEnum.Entry, .BranchCode = 1001, .TrnDate = #12/14/2026#,
            .AcNo = crAcno, .CrDr = EnumClass.TransactionNatureEnum.Credit, .Amount = amount, .TrnType = EnumClass.TransactionTypeEnum.Transfer,
            .VoucherTakenFrom = EnumClass.ModuleTypesEnum.Transfer, .VoucherType = EnumClass.VoucherTypesEnum.CreditVoucher,
            .CurrencyCode = "INR", .CurrencyRate = 1, .CurrencyAmount = amount, .Particulars = "J10 CHEQUE", .OperatorID = 1, .EntryNode = 3,
            .ScrollID = dr.ScrollID, .TDBatchNumber = dr.TDBatchNumber}
        Assert.True(cr.InsertUpdateRecord(), cr.ErrorStr)
        If beforePass IsNot Nothing Then beforePass(dr)
        Dim autho As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, dr.ScrollID, 1001), autho.ErrorStr)
    End Sub

    ' Savings accounts (type 10) get the cheque book facility.
    Private Shared Sub ChequeBooksForSb()
        Dim sb As New bAccountType
        Assert.True(sb.GetRecord(10, "INR"))
        If sb.CheqBkFacilityApplicable = 1 Then Return
        sb.CheqBkFacilityApplicable = 1
        Assert.True(sb.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
    End Sub

    Private Shared Function QueueAuto(ByVal list As DataTable, ByVal start As Integer) As Integer
        Dim rows() As DataRow = list.Select("series='" & Series & "' and startno=" & start)
        Assert.Single(rows)
        Return CInt(rows(0)("auto"))
    End Function

End Class
