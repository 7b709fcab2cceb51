Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J30 government business, run as the client runs it on the SQL Server stand-in with the database
' folder's starting data (working date 14-Dec-2026), at a branch of four digits (a copy of branch 1001):
' OLTAS minor heads and pay natures, the income-tax sub-head collecting into its GL head, two tax
' challans collected in cash with their branch scroll numbers; a pension order on a pensioner's SB
' account, passed, and its month's pension credited; an electricity bill paid in cash.
Public Class GovernmentJobTests

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Const Br As Integer = 1030
    Private Const TaxHead As Double = 1030001003001, PensionHead As Double = 1030001003002, PowerHead As Double = 1030001003003
    Private Const SubHead As Short = 3001

    <Fact>
    Public Sub TaxIsCollectedAPensionCreditedAndABillPaid()
        Client.Run(AddressOf GovernmentScenario)
    End Sub

    Private Shared Sub GovernmentScenario()
        CreatePostingProcedures()
        CopyBranch(Br, "J30 BRANCH", "J30")
        SetPassingLimit(9, 1000000D, Br)
        OpenHead(TaxHead, "J30 OLTAS COLLECTIONS", Br)
        OpenHead(PensionHead, "J30 PENSION PAYMENTS", Br)
        OpenHead(PowerHead, "J30 ELECTRICITY BOARD", Br)

        ' OLTAS masters: two minor heads, two pay natures, the income-tax head and its sub-head.
        For Each m As Object() In {New Object() {200S, "TDS PAYABLE BY TAXPAYER", 1S}, New Object() {300S, "SELF ASSESSMENT TAX", 0S}}
            Dim mh As New bOLTASMinorHead
            If mh.GetRecord(CShort(m(0))) Then Continue For
            mh = New bOLTASMinorHead With {.Code = CShort(m(0)), .Descr = CStr(m(1)), .IsTDS = CShort(m(2)), .Operator_Renamed = 1, .NodeId = 3}
            Assert.True(mh.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Next
        For Each n As String() In {New String() {"192", "SALARIES"}, New String() {"194", "DIVIDENDS"}}
            Dim pn As New bOLTASPayNature
            If pn.GetRecord(n(0)) Then Continue For
            pn = New bOLTASPayNature With {.Code = n(0), .Descr = n(1), .Operator_Renamed = 1, .NodeId = 3}
            Assert.True(pn.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Next
        ' A pay nature under a code already taken is not saved, and the save says so.
        Assert.ThrowsAny(Of Exception)(Function() New bOLTASPayNature With {.Code = "192", .Descr = "SALARY ARREARS", .Operator_Renamed = 1, .NodeId = 3}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal(2, New bOLTASMinorHead().GetList(EnumClass.myListOptions.ByDescr).Select("code in (200, 300)").Length)
        Dim gh As New bGovernmentHead
        If Not gh.GetRecord(30, Nothing) Then
            gh = New bGovernmentHead With {.Code = 30, .Discription = "INCOME TAX", .CorrectedOpr = 1, .CorrectedNode = 3}
            Assert.True(gh.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Dim sh As New bGovernmentSubHead
        If Not sh.GetRecord(SubHead) Then
            sh = New bGovernmentSubHead With {.Code = SubHead, .Descr = "OLTAS INCOME TAX", .HeadCode = 30, .GlAcNo = TaxHead,
                .PrefixCode = "OT", .CorrectedOpr = 1, .CorrectedNode = 3}
            Assert.True(sh.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If

        ' Two challans collected in cash, each with the next branch scroll number of the sub-head.
        Dim tax0 As Decimal = Balance(TaxHead, True)
        Dim scrolls As New List(Of String)
        For Each c As Object() In {New Object() {2500D, 200S, 192S, "ABCPK1234F"}, New Object() {1500D, 300S, 194S, "ABCPK5678G"}}
            Dim auto As Integer = Cash(TaxHead, CDec(c(0)), "J30 OLTAS CHALLAN")
            Dim ch As New bOLTASTrn With {.DailyAuto = auto, .TrnDate = WorkingDate, .TrnAmount = CDec(c(0)), .GovtHead = 30,
                .GovtSubHead = SubHead, .PAN = CStr(c(3)), .AssessesName = "J30 TAXPAYER", .AssYear = "2027-28",
                .MinorHead = CShort(c(1)), .PaymentNature = CShort(c(2)), .BaseTax = CDec(c(0))}
            ch.BranchScrollNo = ch.GetOLTASBrScrlNo(SubHead)
            Assert.True(ch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim back As New bOLTASTrn
            Assert.True(back.GetRecordByDailyAuto(auto))
            Assert.Equal(CDec(c(0)), back.TrnAmount)
            scrolls.Add(back.BranchScrollNo)
        Next
        Assert.Equal(tax0 + 4000D, Balance(TaxHead, True))
        Assert.True(sh.GetRecord(SubHead))
        Assert.Equal({"OT" & Format(sh.RunningScrollNo - 1, "0000"), "OT" & Format(sh.RunningScrollNo, "0000")}, scrolls.ToArray())
        ' The branch's OLTAS scroll: the last number issued at the branch for the sub-head.
        Dim bs As New bOLTASBranchScroll
        Dim found As Boolean = bs.GetRecord(Br, SubHead)
        bs.BranchCode = Br : bs.SubHeadID = SubHead : bs.ScrollAlpha = "OT" : bs.ScrollNo = sh.RunningScrollNo
        Assert.True(bs.InsertUpdateRecord(If(found, EnumClass.DataUpdateEnum.Update, EnumClass.DataUpdateEnum.Insert)))
        Assert.True(New bOLTASBranchScroll().GetRecord(Br, SubHead))

        ' A pension order on the pensioner's SB account; one without the pensioner's name is refused.
        Dim ppo As New bPPOControl
        If Not ppo.GetRecord(30, Nothing) Then
            ppo = New bPPOControl With {.Code = 30, .Description = "J30 STATE TREASURY", .DA = 1000D, .MedicalAllownce = 500D}
            Assert.True(ppo.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Dim sb As Double = SharesJobTests.OpenAccount("GOPAL SHARMA", 10, Br)
        Dim pm As New bPensionMaster With {.PPONo = "J30/" & CLng(sb), .BranchCode = Br, .CreditAcNo = CLng(sb), .PPOControlCode = 30,
            .CommencementDate = WorkingDate, .Basic = 12000D, .PensionType = 1, .EntryOpr = 1, .EntryNode = 3, .EntryDate = WorkingDate}
        Assert.False(pm.IsValid(EnumClass.eValidationMode.WithKey))
        Assert.Equal("Name is required.|", pm.ErrorStr)
        pm.Name = "GOPAL SHARMA"
        Assert.True(pm.IsValid(EnumClass.eValidationMode.WithKey), pm.ErrorStr)
        Assert.True(pm.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), pm.ErrorStr)
        Dim pass As New bPensionMaster With {.PPONo = pm.PPONo, .EntrySpr = CShort(SharesJobTests.Officer()), .EntryAuthoNode = 3, .EntryAuthoDate = WorkingDate}
        Assert.True(pass.Pass(), pass.ErrorStr)
        Assert.True(pass.GetRecord(pm.PPONo))
        Assert.Equal(CShort(EnumClass.AuthorisedEnum.Authorised), pass.Authorised)

        ' The month's pension (basic 12000 + DA 1000 + medical 500) credited by transfer and recorded.
        FirstEntryByTransfer()
        Dim credit As Integer = Transfer(Br, PensionHead, sb, 13500D, "J30 PENSION DEC 2026")
        Dim pay As New bTrnPensionPayment With {.PPONo = pm.PPONo, .DailyAuto = credit, .BranchCode = Br, .TrnDate = WorkingDate,
            .CreditAcNo = sb, .Basic = 12000D, .DA = 1000D, .MedicalAllownce = 500D, .PensionType = 1}
        Assert.True(pay.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(New bTrnPensionPayment().GetRecordByDailyAuto(credit, WorkingDate, Br))
        Dim ac As New bAccounts
        Assert.True(ac.GetRecord(sb))
        Assert.Equal(13500D, ac.AccountMaster.ClearBalance)

        ' An electricity bill of 850 paid in cash to the board's account.
        Dim um As New bUtilityMaster
        If Not um.GetRecord(PowerHead) Then
            um = New bUtilityMaster With {.Acno = PowerHead, .Descr = "J30 ELECTRICITY BOARD", .ServiceType = 1, .CurrencyCode = "INR"}
            Assert.True(um.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Dim power0 As Decimal = Balance(PowerHead, True)
        Dim bill As Integer = Cash(PowerHead, 850D, "J30 ELECTRICITY BILL")
        Dim ut As New bTrnUtility With {.AutoID = bill, .TrnDate = WorkingDate, .BranchCode = Br, .Acno = PowerHead, .ServiceType = 1,
            .PartyName = "GOPAL SHARMA", .BillNo = "EB-30-1", .BillDate = WorkingDate, .Valid = 1, .paymenttype = 1}
        Assert.True(ut.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(New bTrnUtility().GetRecord(bill, WorkingDate, Br))
        ' A charge of 12.50 with paise, entered on the saved entry, is kept to the paisa.
        Dim fee As New bTrnUtility
        Assert.True(fee.GetRecord(bill, WorkingDate, Br))
        fee.Charges = 12.5
        Assert.True(fee.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Assert.True(fee.GetRecord(bill, WorkingDate, Br))
        Assert.Equal(12.5, fee.Charges)
        Assert.Equal(power0 + 850D, Balance(PowerHead, True))
    End Sub

    ' A cash credit to the account, passed; gives the voucher's number.
    Private Shared Function Cash(ByVal acno As Double, ByVal amount As Decimal, ByVal particulars As String) As Integer
        Dim v As bDailyTransactions = Voucher(Br, acno, EnumClass.TransactionNatureEnum.CashCredit, amount, particulars)
        v.TrnType = EnumClass.TransactionTypeEnum.CASH
        Assert.True(v.IsValid(), v.ErrorStr)
        Assert.True(v.InsertUpdateRecord(), v.ErrorStr)
        Dim autho As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(autho.PassTrn(Br, v.TrnAuto), autho.ErrorStr)
        Return v.TrnAuto
    End Function

    ' Dr one account / Cr the other as one transfer scroll at the branch, passed; gives the credit
    ' voucher's number (and the debit's in drAuto).
    Friend Shared Function Transfer(ByVal br As Integer, ByVal drAc As Double, ByVal crAc As Double, ByVal amount As Decimal,
                                    ByVal particulars As String, Optional ByRef drAuto As Integer = 0) As Integer
        Dim dr As bDailyTransactions = Voucher(br, drAc, EnumClass.TransactionNatureEnum.TransferDebit, amount, particulars)
        Assert.True(dr.IsValid(), dr.ErrorStr)
        Assert.True(dr.InsertUpdateRecord(), dr.ErrorStr)
        Dim cr As bDailyTransactions = Voucher(br, crAc, EnumClass.TransactionNatureEnum.Credit, amount, particulars)
        cr.ScrollID = dr.ScrollID
        cr.TDBatchNumber = dr.TDBatchNumber
        Assert.True(cr.IsValid(), cr.ErrorStr)
        Assert.True(cr.InsertUpdateRecord(), cr.ErrorStr)
        Dim autho As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, dr.ScrollID, br), autho.ErrorStr)
        drAuto = dr.TrnAuto
        Return cr.TrnAuto
    End Function

    ' Two challan types entered from the same screen object, the first on a fresh screen: each is stored
    ' with its own description and is listed under the sub-heads it allows.
    <Fact>
    Public Sub ASecondChallanTypeEnteredFromTheSameScreenIsStoredBesideTheFirst()
        Client.Run(AddressOf ChallanScenario)
    End Sub

    Private Shared Sub ChallanScenario()
        Dim tag As String = "J30" & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper()
        Dim screen As New bGovtChallanMaster With {.ChallanDesc = "J30 CHALLAN 280", .GovtHeadAllowed = "30", .GovtSubHeadAllowed = tag,
            .ReqPANTAN = 1, .MinorHeadAllowed = "200", .CorrectedOpr = 1, .CorrectedNode = 3}
        Assert.True(screen.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        screen.ChallanNo = 0 : screen.ChallanDesc = "J30 CHALLAN 281" : screen.ReqPANTAN = 0
        Assert.True(screen.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim listed As DataTable = New bGovtChallanMaster().GetListBySubHead(tag)
        Assert.Equal({"J30 CHALLAN 280", "J30 CHALLAN 281"}, listed.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ChallanDesc"))).OrderBy(Function(d) d).ToArray())
    End Sub

End Class
