Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J10 cheque books, run as the client runs them on the SQL Server stand-in: two 25-leaf books of a new
' series taken into HO stock (branch 9999), despatched to branch 1, passed, received and passed at the branch.
Public Class ChequeJobTests

    Private Const Series As String = "J10"

    <Fact>
    Public Sub BooksGoFromHOStockToTheBranch()
        Client.Run(AddressOf StockScenario)
    End Sub

    Private Shared Sub StockScenario()
        HeadOffice()
        ' Each run takes two new books after those of earlier runs.
        Dim start As Integer = New dChequeBookStockTrnHO().GetRecord(0, "select * from chequebookstocktrnho where series='" & Series & "'").Rows.Count * 25 + 1
        For i As Integer = 0 To 1
            Dim book As New bChequeBookStockTrnHO With {.Pages = 25, .Series = Series, .StartPage = start + i * 25, .CurrencyCode = "INR"}
            Assert.True(book.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Next

        Dim summary As New bChequeBookSummary
        summary.GetRecord(1)
        Dim held As Integer = summary.Pages25
        Dim despatch As New bChequeBookStockTrnHO With {.BranchCode = 1, .Pages = 25, .Series = Series, .StartPage = start,
            .lngNoOfBooks = 2, .CurrencyCode = "INR", .DispatchThru = "COURIER", .lngUserID = 1}
        Assert.True(despatch.IsValidIssueToBranchMain(), despatch.ErrorStr)
        Assert.True(despatch.IsValidIssueToBranchDtl(), despatch.ErrorStr)
        Assert.True(despatch.MakeBranchQueueTrn())
        Dim queue As Integer = QueueAuto(despatch.GetListForDespatchAutho(), start)
        Assert.True(despatch.PassRejectDespatch(queue, 1, EnumClass.TransactionPassRejectEnum.Pass))

        ' The same books can't be despatched twice.
        Dim again As New bChequeBookStockTrnHO With {.BranchCode = 1, .Pages = 25, .Series = Series, .StartPage = start,
            .lngNoOfBooks = 2, .CurrencyCode = "INR"}
        Assert.False(again.IsValidIssueToBranchDtl())
        Assert.Equal(again.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0277") & "|" &
                     again.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0278") & "|", again.ErrorStr)

        Dim inward As New bBranchInwardChqTrn
        Assert.Equal(queue, QueueAuto(inward.GetListToMarkReceived(1), start))
        Assert.True(inward.MarkAsReceived(queue, 1))
        Assert.True(inward.PassRejectForMarkReceived(queue, 2, EnumClass.TransactionPassRejectEnum.Pass))
        Assert.True(summary.GetRecord(1))
        Assert.Equal(held + 2, summary.Pages25)
        Dim stock As DataTable = New bChequeBookStockTrnBr().GetAvailableSeriesForIssue(1, 25, 0, "INR")
        Assert.Single(stock.Select("series='" & Series & "'"))
    End Sub

    ' The head office is branch 9999 (the code reads branch 0 as 9999): entered once like branch 1.
    Private Shared Sub HeadOffice()
        Dim ho As New bBranchMaster
        If ho.GetRecord(9999) Then Return
        Assert.True(ho.GetRecord(1))
        ho.Code = 9999
        ho.Name = "HEAD OFFICE"
        ho.AlphaCode = "HO"
        Assert.True(ho.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
    End Sub

    Private Shared Function QueueAuto(ByVal list As DataTable, ByVal start As Integer) As Integer
        Dim rows() As DataRow = list.Select("series='" & Series & "' and startno=" & start)
        Assert.Single(rows)
        Return CInt(rows(0)("auto"))
    End Function

End Class
