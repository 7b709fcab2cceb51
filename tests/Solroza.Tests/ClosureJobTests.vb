Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J25 account closure, run as the client runs it on the SQL Server stand-in: two SB accounts of
' branch 1001, each credited 1000 from a GL head; the first closed by cash, the second by transfer to
' the head (a transfer to itself refused), each closing passed by the checker: status closed and
' balance 0; a third closing rejected leaves the account as it was. An SB account marked inactive
' to 31-Dec (an end before the working date refused), the marking passed, then marked for reversal
' and the reversal passed: the account is regular again.
' An SB account of branch 1001 moved to the second savings type (11, 25_closure.sql) under the same serial.
' An account's rows moved to another branch and back.
Public Class ClosureJobTests

    Private Const Head As Double = 9999001002501
    Private Const Br As Integer = 1001
    Private Const FundHead As Double = 9999001002502
    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#

    <Fact>
    Public Sub SbAccountsAreClosedByCashAndByTransferAndPassed()
        Client.Run(AddressOf ClosureScenario)
    End Sub

    Private Shared Sub ClosureScenario()
        CreatePostingProcedures()
        OpenHead(Head, "J25 CLOSING SETTLEMENTS")
        SetPassingLimit(9, 100000D)
        Dim supervisor As Integer = Checker()
        Dim byCash As Double = OpenSb("KAVYA NAIR", supervisor)
        Dim byTransfer As Double = OpenSb("ARJUN NAIR", supervisor)

        ' Closed by cash (settlement code 1, cash debit of the balance) with the charges the code computes.
        Dim cash As bAcClosing = Closing(byCash)
        Assert.True(cash.MarkAcAsClose(1001, 1, 0, 1000D - cash.ClosingCharges, 0, WorkingDate, 1, False, 1, 0, False, ""), cash.ErrorStr)

        ' Closed by transfer (code 3: the head credited); the account itself as the transfer account is refused.
        Dim self As bAcClosing = Closing(byTransfer)
        Assert.False(self.MarkAcAsClose(1001, 3, byTransfer, 1000D, 0, WorkingDate, 1, False, 1, 0, False, ""))
        Assert.Equal(self.GetBusinessMessage(BusinessCommon.BusinessResource.AccountResource, "Msg0132") & "|", self.ErrorStr)
        Dim trf As bAcClosing = Closing(byTransfer)
        Assert.True(trf.MarkAcAsClose(1001, 3, Head, 1000D - trf.ClosingCharges, 0, WorkingDate, 1, False, 1, 0, False, "", 3), trf.ErrorStr)

        For Each acno As Double In {byCash, byTransfer}
            Dim pass As New bAcClosing
            Assert.True(pass.PassReject(supervisor, acno, EnumClass.TransactionPassRejectEnum.Pass, 3), pass.ErrorStr)
            Dim closed As New bAccounts
            Assert.True(closed.GetRecord(acno))
            Assert.Equal(EnumClass.AccountStatusEnum.AccountClosed, closed.Status)
            Assert.Equal(1S, closed.IsClosingAuthorised)
            Assert.Equal(0D, closed.AccountMaster.ClearBalance)
        Next

        ' A third closing by transfer rejected by the checker: the account and its closing record both go
        ' back to the status the account had before.
        Dim rejected As Double = OpenSb("NEHA NAIR", supervisor)
        Dim before As New bAccounts
        Assert.True(before.GetRecord(rejected))
        Dim third As bAcClosing = Closing(rejected)
        Assert.True(third.MarkAcAsClose(1001, 3, Head, 1000D - third.ClosingCharges, 0, WorkingDate, 1, False, 1, 0, False, "", 3), third.ErrorStr)
        Dim reject As New bAcClosing
        Assert.True(reject.PassReject(supervisor, rejected, EnumClass.TransactionPassRejectEnum.Reject, 3), reject.ErrorStr)
        Dim open As New bAccounts
        Assert.True(open.GetRecord(rejected))
        Assert.Equal(before.Status, open.Status)
        Assert.Equal(CInt(before.Status), CInt(New Db().Scalar("SELECT ISNULL(Status, 0) FROM AcClosing WHERE AcNo = " & rejected)))
    End Sub

    <Fact>
    Public Sub AnAccountIsMarkedInactiveAndRevived()
        Client.Run(AddressOf InactiveScenario)
    End Sub

    Private Shared Sub InactiveScenario()
        CreatePostingProcedures()
        OpenHead(Head, "J25 CLOSING SETTLEMENTS")
        SetPassingLimit(9, 100000D)
        Dim supervisor As Integer = Checker()
        Dim acno As Double = OpenSb("MEENA PILLAI", supervisor)

        Dim early As New bInActiveAccountHistory With {.Acno = acno, .BranchCode = 1001, .InActiveFrom = #11/30/2026#, .InActiveUpTo = #12/1/2026#}
        Assert.False(early.IsValid())
        Assert.Equal(early.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0925") & "|", early.ErrorStr)
        Dim mark As New bInActiveAccountHistory With {.Acno = acno, .BranchCode = 1001, .InActiveFrom = WorkingDate, .InActiveUpTo = #12/31/2026#, .Operator_Renamed = 1}
        Assert.True(mark.IsValid(), mark.ErrorStr)
        Assert.True(mark.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim marked As New bAccounts
        Assert.True(marked.GetRecord(acno))
        Assert.Equal(EnumClass.AccountStatusEnum.Inactive, marked.Status)

        ' The checker passes it from the branch's list, then the reversal from the reversal list.
        Dim auto As Integer = CInt(New bInActiveAccountHistory().GetListForAuthorisation(1001, supervisor).Select("acno = " & acno)(0)("auto"))
        Assert.True(New bInActiveAccountHistory().PassReject(auto, supervisor, EnumClass.TransactionPassRejectEnum.Pass, 3))
        Assert.True(New bInActiveAccountHistory().MarkForReversal(auto))
        Assert.Single(New bInActiveAccountHistory().GetListForReversalAuthorisation(1001).Select("acno = " & acno))
        Assert.True(New bInActiveAccountHistory().PassReject(auto, supervisor, EnumClass.TransactionPassRejectEnum.Pass, 3))
        Dim revived As New bAccounts
        Assert.True(revived.GetRecord(acno))
        Assert.Equal(EnumClass.AccountStatusEnum.Regular, revived.Status)
    End Sub

    ' The type transfer as the code's own unclaimed-account transfer does it (bFriTrans.TransferUnclaimedAc):
    ' the record entered passed, the old account closed, then its balance moved to the new number (branch,
    ' type, serial: the type is read from the 13-digit number).
    <Fact>
    Public Sub AnSbAccountIsTransferredToAnotherType()
        Client.Run(AddressOf TypeTransferScenario)
    End Sub

    Private Shared Sub TypeTransferScenario()
        CreatePostingProcedures()
        SetPassingLimit(9, 1000000D, Br) : FirstEntryByTransfer()
        Checker() ' user 2, the supervisor the account helpers take
        OpenHead(FundHead, "J25 FUNDING", Br)
        Dim old As Double = OpenAccountAt(Br, "RAVI MENON")
        TransferAt(Br, FundHead, old, 1000D, "J25 OPENING")

        ' The check names the day's vouchers still on the account (the transfer itself goes ahead).
        Dim msg As String = ""
        Assert.False(New bAcTypeTransfer().IsvalidAcForTransfer(old, msg))
        Assert.Equal("1 records are available into Daily Transaction file |", msg)

        Dim trf As New bAcTypeTransfer With {.BranchCode = Br, .FromAcNo = old, .ToAcNo = old + 1000000, .Amount = 1000D,
            .EntryNode = 3, .Opr = 1, .Spr = 1, .Authorised = 1, .AuthoNode = 3, .Status = 3}
        Assert.True(trf.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim acc As New bAccounts
        Assert.True(acc.GetRecord(old))
        acc.Status = EnumClass.AccountStatusEnum.AccountClosed
        acc.ClosingDate = WorkingDate
        Assert.True(acc.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Assert.True(trf.TransferAccount(trf.FromAcNo, trf.ToAcNo, trf.Amount), trf.ErrorStr)

        Dim moved As New bAccounts
        Assert.True(moved.GetRecord(old + 1000000))
        Assert.Equal(11S, moved.AcType)
        Assert.Equal(1, CInt(moved.Status))
        Assert.Equal(1000D, moved.AccountMaster.ClearBalance)
        Dim closed As New bAccounts
        Assert.True(closed.GetRecord(old))
        Assert.Equal(EnumClass.AccountStatusEnum.AccountClosed, closed.Status)
        Assert.Equal(0D, closed.AccountMaster.ClearBalance)
    End Sub

    ' An account's rows moved to another branch and back: the account takes each branch's code.
    <Fact>
    Public Sub AnAccountIsMovedToAnotherBranch()
        Client.Run(AddressOf BranchMoveScenario)
    End Sub

    Private Shared Sub BranchMoveScenario()
        CopyBranch(1025, "J25 BRANCH", "J1025")
        Dim acno As Double = OpenAccountAt(Br, "LATHA MENON")
        Dim move As New bAcTypeTransfer With {.BranchCode = 1025, .FromAcNo = acno, .ToAcNo = acno}
        move.UpdateBrCodeTables()
        Dim moved As New bAccounts
        Assert.True(moved.GetRecord(acno))
        Assert.Equal(1025, moved.BranchCode)
        move.BranchCode = Br
        move.UpdateBrCodeTables()
        Dim back As New bAccounts
        Assert.True(back.GetRecord(acno))
        Assert.Equal(Br, back.BranchCode)
    End Sub

    ' A closing request as the client fills it: the account, the working date and the charges.
    Private Shared Function Closing(ByVal acno As Double) As bAcClosing
        Dim c As New bAcClosing With {.Acno = acno, .CloseDate = WorkingDate, .ClosingBranch = 1}
        c.ClosingCharges = c.GetAcClosingCharges(acno)
        Assert.True(c.IsAcClosable(), c.ErrorStr)
        Return c
    End Function

    ' An authorised customer with an SB account (type 10) passed by the checker, credited 1000 from the head.
    Private Shared Function OpenSb(ByVal name As String, ByVal supervisor As Integer) As Double
        Dim acno As Double = OpenAccountAt(1001, name, 10, 0, supervisor, True)
        Dim dr As bDailyTransactions = Voucher(1001, Head, EnumClass.TransactionNatureEnum.TransferDebit, 1000D, "J25 TRANSFER")
        Assert.True(dr.InsertUpdateRecord(), dr.ErrorStr)
        Dim cr As bDailyTransactions = Voucher(1001, acno, EnumClass.TransactionNatureEnum.Credit, 1000D, "J25 TRANSFER")
        cr.ScrollID = dr.ScrollID
        cr.TDBatchNumber = dr.TDBatchNumber
        Assert.True(cr.InsertUpdateRecord(), cr.ErrorStr)
        Dim autho As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, dr.ScrollID, 1001), autho.ErrorStr)
        Return acno
    End Function

End Class
