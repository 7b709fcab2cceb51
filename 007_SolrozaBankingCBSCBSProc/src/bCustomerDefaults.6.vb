' Holds a long run of read/write Short values plus four Object-valued date properties, each backed
' by its own field. Option Strict Off lets the mixed conversions compile: many setters pass
' CStr(Value) to the field, and every Short getter hands its field back as Short, so Visual Basic
' converts at run time in both directions. The properties share no state and need no call order,
' since each one reads and writes only its own field. Nothing here opens a connection or runs a
' command, although OleDb is imported and the class inherits BusinessCommon.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Partial Public Class bCustomerDefaults
	Inherits BusinessCommon
	

    ''' <summary>
    ''' The setter passes CStr(Value) to the field, so writing 1 delivers the text "1", which is
    ''' then converted to the field's own type on assignment. The getter converts whatever the field
    ''' holds back to Short. If the field holds text that is not a whole number between -32768 and
    ''' 32767, the read throws instead of returning.
    ''' </summary>
    Public Property STaxRegistrationVis() As Short
        Get
            STaxRegistrationVis = mvarSTaxRegistration
        End Get
        Set(ByVal Value As Short)
            mvarSTaxRegistration = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' This follows the same round trip as STaxRegistrationVis. Writing -5 sends "-5" to the field,
    ''' and a later read yields -5 again, as long as nothing else has put non-numeric text into the
    ''' field in between.
    ''' </summary>
    Public Property ExciseTaxRegistrationVis() As Short
        Get
            ExciseTaxRegistrationVis = mvarExciseTaxRegistration
        End Get
        Set(ByVal Value As Short)
            mvarExciseTaxRegistration = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' This property is typed Object, so the setter keeps exactly what it receives, whether that is
    ''' a Date, a string, Nothing or DBNull. It does no conversion or check, and a reader gets the
    ''' same object back and must cope with each of those forms itself.
    ''' </summary>
    Public Property DateOfRegistrationVis() As Object
        Get
            DateOfRegistrationVis = mvarDateOfRegistration
        End Get
        Set(ByVal Value As Object)
            mvarDateOfRegistration = Value
        End Set
    End Property

    ''' <summary>
    ''' There is no CStr step here. The Short is assigned straight to the field, and the getter
    ''' reads the field back as Short, so a value written here returns unchanged unless the field's
    ''' type alters it.
    ''' </summary>
    Public Property IsBlackListVis() As Short
        Get
            IsBlackListVis = mvarIsBlackList
        End Get
        Set(ByVal Value As Short)
            mvarIsBlackList = Value
        End Set
    End Property

    Public Property ManageByVis() As Short
        Get
            ManageByVis = mvarManageBy
        End Get
        Set(ByVal Value As Short)
            mvarManageBy = Value
        End Set
    End Property

    ''' <summary>
    ''' This is a direct Short store like IsBlackListVis. It has no range check, so any Short,
    ''' including negatives, is kept as given.
    ''' </summary>
    Public Property IsSeniorCitizenVis() As Short
        Get
            IsSeniorCitizenVis = mvarIsSeniorCitizen
        End Get
        Set(ByVal Value As Short)
            mvarIsSeniorCitizen = Value
        End Set
    End Property

    ''' <summary>
    ''' Like DateOfRegistrationVis, this passes the object through untouched. A DBNull stored here
    ''' comes back as DBNull, not as a date.
    ''' </summary>
    Public Property SeniorCitizenMarkDateVis() As Object
        Get
            SeniorCitizenMarkDateVis = mvarSeniorCitizenMarkDate
        End Get
        Set(ByVal Value As Object)
            mvarSeniorCitizenMarkDate = Value
        End Set
    End Property

    ''' <summary>
    ''' This one goes through CStr, so a read depends on the field still holding text that parses as
    ''' a Short. Writing 0 sends "0", which reads back as 0.
    ''' </summary>
    Public Property GrandFatherVis() As Short
        Get
            GrandFatherVis = mvarGrandFather
        End Get
        Set(ByVal Value As Short)
            mvarGrandFather = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' The Short is stored without conversion, so writing 32767 reads back as 32767. Values beyond
    ''' Short range fail in the caller's own conversion before the setter runs.
    ''' </summary>
    Public Property CAMSCustNoVis() As Short
        Get
            CAMSCustNoVis = mvarCAMSCustNo
        End Get
        Set(ByVal Value As Short)
            mvarCAMSCustNo = Value
        End Set
    End Property

    Public Property MajharaCodeVis() As Short
        Get
            MajharaCodeVis = mvarMajharaCode
        End Get
        Set(ByVal Value As Short)
            mvarMajharaCode = Value
        End Set
    End Property

    ''' <summary>
    ''' The three name properties below all send their number through CStr before storing. They
    ''' round-trip only while the field's contents stay numeric.
    ''' </summary>
    Public Property FirstNameVis() As Short
        Get
            FirstNameVis = mvarFirstName
        End Get
        Set(ByVal Value As Short)
            mvarFirstName = CStr(Value)
        End Set
    End Property

    Public Property MiddleNameVis() As Short
        Get
            MiddleNameVis = mvarMiddleName
        End Get
        Set(ByVal Value As Short)
            mvarMiddleName = CStr(Value)
        End Set
    End Property

    Public Property LastNameVis() As Short
        Get
            LastNameVis = mvarLastName
        End Get
        Set(ByVal Value As Short)
            mvarLastName = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' This is the first of the local-name and local-address properties, each using the same
    ''' CStr-on-write, Short-on-read pattern as FirstNameVis.
    ''' </summary>
    Public Property FirstNameLocalVis() As Short
        Get
            FirstNameLocalVis = mvarFirstNameLocal
        End Get
        Set(ByVal Value As Short)
            mvarFirstNameLocal = CStr(Value)
        End Set
    End Property

    Public Property MiddleNameLocalVis() As Short
        Get
            MiddleNameLocalVis = mvarMiddleNameLocal
        End Get
        Set(ByVal Value As Short)
            mvarMiddleNameLocal = CStr(Value)
        End Set
    End Property

    Public Property LastNameLocalVis() As Short
        Get
            LastNameLocalVis = mvarLastNameLocal
        End Get
        Set(ByVal Value As Short)
            mvarLastNameLocal = CStr(Value)
        End Set
    End Property

    Public Property ResAdd1LocalVis() As Short
        Get
            ResAdd1LocalVis = mvarResAdd1Local
        End Get
        Set(ByVal Value As Short)
            mvarResAdd1Local = CStr(Value)
        End Set
    End Property

    Public Property ResAdd2LocalVis() As Short
        Get
            ResAdd2LocalVis = mvarResAdd2Local
        End Get
        Set(ByVal Value As Short)
            mvarResAdd2Local = CStr(Value)
        End Set
    End Property

    Public Property ResAdd3LocalVis() As Short
        Get
            ResAdd3LocalVis = mvarResAdd3Local
        End Get
        Set(ByVal Value As Short)
            mvarResAdd3Local = CStr(Value)
        End Set
    End Property

    Public Property ResCityLocalVis() As Short
        Get
            ResCityLocalVis = mvarResCityLocal
        End Get
        Set(ByVal Value As Short)
            mvarResCityLocal = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' This begins a group of direct Short stores with no text conversion. Through
    ''' ForeignDetailsVis, only FroeignDet1Vis to FroeignDet3Vis break the pattern.
    ''' </summary>
    Public Property EducationQualificationVis() As Short
        Get
            EducationQualificationVis = mvarEducationQualification
        End Get
        Set(ByVal Value As Short)
            mvarEducationQualification = Value
        End Set
    End Property

    Public Property HouseVis() As Short
        Get
            HouseVis = mvarHouse
        End Get
        Set(ByVal Value As Short)
            mvarHouse = Value
        End Set
    End Property

    Public Property VehicleVis() As Short
        Get
            VehicleVis = mvarVehicle
        End Get
        Set(ByVal Value As Short)
            mvarVehicle = Value
        End Set
    End Property

    Public Property SalariedVis() As Short
        Get
            SalariedVis = mvarSalaried
        End Get
        Set(ByVal Value As Short)
            mvarSalaried = Value
        End Set
    End Property

    Public Property MedicalInsuranceVis() As Short
        Get
            MedicalInsuranceVis = mvarMedicalInsurance
        End Get
        Set(ByVal Value As Short)
            mvarMedicalInsurance = Value
        End Set
    End Property

    Public Property CarVis() As Short
        Get
            CarVis = mvarCar
        End Get
        Set(ByVal Value As Short)
            mvarCar = Value
        End Set
    End Property

    Public Property TwoWheelerVis() As Short
        Get
            TwoWheelerVis = mvarTwoWheeler
        End Get
        Set(ByVal Value As Short)
            mvarTwoWheeler = Value
        End Set
    End Property

    ''' <summary>
    ''' The backing field is mvarCellOn, whose name does not match the property's. A search for the
    ''' property's own name will not lead to its field.
    ''' </summary>
    Public Property CellownVis() As Short
        Get
            CellownVis = mvarCellOn
        End Get
        Set(ByVal Value As Short)
            mvarCellOn = Value
        End Set
    End Property

    Public Property ComputerVis() As Short
        Get
            ComputerVis = mvarComputer
        End Get
        Set(ByVal Value As Short)
            mvarComputer = Value
        End Set
    End Property

    Public Property ForeignDetailsVis() As Short
        Get
            ForeignDetailsVis = mvarForeignDetails
        End Get
        Set(ByVal Value As Short)
            mvarForeignDetails = Value
        End Set
    End Property

    ''' <summary>
    ''' FroeignDet1Vis through FroeignDet3Vis go back to the CStr pattern, even though the
    ''' ForeignDetailsVis property just above stores its Short directly.
    ''' </summary>
    Public Property FroeignDet1Vis() As Short
        Get
            FroeignDet1Vis = mvarFroeignDet1
        End Get
        Set(ByVal Value As Short)
            mvarFroeignDet1 = CStr(Value)
        End Set
    End Property

    Public Property FroeignDet2Vis() As Short
        Get
            FroeignDet2Vis = mvarFroeignDet2
        End Get
        Set(ByVal Value As Short)
            mvarFroeignDet2 = CStr(Value)
        End Set
    End Property

    Public Property FroeignDet3Vis() As Short
        Get
            FroeignDet3Vis = mvarFroeignDet3
        End Get
        Set(ByVal Value As Short)
            mvarFroeignDet3 = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' FinancialDetailsVis, AssetsVis, LiabilitiesVis and TurnoverVis all assign the incoming Short
    ''' as is, with no text step.
    ''' </summary>
    Public Property FinancialDetailsVis() As Short
        Get
            FinancialDetailsVis = mvarFinancialDetails
        End Get
        Set(ByVal Value As Short)
            mvarFinancialDetails = Value
        End Set
    End Property

    Public Property AssetsVis() As Short
        Get
            AssetsVis = mvarAssets
        End Get
        Set(ByVal Value As Short)
            mvarAssets = Value
        End Set
    End Property

    Public Property LiabilitiesVis() As Short
        Get
            LiabilitiesVis = mvarLiabilities
        End Get
        Set(ByVal Value As Short)
            mvarLiabilities = Value
        End Set
    End Property

    Public Property TurnoverVis() As Short
        Get
            TurnoverVis = mvarTurnover
        End Get
        Set(ByVal Value As Short)
            mvarTurnover = Value
        End Set
    End Property

    ''' <summary>
    ''' The office address lines use CStr on write. A value such as 2 is passed on as "2", and the
    ''' getter's run-time conversion turns it back into 2.
    ''' </summary>
    Public Property EmpOfficeAdd1Vis() As Short
        Get
            EmpOfficeAdd1Vis = mvarEmpOfficeAdd1
        End Get
        Set(ByVal Value As Short)
            mvarEmpOfficeAdd1 = CStr(Value)
        End Set
    End Property

    Public Property EmpOfficeAdd2Vis() As Short
        Get
            EmpOfficeAdd2Vis = mvarEmpOfficeAdd2
        End Get
        Set(ByVal Value As Short)
            mvarEmpOfficeAdd2 = CStr(Value)
        End Set
    End Property

    Public Property EmpOfficeAdd3Vis() As Short
        Get
            EmpOfficeAdd3Vis = mvarEmpOfficeAdd3
        End Get
        Set(ByVal Value As Short)
            mvarEmpOfficeAdd3 = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' Unlike the three office address lines around it, the city is stored as the plain Short with
    ''' no CStr call. This matters if the field is ever filled from text elsewhere.
    ''' </summary>
    Public Property EmpOfficeCityVis() As Short
        Get
            EmpOfficeCityVis = mvarEmpOfficeCity
        End Get
        Set(ByVal Value As Short)
            mvarEmpOfficeCity = Value
        End Set
    End Property

    ''' <summary>
    ''' This goes through CStr as well. A value written here returns as a Short only while the
    ''' field's text stays inside the Short range.
    ''' </summary>
    Public Property EmpOfficePincodeVis() As Short
        Get
            EmpOfficePincodeVis = mvarEmpOfficePincode
        End Get
        Set(ByVal Value As Short)
            mvarEmpOfficePincode = CStr(Value)
        End Set
    End Property

    Public Property FatherNameVis() As Short
        Get
            FatherNameVis = mvarFatherName
        End Get
        Set(ByVal Value As Short)
            mvarFatherName = CStr(Value)
        End Set
    End Property

    Public Property PlaceOfBrithVis() As Short
        Get
            PlaceOfBrithVis = mvarPlaceOfBrith
        End Get
        Set(ByVal Value As Short)
            mvarPlaceOfBrith = CStr(Value)
        End Set
    End Property

    Public Property EmployerNameVis() As Short
        Get
            EmployerNameVis = mvarEmployerName
        End Get
        Set(ByVal Value As Short)
            mvarEmployerName = CStr(Value)
        End Set
    End Property

    Public Property EmployerPositionVis() As Short
        Get
            EmployerPositionVis = mvarEmployerPosition
        End Get
        Set(ByVal Value As Short)
            mvarEmployerPosition = CStr(Value)
        End Set
    End Property

    Public Property EmployerAdd1Vis() As Short
        Get
            EmployerAdd1Vis = mvarEmployerAdd1
        End Get
        Set(ByVal Value As Short)
            mvarEmployerAdd1 = CStr(Value)
        End Set
    End Property

    Public Property EmployerAdd2Vis() As Short
        Get
            EmployerAdd2Vis = mvarEmployerAdd2
        End Get
        Set(ByVal Value As Short)
            mvarEmployerAdd2 = CStr(Value)
        End Set
    End Property

    Public Property EmployerAdd3Vis() As Short
        Get
            EmployerAdd3Vis = mvarEmployerAdd3
        End Get
        Set(ByVal Value As Short)
            mvarEmployerAdd3 = CStr(Value)
        End Set
    End Property

    Public Property EmployerContactNoVis() As Short
        Get
            EmployerContactNoVis = mvarEmployerContactNo
        End Get
        Set(ByVal Value As Short)
            mvarEmployerContactNo = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' This is a direct Short store, while StaffNameVis just below converts its value to text
    ''' first.
    ''' </summary>
    Public Property RelatedtoBankStaffVis() As Short
        Get
            RelatedtoBankStaffVis = mvarRelatedtoBankStaff
        End Get
        Set(ByVal Value As Short)
            mvarRelatedtoBankStaff = Value
        End Set
    End Property

    Public Property StaffNameVis() As Short
        Get
            StaffNameVis = mvarStaffName
        End Get
        Set(ByVal Value As Short)
            mvarStaffName = CStr(Value)
        End Set
    End Property

    Public Property PanNoChangeTinNoVis() As Short
        Get
            PanNoChangeTinNoVis = mvarPanNoChangeTinNo
        End Get
        Set(ByVal Value As Short)
            mvarPanNoChangeTinNo = CStr(Value)
        End Set
    End Property

    Public Property PrniciplePlaceOfOperVis() As Short
        Get
            PrniciplePlaceOfOperVis = mvarPrniciplePlaceOfOper
        End Get
        Set(ByVal Value As Short)
            mvarPrniciplePlaceOfOper = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' This is stored as the raw Short. BoardResoluAuthoOpenOfAcVis further down does the same, and
    ''' the neighbouring business-detail properties convert through CStr.
    ''' </summary>
    Public Property DocReceOfArticleifIncorVis() As Short
        Get
            DocReceOfArticleifIncorVis = mvarDocReceOfArticleifIncor
        End Get
        Set(ByVal Value As Short)
            mvarDocReceOfArticleifIncor = Value
        End Set
    End Property

    Public Property NatureOfBusinessVis() As Short
        Get
            NatureOfBusinessVis = mvarNatureOfBusiness
        End Get
        Set(ByVal Value As Short)
            mvarNatureOfBusiness = CStr(Value)
        End Set
    End Property

    Public Property OwnerOfBusinessVis() As Short
        Get
            OwnerOfBusinessVis = mvarOwnerOfBusiness
        End Get
        Set(ByVal Value As Short)
            mvarOwnerOfBusiness = CStr(Value)
        End Set
    End Property

    Public Property OwnerShipTypeVis() As Short
        Get
            OwnerShipTypeVis = mvarOwnerShipType
        End Get
        Set(ByVal Value As Short)
            mvarOwnerShipType = CStr(Value)
        End Set
    End Property

    Public Property BoardResoluAuthoOpenOfAcVis() As Short
        Get
            BoardResoluAuthoOpenOfAcVis = mvarBoardResoluAuthoOpenOfAc
        End Get
        Set(ByVal Value As Short)
            mvarBoardResoluAuthoOpenOfAc = Value
        End Set
    End Property

    Public Property LetterofRefeNoofMiniVis() As Short
        Get
            LetterofRefeNoofMiniVis = mvarLetterofRefeNoofMini
        End Get
        Set(ByVal Value As Short)
            mvarLetterofRefeNoofMini = CStr(Value)
        End Set
    End Property

    Public Property AuthoAgencyTypeVis() As Short
        Get
            AuthoAgencyTypeVis = mvarAuthoAgencyType
        End Get
        Set(ByVal Value As Short)
            mvarAuthoAgencyType = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' This is Object-typed like the other date properties. The getter and setter pass the value
    ''' through with no type check, so a caller may store something that is not a date and get it
    ''' back unchanged.
    ''' </summary>
    Public Property AuthoAgencyDateVis() As Object
        Get
            AuthoAgencyDateVis = mvarAuthoAgencyDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoAgencyDate = Value
        End Set
    End Property

    Public Property AuthoAgencyNoVis() As Short
        Get
            AuthoAgencyNoVis = mvarAuthoAgencyNo
        End Get
        Set(ByVal Value As Short)
            mvarAuthoAgencyNo = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' The Short is stored directly. RemarksVis and RelationVis, which follow, convert their values
    ''' to text first.
    ''' </summary>
    Public Property RemTypeVis() As Short
        Get
            RemTypeVis = mvarRemType
        End Get
        Set(ByVal Value As Short)
            mvarRemType = Value
        End Set
    End Property

    Public Property RemarksVis() As Short
        Get
            RemarksVis = mvarRemarks
        End Get
        Set(ByVal Value As Short)
            mvarRemarks = CStr(Value)
        End Set
    End Property

    Public Property RelationVis() As Short
        Get
            RelationVis = mvarRelation
        End Get
        Set(ByVal Value As Short)
            mvarRelation = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' This is the last Object-valued property. It passes its value through untouched, so a reader
    ''' must handle Nothing or DBNull as well as a Date.
    ''' </summary>
    Public Property BirthDateNomiVis() As Object
        Get
            BirthDateNomiVis = mvarBirthDateNomi
        End Get
        Set(ByVal Value As Object)
            mvarBirthDateNomi = Value
        End Set
    End Property

    ''' <summary>
    ''' Any Short from -32768 to 32767 is accepted. Nothing here limits the value to 0 through 100,
    ''' so writing 150 reads back as 150.
    ''' </summary>
    Public Property PercentageVis() As Short
        Get
            PercentageVis = mvarPercentage
        End Get
        Set(ByVal Value As Short)
            mvarPercentage = Value
        End Set
    End Property

    ''' <summary>
    ''' The backing field, mvarLandDevelopBankVis, carries the Vis ending itself. The value is
    ''' stored as a plain Short with no conversion.
    ''' </summary>
    Public Property LandDevelopBankVis() As Short
        Get
            LandDevelopBankVis = mvarLandDevelopBankVis
        End Get
        Set(ByVal Value As Short)
            mvarLandDevelopBankVis = Value
        End Set
    End Property


End Class
