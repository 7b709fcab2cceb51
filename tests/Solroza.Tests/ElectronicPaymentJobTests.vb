Imports System.Data
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J14 electronic payments, run as the client runs them on the SQL Server stand-in: the RTGS/NEFT parameters
' with the GL head for other banks' customers, two IFSC codes in the bank master, and a message logged and
' read back.
Public Class ElectronicPaymentJobTests

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Const OtherBankHead As Double = 9999001001401
    Private Const OutHead As Double = 9999001001402
    Private Const FundHead As Double = 9999001001403
    ' A branch of its own (its transfers' cash-scroll legs: FundedSb).
    Private Const Br As Integer = 1014

    <Fact>
    Public Sub RtgsParametersBankMasterAndMessageLog()
        Client.Run(AddressOf MasterScenario)
    End Sub

    Private Shared Sub MasterScenario()
        SaveParameters()
        Dim active As New bRTGSParameter
        Assert.True(active.GetRecord())
        Assert.Equal(CLng(OtherBankHead), active.OtherCustGLAcNo)
        Assert.Equal("J14 RTGS OTHER BANK CUSTOMERS", active.OtherCustGLAcName)
        Assert.True(active.AllowNEFT)
        ' The outward RTGS entry reads the minimum amount saved here.
        Assert.Equal(200000L, New bRTGSOutTransactions().GetRTGSMinimumAmount())

        BankMaster()
        Dim found As New bRTGSBankMaster
        Assert.True(found.GetRecord("J14B0000002"))
        Assert.Equal("BRANCH 2", found.BranchName)
        ' A code entered twice comes back with the class's own message.
        Dim twice As New bRTGSBankMaster With {.BankCode = "J14B0000001", .BankName = "J14 BANK"}
        Assert.False(twice.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal("Bank Code 'J14B0000001' already exists.", twice.ErrorStr)

        Dim log As New bRTGSNEFTMsgLog With {.TrnDate = #12/14/2026#, .Type = 1, .sourceType = 1, .Message = "J14 NEFT OUTWARD"}
        Assert.True(log.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim back As New bRTGSNEFTMsgLog
        Assert.True(back.GetRecord(log.Auto))
        Assert.Equal("J14 NEFT OUTWARD", back.Message)
    End Sub


    ' The parameter screen loads the active row (if any) before it saves the new one.
    Private Shared Sub SaveParameters()
        OpenHead(OtherBankHead, "J14 RTGS OTHER BANK CUSTOMERS")
        Dim p As New bRTGSParameter
        p.GetRecord()
        p.RTGSMinLimit = 200000 : p.OtherCustGLAcNo = CLng(OtherBankHead) : p.AllowRTGS = True : p.AllowNEFT = True
        p.UpperTimeLimit = 30 : p.ClassIIIExpRemDays = 7 : p.Entry_Operator = "1" : p.EntryNode = 3
        ' One window a weekday, Sunday first (the whole day, so the run passes at any hour).
        p.EntryDate = WorkingDate : p.RTGSTime = String.Join("^", Enumerable.Repeat("0.00-23.59", 7)) : p.NEFTTime = p.RTGSTime
        Assert.True(p.InsertUpdateRecord())
    End Sub

    ' Two IFSC codes that take RTGS and NEFT, entered once.
    Private Shared Sub BankMaster()
        For Each ifsc As String In {"J14B0000001", "J14B0000002"}
            Dim bank As New bRTGSBankMaster
            If bank.GetRecord(ifsc) Then Continue For
            bank = New bRTGSBankMaster With {.BankCode = ifsc, .BankName = "J14 BANK", .BranchName = "BRANCH " & ifsc.Substring(10),
                .AllowRTGS = 1, .AllowNEFT = 1, .centre = "PUNE", .state = "MH"}
            Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), bank.ErrorStr)
        Next
    End Sub

    ' The branch's one SB account, opened and funded once by transfer: the transfers of this branch post legs
    ' with a cash scroll number, which a later transfer batch of the branch with the same number would take up.
    Private Shared Function FundedSb() As Double
        CopyBranch(Br, "J14 BRANCH", "J14")
        SetPassingLimit(9, 100000D, Br)
        Dim sb As Double = New bAccounts().GetLastAccountNo(Br, 10)
        If sb <> 0 Then Return sb
        OpenHead(FundHead, "J14 FUNDING", Br)
        FirstEntryByTransfer()
        sb = OpenAccountAt(Br, "MEENA IYER", 10, NewCustomer(Br, "MEENA IYER", "MS"))
        Dim fund As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(fund.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, RemittanceJobTests.Transfer(FundHead, sb, 50000D, Nothing, Br), Br), fund.ErrorStr)
        Return sb
    End Function

    <Fact>
    Public Sub AnEcsMandateIsPassedAndItsDebitFileEntered()
        Client.Run(AddressOf EcsScenario)
    End Sub

    ' An ECS debit mandate of an insurance company on the SB account, entered and passed by the checker (the
    ' account's active mandates list it), and the company's file of two debits under it entered and passed.
    Private Shared Sub EcsScenario()
        CreatePostingProcedures()
        Dim sb As Double = FundedSb()
        Dim checker As Short = CShort(ClientSetup.Checker())
        Dim m As New bECSMANDATE With {.BranchCode = Br, .AcNo = CDec(sb), .EffectiveDate = WorkingDate, .ValidUpTo = WorkingDate.AddYears(1),
            .LimitAmount = 5000D, .UserNumber = 1401, .UserName = "J14 INSURANCE CO", .PaymentType = 1, .ECSFreq = 1, .Opr = 1, .EntryNode = 3}
        m.MandateNo = m.GenerateMandateNo()
        Assert.True(m.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(m.GetRecord("select * from ecsmandate where acno = " & sb & " and mandateno = " & m.MandateNo))
        m.Authorised = 1 : m.Spr = checker : m.AuthoNode = 3
        Assert.True(m.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim active As DataTable = New dECSMANDATE().GetEcsMandateRecord(CLng(sb))
        Assert.Contains(m.MandateNo, active.Rows.Cast(Of DataRow).Select(Function(r) CShort(r("MandateNo"))))

        Dim autos As New List(Of Integer)
        For Each amount As Decimal In {1200D, 800D}
            Dim d As New bECSTransactions With {.BranchCode = Br, .AcNo = sb, .ECSClientAuto = m.Auto_Renamed, .SrNo = autos.Count + 1,
                .ECSTrnDate = WorkingDate, .ECSTransAmount = amount, .CRDr = EnumClass.TransactionNatureEnum.Debit, .Opr = 1}
            Assert.True(d.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            autos.Add(d.Auto)
        Next
        For Each auto As Integer In autos
            Dim d As New bECSTransactions
            Assert.True(d.GetRecord("select * from ecstransactions where auto = " & auto))
            d.Authorised = 1 : d.Spr = checker
            Assert.True(d.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Next
        Dim file As DataTable = New bECSTransactions().GetList("select * from ecstransactions where authorised = 1 and ecsclientauto = " & m.Auto_Renamed)
        Assert.Equal({1200D, 800D}, file.Rows.Cast(Of DataRow).OrderBy(Function(r) CInt(r("SrNo"))).Select(Function(r) CDec(r("ECSTransAmount"))).ToArray())

        ' The clearing house's line for the first debit, taken in, then marked authorised by the checker.
        Dim line As New bECSRBIFileDtl With {.BranchCode = Br, .ECSTransDate = WorkingDate, .ECSTransCode = 66, .ECSTransAmount = 1200D,
            .DestAcno = CStr(sb), .UserNumber = 1401, .UserName = "J14 INSURANCE CO", .Operator_Renamed = "1"}
        Assert.True(line.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim lineSql As String = "select * from ecsrbifiledtl where branchcode = " & Br & " and destacno = " & sb & " and ecstranscode = 66 order by auto desc"
        Assert.True(line.GetRecord(lineSql))
        Assert.Equal(0S, line.Authorised)
        line.Supervisor = CStr(checker)
        Assert.True(line.markECSAuthorised(line.Auto_Renamed, Br))
        Assert.True(line.GetRecord(lineSql))
        Assert.Equal({1S, 1S}, {line.Authorised, line.EntryGenerated})
        Assert.Equal(CStr(checker), line.Supervisor)
    End Sub

    <Fact>
    Public Sub OutwardNeftFromAnSbAccountIsAuthorisedAndPosted()
        Client.Run(AddressOf NeftScenario)
    End Sub

    ' Two outward NEFT transfers from an SB account of a four-digit branch (the branch with its BIC code and a Class III certificate
    ' valid for a year, so the day's NEFT window is checked; the RTGS out head in the currency), entered by the
    ' admin and authorised by the checker, which posts Dr SB / Cr RTGS out head as passed legs; the admin can't authorise
    ' his own entry; the message of the first is logged.
    Private Shared Sub NeftScenario()
        CreatePostingProcedures()
        SaveParameters()
        BankMaster()
        Dim sb As Double = FundedSb()
        Dim branch As New bBranchMaster
        Assert.True(branch.GetRecord(Br))
        branch.BICCode = "J14B0001014" : branch.RTGSType = 3 : branch.ClassIIIExpDate = WorkingDate.AddYears(1)
        Assert.True(branch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim checker As Integer = ClientSetup.Checker()
        SetPassingLimit(1, 100000D, Br)
        OpenHead(OutHead, "J14 RTGS OUTWARD", Br)
        Dim inr As New bCurrency
        Assert.True(inr.GetRecord("INR"))
        If inr.RTGSOutAcNo <> CLng(OutHead) Then
            inr.RTGSOutAcNo = CLng(OutHead)
            Assert.True(inr.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If

        Dim sb0 As Decimal = Balance(sb), out0 As Decimal = Balance(OutHead, True)
        Dim refs As New List(Of Long)
        For Each t In {Tuple.Create("J14B0000001", 3000D), Tuple.Create("J14B0000002", 2000D)}
            Dim neft As New bRTGSOutTransactions With {.Type = 1, .BranchCode = Br, .TrnDate = WorkingDate, .DrAcno = sb, .TransAmount = t.Item2,
                .RecBankCode = t.Item1, .BenfAcno = "556677" & t.Item1.Substring(10), .BenfDetails1 = "KAVITA NAIR", .MessageType = 2,
                .Particulars1 = "NEFT TO KAVITA NAIR", .EntryOpr = 1, .EntryNode = 3, .CurrencyCode = "INR", .ValueDate = WorkingDate}
            ' The screen's text boxes give "" for what is left empty (the class trims each one it saves).
            For Each f In GetType(bRTGSOutTransactions).GetProperties().Where(Function(x) x.PropertyType Is GetType(String) AndAlso x.CanWrite)
                If f.GetValue(neft) Is Nothing Then f.SetValue(neft, "")
            Next
            neft.BranchRefNo = neft.GetNextReferenceNumber(Br)
            Assert.True(neft.IsValid(False), neft.ErrorStr)
            Assert.True(neft.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            refs.Add(neft.BranchRefNo)
        Next
        ' The maker can't authorise his own transfer.
        Dim own As New bRTGSOutTransactions
        Assert.False(own.PassReturnReject(EnumClass.TransactionPassRejectEnum.Pass, Br, refs(0), 3, 1))
        Assert.Equal("Entry operator and authoriser can not be same.", own.ErrorStr)
        For Each ref As Long In refs
            Dim autho As New bRTGSOutTransactions
            Assert.True(autho.PassReturnReject(EnumClass.TransactionPassRejectEnum.Pass, Br, ref, 3, checker), autho.ErrorStr)
        Next

        ' The passed legs move the balances: the SB account debited 5000, the RTGS out head credited 5000.
        Assert.Equal(sb0 - 5000D, Balance(sb))
        Assert.Equal(out0 + 5000D, Balance(OutHead, True))
        Dim done As New bRTGSOutTransactions
        Assert.True(done.GetRecord(Br, refs(0)))
        Assert.Equal(CByte(1), done.Authorised)
        Assert.True(done.DailyScrollID > 0)
        ' Its two legs, passed, in the scroll the transfer keeps: Dr the SB account, Cr the RTGS out head.
        Dim legs As DataTable = New Db().Table("SELECT AcNo, Amount, Authorised, CrDr FROM DailyTransactions WHERE BranchCode = " & Br & " AND ScrollID = " & done.DailyScrollID & " AND VoucherTakenFrom = " & CInt(EnumClass.ModuleTypesEnum.RTGSOut_42) & " AND AcNo IN (" & sb & ", " & OutHead & ") ORDER BY AcNo")
        Assert.Equal({sb, OutHead}, legs.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("AcNo"))).ToArray())
        Assert.All(legs.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(3000D, CDec(r("Amount"))))
        Assert.All(legs.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(1, CInt(r("Authorised"))))
        Assert.Equal({4, 3}, legs.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("CrDr"))).ToArray())
        Dim log As New bRTGSNEFTMsgLog With {.TrnDate = WorkingDate, .Type = 2, .sourceType = 1, .Message = done.UTRNO}
        Assert.True(log.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(New bRTGSNEFTMsgLog().GetRecord(log.Auto))
    End Sub

End Class
