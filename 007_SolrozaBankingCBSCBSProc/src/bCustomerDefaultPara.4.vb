' Writes the values held by bCustomerDefaultPara into the first row of the table in rsMain, column
' by column, through the single private routine FillRs. Values are handled in three bands. The
' first turns a value equal to zero into a database null, the second tests for zero but stores
' zero either way, and the last copies values with no test at all. rsMain is state shared with the
' other parts of this partial class, and it must already hold at least one row with a column for
' every name used here before FillRs runs. Option Strict Off is what lets each value be compared
' with the number 0 whatever its declared type, with the conversion settled at run time.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Partial Public Class bCustomerDefaultPara
    Inherits BusinessCommon
#Region " Declarations for persistance & logging "
#End Region

    ''' <summary>
    ''' Takes no arguments and its whole effect is on rsMain.Rows(0): every listed column is
    ''' overwritten, so anything already in those columns is lost. Being private, it is reached only
    ''' from other members of bCustomerDefaultPara, which must have the row in place first. A second
    ''' call with unchanged values writes the same values again and leaves the row as the first call
    ''' did.
    ''' </summary>
    Private Sub FillRs()
        ' Each assignment below indexes Rows(0) by column name. DataRow throws ArgumentException
        ' if a name is not a column of the table, and Rows(0) throws IndexOutOfRangeException when
        ' the table has no rows. On such a failure, the statements before the failing one have
        ' already been applied to the row.
        With rsMain
            ' First band, zero-to-null rule: IIf returns DBNull.Value when the value equals 0,
            ' which marks the column as null, and otherwise returns the value itself. Example:
            ' CustBaseType = 0 leaves the column null, so IsNull on it returns True, while
            ' CustBaseType = 4 stores 4. IIf is a function, so both branches are evaluated every
            ' time and the result comes back as Object. The column's own type then governs the
            ' conversion when the row stores it.
            .Rows(0)("CustBaseType") = IIf(CustBaseType = 0, DBNull.Value, CustBaseType)
            .Rows(0)("Title") = IIf(Title = 0, DBNull.Value, Title)
            .Rows(0)("Name") = IIf(Name = 0, DBNull.Value, Name)
            .Rows(0)("ShortName") = IIf(ShortName = 0, DBNull.Value, ShortName)
            ' Dates in this band, such as BirthDate and AnniversaryDate, go through the identical
            ' test. A date therefore counts as absent only when its value compares equal to 0, and
            ' anything else is written unchanged.
            .Rows(0)("BirthDate") = IIf(BirthDate = 0, DBNull.Value, BirthDate)
            .Rows(0)("AnniversaryDate") = IIf(AnniversaryDate = 0, DBNull.Value, AnniversaryDate)
            .Rows(0)("Sex") = IIf(Sex = 0, DBNull.Value, Sex)
            .Rows(0)("ResAddress1") = IIf(ResAddress1 = 0, DBNull.Value, ResAddress1)
            .Rows(0)("ResAddress2") = IIf(ResAddress2 = 0, DBNull.Value, ResAddress2)
            .Rows(0)("ResAddress3") = IIf(ResAddress3 = 0, DBNull.Value, ResAddress3)
            .Rows(0)("ResPin") = IIf(ResPin = 0, DBNull.Value, ResPin)
            .Rows(0)("ResPhone1") = IIf(ResPhone1 = 0, DBNull.Value, ResPhone1)
            .Rows(0)("ResPhone2") = IIf(ResPhone2 = 0, DBNull.Value, ResPhone2)
            .Rows(0)("ResFax") = IIf(ResFax = 0, DBNull.Value, ResFax)
            .Rows(0)("Office") = IIf(Office = 0, DBNull.Value, Office)
            .Rows(0)("Designation") = IIf(Designation = 0, DBNull.Value, Designation)
            .Rows(0)("OfficeAddress1") = IIf(OfficeAddress1 = 0, DBNull.Value, OfficeAddress1)
            .Rows(0)("OfficeAddress2") = IIf(OfficeAddress2 = 0, DBNull.Value, OfficeAddress2)
            .Rows(0)("OfficeAddress3") = IIf(OfficeAddress3 = 0, DBNull.Value, OfficeAddress3)
            .Rows(0)("OffPin") = IIf(OffPin = 0, DBNull.Value, OffPin)
            .Rows(0)("OffPhone1") = IIf(OffPhone1 = 0, DBNull.Value, OffPhone1)
            .Rows(0)("OffPhone2") = IIf(OffPhone2 = 0, DBNull.Value, OffPhone2)
            .Rows(0)("OffFax") = IIf(OffFax = 0, DBNull.Value, OffFax)
            .Rows(0)("EmailID") = IIf(EmailID = 0, DBNull.Value, EmailID)
            .Rows(0)("Web") = IIf(Web = 0, DBNull.Value, Web)
            .Rows(0)("CellPhone") = IIf(CellPhone = 0, DBNull.Value, CellPhone)
            .Rows(0)("Membertype") = IIf(Membertype = 0, DBNull.Value, Membertype)
            .Rows(0)("PAN") = IIf(PAN = 0, DBNull.Value, PAN)
            .Rows(0)("BSRCode") = IIf(BSRCode = 0, DBNull.Value, BSRCode)
            .Rows(0)("Category") = IIf(Category = 0, DBNull.Value, Category)
            .Rows(0)("Country") = IIf(Country = 0, DBNull.Value, Country)
            .Rows(0)("Constitution") = IIf(Constitution = 0, DBNull.Value, Constitution)
            .Rows(0)("Classification") = IIf(Classification = 0, DBNull.Value, Classification)
            .Rows(0)("Occupation") = IIf(Occupation = 0, DBNull.Value, Occupation)
            .Rows(0)("Location") = IIf(Location = 0, DBNull.Value, Location)
            ' Indicator columns like Minor and Staff follow the band's rule too, so a zero
            ' indicator is stored as null rather than as 0. Code that reads these columns back has
            ' to treat null as the zero case.
            .Rows(0)("Minor") = IIf(Minor = 0, DBNull.Value, Minor)
            .Rows(0)("Staff") = IIf(Staff = 0, DBNull.Value, Staff)
            .Rows(0)("ITCode") = IIf(ITCode = 0, DBNull.Value, ITCode)
            .Rows(0)("PassportNumber") = IIf(PassportNumber = 0, DBNull.Value, PassportNumber)
            .Rows(0)("PassportIssueDate") = IIf(PassportIssueDate = 0, DBNull.Value, PassportIssueDate)
            .Rows(0)("PassportExpiryDate") = IIf(PassportExpiryDate = 0, DBNull.Value, PassportExpiryDate)
            .Rows(0)("PassportIssuePlace") = IIf(PassportIssuePlace = 0, DBNull.Value, PassportIssuePlace)
            .Rows(0)("ContactPerson") = IIf(ContactPerson = 0, DBNull.Value, ContactPerson)
            .Rows(0)("ContactAddress1") = IIf(ContactAddress1 = 0, DBNull.Value, ContactAddress1)
            .Rows(0)("ContactAddress2") = IIf(ContactAddress2 = 0, DBNull.Value, ContactAddress2)
            .Rows(0)("ContactAddress3") = IIf(ContactAddress3 = 0, DBNull.Value, ContactAddress3)
            .Rows(0)("ContactCity") = IIf(ContactCity = 0, DBNull.Value, ContactCity)
            .Rows(0)("ContactPin") = IIf(ContactPin = 0, DBNull.Value, ContactPin)
            .Rows(0)("ContactPhoneNo") = IIf(ContactPhoneNo = 0, DBNull.Value, ContactPhoneNo)
            .Rows(0)("VIP") = IIf(VIP = 0, DBNull.Value, VIP)
            ' The columns from EnqTerminalAllowed through CreditCardAllowed follow the same rule,
            ' so a value of 0 in any of them ends up null in the row.
            .Rows(0)("EnqTerminalAllowed") = IIf(EnqTerminalAllowed = 0, DBNull.Value, EnqTerminalAllowed)
            .Rows(0)("EnqTerminalPassword") = IIf(EnqTerminalPassword = 0, DBNull.Value, EnqTerminalPassword)
            .Rows(0)("TeleBankingAllowed") = IIf(TeleBankingAllowed = 0, DBNull.Value, TeleBankingAllowed)
            .Rows(0)("EBankAllowed") = IIf(EBankAllowed = 0, DBNull.Value, EBankAllowed)
            .Rows(0)("ATMAllowed") = IIf(ATMAllowed = 0, DBNull.Value, ATMAllowed)
            .Rows(0)("WAPAllowed") = IIf(WAPAllowed = 0, DBNull.Value, WAPAllowed)
            .Rows(0)("EmailAllowed") = IIf(EmailAllowed = 0, DBNull.Value, EmailAllowed)
            .Rows(0)("RATAllowed") = IIf(RATAllowed = 0, DBNull.Value, RATAllowed)
            .Rows(0)("CreditCardAllowed") = IIf(CreditCardAllowed = 0, DBNull.Value, CreditCardAllowed)
            .Rows(0)("CreditCardType") = IIf(CreditCardType = 0, DBNull.Value, CreditCardType)
            .Rows(0)("CreditCardIssueBy") = IIf(CreditCardIssueBy = 0, DBNull.Value, CreditCardIssueBy)
            .Rows(0)("CreditCardExpiryDate") = IIf(CreditCardExpiryDate = 0, DBNull.Value, CreditCardExpiryDate)
            .Rows(0)("EmpID") = IIf(EmpID = 0, DBNull.Value, EmpID)
            .Rows(0)("RegistrationNo") = IIf(RegistrationNo = 0, DBNull.Value, RegistrationNo)
            .Rows(0)("RegistrationDate") = IIf(RegistrationDate = 0, DBNull.Value, RegistrationDate)
            .Rows(0)("CreditGrade") = IIf(CreditGrade = 0, DBNull.Value, CreditGrade)
            .Rows(0)("CapAdqCode") = IIf(CapAdqCode = 0, DBNull.Value, CapAdqCode)
            ' GuardianCustNo sits in the zero-to-null band, while the guardian columns further
            ' down use the second band. So a zero here becomes null, but a zero GuardianName
            ' becomes 0.
            .Rows(0)("GuardianCustNo") = IIf(GuardianCustNo = 0, DBNull.Value, GuardianCustNo)
            .Rows(0)("MemberNo") = IIf(MemberNo = 0, DBNull.Value, MemberNo)
            .Rows(0)("LicenceNo") = IIf(LicenceNo = 0, DBNull.Value, LicenceNo)
            .Rows(0)("IdentityNo") = IIf(IdentityNo = 0, DBNull.Value, IdentityNo)
            .Rows(0)("TDS") = IIf(TDS = 0, DBNull.Value, TDS)
            .Rows(0)("TDSReason") = IIf(TDSReason = 0, DBNull.Value, TDSReason)
            .Rows(0)("StatementInd") = IIf(StatementInd = 0, DBNull.Value, StatementInd)
            .Rows(0)("StatementFrq") = IIf(StatementFrq = 0, DBNull.Value, StatementFrq)
            .Rows(0)("CorrEmail") = IIf(CorrEmail = 0, DBNull.Value, CorrEmail)
            ' Amount columns such as TotalValueOfShares are included in the zero-to-null rule. An
            ' amount of exactly 0 reads back as null rather than 0, while a value like 1500 is
            ' written as 1500.
            .Rows(0)("TotalValueOfShares") = IIf(TotalValueOfShares = 0, DBNull.Value, TotalValueOfShares)
            .Rows(0)("CustomerRemarks") = IIf(CustomerRemarks = 0, DBNull.Value, CustomerRemarks)
            .Rows(0)("Religion") = IIf(Religion = 0, DBNull.Value, Religion)
            .Rows(0)("Caste") = IIf(Caste = 0, DBNull.Value, Caste)
            .Rows(0)("ResCityCode") = IIf(ResCityCode = 0, DBNull.Value, ResCityCode)
            .Rows(0)("CorrCityCode") = IIf(CorrCityCode = 0, DBNull.Value, CorrCityCode)
            .Rows(0)("ExRBICode") = IIf(ExRBICode = 0, DBNull.Value, ExRBICode)
            .Rows(0)("ImRBICode") = IIf(ImRBICode = 0, DBNull.Value, ImRBICode)
            .Rows(0)("ExpImpCode") = IIf(ExpImpCode = 0, DBNull.Value, ExpImpCode)
            .Rows(0)("PrefIBUserID") = IIf(PrefIBUserID = 0, DBNull.Value, PrefIBUserID)
            .Rows(0)("Provider1") = IIf(Provider1 = 0, DBNull.Value, Provider1)
            .Rows(0)("Provider2") = IIf(Provider2 = 0, DBNull.Value, Provider2)
            .Rows(0)("CellNo1") = IIf(CellNo1 = 0, DBNull.Value, CellNo1)
            .Rows(0)("CellNo2") = IIf(CellNo2 = 0, DBNull.Value, CellNo2)
            .Rows(0)("ManageBy") = IIf(ManageBy = 0, DBNull.Value, ManageBy)
            .Rows(0)("Marital") = IIf(Marital = 0, DBNull.Value, Marital)
            .Rows(0)("RelationMinor") = IIf(RelationMinor = 0, DBNull.Value, RelationMinor)
            .Rows(0)("AnnualIncome") = IIf(AnnualIncome = 0, DBNull.Value, AnnualIncome)
            .Rows(0)("ElectroCard") = IIf(ElectroCard = 0, DBNull.Value, ElectroCard)
            .Rows(0)("CitizenId") = IIf(CitizenId = 0, DBNull.Value, CitizenId)
            .Rows(0)("FirmBranch") = IIf(FirmBranch = 0, DBNull.Value, FirmBranch)
            .Rows(0)("PlaceIncorporated") = IIf(PlaceIncorporated = 0, DBNull.Value, PlaceIncorporated)
            .Rows(0)("PlaceRegistration") = IIf(PlaceRegistration = 0, DBNull.Value, PlaceRegistration)
            .Rows(0)("MemorandumArticles") = IIf(MemorandumArticles = 0, DBNull.Value, MemorandumArticles)
            .Rows(0)("STaxRegistration") = IIf(STaxRegistration = 0, DBNull.Value, STaxRegistration)
            .Rows(0)("ExciseTaxRegistration") = IIf(ExciseTaxRegistration = 0, DBNull.Value, ExciseTaxRegistration)
            .Rows(0)("DateOfRegistration") = IIf(DateOfRegistration = 0, DBNull.Value, DateOfRegistration)
            .Rows(0)("EducationQualification") = IIf(EducationQualification = 0, DBNull.Value, EducationQualification)
            .Rows(0)("House") = IIf(House = 0, DBNull.Value, House)
            .Rows(0)("Vehicle") = IIf(Vehicle = 0, DBNull.Value, Vehicle)
            .Rows(0)("Salaried") = IIf(Salaried = 0, DBNull.Value, Salaried)
            .Rows(0)("MedicalInsurance") = IIf(MedicalInsurance = 0, DBNull.Value, MedicalInsurance)
            .Rows(0)("Car") = IIf(Car = 0, DBNull.Value, Car)
            .Rows(0)("TwoWheeler") = IIf(TwoWheeler = 0, DBNull.Value, TwoWheeler)
            .Rows(0)("CellOn") = IIf(CellOn = 0, DBNull.Value, CellOn)
            .Rows(0)("Computer") = IIf(Computer = 0, DBNull.Value, Computer)
            .Rows(0)("ForeignDetails") = IIf(ForeignDetails = 0, DBNull.Value, ForeignDetails)
            .Rows(0)("FroeignDet1") = IIf(FroeignDet1 = 0, DBNull.Value, FroeignDet1)
            .Rows(0)("FroeignDet2") = IIf(FroeignDet2 = 0, DBNull.Value, FroeignDet2)
            .Rows(0)("FroeignDet3") = IIf(FroeignDet3 = 0, DBNull.Value, FroeignDet3)
            .Rows(0)("FinancialDetails") = IIf(FinancialDetails = 0, DBNull.Value, FinancialDetails)
            ' Assets, Liabilities and Turnover are under the same rule. Once the row is written, a
            ' zero amount cannot be told apart from an unset one, since both end up null.
            .Rows(0)("Assets") = IIf(Assets = 0, DBNull.Value, Assets)
            .Rows(0)("Liabilities") = IIf(Liabilities = 0, DBNull.Value, Liabilities)
            .Rows(0)("Turnover") = IIf(Turnover = 0, DBNull.Value, Turnover)
            .Rows(0)("EmpOfficeAdd1") = IIf(EmpOfficeAdd1 = 0, DBNull.Value, EmpOfficeAdd1)
            .Rows(0)("EmpOfficeAdd2") = IIf(EmpOfficeAdd2 = 0, DBNull.Value, EmpOfficeAdd2)
            .Rows(0)("EmpOfficeAdd3") = IIf(EmpOfficeAdd3 = 0, DBNull.Value, EmpOfficeAdd3)
            .Rows(0)("EmpOfficeCity") = IIf(EmpOfficeCity = 0, DBNull.Value, EmpOfficeCity)
            .Rows(0)("EmpOfficePincode") = IIf(EmpOfficePincode = 0, DBNull.Value, EmpOfficePincode)
            .Rows(0)("GrandFather") = IIf(GrandFather = 0, DBNull.Value, GrandFather)
            .Rows(0)("MotherMaidenName") = IIf(MotherMaidenName = 0, DBNull.Value, MotherMaidenName)
            .Rows(0)("FirstName") = IIf(FirstName = 0, DBNull.Value, FirstName)
            .Rows(0)("MiddleName") = IIf(MiddleName = 0, DBNull.Value, MiddleName)
            .Rows(0)("LastName") = IIf(LastName = 0, DBNull.Value, LastName)
            .Rows(0)("FirstNameLocal") = IIf(FirstNameLocal = 0, DBNull.Value, FirstNameLocal)
            .Rows(0)("MiddleNameLocal") = IIf(MiddleNameLocal = 0, DBNull.Value, MiddleNameLocal)
            .Rows(0)("LastNameLocal") = IIf(LastNameLocal = 0, DBNull.Value, LastNameLocal)
            .Rows(0)("ResAdd1Local") = IIf(ResAdd1Local = 0, DBNull.Value, ResAdd1Local)
            .Rows(0)("ResAdd2Local") = IIf(ResAdd2Local = 0, DBNull.Value, ResAdd2Local)
            .Rows(0)("ResAdd3Local") = IIf(ResAdd3Local = 0, DBNull.Value, ResAdd3Local)
            .Rows(0)("ResCityLocal") = IIf(ResCityLocal = 0, DBNull.Value, ResCityLocal)
            .Rows(0)("FatherName") = IIf(FatherName = 0, DBNull.Value, FatherName)
            .Rows(0)("PlaceOfBrith") = IIf(PlaceOfBrith = 0, DBNull.Value, PlaceOfBrith)
            .Rows(0)("EmployerName") = IIf(EmployerName = 0, DBNull.Value, EmployerName)
            .Rows(0)("EmployerPosition") = IIf(EmployerPosition = 0, DBNull.Value, EmployerPosition)
            .Rows(0)("EmployerAdd1") = IIf(EmployerAdd1 = 0, DBNull.Value, EmployerAdd1)
            .Rows(0)("EmployerAdd2") = IIf(EmployerAdd2 = 0, DBNull.Value, EmployerAdd2)
            .Rows(0)("EmployerAdd3") = IIf(EmployerAdd3 = 0, DBNull.Value, EmployerAdd3)
            .Rows(0)("EmployerContactNo") = IIf(EmployerContactNo = 0, DBNull.Value, EmployerContactNo)
            .Rows(0)("RelatedtoBankStaff") = IIf(RelatedtoBankStaff = 0, DBNull.Value, RelatedtoBankStaff)
            .Rows(0)("StaffName") = IIf(StaffName = 0, DBNull.Value, StaffName)
            .Rows(0)("PanNoChangeTinNo") = IIf(PanNoChangeTinNo = 0, DBNull.Value, PanNoChangeTinNo)
            .Rows(0)("PrniciplePlaceOfOper") = IIf(PrniciplePlaceOfOper = 0, DBNull.Value, PrniciplePlaceOfOper)
            .Rows(0)("DocReceOfArticleifIncor") = IIf(DocReceOfArticleifIncor = 0, DBNull.Value, DocReceOfArticleifIncor)
            .Rows(0)("NatureOfBusiness") = IIf(NatureOfBusiness = 0, DBNull.Value, NatureOfBusiness)
            .Rows(0)("OwnerOfBusiness") = IIf(OwnerOfBusiness = 0, DBNull.Value, OwnerOfBusiness)
            .Rows(0)("OwnerShipType") = IIf(OwnerShipType = 0, DBNull.Value, OwnerShipType)
            .Rows(0)("BoardResoluAuthoOpenOfAc") = IIf(BoardResoluAuthoOpenOfAc = 0, DBNull.Value, BoardResoluAuthoOpenOfAc)
            .Rows(0)("LetterofRefeNoofMini") = IIf(LetterofRefeNoofMini = 0, DBNull.Value, LetterofRefeNoofMini)
            .Rows(0)("AuthoAgencyType") = IIf(AuthoAgencyType = 0, DBNull.Value, AuthoAgencyType)
            .Rows(0)("AuthoAgencyDate") = IIf(AuthoAgencyDate = 0, DBNull.Value, AuthoAgencyDate)
            .Rows(0)("AuthoAgencyNo") = IIf(AuthoAgencyNo = 0, DBNull.Value, AuthoAgencyNo)
            .Rows(0)("NomineesInfo") = IIf(NomineesInfo = 0, DBNull.Value, NomineesInfo)
            .Rows(0)("MultipleRemarks") = IIf(MultipleRemarks = 0, DBNull.Value, MultipleRemarks)
            .Rows(0)("SocietyDetails") = IIf(SocietyDetails = 0, DBNull.Value, SocietyDetails)
            .Rows(0)("SeniorCitizenMarkDate") = IIf(SeniorCitizenMarkDate = 0, DBNull.Value, SeniorCitizenMarkDate)
            .Rows(0)("SBTaxRatePattern") = IIf(SBTaxRatePattern = 0, DBNull.Value, SBTaxRatePattern)
            ' The band continues through status, sector and the ChmName and SecName blocks down to
            ' Nature. Each line is independent of the others, so the order of writes does not
            ' change the finished row, apart from how far the row gets when an exception stops the
            ' method.
            .Rows(0)("CustStatus") = IIf(CustStatus = 0, DBNull.Value, CustStatus)
            .Rows(0)("Purpose") = IIf(Purpose = 0, DBNull.Value, Purpose)
            .Rows(0)("Sector") = IIf(Sector = 0, DBNull.Value, Sector)
            .Rows(0)("CHealth") = IIf(CHealth = 0, DBNull.Value, CHealth)
            .Rows(0)("ChmName") = IIf(ChmName = 0, DBNull.Value, ChmName)
            .Rows(0)("ChmAdd1") = IIf(ChmAdd1 = 0, DBNull.Value, ChmAdd1)
            .Rows(0)("ChmAdd2") = IIf(ChmAdd2 = 0, DBNull.Value, ChmAdd2)
            .Rows(0)("ChmAdd3") = IIf(ChmAdd3 = 0, DBNull.Value, ChmAdd3)
            .Rows(0)("ChmCity") = IIf(ChmCity = 0, DBNull.Value, ChmCity)
            .Rows(0)("ChmPin") = IIf(ChmPin = 0, DBNull.Value, ChmPin)
            .Rows(0)("ChmFromDate") = IIf(ChmFromDate = 0, DBNull.Value, ChmFromDate)
            .Rows(0)("ChmToDate") = IIf(ChmToDate = 0, DBNull.Value, ChmToDate)
            .Rows(0)("SecName") = IIf(SecName = 0, DBNull.Value, SecName)
            .Rows(0)("SecAdd1") = IIf(SecAdd1 = 0, DBNull.Value, SecAdd1)
            .Rows(0)("SecAdd2") = IIf(SecAdd2 = 0, DBNull.Value, SecAdd2)
            .Rows(0)("SecAdd3") = IIf(SecAdd3 = 0, DBNull.Value, SecAdd3)
            .Rows(0)("SecCity") = IIf(SecCity = 0, DBNull.Value, SecCity)
            .Rows(0)("SecPin") = IIf(SecPin = 0, DBNull.Value, SecPin)
            .Rows(0)("SecFromDate") = IIf(SecFromDate = 0, DBNull.Value, SecFromDate)
            .Rows(0)("SecToDate") = IIf(SecToDate = 0, DBNull.Value, SecToDate)
            .Rows(0)("VisaNo") = IIf(VisaNo = 0, DBNull.Value, VisaNo)
            .Rows(0)("VisaCountry") = IIf(VisaCountry = 0, DBNull.Value, VisaCountry)
            .Rows(0)("VisaIsuueDate") = IIf(VisaIsuueDate = 0, DBNull.Value, VisaIsuueDate)
            .Rows(0)("VisaExpiryDate") = IIf(VisaExpiryDate = 0, DBNull.Value, VisaExpiryDate)
            .Rows(0)("VisaType") = IIf(VisaType = 0, DBNull.Value, VisaType)
            .Rows(0)("custhealth") = IIf(custhealth = 0, DBNull.Value, custhealth)
            .Rows(0)("COPMode") = IIf(COPMode = 0, DBNull.Value, COPMode)
            .Rows(0)("Term") = IIf(Term = 0, DBNull.Value, Term)
            .Rows(0)("LegalStatus") = IIf(LegalStatus = 0, DBNull.Value, LegalStatus)
            .Rows(0)("Period") = IIf(Period = 0, DBNull.Value, Period)
            .Rows(0)("Nature") = IIf(Nature = 0, DBNull.Value, Nature)
            ' Second band: here the zero branch of IIf yields 0 instead of DBNull.Value, so the
            ' zero test never produces a null. Example: RState = 0 stores 0, and RState = 7 stores
            ' 7. The only difference from direct assignment is that a zero arrives as the integer
            ' 0 returned by IIf, not as the value in its original type, and the column then
            ' converts it.
            .Rows(0)("RState") = IIf(RState = 0, 0, RState)
            .Rows(0)("CState") = IIf(CState = 0, 0, CState)
            .Rows(0)("Form60") = IIf(Form60 = 0, 0, Form60)
            .Rows(0)("Form61") = IIf(Form61 = 0, 0, Form61)
            ' The tab columns from GeneralTab through CustAddInfoTab, and GuardianTab further
            ' down, are in this band. A zero setting is therefore kept as 0 in the row, unlike the
            ' indicator columns of the first band, which become null.
            .Rows(0)("GeneralTab") = IIf(GeneralTab = 0, 0, GeneralTab)
            .Rows(0)("CorresTab") = IIf(CorresTab = 0, 0, CorresTab)
            .Rows(0)("OtherTab") = IIf(OtherTab = 0, 0, OtherTab)
            .Rows(0)("ContactDtlTab") = IIf(ContactDtlTab = 0, 0, ContactDtlTab)
            .Rows(0)("OtherFacilityTab") = IIf(OtherFacilityTab = 0, 0, OtherFacilityTab)
            .Rows(0)("KYCInfoTab") = IIf(KYCInfoTab = 0, 0, KYCInfoTab)
            .Rows(0)("CustAddInfoTab") = IIf(CustAddInfoTab = 0, 0, CustAddInfoTab)
            ' Citizen-id and guardian values, including dates such as CustCityzenIdDate and
            ' GuardianBirthDate, also use the zero-stays-zero form. A zero reaching any of these
            ' columns is written as 0, so each column must be able to accept that number.
            .Rows(0)("CustCityzenIdPlace") = IIf(CustCityzenIdPlace = 0, 0, CustCityzenIdPlace)
            .Rows(0)("CustCityzenIdDate") = IIf(CustCityzenIdDate = 0, 0, CustCityzenIdDate)
            .Rows(0)("CustCityzenIdExpireDate") = IIf(CustCityzenIdExpireDate = 0, 0, CustCityzenIdExpireDate)
            .Rows(0)("GuardianBirthDate") = IIf(GuardianBirthDate = 0, 0, GuardianBirthDate)
            .Rows(0)("GuardianPassportIssueDate") = IIf(GuardianPassportIssueDate = 0, 0, GuardianPassportIssueDate)
            .Rows(0)("GuardianCityZenIssueDate") = IIf(GuardianCityZenIssueDate = 0, 0, GuardianCityZenIssueDate)
            .Rows(0)("GuardianCityZenExpireDate") = IIf(GuardianCityZenExpireDate = 0, 0, GuardianCityZenExpireDate)
            .Rows(0)("GuardianPassportExpireDate") = IIf(GuardianPassportExpireDate = 0, 0, GuardianPassportExpireDate)
            ' Text-looking guardian columns such as GuardianName go through the same comparison
            ' with 0. When it matches, 0 is written; otherwise the value is copied unchanged.
            .Rows(0)("GuardianName") = IIf(GuardianName = 0, 0, GuardianName)
            .Rows(0)("GuardianAdd1") = IIf(GuardianAdd1 = 0, 0, GuardianAdd1)
            .Rows(0)("GuardianAdd2") = IIf(GuardianAdd2 = 0, 0, GuardianAdd2)
            .Rows(0)("GuardianAdd3") = IIf(GuardianAdd3 = 0, 0, GuardianAdd3)
            .Rows(0)("GuardianPassportNo") = IIf(GuardianPassportNo = 0, 0, GuardianPassportNo)
            .Rows(0)("GuardianCityzenId") = IIf(GuardianCityzenId = 0, 0, GuardianCityzenId)
            .Rows(0)("GuardianCellPhone") = IIf(GuardianCellPhone = 0, 0, GuardianCellPhone)
            .Rows(0)("GuardianCityIssuePlace") = IIf(GuardianCityIssuePlace = 0, 0, GuardianCityIssuePlace)
            .Rows(0)("GuardianRelationShipMinior") = IIf(GuardianRelationShipMinior = 0, 0, GuardianRelationShipMinior)
            .Rows(0)("GuardianPassportIssuePlace") = IIf(GuardianPassportIssuePlace = 0, 0, GuardianPassportIssuePlace)
            .Rows(0)("GuardianTab") = IIf(GuardianTab = 0, 0, GuardianTab)
            ' ChairmanNm and SecretaryNm close the second band. They are separate columns from
            ' ChmName and SecName in the first band, which follow the zero-to-null rule.
            .Rows(0)("ChairmanNm") = IIf(ChairmanNm = 0, 0, ChairmanNm)
            .Rows(0)("SecretaryNm") = IIf(SecretaryNm = 0, 0, SecretaryNm)
            ' Third band: these columns receive their values directly with no zero test, so 0 is
            ' written as 0 and nothing is turned into null. RegistrationAuthority alone is read
            ' from mvarRegistrationAuthority rather than from a name without that prefix. Whatever
            ' that member holds at call time is what lands in the row.
            .Rows(0)("RegistrationAuthority") = mvarRegistrationAuthority
            ' The four expected-remittance columns take their country and purpose values as they
            ' are. No default is substituted when a value is empty or zero.
            .Rows(0)("ExpectedRemitFromCountry") = ExpectedRemitFromCountry
            .Rows(0)("ExpectedRemitFromPurpose") = ExpectedRemitFromPurpose
            .Rows(0)("ExpectedRemitToCountry") = ExpectedRemitToCountry
            .Rows(0)("ExpectedRemitToPurpose") = ExpectedRemitToPurpose
            ' EmploymentYears, FinancialDocuments and RetirementDate are copied straight across,
            ' so a zero or empty value is stored as such. A value the column cannot convert to its
            ' own type makes the assignment throw, leaving the earlier columns already written.
            .Rows(0)("EmploymentYears") = EmploymentYears
            .Rows(0)("FinancialDocuments") = FinancialDocuments
            .Rows(0)("RetirementDate") = RetirementDate
            ' Landmark, PerLandmark and OfficeLandmark are three independent columns, each filled
            ' from its own value with no test.
            .Rows(0)("Landmark") = Landmark
            .Rows(0)("PerLandmark") = PerLandmark
            .Rows(0)("OfficeLandmark") = OfficeLandmark
            .Rows(0)("ReferenceBy") = ReferenceBy
            .Rows(0)("EmployedIn") = EmployedIn
            ' The three Taz_ columns are filled as they stand from the values of the same names.
            .Rows(0)("Taz_pagenumber") = Taz_pagenumber
            .Rows(0)("Taz_volumenumber") = Taz_volumenumber
            .Rows(0)("Taz_recordnumber") = Taz_recordnumber
            ' IBAN, CommunicationLanguage and AdharCardNo end the method with plain copies. Adding
            ' a new column to this routine means choosing one of the three bands, since that
            ' choice decides whether a zero becomes null, stays 0, or is stored untested.
            .Rows(0)("IBAN") = IBAN
            .Rows(0)("CommunicationLanguage") = CommunicationLanguage
            .Rows(0)("AdharCardNo") = AdharCardNo
        End With
    End Sub
End Class
