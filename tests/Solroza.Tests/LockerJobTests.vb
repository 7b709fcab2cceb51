Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J27 lockers and safe custody, run as the client runs it on the SQL Server stand-in (branch 1001 working
' on 14-Dec-2026): the bank's locker parameters and branch 1001's rent for locker type J27 (entered once);
' two lockers with their keys entered and passed; two customers each with a locker account (type 60)
' to whom a locker is allotted and the allotment passed; a visit to the locker room with the wrong and
' then the right password; an extra operation charged and passed; a waiting-list entry; an item taken
' in safe custody and passed.
Public Class LockerJobTests

    Private Shared ReadOnly WorkingDate As Date = #12/14/2026#
    Private Const LockerType As String = "J27"

    <Fact>
    Public Sub LockersAreAllottedOperatedAndAnItemIsTakenInSafeCustody()
        Client.Run(AddressOf LockerScenario)
    End Sub

    Private Shared Sub LockerScenario()
        Dim checker As Integer = ClientSetup.Checker()
        SetLockerParameters()
        For Each name As String In {"MEERA JOSHI", "ARJUN RAO"}
            Dim acno As Double = OpenLockerAccount(name, checker)
            Dim lockerNo As Integer = NewLocker(checker)
            Dim la As New bLockerAccount
            Assert.True(la.AllotLocker(1001, acno, LockerType, CShort(lockerNo), 1200D, 12, 1, WorkingDate, WorkingDate.AddYears(1)), la.ErrorStr)
            Assert.True(la.PassLockerAllotment(1001, acno, checker), la.ErrorStr)
            Dim locker As New bLocker
            Assert.True(locker.GetRecord(1001, LockerType, lockerNo, bLocker.eLockerStatus.eOccupied))
            Assert.Equal(acno, locker.Acno)
            Assert.Equal(1S, locker.AllotAuthorised)
            Assert.True(la.GetRecord(acno))
            Assert.Equal(CShort(bLockerAccount.eLockerAcStatus.eAlloted), la.Status)
            Assert.Equal(lockerNo, la.LockerNumber)

            ' A visit to the locker room: the wrong password is refused, the right one recorded.
            Dim visit As New bLockerOperation With {.BranchCode = 1001, .Acno = acno, .LockerType = LockerType, .LockerNumber = lockerNo,
                .TrnDate = WorkingDate, .InTime = WorkingDate.AddHours(11), .OperatedBy = name, .Operator_Renamed = 1, .strPassword = "WRONG"}
            Assert.False(visit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.Equal(visit.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1068") & "|", visit.ErrorStr)
            visit.strPassword = "J27KEY"
            Assert.True(visit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.Equal(1, visit.GetList(1001, acno).Rows.Count)
            Dim openSince As Object = Nothing
            Assert.True(New bLockerOperation().IsLockerOpenForOperation(acno, 1001, openSince))
            Assert.Equal(WorkingDate.AddHours(11), CDate(openSince))

            ' An extra operation entered on the locker's charges (free, so no voucher) and passed by the
            ' checker, not by its maker; the locker account counts it.
            Dim charge As New bLockerOperationCharges With {.LockerAcno = acno, .LockerType = LockerType, .LockerNumber = lockerNo,
                .DebitAcno = acno, .TrnDate = WorkingDate, .BranchCode = 1001, .CrDr = EnumClass.TransactionNatureEnum.Debit, .AdditionalOpr = 1,
                .Particulars = "EXTRA OPERATION", .OperatorId = 1, .EntryTime = WorkingDate, .EntryNode = 3}
            Dim chargeNo As Integer = 1
            Do While New bLockerOperationCharges().GetRecord(chargeNo) : chargeNo += 1 : Loop
            Assert.True(charge.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim maker As New bLockerOperationCharges
            Assert.False(maker.PassLockerCharges(chargeNo, EnumClass.TransactionPassRejectEnum.Pass, 1, 3))
            Assert.Equal(maker.GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1066"), maker.ErrorStr)
            Assert.True(New bLockerOperationCharges().PassLockerCharges(chargeNo, EnumClass.TransactionPassRejectEnum.Pass, checker, 3))
            Assert.True(la.GetRecord(acno))
            Assert.Equal(1S, la.AdditionalOpr)
        Next

        ' A waiting-list entry for the same type, numbered after the branch's last one.
        Dim entry As Integer = 1
        Do While New bLockerWaiting().GetRecord(1001, entry) : entry += 1 : Loop
        Dim wait As New bLockerWaiting With {.BranchCode = 1001, .EnterDate = WorkingDate, .IsCustomer = 0, .TypeOfLocker = LockerType,
            .requireUpTo = WorkingDate.AddMonths(3), .Name = "KIRAN DESAI", .CityCode = 1, .Mobile = "9800000027", .allocateOn = WorkingDate.AddMonths(3)}
        Assert.True(wait.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim listed As New bLockerWaiting
        Assert.True(listed.GetRecord(1001, entry))
        Assert.Equal("KIRAN DESAI", listed.Name)

        ' An item in safe custody on a locker account, received under two officers and passed.
        Dim custody As New bSafeCustody With {.BranchCode = 1001, .ReceiptDate = WorkingDate, .AcNo = OpenLockerAccount("NIRMAL SETH", checker),
            .ContentType = 1, .ContentQty = 2, .ContentDescr = "SEALED ENVELOPES", .Supervisor1 = 1, .Supervisor2 = checker, .Operator1 = 1}
        Assert.True(custody.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), custody.ErrorStr)
        Assert.True(New bSafeCustody().Pass(1001, custody.ReceiptNo, checker, 3))
        Dim kept As New bSafeCustody
        Assert.True(kept.GetRecord(1001, custody.ReceiptNo))
        Assert.Equal(1S, kept.Authorised)
        Assert.Equal(2, CInt(kept.ContentQty))
    End Sub

    ' A year's rent of 1200 on a locker allotted at the charges test's branch 1023, taken from the holder's
    ' SB account: the charges test's pattern 23/1 is set for locker operation charges (9041) on locker
    ' accounts of the branch's grade with a rent income head; the entry posts the income credit and the SB
    ' debit when passed.
    <Fact>
    Public Sub LockerRentIsCollectedFromTheHoldersAccount()
        Client.Run(AddressOf RentScenario)
    End Sub

    Private Shared Sub RentScenario()
        Const Br As Integer = 1023, RentHead As Double = 9999001002701, FundHead As Double = 9999001002702
        CreatePostingProcedures()
        FourDigitBranch(Br, "J23 BRANCH")
        OpenHead(RentHead, "J27 LOCKER RENT", Br)
        OpenHead(FundHead, "J27 FUNDING", Br)
        ChargesJobTests.ChequeBookCharge()
        SetLockerParameters(Br)
        Dim branch As New bBranchMaster
        Assert.True(branch.GetRecord(Br))
        Dim setFor As New bBrGradeAcTypeCharges
        If Not setFor.GetRecord(CShort(Val(branch.BranchGrade)), 60, EnumCharges.ChargesEnum.chgLockerOperationCharges) Then
            Dim applied As New DataTable
            For Each c As String In {"ChargesNo", "PatternNo", "Frequency", "PLAcNo", "CurrencyCode"}
                applied.Columns.Add(c)
            Next
            applied.Rows.Add(CInt(EnumCharges.ChargesEnum.chgLockerOperationCharges), ChargesJobTests.Pattern, 0, RentHead, "INR")
            setFor.BranchGrade = CStr(Val(branch.BranchGrade)) : setFor.AcType = 60
            setFor.LetAppliedChargesNo(applied)
            Assert.True(setFor.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If

        Dim income As Decimal = Balance(RentHead, True)
        For Each name As String In {"LEENA KAPUR", "SURESH NAIR"}
            Dim lockerAc As Double = OpenLockerAccount(name, 2, Br)
            Dim lockerNo As Integer = NewLocker(2, Br)
            Dim la As New bLockerAccount
            Assert.True(la.AllotLocker(Br, lockerAc, LockerType, CShort(lockerNo), 1200D, 12, 1, WorkingDate, WorkingDate.AddYears(1)), la.ErrorStr)
            Assert.True(la.PassLockerAllotment(Br, lockerAc, 2), la.ErrorStr)
            Assert.True(la.GetRecord(lockerAc))
            Assert.Equal(1200D, la.LockerRent)
            Dim sb As Double = OpenAccountAt(Br, name)
            TransferAt(Br, FundHead, sb, 5000D, "J27 OPENING")
            Dim rent As New bLockerOperationCharges With {.LockerAcno = lockerAc, .LockerType = LockerType, .LockerNumber = lockerNo,
                .DebitAcno = sb, .TrnDate = WorkingDate, .BranchCode = Br, .CrDr = EnumClass.TransactionNatureEnum.Debit, .Amount = la.LockerRent,
                .PatternNo = ChargesJobTests.Pattern, .SubPatternNo = ChargesJobTests.SubPattern,
                .Particulars = "LOCKER RENT", .OperatorId = 1, .EntryTime = WorkingDate, .EntryNode = 3}
            Dim chargeNo As Integer = 1
            Do While New bLockerOperationCharges().GetRecord(chargeNo) : chargeNo += 1 : Loop
            Assert.True(rent.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), rent.ErrorStr)
            Dim pass As New bLockerOperationCharges
            Assert.True(pass.PassLockerCharges(chargeNo, EnumClass.TransactionPassRejectEnum.Pass, 2, 3), pass.ErrorStr)
            PassWaiting(Br, sb)
            Assert.Equal(3800D, Balance(sb))
            Dim saved As New bLockerOperationCharges
            Assert.True(saved.GetRecord(chargeNo))
            Assert.NotEqual(0, saved.DailyTrnAuto)
        Next
        Assert.Equal(income + 2400D, Balance(RentHead, True))
    End Sub

    ' The bank's locker parameters and a branch's terms (branch 1001 unless told) for type J27: the branch
    ' row is entered in the bulk form without rent (a rent change writes history under a web session
    ' only), then its rent set.
    Private Shared Sub SetLockerParameters(Optional ByVal b As Integer = 1001)
        Dim par As New bLockerParameter
        If Not par.GetRecord() Then
            par.RentRoundOff = 1 : par.NoOfFreeOpr = 12 : par.AllowedRentReceiveCash = 1
            Assert.True(par.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        End If
        Dim br As New bLockerBranchParameter
        If Not br.GetRecord(b, LockerType) Then
            br.LockerBrPara = "0^" & LockerType & "^12^" & b & "^0^0^0^MEDIUM^10^0^0|"
            Assert.True(br.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Assert.True(br.GetRecord(b, LockerType))
            br.LockerRent = 1200D
            Assert.True(br.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        End If
    End Sub

    ' The next free locker number of the type, entered with its party and bank keys and passed.
    Private Shared Function NewLocker(ByVal checker As Integer, Optional ByVal b As Integer = 1001) As Integer
        Dim no As Integer = 1
        Do While New bLocker().GetRecord(b, LockerType, no, bLocker.eLockerStatus.eVacant) OrElse
                 New bLocker().GetRecord(b, LockerType, no, bLocker.eLockerStatus.eOccupied)
            no += 1
        Loop
        Dim locker As New bLocker With {.BranchCode = b, .LockerType = LockerType, .LockerNumber = no, .Description = "LOCKER " & no,
            .PartyKey = 2700 + no, .BankKey = 2700 + no, .Rent = 1200D, .Period = 12, .Operator_Renamed = 1}
        Assert.True(locker.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert), locker.ErrorStr)
        Dim pass As New bLocker With {.BranchCode = b, .LockerType = LockerType, .LockerNumber = no, .Status = bLocker.eLockerStatus.eVacant, .Supervisor = checker}
        Assert.True(pass.Pass(b), pass.ErrorStr)
        Return no
    End Function

    ' An authorised customer with a passed locker account (type 60, at branch 1001 unless told) and its locker-account row.
    Private Shared Function OpenLockerAccount(ByVal name As String, ByVal checker As Integer, Optional ByVal br As Integer = 1001) As Double
        Dim no As Integer = New dCustomer().GetNextCustomerNo()
        Dim cust As New bCustomer With {.Code = no, .CustomerBaseType = EnumClass.CustomerTypesEnum.Individual,
            .BranchCode = br, .TITLE = "MR", .Name = name, .OpenDate = WorkingDate, .OperatorID = 1, .Authorised = 1}
        Assert.True(cust.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Assert.True(cust.Pass(no, EnumClass.AuthoIDEnum.CustomerAccountPass, 2, 3, WorkingDate))
        Dim ac As New bAccounts
        ac.NewAccountInitialise()
        Dim last As Long = ac.GetLastAccountNo(br, 60)
        ac.AcNo = If(last = 0, br * 1000000000L + 60000001L, last + 1)
        ac.BranchCode = br : ac.AcType = 60 : ac.CurrencyCode = "INR" : ac.BaseType = ac.gBaseTypeByAcType(60, "INR")
        ac.CustomerNumber = no : ac.Name = name
        ac.OpeningDate = WorkingDate : ac.OperatorID = 1 : ac.Authorised = 1 : ac.BalanceVisibleLevel = "0" : ac.ProcessOver = 1
        Assert.True(ac.SaveGeneralDetails(EnumClass.AcAddEditEnum.Add))
        ac.StatisticsCodes.Acno = ac.AcNo : ac.StatisticsCodes.BranchCode = br
        Assert.True(ac.SaveStatCodes(EnumClass.AcAddEditEnum.Add))
        Dim pass As New bAccounts With {.Supervisor = checker, .AuthoNode = 3}
        Assert.True(pass.Pass(ac.AcNo), pass.ErrorStr)
        Dim la As New bLockerAccount With {.BranchCode = br, .Acno = ac.AcNo, .Status = bLockerAccount.eLockerAcStatus.eOperative,
            .OperationMode = 1, .Password = "J27KEY"}
        Assert.True(la.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Return ac.AcNo
    End Function

End Class
