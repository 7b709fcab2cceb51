Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J32 share capital, run as the client runs it on the SQL Server stand-in with the database folder's
' starting data (branch 1001 working on 14-Dec-2026, loan type 50): member control parameters, a
' shortfall pattern of two slabs, a borrower's loan with a passed limit of 200000 holding shares of two
' scripts, and the share-capital shortfall the credit line reads against each slab.
Public Class SharesJobTests

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Const Pattern As Short = 32

    <Fact>
    Public Sub SharesAreHeldAgainstALimitAndTheShortfallIsRead()
        Client.Run(AddressOf SharesScenario)
    End Sub

    Private Shared Sub SharesScenario()
        ' Members of the society hold SB accounts (type 10) under the loan type 50 society.
        Dim mc As New bMemberControl
        If Not mc.GetRecord(32) Then
            mc = New bMemberControl With {.Code = 32, .BaseType = 5, .SocAcType = 50, .MemACTYPE = 10, .Currencycode = "INR"}
            Assert.True(mc.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Dim soc As New bMemberControl
        Assert.True(soc.GetRecordBySocietyType(50))
        Assert.Equal(10S, soc.MemACTYPE)

        ' Up to 100000: 5 % of the limit, at least 2000; above it: 15000 outright.
        Slab(0D, 100000D, 2000D, 5D, 0D)
        Slab(100000.01D, 10000000D, 0D, 0D, 15000D)
        Assert.Equal(2, New bShareCapitalShortFall().GetListByPatternNo(Pattern).Rows.Count)

        Dim loan As Double = OpenAccount("SUNIL PATIL", 50, 1001)
        Dim lim As New bLimitAccount With {.Acno = loan, .BranchCode = 1001, .LimitNumber = 1, .Amount = 200000D,
            .SanctionDate = WorkingDate, .EffectiveDate = WorkingDate, .RenewalDate = WorkingDate.AddYears(1),
            .Operator_Renamed = 1, .Authorised = 0}
        Assert.True(lim.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))

        ' Shares of a limit that the loan does not have are refused by the code's own check.
        Dim bad As New bCustoemerSharesDetails With {.Acno = loan, .LimitNo = 2, .ScriptCode = "J32A"}
        Assert.False(bad.IsValidShareMain(False))
        Assert.Equal(bad.GetBusinessMessage(BusinessCommon.BusinessResource.CustomerResource, "CustMsg0113") & "|", bad.ErrorStr)

        ' 100 shares of J32A (at 50) and 40 of J32B (at 125) against limit 1.
        Dim value As Decimal = 0
        For Each s As Object() In {New Object() {"J32A", 100, 50D}, New Object() {"J32B", 40, 125D}}
            Dim sh As New bCustoemerSharesDetails With {.Acno = loan, .LimitNo = 1, .ScriptCode = CStr(s(0))}
            Dim found As Boolean
            Assert.True(sh.IsValidShareMain(found), sh.ErrorStr)
            Assert.False(found)
            sh.BranchCode = 1001 : sh.TotalShares = CInt(s(1)) : sh.Operator_Renamed = 1 : sh.EntryNode = 3
            Assert.True(sh.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim back As New bCustoemerSharesDetails
            Assert.True(back.GetRecord(loan, 1, CStr(s(0))))
            Assert.Equal(CInt(s(1)), back.TotalShares)
            Assert.Equal(WorkingDate, CDate(back.EntryDate))
            value += back.TotalShares * CDec(s(2))
        Next

        ' Share value 10000: the 200000 limit wants 15000 (short 5000); a limit of 80000 wants 4000 (none short).
        Dim line As New bCustomerCreditLine
        Dim diff As Object = Nothing
        Assert.True(line.FlashShareCapitalShortMsg(Pattern, lim.Amount, value, diff))
        Assert.Equal(5000D, CDec(diff))
        Assert.False(line.FlashShareCapitalShortMsg(Pattern, 80000D, value, diff))
    End Sub

    ' A second member control entered from the object that saved the first, or from a new object holding
    ' the first's code, adds a record of its own with the values entered and leaves the first as saved.
    <Fact>
    Public Sub ASecondMemberControlInsertKeepsTheFirst()
        Client.Run(AddressOf SecondInsertScenario)
    End Sub

    Private Shared Sub SecondInsertScenario()
        Dim count As Func(Of Integer, Integer) = Function(soc) CInt(Rows("select count(*) from membercontrol where socactype = " & soc).Rows(0)(0))
        Dim first As Integer = count(9051), second As Integer = count(9052)
        Dim mc As New bMemberControl With {.BaseType = 5, .SocAcType = 9051, .MemACTYPE = 9050, .Currencycode = "INR"}
        Assert.True(mc.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        mc.SocAcType = 9052
        Assert.True(mc.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim code As Integer = CInt(Rows("select max(code) from membercontrol where socactype = 9051").Rows(0)(0))
        mc = New bMemberControl With {.Code = code, .BaseType = 5, .SocAcType = 9052, .MemACTYPE = 9050, .Currencycode = "INR"}
        Assert.True(mc.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal({first + 1, second + 2}, {count(9051), count(9052)})
    End Sub

    ' A loan with two passed limits, each holding shares of its own script: the branch's drawing-power
    ' run (bCustoemerSharesDetails.UpdateDPToPartyAc) writes each limit's own stock value and drawing
    ' power (value less the limit's 20 % margin) to that limit, and reports success.
    <Fact>
    Public Sub TheSharesDrawingPowerIsWrittenToEachLimitOfALoan()
        Client.Run(AddressOf DrawingPowerScenario)
    End Sub

    Private Shared Sub DrawingPowerScenario()
        Dim loan As Double = OpenAccount("MEERA JOSHI", 50, 1001)
        ' Limit 1: 100 shares of J32C at 40 (4000); limit 2: 10 shares of J32D at 300 (3000).
        For Each s As Object() In {New Object() {1S, "J32C", 40D, 100}, New Object() {2S, "J32D", 300D, 10}}
            Dim script As New bShareScriptMaster
            If Not script.GetRecordByScriptCode(CStr(s(1))) Then
                script = New bShareScriptMaster With {.ScriptCode = CStr(s(1)), .CompanyName = "J32 SCRIPT " & CStr(s(1)),
                    .LastPrice = CDec(s(2)), .LastPriceDate = WorkingDate, .Operator_Renamed = 1}
                Assert.True(script.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            End If
            Dim lim As New bLimitAccount With {.Acno = loan, .BranchCode = 1001, .LimitNumber = CShort(s(0)), .Amount = 100000D,
                .MarginPercentage = 20D, .SanctionDate = WorkingDate, .EffectiveDate = WorkingDate, .RenewalDate = WorkingDate.AddYears(1),
                .Operator_Renamed = 1, .Authorised = 0}
            Assert.True(lim.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim limit As New bLimit With {.BranchCode = 1001, .Acno = loan, .Amount = 100000D, .MarginPercentage = 20, .AgainstSecurityLine = 1,
                .SanctionDate = WorkingDate, .EffectiveDate = WorkingDate.ToString("yyyy-MM-dd"), .RenewalDate = WorkingDate.AddYears(1).ToString("yyyy-MM-dd"),
                .DocEffectiveDate = WorkingDate, .DocRenewalDate = WorkingDate.AddYears(1), .DocumentDate = WorkingDate, .DPEffectiveDate = WorkingDate,
                .Operator_Renamed = 1, .NodeID = 3}
            Assert.True(limit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), limit.ErrorStr)
            Assert.Equal(CShort(s(0)), limit.LimitNumber)
            Dim sh As New bCustoemerSharesDetails With {.Acno = loan, .LimitNo = CShort(s(0)), .ScriptCode = CStr(s(1)),
                .BranchCode = 1001, .TotalShares = CInt(s(3)), .Operator_Renamed = 1, .EntryNode = 3}
            Assert.True(sh.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Next

        Assert.True(New bCustoemerSharesDetails().UpdateDPToPartyAc(1001, WorkingDate))
        For Each s As Decimal() In {New Decimal() {1D, 4000D, 3200D}, New Decimal() {2D, 3000D, 2400D}}
            Dim back As DataTable = New dLimit().GetRecord(loan, CShort(s(0)))
            Assert.Equal({s(1), s(2)}, {CDec(back.Rows(0)("StockValue")), CDec(back.Rows(0)("DrawingPower"))})
        Next
    End Sub

    ' A slab of the pattern, entered once.
    Private Shared Sub Slab(ByVal from As Decimal, ByVal upto As Decimal, ByVal minimum As Decimal, ByVal pct As Decimal, ByVal direct As Decimal)
        If New bShareCapitalShortFall().GetRecord(Pattern, from, upto) Then Return
        Dim s As New bShareCapitalShortFall With {.PatternNo = Pattern, .LIMITFROM = from, .LIMITTO = upto, .Minimum = minimum,
            .Percentage = pct, .DIRECT = direct, .CorrectedOpr = 1, .CorrectedNode = 3, .CorrectedBranchCode = 1001}
        Assert.True(s.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
    End Sub

    ' An authorised customer with a passed account of the type at the branch, open to access from other branches.
    Friend Shared Function OpenAccount(ByVal name As String, ByVal acType As Integer, ByVal br As Integer) As Double
        Dim no As Integer = NewCustomer(br, name)
        Dim ac As New bAccounts
        ac.NewAccountInitialise()
        Dim last As Long = ac.GetLastAccountNo(br, acType)
        ac.AcNo = If(last <> 0, last + 1, br * 1000000000L + 1L + acType * 1000000L)
        ac.BranchCode = br : ac.AcType = acType : ac.CurrencyCode = "INR" : ac.BaseType = ac.gBaseTypeByAcType(acType, "INR")
        ac.CustomerNumber = no : ac.Name = name
        ac.OpeningDate = WorkingDate : ac.OperatorID = 1 : ac.Authorised = 1 : ac.BalanceVisibleLevel = "0" : ac.ProcessOver = 1
        ac.AllowAccessFromOtherBranch = 1
        Assert.True(ac.SaveGeneralDetails(EnumClass.AcAddEditEnum.Add))
        ac.StatisticsCodes.Acno = ac.AcNo : ac.StatisticsCodes.BranchCode = br
        Assert.True(ac.SaveStatCodes(EnumClass.AcAddEditEnum.Add))
        ' A term loan is passed with its loan details (the pass starts its schedule from them).
        If ac.BaseType = 5 Then
            Assert.True(New bLoanDetails With {.Acno = ac.AcNo, .BranchCode = br, .Principle = 200000D, .NumberOfInst = 12,
                .InstFrequency = 1, .InstallmentType = 1, .InstalmentAmount = 16667D, .FirstInstDate = WorkingDate.AddMonths(1),
                .NextInstDate = WorkingDate.AddMonths(1), .LoanMaturityDate = WorkingDate.AddMonths(12)}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Dim pass As New bAccounts With {.Supervisor = Officer(), .AuthoNode = 3}
        pass.NewAccountInitialise()
        Assert.True(pass.Pass(ac.AcNo), pass.ErrorStr)
        Return ac.AcNo
    End Function

    ' A second user at passing level 9 (the maker is admin) who passes what these jobs enter; entered once.
    Friend Shared Function Officer() As Integer
        Dim user As New bUsers
        If Not user.GetRecordbyAlphacode("j3govt") Then
            user = New bUsers With {.AlphaCode = "j3govt", .Name = "J30 OFFICER", .BranchCode = 1001, .LogInBranch = 1001,
                .PassingLevel = 9, .ChangeFrequency = 30, .CreatedBy = 1}
            Assert.True(user.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), user.ErrorStr)
            user.AuthorisedBy = 1
            Assert.True(user.Pass(1001))
            Assert.True(user.GetRecordbyAlphacode("j3govt"))
        End If
        Return user.Code
    End Function

End Class
