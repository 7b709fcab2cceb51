' Holds a flat set of numeric settings, one for each customer-record field or form tab, inside a
' class that inherits BusinessCommon. Each setting is a read/write property over its own
' mvar-prefixed field. Callers set values one property at a time and read them back later. There
' is no required call order, and no property reads or changes another field, so the object's state
' is just these fields taken one by one. To add a setting, follow the same pattern: one field plus
' one property whose Get assigns to the property's own name.
Imports System.Data.OleDb
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class bCustomerDefaultPara
    Inherits BusinessCommon

#Region "Data Member"
#End Region

#Region "Property Procedures"
    ''' <summary>
    ''' Every property below is a plain pass-through to its own field. Nothing checks range, sign or
    ''' duplicates, so negative values and values shared between fields are stored exactly as given.
    ''' </summary>
    Public Property LastNameLocal() As Short
        Get
            ' In a VB Get block, assigning to the property's own name sets the value that the Get
            ' returns. It does not call the Set block and does not recurse. Writing Return
            ' mvarLastNameLocal would behave the same, and every Get in this class uses this form.
            LastNameLocal = mvarLastNameLocal
        End Get
        Set(ByVal Value As Short)
            ' The setter receives a value that is already a Short. A caller holding an Integer
            ' such as 40000 fails before this line runs. With Option Strict On the call will not
            ' compile, and with it Off the implicit conversion throws an OverflowException because
            ' 40000 exceeds 32767.
            mvarLastNameLocal = Value
        End Set
    End Property
    ''' <summary>
    ''' ResAdd1Local, ResAdd2Local, ResAdd3Local and ResCityLocal each have a separate field.
    ''' Setting one leaves the other three untouched, so a caller that wants all four to match must
    ''' set each one.
    ''' </summary>
    Public Property ResAdd1Local() As Short
        Get
            ResAdd1Local = mvarResAdd1Local
        End Get
        Set(ByVal Value As Short)
            mvarResAdd1Local = Value
        End Set
    End Property
    Public Property ResAdd2Local() As Short
        Get
            ResAdd2Local = mvarResAdd2Local
        End Get
        Set(ByVal Value As Short)
            mvarResAdd2Local = Value
        End Set
    End Property
    Public Property ResAdd3Local() As Short
        Get
            ResAdd3Local = mvarResAdd3Local
        End Get
        Set(ByVal Value As Short)
            mvarResAdd3Local = Value
        End Set
    End Property
    Public Property ResCityLocal() As Short
        Get
            ResCityLocal = mvarResCityLocal
        End Get
        Set(ByVal Value As Short)
            mvarResCityLocal = Value
        End Set
    End Property
    ''' <summary>
    ''' FatherName is typed Short, so despite its name it stores a number from -32768 to 32767, not
    ''' text. A non-numeric string passed in fails when it is converted to Short.
    ''' </summary>
    Public Property FatherName() As Short
        Get
            FatherName = mvarFatherName
        End Get
        Set(ByVal Value As Short)
            mvarFatherName = Value
        End Set
    End Property
    ''' <summary>
    ''' The spelling PlaceOfBrith is the public name that callers use. Correcting it renames the
    ''' property and breaks every piece of code that refers to it by that name.
    ''' </summary>
    Public Property PlaceOfBrith() As Short
        Get
            PlaceOfBrith = mvarPlaceOfBrith
        End Get
        Set(ByVal Value As Short)
            mvarPlaceOfBrith = Value
        End Set
    End Property
    Public Property EmployerName() As Short
        Get
            EmployerName = mvarEmployerName
        End Get
        Set(ByVal Value As Short)
            mvarEmployerName = Value
        End Set
    End Property
    Public Property EmployerPosition() As Short
        Get
            EmployerPosition = mvarEmployerPosition
        End Get
        Set(ByVal Value As Short)
            mvarEmployerPosition = Value
        End Set
    End Property
    Public Property EmployerAdd1() As Short
        Get
            EmployerAdd1 = mvarEmployerAdd1
        End Get
        Set(ByVal Value As Short)
            mvarEmployerAdd1 = Value
        End Set
    End Property
    Public Property EmployerAdd2() As Short
        Get
            EmployerAdd2 = mvarEmployerAdd2
        End Get
        Set(ByVal Value As Short)
            mvarEmployerAdd2 = Value
        End Set
    End Property
    Public Property EmployerAdd3() As Short
        Get
            EmployerAdd3 = mvarEmployerAdd3
        End Get
        Set(ByVal Value As Short)
            mvarEmployerAdd3 = Value
        End Set
    End Property
    Public Property EmployerContactNo() As Short
        Get
            EmployerContactNo = mvarEmployerContactNo
        End Get
        Set(ByVal Value As Short)
            mvarEmployerContactNo = Value
        End Set
    End Property
    ''' <summary>
    ''' RelatedtoBankStaff and StaffName are independent fields. Setting one neither clears nor
    ''' requires the other, so any rule linking them must be enforced by the caller.
    ''' </summary>
    Public Property RelatedtoBankStaff() As Short
        Get
            RelatedtoBankStaff = mvarRelatedtoBankStaff
        End Get
        Set(ByVal Value As Short)
            mvarRelatedtoBankStaff = Value
        End Set
    End Property
    Public Property StaffName() As Short
        Get
            StaffName = mvarStaffName
        End Get
        Set(ByVal Value As Short)
            mvarStaffName = Value
        End Set
    End Property
    Public Property PanNoChangeTinNo() As Short
        Get
            PanNoChangeTinNo = mvarPanNoChangeTinNo
        End Get
        Set(ByVal Value As Short)
            mvarPanNoChangeTinNo = Value
        End Set
    End Property
    ''' <summary>
    ''' PrniciplePlaceOfOper keeps this spelling as its public name, like PlaceOfBrith above. Only a
    ''' change of letter case leaves callers unaffected, because VB ignores case in identifiers.
    ''' </summary>
    Public Property PrniciplePlaceOfOper() As Short
        Get
            PrniciplePlaceOfOper = mvarPrniciplePlaceOfOper
        End Get
        Set(ByVal Value As Short)
            mvarPrniciplePlaceOfOper = Value
        End Set
    End Property
    Public Property DocReceOfArticleifIncor() As Short
        Get
            DocReceOfArticleifIncor = mvarDocReceOfArticleifIncor
        End Get
        Set(ByVal Value As Short)
            mvarDocReceOfArticleifIncor = Value
        End Set
    End Property
    ''' <summary>
    ''' NatureOfBusiness is a Short with its own field. It is unrelated to the Integer property
    ''' Nature further down, so setting one has no effect on the other.
    ''' </summary>
    Public Property NatureOfBusiness() As Short
        Get
            NatureOfBusiness = mvarNatureOfBusiness
        End Get
        Set(ByVal Value As Short)
            mvarNatureOfBusiness = Value
        End Set
    End Property
    Public Property OwnerOfBusiness() As Short
        Get
            OwnerOfBusiness = mvarOwnerOfBusiness
        End Get
        Set(ByVal Value As Short)
            mvarOwnerOfBusiness = Value
        End Set
    End Property
    Public Property OwnerShipType() As Short
        Get
            OwnerShipType = mvarOwnerShipType
        End Get
        Set(ByVal Value As Short)
            mvarOwnerShipType = Value
        End Set
    End Property
    Public Property BoardResoluAuthoOpenOfAc() As Short
        Get
            BoardResoluAuthoOpenOfAc = mvarBoardResoluAuthoOpenOfAc
        End Get
        Set(ByVal Value As Short)
            mvarBoardResoluAuthoOpenOfAc = Value
        End Set
    End Property
    Public Property LetterofRefeNoofMini() As Short
        Get
            LetterofRefeNoofMini = mvarLetterofRefeNoofMini
        End Get
        Set(ByVal Value As Short)
            mvarLetterofRefeNoofMini = Value
        End Set
    End Property
    Public Property AuthoAgencyType() As Short
        Get
            AuthoAgencyType = mvarAuthoAgencyType
        End Get
        Set(ByVal Value As Short)
            mvarAuthoAgencyType = Value
        End Set
    End Property
    ''' <summary>
    ''' AuthoAgencyDate, like every Date-named property here, is a Short and cannot hold a calendar
    ''' date. A DateTime passed in has no conversion to Short and fails at the caller.
    ''' </summary>
    Public Property AuthoAgencyDate() As Short
        Get
            AuthoAgencyDate = mvarAuthoAgencyDate
        End Get
        Set(ByVal Value As Short)
            mvarAuthoAgencyDate = Value
        End Set
    End Property
    Public Property AuthoAgencyNo() As Short
        Get
            AuthoAgencyNo = mvarAuthoAgencyNo
        End Get
        Set(ByVal Value As Short)
            mvarAuthoAgencyNo = Value
        End Set
    End Property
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
    ''' SeniorCitizenMarkDate and SBTaxRatePattern each hold a single Short. A negative value such
    ''' as -1 is stored and returned exactly as given.
    ''' </summary>
    Public Property SeniorCitizenMarkDate() As Short
        Get
            SeniorCitizenMarkDate = mvarSeniorCitizenMarkDate
        End Get
        Set(ByVal Value As Short)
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
    ''' CHealth and custhealth further down are two separate properties with two separate fields.
    ''' Writing one does not update the other, so code that sets one and reads the other sees an
    ''' unrelated value.
    ''' </summary>
    Public Property CHealth() As Short
        Get
            CHealth = mvarCHealth
        End Get
        Set(ByVal Value As Short)
            mvarCHealth = Value
        End Set
    End Property
    ''' <summary>
    ''' The Chm group, ChmName through ChmToDate, and the Sec group, SecName through SecToDate,
    ''' match each other field for field, with eight properties each. When one group gains or loses
    ''' a member, the other must be changed by hand to stay in step.
    ''' </summary>
    Public Property ChmName() As Short
        Get
            ChmName = mvarChmName
        End Get
        Set(ByVal Value As Short)
            mvarChmName = Value
        End Set
    End Property
    Public Property ChmAdd1() As Short
        Get
            ChmAdd1 = mvarChmAdd1
        End Get
        Set(ByVal Value As Short)
            mvarChmAdd1 = Value
        End Set
    End Property
    Public Property ChmAdd2() As Short
        Get
            ChmAdd2 = mvarChmAdd2
        End Get
        Set(ByVal Value As Short)
            mvarChmAdd2 = Value
        End Set
    End Property
    Public Property ChmAdd3() As Short
        Get
            ChmAdd3 = mvarChmAdd3
        End Get
        Set(ByVal Value As Short)
            mvarChmAdd3 = Value
        End Set
    End Property
    Public Property ChmCity() As Short
        Get
            ChmCity = mvarChmCity
        End Get
        Set(ByVal Value As Short)
            mvarChmCity = Value
        End Set
    End Property
    ''' <summary>
    ''' ChmPin, like SecPin, is a Short, so a six-digit value such as 400001 cannot be stored
    ''' because it exceeds 32767. Only a setting within that range fits here.
    ''' </summary>
    Public Property ChmPin() As Short
        Get
            ChmPin = mvarChmPin
        End Get
        Set(ByVal Value As Short)
            mvarChmPin = Value
        End Set
    End Property
    ''' <summary>
    ''' ChmFromDate and ChmToDate are stored separately with no ordering between them. A To value
    ''' smaller than the From value, such as From 5 and To 2, is kept as given.
    ''' </summary>
    Public Property ChmFromDate() As Short
        Get
            ChmFromDate = mvarChmFromDate
        End Get
        Set(ByVal Value As Short)
            mvarChmFromDate = Value
        End Set
    End Property
    Public Property ChmToDate() As Short
        Get
            ChmToDate = mvarChmToDate
        End Get
        Set(ByVal Value As Short)
            mvarChmToDate = Value
        End Set
    End Property
    Public Property SecName() As Short
        Get
            SecName = mvarSecName
        End Get
        Set(ByVal Value As Short)
            mvarSecName = Value
        End Set
    End Property
    Public Property SecAdd1() As Short
        Get
            SecAdd1 = mvarSecAdd1
        End Get
        Set(ByVal Value As Short)
            mvarSecAdd1 = Value
        End Set
    End Property
    Public Property SecAdd2() As Short
        Get
            SecAdd2 = mvarSecAdd2
        End Get
        Set(ByVal Value As Short)
            mvarSecAdd2 = Value
        End Set
    End Property
    Public Property SecAdd3() As Short
        Get
            SecAdd3 = mvarSecAdd3
        End Get
        Set(ByVal Value As Short)
            mvarSecAdd3 = Value
        End Set
    End Property
    Public Property SecCity() As Short
        Get
            SecCity = mvarSecCity
        End Get
        Set(ByVal Value As Short)
            mvarSecCity = Value
        End Set
    End Property
    Public Property SecPin() As Short
        Get
            SecPin = mvarSecPin
        End Get
        Set(ByVal Value As Short)
            mvarSecPin = Value
        End Set
    End Property
    Public Property SecFromDate() As Short
        Get
            SecFromDate = mvarSecFromDate
        End Get
        Set(ByVal Value As Short)
            mvarSecFromDate = Value
        End Set
    End Property
    Public Property SecToDate() As Short
        Get
            SecToDate = mvarSecToDate

        End Get
        Set(ByVal value As Short)
            ' This parameter is spelled value rather than Value. VB identifiers ignore case, so it
            ' is the same name the other setters use and behaves the same way.
            mvarSecToDate = value
        End Set
    End Property
    Public Property VisaNo() As Short
        Get
            ' VisaNo through VisaType are five independent Short settings. VisaIsuueDate keeps its
            ' spelling as its public name, so renaming it changes the name that callers bind to.
            VisaNo = mvarVisaNo
        End Get
        Set(ByVal Value As Short)
            mvarVisaNo = Value
        End Set
    End Property
    Public Property VisaCountry() As Short
        Get
            VisaCountry = mvarVisaCountry
        End Get
        Set(ByVal Value As Short)
            mvarVisaCountry = Value
        End Set
    End Property
    Public Property VisaIsuueDate() As Short
        Get
            VisaIsuueDate = mvarVisaIsuueDate
        End Get
        Set(ByVal Value As Short)
            mvarVisaIsuueDate = Value
        End Set
    End Property
    Public Property VisaExpiryDate() As Short
        Get
            VisaExpiryDate = mvarVisaExpiryDate
        End Get
        Set(ByVal Value As Short)
            mvarVisaExpiryDate = Value
        End Set
    End Property
    Public Property VisaType() As Short
        Get
            VisaType = mvarVisaType
        End Get
        Set(ByVal Value As Short)
            mvarVisaType = Value
        End Set
    End Property
    Public Property custhealth() As Short
        Get
            ' custhealth and its field mvarcusthealth are all lower case. Since VB is
            ' case-insensitive, Custhealth or CUSTHEALTH in calling code reaches this same
            ' property, and no second property differing only in case can be declared in the
            ' class.
            custhealth = mvarcusthealth
        End Get
        Set(ByVal Value As Short)
            mvarcusthealth = Value
        End Set
    End Property
    Public Property COPMode() As Short
        Get
            COPMode = mvarCOPMode
        End Get
        Set(ByVal Value As Short)
            mvarCOPMode = Value
        End Set
    End Property
    ''' <summary>
    ''' Term and Period are separate Shorts with no unit attached. A value of 12 in one says nothing
    ''' about the other.
    ''' </summary>
    Public Property Term() As Short
        Get
            Term = mvarTerm
        End Get
        Set(ByVal Value As Short)
            mvarTerm = Value
        End Set
    End Property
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
    ''' <summary>
    ''' Nature takes and returns Integer, unlike its neighbours. A Short passed in widens with no
    ''' loss, but reading it back into a Short setting can fail as described for its field.
    ''' </summary>
    Public Property Nature() As Integer
        Get
            ' Nature's range runs up to 2147483647, so a value such as 100000 is accepted here
            ' even though every other setter in this class would reject it.
            Nature = mvarNature
        End Get
        Set(ByVal Value As Integer)
            ' Any code that walks through these settings and treats every value as a Short must
            ' handle Nature separately, because it is the one Integer among them.
            mvarNature = Value
        End Set
    End Property
    Public Property RState() As Short
        Get
            RState = mvarRState
        End Get
        Set(ByVal Value As Short)
            mvarRState = Value
        End Set
    End Property
    Public Property CState() As Short
        Get
            CState = mvarCState
        End Get
        Set(ByVal Value As Short)
            mvarCState = Value
        End Set
    End Property
    ''' <summary>
    ''' Form60 and Form61 are unlinked Short settings. Setting both to non-zero values, such as 1
    ''' and 1, is stored as given, with no choice forced between them.
    ''' </summary>
    Public Property Form60() As Short
        Get
            Form60 = mvarForm60
        End Get
        Set(ByVal Value As Short)
            mvarForm60 = Value
        End Set
    End Property
    Public Property Form61() As Short
        Get
            Form61 = mvarForm61
        End Get
        Set(ByVal Value As Short)
            mvarForm61 = Value
        End Set
    End Property
    ''' <summary>
    ''' GeneralTab, CorresTab, OtherTab, ContactDtlTab, OtherFacilityTab, KYCInfoTab and
    ''' CustAddInfoTab are seven tab-named settings. This class only stores them, so any meaning
    ''' comes from the code that reads them.
    ''' </summary>
    Public Property GeneralTab() As Short
        Get
            GeneralTab = mvarGeneralTab
        End Get
        Set(ByVal Value As Short)
            mvarGeneralTab = Value
        End Set
    End Property
    Public Property CorresTab() As Short
        Get
            CorresTab = mvarCorresTab
        End Get
        Set(ByVal Value As Short)
            mvarCorresTab = Value
        End Set
    End Property
    Public Property OtherTab() As Short
        Get
            OtherTab = mvarOtherTab
        End Get
        Set(ByVal Value As Short)
            mvarOtherTab = Value
        End Set
    End Property
    Public Property ContactDtlTab() As Short
        Get
            ContactDtlTab = mvarContactDtlTab
        End Get
        Set(ByVal Value As Short)
            mvarContactDtlTab = Value
        End Set
    End Property
    Public Property OtherFacilityTab() As Short
        Get
            OtherFacilityTab = mvarOtherFacilityTab
        End Get
        Set(ByVal Value As Short)
            mvarOtherFacilityTab = Value
        End Set
    End Property
    Public Property KYCInfoTab() As Short
        Get
            KYCInfoTab = mvarKYCInfoTab
        End Get
        Set(ByVal Value As Short)
            mvarKYCInfoTab = Value
        End Set
    End Property
    Public Property CustAddInfoTab() As Short
        Get
            CustAddInfoTab = mvarCustAddInfoTab
        End Get
        Set(ByVal Value As Short)
            mvarCustAddInfoTab = Value
        End Set
    End Property
    ''' <summary>
    ''' ChairmanNm and SecretaryNm have fields separate from ChmName and SecName, so the two pairs
    ''' can hold different values at the same time.
    ''' </summary>
    Public Property ChairmanNm() As Short
        Get
            ChairmanNm = mvarChairmanNm
        End Get
        Set(ByVal Value As Short)
            mvarChairmanNm = Value
        End Set
    End Property
    Public Property SecretaryNm() As Short
        Get
            SecretaryNm = mvarSecretaryNm
        End Get
        Set(ByVal Value As Short)
            mvarSecretaryNm = Value
        End Set
    End Property
    Public Property RegistrationAuthority() As Short
        Get
            RegistrationAuthority = mvarRegistrationAuthority
        End Get
        Set(ByVal Value As Short)
            mvarRegistrationAuthority = Value
        End Set
    End Property
    ''' <summary>
    ''' The four ExpectedRemit properties combine From and To with Country and Purpose. Each one is
    ''' its own field, so setting the From values does not fill in the To values.
    ''' </summary>
    Public Property ExpectedRemitFromCountry() As Short
        Get
            ExpectedRemitFromCountry = mvarExpectedRemitFromCountry
        End Get
        Set(ByVal Value As Short)
            mvarExpectedRemitFromCountry = Value
        End Set
    End Property
    Public Property ExpectedRemitFromPurpose() As Short
        Get
            ExpectedRemitFromPurpose = mvarExpectedRemitFromPurpose
        End Get
        Set(ByVal Value As Short)
            mvarExpectedRemitFromPurpose = Value
        End Set
    End Property
    Public Property ExpectedRemitToCountry() As Short
        Get
            ExpectedRemitToCountry = mvarExpectedRemitToCountry
        End Get
        Set(ByVal Value As Short)
            mvarExpectedRemitToCountry = Value
        End Set
    End Property
    Public Property ExpectedRemitToPurpose() As Short
        Get
            ExpectedRemitToPurpose = mvarExpectedRemitToPurpose
        End Get
        Set(ByVal Value As Short)
            mvarExpectedRemitToPurpose = Value
        End Set
    End Property
    Public Property EmploymentYears() As Short
        Get
            EmploymentYears = mvarEmploymentYears
        End Get
        Set(ByVal Value As Short)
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
    Public Property RetirementDate() As Short
        Get
            RetirementDate = mvarRetirementDate
        End Get
        Set(ByVal Value As Short)
            mvarRetirementDate = Value
        End Set
    End Property
    Public Property Landmark() As Short
        Get
            Landmark = mvarLandmark
        End Get
        Set(ByVal Value As Short)
            mvarLandmark = Value
        End Set
    End Property
    ''' <summary>
    ''' PerLandmark and OfficeLandmark read fields whose names are lower case after mvar. VB matches
    ''' identifiers without regard to case, so these are the same fields as mvarPerLandmark and
    ''' mvarOfficeLandmark would be.
    ''' </summary>
    Public Property PerLandmark() As Short
        Get
            PerLandmark = mvarperLandmark
        End Get
        Set(ByVal Value As Short)
            mvarperLandmark = Value
        End Set
    End Property
    Public Property OfficeLandmark() As Short
        Get
            OfficeLandmark = mvarofficeLandmark
        End Get
        Set(ByVal Value As Short)
            mvarofficeLandmark = Value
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
    Public Property EmployedIn() As Short
        Get
            EmployedIn = mvarEmployedIn
        End Get
        Set(ByVal Value As Short)
            mvarEmployedIn = Value
        End Set
    End Property
    ''' <summary>
    ''' The three Taz_ properties keep the underscore and lower case in their public names. Callers
    ''' must spell the letters exactly, though case may differ, since no other name reaches these
    ''' fields.
    ''' </summary>
    Public Property Taz_pagenumber() As Short
        Get
            Taz_pagenumber = mvarTaz_pagenumber
        End Get
        Set(ByVal Value As Short)
            mvarTaz_pagenumber = Value
        End Set
    End Property
    Public Property Taz_volumenumber() As Short
        Get
            Taz_volumenumber = mvarTaz_volumenumber
        End Get
        Set(ByVal Value As Short)
            mvarTaz_volumenumber = Value
        End Set
    End Property
    Public Property Taz_recordnumber() As Short
        Get
            Taz_recordnumber = mvarTaz_recordnumber
        End Get
        Set(ByVal Value As Short)
            mvarTaz_recordnumber = Value
        End Set
    End Property
    ''' <summary>
    ''' IBAN holds only the setting for the IBAN field, not an account number. A real IBAN would not
    ''' fit in a Short.
    ''' </summary>
    Public Property IBAN() As Short
        Get
            ' Code that compares IBAN with a string under Option Strict Off makes VB convert one
            ' side, so a test such as IBAN = "5" ends up comparing numbers.
            IBAN = mvarIBAN
        End Get
        Set(ByVal Value As Short)
            mvarIBAN = Value
        End Set
    End Property
    Public Property CommunicationLanguage() As Short
        Get
            CommunicationLanguage = mvarCommunicationLanguage
        End Get
        Set(ByVal Value As Short)
            mvarCommunicationLanguage = Value
        End Set
    End Property
    ''' <summary>
    ''' AdharCardNo is likewise a setting for the field, not the card number itself. It is bound by
    ''' the same Short range as every other setting here.
    ''' </summary>
    Public Property AdharCardNo() As Short
        Get
            AdharCardNo = mvarAdharCardNo
        End Get
        Set(ByVal Value As Short)
            ' AdharCardNo ends the list of settings. Like the others, it returns whatever Short
            ' was last assigned to its field, with no link to any other property in this class.
            mvarAdharCardNo = Value
        End Set
    End Property
#End Region


End Class
