' Holds a customer master form's per-field settings as Short codes, one private field behind one
' public read/write property, together with one code per form tab. Data enters only through a
' property setter, which stores the value in that property's own field, and leaves only through
' the matching getter, which returns it unchanged. No member declared here computes, validates or
' links one setting to another. The fields are instance members rather than Shared, so two
' instances keep separate sets, and setting a value on one never shows up on the other. No call
' order is required, but a setting read before its setter has run returns its default.
Imports Solroza.Banking.CBS.CBSMsg
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bCustomerDefaultPara
    Inherits BusinessCommon
    ''' <summary>
    ''' Holds one Short setting code per customer master field and per form tab, each read and
    ''' written through a matching property. No setter checks its value. Any Short from -32768 to
    ''' 32767 is stored as given, including negatives such as -1. A wider value such as 40000 cannot
    ''' be stored, and converting it to Short raises an OverflowException. The constant is the fully
    ''' qualified name of this class and must change with the namespace or class name.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerDefaultPara"
    ''' <summary>
    ''' Every setting from here on is a Short code with a default of 0, except mvarNature.
    ''' </summary>
    Private mvarCustBaseType As Short
    ''' <summary>
    ''' Title, Name and ShortName each have their own field, so these settings change one at a time.
    ''' Setting Name to 3 leaves Title and ShortName at whatever they already held.
    ''' </summary>
    Private mvarTitle As Short
    Private mvarName As Short
    Private mvarShortName As Short
    Private mvarBirthDate As Short
    Private mvarAnniversaryDate As Short
    Private mvarSex As Short
    ''' <summary>
    ''' The three residential address lines are three named fields rather than an array. Each line's
    ''' code is read and written by its own property, and a fourth line would need a new field and a
    ''' new property.
    ''' </summary>
    Private mvarResAddress1 As Short
    Private mvarResAddress2 As Short
    Private mvarResAddress3 As Short
    ''' <summary>
    ''' The residential, office, contact and employer-office pin settings are four unrelated fields:
    ''' mvarResPin, mvarOffPin, mvarContactPin and mvarEmpOfficePincode. Copying a code from one to
    ''' another is left to the caller.
    ''' </summary>
    Private mvarResPin As Short
    Private mvarResPhone1 As Short
    Private mvarResPhone2 As Short
    Private mvarResFax As Short
    ''' <summary>
    ''' The office-side settings from here to mvarOffFax mirror the residential group above, field
    ''' for field. They share no storage with it, so setting OffPhone1 leaves ResPhone1 unchanged.
    ''' </summary>
    Private mvarOffice As Short
    Private mvarDesignation As Short
    Private mvarOfficeAddress1 As Short
    Private mvarOfficeAddress2 As Short
    Private mvarOfficeAddress3 As Short
    Private mvarOffPin As Short
    Private mvarOffPhone1 As Short
    Private mvarOffPhone2 As Short
    Private mvarOffFax As Short
    ''' <summary>
    ''' mvarEmailID, mvarCorrEmail and mvarEmailAllowed are three separate codes. Changing
    ''' EmailAllowed does not touch EmailID or CorrEmail.
    ''' </summary>
    Private mvarEmailID As Short
    Private mvarWeb As Short
    Private mvarCellPhone As Short
    Private mvarMembertype As Short
    ''' <summary>
    ''' mvarPAN and mvarPanNoChangeTinNo differ in more than case, so they are two fields. Visual
    ''' Basic identifiers ignore case, so a new field spelt mvarpan would clash with this one and
    ''' fail to compile.
    ''' </summary>
    Private mvarPAN As Short
    Private mvarBSRCode As Short
    Private mvarCategory As Short
    Private mvarCountry As Short
    Private mvarConstitution As Short
    Private mvarClassification As Short
    Private mvarOccupation As Short
    Private mvarLocation As Short
    ''' <summary>
    ''' The minor setting is stored apart from the guardian settings. Nothing here changes a
    ''' guardian code when Minor is set, so any link between them has to be made by whoever sets
    ''' them.
    ''' </summary>
    Private mvarMinor As Short
    Private mvarStaff As Short
    Private mvarITCode As Short
    ''' <summary>
    ''' The customer passport settings (number, issue date, expiry date, issue place) have guardian
    ''' counterparts in the mvarguardianPassport fields. The two sets never share a value.
    ''' </summary>
    Private mvarPassportNumber As Short
    Private mvarPassportIssueDate As Short
    Private mvarPassportExpiryDate As Short
    Private mvarPassportIssuePlace As Short
    Private mvarContactPerson As Short
    Private mvarContactAddress1 As Short
    Private mvarContactAddress2 As Short
    Private mvarContactAddress3 As Short
    Private mvarContactCity As Short
    Private mvarContactPin As Short
    Private mvarContactPhoneNo As Short
    Private mvarVIP As Short

    ''' <summary>
    ''' The Allowed settings are Short, not Boolean. Besides 0 they can hold any code such as 1, 2
    ''' or -1, and the getter returns exactly what was stored.
    ''' </summary>
    Private mvarEnqTerminalAllowed As Short
    Private mvarEnqTerminalPassword As Short
    Private mvarTeleBankingAllowed As Short
    Private mvarEBankAllowed As Short
    Private mvarATMAllowed As Short
    Private mvarWAPAllowed As Short
    Private mvarEmailAllowed As Short
    Private mvarRATAllowed As Short
    Private mvarCreditCardAllowed As Short
    ''' <summary>
    ''' CreditCardType, CreditCardIssueBy and CreditCardExpiryDate are stored whatever
    ''' CreditCardAllowed holds, because no setter reads another field.
    ''' </summary>
    Private mvarCreditCardType As Short
    Private mvarCreditCardIssueBy As Short
    Private mvarCreditCardExpiryDate As Short

    'IN Build175
    Private mvarEmpID As Short
    ''' <summary>
    ''' mvarRegistrationDate and mvarDateOfRegistration are separate fields behind RegistrationDate
    ''' and DateOfRegistration. One can read 1 while the other still reads 0.
    ''' </summary>
    Private mvarRegistrationNo As Short
    Private mvarRegistrationDate As Short

    'In Build176
    Private mvarCreditGrade As Short
    Private mvarCapAdqCode As Short
    Private mvarGuardianCustNo As Short 'In Build185
    Private mvarMemberNo As Short
    Private mvarLicenceNo As Short

    Private mvarIdentityNo As Short
    ''' <summary>
    ''' TDS and TDSReason are independent codes. Setting TDSReason to a nonzero value while TDS
    ''' stays 0 is accepted without complaint.
    ''' </summary>
    Private mvarTDS As Short
    Private mvarTDSReason As Short

    ''' <summary>
    ''' StatementInd and StatementFrq are stored apart, so a frequency code is kept even when the
    ''' indicator code is 0.
    ''' </summary>
    Private mvarStatementInd As Short
    Private mvarStatementFrq As Short
    Private mvarCorrEmail As Short
    Private mvarTotalValueOfShares As Short
    Private mvarCustomerRemarks As Short
    Private mvarReligion As Short
    Private mvarCaste As Short
    ''' <summary>
    ''' mvarResCityCode and mvarCorrCityCode are separate from mvarContactCity, mvarEmpOfficeCity,
    ''' mvarChmCity and mvarSecCity. Each city setting is read only through its own property.
    ''' </summary>
    Private mvarResCityCode As Short
    Private mvarCorrCityCode As Short
    ''' <summary>
    ''' ExpImpCode keeps its own value and is not derived from ExRBICode or ImRBICode. Setting
    ''' either of those leaves it unchanged.
    ''' </summary>
    Private mvarExRBICode As Short
    Private mvarImRBICode As Short
    Private mvarExpImpCode As Short
    Private mvarPrefIBUserID As Short
    ''' <summary>
    ''' Provider1 pairs with CellNo1, and Provider2 with CellNo2, only by the number in their names.
    ''' The four fields are stored and read independently.
    ''' </summary>
    Private mvarProvider1 As Short
    Private mvarProvider2 As Short
    Private mvarCellNo1 As Short
    Private mvarCellNo2 As Short
    Private mvarManageBy As Short
    Private mvarMarital As Short
    Private mvarRelationMinor As Short
    Private mvarAnnualIncome As Short
    Private mvarElectroCard As Short
    Private mvarCitizenId As Short
    Private mvarFirmBranch As Short
    Private mvarPlaceIncorporated As Short
    Private mvarPlaceRegistration As Short
    Private mvarMemorandumArticles As Short
    Private mvarSTaxRegistration As Short
    Private mvarExciseTaxRegistration As Short
    Private mvarDateOfRegistration As Short
    Private mvarEducationQualification As Short
    ''' <summary>
    ''' The settings from mvarHouse to mvarComputer are plain Short codes like the rest. A value
    ''' such as 1 for Car is not reflected in Vehicle or TwoWheeler.
    ''' </summary>
    Private mvarHouse As Short
    Private mvarVehicle As Short
    Private mvarSalaried As Short
    Private mvarMedicalInsurance As Short
    Private mvarCar As Short
    Private mvarTwoWheeler As Short
    Private mvarCellOn As Short
    Private mvarComputer As Short
    ''' <summary>
    ''' ForeignDetails is spelt differently from FroeignDet1 to FroeignDet3, so a text search for
    ''' one spelling misses the other. The four values are independent.
    ''' </summary>
    Private mvarForeignDetails As Short
    Private mvarFroeignDet1 As Short
    Private mvarFroeignDet2 As Short
    Private mvarFroeignDet3 As Short
    ''' <summary>
    ''' FinancialDetails does not sum or depend on Assets, Liabilities or Turnover. All four are set
    ''' separately.
    ''' </summary>
    Private mvarFinancialDetails As Short
    Private mvarAssets As Short
    Private mvarLiabilities As Short
    Private mvarTurnover As Short
    ''' <summary>
    ''' The employer office address fields here are a different group from mvarEmployerAdd1 to
    ''' mvarEmployerAdd3 further down. Both three-line groups have their own storage.
    ''' </summary>
    Private mvarEmpOfficeAdd1 As Short
    Private mvarEmpOfficeAdd2 As Short
    Private mvarEmpOfficeAdd3 As Short
    Private mvarEmpOfficeCity As Short
    Private mvarEmpOfficePincode As Short
    ''' <summary>
    ''' mvarGrandFather, mvarMotherMaidenName and mvarFatherName hold unrelated codes, even though
    ''' they all name family members.
    ''' </summary>
    Private mvarGrandFather As Short
    Private mvarMotherMaidenName As Short

    ''' <summary>
    ''' Each name part has a plain field and a Local field, for example mvarFirstName and
    ''' mvarFirstNameLocal. The two are set independently, and one is never filled from the other.
    ''' </summary>
    Private mvarFirstName As Short
    Private mvarMiddleName As Short
    Private mvarLastName As Short
    Private mvarFirstNameLocal As Short
    Private mvarMiddleNameLocal As Short
    Private mvarLastNameLocal As Short
    ''' <summary>
    ''' The Local residential address fields parallel mvarResAddress1 to mvarResAddress3 and
    ''' mvarResCityCode, but they hold their own codes.
    ''' </summary>
    Private mvarResAdd1Local As Short
    Private mvarResAdd2Local As Short
    Private mvarResAdd3Local As Short
    Private mvarResCityLocal As Short
    Private mvarFatherName As Short
    Private mvarPlaceOfBrith As Short
    Private mvarEmployerName As Short
    Private mvarEmployerPosition As Short
    Private mvarEmployerAdd1 As Short
    Private mvarEmployerAdd2 As Short
    Private mvarEmployerAdd3 As Short
    Private mvarEmployerContactNo As Short
    ''' <summary>
    ''' mvarRelatedtoBankStaff, mvarStaffName and mvarStaff are three distinct settings. Setting one
    ''' does not change the other two.
    ''' </summary>
    Private mvarRelatedtoBankStaff As Short
    Private mvarStaffName As Short
    Private mvarPanNoChangeTinNo As Short
    Private mvarPrniciplePlaceOfOper As Short
    Private mvarDocReceOfArticleifIncor As Short
    Private mvarNatureOfBusiness As Short
    Private mvarOwnerOfBusiness As Short
    Private mvarOwnerShipType As Short
    Private mvarBoardResoluAuthoOpenOfAc As Short
    Private mvarLetterofRefeNoofMini As Short
    ''' <summary>
    ''' The three AuthoAgency fields (type, date and number) are stored independently, like the
    ''' other grouped settings.
    ''' </summary>
    Private mvarAuthoAgencyType As Short
    Private mvarAuthoAgencyDate As Short
    Private mvarAuthoAgencyNo As Short
    Private mvarNomineesInfo As Short
    Private mvarMultipleRemarks As Short
    Private mvarSocietyDetails As Short
    Private mvarSeniorCitizenMarkDate As Short
    Private mvarSBTaxRatePattern As Short
    Private mvarCustStatus As Short
    Private mvarPurpose As Short
    Private mvarSector As Short
    ''' <summary>
    ''' mvarCHealth and mvarcusthealth are two different identifiers, not one field written in two
    ''' cases. Each keeps its own code.
    ''' </summary>
    Private mvarCHealth As Short
    ''' <summary>
    ''' The Chm fields from here to mvarChmToDate and the Sec fields after them form two parallel
    ''' groups: a name, three address lines, city, pin and a from/to date pair. They also stand
    ''' apart from mvarChairmanNm and mvarSecretaryNm further down.
    ''' </summary>
    Private mvarChmName As Short
    Private mvarChmAdd1 As Short
    Private mvarChmAdd2 As Short
    Private mvarChmAdd3 As Short
    Private mvarChmCity As Short
    Private mvarChmPin As Short
    Private mvarChmFromDate As Short
    Private mvarChmToDate As Short
    Private mvarSecName As Short
    Private mvarSecAdd1 As Short
    Private mvarSecAdd2 As Short
    Private mvarSecAdd3 As Short
    Private mvarSecCity As Short
    Private mvarSecPin As Short
    Private mvarSecFromDate As Short
    Private mvarSecToDate As Short
    ''' <summary>
    ''' The visa settings (number, country, issue date, expiry date, type) are independent of the
    ''' passport settings and of mvarCountry.
    ''' </summary>
    Private mvarVisaNo As Short
    Private mvarVisaCountry As Short
    Private mvarVisaIsuueDate As Short
    Private mvarVisaExpiryDate As Short
    Private mvarVisaType As Short
    Private mvarcusthealth As Short
    ''' <summary>
    ''' mvarCOPMode, mvarTerm, mvarLegalStatus and mvarPeriod are unrelated Short codes despite
    ''' sitting together here.
    ''' </summary>
    Private mvarCOPMode As Short
    Private mvarTerm As Short

    Private mvarLegalStatus As Short
    Private mvarPeriod As Short
    ''' <summary>
    ''' This is the only Integer field here; every other setting is a Short. A value held here may
    ''' therefore fall outside -32768 to 32767, and it overflows if converted to Short.
    ''' </summary>
    Private mvarNature As Integer
    ''' <summary>
    ''' mvarRState and mvarCState are two separate codes. Neither one is copied into the other.
    ''' </summary>
    Private mvarRState As Short
    Private mvarCState As Short

    ''' <summary>
    ''' mvarForm60 and mvarForm61 are independent, so both can hold nonzero codes at once.
    ''' </summary>
    Private mvarForm60 As Short
    Private mvarForm61 As Short

    ''' <summary>
    ''' One code per tab of the customer form. The guardian tab's code is mvarGuardianTab, declared
    ''' further down with the guardian settings.
    ''' </summary>
    Private mvarGeneralTab As Short
    ''' <summary>
    ''' Tab codes share the Short type and the default of 0 with the field codes. Only the name
    ''' tells a tab setting from a field setting.
    ''' </summary>
    Private mvarCorresTab As Short
    Private mvarOtherTab As Short
    Private mvarContactDtlTab As Short
    Private mvarOtherFacilityTab As Short
    Private mvarKYCInfoTab As Short
    Private mvarCustAddInfoTab As Short

    ' Program Defined Public Properties
    Private mvarCustcityidIssuePalce As Short
    Private mvarCustcityidIssueDate As Short
    Private mvarCustcityidExpireDate As Short
    Private mvarEmployeeName As Short

    ''' <summary>
    ''' The guardian fields start with lowercase mvarguardian. Visual Basic ignores case, so
    ''' mvarGuardianName would name this same field, and declaring both would not compile.
    ''' </summary>
    Private mvarguardianName As Short
    Private mvarguardianBirthDate As Short
    Private mvarguardianAdd1 As Short
    Private mvarguardianAdd2 As Short
    Private mvarguardianAdd3 As Short
    Private mvarguardianPassportNo As Short
    Private mvarguardianPassportIssueDate As Short
    Private mvarguardianPassportExpireDate As Short
    Private mvarguardianPassportIssuePlace As Short
    ''' <summary>
    ''' The guardian citizen-id settings (id, issue date, expiry date, issue place, relation) are
    ''' five fields. Only some of them have property names that match their field names.
    ''' </summary>
    Private mvarguardianCityzenId As Short
    Private mvarguardiancellPhone As Short
    Private mvarguardianCityzenIssueDate As Short
    Private mvarguardianCityzenIDExpireDate As Short
    Private mvarguardianCityzenIDIssuePlace As Short
    Private mvarguardianCityzenIDRelationMinor As Short
    Private mvarGuardianTab As Short
    Private mvarChairmanNm As Short
    Private mvarSecretaryNm As Short
    Private mvarRegistrationAuthority As Short
    ''' <summary>
    ''' The expected remittance settings cover from and to, each with a country and a purpose, in
    ''' four independent fields.
    ''' </summary>
    Private mvarExpectedRemitFromCountry As Short
    Private mvarExpectedRemitFromPurpose As Short
    Private mvarExpectedRemitToCountry As Short
    Private mvarExpectedRemitToPurpose As Short
    ''' <summary>
    ''' mvarEmploymentYears and mvarRetirementDate are codes, not a count of years or a date.
    ''' Neither one is computed from the other.
    ''' </summary>
    Private mvarEmploymentYears As Short
    Private mvarFinancialDocuments As Short
    Private mvarRetirementDate As Short
    ''' <summary>
    ''' mvarLandmark, mvarperLandmark and mvarofficeLandmark are three separate settings, each with
    ''' its own stored code.
    ''' </summary>
    Private mvarLandmark As Short
    Private mvarperLandmark As Short
    Private mvarofficeLandmark As Short
    Private mvarReferenceBy As Short
    Private mvarEmployedIn As Short

    ''' <summary>
    ''' The three mvarTaz_ fields have underscores in their identifiers. They are stored like the
    ''' rest and are independent of each other.
    ''' </summary>
    Private mvarTaz_pagenumber As Short
    Private mvarTaz_volumenumber As Short
    Private mvarTaz_recordnumber As Short
    ''' <summary>
    ''' mvarIBAN, mvarCommunicationLanguage and mvarAdharCardNo are plain Short codes. An account or
    ''' card number could not fit a Short, so these hold settings about those fields.
    ''' </summary>
    Private mvarIBAN As Short
    Private mvarCommunicationLanguage As Short
    Private mvarAdharCardNo As Short
    ' ADO Object Variables
    Private rsMain As DataTable

    ''' <summary>
    ''' Assigns nothing, so every setting reads 0 until a caller sets it. A setting never assigned
    ''' cannot be told apart from one deliberately set to 0.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Backed by mvarCustcityidIssuePalce, whose name differs from this property's. Follow this
    ''' pairing when tracing reads and writes or renaming either one. The value is a setting code,
    ''' not a place.
    ''' </summary>
    Public Property CustCityzenIdPlace() As Short
        Get
            ' Assigning to the property name sets the value the getter returns, as Return would.
            ' The getters in this class have no other effect.
            CustCityzenIdPlace = mvarCustcityidIssuePalce
        End Get
        Set(ByVal Value As Short)
            ' Stores the value unchanged. Setting one property never changes another, because
            ' every property has its own field.
            mvarCustcityidIssuePalce = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mvarCustcityidIssueDate, the issue-date setting, although the property name leaves
    ''' out "Issue".
    ''' </summary>
    Public Property CustCityzenIdDate() As Short
        Get
            ' If this assignment were removed, the getter would return the Short default of 0
            ' whatever the field held, because Visual Basic returns the property's implicit result
            ' variable.
            CustCityzenIdDate = mvarCustcityidIssueDate
        End Get
        Set(ByVal Value As Short)
            ' Writes only the issue-date field. CustCityzenIdExpireDate and CustCityzenIdPlace
            ' keep their values.
            mvarCustcityidIssueDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from GuardianCityZenExpireDate, so the customer and guardian expiry settings
    ''' change independently.
    ''' </summary>
    Public Property CustCityzenIdExpireDate() As Short
        Get
            CustCityzenIdExpireDate = mvarCustcityidExpireDate
        End Get
        Set(ByVal Value As Short)
            mvarCustcityidExpireDate = Value
        End Set
    End Property

    ''' <summary>
    ''' The guardian's birth date setting is stored apart from the customer's own BirthDate. Setting
    ''' one leaves the other at its previous code.
    ''' </summary>
    Public Property GuardianBirthDate() As Short
        Get
            GuardianBirthDate = mvarguardianBirthDate
        End Get
        Set(ByVal Value As Short)
            mvarguardianBirthDate = Value
        End Set
    End Property

    Public Property GuardianPassportIssueDate() As Short
        Get
            GuardianPassportIssueDate = mvarguardianPassportIssueDate
        End Get
        Set(ByVal Value As Short)
            mvarguardianPassportIssueDate = Value
        End Set
    End Property

    Public Property GuardianCityZenIssueDate() As Short
        Get
            GuardianCityZenIssueDate = mvarguardianCityzenIssueDate
        End Get
        Set(ByVal Value As Short)
            mvarguardianCityzenIssueDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mvarguardianCityzenIDExpireDate, not by a field named after this property.
    ''' </summary>
    Public Property GuardianCityZenExpireDate() As Short
        Get
            ' Reads the guardian citizen-id expiry field, which CustCityzenIdExpireDate never
            ' writes.
            GuardianCityZenExpireDate = mvarguardianCityzenIDExpireDate
        End Get
        Set(ByVal Value As Short)
            mvarguardianCityzenIDExpireDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Example: setting PassportExpiryDate to 2 and GuardianPassportExpireDate to 5 leaves them
    ''' reading 2 and 5, since each property uses only its own field.
    ''' </summary>
    Public Property GuardianPassportExpireDate() As Short
        Get
            GuardianPassportExpireDate = mvarguardianPassportExpireDate
        End Get
        Set(ByVal Value As Short)
            mvarguardianPassportExpireDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns a Short code, not the guardian's name text.
    ''' </summary>
    Public Property GuardianName() As Short
        Get
            GuardianName = mvarguardianName
        End Get
        Set(ByVal Value As Short)
            mvarguardianName = Value
        End Set
    End Property

    Public Property GuardianAdd1() As Short
        Get
            GuardianAdd1 = mvarguardianAdd1
        End Get
        Set(ByVal Value As Short)
            mvarguardianAdd1 = Value
        End Set
    End Property

    Public Property GuardianAdd2() As Short
        Get
            GuardianAdd2 = mvarguardianAdd2
        End Get
        Set(ByVal Value As Short)
            mvarguardianAdd2 = Value
        End Set
    End Property

    Public Property GuardianAdd3() As Short
        Get
            GuardianAdd3 = mvarguardianAdd3
        End Get
        Set(ByVal Value As Short)
            mvarguardianAdd3 = Value
        End Set
    End Property

    ''' <summary>
    ''' GuardianPassportNo and PassportNumber are backed by different fields. Neither one defaults
    ''' to the other's value.
    ''' </summary>
    Public Property GuardianPassportNo() As Short
        Get
            GuardianPassportNo = mvarguardianPassportNo
        End Get
        Set(ByVal Value As Short)
            mvarguardianPassportNo = Value
        End Set
    End Property

    Public Property GuardianCityzenId() As Short
        Get
            GuardianCityzenId = mvarguardianCityzenId
        End Get
        Set(ByVal Value As Short)
            mvarguardianCityzenId = Value
        End Set
    End Property

    ''' <summary>
    ''' GuardianCellPhone is independent of CellPhone, CellNo1 and CellNo2.
    ''' </summary>
    Public Property GuardianCellPhone() As Short
        Get
            GuardianCellPhone = mvarguardiancellPhone
        End Get
        Set(ByVal Value As Short)
            mvarguardiancellPhone = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mvarguardianCityzenIDIssuePlace. The property name drops "zen" and "ID", so trace
    ''' it by the field name.
    ''' </summary>
    Public Property GuardianCityIssuePlace() As Short
        Get
            GuardianCityIssuePlace = mvarguardianCityzenIDIssuePlace
        End Get
        Set(ByVal Value As Short)
            mvarguardianCityzenIDIssuePlace = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mvarguardianCityzenIDRelationMinor. That field is separate from mvarRelationMinor
    ''' behind RelationMinor, so the two settings can hold different codes.
    ''' </summary>
    Public Property GuardianRelationShipMinior() As Short
        Get
            GuardianRelationShipMinior = mvarguardianCityzenIDRelationMinor
        End Get
        Set(ByVal Value As Short)
            mvarguardianCityzenIDRelationMinor = Value
        End Set
    End Property

    ''' <summary>
    ''' Both GuardianPassportIssuePlace and GuardianCityIssuePlace are issue places, but they sit in
    ''' two fields and can differ.
    ''' </summary>
    Public Property GuardianPassportIssuePlace() As Short
        Get
            GuardianPassportIssuePlace = mvarguardianPassportIssuePlace
        End Get
        Set(ByVal Value As Short)
            mvarguardianPassportIssuePlace = Value
        End Set
    End Property

    ''' <summary>
    ''' Code for the guardian tab of the form, stored apart from the guardian field codes. The other
    ''' tab codes are the fields from mvarGeneralTab to mvarCustAddInfoTab.
    ''' </summary>
    Public Property GuardianTab() As Short
        Get
            GuardianTab = mvarGuardianTab
        End Get
        Set(ByVal Value As Short)
            mvarGuardianTab = Value
        End Set
    End Property

    Public Property CustBaseType() As Short
        Get
            CustBaseType = mvarCustBaseType
        End Get
        Set(ByVal Value As Short)
            mvarCustBaseType = Value
        End Set
    End Property

    Public Property Title() As Short
        Get
            Title = mvarTitle
        End Get
        Set(ByVal Value As Short)
            mvarTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' This is a Short, so it is the setting code for the name field, not the customer's name.
    ''' FirstName, MiddleName and LastName keep their own separate codes.
    ''' </summary>
    Public Property Name() As Short
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As Short)
            mvarName = Value
        End Set
    End Property

    ''' <summary>
    ''' ShortName has no link to Name. Setting ShortName to 7 leaves Name unchanged.
    ''' </summary>
    Public Property ShortName() As Short
        Get
            ShortName = mvarShortName
        End Get
        Set(ByVal Value As Short)
            mvarShortName = Value
        End Set
    End Property

    ''' <summary>
    ''' Like every date-named setting here, this is a Short code for the birth date field, not a
    ''' date.
    ''' </summary>
    Public Property BirthDate() As Short
        Get
            BirthDate = mvarBirthDate
        End Get
        Set(ByVal Value As Short)
            mvarBirthDate = Value
        End Set
    End Property

    ''' <summary>
    ''' AnniversaryDate is unrelated to BirthDate. A value of 4 here leaves BirthDate as it was.
    ''' </summary>
    Public Property AnniversaryDate() As Short
        Get
            AnniversaryDate = mvarAnniversaryDate
        End Get
        Set(ByVal Value As Short)
            mvarAnniversaryDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Any Short is kept and returned as given, so a code outside the values a caller expects has
    ''' to be caught by that caller.
    ''' </summary>
    Public Property Sex() As Short
        Get
            Sex = mvarSex
        End Get
        Set(ByVal Value As Short)
            mvarSex = Value
        End Set
    End Property

    Public Property ResAddress1() As Short
        Get
            ResAddress1 = mvarResAddress1
        End Get
        Set(ByVal Value As Short)
            mvarResAddress1 = Value
        End Set
    End Property

    Public Property ResAddress2() As Short
        Get
            ResAddress2 = mvarResAddress2
        End Get
        Set(ByVal Value As Short)
            mvarResAddress2 = Value
        End Set
    End Property

    Public Property ResAddress3() As Short
        Get
            ResAddress3 = mvarResAddress3
        End Get
        Set(ByVal Value As Short)
            mvarResAddress3 = Value
        End Set
    End Property

    ''' <summary>
    ''' A Short cannot hold a six-digit number such as 400001, which is above 32767. This property
    ''' therefore carries a code about the pin field, not a pin value.
    ''' </summary>
    Public Property ResPin() As Short
        Get
            ResPin = mvarResPin
        End Get
        Set(ByVal Value As Short)
            mvarResPin = Value
        End Set
    End Property

    ''' <summary>
    ''' A phone number such as 9876543210 is far above the Short maximum of 32767, so this is a
    ''' field code, not a number to dial.
    ''' </summary>
    Public Property ResPhone1() As Short
        Get
            ResPhone1 = mvarResPhone1
        End Get
        Set(ByVal Value As Short)
            mvarResPhone1 = Value
        End Set
    End Property

    Public Property ResPhone2() As Short
        Get
            ResPhone2 = mvarResPhone2
        End Get
        Set(ByVal Value As Short)
            mvarResPhone2 = Value
        End Set
    End Property

    Public Property ResFax() As Short
        Get
            ResFax = mvarResFax
        End Get
        Set(ByVal Value As Short)
            mvarResFax = Value
        End Set
    End Property

    ''' <summary>
    ''' Office is a separate setting from OfficeAddress1 to OfficeAddress3 and from Designation.
    ''' </summary>
    Public Property Office() As Short
        Get
            Office = mvarOffice
        End Get
        Set(ByVal Value As Short)
            mvarOffice = Value
        End Set
    End Property

    Public Property Designation() As Short
        Get
            Designation = mvarDesignation
        End Get
        Set(ByVal Value As Short)
            mvarDesignation = Value
        End Set
    End Property

    Public Property OfficeAddress1() As Short
        Get
            OfficeAddress1 = mvarOfficeAddress1
        End Get
        Set(ByVal Value As Short)
            mvarOfficeAddress1 = Value
        End Set
    End Property

    Public Property OfficeAddress2() As Short
        Get
            OfficeAddress2 = mvarOfficeAddress2
        End Get
        Set(ByVal Value As Short)
            mvarOfficeAddress2 = Value
        End Set
    End Property

    Public Property OfficeAddress3() As Short
        Get
            OfficeAddress3 = mvarOfficeAddress3
        End Get
        Set(ByVal Value As Short)
            mvarOfficeAddress3 = Value
        End Set
    End Property

    Public Property OffPin() As Short
        Get
            OffPin = mvarOffPin
        End Get
        Set(ByVal Value As Short)
            mvarOffPin = Value
        End Set
    End Property

    Public Property OffPhone1() As Short
        Get
            OffPhone1 = mvarOffPhone1
        End Get
        Set(ByVal Value As Short)
            mvarOffPhone1 = Value
        End Set
    End Property

    Public Property OffPhone2() As Short
        Get
            OffPhone2 = mvarOffPhone2
        End Get
        Set(ByVal Value As Short)
            mvarOffPhone2 = Value
        End Set
    End Property

    Public Property OffFax() As Short
        Get
            OffFax = mvarOffFax
        End Get
        Set(ByVal Value As Short)
            mvarOffFax = Value
        End Set
    End Property

    ''' <summary>
    ''' Carries the code for the e-mail field only. EmailAllowed and CorrEmail are set through their
    ''' own properties.
    ''' </summary>
    Public Property EmailID() As Short
        Get
            EmailID = mvarEmailID
        End Get
        Set(ByVal Value As Short)
            mvarEmailID = Value
        End Set
    End Property

    Public Property Web() As Short
        Get
            Web = mvarWeb
        End Get
        Set(ByVal Value As Short)
            mvarWeb = Value
        End Set
    End Property

    Public Property CellPhone() As Short
        Get
            CellPhone = mvarCellPhone
        End Get
        Set(ByVal Value As Short)
            mvarCellPhone = Value
        End Set
    End Property

    ''' <summary>
    ''' Membertype and MemberNo are backed by different fields. Setting one leaves the other
    ''' unchanged.
    ''' </summary>
    Public Property Membertype() As Short
        Get
            Membertype = mvarMembertype
        End Get
        Set(ByVal Value As Short)
            mvarMembertype = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads mvarPAN only. The PanNoChangeTinNo setting is kept in a different field.
    ''' </summary>
    Public Property PAN() As Short
        Get
            PAN = mvarPAN
        End Get
        Set(ByVal Value As Short)
            mvarPAN = Value
        End Set
    End Property

    Public Property BSRCode() As Short
        Get
            BSRCode = mvarBSRCode
        End Get
        Set(ByVal Value As Short)
            mvarBSRCode = Value
        End Set
    End Property

    Public Property Category() As Short
        Get
            Category = mvarCategory
        End Get
        Set(ByVal Value As Short)
            mvarCategory = Value
        End Set
    End Property

    ''' <summary>
    ''' Country, VisaCountry and the expected remittance country settings are separate codes.
    ''' Setting Country to 9 changes none of the others.
    ''' </summary>
    Public Property Country() As Short
        Get
            Country = mvarCountry
        End Get
        Set(ByVal Value As Short)
            mvarCountry = Value
        End Set
    End Property

    Public Property Constitution() As Short
        Get
            Constitution = mvarConstitution
        End Get
        Set(ByVal Value As Short)
            mvarConstitution = Value
        End Set
    End Property

    Public Property Classification() As Short
        Get
            Classification = mvarClassification
        End Get
        Set(ByVal Value As Short)
            mvarClassification = Value
        End Set
    End Property

    Public Property Occupation() As Short
        Get
            Occupation = mvarOccupation
        End Get
        Set(ByVal Value As Short)
            mvarOccupation = Value
        End Set
    End Property

    Public Property Location() As Short
        Get
            Location = mvarLocation
        End Get
        Set(ByVal Value As Short)
            mvarLocation = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the minor setting as stored. No guardian setting is read or updated here.
    ''' </summary>
    Public Property Minor() As Short
        Get
            Minor = mvarMinor
        End Get
        Set(ByVal Value As Short)
            mvarMinor = Value
        End Set
    End Property

    Public Property Staff() As Short
        Get
            Staff = mvarStaff
        End Get
        Set(ByVal Value As Short)
            mvarStaff = Value
        End Set
    End Property

    Public Property ITCode() As Short
        Get
            ITCode = mvarITCode
        End Get
        Set(ByVal Value As Short)
            mvarITCode = Value
        End Set
    End Property

    ''' <summary>
    ''' A Short cannot hold most passport numbers, so this is a field code, not the passport number
    ''' itself.
    ''' </summary>
    Public Property PassportNumber() As Short
        Get
            PassportNumber = mvarPassportNumber
        End Get
        Set(ByVal Value As Short)
            mvarPassportNumber = Value
        End Set
    End Property

    Public Property PassportIssueDate() As Short
        Get
            PassportIssueDate = mvarPassportIssueDate
        End Get
        Set(ByVal Value As Short)
            mvarPassportIssueDate = Value
        End Set
    End Property

    Public Property PassportExpiryDate() As Short
        Get
            PassportExpiryDate = mvarPassportExpiryDate
        End Get
        Set(ByVal Value As Short)
            mvarPassportExpiryDate = Value
        End Set
    End Property

    Public Property PassportIssuePlace() As Short
        Get
            PassportIssuePlace = mvarPassportIssuePlace
        End Get
        Set(ByVal Value As Short)
            mvarPassportIssuePlace = Value
        End Set
    End Property

    ''' <summary>
    ''' ContactPerson and the contact address, city, pin and phone settings are six independent
    ''' fields.
    ''' </summary>
    Public Property ContactPerson() As Short
        Get
            ContactPerson = mvarContactPerson
        End Get
        Set(ByVal Value As Short)
            mvarContactPerson = Value
        End Set
    End Property

    Public Property ContactAddress1() As Short
        Get
            ContactAddress1 = mvarContactAddress1
        End Get
        Set(ByVal Value As Short)
            mvarContactAddress1 = Value
        End Set
    End Property

    Public Property ContactAddress2() As Short
        Get
            ContactAddress2 = mvarContactAddress2
        End Get
        Set(ByVal Value As Short)
            mvarContactAddress2 = Value
        End Set
    End Property

    Public Property ContactAddress3() As Short
        Get
            ContactAddress3 = mvarContactAddress3
        End Get
        Set(ByVal Value As Short)
            mvarContactAddress3 = Value
        End Set
    End Property

    ''' <summary>
    ''' ContactCity is not tied to ResCityCode or CorrCityCode, so each can hold a different code.
    ''' </summary>
    Public Property ContactCity() As Short
        Get
            ContactCity = mvarContactCity
        End Get
        Set(ByVal Value As Short)
            mvarContactCity = Value
        End Set
    End Property

    Public Property ContactPin() As Short
        Get
            ContactPin = mvarContactPin
        End Get
        Set(ByVal Value As Short)
            mvarContactPin = Value
        End Set
    End Property

    Public Property ContactPhoneNo() As Short
        Get
            ContactPhoneNo = mvarContactPhoneNo
        End Get
        Set(ByVal Value As Short)
            mvarContactPhoneNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Like the other flag-like settings, VIP is a Short, so values other than 0 and 1 are stored
    ''' without change.
    ''' </summary>
    Public Property VIP() As Short
        Get
            VIP = mvarVIP
        End Get
        Set(ByVal Value As Short)
            mvarVIP = Value
        End Set
    End Property

    Public Property EnqTerminalAllowed() As Short
        Get
            EnqTerminalAllowed = mvarEnqTerminalAllowed
        End Get
        Set(ByVal Value As Short)
            mvarEnqTerminalAllowed = Value
        End Set
    End Property

    ''' <summary>
    ''' This is a Short setting code for the enquiry terminal password field, not a password.
    ''' </summary>
    Public Property EnqTerminalPassword() As Short
        Get
            EnqTerminalPassword = mvarEnqTerminalPassword
        End Get
        Set(ByVal Value As Short)
            mvarEnqTerminalPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' TeleBankingAllowed, EBankAllowed, ATMAllowed, WAPAllowed, EmailAllowed and RATAllowed are
    ''' separate fields. Setting one to 1 leaves the others at their current codes.
    ''' </summary>
    Public Property TeleBankingAllowed() As Short
        Get
            TeleBankingAllowed = mvarTeleBankingAllowed
        End Get
        Set(ByVal Value As Short)
            mvarTeleBankingAllowed = Value
        End Set
    End Property

    Public Property EBankAllowed() As Short
        Get
            EBankAllowed = mvarEBankAllowed
        End Get
        Set(ByVal Value As Short)
            mvarEBankAllowed = Value
        End Set
    End Property

    Public Property ATMAllowed() As Short
        Get
            ATMAllowed = mvarATMAllowed
        End Get
        Set(ByVal Value As Short)
            mvarATMAllowed = Value
        End Set
    End Property

    Public Property WAPAllowed() As Short
        Get
            WAPAllowed = mvarWAPAllowed
        End Get
        Set(ByVal Value As Short)
            mvarWAPAllowed = Value
        End Set
    End Property

    Public Property EmailAllowed() As Short
        Get
            EmailAllowed = mvarEmailAllowed
        End Get
        Set(ByVal Value As Short)
            mvarEmailAllowed = Value
        End Set
    End Property

    Public Property RATAllowed() As Short
        Get
            RATAllowed = mvarRATAllowed
        End Get
        Set(ByVal Value As Short)
            mvarRATAllowed = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns CreditCardAllowed as stored. The other credit card settings are neither cleared nor
    ''' checked when it changes.
    ''' </summary>
    Public Property CreditCardAllowed() As Short
        Get
            CreditCardAllowed = mvarCreditCardAllowed
        End Get
        Set(ByVal Value As Short)
            mvarCreditCardAllowed = Value
        End Set
    End Property

    Public Property CreditCardType() As Short
        Get
            CreditCardType = mvarCreditCardType
        End Get
        Set(ByVal Value As Short)
            mvarCreditCardType = Value
        End Set
    End Property

    Public Property CreditCardIssueBy() As Short
        Get
            CreditCardIssueBy = mvarCreditCardIssueBy
        End Get
        Set(ByVal Value As Short)
            mvarCreditCardIssueBy = Value
        End Set
    End Property

    ''' <summary>
    ''' A Short code for the expiry date field, not a date value.
    ''' </summary>
    Public Property CreditCardExpiryDate() As Short
        Get
            CreditCardExpiryDate = mvarCreditCardExpiryDate
        End Get
        Set(ByVal Value As Short)
            mvarCreditCardExpiryDate = Value
        End Set
    End Property

    ''' <summary>
    ''' EmpID is independent of mvarEmployeeName, which sits in another field.
    ''' </summary>
    Public Property EmpID() As Short
        Get
            EmpID = mvarEmpID
        End Get
        Set(ByVal Value As Short)
            mvarEmpID = Value
        End Set
    End Property

    ''' <summary>
    ''' RegistrationNo is independent of mvarRegistrationAuthority, and of the PlaceRegistration and
    ''' STaxRegistration settings.
    ''' </summary>
    Public Property RegistrationNo() As Short
        Get
            RegistrationNo = mvarRegistrationNo
        End Get
        Set(ByVal Value As Short)
            mvarRegistrationNo = Value
        End Set
    End Property

    Public Property RegistrationDate() As Short
        Get
            RegistrationDate = mvarRegistrationDate
        End Get
        Set(ByVal Value As Short)
            mvarRegistrationDate = Value
        End Set
    End Property

    ''' <summary>
    ''' CreditGrade and CapAdqCode are separate codes, with no ordering or range checked between
    ''' them.
    ''' </summary>
    Public Property CreditGrade() As Short
        Get
            CreditGrade = mvarCreditGrade
        End Get
        Set(ByVal Value As Short)
            mvarCreditGrade = Value
        End Set
    End Property

    Public Property CapAdqCode() As Short
        Get
            CapAdqCode = mvarCapAdqCode
        End Get
        Set(ByVal Value As Short)
            mvarCapAdqCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting code for the guardian customer number field, separate from GuardianName,
    ''' GuardianAdd1 and the other guardian settings.
    ''' </summary>
    Public Property GuardianCustNo() As Short
        Get
            GuardianCustNo = mvarGuardianCustNo
        End Get
        Set(ByVal Value As Short)
            mvarGuardianCustNo = Value
        End Set
    End Property

    Public Property MemberNo() As Short
        Get
            MemberNo = mvarMemberNo
        End Get
        Set(ByVal Value As Short)
            mvarMemberNo = Value
        End Set
    End Property

    Public Property LicenceNo() As Short
        Get
            LicenceNo = mvarLicenceNo
        End Get
        Set(ByVal Value As Short)
            mvarLicenceNo = Value
        End Set
    End Property

    ''' <summary>
    ''' IdentityNo is stored apart from CitizenId, LicenceNo and PassportNumber.
    ''' </summary>
    Public Property IdentityNo() As Short
        Get
            IdentityNo = mvarIdentityNo
        End Get
        Set(ByVal Value As Short)
            mvarIdentityNo = Value
        End Set
    End Property

    Public Property TDS() As Short
        Get
            TDS = mvarTDS
        End Get
        Set(ByVal Value As Short)
            mvarTDS = Value
        End Set
    End Property

    Public Property TDSReason() As Short
        Get
            TDSReason = mvarTDSReason
        End Get
        Set(ByVal Value As Short)
            mvarTDSReason = Value
        End Set
    End Property

    Public Property StatementInd() As Short
        Get
            StatementInd = mvarStatementInd
        End Get
        Set(ByVal Value As Short)
            mvarStatementInd = Value
        End Set
    End Property

    Public Property StatementFrq() As Short
        Get
            StatementFrq = mvarStatementFrq
        End Get
        Set(ByVal Value As Short)
            mvarStatementFrq = Value
        End Set
    End Property

    Public Property CorrEmail() As Short
        Get
            CorrEmail = mvarCorrEmail
        End Get
        Set(ByVal Value As Short)
            mvarCorrEmail = Value
        End Set
    End Property

    ''' <summary>
    ''' A share total such as 50000 would overflow a Short, so this holds a code about the field,
    ''' not an amount.
    ''' </summary>
    Public Property TotalValueOfShares() As Short
        Get
            TotalValueOfShares = mvarTotalValueOfShares
        End Get
        Set(ByVal Value As Short)
            mvarTotalValueOfShares = Value
        End Set
    End Property

    Public Property CustomerRemarks() As Short
        Get
            CustomerRemarks = mvarCustomerRemarks
        End Get
        Set(ByVal Value As Short)
            mvarCustomerRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' Religion and Caste are independent fields. Neither setter reads the other.
    ''' </summary>
    Public Property Religion() As Short
        Get
            Religion = mvarReligion
        End Get
        Set(ByVal Value As Short)
            mvarReligion = Value
        End Set
    End Property

    Public Property Caste() As Short
        Get
            Caste = mvarCaste
        End Get
        Set(ByVal Value As Short)
            mvarCaste = Value
        End Set
    End Property

    Public Property ResCityCode() As Short
        Get
            ResCityCode = mvarResCityCode
        End Get
        Set(ByVal Value As Short)
            mvarResCityCode = Value
        End Set
    End Property

    Public Property CorrCityCode() As Short
        Get
            CorrCityCode = mvarCorrCityCode
        End Get
        Set(ByVal Value As Short)
            mvarCorrCityCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads only mvarExRBICode. ImRBICode and ExpImpCode are not consulted.
    ''' </summary>
    Public Property ExRBICode() As Short
        Get
            ExRBICode = mvarExRBICode
        End Get
        Set(ByVal Value As Short)
            mvarExRBICode = Value
        End Set
    End Property

    Public Property ImRBICode() As Short
        Get
            ImRBICode = mvarImRBICode
        End Get
        Set(ByVal Value As Short)
            mvarImRBICode = Value
        End Set
    End Property

    Public Property ExpImpCode() As Short
        Get
            ExpImpCode = mvarExpImpCode
        End Get
        Set(ByVal Value As Short)
            mvarExpImpCode = Value
        End Set
    End Property

    ''' <summary>
    ''' A Short code for the preferred user id field, not a user id.
    ''' </summary>
    Public Property PrefIBUserID() As Short
        Get
            PrefIBUserID = mvarPrefIBUserID
        End Get
        Set(ByVal Value As Short)
            mvarPrefIBUserID = Value
        End Set
    End Property

    Public Property Provider1() As Short
        Get
            Provider1 = mvarProvider1
        End Get
        Set(ByVal Value As Short)
            mvarProvider1 = Value
        End Set
    End Property

    Public Property Provider2() As Short
        Get
            Provider2 = mvarProvider2
        End Get
        Set(ByVal Value As Short)
            mvarProvider2 = Value
        End Set
    End Property

    Public Property CellNo1() As Short
        Get
            CellNo1 = mvarCellNo1
        End Get
        Set(ByVal Value As Short)
            mvarCellNo1 = Value
        End Set
    End Property

    Public Property CellNo2() As Short
        Get
            CellNo2 = mvarCellNo2
        End Get
        Set(ByVal Value As Short)
            mvarCellNo2 = Value
        End Set
    End Property

    ''' <summary>
    ''' ManageBy is stored independently of Minor and of the guardian settings.
    ''' </summary>
    Public Property ManageBy() As Short
        Get
            ManageBy = mvarManageBy
        End Get
        Set(ByVal Value As Short)
            mvarManageBy = Value
        End Set
    End Property

    Public Property Marital() As Short
        Get
            Marital = mvarMarital
        End Get
        Set(ByVal Value As Short)
            mvarMarital = Value
        End Set
    End Property

    ''' <summary>
    ''' The customer-side minor relation setting. GuardianRelationShipMinior keeps its own value in
    ''' a different field.
    ''' </summary>
    Public Property RelationMinor() As Short
        Get
            RelationMinor = mvarRelationMinor
        End Get
        Set(ByVal Value As Short)
            mvarRelationMinor = Value
        End Set
    End Property

    ''' <summary>
    ''' An income such as 120000 exceeds the Short maximum of 32767, so this value is a code, not an
    ''' income figure.
    ''' </summary>
    Public Property AnnualIncome() As Short
        Get
            AnnualIncome = mvarAnnualIncome
        End Get
        Set(ByVal Value As Short)
            mvarAnnualIncome = Value
        End Set
    End Property

    Public Property ElectroCard() As Short
        Get
            ElectroCard = mvarElectroCard
        End Get
        Set(ByVal Value As Short)
            mvarElectroCard = Value
        End Set
    End Property

    ''' <summary>
    ''' Separate from GuardianCityzenId and from the CustCityzenId settings; each stores its own
    ''' code.
    ''' </summary>
    Public Property CitizenId() As Short
        Get
            CitizenId = mvarCitizenId
        End Get
        Set(ByVal Value As Short)
            mvarCitizenId = Value
        End Set
    End Property

    ''' <summary>
    ''' FirmBranch is unrelated to Office and to the employer address settings.
    ''' </summary>
    Public Property FirmBranch() As Short
        Get
            FirmBranch = mvarFirmBranch
        End Get
        Set(ByVal Value As Short)
            mvarFirmBranch = Value
        End Set
    End Property

    ''' <summary>
    ''' PlaceIncorporated and PlaceRegistration are separate fields, so they can hold different
    ''' codes.
    ''' </summary>
    Public Property PlaceIncorporated() As Short
        Get
            PlaceIncorporated = mvarPlaceIncorporated
        End Get
        Set(ByVal Value As Short)
            mvarPlaceIncorporated = Value
        End Set
    End Property

    Public Property PlaceRegistration() As Short
        Get
            PlaceRegistration = mvarPlaceRegistration
        End Get
        Set(ByVal Value As Short)
            mvarPlaceRegistration = Value
        End Set
    End Property

    Public Property MemorandumArticles() As Short
        Get
            MemorandumArticles = mvarMemorandumArticles
        End Get
        Set(ByVal Value As Short)
            mvarMemorandumArticles = Value
        End Set
    End Property

    ''' <summary>
    ''' STaxRegistration and ExciseTaxRegistration are independent. Setting one leaves the other
    ''' untouched.
    ''' </summary>
    Public Property STaxRegistration() As Short
        Get
            STaxRegistration = mvarSTaxRegistration
        End Get
        Set(ByVal Value As Short)
            mvarSTaxRegistration = Value
        End Set
    End Property

    Public Property ExciseTaxRegistration() As Short
        Get
            ExciseTaxRegistration = mvarExciseTaxRegistration
        End Get
        Set(ByVal Value As Short)
            mvarExciseTaxRegistration = Value
        End Set
    End Property

    Public Property DateOfRegistration() As Short
        Get
            DateOfRegistration = mvarDateOfRegistration
        End Get
        Set(ByVal Value As Short)
            mvarDateOfRegistration = Value
        End Set
    End Property

    Public Property EducationQualification() As Short
        Get
            EducationQualification = mvarEducationQualification
        End Get
        Set(ByVal Value As Short)
            mvarEducationQualification = Value
        End Set
    End Property

    ''' <summary>
    ''' House, like the other ownership-style settings nearby, is a Short code, not a yes/no value.
    ''' </summary>
    Public Property House() As Short
        Get
            House = mvarHouse
        End Get
        Set(ByVal Value As Short)
            mvarHouse = Value
        End Set
    End Property

    Public Property Vehicle() As Short
        Get
            Vehicle = mvarVehicle
        End Get
        Set(ByVal Value As Short)
            mvarVehicle = Value
        End Set
    End Property

    Public Property Salaried() As Short
        Get
            Salaried = mvarSalaried
        End Get
        Set(ByVal Value As Short)
            mvarSalaried = Value
        End Set
    End Property

    Public Property MedicalInsurance() As Short
        Get
            MedicalInsurance = mvarMedicalInsurance
        End Get
        Set(ByVal Value As Short)
            mvarMedicalInsurance = Value
        End Set
    End Property

    ''' <summary>
    ''' Car is stored apart from Vehicle and TwoWheeler. A 1 here is not copied to either of them.
    ''' </summary>
    Public Property Car() As Short
        Get
            Car = mvarCar
        End Get
        Set(ByVal Value As Short)
            mvarCar = Value
        End Set
    End Property

    Public Property TwoWheeler() As Short
        Get
            TwoWheeler = mvarTwoWheeler
        End Get
        Set(ByVal Value As Short)
            mvarTwoWheeler = Value
        End Set
    End Property

    Public Property CellOn() As Short
        Get
            CellOn = mvarCellOn
        End Get
        Set(ByVal Value As Short)
            mvarCellOn = Value
        End Set
    End Property

    Public Property Computer() As Short
        Get
            Computer = mvarComputer
        End Get
        Set(ByVal Value As Short)
            mvarComputer = Value
        End Set
    End Property

    ''' <summary>
    ''' ForeignDetails is not derived from FroeignDet1 to FroeignDet3. All four are written
    ''' separately.
    ''' </summary>
    Public Property ForeignDetails() As Short
        Get
            ForeignDetails = mvarForeignDetails
        End Get
        Set(ByVal Value As Short)
            mvarForeignDetails = Value
        End Set
    End Property

    ''' <summary>
    ''' The property and its field both use the name FroeignDet1. Callers bind to this exact name,
    ''' so renaming it changes the public interface.
    ''' </summary>
    Public Property FroeignDet1() As Short
        Get
            FroeignDet1 = mvarFroeignDet1
        End Get
        Set(ByVal Value As Short)
            mvarFroeignDet1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads its own field only. FroeignDet1 and FroeignDet3 keep their values when this one is
    ''' set.
    ''' </summary>
    Public Property FroeignDet2() As Short
        Get
            FroeignDet2 = mvarFroeignDet2
        End Get
        Set(ByVal Value As Short)
            mvarFroeignDet2 = Value
        End Set
    End Property

    Public Property FroeignDet3() As Short
        Get
            FroeignDet3 = mvarFroeignDet3
        End Get
        Set(ByVal Value As Short)
            mvarFroeignDet3 = Value
        End Set
    End Property

    ''' <summary>
    ''' FinancialDetails returns its stored code and is not computed from Assets, Liabilities or
    ''' Turnover.
    ''' </summary>
    Public Property FinancialDetails() As Short
        Get
            FinancialDetails = mvarFinancialDetails
        End Get
        Set(ByVal Value As Short)
            mvarFinancialDetails = Value
        End Set
    End Property

    ''' <summary>
    ''' A Short cannot hold a money amount above 32767, so Assets, like Liabilities and Turnover,
    ''' holds a field code.
    ''' </summary>
    Public Property Assets() As Short
        Get
            Assets = mvarAssets
        End Get
        Set(ByVal Value As Short)
            mvarAssets = Value
        End Set
    End Property

    Public Property Liabilities() As Short
        Get
            Liabilities = mvarLiabilities
        End Get
        Set(ByVal Value As Short)
            mvarLiabilities = Value
        End Set
    End Property

    Public Property Turnover() As Short
        Get
            Turnover = mvarTurnover
        End Get
        Set(ByVal Value As Short)
            mvarTurnover = Value
        End Set
    End Property

    ''' <summary>
    ''' EmpOfficeAdd1 to EmpOfficeAdd3 are independent lines. The employer address lines are
    ''' separate fields.
    ''' </summary>
    Public Property EmpOfficeAdd1() As Short
        Get
            EmpOfficeAdd1 = mvarEmpOfficeAdd1
        End Get
        Set(ByVal Value As Short)
            mvarEmpOfficeAdd1 = Value
        End Set
    End Property

    Public Property EmpOfficeAdd2() As Short
        Get
            EmpOfficeAdd2 = mvarEmpOfficeAdd2
        End Get
        Set(ByVal Value As Short)
            mvarEmpOfficeAdd2 = Value
        End Set
    End Property

    Public Property EmpOfficeAdd3() As Short
        Get
            EmpOfficeAdd3 = mvarEmpOfficeAdd3
        End Get
        Set(ByVal Value As Short)
            mvarEmpOfficeAdd3 = Value
        End Set
    End Property

    Public Property EmpOfficeCity() As Short
        Get
            EmpOfficeCity = mvarEmpOfficeCity
        End Get
        Set(ByVal Value As Short)
            mvarEmpOfficeCity = Value
        End Set
    End Property

    ''' <summary>
    ''' EmpOfficePincode is not tied to ResPin, OffPin or ContactPin.
    ''' </summary>
    Public Property EmpOfficePincode() As Short
        Get
            EmpOfficePincode = mvarEmpOfficePincode
        End Get
        Set(ByVal Value As Short)
            mvarEmpOfficePincode = Value
        End Set
    End Property

    ''' <summary>
    ''' GrandFather holds a code for that field, stored apart from MotherMaidenName.
    ''' </summary>
    Public Property GrandFather() As Short
        Get
            GrandFather = mvarGrandFather
        End Get
        Set(ByVal Value As Short)
            mvarGrandFather = Value
        End Set
    End Property

    Public Property MotherMaidenName() As Short
        Get
            MotherMaidenName = mvarMotherMaidenName
        End Get
        Set(ByVal Value As Short)
            mvarMotherMaidenName = Value
        End Set
    End Property

    ''' <summary>
    ''' Independent of Name, so setting FirstName leaves the Name code as it was, and the reverse.
    ''' </summary>
    Public Property FirstName() As Short
        Get
            FirstName = mvarFirstName
        End Get
        Set(ByVal Value As Short)
            mvarFirstName = Value
        End Set
    End Property

    ''' <summary>
    ''' MiddleName is independent of FirstName, LastName and Name. Setting it to 2 changes none of
    ''' them.
    ''' </summary>
    Public Property MiddleName() As Short
        Get
            MiddleName = mvarMiddleName
        End Get
        Set(ByVal Value As Short)
            mvarMiddleName = Value
        End Set
    End Property

    Public Property LastName() As Short
        Get
            LastName = mvarLastName
        End Get
        Set(ByVal Value As Short)
            mvarLastName = Value
        End Set
    End Property

    ''' <summary>
    ''' FirstNameLocal keeps its own code and is never filled from FirstName.
    ''' </summary>
    Public Property FirstNameLocal() As Short
        Get
            FirstNameLocal = mvarFirstNameLocal
        End Get
        Set(ByVal Value As Short)
            mvarFirstNameLocal = Value
        End Set
    End Property

    ''' <summary>
    ''' MiddleNameLocal is stored apart from MiddleName, so the plain and Local middle-name settings
    ''' can differ.
    ''' </summary>
    Public Property MiddleNameLocal() As Short
        Get
            MiddleNameLocal = mvarMiddleNameLocal
        End Get
        Set(ByVal Value As Short)
            mvarMiddleNameLocal = Value
        End Set
    End Property
End Class
