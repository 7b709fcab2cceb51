Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' A client of the business layer: creates a customer in branch 1, passes it, opens a savings (SB,
' type 10) account for it and prints the account number. The account then waits to be passed by a
' second user.
Module OpenAccount

    Sub Main()
        Dim workingDate As Date = #12/14/2026#
        Dim no As Integer = New dCustomer().GetNextCustomerNo()
        Dim cust As New bCustomer With {.Code = no, .CustomerBaseType = EnumClass.CustomerTypesEnum.Individual,
            .BranchCode = 1, .TITLE = "MS", .Name = "ANITA SHARMA", .OpenDate = workingDate, .OperatorID = 1, .Authorised = 1}
        If Not cust.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) OrElse
           Not cust.Pass(no, EnumClass.AuthoIDEnum.CustomerAccountPass, 2, 3, workingDate) Then Throw New Exception(cust.ErrorStr)

        Dim ac As New bAccounts
        ac.NewAccountInitialise()
        Dim last As Long = ac.GetLastAccountNo(1, 10)
        ac.AcNo = If(last = 0, 1010000001L, last + 1)
        ac.BranchCode = 1 : ac.AcType = 10 : ac.CurrencyCode = "INR" : ac.BaseType = ac.gBaseTypeByAcType(10, "INR")
        ac.CustomerNumber = no : ac.Name = cust.Name
        ac.OpeningDate = workingDate : ac.OperatorID = 1 : ac.Authorised = 1 : ac.BalanceVisibleLevel = "0"
        If Not ac.SaveGeneralDetails(EnumClass.AcAddEditEnum.Add) Then Throw New Exception(ac.ErrorStr)
        ac.StatisticsCodes.Acno = ac.AcNo : ac.StatisticsCodes.BranchCode = 1
        If Not ac.SaveStatCodes(EnumClass.AcAddEditEnum.Add) Then Throw New Exception(ac.ErrorStr)
        ac.ProcessOver = 1
        If Not ac.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then Throw New Exception(ac.ErrorStr)

        Console.WriteLine("Customer {0} {1}: SB account {2} opened.", no, cust.Name, ac.AcNo)
    End Sub

End Module
