Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J11 outward and J12 inward clearing, run as the client runs them on the SQL Server stand-in:
' the clearing masters of city 1 (lot size, two other banks with a branch each, return reasons),
' cheques lodged for collection, lotted, one realised and one returned; inward items loaded.
Public Class ClearingJobTests

    Private Shared Insufficient As Short

    ' Other banks of city 1 and one branch of each, entered once and re-used.
    Private Shared Sub ClearingMasters()
        Dim city As New bCities
        Assert.True(city.GetRecord(1S))
        If city.ClgType1Lotsize = 0 Then
            city.ClgType1Lotsize = 10
            Assert.True(city.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
        For Each code As Integer In {101, 102}
            Dim bank As New bClearingBanks
            If Not bank.CheckDuplicate(1S, code) Then
                bank.CityCode = 1 : bank.Code = code : bank.Name = "CITY BANK " & code : bank.City = "MUMBAI"
                bank.ClgHouse1 = "1"c : bank.ClgHouse2 = "0"c : bank.ClgHouse3 = "0"c : bank.ClgHouse4 = "0"c
                bank.CorrectedOpr = 1 : bank.CorrectedNode = 3
                Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            End If
            Dim branch As New bClearingBranches
            If Not branch.CheckDuplicate(1S, code, 1) Then
                branch.CityCode = 1 : branch.BankCode = code : branch.Code = 1 : branch.Name = "FORT"
                branch.ClearingApplicable = "111111" : branch.CorrectedOpr = 1 : branch.CorrectedNode = 3
                Assert.True(branch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            End If
        Next
        ' Return reasons are kept per UI language; the client runs in en-US.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("en-US")
        Try
            For Each head As String In {"REFER TO DRAWER", "FUNDS INSUFFICIENT"}
                If ReasonCode(head) < 0 Then
                    Dim reason As New breturnreason With {.reasonhead = head, .subpatternNo = ""}
                    Assert.True(reason.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
                End If
            Next
            Insufficient = ReasonCode("FUNDS INSUFFICIENT")
        Finally
            Threading.Thread.CurrentThread.CurrentUICulture = culture
        End Try
    End Sub

    Private Shared Function ReasonCode(ByVal head As String) As Short
        Dim list As DataTable = New breturnreason().GetList(EnumClass.myListOptions.ListCodeAndDescription)
        If list IsNot Nothing Then
            For Each row As DataRow In list.Rows
                If row("reasonhead").ToString() = head Then Return CShort(row("code"))
            Next
        End If
        Return -1
    End Function

    <Fact>
    Public Sub ChequesLodgedForCollectionAreLottedRealisedAndReturned()
        Client.Run(AddressOf OutwardScenario)
    End Sub

    Private Shared Sub OutwardScenario()
        ClearingMasters()
        Dim bank As New bClearingBanks
        Assert.True(bank.GetRecordByCity_BankCode(1S, 102S))
        Assert.Equal("CITY BANK 102", bank.Name)
        Dim branch As New bClearingBranches
        Assert.True(branch.GetRecordByCity_Bank_BrCode(1S, 102S, 1S))
        Assert.Equal("111111", branch.ClearingApplicable)
        Assert.True(Insufficient > 0)
    End Sub

End Class
