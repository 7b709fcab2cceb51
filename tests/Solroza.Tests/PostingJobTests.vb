Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J07 voucher posting and authorisation, run as the client runs it on the SQL Server stand-in with the
' database folder's starting data (branch 1001 working on 14-Dec-2026, user admin at passing level 9):
' transfer batches between two GL heads of type 1, entered, passed, rejected or deleted as a batch.
Public Class PostingJobTests

    Private Const DrHead As Double = 9999001000701
    Private Const CrHead As Double = 9999001000702
    Private Const NewHead As Double = 9999001000703
    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#

    <Fact>
    Public Sub ATransferBatchIsPassedAnotherRejectedAndTheBalancesFollow()
        Client.Run(AddressOf PostingScenario)
    End Sub

    Private Shared Sub PostingScenario()
        CreatePostingProcedures()
        OpenHead(DrHead, "J07 TRANSFER DEBITS")
        OpenHead(CrHead, "J07 TRANSFER CREDITS")
        SetPassingLimit(9, 100000D)
        Dim dr0 As New bGLPL, cr0 As New bGLPL
        Assert.True(dr0.GetRecord(DrHead))
        Assert.True(cr0.GetRecord(CrHead))

        Dim passed As Integer = EnterBatch(300D)
        Dim rejected As Integer = EnterBatch(45D)
        ' A third batch is marked for deletion by a clerk (passing level 0), both entries, then deleted
        ' unpassed: its shadow amounts go back.
        Dim third As Integer = EnterBatch(20D)
        Dim mark As New bDailyTransactions
        Assert.True(mark.MarkDeletionTransferBatch(1001, WorkingDate, third, Clerk(), 3), mark.ErrorStr)
        Assert.Equal(2, Rows("select auto from dailytransactions where deleteflag = 1 and status = 0 and branchcode = 1001 and scrollid = " & third).Rows.Count)
        Dim del As New bDailyTransactions
        Assert.True(del.DeleteTransferBatch(1001, third, WorkingDate, 0, 1, 3), del.ErrorStr)
        Dim dr1 As New bGLPL, cr1 As New bGLPL
        dr1.GetRecord(DrHead) : cr1.GetRecord(CrHead)
        Assert.Equal(dr0.ShadowDr + 345D, dr1.ShadowDr)
        Assert.Equal(cr0.ShadowCr + 345D, cr1.ShadowCr)
        Assert.Equal(cr0.ClearBalance, cr1.ClearBalance)

        ' A voucher of no amount is refused by the code's own check.
        Dim nil As bDailyTransactions = Voucher(1001, DrHead, EnumClass.TransactionNatureEnum.TransferDebit, 0D, "J07 TRANSFER")
        Assert.False(nil.IsValid())
        Assert.Equal(nil.GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0005") & "|", nil.ErrorStr)

        Dim autho As New bDailyTransactions
        autho.Supervisor = 1
        autho.AuthorisationNode = 3
        Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, passed, 1001), autho.ErrorStr)
        autho = New bDailyTransactions
        autho.Supervisor = 1
        autho.AuthorisationNode = 3
        Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Reject, rejected, 1001), autho.ErrorStr)

        Dim dr2 As New bGLPL, cr2 As New bGLPL
        dr2.GetRecord(DrHead) : cr2.GetRecord(CrHead)
        Assert.Equal(dr0.ClearBalance - 300D, dr2.ClearBalance)
        Assert.Equal(cr0.ClearBalance + 300D, cr2.ClearBalance)
        Assert.Equal(dr0.ShadowDr, dr2.ShadowDr)
        Assert.Equal(cr0.ShadowCr, cr2.ShadowCr)
        Dim branchCopy As New bBranchGLPL
        Assert.True(branchCopy.GetRecord(1001, CrHead))
        Assert.Equal(cr2.ClearBalance, branchCopy.ClosingBalance)
    End Sub

    <Fact>
    Public Sub ATransferToAnSbAccountOfTheStartingBranchIsValidAndPassedByASecondUser()
        Client.Run(AddressOf SbTransferScenario)
    End Sub

    ' An SB account of the starting branch opened as examples/OpenAccount opens it (branch, type and serial:
    ' 1001 010 nnnnnn) and passed; Dr a GL head / Cr the account as one transfer scroll, both legs valid,
    ' passed by the checker (not their maker, admin): the account's balance moves by the amount.
    Private Shared Sub SbTransferScenario()
        CreatePostingProcedures()
        OpenHead(DrHead, "J07 TRANSFER DEBITS")
        FirstEntryByTransfer()
        Dim checker As Integer = ClientSetup.Checker()
        SetPassingLimit(1, 100000D)
        Dim acno As Double = OpenAccountAt(1001, "KAVITA MENON", supervisor:=checker)
        Assert.Equal(1001010L, CLng(acno) \ 1000000L)

        Dim dr As bDailyTransactions = Voucher(1001, DrHead, EnumClass.TransactionNatureEnum.TransferDebit, 250D, "J07 SB TRANSFER")
        Assert.True(dr.IsValid(), dr.ErrorStr)
        Assert.True(dr.InsertUpdateRecord(), dr.ErrorStr)
        Dim cr As bDailyTransactions = Voucher(1001, acno, EnumClass.TransactionNatureEnum.Credit, 250D, "J07 SB TRANSFER")
        cr.ScrollID = dr.ScrollID
        cr.TDBatchNumber = dr.TDBatchNumber
        Assert.True(cr.IsValid(), cr.ErrorStr)
        ' Opened today, the account is within its new account period: a warning, not a refusal.
        Assert.Contains("Account is within its new account period.|", cr.WarningMessages)
        Assert.True(cr.InsertUpdateRecord(), cr.ErrorStr)
        Assert.Equal(0D, Balance(acno))
        Dim autho As New bDailyTransactions With {.Supervisor = checker, .AuthorisationNode = 3}
        Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, dr.ScrollID, 1001), autho.ErrorStr)
        Assert.Equal(250D, Balance(acno))
        ' A transfer debit beyond the balance is refused as short by 8750.
        Dim over As bDailyTransactions = Voucher(1001, acno, EnumClass.TransactionNatureEnum.TransferDebit, 9000D, "J07 SB TRANSFER")
        Assert.False(over.IsValid())
        Assert.Contains(String.Format(over.GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0312"), "8750.00"), over.ErrorStr)
        Assert.False(over.IsValidForBalanceShort())
    End Sub

    <Fact>
    Public Sub AVoucherOnALockedBranchIsRefused()
        Client.Run(AddressOf LockedBranchScenario)
    End Sub

    Private Shared Sub LockedBranchScenario()
        SetBranchLock(1)
        Try
            Dim v As bDailyTransactions = Voucher(1001, CrHead, EnumClass.TransactionNatureEnum.Credit, 10D, "J07 TRANSFER")
            Assert.False(v.IsValid())
            Assert.Equal(v.GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0015") & "|", v.ErrorStr)
        Finally
            SetBranchLock(0)
        End Try
    End Sub

    <Fact>
    Public Sub AVoucherDatedOtherThanTheWorkingDateIsRefused()
        Client.Run(AddressOf OtherDateScenario)
    End Sub

    Private Shared Sub OtherDateScenario()
        Dim v As bDailyTransactions = Voucher(1001, CrHead, EnumClass.TransactionNatureEnum.Credit, 10D, "J07 TRANSFER")
        v.TrnDate = WorkingDate.AddDays(1)
        Assert.False(v.IsValid())
        Assert.Equal(v.GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0017") & "|", v.ErrorStr)
    End Sub




    <Fact>
    Public Sub APassedCreditWithAChequeDateIsMovedToAnotherHeadByACorrection()
        Client.Run(AddressOf CorrectionScenario)
    End Sub

    ' Dr DrHead / Cr CrHead of 60 with a cheque date, passed; the credit is then moved to a third head
    ' by the back-dated correction: a debit on CrHead and a credit on the third head, on one scroll.
    Private Shared Sub CorrectionScenario()
        CreatePostingProcedures()
        OpenHead(DrHead, "J07 TRANSFER DEBITS")
        OpenHead(CrHead, "J07 TRANSFER CREDITS")
        OpenHead(NewHead, "J07 CORRECTIONS")
        SetPassingLimit(9, 100000D)
        Dim dr As bDailyTransactions = Voucher(1001, DrHead, EnumClass.TransactionNatureEnum.TransferDebit, 60D, "J07 TRANSFER")
        dr.ChequeDate = WorkingDate
        Assert.True(dr.IsValid(), dr.ErrorStr)
        Assert.True(dr.InsertUpdateRecord(), dr.ErrorStr)
        Dim cr As bDailyTransactions = Voucher(1001, CrHead, EnumClass.TransactionNatureEnum.Credit, 60D, "J07 TRANSFER")
        cr.ScrollID = dr.ScrollID
        cr.TDBatchNumber = dr.TDBatchNumber
        cr.ChequeDate = WorkingDate
        Assert.True(cr.IsValid(), cr.ErrorStr)
        Assert.True(cr.InsertUpdateRecord(), cr.ErrorStr)
        Dim autho As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, dr.ScrollID, 1001), autho.ErrorStr)
        Dim corr As New bDailyTransactions
        Dim autos As String = ""
        Assert.True(corr.MakeBackDatedCorrectionEntries(CrHead, cr.TrnAuto, 1001, WorkingDate, NewHead, WorkingDate, "J07 CORRECTION ", 1001, 1, 3, autos), corr.ErrorStr)
        Dim legs As DataTable = Rows("select auto, acno, crdr, amount, scrollid from dailytransactions where particulars like 'J07 CORRECTION TrnNo:" & cr.TrnAuto & " %' order by auto")
        Assert.Equal(2, legs.Rows.Count)
        Assert.Equal(CrHead, CDbl(legs.Rows(0)("acno")))
        Assert.Equal(CInt(EnumClass.TransactionNatureEnum.TransferDebit), CInt(legs.Rows(0)("crdr")))
        Assert.Equal(NewHead, CDbl(legs.Rows(1)("acno")))
        Assert.Equal(CInt(EnumClass.TransactionNatureEnum.TransferCredit), CInt(legs.Rows(1)("crdr")))
        Assert.Equal(60D, CDec(legs.Rows(0)("amount")))
        Assert.Equal(60D, CDec(legs.Rows(1)("amount")))
        Assert.Equal(CInt(legs.Rows(0)("scrollid")), CInt(legs.Rows(1)("scrollid")))
        ' The correction is rejected again, so no other test meets it waiting.
        RejectAll(legs)
    End Sub

    ' Rejects each voucher of the rows (by its auto) at branch 1001 on the authorisation screen.
    Private Shared Sub RejectAll(ByVal vouchers As DataTable)
        For Each v As DataRow In vouchers.Rows
            Dim rejecter As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
            Assert.True(rejecter.RejectTrn(1001, CInt(v("auto")), EnumClass.DeleteSourceEnum.AuthorisationScreen), rejecter.ErrorStr)
        Next
    End Sub

    <Fact>
    Public Sub ANormalAsciiBatchEndingInItsSeparatorIsPostedAndReportedDone()
        Client.Run(AddressOf NormalAsciiScenario)
    End Sub

    ' The voucher data of a normal ASCII file as its processing hands it on (AcNo^CrDr^Amount^ChequeNumber^
    ' ChequeDate^Particulars, each record ending in "|"), two credits: both posted and the batch reported
    ' done; then rejected, so no other test meets them waiting.
    Private Shared Sub NormalAsciiScenario()
        CreatePostingProcedures()
        OpenHead(CrHead, "J07 TRANSFER CREDITS")
        Const Pending As String = "select auto from dailytransactions where particulars = 'J07 NDC' and status = 0 and branchcode = 1001"
        Dim before As Integer = Rows(Pending).Rows.Count
        Dim data As String = CrHead & "^3^15^0^" & WorkingDate & "^J07 NDC|" & CrHead & "^3^20^0^" & WorkingDate & "^J07 NDC|"
        Assert.True(New uDailyTransactions().MakeEntryOFNormalAsciiData(1001, 1, 3, data))
        Dim posted As DataTable = Rows(Pending)
        Assert.Equal(before + 2, posted.Rows.Count)
        RejectAll(posted)
    End Sub

    ' A day's balance of an account added on a fresh object, as the day end adds one, is read back. The
    ' row is taken out again, as the other jobs' reports read the days' balances.
    <Fact>
    Public Sub ADaysBalanceAddedOnAFreshObjectIsReadBack()
        Client.Run(AddressOf DayBalanceScenario)
    End Sub

    Private Shared Sub DayBalanceScenario()
        Const acno As Double = 1001010000907
        Dim added As New bBalances With {.Acno = acno, .TrnDate = WorkingDate, .BranchCode = 1001, .OpeningBalance = 250D, .ClosingBalance = 750D}
        Assert.True(added.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim back As New bBalances
        Dim found As Boolean = back.GetRecord(acno, WorkingDate)
        Call New Db().Execute("delete from balances where acno = " & acno)
        Assert.True(found)
        Assert.Equal(750D, back.ClosingBalance)
    End Sub

    ' A clerk with passing level 0, entered once.
    Private Shared Function Clerk() As Integer
        Dim user As New bUsers
        If Not user.GetRecordbyAlphacode("j07clerk") Then
            user = New bUsers With {.AlphaCode = "j07clerk", .Name = "J07 CLERK", .BranchCode = 1001, .LogInBranch = 1001,
                .PassingLevel = 0, .ChangeFrequency = 30, .Password = "Clerk@123"}
            Assert.True(user.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(user.GetRecordbyAlphacode("j07clerk"))
        End If
        Return user.Code
    End Function

    ' Dr DrHead / Cr CrHead for the amount, entered as one transfer scroll; gives the scroll number.
    Private Shared Function EnterBatch(ByVal amount As Decimal) As Integer
        Dim dr As bDailyTransactions = Voucher(1001, DrHead, EnumClass.TransactionNatureEnum.TransferDebit, amount, "J07 TRANSFER")
        Assert.True(dr.IsValid(), dr.ErrorStr)
        Assert.True(dr.InsertUpdateRecord(), dr.ErrorStr)
        Dim cr As bDailyTransactions = Voucher(1001, CrHead, EnumClass.TransactionNatureEnum.Credit, amount, "J07 TRANSFER")
        cr.ScrollID = dr.ScrollID
        cr.TDBatchNumber = dr.TDBatchNumber
        Assert.True(cr.IsValid(), cr.ErrorStr)
        Assert.True(cr.InsertUpdateRecord(), cr.ErrorStr)
        Assert.NotEqual(0, dr.ScrollID)
        Return dr.ScrollID
    End Function

    Private Shared Sub SetBranchLock(ByVal value As Short)
        Dim branch As New bBranchMaster
        Assert.True(branch.GetRecord(1001))
        branch.SystemLock = value
        Assert.True(branch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
    End Sub

End Class
