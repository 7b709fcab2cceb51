Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J21 NPA parameters, run as the client runs them on the SQL Server stand-in: the asset classes of
' term loans (type 50) with their overdue-instalment ranges and provision rates, entered and passed;
' a loan three instalments (about 100 days) overdue falls in SUB STANDARD with 15% provision.
' Classification (bNpaCal): two loans of branch 1019 (LoanJobTests' helpers) disbursed to SB by transfer,
' one with its first instalment 100 days before the working date (4 periods of 30 days overdue:
' SUB STANDARD, 15% of the debit balance provided, the account marked NPA), one 20 days overdue that
' stays standard; an SB account is refused as not a loan. A write-off of the NPA loan (bTrnWrittenOff)
' entered and listed for passing, refused while the type has no written-off GL, then rejected; with the
' type's written-off head set, another passed: the loan credited and re-planned on what is left. The range
' run (npaCalculation) over the loan then records its principal provision.
Public Class NpaJobTests

    <Fact>
    Public Sub AnOverdueLoanIsClassifiedAndProvided()
        Client.Run(AddressOf ClassificationScenario)
    End Sub

    Private Shared Sub ClassificationScenario()
        ParameterScenario()
        ' The overdue-instalment reason (3) switched on for term loans.
        Dim ind As New biNPAINTIndicator
        If Not ind.GetRecord(LoanJobTests.LoanType) Then
            ind = New biNPAINTIndicator With {.AcType = LoanJobTests.LoanType, .Reason3 = -1}
            Assert.True(ind.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
        CreatePostingProcedures()
        CopyBranch(LoanJobTests.Br, "J19 BRANCH", "J19", True)
        FirstEntryByTransfer(10) : FirstEntryByTransfer(LoanJobTests.LoanType)
        SetPassingLimit(9, 1000000D, LoanJobTests.Br)
        LoanJobTests.MaxLimitPerAccount(LoanJobTests.LoanType, 500000D)
        Dim sb As Double = LoanJobTests.OpenAccount("MEENA DAS", 10, 0)
        Dim late As Double = OverdueLoan(sb, 100)
        Dim recent As Double = OverdueLoan(sb, 20)

        Dim err As String = ""
        Dim npa As New bNpaCal
        Assert.True(npa.NPAIdentificationForNonNPAWithAcType(late, 0, WorkingDate, LoanJobTests.Br, 1, 3, False, False, err), err)
        Dim ac As New bAccounts
        Assert.True(ac.GetRecord(late))
        Assert.Equal(2S, ac.AccountMaster.NPACode)
        Dim cls As New biNPAAcMaster
        Assert.True(cls.GetCurrentNPAAcDetails(late))
        Assert.Equal(2S, cls.NPACode)
        Assert.Equal(1S, cls.NpaReasion3)
        Dim intProv, prinProv, baseAmt As Decimal
        Assert.True(New diNPAProvisionMaster().GetReverseInt_PrinProvAmt(late, 2, #12:00:00 AM#, intProv, prinProv, err, baseAmt))
        Assert.Equal(15000D, prinProv)
        Assert.Equal(-100000D, baseAmt)

        Assert.False(npa.NPAIdentificationForNonNPAWithAcType(recent, 0, WorkingDate, LoanJobTests.Br, 1, 3, False, False, err))
        Assert.True(ac.GetRecord(recent))
        Assert.True(ac.AccountMaster.NPACode <= 1S)

        err = ""
        Assert.False(npa.NPAIdentificationForNonNPAWithAcType(sb, 0, WorkingDate, LoanJobTests.Br, 1, 3, False, False, err))
        Assert.Equal(npa.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1075") & "|", err)

        ' A write-off of 40000 of the NPA loan entered and listed for passing; passing it is refused while
        ' term loans have no written-off GL account, and the entry is rejected.
        WrittenOffHead(0)
        Dim wo As bTrnWrittenOff = WriteOff(late)
        Assert.Single(wo.GetListForAutho(LoanJobTests.Br).Select("acno = " & late))
        Dim pass As New bTrnWrittenOff
        Assert.False(pass.Pass(wo.AutoNo, WorkingDate, LoanJobTests.Br, 2, 3))
        Assert.Equal("WrittenOf GL Account Not Set For This Account Type.", pass.ErrorStr)
        Assert.True(New bTrnWrittenOff().Reject(wo.AutoNo, WorkingDate, LoanJobTests.Br, 2))
        Assert.Empty(wo.GetListForAutho(LoanJobTests.Br).Select("acno = " & late))

        ' With the type's written-off head set, a new entry is passed: Dr the head, Cr the loan 40000; the
        ' loan is re-planned on the 60000 left in 6 instalments and its old dues kept in the history.
        OpenHead(WrittenOffGl, "J21 LOANS WRITTEN OFF", LoanJobTests.Br)
        WrittenOffHead(WrittenOffGl)
        wo = WriteOff(late)
        pass = New bTrnWrittenOff
        Assert.True(pass.Pass(wo.AutoNo, WorkingDate, LoanJobTests.Br, 1, 3), pass.ErrorStr)
        Assert.Equal(1S, pass.Authorised)
        ' Passing saves the entry under its own number: it is found by it, authorised.
        Dim passed As New bTrnWrittenOff
        Assert.True(passed.GetRecord(wo.AutoNo, WorkingDate, LoanJobTests.Br))
        Assert.Equal(1S, passed.Authorised)
        Dim vouchers As DataTable = Rows("select acno, crdr, amount from dailytransactions where particulars like 'WrittenOff Amount%' and (acno = " &
            late & " or particulars like '%" & late & "') order by crdr desc")
        Assert.Equal(2, vouchers.Rows.Count)
        Assert.Equal(WrittenOffGl, CDbl(vouchers.Rows(0)("acno")))
        Assert.Equal(CInt(EnumClass.TransactionNatureEnum.Debit), CInt(vouchers.Rows(0)("crdr")))
        Assert.Equal(late, CDbl(vouchers.Rows(1)("acno")))
        Assert.Equal(40000D, CDec(vouchers.Rows(1)("amount")))
        ' The pair, entered as the admin's, waits for passing (J07) by the checker.
        SetPassingLimit(1, 1000000D, LoanJobTests.Br)
        PassWaiting(LoanJobTests.Br, late, Checker())
        Assert.True(ac.GetRecord(late))
        Assert.Equal(-60000D, ac.AccountMaster.ClearBalance)
        Dim ld As New bLoanDetails
        Assert.True(ld.GetRecord(late))
        Assert.Equal(60000D, ld.Principle)
        Assert.Equal(6, ld.NumberOfInst)
        Dim before As DataRow = Rows("select clearbalance, numberofinst, npacode from overduehistory_writtenoff where acno = " & late).Rows(0)
        Assert.Equal(-100000D, CDec(before("clearbalance")))
        Assert.Equal(12, CInt(before("numberofinst")))
        Assert.Equal(2, CInt(before("npacode")))

        ' The range run (npaCalculation) over the loan records its provisions as marked (MarkNPA).
        Assert.True(npa.npaCalculation(WorkingDate, LoanJobTests.LoanType, late, late, False, False, "1"))
        Assert.NotEmpty(Rows("select auto from npaprovisionmaster where npanature = 2 and acno = " & late).Rows)
    End Sub

    Private Const WrittenOffGl As Double = 9999001002101

    ' Term loans' written-off GL head, set on the account type (0: none).
    Private Shared Sub WrittenOffHead(ByVal head As Double)
        Dim t As New bAccountType
        Assert.True(t.GetRecord(LoanJobTests.LoanType, "INR"))
        If t.WrittenOfGLAcno = head Then Return
        t.WrittenOfGLAcno = head
        Assert.True(t.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
    End Sub

    ' A write-off of 40000 of the loan's principal, the rest re-planned in 6 instalments of 10000.
    Private Shared Function WriteOff(ByVal loan As Double) As bTrnWrittenOff
        Dim wo As New bTrnWrittenOff With {.TrnDate = WorkingDate, .BranchCode = LoanJobTests.Br, .AcNo = loan, .Amount = 40000D,
            .Principle = 40000D, .NewNoOfInstalment = 6, .NewInstAmt = 10000D, .Particulars = "NPA WRITE OFF", .OperatorID = 1,
            .CurrencyCode = "INR", .CurrencyRate = 1, .CurrencyAmount = 40000D}
        Assert.True(wo.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Return wo
    End Function

    ' A term loan of 100000 in 12 monthly instalments whose first fell due the given days before the
    ' working date, passed with its limit and paid out to the SB account by transfer.
    Private Shared Function OverdueLoan(ByVal sb As Double, ByVal daysOverdue As Integer) As Double
        Dim loan As Double = LoanJobTests.OpenAccount("MEENA DAS", LoanJobTests.LoanType, 100000D)
        Dim first As Date = WorkingDate.AddDays(-daysOverdue)
        Dim ld As New bLoanDetails With {.Acno = loan, .BranchCode = LoanJobTests.Br, .Principle = 100000D, .NumberOfInst = 12,
            .InstFrequency = 1, .InstallmentType = 1, .InstalmentAmount = 8334D, .LoanType = 0,
            .FirstInstDate = first, .NextInstDate = first, .LoanMaturityDate = first.AddMonths(11)}
        Assert.True(ld.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        LoanJobTests.PassAccount(loan)
        Dim lmt As bLimitAccount = LoanJobTests.Limit(loan, 100000D)
        Assert.True(lmt.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(New bLimitAccount With {.AuthorisationNode = 3}.Pass(EnumClass.AuthoIDEnum.Limit_Acc, LoanJobTests.Br, loan, 1S, 2))
        Dim autho As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, LoanJobTests.Transfer(loan, sb, 100000D), LoanJobTests.Br), autho.ErrorStr)
        Return loan
    End Function

    <Fact>
    Public Sub AssetClassesAreSetForTermLoans()
        Client.Run(AddressOf ParameterScenario)
    End Sub

    Private Shared Sub ParameterScenario()
        For Each c In {New With {.Code = 1S, .Name = "STANDARD", .From = 0, .To = 2, .Rate = 0.4D},
                       New With {.Code = 2S, .Name = "SUB STANDARD", .From = 3, .To = 14, .Rate = 15D},
                       New With {.Code = 3S, .Name = "DOUBTFUL", .From = 15, .To = 999, .Rate = 25D}}
            Dim p As New biNPAParameter
            If p.GetRecordByCode(c.Code) Then Continue For
            p = New biNPAParameter With {.Code = c.Code, .Classification = c.Name, .StartRangeInstallment = c.From, .EndRangeInstallment = c.To,
                .StartRangeInterest = c.From, .EndRangeInterest = c.To, .StartAcType = 50, .EndAcType = 50, .AmtProRate = c.Rate,
                .IntProRate = 100, .PrinProvReqd = 1, .StdAssets = If(c.Code = 1, 1S, 0S), .MarkAcAsNPA = If(c.Code = 1, 0S, 1S), .Operator_Renamed = 1, .CreatDate = WorkingDate}
            Assert.True(p.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            ' Passed by a supervisor: the class is in use (status 1).
            Dim pass As New biNPAParameter
            Assert.True(pass.GetRecordByCode(c.Code))
            pass.Status = 1 : pass.Supervisor = 2 : pass.AuthoriseDate = WorkingDate
            Assert.True(pass.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Next

        Dim classes As DataTable = New biNPAParameter().GetList(50)
        Assert.Equal(3, classes.Rows.Count)
        Dim overdue() As DataRow = classes.Select("startrangeinstallment <= 3 and endrangeinstallment >= 3")
        Assert.Single(overdue)
        Assert.Equal("SUB STANDARD", CStr(overdue(0)("classification")))
        Assert.Equal(15D, CDec(overdue(0)("amtprorate")))
        Assert.Equal("DOUBTFUL", New biNPAParameter().GetNPADescritpion(3))
        Assert.Equal(0, New biNPAParameter().GetList(10).Rows.Count)
    End Sub

End Class
