' Holds one customer's profile data as plain read/write properties: names in two forms,
' residential, office and employer addresses, business and incorporation details, two
' address-and-period groups, visa, remittance and registration details. Each property reads and
' writes one mvar field. Every getter except Term returns its field as stored, and every setter
' overwrites it with no validation, trimming or cross-check between related properties. Order of
' assignment never matters, and the last write wins. With Option Strict Off, a caller may assign
' values of another type, and the conversion, or its failure, happens at the call site before the
' setter runs.
Option Strict Off
Option Explicit On

Partial Public Class bCustomerDefaultValues
    Inherits BusinessCommon

#Region "Property Definitions"

    ''' <summary>
    ''' Each Get returns its value by assigning to the property name. An early Exit Property before
    ''' that assignment would return Nothing or 0.
    ''' </summary>
    Public Property EmpOfficeAdd3() As String
        Get
            EmpOfficeAdd3 = mvarEmpOfficeAdd3
        End Get
        Set(ByVal Value As String)
            ' Stores the reference as given. Nothing and an empty string stay distinct, and no
            ' length limit is applied here.
            mvarEmpOfficeAdd3 = Value
        End Set
    End Property


    ''' <summary>
    ''' A Short code, unlike the String-typed ResCityLocal, ChmCity and SecCity. Under Option Strict
    ''' Off, an Integer above 32767 passed in throws OverflowException before this setter runs.
    ''' </summary>
    Public Property EmpOfficeCity() As Short
        Get
            EmpOfficeCity = mvarEmpOfficeCity
        End Get
        Set(ByVal Value As Short)
            mvarEmpOfficeCity = Value
        End Set
    End Property


    ''' <summary>
    ''' An Integer like its backing field, so a six-digit pin fits.
    ''' </summary>
    Public Property EmpOfficePincode() As Integer
        Get
            EmpOfficePincode = mvarEmpOfficePincode
        End Get
        Set(ByVal Value As Integer)
            ' A String such as "012345" converts implicitly at the call site and is stored as
            ' 12345, losing its leading zero. An empty string or one with letters throws
            ' InvalidCastException rather than storing 0.
            mvarEmpOfficePincode = Value
        End Set
    End Property


    Public Property GrandFather() As String
        Get
            GrandFather = mvarGrandFather
        End Get
        Set(ByVal Value As String)
            mvarGrandFather = Value
        End Set
    End Property


    ''' <summary>
    ''' FirstName, MiddleName and LastName are stored separately and are never joined here. A caller
    ''' building a full name must decide how to handle an empty or Nothing middle part.
    ''' </summary>
    Public Property FirstName() As String
        Get
            FirstName = mvarFirstName
        End Get
        Set(ByVal Value As String)
            mvarFirstName = Value
        End Set
    End Property


    Public Property MiddleName() As String
        Get
            MiddleName = mvarMiddleName
        End Get
        Set(ByVal Value As String)
            mvarMiddleName = Value
        End Set
    End Property


    Public Property LastName() As String
        Get
            LastName = mvarLastName
        End Get
        Set(ByVal Value As String)
            mvarLastName = Value
        End Set
    End Property


    ''' <summary>
    ''' The Local name variants have their own fields. Setting FirstName does not fill
    ''' FirstNameLocal, and setting FirstNameLocal does not fill FirstName.
    ''' </summary>
    Public Property FirstNameLocal() As String
        Get
            FirstNameLocal = mvarFirstNameLocal
        End Get
        Set(ByVal Value As String)
            mvarFirstNameLocal = Value
        End Set
    End Property


    Public Property MiddleNameLocal() As String
        Get
            MiddleNameLocal = mvarMiddleNameLocal
        End Get
        Set(ByVal Value As String)
            mvarMiddleNameLocal = Value
        End Set
    End Property


    Public Property LastNameLocal() As String
        Get
            LastNameLocal = mvarLastNameLocal
        End Get
        Set(ByVal Value As String)
            mvarLastNameLocal = Value
        End Set
    End Property


    ''' <summary>
    ''' ResAdd1Local to ResAdd3Local and ResCityLocal are free text with no link to any numeric city
    ''' or pin property.
    ''' </summary>
    Public Property ResAdd1Local() As String
        Get
            ResAdd1Local = mvarResAdd1Local
        End Get
        Set(ByVal Value As String)
            mvarResAdd1Local = Value
        End Set
    End Property


    Public Property ResAdd2Local() As String
        Get
            ResAdd2Local = mvarResAdd2Local
        End Get
        Set(ByVal Value As String)
            mvarResAdd2Local = Value
        End Set
    End Property


    Public Property ResAdd3Local() As String
        Get
            ResAdd3Local = mvarResAdd3Local
        End Get
        Set(ByVal Value As String)
            mvarResAdd3Local = Value
        End Set
    End Property


    Public Property ResCityLocal() As String
        Get
            ResCityLocal = mvarResCityLocal
        End Get
        Set(ByVal Value As String)
            mvarResCityLocal = Value
        End Set
    End Property


    Public Property FatherName() As String
        Get
            FatherName = mvarFatherName
        End Get
        Set(ByVal Value As String)
            mvarFatherName = Value
        End Set
    End Property


    Public Property PlaceOfBrith() As String
        Get
            PlaceOfBrith = mvarPlaceOfBrith
        End Get
        Set(ByVal Value As String)
            mvarPlaceOfBrith = Value
        End Set
    End Property


    ''' <summary>
    ''' EmployerName through EmployerContactNo form an address group beside the EmpOffice
    ''' properties. The two groups share no storage, so a value written to EmployerAdd3 does not
    ''' appear in EmpOfficeAdd3.
    ''' </summary>
    Public Property EmployerName() As String
        Get
            EmployerName = mvarEmployerName
        End Get
        Set(ByVal Value As String)
            mvarEmployerName = Value
        End Set
    End Property


    Public Property EmployerPosition() As String
        Get
            EmployerPosition = mvarEmployerPosition
        End Get
        Set(ByVal Value As String)
            mvarEmployerPosition = Value
        End Set
    End Property


    Public Property EmployerAdd1() As String
        Get
            EmployerAdd1 = mvarEmployerAdd1
        End Get
        Set(ByVal Value As String)
            mvarEmployerAdd1 = Value
        End Set
    End Property


    Public Property EmployerAdd2() As String
        Get
            EmployerAdd2 = mvarEmployerAdd2
        End Get
        Set(ByVal Value As String)
            mvarEmployerAdd2 = Value
        End Set
    End Property


    Public Property EmployerAdd3() As String
        Get
            EmployerAdd3 = mvarEmployerAdd3
        End Get
        Set(ByVal Value As String)
            mvarEmployerAdd3 = Value
        End Set
    End Property


    ''' <summary>
    ''' Kept as a String, unlike the Integer pins, so a leading + or 0 in a contact number survives
    ''' unchanged.
    ''' </summary>
    Public Property EmployerContactNo() As String
        Get
            EmployerContactNo = mvarEmployerContactNo
        End Get
        Set(ByVal Value As String)
            mvarEmployerContactNo = Value
        End Set
    End Property


    ''' <summary>
    ''' Independent of StaffName: setting this to 0 does not clear a stored name.
    ''' </summary>
    Public Property RelatedtoBankStaff() As Short
        Get
            RelatedtoBankStaff = mvarRelatedtoBankStaff
        End Get
        Set(ByVal Value As Short)
            mvarRelatedtoBankStaff = Value
        End Set
    End Property


    Public Property StaffName() As String
        Get
            StaffName = mvarStaffName
        End Get
        Set(ByVal Value As String)
            mvarStaffName = Value
        End Set
    End Property


    ''' <summary>
    ''' Stored as text exactly as given, including case and any spaces. No format check applies.
    ''' </summary>
    Public Property PanNoChangeTinNo() As String
        Get
            PanNoChangeTinNo = mvarPanNoChangeTinNo
        End Get
        Set(ByVal Value As String)
            mvarPanNoChangeTinNo = Value
        End Set
    End Property


    Public Property PrniciplePlaceOfOper() As String
        Get
            PrniciplePlaceOfOper = mvarPrniciplePlaceOfOper
        End Get
        Set(ByVal Value As String)
            mvarPrniciplePlaceOfOper = Value
        End Set
    End Property


    ''' <summary>
    ''' Under Option Strict Off, a Boolean assigned here converts to a Short: True becomes -1, not
    ''' 1, and False becomes 0.
    ''' </summary>
    Public Property DocReceOfArticleifIncor() As Short
        Get
            DocReceOfArticleifIncor = mvarDocReceOfArticleifIncor
        End Get
        Set(ByVal Value As Short)
            mvarDocReceOfArticleifIncor = Value
        End Set
    End Property


    Public Property NatureOfBusiness() As String
        Get
            NatureOfBusiness = mvarNatureOfBusiness
        End Get
        Set(ByVal Value As String)
            mvarNatureOfBusiness = Value
        End Set
    End Property


    Public Property OwnerOfBusiness() As String
        Get
            OwnerOfBusiness = mvarOwnerOfBusiness
        End Get
        Set(ByVal Value As String)
            mvarOwnerOfBusiness = Value
        End Set
    End Property


    Public Property OwnerShipType() As String
        Get
            OwnerShipType = mvarOwnerShipType
        End Get
        Set(ByVal Value As String)
            mvarOwnerShipType = Value
        End Set
    End Property


    ''' <summary>
    ''' The same Boolean conversion applies here, so reading back -1 after assigning True is
    ''' expected.
    ''' </summary>
    Public Property BoardResoluAuthoOpenOfAc() As Short
        Get
            BoardResoluAuthoOpenOfAc = mvarBoardResoluAuthoOpenOfAc
        End Get
        Set(ByVal Value As Short)
            mvarBoardResoluAuthoOpenOfAc = Value
        End Set
    End Property


    Public Property LetterofRefeNoofMini() As String
        Get
            LetterofRefeNoofMini = mvarLetterofRefeNoofMini
        End Get
        Set(ByVal Value As String)
            mvarLetterofRefeNoofMini = Value
        End Set
    End Property


    ''' <summary>
    ''' AuthoAgencyType, AuthoAgencyDate and AuthoAgencyNo are set independently. Nothing keeps them
    ''' consistent, so a number may be present with no type or date.
    ''' </summary>
    Public Property AuthoAgencyType() As String
        Get
            AuthoAgencyType = mvarAuthoAgencyType
        End Get
        Set(ByVal Value As String)
            mvarAuthoAgencyType = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns exactly the object that was set, so a DBNull assigned here reads back as DBNull, not
    ''' Nothing.
    ''' </summary>
    Public Property AuthoAgencyDate() As Object
        Get
            AuthoAgencyDate = mvarAuthoAgencyDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoAgencyDate = Value
        End Set
    End Property


    Public Property AuthoAgencyNo() As String
        Get
            AuthoAgencyNo = mvarAuthoAgencyNo
        End Get
        Set(ByVal Value As String)
            mvarAuthoAgencyNo = Value
        End Set
    End Property


    ''' <summary>
    ''' NomineesInfo, MultipleRemarks and SocietyDetails take any Short from -32768 to 32767 with no
    ''' range check.
    ''' </summary>
    Public Property NomineesInfo() As Short
        Get
            NomineesInfo = mvarNomineesInfo
        End Get
        Set(ByVal Value As Short)
            mvarNomineesInfo = Value
        End Set
    End Property


    Public Property MultipleRemarks() As Short
        Get
            MultipleRemarks = mvarMultipleRemarks
        End Get
        Set(ByVal Value As Short)
            mvarMultipleRemarks = Value
        End Set
    End Property


    Public Property SocietyDetails() As Short
        Get
            SocietyDetails = mvarSocietyDetails
        End Get
        Set(ByVal Value As Short)
            mvarSocietyDetails = Value
        End Set
    End Property


    ''' <summary>
    ''' Object-typed like AuthoAgencyDate; callers decide whether Nothing or DBNull means "not
    ''' marked".
    ''' </summary>
    Public Property SeniorCitizenMarkDate() As Object
        Get
            SeniorCitizenMarkDate = mvarSeniorCitizenMarkDate
        End Get
        Set(ByVal Value As Object)
            ' A Date assigned here is boxed into the Object. Later changes to the caller's Date
            ' variable do not alter the stored value.
            mvarSeniorCitizenMarkDate = Value
        End Set
    End Property


    Public Property SBTaxRatePattern() As Short
        Get
            SBTaxRatePattern = mvarSBTaxRatePattern
        End Get
        Set(ByVal Value As Short)
            mvarSBTaxRatePattern = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns 0 when nothing has been assigned. A caller cannot tell an unset status from an
    ''' explicit 0.
    ''' </summary>
    Public Property CustStatus() As Short
        Get
            CustStatus = mvarCustStatus
        End Get
        Set(ByVal Value As Short)
            mvarCustStatus = Value
        End Set
    End Property


    Public Property Purpose() As Short
        Get
            Purpose = mvarPurpose
        End Get
        Set(ByVal Value As Short)
            mvarPurpose = Value
        End Set
    End Property


    Public Property Sector() As Short
        Get
            Sector = mvarSector
        End Get
        Set(ByVal Value As Short)
            mvarSector = Value
        End Set
    End Property


    ''' <summary>
    ''' Short twin of the Integer custhealth property, with separate storage; the two do not stay in
    ''' step.
    ''' </summary>
    Public Property CHealth() As Short
        Get
            CHealth = mvarCHealth
        End Get
        Set(ByVal Value As Short)
            ' Copying custhealth into this property needs the value to fit a Short. For example,
            ' 70000 throws OverflowException at the call site, while 700 is stored as 700.
            mvarCHealth = Value
        End Set
    End Property


    ''' <summary>
    ''' ChmName through ChmToDate and SecName through SecToDate have the same shape but separate
    ''' fields. Copying one group to the other means assigning each of the seven properties in turn.
    ''' </summary>
    Public Property ChmName() As String
        Get
            ChmName = mvarChmName
        End Get
        Set(ByVal Value As String)
            mvarChmName = Value
        End Set
    End Property


    Public Property ChmAdd1() As String
        Get
            ChmAdd1 = mvarChmAdd1
        End Get
        Set(ByVal Value As String)
            mvarChmAdd1 = Value
        End Set
    End Property


    Public Property ChmAdd2() As String
        Get
            ChmAdd2 = mvarChmAdd2
        End Get
        Set(ByVal Value As String)
            mvarChmAdd2 = Value
        End Set
    End Property


    Public Property ChmAdd3() As String
        Get
            ChmAdd3 = mvarChmAdd3
        End Get
        Set(ByVal Value As String)
            mvarChmAdd3 = Value
        End Set
    End Property


    Public Property ChmCity() As String
        Get
            ChmCity = mvarChmCity
        End Get
        Set(ByVal Value As String)
            mvarChmCity = Value
        End Set
    End Property


    ''' <summary>
    ''' Integer range, so an assignment from a Long above 2147483647 throws OverflowException under
    ''' Option Strict Off.
    ''' </summary>
    Public Property ChmPin() As Integer
        Get
            ChmPin = mvarChmPin
        End Get
        Set(ByVal Value As Integer)
            mvarChmPin = Value
        End Set
    End Property


    ''' <summary>
    ''' Accepts any object; nothing here confirms it is a Date or that it precedes ChmToDate.
    ''' </summary>
    Public Property ChmFromDate() As Object
        Get
            ChmFromDate = mvarChmFromDate
        End Get
        Set(ByVal Value As Object)
            mvarChmFromDate = Value
        End Set
    End Property


    Public Property ChmToDate() As Object
        Get
            ' Returns the stored object unconverted. For date arithmetic, CDate on a stored DBNull
            ' throws InvalidCastException, while CDate on Nothing yields #1/1/0001#.
            ChmToDate = mvarChmToDate
        End Get
        Set(ByVal Value As Object)
            mvarChmToDate = Value
        End Set
    End Property


    Public Property SecName() As String
        Get
            SecName = mvarSecName
        End Get
        Set(ByVal Value As String)
            mvarSecName = Value
        End Set
    End Property


    Public Property SecAdd1() As String
        Get
            SecAdd1 = mvarSecAdd1
        End Get
        Set(ByVal Value As String)
            mvarSecAdd1 = Value
        End Set
    End Property


    Public Property SecAdd2() As String
        Get
            SecAdd2 = mvarSecAdd2
        End Get
        Set(ByVal Value As String)
            mvarSecAdd2 = Value
        End Set
    End Property


    Public Property SecAdd3() As String
        Get
            SecAdd3 = mvarSecAdd3
        End Get
        Set(ByVal Value As String)
            mvarSecAdd3 = Value
        End Set
    End Property


    Public Property SecCity() As String
        Get
            SecCity = mvarSecCity
        End Get
        Set(ByVal Value As String)
            mvarSecCity = Value
        End Set
    End Property


    ''' <summary>
    ''' SecPin has the same Integer handling as EmpOfficePincode: assigning "012345" stores 12345.
    ''' </summary>
    Public Property SecPin() As Integer
        Get
            SecPin = mvarSecPin
        End Get
        Set(ByVal Value As Integer)
            mvarSecPin = Value
        End Set
    End Property


    ''' <summary>
    ''' Same unchecked Object handling as ChmFromDate.
    ''' </summary>
    Public Property SecFromDate() As Object
        Get
            SecFromDate = mvarSecFromDate
        End Get
        Set(ByVal Value As Object)
            mvarSecFromDate = Value
        End Set
    End Property


    ''' <summary>
    ''' Like ChmToDate, returned exactly as stored, with no conversion or ordering check against
    ''' SecFromDate.
    ''' </summary>
    Public Property SecToDate() As Object
        Get
            SecToDate = mvarSecToDate
        End Get
        Set(ByVal Value As Object)
            mvarSecToDate = Value
        End Set
    End Property


    Public Property VisaNo() As String
        Get
            VisaNo = mvarVisaNo
        End Get
        Set(ByVal Value As String)
            mvarVisaNo = Value
        End Set
    End Property


    Public Property VisaCountry() As String
        Get
            VisaCountry = mvarVisaCountry
        End Get
        Set(ByVal Value As String)
            mvarVisaCountry = Value
        End Set
    End Property


    ''' <summary>
    ''' Accepts any object; nothing checks it against VisaExpiryDate.
    ''' </summary>
    Public Property VisaIsuueDate() As Object
        Get
            VisaIsuueDate = mvarVisaIsuueDate
        End Get
        Set(ByVal Value As Object)
            mvarVisaIsuueDate = Value
        End Set
    End Property


    Public Property VisaExpiryDate() As Object
        Get
            ' Under Option Strict Off, comparing this Object with a Date is late bound. A stored
            ' String such as "31/12/2030" is parsed with the current culture, so the result
            ' depends on regional settings.
            VisaExpiryDate = mvarVisaExpiryDate
        End Get
        Set(ByVal Value As Object)
            mvarVisaExpiryDate = Value
        End Set
    End Property


    Public Property VisaType() As String
        Get
            VisaType = mvarVisaType
        End Get
        Set(ByVal Value As String)
            mvarVisaType = Value
        End Set
    End Property


    ''' <summary>
    ''' Integer counterpart of CHealth with its own field; reading one never reflects a write to the
    ''' other.
    ''' </summary>
    Public Property custhealth() As Integer
        Get
            custhealth = mvarcusthealth
        End Get
        Set(ByVal Value As Integer)
            mvarcusthealth = Value
        End Set
    End Property


    ''' <summary>
    ''' An Integer, whereas most code-like properties here are Short, so values above 32767 are
    ''' accepted without overflow.
    ''' </summary>
    Public Property COPMode() As Integer
        Get
            COPMode = mvarCOPMode
        End Get
        Set(ByVal Value As Integer)
            mvarCOPMode = Value
        End Set
    End Property


    Public Property Term() As Short
        Get
            ' CShort throws OverflowException if the Integer field holds a value outside -32768 to
            ' 32767. For example, a field value of 40000 makes this getter fail, while 400 returns
            ' 400.
            Term = CShort(mvarTerm)
        End Get
        Set(ByVal Value As Short)
            ' Short widens to Integer implicitly, so this assignment never fails. Values written
            ' through this setter always read back unchanged.
            mvarTerm = Value
        End Set
    End Property


    ''' <summary>
    ''' LegalStatus, Period and FinancialDocuments are Short while Nature is Integer. Passing a
    ''' Nature value above 32767 into LegalStatus throws OverflowException.
    ''' </summary>
    Public Property LegalStatus() As Short
        Get

            LegalStatus = mvarLegalStatus

        End Get
        Set(ByVal Value As Short)

            mvarLegalStatus = Value

        End Set
    End Property


    Public Property Period() As Short
        Get

            Period = mvarPeriod

        End Get
        Set(ByVal Value As Short)

            mvarPeriod = Value

        End Set
    End Property


    Public Property Nature() As Integer
        Get

            Nature = mvarNature

        End Get
        Set(ByVal Value As Integer)

            mvarNature = Value

        End Set
    End Property


    Public Property RegistrationAuthority() As String
        Get

            RegistrationAuthority = mvarRegistrationAuthority

        End Get
        Set(ByVal Value As String)

            mvarRegistrationAuthority = Value

        End Set
    End Property


    ''' <summary>
    ''' The four ExpectedRemit properties are independent strings. A from-country with no
    ''' from-purpose is kept as it is, and nothing links the from pair to the to pair.
    ''' </summary>
    Public Property ExpectedRemitFromCountry() As String
        Get

            ExpectedRemitFromCountry = mvarExpectedRemitFromCountry

        End Get
        Set(ByVal Value As String)

            mvarExpectedRemitFromCountry = Value

        End Set
    End Property


    Public Property ExpectedRemitFromPurpose() As String
        Get

            ExpectedRemitFromPurpose = mvarExpectedRemitFromPurpose

        End Get
        Set(ByVal Value As String)

            mvarExpectedRemitFromPurpose = Value

        End Set
    End Property


    Public Property ExpectedRemitToCountry() As String
        Get

            ExpectedRemitToCountry = mvarExpectedRemitToCountry

        End Get
        Set(ByVal Value As String)

            mvarExpectedRemitToCountry = Value

        End Set
    End Property


    Public Property ExpectedRemitToPurpose() As String
        Get

            ExpectedRemitToPurpose = mvarExpectedRemitToPurpose

        End Get
        Set(ByVal Value As String)

            mvarExpectedRemitToPurpose = Value

        End Set
    End Property


    ''' <summary>
    ''' No range check: 0 and negative values are stored as given.
    ''' </summary>
    Public Property EmploymentYears() As Integer
        Get

            EmploymentYears = mvarEmploymentYears

        End Get
        Set(ByVal Value As Integer)

            mvarEmploymentYears = Value

        End Set
    End Property


    Public Property FinancialDocuments() As Short
        Get

            FinancialDocuments = mvarFinancialDocuments

        End Get
        Set(ByVal Value As Short)

            mvarFinancialDocuments = Value

        End Set
    End Property


    ''' <summary>
    ''' Value-typed Date: an unset retirement date reads as #1/1/0001#. Callers testing "no date"
    ''' must compare against Date.MinValue, not Nothing.
    ''' </summary>
    Public Property RetirementDate() As Date
        Get

            RetirementDate = mvarRetirementDate

        End Get
        Set(ByVal Value As Date)

            ' Unlike the Object-typed dates, this property cannot hold Nothing or DBNull.
            ' Assigning Nothing stores #1/1/0001#, and assigning DBNull.Value throws
            ' InvalidCastException under Option Strict Off.
            mvarRetirementDate = Value

        End Set
    End Property


    ''' <summary>
    ''' Landmark, PerLandmark and OfficeLandmark sit beside three different address groups but are
    ''' separate fields. None is copied into another.
    ''' </summary>
    Public Property Landmark() As String
        Get

            Landmark = mvarLandmark

        End Get
        Set(ByVal Value As String)

            mvarLandmark = Value

        End Set
    End Property


    Public Property PerLandmark() As String
        Get

            PerLandmark = mvarPerLandmark

        End Get
        Set(ByVal Value As String)

            mvarPerLandmark = Value

        End Set
    End Property


    Public Property OfficeLandmark() As String
        Get

            OfficeLandmark = mvarOfficeLandmark

        End Get
        Set(ByVal Value As String)

            mvarOfficeLandmark = Value

        End Set
    End Property


    Public Property ReferenceBy() As Short
        Get

            ReferenceBy = mvarReferenceBy

        End Get
        Set(ByVal Value As Short)

            mvarReferenceBy = Value

        End Set
    End Property


    ''' <summary>
    ''' Like ReferenceBy, any Short is stored as given, and 0 is what an unassigned value reads as.
    ''' </summary>
    Public Property EmployedIn() As Short
        Get

            EmployedIn = mvarEmployedIn

        End Get
        Set(ByVal Value As Short)

            mvarEmployedIn = Value

        End Set
    End Property


    ''' <summary>
    ''' Kept as String, so a value such as "007" keeps its leading zeros; converting to a number
    ''' would lose them.
    ''' </summary>
    Public Property Taz_pagenumber() As String
        Get

            Taz_pagenumber = mvarTaz_pagenumber

        End Get
        Set(ByVal Value As String)

            mvarTaz_pagenumber = Value

        End Set
    End Property


    ''' <summary>
    ''' Taz_volumenumber keeps its text unchanged, as Taz_pagenumber does. The volume, page and
    ''' record values are stored independently and are never combined here.
    ''' </summary>
    Public Property Taz_volumenumber() As String
        Get

            Taz_volumenumber = mvarTaz_volumenumber

        End Get
        Set(ByVal Value As String)

            mvarTaz_volumenumber = Value

        End Set
    End Property


    Public Property Taz_recordnumber() As String
        Get

            Taz_recordnumber = mvarTaz_recordnumber

        End Get
        Set(ByVal Value As String)

            mvarTaz_recordnumber = Value

        End Set
    End Property


    ''' <summary>
    ''' Short code defaulting to 0 when never assigned.
    ''' </summary>
    Public Property CommunicationLanguage() As Short
        Get

            CommunicationLanguage = mvarCommunicationLanguage

        End Get
        Set(ByVal Value As Short)

            ' Any Short is stored. Nothing here maps the code to a language, so an unknown code is
            ' kept as it is.
            mvarCommunicationLanguage = Value

        End Set
    End Property


#End Region


End Class
