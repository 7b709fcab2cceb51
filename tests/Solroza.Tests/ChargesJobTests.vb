Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J23 charges, run as the client runs them on the SQL Server stand-in: the cheque book issue charge
' (charge 5) with a flat 50 a book and a 10% service tax pattern on top, set for savings accounts of
' the branch's grade; two SB accounts take one and two books and are charged what the code computes;
' the logged tax goes from the income head to the tax head by the day's service tax vouchers; the
' second account's charge is waived and the first's tax reversed, each refunded by transfer.
Public Class ChargesJobTests

    Private Const Br As Integer = 1023
    Private Const IncomeHead As Double = 9999001002301
    Private Const TaxHead As Double = 9999001002302
    Private Const FundHead As Double = 9999001002303
    Friend Const Pattern As String = "23"
    Friend Const SubPattern As String = "1"

    <Fact>
    Public Sub AChequeBookChargeIsPostedWithItsServiceTaxThenWaived()
        Client.Run(AddressOf ChargeScenario)
    End Sub

    Private Shared Sub ChargeScenario()
        CreatePostingProcedures()
        FourDigitBranch(Br, "J23 BRANCH")
        OpenHead(IncomeHead, "J23 CHARGES INCOME", Br)
        OpenHead(TaxHead, "J23 SERVICE TAX", Br)
        OpenHead(FundHead, "J23 FUNDING", Br)

        ' A charge without number or description is refused with the code's own messages.
        Dim bad As New bChargesMaster
        Assert.False(bad.IsValid())
        Assert.Equal(bad.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0212") &
                     bad.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0213"), bad.ErrorStr)
        ChequeBookCharge()
        ' The entered charge is found existing, and so is a charge base type once entered.
        Assert.True(New bChargesMaster With {.ChargesNo = EnumCharges.ChargesEnum.chgChequebookIssueCharges}.IsExisting(0))
        If Not New bChargesBaseType().GetRecord(23S) Then
            Assert.True(New bChargesBaseType With {.BaseTypeId = 23, .BaseTypeDesc = "J23 BASE TYPE"}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Assert.True(New bChargesBaseType With {.BaseTypeId = 23}.IsExisting(0))

        Dim income As Decimal = Balance(IncomeHead, True)
        Dim accounts(1) As Double
        For books As Integer = 1 To 2
            Dim sb As Double = OpenAccountAt(Br, "J23 CUSTOMER " & books)
            accounts(books - 1) = sb
            TransferAt(Br, FundHead, sb, 1000D, "J23 OPENING")
            Dim issue As New bChequeBookStockTrnBr
            Dim tax As Decimal, info As String = "", vinfo As String = "", msg As String = ""
            Dim charge As Decimal = issue.getChequeBookIssueChgs(sb, 25 * books, 0, Pattern, SubPattern, tax, info, vinfo, books, 25, msg)
            Assert.True(msg = "", msg)
            Assert.Equal(55D * books, charge)
            Assert.Equal(5D * books, tax)
            Assert.True(issue.GenerateChargesVouchers(Br, sb, 25 * books, 1, 3, charge, charge, 1))
            Assert.Equal(1000D - charge, Balance(sb))
            ' The tax logged against the charge's debit voucher, as the code's vouchers log it.
            Dim debit As Integer = CInt(Rows("select max(auto) from dailytransactions where branchcode = " & Br & " and acno = " & sb).Rows(0)(0))
            Assert.True(New bFriTrans().ApplyServiceTaxLog(Br, WorkingDate, debit, charge, sb, 3, Now, 1, vinfo))
        Next
        Assert.Equal(income + 165D, Balance(IncomeHead, True))
        ' The day's service tax vouchers move the logged tax from the income head to the tax head.
        Dim tax0 As Decimal = Balance(TaxHead, True)
        Dim fri As New bFriTrans With {.WorkingDate = WorkingDate, .NodeID = 3, .UserId = 1}
        fri.GenerateServiceTaxVouchers()
        Assert.Equal(income + 150D, Balance(IncomeHead, True))
        Assert.Equal(tax0 + 15D, Balance(TaxHead, True))

        ' The second account's charge is waived and refunded; the first one's tax is reversed.
        Dim waive As New bWaiveCharges With {.Branchcode = Br, .Acno = accounts(1), .Trndate = WorkingDate,
            .DailyTrnDate = WorkingDate, .Amount = 110D, .RevChgAmt = 110D, .Remarks = "J23 WAIVED", .Opr = 1, .EntryNode = 3}
        Assert.True(waive.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        TransferAt(Br, IncomeHead, accounts(1), 110D, "J23 CHARGE WAIVED")
        Dim reversal As New bChargesReversal
        reversal = New bChargesReversal With {.Branchcode = Br, .Batchid = reversal.GetNextBatchid(), .Acno = accounts(0), .Trndate = WorkingDate,
            .ChgApplyDate = WorkingDate, .ChargesAmt = 55D, .ReversalAmt = 5D, .Opr = 1, .EntryNode = 3}
        Assert.True(reversal.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        TransferAt(Br, TaxHead, accounts(0), 5D, "J23 TAX REVERSED")

        Dim saved As New bWaiveCharges
        Assert.True(saved.GetRecord(waive.Auto))
        Assert.Equal(accounts(1), saved.Acno)
        Assert.Equal(110D, saved.RevChgAmt)
        Dim rev As New bChargesReversal
        Assert.True(rev.GetRecord(reversal.Auto))
        Assert.Equal(5D, rev.ReversalAmt)
        Assert.Equal(1000D, Balance(accounts(1)))
        Assert.Equal(950D, Balance(accounts(0)))
        Assert.Equal(income + 40D, Balance(IncomeHead, True))
        Assert.Equal(tax0 + 10D, Balance(TaxHead, True))

        ' Half the first account's cheque book charge waived for the day, read back as an issue reads it
        ' (by account, day and charge).
        Dim half As New bChargesWaiver With {.BranchCode = Br, .Acno = accounts(0), .Percentage = 50D, .OperatorID = 1,
            .ChargesType = EnumCharges.ChargesEnum.chgChequebookIssueCharges}
        Assert.True(half.IsValid(), half.ErrorStr)
        Assert.True(half.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim waived As New bChargesWaiver
        Assert.True(waived.GetRecordByAcno_ChgType_Date(accounts(0), WorkingDate, EnumCharges.ChargesEnum.chgChequebookIssueCharges))
        Assert.Equal(50D, waived.Percentage)
    End Sub

    ' The ARS copy of the charges engine, run as a client runs it on the same charge: the cheque book
    ' sub-pattern's flat 50 slab gives a commission of 50 to the charge's income head; a second
    ' sub-pattern with the same slab but marked exempted charges nothing.
    <Fact>
    Public Sub TheArsEngineTakesTheFlatSlabAndSparesAnExemptedSubPattern()
        Client.Run(AddressOf ArsScenario)
    End Sub

    Private Shared Sub ArsScenario()
        CreatePostingProcedures()
        FourDigitBranch(Br, "J23 BRANCH")
        OpenHead(IncomeHead, "J23 CHARGES INCOME", Br)
        OpenHead(TaxHead, "J23 SERVICE TAX", Br)
        ChequeBookCharge()
        Const Exempt As String = "3"
        Dim sp As New bChargesSubPattern
        If Not sp.GetRecord(Pattern, Exempt) Then
            sp = New bChargesSubPattern With {.PatternNo = Pattern, .SubPatternNo = Exempt, .Description = "J23 EXEMPTED",
                .ApplyAmtType = 6, .Exempted = 1, .Operator1 = 1}
            Assert.True(sp.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), sp.ErrorStr)
            Dim slab As New bChargesSubPatternSlab
            Dim slabs As DataTable = slab.GetEmptySlab()
            Dim row As DataRow = slabs.NewRow()
            row("PatternNo") = Pattern : row("SubPatternNo") = Exempt : row("EffFrom") = WorkingDate : row("EffTo") = #12/31/2099#
            row("SlabFrom") = 0 : row("SlabTo") = 1000000D : row("Fixed") = 0 : row("Flat") = 50D : row("Free") = 0
            row("PerUnitCharge") = 0 : row("BlockNo") = 0 : row("BlockCharge") = 0 : row("Percentage") = 0 : row("Minimum") = 0 : row("Maximum") = 0
            slabs.Rows.Add(row)
            Assert.True(slab.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert, slabs))
        End If

        Dim sb As Double = OpenAccountAt(Br, "J23 ARS CUSTOMER")
        Dim ars As New bChargeCalcARS
        Dim plAcNo As Double
        Dim chg As Integer = EnumCharges.ChargesEnum.chgChequebookIssueCharges
        Assert.Equal(50D, ars.GetRunTimeCommForDailyDep(sb, chg, Pattern, SubPattern, plAcNo, 25, 1, Br))
        Assert.Equal(IncomeHead, plAcNo)
        Assert.Equal(0D, ars.GetRunTimeChgForPatternSubPattern(sb, chg, Pattern, Exempt, plAcNo, 25, 1, Br))
    End Sub

    ' The grade's savings charges copied to current accounts (11) are set for type 11, the savings ones
    ' kept; the copied charge passed by the supervisor reads back authorised by him and passed (the copy
    ' taken off after).
    <Fact>
    Public Sub AGradesChargesCopiedToAnotherTypeAreSetForThatType()
        Client.Run(AddressOf CopyScenario)
    End Sub

    Private Shared Sub CopyScenario()
        FourDigitBranch(Br, "J23 BRANCH")
        OpenHead(IncomeHead, "J23 CHARGES INCOME", Br)
        OpenHead(TaxHead, "J23 SERVICE TAX", Br)
        ChequeBookCharge()
        Dim branch As New bBranchMaster
        Assert.True(branch.GetRecord(Br))
        Dim grade As Short = CShort(Val(branch.BranchGrade)), chg As Short = EnumCharges.ChargesEnum.chgChequebookIssueCharges
        Dim copy As New bBrGradeAcTypeCharges
        Try
            Assert.True(copy.CopyEntries(grade, grade, "INR", "INR", 10, 11))
            Assert.True(New bBrGradeAcTypeCharges().GetRecord(grade, 11, chg))
            Assert.True(New bBrGradeAcTypeCharges().GetRecord(grade, 10, chg))
            Assert.True(New bBrGradeAcTypeCharges().PassReject(2, grade, 11, chg, EnumClass.TransactionPassRejectEnum.Pass))
            Dim back As New bBrGradeAcTypeCharges
            Assert.True(back.GetRecord(grade, 11, chg))
            Assert.Equal(CByte(1), back.IsAuthorised)
            Assert.Equal(2, back.Supervisor)
            Assert.Equal(CByte(1), back.Status)
        Finally
            copy.CancelCopyEntries(grade, 11)
        End Try
    End Sub

    ' A slab that charges per unit and by block alike (1 a leaf; 5 a block of 10 leaves, none free): a
    ' book of 25 leaves takes the block charge on its 3 blocks, 15, not on the 25 leaves themselves.
    <Fact>
    Public Sub ABlockChargeIsTakenOnBlocksWhereTheSlabAlsoChargesPerUnit()
        Client.Run(AddressOf BlockScenario)
    End Sub

    Private Shared Sub BlockScenario()
        CreatePostingProcedures()
        FourDigitBranch(Br, "J23 BRANCH")
        OpenHead(IncomeHead, "J23 CHARGES INCOME", Br)
        ChequeBookCharge()
        Dim sp As New bChargesSubPattern
        If Not sp.GetRecord(Pattern, "2") Then
            sp = New bChargesSubPattern With {.PatternNo = Pattern, .SubPatternNo = "2", .Description = "J23 CHEQUE BOOK BY BLOCK",
                .ApplyAmtType = 6, .Operator1 = 1}
            Assert.True(sp.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), sp.ErrorStr)
            Dim slab As New bChargesSubPatternSlab
            Dim slabs As DataTable = slab.GetEmptySlab()
            Dim row As DataRow = slabs.NewRow()
            row("PatternNo") = Pattern : row("SubPatternNo") = "2" : row("EffFrom") = WorkingDate : row("EffTo") = #12/31/2099#
            row("SlabFrom") = 0 : row("SlabTo") = 1000000D : row("Fixed") = 0 : row("Flat") = 0 : row("Free") = 0
            row("PerUnitCharge") = 1D : row("BlockNo") = 10 : row("BlockCharge") = 5D : row("Percentage") = 0 : row("Minimum") = 0 : row("Maximum") = 0
            slabs.Rows.Add(row)
            Assert.True(slab.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert, slabs))
        End If
        Dim sb As Double = OpenAccountAt(Br, "J23 CUSTOMER BY BLOCK")
        Dim tax As Decimal, info As String = "", vinfo As String = "", msg As String = ""
        Dim charge As Decimal = New bChequeBookStockTrnBr().getChequeBookIssueChgs(sb, 25, 0, Pattern, "2", tax, info, vinfo, 1, 25, msg)
        Assert.True(msg = "", msg)
        Assert.Equal(15D, charge)
        Assert.Equal(0D, tax)
    End Sub

    ' A block charge of 10 a started 1000 up to 100000 and 8 a started 1000 above, no flat amount.
    ' A portfolio of 2500 takes three blocks, 150500 takes 151 and an amount above the slabs nothing.
    <Fact>
    Public Sub APortfolioChargeCountsEveryStartedBlock()
        Client.Run(AddressOf PortfolioScenario)
    End Sub

    Private Shared Sub PortfolioScenario()
        BlockSlabs()
        Dim calc As New bChargeCalc
        Assert.Equal(30D, calc.GetPortfolioChg(BlockPattern, SubPattern, WorkingDate, WorkingDate, 2500D))
        Assert.Equal(1208D, calc.GetPortfolioChg(BlockPattern, SubPattern, WorkingDate, WorkingDate, 150500D))
        Assert.Equal(0D, calc.GetPortfolioChg(BlockPattern, SubPattern, WorkingDate, WorkingDate, 250000D))
    End Sub

    ' A portfolio slab priced by percentage alone (1%, no block size, no flat amount): 2500 is charged
    ' 25, by the ARS copy of the engine as by the other.
    <Fact>
    Public Sub APercentageOnlyPortfolioSlabIsChargedOnTheAmount()
        Client.Run(AddressOf PercentageScenario)
    End Sub

    Private Shared Sub PercentageScenario()
        Const PercentOnly As String = "2"
        Dim sp As New bChargesSubPattern
        If Not sp.GetRecord(BlockPattern, PercentOnly) Then
            sp = New bChargesSubPattern With {.PatternNo = BlockPattern, .SubPatternNo = PercentOnly, .Description = "J23 PERCENT ONLY",
                .ApplyAmtType = 6, .Operator1 = 1}
            Assert.True(sp.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), sp.ErrorStr)
            Dim slab As New bChargesSubPatternSlab
            Dim slabs As DataTable = slab.GetEmptySlab()
            Dim row As DataRow = slabs.NewRow()
            row("PatternNo") = BlockPattern : row("SubPatternNo") = PercentOnly : row("EffFrom") = WorkingDate : row("EffTo") = #12/31/2099#
            row("SlabFrom") = 0 : row("SlabTo") = 1000000D : row("Fixed") = 0 : row("Flat") = 0 : row("Free") = 0
            row("PerUnitCharge") = 0 : row("BlockNo") = 0 : row("BlockCharge") = 0 : row("Percentage") = 1D : row("Minimum") = 0 : row("Maximum") = 0
            slabs.Rows.Add(row)
            Assert.True(slab.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert, slabs))
        End If
        Assert.Equal(25D, New bChargeCalcARS().GetPortfolioChg(BlockPattern, PercentOnly, WorkingDate, WorkingDate, 2500D))
        Assert.Equal(25D, New bChargeCalc().GetPortfolioChg(BlockPattern, PercentOnly, WorkingDate, WorkingDate, 2500D))
    End Sub

    ' The same slabs priced on a value of 2500: with no flat amount the blocks are charged, 2.5 at 10.
    <Fact>
    Public Sub ASlabWithoutAFlatChargeIsPricedByItsBlocks()
        Client.Run(AddressOf ValueScenario)
    End Sub

    Private Shared Sub ValueScenario()
        BlockSlabs()
        Dim pl As Double
        Assert.Equal(25D, New bChargeCalc().GetChgForPatSubPat_ValueFinder(0, BlockPattern, SubPattern, pl, 2500D))
    End Sub

    ' Charges worked out on closing an SB account that holds 1000, over the quarter after its opening day, by
    ' the engine and by its ARS copy: 2 a started block of 100 of the balance, 20; 1% of the balance in the
    ' band above 500 (the band up to 500 charging nothing), 10; a flat 25, whether the rule walks the quarter
    ' or takes the span at once. The ARS copy's cash withdrawal charge on 3 withdrawals of 5000 takes 5 a
    ' withdrawal from the band 5000 falls in, 15, not the first band's 1%.
    <Fact>
    Public Sub ClosingChargesAreWorkedOutOnTheBalanceAndItsBand()
        Client.Run(AddressOf ClosingScenario)
    End Sub

    Private Shared Sub ClosingScenario()
        CreatePostingProcedures()
        FourDigitBranch(Br, "J23 BRANCH")
        OpenHead(IncomeHead, "J23 CHARGES INCOME", Br)
        OpenHead(FundHead, "J23 FUNDING", Br)
        Dim blocks As Decimal()() = {New Decimal() {0D, 1000000D, 0D, 100D, 2D, 0D}}
        Dim bands As Decimal()() = {New Decimal() {0D, 500D, 0D, 0D, 0D, 0D}, New Decimal() {501D, 1000000D, 0D, 0D, 0D, 1D}}
        Dim flat As Decimal()() = {New Decimal() {0D, 1000000D, 25D, 0D, 0D, 0D}}
        SlabCharge(2331, 3, EnumClass.ChgCalBaseTypeEnum.BasisAmount, 2, blocks)
        SlabCharge(2332, 3, EnumClass.ChgCalBaseTypeEnum.AllWithDrawalEntry, 2, bands)
        SlabCharge(2333, 7, 0, 2, flat)
        SlabCharge(2334, 7, 0, 1, flat)
        SlabCharge(2335, 3, EnumClass.ChgCalBaseTypeEnum.CashReceiptEntryByVouchNo, 2, blocks)
        SlabCharge(2336, 3, EnumClass.ChgCalBaseTypeEnum.WithdrawalAmount, 2, bands)
        SlabCharge(2337, 1, EnumClass.ChgCalBaseTypeEnum.CashWithdrawals, 0,
                   {New Decimal() {0D, 1000D, 0D, 0D, 0D, 1D}, New Decimal() {1001D, 1000000D, 0D, 1D, 5D, 0D}}, "0")
        Dim sb As Double = OpenAccountAt(Br, "J23 CLOSING CUSTOMER")
        TransferAt(Br, FundHead, sb, 1000D, "J23 OPENING")

        Dim quarter As Date = #3/14/2027#
        For Each c As Decimal() In {New Decimal() {2331, 20}, New Decimal() {2332, 10}, New Decimal() {2333, 25}, New Decimal() {2334, 25}}
            Dim calc As New bChargeCalc With {.StartChargeNo = CInt(c(0)), .EndChargeNo = CInt(c(0)), .StartBranch = Br, .EndBranch = Br,
                .StartAcType = 10, .EndAcType = 10, .Startdate = WorkingDate, .EndDate = quarter, .ApplyDate = quarter, .IsCalForPeriodical = 1}
            Dim found As String = ""
            Assert.Equal(c(1), calc.fCalculateChargesForAcClose(sb, found))
        Next
        For Each c As Decimal() In {New Decimal() {2335, 20}, New Decimal() {2336, 10}, New Decimal() {2333, 25}, New Decimal() {2334, 25}}
            Dim ars As New bChargeCalcARS With {.StartChargeNo = CInt(c(0)), .EndChargeNo = CInt(c(0)), .StartBranch = Br, .EndBranch = Br,
                .StartAcType = 10, .EndAcType = 10, .Startdate = WorkingDate, .EndDate = quarter, .ApplyDate = quarter, .IsCalForPeriodical = 1}
            Dim found As String = ""
            Assert.Equal(c(1), ars.fCalculateChargesForAcClose(sb, found))
        Next
        Dim pl As Double
        Assert.Equal(15D, New bChargeCalcARS().TrnChgForAmtnBT(sb, Br, "001", 2337, 5000D, 3, WorkingDate, pl))
    End Sub

    ' An instrument commission pattern of a base 10 plus a percentage: 1% on 1000 gives 20; above
    ' 1000 it is 1.8% rounded to tens, so 2000 gives 36 rounded to 40, 50 with the base.
    <Fact>
    Public Sub ACommissionAddsItsPercentageToTheBaseAndRoundsToTens()
        Client.Run(AddressOf CommissionScenario)
    End Sub

    Private Shared Sub CommissionScenario()
        Dim occ As EnumClass.ChargesPatternIdEnum = EnumClass.ChargesPatternIdEnum.OCC_Other
        If Not New bCommission().CheckDuplicateRecord(occ, "J23 BASE PLUS") Then
            For slab As Short = 1 To 2
                Dim c As New bCommission With {.ChargesID = CShort(occ), .PaternCode = 91, .PaternName = "J23 BASE PLUS", .Slab = slab,
                    .FromRS = If(slab = 1, 0D, 1000.01D), .ToRS = If(slab = 1, 1000D, 100000D), .Base = 10D,
                    .Percentage = If(slab = 1, 1D, 1.8D), .Round = If(slab = 1, 0D, 10D), .Maximum = 1000D}
                Assert.True(c.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Next
        End If
        Assert.Equal(20D, New bCommission().GetChargesAmount(occ, 91, 1000D))
        Assert.Equal(50D, New bCommission().GetChargesAmount(occ, 91, 2000D))
    End Sub

    ' A commission pattern saved with two slabs at once keeps both slabs under its charge type.
    <Fact>
    Public Sub ACommissionPatternSavedWithTwoSlabsKeepsBoth()
        Client.Run(AddressOf SlabsScenario)
    End Sub

    Private Shared Sub SlabsScenario()
        Dim occ As EnumClass.ChargesPatternIdEnum = EnumClass.ChargesPatternIdEnum.OCC_Other
        Dim slabs As New DataTable
        slabs.Columns.Add("Slab", GetType(Short))
        slabs.Rows.Add(1S)
        slabs.Rows.Add(2S)
        Dim c As New bCommission With {.ChargesID = CShort(occ), .PaternCode = 92, .PaternName = "J23 TWO SLABS", .ToRS = 100000D, .Base = 10D}
        Assert.True(c.InsertUpdateRecord(CInt(occ), "J23 TWO SLABS", slabs))
        Assert.Equal(2, New bCommission().GetList(occ, "J23 TWO SLABS").Rows.Count)
    End Sub

    ' A charges pattern entered under a code already in use is refused: the screen keeps the
    ' description typed, and the stored pattern stays as it was, with no other row beside it.
    <Fact>
    Public Sub APatternEnteredUnderACodeInUseLeavesTheStoredOneAsItWas()
        Client.Run(AddressOf PatternCodeScenario)
    End Sub

    Private Shared Sub PatternCodeScenario()
        Dim code As Long = CLng(New Db().Scalar("select coalesce(max(Code), 0) + 1 from ChargesPatternMaster"))
        Dim first As New bChargesPatternMaster With {.Code = code, .Description = "J23 MONTHLY", .CorrectedOpr = 1, .CorrectedNode = 3}
        Assert.True(first.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim again As New bChargesPatternMaster With {.Code = code, .Description = "J23 QUARTERLY", .CorrectedOpr = 1, .CorrectedNode = 3}
        Assert.ThrowsAny(Of Exception)(Function() again.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal("J23 QUARTERLY", again.Description)
        Dim stored As DataTable = Rows("select Code, Description from ChargesPatternMaster where Code = " & code)
        Assert.Equal({"J23 MONTHLY"}, stored.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Description"))).ToArray())
    End Sub

    ' A service tax of a flat 5 (no rate) with an add-on item of 2%: the tax is the flat 5. The add-on's
    ' rate then edited on a fresh object, its codes set and nothing loaded: its own row takes the new rate.
    <Fact>
    Public Sub AFlatServiceTaxWithAnAddOnItemIsWorkedOut()
        Client.Run(AddressOf FlatTaxScenario)
    End Sub

    Private Shared Sub FlatTaxScenario()
        Dim taxHd As New bsTaxMaster With {.Descr = "J23 FLAT TAX", .GlAcNo = TaxHead}
        Assert.True(taxHd.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim addOnHd As New bsTaxMaster With {.Descr = "J23 ADD-ON", .GlAcNo = TaxHead}
        Assert.True(addOnHd.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim tp As New STaxPatterns With {.TaxCode = taxHd.Code, .PatternName = "J23 FLAT FIVE", .ValidFrom = WorkingDate,
            .ValidTo = #12/31/2099#, .FromRS = 0, .ToRS = 1000000D, .Flat = 5D}
        Assert.True(tp.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim addOn As New TaxAddOns With {.TaxCode = taxHd.Code, .PatternCode = tp.PatternCode, .TaxAddONItemCode = addOnHd.Code, .Rate_Renamed = 2D}
        Assert.True(addOn.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim info As String = ""
        Assert.Equal(5D, New bChargeCalc().GetServicetax(taxHd.Code, tp.PatternCode, IncomeHead, WorkingDate, 100D, info))
        Assert.True(New TaxAddOns With {.TaxCode = taxHd.Code, .PatternCode = tp.PatternCode, .TaxAddONItemCode = addOnHd.Code,
            .Rate_Renamed = 3D}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim stored As New TaxAddOns
        Assert.True(stored.GetRecord(taxHd.Code, tp.PatternCode, addOnHd.Code))
        Assert.Equal(3D, stored.Rate_Renamed)
    End Sub

    Friend Const BlockPattern As String = "27"

    ' Sub-pattern 27/1 charged on a value, its two block slabs left without a flat amount. Once.
    Private Shared Sub BlockSlabs()
        Dim sp As New bChargesSubPattern
        If sp.GetRecord(BlockPattern, SubPattern) Then Return
        sp = New bChargesSubPattern With {.PatternNo = BlockPattern, .SubPatternNo = SubPattern, .Description = "J23 BLOCKS",
            .ApplyAmtType = 6, .Operator1 = 1}
        Assert.True(sp.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), sp.ErrorStr)
        Dim slab As New bChargesSubPatternSlab
        Dim slabs As DataTable = slab.GetEmptySlab()
        For Each band As Decimal() In {New Decimal() {0D, 100000D, 10D}, New Decimal() {100001D, 200000D, 8D}}
            Dim row As DataRow = slabs.NewRow()
            row("PatternNo") = BlockPattern : row("SubPatternNo") = SubPattern : row("EffFrom") = WorkingDate : row("EffTo") = #12/31/2099#
            row("SlabFrom") = band(0) : row("SlabTo") = band(1) : row("Fixed") = 0 : row("Free") = 0
            row("PerUnitCharge") = 0 : row("BlockNo") = 1000 : row("BlockCharge") = band(2) : row("Percentage") = 0 : row("Minimum") = 0 : row("Maximum") = 0
            slabs.Rows.Add(row)
        Next
        Assert.True(slab.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert, slabs))
    End Sub

    ' Charge no (not periodical when given "0") set for SB accounts of the branch's grade every fifth period
    ' under pattern no, sub-pattern 001: its rule (the amount it is applied on, its base, its period) and its
    ' slabs, each {from, to, flat, block, block charge, percentage}. Once.
    Private Shared Sub SlabCharge(ByVal no As Short, ByVal applyAmtType As Short, ByVal baseType As Integer, ByVal period As Short,
                                  ByVal slabs As Decimal()(), Optional ByVal isPeriodical As String = "")
        Dim chg As New bChargesMaster
        If chg.GetRecord(no) Then Return
        chg = New bChargesMaster With {.ChargesNo = no, .Description = "J23 CHARGE " & no, .GroupCode = EnumClass.ChgGroupEnum.Closing,
            .IsPeriodical = isPeriodical, .IsApplicable = 1, .Operator1 = 1}
        Assert.True(chg.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim sp As New bChargesSubPattern With {.PatternNo = CStr(no), .SubPatternNo = "001", .Description = "J23 CHARGE " & no,
            .ApplyAmtType = applyAmtType, .BaseType = CShort(baseType), .Period = period, .Operator1 = 1}
        Assert.True(sp.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), sp.ErrorStr)
        Dim slab As New bChargesSubPatternSlab
        Dim rows As DataTable = slab.GetEmptySlab()
        For Each band As Decimal() In slabs
            Dim row As DataRow = rows.NewRow()
            row("PatternNo") = CStr(no) : row("SubPatternNo") = "001" : row("EffFrom") = WorkingDate : row("EffTo") = #12/31/2099#
            row("SlabFrom") = band(0) : row("SlabTo") = band(1) : row("Flat") = band(2) : row("BlockNo") = band(3) : row("BlockCharge") = band(4)
            row("Percentage") = band(5) : row("Fixed") = 0 : row("Free") = 0 : row("PerUnitCharge") = 0 : row("Minimum") = 0 : row("Maximum") = 0
            rows.Rows.Add(row)
        Next
        Assert.True(slab.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert, rows))
        Dim branch As New bBranchMaster
        Assert.True(branch.GetRecord(Br))
        Dim applied As New DataTable
        For Each c As String In {"ChargesNo", "PatternNo", "Frequency", "PLAcNo", "CurrencyCode"}
            applied.Columns.Add(c)
        Next
        applied.Rows.Add(no, CStr(no), 5, IncomeHead, "INR")
        Dim setFor As New bBrGradeAcTypeCharges With {.BranchGrade = CStr(CShort(Val(branch.BranchGrade))), .AcType = 10}
        setFor.LetAppliedChargesNo(applied)
        Assert.True(setFor.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
    End Sub

    ' Charge 5 passed; service tax head with a 10% pattern; sub-pattern 23/1 with a flat 50 slab and
    ' the tax pattern above the charge; the charge set for SB accounts of the branch's grade. Once.
    Friend Shared Sub ChequeBookCharge()
        Dim chg As New bChargesMaster
        If Not chg.GetRecord(EnumCharges.ChargesEnum.chgChequebookIssueCharges) Then
            chg = New bChargesMaster With {.ChargesNo = EnumCharges.ChargesEnum.chgChequebookIssueCharges,
                .Description = "CHEQUE BOOK ISSUE CHARGES", .GroupCode = EnumClass.ChgGroupEnum.ChqBook, .IsApplicable = 1, .Operator1 = 1}
            Assert.True(chg.IsValid(), chg.ErrorStr)
            Assert.True(chg.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(New bChargesMaster().PassReject(2, chg.ChargesNo, EnumClass.TransactionPassRejectEnum.Pass))
        End If
        Assert.True(chg.GetRecord(EnumCharges.ChargesEnum.chgChequebookIssueCharges))
        Assert.Equal(1, CInt(chg.Status))

        Dim sp As New bChargesSubPattern
        If Not sp.GetRecord(Pattern, SubPattern) Then
            Dim taxHd As New bsTaxMaster With {.Descr = "J23 SERVICE TAX", .GlAcNo = TaxHead}
            Assert.True(taxHd.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim tp As New STaxPatterns With {.TaxCode = taxHd.Code, .PatternName = "J23 TEN PERCENT", .ValidFrom = WorkingDate,
                .ValidTo = #12/31/2099#, .FromRS = 0, .ToRS = 1000000D, .Percentage = 10}
            Assert.True(tp.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))

            sp = New bChargesSubPattern With {.PatternNo = Pattern, .SubPatternNo = SubPattern, .Description = "J23 CHEQUE BOOK",
                .ApplyAmtType = 6, .Operator1 = 1}
            Assert.True(sp.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), sp.ErrorStr)
            Dim slab As New bChargesSubPatternSlab
            Dim slabs As DataTable = slab.GetEmptySlab()
            Dim row As DataRow = slabs.NewRow()
            row("PatternNo") = Pattern : row("SubPatternNo") = SubPattern : row("EffFrom") = WorkingDate : row("EffTo") = #12/31/2099#
            row("SlabFrom") = 0 : row("SlabTo") = 1000000D : row("Fixed") = 0 : row("Flat") = 50D : row("Free") = 0
            row("PerUnitCharge") = 0 : row("BlockNo") = 0 : row("BlockCharge") = 0 : row("Percentage") = 0 : row("Minimum") = 0 : row("Maximum") = 0
            slabs.Rows.Add(row)
            Assert.True(slab.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert, slabs))
            Dim link As New bChargesSubPatternSTaxMst With {.ChargesPatNo = Pattern, .ChargesSubPatNo = SubPattern,
                .STaxCode = taxHd.Code, .STaxPatCode = tp.PatternCode, .TaxCalcInd = EnumClass.TaxCalcMethod.TaxAboveItsAChargesAmt}
            Assert.True(link.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If

        Dim branch As New bBranchMaster
        Assert.True(branch.GetRecord(Br))
        Dim grade As Short = CShort(Val(branch.BranchGrade))
        Dim setFor As New bBrGradeAcTypeCharges
        If setFor.GetRecord(grade, 10, EnumCharges.ChargesEnum.chgChequebookIssueCharges) Then Return
        Dim applied As New DataTable
        For Each c As String In {"ChargesNo", "PatternNo", "Frequency", "PLAcNo", "CurrencyCode"}
            applied.Columns.Add(c)
        Next
        applied.Rows.Add(CInt(EnumCharges.ChargesEnum.chgChequebookIssueCharges), Pattern, 0, IncomeHead, "INR")
        setFor.BranchGrade = CStr(grade)
        setFor.AcType = 10
        setFor.LetAppliedChargesNo(applied)
        Assert.True(setFor.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
    End Sub

End Class
