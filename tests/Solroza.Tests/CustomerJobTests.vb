Imports Solroza.Banking.CBS.CBSProc
Imports Solroza.Banking.CBS.Enums

' J05 customer master, run as the client runs it on the SQL Server stand-in: an individual and a
' corporate customer numbered from the CUSTOMERNUMBER running number, with names, KYC details and a
' signature, authorised, read back, then renamed with the change written to ChangeHistory.
Public Class CustomerJobTests

    <Fact>
    Public Sub CustomersAreCreatedAuthorisedAndRenamedWithHistory()
        Client.Run(AddressOf CustomerScenario)
    End Sub

    Private Shared Sub CustomerScenario()
        ' CustomerType is derived as the base type less 4, so it follows whichever value each base
        ' type in the loop holds.
        For Each baseType As Short In {EnumClass.CustomerTypesEnum.Individual, EnumClass.CustomerTypesEnum.Corporate}
            ' The number is drawn before the insert, and every child row below (names, KYC,
            ' signature, history) is keyed by it.
            Dim no As Integer = New Solroza.Banking.CBS.CBSData.dCustomer().GetNextCustomerNo()
            Dim cust As New bCustomer With {.Code = no, .CustomerBaseType = baseType, .CustomerType = baseType - 4S,
                .BranchCode = 1001, .TITLE = "MR", .Name = "ASHA K RAO", .OpenDate = #12/14/2026#, .OperatorID = 1}
            Assert.True(cust.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))

            Dim names As New bCustomerNames With {.Code = no, .FirstName = "ASHA", .MiddleName = "K", .LastName = "RAO"}
            Assert.True(names.IsValid())
            Assert.True(names.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))

            Dim kyc As New bKYCDetails With {.Code = no, .EmployerName = "PORT TRUST", .Assets = 250000D, .NoOfChildren = 2}
            Assert.True(kyc.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))

            ' New Byte(3000) gives an upper bound of 3000, so the array holds 3001 bytes. Adding
            ' the customer number makes each pass's bytes differ; with no = 5, byte 1 is 12.
            Dim image As Byte() = New Byte(3000) {}
            For i As Integer = 0 To image.Length - 1 : image(i) = CByte((i * 7 + no) Mod 256) : Next
            Dim sign As New bCustomerSignatures
            ' The customer row must already exist, which is why this check comes after the insert.
            ' The last lines show that 0 is refused with CustMsg0117.
            Assert.True(sign.IsValid(no))
            ' The photo is the image reversed, so a swap of sign and photo on save or read would
            ' fail the comparisons below.
            sign.CustNo = no : sign.Sign = image : sign.Photo = image.Reverse().ToArray() : sign.Operator_Renamed = 1
            Assert.True(sign.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))

            ' The customer is passed by supervisor 2 on node 3. The signature row is passed
            ' separately on the next line, and both are read back below.
            Assert.True(cust.Pass(no, EnumClass.AuthoIDEnum.CustomerAccountPass, 2, 3, #12/14/2026#))
            Assert.True(New bCustomerSignatures With {.Supervisor = 2, .AuthoNode = 3}.Pass(no))

            Dim check As New bCustomer
            Assert.True(check.GetRecord(no))
            Assert.Equal(baseType, check.CustomerBaseType)
            Assert.Equal("ASHA K RAO", check.Name)
            Assert.True(New Solroza.Banking.CBS.CBSData.dCustomer().IsCustomerAuthorised(no))
            Assert.Equal(2, check.Supervisor)
            Dim kycBack As New bKYCDetails
            Assert.True(kycBack.GetRecord(no))
            Assert.Equal("PORT TRUST", kycBack.EmployerName)
            Assert.Equal(250000D, kycBack.Assets)
            Dim signBack As New bCustomerSignatures
            Assert.True(signBack.GetRecord(no))
            Assert.Equal(1S, signBack.Authorised)
            Assert.Equal(2, signBack.Supervisor)
            ' Assert.Equal on two byte arrays compares them element by element, so every stored
            ' byte must come back unchanged.
            Assert.Equal(image, signBack.Sign)
            Assert.Equal(image.Reverse().ToArray(), signBack.Photo)

            ' Rename: the names under a correction batch write ChangeHistory; the customer row follows.
            Dim rename As New bCustomerNames
            Assert.True(rename.GetRecord(no))
            rename.LastName = "MENON"
            ' The batch id comes from the ChangeHistoryBatchID running number. The lookup below
            ' filters by it, so exactly one row, for the changed last name, is expected from each
            ' pass.
            rename.iBatchID = CInt(New bRunningNumbers().NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID))
            Assert.True(rename.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
            ' Saving the names does not change the customer's Name here; it is set and saved on
            ' the customer row itself.
            check.Name = "ASHA K MENON"
            Assert.True(check.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
            Assert.True(check.GetRecord(no))
            Assert.Equal("ASHA K MENON", check.Name)

            Dim hist As DataTable = New bChangeHistory().GetListByBatchId(rename.iBatchID, 1001)
            Assert.Equal(1, hist.Rows.Count)
            Assert.Equal("RAO", hist.Rows(0)("OldValue"))
            Assert.Equal("MENON", hist.Rows(0)("NewValue"))
        Next

        ' A middle name of a single blank is refused. Its message carries the trailing "|" that
        ' ErrorStr adds, unlike the signature message checked below.
        Dim noMiddle As New bCustomerNames With {.FirstName = "RAVI", .MiddleName = " ", .LastName = "DAS"}
        Assert.False(noMiddle.IsValid())
        Assert.Equal(noMiddle.GetBusinessMessage(BusinessCommon.BusinessResource.CustomerResource, "CustMsg0038") & "|", noMiddle.ErrorStr)
        Dim noCust As New bCustomerSignatures
        Assert.False(noCust.IsValid(0))
        Assert.Equal(noCust.GetBusinessMessage(BusinessCommon.BusinessResource.CustomerResource, "CustMsg0117"), noCust.ErrorStr)
    End Sub

    ' The values new customers of a base type start with, their employer office's six-digit pin
    ' among them, saved and read back; the base type's row is taken out after.
    <Fact>
    Public Sub ABaseTypesDefaultEmployerPinOfSixDigitsIsSavedAndReadBack()
        Client.Run(AddressOf DefaultValuesScenario)
    End Sub

    Private Shared Sub DefaultValuesScenario()
        Dim db As New Db
        ' With no rows the key is 91; otherwise it is one above the largest base type already
        ' stored.
        Dim baseType As Short = CShort(db.Scalar("SELECT COALESCE(MAX(CustBaseType), 90) + 1 FROM CustomerDefaultValues"))
        Dim pin As Integer = 560001
        Dim defaults As New bCustomerDefaultValues With {.CustBaseType = baseType, .EmployerName = "PORT TRUST", .EmpOfficePincode = pin}
        Assert.True(defaults.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim back As New bCustomerDefaultValues
        Assert.True(back.GetRecord(baseType))
        ' Both values are compared as strings, so the pin must come back as all six digits,
        ' "560001".
        Assert.Equal({"PORT TRUST", "560001"}, {back.EmployerName, CStr(back.EmpOfficePincode)})
        db.Execute("DELETE FROM CustomerDefaultValues WHERE CustBaseType = " & baseType)
    End Sub

    ' A field's default entered for a new template is stored with the values given, also where
    ' template 0 holds a default of its own for field 0.
    <Fact>
    Public Sub ATemplatesFieldDefaultIsStoredWithItsOwnValuesWhereTemplateZeroHasOne()
        Client.Run(AddressOf TemplateDefaultScenario)
    End Sub

    Private Shared Sub TemplateDefaultScenario()
        Dim db As New Db
        ' The earlier template 0, field 0 row is removed first so the seeding insert below cannot
        ' meet an existing row.
        db.Execute("DELETE FROM CustomerDefaults WHERE TemplateID = 0 AND CustFieldCode = 0")
        ' Template 0 then holds a default of its own ('NONE', all flags 0). The new template's
        ' insert must keep its own values rather than these.
        db.Execute("INSERT INTO CustomerDefaults (TemplateID, CustFieldCode, Visible, Required, Mandatary, DefaultValue) VALUES (0, 0, 0, 0, 0, 'NONE')")
        ' The template id is one above the largest stored, or 91 on an empty table.
        Dim template As Short = CShort(db.Scalar("SELECT COALESCE(MAX(TemplateID), 90) + 1 FROM CustomerDefaults"))
        Dim field As New bCustomerDefaults With {.TemplateID = template, .CustFieldCode = 4, .Visible = 1, .Mandatary = 1, .DefaultValue = "INDIA"}
        Assert.True(field.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim back As New bCustomerDefaults
        Assert.True(back.GetRecord(template, 4))
        Assert.Equal({"1", "1", "INDIA"}, {CStr(back.Visible), CStr(back.Mandatary), back.DefaultValue})
        ' Both the seeded template 0 row and the new template's row are removed.
        db.Execute("DELETE FROM CustomerDefaults WHERE TemplateID IN (0, " & template & ")")
    End Sub

    ' A customer group's limit of lakhs with paise, saved again unchanged, logs no change; raised, it
    ' logs the old limit as stored.
    <Fact>
    Public Sub AGroupsLimitSavedUnchangedLogsNoChangeAndRaisedLogsTheOldLimit()
        Client.Run(AddressOf GroupLimitScenario)
    End Sub

    Private Shared Sub GroupLimitScenario()
        Dim db As New Db
        ' The limit carries paise (.5), so the old value logged must keep the fraction.
        Dim grp As New bCustomerGroupMaster With {.Description = "J05 TRADERS", .GroupLimit = 150000.5D, .CorrectedOpr = 1}
        Assert.True(grp.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
        Dim code As Short = CShort(grp.code)
        ' Here the ChangeHistory Acno column holds the group code.
        Dim logged As String = "SELECT COUNT(*) FROM ChangeHistory WHERE Acno = " & code & " AND OldDesc LIKE 'Old GroupLimit%'"
        ' The first pass saves the limit unchanged and should log nothing. The second raises it to
        ' 200000 and should log one row holding 150000.5.
        For Each limit As Decimal In {150000.5D, 200000D}
            ' Each pass uses a fresh object with the correcting operator set before GetRecord
            ' loads the stored limit.
            grp = New bCustomerGroupMaster With {.CorrectedOpr = 1}
            Assert.True(grp.GetRecord(code))
            grp.Description = "J05 TRADERS" : grp.GroupLimit = limit
            Assert.True(grp.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Next
        Assert.Equal(1, CInt(db.Scalar(logged)))
        Assert.Equal(150000.5D, CDec(db.Scalar("SELECT OldValue FROM ChangeHistory WHERE Acno = " & code & " AND OldDesc LIKE 'Old GroupLimit%'")))
    End Sub

    ' One signature object reads a customer with a photo, then one saved without: the second
    ' customer's photo stays empty, also after the object saves it.
    <Fact>
    Public Sub ASignatureObjectReusedForACustomerWithoutPhotoCarriesNoEarlierPhoto()
        Client.Run(AddressOf ReusedSignatureScenario)
    End Sub

    Private Shared Sub ReusedSignatureScenario()
        Dim image As Byte() = New Byte(999) {}
        For i As Integer = 0 To image.Length - 1 : image(i) = CByte(i Mod 251) : Next
        Dim nos As New List(Of Integer)
        ' The first customer is saved with a photo and the second with Nothing, and the numbers
        ' are kept in order.
        For Each photo As Byte() In {image, Nothing}
            Dim no As Integer = New Solroza.Banking.CBS.CBSData.dCustomer().GetNextCustomerNo()
            Dim cust As New bCustomer With {.Code = no, .CustomerBaseType = EnumClass.CustomerTypesEnum.Individual, .CustomerType = 1S,
                .BranchCode = 1001, .TITLE = "MS", .Name = "LATA DESAI", .OpenDate = #12/14/2026#, .OperatorID = 1}
            Assert.True(cust.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            Dim sign As New bCustomerSignatures
            Assert.True(sign.IsValid(no))
            sign.CustNo = no : sign.Sign = image : sign.Photo = photo : sign.Operator_Renamed = 1
            Assert.True(sign.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert))
            nos.Add(no)
        Next

        ' One object reads both customers in turn. After the second read its Photo must be
        ' Nothing, not the bytes left from the first read.
        Dim reused As New bCustomerSignatures
        Assert.True(reused.GetRecord(nos(0)))
        Assert.Equal(image, reused.Photo)
        Assert.True(reused.GetRecord(nos(1)))
        Assert.Null(reused.Photo)
        ' The reused object is saved back and then read through a fresh one, so the stored row is
        ' checked as well as the object.
        Assert.True(reused.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update))
        Dim back As New bCustomerSignatures
        Assert.True(back.GetRecord(nos(1)))
        Assert.Null(back.Photo)
    End Sub

    ' A blacklist entry numbered above 32767 (the numbers run on from the largest one) is passed
    ' by its supervisor and read back.
    <Fact>
    Public Sub ABlacklistEntryNumberedAbove32767IsPassedAndReadBack()
        Client.Run(AddressOf BlacklistEntryScenario)
    End Sub

    Private Shared Sub BlacklistEntryScenario()
        Dim db As New Db
        ' The id is at least 40000, so it lands above 32767 even on an empty table. When entries
        ' exist it runs on from the largest: with a largest AutoId of 45000, the id is 45001.
        Dim id As Integer = Math.Max(40000, CInt(db.Scalar("SELECT COALESCE(MAX(AutoId), 0) + 1 FROM BlackListedCustomers")))
        ' The entry is inserted directly as unauthorised (Authorised 0), so the pass below is what
        ' authorises it.
        db.Execute("INSERT INTO BlackListedCustomers (AutoId, InstructingAuthority, FirstName, LastName, Operator, Authorised, Status) " &
                   "VALUES (" & id & ", 0, 'RAVI', 'SETH', 1, 0, 1)")
        ' The entry is passed by supervisor 2 at branch 1001.
        Assert.True(New bBlackListedCustomers().PassRejectForEntry(EnumClass.TransactionPassRejectEnum.Pass, 2, id, 1001))
        Dim back As New bBlackListedCustomers
        Assert.True(back.GetRecord(id))
        Assert.Equal("RAVI", back.FirstName)
        ' The Authorised enum value is cast to Short to match the type of the property it is
        ' compared with.
        Assert.Equal(CShort(EnumClass.AuthorisedEnum.Authorised), back.Authorised)
    End Sub

End Class
