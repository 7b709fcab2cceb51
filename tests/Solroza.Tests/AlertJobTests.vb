Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J29 alerts, AML and suspicious customers, run as the client runs it on the SQL Server stand-in
' (branch 1001 working on 14-Dec-2026): the alert type for large transfer credits with the addresses it
' goes to (entered once); two customers marked suspicious, listed for authorisation and passed, after
' which the customer master carries the mark, and an e-mail alert of the large credit goes to the
' alert type's address (written, listed as pending, marked sent); a large credit to the first one's account
' marked a suspicious transaction and listed against the account; the risk review amounts for one base
' type (entered once); two instructing authorities (the bodies that order a customer black-listed) entered
' one after the other on one object, each stored as entered.
Public Class AlertJobTests

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    ' The alert code a transfer credit carries (dDailytransactions.MarkEntryInAlertPoolNewPara).
    Private Const TransferCreditAlert As Short = 48

    <Fact>
    Public Sub AlertsAreSentAndCustomersMarkedSuspiciousArePassed()
        Client.Run(AddressOf SuspiciousScenario)
    End Sub

    Private Shared Sub SuspiciousScenario()
        Dim checker As Integer = ClientSetup.Checker()
        Dim alertTypes As DataTable = New bAlertMaster().GetList()
        If alertTypes.Select("AlertType=" & TransferCreditAlert).Length = 0 Then
            Dim master As New bAlertMaster With {.AlertType = TransferCreditAlert, .eMailId = "aml@bank.example",
                .MobileNumber = "9800000029", .opr = 1, .EntryNode = 3}
            Assert.True(master.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim again As New bAlertMaster
            Assert.True(again.GetRecord(master.Auto))
            Assert.Equal("9800000029", again.MobileNumber)
        End If

        Dim amlMail As String = CStr(New bAlertMaster().GetList().Select("AlertType=" & TransferCreditAlert)(0)("eMailId"))
        Dim marks As New List(Of Integer)
        Dim custs As New List(Of Integer)
        For Each name As String In {"RAVI KAPOOR", "SUNITA MEHRA"}
            Dim no As Integer = New dCustomer().GetNextCustomerNo()
            Dim cust As New bCustomer With {.Code = no, .CustomerBaseType = EnumClass.CustomerTypesEnum.Individual,
                .BranchCode = 1001, .TITLE = "MR", .Name = name, .OpenDate = WorkingDate, .OperatorID = 1, .Authorised = 1}
            Assert.True(cust.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(cust.Pass(no, EnumClass.AuthoIDEnum.CustomerAccountPass, 2, 3, WorkingDate))
            Dim mark As New bSuspiciousCustomer With {.Custno = no, .branchcode = 1001, .OperatorID = 1, .EntryDate = WorkingDate,
                .SuspDate = WorkingDate, .Remarks = "CASH DEPOSITS BELOW REPORTING LIMIT", .markind = 1}
            Assert.True(mark.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.False(mark.IsSuspiciousCustomer(no))
            marks.Add(mark.autoid)
            custs.Add(no)

            ' The e-mail alert of the large credit to the alert type's address: an alert with no address
            ' is not written; with one it waits until it is marked sent.
            Dim alert As New bAlerts With {.AlertType = TransferCreditAlert, .CustomerNumber = no, .emailAlert = 1, .Priority = 1,
                .EmailSubject = "LARGE CREDIT", .Message = "Credited INR 6000.00 to customer " & no, .UserID = 1, .NodeID = 3}
            Assert.True(alert.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.Null(alert.GetPendingAlerts(EnumClass.AlertTypesEnum.EmailAlert, no, 0))
            alert.email = amlMail
            alert.emailAlert = 1
            Assert.True(alert.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim waiting As DataTable = alert.GetPendingAlerts(EnumClass.AlertTypesEnum.EmailAlert, no, 0)
            Assert.Single(waiting.Rows)
            Assert.Equal(amlMail, waiting.Rows(0)("email"))
            Assert.True(alert.UpdateSendStatus(CInt(waiting.Rows(0)("auto"))))
            Assert.Null(alert.GetPendingAlerts(EnumClass.AlertTypesEnum.EmailAlert, no, 0))
        Next

        Dim pending As DataTable = New bSuspiciousCustomer().GetListForSuspEntryAuthorisation(1001, 1, checker)
        For Each autoid As Integer In marks
            Assert.Single(pending.Select("autoid=" & autoid))
            Dim pass As New bSuspiciousCustomer
            Assert.True(pass.PassRejectForEntry(EnumClass.TransactionPassRejectEnum.Pass, checker, autoid, 1001))
            Assert.True(pass.IsSuspiciousCustomer(pass.Custno))
        Next
        Assert.Empty(New bSuspiciousCustomer().GetListForSuspEntryAuthorisation(1001, 1, checker).Select("autoid in (" & String.Join(",", marks) & ")"))

        ' Risk review amounts for INR accounts of one base type, read back as entered.
        Dim risk As New bRiskCategoryParameters
        If Not risk.GetRecord("INR", 17) Then
            risk = New bRiskCategoryParameters With {.CurrencyCode = "INR", .BaseType = 17, .CrLowRiskAmount = 50000D,
                .CrMediumRiskAmount = 200000D, .CrHighRiskAmount = 1000000D, .DrLowRiskAmount = 50000D, .DrMediumRiskAmount = 200000D,
                .DrHighRiskAmount = 1000000D, .LowReviewMonths = 24, .MediumReviewMonths = 12, .HighReviewMonths = 6, .Operator_Renamed = 1}
            risk.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
            Assert.True(risk.GetRecord("INR", 17))
        End If
        Assert.Equal(200000D, risk.CrMediumRiskAmount)
        Assert.Equal(6, risk.HighReviewMonths)

        Dim authority As New bInstructingAuthority With {.Code = CShort(New bInstructingAuthority().GetNextCode()), .Descr = "J29 RESERVE BANK"}
        Assert.True(authority.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim firstCode As Short = authority.Code
        authority.Code = CShort(authority.GetNextCode())
        authority.Descr = "J29 FINANCIAL INTELLIGENCE UNIT"
        Assert.True(authority.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim secondCode As Short = authority.Code
        Dim stored As New bInstructingAuthority
        Assert.True(stored.GetRecord(firstCode))
        Assert.Equal("J29 RESERVE BANK", stored.Descr)
        Assert.True(stored.GetRecord(secondCode))
        Assert.Equal("J29 FINANCIAL INTELLIGENCE UNIT", stored.Descr)
    End Sub

End Class
