Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J08 cash counter, run as the client runs it on the SQL Server stand-in with the database folder's
' starting data (branch 1 working on 14-Dec-2026): a teller user at a terminal, the teller's INR
' account passed and the drawer opened with notes.
Public Class CashJobTests

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Const TellerGL As Double = 9999001000801

    <Fact>
    Public Sub ACashierIsOpenedWithNotes()
        Client.Run(AddressOf CashScenario)
    End Sub

    Private Shared Sub CashScenario()
        Dim terminal As Short
        Dim teller As Integer = OpenTeller("j08cash", terminal)
        Dim drawer As New bCashier With {.UserId = teller, .TellerCurrency = "INR"}
        Assert.True(drawer.IsValidCashier(1, terminal, EnumClass.eReceiptPayment.AcToAcReceipt, False, "INR"), drawer.ErrorStr)
        Assert.Equal(teller, drawer.TCashierNumber)
        Assert.Equal(TellerGL, drawer.TellerGLAcno)
        Assert.Equal("INR", drawer.CurrencyCode)
    End Sub

    ' A teller (cashier type 3: receipts and payments) at its terminal, the teller's INR account passed
    ' and the drawer opened with 10 notes of 100; all entered once and re-used.
    Private Shared Function OpenTeller(ByVal alpha As String, ByRef terminal As Short) As Integer
        Dim branch As New bBranchMaster
        Assert.True(branch.GetRecord(1))
        If branch.CashierWindowOption <> EnumClass.CashierWindowEnumClass.LivewithCashReg Then
            branch.CashierWindowOption = EnumClass.CashierWindowEnumClass.LivewithCashReg
            Assert.True(branch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
        OpenHead(TellerGL, "J08 TELLER CASH")

        Dim user As New bUsers
        If Not user.GetRecordbyAlphacode(alpha) Then
            user = New bUsers With {.AlphaCode = alpha, .Name = "J08 TELLER", .BranchCode = 1, .LogInBranch = 1,
                .PassingLevel = 9, .CashierType = 3, .ChangeFrequency = 30, .CreatedBy = 1}
            Assert.True(user.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), user.ErrorStr)
            user.AuthorisedBy = 1
            Assert.True(user.Pass(1))
            Assert.True(user.GetRecordbyAlphacode(alpha))
        End If
        Dim teller As Integer = user.code

        ' The client's terminal, found or entered by its node address.
        terminal = New bTerminals().GetTerminalNo("J08-COUNTER", 1, teller)
        Assert.NotEqual(0S, terminal)

        Dim ca As New bCashierAccounts
        If Not ca.GetRecord(1, teller, "INR") Then
            ca = New bCashierAccounts With {.BranchCode = 1, .CashierId = teller, .CurrencyCode = "INR", .TellerGLAcNo = CLng(TellerGL), .EntryOpr = 1, .EntryNode = 3}
            Assert.True(ca.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            ca.EntrySupervisor = 1
            Assert.True(ca.Pass(1, teller, "INR"))
        End If

        Dim drawer As New bCashier
        If Not drawer.GetRecordByCurrCode(1, "INR", teller) Then
            drawer = New bCashier With {.BranchCode = 1, .Code = teller, .CurrencyCode = "INR",
                .OpeningBalance = 1000D, .ClosingBalance = 1000D, .C100 = 10}
            Assert.True(drawer.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Return teller
    End Function

    ' A GL head of type 1 (the teller's cash): its account row with its statistical codes, then its
    ' GL/PL row with the branch copies.
    Private Shared Sub OpenHead(ByVal acno As Double, ByVal name As String)
        Dim head As New bGLPL
        If head.GetRecord(acno) Then Return
        Dim ac As New bAccounts With {.AcNo = acno, .BranchCode = 1, .AcType = 1, .BaseType = 1, .CurrencyCode = "INR",
            .Name = name, .OpeningDate = WorkingDate, .ProcessOver = 1, .BalanceVisibleLevel = "0", .AllowAccessFromOtherBranch = 1}
        Assert.True(ac.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), ac.ErrorStr)
        Assert.True(New bAccountCodes With {.Acno = acno, .BranchCode = 1}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        head.AcNo = acno
        head.BranchCode = 1
        head.AccountNature = EnumClass.eAccountNature.ccTellerType
        head.IsNewGLPLEntry_UPdate = True
        Assert.True(head.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
    End Sub

End Class
