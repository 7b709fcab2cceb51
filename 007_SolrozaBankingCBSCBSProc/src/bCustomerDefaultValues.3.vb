' Copies the first row of rsMain into this class's customer members, one column per member, in a
' single pass with no branching beyond null checks. Text columns that hold DBNull become "",
' numeric codes, flags and amounts become 0, and most date columns are handed unchanged to
' GetDateFromDB, which decides how a null date is represented. Only Rows(0) is read, so rsMain
' must already hold at least one row and every column named here before FillProperties runs;
' otherwise the first failing lookup throws and the members after it keep their earlier values.
' Any rows after the first are ignored.
Partial Public Class bCustomerDefaultValues
    Inherits BusinessCommon

    ''' <summary>
    ''' Copies rsMain.Rows(0) into the members of this instance; it returns nothing, so callers read
    ''' the result from the members afterwards. If the table is empty, .Rows(0) throws on the first
    ''' line before any member changes. If a column is missing or a value will not convert, the
    ''' exception leaves the members before that line already overwritten and the rest untouched.
    ''' </summary>
    Private Sub FillProperties()
        'Fill Entity Object Variable
        With rsMain
            ' IIf evaluates both of its branches before choosing one, so the row value is read
            ' even when it is DBNull; the DBNull is simply not returned. IIf returns Object, so
            ' the conversion to CustBaseType's own type happens at this assignment. Example: a
            ' stored 2 is assigned as 2, while a null becomes 0.
            CustBaseType = IIf(IsDBNull(.Rows(0)("CustBaseType")) = True, 0, .Rows(0)("CustBaseType"))
            ' Text members use "" as the fallback. A Title stored as NULL and a Title stored as an
            ' empty string therefore both arrive as "", and code reading Title cannot tell the two
            ' cases apart.
            Title = IIf(IsDBNull(.Rows(0)("Title")) = True, "", .Rows(0)("Title"))
            Name = IIf(IsDBNull(.Rows(0)("Name")) = True, "", .Rows(0)("Name"))
            ShortName = IIf(IsDBNull(.Rows(0)("ShortName")) = True, "", .Rows(0)("ShortName"))
            ' Date columns skip the IsDBNull/IIf pattern and pass the raw value, which may be
            ' DBNull, straight to GetDateFromDB. Whatever a null birth date turns into is decided
            ' there, not in this method.
            BirthDate = GetDateFromDB(.Rows(0)("BirthDate"))
            AnniversaryDate = GetDateFromDB(.Rows(0)("AnniversaryDate"))
            Sex = IIf(IsDBNull(.Rows(0)("Sex")) = True, "", .Rows(0)("Sex"))
            ResAddress1 = IIf(IsDBNull(.Rows(0)("ResAddress1")) = True, "", .Rows(0)("ResAddress1"))
            ResAddress2 = IIf(IsDBNull(.Rows(0)("ResAddress2")) = True, "", .Rows(0)("ResAddress2"))
            ResAddress3 = IIf(IsDBNull(.Rows(0)("ResAddress3")) = True, "", .Rows(0)("ResAddress3"))
            ResPin = IIf(IsDBNull(.Rows(0)("ResPin")) = True, "", .Rows(0)("ResPin"))
            ResPhone1 = IIf(IsDBNull(.Rows(0)("ResPhone1")) = True, "", .Rows(0)("ResPhone1"))
            ResPhone2 = IIf(IsDBNull(.Rows(0)("ResPhone2")) = True, "", .Rows(0)("ResPhone2"))
            ResFax = IIf(IsDBNull(.Rows(0)("ResFax")) = True, "", .Rows(0)("ResFax"))
            Office = IIf(IsDBNull(.Rows(0)("Office")) = True, "", .Rows(0)("Office"))
            Designation = IIf(IsDBNull(.Rows(0)("Designation")) = True, "", .Rows(0)("Designation"))
            OfficeAddress1 = IIf(IsDBNull(.Rows(0)("OfficeAddress1")) = True, "", .Rows(0)("OfficeAddress1"))
            OfficeAddress2 = IIf(IsDBNull(.Rows(0)("OfficeAddress2")) = True, "", .Rows(0)("OfficeAddress2"))
            OfficeAddress3 = IIf(IsDBNull(.Rows(0)("OfficeAddress3")) = True, "", .Rows(0)("OfficeAddress3"))
            OffPin = IIf(IsDBNull(.Rows(0)("OffPin")) = True, "", .Rows(0)("OffPin"))
            OffPhone1 = IIf(IsDBNull(.Rows(0)("OffPhone1")) = True, "", .Rows(0)("OffPhone1"))
            OffPhone2 = IIf(IsDBNull(.Rows(0)("OffPhone2")) = True, "", .Rows(0)("OffPhone2"))
            OffFax = IIf(IsDBNull(.Rows(0)("OffFax")) = True, "", .Rows(0)("OffFax"))
            EmailID = IIf(IsDBNull(.Rows(0)("EmailID")) = True, "", .Rows(0)("EmailID"))
            Web = IIf(IsDBNull(.Rows(0)("Web")) = True, "", .Rows(0)("Web"))
            CellPhone = IIf(IsDBNull(.Rows(0)("CellPhone")) = True, "", .Rows(0)("CellPhone"))
            Membertype = IIf(IsDBNull(.Rows(0)("Membertype")) = True, "", .Rows(0)("Membertype"))
            PAN = IIf(IsDBNull(.Rows(0)("PAN")) = True, "", .Rows(0)("PAN"))
            BSRCode = IIf(IsDBNull(.Rows(0)("BSRCode")) = True, "", .Rows(0)("BSRCode"))
            ' Category, Country, Constitution and the other code columns that follow fall back to
            ' 0 rather than "". A null code and a stored code of 0 therefore produce the same
            ' member value.
            Category = IIf(IsDBNull(.Rows(0)("Category")) = True, 0, .Rows(0)("Category"))
            Country = IIf(IsDBNull(.Rows(0)("Country")) = True, 0, .Rows(0)("Country"))
            Constitution = IIf(IsDBNull(.Rows(0)("Constitution")) = True, 0, .Rows(0)("Constitution"))
            Classification = IIf(IsDBNull(.Rows(0)("Classification")) = True, 0, .Rows(0)("Classification"))
            Occupation = IIf(IsDBNull(.Rows(0)("Occupation")) = True, 0, .Rows(0)("Occupation"))
            Location = IIf(IsDBNull(.Rows(0)("Location")) = True, 0, .Rows(0)("Location"))
            ' Minor and Staff are read as plain values with a 0 fallback. No conversion to Boolean
            ' is done here, so whatever the column holds, such as 1, is passed to the member's
            ' type at assignment.
            Minor = IIf(IsDBNull(.Rows(0)("Minor")) = True, 0, .Rows(0)("Minor"))
            Staff = IIf(IsDBNull(.Rows(0)("Staff")) = True, 0, .Rows(0)("Staff"))
            ITCode = IIf(IsDBNull(.Rows(0)("ITCode")) = True, 0, .Rows(0)("ITCode"))
            PassportNumber = IIf(IsDBNull(.Rows(0)("PassportNumber")) = True, "", .Rows(0)("PassportNumber"))
            PassportIssueDate = GetDateFromDB(.Rows(0)("PassportIssueDate"))
            PassportExpiryDate = GetDateFromDB(.Rows(0)("PassportExpiryDate"))
            PassportIssuePlace = IIf(IsDBNull(.Rows(0)("PassportIssuePlace")) = True, "", .Rows(0)("PassportIssuePlace"))
            ContactPerson = IIf(IsDBNull(.Rows(0)("ContactPerson")) = True, "", .Rows(0)("ContactPerson"))
            ContactAddress1 = IIf(IsDBNull(.Rows(0)("ContactAddress1")) = True, "", .Rows(0)("ContactAddress1"))
            ContactAddress2 = IIf(IsDBNull(.Rows(0)("ContactAddress2")) = True, "", .Rows(0)("ContactAddress2"))
            ContactAddress3 = IIf(IsDBNull(.Rows(0)("ContactAddress3")) = True, "", .Rows(0)("ContactAddress3"))
            ContactCity = IIf(IsDBNull(.Rows(0)("ContactCity")) = True, "", .Rows(0)("ContactCity"))
            ContactPin = IIf(IsDBNull(.Rows(0)("ContactPin")) = True, "", .Rows(0)("ContactPin"))
            ContactPhoneNo = IIf(IsDBNull(.Rows(0)("ContactPhoneNo")) = True, "", .Rows(0)("ContactPhoneNo"))
            ' The …Allowed flags from VIP down to CreditCardAllowed all default to 0 when null, so
            ' a missing flag reads the same as a flag stored as 0.
            VIP = IIf(IsDBNull(.Rows(0)("VIP")) = True, 0, .Rows(0)("VIP"))
            EnqTerminalAllowed = IIf(IsDBNull(.Rows(0)("EnqTerminalAllowed")) = True, 0, .Rows(0)("EnqTerminalAllowed"))
            ' EnqTerminalPassword is copied exactly as stored, or as "" when null; no
            ' transformation is applied in this method.
            EnqTerminalPassword = IIf(IsDBNull(.Rows(0)("EnqTerminalPassword")) = True, "", .Rows(0)("EnqTerminalPassword"))
            TeleBankingAllowed = IIf(IsDBNull(.Rows(0)("TeleBankingAllowed")) = True, 0, .Rows(0)("TeleBankingAllowed"))
            EBankAllowed = IIf(IsDBNull(.Rows(0)("EBankAllowed")) = True, 0, .Rows(0)("EBankAllowed"))
            ATMAllowed = IIf(IsDBNull(.Rows(0)("ATMAllowed")) = True, 0, .Rows(0)("ATMAllowed"))
            WAPAllowed = IIf(IsDBNull(.Rows(0)("WAPAllowed")) = True, 0, .Rows(0)("WAPAllowed"))
            EmailAllowed = IIf(IsDBNull(.Rows(0)("EmailAllowed")) = True, 0, .Rows(0)("EmailAllowed"))
            RATAllowed = IIf(IsDBNull(.Rows(0)("RATAllowed")) = True, 0, .Rows(0)("RATAllowed"))
            CreditCardAllowed = IIf(IsDBNull(.Rows(0)("CreditCardAllowed")) = True, 0, .Rows(0)("CreditCardAllowed"))
            CreditCardType = IIf(IsDBNull(.Rows(0)("CreditCardType")) = True, 0, .Rows(0)("CreditCardType"))
            CreditCardIssueBy = IIf(IsDBNull(.Rows(0)("CreditCardIssueBy")) = True, "", .Rows(0)("CreditCardIssueBy"))
            CreditCardExpiryDate = GetDateFromDB(.Rows(0)("CreditCardExpiryDate"))
            EmpID = IIf(IsDBNull(.Rows(0)("EmpID")) = True, "", .Rows(0)("EmpID"))
            RegistrationNo = IIf(IsDBNull(.Rows(0)("RegistrationNo")) = True, "", .Rows(0)("RegistrationNo"))
            RegistrationDate = GetDateFromDB(.Rows(0)("RegistrationDate"))
            CreditGrade = IIf(IsDBNull(.Rows(0)("CreditGrade")) = True, "", .Rows(0)("CreditGrade"))
            CapAdqCode = IIf(IsDBNull(.Rows(0)("CapAdqCode")) = True, "", .Rows(0)("CapAdqCode"))
            ' GuardianCustNo falls back to 0 when null, so a 0 here covers both "no guardian
            ' number stored" and a stored 0.
            GuardianCustNo = IIf(IsDBNull(.Rows(0)("GuardianCustNo")) = True, 0, .Rows(0)("GuardianCustNo"))
            MemberNo = IIf(IsDBNull(.Rows(0)("MemberNo")) = True, "", .Rows(0)("MemberNo"))
            LicenceNo = IIf(IsDBNull(.Rows(0)("LicenceNo")) = True, "", .Rows(0)("LicenceNo"))
            IdentityNo = IIf(IsDBNull(.Rows(0)("IdentityNo")) = True, "", .Rows(0)("IdentityNo"))
            TDS = IIf(IsDBNull(.Rows(0)("TDS")) = True, 0, .Rows(0)("TDS"))
            TDSReason = IIf(IsDBNull(.Rows(0)("TDSReason")) = True, "", .Rows(0)("TDSReason"))
            StatementInd = IIf(IsDBNull(.Rows(0)("StatementInd")) = True, 0, .Rows(0)("StatementInd"))
            StatementFrq = IIf(IsDBNull(.Rows(0)("StatementFrq")) = True, 0, .Rows(0)("StatementFrq"))
            CorrEmail = IIf(IsDBNull(.Rows(0)("CorrEmail")) = True, "", .Rows(0)("CorrEmail"))
            ' TotalValueOfShares arrives from IIf as Object and is converted to the member's type
            ' on assignment. If that type is narrower than the column's, a large stored value
            ' raises an overflow exception at this line.
            TotalValueOfShares = IIf(IsDBNull(.Rows(0)("TotalValueOfShares")) = True, 0, .Rows(0)("TotalValueOfShares"))
            CustomerRemarks = IIf(IsDBNull(.Rows(0)("CustomerRemarks")) = True, "", .Rows(0)("CustomerRemarks"))
            Religion = IIf(IsDBNull(.Rows(0)("Religion")) = True, 0, .Rows(0)("Religion"))
            Caste = IIf(IsDBNull(.Rows(0)("Caste")) = True, 0, .Rows(0)("Caste"))
            ResCityCode = IIf(IsDBNull(.Rows(0)("ResCityCode")) = True, 0, .Rows(0)("ResCityCode"))
            CorrCityCode = IIf(IsDBNull(.Rows(0)("CorrCityCode")) = True, 0, .Rows(0)("CorrCityCode"))
            ExRBICode = IIf(IsDBNull(.Rows(0)("ExRBICode")) = True, "", .Rows(0)("ExRBICode"))
            ImRBICode = IIf(IsDBNull(.Rows(0)("ImRBICode")) = True, "", .Rows(0)("ImRBICode"))
            ExpImpCode = IIf(IsDBNull(.Rows(0)("ExpImpCode")) = True, "", .Rows(0)("ExpImpCode"))
            PrefIBUserID = IIf(IsDBNull(.Rows(0)("PrefIBUserID")) = True, "", .Rows(0)("PrefIBUserID"))
            Provider1 = IIf(IsDBNull(.Rows(0)("Provider1")) = True, 0, .Rows(0)("Provider1"))
            Provider2 = IIf(IsDBNull(.Rows(0)("Provider2")) = True, 0, .Rows(0)("Provider2"))
            ' CellNo1 and CellNo2 fall back to numeric 0, while CellPhone above falls back to "".
            ' The fallback literal in each line has to suit its member's type, so changing a
            ' member between text and number means changing its default here too.
            CellNo1 = IIf(IsDBNull(.Rows(0)("CellNo1")) = True, 0, .Rows(0)("CellNo1"))
            CellNo2 = IIf(IsDBNull(.Rows(0)("CellNo2")) = True, 0, .Rows(0)("CellNo2"))
            ManageBy = IIf(IsDBNull(.Rows(0)("ManageBy")) = True, 0, .Rows(0)("ManageBy"))
            Marital = IIf(IsDBNull(.Rows(0)("Marital")) = True, 0, .Rows(0)("Marital"))
            RelationMinor = IIf(IsDBNull(.Rows(0)("RelationMinor")) = True, 0, .Rows(0)("RelationMinor"))
            ' A null AnnualIncome becomes 0 and cannot be told apart from a stored income of zero.
            ' The same holds for Assets, Liabilities and Turnover further down.
            AnnualIncome = IIf(IsDBNull(.Rows(0)("AnnualIncome")) = True, 0, .Rows(0)("AnnualIncome"))
            ElectroCard = IIf(IsDBNull(.Rows(0)("ElectroCard")) = True, "", .Rows(0)("ElectroCard"))
            CitizenId = IIf(IsDBNull(.Rows(0)("CitizenId")) = True, "", .Rows(0)("CitizenId"))
            FirmBranch = IIf(IsDBNull(.Rows(0)("FirmBranch")) = True, "", .Rows(0)("FirmBranch"))
            PlaceIncorporated = IIf(IsDBNull(.Rows(0)("PlaceIncorporated")) = True, "", .Rows(0)("PlaceIncorporated"))
            PlaceRegistration = IIf(IsDBNull(.Rows(0)("PlaceRegistration")) = True, "", .Rows(0)("PlaceRegistration"))
            MemorandumArticles = IIf(IsDBNull(.Rows(0)("MemorandumArticles")) = True, 0, .Rows(0)("MemorandumArticles"))
            STaxRegistration = IIf(IsDBNull(.Rows(0)("STaxRegistration")) = True, "", .Rows(0)("STaxRegistration"))
            ExciseTaxRegistration = IIf(IsDBNull(.Rows(0)("ExciseTaxRegistration")) = True, "", .Rows(0)("ExciseTaxRegistration"))
            ' DateOfRegistration is read from its own column and is separate from
            ' RegistrationDate, which was read earlier from the RegistrationDate column.
            DateOfRegistration = GetDateFromDB(.Rows(0)("DateOfRegistration"))
            EducationQualification = IIf(IsDBNull(.Rows(0)("EducationQualification")) = True, 0, .Rows(0)("EducationQualification"))
            House = IIf(IsDBNull(.Rows(0)("House")) = True, 0, .Rows(0)("House"))
            Vehicle = IIf(IsDBNull(.Rows(0)("Vehicle")) = True, 0, .Rows(0)("Vehicle"))
            Salaried = IIf(IsDBNull(.Rows(0)("Salaried")) = True, 0, .Rows(0)("Salaried"))
            MedicalInsurance = IIf(IsDBNull(.Rows(0)("MedicalInsurance")) = True, 0, .Rows(0)("MedicalInsurance"))
            Car = IIf(IsDBNull(.Rows(0)("Car")) = True, 0, .Rows(0)("Car"))
            TwoWheeler = IIf(IsDBNull(.Rows(0)("TwoWheeler")) = True, 0, .Rows(0)("TwoWheeler"))
            CellOn = IIf(IsDBNull(.Rows(0)("CellOn")) = True, 0, .Rows(0)("CellOn"))
            Computer = IIf(IsDBNull(.Rows(0)("Computer")) = True, 0, .Rows(0)("Computer"))
            ForeignDetails = IIf(IsDBNull(.Rows(0)("ForeignDetails")) = True, 0, .Rows(0)("ForeignDetails"))
            ' The lookups use the column names exactly as spelled here, FroeignDet1 to
            ' FroeignDet3. Renaming either the column or the string alone makes the indexer throw.
            FroeignDet1 = IIf(IsDBNull(.Rows(0)("FroeignDet1")) = True, "", .Rows(0)("FroeignDet1"))
            FroeignDet2 = IIf(IsDBNull(.Rows(0)("FroeignDet2")) = True, "", .Rows(0)("FroeignDet2"))
            FroeignDet3 = IIf(IsDBNull(.Rows(0)("FroeignDet3")) = True, "", .Rows(0)("FroeignDet3"))
            FinancialDetails = IIf(IsDBNull(.Rows(0)("FinancialDetails")) = True, 0, .Rows(0)("FinancialDetails"))
            Assets = IIf(IsDBNull(.Rows(0)("Assets")) = True, 0, .Rows(0)("Assets"))
            Liabilities = IIf(IsDBNull(.Rows(0)("Liabilities")) = True, 0, .Rows(0)("Liabilities"))
            Turnover = IIf(IsDBNull(.Rows(0)("Turnover")) = True, 0, .Rows(0)("Turnover"))
            EmpOfficeAdd1 = IIf(IsDBNull(.Rows(0)("EmpOfficeAdd1")) = True, "", .Rows(0)("EmpOfficeAdd1"))
            EmpOfficeAdd2 = IIf(IsDBNull(.Rows(0)("EmpOfficeAdd2")) = True, "", .Rows(0)("EmpOfficeAdd2"))
            EmpOfficeAdd3 = IIf(IsDBNull(.Rows(0)("EmpOfficeAdd3")) = True, "", .Rows(0)("EmpOfficeAdd3"))
            ' EmpOfficeCity and EmpOfficePincode default to 0, while the EmpOfficeAdd lines above
            ' default to "". The city and pincode members take numeric values even though the
            ' address lines are text.
            EmpOfficeCity = IIf(IsDBNull(.Rows(0)("EmpOfficeCity")) = True, 0, .Rows(0)("EmpOfficeCity"))
            EmpOfficePincode = IIf(IsDBNull(.Rows(0)("EmpOfficePincode")) = True, 0, .Rows(0)("EmpOfficePincode"))
            GrandFather = IIf(IsDBNull(.Rows(0)("GrandFather")) = True, "", .Rows(0)("GrandFather"))
            FirstName = IIf(IsDBNull(.Rows(0)("FirstName")) = True, "", .Rows(0)("FirstName"))
            MiddleName = IIf(IsDBNull(.Rows(0)("MiddleName")) = True, "", .Rows(0)("MiddleName"))
            LastName = IIf(IsDBNull(.Rows(0)("LastName")) = True, "", .Rows(0)("LastName"))
            FirstNameLocal = IIf(IsDBNull(.Rows(0)("FirstNameLocal")) = True, "", .Rows(0)("FirstNameLocal"))
            MiddleNameLocal = IIf(IsDBNull(.Rows(0)("MiddleNameLocal")) = True, "", .Rows(0)("MiddleNameLocal"))
            LastNameLocal = IIf(IsDBNull(.Rows(0)("LastNameLocal")) = True, "", .Rows(0)("LastNameLocal"))
            ResAdd1Local = IIf(IsDBNull(.Rows(0)("ResAdd1Local")) = True, "", .Rows(0)("ResAdd1Local"))
            ResAdd2Local = IIf(IsDBNull(.Rows(0)("ResAdd2Local")) = True, "", .Rows(0)("ResAdd2Local"))
            ResAdd3Local = IIf(IsDBNull(.Rows(0)("ResAdd3Local")) = True, "", .Rows(0)("ResAdd3Local"))
            ResCityLocal = IIf(IsDBNull(.Rows(0)("ResCityLocal")) = True, "", .Rows(0)("ResCityLocal"))
            FatherName = IIf(IsDBNull(.Rows(0)("FatherName")) = True, "", .Rows(0)("FatherName"))
            ' PlaceOfBrith is both the member and the column name as written. Any rename has to be
            ' made in the table's columns and on this line together.
            PlaceOfBrith = IIf(IsDBNull(.Rows(0)("PlaceOfBrith")) = True, "", .Rows(0)("PlaceOfBrith"))
            EmployerName = IIf(IsDBNull(.Rows(0)("EmployerName")) = True, "", .Rows(0)("EmployerName"))
            EmployerPosition = IIf(IsDBNull(.Rows(0)("EmployerPosition")) = True, "", .Rows(0)("EmployerPosition"))
            EmployerAdd1 = IIf(IsDBNull(.Rows(0)("EmployerAdd1")) = True, "", .Rows(0)("EmployerAdd1"))
            EmployerAdd2 = IIf(IsDBNull(.Rows(0)("EmployerAdd2")) = True, "", .Rows(0)("EmployerAdd2"))
            EmployerAdd3 = IIf(IsDBNull(.Rows(0)("EmployerAdd3")) = True, "", .Rows(0)("EmployerAdd3"))
            EmployerContactNo = IIf(IsDBNull(.Rows(0)("EmployerContactNo")) = True, "", .Rows(0)("EmployerContactNo"))
            RelatedtoBankStaff = IIf(IsDBNull(.Rows(0)("RelatedtoBankStaff")) = True, 0, .Rows(0)("RelatedtoBankStaff"))
            StaffName = IIf(IsDBNull(.Rows(0)("StaffName")) = True, "", .Rows(0)("StaffName"))
            PanNoChangeTinNo = IIf(IsDBNull(.Rows(0)("PanNoChangeTinNo")) = True, "", .Rows(0)("PanNoChangeTinNo"))
            PrniciplePlaceOfOper = IIf(IsDBNull(.Rows(0)("PrniciplePlaceOfOper")) = True, "", .Rows(0)("PrniciplePlaceOfOper"))
            ' DocReceOfArticleifIncor and BoardResoluAuthoOpenOfAc below fall back to 0, while the
            ' text lines around them fall back to "".
            DocReceOfArticleifIncor = IIf(IsDBNull(.Rows(0)("DocReceOfArticleifIncor")) = True, 0, .Rows(0)("DocReceOfArticleifIncor"))
            NatureOfBusiness = IIf(IsDBNull(.Rows(0)("NatureOfBusiness")) = True, "", .Rows(0)("NatureOfBusiness"))
            OwnerOfBusiness = IIf(IsDBNull(.Rows(0)("OwnerOfBusiness")) = True, "", .Rows(0)("OwnerOfBusiness"))
            OwnerShipType = IIf(IsDBNull(.Rows(0)("OwnerShipType")) = True, "", .Rows(0)("OwnerShipType"))
            BoardResoluAuthoOpenOfAc = IIf(IsDBNull(.Rows(0)("BoardResoluAuthoOpenOfAc")) = True, 0, .Rows(0)("BoardResoluAuthoOpenOfAc"))
            LetterofRefeNoofMini = IIf(IsDBNull(.Rows(0)("LetterofRefeNoofMini")) = True, "", .Rows(0)("LetterofRefeNoofMini"))
            AuthoAgencyType = IIf(IsDBNull(.Rows(0)("AuthoAgencyType")) = True, "", .Rows(0)("AuthoAgencyType"))
            ' AuthoAgencyDate is routed through GetDateFromDB like the other dates, so its null
            ' handling follows that helper.
            AuthoAgencyDate = GetDateFromDB(.Rows(0)("AuthoAgencyDate"))
            AuthoAgencyNo = IIf(IsDBNull(.Rows(0)("AuthoAgencyNo")) = True, "", .Rows(0)("AuthoAgencyNo"))
            NomineesInfo = IIf(IsDBNull(.Rows(0)("NomineesInfo")) = True, 0, .Rows(0)("NomineesInfo"))
            MultipleRemarks = IIf(IsDBNull(.Rows(0)("MultipleRemarks")) = True, 0, .Rows(0)("MultipleRemarks"))
            SocietyDetails = IIf(IsDBNull(.Rows(0)("SocietyDetails")) = True, 0, .Rows(0)("SocietyDetails"))
            ' SeniorCitizenMarkDate takes its value from its own SeniorCitizenMarkDate column,
            ' independently of AuthoAgencyDate.
            SeniorCitizenMarkDate = GetDateFromDB(.Rows(0)("SeniorCitizenMarkDate"))
            ' From SBTaxRatePattern through CHealth the fallback is 0. Each of these members
            ' therefore receives a number even when its column is NULL.
            SBTaxRatePattern = IIf(IsDBNull(.Rows(0)("SBTaxRatePattern")) = True, 0, .Rows(0)("SBTaxRatePattern"))
            CustStatus = IIf(IsDBNull(.Rows(0)("CustStatus")) = True, 0, .Rows(0)("CustStatus"))
            Purpose = IIf(IsDBNull(.Rows(0)("Purpose")) = True, 0, .Rows(0)("Purpose"))
            Sector = IIf(IsDBNull(.Rows(0)("Sector")) = True, 0, .Rows(0)("Sector"))
            CHealth = IIf(IsDBNull(.Rows(0)("CHealth")) = True, 0, .Rows(0)("CHealth"))
            ' The Chm… and Sec… groups follow the same shape: name, three address lines and city
            ' default to "", the pin defaults to 0, and the from and to dates go through
            ' GetDateFromDB. FillProperties does not check that a from date falls before its to
            ' date.
            ChmName = IIf(IsDBNull(.Rows(0)("ChmName")) = True, "", .Rows(0)("ChmName"))
            ChmAdd1 = IIf(IsDBNull(.Rows(0)("ChmAdd1")) = True, "", .Rows(0)("ChmAdd1"))
            ChmAdd2 = IIf(IsDBNull(.Rows(0)("ChmAdd2")) = True, "", .Rows(0)("ChmAdd2"))
            ChmAdd3 = IIf(IsDBNull(.Rows(0)("ChmAdd3")) = True, "", .Rows(0)("ChmAdd3"))
            ChmCity = IIf(IsDBNull(.Rows(0)("ChmCity")) = True, "", .Rows(0)("ChmCity"))
            ChmPin = IIf(IsDBNull(.Rows(0)("ChmPin")) = True, 0, .Rows(0)("ChmPin"))
            ChmFromDate = GetDateFromDB(.Rows(0)("ChmFromDate"))
            ChmToDate = GetDateFromDB(.Rows(0)("ChmToDate"))
            SecName = IIf(IsDBNull(.Rows(0)("SecName")) = True, "", .Rows(0)("SecName"))
            SecAdd1 = IIf(IsDBNull(.Rows(0)("SecAdd1")) = True, "", .Rows(0)("SecAdd1"))
            SecAdd2 = IIf(IsDBNull(.Rows(0)("SecAdd2")) = True, "", .Rows(0)("SecAdd2"))
            SecAdd3 = IIf(IsDBNull(.Rows(0)("SecAdd3")) = True, "", .Rows(0)("SecAdd3"))
            SecCity = IIf(IsDBNull(.Rows(0)("SecCity")) = True, "", .Rows(0)("SecCity"))
            SecPin = IIf(IsDBNull(.Rows(0)("SecPin")) = True, 0, .Rows(0)("SecPin"))
            SecFromDate = GetDateFromDB(.Rows(0)("SecFromDate"))
            SecToDate = GetDateFromDB(.Rows(0)("SecToDate"))
            VisaNo = IIf(IsDBNull(.Rows(0)("VisaNo")) = True, "", .Rows(0)("VisaNo"))
            VisaCountry = IIf(IsDBNull(.Rows(0)("VisaCountry")) = True, "", .Rows(0)("VisaCountry"))
            ' VisaIsuueDate is looked up under that exact spelling, so it must match the column
            ' name exactly.
            VisaIsuueDate = GetDateFromDB(.Rows(0)("VisaIsuueDate"))
            VisaExpiryDate = GetDateFromDB(.Rows(0)("VisaExpiryDate"))
            VisaType = IIf(IsDBNull(.Rows(0)("VisaType")) = True, "", .Rows(0)("VisaType"))
            ' custhealth is read from its own column, separate from CHealth above. Each gets its
            ' own 0 fallback.
            custhealth = IIf(IsDBNull(.Rows(0)("custhealth")) = True, 0, .Rows(0)("custhealth"))
            COPMode = IIf(IsDBNull(.Rows(0)("COPMode")) = True, 0, .Rows(0)("COPMode"))
            Term = IIf(IsDBNull(.Rows(0)("Term")) = True, 0, .Rows(0)("Term"))
            LegalStatus = IIf(IsDBNull(.Rows(0)("LegalStatus")) = True, 0, .Rows(0)("LegalStatus"))
            Period = IIf(IsDBNull(.Rows(0)("Period")) = True, 0, .Rows(0)("Period"))
            Nature = IIf(IsDBNull(.Rows(0)("Nature")) = True, 0, .Rows(0)("Nature"))
            ' The two CustCityzenId dates pass through GetDateFromDB, while CustCityzenIdPlace is
            ' text with a "" fallback.
            CustCityzenIdDate = GetDateFromDB(.Rows(0)("CustCityzenIdDate"))
            CustCityzenIdExpireDate = GetDateFromDB(.Rows(0)("CustCityzenIdExpireDate"))
            CustCityzenIdPlace = IIf(IsDBNull(.Rows(0)("CustCityzenIdPlace")) = True, "", .Rows(0)("CustCityzenIdPlace"))
            ' All five guardian dates go through GetDateFromDB. Nothing here links them to Minor
            ' or GuardianCustNo; each is copied even when the customer is not marked as a minor.
            GuardianBirthDate = GetDateFromDB(.Rows(0)("GuardianBirthDate"))
            GuardianPassportIssueDate = GetDateFromDB(.Rows(0)("GuardianPassportIssueDate"))
            GuardianCityZenIssueDate = GetDateFromDB(.Rows(0)("GuardianCityZenIssueDate"))
            GuardianCityZenExpireDate = GetDateFromDB(.Rows(0)("GuardianCityZenExpireDate"))
            GuardianPassportExpireDate = GetDateFromDB(.Rows(0)("GuardianPassportExpireDate"))
            GuardianName = IIf(IsDBNull(.Rows(0)("GuardianName")) = True, "", .Rows(0)("GuardianName"))
            GuardianAdd1 = IIf(IsDBNull(.Rows(0)("GuardianAdd1")) = True, "", .Rows(0)("GuardianAdd1"))
            GuardianAdd2 = IIf(IsDBNull(.Rows(0)("GuardianAdd2")) = True, "", .Rows(0)("GuardianAdd2"))
            GuardianAdd3 = IIf(IsDBNull(.Rows(0)("GuardianAdd3")) = True, "", .Rows(0)("GuardianAdd3"))
            GuardianPassportNo = IIf(IsDBNull(.Rows(0)("GuardianPassportNo")) = True, "", .Rows(0)("GuardianPassportNo"))
            GuardianCityzenId = IIf(IsDBNull(.Rows(0)("GuardianCityzenId")) = True, "", .Rows(0)("GuardianCityzenId"))
            GuardianCellPhone = IIf(IsDBNull(.Rows(0)("GuardianCellPhone")) = True, "", .Rows(0)("GuardianCellPhone"))
            GuardianCityIssuePlace = IIf(IsDBNull(.Rows(0)("GuardianCityIssuePlace")) = True, "", .Rows(0)("GuardianCityIssuePlace"))
            GuardianPassportIssuePlace = IIf(IsDBNull(.Rows(0)("GuardianPassportIssuePlace")) = True, "", .Rows(0)("GuardianPassportIssuePlace"))
            ' GuardianRelationShipMinior is a numeric code with a 0 fallback, while the guardian
            ' name, address and identity lines above fall back to "".
            GuardianRelationShipMinior = IIf(IsDBNull(.Rows(0)("GuardianRelationShipMinior")) = True, 0, .Rows(0)("GuardianRelationShipMinior"))
            RegistrationAuthority = IIf(IsDBNull(.Rows(0)("RegistrationAuthority")) = True, "", .Rows(0)("RegistrationAuthority"))
            ' From here to the end, values are assigned to the mvar-prefixed members directly. The
            ' lines before this point assign to members without that prefix.
            mvarExpectedRemitFromCountry = IIf(IsDBNull(.Rows(0)("ExpectedRemitFromCountry")) = True, "", .Rows(0)("ExpectedRemitFromCountry"))
            mvarExpectedRemitFromPurpose = IIf(IsDBNull(.Rows(0)("ExpectedRemitFromPurpose")) = True, "", .Rows(0)("ExpectedRemitFromPurpose"))
            mvarExpectedRemitToCountry = IIf(IsDBNull(.Rows(0)("ExpectedRemitToCountry")) = True, "", .Rows(0)("ExpectedRemitToCountry"))
            mvarExpectedRemitToPurpose = IIf(IsDBNull(.Rows(0)("ExpectedRemitToPurpose")) = True, "", .Rows(0)("ExpectedRemitToPurpose"))
            ' EmploymentYears and FinancialDocuments fall back to 0. A null and a stored zero give
            ' the same result.
            mvarEmploymentYears = IIf(IsDBNull(.Rows(0)("EmploymentYears")) = True, 0, .Rows(0)("EmploymentYears"))
            mvarFinancialDocuments = IIf(IsDBNull(.Rows(0)("FinancialDocuments")) = True, 0, .Rows(0)("FinancialDocuments"))
            ' Unlike the other date columns, RetirementDate does not go through GetDateFromDB. A
            ' null gives Nothing, which Visual Basic turns into the default of
            ' mvarRetirementDate's type; for a Date that is 1/1/0001 00:00.
            mvarRetirementDate = IIf(IsDBNull(.Rows(0)("RetirementDate")) = True, Nothing, .Rows(0)("RetirementDate"))
            mvarLandmark = IIf(IsDBNull(.Rows(0)("Landmark")) = True, "", .Rows(0)("Landmark"))
            ' The names "perLandmark" and "officeLandmark" start with a lowercase letter.
            ' DataTable column lookup falls back to a case-insensitive match when there is no
            ' exact match, so columns named PerLandmark or OfficeLandmark are still found.
            mvarPerLandmark = IIf(IsDBNull(.Rows(0)("perLandmark")) = True, "", .Rows(0)("perLandmark"))
            mvarOfficeLandmark = IIf(IsDBNull(.Rows(0)("officeLandmark")) = True, "", .Rows(0)("officeLandmark"))
            ' ReferenceBy and EmployedIn are numeric with a 0 fallback, unlike the landmark text
            ' lines above them.
            mvarReferenceBy = IIf(IsDBNull(.Rows(0)("ReferenceBy")) = True, 0, .Rows(0)("ReferenceBy"))
            mvarEmployedIn = IIf(IsDBNull(.Rows(0)("EmployedIn")) = True, 0, .Rows(0)("EmployedIn"))
            ' The three Taz_ values are text and default to "". Stored numbers in these columns
            ' arrive converted to strings.
            mvarTaz_pagenumber = IIf(IsDBNull(.Rows(0)("Taz_pagenumber")) = True, "", .Rows(0)("Taz_pagenumber"))
            mvarTaz_volumenumber = IIf(IsDBNull(.Rows(0)("Taz_volumenumber")) = True, "", .Rows(0)("Taz_volumenumber"))
            mvarTaz_recordnumber = IIf(IsDBNull(.Rows(0)("Taz_recordnumber")) = True, "", .Rows(0)("Taz_recordnumber"))
            ' CommunicationLanguage is the last column read. It falls back to 0, and once this
            ' line runs without an exception every member listed in FillProperties reflects
            ' Rows(0).
            mvarCommunicationLanguage = IIf(IsDBNull(.Rows(0)("CommunicationLanguage")) = True, 0, .Rows(0)("CommunicationLanguage"))
        End With
    End Sub
End Class
