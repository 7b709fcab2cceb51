Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J06 account opening, run as the client runs it on the SQL Server stand-in: two authorised
' customers, an SB account (type 10) for the first with the second as joint holder and a nominee,
' passed by a second user, read back with balance 0; a second account, then frozen for 500; a joint
' holder who is the account's own customer refused. The first account, credited 1000 by a transfer
' from a GL head, takes a lien of 400 (one over the rest refused); credited 10 lakh more, it takes on its
' opening day a debit of 10 lakh, not one over; then a stop payment on two cheque leaves, and a change of
' its account master written to the change history. A customer's internet banking withdrawn, logged as
' withdrawn.
Public Class AccountJobTests

    <Fact>
    Public Sub SbAccountsAreOpenedWithJointHolderAndNomineeAndPassed()
        Client.Run(AddressOf AccountScenario)
    End Sub

    <Fact>
    Public Sub AnAccountIsNotPassedByWhoEnteredItNorLienedUnpassed()
        Client.Run(AddressOf MakerCheckerScenario)
    End Sub

    Private Shared Sub MakerCheckerScenario()
        Dim ac As bAccounts = OpenSb(NewCustomer(1001, "MEERA DAS", customerType:=1), "MEERA DAS", 0)
        Dim pass As New bAccounts With {.Supervisor = 1, .AuthoNode = 3}
        Assert.False(pass.Pass(ac.AcNo))
        Assert.Equal(pass.GetBusinessMessage(BusinessCommon.BusinessResource.AccountResource, "Msg0073") & "|", pass.ErrorStr)
        Dim check As New bAccounts
        Assert.True(check.GetRecord(ac.AcNo))
        Assert.Equal(1S, check.Authorised)
        ' Nor does it take a lien before it is passed.
        Dim lien As New bLien With {.BranchCode = 1001, .AcNo = ac.AcNo, .Amount = 100D}
        Assert.False(lien.IsValid())
        Assert.Equal(lien.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1008") & "|", lien.ErrorStr)
    End Sub


    <Fact>
    Public Sub AnAccountsSignatoryIsSavedWithSignAndPhotoAndPassed()
        Client.Run(AddressOf SignatureScenario)
    End Sub

    ' The signatory screen: signatory 1 of an account with its signature and photo, saved by admin, passed
    ' by the checker and read back; the same signatory saved again is refused as a duplicate.
    Private Shared Sub SignatureScenario()
        Dim ac As bAccounts = OpenSb(NewCustomer(1001, "NIKHIL SEN", customerType:=1), "NIKHIL SEN", 0)
        Dim sign As Byte() = {71, 73, 70, 1}, photo As Byte() = {255, 216, 255, 2, 3}
        Dim coll As New bSignaturesColl
        coll.Add(1001, 0, ac.AcNo, 1, 0, "NIKHIL SEN", sign, photo, 1, Nothing, Nothing, Nothing, 3)
        Assert.True(coll.Save(bSignaturesColl.eSignType.eSignatories))
        Assert.Equal("", coll.ErrorStr)
        Dim pass As New bSignatures
        Assert.True(pass.PassSignatures(EnumClass.TransactionPassRejectEnum.Pass, ac.AcNo, 1, Checker(), 3), pass.strError)

        Dim back As New bSignatures
        Assert.True(back.GetRecordByAcNo(ac.AcNo, 1))
        Assert.Equal(sign, CType(back.Sign, Byte()))
        Assert.Equal(photo, CType(back.Photo, Byte()))
        Assert.Equal("NIKHIL SEN", back.Name)
        Assert.Equal(1S, back.Authorised)
        Assert.Equal(bSignatures.eSignStatus.eCurrent, back.Status)

        Dim again As New bSignaturesColl
        again.Add(1001, 0, ac.AcNo, 1, 0, "NIKHIL SEN", sign, photo, 1)
        Assert.True(again.Save(bSignaturesColl.eSignType.eSignatories))
        Assert.Equal("Duplicate record NIKHIL SEN|", again.ErrorStr)
    End Sub

    <Fact>
    Public Sub AnAccountsSignatoriesSavedAgainAreKeptAndLoggedByRow()
        Client.Run(AddressOf SignatoriesScenario)
    End Sub

    ' The signatories screen: two signatories of an account saved, read back and saved again over the stored
    ' ones (delete existing), both still there; then the first removed and the second's limit raised, logged as
    ' that limit alone (the second compared with its own stored row, not the first's).
    Private Shared Sub SignatoriesScenario()
        Dim ac As bAccounts = OpenSb(NewCustomer(1001, "KAVYA IYER", customerType:=1), "KAVYA IYER", 0)
        Dim sigs As New bSignatoriesColl
        sigs.Add(0, 1001, ac.AcNo, "KAVYA IYER", "DIRECTOR", 50000D, DBNull.Value, 0, #12/14/2026#)
        sigs.Add(0, 1001, ac.AcNo, "ARUN IYER", "MANAGER", 20000D, DBNull.Value, 0, #12/14/2026#)
        Assert.True(sigs.Save(EnumClass.AcAddEditEnum.Add))
        Dim again As New bSignatoriesColl
        again.GetRecords(ac.AcNo)
        Assert.Equal(2S, again.Count)
        Assert.True(again.Save(EnumClass.AcAddEditEnum.Modify, True))
        Dim back As New bSignatoriesColl
        back.GetRecords(ac.AcNo)
        Assert.Equal({"KAVYA IYER", "ARUN IYER"}, {back.Item(1).Name, back.Item(2).Name})

        back.Delete(1)
        back.Item(1).Limit = 25000D
        back.RecordChanges = True : back.objHist = New bChangeHistory : back.lngUserID = 1
        back.pBatchID = CInt(New bRunningNumbers().NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID))
        Assert.True(back.Save(EnumClass.AcAddEditEnum.Modify))
        Dim hist As DataTable = back.objHist.GetListByBatchId(back.pBatchID, 1001)
        Assert.Equal({"20000"}, hist.Rows.Cast(Of DataRow).Select(Function(r) Val(r("OldValue") & "").ToString()).ToArray())
        Dim kept As New bSignatoriesColl
        kept.GetRecords(ac.AcNo)
        Assert.Equal({"KAVYA IYER", "ARUN IYER"}, {kept.Item(1).Name, kept.Item(2).Name})
        Assert.Equal(25000D, kept.Item(2).Limit)
    End Sub

    <Fact>
    Public Sub AnAccountMastersCorrectionsLogOnlyWhatChanged()
        Client.Run(AddressOf MasterCorrectionScenario)
    End Sub

    ' The account master corrected twice as the correction screen saves it: a minimum spread of 0.5 over
    ' the floating rate, then the operating memo alone; each correction's history holds only its own field.
    Private Shared Sub MasterCorrectionScenario()
        Dim ac As bAccounts = OpenSb(NewCustomer(1001, "KIRAN JOSHI", customerType:=1), "KIRAN JOSHI", 0)
        Dim spread As New bAccountMaster
        Assert.True(spread.GetRecord(ac.AcNo))
        spread.AddEdit = EnumClass.AcAddEditEnum.Modify : spread.lngUserID = 1
        spread.minSpreadRate = 0.5D
        Assert.True(spread.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim names As New bChangeHistory
        Dim hist As DataTable = names.GetListByBatchId(spread.iCorrectionBatchID, 1001)
        Assert.Equal({names.GetFieldCode("AccountMaster", "minSpreadRate")}, hist.Rows.Cast(Of DataRow).Select(Function(r) CShort(r("FieldCode"))).ToArray())

        Dim memo As New bAccountMaster
        Assert.True(memo.GetRecord(ac.AcNo))
        Assert.Equal(0.5D, memo.minSpreadRate)
        memo.AddEdit = EnumClass.AcAddEditEnum.Modify : memo.lngUserID = 1
        memo.SignatoriesMemo = "SELF"
        Assert.True(memo.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        hist = names.GetListByBatchId(memo.iCorrectionBatchID, 1001)
        Assert.Equal({names.GetFieldCode("AccountMaster", "SignatoriesMemo")}, hist.Rows.Cast(Of DataRow).Select(Function(r) CShort(r("FieldCode"))).ToArray())
    End Sub

    <Fact>
    Public Sub ANomineesAddressAndPhoneEditsAreSaved()
        Client.Run(AddressOf NomineeEditScenario)
    End Sub

    ' The nominee of an opened account corrected for its address and phone alone (a phone with a
    ' leading zero and separators), then read back as stored.
    Private Shared Sub NomineeEditScenario()
        Dim ac As bAccounts = OpenSb(NewCustomer(1001, "LATA MENON", customerType:=1), "LATA MENON", 0)
        Dim edit As New bAccounts
        Assert.True(edit.GetRecord(ac.AcNo))
        Assert.True(edit.GetNomineesRecords(EnumClass.AccountGetOptionsEnum.AccountGetAuthorise, ac.AcNo, 0))
        edit.Nominees.Item(1).Address1 = "12 MG ROAD"
        edit.Nominees.Item(1).PhoneNo = "080-2345 6789"
        Assert.True(edit.SaveNominees(EnumClass.AcAddEditEnum.Modify), edit.ErrorStr)
        Dim back As New bAccounts
        Assert.True(back.GetNomineesRecords(EnumClass.AccountGetOptionsEnum.AccountGetAuthorise, ac.AcNo, 0))
        Assert.Equal("12 MG ROAD", back.Nominees.Item(1).Address1)
        Assert.Equal("080-2345 6789", back.Nominees.Item(1).PhoneNo)
    End Sub

    Friend Shared Function OpenSb(ByVal custNo As Integer, ByVal name As String, ByVal jointCustNo As Integer) As bAccounts
        Dim ac As New bAccounts
        ac.NewAccountInitialise()
        Dim last As Long = ac.GetLastAccountNo(1001, 10)
        ac.AcNo = If(last = 0, 1001010000001L, last + 1)
        ac.BranchCode = 1001 : ac.AcType = 10 : ac.CurrencyCode = "INR" : ac.BaseType = ac.gBaseTypeByAcType(10, "INR")
        ac.CustomerNumber = custNo : ac.Name = name
        ac.OpeningDate = #12/14/2026# : ac.OperatorID = 1 : ac.Authorised = 1 : ac.BalanceVisibleLevel = "0"
        ac.AccountMaster.Joint = If(jointCustNo = 0, 0S, 1S)
        Assert.True(ac.SaveGeneralDetails(EnumClass.AcAddEditEnum.Add))
        ac.StatisticsCodes.Acno = ac.AcNo : ac.StatisticsCodes.BranchCode = 1001
        Assert.True(ac.SaveStatCodes(EnumClass.AcAddEditEnum.Add))
        If jointCustNo <> 0 Then
            ac.JointNames.Add(1, ac.AcNo, "JOINT HOLDER", #1/1/1980#, 0, jointCustNo, 0)
            Assert.True(ac.SaveJointNames(EnumClass.AcAddEditEnum.Add), ac.ErrorStr)
        End If
        ac.Nominees.Add(0, 1, ac.AcNo, "NOMINEE ONE", "SON", #5/5/2010#, 0, 0, 1, 0, 100D)
        Assert.True(ac.SaveNominees(EnumClass.AcAddEditEnum.Add), ac.ErrorStr)
        ' The last screen done: the client marks the opening over (vouchers refuse it before).
        ac.ProcessOver = 1
        Assert.True(ac.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Return ac
    End Function

    Private Shared Sub AccountScenario()
        Dim cust As Integer = NewCustomer(1001, "ASHA RAO", customerType:=1)
        Dim joint As Integer = NewCustomer(1001, "RAVI RAO", customerType:=1)
        Dim supervisor As Integer = Checker()

        Dim first As bAccounts = OpenSb(cust, "ASHA RAO", joint)
        Dim second As bAccounts = OpenSb(cust, "ASHA RAO SECOND", 0)
        Assert.Equal(first.AcNo + 1, second.AcNo)
        For Each ac As bAccounts In {first, second}
            Dim pass As New bAccounts With {.Supervisor = supervisor, .AuthoNode = 3}
            Assert.True(pass.Pass(ac.AcNo), pass.ErrorStr)
        Next

        Dim check As New bAccounts
        Assert.True(check.GetRecord(first.AcNo))
        Assert.Equal(0S, check.Authorised)
        Assert.Equal(cust, check.CustomerNumber)
        Assert.Equal(10S, check.AcType)
        Assert.Equal(2S, check.BaseType)
        Assert.Equal(0D, check.AccountMaster.ClearBalance)
        Assert.True(check.GetJointRecords(EnumClass.AccountGetOptionsEnum.AccountGetAuthorise, first.AcNo, 0))
        Assert.Equal(joint, check.JointNames.Item(1).CustNo)
        Assert.True(check.GetNomineesRecords(EnumClass.AccountGetOptionsEnum.AccountGetAuthorise, first.AcNo, 0))
        Assert.Equal("NOMINEE ONE", check.Nominees.Item(1).Name)

        ' A freeze of 500 on the second account, entered by admin and passed by the checker.
        Dim freeze As New bAccountFreez With {.AcNo = CLng(second.AcNo), .FreezingInd = 1, .FreezingAmount = 500D,
            .FreezDate = #12/14/2026#, .FreezReason = "COURT ORDER", .FreezOperator = 1, .FreezEntryNode = 3, .Freezbranchcode = 1001,
            .Status = EnumClass.AcFreezEnum.FreezeAc}
        Assert.True(freeze.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(freeze.PassRejectFreez(EnumClass.TransactionPassRejectEnum.Pass, freeze.Auto, supervisor, 3), freeze.ErrorStr)
        Dim frozen As New bAccounts
        Assert.True(frozen.GetRecord(second.AcNo))
        Assert.Equal(EnumClass.AccountStatusEnum.Frozen, frozen.Status)
        Assert.Equal(500D, frozen.AccountMaster.FreezingAmount)

        ' The account's own customer can't be its joint holder.
        second.JointNames.Add(1, second.AcNo, "ASHA RAO", #1/1/1980#, 0, cust, 0)
        Assert.False(second.SaveJointNames(EnumClass.AcAddEditEnum.Add))
        Assert.Equal(String.Format(second.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0954"), cust) & "|", second.ErrorStr)

        ' 1000 credited (Dr GL head / Cr SB, one transfer batch, passed); a lien of 400 passed holds it.
        Credit(first.AcNo, 1000D)
        Dim lien As New bLien With {.BranchCode = 1001, .AcNo = first.AcNo, .Amount = 400D, .Remark = "LOAN 7", .NotingOpr = 1}
        Assert.True(lien.IsValid(), lien.ErrorStr)
        Assert.True(lien.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim lienPass As New bLien With {.NotingSpr = supervisor}
        Assert.True(lienPass.Pass(1001, lien.Auto_Renamed, EnumClass.AuthoIDEnum.ModifyAutho), lienPass.ErrorStr)
        Dim liened As New bAccounts
        Assert.True(liened.GetRecord(first.AcNo))
        Assert.Equal(1000D, liened.AccountMaster.ClearBalance)
        Assert.Equal(400D, liened.AccountMaster.FreezingAmount)
        Dim over As New bLien With {.BranchCode = 1001, .AcNo = first.AcNo, .Amount = 700D}
        Assert.False(over.IsValid())
        Assert.Equal(over.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1014") & "|", over.ErrorStr)
        ' On its opening day (its new-account period) it takes a debit of up to its type's 10 lakh, not one over.
        Credit(first.AcNo, 1000000D)
        Dim big As bDailyTransactions = Voucher(1001, first.AcNo, EnumClass.TransactionNatureEnum.TransferDebit, 1000000D, "J06 TRANSFER")
        Assert.True(big.IsValid(), big.ErrorStr)
        big = Voucher(1001, first.AcNo, EnumClass.TransactionNatureEnum.TransferDebit, 1000001D, "J06 TRANSFER")
        Assert.False(big.IsValid())
        Assert.StartsWith(big.GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0350") & "|", big.ErrorStr)

        ' A cheque book of 10 leaves; leaves 2 and 3 stopped and the stop passed.
        Dim book As New bChequeBook With {.BranchCode = 1001, .Acno = first.AcNo, .ChequeAlpha = "SB", .ChequeNumber = 101, .Pages = 10,
            .IssuedDate = #12/14/2026#, .IssuedOperator = 1, .IssuedSupervisor = supervisor, .Authorised = 1}
        Assert.True(book.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), book.ErrorStr)
        Dim stopPay As New bStopPayment With {.IsStopReversal = EnumClass.StopReversalEnum.StopPayment, .BranchCode = 1001, .Acno = first.AcNo,
            .ChequeAlpha = "SB", .ChequeNumber = 102, .Pages = 2, .InstructionDate = #12/14/2026#, .Amount = 250D, .Favouring = "LOST", .Operator_Renamed = 1}
        Assert.True(stopPay.IsValid(), stopPay.ErrorStr)
        Assert.True(stopPay.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), stopPay.ErrorStr)
        Dim stopPass As New bStopPayment With {.IsStopReversal = EnumClass.StopReversalEnum.StopPayment, .AutoNo = stopPay.AutoNo, .Supervisor = supervisor}
        Assert.True(stopPass.Pass(1001), stopPass.ErrorStr)
        Assert.True(book.GetRecord(1001, first.AcNo, "SB", "101", 10))
        Assert.Equal("0220000000", book.PaidInd)
        Assert.True(stopPass.GetRecordByAuto(1001, stopPay.AutoNo))
        Assert.Equal(CShort(EnumClass.AuthorisedEnum.Authorised), stopPass.Authorised)

        ' The account master's operating memo changed, with the old and new memo in the change history.
        Dim master As New bAccountMaster
        Assert.True(master.GetRecord(first.AcNo))
        master.AddEdit = EnumClass.AcAddEditEnum.Modify
        master.lngUserID = 1
        master.SignatoriesMemo = "EITHER OR SURVIVOR"
        Assert.True(master.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim memo As New bAccountMaster
        Assert.True(memo.GetRecord(first.AcNo))
        Assert.Equal("EITHER OR SURVIVOR", memo.SignatoriesMemo)
        Dim hist As DataTable = New bChangeHistory().GetListByBatchId(master.iCorrectionBatchID, 1001)
        Assert.Equal(1, hist.Rows.Count)
        Assert.Equal("EITHER OR SURVIVOR", hist.Rows(0)("NewValue"))
    End Sub

    ' A transfer batch Dr GL head / Cr the account, entered and passed as the posting job does it (the
    ' client creates the posting procedures in day-end mode; admin's passing level and the matrix's first
    ' level, which a pass also weighs, get its limits).
    Friend Shared Sub Credit(ByVal acno As Double, ByVal amount As Decimal)
        Const head As Double = 9999001000706
        CreatePostingProcedures()
        OpenHead(head, "J06 TRANSFER DEBITS")
        SetPassingLimit(1, Math.Max(amount, 100000D)) : SetPassingLimit(9, Math.Max(amount, 100000D))

        Dim dr As bDailyTransactions = Voucher(1001, head, EnumClass.TransactionNatureEnum.TransferDebit, amount, "J06 TRANSFER")
        Assert.True(dr.IsValid(), dr.ErrorStr)
        Assert.True(dr.InsertUpdateRecord(), dr.ErrorStr)
        Dim cr As bDailyTransactions = Voucher(1001, acno, EnumClass.TransactionNatureEnum.Credit, amount, "J06 TRANSFER")
        cr.ScrollID = dr.ScrollID
        cr.TDBatchNumber = dr.TDBatchNumber
        Assert.True(cr.InsertUpdateRecord(), cr.ErrorStr)
        Dim autho As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, dr.ScrollID, 1001), autho.ErrorStr)
    End Sub

    ' Internet banking withdrawn on the activation screen from a customer who had it: the customer's
    ' change log shows the switch from active to inactive.
    <Fact>
    Public Sub WithdrawnInternetBankingIsLoggedAsWithdrawn()
        Client.Run(AddressOf EBankScenario)
    End Sub

    Private Shared Sub EBankScenario()
        Dim cust As Integer = NewCustomer(1001, "VINOD KUMAR")
        Dim db As New Db()
        db.Execute("UPDATE Customer SET EBankAllowed = 1 WHERE Code = " & cust)
        Dim ac As New bAccounts With {.CustIBPrefUserID = "J06EB" & cust}
        Assert.True(ac.UpdateInternetBankingDetails(cust, 1, 2, "", True))
        Dim names As New bChangeHistory
        Dim log As DataTable = db.Table("SELECT OldValue, NewValue FROM ChangeHistory WHERE Acno = " & cust & " AND TableCode = " &
            names.GetTableCode("Customer") & " AND FieldCode = " & names.GetFieldCode("Customer", "EBankAllowed"))
        Assert.Equal(1, log.Rows.Count)
        Assert.Equal(1, CInt(log.Rows(0)("OldValue")))
        Assert.Equal(0, CInt(log.Rows(0)("NewValue")))
    End Sub

    ' A minor's account with its guardian entered: the account's guardians are read back as a list of one,
    ' by name; an account without a guardian gives an empty list.
    <Fact>
    Public Sub AnAccountsGuardiansAreReadBackAsAList()
        Client.Run(AddressOf GuardianScenario)
    End Sub

    Private Shared Sub GuardianScenario()
        Dim acno As Double = OpenAccountAt(1001, "J06 MINOR")
        Dim g As New bGuardian With {.BranchCode = 1001, .Acno = acno, .Name = "J06 GUARDIAN"}
        Assert.True(g.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim list As New bGuardianColl
        list.GetRecords(acno)
        Assert.Equal(1S, list.Count)
        Assert.Equal("J06 GUARDIAN", list.Item(1).Name)
        Assert.Equal(acno, list.Item(1).Acno)
        Dim none As New bGuardianColl
        none.GetRecords(OpenAccountAt(1001, "J06 ADULT"))
        Assert.Equal(0S, none.Count)
    End Sub

End Class
