Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

' J03 currency and rates and J04 chart of accounts, run as the client runs them on the SQL Server
' stand-in with the database folder's starting data (INR base currency, account types 1 GL, 2 PL,
' 10 SB, branch 1001). Each save first reads the record, so a second run updates what the first made.
Public Class ChartJobTests

    <Fact>
    Public Sub J03_SecondCurrenciesWithRatesAndPatternAreReadBack()
        Client.Run(AddressOf CurrencyScenario)
    End Sub

    Private Shared Sub CurrencyScenario()
        For Each c In {New With {.Code = "USD", .Num = 840S, .Name = "US DOLLAR", .Rate = 83.5D},
                       New With {.Code = "EUR", .Num = 978S, .Name = "EURO", .Rate = 90.25D}}
            Dim cur As New bCurrency
            Dim mode = If(cur.GetRecord(c.Code), DataUpdateEnum.Update, DataUpdateEnum.Insert)
            cur.Code = c.Code : cur.NumCode = c.Num : cur.Name = c.Name : cur.ShortName = c.Code
            cur.FracName = "CENTS" : cur.InterestDays = 360 : cur.IsLive = 1 : cur.RateRoundOff = 0.01D
            cur.NotRate = c.Rate : cur.CableRate = c.Rate : cur.BuyingRate = c.Rate - 0.5D : cur.SellingRate = c.Rate + 0.5D
            cur.TransferBuyingRate = c.Rate - 0.25D : cur.TransferSellingRate = c.Rate + 0.25D
            Assert.True(cur.InsertUpdateRecord(mode))

            Dim back As New bCurrency
            Assert.True(back.GetRecord(c.Code))
            Assert.Equal(c.Name, back.Name)
            Assert.Equal(c.Rate - 0.5D, back.BuyingRate)
            Assert.Equal(0S, back.IsBaseCurrency)
        Next
        Assert.True(New bCurrency().CheckBaseCurrency("INR"))

        Dim sMsg As String = ""
        Dim rates As New bCurrencyRateParameter
        Assert.True(rates.UpdateCurrencyRate("USD^83.0^84.0^82.0^85.0|EUR^89.75^90.75^88.0^92.0", sMsg, 3, 1001, 1, #12/14/2026#, 0))
        Dim sheet As DataTable = rates.GetCurrencyRate()
        Assert.Equal(84D, CDec(sheet.Select("Currency = 'USD'")(0)("SellingRate")))
        Assert.Equal(88D, CDec(sheet.Select("Currency = 'EUR'")(0)("MinRate")))
        Assert.True(rates.ValidateRate("USD", 84.5))
        ' A rate outside the currency's band is refused.
        Assert.False(rates.ValidateRate("USD", 90))
        ' A client whose culture writes 84,5 has the rate checked the same way.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.True(rates.ValidateRate("USD", 84.5))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try

        Dim pattern As New bMoneyExRatePattern
        Assert.True(pattern.UpdateCurrencyRatePattern(1, "RETAIL", "USD^0.5^0.4^0.3^0.2|EUR^0.6^0.5^0.4^0.3", sMsg, 3, 1001, 1, #12/14/2026#, 0))
        Dim rows As DataTable = pattern.GetCurrencyRatePattern(1)
        Assert.Equal("RETAIL", rows.Select("Currency = 'USD'")(0)("Name"))
        Assert.Equal(0.3D, CDec(rows.Select("Currency = 'EUR'")(0)("SellVarianceMinus")))
        ' The currency-conversion voucher (bTrnCurrencyConversion) is made by the cashier's receipt and payment
        ' (bCashierTransactions, J08 cash): CashJobTests.J03_ACurrencyConversionIsTakenInDollarsAndPaidInRupees.
    End Sub

    <Fact>
    Public Sub J04_HeadsSavingsTypeAndTransactionCodesAreReadBack()
        Client.Run(AddressOf ChartScenario)
    End Sub

    ' Account numbers BBBB TTT NNNNNN: 1001001000001 cash GL head, 1001002000001 interest PL head of branch 1001.
    Private Const CashGL As Double = 1001001000001, InterestPL As Double = 1001002000001

    Private Shared Sub ChartScenario()
        For Each h In {New With {.AcNo = CashGL, .Nature = CShort(GLPLAccountNatureEnum.Asset)},
                       New With {.AcNo = InterestPL, .Nature = CShort(GLPLAccountNatureEnum.Liability)}}
            Dim head As New bGLPL
            Dim mode = If(head.GetRecord(h.AcNo), DataUpdateEnum.Update, DataUpdateEnum.Insert)
            head.AcNo = h.AcNo : head.BranchCode = 1001 : head.AccountNature = h.Nature : head.TrnAllow = 1 : head.BalanceAllow = 1
            head.IsNewGLPLEntry_UPdate = True : head.Operator_Renamed = 1 : head.NodeId = 3
            Assert.True(head.InsertUpdateRecord(mode))
            Dim back As New bGLPL
            Assert.True(back.GetRecord(h.AcNo))
            Assert.Equal(h.Nature, back.AccountNature)
            Assert.Equal(1, back.TrnAllow)
            Assert.True(New bBranchGLPL().GetRecord(1001, h.AcNo))
        Next

        Dim sb As New bAccountType
        Assert.True(sb.GetRecord(10, "INR"))
        Assert.Equal("SB", sb.AlphaCode)
        Assert.Equal(2S, sb.BaseType)

        Dim br As New bAccountTypeBr
        Dim exists As Boolean = br.GetRecord(10, 1001, "INR")
        br.Code = 10 : br.BranchCode = 1001 : br.CurrencyCode = "INR"
        br.MinCreditInterestRate = 3D : br.MaxCreditInterestRate = 6D : br.CreditInterestRate = 4D
        br.AddEdit = If(exists, AcAddEditEnum.Modify, AcAddEditEnum.Add) : br.LastCorrectionOpr = 1 : br.CorrectedNode = 3
        Assert.True(br.IsValid())
        Assert.True(br.InsertUpdateRecord(If(exists, DataUpdateEnum.Update, DataUpdateEnum.Insert)))
        Dim brBack As New bAccountTypeBr
        Assert.True(brBack.GetRecord(10, 1001, "INR"))
        Assert.Equal(4D, brBack.CreditInterestRate)
        Assert.Equal(6D, brBack.MaxCreditInterestRate)

        ' A maximum interest rate without a minimum is refused with the code's own message.
        Dim bad As New bAccountTypeBr With {.Code = 10, .BranchCode = 1001, .CurrencyCode = "INR", .MaxCreditInterestRate = 6D}
        Assert.False(bad.IsValid())
        Assert.Equal(bad.GetBusinessMessage(BusinessCommon.BusinessResource.AccountResource, "Msg0121") & "|", bad.ErrorStr)

        For Each t In {New With {.Code = 33S, .Name = "INTEREST RECEIVABLE"}, New With {.Code = 34S, .Name = "INTEREST PAYABLE"}}
            Dim trn As New bTransactionType
            Dim mode = If(trn.GetRecord(t.Code), DataUpdateEnum.Update, DataUpdateEnum.Insert)
            trn.Code = t.Code : trn.Name = t.Name : trn.Transfer = 1
            Assert.True(trn.InsertUpdateRecord(mode))
            Dim back As New bTransactionType
            Assert.True(back.GetRecord(t.Code))
            Assert.Equal(t.Name, back.Name)
            Assert.Equal(0S, back.Cash)
        Next
    End Sub

    <Fact>
    Public Sub J04_ACorrectedBranchRateIsLoggedAlone()
        Client.Run(AddressOf BranchCorrectionScenario)
    End Sub

    ' The SB branch parameters of branch 1001 at 4%, then corrected to 4.5% alone: the correction's
    ' history batch (kept under branch 9999) holds the rate, and no entry for the provision amount or the
    ' repayment-schedule flag the correction left as stored.
    Private Shared Sub BranchCorrectionScenario()
        Dim br As New bAccountTypeBr
        Dim exists As Boolean = br.GetRecord(10, 1001, "INR")
        br.Code = 10 : br.BranchCode = 1001 : br.CurrencyCode = "INR"
        br.MinCreditInterestRate = 3D : br.MaxCreditInterestRate = 6D : br.CreditInterestRate = 4D
        br.AddEdit = If(exists, AcAddEditEnum.Modify, AcAddEditEnum.Add) : br.LastCorrectionOpr = 1 : br.CorrectedNode = 3
        Assert.True(br.InsertUpdateRecord(If(exists, DataUpdateEnum.Update, DataUpdateEnum.Insert)))

        Dim fix As New bAccountTypeBr
        Assert.True(fix.GetRecord(10, 1001, "INR"))
        fix.CreditInterestRate = 4.5D
        fix.AddEdit = AcAddEditEnum.Modify : fix.LastCorrectionOpr = 1 : fix.CorrectedNode = 3
        Assert.True(fix.IsValid())
        Assert.True(fix.InsertUpdateRecord(DataUpdateEnum.Update))
        Dim names As New bChangeHistory
        Dim table As Short = names.GetTableCode("AccountTypeBranchParameters")
        Dim inr As New bCurrency
        Assert.True(inr.GetRecord("INR"))
        Dim rate As New bChangeHistory
        Assert.True(rate.GetRecord(9999, fix.iBatchID, table, names.GetFieldCode("AccountTypeBranchParameters", "CreditInterestRate"), inr.NumCode, 0))
        Assert.Equal(4D, CDec(rate.OldValue))
        Assert.Equal(4.5D, CDec(rate.NewValue))
        For Each field In {"SBCAIntProvisionAmt", "IntAsPerRepaySch"}
            Assert.False(New bChangeHistory().GetRecord(9999, fix.iBatchID, table, names.GetFieldCode("AccountTypeBranchParameters", field), inr.NumCode, 0))
        Next
    End Sub

    ' A head's refinance code, risk score and risk category changed on its statistical codes: each change
    ' is seen and logged, the refinance code with its old and new code.
    <Fact>
    Public Sub J04_AChangedRefinanceCodeIsLogged()
        Client.Run(AddressOf RefinanceScenario)
    End Sub

    Private Shared Sub RefinanceScenario()
        Const head As Double = 9999001000401
        OpenHead(head, "J04 REFINANCE HEAD")
        Dim codes As New bAccountCodes
        Assert.True(codes.GetRecord(head))
        Dim old As Short = codes.Refinance
        codes.AddEdit = AcAddEditEnum.Modify : codes.lngUserID = 1
        codes.Refinance = CShort(old + 1) : codes.RiskScore += 5 : codes.RiskCategory = CShort(codes.RiskCategory Mod 3 + 1)
        Assert.True(codes.InsertUpdateRecord(DataUpdateEnum.Update))
        Assert.True(codes.bDataChanged)
        Dim hist As DataTable = New bChangeHistory().GetListByBatchId(codes.iBatchID, 1001)
        Assert.Equal(3, hist.Rows.Count)
        Assert.Equal(CInt(old), CInt(hist.Rows(0)("OldValue")))
        Assert.Equal(old + 1, CInt(hist.Rows(0)("NewValue")))
    End Sub

    ' Two ledger heads entered from the same screen object, the first on a fresh screen, the second after
    ' the first was shown again: each is stored with its own name and balance.
    <Fact>
    Public Sub J04_ASecondLedgerHeadEnteredAfterTheFirstIsShownIsStoredBesideIt()
        Client.Run(AddressOf LedgerScenario)
    End Sub

    Private Shared Sub LedgerScenario()
        Dim first As Double = CDbl(Rows("select isnull(max(Acno), 1001001000800) + 1 from GeneralLedger").Rows(0)(0))
        Dim screen As New bGeneralLedger With {.Acno = first, .Name = "J04 LEDGER ONE", .BalDate = #12/14/2026#, .Balance = 1500D}
        Assert.True(screen.InsertUpdateRecord(DataUpdateEnum.Insert))
        Assert.True(screen.GetRecord(first))
        Assert.Equal("J04 LEDGER ONE", screen.Name)
        screen.Acno = first + 1 : screen.Name = "J04 LEDGER TWO" : screen.Balance = 2500D
        Assert.True(screen.InsertUpdateRecord(DataUpdateEnum.Insert))
        ' The first head corrected from a fresh screen, without showing it first, keeps the values entered.
        Dim edit As New bGeneralLedger With {.Acno = first, .Name = "J04 LEDGER ONE RENAMED", .BalDate = #12/14/2026#, .Balance = 1600D}
        Assert.True(edit.InsertUpdateRecord(DataUpdateEnum.Update))
        Dim stored As DataTable = Rows("select Acno, Name, Balance from GeneralLedger where Acno >= " & first & " order by Acno")
        Assert.Equal({"J04 LEDGER ONE RENAMED", "J04 LEDGER TWO"}, stored.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))).ToArray())
        Assert.Equal({1600D, 2500D}, stored.Rows.Cast(Of DataRow).Select(Function(r) CDec(r("Balance"))).ToArray())
    End Sub

End Class
