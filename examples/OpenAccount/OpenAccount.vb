Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' A client of the business layer: creates a customer in the starting branch 1001, passes it, opens a
' savings (SB, type 10) account for it and prints the account number, numbered as the code reads account
' numbers (branch * 10^9 + type * 10^6 + serial). The account then waits to be passed by a second user.
Module OpenAccount

    Sub Main()
        Dim workingDate As Date = #12/14/2026#
        Const branch As Integer = 1001, sbType As Short = 10
        Dim no As Integer = New dCustomer().GetNextCustomerNo()
        Dim cust As New bCustomer With {.Code = no, .CustomerBaseType = EnumClass.CustomerTypesEnum.Individual,
            .BranchCode = branch, .TITLE = "MS", .Name = "ANITA SHARMA", .OpenDate = workingDate, .OperatorID = 1, .Authorised = 1}
        If Not cust.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) OrElse
           Not cust.Pass(no, EnumClass.AuthoIDEnum.CustomerAccountPass, 2, 3, workingDate) Then Throw New Exception(cust.ErrorStr)

        Dim ac As New bAccounts
        ac.NewAccountInitialise()
        Dim last As Long = ac.GetLastAccountNo(branch, sbType)
        ac.AcNo = If(last = 0, branch * 1000000000L + sbType * 1000000L + 1, last + 1)
        ac.BranchCode = branch : ac.AcType = sbType : ac.CurrencyCode = "INR" : ac.BaseType = ac.gBaseTypeByAcType(sbType, "INR")
        ac.CustomerNumber = no : ac.Name = cust.Name
        ac.OpeningDate = workingDate : ac.OperatorID = 1 : ac.Authorised = 1 : ac.BalanceVisibleLevel = "0"
        If Not ac.SaveGeneralDetails(EnumClass.AcAddEditEnum.Add) Then Throw New Exception(ac.ErrorStr)
        ac.StatisticsCodes.Acno = ac.AcNo : ac.StatisticsCodes.BranchCode = branch
        If Not ac.SaveStatCodes(EnumClass.AcAddEditEnum.Add) Then Throw New Exception(ac.ErrorStr)
        ac.ProcessOver = 1
        If Not ac.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then Throw New Exception(ac.ErrorStr)

        Console.WriteLine("Customer {0} {1}: SB account {2} opened.", no, cust.Name, ac.AcNo)
    End Sub

End Module
