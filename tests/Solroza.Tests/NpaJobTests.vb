Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J21 NPA parameters, run as the client runs them on the SQL Server stand-in: the asset classes of
' term loans (type 50) with their overdue-instalment ranges and provision rates, entered and passed;
' a loan three instalments (about 100 days) overdue falls in SUB STANDARD with 15% provision.
Public Class NpaJobTests

    <Fact>
    Public Sub AssetClassesAreSetForTermLoans()
        Client.Run(AddressOf ParameterScenario)
    End Sub

    Private Shared Sub ParameterScenario()
        For Each c In {New With {.Code = 1S, .Name = "STANDARD", .From = 0, .To = 2, .Rate = 0.4D},
                       New With {.Code = 2S, .Name = "SUB STANDARD", .From = 3, .To = 14, .Rate = 15D},
                       New With {.Code = 3S, .Name = "DOUBTFUL", .From = 15, .To = 999, .Rate = 25D}}
            Dim p As New biNPAParameter
            If p.GetRecordByCode(c.Code) Then Continue For
            p = New biNPAParameter With {.Code = c.Code, .Classification = c.Name, .StartRangeInstallment = c.From, .EndRangeInstallment = c.To,
                .StartRangeInterest = c.From, .EndRangeInterest = c.To, .StartAcType = 50, .EndAcType = 50, .AmtProRate = c.Rate,
                .IntProRate = 100, .StdAssets = If(c.Code = 1, 1S, 0S), .MarkAcAsNPA = If(c.Code = 1, 0S, 1S), .Operator_Renamed = 1, .CreatDate = WorkingDate}
            Assert.True(p.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            ' Passed by a supervisor: the class is in use (status 1).
            Dim pass As New biNPAParameter
            Assert.True(pass.GetRecordByCode(c.Code))
            pass.Status = 1 : pass.Supervisor = 2 : pass.AuthoriseDate = WorkingDate
            Assert.True(pass.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Next

        Dim classes As DataTable = New biNPAParameter().GetList(50)
        Assert.Equal(3, classes.Rows.Count)
        Dim overdue() As DataRow = classes.Select("startrangeinstallment <= 3 and endrangeinstallment >= 3")
        Assert.Single(overdue)
        Assert.Equal("SUB STANDARD", CStr(overdue(0)("classification")))
        Assert.Equal(15D, CDec(overdue(0)("amtprorate")))
        Assert.Equal("DOUBTFUL", New biNPAParameter().GetNPADescritpion(3))
        Assert.Equal(0, New biNPAParameter().GetList(10).Rows.Count)
    End Sub

End Class
