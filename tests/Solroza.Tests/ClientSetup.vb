Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' What the client program does at its start before the jobs post vouchers.
Friend Module ClientSetup

    ' The posting procedures the data layer creates, made with the bank in day-end mode (their
    ' creators refuse otherwise), then the bank is opened again.
    Public Sub CreatePostingProcedures()
        InDayEndMode(Sub()
                         Dim msg As String = ""
                         Dim db As New dDailytransactions
                         Assert.True(db.CreateGetNextDailyAutoProc(msg), msg)
                         Assert.True(db.CreateDailyTransStoredProc(msg), msg)
                         Assert.True(db.CreateOfflineTransStoredProc(msg), msg)
                         Assert.True(db.CreateCashierTransStoredProc(msg), msg)
                         Assert.True(db.CreateGetNextCashierAutoProc(msg), msg)
                     End Sub)
    End Sub

    ' Runs make with the bank in day-end mode (bBankParameters SystemLock = 1), as the data layer's
    ' procedure makers need, and opens the bank again afterwards, also when make fails.
    Public Sub InDayEndMode(ByVal make As Action)
        Dim bank As New bBankParameters
        Assert.True(bank.GetRecord())
        bank.SystemLock = 1
        Assert.True(bank.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Try
            make()
        Finally
            Assert.True(New bDayBegin().OpenBankSystemLock())
        End Try
    End Sub

    ' The passing limits of a user level at the branch's grade.
    Public Sub SetPassingLimit(ByVal level As Short, ByVal limit As Decimal, Optional ByVal branchCode As Integer = 1001)
        Dim branch As New bBranchMaster
        Assert.True(branch.GetRecord(branchCode))
        ' Passing levels are kept per branch grade (grade 0 is stored as no grade), so the branch gets grade 1.
        If Val(branch.BranchGrade) = 0 Then
            branch.BranchGrade = "1"
            Assert.True(branch.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
        Dim pl As New bPassingLevel
        pl.GetRecord(level, CShort(Val(branch.BranchGrade)), "INR")
        pl.Code = level
        pl.BranchGrade = CShort(Val(branch.BranchGrade))
        pl.CurrencyCode = "INR"
        pl.CreditCash = limit
        pl.CreditTransfer = limit
        pl.DebitCash = limit
        pl.DebitTransfer = limit
        Assert.True(pl.InsertUpdateRecord())
    End Sub

    ' A GL head of type 1 (or a PL head, type 2): its account row with its statistical codes, then its
    ' GL/PL row with the branch copies. Opened once; a later call finds it.
    Public Sub OpenHead(ByVal acno As Double, ByVal name As String, Optional ByVal branchCode As Integer = 1001,
                        Optional ByVal nature As EnumClass.eAccountNature = 0, Optional ByVal acType As Short = 1)
        Dim head As New bGLPL
        If head.GetRecord(acno) Then Return
        Dim ac As New bAccounts With {.AcNo = acno, .BranchCode = branchCode, .AcType = acType, .BaseType = 1, .CurrencyCode = "INR",
            .Name = name, .OpeningDate = #12/14/2026#, .ProcessOver = 1, .BalanceVisibleLevel = "0", .AllowAccessFromOtherBranch = 1}
        Assert.True(ac.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), ac.ErrorStr)
        Assert.True(New bAccountCodes With {.Acno = acno, .BranchCode = branchCode}.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        head.AcNo = acno
        head.BranchCode = branchCode
        head.AccountNature = nature
        head.IsNewGLPLEntry_UPdate = True
        Assert.True(head.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
    End Sub

    ' A checker with passing level 1 (the starting admin, level 9, enters what it passes); entered once.
    Public Function Checker() As Integer
        Dim user As New bUsers
        If Not user.GetRecordbyAlphacode("checker") Then
            user = New bUsers With {.AlphaCode = "checker", .Name = "CHECKER", .BranchCode = 1001, .LogInBranch = 1001,
                .PassingLevel = 1, .ChangeFrequency = 30, .Password = "Checker@123"}
            Assert.True(user.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(user.GetRecordbyAlphacode("checker"))
        End If
        Return user.Code
    End Function

    ' A branch entered once as a copy of branch 1001 (same working date and grade); online sets it on line
    ' (the data layer reads HODesignatedStatus 0 as off-line).
    Public Sub CopyBranch(ByVal code As Integer, ByVal name As String, ByVal alpha As String, Optional ByVal online As Boolean = False)
        Dim b As New bBranchMaster
        If b.GetRecord(code) Then Return
        Assert.True(b.GetRecord(1001))
        b.Code = code : b.Name = name : b.AlphaCode = alpha
        If online Then b.HODesignatedStatus = CType(1, EnumClass.BranchStatusEnum)
        Assert.True(b.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
    End Sub

    ' Accounts of the type (savings, 10, unless given) may take their first entry by transfer:
    ' bDailyTransactions.IsValid refuses an SB or CA account's first entry by a way its type does not allow
    ' (none set: 0).
    Public Sub FirstEntryByTransfer(Optional ByVal acType As Short = 10)
        Dim t As New bAccountType
        Assert.True(t.GetRecord(acType, "INR"))
        If t.FirstEntryTrfAllowed = 1 Then Return
        t.FirstEntryTrfAllowed = 1
        Assert.True(t.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
    End Sub

End Module
