' Holds one customer's KYC record in memory, loading it from and saving it to a single-row
' DataTable that comes from CBSData.dKYCDetails. GetRecord fetches the table and FillProperties
' copies row 0 into the backing fields, turning NULL into 0 or an empty string. InsertUpdateRecord
' runs the reverse mapping in FillRs, where 0 or an empty string becomes NULL, then saves the
' table and reloads the fields. On update, RecordChanges compares the still-unchanged row 0 with
' the current properties and logs each difference through bChangeHistory, so it must run before
' FillRs overwrites that row. ReverseKYCDetails writes old values from change-history rows back to
' stored records.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' Every method works on the shared rsMain table: its row 0 is both the image of the record as last
''' read from the database and the buffer that FillRs writes the new values into before a save.
''' </summary>
Public Class bKYCDetails
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError so that rethrown errors name this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bKYCDetails"

#Region "Class Private Variables"
    ''' <summary>
    ''' Starts as a table with no columns and no rows, so FillProperties, FillRs and RecordChanges
    ''' fail until GetRecord or InsertUpdateRecord has replaced it with a table from the data layer
    ''' that has a row 0.
    ''' </summary>
    Dim rsMain As DataTable = New DataTable

    Dim mvarMarital As Integer
    Dim mvarRelationMinor As Integer
    Dim mvarAnnualIncome As Decimal

    Dim mvarElectroCard As String
    Dim mvarCitizenId As String
    Dim mvarFirmBranch As String
    Dim mvarPlaceIncorporated As String
    Dim mvarPlaceRegistration As String
    Dim mvarMemorandumArticles As Short
    Dim mvarSTaxRegistration As String
    Dim mvarExciseTaxRegistration As String
    Dim mvarDateOfRegistration As Object
    Dim mvarEducationQualification As Integer
    Dim mvarHouse As Integer
    Dim mvarVehicle As Integer
    Dim mvarSalaried As Integer
    Dim mvarMedicalInsurance As Short
    Dim mvarCar As Short
    Dim mvarTwoWheeler As Short
    ''' <summary>
    ''' Backs the Cellown property and the Cellown column even though its own name is spelled
    ''' differently.
    ''' </summary>
    Dim mvarCellOn As Short
    Dim mvarComputer As Short
    Dim mvarForeignDetails As Short
    Dim mvarFroeignDet1 As String
    Dim mvarFroeignDet2 As String
    Dim mvarFroeignDet3 As String
    Dim mvarFinancialDetails As Short
    Dim mvarAssets As Decimal
    Dim mvarLiabilities As Decimal
    Dim mvarTurnover As Decimal
    Dim mvarEmployercode As Integer
    Dim mvarEmployerName As String
    Dim mvarEmpOfficeAdd1 As String
    Dim mvarEmpOfficeAdd2 As String
    Dim mvarEmpOfficeAdd3 As String
    Dim mvarEmpOfficeCity As Integer
    Dim mvarEmpOfficePincode As String
    Dim mvarExpectedRemitFromCountry As String
    Dim mvarExpectedRemitFromPurpose As String
    Dim mvarExpectedRemitToCountry As String
    Dim mvarExpectedRemitToPurpose As String
    Dim mvarEmploymentYears As Integer
    Dim mvarFinancialDocuments As Short
    ''' <summary>
    ''' A Date cannot hold NULL, so a NULL column loads as the default Date value, and FillRs passes
    ''' that value to IsDateNull to decide whether to store NULL again.
    ''' </summary>
    Dim mvarRetirementDate As Date
    ''' <summary>
    ''' Written to the Code column, and RecordChanges also passes it to bCustomer.GetRecord and to
    ''' every AddChanges call, so it must hold the loaded customer's code before an update.
    ''' </summary>
    Dim mvarCode As Integer
    Dim mvarTaz_pagenumber As String
    Dim mvarTaz_volumenumber As String
    Dim mvarTaz_recordnumber As String
    ''' <summary>
    ''' Unlike most fields, EmployedIn, FundsSupporter, NoOfChildren, PreviousEmployer and
    ''' IncomeEarner are written by FillRs as they stand, so a 0 here is stored as 0 rather than
    ''' NULL.
    ''' </summary>
    Dim mvarEmployedIn As Short
    Dim mvarFundsSupporter As Short
    Dim mvarNoOfChildren As Short
    Dim mvarPreviousEmployer As String
    Dim mvarIncomeEarner As String

#End Region

    ''' <summary>
    ''' RecordChanges does not compare this value, so a change to it is saved without any
    ''' change-history entry.
    ''' </summary>
    Public Property NoOfChildren() As Short
        Get
            NoOfChildren = mvarNoOfChildren
        End Get
        Set(ByVal Value As Short)
            mvarNoOfChildren = Value
        End Set
    End Property

    ''' <summary>
    ''' GetRecord sets this from the fetched row, and FillRs stores 0 as NULL, so a record saved
    ''' with Code 0 has no code in the table.
    ''' </summary>
    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property
    ''' <summary>
    ''' An Integer code where 0 means not set: FillRs saves 0 as NULL, and RecordChanges reads a
    ''' NULL column as 0 when comparing.
    ''' </summary>
    Public Property EducationQualification() As Integer
        Get
            EducationQualification = mvarEducationQualification
        End Get
        Set(ByVal Value As Integer)
            mvarEducationQualification = Value
        End Set
    End Property

    Public Property House() As Integer
        Get
            House = mvarHouse
        End Get
        Set(ByVal Value As Integer)
            mvarHouse = Value
        End Set
    End Property

    Public Property Vehicle() As Integer
        Get
            Vehicle = mvarVehicle
        End Get
        Set(ByVal Value As Integer)
            mvarVehicle = Value
        End Set
    End Property

    Public Property Salaried() As Integer
        Get
            Salaried = mvarSalaried
        End Get
        Set(ByVal Value As Integer)
            mvarSalaried = Value
        End Set
    End Property

    ''' <summary>
    ''' Short fields like this one are filled through a run-time conversion in FillProperties, so a
    ''' stored value outside the Short range raises an error there.
    ''' </summary>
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

    ''' <summary>
    ''' Reads and writes mvarCellOn, which maps to the Cellown column in FillProperties, FillRs and
    ''' RecordChanges.
    ''' </summary>
    Public Property Cellown() As Short
        Get
            Cellown = mvarCellOn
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
    ''' Like the other Short flags, 0 is saved as NULL and a NULL column is read back as 0, so 0 and
    ''' missing are the same value to this class.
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
    ''' A value that was never set is Nothing, and VB's = treats Nothing as equal to "", so FillRs
    ''' stores it as NULL instead of failing.
    ''' </summary>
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
    Public Property IncomeEarner() As String
        Get
            IncomeEarner = mvarIncomeEarner
        End Get
        Set(ByVal Value As String)
            mvarIncomeEarner = Value
        End Set
    End Property
    Public Property PreviousEmployer() As String
        Get
            PreviousEmployer = mvarPreviousEmployer
        End Get
        Set(ByVal Value As String)
            mvarPreviousEmployer = Value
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
    ''' Saved as NULL when 0; RecordChanges compares it with NULL read as 0, so clearing it from
    ''' NULL to 0 logs nothing.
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
    ''' FillRs stores 0 as NULL and FillProperties reads NULL back as 0, so after a reload a real
    ''' zero amount and a missing one cannot be told apart.
    ''' </summary>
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
    ''' Saved by FillRs but not compared in RecordChanges, so editing it leaves no change-history
    ''' entry; Employercode behaves the same way.
    ''' </summary>
    Public Property EmployerName() As String
        Get
            EmployerName = mvarEmployerName
        End Get
        Set(ByVal Value As String)
            mvarEmployerName = Value
        End Set
    End Property

    Public Property EmpOfficeAdd1() As String
        Get
            EmpOfficeAdd1 = mvarEmpOfficeAdd1
        End Get
        Set(ByVal Value As String)
            mvarEmpOfficeAdd1 = Value
        End Set
    End Property

    Public Property EmpOfficeAdd2() As String
        Get
            EmpOfficeAdd2 = mvarEmpOfficeAdd2
        End Get
        Set(ByVal Value As String)
            mvarEmpOfficeAdd2 = Value
        End Set
    End Property

    Public Property EmpOfficeAdd3() As String
        Get
            EmpOfficeAdd3 = mvarEmpOfficeAdd3
        End Get
        Set(ByVal Value As String)
            mvarEmpOfficeAdd3 = Value
        End Set
    End Property

    ''' <summary>
    ''' An Integer code, while EmpOfficePincode is text; both follow the 0 or empty to NULL mapping
    ''' in FillRs.
    ''' </summary>
    Public Property EmpOfficeCity() As Integer
        Get
            EmpOfficeCity = mvarEmpOfficeCity
        End Get
        Set(ByVal Value As Integer)
            mvarEmpOfficeCity = Value
        End Set
    End Property

    Public Property EmpOfficePincode() As String
        Get
            EmpOfficePincode = mvarEmpOfficePincode
        End Get
        Set(ByVal Value As String)
            mvarEmpOfficePincode = Value
        End Set
    End Property

    ''' <summary>
    ''' FillRs reads this and the later remittance, employment and Taz values through their
    ''' properties rather than their fields, so any logic added to these getters also changes what
    ''' is saved.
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
    ''' Compared by RecordChanges with NULL read as 0, and a NULL old value is logged as 0 rather
    ''' than as an empty string.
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
    ''' Holds the default Date value when the column was NULL; FillRs stores NULL whenever
    ''' IsDateNull accepts the value, and RecordChanges never compares this date.
    ''' </summary>
    Public Property RetirementDate() As Date
        Get
            RetirementDate = mvarRetirementDate
        End Get
        Set(ByVal Value As Date)
            mvarRetirementDate = Value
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
    ''' Saved as given even when 0, but RecordChanges reads a NULL column as 0, so a NULL and a 0
    ''' are not logged as different.
    ''' </summary>
    Public Property FundsSupporter() As Short
        Get
            FundsSupporter = mvarFundsSupporter
        End Get
        Set(ByVal Value As Short)
            mvarFundsSupporter = Value
        End Set
    End Property
    ''' <summary>
    ''' Held as text, so whatever characters the caller supplies are kept exactly; an empty value is
    ''' saved as NULL.
    ''' </summary>
    Public Property Taz_pagenumber() As String
        Get
            Taz_pagenumber = mvarTaz_pagenumber
        End Get
        Set(ByVal Value As String)
            mvarTaz_pagenumber = Value
        End Set
    End Property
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
    ''' Maps to the EmployerCode column; 0 is stored as NULL and read back as 0.
    ''' </summary>
    Public Property Employercode() As Integer
        Get
            Return mvarEmployercode
        End Get
        Set(ByVal Value As Integer)
            mvarEmployercode = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the backing fields, covering the same columns that FillRs
    ''' writes. GetRecord calls it after a fetch that found a row, and InsertUpdateRecord calls it
    ''' after a successful save, so the fields end up matching the row.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' Row 0 must exist; with no row the index fails and the error is rethrown
                ' through LANVOVEXError. Each NULL becomes 0 or an empty string, the reverse of
                ' the mapping in FillRs. With Option Strict Off, the Object from IIf is
                ' converted to the field's type at run time. A stored value that does not fit,
                ' such as 40000 for a Short field, raises an error here.
                mvarCode = IIf(IsDBNull(.Rows(0).Item("code")), 0, .Rows(0).Item("code"))
                mvarPreviousEmployer = IIf(IsDBNull(.Rows(0).Item("PreviousEmployer")), "", .Rows(0).Item("PreviousEmployer"))
                mvarEducationQualification = IIf(IsDBNull(.Rows(0).Item("EducationQualification")), 0, .Rows(0).Item("EducationQualification"))
                mvarHouse = IIf(IsDBNull(.Rows(0).Item("House")), 0, .Rows(0).Item("House"))
                mvarVehicle = IIf(IsDBNull(.Rows(0).Item("Vehicle")), 0, .Rows(0).Item("Vehicle"))
                mvarSalaried = IIf(IsDBNull(.Rows(0).Item("Salaried")), 0, .Rows(0).Item("Salaried"))
                mvarMedicalInsurance = IIf(IsDBNull(.Rows(0).Item("MedicalInsurance")), 0, .Rows(0).Item("MedicalInsurance"))
                mvarCar = IIf(IsDBNull(.Rows(0).Item("Car")), 0, .Rows(0).Item("Car"))
                mvarTwoWheeler = IIf(IsDBNull(.Rows(0).Item("TwoWheeler")), 0, .Rows(0).Item("TwoWheeler"))
                ' The Cellown column fills mvarCellOn, the field behind the Cellown property.
                mvarCellOn = IIf(IsDBNull(.Rows(0).Item("Cellown")), 0, .Rows(0).Item("Cellown"))
                mvarComputer = IIf(IsDBNull(.Rows(0).Item("Computer")), 0, .Rows(0).Item("Computer"))
                mvarForeignDetails = IIf(IsDBNull(.Rows(0).Item("ForeignDetails")), 0, .Rows(0).Item("ForeignDetails"))
                mvarFroeignDet1 = IIf(IsDBNull(.Rows(0).Item("FroeignDet1")), "", .Rows(0).Item("FroeignDet1"))
                mvarFroeignDet2 = IIf(IsDBNull(.Rows(0).Item("FroeignDet2")), "", .Rows(0).Item("FroeignDet2"))
                mvarFroeignDet3 = IIf(IsDBNull(.Rows(0).Item("FroeignDet3")), "", .Rows(0).Item("FroeignDet3"))
                mvarFinancialDetails = IIf(IsDBNull(.Rows(0).Item("FinancialDetails")), 0, .Rows(0).Item("FinancialDetails"))
                mvarAssets = IIf(IsDBNull(.Rows(0).Item("Assets")), 0, .Rows(0).Item("Assets"))
                mvarLiabilities = IIf(IsDBNull(.Rows(0).Item("Liabilities")), 0, .Rows(0).Item("Liabilities"))
                mvarTurnover = IIf(IsDBNull(.Rows(0).Item("Turnover")), 0, .Rows(0).Item("Turnover"))
                mvarEmployercode = IIf(IsDBNull(.Rows(0).Item("EmployerCode")), 0, .Rows(0).Item("EmployerCode"))
                mvarEmployerName = IIf(IsDBNull(.Rows(0).Item("EmployerName")), "", .Rows(0).Item("EmployerName"))
                mvarEmpOfficeAdd1 = IIf(IsDBNull(.Rows(0).Item("EmpOfficeAdd1")), "", .Rows(0).Item("EmpOfficeAdd1"))
                mvarEmpOfficeAdd2 = IIf(IsDBNull(.Rows(0).Item("EmpOfficeAdd2")), "", .Rows(0).Item("EmpOfficeAdd2"))
                mvarEmpOfficeAdd3 = IIf(IsDBNull(.Rows(0).Item("EmpOfficeAdd3")), "", .Rows(0).Item("EmpOfficeAdd3"))
                mvarEmpOfficeCity = IIf(IsDBNull(.Rows(0).Item("EmpOfficeCity")), 0, .Rows(0).Item("EmpOfficeCity"))
                mvarEmpOfficePincode = IIf(IsDBNull(.Rows(0).Item("EmpOfficePincode")), "", .Rows(0).Item("EmpOfficePincode"))
                mvarExpectedRemitFromCountry = IIf(IsDBNull(.Rows(0).Item("ExpectedRemitFromCountry")), "", .Rows(0).Item("ExpectedRemitFromCountry"))
                mvarExpectedRemitFromPurpose = IIf(IsDBNull(.Rows(0).Item("ExpectedRemitFromPurpose")), "", .Rows(0).Item("ExpectedRemitFromPurpose"))
                mvarExpectedRemitToCountry = IIf(IsDBNull(.Rows(0).Item("ExpectedRemitToCountry")), "", .Rows(0).Item("ExpectedRemitToCountry"))
                mvarExpectedRemitToPurpose = IIf(IsDBNull(.Rows(0).Item("ExpectedRemitToPurpose")), "", .Rows(0).Item("ExpectedRemitToPurpose"))
                mvarEmploymentYears = IIf(IsDBNull(.Rows(0).Item("EmploymentYears")), 0, .Rows(0).Item("EmploymentYears"))
                mvarFinancialDocuments = IIf(IsDBNull(.Rows(0).Item("FinancialDocuments")), 0, .Rows(0).Item("FinancialDocuments"))
                ' For a NULL column Nothing is converted to the default Date value, which is the
                ' value FillRs later tests with IsDateNull.
                mvarRetirementDate = IIf(IsDBNull(.Rows(0).Item("RetirementDate")), Nothing, .Rows(0).Item("RetirementDate"))
                mvarEmployedIn = IIf(IsDBNull(.Rows(0).Item("EmployedIn")), 0, .Rows(0).Item("EmployedIn"))
                mvarFundsSupporter = IIf(IsDBNull(.Rows(0).Item("FundsSupporter")), 0, .Rows(0).Item("FundsSupporter"))
                mvarTaz_pagenumber = IIf(IsDBNull(.Rows(0).Item("Taz_pagenumber")), "", .Rows(0).Item("Taz_pagenumber"))
                mvarTaz_volumenumber = IIf(IsDBNull(.Rows(0).Item("Taz_volumenumber")), "", .Rows(0).Item("Taz_volumenumber"))
                mvarTaz_recordnumber = IIf(IsDBNull(.Rows(0).Item("Taz_recordnumber")), "", .Rows(0).Item("Taz_recordnumber"))
                mvarNoOfChildren = IIf(IsDBNull(.Rows(0).Item("NoOfChildren")), 0, .Rows(0).Item("NoOfChildren"))
                mvarIncomeEarner = IIf(IsDBNull(.Rows(0).Item("IncomeEarner")), "", .Rows(0).Item("IncomeEarner"))
            End With
        Catch ex As Exception
            ' The original exception is passed to LANVOVEXError together with this method's name
            ' and gModuleName, and the result is thrown in its place.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every backing field into row 0 of rsMain so that objData.InsertUpdateRecord can save
    ''' it; rsMain must already hold a row 0 with all of these columns. Most fields turn 0 or an
    ''' empty string into DBNull.Value, which FillProperties reads back as 0 or "" again.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' Example: a Code of 0 stores NULL and a Code of 1024 stores 1024; IIf evaluates
                ' both branches, which only reads plain values here.
                .Rows(0).Item("Code") = IIf(mvarCode = 0, DBNull.Value, mvarCode)
                .Rows(0).Item("EducationQualification") = IIf(mvarEducationQualification = 0, DBNull.Value, mvarEducationQualification)
                .Rows(0).Item("House") = IIf(mvarHouse = 0, DBNull.Value, mvarHouse)
                .Rows(0).Item("Vehicle") = IIf(mvarVehicle = 0, DBNull.Value, mvarVehicle)
                .Rows(0).Item("Salaried") = IIf(mvarSalaried = 0, DBNull.Value, mvarSalaried)
                .Rows(0).Item("MedicalInsurance") = IIf(mvarMedicalInsurance = 0, DBNull.Value, mvarMedicalInsurance)
                .Rows(0).Item("Car") = IIf(mvarCar = 0, DBNull.Value, mvarCar)
                .Rows(0).Item("TwoWheeler") = IIf(mvarTwoWheeler = 0, DBNull.Value, mvarTwoWheeler)
                .Rows(0).Item("Cellown") = IIf(mvarCellOn = 0, DBNull.Value, mvarCellOn)
                .Rows(0).Item("Computer") = IIf(mvarComputer = 0, DBNull.Value, mvarComputer)
                .Rows(0).Item("ForeignDetails") = IIf(mvarForeignDetails = 0, DBNull.Value, mvarForeignDetails)
                ' An unset FroeignDet1 is Nothing, which compares equal to "", so it is stored as
                ' NULL just like an explicit empty string.
                .Rows(0).Item("FroeignDet1") = IIf(mvarFroeignDet1 = "", DBNull.Value, mvarFroeignDet1)
                .Rows(0).Item("FroeignDet2") = IIf(mvarFroeignDet2 = "", DBNull.Value, mvarFroeignDet2)
                .Rows(0).Item("FroeignDet3") = IIf(mvarFroeignDet3 = "", DBNull.Value, mvarFroeignDet3)
                .Rows(0).Item("FinancialDetails") = IIf(mvarFinancialDetails = 0, DBNull.Value, mvarFinancialDetails)
                ' Example: an Assets value of 0 stores NULL, while 2500.50 stores 2500.50;
                ' Liabilities and Turnover follow the same rule.
                .Rows(0).Item("Assets") = IIf(mvarAssets = 0, DBNull.Value, mvarAssets)
                .Rows(0).Item("Liabilities") = IIf(mvarLiabilities = 0, DBNull.Value, mvarLiabilities)
                .Rows(0).Item("Turnover") = IIf(mvarTurnover = 0, DBNull.Value, mvarTurnover)
                .Rows(0).Item("EmployerCode") = IIf(mvarEmployercode = 0, DBNull.Value, mvarEmployercode)
                .Rows(0).Item("EmployerName") = IIf(mvarEmployerName = "", DBNull.Value, mvarEmployerName)
                .Rows(0).Item("EmpOfficeAdd1") = IIf(mvarEmpOfficeAdd1 = "", DBNull.Value, mvarEmpOfficeAdd1)
                .Rows(0).Item("EmpOfficeAdd2") = IIf(mvarEmpOfficeAdd2 = "", DBNull.Value, mvarEmpOfficeAdd2)
                .Rows(0).Item("EmpOfficeAdd3") = IIf(mvarEmpOfficeAdd3 = "", DBNull.Value, mvarEmpOfficeAdd3)
                .Rows(0).Item("EmpOfficeCity") = IIf(mvarEmpOfficeCity = 0, DBNull.Value, mvarEmpOfficeCity)
                .Rows(0).Item("EmpOfficePincode") = IIf(mvarEmpOfficePincode = "", DBNull.Value, mvarEmpOfficePincode)
                ' From here on the values are read through the properties instead of the fields;
                ' each getter returns its field, so the stored values are the same.
                .Rows(0).Item("ExpectedRemitFromCountry") = IIf(ExpectedRemitFromCountry = "", DBNull.Value, ExpectedRemitFromCountry)
                .Rows(0).Item("ExpectedRemitFromPurpose") = IIf(ExpectedRemitFromPurpose = "", DBNull.Value, ExpectedRemitFromPurpose)
                .Rows(0).Item("ExpectedRemitToCountry") = IIf(ExpectedRemitToCountry = "", DBNull.Value, ExpectedRemitToCountry)
                .Rows(0).Item("ExpectedRemitToPurpose") = IIf(ExpectedRemitToPurpose = "", DBNull.Value, ExpectedRemitToPurpose)
                .Rows(0).Item("EmploymentYears") = IIf(EmploymentYears = 0, DBNull.Value, EmploymentYears)
                .Rows(0).Item("FinancialDocuments") = IIf(FinancialDocuments = 0, DBNull.Value, FinancialDocuments)
                ' IsDateNull decides whether the date counts as empty; a RetirementDate that was
                ' never set, or was loaded from NULL, holds the default Date value.
                If IsDateNull(RetirementDate) Then
                    .Rows(0).Item("RetirementDate") = DBNull.Value
                Else
                    .Rows(0).Item("RetirementDate") = RetirementDate
                End If
                ' EmployedIn and FundsSupporter skip the 0 to NULL mapping, so 0 is stored as 0.
                .Rows(0).Item("EmployedIn") = EmployedIn
                .Rows(0).Item("FundsSupporter") = FundsSupporter
                .Rows(0).Item("Taz_pagenumber") = IIf(Taz_pagenumber = "", DBNull.Value, Taz_pagenumber)
                .Rows(0).Item("Taz_volumenumber") = IIf(Taz_volumenumber = "", DBNull.Value, Taz_volumenumber)
                .Rows(0).Item("Taz_recordnumber") = IIf(Taz_recordnumber = "", DBNull.Value, Taz_recordnumber)
                ' NoOfChildren, PreviousEmployer and IncomeEarner are written without the empty to
                ' NULL mapping; for example, an IncomeEarner loaded as "" is saved back as "".
                .Rows(0).Item("NoOfChildren") = NoOfChildren
                .Rows(0).Item("PreviousEmployer") = PreviousEmployer
                .Rows(0).Item("IncomeEarner") = IncomeEarner
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the KYC row for CustomerCode and, when one exists, loads it into the fields and
    ''' returns True. With no row it returns False, the function's default, and the fields keep
    ''' their earlier values, but rsMain is still replaced by the empty result, so a later Update
    ''' has no row 0 to compare or write.
    ''' </summary>
    Public Function GetRecord(ByVal CustomerCode As Integer) As Boolean
        Dim objData As CBSData.dKYCDetails
        Try
            objData = New CBSData.dKYCDetails
            ' rsMain is replaced before the row count is checked; InsertUpdateRecord relies on
            ' this to obtain a table that has the right columns.
            rsMain = objData.GetRecord(CustomerCode)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when GetRecord finds a KYC row for lgCustCd; as a side effect rsMain and
    ''' the fields now hold that record. Errors are reported under the method name GetRecord.
    ''' </summary>
    Public Function IsValidCustomer(ByVal lgCustCd As Integer) As Boolean
        Try
            IsValidCustomer = GetRecord(lgCustCd)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current property values. For Insert it builds a fresh row; for Update it first
    ''' logs differences against the loaded row 0. FillRs then copies the fields into the row, the
    ''' data layer writes it, and the data layer's Boolean becomes the result. On True the fields
    ''' are reloaded from the saved row. UpdateMode is only read here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objData As CBSData.dKYCDetails

        Try
            objData = New CBSData.dKYCDetails
            ' An Insert always starts from a fresh table; an Update rebuilds the table only when
            ' rsMain is Nothing.
            If rsMain Is Nothing OrElse UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' GetRecord(0) replaces rsMain with the data layer's table for code 0, giving the
                ' new row its columns. The caller's property values survive only if that call
                ' finds no row, because a found row would be loaded over them by FillProperties.
                GetRecord(0)
                ' The blank row becomes row 0 only when the fetched table had no rows; FillRs
                ' fills it next.
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            ' RecordChanges must run before FillRs, because it reads the old values from row 0,
            ' which FillRs is about to overwrite. Update mode assumes GetRecord has already loaded
            ' this customer's row into rsMain.
            If UpdateMode = DataUpdateEnum.Update Then RecordChanges(UpdateMode)

            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            objData = Nothing
            ' Reloading brings the fields in line with the row: for example, a FroeignDet1 that
            ' was Nothing comes back as "", and an Assets of 0 that was stored as NULL comes back
            ' as 0.
            If InsertUpdateRecord = True Then FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Compares each tracked column in row 0 of rsMain, which still holds the values last read from
    ''' the database, with the matching property, and adds one AddChanges entry per difference under
    ''' a single batch number. Returns True when at least one entry was added, and always returns
    ''' True for Insert. Code, Employercode, EmployerName, RetirementDate and NoOfChildren are not
    ''' compared, so changes to them produce no entry.
    ''' </summary>
    Private Function RecordChanges(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim objChange As bChangeHistory
        Dim objCust As bCustomer
        Dim dtChangeDate As Object
        Dim lgReasonCode As Integer
        Dim objRunningNos As bRunningNumbers

        objChange = New bChangeHistory
        objCust = New bCustomer

        Try
            RecordChanges = False
            ' There is no earlier row to compare on Insert; InsertUpdateRecord calls this only in
            ' Update mode.
            If UpdateMode = DataUpdateEnum.Insert Then
                RecordChanges = True
                Exit Function
            End If

            ' Loads the customer by this record's Code so that its BranchCode and CorrectionOpr
            ' can go into every entry.
            objCust.GetRecord(Code)
            ' The change date is the branch's working date returned by FetchWorkingDate for the
            ' customer's branch.
            dtChangeDate = FetchWorkingDate(objCust.BranchCode)
            If objChange Is Nothing Then
                objChange = New bChangeHistory
            End If
            objRunningNos = New bRunningNumbers
            ' One number from the ChangeHistoryBatchID sequence is drawn on every call, even when
            ' no field turns out to differ, and all entries from this call share it as the
            ' lgReasonCode argument.
            lgReasonCode = objRunningNos.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            With rsMain
                ' NULL is read as 0 for numeric columns and as "" for text, matching
                ' FillProperties, so a NULL column and a property of 0 count as equal. With Option
                ' Strict Off the comparison is late bound: a stored 3 against an
                ' EducationQualification of 5 differs and logs old 3, new 5.
                If IIf(IsDBNull(.Rows(0).Item("EducationQualification")), 0, .Rows(0).Item("EducationQualification")) <> EducationQualification Then
                    ' The arguments are the branch, the batch number, the table and column name,
                    ' the old value with NULL shown as "", an old-value text, the new value and
                    ' its text, then Code and fixed values that every entry in this method passes
                    ' in the same way.
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "EducationQualification", IIf(IsDBNull(.Rows(0).Item("EducationQualification")), "", .Rows(0).Item("EducationQualification")), "Old Residence EducationQualification:" & IIf(IsDBNull(.Rows(0).Item("EducationQualification")), "", .Rows(0).Item("EducationQualification")), EducationQualification, "New Residence EducationQualification:" & EducationQualification, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("House")), 0, .Rows(0).Item("House")) <> House Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "House", IIf(IsDBNull(.Rows(0).Item("House")), "", .Rows(0).Item("House")), "Old Residence House:" & IIf(IsDBNull(.Rows(0).Item("House")), "", .Rows(0).Item("House")), House, "New Residence House:" & House, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("Vehicle")), 0, .Rows(0).Item("Vehicle")) <> Vehicle Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "Vehicle", IIf(IsDBNull(.Rows(0).Item("Vehicle")), "", .Rows(0).Item("Vehicle")), "Old Residence Vehicle:" & IIf(IsDBNull(.Rows(0).Item("Vehicle")), "", .Rows(0).Item("Vehicle")), Vehicle, "New Residence Vehicle:" & Vehicle, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("Salaried")), 0, .Rows(0).Item("Salaried")) <> Salaried Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "Salaried", IIf(IsDBNull(.Rows(0).Item("Salaried")), "", .Rows(0).Item("Salaried")), "Old Residence Salaried:" & IIf(IsDBNull(.Rows(0).Item("Salaried")), "", .Rows(0).Item("Salaried")), Salaried, "New Residence Salaried:" & Salaried, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("MedicalInsurance")), 0, .Rows(0).Item("MedicalInsurance")) <> MedicalInsurance Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "MedicalInsurance", IIf(IsDBNull(.Rows(0).Item("MedicalInsurance")), "", .Rows(0).Item("MedicalInsurance")), "Old Residence MedicalInsurance:" & IIf(IsDBNull(.Rows(0).Item("MedicalInsurance")), "", .Rows(0).Item("MedicalInsurance")), MedicalInsurance, "New Residence MedicalInsurance:" & MedicalInsurance, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("Car")), 0, .Rows(0).Item("Car")) <> Car Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "Car", IIf(IsDBNull(.Rows(0).Item("Car")), "", .Rows(0).Item("Car")), "Old Residence Car:" & IIf(IsDBNull(.Rows(0).Item("Car")), "", .Rows(0).Item("Car")), Car, "New Residence Car:" & Car, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("TwoWheeler")), 0, .Rows(0).Item("TwoWheeler")) <> TwoWheeler Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "TwoWheeler", IIf(IsDBNull(.Rows(0).Item("TwoWheeler")), "", .Rows(0).Item("TwoWheeler")), "Old Residence TwoWheeler:" & IIf(IsDBNull(.Rows(0).Item("TwoWheeler")), "", .Rows(0).Item("TwoWheeler")), TwoWheeler, "New Residence TwoWheeler:" & TwoWheeler, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("Cellown")), 0, .Rows(0).Item("Cellown")) <> Cellown Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "Cellown", IIf(IsDBNull(.Rows(0).Item("Cellown")), "", .Rows(0).Item("Cellown")), "Old Residence Cellown:" & IIf(IsDBNull(.Rows(0).Item("Cellown")), "", .Rows(0).Item("Cellown")), Cellown, "New Residence Cellown:" & Cellown, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("Computer")), 0, .Rows(0).Item("Computer")) <> Computer Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "Computer", IIf(IsDBNull(.Rows(0).Item("Computer")), "", .Rows(0).Item("Computer")), "Old Residence Computer:" & IIf(IsDBNull(.Rows(0).Item("Computer")), "", .Rows(0).Item("Computer")), Computer, "New Residence Computer:" & Computer, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("ForeignDetails")), 0, .Rows(0).Item("ForeignDetails")) <> ForeignDetails Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "ForeignDetails", IIf(IsDBNull(.Rows(0).Item("ForeignDetails")), "", .Rows(0).Item("ForeignDetails")), "Old Residence ForeignDetails:" & IIf(IsDBNull(.Rows(0).Item("ForeignDetails")), "", .Rows(0).Item("ForeignDetails")), ForeignDetails, "New Residence ForeignDetails:" & ForeignDetails, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                ' For text columns, a property that is Nothing equals "", so an unset FroeignDet1
                ' against a NULL column logs nothing.
                If IIf(IsDBNull(.Rows(0).Item("FroeignDet1")), "", .Rows(0).Item("FroeignDet1")) <> FroeignDet1 Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "FroeignDet1", IIf(IsDBNull(.Rows(0).Item("FroeignDet1")), "", .Rows(0).Item("FroeignDet1")), "Old Residence FroeignDet1:" & IIf(IsDBNull(.Rows(0).Item("FroeignDet1")), "", .Rows(0).Item("FroeignDet1")), FroeignDet1, "New Residence FroeignDet1:" & FroeignDet1, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("FroeignDet2")), "", .Rows(0).Item("FroeignDet2")) <> FroeignDet2 Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "FroeignDet2", IIf(IsDBNull(.Rows(0).Item("FroeignDet2")), "", .Rows(0).Item("FroeignDet2")), "Old Residence FroeignDet2:" & IIf(IsDBNull(.Rows(0).Item("FroeignDet2")), "", .Rows(0).Item("FroeignDet2")), FroeignDet2, "New Residence FroeignDet2:" & FroeignDet2, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("FroeignDet3")), "", .Rows(0).Item("FroeignDet3")) <> FroeignDet3 Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "FroeignDet3", IIf(IsDBNull(.Rows(0).Item("FroeignDet3")), "", .Rows(0).Item("FroeignDet3")), "Old Residence FroeignDet3:" & IIf(IsDBNull(.Rows(0).Item("FroeignDet3")), "", .Rows(0).Item("FroeignDet3")), FroeignDet3, "New Residence FroeignDet3:" & FroeignDet3, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("FinancialDetails")), 0, .Rows(0).Item("FinancialDetails")) <> FinancialDetails Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "FinancialDetails", IIf(IsDBNull(.Rows(0).Item("FinancialDetails")), "", .Rows(0).Item("FinancialDetails")), "Old Residence FinancialDetails:" & IIf(IsDBNull(.Rows(0).Item("FinancialDetails")), "", .Rows(0).Item("FinancialDetails")), FinancialDetails, "New Residence FinancialDetails:" & FinancialDetails, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                ' Decimal values compare by value, so a stored 1500.00 and an Assets of 1500 are
                ' equal and log nothing.
                If IIf(IsDBNull(.Rows(0).Item("Assets")), 0, .Rows(0).Item("Assets")) <> Assets Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "Assets", IIf(IsDBNull(.Rows(0).Item("Assets")), "", .Rows(0).Item("Assets")), "Old Residence Assets:" & IIf(IsDBNull(.Rows(0).Item("Assets")), "", .Rows(0).Item("Assets")), Assets, "New Residence Assets:" & Assets, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("Liabilities")), 0, .Rows(0).Item("Liabilities")) <> Liabilities Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "Liabilities", IIf(IsDBNull(.Rows(0).Item("Liabilities")), "", .Rows(0).Item("Liabilities")), "Old Residence Liabilities:" & IIf(IsDBNull(.Rows(0).Item("Liabilities")), "", .Rows(0).Item("Liabilities")), Liabilities, "New Residence Liabilities:" & Liabilities, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("Turnover")), 0, .Rows(0).Item("Turnover")) <> Turnover Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "Turnover", IIf(IsDBNull(.Rows(0).Item("Turnover")), "", .Rows(0).Item("Turnover")), "Old Residence Turnover:" & IIf(IsDBNull(.Rows(0).Item("Turnover")), "", .Rows(0).Item("Turnover")), Turnover, "New Residence Turnover:" & Turnover, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("EmpOfficeAdd1")), "", .Rows(0).Item("EmpOfficeAdd1")) <> EmpOfficeAdd1 Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "EmpOfficeAdd1", IIf(IsDBNull(.Rows(0).Item("EmpOfficeAdd1")), "", .Rows(0).Item("EmpOfficeAdd1")), "Old Residence EmpOfficeAdd1:" & IIf(IsDBNull(.Rows(0).Item("EmpOfficeAdd1")), "", .Rows(0).Item("EmpOfficeAdd1")), EmpOfficeAdd1, "New Residence EmpOfficeAdd1:" & EmpOfficeAdd1, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("EmpOfficeAdd2")), "", .Rows(0).Item("EmpOfficeAdd2")) <> EmpOfficeAdd2 Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "EmpOfficeAdd2", IIf(IsDBNull(.Rows(0).Item("EmpOfficeAdd2")), "", .Rows(0).Item("EmpOfficeAdd2")), "Old Residence EmpOfficeAdd2:" & IIf(IsDBNull(.Rows(0).Item("EmpOfficeAdd2")), "", .Rows(0).Item("EmpOfficeAdd2")), EmpOfficeAdd2, "New Residence EmpOfficeAdd2:" & EmpOfficeAdd2, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("EmpOfficeAdd3")), "", .Rows(0).Item("EmpOfficeAdd3")) <> EmpOfficeAdd3 Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "EmpOfficeAdd3", IIf(IsDBNull(.Rows(0).Item("EmpOfficeAdd3")), "", .Rows(0).Item("EmpOfficeAdd3")), "Old Residence EmpOfficeAdd3:" & IIf(IsDBNull(.Rows(0).Item("EmpOfficeAdd3")), "", .Rows(0).Item("EmpOfficeAdd3")), EmpOfficeAdd3, "New Residence EmpOfficeAdd3:" & EmpOfficeAdd3, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("EmpOfficeCity")), 0, .Rows(0).Item("EmpOfficeCity")) <> EmpOfficeCity Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "EmpOfficeCity", IIf(IsDBNull(.Rows(0).Item("EmpOfficeCity")), "", .Rows(0).Item("EmpOfficeCity")), "Old Residence EmpOfficeCity:" & IIf(IsDBNull(.Rows(0).Item("EmpOfficeCity")), "", .Rows(0).Item("EmpOfficeCity")), EmpOfficeCity, "New Residence EmpOfficeCity:" & EmpOfficeCity, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("EmpOfficePincode")), "", .Rows(0).Item("EmpOfficePincode")) <> EmpOfficePincode Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "EmpOfficePincode", IIf(IsDBNull(.Rows(0).Item("EmpOfficePincode")), "", .Rows(0).Item("EmpOfficePincode")), "Old Residence EmpOfficePincode:" & IIf(IsDBNull(.Rows(0).Item("EmpOfficePincode")), "", .Rows(0).Item("EmpOfficePincode")), EmpOfficePincode, "New Residence EmpOfficePincode:" & EmpOfficePincode, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("ExpectedRemitFromCountry")), "", .Rows(0).Item("ExpectedRemitFromCountry")) <> ExpectedRemitFromCountry Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "ExpectedRemitFromCountry", IIf(IsDBNull(.Rows(0).Item("ExpectedRemitFromCountry")), "", .Rows(0).Item("ExpectedRemitFromCountry")), "Old ExpectedRemitFromCountry:" & IIf(IsDBNull(.Rows(0).Item("ExpectedRemitFromCountry")), "", .Rows(0).Item("ExpectedRemitFromCountry")), ExpectedRemitFromCountry, "New ExpectedRemitFromCountry:" & ExpectedRemitFromCountry, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("ExpectedRemitFromPurpose")), "", .Rows(0).Item("ExpectedRemitFromPurpose")) <> ExpectedRemitFromPurpose Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "ExpectedRemitFromPurpose", IIf(IsDBNull(.Rows(0).Item("ExpectedRemitFromPurpose")), "", .Rows(0).Item("ExpectedRemitFromPurpose")), "Old ExpectedRemitFromPurpose:" & IIf(IsDBNull(.Rows(0).Item("ExpectedRemitFromPurpose")), "", .Rows(0).Item("ExpectedRemitFromPurpose")), ExpectedRemitFromPurpose, "New ExpectedRemitFromPurpose:" & ExpectedRemitFromPurpose, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("ExpectedRemitToCountry")), "", .Rows(0).Item("ExpectedRemitToCountry")) <> ExpectedRemitToCountry Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "ExpectedRemitToCountry", IIf(IsDBNull(.Rows(0).Item("ExpectedRemitToCountry")), "", .Rows(0).Item("ExpectedRemitToCountry")), "Old ExpectedRemitToCountry:" & IIf(IsDBNull(.Rows(0).Item("ExpectedRemitToCountry")), "", .Rows(0).Item("ExpectedRemitToCountry")), ExpectedRemitToCountry, "New ExpectedRemitToCountry:" & ExpectedRemitToCountry, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("ExpectedRemitToPurpose")), "", .Rows(0).Item("ExpectedRemitToPurpose")) <> ExpectedRemitToPurpose Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "ExpectedRemitToPurpose", IIf(IsDBNull(.Rows(0).Item("ExpectedRemitToPurpose")), "", .Rows(0).Item("ExpectedRemitToPurpose")), "Old ExpectedRemitToPurpose:" & IIf(IsDBNull(.Rows(0).Item("ExpectedRemitToPurpose")), "", .Rows(0).Item("ExpectedRemitToPurpose")), ExpectedRemitToPurpose, "New ExpectedRemitToPurpose:" & ExpectedRemitToPurpose, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                ' From here on a NULL old value is passed as 0 rather than "": for example, a NULL
                ' EmploymentYears changed to 4 logs old 0, new 4.
                If IIf(IsDBNull(.Rows(0).Item("EmploymentYears")), 0, .Rows(0).Item("EmploymentYears")) <> EmploymentYears Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "EmploymentYears", IIf(IsDBNull(.Rows(0).Item("EmploymentYears")), 0, .Rows(0).Item("EmploymentYears")), "Old EmploymentYears:" & IIf(IsDBNull(.Rows(0).Item("EmploymentYears")), 0, .Rows(0).Item("EmploymentYears")), EmploymentYears, "New EmploymentYears:" & EmploymentYears, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("FinancialDocuments")), 0, .Rows(0).Item("FinancialDocuments")) <> FinancialDocuments Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "FinancialDocuments", IIf(IsDBNull(.Rows(0).Item("FinancialDocuments")), 0, .Rows(0).Item("FinancialDocuments")), "Old FinancialDocuments:" & IIf(IsDBNull(.Rows(0).Item("FinancialDocuments")), 0, .Rows(0).Item("FinancialDocuments")), FinancialDocuments, "New FinancialDocuments:" & FinancialDocuments, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                ' EmployedIn and FundsSupporter are compared with NULL read as 0, even though
                ' FillRs stores them without mapping 0 to NULL.
                If IIf(IsDBNull(.Rows(0).Item("EmployedIn")), 0, .Rows(0).Item("EmployedIn")) <> EmployedIn Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "EmployedIn", IIf(IsDBNull(.Rows(0).Item("EmployedIn")), 0, .Rows(0).Item("EmployedIn")), "Old EmployedIn:" & IIf(IsDBNull(.Rows(0).Item("EmployedIn")), 0, .Rows(0).Item("EmployedIn")), EmployedIn, "New EmployedIn:" & EmployedIn, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("FundsSupporter")), 0, .Rows(0).Item("FundsSupporter")) <> FundsSupporter Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "FundsSupporter", IIf(IsDBNull(.Rows(0).Item("FundsSupporter")), 0, .Rows(0).Item("FundsSupporter")), "Old funds Supporter:" & IIf(IsDBNull(.Rows(0).Item("FundsSupporter")), 0, .Rows(0).Item("FundsSupporter")), FundsSupporter, "New Funds Supporter:" & FundsSupporter, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("Taz_pagenumber")), "", .Rows(0).Item("Taz_pagenumber")) <> Taz_pagenumber Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "Taz_pagenumber", IIf(IsDBNull(.Rows(0).Item("Taz_pagenumber")), "", .Rows(0).Item("Taz_pagenumber")), "Old Taz_pagenumber:" & IIf(IsDBNull(.Rows(0).Item("Taz_pagenumber")), "", .Rows(0).Item("Taz_pagenumber")), Taz_pagenumber, "New Taz_pagenumber:" & Taz_pagenumber, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("Taz_volumenumber")), "", .Rows(0).Item("Taz_volumenumber")) <> Taz_volumenumber Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "Taz_volumenumber", IIf(IsDBNull(.Rows(0).Item("Taz_volumenumber")), "", .Rows(0).Item("Taz_volumenumber")), "Old Taz_volumenumber:" & IIf(IsDBNull(.Rows(0).Item("Taz_volumenumber")), "", .Rows(0).Item("Taz_volumenumber")), Taz_volumenumber, "New Taz_volumenumber:" & Taz_volumenumber, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("Taz_recordnumber")), "", .Rows(0).Item("Taz_recordnumber")) <> Taz_recordnumber Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "Taz_recordnumber", IIf(IsDBNull(.Rows(0).Item("Taz_recordnumber")), "", .Rows(0).Item("Taz_recordnumber")), "Old Taz_recordnumber:" & IIf(IsDBNull(.Rows(0).Item("Taz_recordnumber")), "", .Rows(0).Item("Taz_recordnumber")), Taz_recordnumber, "New Taz_recordnumber:" & Taz_recordnumber, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                ' PreviousEmployer and IncomeEarner end the list; an old NULL and a new empty
                ' string compare equal and log nothing.
                If IIf(IsDBNull(.Rows(0).Item("PreviousEmployer")), "", .Rows(0).Item("PreviousEmployer")) <> PreviousEmployer Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "PreviousEmployer", IIf(IsDBNull(.Rows(0).Item("PreviousEmployer")), "", .Rows(0).Item("PreviousEmployer")), "Old PreviousEmployer:" & IIf(IsDBNull(.Rows(0).Item("PreviousEmployer")), "", .Rows(0).Item("PreviousEmployer")), PreviousEmployer, "New PreviousEmployer:" & PreviousEmployer, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0).Item("IncomeEarner")), "", .Rows(0).Item("IncomeEarner")) <> IncomeEarner Then
                    objChange.AddChanges(objCust.BranchCode, lgReasonCode, "KYCDetails", "IncomeEarner", IIf(IsDBNull(.Rows(0).Item("IncomeEarner")), "", .Rows(0).Item("IncomeEarner")), "Old IncomeEarner:" & IIf(IsDBNull(.Rows(0).Item("IncomeEarner")), "", .Rows(0).Item("IncomeEarner")), IncomeEarner, "New IncomeEarner:" & IncomeEarner, Code, 0, dtChangeDate, objCust.CorrectionOpr, 0, 0, 0, DBNull.Value, Code, 0.0, Nothing, Nothing)
                    RecordChanges = True
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        Finally
            objRunningNos = Nothing
            objChange = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rolls KYC values back from change-history rows. For each row in rsHist it loads the record
    ''' named by FirstCode, finds the column whose index equals FieldCode, puts OldValue back and
    ''' saves the table directly through the data layer. This bypasses FillRs and RecordChanges, so
    ''' the rollback writes no history of its own. It returns True unless an error is thrown, and
    ''' skips history rows whose record is not found or whose FieldCode matches no column.
    ''' </summary>
    Public Function ReverseKYCDetails(ByRef rsHist As DataTable) As Boolean
        Dim intOrgCode As Short
        Dim objData As CBSData.dKYCDetails
        Dim rshistRow As DataRow
        Try
            objData = New CBSData.dKYCDetails
            ReverseKYCDetails = True
            ' An empty rsHist returns True with nothing changed.
            If rsHist.Rows.Count > 0 Then
                For Each rshistRow In rsHist.Rows
                    ' GetRecord also replaces rsMain and the fields with this record, so when the
                    ' loop ends the fields hold the last record's values as read before its
                    ' rollback was written.
                    If GetRecord(rshistRow("FirstCode")) = True Then
                        ' FieldCode is matched against the column index, not the column name:
                        ' FieldCode 3 selects the fourth column of the fetched table, so the
                        ' result depends on the data layer's column order.
                        For intOrgCode = 0 To rsMain.Columns.Count - 1
                            If rshistRow("FieldCode") = intOrgCode Then
                                ' DBNull & "" yields "", so a NULL OldValue counts as empty. The
                                ' text NEW RECORD, in any letter case and with surrounding spaces
                                ' trimmed, sets the Status column to 9 instead of restoring a
                                ' value.
                                If UCase(Trim(rshistRow("OldValue") & "")) = "NEW RECORD" Then
                                    rsMain.Rows(0).Item("Status") = 9
                                ElseIf (rshistRow("OldValue") & "") = "" Then
                                    rsMain.Rows(0).Item(intOrgCode) = DBNull.Value
                                Else
                                    rsMain.Rows(0).Item(intOrgCode) = rshistRow("OldValue")
                                End If
                                ' Each history row is saved on its own, and the next row starts
                                ' with a fresh GetRecord, so earlier restorations of the same
                                ' record are read back before the next one is applied.
                                objData.InsertUpdateRecord(rsMain)
                                ' Only one column is changed per history row, because the column
                                ' loop stops at the first index that matches FieldCode.
                                Exit For
                            End If
                        Next intOrgCode
                    End If
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseKYCDetails", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function


End Class
