Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J13 remittances, run as the client runs them on the SQL Server stand-in with the database folder's
' starting data (branch 1001 working on 14-Dec-2026): the DD payable head with its remittance parameters,
' a range of DD leaves taken into HO stock, sent to branch 1001 and received; two drafts issued from an SB
' account by transfer and passed, the first paid, the second reported lost; two more cancelled.
Public Class RemittanceJobTests

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Const DDHead As Double = 9999001001301
    Private Const FundHead As Double = 9999001001302
    Private Const POHead As Double = 9999001001303
    Private Const Series As String = "J13"
    ' The drafts are issued at a branch of four digits, entered once as a copy of branch 1001.
    Private Const Br As Integer = 1013

    <Fact>
    Public Sub DraftsAreIssuedFromAnSbAccountAndOneIsPaid()
        Client.Run(AddressOf DraftScenario)
    End Sub

    Private Shared Sub DraftScenario()
        CreatePostingProcedures()
        CopyBranch(Br, "J13 BRANCH", "J13")
        SetPassingLimit(9, 100000D, Br)
        OpenHead(DDHead, "J13 DRAFTS PAYABLE", Br)
        OpenHead(FundHead, "J13 FUNDING", Br)
        RemitParameters(EnumClass.RemittanceParam.DDByBranch, DDHead, "J13 DEMAND DRAFTS", "DD")
        Dim first As Integer = DraftStock()
        ' The branch's draft parameters may name a leaf of the stock it has received.
        Dim leaf As New bRemitParameters With {.RemitType = EnumClass.RemittanceParam.DemandDraft, .AccountCode = DDHead}
        With leaf.RemitBrParam
            .BranchCode = Br : .AccountCode = DDHead : .RemitType = EnumClass.RemittanceParam.DemandDraft
            .InstrumentAlpha = Series : .InstrumentNumber = first : .MaxIssueAmount = 100000D : .MaxAmountCashIssue = 50000D
        End With
        Assert.True(leaf.IsValidFinal(EnumClass.DataUpdateEnum.Update), leaf.ErrorStr)

        FirstEntryByTransfer()
        Dim sb As Double = OpenAccountAt(Br, "ASHA RAO", 10, NewCustomer(Br, "ASHA RAO", "MS"))
        Dim fund As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(fund.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, Transfer(FundHead, sb, 20000D, Nothing), Br), fund.ErrorStr)

        ' A draft without its payee is refused by the code's own check.
        Dim nil As bDailyTransactions = Voucher(Br, DDHead, EnumClass.TransactionNatureEnum.Credit, 5000D, "J13 REMITTANCE")
        nil.VoucherType = EnumClass.VoucherTypesEnum.DemandDraft
        nil.RemitDetails = Draft(first, "")
        Assert.False(nil.IsValid())
        Assert.Equal(nil.GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0195") & "|", nil.ErrorStr)

        Dim dd0 As New bGLPL
        Assert.True(dd0.GetRecord(DDHead))
        For i As Integer = 0 To 1
            Dim dd As bTrnRemitDetails = Draft(first + i, "KIRAN TRADERS")
            Dim scroll As Integer = Transfer(sb, DDHead, 5000D, dd)
            Dim autho As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
            Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, scroll, Br), autho.ErrorStr)
            ' The draft is printed.
            Dim printed As New bTrnRemitDetails
            Assert.True(printed.GetRecord(Br, WorkingDate, dd.AutoID))
            printed.PrintStatus = 1 : printed.PrintedBy = 1
            Assert.True(printed.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Next
        ' The DD issue register from the 1st to the working date lists each of the day's drafts once.
        Dim found As Boolean
        Dim register = New ClsReport1("MAIN", "PUNE", "MH").getRemmitanceQuery(found, Br, 1, DDHead, #12/1/2026#, WorkingDate, 1001, 1001, first, first + 1, 0D, 0D, 1, WorkingDate, "admin", 3)
        Assert.Equal({first, first + 1}, DirectCast(register.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("instrumentnumber"))).ToArray())
        Dim dd1 As New bGLPL
        Assert.True(dd1.GetRecord(DDHead))
        Assert.Equal(dd0.ClearBalance + 10000D, dd1.ClearBalance)
        Dim ac As New bAccounts
        Assert.True(ac.GetRecord(sb))
        Assert.Equal(10000D, ac.AccountMaster.ClearBalance)
        Dim issued As New bTrnRemitDetails
        Dim amount As Decimal
        Assert.True(issued.GetRecordByAlphaNumDate(EnumClass.RemittanceParam.DemandDraft, Series, first, WorkingDate, amount))
        Assert.Equal(5000D, amount)
        Assert.Equal("KIRAN TRADERS", issued.Favouring)
        ' Asked for by the branch it is drawn on (the paying branch, 1001), the draft issued at Br is found.
        Assert.Equal(1, New bTrnRemitDetails().GetDDQryDetails(first, Series, pPayingBr:=1001).Rows.Count)

        ' The first draft is paid at branch 1001, on which it is drawn.
        Dim paid As New bDDPaid With {.BranchCode = 1001, .Acno = DDHead, .AlphaCode = Series, .InstrumentNumber = first,
            .RemitBranchCode = Br, .Amount = 5000D, .PaidDate = WorkingDate}
        Assert.True(paid.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim check As New bDDPaid
        Assert.True(check.GetRecordForDDNo(Br, Series, first))
        Assert.Equal(5000D, check.Amount)
        Assert.False(New bDDPaid().GetRecordForDDNo(Br, Series, first + 1))

        ' The second is reported lost at branch 1001; an entry without the branch where it was lost is refused.
        Dim lost As New bDraftLost With {.BranchCode = Br, .alphaseries = Series, .InstrumentNumber = first + 1, .Amount = 5000D,
            .Favouring = "KIRAN TRADERS", .IssueDate = WorkingDate, .TransactionDate = WorkingDate, .LostDate = WorkingDate, .DebitAcno = sb,
            .OperationType = EnumClass.RemitTransOperationType.IS_LD, .DDBCType = EnumClass.RemittanceParam.III_DDBearerCert, .Operator_Renamed = 1}
        Assert.False(lost.IsValid())
        Assert.Equal(lost.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0604"), lost.ErrorStr)
        lost.ErrorStr = "" : lost.LostBranchCode = 1001
        Assert.True(lost.IsValid(), lost.ErrorStr)
        Assert.True(lost.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), lost.ErrorStr)
        Dim back As New bDraftLost With {.OperationType = EnumClass.RemitTransOperationType.IS_LD}
        Assert.True(back.GetRecord(Series, first + 1, EnumClass.RemittanceParam.III_DDBearerCert))
        Assert.Equal(1001S, back.LostBranchCode)
        Assert.Equal(5000D, back.Amount)
        Dim marked As New bTrnRemitDetails
        Assert.True(marked.GetRecordByAlphaNumDate(EnumClass.RemittanceParam.DemandDraft, Series, first + 1, WorkingDate, amount))
        Assert.Equal(CInt(EnumClass.BCPOStatusEnum.IS_LD), CInt(marked.InstrumentStatus))

        ' A voucher entered at the counter with both sides in one voucher gets its remittance row.
        Dim ptr As bDailyTransactions = Voucher(Br, DDHead, EnumClass.TransactionNatureEnum.Both, 300D, "J13 COUNTER")
        ptr.VoucherTakenFrom = EnumClass.ModuleTypesEnum.AccountsEntry
        ptr.TrnProcessType = EnumClass.TransProcessEnum.DataEntry
        Assert.True(ptr.InsertUpdateRecord(), ptr.ErrorStr)
        Assert.Equal("PTR", CStr(Rows("select subtrcode from trnremitdetails where branchcode = " & Br & " and auto = " & ptr.TrnAuto).Rows(0)(0)))
    End Sub

    ' A constituent bank shown on the screen, then a new bank entered from it: the new bank is stored
    ' under its own code and the shown one stays as it was.
    <Fact>
    Public Sub ABankEnteredAfterOneIsShownLeavesTheShownOneAsItWas()
        Client.Run(AddressOf ConstituentBankScenario)
    End Sub

    Private Shared Sub ConstituentBankScenario()
        Dim db As New Db
        Assert.True(New bConstituentBank With {.Name = "J13 CITY BANK", .City = "PUNE"}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim city As Short = CShort(db.Scalar("select max(BankCode) from ConstituentBank"))
        Dim screen As New bConstituentBank
        Assert.True(screen.GetRecord(city))
        screen.Name = "J13 TOWN BANK" : screen.City = "NASIK"
        Assert.True(screen.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim stored As DataTable = Rows("select Name, City from ConstituentBank where BankCode >= " & city & " order by BankCode")
        db.Execute("delete from ConstituentBank where BankCode >= " & city)
        Assert.Equal({"J13 CITY BANK|PUNE", "J13 TOWN BANK|NASIK"}, stored.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name")) & "|" & CStr(r("City"))).ToArray())
    End Sub

    <Fact>
    Public Sub DraftsAreCancelledAndRefundedToTheSbAccount()
        Client.Run(AddressOf CancelScenario)
    End Sub

    ' Two drafts issued from an SB account and passed, then both cancelled (an authorised cancellation
    ' refunds the amount to the account and marks the draft); a second cancellation of one is refused.
    Private Shared Sub CancelScenario()
        CreatePostingProcedures()
        CopyBranch(Br, "J13 BRANCH", "J13")
        SetPassingLimit(9, 100000D, Br)
        OpenHead(DDHead, "J13 DRAFTS PAYABLE", Br)
        OpenHead(FundHead, "J13 FUNDING", Br)
        RemitParameters(EnumClass.RemittanceParam.DDByBranch, DDHead, "J13 DEMAND DRAFTS", "DD")
        Dim first As Integer = DraftStock()
        FirstEntryByTransfer()
        Dim sb As Double = OpenAccountAt(Br, "MEERA IYER", 10, NewCustomer(Br, "MEERA IYER", "MS"))
        Dim fund As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(fund.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, Transfer(FundHead, sb, 20000D, Nothing), Br), fund.ErrorStr)
        For i As Integer = 0 To 1
            Dim autho As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
            Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, Transfer(sb, DDHead, 5000D, Draft(first + i, "KIRAN TRADERS")), Br), autho.ErrorStr)
        Next
        Dim dd0 As New bGLPL
        Assert.True(dd0.GetRecord(DDHead))

        Dim batch As Integer
        For i As Integer = 0 To 1
            Dim cancel As New bRemitTransaction With {.OperationType = EnumClass.RemitTransOperationType.Cancellation,
                .DDBCType = EnumClass.RemittanceParam.DemandDraft, .BranchCode = Br, .DraftCode = DDHead, .InstrumentAlpha = Series,
                .InstrumentNumber = first + i, .InstrumentDate = WorkingDate, .TrnDate = WorkingDate, .Amount = 5000D,
                .ChargeDebitBy = EnumClass.YesNoEnum.Yes, .DebitAcno = sb, .Particulars = "J13 DD CANCEL", .OperatorID = 1, .Supervisor = 2}
            Assert.True(cancel.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), cancel.ErrorStr)
            Assert.True(String.IsNullOrEmpty(cancel.ErrorStr), cancel.ErrorStr)
            ' The refund (Dr the payable head, Cr the account) is saved passed: its balances move at once.
            batch = cancel.BatchNo
        Next
        Dim ac As New bAccounts
        Assert.True(ac.GetRecord(sb))
        Assert.Equal(20000D, ac.AccountMaster.ClearBalance)
        Dim dd1 As New bGLPL
        Assert.True(dd1.GetRecord(DDHead))
        Assert.Equal(dd0.ClearBalance - 10000D, dd1.ClearBalance)
        Dim marked As New bTrnRemitDetails
        Assert.True(marked.fGetRecordOnDDPONo(Br, Series, first + 1, WorkingDate, EnumClass.RemittanceParam.DemandDraft))
        Assert.Equal(CInt(EnumClass.BCPOStatusEnum.Issuedinbalance), CInt(marked.InstrumentStatus))

        ' The second draft's cancellation, read back and entered again, is refused.
        Dim again As New bRemitTransaction With {.DDBCType = EnumClass.RemittanceParam.DemandDraft}
        Assert.True(again.GetRecordOnBatch(Br, batch, EnumClass.RemittanceParam.DemandDraft))
        Assert.Equal(1S, again.IsCancelAuthorised)
        Assert.Equal(Series, again.InstrumentAlpha)
        again.OperationType = EnumClass.RemitTransOperationType.Cancellation
        Assert.False(again.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal(again.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1279") & vbCrLf, again.ErrorStr)
        ' Looked up with the account it is drawn on, the cancellation is found; with another account it is not.
        Assert.True(New bRemitTransaction().GetRecord(Br, CStr(first + 1), WorkingDate, EnumClass.RemittanceParam.DemandDraft, Series, CStr(DDHead)))
        Assert.False(New bRemitTransaction().GetRecord(Br, CStr(first + 1), WorkingDate, EnumClass.RemittanceParam.DemandDraft, Series, CStr(POHead)))
    End Sub

    <Fact>
    Public Sub PayOrdersAreIssuedFromAnSbAccountAndOneIsPaid()
        Client.Run(AddressOf PayOrderScenario)
    End Sub

    ' Two pay orders issued from an SB account by transfer and passed (the code writes each one's row then);
    ' the first paid, and its payment asked again refused with the code's message.
    Private Shared Sub PayOrderScenario()
        CreatePostingProcedures()
        CopyBranch(Br, "J13 BRANCH", "J13")
        SetPassingLimit(9, 100000D, Br)
        OpenHead(POHead, "J13 PAY ORDERS PAYABLE", Br)
        OpenHead(FundHead, "J13 FUNDING", Br)
        RemitParameters(EnumClass.RemittanceParam.POByBranch, POHead, "J13 PAY ORDERS", "PO")
        FirstEntryByTransfer()
        Dim sb As Double = OpenAccountAt(Br, "RAJ MEHTA", 10, NewCustomer(Br, "RAJ MEHTA", "MS"))
        Dim fund As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(fund.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, Transfer(FundHead, sb, 10000D, Nothing), Br), fund.ErrorStr)
        ' Numbers after those of earlier runs.
        Dim first As Integer = New dPayOrderTransactions().GetRecord(0, Nothing, 0, "select * from payordertransactions where acno = " & POHead).Rows.Count + 1
        For i As Integer = 0 To 1
            Dim po As New bTrnRemitDetails With {.InstrumentAlpha = Series, .InstrumentNumber = first + i, .Favouring = "SUNIL STORES",
                .RemmiterName = "RAJ MEHTA", .RemBranchCode = Br}
            Dim autho As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
            Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, Transfer(sb, POHead, 2500D, po), Br), autho.ErrorStr)
        Next
        Dim ac As New bAccounts
        Assert.True(ac.GetRecord(sb))
        Assert.Equal(5000D, ac.AccountMaster.ClearBalance)

        Dim paid As New bPayOrderTransactions
        Assert.True(paid.GetRecordForTrans(Br, POHead, WorkingDate, first))
        Assert.Equal("SUNIL STORES", paid.Favouring)
        Dim msg As String = ""
        Assert.True(paid.IsValidInstrument(msg), msg)
        paid.Status = EnumClass.BCPOStatusEnum.Paid : paid.PaymentDate = WorkingDate : paid.PaidByBranch = Br : paid.PaidOperator = 1
        Assert.True(paid.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim again As New bPayOrderTransactions
        Assert.True(again.GetRecordForTrans(Br, POHead, WorkingDate, first))
        Assert.False(again.IsValidInstrument(msg))
        Assert.Equal(String.Format(again.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1244"), again.PaymentDate), msg)
        Dim second As New bPayOrderTransactions
        Assert.True(second.GetRecordForTrans(Br, POHead, WorkingDate, first + 1))
        Assert.Equal(2500D, second.Amount)
        Assert.True(second.IsValidInstrument(msg), msg)
    End Sub

    ' The payable head under the head office and branch parameters of its remittance type, entered once; the
    ' branch issues drafts and pay orders.
    Private Shared Sub RemitParameters(ByVal type As EnumClass.RemittanceParam, ByVal head As Double, ByVal name As String, ByVal code As String)
        If Not New bRemitParameters().GetRecord(0, type, head) Then
            Dim p As New bRemitParameters With {.RemitType = type, .AccountCode = head, .Description = name, .SUBTRCODE = code}
            Assert.True(p.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), p.ErrorStr)
        End If
        If Not New bRemitBrParameters().GetRecord(Br, type, head) Then
            Dim bp As New bRemitParameters With {.RemitType = type, .AccountCode = head}
            With bp.RemitBrParam
                .BranchCode = Br : .InstrumentAlpha = Series : .MinIssueAmount = 1 : .MaxIssueAmount = 100000D
                .MaxAmountCashIssue = 50000D : .MaxAmountCashWithdraw = 50000D : .CommencementDate = WorkingDate
            End With
            Assert.True(bp.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), bp.ErrorStr)
        End If
        Dim branch As New bBranchMaster
        Assert.True(branch.GetRecord(Br))
        If branch.CanIssueDD = 0 OrElse branch.CanIssuePO = 0 Then
            branch.CanIssueDD = 1 : branch.CanIssuePO = 1
            Assert.True(branch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
    End Sub

    ' Ten new DD leaves (after those of earlier runs) into HO stock, passed, sent to branch 1001 and
    ' received there; gives the first leaf.
    Private Shared Function DraftStock() As Integer
        Dim start As Integer = New dDDPOStock().GetRecord(0, "select * from ddpostock where series='" & Series & "'").Rows.Count * 10 + 1
        Dim ho As New bDDPOStock With {.DDPOInd = 1, .Series = Series, .StartingNo = start, .EndingNo = start + 9, .Operator_Renamed = 1}
        Assert.True(ho.IsValid(), ho.ErrorStr)
        Assert.True(ho.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(ho.GetRecordBySeries_No(1, Series, start))
        Assert.True(New bDDPOStock().PassReject(ho.Auto_Renamed, 2, EnumClass.TransactionPassRejectEnum.Pass))
        Dim bs As New bDDPOBranchStock With {.BranchCode = Br, .DDPOInd = 1, .Series = Series, .StartingNo = start, .EndingNo = start + 9, .DispatchOpr = 1}
        Assert.True(bs.IsValid(), bs.ErrorStr)
        Assert.True(bs.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim auto As Integer = bs.Auto_Renamed
        Assert.True(New bDDPOBranchStock().PassReject(1, auto, 2, EnumClass.TransactionPassRejectEnum.Pass))
        Assert.True(New bDDPOBranchStock().MarkAsStockReceived(auto, 1, 1))
        Assert.True(New bDDPOBranchStock().PassReject(2, auto, 2, EnumClass.TransactionPassRejectEnum.Pass))
        Assert.True(bs.GetRecord(auto))
        Assert.Equal(1S, bs.ReceivedAuthorised)
        Return start
    End Function

    ' The draft's details as the client's DD issue screen fills them.
    Private Shared Function Draft(ByVal number As Integer, ByVal favouring As String) As bTrnRemitDetails
        Return New bTrnRemitDetails With {.InstrumentAlpha = Series, .InstrumentNumber = number, .Favouring = favouring,
            .RemmiterName = "ASHA RAO", .RemBranchCode = 1001, .ModuleType = EnumClass.ModuleTypesEnum.DemandDraft}
    End Function

    ' Dr one account / Cr the other as one transfer scroll; a draft makes the credit a DD voucher, other
    ' remittance details a pay order.
    Friend Shared Function Transfer(ByVal drAc As Double, ByVal crAc As Double, ByVal amount As Decimal, ByVal dd As bTrnRemitDetails,
                                    Optional ByVal branch As Integer = Br) As Integer
        Dim dr As bDailyTransactions = Voucher(branch, drAc, EnumClass.TransactionNatureEnum.TransferDebit, amount, "J13 REMITTANCE")
        Assert.True(dr.IsValid(), dr.ErrorStr)
        Assert.True(dr.InsertUpdateRecord(), dr.ErrorStr)
        Dim cr As bDailyTransactions = Voucher(branch, crAc, EnumClass.TransactionNatureEnum.Credit, amount, "J13 REMITTANCE")
        If dd IsNot Nothing Then
            ' The draft's details are saved with the voucher at data entry.
            cr.VoucherType = If(dd.ModuleType = EnumClass.ModuleTypesEnum.DemandDraft, EnumClass.VoucherTypesEnum.DemandDraft, EnumClass.VoucherTypesEnum.PayOrder)
            cr.TrnProcessType = EnumClass.TransProcessEnum.DataEntry
            cr.RemitDetails = dd
        End If
        cr.ScrollID = dr.ScrollID
        cr.TDBatchNumber = dr.TDBatchNumber
        Assert.True(cr.IsValid(), cr.ErrorStr)
        Assert.True(cr.InsertUpdateRecord(), cr.ErrorStr)
        Return dr.ScrollID
    End Function




End Class
