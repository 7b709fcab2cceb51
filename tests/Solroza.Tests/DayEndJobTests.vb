Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J26 branch day end, bank day end and day begin, run as the client runs them on the SQL Server
' stand-in with the database folder's starting data (bank and branch 1001 working on 14-Dec-2026).
' The day end runs on a branch of its own (26) with two transfer batches, one left unpassed; the
' day begin moves the whole bank past a holiday on 15-Dec, so that scenario puts the bank and the
' branches back on 14-Dec, open, when it ends, on the database of its own it runs on; so does the day
' begin from 31-Dec, which opens January's transaction table and copies December's month-end balances,
' and so does the year end on 31-Mar-2027 (the bank's year end): the PL heads' balances go to the
' currency's year-end head and the day begin moves the bank's year end on by a year. A transfer master entry
' numbered past 32767 is loaded and edited.
Public Class DayEndJobTests

    Private Const Branch As Integer = 26
    Private Const DrHead As Double = 9999026002601
    Private Const CrHead As Double = 9999026002602
    Private Const PlHead As Double = 9999002002603
    Private Const InitHead As Double = 9999026002604
    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Shared ReadOnly Holiday As Date = #12/15/2026#

    <Fact>
    Public Sub TheBranchClosesOnlyOnceAllIsPassed()
        Client.Run(AddressOf BranchDayEndScenario)
    End Sub

    Private Shared Sub BranchDayEndScenario()
        Prepare()
        ' The branch's ledger snapshot (report 2) lists its own branch's heads only.
        Dim snap As DataTable = New bBranchDayEnd().GetSnapReport(2, WorkingDate, WorkingDate, Branch)
        Assert.Equal({Branch}, snap.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("branchcode"))).Distinct().ToArray())
        Dim pending As Integer = 0
        Try
            Dim passed As Integer = EnterBatch(120D)
            pending = EnterBatch(80D)
            PassBatch(EnumClass.TransactionPassRejectEnum.Pass, passed)

            ' The unpassed batch holds the day end back: the list names the transfer batches.
            Dim dayEnd As New bBranchDayEnd
            Dim canGoAhead As Boolean = True
            Assert.Equal("1 Transfer vouchers ^" & CInt(EnumClass.TranType.TransferTrn) & "|", dayEnd.GetUnAuthorisedList(Branch, canGoAhead, WorkingDate))
            Assert.False(canGoAhead)

            PassBatch(EnumClass.TransactionPassRejectEnum.Pass, pending)
            pending = 0
            CloseBranch()
            ' A second day end on a closed branch is refused.
            Dim again As New bBranchDayEnd
            Assert.False(again.DoBranchDayEnd(Branch, 1))
            Assert.Equal(again.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0102") & "|", again.ErrorStr)
        Finally
            If pending <> 0 Then PassBatch(EnumClass.TransactionPassRejectEnum.Reject, pending)
            SetBranch(Branch, WorkingDate, Nothing)
        End Try
    End Sub

    ' The day begin works on the whole bank (the day's vouchers to the month table, every branch to
    ' the next date), so it runs on a database of its own that no other test shares (.ci/run).
    <Fact>
    Public Sub ATransferMasterEntryNumberedPastTheShortRangeIsLoadedAndEdited()
        Client.Run(AddressOf MasterScenario)
    End Sub

    ' A transfer master entry (FriTransMaster: the account pair of an automatic transfer) numbered above
    ' 32767, loaded and edited through bFriTransMaster.
    Private Shared Sub MasterScenario()
        Dim db As New Db
        Dim auto As Integer = Math.Max(40000, CInt(db.Scalar("select isnull(max(Auto),0)+1 from FriTransMaster")))
        db.Execute("insert into FriTransMaster (Auto, FromAcNo, ToAcNo, TransferIndicator, IsReverse) values (" & auto & ", " & DrHead & ", " & CrHead & ", 'R', 0)")
        Dim entry As New bFriTransMaster With {.CorrectedOpr = 1, .CorrectedNode = 3, .CorrectedBranchCode = 1001}
        Assert.True(entry.GetRecord(auto))
        Assert.Equal(DrHead, entry.FromAcNo)
        entry.ToAcNo = InitHead
        Assert.True(entry.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim back As New bFriTransMaster
        Assert.True(back.GetRecord(auto))
        Assert.Equal(InitHead, back.ToAcNo)
    End Sub

    <Fact>
    Public Sub TheDayBeginsOnTheNextWorkingDayAndTheOldDateIsClosed()
        Client.Run(AddressOf DayBeginScenario, "cbsdaybegin")
    End Sub

    Private Shared Sub DayBeginScenario()
        Prepare()
        Dim lastTrn As New bBranchMaster
        Assert.True(lastTrn.GetRecord(1001))
        Try
            Dim passed As Integer = EnterBatch(60D)
            PassBatch(EnumClass.TransactionPassRejectEnum.Pass, passed)
            CloseBranch()

            ' Bank day end, then day begin on the next working day past the bank's holiday.
            Dim cal As New bCalender With {.HolidayCode = 1, .HolidayDate = Holiday}
            If cal.IsValid(Branch & "|9999|", Holiday, 1) Then Assert.True(cal.MarkHolidays(Branch & "|9999"))
            SetBankLock(1)
            Dim newDate, oldDate As Date
            Dim begin As New bDayBegin With {.UserId = 1, .NodeID = 3}
            Assert.True(begin.DayBegin(newDate, oldDate), begin.ErrorMessage)
            Assert.Equal(WorkingDate, oldDate)
            Assert.Equal(#12/16/2026#, newDate)
            Dim bank As New bBankParameters
            Assert.True(bank.GetRecord())
            Assert.Equal(newDate, bank.WorkingDate)
            Dim opened As New bBranchMaster
            Assert.True(opened.GetRecord(Branch))
            Assert.Equal(newDate, opened.WorkingDate)
            Assert.Equal(0S, opened.SystemLock)
            Assert.True(New bDayBegin().OpenBankSystemLock())

            ' A voucher on the old date is now refused.
            Dim late As bDailyTransactions = Voucher(Branch, CrHead, EnumClass.TransactionNatureEnum.Credit, 10D, "J26 TRANSFER")
            Assert.False(late.IsValid())
            Assert.Equal(late.GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0017") & "|", late.ErrorStr)
        Finally
            Restore(lastTrn.LastTrnDate)
        End Try
    End Sub

    ' From the last day of the month the day begin opens the new month: its transaction table, and
    ' the month-end balance copies of the old month (the bank and the branches back on 14-Dec after).
    <Fact>
    Public Sub TheDayBeginAtMonthEndOpensTheNewMonth()
        Client.Run(AddressOf MonthEndScenario, "cbsdaybegin")
    End Sub

    Private Shared Sub MonthEndScenario()
        Prepare()
        Dim lastTrn As New bBranchMaster
        Assert.True(lastTrn.GetRecord(1001))
        Dim monthEnd As Date = #12/31/2026#
        Try
            Dim bank As New bBankParameters
            Assert.True(bank.GetRecord())
            bank.WorkingDate = monthEnd
            Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
            SetBranch(1001, monthEnd, Nothing)
            SetBranch(9999, monthEnd, Nothing)
            SetBranch(Branch, monthEnd, Nothing)
            CloseBranch(monthEnd)
            SetBankLock(1)
            Dim newDate, oldDate As Date
            Dim begin As New bDayBegin With {.UserId = 1, .NodeID = 3}
            Assert.True(begin.DayBegin(newDate, oldDate), begin.ErrorMessage)
            Assert.Equal(#1/1/2027#, newDate)
            Dim db As New dDayBegin
            Assert.True(db.CheckTableExists("TrnJan2027"))
            For Each name As String In {"GLPLDec2026", "MasterDec2026", "DepositDec2026"}
                Assert.True(db.CheckTableExists(name), name)
            Next
        Finally
            Restore(lastTrn.LastTrnDate)
        End Try
    End Sub

    ' On the bank's year end the branch's PL head's balance is taken into the year's PL balances
    ' (PLBalances2027) and posted to the currency's PL init head; the day begin moves the year end on.
    <Fact>
    Public Sub TheYearEndTakesThePlHeadsToTheInitHeadAndMovesTheYearEnd()
        Client.Run(AddressOf YearEndScenario, "cbsdaybegin")
    End Sub

    Private Shared Sub YearEndScenario()
        Prepare()
        OpenHead(PlHead, "J26 INTEREST INCOME", Branch, acType:=2)
        OpenHead(InitHead, "J26 PL INIT YEAR END", Branch)
        Dim inr As New bCurrency
        Assert.True(inr.GetRecord("INR"))
        If inr.InitPLGLAcno <> InitHead Then
            inr.InitPLGLAcno = InitHead
            Assert.True(inr.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
        Dim lastTrn As New bBranchMaster
        Assert.True(lastTrn.GetRecord(1001))
        Dim bank As New bBankParameters
        Assert.True(bank.GetRecord())
        Dim yearEnd As Date = CDate(bank.YearEndDate)
        Dim halfYear As Object = bank.HalfYearEndingDate, quarter As Object = bank.QuarterEndingDate
        ' Before the year end's date the year end is refused.
        Dim early As New bBranchDayEnd
        Assert.False(early.IsValidForYearEnd())
        Assert.Equal(early.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0105") & "|", early.ErrorStr)
        Try
            bank.WorkingDate = yearEnd
            Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
            ' The month tables up to the year end's, as the day begins of their first days make them.
            For m As Short = 1 To CShort(yearEnd.Month)
                Call New dDayBegin().CreateMonthTrnTable(m, CShort(yearEnd.Year))
            Next
            SetBranch(1001, yearEnd, Nothing)
            SetBranch(9999, yearEnd, Nothing)
            SetBranch(Branch, yearEnd, Nothing)
            PassBatch(EnumClass.TransactionPassRejectEnum.Pass, EnterBatch(50D, PlHead, yearEnd))
            CloseBranch(yearEnd)

            Dim dayEnd As New bBranchDayEnd
            Assert.True(dayEnd.IsValidForYearEnd(), dayEnd.ErrorStr)
            Dim where As String = " where branchcode = " & Branch & " and acno = " & PlHead
            Dim opening As Decimal = CDec(Rows("select isnull(openingbalance, 0) from branchglpl" & where).Rows(0)(0))
            Assert.True(dayEnd.PLBalanceInitForYearEnd(Branch, yearEnd, 1, 3))
            ' The PL head's balance (its opening and the day's credit) is debited to it and credited to the init head.
            Dim pl As Decimal = CDec(Rows("select closingbalance from PLBalances" & yearEnd.Year & where).Rows(0)(0))
            Assert.Equal(opening + 50D, pl)
            Dim init As DataTable = Rows("select acno, crdr, amount from dailytransactions where particulars like 'PL Init Year End%' and acno in (" & PlHead & "," & InitHead & ") order by crdr")
            Assert.Equal({InitHead, PlHead}, init.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("acno"))).ToArray())
            Assert.Equal({pl, pl}, init.Rows.Cast(Of DataRow).Select(Function(r) CDec(r("amount"))).ToArray())
            Assert.Equal(0D, Balance(PlHead, head:=True))

            SetBankLock(1)
            Dim newDate, oldDate As Date
            Dim begin As New bDayBegin With {.UserId = 1, .NodeID = 3}
            Assert.True(begin.DayBegin(newDate, oldDate), begin.ErrorMessage)
            Assert.Equal(yearEnd.AddDays(1), newDate)
            Dim moved As New bBankParameters
            Assert.True(moved.GetRecord())
            Assert.Equal(yearEnd.AddYears(1), CDate(moved.YearEndDate))
            Assert.Equal(CDate(halfYear).AddMonths(6), CDate(moved.HalfYearEndingDate))
        Finally
            Restore(lastTrn.LastTrnDate)
            bank = New bBankParameters
            Assert.True(bank.GetRecord())
            bank.YearEndDate = yearEnd : bank.HalfYearEndingDate = halfYear : bank.QuarterEndingDate = quarter
            Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End Try
    End Sub

    ' The branch's day end once nothing is left unpassed: the branch is locked.
    Private Shared Sub CloseBranch(Optional ByVal day As Date = #12/14/2026#)
        Dim dayEnd As New bBranchDayEnd
        Dim canGoAhead As Boolean
        Assert.Equal("", dayEnd.GetUnAuthorisedList(Branch, canGoAhead, day))
        Assert.True(canGoAhead)
        Assert.True(dayEnd.DoBranchDayEnd(Branch, 1), dayEnd.ErrorStr)
        Dim closed As New bBranchMaster
        Assert.True(closed.GetRecord(Branch))
        Assert.Equal(1S, closed.SystemLock)
        Assert.True(closed.IsDayEndOver(Branch))
    End Sub

    Private Shared Sub Prepare()
        CreatePostingProcedures()
        OpenBranch()
        OpenHead(DrHead, "J26 TRANSFER DEBITS", Branch)
        OpenHead(CrHead, "J26 TRANSFER CREDITS", Branch)
        SetPassingLimit(9, 100000D)
    End Sub

    ' The bank and the branches back on 14-Dec-2026, open; the holiday and the day begin's balance
    ' snapshots of the new date gone, so the scenario runs again on the same database.
    Private Shared Sub Restore(ByVal lastTrnDate As Object)
        Call New bCalender().DeleteHoliday(Branch & ",9999", Holiday)
        Dim bank As New bBankParameters
        Assert.True(bank.GetRecord())
        Dim newDate As Date = bank.WorkingDate
        bank.WorkingDate = WorkingDate
        bank.SystemLock = 0
        Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        SetBranch(1001, WorkingDate, lastTrnDate)
        SetBranch(9999, WorkingDate, lastTrnDate)
        SetBranch(Branch, WorkingDate, lastTrnDate)
        If newDate <> WorkingDate Then
            Dim db As New dDayBegin
            For Each name As String In {"glpl", "accounts", "master", "deposit"}
                db.DropTableExist(name & newDate.ToString("yyyyMMdd"), True)
            Next
        End If
    End Sub

    Private Shared Sub SetBranch(ByVal code As Integer, ByVal day As Date, ByVal lastTrnDate As Object)
        Dim br As New bBranchMaster
        Assert.True(br.GetRecord(code))
        br.WorkingDate = day
        If lastTrnDate IsNot Nothing Then br.LastTrnDate = lastTrnDate
        br.SystemLock = 0
        Assert.True(br.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
    End Sub

    ' Branch 26, a copy of branch 1001 under its own code and grade 1 (the passing levels' grade).
    Private Shared Sub OpenBranch()
        Dim br As New bBranchMaster
        If br.GetRecord(Branch) Then Return
        Assert.True(br.GetRecord(1001))
        br.Code = Branch
        br.Name = "DAY END BRANCH"
        br.AlphaCode = "DAYEND"
        br.BranchGrade = "1"
        Assert.True(br.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
    End Sub


    Private Shared Sub SetBankLock(ByVal value As Short)
        Dim bank As New bBankParameters
        Assert.True(bank.GetRecord())
        bank.SystemLock = value
        Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
    End Sub



    Private Shared Function EnterBatch(ByVal amount As Decimal, Optional ByVal crAc As Double = CrHead, Optional ByVal day As Date = #12/14/2026#) As Integer
        Dim dr As bDailyTransactions = Voucher(Branch, DrHead, EnumClass.TransactionNatureEnum.TransferDebit, amount, "J26 TRANSFER", day)
        Assert.True(dr.IsValid(), dr.ErrorStr)
        Assert.True(dr.InsertUpdateRecord(), dr.ErrorStr)
        Dim cr As bDailyTransactions = Voucher(Branch, crAc, EnumClass.TransactionNatureEnum.Credit, amount, "J26 TRANSFER", day)
        cr.ScrollID = dr.ScrollID
        cr.TDBatchNumber = dr.TDBatchNumber
        Assert.True(cr.IsValid(), cr.ErrorStr)
        Assert.True(cr.InsertUpdateRecord(), cr.ErrorStr)
        Return dr.ScrollID
    End Function

    Private Shared Sub PassBatch(ByVal how As EnumClass.TransactionPassRejectEnum, ByVal scroll As Integer)
        Dim autho As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(autho.PassTransferBatch(how, scroll, Branch), autho.ErrorStr)
    End Sub

    ' The day end's cancel square-off run over the pointer entries sent to the gateway: an entry whose
    ' cancel pair is not at the remitting branch posts nothing, and the run reports that it went through;
    ' so does the bad-debt provision run on a day when no loan type's provision is due.
    <Fact>
    Public Sub TheDayEndPostingRunsReportSuccess()
        Client.Run(AddressOf CancelSquareOffScenario)
    End Sub

    Private Shared Sub CancelSquareOffScenario()
        Dim auto As Integer = CInt(Rows("select isnull(max(Auto), 0) + 1 from PointerTransactions").Rows(0)(0))
        Dim db As New Db
        db.Execute("insert into PointerTransactions (Auto, TrnDate, BranchCode, RemBrCode, Acno, CrDr, Amount, SendToGateway, Status) values (" &
                   auto & ", '20261214', 1001, 1002, 1001001000001, 3, 400, 1, 0)")
        Try
            Dim run As New bFriTrans With {.WorkingDate = WorkingDate, .NodeID = 3, .UserId = 1}
            Assert.True(run.GenerateCancelPointerSQROFFEntries(1))
            Assert.Empty(Rows("select Auto from DailyTransactions where Particulars = 'Cancel Square OFF Entry' and AcNo = 1001001000001").Rows)
            Assert.True(run.BaddebtProvision(#1/1/2000#))
        Finally
            db.Execute("delete from PointerTransactions where Auto = " & auto)
        End Try
    End Sub

End Class
