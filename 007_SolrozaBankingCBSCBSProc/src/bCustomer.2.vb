' Copies a customer's in-memory values into the first row of the DataTable rsMain, so that row can
' later be written to the database. FillRs sets a fixed list of columns one statement at a time.
' Each value's empty marker (an empty string, a SQLNull sentinel, a null date or a DBNull field)
' becomes DBNull.Value or a fixed default such as 0 or an empty string, and any other value is
' copied as it is. No database call happens here: the method only changes the row already held in
' rsMain, so that table must contain a row before the call or nothing is written. Option Strict
' Off lets the Object results of IIf and GetDateForDB be assigned without casts.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Data.SqlClient
Imports iCBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Imports System.Transactions


Partial Public Class bCustomer
    Inherits BusinessCommon

    ''' <summary>
    ''' Private, so it is reached only from inside bCustomer. The column assignments do not depend
    ''' on one another, so adding a column means adding one more line in the same style. A column
    ''' name that rsMain does not contain makes that DataRow assignment throw.
    ''' </summary>
    Private Sub FillRs()
        ' An empty table makes the whole method a no-op. Only row 0 is ever written, so any
        ' further rows in rsMain keep their values.
        If rsMain.Rows.Count > 0 Then
            With rsMain
                ' Code gets no empty test, so the key column receives whatever value the property
                ' holds.
                .Rows(0).Item("Code") = Code
                ' CustomerBaseType is compared with False, and a False value is written as
                ' DBNull.Value. For example, False reaches the database as NULL, while True is
                ' stored as True.
                .Rows(0).Item("BaseType") = IIf(Me.CustomerBaseType = False, DBNull.Value, Me.CustomerBaseType)
                ' Numeric codes are compared with the matching SQLNull sentinel, SQLNull.Int16
                ' here, and become DBNull.Value when they match. IIf evaluates both of its
                ' branches, so the property is read whichever way the test goes.
                .Rows(0).Item("CustomerType") = IIf(CustomerType = SQLNull.Int16 Or 0, DBNull.Value, CustomerType)
                .Rows(0).Item("BranchCode") = IIf(BranchCode = SQLNull.Int16 Or 0, DBNull.Value, BranchCode)
                ' Text columns share one rule: an empty string becomes DBNull.Value, and any other
                ' text is stored. In VB a Nothing string also compares equal to "", so an unset
                ' string property ends up as NULL as well.
                .Rows(0).Item("Title") = IIf(TITLE = "", DBNull.Value, TITLE)
                .Rows(0).Item("Name") = IIf(Name = "", DBNull.Value, Name)
                .Rows(0).Item("ShortName") = IIf(ShortName = "", DBNull.Value, ShortName)
                ' Each date is checked with IsDateNull first. It goes through GetDateForDB only
                ' when a real date is present, so a null date is never handed to the converter and
                ' is written as DBNull.Value.
                If IsDateNull(BirthDate) Then
                    .Rows(0).Item("BirthDate") = DBNull.Value
                Else
                    .Rows(0).Item("BirthDate") = GetDateForDB(BirthDate)
                End If

                If IsDateNull(AnniversaryDate) Then
                    .Rows(0).Item("AnniversaryDate") = DBNull.Value
                Else
                    .Rows(0).Item("AnniversaryDate") = GetDateForDB(AnniversaryDate)
                End If

                .Rows(0).Item("Sex") = IIf(Sex = "", DBNull.Value, Sex)
                ' The residence, office and contact address blocks are mapped field by field with
                ' the same empty-string test. For example, a customer with only a residence
                ' address gets NULL in every Office and Contact column.
                .Rows(0).Item("ResAddress1") = IIf(ResAddress1 = "", DBNull.Value, ResAddress1)
                .Rows(0).Item("ResAddress2") = IIf(ResAddress2 = "", DBNull.Value, ResAddress2)
                .Rows(0).Item("ResAddress3") = IIf(ResAddress3 = "", DBNull.Value, ResAddress3)
                .Rows(0).Item("ResCity") = IIf(ResCity = "", DBNull.Value, ResCity)
                .Rows(0).Item("ResPin") = IIf(ResPin = "", DBNull.Value, ResPin)
                .Rows(0).Item("ResPhone1") = IIf(ResPhone1 = "", DBNull.Value, ResPhone1)
                .Rows(0).Item("ResPhone2") = IIf(ResPhone2 = "", DBNull.Value, ResPhone2)
                .Rows(0).Item("ResFax") = IIf(ResFax = "", DBNull.Value, ResFax)
                .Rows(0).Item("Office") = IIf(Office = "", DBNull.Value, Office)
                .Rows(0).Item("Designation") = IIf(Designation = "", DBNull.Value, Designation)
                .Rows(0).Item("OfficeAddress1") = IIf(OfficeAddress1 = "", DBNull.Value, OfficeAddress1)
                .Rows(0).Item("OfficeAddress2") = IIf(OfficeAddress2 = "", DBNull.Value, OfficeAddress2)
                .Rows(0).Item("OfficeAddress3") = IIf(OfficeAddress3 = "", DBNull.Value, OfficeAddress3)
                .Rows(0).Item("OffCity") = IIf(OffCity = "", DBNull.Value, OffCity)
                .Rows(0).Item("OffPin") = IIf(OffPin = "", DBNull.Value, OffPin)
                .Rows(0).Item("OffPhone1") = IIf(OffPhone1 = "", DBNull.Value, OffPhone1)
                .Rows(0).Item("OffPhone2") = IIf(OffPhone2 = "", DBNull.Value, OffPhone2)
                .Rows(0).Item("OffFax") = IIf(OffFax = "", DBNull.Value, OffFax)
                .Rows(0).Item("EmailID") = IIf(EmailID = "", DBNull.Value, EmailID)
                .Rows(0).Item("Web") = IIf(Web = "", DBNull.Value, Web)
                .Rows(0).Item("CellPhone") = IIf(CellPhone = "", DBNull.Value, CellPhone)
                .Rows(0).Item("Membertype") = IIf(Membertype = "", DBNull.Value, Membertype)
                ' GroupNo is tested against SQLNull.Int32 rather than the Int16 sentinel. The same
                ' Int32 test is used for Operator, Supervisor, GuardianCustNo, CorrectionOpr and
                ' CorrectionSpr.
                .Rows(0).Item("GroupNo") = IIf(GroupNo = SQLNull.Int32 Or 0, DBNull.Value, GroupNo)
                .Rows(0).Item("PAN") = IIf(PAN = "", DBNull.Value, PAN)
                .Rows(0).Item("BSRCode") = IIf(BSRCode = "", DBNull.Value, BSRCode)
                ' Limit is tested against plain 0 instead of a SQLNull sentinel. A limit of 0 is
                ' stored as NULL, while 5000 is stored as 5000.
                .Rows(0).Item("Limit") = IIf(Limit = 0, DBNull.Value, Limit)
                .Rows(0).Item("Category") = IIf(Category = SQLNull.Int16 Or 0, DBNull.Value, Category)
                .Rows(0).Item("Country") = IIf(Country = SQLNull.Int16 Or 0, DBNull.Value, Country)
                .Rows(0).Item("Constitution") = IIf(Constitution = SQLNull.Int16 Or 0, DBNull.Value, Constitution)
                .Rows(0).Item("NRI") = IIf(NRI = SQLNull.Int16 Or 0, DBNull.Value, NRI)
                .Rows(0).Item("Classification") = IIf(Classification = SQLNull.Int16 Or 0, DBNull.Value, Classification)
                .Rows(0).Item("Occupation") = IIf(Occupation = SQLNull.Int16 Or 0, DBNull.Value, Occupation)
                .Rows(0).Item("lifestyle") = IIf(lifestyle = SQLNull.Int16 Or 0, DBNull.Value, lifestyle)
                .Rows(0).Item("Location") = IIf(Location = SQLNull.Int16 Or 0, DBNull.Value, Location)
                ' Minor is copied with no empty test, so whatever the property holds, including
                ' its default, is written.
                .Rows(0).Item("Minor") = Minor
                .Rows(0).Item("Staff") = IIf(Staff = SQLNull.Int16 Or 0, DBNull.Value, Staff)
                .Rows(0).Item("ITCode") = IIf(ITCode = SQLNull.Int16 Or 0, DBNull.Value, ITCode)
                .Rows(0).Item("Joint") = IIf(Joint = SQLNull.Int16 Or 0, DBNull.Value, Joint)
                .Rows(0).Item("PassportNumber") = IIf(PassportNumber = "", DBNull.Value, PassportNumber)
                ' The passport issue and expiry dates each get their own IsDateNull check. Either
                ' one can be NULL while the other holds a date.
                If IsDateNull(PassportIssueDate) Then
                    .Rows(0).Item("PassportIssueDate") = DBNull.Value
                Else
                    .Rows(0).Item("PassportIssueDate") = GetDateForDB(PassportIssueDate)
                End If
                If IsDateNull(PassportExpiryDate) Then
                    .Rows(0).Item("PassportExpiryDate") = DBNull.Value
                Else
                    .Rows(0).Item("PassportExpiryDate") = GetDateForDB(PassportExpiryDate)
                End If
                .Rows(0).Item("PassportIssuePlace") = IIf(PassportIssuePlace = "", DBNull.Value, PassportIssuePlace)
                .Rows(0).Item("ContactPerson") = IIf(ContactPerson = "", DBNull.Value, ContactPerson)
                .Rows(0).Item("ContactAddress1") = IIf(ContactAddress1 = "", DBNull.Value, ContactAddress1)
                .Rows(0).Item("ContactAddress2") = IIf(ContactAddress2 = "", DBNull.Value, ContactAddress2)
                .Rows(0).Item("ContactAddress3") = IIf(ContactAddress3 = "", DBNull.Value, ContactAddress3)
                .Rows(0).Item("ContactCity") = IIf(ContactCity = "", DBNull.Value, ContactCity)
                .Rows(0).Item("ContactPin") = IIf(ContactPin = "", DBNull.Value, ContactPin)
                .Rows(0).Item("ContactPhoneNo") = IIf(ContactPhoneNo = "", DBNull.Value, ContactPhoneNo)
                .Rows(0).Item("VIP") = IIf(VIP = SQLNull.Int16 Or 0, DBNull.Value, VIP)
                ' Status, like Code and Minor, gets no empty-to-NULL translation.
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("EnqTerminalAllowed") = IIf(EnqTerminalAllowed = SQLNull.Int16 Or 0, DBNull.Value, EnqTerminalAllowed)
                ' Each channel below is written as a separate flag column and password column. A
                ' flag can be stored while its password column is NULL, because this method does
                ' not tie the two together.
                .Rows(0).Item("EnqTerminalPassword") = IIf(EnqTerminalPassword = "", DBNull.Value, EnqTerminalPassword)
                .Rows(0).Item("TeleBankingAllowed") = IIf(TeleBankingAllowed = SQLNull.Int16 Or 0, DBNull.Value, TeleBankingAllowed)
                .Rows(0).Item("TeleBankingPassword") = IIf(TeleBankingPassword = "", DBNull.Value, TeleBankingPassword)
                .Rows(0).Item("EBankAllowed") = IIf(EBankAllowed = SQLNull.Int16 Or 0, DBNull.Value, EBankAllowed)
                .Rows(0).Item("EBankPassword") = IIf(EBankPassword = "", DBNull.Value, EBankPassword)
                .Rows(0).Item("ATMAllowed") = IIf(ATMAllowed = SQLNull.Int16 Or 0, DBNull.Value, ATMAllowed)
                .Rows(0).Item("ATMPassword") = IIf(ATMPassword = "", DBNull.Value, ATMPassword)
                .Rows(0).Item("WAPAllowed") = IIf(WAPAllowed = SQLNull.Int16 Or 0, DBNull.Value, WAPAllowed)
                .Rows(0).Item("WAPPassword") = IIf(WAPPassword = "", DBNull.Value, WAPPassword)
                ' EmailAllowed has no password column beside it, unlike the other channel flags
                ' around it.
                .Rows(0).Item("EmailAllowed") = IIf(EmailAllowed = SQLNull.Int16 Or 0, DBNull.Value, EmailAllowed)
                .Rows(0).Item("RATAllowed") = IIf(RATAllowed = SQLNull.Int16 Or 0, DBNull.Value, RATAllowed)
                .Rows(0).Item("RATPassword") = IIf(RATPassword = "", DBNull.Value, RATPassword)
                .Rows(0).Item("CreditCardAllowed") = IIf(CreditCardAllowed = SQLNull.Int16 Or 0, DBNull.Value, CreditCardAllowed)
                .Rows(0).Item("CreditCardType") = IIf(CreditCardType = SQLNull.Int16 Or 0, DBNull.Value, CreditCardType)
                .Rows(0).Item("CreditCardIssueBy") = IIf(CreditCardIssueBy = "", DBNull.Value, CreditCardIssueBy)
                If IsDateNull(CreditCardExpiryDate) Then
                    .Rows(0).Item("CreditCardExpiryDate") = DBNull.Value
                Else
                    .Rows(0).Item("CreditCardExpiryDate") = GetDateForDB(CreditCardExpiryDate)
                End If
                .Rows(0).Item("TDSGroup") = IIf(TDSGroup = SQLNull.Int16 Or 0, DBNull.Value, TDSGroup)
                If IsDateNull(ModifyDate) Then
                    .Rows(0).Item("ModifyDate") = DBNull.Value
                Else
                    .Rows(0).Item("ModifyDate") = GetDateForDB(ModifyDate)
                End If
                ' The OperatorID property fills the column named Operator. The names differ, so
                ' searching for the column name will not find the property.
                .Rows(0).Item("Operator") = IIf(OperatorID = SQLNull.Int32 Or 0, DBNull.Value, OperatorID)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = SQLNull.Int32 Or 0, DBNull.Value, Supervisor)
                .Rows(0).Item("Authorised") = IIf(Authorised = SQLNull.Int16 Or 0, DBNull.Value, Authorised)
                .Rows(0).Item("IntGracePrd") = IIf(IntGracePrd = SQLNull.Int16 Or 0, DBNull.Value, IntGracePrd)
                .Rows(0).Item("EmpID") = IIf(EmpID = "", DBNull.Value, EmpID)
                .Rows(0).Item("RegistrationNo") = IIf(RegistrationNo = "", DBNull.Value, RegistrationNo)
                If IsDateNull(RegistrationDate) Then
                    .Rows(0).Item("RegistrationDate") = DBNull.Value
                Else
                    .Rows(0).Item("RegistrationDate") = GetDateForDB(RegistrationDate)
                End If
                .Rows(0).Item("CreditGrade") = IIf(CreditGrade = SQLNull.Int16 Or 0, DBNull.Value, CreditGrade)
                .Rows(0).Item("CapAdqCode") = IIf(CapAdqCode = SQLNull.Int16 Or 0, DBNull.Value, CapAdqCode)
                ' GuardianCustNo and GuardianName are tested separately, so either can be NULL
                ' while the other is filled.
                .Rows(0).Item("GuardianCustNo") = IIf(GuardianCustNo = SQLNull.Int32 Or 0, DBNull.Value, GuardianCustNo)
                .Rows(0).Item("GuardianName") = IIf(GuardianName = "", DBNull.Value, GuardianName)
                .Rows(0).Item("IsMember") = IIf(IsMember = SQLNull.Int16 Or 0, DBNull.Value, IsMember)
                ' IsMemberNominal differs from its neighbours: when it equals the sentinel, the
                ' column gets 0 instead of DBNull.Value. An unset value is therefore stored as 0,
                ' not NULL.
                .Rows(0).Item("IsMemberNominal") = IIf(IsMemberNominal = SQLNull.Int16 Or 0, 0, IsMemberNominal)
                .Rows(0).Item("MemberNo") = IIf(MemberNo = "", DBNull.Value, MemberNo)
                .Rows(0).Item("NoofShares") = IIf(NoofShares = SQLNull.Int16 Or 0, DBNull.Value, NoofShares)
                ' The Death, DeathDate, DeathCertRcd, DeathRemarks and DeathInstrOpr columns are
                ' written independently. A DeathDate can be stored while Death is NULL, because no
                ' cross-check is made here.
                .Rows(0).Item("Death") = IIf(Death = SQLNull.Int16 Or 0, DBNull.Value, Death)
                If IsDateNull(DeathDate) Then
                    .Rows(0).Item("DeathDate") = DBNull.Value
                Else
                    .Rows(0).Item("DeathDate") = GetDateForDB(DeathDate)
                End If
                .Rows(0).Item("DeathCertRcd") = IIf(DeathCertRcd = SQLNull.Int16 Or 0, DBNull.Value, DeathCertRcd)
                .Rows(0).Item("DeathRemarks") = IIf(DeathRemarks = "", DBNull.Value, DeathRemarks)
                .Rows(0).Item("DeathInstrOpr") = IIf(DeathInstrOpr = SQLNull.Int16 Or 0, DBNull.Value, DeathInstrOpr)
                .Rows(0).Item("Insolvent") = IIf(InSolvent = SQLNull.Int16 Or 0, DBNull.Value, InSolvent)
                If IsDateNull(InsolventDate) Then
                    .Rows(0).Item("InsolventDate") = DBNull.Value
                Else
                    .Rows(0).Item("InsolventDate") = GetDateForDB(InsolventDate)
                End If
                .Rows(0).Item("InsolventInstrOpr") = IIf(InsolventInstrOpr = SQLNull.Int16 Or 0, DBNull.Value, InsolventInstrOpr)
                ' IsNPA is copied as it is. NPADate and NPARevDate below have their own null-date
                ' checks.
                .Rows(0).Item("IsNPA") = IsNPA
                If IsDateNull(NpaDate) Then
                    .Rows(0).Item("NPADate") = DBNull.Value
                Else
                    .Rows(0).Item("NPADate") = GetDateForDB(NpaDate)
                End If
                If IsDateNull(NPARevDate) Then
                    .Rows(0).Item("NPARevDate") = DBNull.Value
                Else
                    .Rows(0).Item("NPARevDate") = GetDateForDB(NPARevDate)
                End If
                .Rows(0).Item("LicenceNo") = IIf(LicenceNo = "", DBNull.Value, LicenceNo)
                .Rows(0).Item("IdentityNo") = IIf(IdentityNo = "", DBNull.Value, IdentityNo)
                .Rows(0).Item("TDS") = IIf(TDS = SQLNull.Int16 Or 0, DBNull.Value, TDS)
                .Rows(0).Item("TDSReason") = IIf(TDSReason = "", DBNull.Value, TDSReason)
                .Rows(0).Item("StatementInd") = IIf(StatementInd = SQLNull.Int16 Or 0, DBNull.Value, StatementInd)
                .Rows(0).Item("StatementFrq") = IIf(StatementFrq = SQLNull.Int16 Or 0, DBNull.Value, StatementFrq)
                .Rows(0).Item("CorrEmail") = IIf(CorrEmail = "", DBNull.Value, CorrEmail)
                .Rows(0).Item("AuthorityToOperate") = IIf(AuthorityToOperate = SQLNull.Int16 Or 0, DBNull.Value, AuthorityToOperate)
                ' Money columns use the SQLNull.Dec sentinel, so any decimal other than that
                ' sentinel is stored as a value.
                .Rows(0).Item("ReqdCapital") = IIf(ReqdCapital = SQLNull.Dec, DBNull.Value, ReqdCapital)
                .Rows(0).Item("TotalValueOfShares") = IIf(TotalValueOfShares = SQLNull.Dec, DBNull.Value, TotalValueOfShares)
                .Rows(0).Item("ShareCapitalPattern") = IIf(ShareCapitalPattern = SQLNull.Int16 Or 0, DBNull.Value, ShareCapitalPattern)
                .Rows(0).Item("FundedCapital") = IIf(FundedCapital = SQLNull.Dec, DBNull.Value, FundedCapital)
                .Rows(0).Item("NonFundedCapital") = IIf(NonFundedCapital = SQLNull.Dec, DBNull.Value, NonFundedCapital)
                If IsDateNull(OpenDate) Then
                    .Rows(0).Item("OpenDate") = DBNull.Value
                Else
                    .Rows(0).Item("OpenDate") = GetDateForDB(OpenDate)
                End If
                .Rows(0).Item("CustomerRemarks") = IIf(CustomerRemarks = "", DBNull.Value, CustomerRemarks)
                .Rows(0).Item("CorrectionOpr") = IIf(CorrectionOpr = SQLNull.Int32 Or 0, DBNull.Value, CorrectionOpr)
                .Rows(0).Item("CorrectionSpr") = IIf(CorrectionSpr = SQLNull.Int32 Or 0, DBNull.Value, CorrectionSpr)
                .Rows(0).Item("Religion") = IIf(Religion = SQLNull.Int16 Or 0, DBNull.Value, Religion)
                .Rows(0).Item("Caste") = IIf(Caste = SQLNull.Int16 Or 0, DBNull.Value, Caste)
                .Rows(0).Item("ResCityCode") = IIf(ResCityCode = SQLNull.Int16 Or 0, DBNull.Value, ResCityCode)
                .Rows(0).Item("CorrCityCode") = IIf(CorrCityCode = SQLNull.Int16 Or 0, DBNull.Value, CorrCityCode)
                ' The SeniorCitizen property fills the SeniorCitizen column. The IsSeniorCitizen
                ' column further down is filled from a separate field, so the two can hold
                ' different values.
                .Rows(0).Item("SeniorCitizen") = IIf(SeniorCitizen = SQLNull.Int16 Or 0, DBNull.Value, SeniorCitizen)
                ' From here on, many values are read from mvar backing fields instead of their
                ' public properties. Any logic in those property getters does not run for these
                ' columns.
                .Rows(0).Item("ExRBICode") = IIf(mvarExRBICode = "", DBNull.Value, mvarExRBICode)
                .Rows(0).Item("ImRBICode") = IIf(mvarImRBICode = "", DBNull.Value, mvarImRBICode)
                .Rows(0).Item("ExpImpCode") = IIf(mvarExpImpCode = "", DBNull.Value, mvarExpImpCode)
                .Rows(0).Item("PrefIBUserID") = IIf(mvarPrefIBUserID = "", DBNull.Value, mvarPrefIBUserID)
                ' HighNetWrt and the two cell-provider codes use the Int16 sentinel. CellNo1 and
                ' CellNo2 are held as decimals and use SQLNull.Dec.
                .Rows(0).Item("HighNetWrt") = IIf(mvarHighNetWrt = SQLNull.Int16, DBNull.Value, mvarHighNetWrt)
                .Rows(0).Item("CellProvider1") = IIf(mvarProvider1 = SQLNull.Int16, DBNull.Value, mvarProvider1)
                .Rows(0).Item("CellProvider2") = IIf(mvarProvider2 = SQLNull.Int16, DBNull.Value, mvarProvider2)
                .Rows(0).Item("CellNo1") = IIf(mvarCellNo1 = SQLNull.Dec, DBNull.Value, mvarCellNo1)
                .Rows(0).Item("CellNo2") = IIf(mvarCellNo2 = SQLNull.Dec, DBNull.Value, mvarCellNo2)
                .Rows(0).Item("TransEmailID") = IIf(TransEmailID = "", DBNull.Value, TransEmailID)
                .Rows(0).Item("Term") = IIf(mvarTerm = SQLNull.Int16, DBNull.Value, mvarTerm)
                ' The field mvarCustomerNameType fills the column spelled custnametype, and
                ' mvarIsBlackList fills IsBlackListed. The field and column names do not match.
                .Rows(0).Item("custnametype") = IIf(mvarCustomerNameType = SQLNull.Int16, DBNull.Value, mvarCustomerNameType)
                .Rows(0).Item("IsBlackListed") = IIf(mvarIsBlackList = SQLNull.Int16, DBNull.Value, mvarIsBlackList)
                .Rows(0).Item("Marital") = IIf(mvarMarital = SQLNull.Int32, DBNull.Value, mvarMarital)
                .Rows(0).Item("RelationMinor") = IIf(mvarRelationMinor = SQLNull.Int32, DBNull.Value, mvarRelationMinor)
                ' AnnualIncome is a decimal with a Dec sentinel. Its currency is kept separately
                ' in AnnualIncomeCurrency further down.
                .Rows(0).Item("AnnualIncome") = IIf(mvarAnnualIncome = SQLNull.Dec, DBNull.Value, mvarAnnualIncome)
                .Rows(0).Item("ElectroCard") = IIf(mvarElectroCard = "", DBNull.Value, mvarElectroCard)
                .Rows(0).Item("CitizenId") = IIf(mvarCitizenId = "", DBNull.Value, mvarCitizenId)
                .Rows(0).Item("FirmBranch") = IIf(mvarFirmBranch = "", DBNull.Value, mvarFirmBranch)
                .Rows(0).Item("PlaceIncorporated") = IIf(mvarPlaceIncorporated = "", DBNull.Value, mvarPlaceIncorporated)
                .Rows(0).Item("PlaceRegistration") = IIf(mvarPlaceRegistration = "", DBNull.Value, mvarPlaceRegistration)
                .Rows(0).Item("MemorandumArticles") = IIf(mvarMemorandumArticles = SQLNull.Int32, DBNull.Value, mvarMemorandumArticles)
                .Rows(0).Item("STaxRegistration") = IIf(mvarSTaxRegistration = "", DBNull.Value, mvarSTaxRegistration)
                .Rows(0).Item("ExciseTaxRegistration") = IIf(mvarExciseTaxRegistration = "", DBNull.Value, mvarExciseTaxRegistration)
                ' DateOfRegistration skips the IsDateNull check used for other dates. The field
                ' goes straight to GetDateForDB, and whatever that returns, for a null date too,
                ' is stored. RegistrationDate above is a separate column with its own check.
                .Rows(0).Item("DateOfRegistration") = GetDateForDB(mvarDateOfRegistration)
                .Rows(0).Item("ManageBy") = IIf(mvarManageBy = SQLNull.Int16, DBNull.Value, mvarManageBy)
                .Rows(0).Item("IsSeniorCitizen") = IIf(mvarSeniorCitizen = SQLNull.Int16, DBNull.Value, mvarSeniorCitizen)

                ' SeniorCitizenMarkDate, like DateOfRegistration, goes straight through
                ' GetDateForDB with no null-date branch.
                .Rows(0).Item("SeniorCitizenMarkDate") = GetDateForDB(mvarSeniorCitizenMarkDate)
                .Rows(0).Item("FatherName") = IIf(mvarFatherName = "", DBNull.Value, mvarFatherName)
                .Rows(0).Item("GrandFather") = IIf(mvarGrandFather = "", DBNull.Value, mvarGrandFather)
                .Rows(0).Item("MotherMaidenName") = IIf(mvarMotherMaidenName = "", DBNull.Value, mvarMotherMaidenName)
                ' CAMSCustNo, MajharaCode and SBTAXRATEPATTERN turn the Int32 sentinel into 0.
                ' These three columns receive 0, never NULL, for an unset value.
                .Rows(0).Item("CAMSCustNo") = IIf(mvarCAMSCustNo = SQLNull.Int32, 0, mvarCAMSCustNo)
                .Rows(0).Item("MajharaCode") = IIf(mvarMajharaCode = SQLNull.Int32, 0, mvarMajharaCode)
                .Rows(0).Item("SBTAXRATEPATTERN") = IIf(mVarSBTaxRatePattern = SQLNull.Int32, 0, mVarSBTaxRatePattern)
                ' NPACode uses the Int32 sentinel and, unlike the three columns above, becomes
                ' DBNull.Value when unset.
                .Rows(0).Item("NPACode") = IIf(NPACode = SQLNull.Int32, DBNull.Value, NPACode)

                ' These codes are tested with IsDBNull on the field itself rather than against a
                ' sentinel. A field holding DBNull.Value is written as 0, and any other value is
                ' copied. IsDBNull is True only for DBNull.Value, so Nothing or a sentinel number
                ' passes through unchanged.
                .Rows(0).Item("COPMOde") = IIf(IsDBNull(mvarCOPMode), 0, mvarCOPMode)
                .Rows(0).Item("Sector") = IIf(IsDBNull(mvarSector), 0, mvarSector)
                .Rows(0).Item("CustStatus") = IIf(IsDBNull(mvarCustStatus), 0, mvarCustStatus)
                .Rows(0).Item("LegalStatus") = IIf(IsDBNull(mvarLegalStatus), 0, mvarLegalStatus)
                .Rows(0).Item("Purpose") = IIf(IsDBNull(mvarPurpose), 0, mvarPurpose)
                .Rows(0).Item("CHealth") = IIf(IsDBNull(mvarChealth), 0, mvarChealth)
                .Rows(0).Item("Nature") = IIf(IsDBNull(mvarNature), 0, mvarNature)
                .Rows(0).Item("Period") = IIf(IsDBNull(mvarPeriod), 0, mvarPeriod)

                ' The chairman text fields turn the earlier string rule around: DBNull.Value
                ' becomes an empty string. An empty string is stored as an empty string, not as
                ' NULL.
                .Rows(0).Item("ChmName") = IIf(IsDBNull(mvarChairmanName), "", mvarChairmanName)
                .Rows(0).Item("ChmAdd1") = IIf(IsDBNull(mvarChairmanAdd1), "", mvarChairmanAdd1)
                .Rows(0).Item("ChmAdd2") = IIf(IsDBNull(mvarChairmanAdd2), "", mvarChairmanAdd2)
                .Rows(0).Item("ChmAdd3") = IIf(IsDBNull(mvarChairmanAdd3), "", mvarChairmanAdd3)
                .Rows(0).Item("ChmCity") = IIf(IsDBNull(mvarChairmanCity), "", mvarChairmanCity)
                ' ChmPin falls back to 0 rather than an empty string, since it is tested the same
                ' way as the numeric codes above.
                .Rows(0).Item("ChmPin") = IIf(IsDBNull(mvarChairmanPin), 0, mvarChairmanPin)
                ' The chairman's from and to dates use the usual IsDateNull check, so either can
                ' be NULL on its own.
                If IsDateNull(mvarChairmanFromDate) Then
                    .Rows(0).Item("ChmFromDate") = DBNull.Value
                Else
                    .Rows(0).Item("ChmFromDate") = GetDateForDB(mvarChairmanFromDate)
                End If
                If IsDateNull(mvarChairmanToDate) Then
                    .Rows(0).Item("ChmToDate") = DBNull.Value
                Else
                    .Rows(0).Item("ChmToDate") = GetDateForDB(mvarChairmanToDate)
                End If
                ' The secretary block follows the chairman block: text falls back to an empty
                ' string, the pin to 0, and the dates to DBNull.Value.
                .Rows(0).Item("secName") = IIf(IsDBNull(mvarSecretaryName), "", mvarSecretaryName)
                .Rows(0).Item("secAdd1") = IIf(IsDBNull(mvarSecretaryAdd1), "", mvarSecretaryAdd1)
                .Rows(0).Item("secAdd2") = IIf(IsDBNull(mvarSecretaryAdd2), "", mvarSecretaryAdd2)
                .Rows(0).Item("secAdd3") = IIf(IsDBNull(mvarSecretaryAdd3), "", mvarSecretaryAdd3)
                .Rows(0).Item("secCity") = IIf(IsDBNull(mvarSecretaryCity), "", mvarSecretaryCity)
                .Rows(0).Item("secPin") = IIf(IsDBNull(mvarSecretaryPin), 0, mvarSecretaryPin)
                If IsDateNull(mvarSecretaryFromDate) Then
                    .Rows(0).Item("secFromDate") = DBNull.Value
                Else
                    .Rows(0).Item("secFromDate") = GetDateForDB(mvarSecretaryFromDate)
                End If
                If IsDateNull(mvarSecretaryToDate) Then
                    .Rows(0).Item("secToDate") = DBNull.Value
                Else
                    .Rows(0).Item("secToDate") = GetDateForDB(mvarSecretaryToDate)
                End If
                .Rows(0).Item("secCity") = IIf(IsDBNull(mvarSecretaryCity), "", mvarSecretaryCity)
                ' VisaNo and VisaCountry fall back to an empty string on DBNull, like the chairman
                ' and secretary text.
                .Rows(0).Item("VisaNo") = IIf(IsDBNull(mvarVisaNo), "", mvarVisaNo)
                .Rows(0).Item("VisaCountry") = IIf(IsDBNull(mvarVisaCountry), "", mvarVisaCountry)
                ' The property and column are both spelled VisaIsuueDate. Any rename has to change
                ' both.
                If IsDateNull(VisaIsuueDate) Then
                    .Rows(0).Item("VisaIsuueDate") = DBNull.Value
                Else
                    .Rows(0).Item("VisaIsuueDate") = GetDateForDB(VisaIsuueDate)
                End If
                If IsDateNull(VisaExpiryDate) Then
                    .Rows(0).Item("VisaExpiryDate") = DBNull.Value
                Else
                    .Rows(0).Item("VisaExpiryDate") = GetDateForDB(VisaExpiryDate)
                End If
                .Rows(0).Item("VisaType") = IIf(IsDBNull(mvarVisaType), DBNull.Value, mvarVisaType)
                ' IsInoperative uses the Int16 sentinel. Its date and the last account close date
                ' below are converted directly, with no IsDateNull branch.
                .Rows(0).Item("IsInoperative") = IIf(mvarIsInoperative = SQLNull.Int16, DBNull.Value, mvarIsInoperative)
                .Rows(0).Item("InOperativeDate") = GetDateForDB(mvarInOperativeDate)
                .Rows(0).Item("LastAcCloseDate") = GetDateForDB(mvarLastAcCloseDate)
                ' CustAge uses the Int32 sentinel, while the neighbouring registration, staff and
                ' NRI codes use Int16.
                .Rows(0).Item("CustAge") = IIf(CustAge = SQLNull.Int32, DBNull.Value, CustAge)
                .Rows(0).Item("BussinessRegType") = IIf(BussinessRegType = SQLNull.Int16, DBNull.Value, BussinessRegType)
                .Rows(0).Item("BussinessRegNo") = IIf(BussinessRegNo = "", DBNull.Value, BussinessRegNo)
                .Rows(0).Item("EmpStaffCategory") = IIf(EmpStaffCategory = SQLNull.Int16, DBNull.Value, EmpStaffCategory)
                .Rows(0).Item("NPAProjectedCode") = IIf(NPAProjectedCode = SQLNull.Int16, DBNull.Value, NPAProjectedCode)
                .Rows(0).Item("NRIType") = IIf(NRIType = SQLNull.Int16, DBNull.Value, NRIType)
                ' CustIssueDate, CustExpireDate and CustIssuePlace fill the CitizenIdIssue
                ' columns. Both dates go through GetDateForDB with no IsDateNull check, while the
                ' place follows the empty-string rule.
                .Rows(0).Item("CitizenIdIssueDate") = GetDateForDB(CustIssueDate)
                .Rows(0).Item("CitizenIdIssueExpireDate") = GetDateForDB(CustExpireDate)
                .Rows(0).Item("CitizenIdIssuePlace") = IIf(CustIssuePlace = "", DBNull.Value, CustIssuePlace)
                .Rows(0).Item("RegistrationAuthority") = IIf(RegistrationAuthority = "", DBNull.Value, RegistrationAuthority)
                ' An unset TurnOver is stored as 0, not NULL. TurnOverCurrency and TurnOverFreq
                ' below are tested on their own, so a currency can be NULL while the amount is 0.
                .Rows(0).Item("turnover") = IIf(TurnOver = SQLNull.Dec, 0, TurnOver)
                .Rows(0).Item("Landmark") = IIf(Landmark = "", DBNull.Value, Landmark)
                .Rows(0).Item("PerLandmark") = IIf(PerLandmark = "", DBNull.Value, PerLandmark)
                .Rows(0).Item("OfficeLandmark") = IIf(OfficeLandmark = "", DBNull.Value, OfficeLandmark)
                ' PEP is tested against the Int32 sentinel, unlike the Int16 codes that follow it.
                .Rows(0).Item("PEP") = IIf(PEP = SQLNull.Int32, DBNull.Value, PEP)
                .Rows(0).Item("AnnualIncomeCurrency") = IIf(AnnualIncomeCurrency = "", DBNull.Value, AnnualIncomeCurrency)
                .Rows(0).Item("TurnOverCurrency") = IIf(TurnOverCurrency = "", DBNull.Value, TurnOverCurrency)
                .Rows(0).Item("TurnOverFreq") = IIf(TurnOverFreq = SQLNull.Int16, DBNull.Value, TurnOverFreq)
                .Rows(0).Item("ReferenceBy") = IIf(ReferenceBy = SQLNull.Int16, DBNull.Value, ReferenceBy)
                .Rows(0).Item("RiskCategory") = IIf(RiskCategory = SQLNull.Int16, DBNull.Value, RiskCategory)
                ' RiskScore, CommunicationLanguage and AadharNumber end the list with no
                ' translation at all. Each value goes into the row as it is, so an empty string
                ' stays an empty string rather than becoming NULL.
                .Rows(0).Item("RiskScore") = mvarRiskScore
                .Rows(0).Item("IsSuspicious") = IIf(IsSuspicious = SQLNull.Int16, DBNull.Value, IsSuspicious)
                .Rows(0).Item("CommunicationLanguage") = CommunicationLanguage
                .Rows(0).Item("AadharNumber") = AadharNumber

            End With
        End If
    End Sub

End Class
