Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' A branch of four digits of its own for the J22/J23 tests, its SB accounts and transfers there, as the
' client enters them.
Friend Module BranchSetup

    Public ReadOnly WorkingDate As Date = #12/14/2026#

    ' A branch entered once as a copy of branch 1001, with a passing
    ' limit for the starting admin (level 9); savings accounts may take their first entry by transfer.
    Public Sub FourDigitBranch(ByVal code As Integer, ByVal name As String)
        CopyBranch(code, name, "B" & code)
        SetPassingLimit(9, 1000000D, code)
        FirstEntryByTransfer()
    End Sub

    ' An authorised customer of the branch (with its e-mail, income tax code, customer type and member type where given).
    Public Function NewCustomer(ByVal br As Integer, ByVal name As String, Optional ByVal title As String = "MR", Optional ByVal email As String = Nothing,
                                Optional ByVal itCode As Short = 0, Optional ByVal customerType As Short = 0, Optional ByVal memberType As String = Nothing) As Integer
        Dim no As Integer = New dCustomer().GetNextCustomerNo()
        Dim cust As New bCustomer With {.Code = no, .CustomerBaseType = EnumClass.CustomerTypesEnum.Individual, .CustomerType = customerType,
            .BranchCode = br, .TITLE = title, .Name = name, .OpenDate = WorkingDate, .OperatorID = 1, .Authorised = 1, .ITCode = itCode,
            .EmailID = email, .EmailAllowed = If(String.IsNullOrEmpty(email), 0S, 1S), .Membertype = memberType}
        Assert.True(cust.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(cust.Pass(no, EnumClass.AuthoIDEnum.CustomerAccountPass, 2, 3, WorkingDate))
        Return no
    End Function

    ' An account of the type at the branch for the customer (a new one unless given), passed by the supervisor
    ' (none: left unpassed); otherBranch lets other branches post to it.
    Public Function OpenAccountAt(ByVal br As Integer, ByVal name As String, Optional ByVal acType As Short = 10, Optional ByVal custNo As Integer = 0,
                                  Optional ByVal supervisor As Integer = 2, Optional ByVal otherBranch As Boolean = False, Optional ByVal processOver As Boolean = True) As Double
        If custNo = 0 Then custNo = NewCustomer(br, name)
        Dim ac As New bAccounts
        ac.NewAccountInitialise()
        Dim last As Long = ac.GetLastAccountNo(br, acType)
        ac.AcNo = If(last = 0, br * 1000000000L + acType * 1000000L + 1, last + 1)
        ac.BranchCode = br : ac.AcType = acType : ac.CurrencyCode = "INR" : ac.BaseType = ac.gBaseTypeByAcType(acType, "INR")
        ac.CustomerNumber = custNo : ac.Name = name
        ac.OpeningDate = WorkingDate : ac.OperatorID = 1 : ac.Authorised = 1 : ac.BalanceVisibleLevel = "0"
        If processOver Then ac.ProcessOver = 1
        If otherBranch Then ac.AllowAccessFromOtherBranch = 1
        Assert.True(ac.SaveGeneralDetails(EnumClass.AcAddEditEnum.Add), ac.ErrorStr)
        ac.StatisticsCodes.Acno = ac.AcNo : ac.StatisticsCodes.BranchCode = br
        Assert.True(ac.SaveStatCodes(EnumClass.AcAddEditEnum.Add))
        If supervisor = 0 Then Return ac.AcNo
        Dim pass As New bAccounts With {.Supervisor = supervisor, .AuthoNode = 3}
        Assert.True(pass.Pass(ac.AcNo), pass.ErrorStr)
        Return ac.AcNo
    End Function

    ' Dr one account / Cr the other as one transfer scroll at the branch, passed.
    Public Sub TransferAt(ByVal br As Integer, ByVal drAc As Double, ByVal crAc As Double, ByVal amount As Decimal, ByVal particulars As String)
        Dim dr As bDailyTransactions = Voucher(br, drAc, EnumClass.TransactionNatureEnum.TransferDebit, amount, particulars)
        Assert.True(dr.IsValid(), dr.ErrorStr)
        Assert.True(dr.InsertUpdateRecord(), dr.ErrorStr)
        Dim cr As bDailyTransactions = Voucher(br, crAc, EnumClass.TransactionNatureEnum.Credit, amount, particulars)
        cr.ScrollID = dr.ScrollID
        cr.TDBatchNumber = dr.TDBatchNumber
        Assert.True(cr.IsValid(), cr.ErrorStr)
        Assert.True(cr.InsertUpdateRecord(), cr.ErrorStr)
        Dim autho As New bDailyTransactions With {.Supervisor = 1, .AuthorisationNode = 3}
        Assert.True(autho.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, dr.ScrollID, br), autho.ErrorStr)
    End Sub

    ' A transfer voucher at the branch as the client enters it (a debit voucher for a transfer debit, else a credit voucher).
    Public Function Voucher(ByVal br As Integer, ByVal acno As Double, ByVal crdr As EnumClass.TransactionNatureEnum, ByVal amount As Decimal,
                            ByVal particulars As String, Optional ByVal day As Date = #12/14/2026#) As bDailyTransactions
        Return New bDailyTransactions With {.TrnProcessType = EnumClass.TransProcessEnum.Entry, .BranchCode = br, .TrnDate = day,
            .AcNo = acno, .CrDr = crdr, .Amount = amount, .TrnType = EnumClass.TransactionTypeEnum.Transfer, .VoucherTakenFrom = EnumClass.ModuleTypesEnum.Transfer,
            .VoucherType = If(crdr = EnumClass.TransactionNatureEnum.TransferDebit, EnumClass.VoucherTypesEnum.DebitVoucher, EnumClass.VoucherTypesEnum.CreditVoucher),
            .CurrencyCode = "INR", .CurrencyRate = 1, .CurrencyAmount = amount, .Particulars = particulars, .OperatorID = 1, .EntryNode = 3}
    End Function

    ' Rows the test reads back as the client's lists show them.
    Public Function Rows(ByVal sql As String) As DataTable
        Dim dt As New DataTable
        Return New DataCommon().OpenDataTable(sql, dt, "t")
    End Function

    ' The vouchers of the scroll that holds the account's waiting voucher (status 0: a rejected one keeps
    ' authorised 0), passed one by one (the system's charge vouchers are plain debits and credits, not a
    ' transfer batch), by the admin unless given.
    Public Sub PassWaiting(ByVal br As Integer, ByVal acno As Double, Optional ByVal supervisor As Integer = 1)
        Dim waiting As DataTable = Rows("select auto from dailytransactions where authorised = 0 and status = 0 and branchcode = " & br &
            " and scrollid = (select max(scrollid) from dailytransactions where authorised = 0 and status = 0 and acno = " & acno & ")")
        Assert.NotEqual(0, waiting.Rows.Count)
        For Each r As DataRow In waiting.Rows
            Dim autho As New bDailyTransactions With {.Supervisor = supervisor, .AuthorisationNode = 3}
            Assert.True(autho.PassTrn(br, CInt(r(0))), autho.ErrorStr)
        Next
    End Sub

    ' The clear balance of an account or of a GL head.
    Public Function Balance(ByVal acno As Double, Optional ByVal head As Boolean = False) As Decimal
        If head Then
            Dim gl As New bGLPL
            Assert.True(gl.GetRecord(acno))
            Return gl.ClearBalance
        End If
        Dim ac As New bAccounts
        Assert.True(ac.GetRecord(acno))
        Return ac.AccountMaster.ClearBalance
    End Function

End Module
