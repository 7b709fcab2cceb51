' Copies the customer default values held in this object's properties into the first row of the
' rsMain data table, with one column for each property. Each string property that is empty becomes
' DBNull, each property compared with zero becomes DBNull when it is zero, and each date property
' is passed through GetDateForDB. FillRs only reads the object's properties and only writes to
' rsMain. The table therefore has to hold at least one row with the expected columns before FillRs
' runs. Any property changed after FillRs returns is not reflected in the row until FillRs runs
' again.
Imports System
Imports System.Transactions

Imports iCBSBusiness
Imports Solroza.Banking.CBS.Utils
Imports Solroza.Banking.CBS.Utils.iCBSCusEnums
Imports Solroza.Banking.CBS.Utils.iCBSBankEnums
Imports Solroza.Banking.CBS.Utils.iCBSGenEnums
Imports Solroza.Banking.CBS.Utils.iCBSCommEnums
Imports Solroza.Banking.CBS.Utils.iCBSACSEnums


Partial Public Class bCustomerDefaultValues
    Inherits BusinessCommon
#Region "Member Varaibles"

#End Region

#Region "Methods"

#Region "Form Control Methods"


#End Region

#Region "Room Methods"
    ''' <summary>
    ''' Fill Data Table With the Class Object Values.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FillRs()
        ' Every value goes into the first row only, and other rows are left untouched. rsMain must
        ' already hold at least one row, or Rows(0) throws IndexOutOfRangeException. Each column
        ' named here must exist in the table, or the Item indexer throws ArgumentException.
        With rsMain
            ' For numeric fields, 0 means "not set" and is saved as null. For example,
            ' CustBaseType = 0 stores DBNull, while CustBaseType = 2 stores 2. A real value of 0
            ' therefore can never be saved through this method.
            .Rows(0).Item("CustBaseType") = IIf(CustBaseType = 0, DBNull.Value, CustBaseType)
            ' In Visual Basic, comparing Nothing with "" gives True, so a string left as Nothing
            ' is stored as null, the same as an empty one. A string of spaces is not empty and is
            ' stored as is. IIf evaluates both of its arguments before choosing one, so any
            ' property getter here runs whichever branch is taken.
            .Rows(0).Item("Title") = IIf(Title = "", DBNull.Value, Title)
            ' Name and ShortName are written independently, and ShortName is never derived from
            ' Name. For example, Name = "abc" with ShortName = "" stores "abc" in Name and DBNull
            ' in ShortName.
            .Rows(0).Item("Name") = IIf(Name = "", DBNull.Value, Name)
            .Rows(0).Item("ShortName") = IIf(ShortName = "", DBNull.Value, ShortName)
            ' Dates go through GetDateForDB instead of the IIf check, so any rule for blank dates
            ' is applied there, not in this method.
            .Rows(0).Item("BirthDate") = GetDateForDB(BirthDate)
            ' Each date column receives whatever GetDateForDB returns for its own property. The
            ' column's data type must accept that value, or the assignment throws.
            .Rows(0).Item("AnniversaryDate") = GetDateForDB(AnniversaryDate)
            ' Sex is compared with "", so it is a text value here. A code such as "M" is stored
            ' exactly as given, and only an empty value becomes null.
            .Rows(0).Item("Sex") = IIf(Sex = "", DBNull.Value, Sex)
            ' The three residential address parts go to separate columns with no shifting.
            ' ResAddress1 = "" with ResAddress2 = "x" stores null followed by "x", not "x" in the
            ' first column.
            .Rows(0).Item("ResAddress1") = IIf(ResAddress1 = "", DBNull.Value, ResAddress1)
            .Rows(0).Item("ResAddress2") = IIf(ResAddress2 = "", DBNull.Value, ResAddress2)
            .Rows(0).Item("ResAddress3") = IIf(ResAddress3 = "", DBNull.Value, ResAddress3)
            ' ResPin is compared with "", so it is kept as text and leading zeros survive. For
            ' example, "004500" is stored as "004500".
            .Rows(0).Item("ResPin") = IIf(ResPin = "", DBNull.Value, ResPin)
            .Rows(0).Item("ResPhone1") = IIf(ResPhone1 = "", DBNull.Value, ResPhone1)
            .Rows(0).Item("ResPhone2") = IIf(ResPhone2 = "", DBNull.Value, ResPhone2)
            .Rows(0).Item("ResFax") = IIf(ResFax = "", DBNull.Value, ResFax)
            .Rows(0).Item("Office") = IIf(Office = "", DBNull.Value, Office)
            .Rows(0).Item("Designation") = IIf(Designation = "", DBNull.Value, Designation)
            .Rows(0).Item("OfficeAddress1") = IIf(OfficeAddress1 = "", DBNull.Value, OfficeAddress1)
            .Rows(0).Item("OfficeAddress2") = IIf(OfficeAddress2 = "", DBNull.Value, OfficeAddress2)
            .Rows(0).Item("OfficeAddress3") = IIf(OfficeAddress3 = "", DBNull.Value, OfficeAddress3)
            .Rows(0).Item("OffPin") = IIf(OffPin = "", DBNull.Value, OffPin)
            .Rows(0).Item("OffPhone1") = IIf(OffPhone1 = "", DBNull.Value, OffPhone1)
            .Rows(0).Item("OffPhone2") = IIf(OffPhone2 = "", DBNull.Value, OffPhone2)
            .Rows(0).Item("OffFax") = IIf(OffFax = "", DBNull.Value, OffFax)
            ' Email text is not checked for format here. Any non-empty value is written, including
            ' a single space.
            .Rows(0).Item("EmailID") = IIf(EmailID = "", DBNull.Value, EmailID)
            .Rows(0).Item("Web") = IIf(Web = "", DBNull.Value, Web)
            .Rows(0).Item("CellPhone") = IIf(CellPhone = "", DBNull.Value, CellPhone)
            ' Membertype is tested against "", unlike the code fields further down that are tested
            ' against 0. A text value "0" is therefore stored as "0", not as null.
            .Rows(0).Item("Membertype") = IIf(Membertype = "", DBNull.Value, Membertype)
            ' PAN and BSRCode are stored without trimming or case change, so "abc" stays lowercase
            ' in the column.
            .Rows(0).Item("PAN") = IIf(PAN = "", DBNull.Value, PAN)
            .Rows(0).Item("BSRCode") = IIf(BSRCode = "", DBNull.Value, BSRCode)
            ' Code fields such as Category, Country and Constitution treat 0 as "none". If a code
            ' list uses 0 as a real entry, that entry is saved as null.
            .Rows(0).Item("Category") = IIf(Category = 0, DBNull.Value, Category)
            ' Country is a numeric code here, while the ExpectedRemit country fields below are
            ' text. The two kinds of country value follow different empty rules.
            .Rows(0).Item("Country") = IIf(Country = 0, DBNull.Value, Country)
            .Rows(0).Item("Constitution") = IIf(Constitution = 0, DBNull.Value, Constitution)
            .Rows(0).Item("Classification") = IIf(Classification = 0, DBNull.Value, Classification)
            .Rows(0).Item("Occupation") = IIf(Occupation = 0, DBNull.Value, Occupation)
            .Rows(0).Item("Location") = IIf(Location = 0, DBNull.Value, Location)
            ' Yes/no style fields such as Minor and Staff are stored only when nonzero. A flag
            ' left at 0 reads back as null, so code reading these columns has to treat null and 0
            ' as the same.
            .Rows(0).Item("Minor") = IIf(Minor = 0, DBNull.Value, Minor)
            .Rows(0).Item("Staff") = IIf(Staff = 0, DBNull.Value, Staff)
            ' ITCode is compared with 0, so only a zero value becomes null. Every other number,
            ' negative ones included, is written as given.
            .Rows(0).Item("ITCode") = IIf(ITCode = 0, DBNull.Value, ITCode)
            .Rows(0).Item("PassportNumber") = IIf(PassportNumber = "", DBNull.Value, PassportNumber)
            ' The passport issue and expiry dates are written independently. No check here
            ' compares the two, so an expiry earlier than the issue date is written as given.
            .Rows(0).Item("PassportIssueDate") = GetDateForDB(PassportIssueDate)
            .Rows(0).Item("PassportExpiryDate") = GetDateForDB(PassportExpiryDate)
            .Rows(0).Item("PassportIssuePlace") = IIf(PassportIssuePlace = "", DBNull.Value, PassportIssuePlace)
            .Rows(0).Item("ContactPerson") = IIf(ContactPerson = "", DBNull.Value, ContactPerson)
            .Rows(0).Item("ContactAddress1") = IIf(ContactAddress1 = "", DBNull.Value, ContactAddress1)
            .Rows(0).Item("ContactAddress2") = IIf(ContactAddress2 = "", DBNull.Value, ContactAddress2)
            .Rows(0).Item("ContactAddress3") = IIf(ContactAddress3 = "", DBNull.Value, ContactAddress3)
            .Rows(0).Item("ContactCity") = IIf(ContactCity = "", DBNull.Value, ContactCity)
            .Rows(0).Item("ContactPin") = IIf(ContactPin = "", DBNull.Value, ContactPin)
            .Rows(0).Item("ContactPhoneNo") = IIf(ContactPhoneNo = "", DBNull.Value, ContactPhoneNo)
            .Rows(0).Item("VIP") = IIf(VIP = 0, DBNull.Value, VIP)
            ' EnqTerminalAllowed is a numeric flag and EnqTerminalPassword is text. Each is mapped
            ' on its own, so the password column can hold a value while the flag column is null.
            .Rows(0).Item("EnqTerminalAllowed") = IIf(EnqTerminalAllowed = 0, DBNull.Value, EnqTerminalAllowed)
            .Rows(0).Item("EnqTerminalPassword") = IIf(EnqTerminalPassword = "", DBNull.Value, EnqTerminalPassword)
            ' Each channel flag is mapped separately. A channel left at 0 ends up as null in its
            ' column, not as a stored 0.
            .Rows(0).Item("TeleBankingAllowed") = IIf(TeleBankingAllowed = 0, DBNull.Value, TeleBankingAllowed)
            .Rows(0).Item("EBankAllowed") = IIf(EBankAllowed = 0, DBNull.Value, EBankAllowed)
            .Rows(0).Item("ATMAllowed") = IIf(ATMAllowed = 0, DBNull.Value, ATMAllowed)
            .Rows(0).Item("WAPAllowed") = IIf(WAPAllowed = 0, DBNull.Value, WAPAllowed)
            .Rows(0).Item("EmailAllowed") = IIf(EmailAllowed = 0, DBNull.Value, EmailAllowed)
            .Rows(0).Item("RATAllowed") = IIf(RATAllowed = 0, DBNull.Value, RATAllowed)
            .Rows(0).Item("CreditCardAllowed") = IIf(CreditCardAllowed = 0, DBNull.Value, CreditCardAllowed)
            ' CreditCardType, CreditCardIssueBy and CreditCardExpiryDate are filled from three
            ' separate properties. None of them depends on CreditCardAllowed having been set.
            .Rows(0).Item("CreditCardType") = IIf(CreditCardType = 0, DBNull.Value, CreditCardType)
            .Rows(0).Item("CreditCardIssueBy") = IIf(CreditCardIssueBy = "", DBNull.Value, CreditCardIssueBy)
            .Rows(0).Item("CreditCardExpiryDate") = GetDateForDB(CreditCardExpiryDate)
            ' EmpID is text, so an ID such as "0" is stored as "0" and only an empty ID becomes
            ' null.
            .Rows(0).Item("EmpID") = IIf(EmpID = "", DBNull.Value, EmpID)
            .Rows(0).Item("RegistrationNo") = IIf(RegistrationNo = "", DBNull.Value, RegistrationNo)
            .Rows(0).Item("RegistrationDate") = GetDateForDB(RegistrationDate)
            ' CreditGrade and CapAdqCode are text values. Only an empty string becomes null, and a
            ' grade of "0" is kept.
            .Rows(0).Item("CreditGrade") = IIf(CreditGrade = "", DBNull.Value, CreditGrade)
            .Rows(0).Item("CapAdqCode") = IIf(CapAdqCode = "", DBNull.Value, CapAdqCode)
            ' A GuardianCustNo of 0 stores null, so no guardian customer number is written.
            .Rows(0).Item("GuardianCustNo") = IIf(GuardianCustNo = 0, DBNull.Value, GuardianCustNo)
            ' MemberNo is compared with "", so it is held as text. MemberNo = "0" stores "0",
            ' whereas a numeric field holding 0 would store null.
            .Rows(0).Item("MemberNo") = IIf(MemberNo = "", DBNull.Value, MemberNo)
            .Rows(0).Item("LicenceNo") = IIf(LicenceNo = "", DBNull.Value, LicenceNo)
            .Rows(0).Item("IdentityNo") = IIf(IdentityNo = "", DBNull.Value, IdentityNo)
            ' TDS and TDSReason are mapped independently. A reason can be stored while TDS is
            ' null, and the reverse can also happen.
            .Rows(0).Item("TDS") = IIf(TDS = 0, DBNull.Value, TDS)
            .Rows(0).Item("TDSReason") = IIf(TDSReason = "", DBNull.Value, TDSReason)
            ' StatementInd and StatementFrq each become null on their own zero. An indicator of 1
            ' with a frequency of 0 stores 1 and null.
            .Rows(0).Item("StatementInd") = IIf(StatementInd = 0, DBNull.Value, StatementInd)
            .Rows(0).Item("StatementFrq") = IIf(StatementFrq = 0, DBNull.Value, StatementFrq)
            .Rows(0).Item("CorrEmail") = IIf(CorrEmail = "", DBNull.Value, CorrEmail)
            ' Amounts follow the same rule: a zero total is stored as null, not as 0. For example,
            ' TotalValueOfShares = 0 stores DBNull, and 1500 stores 1500.
            .Rows(0).Item("TotalValueOfShares") = IIf(TotalValueOfShares = 0, DBNull.Value, TotalValueOfShares)
            ' CustomerRemarks is free text, and any non-empty value is written whole with no
            ' length check here. A value longer than the column's MaxLength, where one is set,
            ' throws on assignment.
            .Rows(0).Item("CustomerRemarks") = IIf(CustomerRemarks = "", DBNull.Value, CustomerRemarks)
            .Rows(0).Item("Religion") = IIf(Religion = 0, DBNull.Value, Religion)
            .Rows(0).Item("Caste") = IIf(Caste = 0, DBNull.Value, Caste)
            ' ResCityCode and CorrCityCode are numeric codes, while ContactCity is text. Each
            ' follows the empty rule of its own type.
            .Rows(0).Item("ResCityCode") = IIf(ResCityCode = 0, DBNull.Value, ResCityCode)
            .Rows(0).Item("CorrCityCode") = IIf(CorrCityCode = 0, DBNull.Value, CorrCityCode)
            ' The three code fields here are text, so they keep any leading zeros, and only an
            ' empty value becomes null.
            .Rows(0).Item("ExRBICode") = IIf(ExRBICode = "", DBNull.Value, ExRBICode)
            .Rows(0).Item("ImRBICode") = IIf(ImRBICode = "", DBNull.Value, ImRBICode)
            .Rows(0).Item("ExpImpCode") = IIf(ExpImpCode = "", DBNull.Value, ExpImpCode)
            .Rows(0).Item("PrefIBUserID") = IIf(PrefIBUserID = "", DBNull.Value, PrefIBUserID)
            ' Provider1 and Provider2 are numeric and written independently. Provider2 can be
            ' stored while Provider1 is null.
            .Rows(0).Item("Provider1") = IIf(Provider1 = 0, DBNull.Value, Provider1)
            .Rows(0).Item("Provider2") = IIf(Provider2 = 0, DBNull.Value, Provider2)
            ' CellNo1 and CellNo2 are checked against 0, while CellPhone is checked against "".
            ' The two kinds of phone field therefore follow different empty rules, and changing a
            ' property's type means changing its check as well.
            .Rows(0).Item("CellNo1") = IIf(CellNo1 = 0, DBNull.Value, CellNo1)
            .Rows(0).Item("CellNo2") = IIf(CellNo2 = 0, DBNull.Value, CellNo2)
            ' Marital and RelationMinor are numeric codes, so a code value of 0 cannot be saved
            ' through this method and reads back as null.
            .Rows(0).Item("ManageBy") = IIf(ManageBy = 0, DBNull.Value, ManageBy)
            .Rows(0).Item("Marital") = IIf(Marital = 0, DBNull.Value, Marital)
            .Rows(0).Item("RelationMinor") = IIf(RelationMinor = 0, DBNull.Value, RelationMinor)
            ' An AnnualIncome of 0 is saved as null, so a declared zero income cannot be told
            ' apart from an income that was never entered.
            .Rows(0).Item("AnnualIncome") = IIf(AnnualIncome = 0, DBNull.Value, AnnualIncome)
            ' ElectroCard and CitizenId are stored as text. An identifier such as "000123" keeps
            ' its leading zeros.
            .Rows(0).Item("ElectroCard") = IIf(ElectroCard = "", DBNull.Value, ElectroCard)
            .Rows(0).Item("CitizenId") = IIf(CitizenId = "", DBNull.Value, CitizenId)
            .Rows(0).Item("FirmBranch") = IIf(FirmBranch = "", DBNull.Value, FirmBranch)
            .Rows(0).Item("PlaceIncorporated") = IIf(PlaceIncorporated = "", DBNull.Value, PlaceIncorporated)
            .Rows(0).Item("PlaceRegistration") = IIf(PlaceRegistration = "", DBNull.Value, PlaceRegistration)
            ' MemorandumArticles is compared with 0, unlike the registration strings around it.
            ' Only a zero value becomes null.
            .Rows(0).Item("MemorandumArticles") = IIf(MemorandumArticles = 0, DBNull.Value, MemorandumArticles)
            .Rows(0).Item("STaxRegistration") = IIf(STaxRegistration = "", DBNull.Value, STaxRegistration)
            .Rows(0).Item("ExciseTaxRegistration") = IIf(ExciseTaxRegistration = "", DBNull.Value, ExciseTaxRegistration)
            ' DateOfRegistration and RegistrationDate are two separate columns, each filled from
            ' its own property. Setting one leaves the other as GetDateForDB returns for its own
            ' value.
            .Rows(0).Item("DateOfRegistration") = GetDateForDB(DateOfRegistration)
            .Rows(0).Item("EducationQualification") = IIf(EducationQualification = 0, DBNull.Value, EducationQualification)
            ' The asset and possession fields from House through Computer are independent numeric
            ' values. Each is null when 0 and stored as given otherwise.
            .Rows(0).Item("House") = IIf(House = 0, DBNull.Value, House)
            .Rows(0).Item("Vehicle") = IIf(Vehicle = 0, DBNull.Value, Vehicle)
            .Rows(0).Item("Salaried") = IIf(Salaried = 0, DBNull.Value, Salaried)
            .Rows(0).Item("MedicalInsurance") = IIf(MedicalInsurance = 0, DBNull.Value, MedicalInsurance)
            .Rows(0).Item("Car") = IIf(Car = 0, DBNull.Value, Car)
            .Rows(0).Item("TwoWheeler") = IIf(TwoWheeler = 0, DBNull.Value, TwoWheeler)
            .Rows(0).Item("CellOn") = IIf(CellOn = 0, DBNull.Value, CellOn)
            .Rows(0).Item("Computer") = IIf(Computer = 0, DBNull.Value, Computer)
            .Rows(0).Item("ForeignDetails") = IIf(ForeignDetails = 0, DBNull.Value, ForeignDetails)
            ' The column names are spelled FroeignDet to match the table. Changing the spelling in
            ' this string without changing the column makes the Item lookup fail.
            .Rows(0).Item("FroeignDet1") = IIf(FroeignDet1 = "", DBNull.Value, FroeignDet1)
            .Rows(0).Item("FroeignDet2") = IIf(FroeignDet2 = "", DBNull.Value, FroeignDet2)
            .Rows(0).Item("FroeignDet3") = IIf(FroeignDet3 = "", DBNull.Value, FroeignDet3)
            ' Only 0 is turned into null for these amounts, so a negative figure such as -500 for
            ' Liabilities is stored as -500.
            .Rows(0).Item("FinancialDetails") = IIf(FinancialDetails = 0, DBNull.Value, FinancialDetails)
            .Rows(0).Item("Assets") = IIf(Assets = 0, DBNull.Value, Assets)
            .Rows(0).Item("Liabilities") = IIf(Liabilities = 0, DBNull.Value, Liabilities)
            .Rows(0).Item("Turnover") = IIf(Turnover = 0, DBNull.Value, Turnover)
            .Rows(0).Item("EmpOfficeAdd1") = IIf(EmpOfficeAdd1 = "", DBNull.Value, EmpOfficeAdd1)
            .Rows(0).Item("EmpOfficeAdd2") = IIf(EmpOfficeAdd2 = "", DBNull.Value, EmpOfficeAdd2)
            .Rows(0).Item("EmpOfficeAdd3") = IIf(EmpOfficeAdd3 = "", DBNull.Value, EmpOfficeAdd3)
            ' EmpOfficeCity is numeric, unlike the three EmpOfficeAdd text parts before it. A city
            ' code of 0 therefore stores null.
            .Rows(0).Item("EmpOfficeCity") = IIf(EmpOfficeCity = 0, DBNull.Value, EmpOfficeCity)
            ' EmpOfficePincode is checked against 0, whereas ResPin, OffPin and ContactPin are
            ' checked against "". Each check has to match the type of its own property.
            .Rows(0).Item("EmpOfficePincode") = IIf(EmpOfficePincode = 0, DBNull.Value, EmpOfficePincode)
            .Rows(0).Item("GrandFather") = IIf(GrandFather = "", DBNull.Value, GrandFather)
            ' The split name parts are written alongside Name and are not combined into it.
            ' FirstName = "A", LastName = "B" with Name = "" stores "A", "B" and a null Name.
            .Rows(0).Item("FirstName") = IIf(FirstName = "", DBNull.Value, FirstName)
            .Rows(0).Item("MiddleName") = IIf(MiddleName = "", DBNull.Value, MiddleName)
            .Rows(0).Item("LastName") = IIf(LastName = "", DBNull.Value, LastName)
            ' The Local name and address fields are separate text columns from the ordinary ones.
            ' Each is mapped on its own, so either form can be stored without the other.
            .Rows(0).Item("FirstNameLocal") = IIf(FirstNameLocal = "", DBNull.Value, FirstNameLocal)
            .Rows(0).Item("MiddleNameLocal") = IIf(MiddleNameLocal = "", DBNull.Value, MiddleNameLocal)
            .Rows(0).Item("LastNameLocal") = IIf(LastNameLocal = "", DBNull.Value, LastNameLocal)
            .Rows(0).Item("ResAdd1Local") = IIf(ResAdd1Local = "", DBNull.Value, ResAdd1Local)
            .Rows(0).Item("ResAdd2Local") = IIf(ResAdd2Local = "", DBNull.Value, ResAdd2Local)
            .Rows(0).Item("ResAdd3Local") = IIf(ResAdd3Local = "", DBNull.Value, ResAdd3Local)
            .Rows(0).Item("ResCityLocal") = IIf(ResCityLocal = "", DBNull.Value, ResCityLocal)
            .Rows(0).Item("FatherName") = IIf(FatherName = "", DBNull.Value, FatherName)
            ' The column name PlaceOfBrith is spelled this way to match the table and must stay
            ' identical to the table's column.
            .Rows(0).Item("PlaceOfBrith") = IIf(PlaceOfBrith = "", DBNull.Value, PlaceOfBrith)
            .Rows(0).Item("EmployerName") = IIf(EmployerName = "", DBNull.Value, EmployerName)
            .Rows(0).Item("EmployerPosition") = IIf(EmployerPosition = "", DBNull.Value, EmployerPosition)
            .Rows(0).Item("EmployerAdd1") = IIf(EmployerAdd1 = "", DBNull.Value, EmployerAdd1)
            .Rows(0).Item("EmployerAdd2") = IIf(EmployerAdd2 = "", DBNull.Value, EmployerAdd2)
            .Rows(0).Item("EmployerAdd3") = IIf(EmployerAdd3 = "", DBNull.Value, EmployerAdd3)
            .Rows(0).Item("EmployerContactNo") = IIf(EmployerContactNo = "", DBNull.Value, EmployerContactNo)
            ' RelatedtoBankStaff is a numeric flag and StaffName is text. StaffName is stored
            ' whenever it is non-empty, even when the flag is 0 and stored as null.
            .Rows(0).Item("RelatedtoBankStaff") = IIf(RelatedtoBankStaff = 0, DBNull.Value, RelatedtoBankStaff)
            .Rows(0).Item("StaffName") = IIf(StaffName = "", DBNull.Value, StaffName)
            .Rows(0).Item("PanNoChangeTinNo") = IIf(PanNoChangeTinNo = "", DBNull.Value, PanNoChangeTinNo)
            .Rows(0).Item("PrniciplePlaceOfOper") = IIf(PrniciplePlaceOfOper = "", DBNull.Value, PrniciplePlaceOfOper)
            ' DocReceOfArticleifIncor and BoardResoluAuthoOpenOfAc are numeric, while the business
            ' description fields between them are text. Each uses the empty rule of its own type.
            .Rows(0).Item("DocReceOfArticleifIncor") = IIf(DocReceOfArticleifIncor = 0, DBNull.Value, DocReceOfArticleifIncor)
            .Rows(0).Item("NatureOfBusiness") = IIf(NatureOfBusiness = "", DBNull.Value, NatureOfBusiness)
            .Rows(0).Item("OwnerOfBusiness") = IIf(OwnerOfBusiness = "", DBNull.Value, OwnerOfBusiness)
            .Rows(0).Item("OwnerShipType") = IIf(OwnerShipType = "", DBNull.Value, OwnerShipType)
            .Rows(0).Item("BoardResoluAuthoOpenOfAc") = IIf(BoardResoluAuthoOpenOfAc = 0, DBNull.Value, BoardResoluAuthoOpenOfAc)
            .Rows(0).Item("LetterofRefeNoofMini") = IIf(LetterofRefeNoofMini = "", DBNull.Value, LetterofRefeNoofMini)
            .Rows(0).Item("AuthoAgencyType") = IIf(AuthoAgencyType = "", DBNull.Value, AuthoAgencyType)
            ' AuthoAgencyDate goes through GetDateForDB, while AuthoAgencyType and AuthoAgencyNo
            ' are text. Any of the three can be stored without the others.
            .Rows(0).Item("AuthoAgencyDate") = GetDateForDB(AuthoAgencyDate)
            .Rows(0).Item("AuthoAgencyNo") = IIf(AuthoAgencyNo = "", DBNull.Value, AuthoAgencyNo)
            ' NomineesInfo, MultipleRemarks and SocietyDetails each store a single numeric value
            ' in this row. Zero becomes null.
            .Rows(0).Item("NomineesInfo") = IIf(NomineesInfo = 0, DBNull.Value, NomineesInfo)
            .Rows(0).Item("MultipleRemarks") = IIf(MultipleRemarks = 0, DBNull.Value, MultipleRemarks)
            .Rows(0).Item("SocietyDetails") = IIf(SocietyDetails = 0, DBNull.Value, SocietyDetails)
            .Rows(0).Item("SeniorCitizenMarkDate") = GetDateForDB(SeniorCitizenMarkDate)
            .Rows(0).Item("SBTaxRatePattern") = IIf(SBTaxRatePattern = 0, DBNull.Value, SBTaxRatePattern)
            ' CustStatus is compared with 0, so a status whose code is 0 is stored as null and
            ' reads back the same as an unset status.
            .Rows(0).Item("CustStatus") = IIf(CustStatus = 0, DBNull.Value, CustStatus)
            .Rows(0).Item("Purpose") = IIf(Purpose = 0, DBNull.Value, Purpose)
            .Rows(0).Item("Sector") = IIf(Sector = 0, DBNull.Value, Sector)
            .Rows(0).Item("CHealth") = IIf(CHealth = 0, DBNull.Value, CHealth)
            ' The Chm and Sec groups have the same layout: a name, three address parts and a city
            ' as text, a numeric pin, and from and to dates. Each field in a group is mapped
            ' independently.
            .Rows(0).Item("ChmName") = IIf(ChmName = "", DBNull.Value, ChmName)
            .Rows(0).Item("ChmAdd1") = IIf(ChmAdd1 = "", DBNull.Value, ChmAdd1)
            .Rows(0).Item("ChmAdd2") = IIf(ChmAdd2 = "", DBNull.Value, ChmAdd2)
            .Rows(0).Item("ChmAdd3") = IIf(ChmAdd3 = "", DBNull.Value, ChmAdd3)
            .Rows(0).Item("ChmCity") = IIf(ChmCity = "", DBNull.Value, ChmCity)
            ' ChmPin and SecPin are numeric like EmpOfficePincode, so only 0 becomes null. Any
            ' other number is stored as given.
            .Rows(0).Item("ChmPin") = IIf(ChmPin = 0, DBNull.Value, ChmPin)
            ' ChmFromDate and ChmToDate are converted separately, with no check here that the from
            ' date precedes the to date. The same holds for SecFromDate and SecToDate.
            .Rows(0).Item("ChmFromDate") = GetDateForDB(ChmFromDate)
            .Rows(0).Item("ChmToDate") = GetDateForDB(ChmToDate)
            .Rows(0).Item("SecName") = IIf(SecName = "", DBNull.Value, SecName)
            .Rows(0).Item("SecAdd1") = IIf(SecAdd1 = "", DBNull.Value, SecAdd1)
            .Rows(0).Item("SecAdd2") = IIf(SecAdd2 = "", DBNull.Value, SecAdd2)
            .Rows(0).Item("SecAdd3") = IIf(SecAdd3 = "", DBNull.Value, SecAdd3)
            .Rows(0).Item("SecCity") = IIf(SecCity = "", DBNull.Value, SecCity)
            .Rows(0).Item("SecPin") = IIf(SecPin = 0, DBNull.Value, SecPin)
            .Rows(0).Item("SecFromDate") = GetDateForDB(SecFromDate)
            .Rows(0).Item("SecToDate") = GetDateForDB(SecToDate)
            ' The Visa fields are text except the two dates. VisaCountry is text here, unlike the
            ' numeric Country code.
            .Rows(0).Item("VisaNo") = IIf(VisaNo = "", DBNull.Value, VisaNo)
            .Rows(0).Item("VisaCountry") = IIf(VisaCountry = "", DBNull.Value, VisaCountry)
            .Rows(0).Item("VisaIsuueDate") = GetDateForDB(VisaIsuueDate)
            .Rows(0).Item("VisaExpiryDate") = GetDateForDB(VisaExpiryDate)
            .Rows(0).Item("VisaType") = IIf(VisaType = "", DBNull.Value, VisaType)
            ' custhealth and CHealth are separate properties written to separate columns. Each one
            ' is mapped to null on its own zero.
            .Rows(0).Item("custhealth") = IIf(custhealth = 0, DBNull.Value, custhealth)
            ' COPMode, Term, Period and Nature are numeric codes. A value of 0 in any of them is
            ' stored as null.
            .Rows(0).Item("COPMode") = IIf(COPMode = 0, DBNull.Value, COPMode)
            .Rows(0).Item("Term") = IIf(Term = 0, DBNull.Value, Term)
            .Rows(0).Item("LegalStatus") = IIf(LegalStatus = 0, DBNull.Value, LegalStatus)
            .Rows(0).Item("Period") = IIf(Period = 0, DBNull.Value, Period)
            .Rows(0).Item("Nature") = IIf(Nature = 0, DBNull.Value, Nature)
            ' The citizen ID issue and expiry dates are independent GetDateForDB calls.
            ' CustCityzenIdPlace follows the text rule.
            .Rows(0).Item("CustCityzenIdDate") = GetDateForDB(CustCityzenIdDate)
            .Rows(0).Item("CustCityzenIdExpireDate") = GetDateForDB(CustCityzenIdExpireDate)
            .Rows(0).Item("CustCityzenIdPlace") = IIf(CustCityzenIdPlace = "", DBNull.Value, CustCityzenIdPlace)
            ' The five guardian dates are each converted on their own through GetDateForDB, so a
            ' guardian record can have some dates stored and others not.
            .Rows(0).Item("GuardianBirthDate") = GetDateForDB(GuardianBirthDate)
            .Rows(0).Item("GuardianPassportIssueDate") = GetDateForDB(GuardianPassportIssueDate)
            .Rows(0).Item("GuardianCityZenIssueDate") = GetDateForDB(GuardianCityZenIssueDate)
            .Rows(0).Item("GuardianCityZenExpireDate") = GetDateForDB(GuardianCityZenExpireDate)
            .Rows(0).Item("GuardianPassportExpireDate") = GetDateForDB(GuardianPassportExpireDate)
            ' Guardian name, address, document numbers and issue places are text and become null
            ' only when empty. None of them depends on GuardianCustNo being set.
            .Rows(0).Item("GuardianName") = IIf(GuardianName = "", DBNull.Value, GuardianName)
            .Rows(0).Item("GuardianAdd1") = IIf(GuardianAdd1 = "", DBNull.Value, GuardianAdd1)
            .Rows(0).Item("GuardianAdd2") = IIf(GuardianAdd2 = "", DBNull.Value, GuardianAdd2)
            .Rows(0).Item("GuardianAdd3") = IIf(GuardianAdd3 = "", DBNull.Value, GuardianAdd3)
            .Rows(0).Item("GuardianPassportNo") = IIf(GuardianPassportNo = "", DBNull.Value, GuardianPassportNo)
            .Rows(0).Item("GuardianCityzenId") = IIf(GuardianCityzenId = "", DBNull.Value, GuardianCityzenId)
            .Rows(0).Item("GuardianCellPhone") = IIf(GuardianCellPhone = "", DBNull.Value, GuardianCellPhone)
            .Rows(0).Item("GuardianCityIssuePlace") = IIf(GuardianCityIssuePlace = "", DBNull.Value, GuardianCityIssuePlace)
            .Rows(0).Item("GuardianPassportIssuePlace") = IIf(GuardianPassportIssuePlace = "", DBNull.Value, GuardianPassportIssuePlace)
            ' GuardianRelationShipMinior is a separate column from RelationMinor, and each becomes
            ' null on its own zero.
            .Rows(0).Item("GuardianRelationShipMinior") = IIf(GuardianRelationShipMinior = 0, DBNull.Value, GuardianRelationShipMinior)
            .Rows(0).Item("RegistrationAuthority") = IIf(RegistrationAuthority = "", DBNull.Value, RegistrationAuthority)
            ' The four ExpectedRemit fields are text. A country given here as text is not checked
            ' against the numeric Country code.
            .Rows(0).Item("ExpectedRemitFromCountry") = IIf(ExpectedRemitFromCountry = "", DBNull.Value, ExpectedRemitFromCountry)
            .Rows(0).Item("ExpectedRemitFromPurpose") = IIf(ExpectedRemitFromPurpose = "", DBNull.Value, ExpectedRemitFromPurpose)
            .Rows(0).Item("ExpectedRemitToCountry") = IIf(ExpectedRemitToCountry = "", DBNull.Value, ExpectedRemitToCountry)
            .Rows(0).Item("ExpectedRemitToPurpose") = IIf(ExpectedRemitToPurpose = "", DBNull.Value, ExpectedRemitToPurpose)
            ' EmploymentYears of 0 becomes null, so a customer recorded with 0 years reads back
            ' the same as one with no value.
            .Rows(0).Item("EmploymentYears") = IIf(EmploymentYears = 0, DBNull.Value, EmploymentYears)
            .Rows(0).Item("FinancialDocuments") = IIf(FinancialDocuments = 0, DBNull.Value, FinancialDocuments)
            ' RetirementDate is converted through GetDateForDB like every other date in this
            ' method, with no comparison to BirthDate.
            .Rows(0).Item("RetirementDate") = GetDateForDB(RetirementDate)
            ' The three landmark fields are separate text columns. An empty landmark becomes null
            ' without affecting the address parts.
            .Rows(0).Item("Landmark") = IIf(Landmark = "", DBNull.Value, Landmark)
            .Rows(0).Item("PerLandmark") = IIf(PerLandmark = "", DBNull.Value, PerLandmark)
            .Rows(0).Item("OfficeLandmark") = IIf(OfficeLandmark = "", DBNull.Value, OfficeLandmark)
            ' ReferenceBy is numeric, and only 0 becomes null.
            .Rows(0).Item("ReferenceBy") = IIf(ReferenceBy = 0, DBNull.Value, ReferenceBy)
            ' EmployedIn is written as it stands, without the empty-or-zero-to-null rule used
            ' elsewhere. An empty or zero value therefore reaches the column as that value, not as
            ' null.
            .Rows(0).Item("EmployedIn") = EmployedIn
            ' The three Taz_ fields are text and use the empty-string-to-null rule. The two fields
            ' written unchanged sit on either side of this group, so the rule here does not extend
            ' to them.
            .Rows(0).Item("Taz_pagenumber") = IIf(Taz_pagenumber = "", DBNull.Value, Taz_pagenumber)
            .Rows(0).Item("Taz_volumenumber") = IIf(Taz_volumenumber = "", DBNull.Value, Taz_volumenumber)
            .Rows(0).Item("Taz_recordnumber") = IIf(Taz_recordnumber = "", DBNull.Value, Taz_recordnumber)
            ' CommunicationLanguage is also written as it stands, so whatever it holds, including
            ' an empty or zero value, is stored unchanged.
            .Rows(0).Item("CommunicationLanguage") = CommunicationLanguage


        End With
    End Sub
#End Region

#Region "Other Methods"

#End Region

#Region "Public Methods"

#End Region

#End Region

End Class
