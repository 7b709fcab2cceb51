' Copies the customer values held by this class into the first row of the shared rsMain DataTable,
' one column at a time, so that the row mirrors the object's current state. Unset values are
' mostly turned into DBNull on the way: empty strings, zero numbers and dates that IsDateNull
' rejects. A few columns keep a literal zero or take the raw value instead. The routine only
' changes the in-memory row and never touches the database, so rsMain must already hold a row with
' every named column before it runs. Option Strict Off lets the Object results of IIf and the
' mixed comparisons compile without explicit casts.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data

Partial Public Class bCustomerDefaults
    Inherits BusinessCommon

#Region "Procedures for RS"
    ''' <summary>
    ''' Writes only to rsMain.Rows(0); any further rows are left untouched. Values come from a mix
    ''' of public members and mvar-prefixed members read directly. Several column names differ from
    ''' the member that feeds them, such as Operator from OperatorID, BaseType from CustomerBaseType
    ''' and Cellown from mvarCellOn, so renaming either side needs a matching change here.
    ''' </summary>
    Private Sub FillRsType()
        'Fill the record source with the respective values of the object class
        Dim rsTmp As DataTable
        ' With an empty table the whole routine does nothing, with no error and no new row, so a
        ' caller cannot tell from here whether anything was copied.
        If rsMain.Rows.Count > 0 Then
            ' DataTable is a reference type, so rsTmp is the same table as rsMain and every
            ' assignment below lands in rsMain's first row. If a name is not a column of that
            ' table, DataRow.Item(String) throws ArgumentException and the remaining columns stay
            ' unwritten.
            rsTmp = rsMain
            ' IIf always evaluates both branches and returns Object, so zero becomes DBNull and
            ' any other value is stored boxed. For example, a CustomerType of 0 gives DBNull and a
            ' CustomerType of 3 gives 3. Zero therefore cannot be stored as a real value for any
            ' column that uses this pattern.
            rsTmp.Rows(0).Item("CustomerType") = IIf(CustomerType = 0, System.DBNull.Value, CustomerType)
            ' For String values, VB treats Nothing as equal to "", so a title that is either
            ' Nothing or empty is stored as DBNull and the column never receives an empty string.
            rsTmp.Rows(0).Item("Title") = IIf(TITLE = "", DBNull.Value, TITLE)
            rsTmp.Rows(0).Item("Name") = IIf(Name = "", DBNull.Value, Name)
            rsTmp.Rows(0).Item("ShortName") = IIf(ShortName = "", DBNull.Value, ShortName)
            ' Dates are checked with IsDateNull rather than by IIf, and only the non-null branch
            ' calls GetDateForDB, so that conversion is never applied to an unset date here.
            If IsDateNull(Me.BirthDate) Then
                rsTmp.Rows(0).Item("BirthDate") = System.DBNull.Value
            Else
                rsTmp.Rows(0).Item("BirthDate") = GetDateForDB(Me.BirthDate)
            End If
            If IsDateNull(Me.AnniversaryDate) Then
                rsTmp.Rows(0).Item("AnniversaryDate") = System.DBNull.Value
            Else
                rsTmp.Rows(0).Item("AnniversaryDate") = GetDateForDB(Me.AnniversaryDate)
            End If
            rsTmp.Rows(0).Item("Sex") = IIf(Sex = "", DBNull.Value, Sex)
            rsTmp.Rows(0).Item("ResAddress1") = IIf(ResAddress1 = "", DBNull.Value, ResAddress1)
            rsTmp.Rows(0).Item("ResAddress2") = IIf(ResAddress2 = "", DBNull.Value, ResAddress2)
            rsTmp.Rows(0).Item("ResAddress3") = IIf(ResAddress3 = "", DBNull.Value, ResAddress3)
            rsTmp.Rows(0).Item("ResCity") = IIf(ResCity = "", DBNull.Value, ResCity)
            rsTmp.Rows(0).Item("ResPin") = IIf(ResPin = "", DBNull.Value, ResPin)
            rsTmp.Rows(0).Item("ResPhone1") = IIf(ResPhone1 = "", DBNull.Value, ResPhone1)
            rsTmp.Rows(0).Item("ResPhone2") = IIf(ResPhone2 = "", DBNull.Value, ResPhone2)
            rsTmp.Rows(0).Item("ResFax") = IIf(ResFax = "", DBNull.Value, ResFax)
            rsTmp.Rows(0).Item("Office") = IIf(Office = "", DBNull.Value, Office)
            rsTmp.Rows(0).Item("Designation") = IIf(Designation = "", DBNull.Value, Designation)
            rsTmp.Rows(0).Item("OfficeAddress1") = IIf(OfficeAddress1 = "", DBNull.Value, OfficeAddress1)
            rsTmp.Rows(0).Item("OfficeAddress2") = IIf(OfficeAddress2 = "", DBNull.Value, OfficeAddress2)
            rsTmp.Rows(0).Item("OfficeAddress3") = IIf(OfficeAddress3 = "", DBNull.Value, OfficeAddress3)
            rsTmp.Rows(0).Item("OffCity") = IIf(OffCity = "", DBNull.Value, OffCity)
            rsTmp.Rows(0).Item("OffPin") = IIf(OffPin = "", DBNull.Value, OffPin)
            rsTmp.Rows(0).Item("OffPhone1") = IIf(OffPhone1 = "", DBNull.Value, OffPhone1)
            rsTmp.Rows(0).Item("OffPhone2") = IIf(OffPhone2 = "", DBNull.Value, OffPhone2)
            rsTmp.Rows(0).Item("OffFax") = IIf(OffFax = "", DBNull.Value, OffFax)
            rsTmp.Rows(0).Item("EmailID") = IIf(EmailID = "", DBNull.Value, EmailID)
            rsTmp.Rows(0).Item("Web") = IIf(Web = "", DBNull.Value, Web)
            rsTmp.Rows(0).Item("CellPhone") = IIf(CellPhone = "", DBNull.Value, CellPhone)
            rsTmp.Rows(0).Item("Membertype") = IIf(Membertype = "", DBNull.Value, Membertype)
            ' Numeric codes such as GroupNo follow the zero-means-unset rule: GroupNo = 12 stores
            ' 12, GroupNo = 0 stores DBNull.
            rsTmp.Rows(0).Item("GroupNo") = IIf(GroupNo = 0, DBNull.Value, GroupNo)
            rsTmp.Rows(0).Item("PAN") = IIf(PAN = "", DBNull.Value, PAN)
            rsTmp.Rows(0).Item("BSRCode") = IIf(BSRCode = "", DBNull.Value, BSRCode)
            ' Limit is treated the same way, so a limit that is genuinely zero is saved as DBNull,
            ' not 0, and reads back as a null column.
            rsTmp.Rows(0).Item("Limit") = IIf(Limit = 0, DBNull.Value, Limit)
            rsTmp.Rows(0).Item("Category") = IIf(Category = 0, DBNull.Value, Category)
            rsTmp.Rows(0).Item("Country") = IIf(Country = 0, DBNull.Value, Country)
            rsTmp.Rows(0).Item("Constitution") = IIf(Constitution = 0, DBNull.Value, Constitution)
            rsTmp.Rows(0).Item("NRI") = IIf(NRI = 0, DBNull.Value, NRI)
            rsTmp.Rows(0).Item("Classification") = IIf(Classification = 0, DBNull.Value, Classification)
            rsTmp.Rows(0).Item("Occupation") = IIf(Occupation = 0, DBNull.Value, Occupation)
            rsTmp.Rows(0).Item("Location") = IIf(Location = 0, DBNull.Value, Location)
            rsTmp.Rows(0).Item("Minor") = IIf(Minor = 0, DBNull.Value, Minor)
            rsTmp.Rows(0).Item("Staff") = IIf(Staff = 0, DBNull.Value, Staff)
            rsTmp.Rows(0).Item("ITCode") = IIf(ITCode = 0, DBNull.Value, ITCode)
            rsTmp.Rows(0).Item("Joint") = IIf(Joint = 0, DBNull.Value, Joint)
            rsTmp.Rows(0).Item("PassportNumber") = IIf(PassportNumber = "", DBNull.Value, PassportNumber)
            If IsDateNull(Me.PassportIssueDate) Then
                rsTmp.Rows(0).Item("PassportIssueDate") = System.DBNull.Value
            Else
                rsTmp.Rows(0).Item("PassportIssueDate") = GetDateForDB(Me.PassportIssueDate)
            End If
            If IsDateNull(Me.PassportExpiryDate) Then
                rsTmp.Rows(0).Item("PassportExpiryDate") = System.DBNull.Value
            Else
                rsTmp.Rows(0).Item("PassportExpiryDate") = GetDateForDB(Me.PassportExpiryDate)
            End If
            rsTmp.Rows(0).Item("PassportIssuePlace") = IIf(PassportIssuePlace = "", DBNull.Value, PassportIssuePlace)
            rsTmp.Rows(0).Item("ContactPerson") = IIf(ContactPerson = "", DBNull.Value, ContactPerson)
            rsTmp.Rows(0).Item("ContactAddress1") = IIf(ContactAddress1 = "", DBNull.Value, ContactAddress1)
            rsTmp.Rows(0).Item("ContactAddress2") = IIf(ContactAddress2 = "", DBNull.Value, ContactAddress2)
            rsTmp.Rows(0).Item("ContactAddress3") = IIf(ContactAddress3 = "", DBNull.Value, ContactAddress3)
            rsTmp.Rows(0).Item("ContactCity") = IIf(ContactCity = "", DBNull.Value, ContactCity)
            rsTmp.Rows(0).Item("ContactPin") = IIf(ContactPin = "", DBNull.Value, ContactPin)
            rsTmp.Rows(0).Item("ContactPhoneNo") = IIf(ContactPhoneNo = "", DBNull.Value, ContactPhoneNo)
            rsTmp.Rows(0).Item("VIP") = IIf(VIP = 0, DBNull.Value, VIP)
            ' Unlike its neighbours, Status keeps 0 rather than DBNull when it is zero, so this
            ' column always receives a number from this line. The IIf yields Status in both cases.
            rsTmp.Rows(0).Item("Status") = IIf(Status = 0, 0, Status)
            rsTmp.Rows(0).Item("EnqTerminalAllowed") = IIf(EnqTerminalAllowed = 0, DBNull.Value, EnqTerminalAllowed)
            ' Password columns are copied exactly as the object holds them; only an empty value is
            ' changed, and it becomes DBNull.
            rsTmp.Rows(0).Item("EnqTerminalPassword") = IIf(EnqTerminalPassword = "", DBNull.Value, EnqTerminalPassword)
            rsTmp.Rows(0).Item("TeleBankingAllowed") = IIf(TeleBankingAllowed = 0, DBNull.Value, TeleBankingAllowed)
            rsTmp.Rows(0).Item("TeleBankingPassword") = IIf(TeleBankingPassword = "", DBNull.Value, TeleBankingPassword)
            rsTmp.Rows(0).Item("EBankAllowed") = IIf(EBankAllowed = 0, DBNull.Value, EBankAllowed)
            rsTmp.Rows(0).Item("EBankPassword") = IIf(EBankPassword = "", DBNull.Value, EBankPassword)
            rsTmp.Rows(0).Item("ATMAllowed") = IIf(ATMAllowed = 0, DBNull.Value, ATMAllowed)
            rsTmp.Rows(0).Item("ATMPassword") = IIf(ATMPassword = "", DBNull.Value, ATMPassword)
            rsTmp.Rows(0).Item("WAPAllowed") = IIf(WAPAllowed = 0, DBNull.Value, WAPAllowed)
            rsTmp.Rows(0).Item("WAPPassword") = IIf(WAPPassword = "", DBNull.Value, WAPPassword)
            rsTmp.Rows(0).Item("RATAllowed") = IIf(RATAllowed = 0, DBNull.Value, RATAllowed)
            rsTmp.Rows(0).Item("RATPassword") = IIf(RATPassword = "", DBNull.Value, RATPassword)
            rsTmp.Rows(0).Item("CreditCardAllowed") = IIf(CreditCardAllowed = 0, DBNull.Value, CreditCardAllowed)
            rsTmp.Rows(0).Item("CreditCardType") = IIf(CreditCardType = 0, DBNull.Value, CreditCardType)
            rsTmp.Rows(0).Item("CreditCardIssueBy") = IIf(CreditCardIssueBy = "", DBNull.Value, CreditCardIssueBy)
            If IsDateNull(Me.CreditCardExpiryDate) Then
                rsTmp.Rows(0).Item("CreditCardExpiryDate") = System.DBNull.Value
            Else
                rsTmp.Rows(0).Item("CreditCardExpiryDate") = GetDateForDB(Me.CreditCardExpiryDate)
            End If
            rsTmp.Rows(0).Item("TDSGroup") = IIf(TDSGroup = 0, DBNull.Value, TDSGroup)
            If IsDateNull(Me.ModifyDate) Then
                rsTmp.Rows(0).Item("ModifyDate") = System.DBNull.Value
            Else
                rsTmp.Rows(0).Item("ModifyDate") = GetDateForDB(Me.ModifyDate)
            End If
            ' The Operator column is filled from OperatorID; 0 stores DBNull.
            rsTmp.Rows(0).Item("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
            rsTmp.Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            rsTmp.Rows(0).Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            rsTmp.Rows(0).Item("IntGracePrd") = IIf(IntGracePrd = 0, DBNull.Value, IntGracePrd)
            rsTmp.Rows(0).Item("EmpID") = IIf(EmpID = "", DBNull.Value, EmpID)
            rsTmp.Rows(0).Item("RegistrationNo") = IIf(RegistrationNo = "", DBNull.Value, RegistrationNo)
            If IsDateNull(Me.RegistrationDate) Then
                rsTmp.Rows(0).Item("RegistrationDate") = System.DBNull.Value
            Else
                rsTmp.Rows(0).Item("RegistrationDate") = GetDateForDB(Me.RegistrationDate)
            End If
            rsTmp.Rows(0).Item("CreditGrade") = IIf(CreditGrade = 0, DBNull.Value, CreditGrade)
            rsTmp.Rows(0).Item("CapAdqCode") = IIf(CapAdqCode = 0, DBNull.Value, CapAdqCode)
            rsTmp.Rows(0).Item("GuardianCustNo") = IIf(GuardianCustNo = 0, DBNull.Value, GuardianCustNo)
            rsTmp.Rows(0).Item("GuardianName") = IIf(GuardianName = "", DBNull.Value, GuardianName)
            rsTmp.Rows(0).Item("IsMember") = IIf(IsMember = 0, DBNull.Value, IsMember)
            rsTmp.Rows(0).Item("MemberNo") = IIf(MemberNo = "", DBNull.Value, MemberNo)
            rsTmp.Rows(0).Item("NoofShares") = IIf(NoofShares = 0, DBNull.Value, NoofShares)
            rsTmp.Rows(0).Item("Death") = IIf(Death = 0, DBNull.Value, Death)
            If IsDateNull(Me.DeathDate) Then
                rsTmp.Rows(0).Item("DeathDate") = System.DBNull.Value
            Else
                rsTmp.Rows(0).Item("DeathDate") = GetDateForDB(Me.DeathDate)
            End If
            rsTmp.Rows(0).Item("DeathCertRcd") = IIf(DeathCertRcd = 0, DBNull.Value, DeathCertRcd)
            rsTmp.Rows(0).Item("DeathRemarks") = IIf(DeathRemarks = "", DBNull.Value, DeathRemarks)
            rsTmp.Rows(0).Item("DeathInstrOpr") = IIf(DeathInstrOpr = 0, DBNull.Value, DeathInstrOpr)
            ' The Insolvent column reads the member spelled InSolvent; VB identifiers are
            ' case-insensitive, so the casing difference has no effect.
            rsTmp.Rows(0).Item("Insolvent") = IIf(InSolvent = 0, DBNull.Value, InSolvent)
            If IsDateNull(Me.InsolventDate) Then
                rsTmp.Rows(0).Item("InsolventDate") = System.DBNull.Value
            Else
                rsTmp.Rows(0).Item("InsolventDate") = GetDateForDB(Me.InsolventDate)
            End If
            rsTmp.Rows(0).Item("InsolventInstrOpr") = IIf(InsolventInstrOpr = 0, DBNull.Value, InsolventInstrOpr)
            rsTmp.Rows(0).Item("IsNPA") = IIf(IsNPA = 0, DBNull.Value, IsNPA)
            If IsDateNull(Me.NpaDate) Then
                rsTmp.Rows(0).Item("NPADate") = System.DBNull.Value
            Else
                rsTmp.Rows(0).Item("NPADate") = GetDateForDB(Me.NpaDate)
            End If
            If IsDateNull(Me.NPARevDate) Then
                rsTmp.Rows(0).Item("NPARevDate") = System.DBNull.Value
            Else
                rsTmp.Rows(0).Item("NPARevDate") = GetDateForDB(Me.NPARevDate)
            End If
            rsTmp.Rows(0).Item("LicenceNo") = IIf(LicenceNo = "", DBNull.Value, LicenceNo)
            rsTmp.Rows(0).Item("IdentityNo") = IIf(IdentityNo = "", DBNull.Value, IdentityNo)
            rsTmp.Rows(0).Item("TDS") = IIf(TDS = 0, DBNull.Value, TDS)
            rsTmp.Rows(0).Item("TDSReason") = IIf(TDSReason = "", DBNull.Value, TDSReason)
            rsTmp.Rows(0).Item("StatementInd") = IIf(StatementInd = 0, DBNull.Value, StatementInd)
            rsTmp.Rows(0).Item("StatementFrq") = IIf(StatementFrq = 0, DBNull.Value, StatementFrq)
            rsTmp.Rows(0).Item("CorrEmail") = IIf(CorrEmail = "", DBNull.Value, CorrEmail)
            ' The BaseType column is fed by CustomerBaseType, not by a member named BaseType.
            rsTmp.Rows(0).Item("BaseType") = IIf(CustomerBaseType = 0, DBNull.Value, CustomerBaseType)
            rsTmp.Rows(0).Item("AuthorityToOperate") = IIf(AuthorityToOperate = 0, DBNull.Value, AuthorityToOperate)
            rsTmp.Rows(0).Item("ReqdCapital") = IIf(ReqdCapital = 0, DBNull.Value, ReqdCapital)
            rsTmp.Rows(0).Item("TotalValueOfShares") = IIf(TotalValueOfShares = 0, DBNull.Value, TotalValueOfShares)
            rsTmp.Rows(0).Item("ShareCapitalPattern") = IIf(ShareCapitalPattern = 0, DBNull.Value, ShareCapitalPattern)
            rsTmp.Rows(0).Item("FundedCapital") = IIf(FundedCapital = 0, DBNull.Value, FundedCapital)
            rsTmp.Rows(0).Item("NonFundedCapital") = IIf(NonFundedCapital = 0, DBNull.Value, NonFundedCapital)
            If IsDateNull(Me.OpenDate) Then
                rsTmp.Rows(0).Item("OpenDate") = System.DBNull.Value
            Else
                rsTmp.Rows(0).Item("OpenDate") = GetDateForDB(Me.OpenDate)
            End If
            rsTmp.Rows(0).Item("CustomerRemarks") = IIf(CustomerRemarks = "", DBNull.Value, CustomerRemarks)
            rsTmp.Rows(0).Item("CorrectionOpr") = IIf(CorrectionOpr = 0, DBNull.Value, CorrectionOpr)
            rsTmp.Rows(0).Item("CorrectionSpr") = IIf(CorrectionSpr = 0, DBNull.Value, CorrectionSpr)
            rsTmp.Rows(0).Item("Religion") = IIf(Religion = 0, DBNull.Value, Religion)
            rsTmp.Rows(0).Item("Caste") = IIf(Caste = 0, DBNull.Value, Caste)
            rsTmp.Rows(0).Item("ResCityCode") = IIf(ResCityCode = 0, DBNull.Value, ResCityCode)
            rsTmp.Rows(0).Item("CorrCityCode") = IIf(CorrCityCode = 0, DBNull.Value, CorrCityCode)
            ' The SeniorCitizen column comes from the SeniorCitizen member, while IsSeniorCitizen
            ' further down comes from mvarSeniorCitizen. The two are set independently, so they
            ' can disagree in the row.
            rsTmp.Rows(0).Item("SeniorCitizen") = IIf(SeniorCitizen = 0, DBNull.Value, SeniorCitizen)
            ' From here most values are read straight from mvar-prefixed members, with the same
            ' empty-string-to-DBNull rule.
            rsTmp.Rows(0).Item("ExRBICode") = IIf(mvarExRBICode = "", DBNull.Value, mvarExRBICode)
            rsTmp.Rows(0).Item("ImRBICode") = IIf(mvarImRBICode = "", DBNull.Value, mvarImRBICode)
            rsTmp.Rows(0).Item("ExpImpCode") = IIf(mvarExpImpCode = "", DBNull.Value, mvarExpImpCode)
            rsTmp.Rows(0).Item("PrefIBUserID") = IIf(mvarPrefIBUserID = "", DBNull.Value, mvarPrefIBUserID)
            rsTmp.Rows(0).Item("HighNetWrt") = IIf(mvarHighNetWrt = 0, DBNull.Value, mvarHighNetWrt)
            ' Provider and cell number columns use the zero-means-unset rule, so mvarCellNo1 = 0
            ' stores DBNull.
            rsTmp.Rows(0).Item("CellProvider1") = IIf(mvarProvider1 = 0, DBNull.Value, mvarProvider1)
            rsTmp.Rows(0).Item("CellProvider2") = IIf(mvarProvider2 = 0, DBNull.Value, mvarProvider2)
            rsTmp.Rows(0).Item("CellNo1") = IIf(mvarCellNo1 = 0, DBNull.Value, mvarCellNo1)
            rsTmp.Rows(0).Item("CellNo2") = IIf(mvarCellNo2 = 0, DBNull.Value, mvarCellNo2)
            rsTmp.Rows(0).Item("TransEmailID") = IIf(TransEmailID = "", DBNull.Value, TransEmailID)
            rsTmp.Rows(0).Item("NPACode") = IIf(NPACode = 0, DBNull.Value, NPACode)
            rsTmp.Rows(0).Item("custnametype") = IIf(mvarCustomerNameType = 0, DBNull.Value, mvarCustomerNameType)
            rsTmp.Rows(0).Item("Marital") = IIf(mvarMarital = 0, DBNull.Value, mvarMarital)
            rsTmp.Rows(0).Item("RelationMinor") = IIf(mvarRelationMinor = 0, DBNull.Value, mvarRelationMinor)
            rsTmp.Rows(0).Item("AnnualIncome") = IIf(mvarAnnualIncome = 0, DBNull.Value, mvarAnnualIncome)
            rsTmp.Rows(0).Item("ElectroCard") = IIf(mvarElectroCard = "", DBNull.Value, mvarElectroCard)
            rsTmp.Rows(0).Item("CitizenId") = IIf(mvarCitizenId = "", DBNull.Value, mvarCitizenId)
            rsTmp.Rows(0).Item("FirmBranch") = IIf(mvarFirmBranch = "", DBNull.Value, mvarFirmBranch)
            rsTmp.Rows(0).Item("PlaceIncorporated") = IIf(mvarPlaceIncorporated = "", DBNull.Value, mvarPlaceIncorporated)
            rsTmp.Rows(0).Item("PlaceRegistration") = IIf(mvarPlaceRegistration = "", DBNull.Value, mvarPlaceRegistration)
            rsTmp.Rows(0).Item("MemorandumArticles") = IIf(mvarMemorandumArticles = 0, DBNull.Value, mvarMemorandumArticles)
            rsTmp.Rows(0).Item("STaxRegistration") = IIf(mvarSTaxRegistration = "", DBNull.Value, mvarSTaxRegistration)
            rsTmp.Rows(0).Item("ExciseTaxRegistration") = IIf(mvarExciseTaxRegistration = "", DBNull.Value, mvarExciseTaxRegistration)
            ' Unlike the dates above, mvarDateOfRegistration goes to GetDateForDB with no
            ' IsDateNull check, so whatever GetDateForDB returns for an unset date is what the
            ' column receives.
            rsTmp.Rows(0).Item("DateOfRegistration") = GetDateForDB(mvarDateOfRegistration)
            rsTmp.Rows(0).Item("IsBlackListed") = IIf(mvarIsBlackList = 0, DBNull.Value, mvarIsBlackList)
            rsTmp.Rows(0).Item("ManageBy") = IIf(mvarManageBy = 0, DBNull.Value, mvarManageBy)
            rsTmp.Rows(0).Item("IsSeniorCitizen") = IIf(mvarSeniorCitizen = 0, DBNull.Value, mvarSeniorCitizen)
            ' Same direct GetDateForDB call as DateOfRegistration, with no IsDateNull branch.
            rsTmp.Rows(0).Item("SeniorCitizenMarkDate") = GetDateForDB(mvarSeniorCitizenMarkDate)
            rsTmp.Rows(0).Item("GrandFather") = IIf(mvarGrandFather = "", DBNull.Value, mvarGrandFather)
            ' CAMSCustNo and MajharaCode store 0 rather than DBNull when zero, matching Status;
            ' both IIf branches yield the same number.
            rsTmp.Rows(0).Item("CAMSCustNo") = IIf(mvarCAMSCustNo = 0, 0, mvarCAMSCustNo)
            rsTmp.Rows(0).Item("MajharaCode") = IIf(mvarMajharaCode = 0, 0, mvarMajharaCode)
            ' The name parts and their local forms are assigned with no IIf, so an empty string is
            ' stored as an empty string here, not as DBNull. A reader that looks for null to mean
            ' "not given" will miss these.
            rsTmp.Rows(0).Item("firstname") = mvarFirstName
            rsTmp.Rows(0).Item("middlename") = mvarMiddleName
            rsTmp.Rows(0).Item("lastname") = mvarLastName
            rsTmp.Rows(0).Item("firstnamelocal") = mvarFirstNameLocal
            rsTmp.Rows(0).Item("middlenamelocal") = mvarMiddleNameLocal
            rsTmp.Rows(0).Item("lastnamelocal") = mvarLastNameLocal
            rsTmp.Rows(0).Item("resadd1local") = mvarResAdd1Local
            rsTmp.Rows(0).Item("resadd2local") = mvarResAdd2Local
            rsTmp.Rows(0).Item("resadd3local") = mvarResAdd3Local
            rsTmp.Rows(0).Item("rescitylocal") = mvarResCityLocal
            ' The profile flags and codes from here to Computer return to the zero-means-DBNull
            ' rule.
            rsTmp.Rows(0).Item("EducationQualification") = IIf(mvarEducationQualification = 0, DBNull.Value, mvarEducationQualification)
            rsTmp.Rows(0).Item("House") = IIf(mvarHouse = 0, DBNull.Value, mvarHouse)
            rsTmp.Rows(0).Item("Vehicle") = IIf(mvarVehicle = 0, DBNull.Value, mvarVehicle)
            rsTmp.Rows(0).Item("Salaried") = IIf(mvarSalaried = 0, DBNull.Value, mvarSalaried)
            rsTmp.Rows(0).Item("MedicalInsurance") = IIf(mvarMedicalInsurance = 0, DBNull.Value, mvarMedicalInsurance)
            rsTmp.Rows(0).Item("Car") = IIf(mvarCar = 0, DBNull.Value, mvarCar)
            rsTmp.Rows(0).Item("TwoWheeler") = IIf(mvarTwoWheeler = 0, DBNull.Value, mvarTwoWheeler)
            rsTmp.Rows(0).Item("Cellown") = IIf(mvarCellOn = 0, DBNull.Value, mvarCellOn)
            rsTmp.Rows(0).Item("Computer") = IIf(mvarComputer = 0, DBNull.Value, mvarComputer)
            rsTmp.Rows(0).Item("ForeignDetails") = IIf(mvarForeignDetails = 0, DBNull.Value, mvarForeignDetails)
            ' Column and member names spelled FroeignDet must stay exactly as written, because the
            ' column lookup is by name.
            rsTmp.Rows(0).Item("FroeignDet1") = IIf(mvarFroeignDet1 = "", DBNull.Value, mvarFroeignDet1)
            rsTmp.Rows(0).Item("FroeignDet2") = IIf(mvarFroeignDet2 = "", DBNull.Value, mvarFroeignDet2)
            rsTmp.Rows(0).Item("FroeignDet3") = IIf(mvarFroeignDet3 = "", DBNull.Value, mvarFroeignDet3)
            rsTmp.Rows(0).Item("FinancialDetails") = IIf(mvarFinancialDetails = 0, DBNull.Value, mvarFinancialDetails)
            rsTmp.Rows(0).Item("Assets") = IIf(mvarAssets = 0, DBNull.Value, mvarAssets)
            rsTmp.Rows(0).Item("Liabilities") = IIf(mvarLiabilities = 0, DBNull.Value, mvarLiabilities)
            rsTmp.Rows(0).Item("Turnover") = IIf(mvarTurnover = 0, DBNull.Value, mvarTurnover)
            rsTmp.Rows(0).Item("EmpOfficeAdd1") = IIf(mvarEmpOfficeAdd1 = "", DBNull.Value, mvarEmpOfficeAdd1)
            rsTmp.Rows(0).Item("EmpOfficeAdd2") = IIf(mvarEmpOfficeAdd2 = "", DBNull.Value, mvarEmpOfficeAdd2)
            rsTmp.Rows(0).Item("EmpOfficeAdd3") = IIf(mvarEmpOfficeAdd3 = "", DBNull.Value, mvarEmpOfficeAdd3)
            ' EmpOfficeCity is compared with 0 while the other EmpOffice members are compared with
            ' "", so it follows the numeric rule.
            rsTmp.Rows(0).Item("EmpOfficeCity") = IIf(mvarEmpOfficeCity = 0, DBNull.Value, mvarEmpOfficeCity)
            rsTmp.Rows(0).Item("EmpOfficePincode") = IIf(mvarEmpOfficePincode = "", DBNull.Value, mvarEmpOfficePincode)
            ' These employer, ownership and authorisation values are again assigned directly,
            ' without empty-to-DBNull conversion.
            rsTmp.Rows(0).Item("FatherName") = mvarFatherName
            rsTmp.Rows(0).Item("PlaceOfBrith") = mvarPlaceOfBrith
            rsTmp.Rows(0).Item("EmployerName") = mvarEmployerName
            rsTmp.Rows(0).Item("EmployerPosition") = mvarEmployerPosition
            rsTmp.Rows(0).Item("EmployerAdd1") = mvarEmployerAdd1
            rsTmp.Rows(0).Item("EmployerAdd2") = mvarEmployerAdd2
            rsTmp.Rows(0).Item("EmployerAdd3") = mvarEmployerAdd3
            rsTmp.Rows(0).Item("EmployerContactNo") = mvarEmployerContactNo
            rsTmp.Rows(0).Item("RelatedtoBankStaff") = mvarRelatedtoBankStaff
            rsTmp.Rows(0).Item("StaffName") = mvarStaffName
            rsTmp.Rows(0).Item("PanNoChangeTinNo") = mvarPanNoChangeTinNo
            rsTmp.Rows(0).Item("PrniciplePlaceOfOper") = mvarPrniciplePlaceOfOper
            rsTmp.Rows(0).Item("DocReceOfArticleifIncor") = mvarDocReceOfArticleifIncor
            rsTmp.Rows(0).Item("NatureOfBusiness") = mvarNatureOfBusiness
            rsTmp.Rows(0).Item("OwnerOfBusiness") = mvarOwnerOfBusiness
            rsTmp.Rows(0).Item("OwnerShipType") = mvarOwnerShipType
            rsTmp.Rows(0).Item("BoardResoluAuthoOpenOfAc") = mvarBoardResoluAuthoOpenOfAc
            rsTmp.Rows(0).Item("LetterofRefeNoofMini") = mvarLetterofRefeNoofMini
            rsTmp.Rows(0).Item("AuthoAgencyType") = mvarAuthoAgencyType
            ' AuthoAgencyDate also goes straight through GetDateForDB with no IsDateNull check,
            ' like DateOfRegistration.
            rsTmp.Rows(0).Item("AuthoAgencyDate") = GetDateForDB(mvarAuthoAgencyDate)
            rsTmp.Rows(0).Item("AuthoAgencyNo") = mvarAuthoAgencyNo
            ' The last few columns go back to IIf: RemType uses zero-to-DBNull, and Remarks and
            ' Relation use empty-to-DBNull.
            rsTmp.Rows(0).Item("RemType") = IIf(RemType = 0, DBNull.Value, RemType)
            rsTmp.Rows(0).Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
            rsTmp.Rows(0).Item("Relation") = IIf(Relation = "", DBNull.Value, Relation)
            ' BirthDateNomi is stored as DBNull in three cases: when it is Nothing, when its text
            ' is empty, or when it equals the default Date. Otherwise the raw value is stored.
            ' Unlike the other dates, it never passes through IsDateNull or GetDateForDB.
            If Not IsNothing(BirthDateNomi) Then
                ' The IsNothing test must come first, because ToString on Nothing would throw
                ' NullReferenceException.
                If BirthDateNomi.ToString() = "" Then
                    rsTmp.Rows(0).Item("BirthDateNomi") = DBNull.Value
                Else
                    ' A time-only VB date literal has the date part 1/1/0001, so #12:00:00 AM#
                    ' equals an uninitialised Date. For example, a BirthDateNomi of 1/1/0001 00:00
                    ' becomes DBNull, while 5/3/1990 is stored. CDate throws InvalidCastException
                    ' if the non-empty value cannot be read as a date.
                    If CDate(BirthDateNomi) = #12:00:00 AM# Then
                        rsTmp.Rows(0).Item("BirthDateNomi") = DBNull.Value
                    Else
                        ' The original BirthDateNomi is stored, not the CDate result, so the
                        ' column receives whatever type BirthDateNomi holds.
                        rsTmp.Rows(0).Item("BirthDateNomi") = BirthDateNomi
                    End If
                End If
            Else
                ' Nothing goes to DBNull in this branch, so ToString is never called on it.
                rsTmp.Rows(0).Item("BirthDateNomi") = DBNull.Value
            End If
            ' Percentage is written directly with no zero check, so 0 is stored as 0.
            rsTmp.Rows(0).Item("Percentage") = [Percentage]
            ' mvarLandDevelopBank is assigned without conversion; the routine ends here, leaving
            ' rsMain's first row filled and the table otherwise unchanged.
            rsTmp.Rows(0).Item("LandDevelopBank") = mvarLandDevelopBank
        End If
    End Sub
#End Region

End Class
