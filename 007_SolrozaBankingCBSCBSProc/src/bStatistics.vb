' Holds a large set of code, flag, age, rate, limit, account-number, name and date values as a
' property bag. Every public property reads or writes exactly one private backing field, with no
' validation and no side effect, so callers set whichever properties they need in any order and
' read them back later. Each field keeps its type's default (0 for numbers, Nothing for String and
' Object) until something assigns it. Option Strict Off lets callers assign wider numeric values
' to the Short and Byte properties; with the default integer overflow checks, an out-of-range
' value compiles but raises OverflowException when assigned.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Transactions
Imports iCBSBusiness.Functions


Partial Public Class bStatistics
    Inherits BusinessCommon


    ''' <summary>
    ''' Short holds -32768 to 32767, so under Option Strict Off an Integer such as 40000 assigned
    ''' through Code throws OverflowException rather than being truncated.
    ''' </summary>
    Private mvarCode As Short
    Private mvarStockRequired As Short
    Private mvarBaseCode As Short
    Private mvarLowerAge As Short
    Private mvarHigherAge As Short
    Private mvarIsJoint As Short
    Private mvarIsMinor As Short
    Private mvarDescr As String
    ''' <summary>
    ''' LangId is stored as text and passed through unchanged; an unset value reads back as Nothing,
    ''' not an empty string.
    ''' </summary>
    Private mvarLangId As String

    Private mvarReligionCode As Short
    Private mvarInsuranceReqd As Short
    Private mvarApplicable As Short
    Private mvarRelationWithMinor As Short
    Private mvarMultipleRelation As Short


    Private mvarMonthly As Short
    Private mvarQuarterly As Short
    Private mvarHalfYearly As Short
    Private mvarYearly As Short
    Private mvarOnMaturity As Short

    Private mStaff As Short
    Private mSeniorCitizen As Short
    ''' <summary>
    ''' StartCode and EndCode are Integer, wider than the Short Code field, so a range end can hold
    ''' values Code itself cannot, e.g. 50000.
    ''' </summary>
    Private mvarStartCode As Integer
    Private mvarEndCode As Integer
    Private mvarBrokerType As Short
    ''' <summary>
    ''' A Double stores whole numbers exactly only up to 9,007,199,254,740,992 (2^53); above that,
    ''' neighbouring account numbers can round to the same stored value.
    ''' </summary>
    Private mvarBrokerAcno As Double


    ' variable Used for clientType
    Private mvarClientType As Integer

    'Variables Used For BullionType
    Private mvarBullionType As Integer
    Private mvarNationality As String
    Private mvarDisplayCode As String
    Private mvarMRTPCode As Integer
    ''' <summary>
    ''' Byte fields accept only 0 to 255; a negative or larger number assigned through the matching
    ''' property fails with OverflowException.
    ''' </summary>
    Private mvarTODENTRYALLOWED As Byte
    ''' <summary>
    ''' The field is Byte while its InspectionReqd property is typed Short, so every write narrows
    ''' Short to Byte at run time.
    ''' </summary>
    Private mvarInspectionReqd As Byte
    ''' <summary>
    ''' Decimal keeps base-10 values exactly, up to 28-29 significant digits, so Limit and Rate come
    ''' back exactly as stored, with no rounding applied in this class.
    ''' </summary>
    Private mvarLimit As Decimal
    Private mvarRate As Decimal
    Private mvarMember As Short
    Private mvarFormType As Short
    Private mvarIndicator As Short
    Private mvarInsurancdCompanyCode As Short
    Private mPositionInCompany As String
    Private mCity As Integer
    Private mChargesNo As Integer
    Private mCharges As String
    ''' <summary>
    ''' Long is a 64-bit integer, so PLACNo and GLACNo hold account numbers up to
    ''' 9,223,372,036,854,775,807 exactly, unlike the Double used for BrokerAcno.
    ''' </summary>
    Private mPLAcNo As Long
    Private mOpr As Integer
    ''' <summary>
    ''' Typed Object, so any value is accepted: Nothing, DBNull.Value, a Date or a string. Readers
    ''' must check the actual type before using it, since Option Strict Off defers any conversion
    ''' error to run time.
    ''' </summary>
    Private mEntryTime As Object
    Private mStatus As Short
    Private mvarOccupationCode As Integer
    Private mvarClassificationCode As Integer
    Private mvarNameLocal As String
    Private mvarShortCode As String

    Private mWeakerCodeReq As Short
    Private mvarCardLimitAmount As Decimal
    Private mvarExpiryMonths As Short
    Private mvarSwitchCode As Short
    Private mvarLimitCount As Integer
    Private mvarActive As Short
    Private mvarCustomerType As Short
    Private mGLAcNo As Long

    'Variables For IB Module
    Private mvarIBCompanyName As String
    Private mvarIBInstitutionName As String
    Private mvarIBPilgrimName As String
    Private mvarGuaranteeType As String

    ' Properties for Security Rel
    Private mvarTypeOfSecurity As Short
    Private mvarValuationReq As Short
    Private mvarAutoCalcReq As Short
    Private mvarDepriciationReq As Short
    Private mvarAppriciationreq As Short

    Private mvarDepriciationRate As Decimal
    Private mvarAppriciationRate As Decimal
    Private mvarDepriciationfreq As Short
    Private mvarAppreciationFreq As Short
    Private mvarMargin As Decimal
    Private mvarIntInd As Short
    Private mvarType As Short
    Private mvarCatType As String

    ''' <summary>
    ''' These two are public fields rather than properties, so callers assign them directly and no
    ''' accessor runs on read or write.
    ''' </summary>
    Public Operator_Renamed As Integer
    Public NodeId As Integer
    ''' <summary>
    ''' No code in this declaration creates a bChangeHistory, so objHist is Nothing until some other
    ''' member of bStatistics assigns it.
    ''' </summary>
    Private objHist As bChangeHistory

    ''' <summary>
    ''' dWorkingDate, iBatchID, iFirstCode and iSecondCode are private with no property, so only
    ''' code inside bStatistics can read or change them.
    ''' </summary>
    Private dWorkingDate As Object
    Private iBatchID As Integer
    ''' <summary>
    ''' iFirstCode and iSecondCode are declared String, so they hold text, not numbers, and start as
    ''' Nothing.
    ''' </summary>
    Private iFirstCode As String
    Private iSecondCode As String


    ' Properties for Security Variance
    Private mvarSecurityRateVariance As Decimal
    Private mvarSecVarianceApplyToStaff As Byte
    ' Property for Statistics Last No
    Private mVarCustNo As Integer
    ''' <summary>
    ''' Both range ends are Object, so they may hold a Date, DBNull.Value or Nothing; no comparison
    ''' between them is made when either is set.
    ''' </summary>
    Private mVarFromDate As Object
    Private mVarToDate As Object


    Private mvarRefNoRequired As Short
    Private mvarRefNoUnique As Short

    Private mvarRiskType As Byte
    Private mvarRiskScore As Integer

    ''' <summary>
    ''' rsMain is a private DataTable reference that starts as Nothing; reading its rows before it
    ''' is assigned raises NullReferenceException.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' In VB a getter can return by assigning to the property's own name, as here; the value is
    ''' returned when End Get is reached, not at the assignment.
    ''' </summary>
    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property
    ''' <summary>
    ''' An unset Descr returns Nothing, so callers that call string members on it, such as Length or
    ''' Trim, need a Nothing check first.
    ''' </summary>
    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal Value As String)
            mvarDescr = Value
        End Set
    End Property

    Public Property LangId() As String
        Get
            LangId = mvarLangId
        End Get
        Set(ByVal Value As String)
            mvarLangId = Value
        End Set
    End Property

    ''' <summary>
    ''' BaseCode shares Code's Short range; nothing here checks that it matches any existing Code
    ''' value.
    ''' </summary>
    Public Property BaseCode() As Short
        Get
            BaseCode = mvarBaseCode
        End Get
        Set(ByVal Value As Short)
            mvarBaseCode = Value
        End Set
    End Property

    Public Property StockRequired() As Short
        Get
            StockRequired = mvarStockRequired
        End Get
        Set(ByVal Value As Short)

            mvarStockRequired = Value
        End Set
    End Property

    ''' <summary>
    ''' HigherAge and LowerAge are set independently, so nothing here ensures LowerAge &lt;=
    ''' HigherAge; a caller can store 60 and 18 the other way round.
    ''' </summary>
    Public Property HigherAge() As Short
        Get
            HigherAge = mvarHigherAge
        End Get
        Set(ByVal Value As Short)
            mvarHigherAge = Value
        End Set
    End Property

    Public Property LowerAge() As Short
        Get
            LowerAge = mvarLowerAge
        End Get
        Set(ByVal Value As Short)
            mvarLowerAge = Value
        End Set
    End Property
    Public Property IsJoint() As Short
        Get
            IsJoint = mvarIsJoint
        End Get
        Set(ByVal Value As Short)
            mvarIsJoint = Value
        End Set
    End Property

    Public Property IsMinor() As Short
        Get
            IsMinor = mvarIsMinor
        End Get
        Set(ByVal Value As Short)
            mvarIsMinor = Value
        End Set
    End Property

    Public Property InsuranceReqd() As Short
        Get
            InsuranceReqd = mvarInsuranceReqd
        End Get
        Set(ByVal Value As Short)
            mvarInsuranceReqd = Value
        End Set
    End Property


    Public Property ReligionCode() As Short
        Get
            ReligionCode = mvarReligionCode
        End Get
        Set(ByVal Value As Short)
            mvarReligionCode = Value
        End Set
    End Property

    Public Property Applicable() As Short
        Get
            Applicable = mvarApplicable
        End Get
        Set(ByVal Value As Short)
            mvarApplicable = Value
        End Set
    End Property

    Public Property RelationWithMinor() As Short
        Get
            RelationWithMinor = mvarRelationWithMinor
        End Get
        Set(ByVal Value As Short)
            mvarRelationWithMinor = Value
        End Set
    End Property

    Public Property MultipleRelation() As Short
        Get
            MultipleRelation = mvarMultipleRelation
        End Get
        Set(ByVal value As Short)
            mvarMultipleRelation = value
        End Set
    End Property

    Public Property Monthly() As Short
        Get
            Monthly = mvarMonthly
        End Get
        Set(ByVal value As Short)
            mvarMonthly = value
        End Set
    End Property

    Public Property Quarterly() As Short
        Get
            Quarterly = mvarQuarterly
        End Get
        Set(ByVal value As Short)
            mvarQuarterly = value
        End Set
    End Property

    Public Property Yearly() As Short
        Get
            Yearly = mvarYearly
        End Get
        Set(ByVal value As Short)
            mvarYearly = value
        End Set
    End Property

    Public Property HalfYearly() As Short
        Get
            HalfYearly = mvarHalfYearly
        End Get
        Set(ByVal value As Short)
            mvarHalfYearly = value
        End Set
    End Property

    Public Property OnMaturity() As Short
        Get
            OnMaturity = mvarOnMaturity
        End Get
        Set(ByVal Value As Short)
            mvarOnMaturity = Value
        End Set
    End Property

    Public Property Staff() As Short
        Get
            Staff = mStaff
        End Get
        Set(ByVal Value As Short)
            mStaff = Value
        End Set
    End Property

    Public Property SeniorCitizen() As Short
        Get
            SeniorCitizen = mSeniorCitizen
        End Get
        Set(ByVal Value As Short)
            mSeniorCitizen = Value
        End Set
    End Property

    ''' <summary>
    ''' Any Integer is accepted, including negatives and zero; the value is stored as given.
    ''' </summary>
    Public Property StartCode() As Integer
        Get
            StartCode = mvarStartCode
        End Get
        Set(ByVal Value As Integer)
            mvarStartCode = Value
        End Set
    End Property
    Public Property EndCode() As Integer
        Get
            EndCode = mvarEndCode
        End Get
        Set(ByVal Value As Integer)
            mvarEndCode = Value
        End Set
    End Property

    Public Property BrokerType() As Short
        Get
            BrokerType = mvarBrokerType
        End Get
        Set(ByVal Value As Short)
            mvarBrokerType = Value
        End Set
    End Property

    ''' <summary>
    ''' Values arrive as Double, so a caller passing a Long account number converts it implicitly
    ''' and may lose precision above 2^53.
    ''' </summary>
    Public Property BrokerAcno() As Double
        Get
            BrokerAcno = mvarBrokerAcno
        End Get
        Set(ByVal Value As Double)
            mvarBrokerAcno = Value
        End Set
    End Property

    'property for client type
    Public Property ClientType() As Integer
        Get
            ClientType = mvarClientType
        End Get
        Set(ByVal Value As Integer)
            mvarClientType = Value
        End Set
    End Property

    'Properties For BullionType
    Public Property BullionType() As Integer
        Get
            BullionType = mvarBullionType
        End Get
        Set(ByVal Value As Integer)
            mvarBullionType = Value
        End Set
    End Property

    Public Property Nationality() As String
        Get
            Nationality = mvarNationality
        End Get
        Set(ByVal Value As String)
            mvarNationality = Value
        End Set
    End Property

    Public Property DisplayCode() As String
        Get
            DisplayCode = mvarDisplayCode
        End Get
        Set(ByVal Value As String)
            mvarDisplayCode = Value
        End Set
    End Property


    ''' <summary>
    ''' Both the property and its field are Byte, so no narrowing happens inside this accessor;
    ''' range errors arise only where the caller converts its own value to Byte.
    ''' </summary>
    Public Property TODENTRYALLOWED() As Byte
        Get
            TODENTRYALLOWED = mvarTODENTRYALLOWED
        End Get
        Set(ByVal Value As Byte)
            mvarTODENTRYALLOWED = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting 1 stores 1 and reads back as Short 1. Setting 300 or -1 throws OverflowException at
    ''' the implicit Short-to-Byte conversion, which Option Strict Off allows to compile. The getter
    ''' widens Byte to Short without loss.
    ''' </summary>
    Public Property InspectionReqd() As Short
        Get
            InspectionReqd = mvarInspectionReqd
        End Get
        Set(ByVal Value As Short)
            mvarInspectionReqd = Value
        End Set
    End Property

    Public Property MRTPCode() As Integer
        Get
            MRTPCode = mvarMRTPCode
        End Get
        Set(ByVal Value As Integer)
            mvarMRTPCode = Value
        End Set
    End Property

    Public Property Limit() As Decimal
        Get
            Limit = mvarLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarLimit = Value
        End Set
    End Property

    Public Property Rate() As Decimal
        Get
            Rate = mvarRate
        End Get
        Set(ByVal Value As Decimal)
            mvarRate = Value
        End Set
    End Property

    Public Property Member() As Short
        Get
            Member = mvarMember
        End Get
        Set(ByVal Value As Short)
            mvarMember = Value
        End Set
    End Property

    Public Property FormType() As Short
        Get
            FormType = mvarFormType
        End Get
        Set(ByVal Value As Short)
            mvarFormType = Value
        End Set
    End Property

    Public Property Indicator() As Short
        Get
            Indicator = mvarIndicator
        End Get
        Set(ByVal Value As Short)
            mvarIndicator = Value
        End Set
    End Property

    ''' <summary>
    ''' The property name and its backing field, mvarInsurancdCompanyCode, are spelled differently,
    ''' so renaming either must keep both accessor lines pointing at the same field.
    ''' </summary>
    Public Property InsuranceCompanyCode() As Short
        Get
            InsuranceCompanyCode = mvarInsurancdCompanyCode
        End Get
        Set(ByVal Value As Short)
            mvarInsurancdCompanyCode = Value
        End Set
    End Property

    Public Property PositionInCompany() As String
        Get
            PositionInCompany = mPositionInCompany
        End Get
        Set(ByVal Value As String)
            mPositionInCompany = Value
        End Set
    End Property

    Public Property City() As Integer
        Get
            City = mCity
        End Get
        Set(ByVal Value As Integer)
            mCity = Value
        End Set
    End Property


    Public Property ChargesNo() As Integer
        Get
            ChargesNo = mChargesNo
        End Get
        Set(ByVal Value As Integer)
            mChargesNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Charges is plain text with no link to ChargesNo; setting one leaves the other unchanged.
    ''' </summary>
    Public Property Charges() As String
        Get
            Charges = mCharges
        End Get
        Set(ByVal Value As String)
            mCharges = Value

        End Set
    End Property

    ''' <summary>
    ''' PLACNo is Long end to end, so whole account numbers round-trip exactly.
    ''' </summary>
    Public Property PLACNo() As Long
        Get
            PLACNo = mPLAcNo
        End Get
        Set(ByVal Value As Long)
            mPLAcNo = Value
        End Set
    End Property


    Public Property Opr() As Integer
        Get
            Opr = mOpr
        End Get
        Set(ByVal Value As Integer)
            mOpr = Value
        End Set
    End Property

    ''' <summary>
    ''' EntryTime returns exactly the object that was stored, so a caller that assigned DBNull.Value
    ''' gets DBNull.Value back, not Nothing.
    ''' </summary>
    Public Property EntryTime() As Object
        Get
            EntryTime = mEntryTime
        End Get
        Set(ByVal Value As Object)
            mEntryTime = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mStatus
        End Get
        Set(ByVal Value As Short)
            mStatus = Value
        End Set
    End Property
    Public Property OccupationCode() As Integer
        Get
            OccupationCode = mvarOccupationCode
        End Get
        Set(ByVal Value As Integer)
            mvarOccupationCode = Value
        End Set
    End Property
    Public Property ClassificationCode() As Integer
        Get
            ClassificationCode = mvarClassificationCode
        End Get
        Set(ByVal Value As Integer)
            mvarClassificationCode = Value
        End Set
    End Property
    Public Property NameLocal() As String
        Get
            NameLocal = mvarNameLocal
        End Get
        Set(ByVal Value As String)
            mvarNameLocal = Value
        End Set
    End Property

    Public Property ShortCode() As String
        Get
            ShortCode = mvarShortCode
        End Get
        Set(ByVal Value As String)
            mvarShortCode = Value
        End Set
    End Property

    Public Property WeakerCodeReq() As Short
        Get
            WeakerCodeReq = mWeakerCodeReq
        End Get
        Set(ByVal Value As Short)
            mWeakerCodeReq = Value
        End Set
    End Property

    ''' <summary>
    ''' CardLimitAmount and LimitCount are stored separately; an amount of 0 and a count of 0 are
    ''' both just the defaults until set.
    ''' </summary>
    Public Property CardLimitAmount() As Decimal
        Get
            CardLimitAmount = mvarCardLimitAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCardLimitAmount = Value
        End Set
    End Property

    Public Property ExpiryMonths() As Short
        Get
            ExpiryMonths = mvarExpiryMonths
        End Get
        Set(ByVal Value As Short)
            mvarExpiryMonths = Value
        End Set
    End Property

    Public Property SwitchCode() As Short
        Get
            SwitchCode = mvarSwitchCode
        End Get
        Set(ByVal Value As Short)
            mvarSwitchCode = Value
        End Set
    End Property

    Public Property LimitCount() As Integer
        Get
            LimitCount = mvarLimitCount
        End Get
        Set(ByVal Value As Integer)
            mvarLimitCount = Value
        End Set
    End Property

    Public Property Active() As Short
        Get
            Active = mvarActive
        End Get
        Set(ByVal Value As Short)
            mvarActive = Value
        End Set
    End Property

    Public Property CustomerType() As Short
        Get
            CustomerType = mvarCustomerType
        End Get
        Set(ByVal Value As Short)
            mvarCustomerType = Value
        End Set
    End Property

    ''' <summary>
    ''' GLACNo and PLACNo are independent Long fields; neither setter reads or changes the other.
    ''' </summary>
    Public Property GLACNo() As Long
        Get
            GLACNo = mGLAcNo
        End Get
        Set(ByVal Value As Long)
            mGLAcNo = Value
        End Set
    End Property
    Public Property IBCompanyName() As String
        Get
            IBCompanyName = mvarIBCompanyName
        End Get
        Set(ByVal Value As String)
            mvarIBCompanyName = Value
        End Set
    End Property

    Public Property IBInstitutionName() As String
        Get
            IBInstitutionName = mvarIBInstitutionName
        End Get
        Set(ByVal Value As String)
            mvarIBInstitutionName = Value
        End Set
    End Property
    Public Property IBPilgrimName() As String
        Get
            IBPilgrimName = mvarIBPilgrimName
        End Get
        Set(ByVal Value As String)
            mvarIBPilgrimName = Value
        End Set
    End Property

    Public Property GuaranteeType() As String
        Get
            GuaranteeType = mvarGuaranteeType
        End Get
        Set(ByVal Value As String)
            mvarGuaranteeType = Value
        End Set
    End Property

    Public Property TypeOfSecurity() As Short
        Get
            TypeOfSecurity = mvarTypeOfSecurity
        End Get
        Set(ByVal Value As Short)
            mvarTypeOfSecurity = Value
        End Set
    End Property

    Public Property ValuationReq() As Short
        Get
            ValuationReq = mvarValuationReq
        End Get
        Set(ByVal Value As Short)
            mvarValuationReq = Value
        End Set
    End Property
    Public Property AutoCalcReq() As Short
        Get
            AutoCalcReq = mvarAutoCalcReq
        End Get
        Set(ByVal Value As Short)
            mvarAutoCalcReq = Value
        End Set
    End Property

    Public Property DepriciationReq() As Short
        Get
            DepriciationReq = mvarDepriciationReq
        End Get
        Set(ByVal Value As Short)
            mvarDepriciationReq = Value
        End Set
    End Property
    Public Property Appriciationreq() As Short
        Get
            Appriciationreq = mvarAppriciationreq
        End Get
        Set(ByVal Value As Short)
            mvarAppriciationreq = Value
        End Set
    End Property
    ''' <summary>
    ''' Rates are Decimal while their frequencies are Short, so a rate keeps its fraction exactly
    ''' and a frequency must be a whole number in the Short range.
    ''' </summary>
    Public Property DepriciationRate() As Decimal
        Get
            DepriciationRate = mvarDepriciationRate
        End Get
        Set(ByVal Value As Decimal)
            mvarDepriciationRate = Value
        End Set
    End Property

    Public Property AppriciationRate() As Decimal
        Get
            AppriciationRate = mvarAppriciationRate
        End Get
        Set(ByVal Value As Decimal)
            mvarAppriciationRate = Value
        End Set
    End Property
    Public Property Depriciationfreq() As Short
        Get
            Depriciationfreq = mvarDepriciationfreq
        End Get
        Set(ByVal Value As Short)
            mvarDepriciationfreq = Value
        End Set
    End Property
    Public Property AppreciationFreq() As Short
        Get
            AppreciationFreq = mvarAppreciationFreq
        End Get
        Set(ByVal Value As Short)
            mvarAppreciationFreq = Value
        End Set
    End Property

    Public Property Margin() As Decimal
        Get
            Margin = mvarMargin
        End Get
        Set(ByVal Value As Decimal)
            mvarMargin = Value
        End Set
    End Property
    Public Property IntInd() As Short
        Get
            IntInd = mvarIntInd
        End Get
        Set(ByVal Value As Short)
            mvarIntInd = Value
        End Set
    End Property

    ''' <summary>
    ''' Type is a VB keyword, so the getter brackets it as [Type] to assign the property's return
    ''' value rather than refer to the keyword.
    ''' </summary>
    Public Property Type() As Short
        Get
            [Type] = mvarType
        End Get
        Set(ByVal Value As Short)
            mvarType = Value
        End Set
    End Property

    Public Property SecurityRateVariance() As Decimal
        Get
            SecurityRateVariance = mvarSecurityRateVariance
        End Get
        Set(ByVal Value As Decimal)
            mvarSecurityRateVariance = Value
        End Set
    End Property

    ''' <summary>
    ''' Byte-typed like TODENTRYALLOWED, so only 0 to 255 can be stored.
    ''' </summary>
    Public Property SecVarianceApplyToStaff() As Byte
        Get
            SecVarianceApplyToStaff = mvarSecVarianceApplyToStaff
        End Get
        Set(ByVal Value As Byte)
            mvarSecVarianceApplyToStaff = Value
        End Set
    End Property

    Public Property CustNo() As Integer
        Get
            CustNo = mVarCustNo
        End Get
        Set(ByVal Value As Integer)
            mVarCustNo = Value
        End Set
    End Property
    ''' <summary>
    ''' FromDate and ToDate accept any object independently, so a ToDate earlier than FromDate is
    ''' stored without complaint.
    ''' </summary>
    Public Property FromDate() As Object
        Get
            FromDate = mVarFromDate
        End Get
        Set(ByVal Value As Object)
            mVarFromDate = Value
        End Set
    End Property

    Public Property ToDate() As Object
        Get
            ToDate = mVarToDate
        End Get
        Set(ByVal Value As Object)
            mVarToDate = Value
        End Set
    End Property

    Public Property RefNoUnique() As Short
        Get
            RefNoUnique = mvarRefNoUnique
        End Get
        Set(ByVal Value As Short)
            mvarRefNoUnique = Value
        End Set
    End Property

    Public Property RefNoRequired() As Short
        Get
            RefNoRequired = mvarRefNoRequired
        End Get
        Set(ByVal Value As Short)
            mvarRefNoRequired = Value
        End Set
    End Property

    ''' <summary>
    ''' RiskScore is Integer while RiskType is Byte, so a score like 1000 fits but the same number
    ''' assigned to RiskType would overflow.
    ''' </summary>
    Public Property RiskScore() As Integer
        Get
            RiskScore = mvarRiskScore
        End Get
        Set(ByVal Value As Integer)
            mvarRiskScore = Value
        End Set
    End Property

    Public Property RiskType() As Byte
        Get
            RiskType = mvarRiskType
        End Get
        Set(ByVal Value As Byte)
            mvarRiskType = Value
        End Set
    End Property
    ''' <summary>
    ''' CatType is the last pass-through property; like the other String properties it returns
    ''' Nothing until assigned.
    ''' </summary>
    Public Property CatType() As String
        Get
            CatType = mvarCatType
        End Get
        Set(ByVal Value As String)
            mvarCatType = Value
        End Set
    End Property


End Class
