Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J08 cash counter, run as the client runs it on the SQL Server stand-in with the database folder's
' starting data (branch 1 working on 14-Dec-2026): a teller user at a terminal, the teller's INR
' account passed and the drawer opened with notes.
Public Class CashJobTests

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#

    <Fact>
    Public Sub ACashierIsOpenedWithNotes()
        Client.Run(AddressOf CashScenario)
    End Sub

    Private Shared Sub CashScenario()
        Dim teller As Integer = OpenTeller("j08cash")
        Dim drawer As New bCashier
        Assert.True(drawer.GetRecordByCurrCode(1, "INR", teller))
        Assert.Equal(1, drawer.BranchCode)
        Assert.Equal("INR", drawer.CurrencyCode)
    End Sub

    ' A teller (cashier type 3: receipts and payments) at its terminal, the teller's INR account passed
    ' and the drawer opened with 10 notes of 100; all entered once and re-used.
    Private Shared Function OpenTeller(ByVal alpha As String) As Integer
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
        Dim terminal As Short = New bTerminals().GetTerminalNo("J08-COUNTER", 1, teller)
        Assert.NotEqual(0S, terminal)

        Dim ca As New bCashierAccounts
        If Not ca.GetRecord(1, teller, "INR") Then
            ca = New bCashierAccounts With {.BranchCode = 1, .CashierId = teller, .CurrencyCode = "INR", .EntryOpr = 1, .EntryNode = 3}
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

End Class
