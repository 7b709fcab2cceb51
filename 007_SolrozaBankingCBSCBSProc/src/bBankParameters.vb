' Carries bank-wide configuration as plain data. Each private mvar field is paired with a public
' read/write property: the getter returns the field, and the setter stores the incoming value as
' given, with no checks and no effect on other members. The one exception is the Short-to-Byte
' narrowing noted at PLRAutoPick. Values pass in one step from whichever caller sets them to
' whichever caller reads them, and the instance itself is the only shared state. No call order is
' required, and a property read before it is set yields its type's default: Nothing for Object and
' String, zero for numbers. A few public fields for batch, correction, add/edit mode and error
' text sit beside the properties, along with a DataTable created with each instance.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports iCBSBusiness
Imports iCBSBusiness.Common

Partial Public Class bBankParameters
    Inherits BusinessCommon
    Implements IDisposable
    ''' <summary>
    ''' The period-end dates are typed Object, and because Option Strict is Off a caller can store a
    ''' Date, a String or DBNull.Value here. The property hands back whatever was stored, so any
    ''' date comparison or arithmetic is late-bound at the reader and fails at run time if the value
    ''' cannot convert. Left unset, each reads as Nothing.
    ''' </summary>
    Private mvarYearEndDate As Object
    Private mvarQuarterEndingDate As Object
    Private mvarHalfYearEndingDate As Object
    ''' <summary>
    ''' Account numbers are held as Double. Whole numbers up to 2^53 (9,007,199,254,740,992)
    ''' round-trip exactly, but a larger one such as 9,007,199,254,740,993 reads back as
    ''' 9,007,199,254,740,992.
    ''' </summary>
    Private mvarSIChgRecAcno As Double
    ''' <summary>
    ''' The five Chqpg values are independent Short fields with no link to each other or to the
    ''' ChqpgList string declared further down, so setting one never updates the others.
    ''' </summary>
    Private mvarChqpg1 As Short
    Private mvarChqpg2 As Short
    Private mvarChqpg3 As Short
    Private mvarChqpg4 As Short
    Private mvarChqpg5 As Short
    ''' <summary>
    ''' Most switch-like settings are Short, with a range of -32768 to 32767. Nothing here restricts
    ''' them to 0 and 1, and any Short the caller stores is returned unchanged.
    ''' </summary>
    Private mvarDrBalanceTransferToGL As Short
    Private mvarLapseBCTransferToHO As Short
    Private mvarNoOfDayForFdToSbTransfer As Short
    Private mvarLastBalTransferDate As Object
    Private mvarNextBalTransferDate As Object
    Private mvarIBRPrinting As Short
    Private mvarScheduleAsperTable As Short
    Private mvarIBITAsperTable As Short
    Private mvarGenerateCOTTrn As Short
    ''' <summary>
    ''' Money amounts and limits use Decimal, which keeps base-ten fractions exact, so 0.10 plus
    ''' 0.20 compares equal to 0.30, unlike the Double account numbers.
    ''' </summary>
    Private mvarSIMinimumCharges As Decimal
    ''' <summary>
    ''' The clearing-related general ledger account numbers below are separate Double fields, and
    ''' each stays at 0 until a caller assigns it.
    ''' </summary>
    Private mvarinwardclgretglac As Double
    Private mvarbillsrecvglac As Double
    Private mvarclearingtype1glaccount As Double
    Private mvarclearingtype2glaccount As Double
    Private mvarclearingtype3glaccount As Double
    Private mvarclearingtype4glaccount As Double
    Private mvarclearingtype5glaccount As Double
    Private mvarclearingtype6glaccount As Double
    Private mvarhomeclgglaccount As Double
    Private mvarReturnChgPLAccount As Double
    Private mvarHOGLAc As Double
    ''' <summary>
    ''' TotalLimitForSanction is Decimal like the other amounts. Comparing it with MaximumLimite,
    ''' which is a Double, needs a type conversion on the caller's side.
    ''' </summary>
    Private mvarTotalLimitForSanction As Decimal
    Private mvarFDStockInventoryInd As Short
    ''' <summary>
    ''' String settings start as Nothing, so a reader that calls a member such as Length on an unset
    ''' value gets a NullReferenceException.
    ''' </summary>
    Private mvarLoanRepPattern As String
    ''' <summary>
    ''' WorkingDate uses the same Object typing as the period-end dates, so it accepts any value and
    ''' returns exactly what was stored.
    ''' </summary>
    Private mvarWorkingDate As Object
    Private mvarTDCashLimit As Decimal
    ''' <summary>
    ''' PenalCapRate is a Single with about seven significant digits: 12.5 is stored exactly, while
    ''' 0.1 widened to Double reads as 0.100000001490116.
    ''' </summary>
    Private mvarPenalCapRate As Single
    Private mvarSystemLock As Short
    Private mvarSeniorCitizenAge As Short
    Private mvarMutipleCreditGLAcForClg As Double
    Private mvarPANCashAmount As Decimal
    Private mvarPANNoRequired As Short
    ''' <summary>
    ''' This field is a Byte although its property is declared Short; see PLRAutoPick for how values
    ''' cross that boundary.
    ''' </summary>
    Private mvarPLRAutoPick As Byte
    Private mvarABBGLAccountNumber As Double
    Private mvarDBBackupPath As String
    Private mvarPLInitYearEndGLAcno As Double
    Private mvarDraftInitYearEndGLAcno As Double
    Private mvarBaseCurrency As String
    Private mvarTellerGLAcEntryReqd As Short
    Private mvarCustGuaranteeLineReqd As Short
    ''' <summary>
    ''' Integer settings range from -2,147,483,648 to 2,147,483,647 and default to 0.
    ''' </summary>
    Private mvarEbankingPinDuration As Integer
    Private mvarCustomerKYC As Short
    Private mvarShowSecondDate As Short
    Private mvarCustAditionalInfo As Short
    Private mvarCustAuthoNotReq As Short
    Private mvarSIPriority As String
    Private mvarIsTransactionImageRequired As Short
    Private mvarBrReqdForHOChqStkIssue As Short
    Private mvarBankNature As Short
    ''' <summary>
    ''' From here on many switches are Byte, limited to 0 to 255. Passing 256 or -1 from a wider
    ''' type raises OverflowException during the implicit conversion, before the setter runs.
    ''' </summary>
    Private mvarCustCrLine As Byte
    Private mvarOnlineVoucherPrint As Byte
    Private mvarDPChkRenewal As Byte
    Private mvarECSMandateReq As Byte
    Private mvarAllowTrnWithoutChqNo As Short
    Private mvarTellerLimitmaintenance As Byte
    Private mvarEmptyCashier As Byte
    Private mvarVaultMaintenanceReqd As Byte
    Private mvarUserMaxLoginAttempts As Short
    Private mvarOtherDepInTDCashLimit As Byte
    Private mvarShowPLInTrialbalance As Byte
    Private mvarNPAOnline As Byte
    Private mvarInwClgMultipleAcInvalid As Byte
    Private mvarAllowCashDepCharge As Byte
    Private mvarExcludeChgVchForMinBalChg As Byte
    Private mvarMinBalChgOnDebitOnly As Byte
    Private mvarMinBalOnDayBegin As Byte
    Private mvarSIExecuteOn As Byte
    ''' <summary>
    ''' LimitGracePeriod is an Integer with no bound applied, so negative values are stored as
    ''' given.
    ''' </summary>
    Private mvarLimitGracePeriod As Integer
    Private mvarUseReportServer As Short
    Private mvarNotDispIntProVch As Short
    Private mvarUseMobileServer As Short
    Private mvarAllowInCompleteTrfBatch As Short
    Private mvarCalcNPAAcTypeWise As Byte
    Private mvarDoNotReverseDeletedChqBook As Short
    Private mvarCrPatternCompWithCust As Short
    Private mvarRTGSInterfaceBranch As Integer
    ''' <summary>
    ''' The maximum limit and the two share percentages are Double and carry binary rounding on
    ''' fractions such as 0.1. Converting one to Decimal for comparison with an amount throws
    ''' OverflowException for values beyond Decimal's range.
    ''' </summary>
    Private mvarMaxLimite As Double
    Private mvarPerShareSecure As Double
    Private mvarPerShareUnSecure As Double
    Private mvarAcTypeWisechg As Short
    Private mvarChequeAlphaRequired As Short
    Private mvarDormantNotAllowed As Short
    Private mvarCustDocumentCheck As Short

    ''' <summary>
    ''' iBatchID, LastCorrectionOpr and CorrectedNode are public fields rather than properties, so
    ''' callers read and write them directly with no accessor in between. All three start at 0.
    ''' </summary>
    Public iBatchID As Integer
    ''' <summary>
    ''' bDataChanged is private and starts False. None of the property setters here assign it, so
    ''' setting a property does not change this flag.
    ''' </summary>
    Private bDataChanged As Boolean
    Public LastCorrectionOpr As Integer
    Public CorrectedNode As Integer
    Private mvarNPAIntvoucherNotReq As Byte
    Private mvarNotDispLimitExp As Byte
    ''' <summary>
    ''' The New clause gives every instance its own empty DataTable, so rsMain is never Nothing and
    ''' has no columns or rows until something fills it.
    ''' </summary>
    Private rsMain As New DataTable
    Private disposed As Boolean = False
    ''' <summary>
    ''' Being Const, g_modName is fixed at compile time, shared by every instance and holds the
    ''' class's fully qualified name.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bBankParameters"
    ''' <summary>
    ''' The treasury, forex, CAMS and insurance settings each come as a pair of Shorts, an
    ''' applicability value and a lock value. The CAMS and insurance pairs are declared near the end
    ''' of the class.
    ''' </summary>
    Private mvarTreasuryDayEndApplicable As Short
    Private mvarTreasurySystemLock As Short
    Private mvarForexDayEndApplicable As Short
    Private mvarForexSystemLock As Short
    Private mvarECSFromServiceBr As Short
    ''' <summary>
    ''' ISMASLive is a Byte switch, so it accepts 0 to 255 and returns exactly the value stored.
    ''' </summary>
    Private mvarISMASLive As Byte
    Private mvarSigWithCust As Short
    ''' <summary>
    ''' photosignsizelmt is an Integer with no bound applied, and 0 is both its default and a
    ''' storable value.
    ''' </summary>
    Private mvarphotosignsizelmt As Integer
    Private mvarValidateBlackListedCust As Short
    Private mvarGLPLCashTranDivertReq As Short
    Private mvarScheduleNoAsPerMaster As Short
    ''' <summary>
    ''' AddEdit is a public field of the AcAddEditEnum type. Until assigned, it holds the enum value
    ''' 0, whether or not a named member has that value.
    ''' </summary>
    Public AddEdit As Solroza.Banking.CBS.Enums.EnumClass.AcAddEditEnum
    Private mvardirectAcOpen As Short
    Private mvarNotUpdMinBalOnChqIss As Short
    Private mvarCheckBalanceForPendingChrg As Short
    Private mvarAckForTelToTelTrf As Short
    ''' <summary>
    ''' The DualAutho flags are Byte, while neighbouring flags such as AckForTelToTelTrf are Short,
    ''' so a value of 300 fits the latter but overflows the former.
    ''' </summary>
    Private mvarDualAuthoReq As Byte
    Private mvarALLOWSBForRDPost As Short
    Private mvarDualAuthoReqFORGLPLTRF As Byte
    Private mvarStaticTerminals As Short
    Private mvarchqValidPeriod As Short
    Private mvarUserDisabPeriod As Short
    Private mvarIsAMLOnline As Short

    ''' <summary>
    ''' Each getter assigns to the property's own name, which in VB sets the return value. The
    ''' getter then reaches End Get and returns it, so reading never alters the stored field.
    ''' </summary>
    Public Property YearEndDate() As Object
        Get
            YearEndDate = mvarYearEndDate
        End Get
        Set(ByVal value As Object)
            mvarYearEndDate = value
        End Set
    End Property


    ''' <summary>
    ''' QuarterEndingDate and HalfYearEndingDate are independent of YearEndDate; storing one never
    ''' derives or checks the others.
    ''' </summary>
    Public Property QuarterEndingDate() As Object
        Get
            QuarterEndingDate = mvarQuarterEndingDate
        End Get
        Set(ByVal Value As Object)
            mvarQuarterEndingDate = Value
        End Set
    End Property


    Public Property HalfYearEndingDate() As Object
        Get
            HalfYearEndingDate = mvarHalfYearEndingDate
        End Get
        Set(ByVal Value As Object)
            mvarHalfYearEndingDate = Value
        End Set
    End Property


    ''' <summary>
    ''' SIChgRecAcno defaults to 0, and 0 is also a value a caller can store, so a reader cannot
    ''' tell an unset account number from one explicitly set to zero.
    ''' </summary>
    Public Property SIChgRecAcno() As Double
        Get
            SIChgRecAcno = mvarSIChgRecAcno
        End Get
        Set(ByVal Value As Double)
            mvarSIChgRecAcno = Value
        End Set
    End Property


    ''' <summary>
    ''' Chqpg1 through Chqpg5 are read and written one at a time. For example, setting Chqpg3 to 25
    ''' leaves Chqpg1, Chqpg2, Chqpg4 and Chqpg5 at their previous values.
    ''' </summary>
    Public Property Chqpg1() As Short
        Get
            Chqpg1 = mvarChqpg1
        End Get
        Set(ByVal Value As Short)
            mvarChqpg1 = Value
        End Set
    End Property


    Public Property Chqpg2() As Short
        Get
            Chqpg2 = mvarChqpg2
        End Get
        Set(ByVal Value As Short)
            mvarChqpg2 = Value
        End Set
    End Property


    Public Property Chqpg3() As Short
        Get
            Chqpg3 = mvarChqpg3
        End Get
        Set(ByVal Value As Short)
            mvarChqpg3 = Value
        End Set
    End Property


    Public Property Chqpg4() As Short
        Get
            Chqpg4 = mvarChqpg4
        End Get
        Set(ByVal Value As Short)
            mvarChqpg4 = Value
        End Set
    End Property


    Public Property Chqpg5() As Short
        Get
            Chqpg5 = mvarChqpg5
        End Get
        Set(ByVal Value As Short)
            mvarChqpg5 = Value
        End Set
    End Property


    ''' <summary>
    ''' SystemLock is only stored here. The setter does not act on the value or block any other
    ''' member when it is non-zero.
    ''' </summary>
    Public Property SystemLock() As Short
        Get
            SystemLock = mvarSystemLock
        End Get
        Set(ByVal Value As Short)
            mvarSystemLock = Value
        End Set
    End Property


    Public Property DrBalanceTransferToGL() As Short
        Get
            DrBalanceTransferToGL = mvarDrBalanceTransferToGL
        End Get
        Set(ByVal Value As Short)
            mvarDrBalanceTransferToGL = Value
        End Set
    End Property


    Public Property LapseBCTransferToHO() As Short
        Get
            LapseBCTransferToHO = mvarLapseBCTransferToHO
        End Get
        Set(ByVal Value As Short)
            mvarLapseBCTransferToHO = Value
        End Set
    End Property


    Public Property NoOfDayForFdToSbTransfer() As Short
        Get
            NoOfDayForFdToSbTransfer = mvarNoOfDayForFdToSbTransfer
        End Get
        Set(ByVal Value As Short)
            mvarNoOfDayForFdToSbTransfer = Value
        End Set
    End Property


    ''' <summary>
    ''' The last and next transfer dates are kept separately. The setter for one neither computes
    ''' nor validates the other, so a next date earlier than the last date is accepted.
    ''' </summary>
    Public Property LastBalTransferDate() As Object
        Get
            LastBalTransferDate = mvarLastBalTransferDate
        End Get
        Set(ByVal Value As Object)
            mvarLastBalTransferDate = Value
        End Set
    End Property


    Public Property NextBalTransferDate() As Object
        Get
            NextBalTransferDate = mvarNextBalTransferDate
        End Get
        Set(ByVal Value As Object)
            mvarNextBalTransferDate = Value
        End Set
    End Property


    Public Property IBRPrinting() As Short
        Get
            IBRPrinting = mvarIBRPrinting
        End Get
        Set(ByVal Value As Short)
            mvarIBRPrinting = Value
        End Set
    End Property


    Public Property ScheduleAsperTable() As Short
        Get
            ScheduleAsperTable = mvarScheduleAsperTable
        End Get
        Set(ByVal Value As Short)
            mvarScheduleAsperTable = Value
        End Set
    End Property


    Public Property IBITAsperTable() As Short
        Get
            IBITAsperTable = mvarIBITAsperTable
        End Get
        Set(ByVal Value As Short)
            mvarIBITAsperTable = Value
        End Set
    End Property


    Public Property GenerateCOTTrn() As Short
        Get
            GenerateCOTTrn = mvarGenerateCOTTrn
        End Get
        Set(ByVal Value As Short)
            mvarGenerateCOTTrn = Value
        End Set
    End Property


    ''' <summary>
    ''' SIMinimumCharges is Decimal, so an amount such as 10.50 is stored exactly; negative amounts
    ''' are not rejected.
    ''' </summary>
    Public Property SIMinimumCharges() As Decimal
        Get
            SIMinimumCharges = mvarSIMinimumCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarSIMinimumCharges = Value
        End Set
    End Property


    ''' <summary>
    ''' Property names in this group are lower case while their fields carry the mvar prefix. VB is
    ''' case-insensitive, so callers may write these names in any casing.
    ''' </summary>
    Public Property inwardclgretglac() As Double
        Get
            inwardclgretglac = mvarinwardclgretglac
        End Get
        Set(ByVal value As Double)
            mvarinwardclgretglac = value
        End Set
    End Property


    Public Property billsrecvglac() As Double
        Get
            billsrecvglac = mvarbillsrecvglac
        End Get
        Set(ByVal value As Double)
            mvarbillsrecvglac = value
        End Set
    End Property


    Public Property clearingtype1glaccount() As Double
        Get
            clearingtype1glaccount = mvarclearingtype1glaccount
        End Get
        Set(ByVal value As Double)
            mvarclearingtype1glaccount = value
        End Set
    End Property


    Public Property clearingtype2glaccount() As Double
        Get
            clearingtype2glaccount = mvarclearingtype2glaccount
        End Get
        Set(ByVal value As Double)
            mvarclearingtype2glaccount = value
        End Set
    End Property


    Public Property clearingtype3glaccount() As Double
        Get
            clearingtype3glaccount = mvarclearingtype3glaccount
        End Get
        Set(ByVal value As Double)
            mvarclearingtype3glaccount = value
        End Set
    End Property


    Public Property clearingtype4glaccount() As Double
        Get
            clearingtype4glaccount = mvarclearingtype4glaccount
        End Get
        Set(ByVal value As Double)
            mvarclearingtype4glaccount = value
        End Set
    End Property


    Public Property clearingtype5glaccount() As Double
        Get
            clearingtype5glaccount = mvarclearingtype5glaccount
        End Get
        Set(ByVal value As Double)
            mvarclearingtype5glaccount = value
        End Set
    End Property


    Public Property clearingtype6glaccount() As Double
        Get
            clearingtype6glaccount = mvarclearingtype6glaccount
        End Get
        Set(ByVal value As Double)
            mvarclearingtype6glaccount = value
        End Set
    End Property


    Public Property homeclgglaccount() As Double
        Get
            homeclgglaccount = mvarhomeclgglaccount
        End Get
        Set(ByVal value As Double)
            mvarhomeclgglaccount = value
        End Set
    End Property


    Public Property ReturnChgPLAccount() As Double
        Get
            ReturnChgPLAccount = mvarReturnChgPLAccount
        End Get
        Set(ByVal value As Double)
            mvarReturnChgPLAccount = value
        End Set
    End Property


    Public Property HOGLAc() As Double
        Get
            HOGLAc = mvarHOGLAc
        End Get
        Set(ByVal Value As Double)
            mvarHOGLAc = Value
        End Set
    End Property


    ''' <summary>
    ''' TDCashLimit is only stored here; this class does not compare any transaction amount against
    ''' it.
    ''' </summary>
    Public Property TDCashLimit() As Decimal
        Get
            TDCashLimit = mvarTDCashLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarTDCashLimit = Value
        End Set
    End Property


    ''' <summary>
    ''' Assigning a Double to this Single property narrows implicitly under Option Strict Off. A
    ''' value such as 0.125 is kept exactly, while a value above about 3.4E38 becomes Infinity
    ''' rather than throwing.
    ''' </summary>
    Public Property PenalCapRate() As Single
        Get
            PenalCapRate = mvarPenalCapRate
        End Get
        Set(ByVal Value As Single)
            mvarPenalCapRate = Value
        End Set
    End Property


    ''' <summary>
    ''' PLRAutoPick exposes a Byte field through a Short property. The getter widens the Byte to
    ''' Short, and the setter narrows the Short implicitly: 200 is stored and read back as 200,
    ''' while 300 or -1 raises OverflowException inside the setter and leaves the field unchanged.
    ''' </summary>
    Public Property PLRAutoPick() As Short
        Get
            PLRAutoPick = mvarPLRAutoPick
        End Get
        Set(ByVal Value As Short)
            mvarPLRAutoPick = Value
        End Set
    End Property


    Public Property ABBGLAccountNumber() As Double
        Get
            ABBGLAccountNumber = mvarABBGLAccountNumber
        End Get
        Set(ByVal Value As Double)
            mvarABBGLAccountNumber = Value
        End Set
    End Property


    ''' <summary>
    ''' LoanRepPattern is stored exactly as passed; no format is imposed on its content.
    ''' </summary>
    Public Property LoanRepPattern() As String
        Get
            LoanRepPattern = mvarLoanRepPattern
        End Get
        Set(ByVal Value As String)
            mvarLoanRepPattern = Value
        End Set
    End Property


    Public Property WorkingDate() As Object
        Get
            WorkingDate = mvarWorkingDate
        End Get
        Set(ByVal Value As Object)
            mvarWorkingDate = Value
        End Set
    End Property


    Public Property TotalLimitForSanction() As Decimal
        Get
            TotalLimitForSanction = mvarTotalLimitForSanction
        End Get
        Set(ByVal Value As Decimal)
            mvarTotalLimitForSanction = Value
        End Set
    End Property


    Public Property MutipleCreditGLAcForClg() As Double
        Get
            MutipleCreditGLAcForClg = mvarMutipleCreditGLAcForClg
        End Get
        Set(ByVal Value As Double)
            mvarMutipleCreditGLAcForClg = Value
        End Set
    End Property


    Public Property FDStockInventoryInd() As Short
        Get
            FDStockInventoryInd = mvarFDStockInventoryInd
        End Get
        Set(ByVal Value As Short)
            mvarFDStockInventoryInd = Value
        End Set
    End Property


    ''' <summary>
    ''' PANCashAmount and the PANNoRequired flag below are separate members, and this class does not
    ''' tie the flag to the amount.
    ''' </summary>
    Public Property PANCashAmount() As Decimal
        Get
            PANCashAmount = mvarPANCashAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarPANCashAmount = Value
        End Set
    End Property


    Public Property PANNoRequired() As Short
        Get
            PANNoRequired = mvarPANNoRequired
        End Get
        Set(ByVal Value As Short)
            mvarPANNoRequired = Value
        End Set
    End Property


    ''' <summary>
    ''' SeniorCitizenAge is a Short, so any value from -32768 to 32767 is accepted; the class
    ''' applies no lower or upper bound.
    ''' </summary>
    Public Property SeniorCitizenAge() As Short
        Get
            SeniorCitizenAge = mvarSeniorCitizenAge
        End Get
        Set(ByVal Value As Short)
            mvarSeniorCitizenAge = Value
        End Set
    End Property


    ''' <summary>
    ''' DBBackupPath is stored as text only. The setter does not check that the path exists or is
    ''' well formed.
    ''' </summary>
    Public Property DBBackupPath() As String
        Get
            DBBackupPath = mvarDBBackupPath
        End Get
        Set(ByVal Value As String)
            mvarDBBackupPath = Value
        End Set
    End Property


    Public Property PLInitYearEndGLAcno() As Double
        Get
            PLInitYearEndGLAcno = mvarPLInitYearEndGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarPLInitYearEndGLAcno = Value
        End Set
    End Property


    Public Property DraftInitYearEndGLAcno() As Double
        Get
            DraftInitYearEndGLAcno = mvarDraftInitYearEndGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarDraftInitYearEndGLAcno = Value
        End Set
    End Property


    Public Property BaseCurrency() As String
        Get
            BaseCurrency = mvarBaseCurrency
        End Get
        Set(ByVal Value As String)
            mvarBaseCurrency = Value
        End Set
    End Property


    Public Property TellerGLAcEntryReqd() As Short
        Get
            TellerGLAcEntryReqd = mvarTellerGLAcEntryReqd
        End Get
        Set(ByVal Value As Short)
            mvarTellerGLAcEntryReqd = Value
        End Set
    End Property


    Public Property CustGuaranteeLineReqd() As Short
        Get
            CustGuaranteeLineReqd = mvarCustGuaranteeLineReqd
        End Get
        Set(ByVal Value As Short)
            mvarCustGuaranteeLineReqd = Value
        End Set
    End Property


    ''' <summary>
    ''' EbankingPinDuration is an Integer with no unit fixed by this class and no bound applied.
    ''' </summary>
    Public Property EbankingPinDuration() As Integer
        Get
            EbankingPinDuration = mvarEbankingPinDuration
        End Get
        Set(ByVal Value As Integer)
            mvarEbankingPinDuration = Value
        End Set
    End Property


    Public Property SIPriority() As String
        Get
            SIPriority = mvarSIPriority
        End Get
        Set(ByVal Value As String)
            mvarSIPriority = Value
        End Set
    End Property


    Public Property CustomerKYC() As Short
        Get
            CustomerKYC = mvarCustomerKYC
        End Get
        Set(ByVal Value As Short)
            mvarCustomerKYC = Value
        End Set
    End Property


    Public Property ShowSecondDate() As Short
        Get
            ShowSecondDate = mvarShowSecondDate
        End Get
        Set(ByVal Value As Short)
            mvarShowSecondDate = Value
        End Set
    End Property


    Public Property IsTransactionImageRequired() As Short
        Get
            IsTransactionImageRequired = mvarIsTransactionImageRequired
        End Get
        Set(ByVal Value As Short)
            mvarIsTransactionImageRequired = Value
        End Set
    End Property


    Public Property BrReqdForHOChqStkIssue() As Short
        Get
            BrReqdForHOChqStkIssue = mvarBrReqdForHOChqStkIssue
        End Get
        Set(ByVal Value As Short)
            mvarBrReqdForHOChqStkIssue = Value
        End Set
    End Property


    Public Property CustAditionalInfo() As Short
        Get
            CustAditionalInfo = mvarCustAditionalInfo
        End Get
        Set(ByVal Value As Short)
            mvarCustAditionalInfo = Value
        End Set
    End Property


    Public Property BankNature() As Short
        Get
            BankNature = mvarBankNature
        End Get
        Set(ByVal Value As Short)
            mvarBankNature = Value
        End Set
    End Property


    Public Property CustAuthoNotReq() As Short
        Get
            CustAuthoNotReq = mvarCustAuthoNotReq
        End Get
        Set(ByVal Value As Short)
            mvarCustAuthoNotReq = Value
        End Set
    End Property


    ''' <summary>
    ''' CustCrLine, OnlineVoucherPrint, DPChkRenewal and ECSMandateReq use the same Byte type for
    ''' property and field, so their setters do no conversion of their own.
    ''' </summary>
    Public Property CustCrLine() As Byte
        Get
            CustCrLine = mvarCustCrLine
        End Get
        Set(ByVal value As Byte)
            mvarCustCrLine = value
        End Set
    End Property


    Public Property OnlineVoucherPrint() As Byte
        Get
            OnlineVoucherPrint = mvarOnlineVoucherPrint
        End Get
        Set(ByVal value As Byte)
            mvarOnlineVoucherPrint = value
        End Set
    End Property
    Public Property DPChkRenewal() As Byte
        Get
            DPChkRenewal = mvarDPChkRenewal
        End Get
        Set(ByVal value As Byte)
            mvarDPChkRenewal = value
        End Set
    End Property
    Public Property ECSMandateReq() As Byte
        Get
            ECSMandateReq = mvarECSMandateReq
        End Get
        Set(ByVal value As Byte)
            mvarECSMandateReq = value
        End Set
    End Property
    Public Property AllowTrnWithoutChqNo() As Short
        Get
            AllowTrnWithoutChqNo = mvarAllowTrnWithoutChqNo
        End Get
        Set(ByVal value As Short)
            mvarAllowTrnWithoutChqNo = value
        End Set
    End Property

    Public Property TellerLimitmaintenance() As Byte
        Get
            TellerLimitmaintenance = mvarTellerLimitmaintenance
        End Get
        Set(ByVal value As Byte)
            mvarTellerLimitmaintenance = value
        End Set
    End Property

    Public Property EmptyCashier() As Byte
        Get
            EmptyCashier = mvarEmptyCashier
        End Get
        Set(ByVal value As Byte)
            mvarEmptyCashier = value
        End Set
    End Property

    Public Property VaultMaintenanceReqd() As Byte
        Get
            VaultMaintenanceReqd = mvarVaultMaintenanceReqd
        End Get
        Set(ByVal value As Byte)
            mvarVaultMaintenanceReqd = value
        End Set
    End Property

    ''' <summary>
    ''' UserMaxLoginAttempts is a Short that accepts 0 and negative values like any other. The class
    ''' does no counting of attempts itself.
    ''' </summary>
    Public Property UserMaxLoginAttempts() As Short
        Get
            UserMaxLoginAttempts = mvarUserMaxLoginAttempts
        End Get
        Set(ByVal value As Short)
            mvarUserMaxLoginAttempts = value
        End Set
    End Property

    Public Property OtherDepInTDCashLimit() As Byte
        Get
            OtherDepInTDCashLimit = mvarOtherDepInTDCashLimit
        End Get
        Set(ByVal value As Byte)
            mvarOtherDepInTDCashLimit = value
        End Set
    End Property

    ''' <summary>
    ''' PLInTrialBalance reads and writes mvarShowPLInTrialbalance, so no field carries the
    ''' property's exact name. Any rename must keep this pairing intact.
    ''' </summary>
    Public Property PLInTrialBalance() As Byte
        Get
            PLInTrialBalance = mvarShowPLInTrialbalance
        End Get
        Set(ByVal value As Byte)
            mvarShowPLInTrialbalance = value
        End Set
    End Property

    Public Property NPAOnline() As Byte
        Get
            NPAOnline = mvarNPAOnline
        End Get
        Set(ByVal value As Byte)
            mvarNPAOnline = value
        End Set
    End Property

    Public Property InwClgMultipleAcInvalid() As Byte
        Get
            InwClgMultipleAcInvalid = mvarInwClgMultipleAcInvalid
        End Get
        Set(ByVal value As Byte)
            mvarInwClgMultipleAcInvalid = value
        End Set
    End Property

    Public Property AllowCashDepCharge() As Byte
        Get
            AllowCashDepCharge = mvarAllowCashDepCharge
        End Get
        Set(ByVal value As Byte)
            mvarAllowCashDepCharge = value
        End Set
    End Property

    Public Property ExcludeChgVchForMinBalChg() As Byte
        Get
            ExcludeChgVchForMinBalChg = mvarExcludeChgVchForMinBalChg
        End Get
        Set(ByVal value As Byte)
            mvarExcludeChgVchForMinBalChg = value
        End Set
    End Property

    Public Property MinBalChgOnDebitOnly() As Byte
        Get
            MinBalChgOnDebitOnly = mvarMinBalChgOnDebitOnly
        End Get
        Set(ByVal value As Byte)
            mvarMinBalChgOnDebitOnly = value
        End Set
    End Property

    Public Property MinBalOnDayBegin() As Byte
        Get
            MinBalOnDayBegin = mvarMinBalOnDayBegin
        End Get
        Set(ByVal value As Byte)
            mvarMinBalOnDayBegin = value
        End Set
    End Property

    Public Property SIExecuteOn() As Byte
        Get
            SIExecuteOn = mvarSIExecuteOn
        End Get
        Set(ByVal value As Byte)
            mvarSIExecuteOn = value
        End Set
    End Property
    Public Property LimitGracePeriod() As Integer
        Get
            LimitGracePeriod = mvarLimitGracePeriod
        End Get
        Set(ByVal value As Integer)
            mvarLimitGracePeriod = value
        End Set
    End Property

    Public Property UseReportServer() As Short
        Get
            UseReportServer = mvarUseReportServer
        End Get
        Set(ByVal value As Short)
            mvarUseReportServer = value
        End Set
    End Property
    Public Property NotDispIntProVch() As Short
        Get
            NotDispIntProVch = mvarNotDispIntProVch
        End Get
        Set(ByVal value As Short)
            mvarNotDispIntProVch = value
        End Set
    End Property
    Public Property UseMobileServer() As Short
        Get
            UseMobileServer = mvarUseMobileServer
        End Get
        Set(ByVal value As Short)
            mvarUseMobileServer = value
        End Set
    End Property
    Public Property AllowInCompleteTrfBatch() As Short
        Get
            AllowInCompleteTrfBatch = mvarAllowInCompleteTrfBatch
        End Get
        Set(ByVal value As Short)
            mvarAllowInCompleteTrfBatch = value
        End Set
    End Property
    Public Property CalcNPAAcTypeWise() As Byte
        Get
            CalcNPAAcTypeWise = mvarCalcNPAAcTypeWise
        End Get
        Set(ByVal value As Byte)
            mvarCalcNPAAcTypeWise = value
        End Set
    End Property

    Public Property DoNotReverseDeletedChqBook() As Short
        Get
            DoNotReverseDeletedChqBook = mvarDoNotReverseDeletedChqBook
        End Get
        Set(ByVal value As Short)
            mvarDoNotReverseDeletedChqBook = value
        End Set
    End Property
    Public Property CrPatternCompWithCust() As Short
        Get
            CrPatternCompWithCust = mvarCrPatternCompWithCust
        End Get
        Set(ByVal value As Short)
            mvarCrPatternCompWithCust = value
        End Set
    End Property

    ''' <summary>
    ''' RTGSInterfaceBranch is an Integer. A Double passed to it is rounded with banker's rounding,
    ''' so 12.5 becomes 12 and 13.5 becomes 14.
    ''' </summary>
    Public Property RTGSInterfaceBranch() As Integer
        Get
            RTGSInterfaceBranch = mvarRTGSInterfaceBranch
        End Get
        Set(ByVal value As Integer)
            mvarRTGSInterfaceBranch = value
        End Set
    End Property

    ''' <summary>
    ''' MaximumLimite is backed by mvarMaxLimite rather than by a field of its own name.
    ''' </summary>
    Public Property MaximumLimite() As Double
        Get
            MaximumLimite = mvarMaxLimite
        End Get
        Set(ByVal value As Double)
            mvarMaxLimite = value
        End Set
    End Property
    ''' <summary>
    ''' PerSecureShare and PerUnSecureShare map to mvarPerShareSecure and mvarPerShareUnSecure, with
    ''' the word order swapped. The two are stored separately and nothing here requires them to sum
    ''' to any total.
    ''' </summary>
    Public Property PerSecureShare() As Double
        Get
            PerSecureShare = mvarPerShareSecure
        End Get
        Set(ByVal value As Double)
            mvarPerShareSecure = value
        End Set
    End Property

    Public Property PerUnSecureShare() As Double
        Get
            PerUnSecureShare = mvarPerShareUnSecure
        End Get
        Set(ByVal value As Double)
            mvarPerShareUnSecure = value
        End Set
    End Property
    Public Property NPAIntvoucherNotReq() As Byte
        Get
            NPAIntvoucherNotReq = mvarNPAIntvoucherNotReq
        End Get
        Set(ByVal Value As Byte)
            mvarNPAIntvoucherNotReq = Value
        End Set
    End Property

    Public Property AcTypeWisechg() As Short
        Get
            AcTypeWisechg = mvarAcTypeWisechg
        End Get
        Set(ByVal Value As Short)
            mvarAcTypeWisechg = Value
        End Set
    End Property
    ''' <summary>
    ''' ChequeAlphaRequired, DormantNotAllowed and CustDocumentCheck are Short switches stored
    ''' without interpretation, so any value reads back exactly as written.
    ''' </summary>
    Public Property ChequeAlphaRequired() As Short
        Get
            ChequeAlphaRequired = mvarChequeAlphaRequired
        End Get
        Set(ByVal Value As Short)
            mvarChequeAlphaRequired = Value
        End Set
    End Property
    Public Property DormantNotAllowed() As Short
        Get
            DormantNotAllowed = mvarDormantNotAllowed
        End Get
        Set(ByVal Value As Short)
            mvarDormantNotAllowed = Value
        End Set
    End Property
    Public Property CustDocumentCheck() As Short
        Get
            CustDocumentCheck = mvarCustDocumentCheck
        End Get
        Set(ByVal Value As Short)
            mvarCustDocumentCheck = Value
        End Set
    End Property
    Public Property NotDispLimitExp() As Byte
        Get
            NotDispLimitExp = mvarNotDispLimitExp
        End Get
        Set(ByVal Value As Byte)
            mvarNotDispLimitExp = Value
        End Set
    End Property
    ''' <summary>
    ''' TreasuryDayEndApplicable and TreasurySystemLock, like the forex pair after them, are
    ''' independent Shorts. Setting the applicability to 0 does not clear the matching lock value.
    ''' </summary>
    Public Property TreasuryDayEndApplicable() As Short
        Get
            TreasuryDayEndApplicable = mvarTreasuryDayEndApplicable
        End Get
        Set(ByVal value As Short)
            mvarTreasuryDayEndApplicable = value
        End Set
    End Property
    Public Property TreasurySystemLock() As Short
        Get
            TreasurySystemLock = mvarTreasurySystemLock
        End Get
        Set(ByVal value As Short)
            mvarTreasurySystemLock = value
        End Set
    End Property
    Public Property ForexDayEndApplicable() As Short
        Get
            ForexDayEndApplicable = mvarForexDayEndApplicable
        End Get
        Set(ByVal value As Short)
            mvarForexDayEndApplicable = value
        End Set
    End Property
    Public Property ForexSystemLock() As Short
        Get
            ForexSystemLock = mvarForexSystemLock
        End Get
        Set(ByVal value As Short)
            mvarForexSystemLock = value
        End Set
    End Property

    ''' <summary>
    ''' The CAMS and insurance properties use fields declared further down the class, which VB
    ''' resolves regardless of declaration order.
    ''' </summary>
    Public Property CAMSDayEndApplicable() As Short
        Get
            CAMSDayEndApplicable = mvarCAMSDayEndApplicable
        End Get
        Set(ByVal value As Short)
            mvarCAMSDayEndApplicable = value
        End Set
    End Property
    Public Property CAMSSystemLock() As Short
        Get
            CAMSSystemLock = mvarCAMSSystemLock
        End Get
        Set(ByVal value As Short)
            mvarCAMSSystemLock = value
        End Set
    End Property
    Public Property InsuranceDayEndApplicable() As Short
        Get
            InsuranceDayEndApplicable = mvarInsuranceDayEndApplicable
        End Get
        Set(ByVal value As Short)
            mvarInsuranceDayEndApplicable = value
        End Set
    End Property
    Public Property InsuranceSystemLock() As Short
        Get
            InsuranceSystemLock = mvarInsuranceSystemLock
        End Get
        Set(ByVal value As Short)
            mvarInsuranceSystemLock = value
        End Set
    End Property

    Public Property ECSFromServiceBr() As Short
        Get
            ECSFromServiceBr = mvarECSFromServiceBr
        End Get
        Set(ByVal value As Short)
            mvarECSFromServiceBr = value
        End Set
    End Property
    Public Property ISMASLive() As Byte
        Get
            ISMASLive = mvarISMASLive
        End Get
        Set(ByVal Value As Byte)
            mvarISMASLive = Value
        End Set
    End Property
    Public Property SigWithCust() As Short
        Get
            SigWithCust = mvarSigWithCust
        End Get
        Set(ByVal Value As Short)
            mvarSigWithCust = Value
        End Set
    End Property
    ''' <summary>
    ''' As with the other Integer settings, photosignsizelmt passes through unchanged, including
    ''' negative values.
    ''' </summary>
    Public Property photosignsizelmt() As Integer
        Get
            photosignsizelmt = mvarphotosignsizelmt
        End Get
        Set(ByVal Value As Integer)
            mvarphotosignsizelmt = Value
        End Set
    End Property
    Public Property ValidateBlackListedCust() As Short
        Get
            ValidateBlackListedCust = mvarValidateBlackListedCust
        End Get
        Set(ByVal Value As Short)
            mvarValidateBlackListedCust = Value
        End Set
    End Property
    Public Property GLPLCashTranDivertReq() As Short
        Get
            GLPLCashTranDivertReq = mvarGLPLCashTranDivertReq
        End Get
        Set(ByVal value As Short)
            mvarGLPLCashTranDivertReq = value
        End Set
    End Property
    Public Property ScheduleNoAsPerMaster() As Short
        Get
            ScheduleNoAsPerMaster = mvarScheduleNoAsPerMaster
        End Get
        Set(ByVal value As Short)
            mvarScheduleNoAsPerMaster = value
        End Set
    End Property

    Public Property directAcOpen() As Short
        Get
            directAcOpen = mvardirectAcOpen
        End Get
        Set(ByVal value As Short)
            mvardirectAcOpen = value
        End Set
    End Property

    Public Property NotUpdMinBalOnChqIss() As Short
        Get
            NotUpdMinBalOnChqIss = mvarNotUpdMinBalOnChqIss
        End Get
        Set(ByVal Value As Short)
            mvarNotUpdMinBalOnChqIss = Value
        End Set
    End Property

    Public Property CheckBalanceForPendingChrg() As Short
        Get
            CheckBalanceForPendingChrg = mvarCheckBalanceForPendingChrg
        End Get
        Set(ByVal Value As Short)
            mvarCheckBalanceForPendingChrg = Value
        End Set
    End Property

    Public Property AckForTelToTelTrf() As Short
        Get
            AckForTelToTelTrf = mvarAckForTelToTelTrf
        End Get
        Set(ByVal Value As Short)
            mvarAckForTelToTelTrf = Value
        End Set
    End Property

    Public Property DualAuthoReq() As Byte
        Get
            DualAuthoReq = mvarDualAuthoReq
        End Get
        Set(ByVal Value As Byte)
            mvarDualAuthoReq = Value
        End Set
    End Property
    Public Property DualAuthoReqFORGLPLTRF() As Byte
        Get
            DualAuthoReqFORGLPLTRF = mvarDualAuthoReqFORGLPLTRF
        End Get
        Set(ByVal Value As Byte)
            mvarDualAuthoReqFORGLPLTRF = Value
        End Set
    End Property
    Public Property StaticTerminals() As Short
        Get
            StaticTerminals = mvarStaticTerminals
        End Get
        Set(ByVal Value As Short)
            mvarStaticTerminals = Value
        End Set
    End Property
    Public Property ALLOWSBForRDPost() As Short
        Get
            ALLOWSBForRDPost = mvarALLOWSBForRDPost
        End Get
        Set(ByVal Value As Short)
            mvarALLOWSBForRDPost = Value
        End Set
    End Property

    ''' <summary>
    ''' chqValidPeriod and UserDisabPeriod are Short counts with no unit fixed by this class, and
    ''' the largest value either can hold is 32767.
    ''' </summary>
    Public Property chqValidPeriod() As Short
        Get
            chqValidPeriod = mvarchqValidPeriod
        End Get
        Set(ByVal Value As Short)
            mvarchqValidPeriod = Value
        End Set
    End Property
    Public Property UserDisabPeriod() As Short
        Get
            UserDisabPeriod = mvarUserDisabPeriod
        End Get
        Set(ByVal Value As Short)
            mvarUserDisabPeriod = Value
        End Set
    End Property
    ''' <summary>
    ''' AMLOnline is backed by mvarIsAMLOnline, the field keeping an Is prefix that the property
    ''' name drops.
    ''' </summary>
    Public Property AMLOnline() As Short
        Get
            AMLOnline = mvarIsAMLOnline
        End Get
        Set(ByVal Value As Short)
            mvarIsAMLOnline = Value
        End Set
    End Property
    ''' <summary>
    ''' This field is declared among the properties rather than in the main declaration block. That
    ''' placement has no effect on initialisation, and it starts at 0 like the other Byte fields.
    ''' </summary>
    Private mvardualauthoReqForSuspTrn As Byte


    Public Property DualauthoReqForSuspTrn() As Byte
        Get
            DualauthoReqForSuspTrn = mvardualauthoReqForSuspTrn
        End Get
        Set(ByVal Value As Byte)
            mvardualauthoReqForSuspTrn = Value
        End Set
    End Property
    ''' <summary>
    ''' These four Shorts back the CAMS and insurance properties defined above and default to 0 like
    ''' every other numeric field.
    ''' </summary>
    Private mvarCAMSDayEndApplicable As Short
    Private mvarCAMSSystemLock As Short
    Private mvarInsuranceDayEndApplicable As Short
    Private mvarInsuranceSystemLock As Short
    ''' <summary>
    ''' ChangeRiskCategory is a Short stored without interpretation, so any value from -32768 to
    ''' 32767 reads back unchanged.
    ''' </summary>
    Private mvarChangeRiskCategory As Short

    Public Property ChangeRiskCategory() As Short
        Get
            ChangeRiskCategory = mvarChangeRiskCategory
        End Get
        Set(ByVal Value As Short)
            mvarChangeRiskCategory = Value
        End Set
    End Property
    ''' <summary>
    ''' ChqpgList is a String kept apart from Chqpg1 through Chqpg5. The class neither builds it
    ''' from those values nor parses it into them, so the two can disagree.
    ''' </summary>
    Private mvarChqpgList As String

    Public Property ChqpgList() As String
        Get
            ChqpgList = mvarChqpgList
        End Get
        Set(ByVal Value As String)
            mvarChqpgList = Value
        End Set
    End Property


    ''' <summary>
    ''' strError is a public String field that starts as Nothing. No property writes to it, so it
    ''' holds only what callers assign.
    ''' </summary>
    Public strError As String

End Class
