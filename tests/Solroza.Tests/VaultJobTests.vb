Imports System.Globalization
Imports System.Threading
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J09 vaults, run as the client runs it on the SQL Server stand-in: an in-circulation and a storage
' vault type and vault for branch 1001, passed by a second user (not by their maker), opening balances
' with notes, 20000 moved from the storage vault to the main vault and 5000 paid from the main vault
' to cashier 1, with the bank's teller GL entries on: each leg writes a voucher on its vault's GL head,
' authorised as it is entered (bank nature 25) and moving the head. Vault balances, heads and the voucher
' read back.
Public Class VaultJobTests

    Private Const MainHead As Double = 9999001000901
    Private Const StoreHead As Double = 9999001000902

    <Fact>
    Public Sub VaultsArePassedOpenedAndPayTheCashier()
        Client.Run(AddressOf VaultScenario)
    End Sub

    Private Shared Sub VaultScenario()
        OpenHead(MainHead, "J09 MAIN VAULT")
        OpenHead(StoreHead, "J09 STRONG ROOM")
        ' The client runs in en-US: vault types are saved under its UI language.
        Dim ui As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
        SetTellerGLEntry(1)
        Try
            Dim codes As New List(Of Integer)
            For Each baseType As Integer In {1, 2}
                Dim vt As New bVaultType With {.BaseType = baseType, .Description = If(baseType = 1, "MAIN CASH", "STRONG ROOM")}
                Assert.True(vt.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert, 0))
                Dim vtBack As New bVaultType
                Assert.True(vtBack.GetRecord(CShort(vt.VaultType)))
                Assert.Equal("en-US", vtBack.LangId)

                Dim vault As New bVaultMaster With {.VaultType = vt.VaultType, .VaultBaseType = baseType, .CurrencyCode = "INR",
                    .BranchCode = 1001, .GLAcNo = If(baseType = 1, MainHead, StoreHead), .EntryDate = #12/14/2026#, .EntryOpr = 1, .EntryNode = 1,
                    .Authorised = 1, .Operationmode = EnumClass.OperationModeNumbers.OperationMode_Create, .OperationOpr = 1,
                    .OperationEntryDate = #12/14/2026#}
                Assert.True(vault.IsValid())
                Assert.True(vault.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
                Assert.False(vault.Pass(vault.Code, 1))
                Assert.Equal(vault.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1037"), vault.ErrorStr)
                Assert.True(vault.Pass(vault.Code, 2))
                Dim vBack As New bVaultMaster
                Assert.True(vBack.GetRecord(vault.Code))
                Assert.Equal(0, vBack.Authorised)
                Assert.Equal(2, vBack.OperationSpr)
                Assert.Equal(vt.VaultType, vBack.VaultType)

                Dim bal As New bVaultBalances With {.VaultCode = vault.Code, .BalanceDate = #12/14/2026#,
                    .OpeningBalance = 50000D * (3 - baseType), .ClosingBalance = 50000D * (3 - baseType), .C1000 = 50 * (3 - baseType)}
                Assert.True(bal.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
                codes.Add(vault.Code)
            Next

            Dim main0 As Decimal = Balance(MainHead, True), store0 As Decimal = Balance(StoreHead, True)
            Dim move As bVaultTransactions = Transfer(codes(1), StoreHead, 20000D, 20)
            move.ToVaultCode = codes(0)
            Assert.True(move.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim pay As bVaultTransactions = Transfer(codes(0), MainHead, 5000D, 5)
            Assert.True(pay.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim trn As New bVaultTransactions
            Assert.True(trn.GetRecord(pay.AutoNo, #12/14/2026#, 1001))
            Assert.Equal(5000D, trn.Amount)
            Assert.Equal(codes(0), trn.VaultCode)
            Assert.NotEqual(0, trn.ScrollId)
            Dim voucher As New bDailyTransactions
            Assert.True(voucher.GetRecord(1001, #12/14/2026#, trn.DailyAuto))
            Assert.Equal(1S, voucher.Authorised)
            Assert.Equal(5000D, voucher.Amount)
            Assert.Equal(MainHead, voucher.AcNo)
            Assert.Equal(CShort(EnumClass.TransactionNatureEnum.Credit), CShort(voucher.CrDr))
            ' The vouchers, authorised as they are entered, move the heads: the strong room's head is
            ' credited 20000, the main vault's debited 20000 (received) and credited 5000 (paid out).
            Assert.Equal(store0 + 20000D, Balance(StoreHead, True))
            Assert.Equal(main0 - 15000D, Balance(MainHead, True))

            Dim main As New bVaultBalances, store As New bVaultBalances
            Assert.True(main.GetRecord(codes(0)))
            Assert.True(store.GetRecord(codes(1)))
            Assert.Equal(115000D, main.ClosingBalance)
            Assert.Equal(20000D, main.Credit)
            Assert.Equal(5000D, main.Debit)
            Assert.Equal(115, main.C1000)
            Assert.Equal(30000D, store.ClosingBalance)
            Assert.Equal(30, store.C1000)
            Assert.Equal(1, store.Payment)
            Assert.Equal(CLng(MainHead), main.GLAcNo)
        Finally
            SetTellerGLEntry(0)
            Thread.CurrentThread.CurrentUICulture = ui
        End Try
    End Sub

    ' Cash out of a vault to cashier 1 in 1000 notes, with its GL leg as the client fills it.
    Private Shared Function Transfer(ByVal vault As Integer, ByVal head As Double, ByVal amount As Decimal, ByVal notes As Integer) As bVaultTransactions
        Dim t As New bVaultTransactions With {.OptionId = EnumClass.VaultTrnOptionID.Debit, .VaultCode = vault, .AcNo = CLng(head),
            .BranchCode = 1001, .CurrencyCode = "INR", .Amount = amount, .C1000 = notes, .EntryNode = 1, .UserID = 1, .TrnDate = #12/14/2026#}
        With t.MyDailyTrn
            .AcNo = head : .BranchCode = 1001 : .Amount = amount : .TrnDate = #12/14/2026# : .CurrencyCode = "INR"
            .CurrencyRate = 1 : .CurrencyAmount = amount : .Particulars = "J09 VAULT CASH" : .OperatorID = 1 : .EntryNode = 1
            .TrnType = EnumClass.TransactionTypeEnum.GL : .VoucherType = EnumClass.VoucherTypesEnum.HCVault
            .VoucherTakenFrom = EnumClass.ModuleTypesEnum.HeadCasher
        End With
        Return t
    End Function

    <Fact>
    Public Sub TwoVaultEntriesOfADaySavedTogetherTakeTheirOwnNumbers()
        Client.Run(AddressOf TwoEntriesScenario)
    End Sub

    ' Two new rows of one branch and day in one save: each takes its own Auto.
    Private Shared Sub TwoEntriesScenario()
        Dim data As New dVaultTransactions
        Dim dt As DataTable = data.GetRecordByDailyAuto(-1, #12/14/2026#, 1098)
        For i As Integer = 1 To 2
            Dim r As DataRow = dt.NewRow
            r("BranchCode") = 1098 : r("TrnDate") = #12/14/2026# : r("Amount") = 100D * i
            dt.Rows.Add(r)
        Next
        Assert.True(data.InsertUpdateRecord(dt))
        Assert.Equal(CInt(dt.Rows(0)("Auto")) + 1, CInt(dt.Rows(1)("Auto")))
    End Sub

    Private Shared Sub SetTellerGLEntry(ByVal value As Short)
        Dim bank As New bBankParameters
        Assert.True(bank.GetRecord())
        bank.TellerGLAcEntryReqd = value
        Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
    End Sub


End Class
