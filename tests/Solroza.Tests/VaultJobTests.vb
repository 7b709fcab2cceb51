Imports System.Globalization
Imports System.Threading
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J09 vaults, run as the client runs it on the SQL Server stand-in: an in-circulation and a storage
' vault type and vault for branch 1, passed by a second user (not by their maker), opening balances
' with notes, 20000 moved from the storage vault to the main vault and 5000 paid from the main vault
' to cashier 1, vault balances read back. Teller GL entries are off (TellerGLAcEntryReqd 0), so
' no voucher is posted.
Public Class VaultJobTests

    <Fact>
    Public Sub VaultsArePassedOpenedAndPayTheCashier()
        Client.Run(AddressOf VaultScenario)
    End Sub

    Private Shared Sub VaultScenario()
        Dim ui As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
        Try
            Dim codes As New List(Of Integer)
            For Each baseType As Integer In {1, 2}
                Dim vt As New bVaultType With {.BaseType = baseType, .Description = If(baseType = 1, "MAIN CASH", "STRONG ROOM")}
                Assert.True(vt.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert, 0))
                Dim vtBack As New bVaultType
                Assert.True(vtBack.GetRecord(CShort(vt.VaultType)))
                Assert.Equal("en-US", vtBack.LangId)

                Dim vault As New bVaultMaster With {.VaultType = vt.VaultType, .VaultBaseType = baseType, .CurrencyCode = "INR",
                    .BranchCode = 1, .GLAcNo = 20100 + baseType, .EntryDate = #12/14/2026#, .EntryOpr = 1, .EntryNode = 1,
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
                    .OpeningBalance = 50000D * (3 - baseType), .ClosingBalance = 50000D * (3 - baseType), .C1000 = 50 * (3 - baseType), .C500 = 0}
                Assert.True(bal.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
                codes.Add(vault.Code)
            Next

            Dim move As New bVaultTransactions With {.OptionId = EnumClass.VaultTrnOptionID.Debit, .VaultCode = codes(1),
                .ToVaultCode = codes(0), .AcNo = 20102, .BranchCode = 1, .CurrencyCode = "INR", .Amount = 20000D, .C1000 = 20,
                .EntryNode = 1, .UserID = 1, .TrnDate = #12/14/2026#}
            Assert.True(move.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim pay As New bVaultTransactions With {.OptionId = EnumClass.VaultTrnOptionID.Debit, .VaultCode = codes(0),
                .AcNo = 20101, .BranchCode = 1, .CurrencyCode = "INR", .Amount = 5000D, .C1000 = 5,
                .EntryNode = 1, .UserID = 1, .TrnDate = #12/14/2026#}
            Assert.True(pay.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim trn As New bVaultTransactions
            Assert.True(trn.GetRecord(pay.AutoNo, #12/14/2026#, 1))
            Assert.Equal(5000D, trn.Amount)
            Assert.Equal(codes(0), trn.VaultCode)
            Assert.Equal(1S, trn.Authorised)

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
            Assert.Equal(20101L, main.GLAcNo)
        Finally
            Thread.CurrentThread.CurrentUICulture = ui
        End Try
    End Sub

End Class
