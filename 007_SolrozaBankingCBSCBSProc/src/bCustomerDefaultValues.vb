' Holds a customer's default profile values (names, addresses, phones, passport, visa and
' citizen-id details, guardian data, facility markers and financial figures) in private fields,
' exposed through Public properties whose Get returns the field and whose Set overwrites it. No
' property validates, converts or links one value to another, so callers may set them in any order
' and each keeps what was last assigned. Dates that may be absent are typed Object, codes and
' markers are Short, and amounts are Decimal. With Option Strict Off, arguments of other types are
' converted implicitly at run time, and a failed conversion throws at the assignment.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Transactions
Imports iCBSData.OraDBOperations

Partial Public Class bCustomerDefaultValues
    Inherits BusinessCommon

    ''' <summary>
    ''' Compile-time String constant with no access modifier, which for a class-level Const means
    ''' Private; it cannot be read from outside this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerDefaultValues"
    ''' <summary>
    ''' Numeric fields like this start at 0 when the object is created, so an unassigned value
    ''' cannot be told apart from an explicit 0 by reading the field.
    ''' </summary>
    Private mvarCustBaseType As Short
    ''' <summary>
    ''' String fields start as Nothing, not an empty string, until a setter runs; calling a String
    ''' method such as Trim on the value first raises NullReferenceException, while VB operators
    ''' like = "" and Len treat Nothing as empty.
    ''' </summary>
    Private mvarTitle As String
    ''' <summary>
    ''' ShortName is not derived from Name; a caller who changes Name must also set ShortName if the
    ''' two should stay in step.
    ''' </summary>
    Private mvarName As String
    Private mvarShortName As String
    ''' <summary>
    ''' Typed Object so the field can stay Nothing or hold DBNull.Value, a Date or a string, exactly
    ''' as the caller passed it; nothing here checks which kind is stored.
    ''' </summary>
    Private mvarBirthDate As Object
    Private mvarAnniversaryDate As Object
    Private mvarSex As String
    Private mvarResAddress1 As String
    Private mvarResAddress2 As String
    Private mvarResAddress3 As String
    ''' <summary>
    ''' The residence, office and contact postal codes are Strings, so an input such as "040012"
    ''' keeps its leading zero and any spaces the caller included.
    ''' </summary>
    Private mvarResPin As String
    Private mvarResPhone1 As String
    Private mvarResPhone2 As String
    Private mvarResFax As String
    Private mvarOffice As String
    Private mvarDesignation As String
    Private mvarOfficeAddress1 As String
    Private mvarOfficeAddress2 As String
    Private mvarOfficeAddress3 As String
    Private mvarOffPin As String
    Private mvarOffPhone1 As String
    Private mvarOffPhone2 As String
    Private mvarOffFax As String
    Private mvarEmailID As String
    Private mvarWeb As String
    Private mvarCellPhone As String
    Private mvarMembertype As String
    Private mvarPAN As String
    Private mvarBSRCode As String
    ''' <summary>
    ''' Category through ITCode are Short codes: any value from -32768 to 32767 is accepted, and
    ''' nothing in this class ties them to a list of allowed codes.
    ''' </summary>
    Private mvarCategory As Short
    Private mvarCountry As Short
    Private mvarConstitution As Short
    Private mvarClassification As Short
    Private mvarOccupation As Short
    Private mvarLocation As Short
    Private mvarMinor As Short
    Private mvarStaff As Short
    Private mvarITCode As Short
    Private mvarPassportNumber As String
    Private mvarPassportIssueDate As Object
    Private mvarPassportExpiryDate As Object
    Private mvarPassportIssuePlace As String
    Private mvarContactPerson As String
    Private mvarContactAddress1 As String
    Private mvarContactAddress2 As String
    Private mvarContactAddress3 As String
    Private mvarContactCity As String
    Private mvarContactPin As String
    Private mvarContactPhoneNo As String
    ''' <summary>
    ''' The VIP and *Allowed markers are Short rather than Boolean, so they can hold any Short
    ''' value; code that reads them as on or off must agree on which numbers mean which, because the
    ''' setters enforce none.
    ''' </summary>
    Private mvarVIP As Short
    Private mvarEnqTerminalAllowed As Short
    Private mvarEnqTerminalPassword As String
    Private mvarTeleBankingAllowed As Short
    Private mvarEBankAllowed As Short
    Private mvarATMAllowed As Short
    Private mvarWAPAllowed As Short
    Private mvarEmailAllowed As Short
    Private mvarRATAllowed As Short
    Private mvarCreditCardAllowed As Short
    Private mvarCreditCardType As Short
    Private mvarCreditCardIssueBy As String
    Private mvarCreditCardExpiryDate As Object
    Private mvarEmpID As String
    Private mvarRegistrationNo As String
    Private mvarRegistrationDate As Object
    Private mvarCreditGrade As String
    Private mvarCapAdqCode As String
    ''' <summary>
    ''' This links to a guardian by number, while GuardianName and the other guardian fields are
    ''' free text; nothing here keeps the number and those text fields consistent.
    ''' </summary>
    Private mvarGuardianCustNo As Integer
    Private mvarMemberNo As String
    Private mvarLicenceNo As String
    Private mvarIdentityNo As String
    Private mvarTDS As Short
    Private mvarTDSReason As String
    Private mvarStatementInd As Short
    Private mvarStatementFrq As Short
    Private mvarCorrEmail As String
    ''' <summary>
    ''' Amounts here use Decimal, which stores base-10 fractions exactly: 0.1D + 0.2D equals 0.3D,
    ''' which Double does not give; an unset amount reads 0D.
    ''' </summary>
    Private mvarTotalValueOfShares As Decimal
    Private mvarCustomerRemarks As String
    Private mvarReligion As Short
    Private mvarCaste As Short
    Private mvarResCityCode As Short
    Private mvarCorrCityCode As Short
    Private mvarExRBICode As String
    Private mvarImRBICode As String
    Private mvarExpImpCode As String
    ''' <summary>
    ''' Free String with no uniqueness or format rule applied in this class.
    ''' </summary>
    Private mvarPrefIBUserID As String
    Private mvarProvider1 As Short
    Private mvarProvider2 As Short
    ''' <summary>
    ''' Cell numbers are Double: whole numbers up to 2^53 are exact, so a ten-digit number such as
    ''' 9876543210 survives, but a leading zero, plus sign or separator in the input is lost once
    ''' converted.
    ''' </summary>
    Private mvarCellNo1 As Double
    Private mvarCellNo2 As Double
    Private mvarManageBy As Short
    Private mvarMarital As Short
    Private mvarRelationMinor As Short
    Private mvarAnnualIncome As Decimal
    Private mvarElectroCard As String
    Private mvarCitizenId As String
    Private mvarFirmBranch As String
    Private mvarPlaceIncorporated As String
    Private mvarPlaceRegistration As String
    Private mvarMemorandumArticles As Short
    Private mvarSTaxRegistration As String
    Private mvarExciseTaxRegistration As String
    Private mvarDateOfRegistration As Object
    ''' <summary>
    ''' EducationQualification through Computer are Short codes; House, Vehicle, Car and TwoWheeler
    ''' are separate fields, so setting Car does not change Vehicle.
    ''' </summary>
    Private mvarEducationQualification As Short
    Private mvarHouse As Short
    Private mvarVehicle As Short
    Private mvarSalaried As Short
    Private mvarMedicalInsurance As Short
    Private mvarCar As Short
    Private mvarTwoWheeler As Short
    Private mvarCellOn As Short
    Private mvarComputer As Short
    Private mvarForeignDetails As Short
    ''' <summary>
    ''' The three foreign-detail fields are spelled FroeignDet as they stand, and the matching
    ''' properties use the same spelling; a rename has to cover both.
    ''' </summary>
    Private mvarFroeignDet1 As String
    Private mvarFroeignDet2 As String
    Private mvarFroeignDet3 As String
    Private mvarFinancialDetails As Short
    Private mvarAssets As Decimal
    Private mvarLiabilities As Decimal
    Private mvarTurnover As Decimal
    Private mvarEmpOfficeAdd1 As String
    Private mvarEmpOfficeAdd2 As String
    Private mvarEmpOfficeAdd3 As String
    ''' <summary>
    ''' Employer office city is a Short code, while the employer office address lines above are
    ''' Strings.
    ''' </summary>
    Private mvarEmpOfficeCity As Short
    ''' <summary>
    ''' As an Integer this drops leading zeros, as ChmPin and SecPin do.
    ''' </summary>
    Private mvarEmpOfficePincode As Integer
    Private mvarGrandFather As String
    ''' <summary>
    ''' FirstName, MiddleName and LastName are held apart from Name; nothing here builds Name from
    ''' the parts, so the parts and the full name can disagree.
    ''' </summary>
    Private mvarFirstName As String
    Private mvarMiddleName As String
    Private mvarLastName As String
    ''' <summary>
    ''' The *Local fields are plain Strings set independently of the main name and residence fields;
    ''' neither side is copied from or synced with the other.
    ''' </summary>
    Private mvarFirstNameLocal As String
    Private mvarMiddleNameLocal As String
    Private mvarLastNameLocal As String
    Private mvarResAdd1Local As String
    Private mvarResAdd2Local As String
    Private mvarResAdd3Local As String
    Private mvarResCityLocal As String
    Private mvarFatherName As String
    Private mvarPlaceOfBrith As String
    Private mvarEmployerName As String
    Private mvarEmployerPosition As String
    Private mvarEmployerAdd1 As String
    Private mvarEmployerAdd2 As String
    Private mvarEmployerAdd3 As String
    Private mvarEmployerContactNo As String
    ''' <summary>
    ''' RelatedtoBankStaff is a Short and StaffName a String; neither requires the other, and both
    ''' are separate from the Staff field above.
    ''' </summary>
    Private mvarRelatedtoBankStaff As Short
    Private mvarStaffName As String
    Private mvarPanNoChangeTinNo As String
    Private mvarPrniciplePlaceOfOper As String
    Private mvarDocReceOfArticleifIncor As Short
    Private mvarNatureOfBusiness As String
    Private mvarOwnerOfBusiness As String
    Private mvarOwnerShipType As String
    Private mvarBoardResoluAuthoOpenOfAc As Short
    Private mvarLetterofRefeNoofMini As String
    Private mvarAuthoAgencyType As String
    Private mvarAuthoAgencyDate As Object
    Private mvarAuthoAgencyNo As String
    Private mvarNomineesInfo As Short
    Private mvarMultipleRemarks As Short
    Private mvarSocietyDetails As Short
    Private mvarSeniorCitizenMarkDate As Object
    Private mvarSBTaxRatePattern As Short
    Private mvarCustStatus As Short
    Private mvarPurpose As Short
    Private mvarSector As Short
    ''' <summary>
    ''' mvarCHealth (Short) and mvarcusthealth (Integer) below are separate fields; VB names are
    ''' case-insensitive, but these differ in letters, so setting one never changes the other.
    ''' </summary>
    Private mvarCHealth As Short
    Private mvarChmName As String
    Private mvarChmAdd1 As String
    Private mvarChmAdd2 As String
    Private mvarChmAdd3 As String
    Private mvarChmCity As String
    Private mvarChmPin As Integer
    Private mvarChmFromDate As Object
    Private mvarChmToDate As Object
    Private mvarSecName As String
    Private mvarSecAdd1 As String
    Private mvarSecAdd2 As String
    Private mvarSecAdd3 As String
    Private mvarSecCity As String
    Private mvarSecPin As Integer
    Private mvarSecFromDate As Object
    Private mvarSecToDate As Object
    ''' <summary>
    ''' Visa issue and expiry dates are Objects like the passport dates, while visa country and type
    ''' are free text rather than the Short code used for Country.
    ''' </summary>
    Private mvarVisaNo As String
    Private mvarVisaCountry As String
    Private mvarVisaIsuueDate As Object
    Private mvarVisaExpiryDate As Object
    Private mvarVisaType As String
    Private mvarcusthealth As Integer
    Private mvarCOPMode As Integer
    Private mvarTerm As Integer
    Private mvarLegalStatus As Short
    Private mvarPeriod As Short
    Private mvarNature As Integer
    Private mvarCustcityidIssuePalce As String
    Private mvarCustcityidIssueDate As Object
    Private mvarCustcityidExpireDate As Object
    ''' <summary>
    ''' Guardian details are loose fields, so they stay as set even if Minor is later changed;
    ''' clearing them is up to the caller.
    ''' </summary>
    Private mvarguardianName As String
    Private mvarguardianBirthDate As Object
    Private mvarguardianAdd1 As String
    Private mvarguardianAdd2 As String
    Private mvarguardianAdd3 As String
    Private mvarguardianPassportNo As String
    Private mvarguardianPassportIssueDate As Object
    Private mvarguardianPassportExpireDate As Object
    Private mvarguardianPassportIssuePlace As String
    Private mvarguardianCityzenId As String
    Private mvarguardiancellPhone As String
    Private mvarguardianCityzenIssueDate As Object
    Private mvarguardianCityzenIDExpireDate As Object
    Private mvarguardianCityzenIDIssuePlace As String
    ''' <summary>
    ''' Exposed through GuardianRelationShipMinior, not RelationMinor; the two relation fields are
    ''' independent, so a value set on one property does not appear in the other.
    ''' </summary>
    Private mvarguardianCityzenIDRelationMinor As Short
    Private mvarRegistrationAuthority As String
    Private mvarExpectedRemitFromCountry As String
    Private mvarExpectedRemitFromPurpose As String
    Private mvarExpectedRemitToCountry As String
    Private mvarExpectedRemitToPurpose As String
    ''' <summary>
    ''' Integer count with default 0; no relation to RetirementDate or BirthDate is computed here.
    ''' </summary>
    Private mvarEmploymentYears As Integer
    Private mvarFinancialDocuments As Short
    ''' <summary>
    ''' Typed Date, unlike the Object date fields, so it cannot be Nothing: unset it holds
    ''' Date.MinValue, and assigning Nothing to it stores that same value.
    ''' </summary>
    Private mvarRetirementDate As Date
    ''' <summary>
    ''' The three landmark strings are set independently; one does not fill in the others.
    ''' </summary>
    Private mvarLandmark As String
    Private mvarPerLandmark As String
    Private mvarOfficeLandmark As String
    Private mvarReferenceBy As Short
    Private mvarEmployedIn As Short
    ''' <summary>
    ''' The Taz_* page, volume and record numbers are Strings, so a value like "007" keeps its
    ''' leading zeros.
    ''' </summary>
    Private mvarTaz_pagenumber As String
    Private mvarTaz_volumenumber As String
    Private mvarTaz_recordnumber As String
    ''' <summary>
    ''' Like the other Short codes, this defaults to 0 until set.
    ''' </summary>
    Private mvarCommunicationLanguage As Short
    ''' <summary>
    ''' DataTable reference that starts as Nothing; touching its Rows or Columns before it is
    ''' assigned raises NullReferenceException.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Second Private constant, with a qualified-name string different from gModuleName; the two
    ''' are independent, so editing one leaves the other as is.
    ''' </summary>
    Const g_modName As String = "LanvovexProcedures.bCustomerDefaul.bCustomerDefaultValues"

    ''' <summary>
    ''' Get and Set pass the Object straight through, so the caller gets back the same kind of value
    ''' that was stored: Nothing if never set, DBNull.Value if that was assigned, otherwise the Date
    ''' or string given.
    ''' </summary>
    Public Property GuardianBirthDate() As Object
        Get
            ' Assigning to the property name inside Get sets its return value; control then
            ' reaches End Get and that value is returned. Every getter in this class uses this
            ' form.
            GuardianBirthDate = mvarguardianBirthDate
        End Get
        Set(ByVal Value As Object)
            ' No check is made here: a string that is not a valid date is stored as is, and the
            ' error appears only when a caller converts it, for example CDate raising
            ' InvalidCastException.
            mvarguardianBirthDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Guardian passport issue and expiry are separate Objects; the expiry is not compared with the
    ''' issue date, so whatever pair is passed is stored.
    ''' </summary>
    Public Property GuardianPassportIssueDate() As Object
        Get
            GuardianPassportIssueDate = mvarguardianPassportIssueDate
        End Get
        Set(ByVal Value As Object)
            mvarguardianPassportIssueDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes mvarguardianCityzenIssueDate, while the expiry property below uses
    ''' mvarguardianCityzenIDExpireDate; the field names differ by the ID part, which matters when
    ''' searching for either.
    ''' </summary>
    Public Property GuardianCityZenIssueDate() As Object
        Get
            GuardianCityZenIssueDate = mvarguardianCityzenIssueDate
        End Get
        Set(ByVal Value As Object)
            mvarguardianCityzenIssueDate = Value
        End Set
    End Property
    Public Property GuardianCityZenExpireDate() As Object
        Get
            GuardianCityZenExpireDate = mvarguardianCityzenIDExpireDate
        End Get
        Set(ByVal Value As Object)
            mvarguardianCityzenIDExpireDate = Value
        End Set
    End Property
    Public Property GuardianPassportExpireDate() As Object
        Get
            GuardianPassportExpireDate = mvarguardianPassportExpireDate
        End Get
        Set(ByVal Value As Object)
            mvarguardianPassportExpireDate = Value
        End Set
    End Property
    Public Property GuardianName() As String
        Get
            GuardianName = mvarguardianName
        End Get
        Set(ByVal Value As String)
            mvarguardianName = Value
        End Set
    End Property
    Public Property GuardianAdd1() As String
        Get
            GuardianAdd1 = mvarguardianAdd1
        End Get
        Set(ByVal Value As String)
            mvarguardianAdd1 = Value
        End Set
    End Property
    Public Property GuardianAdd2() As String
        Get
            GuardianAdd2 = mvarguardianAdd2
        End Get
        Set(ByVal Value As String)
            mvarguardianAdd2 = Value
        End Set
    End Property
    Public Property GuardianAdd3() As String
        Get
            GuardianAdd3 = mvarguardianAdd3
        End Get
        Set(ByVal Value As String)
            mvarguardianAdd3 = Value
        End Set
    End Property
    ''' <summary>
    ''' Guardian passport number as free text; its issue place, issue date and expiry each have
    ''' their own property.
    ''' </summary>
    Public Property GuardianPassportNo() As String
        Get
            GuardianPassportNo = mvarguardianPassportNo
        End Get
        Set(ByVal Value As String)
            mvarguardianPassportNo = Value
        End Set
    End Property
    Public Property GuardianCityzenId() As String
        Get
            GuardianCityzenId = mvarguardianCityzenId
        End Get
        Set(ByVal Value As String)
            mvarguardianCityzenId = Value
        End Set
    End Property
    ''' <summary>
    ''' Guardian mobile is a String, unlike the customer's CellNo1 and CellNo2 Doubles, so leading
    ''' zeros and separators survive here.
    ''' </summary>
    Public Property GuardianCellPhone() As String
        Get
            GuardianCellPhone = mvarguardiancellPhone
        End Get
        Set(ByVal Value As String)
            mvarguardiancellPhone = Value
        End Set
    End Property
    ''' <summary>
    ''' This property reads and writes the guardian citizen-id issue place,
    ''' mvarguardianCityzenIDIssuePlace; the guardian passport issue place has its own property
    ''' below.
    ''' </summary>
    Public Property GuardianCityIssuePlace() As String
        Get
            GuardianCityIssuePlace = mvarguardianCityzenIDIssuePlace
        End Get
        Set(ByVal Value As String)
            mvarguardianCityzenIDIssuePlace = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by mvarguardianCityzenIDRelationMinor; as a Short under Option Strict Off, assigning
    ''' an Integer such as 40000 compiles but throws OverflowException at run time.
    ''' </summary>
    Public Property GuardianRelationShipMinior() As Short
        Get
            GuardianRelationShipMinior = mvarguardianCityzenIDRelationMinor
        End Get
        Set(ByVal Value As Short)
            mvarguardianCityzenIDRelationMinor = Value
        End Set
    End Property
    Public Property GuardianPassportIssuePlace() As String
        Get
            GuardianPassportIssuePlace = mvarguardianPassportIssuePlace
        End Get
        Set(ByVal Value As String)
            mvarguardianPassportIssuePlace = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by mvarCustcityidIssueDate, the customer's citizen-id issue date; the property name
    ''' omits Issue, and it pairs with CustCityzenIdExpireDate below.
    ''' </summary>
    Public Property CustCityzenIdDate() As Object
        Get
            CustCityzenIdDate = mvarCustcityidIssueDate
        End Get
        Set(ByVal Value As Object)
            mvarCustcityidIssueDate = Value
        End Set
    End Property
    Public Property CustCityzenIdExpireDate() As Object
        Get
            CustCityzenIdExpireDate = mvarCustcityidExpireDate
        End Get
        Set(ByVal Value As Object)
            mvarCustcityidExpireDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by the field mvarCustcityidIssuePalce, spelled as it stands, so search for that name
    ''' when tracing where the value goes.
    ''' </summary>
    Public Property CustCityzenIdPlace() As String
        Get
            CustCityzenIdPlace = mvarCustcityidIssuePalce
        End Get
        Set(ByVal Value As String)
            mvarCustcityidIssuePalce = Value
        End Set
    End Property

    ''' <summary>
    ''' With Option Strict Off a caller may pass a Double such as 2.5; it is rounded to the nearest
    ''' even whole number (2) before storage, and 3.5 becomes 4.
    ''' </summary>
    Public Property CustBaseType() As Short
        Get
            CustBaseType = mvarCustBaseType
        End Get
        Set(ByVal Value As Short)
            mvarCustBaseType = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Title = mvarTitle
        End Get
        Set(ByVal Value As String)
            mvarTitle = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    Public Property ShortName() As String
        Get
            ShortName = mvarShortName
        End Get
        Set(ByVal Value As String)
            mvarShortName = Value
        End Set
    End Property

    ''' <summary>
    ''' Readers that copy this into a Date variable rely on implicit conversion: Nothing becomes
    ''' Date.MinValue, a parsable string is read with the current culture, and DBNull.Value throws
    ''' InvalidCastException.
    ''' </summary>
    Public Property BirthDate() As Object
        Get
            BirthDate = mvarBirthDate
        End Get
        Set(ByVal Value As Object)
            mvarBirthDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Same Object pass-through as BirthDate; the two are separate and no order between them is
    ''' checked.
    ''' </summary>
    Public Property AnniversaryDate() As Object
        Get
            AnniversaryDate = mvarAnniversaryDate
        End Get
        Set(ByVal Value As Object)
            mvarAnniversaryDate = Value
        End Set
    End Property

    Public Property Sex() As String
        Get
            Sex = mvarSex
        End Get
        Set(ByVal Value As String)
            mvarSex = Value
        End Set
    End Property

    ''' <summary>
    ''' The three residence address lines are set one by one; changing one leaves the others as they
    ''' were.
    ''' </summary>
    Public Property ResAddress1() As String
        Get
            ResAddress1 = mvarResAddress1
        End Get
        Set(ByVal Value As String)
            mvarResAddress1 = Value
        End Set
    End Property

    Public Property ResAddress2() As String
        Get
            ResAddress2 = mvarResAddress2
        End Get
        Set(ByVal Value As String)
            mvarResAddress2 = Value
        End Set
    End Property

    Public Property ResAddress3() As String
        Get
            ResAddress3 = mvarResAddress3
        End Get
        Set(ByVal Value As String)
            mvarResAddress3 = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, including spaces or letters; nothing here checks its length or that it
    ''' holds only digits.
    ''' </summary>
    Public Property ResPin() As String
        Get
            ResPin = mvarResPin
        End Get
        Set(ByVal Value As String)
            mvarResPin = Value
        End Set
    End Property

    Public Property ResPhone1() As String
        Get
            ResPhone1 = mvarResPhone1
        End Get
        Set(ByVal Value As String)
            mvarResPhone1 = Value
        End Set
    End Property

    Public Property ResPhone2() As String
        Get
            ResPhone2 = mvarResPhone2
        End Get
        Set(ByVal Value As String)
            mvarResPhone2 = Value
        End Set
    End Property

    Public Property ResFax() As String
        Get
            ResFax = mvarResFax
        End Get
        Set(ByVal Value As String)
            mvarResFax = Value
        End Set
    End Property

    Public Property Office() As String
        Get
            Office = mvarOffice
        End Get
        Set(ByVal Value As String)
            mvarOffice = Value
        End Set
    End Property

    Public Property Designation() As String
        Get
            Designation = mvarDesignation
        End Get
        Set(ByVal Value As String)
            mvarDesignation = Value
        End Set
    End Property

    Public Property OfficeAddress1() As String
        Get
            OfficeAddress1 = mvarOfficeAddress1
        End Get
        Set(ByVal Value As String)
            mvarOfficeAddress1 = Value
        End Set
    End Property

    Public Property OfficeAddress2() As String
        Get
            OfficeAddress2 = mvarOfficeAddress2
        End Get
        Set(ByVal Value As String)
            mvarOfficeAddress2 = Value
        End Set
    End Property

    Public Property OfficeAddress3() As String
        Get
            OfficeAddress3 = mvarOfficeAddress3
        End Get
        Set(ByVal Value As String)
            mvarOfficeAddress3 = Value
        End Set
    End Property

    Public Property OffPin() As String
        Get
            OffPin = mvarOffPin
        End Get
        Set(ByVal Value As String)
            mvarOffPin = Value
        End Set
    End Property

    Public Property OffPhone1() As String
        Get
            OffPhone1 = mvarOffPhone1
        End Get
        Set(ByVal Value As String)
            mvarOffPhone1 = Value
        End Set
    End Property

    Public Property OffPhone2() As String
        Get
            OffPhone2 = mvarOffPhone2
        End Get
        Set(ByVal Value As String)
            mvarOffPhone2 = Value
        End Set
    End Property

    Public Property OffFax() As String
        Get
            OffFax = mvarOffFax
        End Get
        Set(ByVal Value As String)
            mvarOffFax = Value
        End Set
    End Property

    ''' <summary>
    ''' EmailID and CorrEmail further down are separate strings; neither is copied to the other.
    ''' </summary>
    Public Property EmailID() As String
        Get
            EmailID = mvarEmailID
        End Get
        Set(ByVal Value As String)
            mvarEmailID = Value
        End Set
    End Property

    Public Property Web() As String
        Get
            Web = mvarWeb
        End Get
        Set(ByVal Value As String)
            mvarWeb = Value
        End Set
    End Property

    ''' <summary>
    ''' CellPhone is a String and independent of CellNo1 and CellNo2; setting one does not update
    ''' the others, so callers that need them to agree must set each.
    ''' </summary>
    Public Property CellPhone() As String
        Get
            CellPhone = mvarCellPhone
        End Get
        Set(ByVal Value As String)
            mvarCellPhone = Value
        End Set
    End Property

    Public Property Membertype() As String
        Get
            Membertype = mvarMembertype
        End Get
        Set(ByVal Value As String)
            mvarMembertype = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; case and length are not normalised, so "abcde" and "ABCDE" are kept as
    ''' different values.
    ''' </summary>
    Public Property PAN() As String
        Get
            PAN = mvarPAN
        End Get
        Set(ByVal Value As String)
            mvarPAN = Value
        End Set
    End Property

    Public Property BSRCode() As String
        Get
            BSRCode = mvarBSRCode
        End Get
        Set(ByVal Value As String)
            mvarBSRCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Short range is -32768 to 32767; under Option Strict Off, a caller passing Integer 40000
    ''' compiles but gets OverflowException when the argument is converted, before the setter body
    ''' runs, so the field keeps its previous value.
    ''' </summary>
    Public Property Category() As Short
        Get
            Category = mvarCategory
        End Get
        Set(ByVal Value As Short)
            mvarCategory = Value
        End Set
    End Property

    ''' <summary>
    ''' Country is a Short code, while VisaCountry and the expected-remittance countries are
    ''' free-text Strings; they are not cross-checked.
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

    Public Property PassportNumber() As String
        Get
            PassportNumber = mvarPassportNumber
        End Get
        Set(ByVal Value As String)
            mvarPassportNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Object like the other optional dates; the passport issue and expiry dates are stored without
    ''' being compared to each other.
    ''' </summary>
    Public Property PassportIssueDate() As Object
        Get
            PassportIssueDate = mvarPassportIssueDate
        End Get
        Set(ByVal Value As Object)
            mvarPassportIssueDate = Value
        End Set
    End Property


    Public Property PassportExpiryDate() As Object
        Get
            PassportExpiryDate = mvarPassportExpiryDate
        End Get
        Set(ByVal Value As Object)
            mvarPassportExpiryDate = Value
        End Set
    End Property

    Public Property PassportIssuePlace() As String
        Get
            PassportIssuePlace = mvarPassportIssuePlace
        End Get
        Set(ByVal Value As String)
            mvarPassportIssuePlace = Value
        End Set
    End Property


    Public Property ContactPerson() As String
        Get
            ContactPerson = mvarContactPerson
        End Get
        Set(ByVal Value As String)
            mvarContactPerson = Value
        End Set
    End Property

    Public Property ContactAddress1() As String
        Get
            ContactAddress1 = mvarContactAddress1
        End Get
        Set(ByVal Value As String)
            mvarContactAddress1 = Value
        End Set
    End Property

    Public Property ContactAddress2() As String
        Get
            ContactAddress2 = mvarContactAddress2
        End Get
        Set(ByVal Value As String)
            mvarContactAddress2 = Value
        End Set
    End Property

    Public Property ContactAddress3() As String
        Get
            ContactAddress3 = mvarContactAddress3
        End Get
        Set(ByVal Value As String)
            mvarContactAddress3 = Value
        End Set
    End Property

    Public Property ContactCity() As String
        Get
            ContactCity = mvarContactCity
        End Get
        Set(ByVal Value As String)
            mvarContactCity = Value
        End Set
    End Property

    Public Property ContactPin() As String
        Get
            ContactPin = mvarContactPin
        End Get
        Set(ByVal Value As String)
            mvarContactPin = Value
        End Set
    End Property

    Public Property ContactPhoneNo() As String
        Get
            ContactPhoneNo = mvarContactPhoneNo
        End Get
        Set(ByVal Value As String)
            mvarContactPhoneNo = Value
        End Set
    End Property


    ''' <summary>
    ''' Any Short is accepted; a caller reading it as Boolean under Option Strict Off gets False for
    ''' 0 and True for every other value, including -1 and 2.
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

    Public Property EnqTerminalPassword() As String
        Get
            EnqTerminalPassword = mvarEnqTerminalPassword
        End Get
        Set(ByVal Value As String)
            mvarEnqTerminalPassword = Value
        End Set
    End Property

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
    ''' CreditCardAllowed, CreditCardType, CreditCardIssueBy and CreditCardExpiryDate are set
    ''' independently, so a type or expiry may be stored while CreditCardAllowed is 0.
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

    Public Property CreditCardIssueBy() As String
        Get
            CreditCardIssueBy = mvarCreditCardIssueBy
        End Get
        Set(ByVal Value As String)
            mvarCreditCardIssueBy = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored and returned unchanged; whether it lies before or after any other date is not checked
    ''' here.
    ''' </summary>
    Public Property CreditCardExpiryDate() As Object
        Get
            CreditCardExpiryDate = mvarCreditCardExpiryDate
        End Get
        Set(ByVal Value As Object)
            mvarCreditCardExpiryDate = Value
        End Set
    End Property

    Public Property EmpID() As String
        Get
            EmpID = mvarEmpID
        End Get
        Set(ByVal Value As String)
            mvarEmpID = Value
        End Set
    End Property

    Public Property RegistrationNo() As String
        Get
            RegistrationNo = mvarRegistrationNo
        End Get
        Set(ByVal Value As String)
            mvarRegistrationNo = Value
        End Set
    End Property

    Public Property RegistrationDate() As Object
        Get
            RegistrationDate = mvarRegistrationDate
        End Get
        Set(ByVal Value As Object)
            mvarRegistrationDate = Value
        End Set
    End Property

    Public Property CreditGrade() As String
        Get
            CreditGrade = mvarCreditGrade
        End Get
        Set(ByVal Value As String)
            mvarCreditGrade = Value
        End Set
    End Property

    Public Property CapAdqCode() As String
        Get
            CapAdqCode = mvarCapAdqCode
        End Get
        Set(ByVal Value As String)
            mvarCapAdqCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Under Option Strict Off a string such as "123" assigned here is converted to 123; a
    ''' non-numeric string throws InvalidCastException before the setter runs, leaving the field
    ''' unchanged.
    ''' </summary>
    Public Property GuardianCustNo() As Integer
        Get
            GuardianCustNo = mvarGuardianCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarGuardianCustNo = Value
        End Set
    End Property

    ''' <summary>
    ''' MemberNo and Membertype are separate Strings; neither is derived from the other.
    ''' </summary>
    Public Property MemberNo() As String
        Get
            MemberNo = mvarMemberNo
        End Get
        Set(ByVal Value As String)
            mvarMemberNo = Value
        End Set
    End Property

    Public Property LicenceNo() As String
        Get
            LicenceNo = mvarLicenceNo
        End Get
        Set(ByVal Value As String)
            mvarLicenceNo = Value
        End Set
    End Property


    Public Property IdentityNo() As String
        Get
            IdentityNo = mvarIdentityNo
        End Get
        Set(ByVal Value As String)
            mvarIdentityNo = Value
        End Set
    End Property

    ''' <summary>
    ''' TDS and TDSReason are independent: the reason string is neither required nor cleared by any
    ''' TDS value.
    ''' </summary>
    Public Property TDS() As Short
        Get
            TDS = mvarTDS
        End Get
        Set(ByVal Value As Short)
            mvarTDS = Value
        End Set
    End Property

    Public Property TDSReason() As String
        Get
            TDSReason = mvarTDSReason
        End Get
        Set(ByVal Value As String)
            mvarTDSReason = Value
        End Set
    End Property

    ''' <summary>
    ''' StatementInd and StatementFrq are separate Shorts with no rule linking them here; a
    ''' frequency can be set while the indicator is 0.
    ''' </summary>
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

    Public Property CorrEmail() As String
        Get
            CorrEmail = mvarCorrEmail
        End Get
        Set(ByVal Value As String)
            mvarCorrEmail = Value
        End Set
    End Property

    ''' <summary>
    ''' Decimal setter: under Option Strict Off a Double such as 0.1 converts to 0.1D, and values
    ''' beyond Decimal's range of about 7.9E28 throw OverflowException.
    ''' </summary>
    Public Property TotalValueOfShares() As Decimal
        Get
            TotalValueOfShares = mvarTotalValueOfShares
        End Get
        Set(ByVal Value As Decimal)
            mvarTotalValueOfShares = Value
        End Set
    End Property

    Public Property CustomerRemarks() As String
        Get
            CustomerRemarks = mvarCustomerRemarks
        End Get
        Set(ByVal Value As String)
            mvarCustomerRemarks = Value
        End Set
    End Property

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

    ''' <summary>
    ''' The residence city is a Short code while ContactCity above is free text; the two are not
    ''' reconciled here.
    ''' </summary>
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

    Public Property ExRBICode() As String
        Get
            ExRBICode = mvarExRBICode
        End Get
        Set(ByVal Value As String)
            mvarExRBICode = Value
        End Set
    End Property

    Public Property ImRBICode() As String
        Get
            ImRBICode = mvarImRBICode
        End Get
        Set(ByVal Value As String)
            mvarImRBICode = Value
        End Set
    End Property

    Public Property ExpImpCode() As String
        Get
            ExpImpCode = mvarExpImpCode
        End Get
        Set(ByVal Value As String)
            mvarExpImpCode = Value
        End Set
    End Property

    Public Property PrefIBUserID() As String
        Get
            PrefIBUserID = mvarPrefIBUserID
        End Get
        Set(ByVal Value As String)
            mvarPrefIBUserID = Value
        End Set
    End Property


    ''' <summary>
    ''' Provider1 and Provider2 are Short codes set apart from CellNo1 and CellNo2; nothing here
    ''' pairs provider 1 with cell number 1.
    ''' </summary>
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

    ''' <summary>
    ''' Assigning the string "0987654321" converts to 987654321, and reading it back as text gives
    ''' "987654321", so any display that needs the zero must add it.
    ''' </summary>
    Public Property CellNo1() As Double
        Get
            CellNo1 = mvarCellNo1
        End Get
        Set(ByVal Value As Double)
            mvarCellNo1 = Value
        End Set
    End Property

    Public Property CellNo2() As Double
        Get
            CellNo2 = mvarCellNo2
        End Get
        Set(ByVal Value As Double)
            mvarCellNo2 = Value
        End Set
    End Property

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
    ''' Separate from GuardianRelationShipMinior; setting either leaves the other untouched.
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
    ''' Decimal default 0D, so an unset income reads as zero income rather than absent.
    ''' </summary>
    Public Property AnnualIncome() As Decimal
        Get
            AnnualIncome = mvarAnnualIncome
        End Get
        Set(ByVal Value As Decimal)
            mvarAnnualIncome = Value
        End Set
    End Property

    Public Property ElectroCard() As String
        Get
            ElectroCard = mvarElectroCard
        End Get
        Set(ByVal Value As String)
            mvarElectroCard = Value
        End Set
    End Property

    ''' <summary>
    ''' Citizen id as free text; its issue place and issue and expiry dates are held through the
    ''' CustCityzenId* properties.
    ''' </summary>
    Public Property CitizenId() As String
        Get
            CitizenId = mvarCitizenId
        End Get
        Set(ByVal Value As String)
            mvarCitizenId = Value
        End Set
    End Property

    Public Property FirmBranch() As String
        Get
            FirmBranch = mvarFirmBranch
        End Get
        Set(ByVal Value As String)
            mvarFirmBranch = Value
        End Set
    End Property

    Public Property PlaceIncorporated() As String
        Get
            PlaceIncorporated = mvarPlaceIncorporated
        End Get
        Set(ByVal Value As String)
            mvarPlaceIncorporated = Value
        End Set
    End Property


    Public Property PlaceRegistration() As String
        Get
            PlaceRegistration = mvarPlaceRegistration
        End Get
        Set(ByVal Value As String)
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

    Public Property STaxRegistration() As String
        Get
            STaxRegistration = mvarSTaxRegistration
        End Get
        Set(ByVal Value As String)
            mvarSTaxRegistration = Value
        End Set
    End Property

    Public Property ExciseTaxRegistration() As String
        Get
            ExciseTaxRegistration = mvarExciseTaxRegistration
        End Get
        Set(ByVal Value As String)
            mvarExciseTaxRegistration = Value
        End Set
    End Property

    ''' <summary>
    ''' A second registration date beside RegistrationDate; they use different fields, so setting
    ''' one leaves the other Nothing unless it is set too.
    ''' </summary>
    Public Property DateOfRegistration() As Object
        Get
            DateOfRegistration = mvarDateOfRegistration
        End Get
        Set(ByVal Value As Object)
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
    ''' ForeignDetails is a Short, and the three FroeignDet strings are filled independently of it;
    ''' nothing here clears them when it is 0.
    ''' </summary>
    Public Property ForeignDetails() As Short
        Get
            ForeignDetails = mvarForeignDetails
        End Get
        Set(ByVal Value As Short)
            mvarForeignDetails = Value
        End Set
    End Property

    Public Property FroeignDet1() As String
        Get
            FroeignDet1 = mvarFroeignDet1
        End Get
        Set(ByVal Value As String)
            mvarFroeignDet1 = Value
        End Set
    End Property

    Public Property FroeignDet2() As String
        Get
            FroeignDet2 = mvarFroeignDet2
        End Get
        Set(ByVal Value As String)
            mvarFroeignDet2 = Value
        End Set
    End Property

    Public Property FroeignDet3() As String
        Get
            FroeignDet3 = mvarFroeignDet3
        End Get
        Set(ByVal Value As String)
            mvarFroeignDet3 = Value
        End Set
    End Property

    ''' <summary>
    ''' Assets, Liabilities and Turnover are separately set Decimals; no net figure is derived, so
    ''' with Assets 500000 and Liabilities 200000 any 300000 net worth must be computed by the
    ''' caller.
    ''' </summary>
    Public Property FinancialDetails() As Short
        Get
            FinancialDetails = mvarFinancialDetails
        End Get
        Set(ByVal Value As Short)
            mvarFinancialDetails = Value
        End Set
    End Property

    Public Property Assets() As Decimal
        Get
            Assets = mvarAssets
        End Get
        Set(ByVal Value As Decimal)
            mvarAssets = Value
        End Set
    End Property

    Public Property Liabilities() As Decimal
        Get
            Liabilities = mvarLiabilities
        End Get
        Set(ByVal Value As Decimal)
            mvarLiabilities = Value
        End Set
    End Property


    Public Property Turnover() As Decimal
        Get
            Turnover = mvarTurnover
        End Get
        Set(ByVal Value As Decimal)
            mvarTurnover = Value
        End Set
    End Property

    ''' <summary>
    ''' The employer office address is three free-text lines plus the Short city and Integer pincode
    ''' fields declared above; each line is stored as given, empty or not.
    ''' </summary>
    Public Property EmpOfficeAdd1() As String
        Get
            EmpOfficeAdd1 = mvarEmpOfficeAdd1
        End Get
        Set(ByVal Value As String)
            mvarEmpOfficeAdd1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting EmpOfficeAdd2 does not touch EmpOfficeAdd1 or EmpOfficeAdd3, so a partial update
    ''' leaves the other lines as they were.
    ''' </summary>
    Public Property EmpOfficeAdd2() As String
        Get
            EmpOfficeAdd2 = mvarEmpOfficeAdd2
        End Get
        Set(ByVal Value As String)
            mvarEmpOfficeAdd2 = Value
        End Set
    End Property

End Class
