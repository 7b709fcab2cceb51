Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J33 inter-branch, run as the client runs it on the SQL Server stand-in with the database folder's
' starting data (working date 14-Dec-2026): two branches of four digits (copies of branch 1001) with their
' HO accounts; a GL transfer of 1000 from branch A's head to branch B's, passed, acknowledged at both
' branches and posted by the day-end run; an IBIT entry of 500 originated and passed at A, answered and
' passed at B.
Public Class InterBranchJobTests

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Const BrA As Integer = 1033
    Private Const BrB As Integer = 1034
    Private Const GlA As Double = 1033001003301, GlB As Double = 1034001003301
    Private Const HoA As Double = 1033001003302, HoB As Double = 1034001003302
    Private Const IbitA As Double = 1033001003303, IbitB As Double = 1034001003303

    <Fact>
    Public Sub AGlTransferIsAcknowledgedAtBothBranchesAndAnIbitEntryIsAnswered()
        Client.Run(AddressOf InterBranchScenario)
    End Sub

    Private Shared Sub InterBranchScenario()
        CreatePostingProcedures()
        For Each br As Integer In {BrA, BrB}
            CopyBranch(br, "J33 BRANCH " & br, "J" & br)
            SetPassingLimit(9, 1000000D, br)
            Head(br * 1000000000L + 1003301L, "J33 SUNDRY " & br, br)
            Head(br * 1000000000L + 1003302L, "J33 HO ACCOUNT " & br, br)
            Head(br * 1000000000L + 1003303L, "J33 IBIT " & br, br)
            Dim ho As New bBranchHOAccounts
            If Not ho.GetRecord(CShort(br)) Then
                ho = New bBranchHOAccounts With {.BranchCode = br, .HOAccountNumber = br * 1000000000L + 1003302L, .CorrectedOpr = 1, .CorrectedNode = 3}
                Assert.True(ho.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            End If
        Next

        ' The GL transfer, entered at A and passed there.
        Dim trf As New bInterBranchGLPLTransfer With {.TransactionCode = BrA, .Amount = 1000D, .DrBranchCode = BrA, .DebitAcNo = GlA,
            .DebitParti = "J33 TO BRANCH B", .CrBranchCode = BrB, .CreditAcNo = GlB, .CreditParti = "J33 FROM BRANCH A",
            .EntryOpr = 1, .EntryNode = 3, .EntryDate = WorkingDate, .EntryTime = Now, .TrnDate = WorkingDate}
        Assert.True(trf.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim list As DataTable = New dInterBranchGLPLTransfer().GetListForAuthorisation(BrA)
        Dim auto As Integer = CInt(list.Rows(list.Rows.Count - 1)("AutoNo"))
        Dim t As New bInterBranchGLPLTransfer
        Assert.True(t.GetRecord(auto))
        t.Authorised = 1 : t.AuthOpr = 2 : t.AuthNode = 3 : t.AuthDate = WorkingDate : t.AuthTime = Now
        Assert.True(t.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        ' Acknowledged at B (credit) and at A (debit), as each branch's list shows it.
        For Each br As Integer In {BrB, BrA}
            Dim ack As DataTable = New dInterBranchGLPLTransfer().GetListForAcknowledgement(br)
            Assert.Equal(1, ack.Select("AutoNo = " & auto).Length)
            Assert.True(t.GetRecord(auto))
            If br = BrB Then
                t.IsCrAcknowledged = 1 : t.CrAckOpr = 2 : t.CrAckNode = 3 : t.CrAckDate = WorkingDate : t.CrAckTime = Now
            Else
                t.IsDrAcknowledged = 1 : t.DrAckOpr = 2 : t.DrAckNode = 3 : t.DrAckDate = WorkingDate : t.DrAckTime = Now
            End If
            Assert.True(t.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Next
        ' The day-end run posts it.
        Dim run As New bInterBranchGLPLTransfer
        run.GenerateInterBranchEntries()
        Assert.True(String.IsNullOrEmpty(run.ErrorStr), run.ErrorStr)
        Assert.True(t.GetRecord(auto))
        Assert.Equal(1S, t.IsDayEndEntryDone)
        Assert.True(t.TDBatchNumber > 0)
        ' Posted passed in one batch: A's head debited and its HO account credited at A, B's HO
        ' account debited and B's head credited at B.
        Dim batch As DataTable = New bDailyTransactions().GetAutoNoListByTDBatchNumber(WorkingDate, BrA, t.TDBatchNumber, EnumClass.TransactionAuthoriseEnum.Authorised, False)
        Dim legs As String = ""
        For Each v As DataRow In batch.Rows
            legs &= v("branchcode").ToString() & ":" & v("CrDr").ToString() & " "
        Next
        Assert.Equal("1033:4 1033:3 1034:6 1034:3 ", legs)

        ' An IBIT entry without its contra account is refused by the code's own check.
        Dim bad As New bIBITTransactions With {.OAcno = GlA}
        Assert.False(bad.IsValid(1))
        Assert.Equal(bad.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0856") & "|", bad.ErrorStr)

        ' IBIT: credit 500 originated at A against its IBIT account, passed there.
        Dim item As New bIBITITEM
        If item.GetList().Select("AlphaCode = 'J33'").Length = 0 Then
            item.AlphaCode = "J33" : item.Descr = "J33 INTER BRANCH ITEM"
            Assert.True(item.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Dim itemCode As Short = CShort(item.GetList().Select("AlphaCode = 'J33'")(0)("Code"))
        Dim o As New bIBITTransactions With {.TrnDate = WorkingDate, .BranchCode = BrA, .IBITItemCode = itemCode, .RespBrCode = BrB,
            .OAcno = GlA, .OContraAcno = IbitA, .CrDr = EnumClass.TransactionNatureEnum.Credit, .Amount = 500D,
            .OParticulars = "J33 IBIT", .oVoucherType = EnumClass.VoucherTypesEnum.CreditVoucher,
            .OVoucherTakenFrom = EnumClass.ModuleTypesEnum.Transfer, .OperatorID = 1, .CurrencyCode = "INR", .CurrencyRate = 1, .CurrencyAmount = 500D}
        Assert.True(o.IsValid(1), o.ErrorStr)
        Assert.True(o.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim ibit As Integer = o.AutoID
        Dim glA0 As Decimal = Balance(GlA, True), ibitA0 As Decimal = Balance(IbitA, True)
        Dim glB0 As Decimal = Balance(GlB, True), ibitB0 As Decimal = Balance(IbitB, True)
        Dim pass As New bIBITTransactions
        Assert.True(pass.PassReject(EnumClass.TransactionPassRejectEnum.Pass, 1, BrA, WorkingDate, ibit, 3, 2), pass.ErrorStr)
        ' The pass posts A's two legs authorised: its head credited, its IBIT account debited.
        Assert.Equal(glA0 + 500D, Balance(GlA, True))
        Assert.Equal(ibitA0 - 500D, Balance(IbitA, True))
        ' The day end marks it; B then finds it among the entries to answer.
        Assert.True(New dIBITTransactions().UpdateDayEndIndicator(ibit, WorkingDate, BrA))
        Dim resp As DataTable = New bIBITTransactions().GetListForResp(3, itemCode, BrA, WorkingDate, WorkingDate, BrB)
        Assert.Equal(1, resp.Select("auto = " & ibit).Length)
        Dim r As New bIBITTransactions
        Assert.True(r.GetRecord(BrA, WorkingDate, ibit))
        r.RAcno = GlB : r.RContraAcno = IbitB : r.RespDate = WorkingDate : r.RParticulars = "J33 IBIT ANSWER" : r.ROperator = 1
        r.RVoucherType = EnumClass.VoucherTypesEnum.DebitVoucher : r.RVoucherTakenFrom = EnumClass.ModuleTypesEnum.Transfer
        Assert.True(r.IsValid(3), r.ErrorStr)
        Assert.True(r.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Assert.True(pass.PassReject(EnumClass.TransactionPassRejectEnum.Pass, 3, BrA, WorkingDate, ibit, 3, 2), pass.ErrorStr)
        Dim done As New bIBITTransactions
        Assert.True(done.GetRecord(BrA, WorkingDate, ibit))
        Assert.Equal(1S, done.Authorised)
        Assert.Equal(1S, done.RAuthorised)
        Assert.True(done.OScrollID > 0 AndAlso done.RScrollID > 0)
        ' B's answering legs are posted authorised at that pass, like A's: its head debited, its
        ' IBIT account credited.
        Assert.Equal(2, Rows("select auto from dailytransactions where authorised = 1 and branchcode = " & BrB & " and scrollid = " & done.RScrollID).Rows.Count)
        Assert.Equal(glB0 - 500D, Balance(GlB, True))
        Assert.Equal(ibitB0 + 500D, Balance(IbitB, True))
        ' Each branch numbers its own vouchers of the day from BranchCode * 100000 + 1.
        For Each leg As DataRow In Rows("select auto, branchcode from dailytransactions where trndate = '2026-12-14' and branchcode in (" & BrA & "," & BrB & ")").Rows
            Assert.Equal(CInt(leg("branchcode")), CInt(leg("auto")) \ 100000)
        Next
    End Sub

    ' A GL head of the branch, operated by it.
    Private Shared Sub Head(ByVal acno As Double, ByVal name As String, ByVal br As Integer)
        OpenHead(acno, name, br)
        Dim h As New bGLPL
        Assert.True(h.GetRecord(acno))
        If h.OperatedByBranchCode = br Then Return
        h.OperatedByBranchCode = br
        Assert.True(h.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
    End Sub

End Class
