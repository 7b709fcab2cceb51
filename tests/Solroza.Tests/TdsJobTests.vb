Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J24 TDS on deposit interest, run as the client runs it on the SQL Server stand-in: a TDS rate
' pattern and an income tax pattern (10% above 10000 a year) passed; two customers of that tax code
' with term deposits on which TDS is calculated: 12000 of interest is over the limit and TDS of 10%
' is entered for it, 8000 is not; once the first customer's exemption (15G) is entered and passed, no
' TDS is due on the same interest; a year's interest applied on a deposit of each deducts TDS from the
' second only.
Public Class TdsJobTests

    Private Const Br As Integer = 1001
    Private Const DepositType As Short = 24
    Private Const TaxCode As Short = 24
    Private Const PaidHead As Double = 9999001002401

    <Fact>
    Public Sub TdsIsDueAboveTheLimitUntilTheCustomerIsExempted()
        Client.Run(AddressOf TdsScenario)
    End Sub

    Private Shared Sub TdsScenario()
        SetPassingLimit(9, 1000000D, Br) : FirstEntryByTransfer()
        Checker() ' user 2, the supervisor the account helpers take
        RatePatterns()
        Dim fd As Double = OpenAccountAt(Br, "J24 DEPOSITOR ONE", DepositType, NewCustomer(Br, "J24 DEPOSITOR ONE", itCode:=TaxCode))
        Dim small As Double = OpenAccountAt(Br, "J24 DEPOSITOR TWO", DepositType, NewCustomer(Br, "J24 DEPOSITOR TWO", itCode:=TaxCode))
        Dim cust As Integer = Customer(fd)

        Dim interest As New bFDInterest With {.IntDate = WorkingDate}
        Dim rate As Single
        Assert.True(interest.IsTDSApplicable(fd, 12000D, rate))
        Assert.Equal(10.0F, rate)
        Assert.False(interest.IsTDSApplicable(small, 8000D, rate))
        Dim tds As New bTDSMaster With {.BranchCode = Br, .AcNo = fd, .CustNo = cust, .ITCode = TaxCode, .TrnDate = WorkingDate,
            .InterestAmount = 12000D, .TaxRate = CDec(rate), .TDSAmount = 12000D * CDec(rate) / 100, .Operator_Renamed = 1,
            .CurrencyCode = "INR", .CurrencyRate = 1, .CurrencyAmount = 1200D, .ReversalInd = EnumClass.TDSReversalIndEnum.enmDebitReversal, .Accounting = EnumClass.TDSAccountingEnum.enmTrfToIntAcc}
        Assert.True(tds.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim entered As DataTable = New bTDSMaster().GetListForTDSQry(fd, 0)
        Assert.Equal(1, entered.Rows.Count)
        Assert.Equal(1200D, CDec(entered.Rows(0)("TDSAmount")))

        ' A customer with no term deposit can't be exempted: the code's own message.
        Dim saver As Integer = Customer(OpenAccountAt(Br, "J24 SAVER"))
        Dim bad As New bTDSExemption With {.CustomerNumber = saver, .IsExmpted = 1, .ExemptionReason = "FORM 15G", .Operator_Renamed = 1}
        Assert.False(bad.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal(bad.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0196") & "|", bad.ErrorStr)

        Dim exempt As New bTDSExemption With {.CustomerNumber = cust, .AcNo = fd, .IsExmpted = 1, .ExemptionReason = "FORM 15G", .Operator_Renamed = 1}
        Assert.True(exempt.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), exempt.ErrorStr)
        Assert.True(exempt.GetRecord(cust))
        Assert.True(New bTDSExemption().PassReject(2, exempt.Auto_Renamed, EnumClass.TransactionPassRejectEnum.Pass))
        ' Passing saves the declaration under the number it was entered with.
        Assert.True(New bTDSExemption().GetRecordByAuto(exempt.Auto_Renamed))
        ' The passed declaration is stored with a null status: a second one for the same customer is refused.
        Dim twice As New bTDSExemption With {.CustomerNumber = cust, .AcNo = fd, .IsExmpted = 1, .ExemptionReason = "FORM 15H", .Operator_Renamed = 1}
        Assert.False(twice.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal(twice.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0197") & "|", twice.ErrorStr)
        Assert.False(interest.IsTDSApplicable(fd, 12000D, rate))
        Assert.True(interest.IsTDSApplicable(small, 12000D, rate))

        ' A year's interest applied by the branch's interest run (bFDProvision.CalculateInt, cumulative deposits
        ' through ApplyIntForAc) on a deposit of 100000 at 12% of each: 12000 is over the income tax code's limit,
        ' so 1200 of TDS is debited (CrDr 6) to the second depositor; the exempted first one gets the interest
        ' whole, credited (CrDr 3) as to the other. The branch's totals of the run go to the scheme's heads:
        ' Dr interest paid, Cr TDS payable.
        IncomeTaxCode()
        OpenHead(PaidHead, "J24 FD INTEREST PAID", Br)
        OpenHead(PaidHead + 1, "J24 TDS PAYABLE", Br)
        For Each ac As Double In {small, fd}
            Dim dm As New bDepositMaster With {.BranchCode = Br, .Acno = ac, .Scheme = DepositType, .DepositAmount = 100000D,
                .DepositDate = WorkingDate.AddYears(-1), .DateOfDeposit = WorkingDate.AddYears(-1), .PeriodMonth = 24, .InterestRate = 12D,
                .MaturityDate = WorkingDate.AddYears(1), .InterestIndicator = 1, .InterestFrequency = 4, .MaturityAmount = 124000D,
                .Status = EnumClass.AccountStatusEnum.OpenAccount}
            Assert.True(dm.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Next
        Dim last As Integer = CInt(Rows("select isnull(max(auto), 0) from dailytransactions where branchcode = " & Br).Rows(0)(0))
        Dim run As New bFDProvision With {.IntDate = WorkingDate, .WorkingDate = WorkingDate, .PartyEffect = True, .Operator_Renamed = 1,
            .FromAcType = DepositType, .ToAcType = DepositType, .FromBranchCode = Br, .ToBranchCode = Br}
        run.CalculateInt()
        Assert.Equal({"3|12000.0000| Interest Receive ", "6|1200.0000| TDS Deduction "}, Vouchers(small))
        Assert.Equal({"3|12000.0000| Interest Receive "}, Vouchers(fd))
        ' (The run also applies a year again on the deposits earlier runs of this test left.)
        Dim applied As DataTable = Rows("select crdr, sum(amount) from dailytransactions where branchcode = " & Br & " and auto > " & last & " and acno in (select acno from accounts where actype = " & DepositType & ") group by crdr")
        Dim credited As Decimal = CDec(applied.Select("crdr = 3")(0)(1)), tax As Decimal = CDec(applied.Select("crdr = 6")(0)(1))
        Assert.Equal({"6|" & credited.ToString("0.0000")}, Legs(PaidHead, last))
        Assert.Equal({"3|" & tax.ToString("0.0000")}, Legs(PaidHead + 1, last))

        ' The customer directory and the deposits' interest register name the first depositor's income tax code
        ' by its description in the user's language (the code's EN-US row); the customer check list joins only
        ' the row of the culture's language (none here), so it lists the depositor with the code alone.
        Dim found As Boolean, reports As New ClsReport1("MAIN", "PUNE", "MH")
        Dim list As DataTable = DirectCast(reports.GetCustCheckList(found, WorkingDate, True, 1, 1, 1, 1, Br, "admin", 3, CStr(cust), CStr(cust)).DataSource, DataTable)
        Dim dir As DataTable = DirectCast(reports.GetCustomerDirectory(found, 1, CStr(cust), CStr(cust), True, WorkingDate, Br, "admin", 3).DataSource, DataTable)
        Dim register As DataTable = DirectCast(reports.getInterestRegister(found, fd, fd, 0, 999, WorkingDate, Br, "admin", 3).DataSource, DataTable)
        Assert.Equal({"24", "J24 INCOME TAX", "J24 INCOME TAX"}, {CStr(list.Rows(0)("itcode")), CStr(dir.Rows(0)("it")), CStr(register.Rows(0)("itcodedescr"))})
    End Sub

    ' Income tax code 24: 10% above 10000 a year (bIncomeTax), entered once.
    Private Shared Sub IncomeTaxCode()
        If New bIncomeTax().GetRecord(TaxCode) Then Return
        Dim it As New bIncomeTax With {.Code = TaxCode, .Descr = "J24 INCOME TAX", .Limit = 10000D, .Rate_Renamed = 10D}
        Assert.True(it.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
    End Sub

    ' The natures (3 credit, 6 debit), amounts and particulars of the account's vouchers, in order.
    Private Shared Function Vouchers(ByVal acno As Double) As String()
        Return (From r As DataRow In Rows("select crdr, amount, particulars from dailytransactions where acno = " & acno & " order by auto").Rows
                Select CInt(r(0)) & "|" & CDec(r(1)).ToString("0.0000") & "|" & CStr(r(2))).ToArray()
    End Function

    ' The nonzero legs (nature|amount) a run after the branch's voucher 'last' posted to a head.
    Private Shared Function Legs(ByVal head As Double, ByVal last As Integer) As String()
        Return (From r As DataRow In Rows("select crdr, amount from dailytransactions where amount <> 0 and branchcode = " & Br & " and auto > " & last & " and acno = " & head).Rows
                Select CInt(r(0)) & "|" & CDec(r(1)).ToString("0.0000")).ToArray()
    End Function

    ' TDS pattern 24 (10%) and income tax pattern 24 (10% above 10000), entered from the working date
    ' and passed; the tax pattern, entered open-ended, is ended with the financial year as the client's
    ' edit screen does. Once. A TDS or tax pattern entered under a new number is in force from its start.
    Private Shared Sub RatePatterns()
        If Not New bTDSRatePattern().GetRecord(TaxCode, WorkingDate) Then
            Dim tp As New bTDSRatePattern With {.TDSNo = TaxCode, .TDSRate = 10, .MinTDSRate = 10, .MaxTDSRate = 10, .Operator_Renamed = 1, .Remarks = "J24"}
            Assert.True(tp.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(New bTDSRatePattern().PassReject(2, TaxCode, tp.StartingDate, EnumClass.TransactionPassRejectEnum.Pass))
        End If
        Dim passed As New bTDSRatePattern
        Assert.True(passed.GetRecord(TaxCode, WorkingDate))
        Assert.Equal(1S, passed.Authorised)
        Dim freshTds As Short = CShort(Rows("select isnull(max(tdsno), 1999) + 1 from TDSRatePattern where tdsno >= 2000").Rows(0)(0))
        Dim newTds As New bTDSRatePattern With {.TDSNo = freshTds, .TDSRate = 10, .MinTDSRate = 10, .MaxTDSRate = 10, .Operator_Renamed = 1, .Remarks = "J24"}
        Assert.True(newTds.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(New bTDSRatePattern().GetRecordForRateChange(freshTds, WorkingDate))

        ' A pass of a tax code with no pattern authorises nothing and says so.
        Assert.False(New bITaxPattern().PassReject(2, TaxCode + 1000S, WorkingDate, EnumClass.TransactionPassRejectEnum.Pass))
        Dim fresh As Short = CShort(Rows("select isnull(max(itaxno), 1999) + 1 from ITAXRatePattern where itaxno >= 2000").Rows(0)(0))
        Dim entered As New bITaxPattern With {.ITAXNo = fresh, .ITAXRate = 10, .Limit = 10000D, .StartingDate = WorkingDate,
            .Description = "J24 NEW TAX", .Operator_Renamed = 1, .Remarks = "J24", .CorrectionRemark = ""}
        Assert.True(entered.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim inForce As New bITaxPattern
        Assert.True(inForce.GetRecordForRateChange(fresh, WorkingDate))
        Assert.True(CDate(inForce.EndingDate) > WorkingDate)
        Dim it As New bITaxPattern
        If it.GetRecord(TaxCode, WorkingDate) Then Return
        it = New bITaxPattern With {.ITAXNo = TaxCode, .ITAXRate = 10, .Limit = 10000D, .StartingDate = WorkingDate,
            .Description = "J24 INCOME TAX", .Operator_Renamed = 1, .Remarks = "J24", .CorrectionRemark = ""}
        Assert.True(it.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(it.GetRecord(TaxCode, WorkingDate))
        it.EndingDate = #3/31/2027#
        Assert.True(it.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Assert.True(New bITaxPattern().PassReject(2, TaxCode, WorkingDate, EnumClass.TransactionPassRejectEnum.Pass))
    End Sub

    Private Shared Function Customer(ByVal acno As Double) As Integer
        Dim ac As New bAccounts
        Assert.True(ac.GetRecord(acno))
        Return ac.CustomerNumber
    End Function

End Class
