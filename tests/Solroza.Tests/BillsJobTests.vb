Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J22 bills parameters and limits, run as the client runs them on the SQL Server stand-in: a bills
' control (outward bills, calling code J22) with its income, paid and GL heads; cheque bills limits of
' 50000 and 20000 for two customers, entered and authorised; a limit without a sanctioned amount is
' refused with the code's own message. A letter of credit of 100000 opened on a term deposit account
' (J24's type 24: the LC code takes accounts of base types 3, 4 and 6) and passed: its contra entries
' go to the currency's LC heads. Two outward bills lodged under the control's branch numbering and
' verified (a bill without a lorry receipt is refused); an outward bill despatched, its proceeds received
' and realised with commission (a receipt not matching the bills' net total is refused); two inward bills booked under an inward (IBC)
' control (one without the sending party is refused). A bank guarantee of 100000 with 10% margin issued
' under a guarantee limit, extended by 3 months and closed, each step passed by a second user. A guarantee
' received from another bank is not passed by the clerk who entered its receipt.
Public Class BillsJobTests

    Private Const Br As Integer = 1022
    Private Const IncomeHead As Double = 9999001002201
    Private Const BillsHead As Double = 9999001002202
    Private Const LcAssetHead As Double = 9999001002203
    Private Const LcLiabilityHead As Double = 9999001002204
    Private Const BgLiabilityHead As Double = 9999001002205
    Private Const BgAssetHead As Double = 9999001002206
    Private Const BgMarginHead As Double = 9999001002207
    Private Const BgReceiveHead As Double = 9999001002208

    <Fact>
    Public Sub BillsLimitsAreSetUnderABillsControl()
        Client.Run(AddressOf LimitScenario)
    End Sub

    Private Shared Sub LimitScenario()
        FourDigitBranch(Br, "J22 BRANCH")
        Dim control As bBillsControl = OutwardControl()

        For Each l In {New With {.Name = "J22 EXPORTER ONE", .Limit = 50000D}, New With {.Name = "J22 EXPORTER TWO", .Limit = 20000D}}
            Dim acno As Double = OpenAccountAt(Br, l.Name)
            Dim limit As New bBillsLimit With {.OpeartionType = EnumClass.BillLimitOperationType.AddEdit1, .BranchCode = Br, .Acno = acno,
                .limittype = EnumClass.BillLimitType.ChequeLimit, .sanctionlimit = l.Limit, .RenewalDate = #12/31/2027#, .Operator1 = 1}
            Assert.True(limit.IsValid(), limit.ErrorStr)
            Assert.True(limit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim autho As New bBillsLimit With {.OpeartionType = EnumClass.BillLimitOperationType.AUTHORIZE}
            Assert.True(autho.GetRecord(acno, EnumClass.BillLimitType.ChequeLimit, Br))
            autho.Supervisor = 2
            Assert.True(autho.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
            Dim saved As New bBillsLimit With {.OpeartionType = EnumClass.BillLimitOperationType.AddEdit2}
            Assert.True(saved.GetRecord(acno, EnumClass.BillLimitType.ChequeLimit, Br))
            Assert.Equal(l.Limit, saved.sanctionlimit)
            Assert.Equal(1S, saved.IsAuthorised)
            Assert.False(saved.AllowEdit)
        Next

        Dim bad As New bBillsLimit With {.OpeartionType = EnumClass.BillLimitOperationType.AddEdit1, .BranchCode = Br,
            .Acno = OpenAccountAt(Br, "J22 EXPORTER THREE"), .limittype = EnumClass.BillLimitType.ChequeLimit, .RenewalDate = #12/31/2027#, .Operator1 = 1}
        Assert.False(bad.IsValid())
        Assert.Equal(bad.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0098") & "|", bad.ErrorStr)
    End Sub

    ' A bills control (outward: base type 3, calling code J22) with its heads, entered once.
    Private Shared Function OutwardControl(Optional ByVal base As Short = 3, Optional ByVal calling As String = "J22") As bBillsControl
        OpenHead(IncomeHead, "J22 BILLS INCOME", Br)
        OpenHead(BillsHead, "J22 BILLS FOR COLLECTION", Br)
        Dim control As New bBillsControl
        If Not control.GetRecForBaseAndCallingCode(base, calling) Then
            control = New bBillsControl With {.Description = calling & " BILLS", .callingCode = calling, .BaseType = base, .Controltype = 1,
                .commincomeplac = IncomeHead, .postageincomeplac = IncomeHead, .miscincomeplac = IncomeHead, .negochgplac = IncomeHead,
                .commpaidplac = IncomeHead, .postagepaidplac = IncomeHead, .miscpaidplac = IncomeHead, .interestrecplac = IncomeHead,
                .odintrecvplac = IncomeHead, .chqreturnchrgplac = IncomeHead, .rebateexpplac = IncomeHead, .IntReceivable = IncomeHead,
                .marginglac = BillsHead, .discountglac = BillsHead, .purchaseglac = BillsHead, .obcadvglac = BillsHead, .GlNo = BillsHead,
                .BCPOIssueGLAc = BillsHead, .SelfBrAdvGLAc = BillsHead, .SelfBrDDIssueGLAc = BillsHead, .OthBankDDIssueGLAc = BillsHead}
            Assert.True(control.IsValid(), control.ErrorStr)
            Assert.True(control.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(control.GetRecForBaseAndCallingCode(base, calling))
        End If
        Assert.Equal(BillsHead, control.GlNo)
        Return control
    End Function

    <Fact>
    Public Sub ABillsControlWithAMissingAccountIsRefused()
        Client.Run(AddressOf RefusedControlScenario)
    End Sub

    ' An ICC control (base type 7) whose other-bank draft issue account is no account of the bank is
    ' refused with that account's message.
    Private Shared Sub RefusedControlScenario()
        FourDigitBranch(Br, "J22 BRANCH")
        OpenHead(IncomeHead, "J22 BILLS INCOME", Br)
        OpenHead(BillsHead, "J22 BILLS FOR COLLECTION", Br)
        Dim control As New bBillsControl With {.Description = "J22D BILLS", .callingCode = "J22D", .BaseType = 7, .Controltype = 1,
            .commincomeplac = IncomeHead, .postageincomeplac = IncomeHead, .miscincomeplac = IncomeHead, .negochgplac = IncomeHead,
            .GlNo = BillsHead, .BCPOIssueGLAc = BillsHead, .SelfBrAdvGLAc = BillsHead, .SelfBrDDIssueGLAc = BillsHead,
            .OthBankDDIssueGLAc = 9999001002299}
        Assert.False(control.IsValid())
        Assert.Equal(control.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0073") & "|", control.ErrorStr)
    End Sub

    <Fact>
    Public Sub ABranchsBillsControlWithoutItsBillsControlIsRefused()
        Client.Run(AddressOf RefusedBranchControlScenario)
    End Sub

    ' A branch's control for a calling code that no bills control has.
    Private Shared Sub RefusedBranchControlScenario()
        FourDigitBranch(Br, "J22 BRANCH")
        Dim branch As New bBillsControlBranch With {.BranchCode = Br, .Code = 1, .BaseType = 3, .callingCode = "J22NONE", .lastrunningNo = 1}
        Assert.False(branch.IsValid())
        Assert.Equal(branch.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0076") & "|", branch.ErrorStr)
    End Sub

    <Fact>
    Public Sub OutwardBillsAreLodgedForCollection()
        Client.Run(AddressOf ObcScenario)
    End Sub

    Private Shared Sub ObcScenario()
        FourDigitBranch(Br, "J22 BRANCH")
        Dim control As bBillsControl = BranchControl(OutwardControl())

        Dim params As New bBankParameters
        Assert.True(params.GetRecord())
        For Each b In {New With {.Name = "J22 DRAWER ONE", .Amount = 50000D}, New With {.Name = "J22 DRAWER TWO", .Amount = 12000D}}
            Dim bill As bobc = NewBill(control.Code, OpenAccountAt(Br, b.Name), b.Amount)
            Assert.True(bill.IsValid(), bill.ErrorStr)
            Assert.True(bill.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), bill.ErrorStr)
            Dim verify As New bobc
            Assert.True(verify.GetRecord(Br, control.Code, bill.Number, Year(CDate(params.YearEndDate))), verify.ErrorStr)
            Assert.Equal(b.Amount, verify.billamount)
            Assert.Equal(0S, verify.EntryAuthorised)
            verify.OperationType = EnumClass.EnOBCOperationType.Verfication
            verify.Supervisor = 2
            Assert.True(verify.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update), verify.ErrorStr)
            Dim saved As New bobc
            Assert.True(saved.GetRecord(Br, control.Code, bill.Number, Year(CDate(params.YearEndDate))))
            Assert.Equal(1S, saved.EntryAuthorised)
        Next

        Dim bad As bobc = NewBill(control.Code, OpenAccountAt(Br, "J22 DRAWER THREE"), 1000D)
        bad.lrnumber = ""
        Assert.False(bad.IsValid())
        Assert.Equal(bad.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1110") & vbCrLf, bad.ErrorStr)
    End Sub

    <Fact>
    Public Sub AnOutwardBillIsRealisedWithCommission()
        Client.Run(AddressOf RealiseScenario)
    End Sub

    ' An outward bill (base 5, FLocal) of 20000 with 150 commission, sent to branch 1001 for collection,
    ' lodged, verified and despatched; the proceeds received from branch 1001 (a receive batch) and the batch
    ' realised: the drawer gets 20000 less the commission, the commission goes to the income head and the
    ' bill is realised. A batch whose amount differs from its bills' net total is refused.
    Private Shared Sub RealiseScenario()
        CreatePostingProcedures()
        FourDigitBranch(Br, "J22 BRANCH")
        Dim control As bBillsControl = BranchControl(OutwardControl(5, "J22R"))
        Dim params As New bBankParameters
        Assert.True(params.GetRecord())
        Dim yr As Short = Year(CDate(params.YearEndDate))
        Dim acno As Double = OpenAccountAt(Br, "J22 DRAWER FOUR")
        Dim bill As bobc = NewBill(control.Code, acno, 20000D)
        bill.Commission = 150D : bill.sendbankcode = 999998 : bill.sendbranchcode = 1001
        Assert.True(bill.IsValid(), bill.ErrorStr)
        Assert.True(bill.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), bill.ErrorStr)
        For Each op In {EnumClass.EnOBCOperationType.Verfication, EnumClass.EnOBCOperationType.Despatch}
            Dim step1 As New bobc
            Assert.True(step1.GetRecord(Br, control.Code, bill.Number, yr), step1.ErrorStr)
            step1.OperationType = op : step1.Supervisor = 2
            step1.despatchdate = WorkingDate : step1.despatchoperator = 1 : step1.despatchsupervisor = 2 : step1.despatchnode = 3
            Assert.True(step1.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update), step1.ErrorStr)
        Next

        Dim bad As bOCCOBCReceive = NewReceipt(control, bill.Number, yr, 19000D)
        Assert.False(bad.IsValid())
        Assert.Equal("Total Received Amount And Total Credited Amount is not same !!" & vbCrLf &
            bad.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1222") & vbCrLf, bad.ErrorStr)

        Dim drawer As Decimal = Balance(acno), income As Decimal = Balance(IncomeHead, True)
        Dim rec As bOCCOBCReceive = NewReceipt(control, bill.Number, yr, 20000D)
        Assert.True(rec.IsValid(), rec.ErrorStr)
        Assert.True(rec.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), rec.ErrorStr)
        Assert.NotEqual(0, rec.BatchNo)
        Dim realise As New bOCCOBCRealise
        Assert.True(realise.fMarkAsRealised(Br, rec.BatchNo), realise.ErrorStr)

        Assert.Equal(drawer + 20000D - 150D, Balance(acno))
        Assert.Equal(income + 150D, Balance(IncomeHead, True))
        ' A realised bill is closed to further steps (bobc.GetRecord refuses it), so it is read as the lists show it.
        Dim done As DataTable = Rows("select isrealised, realiseauthorised, status from obc where branchcode = " & Br & " and type = " &
            control.Code & " and obcno = " & bill.Number & " and year = " & yr)
        Assert.Equal(1, CInt(done.Rows(0)("isrealised")))
        Assert.Equal(1, CInt(done.Rows(0)("realiseauthorised")))
        Assert.Equal(CInt(EnumClass.OBCStatus.OBCStatusRealised), CInt(done.Rows(0)("status")))
    End Sub

    <Fact>
    Public Sub AReceiveBatchReadsBackItsReturnedBill()
        Client.Run(AddressOf ReturnedBillScenario)
    End Sub

    ' A receive batch (number 9922) holding one bill returned with return code 3 and return charges of
    ' 12.75, as the receive screen saves it: opened again, the batch's bill is still returned, with its
    ' code and its charges to the paisa.
    Private Shared Sub ReturnedBillScenario()
        Dim data As New dOCCOBCReceive
        Dim saved As DataTable = data.GetList(Br, 9922)
        If saved.Rows.Count = 0 Then
            Dim row As DataRow = saved.NewRow
            row("BatchNo") = 9922 : row("ReceiveBy") = 0 : row("ReceiveDate") = WorkingDate : row("BaseType") = 5
            row("BranchCode") = Br : row("BillType") = 1 : row("OccObcNo") = 1 : row("ReceiveYear") = Year(WorkingDate)
            row("OCCAmount") = 5000D : row("CreditAmount") = 5000D : row("Returned") = 1 : row("ReturnCode") = 3
            row("ReturnCharges") = 12.75D : row("ReceiveAmount") = 0D : row("Status") = 0 : row("GLAccount") = 999
            saved.Rows.Add(row)
            Assert.True(data.InsertUpdateRecord(saved))
        End If
        Dim rec As New bOCCOBCReceive
        Assert.True(rec.GetRecord(Br, 9922), rec.ErrorStr)
        Assert.Equal(1S, rec.vColRecBatch.Count)
        Assert.Equal(1, rec.vColRecBatch.Item(1).Returned)
        Assert.Equal(3L, rec.vColRecBatch.Item(1).ReturnCode)
        Assert.Equal(12.75, rec.vColRecBatch.Item(1).ReturnCharges)
    End Sub

    ' The receive screen: proceeds of one bill collected by branch 1001, advised today.
    Private Shared Function NewReceipt(ByVal control As bBillsControl, ByVal number As Integer, ByVal year As Short, ByVal amount As Decimal) As bOCCOBCReceive
        Dim rec As New bOCCOBCReceive With {.OperationType = EnumClass.OCCOBCReceiveOperations.OCCOBCReceiveAdd, .BranchCode = Br,
            .ReceiveBy = EnumClass.OCCOBCReceiveBy.Collection, .ReceiveDate = WorkingDate, .AdviceDate = WorkingDate, .SendingBranchCode = "1001",
            .ReceiveAmount = amount, .EntryNode = 3, .Operator_Renamed = 1, .Supervisor = 2}
        rec.vColRecBatch.Add(0, 0, control.BaseType, Br, control.Code, number, year, 20000D)
        Return rec
    End Function

    ' A bill as the lodging screen fills it: the drawee, the goods sent by lorry, due 30 days on.
    Private Shared Function NewBill(ByVal ctrl As Short, ByVal acno As Double, ByVal amount As Decimal) As bobc
        Return New bobc With {.OperationType = EnumClass.EnOBCOperationType.Insert, .BranchCode = Br, .BillCtrlType = ctrl,
            .OBCdate = WorkingDate, .Acno = acno, .billnumber = "INV" & CInt(amount), .BillDate = WorkingDate, .lrnumber = "LR" & CInt(amount),
            .lrdate = WorkingDate, .billamount = amount, .goodsvalue = amount, .bywhom = "J22 TRANSPORT", .transportname = "J22 TRANSPORT",
            .actname = "J22 DRAWEE", .duedaysfrom = 1, .DueDate = WorkingDate.AddDays(30), .Operator_Renamed = 1}
    End Function

    ' The control's running numbers at the branch, entered once.
    Private Shared Function BranchControl(ByVal control As bBillsControl) As bBillsControl
        Dim branch As New bBillsControlBranch
        If Not branch.GetRecord(Br, control.Code) Then
            branch = New bBillsControlBranch With {.BranchCode = Br, .Code = control.Code, .BaseType = control.BaseType,
                .callingCode = control.callingCode, .lastrunningNo = 1}
            Assert.True(branch.IsValid(), branch.ErrorStr)
            Assert.True(branch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Return control
    End Function

    <Fact>
    Public Sub AnInwardBillIsBookedForCollection()
        Client.Run(AddressOf IbcScenario)
    End Sub

    ' Inward bills sent by another bank on a drawee of ours, booked (base type 4, IBC).
    Private Shared Sub IbcScenario()
        FourDigitBranch(Br, "J22 BRANCH")
        Dim control As bBillsControl = BranchControl(OutwardControl(4, "J22I"))
        Dim params As New bBankParameters
        Assert.True(params.GetRecord())
        For Each amount In {30000D, 8000D}
            Dim bill As bibc = NewIbc(control, amount)
            Assert.True(bill.IsValid(), bill.ErrorStr)
            ' The screen checks the booking and saves it as a lodgement (bibc.FillRs writes the row only then).
            bill.OperationType = EnumClass.EnIBcOperationType.IbcIbcLodgement
            Assert.True(bill.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), bill.ErrorStr)
            Dim saved As DataTable = Rows("select billamount, ibcyear from ibc where branchcode = " & Br & " and ibctype = " &
                control.Code & " and ibcnumber = " & bill.ibcnumber)
            Assert.Equal(1, saved.Rows.Count)
            Assert.Equal(amount, CDec(saved.Rows(0)("billamount")))
            Assert.Equal(Year(CDate(params.YearEndDate)), CInt(saved.Rows(0)("ibcyear")))
        Next

        Dim bad As bibc = NewIbc(control, 500D)
        bad.PartyName = ""
        Assert.False(bad.IsValid())
        Assert.Equal(bad.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0784") & "|", bad.ErrorStr)
    End Sub

    ' The booking screen: the sending party and its lorry receipt; the number shown is the next one.
    Private Shared Function NewIbc(ByVal control As bBillsControl, ByVal amount As Decimal) As bibc
        Return New bibc With {.OperationType = EnumClass.EnIBcOperationType.BookingEntry, .BranchCode = Br, .ibctype = control.Code,
            .BaseType = control.BaseType, .ibcnumber = 1, .ibcdate = WorkingDate, .PartyName = "J22 SENDING BANK",
            .billnumber = "IB" & CInt(amount), .BillDate = WorkingDate, .lrnumber = "ILR" & CInt(amount), .lrdate = WorkingDate,
            .goodsvalue = amount, .billamount = amount, .transportname = "J22 TRANSPORT", .nodenumber = 3, .Operator_Renamed = 1, .yourreference = "REF" & CInt(amount),
            .draweename = "J22 DRAWEE", .acceptorname = "J22 DRAWEE", .recbank = 999999}
    End Function

    <Fact>
    Public Sub AnInwardBillIsLodgedAndItsBookingPassed()
        Client.Run(AddressOf IbcPassScenario)
    End Sub

    ' An inward bill of 12000 lodged, then its booking passed by a second user: the bill reads back as
    ' passed (isBookingAuthorised 1, status IBCBookSupAuth).
    Private Shared Sub IbcPassScenario()
        FourDigitBranch(Br, "J22 BRANCH")
        Dim control As bBillsControl = BranchControl(OutwardControl(4, "J22I"))
        Dim params As New bBankParameters
        Assert.True(params.GetRecord())
        Dim yr As Integer = Year(CDate(params.YearEndDate))
        Dim bill As bibc = NewIbc(control, 12000D)
        bill.OperationType = EnumClass.EnIBcOperationType.IbcIbcLodgement
        Assert.True(bill.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), bill.ErrorStr)
        Dim pass As New bibc With {.OperationType = EnumClass.EnIBcOperationType.IbcSupervisorAuthorisation}
        Assert.True(pass.GetRecord(Br, control.Code, bill.ibcnumber, yr), pass.ErrorStr)
        Assert.Equal(0S, pass.isBookingAuthorised)
        pass.Supervisor = 2
        Assert.True(pass.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update), pass.ErrorStr)
        Dim passed As New bibc
        Assert.True(passed.GetRecord(Br, control.Code, bill.ibcnumber, yr))
        Assert.Equal(1S, passed.isBookingAuthorised)
        Assert.Equal(EnumClass.IBCStatusEnum.IBCBookSupAuth, CType(passed.Status, EnumClass.IBCStatusEnum))
        Assert.Equal(12000D, passed.billamount)
    End Sub

    <Fact>
    Public Sub AnInwardChequeForCollectionIsBookedAndPassed()
        Client.Run(AddressOf IccScenario)
    End Sub

    ' A cheque of 4000 drawn on a customer of the branch, sent by another bank for collection (base type 7,
    ' ICC), booked and passed by a second user: the drawer's account is debited and the bills head credited.
    ' A second cheque above the drawer's remaining funds is booked but refused at the pass.
    Private Shared Sub IccScenario()
        CreatePostingProcedures()
        FourDigitBranch(Br, "J22 BRANCH")
        Dim control As bBillsControl = BranchControl(OutwardControl(7, "J22C"))
        Dim params As New bBankParameters
        Assert.True(params.GetRecord())
        Dim yr As Integer = Year(CDate(params.YearEndDate))
        OpenHead(IncomeHead, "J22 BILLS INCOME", Br)
        Dim acno As Double = OpenAccountAt(Br, "J22 DRAWER FIVE")
        TransferAt(Br, IncomeHead, acno, 10000D, "J22 DRAWER FUNDS")
        Dim book As New bChequeBook With {.BranchCode = Br, .Acno = acno, .ChequeAlpha = "J", .ChequeNumber = 501, .Pages = 10,
            .IssuedDate = WorkingDate, .IssuedOperator = 1, .IssuedSupervisor = 2, .Authorised = 1}
        Assert.True(book.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), book.ErrorStr)

        Dim icc As New bicc With {.OperationType = EnumClass.EnICCOperationType.ICCBooking, .BranchCode = Br, .iccType = control.Code,
            .BaseType = control.BaseType, .ICCDate = WorkingDate, .DraweeonOwnBranch = 1, .AccountNumber = acno, .chqddindicator = 2,
            .chqddalpha = "J", .chqddnumber = "503", .chqdddate = WorkingDate, .CreditAmount = 4000D, .pay = "J22 PAYEE",
            .bywhom = "J22 COURIER", .recbank = 999999, .sendbank = "J22 OTHER BANK", .nodenumber = 3, .Operator_Renamed = 1}
        Assert.True(icc.IsValid(), icc.ErrorStr)
        Assert.True(icc.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), icc.ErrorStr)

        Dim drawer As Decimal = Balance(acno), bills As Decimal = Balance(BillsHead, True)
        Dim pass As New bicc With {.OperationType = EnumClass.EnICCOperationType.ICCBookingAuthorise}
        Assert.True(pass.GetRecord(Br, control.Code, icc.ICCNumber, yr), pass.ErrorStr)
        Assert.Equal(0S, pass.isBookingAuthorised)
        pass.Supervisor = 2
        Assert.True(pass.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update), pass.ErrorStr)
        Dim passed As New bicc
        Assert.True(passed.GetRecord(Br, control.Code, icc.ICCNumber, yr))
        Assert.Equal(1S, passed.isBookingAuthorised)
        Assert.Equal(4000D, passed.CreditAmount)
        Assert.Equal(drawer - 4000D, Balance(acno))
        Assert.Equal(bills + 4000D, Balance(BillsHead, True))

        ' A second cheque of 50000 on the same drawer, now holding 6000: the pass is refused for the
        ' shortfall, and neither the row nor the books change.
        Dim big As New bicc With {.OperationType = EnumClass.EnICCOperationType.ICCBooking, .BranchCode = Br, .iccType = control.Code,
            .BaseType = control.BaseType, .ICCDate = WorkingDate, .DraweeonOwnBranch = 1, .AccountNumber = acno, .chqddindicator = 2,
            .chqddalpha = "J", .chqddnumber = "504", .chqdddate = WorkingDate, .CreditAmount = 50000D, .pay = "J22 PAYEE",
            .bywhom = "J22 COURIER", .recbank = 999999, .sendbank = "J22 OTHER BANK", .nodenumber = 3, .Operator_Renamed = 1}
        Assert.True(big.IsValid(), big.ErrorStr)
        Assert.True(big.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), big.ErrorStr)
        drawer = Balance(acno) : bills = Balance(BillsHead, True)
        Dim refuse As New bicc With {.OperationType = EnumClass.EnICCOperationType.ICCBookingAuthorise}
        Assert.True(refuse.GetRecord(Br, control.Code, big.ICCNumber, yr), refuse.ErrorStr)
        refuse.Supervisor = 2
        Assert.False(refuse.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Assert.Contains("Balance Short", refuse.ErrorStr)
        Dim unpassed As New bicc
        Assert.True(unpassed.GetRecord(Br, control.Code, big.ICCNumber, yr))
        Assert.Equal(0S, unpassed.isBookingAuthorised)
        Assert.Equal(drawer, Balance(acno))
        Assert.Equal(bills, Balance(BillsHead, True))
    End Sub

    <Fact>
    Public Sub ALetterOfCreditIsOpenedWithItsContraEntries()
        Client.Run(AddressOf LcScenario)
    End Sub

    Private Shared Sub LcScenario()
        CreatePostingProcedures()
        FourDigitBranch(Br, "J22 BRANCH")
        OpenHead(LcAssetHead, "J22 LC CONTRA ASSET", Br)
        OpenHead(LcLiabilityHead, "J22 LC CONTRA LIABILITY", Br)
        Dim control As New bLcControl
        If Not control.GetRecord("INR") Then
            control = New bLcControl With {.Currency = "INR", .ContralAssetGLAcNo = LcAssetHead, .ContraLiabilityGLAcNo = LcLiabilityHead,
                .Entry_Operator = "1", .EntryDate = WorkingDate}
            Assert.True(control.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If

        Dim ca As Double = OpenAccountAt(Br, "J22 IMPORTER", 24)
        Dim lc As New bLCMaster With {.BranchCode = Br, .LCDate = WorkingDate, .AcNo = ca, .Amount = 100000, .ModuleId = EnumClass.LC_Module_Type.LC,
            .BeneficiaryName = "J22 SUPPLIER", .LCExpiryDate = WorkingDate.AddMonths(3), .PlaceofExpiry = "MUMBAI", .Entry_Operator = 1, .EntryDate = WorkingDate}
        Assert.True(lc.IsValid())
        Assert.True(lc.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim msg As String = ""
        Assert.True(New bLCMaster().PassRecord(Br, lc.LCNo, EnumClass.LC_Module_Type.LC_Account_Open, 2, WorkingDate, 3, msg), msg)

        Dim opened As New bLCMaster
        Assert.True(opened.GetRecord(lc.LCNo, EnumClass.LC_Module_Type.LC_Account_Open))
        Assert.Equal(1, opened.Authorised)
        Assert.Equal(100000.0, opened.RemAmount)
        ' The contra pair, posted authorised by the pass: Dr the asset head, Cr the liability head.
        Dim contra As DataTable = Rows("select acno, crdr, amount, authorised from dailytransactions where particulars = 'LC No. " &
            lc.LCNo & "' and branchcode = " & Br & " order by crdr desc")
        Assert.Equal(2, contra.Rows.Count)
        Assert.Equal(LcAssetHead, CDbl(contra.Rows(0)("acno")))
        Assert.Equal(CInt(EnumClass.TransactionNatureEnum.Debit), CInt(contra.Rows(0)("crdr")))
        Assert.Equal(LcLiabilityHead, CDbl(contra.Rows(1)("acno")))
        For Each r As DataRow In contra.Rows
            Assert.Equal(100000D, CDec(r("amount")))
            Assert.Equal(1, CInt(r("authorised")))
        Next
    End Sub

    <Fact>
    Public Sub AReceivedGuaranteeIsNotPassedByTheClerkWhoEnteredTheReceipt()
        Client.Run(AddressOf GuaranteeReceiveScenario)
    End Sub

    ' A guarantee of 50000 received from another bank, entered by user 1 and passed by user 2; its receipt
    ' is entered by user 3, who may not pass it himself (Msg0397): the row stays unpassed; user 2 then passes it.
    Private Shared Sub GuaranteeReceiveScenario()
        FourDigitBranch(Br, "J22 BRANCH")
        Dim acno As Double = OpenAccountAt(Br, "J22 BENEFICIARY")
        Dim bg As New bbgreceive With {.BranchCode = Br, .Acno = acno, .RefNo = "J22R", .IssueBank = "J22 OTHER BANK", .IssueBranch = "J22 MAIN",
            .Amount = 50000D, .CurrencyCode = "INR", .IssueDate = WorkingDate, .ExpiryDate = WorkingDate.AddMonths(6), .PeriodMOnth = 6,
            .Operator_renamed = 1, .EntryNode = 3, .Status = 1, .EnrtyDate = WorkingDate}
        Assert.True(bg.InsertUpdateRecord(EnumClass.DataUpdateEnum.INSERT), bg.ErrorStr)
        Assert.True(New bbgreceive().PassIssue(bg.Auto, 2), bg.ErrorStr)
        Dim rec As New bbgreceive
        Assert.True(rec.GetRecord(bg.Auto))
        rec.Status = 2 : rec.ReceiveDate = WorkingDate : rec.ReceiveAmount = 50000D : rec.ReceiveOperator = 3
        Assert.True(rec.InsertUpdateRecord(EnumClass.DataUpdateEnum.UPDATE, True))

        Dim pass As New bbgreceive
        Assert.False(pass.PassReceive(bg.Auto, 3))
        Assert.Equal(pass.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0397"), pass.ErrorStr)
        Dim kept As New bbgreceive
        Assert.True(kept.GetRecord(bg.Auto))
        Assert.Equal({2, 0, 0}, {kept.Status, kept.ReceiveAuthorised, kept.ReceiveSupervisor})

        ' User 2 passes it: the receipt is credited to the beneficiary and to the receive head of the guarantee
        ' receive controls (entered once).
        CreatePostingProcedures()
        OpenHead(BgReceiveHead, "J22 BG RECEIVED", Br)
        Dim ctrl As New bBGReceiveCtrl
        If Not ctrl.GetRecord() Then
            ctrl.ReceiveGLAcNo = BgReceiveHead
            Assert.True(ctrl.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Dim before As Decimal = Balance(acno)
        Dim passed As New bbgreceive
        Assert.True(passed.PassReceive(bg.Auto, 2), passed.ErrorStr)
        Assert.True(kept.GetRecord(bg.Auto))
        Assert.Equal({3, 1, 2}, {kept.Status, kept.ReceiveAuthorised, kept.ReceiveSupervisor})
        Assert.Equal(before + 50000D, Balance(acno))
    End Sub

    <Fact>
    Public Sub ABankGuaranteeIsIssuedWithMarginExtendedAndClosed()
        Client.Run(AddressOf GuaranteeScenario)
    End Sub

    ' A guarantee type with its 10-25% margin and its liability, asset and margin heads, entered once;
    ' entering the same type again is refused with the code's own message. A guarantee of that type
    ' issued, extended and closed.
    Private Shared Sub GuaranteeScenario()
        FourDigitBranch(Br, "J22 BRANCH")
        OpenHead(BgLiabilityHead, "J22 BG LIABILITY", Br)
        OpenHead(BgAssetHead, "J22 BG CONTRA ASSET", Br)
        OpenHead(BgMarginHead, "J22 BG MARGIN", Br)
        Dim ctrl As New bGuaranteeCtrl
        If Not ctrl.GetRecord("J22") Then
            ctrl = NewGuaranteeType()
            Assert.True(ctrl.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(ctrl.GetRecord("J22"))
        End If
        Assert.Equal(BgMarginHead, ctrl.MarginAcNo)
        Assert.Equal(10D, ctrl.MinMarginPct)
        Assert.Equal(1, CInt(ctrl.Status))

        Dim again As bGuaranteeCtrl = NewGuaranteeType()
        Assert.False(again.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal(again.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0712") & "|", again.ErrorStr)

        ' A contractor's guarantee account with a credit line and a guarantee limit of 200000 on it, passed;
        ' the margin comes from an SB account holding 20000.
        CreatePostingProcedures()
        OpenHead(IncomeHead, "J22 BILLS INCOME", Br)
        Dim sb As Double = OpenAccountAt(Br, "J22 CONTRACTOR")
        TransferAt(Br, IncomeHead, sb, 20000D, "J22 MARGIN MONEY")
        Dim bgAc As Double = OpenAccountAt(Br, "J22 CONTRACTOR BG")
        Dim custNo As Integer = New bAccounts().gCustomerID(bgAc)
        Dim line As New bCustomerCreditLine With {.CustNo = custNo, .BankCrLineNo = LimitJobTests.BankCreditLine(), .BranchCode = Br,
            .Amount = 500000D, .Startdate = WorkingDate, .EndDate = WorkingDate.AddYears(1), .OperatorID = 1, .Authorised = 1}
        Assert.True(line.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), line.ErrorString)
        Assert.True(New bCustomerCreditLine().PassCrLine(1S, custNo, 2S))
        Dim limit As New bGuaranteeLimit With {.BranchCode = Br, .AcNo = bgAc, .LimitNo = 1, .GuaranteeLineNo = 1, .AllowFavourChange = 1,
            .Favouring = "J22 PORT TRUST", .Limit = 200000D, .LimitSanctionDate = WorkingDate, .LimitExpiryDate = WorkingDate.AddYears(1), .Operator_Renamed = 1}
        Assert.True(limit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), limit.ErrorStr)
        Assert.True(New bGuaranteeLimit().Pass(bgAc, 1, 2))
        ' Nothing of it used yet (its used amount is stored blank): all 200000 reads as available.
        Dim nLimits As Short, totalLmt As Double, availLmt As Double
        limit.GetLimitEntryTimeDtl(bgAc, nLimits, totalLmt, availLmt)
        Assert.Equal({1.0, 200000.0, 200000.0}, {CDbl(nLimits), totalLmt, availLmt})

        ' A guarantee of 100000 for 6 months with 10% margin from the SB account, entered and passed: the
        ' limit is used, the margin of 10000 recorded and the contra pair posted (Dr asset, Cr liability).
        Dim heads0 As Decimal() = {Balance(BgAssetHead, True), Balance(BgLiabilityHead, True)}
        Dim bg As New bGuaranteeIssue With {.BranchCode = Br, .AcNo = bgAc, .LimitNo = 1, .IssueDate = WorkingDate, .Amount = 100000D,
            .Favouring = "J22 PORT TRUST", .GuaranteeType = 1, .VoucherType = "J22", .GrntPeriodMM = 6, .EffectiveDate = WorkingDate,
            .ExpiryDate = WorkingDate.AddMonths(6), .ClaimExpiryDate = WorkingDate.AddMonths(7), .MarginPct = 10D, .ReferenceAcNo = sb,
            .Status = EnumClass.eGuaranteeStatus.Issued, .Operator_Renamed = 1, .EntryNode = 3}
        Assert.True(bg.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), bg.ErrorStr)
        Dim passIssue As New bGuaranteeIssue
        Assert.True(passIssue.PassIssue(bgAc, bg.GuaranteeNo, 2, 3), passIssue.ErrorStr)
        Assert.True(limit.GetRecord(bgAc, 1))
        Assert.Equal(100000D, limit.usedlimit)
        Assert.Equal(10000D, CDec(Rows("select newmaramount from guaranteemarginchange where acno = " & bgAc).Rows(0)(0)))
        Dim contra As DataTable = Rows("select acno, amount, scrollid from dailytransactions where particulars = ' Contra for BG Issue Against " & bgAc & "' order by crdr desc")
        Assert.Equal(2, contra.Rows.Count)
        Assert.Equal(BgAssetHead, CDbl(contra.Rows(0)("acno")))
        Assert.Equal(BgLiabilityHead, CDbl(contra.Rows(1)("acno")))
        ' The guarantee deed kept with it: numbered 1 and listed among the passed guarantee's documents.
        Dim deed As New bGuaranteeDocument With {.BranchCode = Br, .AcNo = bgAc, .LimitNo = bg.GuaranteeNo, .FileName = "J22 DEED.PDF", .Document = New Byte() {37, 80, 68, 70}}
        Assert.True(deed.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(deed.GetRecord(bgAc, bg.GuaranteeNo, 1S))
        Assert.Equal(New Byte() {37, 80, 68, 70}, CType(deed.Document, Byte()))
        Assert.Equal("J22 DEED.PDF", CStr(deed.GetGntDocumentList(bgAc, bg.GuaranteeNo).Rows(0)("FileName")))

        ' Extended by 3 months (entered on the expiring guarantee, passed by a second user): the expiry moves on.
        Dim ext As New bGuaranteeIssue
        Assert.True(ext.GetRecord(bgAc, bg.GuaranteeNo))
        ext.Status = EnumClass.eGuaranteeStatus.eExpired : ext.ExtPrdMM = 3 : ext.ExtendOpr = 1
        Assert.True(ext.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update), ext.ErrorStr)
        Dim passExt As New bGuaranteeIssue
        Assert.True(passExt.PassExtend(bgAc, bg.GuaranteeNo, 2), passExt.ErrorStr)
        Assert.True(ext.GetRecord(bgAc, bg.GuaranteeNo))
        Assert.Equal(WorkingDate.AddMonths(9), CDate(ext.ExpiryDate))
        Assert.Equal(1S, ext.ExtendAuthorised)

        ' Closed (retired) and passed: the limit is freed, the contra pair reversed and the guarantee account closed.
        ext.Status = EnumClass.eGuaranteeStatus.Retired : ext.RetireDate = WorkingDate : ext.RetireReason = "WORK COMPLETED" : ext.RetireOperator = 1
        Assert.True(ext.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update), ext.ErrorStr)
        Dim close As New bGuaranteeIssue
        Assert.True(close.PassRetire(bgAc, bg.GuaranteeNo, 2), close.ErrorStr)
        Assert.True(ext.GetRecord(bgAc, bg.GuaranteeNo))
        Assert.Equal(1S, ext.RetireAuthorised)
        Assert.True(limit.GetRecord(bgAc, 1))
        Assert.Equal(0D, limit.usedlimit)
        Dim back As DataTable = Rows("select acno, crdr, amount, scrollid from dailytransactions where particulars = ' Contra for BG Expire Against " & bgAc & "' order by crdr")
        Assert.Equal(2, back.Rows.Count)
        Assert.Equal(BgLiabilityHead, CDbl(back.Rows(1)("acno")))
        ' The issue's and the retirement's vouchers went in passed: a second user's pass of their scrolls is refused,
        ' the heads stand where they stood before the issue and the guarantee account holds the 100000 credited.
        Dim second As New bDailyTransactions With {.Supervisor = 2, .AuthorisationNode = 3}
        For Each scroll As Integer In {CInt(contra.Rows(0)("scrollid")), CInt(back.Rows(0)("scrollid"))}
            Assert.False(second.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, scroll, Br))
            Assert.StartsWith(second.GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0238") & "|", second.ErrorStr)
        Next
        Assert.Equal({heads0(0), heads0(1), 100000D}, {Balance(BgAssetHead, True), Balance(BgLiabilityHead, True), Balance(bgAc)})
        Dim closed As New bAccounts
        Assert.True(closed.GetRecord(bgAc))
        Assert.Equal(EnumClass.AccountStatusEnum.Cancelled, closed.Status)
    End Sub

    Private Shared Function NewGuaranteeType() As bGuaranteeCtrl
        Return New bGuaranteeCtrl With {.GuaranteeType = "J22", .Description = "J22 PERFORMANCE GUARANTEE", .MinMarginPct = 10D,
            .MaxMarginPct = 25D, .LiabilityAcNo = BgLiabilityHead, .AssetAcNo = BgAssetHead, .MarginAcNo = BgMarginHead,
            .CurrencyCode = "INR", .Operator_Renamed = 1}
    End Function

    ' A guarantee's invocation passed after the branch's day end (the branch locked): its contra vouchers
    ' are refused, and so is the pass, with the voucher's own message.
    <Fact>
    Public Sub AnInvocationPassedAfterTheBranchIsLockedIsRefused()
        Client.Run(AddressOf LockedInvokeScenario)
    End Sub

    Private Shared Sub LockedInvokeScenario()
        Dim sb As Double, bgAc As Double
        Dim no As Integer = PassedGuarantee("J22 INVOKE", sb, bgAc)
        Dim inv As New bGuaranteeIssue
        Assert.True(inv.GetRecord(bgAc, no))
        inv.Status = EnumClass.eGuaranteeStatus.Invoked : inv.InvokeOperator = 1
        Assert.True(inv.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update), inv.ErrorStr)
        Dim db As New Db()
        Dim pass As New bGuaranteeIssue
        Dim passed As Boolean
        db.Execute("update branchmaster set systemlock = 1 where code = " & Br)
        Try
            passed = pass.PassInvoke(bgAc, no, 2)
        Finally
            db.Execute("update branchmaster set systemlock = 0 where code = " & Br)
        End Try
        Assert.False(passed)
        Assert.StartsWith(pass.GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0015") & "|", pass.ErrorStr)
        Assert.Equal(0, Rows("select * from dailytransactions where particulars = ' Contra for BG Invoke Against " & bgAc & "'").Rows.Count)
    End Sub

    ' A guarantee limit entered with a new guarantee account is passed with the account; where the customer
    ' has no credit line for it, the pass is refused with the code's own message.
    <Fact>
    Public Sub ANewAccountsGuaranteeLimitWithoutACreditLineIsNotPassed()
        Client.Run(AddressOf LimitWithoutLineScenario)
    End Sub

    Private Shared Sub LimitWithoutLineScenario()
        FourDigitBranch(Br, "J22 BRANCH")
        Dim bgAc As Double = OpenAccountAt(Br, "J22 NO LINE BG")
        Dim limit As New bGuaranteeLimit With {.BranchCode = Br, .AcNo = bgAc, .LimitNo = 1, .GuaranteeLineNo = 1, .AllowFavourChange = 1,
            .Favouring = "J22 PORT TRUST", .Limit = 50000D, .LimitSanctionDate = WorkingDate, .LimitExpiryDate = WorkingDate.AddYears(1),
            .Operator_Renamed = 1, .IsEntryFromNewAcOpen = True}
        Assert.True(limit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), limit.ErrorStr)
        Dim pass As New bGuaranteeLimit With {.IsEntryFromNewAcOpen = True}
        Assert.False(pass.Pass(bgAc, 1, 2))
        Assert.Equal(pass.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0766") & "|", pass.ErrorStr)
    End Sub

    ' A guarantee of 100000 of type J22 on a new guarantee account under a passed limit of 200000, with 10%
    ' margin from a funded SB account (the reference account), entered and passed. Returns its number.
    Private Shared Function PassedGuarantee(ByVal name As String, ByRef sb As Double, ByRef bgAc As Double) As Integer
        bgAc = GuaranteeAccountUnderLimit(name & " BG")
        CreatePostingProcedures()
        OpenHead(IncomeHead, "J22 BILLS INCOME", Br)
        sb = OpenAccountAt(Br, name)
        TransferAt(Br, IncomeHead, sb, 20000D, "J22 MARGIN MONEY")
        Dim bg As New bGuaranteeIssue With {.BranchCode = Br, .AcNo = bgAc, .LimitNo = 1, .IssueDate = WorkingDate, .Amount = 100000D,
            .Favouring = "J22 PORT TRUST", .GuaranteeType = 1, .VoucherType = "J22", .GrntPeriodMM = 6, .EffectiveDate = WorkingDate,
            .ExpiryDate = WorkingDate.AddMonths(6), .ClaimExpiryDate = WorkingDate.AddMonths(7), .MarginPct = 10D, .ReferenceAcNo = sb,
            .Status = EnumClass.eGuaranteeStatus.Issued, .Operator_Renamed = 1, .EntryNode = 3}
        Assert.True(bg.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), bg.ErrorStr)
        Dim passIssue As New bGuaranteeIssue
        Assert.True(passIssue.PassIssue(bgAc, bg.GuaranteeNo, 2, 3), passIssue.ErrorStr)
        Return bg.GuaranteeNo
    End Function

    <Fact>
    Public Sub AGuaranteeLoadedAfterAnotherShowsOnlyItsOwnRepaymentSchedule()
        Client.Run(AddressOf GuaranteeRecordsScenario)
    End Sub

    ' Under a guarantee limit of 200000 on a fresh account (J22's guarantee type), a deferred payment
    ' guarantee of 50000 repaid in two instalments and a plain guarantee of 40000 are entered. One screen
    ' shows the deferred one, then the plain one: the plain one shows no repayment schedule.
    Private Shared Sub GuaranteeRecordsScenario()
        Dim bgAc As Double = GuaranteeAccountUnderLimit("J22 BUILDER BG")
        Dim dpg As New bGuaranteeIssue With {.BranchCode = Br, .AcNo = bgAc, .LimitNo = 1, .IssueDate = WorkingDate, .Amount = 50000D,
            .Favouring = "J22 PORT TRUST", .GuaranteeType = EnumClass.eGuaranteeType.DeferredPaymentGuarantee, .VoucherType = "J22",
            .GrntPeriodMM = 6, .EffectiveDate = WorkingDate, .ExpiryDate = WorkingDate.AddMonths(6), .ClaimExpiryDate = WorkingDate.AddMonths(7),
            .DPGRepaySchd = "25000^" & WorkingDate.AddMonths(3).ToString("yyyy-MM-dd") & "|25000^" & WorkingDate.AddMonths(6).ToString("yyyy-MM-dd"),
            .Status = EnumClass.eGuaranteeStatus.Issued, .Operator_Renamed = 1, .EntryNode = 3}
        Assert.True(dpg.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), dpg.ErrorStr)
        Dim plain As New bGuaranteeIssue With {.BranchCode = Br, .AcNo = bgAc, .LimitNo = 1, .IssueDate = WorkingDate, .Amount = 40000D,
            .Favouring = "J22 PORT TRUST", .GuaranteeType = 1, .VoucherType = "J22", .GrntPeriodMM = 6, .EffectiveDate = WorkingDate,
            .ExpiryDate = WorkingDate.AddMonths(6), .ClaimExpiryDate = WorkingDate.AddMonths(7),
            .Status = EnumClass.eGuaranteeStatus.Issued, .Operator_Renamed = 1, .EntryNode = 3}
        Assert.True(plain.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), plain.ErrorStr)

        Dim shown As New bGuaranteeIssue
        Assert.True(shown.GetRecord(bgAc, dpg.GuaranteeNo))
        Assert.Contains("25000", shown.DPGRepaySchd)
        Assert.True(shown.GetRecord(bgAc, plain.GuaranteeNo))
        Assert.Equal("", shown.DPGRepaySchd & "")
        ' Its commission appropriation reverted on a cancel: with no charge to revert, reported done.
        Assert.True(shown.RevertGuaranteeAppropriation(3))

        ' A deed kept with the plain guarantee, then renamed from a fresh screen that did not load it first:
        ' the new name and content are stored. Shown again, then a second deed added on the same screen:
        ' numbered 2, the first left as it was.
        Dim deed As New bGuaranteeDocument With {.BranchCode = Br, .AcNo = bgAc, .LimitNo = plain.GuaranteeNo, .FileName = "J22 DRAFT.PDF", .Document = New Byte() {37, 80, 68, 70}}
        Assert.True(deed.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim renamed As New bGuaranteeDocument With {.BranchCode = Br, .AcNo = bgAc, .LimitNo = plain.GuaranteeNo, .FileNumber = 1S, .FileName = "J22 SIGNED.PDF", .Document = New Byte() {37, 80, 68, 70, 49}}
        Assert.True(renamed.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim kept As New bGuaranteeDocument
        Assert.True(kept.GetRecord(bgAc, plain.GuaranteeNo, 1S))
        Assert.Equal("J22 SIGNED.PDF", kept.FileName)
        Assert.Equal(New Byte() {37, 80, 68, 70, 49}, CType(kept.Document, Byte()))
        kept.FileName = "J22 BOND.PDF" : kept.Document = New Byte() {66}
        Assert.True(kept.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim first As New bGuaranteeDocument, second As New bGuaranteeDocument
        Assert.True(first.GetRecord(bgAc, plain.GuaranteeNo, 1S))
        Assert.True(second.GetRecord(bgAc, plain.GuaranteeNo, 2S))
        Assert.Equal({"J22 SIGNED.PDF", "J22 BOND.PDF"}, {first.FileName, second.FileName})
    End Sub

    ' A fresh account with a credit line and a guarantee limit of 200000 on it, passed, under J22's
    ' guarantee type and heads (entered once).
    Private Shared Function GuaranteeAccountUnderLimit(ByVal name As String) As Double
        FourDigitBranch(Br, "J22 BRANCH")
        OpenHead(BgLiabilityHead, "J22 BG LIABILITY", Br)
        OpenHead(BgAssetHead, "J22 BG CONTRA ASSET", Br)
        OpenHead(BgMarginHead, "J22 BG MARGIN", Br)
        Dim ctrl As New bGuaranteeCtrl
        If Not ctrl.GetRecord("J22") Then Assert.True(NewGuaranteeType().InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim bgAc As Double = OpenAccountAt(Br, name)
        Dim custNo As Integer = New bAccounts().gCustomerID(bgAc)
        Dim line As New bCustomerCreditLine With {.CustNo = custNo, .BankCrLineNo = LimitJobTests.BankCreditLine(), .BranchCode = Br,
            .Amount = 500000D, .Startdate = WorkingDate, .EndDate = WorkingDate.AddYears(1), .OperatorID = 1, .Authorised = 1}
        Assert.True(line.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), line.ErrorString)
        Assert.True(New bCustomerCreditLine().PassCrLine(1S, custNo, 2S))
        Dim limit As New bGuaranteeLimit With {.BranchCode = Br, .AcNo = bgAc, .LimitNo = 1, .GuaranteeLineNo = 1, .AllowFavourChange = 1,
            .Favouring = "J22 PORT TRUST", .Limit = 200000D, .LimitSanctionDate = WorkingDate, .LimitExpiryDate = WorkingDate.AddYears(1), .Operator_Renamed = 1}
        Assert.True(limit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), limit.ErrorStr)
        Assert.True(New bGuaranteeLimit().Pass(bgAc, 1, 2))
        Return bgAc
    End Function

    <Fact>
    Public Sub RejectingPendingBillCollectionsLeavesThePassedOnesPassed()
        Client.Run(AddressOf BillCollectionScenario)
    End Sub

    ' A bill of a biller's file numbered above 32767 is loaded by its number.
    <Fact>
    Public Sub ABillNumberedAbove32767IsLoadedByItsNumber()
        Client.Run(AddressOf LargeBillNumberScenario)
    End Sub

    Private Shared Sub LargeBillNumberScenario()
        Call New Db().Execute("insert into BillCollection (Auto, BillRefNo, CustNo, Amount) values (40000, 'J22 FILE BILL', 1, 900)")
        Dim back As New bBillCollection
        Dim no As Integer = 40000
        Dim found As Boolean = back.GetRecord(no)
        Call New Db().Execute("delete from BillCollection where Auto = 40000")
        Assert.True(found)
        Assert.Equal("J22 FILE BILL", back.BillRefNo)
    End Sub

    ' A collected bill passed by a second user, then another entered and rejected on the same day.
    Private Shared Sub BillCollectionScenario()
        Dim day As Date = #3/3/2027#
        For Each ref As String In {"J22 BILL 1", "J22 BILL 2"}
            Dim bill As New bBillCollection With {.BillRefNo = ref, .CustNo = 1, .CustName = "J22 CONSUMER", .UtilityCode = 1,
                .EntryDate = day, .Amount = 500D, .Operator_Renamed = 1}
            Assert.True(bill.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            If ref.EndsWith("1") Then Assert.True(New bBillCollection().UpdateUnAutho(2, day, day, day))
        Next
        Assert.True(New bBillCollection().RejectRecords(2, day, day, day))
        Dim bills As DataTable = Rows("select top 2 authorised, status from billcollection order by auto desc")
        Assert.Equal({0, 9, 1, 0}, {CInt(bills.Rows(0)(0)), CInt(bills.Rows(0)(1)), CInt(bills.Rows(1)(0)), CInt(If(IsDBNull(bills.Rows(1)(1)), 0, bills.Rows(1)(1)))})
    End Sub

End Class
