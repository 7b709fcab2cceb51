Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bBranchMaster
	Inherits BusinessCommon
	Implements IDisposable
	
    Private disposed As Boolean = False

    Public iBatchID As Integer
    Private bDataChanged As Boolean

    Public LastCorrectionOpr As Integer
    Public CorrectedNode As Integer

    ''' <summary>
    ''' Until something assigns them, these fields keep their type defaults: 0 for numbers, Nothing
    ''' for strings and Object, 01/01/0001 for Date. Properties read before a successful load return
    ''' those defaults.
    ''' </summary>
    Private mvarCode As Long 'local copy
    Private mvarName As String 'local copy
    Private mvarAddress1 As String 'local copy
    Private mvarAddress2 As String 'local copy
    Private mvarAddress3 As String 'local copy
    Private mvarCity As String 'local copy
    Private mvarState As String 'local copy
    Private mvarStateCode As String 'local copy
    Private mvarPin As String 'local copy
    Private mvarPhone1 As String 'local copy
    Private mvarPhone2 As String 'local copy
    Private mvarFax As String 'local copy
    Private mvarTelex As String 'local copy
    Private mvarTelGraph As String
    Private mvaremail As String
    Private mvarIP As String
    Private mvarPort As String
    ''' <summary>
    ''' These Long fields are exposed through Integer properties. Under Option Strict Off the getter
    ''' narrows implicitly, so a stored value outside -2,147,483,648 to 2,147,483,647, for example
    ''' 3,000,000,000, throws OverflowException on read.
    ''' </summary>
    Private mvarDDProtectionNo As Long 'local copy
    Private mvarMTProtection As Long 'local copy
    Private mvarTTProtection As Long 'local copy
    Private mvarAdviceNo As Long 'local copy
    Private mvarCOTCredit As Long 'local copy
    Private mvarCOTDebit As Long 'local copy
    Private mvarDDLimit As Decimal 'local copy
    Private mvarAlphaCode As String 'local copy
    ''' <summary>
    ''' Many Integer fields below are exposed through Short properties. A stored value outside
    ''' -32,768 to 32,767, for example 40,000, throws OverflowException when the property is read.
    ''' </summary>
    Private mvarRegionCode As Integer 'local copy
    Private mvarCityCode As Integer 'local copy
    Private mvarBranchType As Integer 'local copy
    Private mvarBranchGrade As String 'local copy
    Private mvarRBIClearingCode As Long 'local copy
    Private mvarMICRStatusCode As Long 'local copy
    Private mvarHoliday As Integer 'local copy
    Private mvarTimeSting As String 'local copy
    Private mvarClearingZone As Long 'local copy
    ''' <summary>
    ''' Date-like values kept as Object hold whatever was assigned, including Nothing or a non-date.
    ''' Callers must convert before comparing or doing date arithmetic, and conversion errors
    ''' surface there.
    ''' </summary>
    Private mvarWorkingDate As Object 'local copy
    Private mvarLastTrnDate As Object 'local copy
    Private mvarSystemLock As Integer 'local copy
    Private mvarTerminals As Integer 'local copy
    Private mvarVoucherNumber As Long 'local copy
    Private mvarMaxSlipWithdraw As Decimal 'local copy
    Private mvarChequeBookStock As Integer 'local copy
    Private mvarNomineeNo As Long 'local copy
    Private mvarGLAcForHoFloppy As Integer 'local copy
    Private mvarCodeForHoFloppy As String 'local copy
    Private mvarCashierWindowOption As Integer 'local copy
    Private mvarBalanceTransferHO As Integer 'local copy
    Private mvarInd7IntPrintingFormat As Integer 'local copy
    Private mvarPassBookPrintingFormat As Integer 'local copy
    Private mvarMislaForFriday As Integer 'local copy
    Private mvarTellerLimit As Decimal 'local copy
    Private mvarMISBranchCode As String 'local copy
    Private mvarMaintainanceMode As Integer 'local copy
    Private mvarBrWiseClgApplicable As Integer 'local copy
    Private mvarBankCodeDuringClg As Integer 'local copy
    Private mvarSingleChqSlipTotalEntry As Integer 'local copy
    Private mvarInwardClgWithChqNo As Integer 'local copy
    Private mvarFloppyForOutWardClg As Integer 'local copy
    Private mvarClgFloppyBrCode As Integer 'local copy
    Private mvarHomeClgHODrSchdNo As Long 'local copy
    Private mvarLocalClgSchFormat As Integer 'local copy
    Private mvarHomeClgSchFormat As Integer 'local copy
    Private mvarClgPresentationDt As Object 'local copy
    Private mvarSameDayClgPosting As Integer 'local copy
    Private mvarClgPosting As Integer 'local copy
    Private mvarMICRFloppyBankCode As Integer 'local copy
    Private mvarTransactionInLot As Integer 'local copy
    Private mvarFloppyForInwardClg As Integer 'local copy
    Private mvarOutWdHomeClgSubTrCode As String 'local copy
    Private mvarOutWdHomeClgBrCode As String 'local copy
    Private mvarClgApplNoForHVClg As Integer 'local copy
    Private mvarHighValueClgAmount As Decimal 'local copy
    Private mvarOutWdClgRecordAppend As Integer 'local copy
    Private mvarSelfBankClg As Integer 'local copy
    Private mvarSelfBranchClg As Integer 'local copy
    Private mvarMICR As Integer 'local copy
    Private mvarCrClgChqRetPercentage As Decimal 'local copy
    Private mvarCrClgChqRetMinAmt As Decimal 'local copy
    Private mvarCrClgChqRetMaxAmt As Decimal 'local copy
    Private mvarNotAvailLocalClearing As Short 'local copy
    Private mvarRTGSType As Integer 'local copy
    Private mvarClassIIIExpDate As Object 'local copy
    Private mvarBICCode As String 'local copy
    ''' <summary>
    ''' A Double holds whole numbers exactly only up to 9,007,199,254,740,992. Above that,
    ''' consecutive transaction numbers can round to the same value.
    ''' </summary>
    Private mvarLastRemitTransNo As Double 'local copy
    ''' <summary>
    ''' Enum-typed fields accept any value of the underlying integer type. A number with no named
    ''' member is stored without complaint.
    ''' </summary>
    Private mvarBrType As BranchTypeEnum 'local copy
    Private mvarCoreBankingStatus As Integer 'local copy
    Private mvarWANConnected As WanConnectionEnum 'local copy
    Private mvarBrServerStatus As Integer 'local copy
    Private mvarRouterIP As String 'local copy
    Private mvarHODesignatedStatus As BranchStatusEnum 'local copy
    Private mvarCanExecuteDayEnd As Integer 'local copy
    Private mvarParentBranch As Long 'local copy
    Private mvarCanIssueDD As Integer 'local copy
    Private mvarDDCanBeIssueOn As Integer 'local copy
    Private mvarHaveOnSiteATM As Integer 'local copy
    Private mvarCanIssuePO As Integer 'local copy
    Private mvarPOCanBeIssueOn As Integer 'local copy
    ''' <summary>
    ''' Byte fields hold 0 to 255. Assigning a larger Integer through the property throws
    ''' OverflowException at the call site.
    ''' </summary>
    Private mvarAllowDueDateChange As Byte 'local copy
    Private mvarIsVATApplicable As Byte
    Private mvarAllowPostingAtHO As PostingStatusEnum
    Private mvarAllowPostingAtBranch As PostingStatusEnum
    Private mvarNumberofChqsInOnePage As Integer 'local copy
    Private mvarDBBackupPath As String ' local copy
    Private mvarCurrencyCode As String 'local copy
    Private mvarTokenInputReqd As Integer 'local copy
    Private mvarBaseCCyForOthCCy As String 'local copy
    Private mvarBaseCCyGLAcnoForOthCCy As Double 'local copy
    Private mvarFIUCode As String
    Private mvarBSRCode As String
    Private mvarCurrencyWiseAutho As Short
    Private mvarUserDeptWiseAutho As Short
    Private mvarInstrDetEntByTeller As Short
    ''' <summary>
    ''' Until assigned, this is 01/01/0001, which compares earlier than any real date.
    ''' </summary>
    Private mvarLastDenoTallyDate As Date
    Private mvarLastChqNo As Integer
    Private mvarServiceBranchCode As Integer
    Private mvarMasCode As Integer
    Private mvarKeyNo As Integer
    ''' <summary>
    ''' The default is 01/01/0001 00:00, so the time part is midnight until a value is assigned.
    ''' </summary>
    Private mvarClosingTime As DateTime

    Private mvarSMSReqCodeList As String
    Private mvarSMSRespAddress As String

    Private mvarMICRForDisp As String

    Private mvarAuditFreq As Short
    Private mvarLastAuditDate As Date

    Private mvarListerId As Short
    Private mvarFPDBId As String
    Private mvarMaxTransferBatchTrn As Integer

    ''' <summary>
    ''' Holds the table last returned by the data layer. It starts empty, so Rows.Count is 0 before
    ''' any load, and each GetRecord or GetRecordNew call overwrites it.
    ''' </summary>
    Private rsMain As New DataTable
    'NodalBrType Added on 22.12.2016
    Public mvarDualAuthoBrCode As Integer
    Public mvarNodalBrType As Byte
    Public mvarNodalBrParentcode As Integer
    Public AddEdit As AcAddEditEnum


    ''' <summary>
    ''' Code is Long, but GetRecord and GetRecordNew take the branch code as Integer, so a code
    ''' above 2,147,483,647 can be held here but not looked up through them. Setters throughout
    ''' store the value as given, with no range check, no trimming, and no change to bDataChanged.
    ''' </summary>
    Public Property Code() As Long
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Code
            Code = mvarCode
        End Get
        Set(ByVal Value As Long)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Code = 5
            mvarCode = Value
        End Set
    End Property


    Public Property Name() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Name
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Name = 5
            mvarName = Value
        End Set
    End Property


    Public Property Address1() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Address1
            Address1 = mvarAddress1
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Address1 = 5
            mvarAddress1 = Value
        End Set
    End Property


    Public Property Address2() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Address2
            Address2 = mvarAddress2
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Address2 = 5
            mvarAddress2 = Value
        End Set
    End Property


    Public Property Address3() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Address3
            Address3 = mvarAddress3
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Address3 = 5
            mvarAddress3 = Value
        End Set
    End Property


    Public Property City() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.City
            City = mvarCity
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.City = 5
            mvarCity = Value
        End Set
    End Property


    Public Property State() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.State
            State = mvarState
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.State = 5
            mvarState = Value
        End Set
    End Property


    Public Property StateCode() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.StateCode
            StateCode = mvarStateCode
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.StateCode = 5
            mvarStateCode = Value
        End Set
    End Property


    Public Property Pin() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Pin
            Pin = mvarPin
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Pin = 5
            mvarPin = Value
        End Set
    End Property


    Public Property Phone1() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Phone1
            Phone1 = mvarPhone1
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Phone1 = 5
            mvarPhone1 = Value
        End Set
    End Property


    Public Property Phone2() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Phone2
            Phone2 = mvarPhone2
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Phone2 = 5
            mvarPhone2 = Value
        End Set
    End Property


    Public Property Fax() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Fax
            Fax = mvarFax
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Fax = 5
            mvarFax = Value
        End Set
    End Property


    Public Property Telex() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Telex
            Telex = mvarTelex
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Telex = 5
            mvarTelex = Value
        End Set
    End Property


    Public Property TelGraph() As String
        Get
            TelGraph = mvarTelGraph
        End Get
        Set(ByVal Value As String)
            mvarTelGraph = Value
        End Set
    End Property


    Public Property email() As String
        Get
            email = mvaremail
        End Get
        Set(ByVal Value As String)
            mvaremail = Value
        End Set
    End Property


    Public Property IP() As String
        Get
            IP = mvarIP
        End Get
        Set(ByVal Value As String)
            mvarIP = Value
        End Set
    End Property


    Public Property Port() As String
        Get
            Port = mvarPort
        End Get
        Set(ByVal Value As String)
            mvarPort = Value
        End Set
    End Property


    ''' <summary>
    ''' The field is Long, so reading throws OverflowException if it was set outside the Integer
    ''' range by other means. Assigning any Integer is always accepted.
    ''' </summary>
    Public Property DDProtectionNo() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.DDProtectionNo
            DDProtectionNo = mvarDDProtectionNo
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.DDProtectionNo = 5
            mvarDDProtectionNo = Value
        End Set
    End Property


    ''' <summary>
    ''' Long field behind an Integer property. Reads overflow only if the stored value leaves the
    ''' Integer range.
    ''' </summary>
    Public Property MTProtection() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.MTProtection
            MTProtection = mvarMTProtection
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.MTProtection = 5
            mvarMTProtection = Value
        End Set
    End Property


    ''' <summary>
    ''' Long field behind an Integer property, with the same overflow rule on read.
    ''' </summary>
    Public Property TTProtection() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.TTProtection
            TTProtection = mvarTTProtection
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.TTProtection = 5
            mvarTTProtection = Value
        End Set
    End Property


    ''' <summary>
    ''' Long field behind an Integer property. A value above 2,147,483,647 cannot be read back.
    ''' </summary>
    Public Property AdviceNo() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.AdviceNo
            AdviceNo = mvarAdviceNo
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AdviceNo = 5
            mvarAdviceNo = Value
        End Set
    End Property


    ''' <summary>
    ''' Long field behind an Integer property, with the same overflow rule on read.
    ''' </summary>
    Public Property COTCredit() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.COTCredit
            COTCredit = mvarCOTCredit
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.COTCredit = 5
            mvarCOTCredit = Value
        End Set
    End Property


    ''' <summary>
    ''' Long field behind an Integer property, with the same overflow rule on read.
    ''' </summary>
    Public Property COTDebit() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.COTDebit
            COTDebit = mvarCOTDebit
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.COTDebit = 5
            mvarCOTDebit = Value
        End Set
    End Property


    Public Property DDLimit() As Decimal
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.DDLimit
            DDLimit = mvarDDLimit
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.DDLimit = 5
            mvarDDLimit = Value
        End Set
    End Property


    Public Property AlphaCode() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.AlphaCode
            AlphaCode = mvarAlphaCode
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AlphaCode = 5
            mvarAlphaCode = Value
        End Set
    End Property


    ''' <summary>
    ''' Integer field behind a Short property. A stored 40,000 would throw OverflowException on
    ''' read.
    ''' </summary>
    Public Property RegionCode() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.RegionCode
            RegionCode = mvarRegionCode
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.RegionCode = 5
            mvarRegionCode = Value
        End Set
    End Property


    ''' <summary>
    ''' Integer field behind a Short property. Only -32,768 to 32,767 can be read back.
    ''' </summary>
    Public Property CityCode() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CityCode
            CityCode = mvarCityCode
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CityCode = 5
            mvarCityCode = Value
        End Set
    End Property


    ''' <summary>
    ''' Integer field behind a Short property, with the same Short range on read.
    ''' </summary>
    Public Property BranchType() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.BranchType
            BranchType = mvarBranchType
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.BranchType = 5
            mvarBranchType = Value
        End Set
    End Property


    Public Property BranchGrade() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.BranchGrade
            BranchGrade = mvarBranchGrade
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.BranchGrade = 5
            mvarBranchGrade = Value
        End Set
    End Property


    ''' <summary>
    ''' Long field behind an Integer property. Values beyond the Integer range throw on read.
    ''' </summary>
    Public Property RBIClearingCode() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.RBIClearingCode
            RBIClearingCode = mvarRBIClearingCode
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.RBIClearingCode = 5
            mvarRBIClearingCode = Value
        End Set
    End Property


    ''' <summary>
    ''' Long field behind an Integer property. Values beyond the Integer range throw on read.
    ''' </summary>
    Public Property MICRStatusCode() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.MICRStatusCode
            MICRStatusCode = mvarMICRStatusCode
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.MICRStatusCode = 5
            mvarMICRStatusCode = Value
        End Set
    End Property


    ''' <summary>
    ''' Integer field behind a Short property, with the same Short range on read.
    ''' </summary>
    Public Property Holiday() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Holiday
            Holiday = mvarHoliday
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Holiday = 5
            mvarHoliday = Value
        End Set
    End Property


    Public Property TimeSting() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.TimeSting
            TimeSting = mvarTimeSting
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.TimeSting = 5
            mvarTimeSting = Value
        End Set
    End Property


    ''' <summary>
    ''' Long field behind an Integer property. Values beyond the Integer range throw on read.
    ''' </summary>
    Public Property ClearingZone() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ClearingZone
            ClearingZone = mvarClearingZone
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ClearingZone = 5
            mvarClearingZone = Value
        End Set
    End Property


    ''' <summary>
    ''' Object property with no type check. Nothing, a string or a date all pass through unchanged,
    ''' so convert before use.
    ''' </summary>
    Public Property WorkingDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.WorkingDate
            WorkingDate = mvarWorkingDate
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.WorkingDate = 5
            mvarWorkingDate = Value
        End Set
    End Property


    ''' <summary>
    ''' Object property with no type check. It may be Nothing, so test before converting to Date.
    ''' </summary>
    Public Property LastTrnDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.LastTrnDate
            LastTrnDate = mvarLastTrnDate
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LastTrnDate = 5
            mvarLastTrnDate = Value
        End Set
    End Property


    ''' <summary>
    ''' Integer field behind a Short property, with the same Short range on read.
    ''' </summary>
    Public Property SystemLock() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.SystemLock
            SystemLock = mvarSystemLock
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.SystemLock = 5
            mvarSystemLock = Value
        End Set
    End Property


    ''' <summary>
    ''' Integer field behind a Short property, so more than 32,767 cannot be read back.
    ''' </summary>
    Public Property Terminals() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Terminals
            Terminals = mvarTerminals
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Terminals = 5
            mvarTerminals = Value
        End Set
    End Property


    ''' <summary>
    ''' Long field behind an Integer property. A voucher number above 2,147,483,647 throws on read.
    ''' </summary>
    Public Property VoucherNumber() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.VoucherNumber
            VoucherNumber = mvarVoucherNumber
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.VoucherNumber = 5
            mvarVoucherNumber = Value
        End Set
    End Property


    Public Property MaxSlipWithdraw() As Decimal
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.MaxSlipWithdraw
            MaxSlipWithdraw = mvarMaxSlipWithdraw
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.MaxSlipWithdraw = 5
            mvarMaxSlipWithdraw = Value
        End Set
    End Property


    ''' <summary>
    ''' Integer field behind a Short property, so a stock above 32,767 cannot be read back.
    ''' </summary>
    Public Property ChequeBookStock() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ChequeBookStock
            ChequeBookStock = mvarChequeBookStock
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ChequeBookStock = 5
            mvarChequeBookStock = Value
        End Set
    End Property


    ''' <summary>
    ''' Long field behind an Integer property. Values beyond the Integer range throw on read.
    ''' </summary>
    Public Property NomineeNo() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.NomineeNo
            NomineeNo = mvarNomineeNo
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.NomineeNo = 5
            mvarNomineeNo = Value
        End Set
    End Property


    Public Property GLAcForHoFloppy() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.GLAcForHoFloppy
            GLAcForHoFloppy = mvarGLAcForHoFloppy
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.GLAcForHoFloppy = 5
            mvarGLAcForHoFloppy = Value
        End Set
    End Property


    Public Property CodeForHoFloppy() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CodeForHoFloppy
            CodeForHoFloppy = mvarCodeForHoFloppy
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CodeForHoFloppy = 5
            mvarCodeForHoFloppy = Value
        End Set
    End Property


    Public Property CashierWindowOption() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CashierWindowOption
            CashierWindowOption = mvarCashierWindowOption
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CashierWindowOption = 5
            mvarCashierWindowOption = Value
        End Set
    End Property


    Public Property BalanceTransferHO() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.BalanceTransferHO
            BalanceTransferHO = mvarBalanceTransferHO
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.BalanceTransferHO = 5
            mvarBalanceTransferHO = Value
        End Set
    End Property


    Public Property Ind7IntPrintingFormat() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Ind7IntPrintingFormat
            Ind7IntPrintingFormat = mvarInd7IntPrintingFormat
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Ind7IntPrintingFormat = 5
            mvarInd7IntPrintingFormat = Value
        End Set
    End Property


    Public Property PassBookPrintingFormat() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.PassBookPrintingFormat
            PassBookPrintingFormat = mvarPassBookPrintingFormat
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.PassBookPrintingFormat = 5
            mvarPassBookPrintingFormat = Value
        End Set
    End Property


    Public Property MislaForFriday() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.MislaForFriday
            MislaForFriday = mvarMislaForFriday
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.MislaForFriday = 5
            mvarMislaForFriday = Value
        End Set
    End Property


    Public Property TellerLimit() As Decimal
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.TellerLimit
            TellerLimit = mvarTellerLimit
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.TellerLimit = 5
            mvarTellerLimit = Value
        End Set
    End Property


    Public Property MISBranchCode() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.MISBranchCode
            MISBranchCode = mvarMISBranchCode
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.MISBranchCode = 5
            mvarMISBranchCode = Value
        End Set
    End Property


    Public Property MaintainanceMode() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.MaintainanceMode
            MaintainanceMode = mvarMaintainanceMode
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.MaintainanceMode = 5
            mvarMaintainanceMode = Value
        End Set
    End Property


    ''' <summary>
    ''' Byte property, range 0 to 255. Larger assignments throw OverflowException.
    ''' </summary>
    Public Property AllowDueDateChange() As Byte
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.AllowDueDateChange
            AllowDueDateChange = mvarAllowDueDateChange
        End Get
        Set(ByVal Value As Byte)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AllowDueDateChange = 5
            mvarAllowDueDateChange = Value
        End Set
    End Property


    Public Property BrWiseClgApplicable() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.BrWiseClgApplicable
            BrWiseClgApplicable = mvarBrWiseClgApplicable
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.BrWiseClgApplicable = 5
            mvarBrWiseClgApplicable = Value
        End Set
    End Property


    Public Property BankCodeDuringClg() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.BankCodeDuringClg
            BankCodeDuringClg = mvarBankCodeDuringClg
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.BankCodeDuringClg = 5
            mvarBankCodeDuringClg = Value
        End Set
    End Property


    Public Property SingleChqSlipTotalEntry() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.SingleChqSlipTotalEntry
            SingleChqSlipTotalEntry = mvarSingleChqSlipTotalEntry
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.SingleChqSlipTotalEntry = 5
            mvarSingleChqSlipTotalEntry = Value
        End Set
    End Property


    Public Property InwardClgWithChqNo() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.InwardClgWithChqNo
            InwardClgWithChqNo = mvarInwardClgWithChqNo
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.InwardClgWithChqNo = 5
            mvarInwardClgWithChqNo = Value
        End Set
    End Property


    Public Property FloppyForOutwardClg() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.FloppyForOutwardClg
            FloppyForOutwardClg = mvarFloppyForOutWardClg
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.FloppyForOutwardClg = 5
            mvarFloppyForOutWardClg = Value
        End Set
    End Property


    Public Property ClgFloppyBrCode() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ClgFloppyBrCode
            ClgFloppyBrCode = mvarClgFloppyBrCode
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ClgFloppyBrCode = 5
            mvarClgFloppyBrCode = Value
        End Set
    End Property


    ''' <summary>
    ''' Long field behind an Integer property. Values beyond the Integer range throw on read.
    ''' </summary>
    Public Property HomeClgHODrSchdNo() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.HomeClgHODrSchdNo
            HomeClgHODrSchdNo = mvarHomeClgHODrSchdNo
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.HomeClgHODrSchdNo = 5
            mvarHomeClgHODrSchdNo = Value
        End Set
    End Property


    Public Property LocalClgSchFormat() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.LocalClgSchFormat
            LocalClgSchFormat = mvarLocalClgSchFormat
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LocalClgSchFormat = 5
            mvarLocalClgSchFormat = Value
        End Set
    End Property


    Public Property HomeClgSchFormat() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.HomeClgSchFormat
            HomeClgSchFormat = mvarHomeClgSchFormat
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.HomeClgSchFormat = 5
            mvarHomeClgSchFormat = Value
        End Set
    End Property


    ''' <summary>
    ''' Object property with no type check. It may hold Nothing, so convert before date arithmetic.
    ''' </summary>
    Public Property ClgPresentationDt() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ClgPresentationDt
            ClgPresentationDt = mvarClgPresentationDt
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ClgPresentationDt = 5
            mvarClgPresentationDt = Value
        End Set
    End Property


    Public Property SameDayClgPosting() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.SameDayClgPosting
            SameDayClgPosting = mvarSameDayClgPosting
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.SameDayClgPosting = 5
            mvarSameDayClgPosting = Value
        End Set
    End Property


    Public Property ClgPosting() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ClgPosting
            ClgPosting = mvarClgPosting
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ClgPosting = 5
            mvarClgPosting = Value
        End Set
    End Property


    Public Property MICRFloppyBankCode() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.MICRFloppyBankCode
            MICRFloppyBankCode = mvarMICRFloppyBankCode
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.MICRFloppyBankCode = 5
            mvarMICRFloppyBankCode = Value
        End Set
    End Property


    Public Property TransactionInLot() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.TransactionInLot
            TransactionInLot = mvarTransactionInLot
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.TransactionInLot = 5
            mvarTransactionInLot = Value
        End Set
    End Property


    Public Property FloppyForInwardClg() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.FloppyForInwardClg
            FloppyForInwardClg = mvarFloppyForInwardClg
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.FloppyForInwardClg = 5
            mvarFloppyForInwardClg = Value
        End Set
    End Property


    Public Property OutWdHomeClgSubTrCode() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.OutWdHomeClgSubTrCode
            OutWdHomeClgSubTrCode = mvarOutWdHomeClgSubTrCode
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.OutWdHomeClgSubTrCode = 5
            mvarOutWdHomeClgSubTrCode = Value
        End Set
    End Property


    Public Property OutWdHomeClgBrCode() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.OutWdHomeClgBrCode
            OutWdHomeClgBrCode = mvarOutWdHomeClgBrCode
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.OutWdHomeClgBrCode = 5
            mvarOutWdHomeClgBrCode = Value
        End Set
    End Property


    Public Property ClgApplNoForHVClg() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ClgApplNoForHVClg
            ClgApplNoForHVClg = mvarClgApplNoForHVClg
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ClgApplNoForHVClg = 5
            mvarClgApplNoForHVClg = Value
        End Set
    End Property


    Public Property HighValueClgAmount() As Decimal
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.HighValueClgAmount
            HighValueClgAmount = mvarHighValueClgAmount
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.HighValueClgAmount = 5
            mvarHighValueClgAmount = Value
        End Set
    End Property


    Public Property OutWdClgRecordAppend() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.OutWdClgRecordAppend
            OutWdClgRecordAppend = mvarOutWdClgRecordAppend
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.OutWdClgRecordAppend = 5
            mvarOutWdClgRecordAppend = Value
        End Set
    End Property


    Public Property NotAvailLocalClearing() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.NotAvailLocalClearing
            NotAvailLocalClearing = mvarNotAvailLocalClearing
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.NotAvailLocalClearing = 5
            mvarNotAvailLocalClearing = Value
        End Set
    End Property


    Public Property RTGSType() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.RTGSType
            RTGSType = mvarRTGSType
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.RTGSType = 5
            mvarRTGSType = Value
        End Set
    End Property


    ''' <summary>
    ''' Object property with no type check. It may hold Nothing, so test before comparing with a
    ''' date.
    ''' </summary>
    Public Property ClassIIIExpDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ClassIIIExpDate
            ClassIIIExpDate = mvarClassIIIExpDate
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ClassIIIExpDate = 5
            mvarClassIIIExpDate = Value
        End Set
    End Property


    Public Property BICCode() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.BICCode
            BICCode = mvarBICCode
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.BICCode = 5
            mvarBICCode = Value
        End Set
    End Property


    Public Property SelfBankClg() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.SelfBankClg
            SelfBankClg = mvarSelfBankClg
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.SelfBankClg = 5
            mvarSelfBankClg = Value
        End Set
    End Property


    Public Property SelfBranchClg() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.SelfBranchClg
            SelfBranchClg = mvarSelfBranchClg
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.SelfBranchClg = 5
            mvarSelfBranchClg = Value
        End Set
    End Property


    Public Property MICR() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.MICR
            MICR = mvarMICR
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.MICR = 5
            mvarMICR = Value
        End Set
    End Property


    Public Property CrClgChqRetPercentage() As Decimal
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CrClgChqRetPercentage
            CrClgChqRetPercentage = mvarCrClgChqRetPercentage
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CrClgChqRetPercentage = 5
            mvarCrClgChqRetPercentage = Value
        End Set
    End Property


    Public Property CrClgChqRetMinAmt() As Decimal
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CrClgChqRetMinAmt
            CrClgChqRetMinAmt = mvarCrClgChqRetMinAmt
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CrClgChqRetMinAmt = 5
            mvarCrClgChqRetMinAmt = Value
        End Set
    End Property


    Public Property CrClgChqRetMaxAmt() As Decimal
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CrClgChqRetMaxAmt
            CrClgChqRetMaxAmt = mvarCrClgChqRetMaxAmt
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CrClgChqRetMaxAmt = 5
            mvarCrClgChqRetMaxAmt = Value
        End Set
    End Property


    ''' <summary>
    ''' Stored as Double. Whole numbers stay exact only up to 9,007,199,254,740,992, so beyond that
    ''' incrementing by 1 may not change the value.
    ''' </summary>
    Public Property LastRemitTransNo() As Double
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.LastRemitTransNo
            LastRemitTransNo = mvarLastRemitTransNo
        End Get
        Set(ByVal Value As Double)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LastRemitTransNo = 5
            mvarLastRemitTransNo = Value
        End Set
    End Property


    ''' <summary>
    ''' Any integer of the enum's underlying type is accepted, whether or not BranchTypeEnum names
    ''' it.
    ''' </summary>
    Public Property BrType() As BranchTypeEnum
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.BrType
            BrType = mvarBrType
        End Get
        Set(ByVal Value As BranchTypeEnum)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.BrType = 5
            mvarBrType = Value
        End Set
    End Property


    Public Property CoreBankingStatus() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CoreBankingStatus
            CoreBankingStatus = mvarCoreBankingStatus
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CoreBankingStatus = 5
            mvarCoreBankingStatus = Value
        End Set
    End Property


    Public Property CurrencyCode() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CurrencyCode
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CurrencyCode = 5
            mvarCurrencyCode = Value
        End Set
    End Property


    ''' <summary>
    ''' Any integer of the enum's underlying type is accepted, whether or not WanConnectionEnum
    ''' names it.
    ''' </summary>
    Public Property WANConnected() As WanConnectionEnum
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.WANConnected
            WANConnected = mvarWANConnected
        End Get
        Set(ByVal Value As WanConnectionEnum)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.WANConnected = 5
            mvarWANConnected = Value
        End Set
    End Property


    Public Property BrServerStatus() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.BrServerStatus
            BrServerStatus = mvarBrServerStatus
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.BrServerStatus = 5
            mvarBrServerStatus = Value
        End Set
    End Property


    Public Property RouterIP() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.RouterIP
            RouterIP = mvarRouterIP
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.RouterIP = 5
            mvarRouterIP = Value
        End Set
    End Property


    ''' <summary>
    ''' Any integer of the enum's underlying type is accepted, whether or not BranchStatusEnum names
    ''' it.
    ''' </summary>
    Public Property HODesignatedStatus() As BranchStatusEnum
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.HODesignatedStatus
            HODesignatedStatus = mvarHODesignatedStatus
        End Get
        Set(ByVal Value As BranchStatusEnum)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.HODesignatedStatus = 5
            mvarHODesignatedStatus = Value
        End Set
    End Property


    Public Property CanExecuteDayEnd() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CanExecuteDayEnd
            CanExecuteDayEnd = mvarCanExecuteDayEnd
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CanExecuteDayEnd = 5
            mvarCanExecuteDayEnd = Value
        End Set
    End Property


    ''' <summary>
    ''' Long field behind an Integer property. Values beyond the Integer range throw on read.
    ''' </summary>
    Public Property ParentBranch() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ParentBranch
            ParentBranch = mvarParentBranch
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ParentBranch = 5
            mvarParentBranch = Value
        End Set
    End Property


    Public Property CanIssueDD() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CanIssueDD
            CanIssueDD = mvarCanIssueDD
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CanIssueDD = 5
            mvarCanIssueDD = Value
        End Set
    End Property


    Public Property DDCanBeIssueOn() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.DDCanBeIssueOn
            DDCanBeIssueOn = mvarDDCanBeIssueOn
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.DDCanBeIssueOn = 5
            mvarDDCanBeIssueOn = Value
        End Set
    End Property


    Public Property HaveOnSiteATM() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.HaveOnSiteATM
            HaveOnSiteATM = mvarHaveOnSiteATM
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.HaveOnSiteATM = 5
            mvarHaveOnSiteATM = Value
        End Set
    End Property


    Public Property CanIssuePO() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CanIssuePO
            CanIssuePO = mvarCanIssuePO
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CanIssuePO = 5
            mvarCanIssuePO = Value
        End Set
    End Property


    Public Property POCanBeIssueOn() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.POCanBeIssueOn
            POCanBeIssueOn = mvarPOCanBeIssueOn
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.POCanBeIssueOn = 5
            mvarPOCanBeIssueOn = Value
        End Set
    End Property


    ''' <summary>
    ''' Byte property, range 0 to 255. Larger assignments throw OverflowException.
    ''' </summary>
    Public Property IsVATApplicable() As Byte
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.IsVATApplicable
            IsVATApplicable = mvarIsVATApplicable
        End Get
        Set(ByVal Value As Byte)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.IsVATApplicable = 5
            mvarIsVATApplicable = Value
        End Set
    End Property


    ''' <summary>
    ''' Any integer of the enum's underlying type is accepted, whether or not PostingStatusEnum
    ''' names it.
    ''' </summary>
    Public Property AllowPostingAtHO() As PostingStatusEnum
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.AllowPostingAtHO
            AllowPostingAtHO = mvarAllowPostingAtHO
        End Get
        Set(ByVal Value As PostingStatusEnum)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AllowPostingAtHO = 5
            mvarAllowPostingAtHO = Value
        End Set
    End Property


    ''' <summary>
    ''' Any integer of the enum's underlying type is accepted, whether or not PostingStatusEnum
    ''' names it.
    ''' </summary>
    Public Property AllowPostingAtBranch() As PostingStatusEnum
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.AllowPostingAtBranch
            AllowPostingAtBranch = mvarAllowPostingAtBranch
        End Get
        Set(ByVal Value As PostingStatusEnum)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AllowPostingAtBranch = 5
            mvarAllowPostingAtBranch = Value
        End Set
    End Property


    ''' <summary>
    ''' Integer field behind a Short property, with the same Short range on read.
    ''' </summary>
    Public Property NumberofChqsInOnePage() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.NumberofChqsInOnePage
            NumberofChqsInOnePage = mvarNumberofChqsInOnePage
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.NumberofChqsInOnePage = 5
            mvarNumberofChqsInOnePage = Value
        End Set
    End Property


    Public Property DBBackupPath() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.DBBackupPath
            DBBackupPath = mvarDBBackupPath

        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.DBBackupPath = 5
            mvarDBBackupPath = Value

        End Set
    End Property

    Public Property BSRCode() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.BSRCode
            BSRCode = mvarBSRCode
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.BSRCode = 5
            mvarBSRCode = Value
        End Set
    End Property

    Public Property FIUCode() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.FIUCode
            FIUCode = mvarFIUCode
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.FIUCode = 5
            mvarFIUCode = Value
        End Set
    End Property

    Public Property CurrencyWiseAutho() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.CurrencyWiseAutho
            CurrencyWiseAutho = mvarCurrencyWiseAutho
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.CurrencyWiseAutho = 5
            mvarCurrencyWiseAutho = Value
        End Set
    End Property

    Public Property UserDeptWiseAutho() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.UserDeptWiseAutho
            UserDeptWiseAutho = mvarUserDeptWiseAutho
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.UserDeptWiseAutho = 5
            mvarUserDeptWiseAutho = Value
        End Set
    End Property

    Public Property InstrDetEntByTeller() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.InstrDetEntByTeller
            InstrDetEntByTeller = mvarInstrDetEntByTeller
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.InstrDetEntByTeller = 5
            mvarInstrDetEntByTeller = Value
        End Set
    End Property

    ''' <summary>
    ''' Until assigned this is 01/01/0001, which compares earlier than any real tally date.
    ''' </summary>
    Public Property LastDenoTallyDate() As Date
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.LastDenoTallyDate
            LastDenoTallyDate = mvarLastDenoTallyDate
        End Get
        Set(ByVal Value As Date)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LastDenoTallyDate = 5
            mvarLastDenoTallyDate = Value
        End Set
    End Property

    Public Property LastChqNo() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.LastChqNo
            LastChqNo = mvarLastChqNo
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LastChqNo = 5
            mvarLastChqNo = Value
        End Set
    End Property

    Public Property ServiceBranchCode() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ServiceBranchCode
            ServiceBranchCode = mvarServiceBranchCode
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ServiceBranchCode = 5
            mvarServiceBranchCode = Value
        End Set
    End Property

    Public Property MasCode() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.MasCode
            MasCode = mvarMasCode
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.MasCode = 5
            mvarMasCode = Value
        End Set
    End Property

    Public Property KeyNo() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.KeyNo
            KeyNo = mvarKeyNo
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.KeyNo = 5
            mvarKeyNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Shares storage with the public field mvarDualAuthoBrCode, so a write through either is seen
    ''' by both.
    ''' </summary>
    Public Property DualAuthoBrCode() As Integer
        Get
            DualAuthoBrCode = mvarDualAuthoBrCode
        End Get
        Set(ByVal value As Integer)
            mvarDualAuthoBrCode = value
        End Set
    End Property

    Public Property SMSReqCodeList() As String
        Get
            SMSReqCodeList = mvarSMSReqCodeList
        End Get
        Set(ByVal value As String)
            mvarSMSReqCodeList = value
        End Set
    End Property

    Public Property SMSRespAddress() As String
        Get
            SMSRespAddress = mvarSMSRespAddress
        End Get
        Set(ByVal value As String)
            mvarSMSRespAddress = value
        End Set
    End Property

    ''' <summary>
    ''' A DateTime that defaults to 01/01/0001 00:00 until assigned, so a time-of-day check against
    ''' it sees midnight.
    ''' </summary>
    Public Property ClosingTime() As DateTime
        Get
            ClosingTime = mvarClosingTime
        End Get
        Set(ByVal value As DateTime)
            mvarClosingTime = value
        End Set
    End Property

    Public Property MICRForDisp() As String
        Get
            MICRForDisp = mvarMICRForDisp
        End Get
        Set(ByVal value As String)
            mvarMICRForDisp = value
        End Set
    End Property

    ''' <summary>
    ''' Byte property, range 0 to 255, sharing storage with the public field mvarNodalBrType.
    ''' </summary>
    Public Property NodalBrType() As Byte
        Get
            NodalBrType = mvarNodalBrType
        End Get
        Set(ByVal value As Byte)
            mvarNodalBrType = value
        End Set
    End Property

    ''' <summary>
    ''' Shares storage with the public field mvarNodalBrParentcode, so a write through either is
    ''' seen by both.
    ''' </summary>
    Public Property NodalBrParentcode() As Integer
        Get
            NodalBrParentcode = mvarNodalBrParentcode
        End Get
        Set(ByVal value As Integer)
            mvarNodalBrParentcode = value
        End Set
    End Property

    Public Property AuditFreq() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.AuditFreq
            AuditFreq = mvarAuditFreq
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.AuditFreq = 5
            mvarAuditFreq = Value
        End Set
    End Property

    ''' <summary>
    ''' Until assigned this is 01/01/0001, so any interval measured from it spans the whole
    ''' calendar.
    ''' </summary>
    Public Property LastAuditDate() As Date
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.LastAuditDate
            LastAuditDate = mvarLastAuditDate
        End Get
        Set(ByVal Value As Date)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.LastAuditDate = 5
            mvarLastAuditDate = Value
        End Set
    End Property

    Public Property ListerId() As Short
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.ListerId
            ListerId = mvarListerId
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.ListerId = 5
            mvarListerId = Value
        End Set
    End Property

    Public Property FPDBId() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.FPDBId
            FPDBId = mvarFPDBId
        End Get

        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.FPDBId = 5
            mvarFPDBId = Value
        End Set
    End Property

    Public Property MaxTransferBatchTrn() As Integer
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.MaxTransferBatchTrn
            MaxTransferBatchTrn = mvarMaxTransferBatchTrn
        End Get

        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.MaxTransferBatchTrn = 5
            mvarMaxTransferBatchTrn = Value
        End Set
    End Property

    ''' <summary>
    ''' Loads the branch through the data layer's GetRecordNew and returns True only when at least
    ''' one row comes back and FillProperties has run. On zero rows it returns False and leaves
    ''' every property as it was, so after an earlier successful load the object still shows that
    ''' earlier branch's values.
    ''' </summary>
    Public Function GetRecordNew(ByVal BranchCode As Integer) As Boolean
        Try
            Dim cData As New dBranchMaster
            ' rsMain is replaced before the row check, even by an empty table. If the data-layer
            ' call throws, the previous table stays in place. If it returns Nothing, the Rows
            ' check below throws NullReferenceException, which goes through the Catch.
            rsMain = cData.GetRecordNew(BranchCode, Nothing)
            ' This guard keeps FillProperties from running on an empty table.
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                ' The function result defaults to False, and this is the only place it is set to
                ' True.
                GetRecordNew = True
            End If

            Exit Function
        Catch ex As Exception

            ' Every exception, including one raised inside FillProperties, is handed to LANVOVEXError
            ' with the method name and g_modName, and the result is thrown. On failure the caller
            ' gets an exception, never a False return.
            Throw LANVOVEXError(ex, "GetRecordNew", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Same contract as GetRecordNew, except that rows come from the data layer's GetRecord. Any
    ''' difference in which rows or columns come back lies in that call.
    ''' </summary>
    Public Function GetRecord(ByVal BranchCode As Integer) As Boolean
        Try
            Dim cData As New dBranchMaster
            ' rsMain is replaced before the row check. A Nothing result makes the Rows check
            ' throw, and that exception is routed through the Catch below.
            rsMain = cData.GetRecord(BranchCode, Nothing)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If

            Exit Function
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function


    
End Class
