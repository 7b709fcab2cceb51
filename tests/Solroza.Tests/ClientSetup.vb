Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' What the client program does at its start before the jobs post vouchers.
Friend Module ClientSetup

    ' The posting procedures the data layer creates, made with the bank in day-end mode (their
    ' creators refuse otherwise), then the bank is opened again.
    Public Sub CreatePostingProcedures()
        Dim bank As New bBankParameters
        Assert.True(bank.GetRecord())
        bank.SystemLock = 1
        Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Try
            Dim msg As String = ""
            Dim db As New dDailytransactions
            Assert.True(db.CreateGetNextDailyAutoProc(msg), msg)
            Assert.True(db.CreateDailyTransStoredProc(msg), msg)
            Assert.True(db.CreateOfflineTransStoredProc(msg), msg)
            Assert.True(db.CreateCashierTransStoredProc(msg), msg)
            Assert.True(db.CreateGetNextCashierAutoProc(msg), msg)
        Finally
            Assert.True(New bDayBegin().OpenBankSystemLock())
        End Try
    End Sub

End Module
