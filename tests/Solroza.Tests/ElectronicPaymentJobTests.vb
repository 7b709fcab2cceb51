Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J14 electronic payments, run as the client runs them on the SQL Server stand-in: the RTGS/NEFT parameters
' with the GL head for other banks' customers, two IFSC codes in the bank master, and a message logged and
' read back.
Public Class ElectronicPaymentJobTests

    Private Const OtherBankHead As Double = 9999001001401

    <Fact>
    Public Sub RtgsParametersBankMasterAndMessageLog()
        Client.Run(AddressOf MasterScenario)
    End Sub

    Private Shared Sub MasterScenario()
        OpenHead(OtherBankHead, "J14 RTGS OTHER BANK CUSTOMERS")
        ' The parameter screen loads the active row (if any) before it saves the new one.
        Dim p As New bRTGSParameter
        p.GetRecord()
        p.RTGSMinLimit = 200000 : p.OtherCustGLAcNo = CLng(OtherBankHead) : p.AllowRTGS = True : p.AllowNEFT = True
        p.UpperTimeLimit = 30 : p.ClassIIIExpRemDays = 7 : p.Entry_Operator = "1" : p.EntryNode = 3
        p.EntryDate = #12/14/2026# : p.RTGSTime = "16:30" : p.NEFTTime = "18:00"
        Assert.True(p.InsertUpdateRecord())
        Dim active As New bRTGSParameter
        Assert.True(active.GetRecord())
        Assert.Equal(CLng(OtherBankHead), active.OtherCustGLAcNo)
        Assert.Equal("J14 RTGS OTHER BANK CUSTOMERS", active.OtherCustGLAcName)
        Assert.True(active.AllowNEFT)

        For Each ifsc As String In {"J14B0000001", "J14B0000002"}
            Dim bank As New bRTGSBankMaster
            If bank.GetRecord(ifsc) Then Continue For
            bank = New bRTGSBankMaster With {.BankCode = ifsc, .BankName = "J14 BANK", .BranchName = "BRANCH " & ifsc.Substring(10),
                .AllowRTGS = 1, .AllowNEFT = 1, .centre = "PUNE", .state = "MH"}
            Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), bank.ErrorStr)
        Next
        Dim found As New bRTGSBankMaster
        Assert.True(found.GetRecord("J14B0000002"))
        Assert.Equal("BRANCH 2", found.BranchName)
        ' A code entered twice comes back with the class's own message.
        Dim twice As New bRTGSBankMaster With {.BankCode = "J14B0000001", .BankName = "J14 BANK"}
        Assert.False(twice.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal("Bank Code 'J14B0000001' already exists.", twice.ErrorStr)

        Dim log As New bRTGSNEFTMsgLog With {.TrnDate = #12/14/2026#, .Type = 1, .sourceType = 1, .Message = "J14 NEFT OUTWARD"}
        Assert.True(log.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim back As New bRTGSNEFTMsgLog
        Assert.True(back.GetRecord(log.Auto))
        Assert.Equal("J14 NEFT OUTWARD", back.Message)
    End Sub


End Class
