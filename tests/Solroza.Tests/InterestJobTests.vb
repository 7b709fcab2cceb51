Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J18 interest, run as the client runs it on the SQL Server stand-in at the loan test's branch 1019:
' two SB accounts credited with 10000 and 25000 from a GL head on 14-Dec-2026, each with its credit
' rate of 4% from 1-Oct-2026 (bRateMaster); the interest run's options checked (bIntCalc) and the
' credit interest of the quarter to 31-Dec worked out day by day on their balances (bSBCAintCal) and
' stored on the account (party effect), then applied to each account (bIntApply.ApplyIntForAcNo) by an
' interest-applied voucher (type 1010). Then a cash-credit account's debit interest, worked out and
' applied, which also enters it in the account's interest master (bIntApply.fTrsfDataToInterestMaster).
' An account's amortisation pattern checked before entry and change (bAmortiseAcNoPattern.IsValid).
Public Class InterestJobTests

    Private Const FundHead As Double = 1019999001801
    Private Const PaidHead As Double = 1019999001802
    Private Shared ReadOnly QuarterEnd As Date = #12/31/2026#

    <Fact>
    Public Sub SavingsInterestOfTheQuarterIsWorkedOutOnTheBalances()
        Client.Run(AddressOf InterestScenario)
    End Sub

    Private Shared Sub InterestScenario()
        CreatePostingProcedures()
        CopyBranch(LoanJobTests.Br, "J19 BRANCH", "J19", True)
        SetPassingLimit(9, 1000000D, LoanJobTests.Br)
        FirstEntryByTransfer(10)
        OpenHead(FundHead, "J18 FUNDING", LoanJobTests.Br)
        InterestPaidHead()

        ' The interest run needs credit, debit or against-clearing interest ticked.
        Dim run As New bIntCalc With {.OptPrint = 0, .frmoptAddReplace = 1, .txtStartDate = #10/1/2026#, .txtEndDate = QuarterEnd}
        Assert.False(run.IsValid(0))
        Assert.Equal(run.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0932"), run.ErrorStr)
        ' Debit interest ticked alone is enough.
        Dim drRun As New bIntCalc With {.OptPrint = 0, .frmoptAddReplace = 1, .ChkDebit = 1, .txtStartDate = #10/1/2026#, .txtEndDate = QuarterEnd}
        Assert.True(drRun.IsValid(0), drRun.ErrorStr)

        For Each a In {New With {.Balance = 10000D, .Interest = 19.73D, .Applied = 20D}, New With {.Balance = 25000D, .Interest = 49.32D, .Applied = 49D}}
            Dim sb As Double = LoanJobTests.OpenAccount("ANIL DESAI", 10, 0)
            Dim autho As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
            Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, LoanJobTests.Transfer(FundHead, sb, a.Balance), LoanJobTests.Br), autho.ErrorStr)
            Dim rate As New bRateMaster With {.BranchCode = LoanJobTests.Br, .Acno = sb, .AdditionDate = LoanJobTests.WorkingDate,
                .EffectiveDate = #10/1/2026#, .ExpiredDate = DBNull.Value, .CreditRate = 4D, .Operator_Renamed = 1, .Authorised = 1}
            Assert.True(rate.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))

            run = New bIntCalc With {.OptPrint = 0, .frmoptAddReplace = 1, .ChkCredit = 1, .txtStartDate = LoanJobTests.WorkingDate,
                .txtEndDate = QuarterEnd, .txtStartNo = sb, .txtEndNo = sb}
            Assert.True(run.IsValid(0), run.ErrorStr)
            ' 18 days (14th to 31st) at the day's balance and 4%: balance x 4 x 18 / 36500.
            Dim calc As New bSBCAintCal With {.UserStartDate = LoanJobTests.WorkingDate, .UserEndDate = QuarterEnd, .EndDate = QuarterEnd, .ChkCredit = 1, .PartyEffect = 1}
            calc.fFindSavingsInt(sb, False)
            Assert.Equal(a.Interest, calc.NetCrIntCalculated)
            Assert.Equal(18, calc.TempIntCalcDataTable.Rows.Count)
            Assert.Equal(a.Balance, CDec(calc.TempIntCalcDataTable.Rows(17)("DrBalance")))

            ' Applied as on the quarter end: the interest the calculation stored, rounded to the rupee
            ' (the branch's credit round-off 1), is credited to the account and debited to the type's
            ' interest-paid head; the account master's pending interest is cleared.
            Dim paidBefore As Decimal = Balance(PaidHead, True)
            Dim apply As New bIntApply With {.OperatorID = 1, .EntryNode = 3, .ChkApplyCrInt = 1}
            apply.ApplyIntForAcNo(sb, QuarterEnd)
            Dim ac As New bAccounts
            Assert.True(ac.GetRecord(sb))
            Assert.Equal(a.Balance + a.Applied, ac.AccountMaster.ClearBalance)
            Assert.Equal(0D, ac.AccountMaster.CrInterest)
            Assert.Equal(QuarterEnd, CDate(ac.AccountMaster.CrInterestApplDate))
            Assert.Equal(paidBefore - a.Applied, Balance(PaidHead, True))
            ' The credit is an interest-applied voucher (type 1010, as the savings interest certificate reads it).
            Assert.Equal(1010, CInt(Rows("select vouchertype from dailytransactions where crdr = 3 and particulars like 'Normal Cr. Int.%' and acno = " & sb).Rows(0)(0)))
        Next
        ' Clearing a calculation's stored history by its report description reports the deletion as done.
        Assert.True(New bIntCalc().DeleteIntCalcData("J18 QUARTER"))

        ' A cash-credit account (type 40, base type 4) drawn 30000 within its limit of 50000, at a debit
        ' rate of 12% from 1-Oct-2026: its debit interest of the 18 days to 31-Dec is worked out on the
        ' debit balance (bCCODIntCal) and applied (bIntApply, debit interest ticked), which also moves it
        ' into the account's interest master (InterestMaster: nature 1, debit interest, as on the quarter end).
        FirstEntryByTransfer(CcType)
        LoanJobTests.MaxLimitPerAccount(CcType, 500000D)
        Dim cc As Double = LoanJobTests.OpenAccount("ANIL DESAI", CcType, 0)
        Dim lmt As bLimitAccount = LoanJobTests.Limit(cc, 50000D)
        Assert.True(lmt.IsValid(), lmt.ErrorStr)
        Assert.True(lmt.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(New bLimitAccount With {.AuthorisationNode = 3}.Pass(EnumClass.AuthoIDEnum.Limit_Acc, LoanJobTests.Br, cc, 1S, 2))
        Dim draw As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(draw.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, LoanJobTests.Transfer(cc, FundHead, 30000D), LoanJobTests.Br), draw.ErrorStr)
        Assert.True(New bRateMaster With {.BranchCode = LoanJobTests.Br, .Acno = cc, .AdditionDate = LoanJobTests.WorkingDate, .EffectiveDate = #10/1/2026#,
            .ExpiredDate = DBNull.Value, .DebitAmount1 = 99999999D, .DebitRate1 = 12D, .Operator_Renamed = 1, .Authorised = 1}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim ccCalc As New bCCODIntCal With {.UserStartDate = LoanJobTests.WorkingDate, .UserEndDate = QuarterEnd, .EndDate = QuarterEnd, .ChkDebit = 1, .PartyEffect = 1}
        ccCalc.fFindLoanInt(cc)
        Dim ccAc As New bAccounts
        Assert.True(ccAc.GetRecord(cc))
        Dim drInt As Decimal = ccAc.AccountMaster.DrInterest
        Assert.Equal(177.53D, drInt)
        ' The debit application saves its detail row through a procedure the client creates.
        Dim msg As String = ""
        Assert.True(New dIntCalc().CreateIntdetailusUpdateStoredProc(msg), msg)
        Dim drApply As New bIntApply With {.OperatorID = 1, .EntryNode = 3, .ChkApplyDrInt = 1}
        drApply.ApplyIntForAcNo(cc, QuarterEnd)
        Dim im As DataTable = Rows("select intnature, amount, netamount, effdate, intapplydate from interestmaster where acno = " & cc)
        Assert.Equal(1, im.Rows.Count)
        Assert.Equal({1D, drInt, drInt}, {CDec(im.Rows(0)("intnature")), CDec(im.Rows(0)("amount")), CDec(im.Rows(0)("netamount"))})
        Assert.Equal(QuarterEnd, CDate(im.Rows(0)("intapplydate")))
        ' The interest, rounded to the rupee (the branch's debit round-off), is debited to the account.
        Assert.True(ccAc.GetRecord(cc))
        Assert.Equal(-30178D, ccAc.AccountMaster.ClearBalance)
    End Sub

    ' A savings credit rate pattern (bCreditRatePattern) entered from 1-Apr-2025 at 3.5%, then its rate
    ' changed to 4% from 1-Oct-2025: the running period is closed the day before and a new one opened;
    ' a change from 1-Jan-2027 closes that one in turn and opens a period that stays open.
    <Fact>
    Public Sub ACreditRatePatternsRateIsChangedFromADate()
        Client.Run(AddressOf RatePatternScenario)
    End Sub

    Private Shared Sub RatePatternScenario()
        Dim code As Short = CShort(Rows("select isnull(max(code),0) + 1 from CreditRatePattern").Rows(0)(0))
        Dim p As New bCreditRatePattern With {.Code = code, .Description = "J18 SB PATTERN", .StartingDate = #4/1/2025#,
            .Amount1 = 99999999D, .Rate1 = 3.5D, .Saving = 1, .lngUserID = 1}
        Assert.True(p.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))

        Dim change As New bCreditRatePattern With {.Code = code, .Description = "J18 SB PATTERN", .Amount1 = 99999999D, .Rate1 = 4D,
            .Saving = 1, .lngUserID = 1}
        Assert.True(change.UpdateDateAndRateChange(code, #10/1/2025#))
        Assert.True(p.GetRecord(code, #4/1/2025#))
        Assert.Equal(#9/30/2025#, CDate(p.EndingDate))
        Assert.Equal(3.5D, p.Rate1)
        Assert.True(p.GetRecord(code, #10/1/2025#))
        Assert.Equal(4D, p.Rate1)
        Assert.Equal(1, p.Saving)
        change.Rate1 = 4.5D
        Assert.True(change.UpdateDateAndRateChange(code, #1/1/2027#))
        Assert.True(p.GetRecord(code, #10/1/2025#))
        Assert.Equal(#12/31/2026#, CDate(p.EndingDate))
        Assert.True(p.GetRecord(code, #1/1/2027#))
        Assert.True(CDate(p.EndingDate) > #1/1/2027#)
        Assert.Equal(4.5D, p.Rate1)
    End Sub

    ' A prime lending rate (bPLRRate) under a new PLR pattern (type 2, bPatternMaster) is entered and
    ' waits for authorisation (Authorised 0), not yet in force in the period it covers; then passed, it
    ' stays in force, open-ended, after 2025.
    <Fact>
    Public Sub PrimeLendingRateWaitsForAuthorisation()
        Client.Run(AddressOf PrimeLendingRateScenario)
    End Sub

    Private Shared Sub PrimeLendingRateScenario()
        Dim pattern As New bPatternMaster With {.PatternType = 2, .Description = "J18 PLR"}
        Assert.True(pattern.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim code As Short = CShort(Rows("select max(code) from patternmaster where type = 2").Rows(0)(0))
        Dim plr As New bPLRRate With {.PLRNo = code, .PLRRate = 9.5D, .MinPLRRate = 8D, .MaxPLRRate = 11D,
            .StartingDate = #4/1/2025#, .Operator_Renamed = 1, .Authorised = 0}
        Assert.True(plr.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim waiting = New bPLRRate().GetListForAuthorisation(1001, 1).Select("plrno = " & code)
        Assert.Single(waiting)
        Assert.Equal(9.5D, CDec(waiting(0)("plrrate")))
        Assert.Empty(New bPLRRate().GetCurrentValidPLRList(#6/30/2025#).Select("plrno = " & code))
        ' Passed by a second user, it is listed as passed: for editing and as the rate in force.
        Assert.True(New bPLRRate().PassReject(2, code, #4/1/2025#, EnumClass.TransactionPassRejectEnum.PASS))
        Assert.Single(New bPLRRate().GetListForEdit().Select("plrno = " & code))
        Assert.Equal(9.5D, CDec(Assert.Single(New bPLRRate().GetCurrentValidPLRList(#6/30/2025#).Select("plrno = " & code))("plrrate")))
        Assert.Single(New bPLRRate().GetCurrentValidPLRList(#12/14/2026#).Select("plrno = " & code))
    End Sub

    <Fact>
    Public Sub TheInterestDetailSavedThroughTheProcedureKeepsItsFromDate()
        Client.Run(AddressOf DetailFromDateScenario)
    End Sub

    ' The interest detail an application saves through the client's procedure (as bIntApply does on
    ' SQL Server) keeps the period's from-date, 1-Oct-2026, apart from its apply date, the quarter end;
    ' saved once, it is the account's one row.
    Private Shared Sub DetailFromDateScenario()
        Const acno As Double = 1019040999991
        Dim db As New dIntCalc
        Dim msg As String = ""
        Assert.True(db.CreateIntdetailusUpdateStoredProc(msg), msg)
        Assert.True(db.InsertIntApplDtl_FromIntApply_Through_SP(acno, LoanJobTests.Br, QuarterEnd, #10/1/2026#, QuarterEnd,
            0D, 12.5D, 0D, 0D, 0D, 0D, 0D, 1S, 0S, 0S, 0D, 0D))
        Dim dt As DataTable = Rows("select intfromdate, inttodate, intapplydate from intapplieddetails where acno = " & acno)
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal({#10/1/2026#, QuarterEnd, QuarterEnd}, {CDate(dt.Rows(0)("intfromdate")), CDate(dt.Rows(0)("inttodate")), CDate(dt.Rows(0)("intapplydate"))})
    End Sub

    Private Const CcType As Short = 40

    ' The savings type's interest-paid head, set once.
    Private Shared Sub InterestPaidHead()
        OpenHead(PaidHead, "J18 INTEREST PAID", LoanJobTests.Br)
        Dim t As New bAccountType
        Assert.True(t.GetRecord(10, "INR"))
        If t.InterestPaidAccount = PaidHead Then Return
        t.InterestPaidAccount = PaidHead
        Assert.True(t.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
    End Sub

    ' An account's amortisation pattern checked before it is entered and before it is changed: with no
    ' pattern the entry passes and the change is refused; with one saved (the save reports success) the
    ' change passes.
    <Fact>
    Public Sub AnAmortisationPatternIsCheckedBeforeEntryAndChange()
        Client.Run(AddressOf AmortisePatternScenario)
    End Sub

    Private Shared Sub AmortisePatternScenario()
        Const NewAc As Double = 1019999001811, StoredAc As Double = 1019999001812
        Assert.True(New bAmortiseAcNoPattern With {.Acno = NewAc}.IsValid(1))
        Dim change As New bAmortiseAcNoPattern With {.Acno = NewAc}
        Assert.False(change.IsValid(2))
        Assert.Equal(change.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0023") & "|", change.ErrorStr)
        Dim db As New Db()
        If CInt(db.Scalar("SELECT COUNT(*) FROM AmortiseAcNoPattern WHERE AcNo = " & StoredAc)) = 0 Then
            Assert.True(New bAmortiseAcNoPattern With {.Acno = StoredAc, .PatternNo = 1}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Assert.True(New bAmortiseAcNoPattern With {.Acno = StoredAc}.IsValid(2))
    End Sub

End Class
