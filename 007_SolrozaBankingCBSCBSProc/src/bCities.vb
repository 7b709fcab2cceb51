' Keeps one city master record in memory as properties, loads it from and saves it through the
' dCities data layer, and logs field-level edits to change history. GetRecord pulls a table into
' rsMain, and FillProperties copies row 0 into the properties, turning database nulls into 0 or
' empty text. Callers then change properties and call InsertUpdateRecord, which rejects a code
' that already exists and, for an edit, calls RecordChanges to compare each property with the
' still-unsaved row. FillRs then writes the properties back into row 0, the data layer saves the
' table, and FillProperties reloads the properties from it. The other public functions pass
' lookups and lists straight through to new dCities instances.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSData.dCities
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData.dRunningNumbers
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Holds one city's settings as properties: identity and address data (code, names, state, region,
''' district, PIN and STD codes), telephone and mobile banking numbers, designated branch numbers,
''' per-clearing-type lot sizes and instrument settings, and many GL account numbers kept as Double.
''' The properties are plain field wrappers. All conversion between them and the stored row happens
''' in FillProperties and FillRs, and all comparison for history happens in RecordChanges, so a new
''' column needs matching lines in all three places.
''' </summary>
Public Class bCities
    Inherits BusinessCommon

    ''' <summary>
    ''' Backing fields for the properties below. Numbers start at 0 and strings at Nothing until
    ''' FillProperties runs. After that, no string field is left at Nothing, because a null column
    ''' is replaced by empty text.
    ''' </summary>
    Dim mvarCode As Int16
    ''' <summary>
    ''' Code of the city as it was when GetRecord last found a row. InsertUpdateRecord compares it
    ''' with Code on an update: when they differ, the city is being renumbered, and the new code
    ''' must not already belong to another row.
    ''' </summary>
    Private OldCityCode As Short
    Dim mvarName As String
    Dim mvarState As Int16
    Dim mvarRegion As Int16
    Dim mvarRefDistCode As Int16
    Dim mvarTeleBankPh1 As String
    Dim mvarTeleBankPh2 As String
    Dim mvarTeleBankPh3 As String
    Dim mvarTeleBankPh4 As String
    Dim mvarTeleBankPh5 As String
    Dim mvarMobileBankPh1 As String
    Dim mvarMobileBankPh2 As String
    Dim mvarMobileBankPh3 As String
    Dim mvarMobileBankPh4 As String
    Dim mvarMobileBankPh5 As String
    ''' <summary>
    ''' Branch numbers held as Integer. FillRs stores 0 as a database null for these two, while
    ''' NodalBranchCode, also an Integer, is stored unchanged.
    ''' </summary>
    Dim mvarChqReqDesgBr As Integer
    Dim mvarDDIssuDesgBr As Integer
    ''' <summary>
    ''' Lot sizes for clearing types 1 to 6. Unlike most numeric fields, FillRs writes these as they
    ''' are, so a 0 is stored as 0 rather than null.
    ''' </summary>
    Dim mvarClgType1Lotsize As Short
    Dim mvarClgType2Lotsize As Short
    Dim mvarClgType3Lotsize As Short
    Dim mvarClgType4Lotsize As Short
    Dim mvarClgType5Lotsize As Short
    Dim mvarClgType6Lotsize As Short
    ''' <summary>
    ''' General-ledger account numbers are held as Double. FillRs stores 0 as null for most of them,
    ''' and RecordChanges compares them with exact equality, so only a real change in the stored
    ''' number produces a history entry.
    ''' </summary>
    Dim mvarHOClearingGLAc As Double
    Dim mvarClearingGLAc As Double
    Dim mvarBrClgGLAcForServBr As Double
    Dim mvarIndBrClgGLAcForServBr As Double
    Dim mvarRBIClgGLAc As Double
    Dim mvarClgSuspenseGLAc As Double
    Dim mvarServiceBrGLAc As Double
    ''' <summary>
    ''' One value per clearing type. FillRs stores 0 as null, and RecordChanges logs each of the six
    ''' separately.
    ''' </summary>
    Dim mvarInstrAllowedInClgType1 As Short
    Dim mvarInstrAllowedInClgType2 As Short
    Dim mvarInstrAllowedInClgType3 As Short
    Dim mvarInstrAllowedInClgType4 As Short
    Dim mvarInstrAllowedInClgType5 As Short
    Dim mvarInstrAllowedInClgType6 As Short
    Dim mvarNodalBranchCode As Integer
    ''' <summary>
    ''' Service-branch settings written unchanged by FillRs, so 0 is stored as 0 and not as null.
    ''' </summary>
    Dim mvarPostingByServiceBr As Int16
    Dim mvarCreditByServiceBr As Int16
    Dim mvarInwardClgByServiceBr As Int16
    Dim mvarECSGLAcNo As Double
    Dim mvarECSSuspenseGLAc As Double
    Dim mvarECSReturnChgPL As Double
    Dim mvarSelfBankCode As Int16
    ''' <summary>
    ''' PIN code as a 32-bit integer. FillRs writes it unchanged, so a city without one is saved as
    ''' 0.
    ''' </summary>
    Dim mvarPinCode As Int32
    Dim mvarStdCode As String
    Dim mvarSkipServiceGLVoucher As Short
    Dim mvarNameLocal As String
    Dim mvarInwardClgReturnGLAc As Double
    Dim mvarECSDrRetGLAccount As Double
    ''' <summary>
    ''' Kept as Double like the GL accounts. FillRs stores 0 as null, and RecordChanges logs a
    ''' difference through CStr of the Double.
    ''' </summary>
    Dim mvarHOBranchCode As Double
    ''' <summary>
    ''' The two MICR file names. Their property getters append empty text, so they read as "" even
    ''' when the field is Nothing. This lets RecordChanges call Trim on them without a null check.
    ''' </summary>
    Dim mvarMICRFileName As String
    Dim mvarMICRRetFileName As String
    Dim mvarOutwardClgReturnGLAc As Double
    ''' <summary>
    ''' Message for the caller when InsertUpdateRecord refuses a save because the city code already
    ''' exists. The text comes from the common business resources with a "|" appended.
    ''' </summary>
    Public ErrorStr As String
    ''Variable to hold recordset
    Dim rsMain As New DataTable
    Private bDataChanged As Boolean

    ''' <summary>
    ''' Batch number shared by the history entries of one save. RecordChanges takes a fresh one from
    ''' GetCorrectionBatchID on each call, and every entry logged in that call carries it. The field
    ''' is public, so the caller can read which batch was used.
    ''' </summary>
    Public iBatchID As Integer
    ''' <summary>
    ''' Passed unchanged into every AddChanges call as the operator value of each history entry.
    ''' Nothing in this class assigns it, so each entry carries whatever the caller set beforehand.
    ''' </summary>
    Public LastCorrectionOpr As Integer
    ''' <summary>
    ''' RecordChanges runs during InsertUpdateRecord only when this equals AcAddEditEnum.Modify (an edit of a saved city).
    ''' </summary>
    Public AddEdit As Solroza.Banking.CBS.Enums.EnumClass.AcAddEditEnum
    Public Operator_Renamed As Int32
    ''' <summary>
    ''' Passed unchanged into every AddChanges call. It is only read here, never set.
    ''' </summary>
    Public NodeId As Integer
    ''' <summary>
    ''' Qualified class name used as the module tag in every LANVOVEXError rethrow in this class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bCities"


#Region "Properties"
    ''' <summary>
    ''' Key of the city. It is declared Int16 with a Short setter, which are the same type.
    ''' GetRecord, CheckDuplicateCity and each history entry use it as the record key. A stored
    ''' value outside -32768 to 32767 throws when FillProperties assigns it.
    ''' </summary>
    Public Property Code() As Int16
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property
    ''' <summary>
    ''' City name. FillRs saves empty text as a database null, and FillProperties reads a null back
    ''' as empty text, so after a save the two look the same to callers.
    ''' </summary>
    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property
    ''' <summary>
    ''' State number. FillRs saves 0 as null, and FillProperties reads a null as 0, so 0 and null
    ''' round-trip to each other.
    ''' </summary>
    Public Property State() As Int16
        Get
            State = mvarState
        End Get
        Set(ByVal Value As Short)
            mvarState = Value
        End Set
    End Property
    ''' <summary>
    ''' Region number, saved and reloaded like State: 0 becomes null, and null becomes 0.
    ''' </summary>
    Public Property Region() As Int16
        Get
            Region = mvarRegion
        End Get
        Set(ByVal Value As Short)
            mvarRegion = Value
        End Set
    End Property
    ''' <summary>
    ''' District reference code, handled like State and Region when saving and loading.
    ''' </summary>
    Public Property RefDistCode() As Int16
        Get
            RefDistCode = mvarRefDistCode
        End Get

        Set(ByVal Value As Short)
            mvarRefDistCode = Value
        End Set
    End Property

    ''' <summary>
    ''' First of five telephone numbers. Each is a separate text property with its own column and
    ''' its own history entry, and empty text is saved as null.
    ''' </summary>
    Public Property TeleBankPh1() As String
        Get
            TeleBankPh1 = mvarTeleBankPh1
        End Get
        Set(ByVal Value As String)
            mvarTeleBankPh1 = Value
        End Set
    End Property
    Public Property TeleBankPh2() As String
        Get
            TeleBankPh2 = mvarTeleBankPh2
        End Get
        Set(ByVal Value As String)
            mvarTeleBankPh2 = Value
        End Set
    End Property
    Public Property TeleBankPh3() As String
        Get
            TeleBankPh3 = mvarTeleBankPh3
        End Get
        Set(ByVal Value As String)
            mvarTeleBankPh3 = Value
        End Set
    End Property
    Public Property TeleBankPh4() As String
        Get
            TeleBankPh4 = mvarTeleBankPh4
        End Get
        Set(ByVal Value As String)
            mvarTeleBankPh4 = Value
        End Set
    End Property
    Public Property TeleBankPh5() As String
        Get
            TeleBankPh5 = mvarTeleBankPh5
        End Get
        Set(ByVal Value As String)
            mvarTeleBankPh5 = Value
        End Set
    End Property
    ''' <summary>
    ''' First of five mobile numbers, handled exactly like the telephone numbers: empty text is
    ''' saved as null, and each change is logged separately.
    ''' </summary>
    Public Property MobileBankPh1() As String
        Get
            MobileBankPh1 = mvarMobileBankPh1
        End Get
        Set(ByVal Value As String)
            mvarMobileBankPh1 = Value
        End Set
    End Property
    Public Property MobileBankPh2() As String
        Get
            MobileBankPh2 = mvarMobileBankPh2
        End Get
        Set(ByVal Value As String)
            mvarMobileBankPh2 = Value
        End Set
    End Property
    Public Property MobileBankPh3() As String
        Get
            MobileBankPh3 = mvarMobileBankPh3
        End Get
        Set(ByVal Value As String)
            mvarMobileBankPh3 = Value
        End Set
    End Property
    Public Property MobileBankPh4() As String
        Get
            MobileBankPh4 = mvarMobileBankPh4
        End Get
        Set(ByVal Value As String)
            mvarMobileBankPh4 = Value
        End Set
    End Property
    Public Property MobileBankPh5() As String
        Get
            MobileBankPh5 = mvarMobileBankPh5
        End Get
        Set(ByVal Value As String)
            mvarMobileBankPh5 = Value
        End Set
    End Property
    Public Property ChqReqDesgBr() As Integer
        Get
            ChqReqDesgBr = mvarChqReqDesgBr
        End Get
        Set(ByVal Value As Integer)
            mvarChqReqDesgBr = Value
        End Set
    End Property
    Public Property DDIssuDesgBr() As Integer
        Get
            DDIssuDesgBr = mvarDDIssuDesgBr
        End Get
        Set(ByVal Value As Integer)
            mvarDDIssuDesgBr = Value
        End Set
    End Property
    ''' <summary>
    ''' Lot size for clearing type 1. Some of the six lot-size properties are declared Int16 and
    ''' others Short, which is the same type, so they behave alike.
    ''' </summary>
    Public Property ClgType1Lotsize() As Short
        Get
            ClgType1Lotsize = mvarClgType1Lotsize
        End Get
        Set(ByVal Value As Short)
            mvarClgType1Lotsize = Value
        End Set
    End Property
    Public Property ClgType2Lotsize() As Short
        Get
            ClgType2Lotsize = mvarClgType2Lotsize
        End Get
        Set(ByVal Value As Short)
            mvarClgType2Lotsize = Value
        End Set
    End Property
    Public Property ClgType3Lotsize() As Int16
        Get
            ClgType3Lotsize = mvarClgType3Lotsize
        End Get
        Set(ByVal Value As Short)
            mvarClgType3Lotsize = Value
        End Set
    End Property
    Public Property ClgType4Lotsize() As Short
        Get
            ClgType4Lotsize = mvarClgType4Lotsize
        End Get
        Set(ByVal Value As Short)
            mvarClgType4Lotsize = Value
        End Set
    End Property
    Public Property ClgType5Lotsize() As Short
        Get
            ClgType5Lotsize = mvarClgType5Lotsize
        End Get
        Set(ByVal Value As Short)
            mvarClgType5Lotsize = Value
        End Set
    End Property
    Public Property ClgType6Lotsize() As Int16
        Get
            ClgType6Lotsize = mvarClgType6Lotsize
        End Get
        Set(ByVal Value As Short)
            mvarClgType6Lotsize = Value
        End Set
    End Property
    ''' <summary>
    ''' First of the GL account properties. RecordChanges compares them with exact Double equality,
    ''' so storing 110200 again after reading 110200 produces no history entry.
    ''' </summary>
    Public Property HOClearingGLAc() As Double
        Get
            HOClearingGLAc = mvarHOClearingGLAc
        End Get
        Set(ByVal Value As Double)
            mvarHOClearingGLAc = Value
        End Set
    End Property
    Public Property ClearingGLAc() As Double
        Get
            ClearingGLAc = mvarClearingGLAc
        End Get
        Set(ByVal Value As Double)
            mvarClearingGLAc = Value
        End Set
    End Property
    Public Property BrClgGLAcForServBr() As Double
        Get
            BrClgGLAcForServBr = mvarBrClgGLAcForServBr
        End Get
        Set(ByVal Value As Double)
            mvarBrClgGLAcForServBr = Value
        End Set
    End Property
    Public Property IndBrClgGLAcForServBr() As Double
        Get
            IndBrClgGLAcForServBr = mvarIndBrClgGLAcForServBr
        End Get
        Set(ByVal Value As Double)
            mvarIndBrClgGLAcForServBr = Value
        End Set
    End Property
    Public Property RBIClgGLAc() As Double
        Get
            RBIClgGLAc = mvarRBIClgGLAc
        End Get
        Set(ByVal Value As Double)
            mvarRBIClgGLAc = Value
        End Set
    End Property
    ''' <summary>
    ''' Instrument setting for clearing type 1. It is saved as null when 0, and null reads back as
    ''' 0.
    ''' </summary>
    Public Property InstrAllowedInClgType1() As Short
        Get
            InstrAllowedInClgType1 = mvarInstrAllowedInClgType1
        End Get
        Set(ByVal Value As Short)
            mvarInstrAllowedInClgType1 = Value
        End Set
    End Property
    Public Property InstrAllowedInClgType2() As Short
        Get
            InstrAllowedInClgType2 = mvarInstrAllowedInClgType2
        End Get
        Set(ByVal Value As Short)
            mvarInstrAllowedInClgType2 = Value
        End Set
    End Property
    Public Property InstrAllowedInClgType3() As Short
        Get
            InstrAllowedInClgType3 = mvarInstrAllowedInClgType3
        End Get
        Set(ByVal Value As Short)
            mvarInstrAllowedInClgType3 = Value
        End Set
    End Property
    Public Property InstrAllowedInClgType4() As Short
        Get
            InstrAllowedInClgType4 = mvarInstrAllowedInClgType4
        End Get
        Set(ByVal Value As Short)
            mvarInstrAllowedInClgType4 = Value
        End Set
    End Property
    Public Property InstrAllowedInClgType5() As Short
        Get
            InstrAllowedInClgType5 = mvarInstrAllowedInClgType5
        End Get
        Set(ByVal Value As Short)
            mvarInstrAllowedInClgType5 = Value
        End Set
    End Property
    Public Property InstrAllowedInClgType6() As Short
        Get
            InstrAllowedInClgType6 = mvarInstrAllowedInClgType6
        End Get
        Set(ByVal Value As Short)
            mvarInstrAllowedInClgType6 = Value
        End Set
    End Property
    ''' <summary>
    ''' Integer written unchanged by FillRs, so unlike ChqReqDesgBr and DDIssuDesgBr, a 0 here is
    ''' stored as 0.
    ''' </summary>
    Public Property NodalBranchCode() As Integer
        Get
            NodalBranchCode = mvarNodalBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarNodalBranchCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Short written unchanged by FillRs, as are CreditByServiceBr and InwardClgByServiceBr below.
    ''' </summary>
    Public Property PostingByServiceBr() As Int16
        Get
            PostingByServiceBr = mvarPostingByServiceBr
        End Get
        Set(ByVal Value As Short)
            mvarPostingByServiceBr = Value
        End Set
    End Property
    Public Property CreditByServiceBr() As Int16
        Get
            CreditByServiceBr = mvarCreditByServiceBr
        End Get
        Set(ByVal Value As Short)
            mvarCreditByServiceBr = Value
        End Set
    End Property
    Public Property InwardClgByServiceBr() As Int16
        Get
            InwardClgByServiceBr = mvarInwardClgByServiceBr
        End Get
        Set(ByVal Value As Short)
            mvarInwardClgByServiceBr = Value
        End Set
    End Property
    ''' <summary>
    ''' Loaded from and saved to the column ClearingSuspenseGLAc, but its history entries use the
    ''' name ClgSuspenseGLAc.
    ''' </summary>
    Public Property ClgSuspenseGLAc() As Double
        Get
            ClgSuspenseGLAc = mvarClgSuspenseGLAc
        End Get
        Set(ByVal Value As Double)
            mvarClgSuspenseGLAc = Value
        End Set
    End Property
    Public Property ServiceBrGLAc() As Double
        Get
            ServiceBrGLAc = mvarServiceBrGLAc
        End Get
        Set(ByVal Value As Double)
            mvarServiceBrGLAc = Value
        End Set
    End Property
    ''' <summary>
    ''' Short written unchanged by FillRs. Null reads back as 0.
    ''' </summary>
    Public Property SelfBankCode() As Int16
        Get
            SelfBankCode = mvarSelfBankCode
        End Get
        Set(ByVal Value As Short)
            mvarSelfBankCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Declared Integer while its field is Int32, which is the same type.
    ''' </summary>
    Public Property PinCode() As Integer
        Get
            PinCode = mvarPinCode
        End Get
        Set(ByVal Value As Integer)
            mvarPinCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Text written unchanged by FillRs. Unlike Name, an empty STD code is therefore stored as
    ''' empty text rather than null, while a null already in the database still reads back as empty
    ''' text.
    ''' </summary>
    Public Property StdCode() As String
        Get
            StdCode = mvarStdCode
        End Get
        Set(ByVal Value As String)
            mvarStdCode = Value
        End Set
    End Property
    ''' <summary>
    ''' First of three ECS accounts. Unlike the clearing GL accounts, FillRs writes all three
    ''' unchanged, so 0 is stored as 0.
    ''' </summary>
    Public Property ECSGLAcNo() As Double
        Get
            ECSGLAcNo = mvarECSGLAcNo
        End Get
        Set(ByVal Value As Double)
            mvarECSGLAcNo = Value
        End Set
    End Property
    Public Property ECSSuspenseGLAc() As Double
        Get
            ECSSuspenseGLAc = mvarECSSuspenseGLAc
        End Get
        Set(ByVal Value As Double)
            mvarECSSuspenseGLAc = Value
        End Set
    End Property
    Public Property ECSReturnChgPL() As Double
        Get
            ECSReturnChgPL = mvarECSReturnChgPL
        End Get
        Set(ByVal Value As Double)
            mvarECSReturnChgPL = Value
        End Set
    End Property

    ''' <summary>
    ''' Short written unchanged by FillRs and logged like the other numeric settings.
    ''' </summary>
    Public Property SkipServiceGLVoucher() As Short
        Get
            SkipServiceGLVoucher = mvarSkipServiceGLVoucher
        End Get
        Set(ByVal Value As Short)
            mvarSkipServiceGLVoucher = Value
        End Set
    End Property
    ''' <summary>
    ''' Second name column for the city. Empty text is saved as null, and its history description
    ''' uses "Old NameLocal: " with no space before the colon.
    ''' </summary>
    Public Property NameLocal() As String
        Get
            NameLocal = mvarNameLocal
        End Get
        Set(ByVal Value As String)
            mvarNameLocal = Value
        End Set
    End Property

    Public Property InwardClgReturnGLAc() As Double
        Get
            InwardClgReturnGLAc = mvarInwardClgReturnGLAc
        End Get
        Set(ByVal Value As Double)
            mvarInwardClgReturnGLAc = Value
        End Set
    End Property
    ''' <summary>
    ''' Loaded and saved like the clearing GL accounts, with 0 stored as null.
    ''' </summary>
    Public Property ECSDrRetGLAccount() As Double
        Get
            ECSDrRetGLAccount = mvarECSDrRetGLAccount
        End Get
        Set(ByVal Value As Double)
            mvarECSDrRetGLAccount = Value
        End Set
    End Property
    Public Property HOBranchCode() As Double
        Get
            HOBranchCode = mvarHOBranchCode
        End Get
        Set(ByVal Value As Double)
            mvarHOBranchCode = Value
        End Set
    End Property


    Public Property MICRFileName() As String
        Get
            ' Concatenating "" turns Nothing into "", so a Nothing assigned here reads back as
            ' empty text, and FillRs then stores a null.
            MICRFileName = mvarMICRFileName & ""
        End Get
        Set(ByVal Value As String)
            mvarMICRFileName = Value
        End Set
    End Property
    Public Property MICRRetFileName() As String
        Get
            MICRRetFileName = mvarMICRRetFileName & ""
        End Get
        Set(ByVal Value As String)
            mvarMICRRetFileName = Value
        End Set
    End Property
    ''' <summary>
    ''' FillProperties sets this property's field directly rather than through the setter, which has
    ''' the same effect because the setter only stores the value.
    ''' </summary>
    Public Property OutwardClgReturnGLAc() As Double
        Get
            OutwardClgReturnGLAc = mvarOutwardClgReturnGLAc
        End Get
        Set(ByVal Value As Double)
            mvarOutwardClgReturnGLAc = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Returns whatever the data layer's GetStateName gives for the numeric city code. A fresh
    ''' dCities is made per call, and no field of this object is read or changed, so it can be
    ''' called before or after GetRecord.
    ''' </summary>
    Public Function GetStateName(ByVal city As String) As String
        Try
            Dim objCities As New dCities
            ' CInt converts the text to a number, so "12.5" becomes 12 and "13.5" becomes 14 by
            ' banker's rounding. Text that is not numeric throws and is rethrown through
            ' LANVOVEXError.
            GetStateName = objCities.GetStateName(CInt(city))
        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError tagged with the method and module names. The
            ' same pattern is used in every method here.
            Throw LANVOVEXError(ex, "GetStateName", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Looks up by city name instead of code. The name is passed unchanged, so matching rules such
    ''' as case or surrounding spaces are those of dCities.
    ''' </summary>
    Public Function GetStateNameByCityName(ByVal cityName As String) As String
        Try
            Dim objCities As New dCities
            GetStateNameByCityName = objCities.GetStateNameByCityName(cityName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStateNameByCityName", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, replacing each database null with 0 or empty
    ''' text. It needs rsMain to have at least one row and all the named columns; with no row,
    ''' Rows(0) throws. It has no handler of its own, so its errors surface through the calling
    ''' method's rethrow. GetRecord calls it only after checking the row count, and
    ''' InsertUpdateRecord calls it after saving.
    ''' </summary>
    Private Sub FillProperties()
        '~~~Fill the Properties with the Data in the Recordset
        With rsMain.Rows(0)
            ' IIf evaluates both branches, which does no harm here because reading .Item has no
            ' side effects. The Object it returns is converted to the property type at run time,
            ' so a number too large for a Short throws OverflowException.
            Code = IIf(IsDBNull(.Item("Code")) = True, 0, .Item("Code"))
            Name = IIf(IsDBNull(.Item("Name")) = True, "", .Item("Name"))
            State = IIf(IsDBNull(.Item("State")) = True, 0, .Item("State"))
            Region = IIf(IsDBNull(.Item("Region")) = True, 0, .Item("Region"))
            RefDistCode = IIf(IsDBNull(.Item("RefDistCode")) = True, 0, .Item("RefDistCode"))
            TeleBankPh1 = IIf(IsDBNull(.Item("TeleBankPh1")) = True, "", .Item("TeleBankPh1"))
            TeleBankPh2 = IIf(IsDBNull(.Item("TeleBankPh2")) = True, "", .Item("TeleBankPh2"))
            TeleBankPh3 = IIf(IsDBNull(.Item("TeleBankPh3")) = True, "", .Item("TeleBankPh3"))
            TeleBankPh4 = IIf(IsDBNull(.Item("TeleBankPh4")) = True, "", .Item("TeleBankPh4"))
            TeleBankPh5 = IIf(IsDBNull(.Item("TeleBankPh5")) = True, "", .Item("TeleBankPh5"))
            MobileBankPh1 = IIf(IsDBNull(.Item("MobileBankPh1")) = True, "", .Item("MobileBankPh1"))
            MobileBankPh2 = IIf(IsDBNull(.Item("MobileBankPh2")) = True, "", .Item("MobileBankPh2"))
            MobileBankPh3 = IIf(IsDBNull(.Item("MobileBankPh3")) = True, "", .Item("MobileBankPh3"))
            MobileBankPh4 = IIf(IsDBNull(.Item("MobileBankPh4")) = True, "", .Item("MobileBankPh4"))
            MobileBankPh5 = IIf(IsDBNull(.Item("MobileBankPh5")) = True, "", .Item("MobileBankPh5"))
            ChqReqDesgBr = IIf(IsDBNull(.Item("ChqReqDesgBr")) = True, 0, .Item("ChqReqDesgBr"))
            DDIssuDesgBr = IIf(IsDBNull(.Item("DDIssuDesgBr")) = True, 0, .Item("DDIssuDesgBr"))
            ' Lot sizes come back as 0 for null. FillRs writes them back unchanged, so a null lot
            ' size becomes a stored 0 after one save.
            ClgType1Lotsize = IIf(IsDBNull(.Item("ClgType1Lotsize")) = True, 0, .Item("ClgType1Lotsize"))
            ClgType2Lotsize = IIf(IsDBNull(.Item("ClgType2Lotsize")) = True, 0, .Item("ClgType2Lotsize"))
            ClgType3Lotsize = IIf(IsDBNull(.Item("ClgType3Lotsize")) = True, 0, .Item("ClgType3Lotsize"))
            ClgType4Lotsize = IIf(IsDBNull(.Item("ClgType4Lotsize")) = True, 0, .Item("ClgType4Lotsize"))
            ClgType5Lotsize = IIf(IsDBNull(.Item("ClgType5Lotsize")) = True, 0, .Item("ClgType5Lotsize"))
            ClgType6Lotsize = IIf(IsDBNull(.Item("ClgType6Lotsize")) = True, 0, .Item("ClgType6Lotsize"))
            HOClearingGLAc = IIf(IsDBNull(.Item("HOClearingGLAc")) = True, 0, .Item("HOClearingGLAc"))
            ClearingGLAc = IIf(IsDBNull(.Item("ClearingGLAc")) = True, 0, .Item("ClearingGLAc"))
            BrClgGLAcForServBr = IIf(IsDBNull(.Item("BrClgGLAcForServBr")) = True, 0, .Item("BrClgGLAcForServBr"))
            IndBrClgGLAcForServBr = IIf(IsDBNull(.Item("IndBrClgGLAcForServBr")) = True, 0, .Item("IndBrClgGLAcForServBr"))
            RBIClgGLAc = IIf(IsDBNull(.Item("RBIClgGLAc")) = True, 0, .Item("RBIClgGLAc"))
            ' The column name differs from the property name here; FillRs and RecordChanges use
            ' the same column ClearingSuspenseGLAc.
            ClgSuspenseGLAc = IIf(IsDBNull(.Item("ClearingSuspenseGLAc")) = True, 0, .Item("ClearingSuspenseGLAc"))
            ServiceBrGLAc = IIf(IsDBNull(.Item("ServiceBrGLAc")) = True, 0, .Item("ServiceBrGLAc"))
            InstrAllowedInClgType1 = IIf(IsDBNull(.Item("InstrAllowedInClgType1")) = True, 0, .Item("InstrAllowedInClgType1"))
            InstrAllowedInClgType2 = IIf(IsDBNull(.Item("InstrAllowedInClgType2")) = True, 0, .Item("InstrAllowedInClgType2"))
            InstrAllowedInClgType3 = IIf(IsDBNull(.Item("InstrAllowedInClgType3")) = True, 0, .Item("InstrAllowedInClgType3"))
            InstrAllowedInClgType4 = IIf(IsDBNull(.Item("InstrAllowedInClgType4")) = True, 0, .Item("InstrAllowedInClgType4"))
            InstrAllowedInClgType5 = IIf(IsDBNull(.Item("InstrAllowedInClgType5")) = True, 0, .Item("InstrAllowedInClgType5"))
            InstrAllowedInClgType6 = IIf(IsDBNull(.Item("InstrAllowedInClgType6")) = True, 0, .Item("InstrAllowedInClgType6"))
            NodalBranchCode = IIf(IsDBNull(.Item("NodalBranchCode")) = True, 0, .Item("NodalBranchCode"))
            PostingByServiceBr = IIf(IsDBNull(.Item("PostingByServiceBr")) = True, 0, .Item("PostingByServiceBr"))
            CreditByServiceBr = IIf(IsDBNull(.Item("CreditByServiceBr")) = True, 0, .Item("CreditByServiceBr"))
            InwardClgByServiceBr = IIf(IsDBNull(.Item("InwardClgByServiceBr")) = True, 0, .Item("InwardClgByServiceBr"))
            SelfBankCode = IIf(IsDBNull(.Item("SelfBankCode")) = True, 0, .Item("SelfBankCode"))
            ' A null PIN code reads as 0. Because FillRs writes 0 back unchanged, after one save
            ' through this class that null is stored as 0.
            PinCode = IIf(IsDBNull(.Item("PinCode")) = True, 0, .Item("PinCode"))
            StdCode = IIf(IsDBNull(.Item("StdCode")) = True, "", .Item("StdCode"))
            ECSGLAcNo = IIf(IsDBNull(.Item("ECSGLAcNo")) = True, 0, .Item("ECSGLAcNo"))
            ECSSuspenseGLAc = IIf(IsDBNull(.Item("ECSSuspenseGLAc")) = True, 0, .Item("ECSSuspenseGLAc"))
            ECSReturnChgPL = IIf(IsDBNull(.Item("ECSReturnChgPL")) = True, 0, .Item("ECSReturnChgPL"))
            SkipServiceGLVoucher = IIf(IsDBNull(.Item("SkipServiceGLVoucher")) = True, 0, .Item("SkipServiceGLVoucher"))
            NameLocal = IIf(IsDBNull(.Item("NameLocal")) = True, "", .Item("NameLocal"))
            InwardClgReturnGLAc = IIf(IsDBNull(.Item("InwardClgReturnGLAc")) = True, 0, .Item("InwardClgReturnGLAc"))
            ECSDrRetGLAccount = IIf(IsDBNull(.Item("ECSDrRetGLAccount")) = True, 0, .Item("ECSDrRetGLAccount"))
            HOBranchCode = IIf(IsDBNull(.Item("HOBranchCode")) = True, 0, .Item("HOBranchCode"))

            ' Nulls become empty text here, and the MICR getters add empty text again, so these
            ' never read back as Nothing.
            MICRFileName = IIf(IsDBNull(.Item("MICRFileName")) = True, "", .Item("MICRFileName"))
            MICRRetFileName = IIf(IsDBNull(.Item("MICRRetFileName")) = True, "", .Item("MICRRetFileName"))

            ' Assigns the backing field directly; the value is the same as if it went through the
            ' OutwardClgReturnGLAc setter.
            mvarOutwardClgReturnGLAc = IIf(IsDBNull(.Item("OutwardClgReturnGLAc")) = True, 0, .Item("OutwardClgReturnGLAc"))
        End With
    End Sub

    ''' <summary>
    ''' Writes every property into row 0 of rsMain, the reverse of FillProperties. For most fields,
    ''' a zero number or empty string becomes DBNull. Code, the lot sizes, the nodal and
    ''' service-branch settings, SelfBankCode, PinCode, StdCode, the three ECS accounts and
    ''' SkipServiceGLVoucher are written as they are. It must run after RecordChanges, which reads
    ''' the previous values from this same row. It needs row 0 to exist and throws otherwise.
    ''' </summary>
    Private Sub FillRs()
        With rsMain.Rows(0)
            ' Code is written unchanged even when it is 0.
            .Item("Code") = Code
            ' Example: Name "" stores DBNull, while a non-empty name is stored as given.
            ' FillProperties turns the null back into "".
            .Item("Name") = IIf(Name = "", DBNull.Value, Name)
            ' Example: State 0 stores DBNull, and State 12 stores 12. A later reload turns the
            ' null back into 0, so a state of 0 survives a save as 0.
            .Item("State") = IIf(State = 0, DBNull.Value, State)
            .Item("Region") = IIf(Region = 0, DBNull.Value, Region)
            .Item("RefDistCode") = IIf(RefDistCode = 0, DBNull.Value, RefDistCode)
            .Item("TeleBankPh1") = IIf(TeleBankPh1 = "", DBNull.Value, TeleBankPh1)
            .Item("TeleBankPh2") = IIf(TeleBankPh2 = "", DBNull.Value, TeleBankPh2)
            .Item("TeleBankPh3") = IIf(TeleBankPh3 = "", DBNull.Value, TeleBankPh3)
            .Item("TeleBankPh4") = IIf(TeleBankPh4 = "", DBNull.Value, TeleBankPh4)
            .Item("TeleBankPh5") = IIf(TeleBankPh5 = "", DBNull.Value, TeleBankPh5)
            .Item("MobileBankPh1") = IIf(MobileBankPh1 = "", DBNull.Value, MobileBankPh1)
            .Item("MobileBankPh2") = IIf(MobileBankPh2 = "", DBNull.Value, MobileBankPh2)
            .Item("MobileBankPh3") = IIf(MobileBankPh3 = "", DBNull.Value, MobileBankPh3)
            .Item("MobileBankPh4") = IIf(MobileBankPh4 = "", DBNull.Value, MobileBankPh4)
            .Item("MobileBankPh5") = IIf(MobileBankPh5 = "", DBNull.Value, MobileBankPh5)
            .Item("ChqReqDesgBr") = IIf(ChqReqDesgBr = 0, DBNull.Value, ChqReqDesgBr)
            .Item("DDIssuDesgBr") = IIf(DDIssuDesgBr = 0, DBNull.Value, DDIssuDesgBr)
            ' Lot sizes are written raw: ClgType1Lotsize 0 stores 0, not null.
            .Item("ClgType1Lotsize") = ClgType1Lotsize
            .Item("ClgType2Lotsize") = ClgType2Lotsize
            .Item("ClgType3Lotsize") = ClgType3Lotsize
            .Item("ClgType4Lotsize") = ClgType4Lotsize
            .Item("ClgType5Lotsize") = ClgType5Lotsize
            .Item("ClgType6Lotsize") = ClgType6Lotsize
            .Item("HOClearingGLAc") = IIf(HOClearingGLAc = 0, DBNull.Value, HOClearingGLAc)
            .Item("ClearingGLAc") = IIf(ClearingGLAc = 0, DBNull.Value, ClearingGLAc)
            .Item("BrClgGLAcForServBr") = IIf(BrClgGLAcForServBr = 0, DBNull.Value, BrClgGLAcForServBr)
            .Item("IndBrClgGLAcForServBr") = IIf(IndBrClgGLAcForServBr = 0, DBNull.Value, IndBrClgGLAcForServBr)
            .Item("RBIClgGLAc") = IIf(RBIClgGLAc = 0, DBNull.Value, RBIClgGLAc)
            .Item("ClearingSuspenseGLAc") = IIf(ClgSuspenseGLAc = 0, DBNull.Value, ClgSuspenseGLAc)
            .Item("ServiceBrGLAc") = IIf(ServiceBrGLAc = 0, DBNull.Value, ServiceBrGLAc)
            .Item("InstrAllowedInClgType1") = IIf(InstrAllowedInClgType1 = 0, DBNull.Value, InstrAllowedInClgType1)
            .Item("InstrAllowedInClgType2") = IIf(InstrAllowedInClgType2 = 0, DBNull.Value, InstrAllowedInClgType2)
            .Item("InstrAllowedInClgType3") = IIf(InstrAllowedInClgType3 = 0, DBNull.Value, InstrAllowedInClgType3)
            .Item("InstrAllowedInClgType4") = IIf(InstrAllowedInClgType4 = 0, DBNull.Value, InstrAllowedInClgType4)
            .Item("InstrAllowedInClgType5") = IIf(InstrAllowedInClgType5 = 0, DBNull.Value, InstrAllowedInClgType5)
            .Item("InstrAllowedInClgType6") = IIf(InstrAllowedInClgType6 = 0, DBNull.Value, InstrAllowedInClgType6)
            ' These eleven lines, NodalBranchCode through SkipServiceGLVoucher, store the values
            ' unchanged with no null substitution.
            .Item("NodalBranchCode") = NodalBranchCode
            .Item("PostingByServiceBr") = PostingByServiceBr
            .Item("CreditByServiceBr") = CreditByServiceBr
            .Item("InwardClgByServiceBr") = InwardClgByServiceBr
            .Item("SelfBankCode") = SelfBankCode
            .Item("PinCode") = PinCode
            ' An empty STD code is stored as empty text here, not as DBNull.
            .Item("StdCode") = StdCode
            .Item("ECSGLAcNo") = ECSGLAcNo
            .Item("ECSSuspenseGLAc") = ECSSuspenseGLAc
            .Item("ECSReturnChgPL") = ECSReturnChgPL
            .Item("SkipServiceGLVoucher") = SkipServiceGLVoucher
            ' From here on, the 0-or-empty-to-null rule applies again.
            .Item("NameLocal") = IIf(NameLocal = "", DBNull.Value, NameLocal)
            .Item("InwardClgReturnGLAc") = IIf(InwardClgReturnGLAc = 0, DBNull.Value, InwardClgReturnGLAc)
            .Item("ECSDrRetGLAccount") = IIf(ECSDrRetGLAccount = 0, DBNull.Value, ECSDrRetGLAccount)
            .Item("HOBranchCode") = IIf(HOBranchCode = 0, DBNull.Value, HOBranchCode)
            .Item("MICRFileName") = IIf(MICRFileName = "", DBNull.Value, MICRFileName)
            .Item("MICRRetFileName") = IIf(MICRRetFileName = "", DBNull.Value, MICRRetFileName)
            ' The value is compared with 0.0 because it is a Double. A stored 0 becomes DBNull
            ' like the other clearing GL accounts.
            .Item("OutwardClgReturnGLAc") = IIf(OutwardClgReturnGLAc = 0.0, DBNull.Value, OutwardClgReturnGLAc)
        End With
    End Sub


    '~~~~~~~~~Function/s & Procedure/s
    Public Function GetRecord(ByRef CitiesID As Int16) As Boolean
        ' Loads one city by code into rsMain and the properties. rsMain is replaced by whatever
        ' table the data layer returns, even when it has no rows. In that case the properties keep
        ' their previous values, rsMain holds no rows, and the function result stays at its
        ' default False. The parameter is ByRef by declaration only; its value is not changed
        ' here.
        Dim dbCities As New dCities
        Try
            rsMain = dbCities.GetRecord(CitiesID, Nothing)
            ' Only row 0 is copied into the properties, even if more rows come back.
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                ' Remembered so InsertUpdateRecord can tell an update that changes the code
                ' (loaded as 15, Code then set to 16) from one that keeps it. Only the first kind
                ' runs a duplicate check.
                OldCityCode = Code
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Passes the state, city code and name filters to the data layer and returns its table
    ''' unchanged. How zero or empty filters are treated is decided there. The ByRef arguments are
    ''' not changed here, and rsMain is untouched.
    ''' </summary>
    Public Function GetSearchList(ByRef StateID As Short, ByRef CityID As Short, ByRef CityName As String) As DataTable
        Dim rsRecord As New DataTable
        Dim dbCities As New dCities
        Try
            rsRecord = dbCities.GetSearchList(StateID, CityID, CityName)
            GetSearchList = rsRecord
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSearchList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the cities for one state as the data layer lists them. Nothing is passed for the
    ''' second argument, as GetRecord also does.
    ''' </summary>
    Public Function GetCityByState(ByRef StateID As Short) As DataTable
        Dim rsRecord As New DataTable
        Dim dbCities As New dCities
        Try
            rsRecord = dbCities.GetCityByState(StateID, Nothing)
            GetCityByState = rsRecord
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCityByState", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's grid rows for a city code, without reading or changing rsMain or
    ''' the properties.
    ''' </summary>
    Public Function GetCityGridList(ByRef CityID As Short) As DataTable
        Dim rsRecord As New DataTable
        Dim dbCities As New dCities
        Try
            rsRecord = dbCities.GetCityGridList(CityID)
            GetCityGridList = rsRecord
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCityGridList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the properties as one city row, and the order of steps matters. rsMain must still hold
    ''' the previously loaded row so RecordChanges can compare old and new values. Duplicate checks
    ''' run before the row is filled. FillRs fills the row just before the data layer saves it, and
    ''' FillProperties then reloads the properties from it. Returns the data layer's result, or
    ''' False with ErrorStr set when the code is taken, in which case the row is not saved.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim dbCities As New dCities
        Dim Res As Boolean
        Try
            ' For an insert, any loaded row is discarded: rsMain is replaced, and GetRecord is
            ' called with code 0, which refills rsMain from the data layer before the new row is
            ' added below.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(CShort(0))
            End If

            ' Runs before FillRs so that row 0 of rsMain still holds the stored values. If it ran
            ' after FillRs, it would compare the properties with themselves and log nothing.
            If AddEdit = AcAddEditEnum.Modify Then RecordChanges()

            If UpdateMode = DataUpdateEnum.Insert Then
                ' A new city is refused when any row already has its code. For example, inserting
                ' code 15 while 15 exists returns False with ErrorStr set, and no row is added.
                If CheckDuplicateCity(Code) = True Then
                    Res = False
                    ' The message text comes from the common resources, and the trailing "|" is
                    ' part of the string handed to the caller.
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0294") & "|"
                    ' The function result is never assigned on this path, so the method returns
                    ' False.
                    Exit Function
                End If
                ' Rows.Add with no values appends a blank row. FillRs then writes Rows(0), which
                ' is this row when the table reloaded for the insert held no rows.
                rsMain.Rows.Add()
            End If
            ' AndAlso skips the lookup when the code is unchanged, so an ordinary edit does not
            ' find its own row and fail as a duplicate. When the code did change, for example from
            ' 15 to 16, the lookup is for 16.
            If UpdateMode = DataUpdateEnum.Update AndAlso OldCityCode <> Code Then
                If CheckDuplicateCity(Code) = True Then
                    Res = False
                    ' A renumbered city gets a different resource message from a new city with a
                    ' taken code.
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0295") & "|"
                    Exit Function
                End If
            End If

            ' The row is filled only now, after every check has passed.
            FillRs()
            ' The data layer receives the whole table, and its Boolean result becomes this
            ' method's result.
            Res = dbCities.InsertUpdateRecord(rsMain)
            ' Reloads the properties from the row just written, so they show the stored form. For
            ' example, Name "" went in as DBNull and comes back as "", and a PinCode of 0 is now a
            ' stored 0.
            FillProperties()
            InsertUpdateRecord = Res
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Passes the list option straight to the data layer and returns its table. Nothing on this
    ''' object is read or changed.
    ''' </summary>
    Public Function GetList(ByRef intListOpt As Solroza.Banking.CBS.Enums.EnumClass.myListOptions) As DataTable
        Try
            Dim objRec As New dCities
            Dim rs As New DataTable
            rs = objRec.GetList(intListOpt)
            GetList = rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Tells whether a city row with the given code exists. It uses its own table, so rsMain and
    ''' the properties are untouched. Returns True when the lookup finds at least one row; otherwise
    ''' the result stays at its default False. InsertUpdateRecord uses it for new codes and for
    ''' changed codes on an update.
    ''' </summary>
    Public Function CheckDuplicateCity(ByVal intCityCd As Int16) As Boolean

        Dim objCities As New dCities
        Dim rsTemp As New DataTable
        Try
            ' The same data-layer lookup as GetRecord, with Nothing as the second argument.
            rsTemp = objCities.GetRecord(intCityCd, Nothing)
            If rsTemp.Rows.Count > 0 Then
                'Duplicate City Code
                CheckDuplicateCity = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicateCity", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's table for one city code, unchanged.
    ''' </summary>
    Public Function GetCityListValues(ByVal pCityCode As Int16) As DataTable
        Dim objRec As New dCities
        Dim rs As New DataTable
        Try
            rs = objRec.GetCityListValues(pCityCode)
            GetCityListValues = rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCityListValues", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Passes a from and a to city code to the data layer. Whether the range is inclusive, and what
    ''' happens when from is greater than to, is decided there.
    ''' </summary>
    Public Function GetCityListByOptions(ByVal pFromCityCode As Int16, ByVal pToCityCode As Int16) As DataTable
        Dim objRec As New dCities
        Dim rs As New DataTable
        Try
            rs = objRec.GetCityListByOptions(pFromCityCode, pToCityCode)
            GetCityListByOptions = rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCityListByOptions", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Logs one change-history entry for each field whose current property value differs from the
    ''' value still in row 0 of rsMain. It first fetches a working date and a new batch number, then
    ''' reads every old column, mapping nulls to 0 or empty text as FillProperties does, and
    ''' compares field by field. Each entry carries screen reference 9999, the batch, table name
    ''' "Cities", the field name, the old and new values both raw and with a description, Code as
    ''' the record key, the working date, LastCorrectionOpr and NodeId. It does not change rsMain or
    ''' the properties.
    ''' </summary>
    Private Sub RecordChanges()
        ' Holds whatever FetchWorkingDate returns, passed unchanged as the date of each entry.
        Dim OldDate As Object
        ' Stays 0 and is sent with every entry.
        Dim EffectType As Short = 0
        Dim objChangeHistory As bChangeHistory
        Dim PrevCode As Short
        Dim OldCode As Short
        Dim OldName As String
        Dim OldState, OldRegion, OldRefDistCode As Short
        Dim OldTeleBankPh1, OldTeleBankPh2, OldTeleBankPh3, OldTeleBankPh4, OldTeleBankPh5 As String
        Dim OldMobileBankPh1, OldMobileBankPh2, OldMobileBankPh3, OldMobileBankPh4, OldMobileBankPh5 As String
        Dim OldChqReqDesgBr, OldDDIssuDesgBr As Integer
        Dim OldClgType1Lotsize, OldClgType2Lotsize, OldClgType3Lotsize, OldClgType4Lotsize, OldClgType5Lotsize, OldClgType6Lotsize As Short
        Dim OldHOClearingGLAc, OldClearingGLAc, OldBrClgGLAcForServBr, OldIndBrClgGLAcForServBr, OldRBIClgGLAc, OldClgSuspenseGLAc, OldServiceBrGLAc As Double
        Dim OldInstrAllowedInClgType1, OldInstrAllowedInClgType2, OldInstrAllowedInClgType3, OldInstrAllowedInClgType4, OldInstrAllowedInClgType5, OldInstrAllowedInClgType6 As Short
        Dim OldNodalBranchCode As Integer
        Dim OldPostingByServiceBr, OldCreditByServiceBr, OldInwardClgByServiceBr, OldSelfBankCode As Short
        Dim OldPinCode As Integer
        Dim OldStdCode As String
        Dim OldECSGLAcNo, OldECSSuspenseGLAc, OldECSReturnChgPL As Double
        Dim OldSkipServiceGLVoucher As Short
        Dim OldNameLocal As String
        Dim OldInwardClgReturnGLAc, OldECSDrRetGLAccount, OldHOBranchCode As Double
        Dim OldMICRFileName, OldMICRRetFileName As String
        Dim OldOutwardClgReturnGLAc As Double
        Dim ScreenRef As Short
        Dim prevRw As DataRow
        Dim i As Short
        Try
            ' The same reference number goes to FetchWorkingDate and to every AddChanges call.
            ScreenRef = 9999
            ' i stays 1 throughout, so Val(CStr(i)) passes 1, as a Double, to every entry.
            i = 1
            OldDate = FetchWorkingDate(ScreenRef)
            ' A new batch number is taken on every call, even when no field turns out to differ.
            iBatchID = GetCorrectionBatchID()

            With rsMain   ''rsMain of Record Changes
                ' Row 0 still holds the stored values at this point, because FillRs has not yet
                ' run in this save.
                prevRw = rsMain.Rows(0) ''Record Changes rs

                With prevRw
                    ' Nulls map to 0 or empty text as in FillProperties, so a field that was null
                    ' and is still 0 or empty compares equal and is not logged.
                    PrevCode = IIf(IsDBNull(.Item("Code")) = True, 0, .Item("Code"))
                    OldName = IIf(IsDBNull(.Item("Name")) = True, "", .Item("Name"))
                    OldState = IIf(IsDBNull(.Item("State")) = True, 0, .Item("State"))
                    OldRegion = IIf(IsDBNull(.Item("Region")) = True, 0, .Item("Region"))
                    OldRefDistCode = IIf(IsDBNull(.Item("RefDistCode")) = True, 0, .Item("RefDistCode"))
                    OldTeleBankPh1 = IIf(IsDBNull(.Item("TeleBankPh1")) = True, "", .Item("TeleBankPh1"))
                    OldTeleBankPh2 = IIf(IsDBNull(.Item("TeleBankPh2")) = True, "", .Item("TeleBankPh2"))
                    OldTeleBankPh3 = IIf(IsDBNull(.Item("TeleBankPh3")) = True, "", .Item("TeleBankPh3"))
                    OldTeleBankPh4 = IIf(IsDBNull(.Item("TeleBankPh4")) = True, "", .Item("TeleBankPh4"))
                    OldTeleBankPh5 = IIf(IsDBNull(.Item("TeleBankPh5")) = True, "", .Item("TeleBankPh5"))
                    OldMobileBankPh1 = IIf(IsDBNull(.Item("MobileBankPh1")) = True, "", .Item("MobileBankPh1"))
                    OldMobileBankPh2 = IIf(IsDBNull(.Item("MobileBankPh2")) = True, "", .Item("MobileBankPh2"))
                    OldMobileBankPh3 = IIf(IsDBNull(.Item("MobileBankPh3")) = True, "", .Item("MobileBankPh3"))
                    OldMobileBankPh4 = IIf(IsDBNull(.Item("MobileBankPh4")) = True, "", .Item("MobileBankPh4"))
                    OldMobileBankPh5 = IIf(IsDBNull(.Item("MobileBankPh5")) = True, "", .Item("MobileBankPh5"))
                    OldChqReqDesgBr = IIf(IsDBNull(.Item("ChqReqDesgBr")) = True, 0, .Item("ChqReqDesgBr"))
                    OldDDIssuDesgBr = IIf(IsDBNull(.Item("DDIssuDesgBr")) = True, 0, .Item("DDIssuDesgBr"))
                    OldClgType1Lotsize = IIf(IsDBNull(.Item("ClgType1Lotsize")) = True, 0, .Item("ClgType1Lotsize"))
                    OldClgType2Lotsize = IIf(IsDBNull(.Item("ClgType2Lotsize")) = True, 0, .Item("ClgType2Lotsize"))
                    OldClgType3Lotsize = IIf(IsDBNull(.Item("ClgType3Lotsize")) = True, 0, .Item("ClgType3Lotsize"))
                    OldClgType4Lotsize = IIf(IsDBNull(.Item("ClgType4Lotsize")) = True, 0, .Item("ClgType4Lotsize"))
                    OldClgType5Lotsize = IIf(IsDBNull(.Item("ClgType5Lotsize")) = True, 0, .Item("ClgType5Lotsize"))
                    OldClgType6Lotsize = IIf(IsDBNull(.Item("ClgType6Lotsize")) = True, 0, .Item("ClgType6Lotsize"))
                    OldHOClearingGLAc = IIf(IsDBNull(.Item("HOClearingGLAc")) = True, 0, .Item("HOClearingGLAc"))
                    OldClearingGLAc = IIf(IsDBNull(.Item("ClearingGLAc")) = True, 0, .Item("ClearingGLAc"))
                    OldBrClgGLAcForServBr = IIf(IsDBNull(.Item("BrClgGLAcForServBr")) = True, 0, .Item("BrClgGLAcForServBr"))
                    OldIndBrClgGLAcForServBr = IIf(IsDBNull(.Item("IndBrClgGLAcForServBr")) = True, 0, .Item("IndBrClgGLAcForServBr"))
                    OldRBIClgGLAc = IIf(IsDBNull(.Item("RBIClgGLAc")) = True, 0, .Item("RBIClgGLAc"))
                    ' The old suspense account is read from column ClearingSuspenseGLAc, the same
                    ' column FillRs writes for ClgSuspenseGLAc.
                    OldClgSuspenseGLAc = IIf(IsDBNull(.Item("ClearingSuspenseGLAc")) = True, 0, .Item("ClearingSuspenseGLAc"))
                    OldServiceBrGLAc = IIf(IsDBNull(.Item("ServiceBrGLAc")) = True, 0, .Item("ServiceBrGLAc"))
                    OldInstrAllowedInClgType1 = IIf(IsDBNull(.Item("InstrAllowedInClgType1")) = True, 0, .Item("InstrAllowedInClgType1"))
                    OldInstrAllowedInClgType2 = IIf(IsDBNull(.Item("InstrAllowedInClgType2")) = True, 0, .Item("InstrAllowedInClgType2"))
                    OldInstrAllowedInClgType3 = IIf(IsDBNull(.Item("InstrAllowedInClgType3")) = True, 0, .Item("InstrAllowedInClgType3"))
                    OldInstrAllowedInClgType4 = IIf(IsDBNull(.Item("InstrAllowedInClgType4")) = True, 0, .Item("InstrAllowedInClgType4"))
                    OldInstrAllowedInClgType5 = IIf(IsDBNull(.Item("InstrAllowedInClgType5")) = True, 0, .Item("InstrAllowedInClgType5"))
                    OldInstrAllowedInClgType6 = IIf(IsDBNull(.Item("InstrAllowedInClgType6")) = True, 0, .Item("InstrAllowedInClgType6"))
                    OldNodalBranchCode = IIf(IsDBNull(.Item("NodalBranchCode")) = True, 0, .Item("NodalBranchCode"))
                    OldPostingByServiceBr = IIf(IsDBNull(.Item("PostingByServiceBr")) = True, 0, .Item("PostingByServiceBr"))
                    OldCreditByServiceBr = IIf(IsDBNull(.Item("CreditByServiceBr")) = True, 0, .Item("CreditByServiceBr"))
                    OldInwardClgByServiceBr = IIf(IsDBNull(.Item("InwardClgByServiceBr")) = True, 0, .Item("InwardClgByServiceBr"))
                    OldSelfBankCode = IIf(IsDBNull(.Item("SelfBankCode")) = True, 0, .Item("SelfBankCode"))
                    OldPinCode = IIf(IsDBNull(.Item("PinCode")) = True, 0, .Item("PinCode"))
                    OldStdCode = IIf(IsDBNull(.Item("StdCode")) = True, "", .Item("StdCode"))
                    OldECSGLAcNo = IIf(IsDBNull(.Item("ECSGLAcNo")) = True, 0, .Item("ECSGLAcNo"))
                    OldECSSuspenseGLAc = IIf(IsDBNull(.Item("ECSSuspenseGLAc")) = True, 0, .Item("ECSSuspenseGLAc"))
                    OldECSReturnChgPL = IIf(IsDBNull(.Item("ECSReturnChgPL")) = True, 0, .Item("ECSReturnChgPL"))
                    OldSkipServiceGLVoucher = IIf(IsDBNull(.Item("SkipServiceGLVoucher")) = True, 0, .Item("SkipServiceGLVoucher"))

                    OldNameLocal = IIf(IsDBNull(.Item("NameLocal")) = True, "", .Item("NameLocal"))
                    OldInwardClgReturnGLAc = IIf(IsDBNull(.Item("InwardClgReturnGLAc")) = True, 0, .Item("InwardClgReturnGLAc"))
                    OldECSDrRetGLAccount = IIf(IsDBNull(.Item("ECSDrRetGLAccount")) = True, 0, .Item("ECSDrRetGLAccount"))
                    OldHOBranchCode = IIf(IsDBNull(.Item("HOBranchCode")) = True, 0, .Item("HOBranchCode"))

                    OldMICRFileName = IIf(IsDBNull(.Item("MICRFileName")) = True, "", .Item("MICRFileName"))
                    OldMICRRetFileName = IIf(IsDBNull(.Item("MICRRetFileName")) = True, "", .Item("MICRRetFileName"))

                    OldOutwardClgReturnGLAc = IIf(IsDBNull(.Item("OutwardClgReturnGLAc")) = True, 0, .Item("OutwardClgReturnGLAc"))
                End With

                ' One bChangeHistory instance receives every entry made in this call.
                objChangeHistory = New bChangeHistory
                ' Example: loaded with Code 15 and now set to 16, this logs old "15" with "Old
                ' Code : 15" and new "16" with "New Code : 16", and passes 16 as the record key.
                If PrevCode <> Code Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "Code", CStr(PrevCode), "Old Code : " & CStr(PrevCode), CStr(Code), "New Code : " & CStr(Code), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldCode <> OldCityCode Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "OldCityCode", CStr(OldCode), "Old OldCityCode : " & CStr(OldCode), CStr(OldCityCode), "New OldCityCode : " & CStr(OldCityCode), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                ' Text is compared without trimming, so a trailing space counts as a change,
                ' unlike the MICR file names further down.
                If OldName <> Name Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "Name", OldName, "Old Name : " & OldName, Name, "New Name : " & Name, Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                ' Example: State changed from 5 to 7 logs "5", "Old State : 5", "7" and "New State
                ' : 7".
                If OldState <> State Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "State", CStr(OldState), "Old State : " & CStr(OldState), CStr(State), "New State : " & CStr(State), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldRegion <> Region Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "Region", CStr(OldRegion), "Old Region : " & CStr(OldRegion), CStr(Region), "New Region : " & CStr(Region), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldRefDistCode <> RefDistCode Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "RefDistCode", CStr(OldRefDistCode), "Old RefDistCode : " & CStr(OldRefDistCode), CStr(RefDistCode), "New RefDistCode : " & CStr(RefDistCode), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If

                ' Each of the five telephone numbers and five mobile numbers is compared and
                ' logged on its own, so changing two of them gives two entries in the same batch.
                If OldTeleBankPh1 <> TeleBankPh1 Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "TeleBankPh1", OldTeleBankPh1, "Old TeleBankPh1 : " & OldTeleBankPh1, TeleBankPh1, "New TeleBankPh1 : " & TeleBankPh1, Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If

                If OldTeleBankPh2 <> TeleBankPh2 Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "TeleBankPh2", OldTeleBankPh2, "Old TeleBankPh2 : " & OldTeleBankPh2, TeleBankPh2, "New TeleBankPh2 : " & TeleBankPh2, Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldTeleBankPh3 <> TeleBankPh3 Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "TeleBankPh3", OldTeleBankPh3, "Old TeleBankPh3 : " & OldTeleBankPh3, TeleBankPh3, "New TeleBankPh3 : " & TeleBankPh3, Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldTeleBankPh4 <> TeleBankPh4 Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "TeleBankPh4", OldTeleBankPh4, "Old TeleBankPh4 : " & OldTeleBankPh4, TeleBankPh4, "New TeleBankPh4 : " & TeleBankPh4, Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldTeleBankPh5 <> TeleBankPh5 Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "TeleBankPh5", OldTeleBankPh5, "Old TeleBankPh5 : " & OldTeleBankPh5, TeleBankPh5, "New TeleBankPh5 : " & TeleBankPh5, Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldMobileBankPh1 <> MobileBankPh1 Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "MobileBankPh1", OldMobileBankPh1, "Old MobileBankPh1 : " & OldMobileBankPh1, MobileBankPh1, "New MobileBankPh1 : " & MobileBankPh1, Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If

                If OldMobileBankPh2 <> MobileBankPh2 Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "MobileBankPh2", OldMobileBankPh2, "Old MobileBankPh2 : " & OldMobileBankPh2, MobileBankPh2, "New MobileBankPh2 : " & MobileBankPh2, Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldMobileBankPh3 <> MobileBankPh3 Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "MobileBankPh3", OldMobileBankPh3, "Old MobileBankPh3 : " & OldMobileBankPh3, MobileBankPh3, "New MobileBankPh3 : " & MobileBankPh3, Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldMobileBankPh4 <> MobileBankPh4 Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "MobileBankPh4", OldMobileBankPh4, "Old MobileBankPh4 : " & OldMobileBankPh4, MobileBankPh4, "New MobileBankPh4 : " & MobileBankPh4, Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldMobileBankPh5 <> MobileBankPh5 Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "MobileBankPh5", OldMobileBankPh5, "Old MobileBankPh5 : " & OldMobileBankPh5, MobileBankPh5, "New MobileBankPh5 : " & MobileBankPh5, Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                ' Integers are logged through CStr. For example, a change from 0 to 204 logs "0"
                ' and "204", where the 0 may stand for a stored null.
                If OldChqReqDesgBr <> ChqReqDesgBr Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "ChqReqDesgBr", CStr(OldChqReqDesgBr), "Old ChqReqDesgBr : " & CStr(OldChqReqDesgBr), CStr(ChqReqDesgBr), "New ChqReqDesgBr : " & CStr(ChqReqDesgBr), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldDDIssuDesgBr <> DDIssuDesgBr Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "DDIssuDesgBr", CStr(OldDDIssuDesgBr), "Old DDIssuDesgBr : " & CStr(OldDDIssuDesgBr), CStr(DDIssuDesgBr), "New DDIssuDesgBr : " & CStr(DDIssuDesgBr), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                ' Lot sizes were stored raw, so an old 0 here usually means a stored 0 rather than
                ' a null.
                If OldClgType1Lotsize <> ClgType1Lotsize Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "ClgType1Lotsize", CStr(OldClgType1Lotsize), "Old ClgType1Lotsize : " & CStr(OldClgType1Lotsize), CStr(ClgType1Lotsize), "New ClgType1Lotsize : " & CStr(ClgType1Lotsize), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldClgType2Lotsize <> ClgType2Lotsize Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "ClgType2Lotsize", CStr(OldClgType2Lotsize), "Old ClgType2Lotsize : " & CStr(OldClgType2Lotsize), CStr(ClgType2Lotsize), "New ClgType2Lotsize : " & CStr(ClgType2Lotsize), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldClgType3Lotsize <> ClgType3Lotsize Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "ClgType3Lotsize", CStr(OldClgType3Lotsize), "Old ClgType3Lotsize : " & CStr(OldClgType3Lotsize), CStr(ClgType3Lotsize), "New ClgType3Lotsize : " & CStr(ClgType3Lotsize), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldClgType4Lotsize <> ClgType4Lotsize Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "ClgType4Lotsize", CStr(OldClgType4Lotsize), "Old ClgType4Lotsize : " & CStr(OldClgType4Lotsize), CStr(ClgType4Lotsize), "New ClgType4Lotsize : " & CStr(ClgType4Lotsize), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldClgType5Lotsize <> ClgType5Lotsize Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "ClgType5Lotsize", CStr(OldClgType5Lotsize), "Old ClgType5Lotsize : " & CStr(OldClgType5Lotsize), CStr(ClgType5Lotsize), "New ClgType5Lotsize : " & CStr(ClgType5Lotsize), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldClgType6Lotsize <> ClgType6Lotsize Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "ClgType6Lotsize", CStr(OldClgType6Lotsize), "Old ClgType6Lotsize : " & CStr(OldClgType6Lotsize), CStr(ClgType6Lotsize), "New ClgType6Lotsize : " & CStr(ClgType6Lotsize), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If

                ' GL accounts are Doubles compared exactly. CStr of 110200.0 gives "110200", so
                ' whole account numbers appear without a decimal part in the history text.
                If OldHOClearingGLAc <> HOClearingGLAc Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "HOClearingGLAc", CStr(OldHOClearingGLAc), "Old HOClearingGLAc : " & CStr(OldHOClearingGLAc), CStr(HOClearingGLAc), "New HOClearingGLAc : " & CStr(Me.HOClearingGLAc), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldClearingGLAc <> ClearingGLAc Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "ClearingGLAc", CStr(OldClearingGLAc), "Old ClearingGLAc : " & CStr(OldClearingGLAc), CStr(ClearingGLAc), "New ClearingGLAc : " & CStr(ClearingGLAc), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldBrClgGLAcForServBr <> BrClgGLAcForServBr Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "BrClgGLAcForServBr", CStr(OldBrClgGLAcForServBr), "Old BrClgGLAcForServBr : " & CStr(OldBrClgGLAcForServBr), CStr(BrClgGLAcForServBr), "New BrClgGLAcForServBr : " & CStr(BrClgGLAcForServBr), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldIndBrClgGLAcForServBr <> IndBrClgGLAcForServBr Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "IndBrClgGLAcForServBr", CStr(OldIndBrClgGLAcForServBr), "Old IndBrClgGLAcForServBr : " & CStr(OldIndBrClgGLAcForServBr), CStr(IndBrClgGLAcForServBr), "New IndBrClgGLAcForServBr : " & CStr(IndBrClgGLAcForServBr), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldRBIClgGLAc <> RBIClgGLAc Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "RBIClgGLAc", CStr(OldRBIClgGLAc), "Old RBIClgGLAc : " & CStr(OldRBIClgGLAc), CStr(RBIClgGLAc), "New RBIClgGLAc : " & CStr(RBIClgGLAc), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldClgSuspenseGLAc <> ClgSuspenseGLAc Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "ClgSuspenseGLAc", CStr(OldClgSuspenseGLAc), "Old ClgSuspenseGLAc : " & CStr(OldClgSuspenseGLAc), CStr(ClgSuspenseGLAc), "New ClgSuspenseGLAc : " & CStr(ClgSuspenseGLAc), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldServiceBrGLAc <> ServiceBrGLAc Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "ServiceBrGLAc", CStr(OldServiceBrGLAc), "Old ServiceBrGLAc : " & CStr(OldServiceBrGLAc), CStr(ServiceBrGLAc), "New ServiceBrGLAc : " & CStr(ServiceBrGLAc), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                ' The six instrument settings are logged one entry per clearing type.
                If OldInstrAllowedInClgType1 <> InstrAllowedInClgType1 Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "InstrAllowedInClgType1", CStr(OldInstrAllowedInClgType1), "Old InstrAllowedInClgType1 : " & CStr(OldInstrAllowedInClgType1), CStr(InstrAllowedInClgType1), "New InstrAllowedInClgType1 : " & CStr(InstrAllowedInClgType1), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldInstrAllowedInClgType2 <> InstrAllowedInClgType2 Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "InstrAllowedInClgType2", CStr(OldInstrAllowedInClgType2), "Old InstrAllowedInClgType2 : " & CStr(OldInstrAllowedInClgType2), CStr(InstrAllowedInClgType2), "New InstrAllowedInClgType2 : " & CStr(InstrAllowedInClgType2), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldInstrAllowedInClgType3 <> InstrAllowedInClgType3 Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "InstrAllowedInClgType3", CStr(OldInstrAllowedInClgType3), "Old InstrAllowedInClgType3 : " & CStr(OldInstrAllowedInClgType3), CStr(InstrAllowedInClgType3), "New InstrAllowedInClgType3 : " & CStr(InstrAllowedInClgType3), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldInstrAllowedInClgType4 <> InstrAllowedInClgType4 Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "InstrAllowedInClgType4", CStr(OldInstrAllowedInClgType4), "Old InstrAllowedInClgType4 : " & CStr(OldInstrAllowedInClgType4), CStr(InstrAllowedInClgType4), "New InstrAllowedInClgType4 : " & CStr(InstrAllowedInClgType4), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldInstrAllowedInClgType5 <> InstrAllowedInClgType5 Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "InstrAllowedInClgType5", CStr(OldInstrAllowedInClgType5), "Old InstrAllowedInClgType5 : " & CStr(OldInstrAllowedInClgType5), CStr(InstrAllowedInClgType5), "New InstrAllowedInClgType5 : " & CStr(InstrAllowedInClgType5), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldInstrAllowedInClgType6 <> InstrAllowedInClgType6 Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "InstrAllowedInClgType6", CStr(OldInstrAllowedInClgType6), "Old InstrAllowedInClgType6 : " & CStr(OldInstrAllowedInClgType6), CStr(InstrAllowedInClgType6), "New InstrAllowedInClgType6 : " & CStr(InstrAllowedInClgType6), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldNodalBranchCode <> NodalBranchCode Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "NodalBranchCode", CStr(OldNodalBranchCode), "Old NodalBranchCode : " & CStr(OldNodalBranchCode), CStr(NodalBranchCode), "New NodalBranchCode : " & CStr(NodalBranchCode), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldPostingByServiceBr <> PostingByServiceBr Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "PostingByServiceBr", CStr(OldPostingByServiceBr), "Old PostingByServiceBr : " & CStr(OldPostingByServiceBr), CStr(PostingByServiceBr), "New PostingByServiceBr : " & CStr(PostingByServiceBr), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldCreditByServiceBr <> CreditByServiceBr Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "CreditByServiceBr", CStr(OldCreditByServiceBr), "Old CreditByServiceBr : " & CStr(OldCreditByServiceBr), CStr(CreditByServiceBr), "New CreditByServiceBr : " & CStr(CreditByServiceBr), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldInwardClgByServiceBr <> InwardClgByServiceBr Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "InwardClgByServiceBr", CStr(OldInwardClgByServiceBr), "Old InwardClgByServiceBr : " & CStr(OldInwardClgByServiceBr), CStr(InwardClgByServiceBr), "New InwardClgByServiceBr : " & CStr(InwardClgByServiceBr), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                ' An ECS account that was null reads as 0 here. If the property is also 0, nothing
                ' is logged, and FillRs later stores 0.
                If OldECSGLAcNo <> ECSGLAcNo Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "ECSGLAcNo", CStr(OldECSGLAcNo), "Old ECSGLAcNo : " & CStr(OldECSGLAcNo), CStr(ECSGLAcNo), "New ECSGLAcNo : " & CStr(ECSGLAcNo), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldECSSuspenseGLAc <> ECSSuspenseGLAc Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "ECSSuspenseGLAc", CStr(OldECSSuspenseGLAc), "Old ECSSuspenseGLAc : " & CStr(OldECSSuspenseGLAc), CStr(ECSSuspenseGLAc), "New ECSSuspenseGLAc : " & CStr(ECSSuspenseGLAc), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldECSReturnChgPL <> ECSReturnChgPL Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "ECSReturnChgPL", CStr(OldECSReturnChgPL), "Old ECSReturnChgPL : " & CStr(OldECSReturnChgPL), CStr(ECSReturnChgPL), "New ECSReturnChgPL : " & CStr(ECSReturnChgPL), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If

                If OldSelfBankCode <> SelfBankCode Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "SelfBankCode", CStr(OldSelfBankCode), "Old SelfBankCode : " & CStr(OldSelfBankCode), CStr(SelfBankCode), "New SelfBankCode : " & CStr(SelfBankCode), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                ' A PIN code that was null reads as 0 and compares equal to a property of 0, so no
                ' entry is made, even though FillRs then stores 0.
                If OldPinCode <> PinCode Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "PinCode", CStr(OldPinCode), "Old PinCode : " & CStr(OldPinCode), CStr(PinCode), "New PinCode : " & CStr(PinCode), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                ' STD codes are compared as text without trimming.
                If OldStdCode <> StdCode Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "StdCode", OldStdCode, "Old StdCode : " & OldStdCode, StdCode, "New StdCode : " & StdCode, Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If

                If OldSkipServiceGLVoucher <> SkipServiceGLVoucher Then
                    bDataChanged = True
                    'The Description of the Change is also included in the OldVal, NewVal string
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "SkipServiceGLVoucher", CStr(OldSkipServiceGLVoucher), "Old SkipServiceGLVoucher : " & CStr(OldSkipServiceGLVoucher), CStr(SkipServiceGLVoucher), "New SkipServiceGLVoucher : " & CStr(SkipServiceGLVoucher), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If

                ' From here on, the descriptions use "Old X: " and "New X: " with no space before
                ' the colon; the other arguments are laid out as above.
                If OldNameLocal <> NameLocal Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "NameLocal", OldNameLocal, "Old NameLocal: " & OldNameLocal, NameLocal, "New NameLocal: " & NameLocal, Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldInwardClgReturnGLAc <> InwardClgReturnGLAc Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "InwardClgReturnGLAc", CStr(OldInwardClgReturnGLAc), "Old InwardClgReturnGLAc: " & CStr(OldInwardClgReturnGLAc), CStr(InwardClgReturnGLAc), "New InwardClgReturnGLAc: " & CStr(InwardClgReturnGLAc), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                ' The branch code is logged through CStr of its Double value, for example "101".
                If OldHOBranchCode <> HOBranchCode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "HOBranchCode", CStr(OldHOBranchCode), "Old HOBranchCode: " & CStr(OldHOBranchCode), CStr(HOBranchCode), "New HOBranchCode: " & CStr(HOBranchCode), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If

                ' Both sides are trimmed before comparing, so "abc.txt " and "abc.txt" count as
                ' equal, but an entry that is made records the untrimmed values.
                If OldMICRFileName.Trim <> MICRFileName.Trim Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "MICRFileName", OldMICRFileName, "Old MICRFileName: " & OldMICRFileName, MICRFileName, "New MICRFileName: " & MICRFileName, Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If
                If OldMICRRetFileName.Trim <> MICRRetFileName.Trim Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "MICRRetFileName", OldMICRRetFileName, "Old MICRRetFileName: " & OldMICRRetFileName, MICRRetFileName, "New MICRRetFileName: " & MICRRetFileName, Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If

                ' The last comparison in the sequence. All entries of this call share iBatchID and
                ' sequence 1.
                If OldOutwardClgReturnGLAc <> OutwardClgReturnGLAc Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(ScreenRef, iBatchID, "Cities", "OutwardClgReturnGLAc", CStr(OldOutwardClgReturnGLAc), "Old OutwardClgReturnGLAc: " & CStr(OldOutwardClgReturnGLAc), CStr(OutwardClgReturnGLAc), "New OutwardClgReturnGLAc: " & CStr(OutwardClgReturnGLAc), Code, 0, OldDate, LastCorrectionOpr, 0, 0, NodeId, System.DBNull.Value, EffectType, 0, Val(CStr(i)), Nothing)
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' This takes the next change-history batch number (CORRECTIONBATCH), used to group one save's history entries.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
        ' A fresh bRunningNumbers is created per call, and one number is consumed each time this
        ' runs.
        Dim objRunningNumbers As New bRunningNumbers
        Try
            ' CInt converts the next number to Integer. A value beyond Integer range throws and is
            ' rethrown below with this method's name.
            GetCorrectionBatchID = CInt(objRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", g_modName)
        End Try
    End Function
End Class
