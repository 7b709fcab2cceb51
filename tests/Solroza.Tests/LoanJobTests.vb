Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J19 loans, run as the client runs it on the SQL Server stand-in with the database folder's
' starting data (branch 1 working on 14-Dec-2026, loan type 50 of base type 5): a borrower with an SB
' account and a term loan of 100000 sanctioned for 12 monthly instalments (the schedule the code
' computes read back), the loan passed with its disbursement of 100000 scheduled, the first EMI marked
' paid on the schedule and the principal due read back.
Public Class LoanJobTests

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Const LoanType As Integer = 50

    <Fact>
    Public Sub ATermLoanIsSanctionedScheduledAndItsFirstInstalmentRepaid()
        Client.Run(AddressOf LoanScenario)
    End Sub

    Private Shared Sub LoanScenario()
        CreatePostingProcedures()
        SetPassingLimit(9, 1000000D)
        Dim sb As Double = OpenAccount("RAVI KUMAR", 10, 0)
        Dim loan As Double = OpenAccount("RAVI KUMAR", LoanType, 100000D)

        ' A schedule asked for on the SB account is refused by the code's own check.
        Dim bad As New bLoanDetails With {.Acno = sb}
        Assert.False(bad.IsValidNewRepaySchd())
        Assert.Equal(bad.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1027"), bad.ErrorStr)

        ' Sanction: 100000 in 12 monthly equated instalments from the next month.
        Dim ld As New bLoanDetails With {.Acno = loan, .BranchCode = 1, .Principle = 100000D, .NumberOfInst = 12,
            .InstFrequency = 1, .InstallmentType = 1, .InstalmentAmount = 8334D, .LoanType = 0,
            .FirstInstDate = WorkingDate.AddMonths(1), .NextInstDate = WorkingDate.AddMonths(1),
            .LoanMaturityDate = WorkingDate.AddMonths(12)}
        Assert.True(ld.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(ld.IsValidNewRepaySchd(), ld.ErrorStr)
        For i As Integer = 1 To 12
            ld.MyLoanRepaymentSchColl.NewLoanRepaymentSch()
            With ld.MyLoanRepaymentSchColl.MyLoanRepaymentSch
                .SerialNo = i : .InstalmentDate = WorkingDate.AddMonths(i) : .InstalmentType = 0 : .Operator_Renamed = 1
            End With
            Assert.True(ld.MyLoanRepaymentSchColl.Add())
        Next
        Assert.True(ld.UpdateLoanRepaySch(EnumClass.DataUpdateEnum.Insert))

        Dim back As New bLoanDetails
        Assert.True(back.GetRecord(loan))
        Assert.Equal(100000D, back.Principle)
        Assert.Equal(12, back.NumberOfInst)
        Dim sch As DataTable = New bLoanRepaymentsSchedule().GetList(loan)
        Assert.Equal(12, sch.Rows.Count)
        Dim principal As Decimal = 0
        For Each r As DataRow In sch.Rows
            principal += CDec(r("PrincipleBreakUp"))
        Next
        Assert.Equal(100000D, principal)

        ' The loan account is passed and its one disbursement of 100000 scheduled.
        PassAccount(loan)
        Dim disb As New bDisbursementSchedule With {.Acno = loan, .BranchCode = 1, .DisbNo = 1, .DisbDate = WorkingDate,
            .DisbAmount = 100000D, .Operator_Renamed = 1, .Authorised = 1}
        Assert.True(disb.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.Equal(100000D, CDec(disb.GetList(loan).Rows(0)("DisbAmount")))

        ' The first EMI is repaid on its due date and marked on the schedule; the dues are read back.
        Dim first As DataRow = sch.Rows(0)
        Dim emi As Decimal = CDec(first("Amount"))
        Assert.True(back.MarkPaidDateInRepaySchd(loan, emi, emi, WorkingDate.AddMonths(1)))
        Dim paid As New bLoanRepaymentsSchedule
        Assert.True(paid.GetRecord(loan, 1S))
        Assert.Equal(emi, paid.CreditAmount)
        Assert.Equal(WorkingDate.AddMonths(1), CDate(paid.PaymentDate))
        Assert.True(paid.GetRecord(loan, 2S))
        Assert.Equal(0D, paid.CreditAmount)
        Assert.Equal(CDec(first("PrincipleBreakUp")), back.GetDuePrincipleFromSch(loan, WorkingDate.AddMonths(1)))
    End Sub

    ' Passed by a second user at passing level 9 (the maker is admin), entered once and re-used.
    Private Shared Sub PassAccount(ByVal acno As Double)
        Dim user As New bUsers
        If Not user.GetRecordbyAlphacode("j19loan") Then
            user = New bUsers With {.AlphaCode = "j19loan", .Name = "J19 OFFICER", .BranchCode = 1, .LogInBranch = 1,
                .PassingLevel = 9, .ChangeFrequency = 30, .CreatedBy = 1}
            Assert.True(user.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), user.ErrorStr)
            user.AuthorisedBy = 1
            Assert.True(user.Pass(1))
            Assert.True(user.GetRecordbyAlphacode("j19loan"))
        End If
        Dim pass As New bAccounts With {.Supervisor = user.code, .AuthoNode = 3}
        Assert.True(pass.Pass(acno), pass.ErrorStr)
    End Sub


    ' The passing level's transfer and cash limits for branch 1's grade (grade 1), entered or updated.
    Private Shared Sub SetPassingLimit(ByVal level As Short, ByVal limit As Decimal)
        Dim branch As New bBranchMaster
        Assert.True(branch.GetRecord(1))
        If Val(branch.BranchGrade) = 0 Then
            branch.BranchGrade = "1"
            Assert.True(branch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
        Dim pl As New bPassingLevel
        pl.GetRecord(level, 1S, "INR")
        pl.Code = level : pl.BranchGrade = 1S : pl.CurrencyCode = "INR"
        pl.CreditCash = limit : pl.CreditTransfer = limit : pl.DebitCash = limit : pl.DebitTransfer = limit
        pl.IBEntryAllowed = True ' branch 1's account numbers read as another branch's (gBranchCode)
        Assert.True(pl.InsertUpdateRecord())
    End Sub

    ' An authorised customer (created once per run) with an account of the type, passed; a loan
    ' account carries its sanctioned limit.
    Private Shared Function OpenAccount(ByVal name As String, ByVal acType As Integer, ByVal limit As Decimal) As Double
        Dim no As Integer = New dCustomer().GetNextCustomerNo()
        Dim cust As New bCustomer With {.Code = no, .CustomerBaseType = EnumClass.CustomerTypesEnum.Individual,
            .BranchCode = 1, .TITLE = "MR", .Name = name, .OpenDate = WorkingDate, .OperatorID = 1, .Authorised = 1}
        Assert.True(cust.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(cust.Pass(no, EnumClass.AuthoIDEnum.CustomerAccountPass, 2, 3, WorkingDate))
        Dim ac As New bAccounts
        ac.NewAccountInitialise()
        Dim last As Long = ac.GetLastAccountNo(1, acType)
        ac.AcNo = If(last = 0, 1000000001L + acType * 1000000L, last + 1)
        ac.BranchCode = 1 : ac.AcType = acType : ac.CurrencyCode = "INR" : ac.BaseType = ac.gBaseTypeByAcType(acType, "INR")
        ac.CustomerNumber = no : ac.Name = name
        ac.OpeningDate = WorkingDate : ac.OperatorID = 1 : ac.Authorised = 1 : ac.BalanceVisibleLevel = "0" : ac.ProcessOver = 1
        ac.AllowAccessFromOtherBranch = 1 ' numbers of branch 1 are shorter than the 12 digits gBranchCode reads a branch from
        Assert.True(ac.SaveGeneralDetails(EnumClass.AcAddEditEnum.Add))
        ac.StatisticsCodes.Acno = ac.AcNo : ac.StatisticsCodes.BranchCode = 1
        Assert.True(ac.SaveStatCodes(EnumClass.AcAddEditEnum.Add))
        If acType <> LoanType Then PassAccount(ac.AcNo)
        Return ac.AcNo
    End Function

End Class
