' Runs outward and inward clearing through the business objects inside Client.Run, checking
' balances, records and error messages after each step. ClearingMasters and Setup prepare the
' shared masters: lot size, other banks and their branches, return reasons, the clearing GL head,
' the branch presentation date, the passing level and the savings account type. They only write
' what is missing or unset, so every scenario can call them again on each run. Cheque,
' InwardDebit, OpenSb and Deposit build the accounts and vouchers the scenarios enter, pass, lot,
' post, return and release. Batch methods take caret-separated fields with a pipe after each item.
' The shared Insufficient is filled by ClearingMasters, so that call must come before any scenario
' reads it.
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J11 outward and J12 inward clearing, run as the client runs them on the SQL Server stand-in:
' the clearing masters of city 1 (lot size, two other banks with a branch each, return reasons),
' cheques lodged for collection, lotted, one realised and one returned; inward items loaded.
Public Class ClearingJobTests

    ''' <summary>
    ''' Code of the "FUNDS INSUFFICIENT" return reason, set by ClearingMasters and read by the
    ''' outward and inward scenarios; it stays 0 until ClearingMasters has run in the process.
    ''' </summary>
    Private Shared Insufficient As Short

    ' Other banks of city 1 and one branch of each, entered once and re-used.
    Friend Shared Sub ClearingMasters()
        Dim city As New bCities
        Assert.True(city.GetRecord(1S))
        ' The lot size is written only when it is zero, so a size already kept for city 1 is left
        ' alone.
        If city.ClgType1Lotsize = 0 Then
            city.ClgType1Lotsize = 10
            Assert.True(city.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
        ' Banks 101 and 102 each get branch 1; Cheque, Deposit and InwardDebit use these codes.
        ' CheckDuplicate skips rows a previous run has already entered, so reruns do not fail on
        ' insert.
        For Each code As Integer In {101, 102}
            Dim bank As New bClearingBanks
            If Not bank.CheckDuplicate(1S, code) Then
                bank.CityCode = 1 : bank.Code = code : bank.Name = "CITY BANK " & code : bank.City = "MUMBAI"
                bank.ClgHouse1 = "1"c : bank.ClgHouse2 = "0"c : bank.ClgHouse3 = "0"c : bank.ClgHouse4 = "0"c
                bank.CorrectedOpr = 1 : bank.CorrectedNode = 3
                Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            End If
            Dim branch As New bClearingBranches
            ' Only branch 1 is entered for each bank, which is why the cheque on branch 9 in
            ' OutwardScenario is refused.
            If Not branch.CheckDuplicate(1S, code, 1) Then
                branch.CityCode = 1 : branch.BankCode = code : branch.Code = 1 : branch.Name = "FORT"
                branch.ClearingApplicable = "111111" : branch.CorrectedOpr = 1 : branch.CorrectedNode = 3
                Assert.True(branch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            End If
        Next
        ' Return reasons are kept per UI language; the client runs in en-US.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
        ' The culture of the current thread is saved first and set back in the Finally block, so a
        ' failing assert here does not leave later tests in en-US.
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("en-US")
        Try
            For Each head As String In {"REFER TO DRAWER", "FUNDS INSUFFICIENT"}
                ' ReasonCode gives -1 for a head that is not listed, so only missing reasons are
                ' inserted and reruns add no duplicates.
                If ReasonCode(head) < 0 Then
                    Dim reason As New breturnreason With {.reasonhead = head, .subpatternNo = ""}
                    Assert.True(reason.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
                End If
            Next
            ' Read after the inserts, so it holds the code whether the reason was just added or
            ' was already there.
            Insufficient = ReasonCode("FUNDS INSUFFICIENT")
            ' A reason entered without a sub-pattern is saved with none.
            If ReasonCode("PAYMENT STOPPED BY DRAWER") < 0 Then
                ' Unlike the two reasons above, subpatternNo is left unset here; the assert that
                ' follows reads the list again to show the row was saved.
                Assert.True(New breturnreason With {.reasonhead = "PAYMENT STOPPED BY DRAWER"}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            End If
            Assert.True(ReasonCode("PAYMENT STOPPED BY DRAWER") >= 0)
        Finally
            Threading.Thread.CurrentThread.CurrentUICulture = culture
        End Try
    End Sub

    ''' <summary>
    ''' Scans the code-and-description list for an exact, case-sensitive match on reasonhead and
    ''' returns the code of the first match. It returns -1 when the list is Nothing or has no such
    ''' row; -1 is the "not found" value the callers test with &lt; 0.
    ''' </summary>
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
        ' Two new savings accounts, one per cheque, so each balance check sees only its own
        ' cheque.
        Dim acs As Double() = {OpenSb("NINA PAI", checker), OpenSb("OMAR SHAH", checker)}
        Dim recs As New List(Of Integer)
        For i As Integer = 0 To 1
            ' For i = 0 and 1 this gives bank 101 with 2000 and cheque 501, then bank 102 with
            ' 2500 and cheque 502.
            Dim chq As bClearingTransactions = Cheque(acs(i), 101 + i, 2000D + i * 500D, 501 + i)
            Assert.True(chq.IsValid(), chq.ErrorStr)
            Assert.True(chq.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), chq.ErrorStr)
            ' The record numbers are kept to build the lot, return-marking and release strings
            ' below.
            recs.Add(chq.TrnAuto)
            Dim pass As New bClearingTransactions With {.Supervisor = checker, .AuthorisationNode = 3}
            ' Passed by the checker, who is not operator 1, the user who entered the cheque.
            Assert.True(pass.PassTrn(1001, chq.TrnAuto, WorkingDate), pass.ErrorStr)
        Next
        ' A cheque on a branch the clearing bank does not have is refused.
        Dim wrong As bClearingTransactions = Cheque(acs(0), 101, 100D, 503)
        ' Bank 101 has no branch 9 in ClearingMasters, so IsValid fails and ErrorStr holds Msg0310
        ' followed by a pipe.
        wrong.ClgBranch = 9
        Assert.False(wrong.IsValid())
        Assert.Equal(wrong.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0310") & "|", wrong.ErrorStr)

        Dim lot As New bClearingTransactions
        ' The list starts at the first cheque's record. The last field is 2 here and 1 in Deposit,
        ' matching how many cheques each call lots.
        Assert.True(lot.GenerateLotEntry(1001, 1S, "12/14/2026^" & recs(0) & "^0^2|", 1), lot.ErrorStr)
        Dim post As New bClearingTransactions With {.OperatorID = 1, .EntryNode = 3}
        Assert.True(post.PostClearing(1001, WorkingDate), post.ErrorStr)
        For i As Integer = 0 To 1
            ' Posting gives each account a shadow credit for its cheque: 2000 on the first account
            ' and 2500 on the second. The clear balance is checked only after release.
            Assert.Equal(2000D + i * 500D, Balance(acs(i)).AccountMaster.ShadowCr)
        Next

        ' The second cheque comes back unpaid for insufficient funds; the first is realised.
        Dim ret As New bClearingTransactions With {.OperatorID = 1, .Supervisor = checker, .EntryNode = 3}
        ' One return item in the form branch^date^record^reason|, marking the 2500 cheque with the
        ' insufficient-funds reason.
        Assert.True(ret.PostReturnMarking("1001^12/14/2026^" & recs(1) & "^" & Insufficient & "|"), ret.ErrorStr)
        Dim release As New bClearingTransactions With {.OperatorID = 1, .EntryNode = 3}
        ' Only recs(0) is released, so the first account's clear balance becomes 2000 and the
        ' returned cheque's account stays at 0.
        Assert.True(release.ReleaseClearing(1001, WorkingDate, Nothing, recs(0)), release.ErrorStr)
        Dim realised As bAccounts = Balance(acs(0))
        Assert.Equal(2000D, realised.AccountMaster.ClearBalance)
        Dim returned As bAccounts = Balance(acs(1))
        Assert.Equal(0D, returned.AccountMaster.ClearBalance)
        Dim back As New bOutwardReturn
        ' The return is read back by record, working date and branch. Insufficient is widened to
        ' Integer to compare with Reason1.
        Assert.True(back.GetRecord(recs(1), WorkingDate, 1001))
        Assert.Equal(2500D, back.Amount)
        Assert.Equal(CInt(Insufficient), back.Reason1)
    End Sub

    <Fact>
    Public Sub ABatchPassReportsTheChequeItsCheckerEnteredHimself()
        Client.Run(AddressOf BatchPassScenario)
    End Sub

    ' Two cheques passed together; the checker entered the second himself, so it stays unpassed
    ' and the batch reports the failure.
    Private Shared Sub BatchPassScenario()
        ClearingMasters()
        Dim checker As Integer = Setup()
        Dim acno As Double = OpenSb("RITA DAS", checker)
        Dim own As bClearingTransactions = Cheque(acno, 101, 800D, 602)
        ' The checker becomes the maker of this cheque, so the batch pass below refuses it.
        own.OperatorID = checker
        Dim other As bClearingTransactions = Cheque(acno, 101, 700D, 601)
        Dim list As String = ""
        ' The other cheque comes first in the list, so the pass of the good item is tried before
        ' the refused one.
        For Each chq As bClearingTransactions In {other, own}
            Assert.True(chq.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), chq.ErrorStr)
            ' Batch-pass items are branch^record^date|, a different field order from the lot and
            ' return-marking strings.
            list &= "1001^" & chq.TrnAuto & "^12/14/2026|"
        Next
        Dim batch As New bClearingTransactions With {.Supervisor = checker, .AuthorisationNode = 3}
        ' False because one item failed. The assert below shows the other cheque was still passed:
        ' a failure does not undo the items already passed.
        Assert.False(batch.PassTrnGlobally(EnumClass.TransactionPassRejectEnum.Pass, list))
        Dim first As New bClearingTransactions
        Assert.True(first.GetRecord(other.TrnAuto, WorkingDate, 1001))
        Assert.Equal(1S, first.Authorised)
        ' A reject of a cheque that is not on the day's file fails, and the batch reports it.
        Assert.False(New bClearingTransactions().RejectTrn(1001, 0, WorkingDate))
        Assert.False(batch.PassTrnGlobally(EnumClass.TransactionPassRejectEnum.Reject, "1001^0^12/14/2026|"))
    End Sub

    <Fact>
    Public Sub InwardChequesArePostedAndOneReturnedUnpaid()
        Client.Run(AddressOf InwardScenario)
    End Sub

    Private Shared Sub InwardScenario()
        ClearingMasters()
        Dim checker As Integer = Setup()
        Dim acno As Double = OpenSb("PRIYA NAIR", checker)
        ' Funds the account with 3000 through a realised outward cheque, and clear0 captures the
        ' balance after that.
        Deposit(acno, 3000D, checker)
        Dim clear0 As Decimal = Balance(acno).AccountMaster.ClearBalance

        ' Two cheques drawn on the account come in from the clearing house (city 1, bank 101's
        ' branch 1 presenting), each matched to the account.
        Dim items As New List(Of Integer)
        ' The second amount is far above the 3000 funded, and it is the cheque returned unpaid
        ' below.
        For Each amt As Decimal In {1200D, 90000D}
            Dim item As New bInwardClearingFile With {.ClgHouseId = 1, .ClgBankCityCd = 1, .ClgBankCd = 101, .ClgBrCd = 1,
                .OWNBrCityCd = 1, .OWNBankCd = 900, .OWNBrCd = 1, .FLDATE = WorkingDate, .FLAMT = amt,
                .FLCHQNO = 700001 + items.Count, .FLTRNCD = 10, .Status = 3, .BranchCode = 1001, .MultipleAcNos = "", .Remarks = ""}
            Assert.True(item.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            ' The new item's number is found in the clearing house's list (the latest of its cheque).
            Dim auto As Integer = 0
            ' Earlier runs may have left items with the same cheque number, so the largest Auto
            ' with that number is taken as the one just inserted.
            For Each row As DataRow In New bInwardClearingFile().GetList(1).Rows
                If CInt(row("FLCHQNO")) = item.FLCHQNO Then auto = Math.Max(auto, CInt(row("Auto")))
            Next
            ' Links the item to the account; its AcNo is checked after reading it back at the end.
            Assert.True(item.UpdateAcNo(auto, acno, "INWARD CLEARING", 3, ""))
            items.Add(auto)
        Next

        ' The first is debited to the account. A debit dated past the working date is refused.
        Dim paid As bDailyTransactions = InwardDebit(acno, 1200D, 700001)
        ' Inserted but not passed, so it shows as a 1200 shadow debit below while the clear
        ' balance is unchanged.
        Assert.True(paid.InsertUpdateRecord(), paid.ErrorStr)
        Dim late As bDailyTransactions = InwardDebit(acno, 90000D, 700002)
        ' One day past the working date, so IsValid fails with Trn0017. StartsWith is used because
        ' more messages may follow it in ErrorStr.
        late.TrnDate = WorkingDate.AddDays(1)
        Assert.False(late.IsValid())
        Assert.StartsWith(late.GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0017") & "|", late.ErrorStr)

        ' It goes back to the presenting bank unpaid, for insufficient funds.
        Dim ret As New bInwardReturn With {.BranchCode = 1001, .TrnDate = WorkingDate, .Acno = acno, .ChequeNo = 700002,
            .ChequeDate = #12/12/2026#, .BankCode = 101, .ClgBranchCode = 1, .ClgDate = WorkingDate, .Amount = 90000D,
            .Reason1 = Insufficient, .Operator_Renamed = 1, .Supervisor = checker, .Authorised = 1, .CurrencyCode = "INR",
            .CurrencyRate = 1, .CurrencyAmount = 90000D, .ClearBalance = clear0}
        ' The return is saved already authorised, carrying clear0 as the clear balance at return
        ' time.
        Assert.True(ret.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        ' The account is new on each run, so this is its only return of cheque 700002.
        Assert.Equal(1S, ret.NoofTimesChequeReturned(700002, acno))

        Dim check As bAccounts = Balance(acno)
        Assert.Equal(1200D, check.AccountMaster.ShadowDr)
        ' Neither the unpassed debit nor the return has moved the clear balance away from its
        ' value after the deposit.
        Assert.Equal(clear0, check.AccountMaster.ClearBalance)
        ' The items are marked: the first posted, the second returned.
        For i As Integer = 0 To 1
            Dim item As New bInwardClearingFile
            Assert.True(item.GetRecord(CShort(items(i))))
            ' The first item is marked posted and the second is given a remark; both changes are
            ' saved by update and read back below.
            If i = 0 Then item.Posted = 1 Else item.Remarks = "RETURNED"
            Assert.True(item.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Next
        Dim loaded As New bInwardClearingFile
        Assert.True(loaded.GetRecord(CShort(items(0))))
        Assert.Equal(1, loaded.Posted)
        Assert.True(loaded.GetRecord(CShort(items(1))))
        Assert.Equal("RETURNED", loaded.Remarks)
        Assert.Equal(acno, loaded.AcNo)
        Assert.Equal(WorkingDate, loaded.FLDATE)
        Assert.Equal(90000D, loaded.FLAMT)
    End Sub

    ' An inward clearing batch of city 1 (2 cheques, 1574) dispatched to the branches with GL entries
    ' asked: the city's clearing head is credited with the batch and the HO account of branch 1074,
    ' which takes the cheques, is debited its share, each by a voucher at the service branch.
    <Fact>
    Public Sub AnInwardBatchDispatchedWithGlEntriesPostsItsVouchers()
        Client.Run(AddressOf DispatchScenario)
    End Sub

    Private Shared Sub DispatchScenario()
        Setup()
        ' Branch 1074 is the branch that takes the dispatched cheques; its HO account mapping is
        ' entered only when missing.
        CopyBranch(1074, "J12 DISPATCH BRANCH", "J1074")
        Const HoHead As Double = 9999001001102
        OpenHead(HoHead, "J12 HO ACCOUNT OF 1074")
        Dim ho As New bBranchHOAccounts
        If Not ho.GetRecord(1074S) Then
            ho = New bBranchHOAccounts With {.BranchCode = 1074, .HOAccountNumber = HoHead, .CorrectedOpr = 1, .CorrectedNode = 3}
            Assert.True(ho.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Dim batch As New bChequesRecdClgHouse With {.EntryBranchCode = 1001, .CityCode = 1, .ClgDate = WorkingDate, .ClgType = 1,
            .NoOfCheques = 2, .Amount = 1574D, .OperatorID = 1, .Authorised = 1}
        Assert.True(batch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        ' Picks the inward-clearing vouchers of this amount at the service branch, in entry order,
        ' so the two new rows follow the earlier ones.
        Const Inward As String = "select acno, crdr from dailytransactions where branchcode = 1001 and amount = 1574 and particulars like 'Inward Clg Entry%' order by auto"
        ' Counting first lets reruns compare only the rows this run adds.
        Dim before As Integer = Rows(Inward).Rows.Count
        batch.BranchWiseDataDispatched = 1 : batch.ToGenerateGLEntries = True : batch.DispOperator = 1 : batch.DispNodeId = 3
        ' One branch item: 2 cheques, amount 1574, branch 1074. Together with the dispatch flags
        ' above, it makes the update post GL vouchers.
        batch.BranchDataListForGLEntries = "2^1574^1074^0|"
        Assert.True(batch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update), batch.ErrorStr)
        Dim posted As DataTable = Rows(Inward)
        Assert.Equal(before + 2, posted.Rows.Count)
        ' The clearing head's voucher is entered before the HO account's voucher of branch 1074.
        Assert.Equal({ClearingHead, HoHead}, {CDbl(posted.Rows(before)("acno")), CDbl(posted.Rows(before + 1)("acno"))})
        Assert.Equal({3, 6}, {CInt(posted.Rows(before)("crdr")), CInt(posted.Rows(before + 1)("crdr"))})
    End Sub

    ' A clearing debit of an inward cheque on the account, as the branch posts it.
    Friend Shared Function InwardDebit(ByVal acno As Double, ByVal amount As Decimal, ByVal chq As Integer) As bDailyTransactions
        ' Built but not saved: InwardScenario inserts one of these and only validates the other.
        Dim v As New bDailyTransactions With {.TrnProcessType = EnumClass.TransProcessEnum.ClearingTransaction, .BranchCode = 1001,
            .TrnDate = WorkingDate, .AcNo = acno, .CrDr = EnumClass.TransactionNatureEnum.ClearingDebit, .Amount = amount, .TrnType = EnumClass.TransactionTypeEnum.CLEARING,
            .VoucherTakenFrom = EnumClass.ModuleTypesEnum.ClearingModule, .VoucherType = EnumClass.VoucherTypesEnum.InwardClearing,
            .ChequeNumber = chq, .ChequeDate = #12/12/2026#, .CurrencyCode = "INR", .CurrencyRate = 1, .CurrencyAmount = amount,
            .Particulars = "INWARD CLEARING", .OperatorID = 1, .EntryNode = 3}
        ' The clearing details name bank 101, branch "1" and clearing type 1, the presenting bank
        ' of the inward items.
        v.ClearingDetails.BankCode = 101 : v.ClearingDetails.Branch = "1" : v.ClearingDetails.ClearingType = 1
        Return v
    End Function

    ' Funds the account through outward clearing: a cheque lodged, passed, lotted, posted and realised.
    Friend Shared Sub Deposit(ByVal acno As Double, ByVal amount As Decimal, ByVal checker As Integer)
        ' Bank 102 and cheque number 601 are used, so this deposit stays apart from the outward
        ' cheques on bank 101.
        Dim chq As bClearingTransactions = Cheque(acno, 102, amount, 601)
        Assert.True(chq.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), chq.ErrorStr)
        Dim rec As Integer = chq.TrnAuto
        ' The steps must run in this order: pass, lot, post, release. Each call works on the
        ' record number rec alone, so the deposit is realised by itself.
        Assert.True(New bClearingTransactions With {.Supervisor = checker, .AuthorisationNode = 3}.PassTrn(1001, rec, WorkingDate))
        Assert.True(New bClearingTransactions().GenerateLotEntry(1001, 1S, "12/14/2026^" & rec & "^0^1|", 1))
        Dim post As New bClearingTransactions With {.OperatorID = 1, .EntryNode = 3}
        Assert.True(post.PostClearing(1001, WorkingDate, Nothing, rec), post.ErrorStr)
        Dim release As New bClearingTransactions With {.OperatorID = 1, .EntryNode = 3}
        Assert.True(release.ReleaseClearing(1001, WorkingDate, Nothing, rec), release.ErrorStr)
    End Sub

    ''' <summary>
    ''' A new bAccounts is read each time, so the balances shown are those stored at the moment of
    ''' the call.
    ''' </summary>
    Private Shared Function Balance(ByVal acno As Double) As bAccounts
        Dim ac As New bAccounts
        Assert.True(ac.GetRecord(acno))
        Return ac
    End Function

    ''' <summary>
    ''' The lot, return-marking and batch strings spell this same date as text, so a change here
    ''' must be made in them as well.
    ''' </summary>
    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Const ClearingHead As Double = 9999001001101

    ''' <summary>
    ''' Returns a cheque lodged for collection, not yet saved. It credits acno and uses clearing
    ''' type 1 and branch 1 of the given bank; callers change fields before saving.
    ''' </summary>
    Private Shared Function Cheque(ByVal acno As Double, ByVal bank As Integer, ByVal amount As Decimal, ByVal no As Integer) As bClearingTransactions
        Return New bClearingTransactions With {.BranchCode = 1001, .Acno = acno, .Amount = amount, .ClgType = 1, .BankCode = bank,
            .ClgBranch = 1, .TrnType = EnumClass.TransactionTypeEnum.CLEARING, .CrDr = EnumClass.TransactionNatureEnum.ClearingCredit, .ChequeNumber = no, .ChequeDate = #12/10/2026#, .drawername = "DRAWER " & no,
            .VoucherType = EnumClass.VoucherTypesEnum.Clg_Transfer, .VoucherTakenFrom = EnumClass.ModuleTypesEnum.ClearingModule,
            .CurrencyCode = "INR", .OperatorID = 1, .EntryNode = 3, .Particulars = "CLEARING"}
    End Function

    ' The posting procedures (created by the client with the bank in day-end mode), the clearing GL
    ' head of city 1, branch 1001's presentation date and a checker; gives the checker's user code.
    Friend Shared Function Setup() As Integer
        ' The two posting procedures are created inside day-end mode; a failure reports the
        ' message the call returns.
        InDayEndMode(Sub()
                         Dim msg As String = ""
                         Dim db As New Solroza.Banking.CBS.CBSData.dDailytransactions
                         Assert.True(db.CreateGetNextDailyAutoProc(msg), msg)
                         Assert.True(db.CreateDailyTransStoredProc(msg), msg)
                     End Sub)
        Dim head As New bGLPL
        ' The head is created only once: the account row first, then its codes row, then the GLPL
        ' row.
        If Not head.GetRecord(ClearingHead) Then
            Dim ac As New bAccounts With {.AcNo = ClearingHead, .BranchCode = 1001, .AcType = 1, .BaseType = 1, .CurrencyCode = "INR",
                .Name = "CLEARING ACCOUNT", .OpeningDate = WorkingDate, .ProcessOver = 1, .BalanceVisibleLevel = "0", .AllowAccessFromOtherBranch = 1}
            Assert.True(ac.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), ac.ErrorStr)
            Assert.True(New bAccountCodes With {.Acno = ClearingHead, .BranchCode = 1001}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            head.AcNo = ClearingHead : head.BranchCode = 1001 : head.IsNewGLPLEntry_UPdate = True
            Assert.True(head.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Dim city As New bCities
        Assert.True(city.GetRecord(1S))
        ' City 1's clearing GL account is pointed at this head; the dispatch scenario expects it
        ' in the first voucher.
        If city.ClearingGLAc <> ClearingHead Then
            city.ClearingGLAc = ClearingHead
            Assert.True(city.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
        Dim branch As New bBranchMaster
        Assert.True(branch.GetRecord(1001))
        ' A presentation date is set only when the branch has none, so a date already kept is left
        ' alone.
        If Not IsDate(branch.ClgPresentationDt) Then
            branch.ClgPresentationDt = WorkingDate
            Assert.True(branch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
        ' Passing levels are kept per branch grade; admin's level 9 may post on accounts of
        ' other branches.
        If Val(branch.BranchGrade) = 0 Then
            branch.BranchGrade = "1"
            Assert.True(branch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
        Dim pl As New bPassingLevel
        ' Level 9 of grade 1 in INR is written when it is missing or does not allow posting on
        ' other branches' accounts. Limits of 100000 are filled only when CreditTransfer is zero,
        ' so limits already set are kept.
        If Not pl.GetRecord(9S, 1S, "INR") OrElse pl.IBEntryAllowed = 0 Then
            pl.Code = 9 : pl.BranchGrade = 1 : pl.CurrencyCode = "INR" : pl.IBEntryAllowed = 1
            If pl.CreditTransfer = 0 Then
                pl.CreditCash = 100000D : pl.CreditTransfer = 100000D : pl.DebitCash = 100000D : pl.DebitTransfer = 100000D
            End If
            Assert.True(pl.InsertUpdateRecord())
        End If
        ' Savings accounts take their first entry by clearing.
        Dim sb As New bAccountType
        Assert.True(sb.GetRecord(10, "INR"))
        If sb.FirstEntryClgAllowed <> 1 Then
            sb.FirstEntryClgAllowed = 1
            Assert.True(sb.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
        ' The checker's user code returned here is the supervisor the scenarios pass with.
        Return Checker()
    End Function

    <Fact>
    Public Sub ChequeReturnedByTheClearingHouseIsSavedAndReadBack()
        Client.Run(AddressOf RbiReturnScenario)
    End Sub

    ' A cheque the clearing house sends back is recorded (bChqReturnFromRBI) and read back.
    Private Shared Sub RbiReturnScenario()
        Dim ret As New bChqReturnFromRBI With {.ReturnDate = WorkingDate, .BranchCode = 1001, .BCBCode = "101001",
            .ChqNo = 700101, .ChqDate = WorkingDate, .Amount = 500D, .Returned = 1}
        Assert.True(ret.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim back As New bChqReturnFromRBI
        ' AutoID is filled by the insert and, with the date and branch, is the key the record is
        ' read back by.
        Assert.True(back.GetRecord(ret.AutoID, WorkingDate, 1001))
        Assert.Equal(700101, back.ChqNo)
    End Sub

    <Fact>
    Public Sub AClearingFilesRowsSavedTogetherEachGetTheirOwnSerial()
        Client.Run(AddressOf AsciiScenario)
    End Sub

    ' Two rows of an imported clearing file saved in one call (dTrnClearingAscii) are numbered 1 and 2
    ' in their batch.
    Private Shared Sub AsciiScenario()
        Dim db As New Solroza.Banking.CBS.CBSData.dTrnClearingAscii
        ' A new batch id is taken per run, so the serials checked below start again at 1.
        Dim batch As Integer = db.GetNextBatchId(1001)
        ' Serial 0 is used to get a table shaped like the stored rows; the new rows are added to
        ' it.
        Dim rs As DataTable = db.GetRecord(1001, batch, 0)
        For Each amt As Decimal In {700D, 800D}
            Dim r As DataRow = rs.NewRow
            ' Both rows are given serial 0; the insert numbers them 1 and 2, as the reads by
            ' serial show.
            r("BranchCode") = 1001 : r("BatchID") = batch : r("BatchSrNo") = 0 : r("TrnDate") = WorkingDate : r("Amount") = amt
            rs.Rows.Add(r)
        Next
        Assert.True(db.InsertUpdateRecord(rs))
        Assert.Equal(700D, CDec(db.GetRecord(1001, batch, 1).Rows(0)("Amount")))
        Assert.Equal(800D, CDec(db.GetRecord(1001, batch, 2).Rows(0)("Amount")))
    End Sub

    <Fact>
    Public Sub AForwardClearingChequesCreditsAreSavedAndReadBack()
        Client.Run(AddressOf ForwardCreditScenario)
    End Sub

    ' Two credits of one forward-clearing cheque, each saved as bForwardBooking saves them, are
    ' numbered 1 and 2 and read back.
    Private Shared Sub ForwardCreditScenario()
        For Each amt As Decimal In {300D, 400D}
            ' Both credits share Auto 9101, date and branch; the insert gives each its own serial,
            ' and serial 2 reads back the 400 credit.
            Dim credit As New bTrnFwdClgMultipleCredit With {.Auto_Renamed = 9101, .TrnDate = WorkingDate, .BranchCode = 1001,
                .Acno = 1001010000001L, .CreditAcno = 1001010000002L, .Amount = amt, .CreditDate = WorkingDate, .ValueDate = WorkingDate}
            Assert.True(credit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Next
        Dim read As New bTrnFwdClgMultipleCredit
        Assert.True(read.GetRecord(9101, WorkingDate, 1001, 2S))
        Assert.Equal(400D, read.Amount)
    End Sub

    ' An authorised customer with a passed SB account (type 10).
    Friend Shared Function OpenSb(ByVal name As String, ByVal checker As Integer) As Double
        Dim no As Integer = NewCustomer(1001, name)
        Dim ac As New bAccounts
        ac.NewAccountInitialise()
        ' The next account number is the last type-10 number at branch 1001 plus one, or
        ' 1001010000001 when none exists yet.
        Dim last As Long = ac.GetLastAccountNo(1001, 10)
        ac.AcNo = If(last = 0, 1001010000001L, last + 1)
        ac.BranchCode = 1001 : ac.AcType = 10 : ac.CurrencyCode = "INR" : ac.BaseType = ac.gBaseTypeByAcType(10, "INR")
        ac.CustomerNumber = no : ac.Name = name
        ac.OpeningDate = WorkingDate : ac.OperatorID = 1 : ac.Authorised = 1 : ac.BalanceVisibleLevel = "0"
        ac.AllowAccessFromOtherBranch = 1
        ' The steps run in order: general details, then statistics codes keyed to the new number,
        ' then the process-over update, then the checker's pass.
        Assert.True(ac.SaveGeneralDetails(EnumClass.AcAddEditEnum.Add))
        ac.StatisticsCodes.Acno = ac.AcNo : ac.StatisticsCodes.BranchCode = 1001
        Assert.True(ac.SaveStatCodes(EnumClass.AcAddEditEnum.Add))
        ' The opening screens are done: the client marks the process over.
        ac.ProcessOver = 1
        Assert.True(ac.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim pass As New bAccounts With {.Supervisor = checker, .AuthoNode = 3}
        ' Passed by the checker, not by operator 1, the user who opened the account.
        Assert.True(pass.Pass(ac.AcNo), pass.ErrorStr)
        Return ac.AcNo
    End Function

End Class
