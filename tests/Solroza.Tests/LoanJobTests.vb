Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J19 loans, run as the client runs it on the SQL Server stand-in with the database folder's
' starting data (loan type 50 of base type 5): a borrower with an SB account and a term loan of 100000
' sanctioned for 12 monthly instalments (the schedule the code computes read back), the same with no
' instalments refused; the loan passed,
' its limit of 100000 entered and passed, its disbursement scheduled and paid out to the SB account by
' the code's disbursement voucher (transfer) within that drawing power, recorded on the schedule so a
' second call pays nothing; the first EMI repaid from SB,
' marked on the schedule with its interest/principal split and the principal due read back; a
' pre-closure of the rest entered; a second loan with two instalments due refitted by a fixed-then-floating
' rate change.
' The accounts are kept at branch 1019, a copy of branch 1001 on line.
Public Class LoanJobTests

    Friend Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Friend Const LoanType As Integer = 50
    Friend Const Br As Integer = 1019

    <Fact>
    Public Sub ATermLoanIsSanctionedScheduledAndItsFirstInstalmentRepaid()
        Client.Run(AddressOf LoanScenario)
    End Sub

    Private Shared Sub LoanScenario()
        CreatePostingProcedures()
        CopyBranch(Br, "J19 BRANCH", "J19", True)
        FirstEntryByTransfer(10) : FirstEntryByTransfer(LoanType)
        SetPassingLimit(9, 1000000D, Br)
        Dim sb As Double = OpenAccount("RAVI KUMAR", 10, 0)
        Dim loan As Double = OpenAccount("RAVI KUMAR", LoanType, 100000D)

        ' A schedule asked for on the SB account is refused by the code's own check.
        Dim bad As New bLoanDetails With {.Acno = sb}
        Assert.False(bad.IsValidNewRepaySchd())
        Assert.Equal(bad.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1027"), bad.ErrorStr)

        ' Sanction: 100000 in 12 monthly equated instalments from the next month.
        Dim ld As New bLoanDetails With {.Acno = loan, .BranchCode = Br, .Principle = 100000D, .NumberOfInst = 12,
            .InstFrequency = 1, .InstallmentType = 1, .InstalmentAmount = 8334D, .LoanType = 0,
            .FirstInstDate = WorkingDate.AddMonths(1), .NextInstDate = WorkingDate.AddMonths(1),
            .LoanMaturityDate = WorkingDate.AddMonths(12)}
        Assert.True(ld.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(ld.IsValidNewRepaySchd(), ld.ErrorStr)
        ' The same sanction with no instalments is refused by the account's loan check with its message.
        Dim noInst As New bAccounts
        Assert.True(noInst.GetRecord(loan))
        noInst.LoanDetails.Principle = 100000D : noInst.LoanDetails.InstFrequency = 30 : noInst.LoanDetails.NumberOfInst = 0
        Dim perInst As Decimal
        Assert.False(noInst.IsValidLoanDetails(perInst))
        Assert.Equal(noInst.GetBusinessMessage(BusinessCommon.BusinessResource.AccountResource, "Msg0082") & "|", noInst.ErrorStr)
        For i As Integer = 1 To 12
            ld.MyLoanRepaymentSchColl.NewLoanRepaymentSch()
            With ld.MyLoanRepaymentSchColl.MyLoanRepaymentSch
                .SerialNo = i : .InstalmentDate = WorkingDate.AddMonths(i) : .InstalmentType = 0 : .Operator_Renamed = 1
            End With
            Assert.True(ld.MyLoanRepaymentSchColl.Add())
        Next
        Assert.True(ld.UpdateLoanRepaySch(EnumClass.DataUpdateEnum.Insert))

        Dim back As New bLoanDetails
        Assert.True(back.GetRecord(loan))
        Assert.Equal(100000D, back.Principle)
        Assert.Equal(12, back.NumberOfInst)
        Dim sch As DataTable = New bLoanRepaymentsSchedule().GetList(loan)
        Assert.Equal(12, sch.Rows.Count)
        Dim principal As Decimal = 0
        For Each r As DataRow In sch.Rows
            principal += CDec(r("PrincipleBreakUp"))
        Next
        Assert.Equal(100000D, principal)

        ' The loan account is passed and its one disbursement of 100000 scheduled.
        PassAccount(loan)
        Dim disb As New bDisbursementSchedule With {.Acno = loan, .BranchCode = Br, .DisbNo = 1, .DisbDate = WorkingDate,
            .DisbAmount = 100000D, .Operator_Renamed = 1, .Authorised = 1}
        Assert.True(disb.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal(100000D, CDec(disb.GetList(loan).Rows(0)("DisbAmount")))
        ' The account's schedule read into its list (bDisbursementColl) holds that one disbursement.
        Dim disbList As New bDisbursementColl
        disbList.GetRecords(loan)
        Assert.Equal(1S, disbList.Count)
        Assert.Equal(100000D, disbList.Item(1).DisbAmount)

        ' A bank sharing the loan is entered from a fresh screen, then loaded and its share edited: the
        ' loan has that one member bank, with the edited share.
        Dim member As New bConsortiumLoanDtl With {.AcNo = loan, .BankName = "J19 CO-LENDER", .City = "PUNE", .LoanGiven = 40000D,
            .Opr = 1, .EntryNode = 3}
        Assert.True(member.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim share As New bConsortiumLoanDtl
        Assert.True(share.GetRecord(CInt(share.GetList(loan).Rows(0)("Auto"))))
        share.LoanGiven = 50000D
        Assert.True(share.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim members As DataTable = share.GetList(loan)
        Assert.Equal(1, members.Rows.Count)
        Assert.Equal({"J19 CO-LENDER", "50000"}, {CStr(members.Rows(0)("BankName")), CDec(members.Rows(0)("LoanGiven")).ToString("0")})
        ' The member banks' meeting is entered the same way, then loaded and its remarks edited.
        Dim meeting As New bConsortiumMeetingDtl With {.AcNo = loan, .Meetingdate = WorkingDate, .MeetingBy = "J19 LEAD BANK",
            .Remarks = "SHARES AGREED", .NextMeetingdate = WorkingDate.AddMonths(3), .Opr = 1, .EntryNode = 3}
        Assert.True(meeting.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim minutes As New bConsortiumMeetingDtl
        Assert.True(minutes.GetRecord(CInt(minutes.GetList(loan).Rows(0)("Auto"))))
        minutes.Remarks = "SHARES SIGNED"
        Assert.True(minutes.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim meetings As DataTable = minutes.GetList(loan)
        Assert.Equal(1, meetings.Rows.Count)
        Assert.Equal("SHARES SIGNED", CStr(meetings.Rows(0)("Remarks")))

        ' Its limit of 100000 (drawing power 100000) is entered and passed; a limit of no amount is refused.
        Dim nilLimit As bLimitAccount = Limit(loan, 0D)
        Assert.False(nilLimit.IsValid())
        Assert.Equal(nilLimit.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0970") & "|", nilLimit.ErrorStr)
        MaxLimitPerAccount(LoanType, 500000D)
        Dim lmt As bLimitAccount = Limit(loan, 100000D)
        Assert.True(lmt.IsValid(), lmt.ErrorStr)
        Assert.True(lmt.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(New bLimitAccount With {.AuthorisationNode = 3}.Pass(EnumClass.AuthoIDEnum.Limit_Acc, Br, loan, 1S, 2))
        ' The schedule as a screen holds it is checked against that limit: 100000 is within it, and
        ' a further 50000 is not.
        Dim sched As New bDisbursementSchedule With {.Acno = loan}
        sched.Disbursement.Add(CLng(loan), 1, WorkingDate, 100000D, WorkingDate, 0D, 1, 0, 1, 0, Br)
        Assert.True(sched.IsValid(), sched.ErrorStr)
        sched.Disbursement.Add(CLng(loan), 2, WorkingDate.AddDays(30), 50000D, WorkingDate, 0D, 1, 0, 1, 0, Br)
        Assert.False(sched.IsValid())
        Assert.Equal(sched.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0581"), sched.ErrorStr)

        ' The scheduled 100000 is paid out to the SB account by the disbursement voucher (mode 2,
        ' transfer): Dr loan / Cr SB, the loan leg passed by the supervisor.
        Assert.True(disb.GenerateDisbVoucher(WorkingDate, CLng(loan), CLng(sb), 2, 1, 1, 3, Br, "", "", 0D, "", "", 0D, ""), disb.ErrorStr)
        Assert.Equal(100000D, New dDailytransactions().GetTodaysDebit(CLng(loan)))
        Assert.Equal(0D, New dDailytransactions().GetTodaysDebit(CLng(sb)))
        Dim sbAc As New bAccounts, loanAc As New bAccounts
        Assert.True(sbAc.GetRecord(sb)) : Assert.True(loanAc.GetRecord(loan))
        Assert.Equal(100000D, sbAc.AccountMaster.ClearBalance)
        Assert.Equal(-100000D, loanAc.AccountMaster.ClearBalance)
        ' The schedule shows it paid out; a second call finds nothing left to disburse and posts nothing.
        Dim paidOut As DataRow = disb.GetList(loan).Rows(0)
        Assert.Equal(100000D, CDec(paidOut("ActualAmount")))
        Assert.Equal(WorkingDate, CDate(paidOut("ActualDate")))
        Assert.True(disb.GenerateDisbVoucher(WorkingDate, CLng(loan), CLng(sb), 2, 1, 1, 3, Br, "", "", 0D, "", "", 0D, ""), disb.ErrorStr)
        Assert.Equal(100000D, New dDailytransactions().GetTodaysDebit(CLng(loan)))
        ' A reversal of 500 of the paid-out principal against a repayment not on file for the date posts
        ' nothing and is not reported done.
        Assert.False(New bDailyTransactions().MarkLoanPrincipleReversal(Br, loan, sb, 999999, WorkingDate, 500D, 1, 3))
        Assert.Equal(100000D, New dDailytransactions().GetTodaysDebit(CLng(loan)))

        ' The first EMI is repaid on its due date and marked on the schedule; the dues are read back.
        Dim first As DataRow = sch.Rows(0)
        Dim emi As Decimal = CDec(first("Amount"))
        Dim repay As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(repay.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, Transfer(sb, loan, emi), Br), repay.ErrorStr)
        Assert.True(loanAc.GetRecord(loan))
        Assert.Equal(emi - 100000D, loanAc.AccountMaster.ClearBalance)
        Assert.True(back.MarkPaidDateInRepaySchd(loan, emi, emi, WorkingDate.AddMonths(1)))
        Dim paid As New bLoanRepaymentsSchedule
        Assert.True(paid.GetRecord(loan, 1S))
        Assert.Equal(emi, paid.CreditAmount)
        Assert.Equal(WorkingDate.AddMonths(1), CDate(paid.PaymentDate))
        Assert.True(paid.GetRecord(loan, 2S))
        Assert.Equal(0D, paid.CreditAmount)
        Assert.Equal(CDec(first("PrincipleBreakUp")), back.GetDuePrincipleFromSch(loan, WorkingDate.AddMonths(1)))
        ' The repayment splits into the instalment's interest and principal.
        Dim split As DataRow = New bLoanRepaymentsSchedule().GetList(loan).Rows(0)
        Assert.Equal(CDec(first("Interest")), CDec(split("InterestRecv")))
        Assert.Equal(CDec(first("PrincipleBreakUp")), CDec(split("PrincipleRecv")))
        Assert.Equal(emi, CDec(split("InterestRecv")) + CDec(split("PrincipleRecv")))

        ' Loan interest at 12% on the debit balance from the disbursement for 30 days (bLoanIntCal):
        ' 91666 x 12 x 30 / 36500.
        Dim rate As New bRateMaster With {.BranchCode = Br, .Acno = loan, .AdditionDate = WorkingDate, .EffectiveDate = #10/1/2026#,
            .ExpiredDate = DBNull.Value, .DebitRate1 = 12D, .Operator_Renamed = 1, .Authorised = 1}
        Assert.True(rate.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim lic As New bLoanIntCal With {.UserStartDate = WorkingDate, .UserEndDate = WorkingDate.AddDays(29), .EndDate = WorkingDate.AddDays(29),
            .ChkDebit = 1, .CalcForUserDate = True}
        lic.fFindLoanInt(loan, False)
        Assert.Equal(904.1D, lic.NetDrIntCalculated)
        Assert.Equal(0D, lic.NetPnlIntCalculated)

        ' Pre-closure of what is left: more than the balance is refused, the balance is entered.
        Dim left As Decimal = 100000D - emi
        Dim over As New bLoanPrecloser With {.AcNo = loan, .BranchCode = Br, .TrnDate = WorkingDate, .Amount = left + 1D}
        Assert.False(over.IsValid(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal(" Precloser amount amount must be less than or equal to balance " & left.ToString("0.00"), over.ErrorStr)
        Dim pc As New bLoanPrecloser With {.AcNo = loan, .BranchCode = Br, .TrnDate = WorkingDate, .Amount = left,
            .EntryDate = WorkingDate, .Operator_Renamed = 1, .EntryNode = 3}
        Assert.True(pc.IsValid(EnumClass.DataUpdateEnum.Insert), pc.ErrorStr)
        Assert.True(pc.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim pcBack As New bLoanPrecloser
        Assert.True(pcBack.GetRecord(pc.Auto_Renamed))
        Assert.Equal(left, pcBack.Amount)
        Assert.True(pcBack.CheckAcNoExitsInPrecloser(CLng(loan)))

        ' A fixed-then-floating rate change at 12% refits a second loan's schedule with two instalments
        ' due: the principal of the instalments still to come adds up to the principal not yet due.
        Dim fx As Double = OpenAccount("RAVI KUMAR", LoanType, 100000D)
        Dim fxd As New bLoanDetails With {.Acno = fx, .BranchCode = Br, .Principle = 100000D, .NumberOfInst = 12,
            .InstFrequency = 1, .InstallmentType = 1, .InstalmentAmount = 8334D, .LoanType = 0,
            .FirstInstDate = WorkingDate.AddMonths(1), .NextInstDate = WorkingDate.AddMonths(3),
            .LoanMaturityDate = WorkingDate.AddMonths(12)}
        Assert.True(fxd.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        For i As Integer = 1 To 12
            fxd.MyLoanRepaymentSchColl.NewLoanRepaymentSch()
            With fxd.MyLoanRepaymentSchColl.MyLoanRepaymentSch
                .SerialNo = i : .InstalmentDate = WorkingDate.AddMonths(i) : .InstalmentType = 0 : .Operator_Renamed = 1
            End With
            Assert.True(fxd.MyLoanRepaymentSchColl.Add())
        Next
        Assert.True(fxd.UpdateLoanRepaySch(EnumClass.DataUpdateEnum.Insert))
        Dim duePrincipal As Decimal = CDec(New bLoanRepaymentsSchedule().GetList(fx).Compute("Sum(PrincipleBreakUp)", "SerialNo <= 2"))
        Assert.True(New dLoanDetails().UpdateLoanInfo(fx, 8334D, 12, 2, 2, WorkingDate.AddMonths(3), 0D, 0D, duePrincipal))
        Assert.True(New bLoanRatePatternFixedFloat().GenerateNewSchd(fx, 1, 12D))
        Dim toCome As Decimal = CDec(New bLoanRepaymentsSchedule().GetList(fx).Compute("Sum(PrincipleBreakUp)", "SerialNo > 2"))
        Assert.InRange(100000D - duePrincipal - toCome, 0D, 20D)

        ' The fixed-then-floating rate patterns are listed from their table.
        Assert.NotNull(New bLoanRatePatternFixedFloat().GetList())
    End Sub

    ' A reversal asked for an instalment record that is not on file for the date posts nothing and is
    ' not reported done.
    <Fact>
    Public Sub AReversalOfAnInstalmentNotOnFileIsNotReportedDone()
        Client.Run(AddressOf MissingInstalmentReversalScenario)
    End Sub

    Private Shared Sub MissingInstalmentReversalScenario()
        Dim rev As New bDailyTransactions
        Dim before As Integer = Rows("select auto from dailytransactions where acno in (1001050000001, 1001010000001)").Rows.Count
        Assert.False(rev.MarkLoanInstallmentReversal(1001, 1001050000001, 1001010000001, 999999, WorkingDate, 500D, 1, 3))
        Assert.Equal(before, Rows("select auto from dailytransactions where acno in (1001050000001, 1001010000001)").Rows.Count)
    End Sub

    ' An instalment of a guarantee's repayment schedule, entered on a fresh object, is stored and read back.
    <Fact>
    Public Sub AGuaranteeRepaymentInstalmentEnteredOnAFreshObjectIsStored()
        Client.Run(AddressOf RepaymentInstalmentScenario)
    End Sub

    Private Shared Sub RepaymentInstalmentScenario()
        Dim inst As New bDPGRepaymentSchd With {.Acno = 1001050000001, .GuaranteeNo = 7, .InstallmentNo = 1,
            .InstallmentAmount = 2500.5D, .InstallmentDueDate = WorkingDate.AddMonths(1), .InstallmentPaidDate = DBNull.Value}
        Assert.True(inst.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim back As New bDPGRepaymentSchd
        Assert.True(back.GetRecord(CInt(Rows("select max(Auto) from DPGRepaymentSchd").Rows(0)(0))))
        Assert.Equal({"7", "1", "2500.50"}, {CStr(back.GuaranteeNo), CStr(back.InstallmentNo), back.InstallmentAmount.ToString("0.00")})

        ' The next instalment entered on the same object is stored beside the first, which keeps its values.
        Dim first As Integer = back.Auto_Renamed
        inst.InstallmentNo = 2 : inst.InstallmentAmount = 3000D
        Assert.True(inst.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(back.GetRecord(first))
        Assert.Equal({"1", "2500.50"}, {CStr(back.InstallmentNo), back.InstallmentAmount.ToString("0.00")})
        Assert.True(back.GetRecord(first + 1))
        Assert.Equal({"7", "2", "3000.00"}, {CStr(back.GuaranteeNo), CStr(back.InstallmentNo), back.InstallmentAmount.ToString("0.00")})
    End Sub

    ' Passed by a second user at passing level 9 (the maker is admin), entered once and re-used; the
    ' account's parts initialised first, as the code's own callers pass one.
    Friend Shared Sub PassAccount(ByVal acno As Double)
        Dim user As New bUsers
        If Not user.GetRecordbyAlphacode("j19loan") Then
            user = New bUsers With {.AlphaCode = "j19loan", .Name = "J19 OFFICER", .BranchCode = 1001, .LogInBranch = 1001,
                .PassingLevel = 9, .ChangeFrequency = 30, .CreatedBy = 1}
            Assert.True(user.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), user.ErrorStr)
            user.AuthorisedBy = 1
            Assert.True(user.Pass(1001))
            Assert.True(user.GetRecordbyAlphacode("j19loan"))
        End If
        Dim pass As New bAccounts With {.Supervisor = user.code, .AuthoNode = 3}
        pass.NewAccountInitialise()
        Assert.True(pass.Pass(acno), pass.ErrorStr)
    End Sub


    ' The most the type allows as one account's limit at the branch.
    Friend Shared Sub MaxLimitPerAccount(ByVal acType As Short, ByVal amount As Decimal)
        Dim t As New bAccountTypeBr
        Assert.True(t.GetRecord(acType, Br, "INR"))
        If t.MaxLimitAllowedPerAc = amount Then Return
        t.MaxLimitAllowedPerAc = amount
        Assert.True(t.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
    End Sub

    ' Limit 1 of the account, sanctioned on the working date for a year.
    Friend Shared Function Limit(ByVal acno As Double, ByVal amount As Decimal) As bLimitAccount
        Return New bLimitAccount With {.BranchCode = Br, .Acno = acno, .LimitNumber = 1, .Amount = amount, .DrawingPower = amount,
            .SanctionDate = WorkingDate, .EffectiveDate = WorkingDate, .RenewalDate = WorkingDate.AddYears(1),
            .DocEffectiveDate = WorkingDate, .DocRenewalDate = WorkingDate.AddYears(1), .DocumentDate = WorkingDate,
            .Authorised = 2, .Operator_Renamed = 1, .EntryNode = 3}
    End Function

    ' Dr one account / Cr the other as one transfer scroll at the branch; gives the scroll number.
    Friend Shared Function Transfer(ByVal drAc As Double, ByVal crAc As Double, ByVal amount As Decimal) As Integer
        Dim dr As bDailyTransactions = Voucher(Br, drAc, EnumClass.TransactionNatureEnum.TransferDebit, amount, "J19 LOAN")
        Assert.True(dr.IsValid(), dr.ErrorStr)
        Assert.True(dr.InsertUpdateRecord(), dr.ErrorStr)
        Dim cr As bDailyTransactions = Voucher(Br, crAc, EnumClass.TransactionNatureEnum.Credit, amount, "J19 LOAN")
        cr.ScrollID = dr.ScrollID : cr.TDBatchNumber = dr.TDBatchNumber
        Assert.True(cr.IsValid(), cr.ErrorStr)
        Assert.True(cr.InsertUpdateRecord(), cr.ErrorStr)
        Return dr.ScrollID
    End Function

    ' An authorised customer (created once per run) with an account of the type, passed; a loan
    ' account carries its sanctioned limit.
    Friend Shared Function OpenAccount(ByVal name As String, ByVal acType As Integer, ByVal limit As Decimal) As Double
        Dim acno As Double = OpenAccountAt(Br, name, acType, supervisor:=0)
        If acType <> LoanType Then PassAccount(acno)
        Return acno
    End Function

End Class
