Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J22 bills parameters and limits, run as the client runs them on the SQL Server stand-in: a bills
' control (outward bills, calling code J22) with its income, paid and GL heads; cheque bills limits of
' 50000 and 20000 for two customers, entered and authorised; a limit without a sanctioned amount is
' refused with the code's own message.
Public Class BillsJobTests

    Private Const Br As Integer = 1022
    Private Const IncomeHead As Double = 9999001002201
    Private Const BillsHead As Double = 9999001002202

    <Fact>
    Public Sub BillsLimitsAreSetUnderABillsControl()
        Client.Run(AddressOf LimitScenario)
    End Sub

    Private Shared Sub LimitScenario()
        FourDigitBranch(Br, "J22 BRANCH")
        OpenHead(IncomeHead, "J22 BILLS INCOME", Br)
        OpenHead(BillsHead, "J22 BILLS FOR COLLECTION", Br)
        Dim control As New bBillsControl
        If Not control.GetRecForBaseAndCallingCode(3, "J22") Then
            control = New bBillsControl With {.Description = "J22 OUTWARD BILLS", .callingCode = "J22", .BaseType = 3, .Controltype = 1,
                .commincomeplac = IncomeHead, .postageincomeplac = IncomeHead, .miscincomeplac = IncomeHead, .negochgplac = IncomeHead,
                .commpaidplac = IncomeHead, .postagepaidplac = IncomeHead, .miscpaidplac = IncomeHead, .interestrecplac = IncomeHead,
                .odintrecvplac = IncomeHead, .chqreturnchrgplac = IncomeHead, .rebateexpplac = IncomeHead, .IntReceivable = IncomeHead,
                .marginglac = BillsHead, .discountglac = BillsHead, .purchaseglac = BillsHead, .obcadvglac = BillsHead, .GlNo = BillsHead}
            Assert.True(control.IsValid(), control.ErrorStr)
            Assert.True(control.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(control.GetRecForBaseAndCallingCode(3, "J22"))
        End If
        Assert.Equal(BillsHead, control.GlNo)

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

End Class
