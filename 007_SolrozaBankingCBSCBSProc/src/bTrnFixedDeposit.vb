' Holds the working values of one fixed-deposit operation as part of a class built on
' BusinessCommon. These values cover the branch, date, account and deposit numbers, renewal,
' extension and conversion details, interest, tax and payout figures, and the operator, supervisor
' and authorisation codes for each stage. Most members are a private mvar field behind a public
' property that stores the value as given, with no range or null check. Three properties are
' read-only and return a Short field as an enum, so only code inside the class can change them.
' Option Strict Off allows these implicit Short-to-enum conversions and the enum-to-Short stores
' in setters such as OptionType.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Data.DBConnect
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Data.PostGres

Partial Public Class bTrnFixedDeposit
    Inherits BusinessCommon

    ' Field separator of voucher particulars: ChrW(28), as PostVoucherForFDIntPayReversal writes them.
    Private Const FldDelim As Integer = 28

    ''' <summary>
    ''' Branch, transaction date and posting identity of the operation being prepared, each read and
    ''' written through its matching property below.
    ''' </summary>
    Private mvarBranchCode As Integer
    Private mvarTrnDate As Date
    Private mvarAuto As Integer
    ''' <summary>
    ''' Account numbers in this class are Double, not an integer type, so whole numbers are held
    ''' exactly only up to 2^53; anything computed into them should stay whole.
    ''' </summary>
    Private mvarAcno As Double
    ''' <summary>
    ''' Short caps deposit numbers at 32767, while RenewDepNo and mvarNewDepNo are Integer, so
    ''' copying those into this field narrows and overflows past that limit.
    ''' </summary>
    Private mvarDepositNumber As Short
    ''' <summary>
    ''' Exposed as TrnFDOptionEnum by OptionType but stored as Short; the implicit conversion raises
    ''' OverflowException for any enum value outside the Short range.
    ''' </summary>
    Private mvarOptionType As Short
    ''' <summary>
    ''' The excess period is kept as separate month and day counts, not a single date span, so both
    ''' fields are needed to describe it.
    ''' </summary>
    Private mvarExcessPeriodMonths As Short
    Private mvarExcessPeriodDays As Short
    ''' <summary>
    ''' Money fields are Decimal, so sums and differences of rupee-and-paise style amounts stay
    ''' exact, unlike the Single rate fields further down.
    ''' </summary>
    Private mvarInterestRate As Decimal
    Private mvarTDSAmount As Decimal
    Private mvarNetPayable As Decimal
    ''' <summary>
    ''' The pay/receive choice and the mode for the remaining amount are stored as Short but
    ''' published only through read-only enum properties, so callers cannot set them.
    ''' </summary>
    Private mvarRemainingAmountPayReceive As Short
    Private mvarRemainingAmountMode As Short
    Private mvarRemainingAmount As Decimal
    ''' <summary>
    ''' Strings such as TokenID stay Nothing until assigned, not an empty string.
    ''' </summary>
    Private mvarTokenID As String
    Private mvarRemainingAmountAcno As Double
    Private mvarChequeNumber As Integer

    Private mvarParticulars As String
    Private mvarNewPeriodMonths As Short
    Private mvarNewPeriodDays As Short
    Private mvarScheme As Short
    Private mvarRatePattern As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    Private mvarRenewalAmount As Decimal
    Private mvarExtMaturityAmount As Decimal
    ''' <summary>
    ''' Date fields default to Date.MinValue until set, so code that reads an unassigned date gets
    ''' that value rather than an error.
    ''' </summary>
    Private mvarExtMaturityDate As Date
    ''' <summary>
    ''' The extended rate is Single, unlike the Decimal InterestRate; Single keeps about seven
    ''' significant digits, so moving a rate between the two can show small rounding differences.
    ''' </summary>
    Private mvarExtFDRate As Single
    Private mvarExtensionOperator As Integer
    Private mvarExtensionSupervisor As Integer
    Private mvarExtensionAuthorised As Short
    ''' <summary>
    ''' Node fields for extension and conversion are Short, while mvarAuthorisationNode is Integer;
    ''' copying the latter into a node field narrows it.
    ''' </summary>
    Private mvarExtensionNode As Short
    Private mvarConvMaturityAmount As Decimal
    Private mvarConvOperator As Integer
    Private mvarConvSupervisor As Integer
    Private mvarConvAuthorised As Short
    Private mvarConvNode As Short
    Private mvarAutoRenewal As Short
    Private mvarIntPaymentAcNo As Double
    Private mvarConvToAcNo As Double
    Private mvarNoOfRenewal As Short
    Private mvarTotalRenewal As Short
    ''' <summary>
    ''' Target deposit number for a conversion or transfer, Short like DepositNumber.
    ''' </summary>
    Private mvarToDepositNo As Short
    Private mvarEffDate As Date
    Private mvarTrnAmount As Decimal
    Private mvarRejectCode As Short
    Private mvarNewInterestFrequency As Short
    Private mvarNewReceiptNumber As String
    ''' <summary>
    ''' Byte holds only 0 to 255 and cannot be negative.
    ''' </summary>
    Private mvarIsFwdChqIssued As Byte
    Private mvarRenewalMode As Short
    Private mvarDepDateChangeReason As String
    Private mvarMaturityAcNo As Double
    Private mvarTDSAcNo As Double
    Private mvarCrIntAcNo As Double
    Private mvarAuthorisationNode As Integer

    ''' <summary>
    ''' rsMain and dr live at instance level, so a table or row left here by one method is still
    ''' visible to the next call on the same object.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    ''' <summary>
    ''' Holds the same character code 28 as FldDelim, but as a one-character String ready for
    ''' concatenation or splitting.
    ''' </summary>
    Private Const strTrnSplSeperator As String = Chr(28)

    ''' <summary>
    ''' ErrorStr and WarningStr are public fields, so any caller can read or overwrite them
    ''' directly, with no property in between.
    ''' </summary>
    Public ErrorStr As String
    Public WarningStr As String

    ''' <summary>
    ''' Backing text for TDIntDistributionStr and TDMatDistributionStr; Nothing until a caller
    ''' assigns it.
    ''' </summary>
    Private mvarTDIntDistributionStr As String
    Private mvarTDMatDistributionStr As String
    ''' <summary>
    ''' vcInterest and vcMaturity use 0 and 1, while vcChkForIntDist and vcChkForMatDist below use 1
    ''' and 2, so the two pairs are not interchangeable; passing vcMaturity where a vcChkFor code is
    ''' expected lands on the interest value.
    ''' </summary>
    Private Const vcInterest As Byte = 0
    Private Const vcMaturity As Byte = 1


    ''' <summary>
    ''' The backing fields for NewFDIntRate, NewFDMaturityDate and NewFDMaturityAmount are declared
    ''' further down; class fields may be used before their declaration line.
    ''' </summary>
    Public Property NewFDIntRate() As Single
        Get
            Return mvarSglNewIntRate
        End Get
        Set(ByVal Value As Single)
            mvarSglNewIntRate = Value
        End Set
    End Property
    Public Property NewFDMaturityDate() As Date
        Get
            Return mvarVarMatDate
        End Get
        Set(ByVal Value As Date)
            mvarVarMatDate = Value
        End Set
    End Property
    Public Property NewFDMaturityAmount() As Decimal
        Get
            Return mvarCurMatAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarCurMatAmt = Value
        End Set
    End Property
    Public Property TDIntDistributionStr() As String
        Get
            Return mvarTDIntDistributionStr
        End Get
        Set(ByVal Value As String)
            mvarTDIntDistributionStr = Value
        End Set
    End Property
    Public Property TDMatDistributionStr() As String
        Get
            Return mvarTDMatDistributionStr
        End Get
        Set(ByVal Value As String)
            mvarTDMatDistributionStr = Value
        End Set
    End Property
    Public Property MaturityAcNo() As Double
        Get
            Return mvarMaturityAcNo
        End Get
        Set(ByVal Value As Double)
            mvarMaturityAcNo = Value
        End Set
    End Property
    Public Property TDSAcNo() As Double
        Get
            Return mvarTDSAcNo
        End Get
        Set(ByVal Value As Double)
            mvarTDSAcNo = Value
        End Set
    End Property
    Public Property CrIntAcNo() As Double
        Get
            Return mvarCrIntAcNo
        End Get
        Set(ByVal value As Double)
            mvarCrIntAcNo = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only: the Short field is returned as TrnFDRenewalModeEnum through an implicit
    ''' conversion, and only code in this class can assign mvarRenewalMode.
    ''' </summary>
    Public ReadOnly Property RenewalMode() As TrnFDRenewalModeEnum
        Get
            Return mvarRenewalMode
        End Get
    End Property

    ''' <summary>
    ''' Properties in this style list Set before Get and return by assigning to the property name,
    ''' which is the same as Return of the backing field.
    ''' </summary>
    Public Property IsFwdChqIssued() As Byte
        Set(ByVal Value As Byte)
            mvarIsFwdChqIssued = Value
        End Set
        Get
            IsFwdChqIssued = mvarIsFwdChqIssued
        End Get
    End Property
    Public Property NewInterestFrequency() As Short
        Set(ByVal Value As Short)
            mvarNewInterestFrequency = Value
        End Set
        Get
            NewInterestFrequency = mvarNewInterestFrequency
        End Get
    End Property
    Public Property NewReceiptNumber() As String
        Set(ByVal Value As String)
            mvarNewReceiptNumber = Value
        End Set
        Get
            NewReceiptNumber = mvarNewReceiptNumber
        End Get
    End Property
    Public Property RejectCode() As Short
        Set(ByVal Value As Short)
            mvarRejectCode = Value
        End Set
        Get
            RejectCode = mvarRejectCode
        End Get
    End Property
    Public Property BranchCode() As Integer
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
        Get
            BranchCode = mvarBranchCode
        End Get
    End Property
    Public Property TrnDate() As Date
        Set(ByVal Value As Date)
            mvarTrnDate = Value
        End Set
        Get
            TrnDate = mvarTrnDate
        End Get
    End Property
    Public Property Auto_Renamed() As Integer
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
        Get
            Auto_Renamed = mvarAuto
        End Get
    End Property

    Public Property Acno() As Double
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
        Get
            Acno = mvarAcno
        End Get
    End Property
    Public Property DepositNumber() As Short
        Set(ByVal Value As Short)
            mvarDepositNumber = Value
        End Set
        Get
            DepositNumber = mvarDepositNumber
        End Get
    End Property
    ''' <summary>
    ''' The setter stores the enum into a Short field and the getter converts it back, so any
    ''' TrnFDOptionEnum value that fits in Short round-trips unchanged.
    ''' </summary>
    Public Property OptionType() As TrnFDOptionEnum
        Set(ByVal Value As TrnFDOptionEnum)
            mvarOptionType = Value
        End Set
        Get
            OptionType = mvarOptionType
        End Get
    End Property

    Public Property ExcessPeriodMonths() As Short
        Set(ByVal Value As Short)
            mvarExcessPeriodMonths = Value
        End Set
        Get
            ExcessPeriodMonths = mvarExcessPeriodMonths
        End Get
    End Property
    Public Property ExcessPeriodDays() As Short
        Set(ByVal Value As Short)
            mvarExcessPeriodDays = Value
        End Set
        Get
            ExcessPeriodDays = mvarExcessPeriodDays
        End Get
    End Property
    Public Property InterestRate() As Decimal
        Set(ByVal Value As Decimal)
            mvarInterestRate = Value
        End Set
        Get
            InterestRate = mvarInterestRate
        End Get
    End Property
    Public Property TDSAmount() As Decimal
        Set(ByVal Value As Decimal)
            mvarTDSAmount = Value
        End Set
        Get
            TDSAmount = mvarTDSAmount
        End Get
    End Property
    Public Property NetPayable() As Decimal
        Set(ByVal Value As Decimal)
            mvarNetPayable = Value
        End Set
        Get
            NetPayable = mvarNetPayable
        End Get
    End Property
    ''' <summary>
    ''' Same pattern as RenewalMode: Short storage exposed read-only as TrnFDPayRecModeEnum, so the
    ''' remaining-amount direction and mode cannot be set from outside.
    ''' </summary>
    Public ReadOnly Property RemainingAmountPayReceive() As TrnFDPayRecModeEnum
        Get
            Return mvarRemainingAmountPayReceive
        End Get
    End Property
    Public ReadOnly Property RemainingAmountMode() As TrnFDPayRecModeEnum
        Get
            Return mvarRemainingAmountMode
        End Get
    End Property
    ''' <summary>
    ''' Unlike its direction and mode, the remaining amount itself is writable by callers.
    ''' </summary>
    Public Property RemainingAmount() As Decimal
        Set(ByVal Value As Decimal)
            mvarRemainingAmount = Value
        End Set
        Get
            RemainingAmount = mvarRemainingAmount
        End Get
    End Property
    Public Property TokenID() As String
        Set(ByVal Value As String)
            mvarTokenID = Value
        End Set
        Get
            TokenID = mvarTokenID
        End Get
    End Property
    Public Property RemainingAmountAcno() As Double
        Set(ByVal Value As Double)
            mvarRemainingAmountAcno = Value
        End Set
        Get
            RemainingAmountAcno = mvarRemainingAmountAcno
        End Get
    End Property
    Public Property ChequeNumber() As Integer
        Set(ByVal Value As Integer)
            mvarChequeNumber = Value
        End Set
        Get
            ChequeNumber = mvarChequeNumber
        End Get
    End Property


    Public Property Particulars() As String
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
        Get
            Particulars = mvarParticulars
        End Get
    End Property
    Public Property NewPeriodMonths() As Short
        Set(ByVal Value As Short)
            mvarNewPeriodMonths = Value
        End Set
        Get
            NewPeriodMonths = mvarNewPeriodMonths
        End Get
    End Property
    Public Property NewPeriodDays() As Short
        Set(ByVal Value As Short)
            mvarNewPeriodDays = Value
        End Set
        Get
            NewPeriodDays = mvarNewPeriodDays
        End Get
    End Property
    Public Property Scheme() As Short
        Set(ByVal Value As Short)
            mvarScheme = Value
        End Set
        Get
            Scheme = mvarScheme
        End Get
    End Property
    Public Property RatePattern() As Short
        Set(ByVal Value As Short)
            mvarRatePattern = Value
        End Set
        Get
            RatePattern = mvarRatePattern
        End Get
    End Property
    Public Property Operator_Renamed() As Integer
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
        Get
            Operator_Renamed = mvarOperator
        End Get
    End Property
    Public Property Supervisor() As Integer
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
        Get
            Supervisor = mvarSupervisor
        End Get
    End Property
    Public Property Authorised() As Short
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
        Get
            Authorised = mvarAuthorised
        End Get
    End Property
    ''' <summary>
    ''' Renewal, extension and conversion each keep their own operator, supervisor, authorised flag
    ''' and amount, so filling one stage never overwrites another stage's values.
    ''' </summary>
    Public Property RenewalAmount() As Decimal
        Set(ByVal Value As Decimal)
            mvarRenewalAmount = Value
        End Set
        Get
            RenewalAmount = mvarRenewalAmount
        End Get
    End Property
    Public Property ExtMaturityAmount() As Decimal
        Set(ByVal Value As Decimal)
            mvarExtMaturityAmount = Value
        End Set
        Get
            ExtMaturityAmount = mvarExtMaturityAmount
        End Get
    End Property
    Public Property ExtMaturityDate() As Date
        Set(ByVal Value As Date)
            mvarExtMaturityDate = Value
        End Set
        Get
            ExtMaturityDate = mvarExtMaturityDate
        End Get
    End Property

    Public Property ExtFDRate() As Single
        Set(ByVal Value As Single)
            mvarExtFDRate = Value
        End Set
        Get
            ExtFDRate = mvarExtFDRate
        End Get
    End Property

    Public Property ExtensionSupervisor() As Integer
        Set(ByVal Value As Integer)
            mvarExtensionSupervisor = Value
        End Set
        Get
            ExtensionSupervisor = mvarExtensionSupervisor
        End Get
    End Property

    Public Property ExtensionOperator() As Integer
        Set(ByVal Value As Integer)
            mvarExtensionOperator = Value
        End Set
        Get
            ExtensionOperator = mvarExtensionOperator
        End Get
    End Property
    Public Property ExtensionAuthorised() As Short
        Set(ByVal Value As Short)
            mvarExtensionAuthorised = Value
        End Set
        Get
            ExtensionAuthorised = mvarExtensionAuthorised
        End Get
    End Property
    Public Property ExtensionNode() As Short
        Set(ByVal Value As Short)
            mvarExtensionNode = Value
        End Set
        Get
            ExtensionNode = mvarExtensionNode
        End Get
    End Property
    Public Property ConvSupervisor() As Integer
        Set(ByVal Value As Integer)
            mvarConvSupervisor = Value
        End Set
        Get
            ConvSupervisor = mvarConvSupervisor
        End Get
    End Property
    Public Property ConvOperator() As Integer
        Set(ByVal Value As Integer)
            mvarConvOperator = Value
        End Set
        Get
            ConvOperator = mvarConvOperator
        End Get
    End Property
    Public Property ConvAuthorised() As Short
        Set(ByVal Value As Short)
            mvarConvAuthorised = Value
        End Set
        Get
            ConvAuthorised = mvarConvAuthorised
        End Get
    End Property
    Public Property ConvNode() As Short
        Set(ByVal Value As Short)
            mvarConvNode = Value
        End Set
        Get
            ConvNode = mvarConvNode
        End Get
    End Property
    Public Property ConvMaturityAmount() As Decimal
        Set(ByVal Value As Decimal)
            mvarConvMaturityAmount = Value
        End Set
        Get
            ConvMaturityAmount = mvarConvMaturityAmount
        End Get
    End Property
    Public Property AutoRenewal() As Short
        Set(ByVal Value As Short)
            mvarAutoRenewal = Value
        End Set
        Get
            AutoRenewal = mvarAutoRenewal
        End Get
    End Property
    Public Property IntPaymentAcNo() As Double
        Set(ByVal Value As Double)
            mvarIntPaymentAcNo = Value
        End Set
        Get
            IntPaymentAcNo = mvarIntPaymentAcNo
        End Get
    End Property
    Public Property ConvToAcNo() As Double
        Set(ByVal Value As Double)
            mvarConvToAcNo = Value
        End Set
        Get
            ConvToAcNo = mvarConvToAcNo
        End Get
    End Property
    Public Property NoOfRenewal() As Short
        Set(ByVal Value As Short)
            mvarNoOfRenewal = Value
        End Set
        Get
            NoOfRenewal = mvarNoOfRenewal
        End Get
    End Property
    Public Property TotalRenewal() As Short
        Set(ByVal Value As Short)
            mvarTotalRenewal = Value
        End Set
        Get
            TotalRenewal = mvarTotalRenewal
        End Get
    End Property
    Public Property ToDepositNo() As Short
        Set(ByVal Value As Short)
            mvarToDepositNo = Value
        End Set
        Get
            ToDepositNo = mvarToDepositNo
        End Get
    End Property
    Public Property EffDate() As Date
        Set(ByVal Value As Date)
            mvarEffDate = Value
        End Set
        Get
            EffDate = mvarEffDate
        End Get
    End Property
    Public Property TrnAmount() As Decimal
        Set(ByVal Value As Decimal)
            mvarTrnAmount = Value
        End Set
        Get
            TrnAmount = mvarTrnAmount
        End Get
    End Property

    Public Property AuthorisationNode() As Integer
        Set(ByVal Value As Integer)
            mvarAuthorisationNode = Value
        End Set
        Get
            AuthorisationNode = mvarAuthorisationNode
        End Get
    End Property

    ''' <summary>
    ''' Storage for the NewFD* properties near the top of the class; the rate is Single, while the
    ''' maturity amount is Decimal.
    ''' </summary>
    Private mvarSglNewIntRate As Single
    Private mvarVarMatDate As Date
    Private mvarCurMatAmt As Decimal
    ''' <summary>
    ''' TaxRate and TotalIntAmt are plain Decimal stores; no calculation is attached to their
    ''' setters.
    ''' </summary>
    Private mvarTaxRate As Decimal
    Private mvarTotalIntAmt As Decimal


    Public Property TaxRate() As Decimal
        Set(ByVal Value As Decimal)
            mvarTaxRate = Value
        End Set
        Get
            TaxRate = mvarTaxRate
        End Get
    End Property
    Public Property TotalIntAmt() As Decimal
        Set(ByVal Value As Decimal)
            mvarTotalIntAmt = Value
        End Set
        Get
            TotalIntAmt = mvarTotalIntAmt
        End Get
    End Property

    ''' <summary>
    ''' Renew-to-another-scheme settings: the flag starts False, and the target account and deposit
    ''' number start at zero until set.
    ''' </summary>
    Private mvarRenewToOtherScheme As Boolean
    Private mvarRenewAcNo As Double
    Private mvarRenewDepNo As Integer

    Public Property RenewToOtherScheme() As Boolean
        Set(ByVal Value As Boolean)
            mvarRenewToOtherScheme = Value
        End Set
        Get
            RenewToOtherScheme = mvarRenewToOtherScheme
        End Get
    End Property

    Public Property RenewAcNo() As Double
        Set(ByVal Value As Double)
            mvarRenewAcNo = Value
        End Set
        Get
            RenewAcNo = mvarRenewAcNo
        End Get
    End Property

    ''' <summary>
    ''' Integer here, while DepositNumber and ToDepositNo are Short, so values above 32767 fit here
    ''' but not in those fields.
    ''' </summary>
    Public Property RenewDepNo() As Integer
        Set(ByVal Value As Integer)
            mvarRenewDepNo = Value
        End Set
        Get
            RenewDepNo = mvarRenewDepNo
        End Get
    End Property
    ''' <summary>
    ''' Starts False, like every Boolean field here, until a caller sets it.
    ''' </summary>
    Private mvarNewAcGenerate As Boolean
    Public Property NewAcGenerate() As Boolean
        Set(ByVal Value As Boolean)
            mvarNewAcGenerate = Value
        End Set
        Get
            NewAcGenerate = mvarNewAcGenerate
        End Get
    End Property
    Private mvarDailyAuto As Integer
    Public Property DailyAuto() As Integer
        Set(ByVal Value As Integer)
            mvarDailyAuto = Value
        End Set
        Get
            DailyAuto = mvarDailyAuto
        End Get
    End Property
    ''' <summary>
    ''' Second pair of interest/maturity codes; see the note on vcInterest for how their numbering
    ''' differs.
    ''' </summary>
    Private Const vcChkForIntDist As Byte = 1
    Private Const vcChkForMatDist As Byte = 2

    ''' <summary>
    ''' Stored as Short rather than Boolean, so the property accepts any Short value without
    ''' checking it.
    ''' </summary>
    Private mvarApplyToAllDeposits As Short
    Public Property ApplyToAllDeposits() As Short
        Set(ByVal Value As Short)
            mvarApplyToAllDeposits = Value
        End Set
        Get
            ApplyToAllDeposits = mvarApplyToAllDeposits
        End Get
    End Property
    Private mvarNewDepNo As Integer
    Private mvarDiffRate As Decimal
    ''' <summary>
    ''' DiffRate is Decimal, unlike the Single rate fields above.
    ''' </summary>
    Public Property DiffRate() As Decimal
        Set(ByVal Value As Decimal)
            mvarDiffRate = Value
        End Set
        Get
            DiffRate = mvarDiffRate
        End Get
    End Property
    ''' <summary>
    ''' Public enum field with no property; it holds the enum's zero value until assigned.
    ''' </summary>
    Public VoucherTakenFrom As ModuleTypesEnum

    Private mvarCashierAuto As Integer
    ''' <summary>
    ''' Plain Integer store for the cashier entry number, with no link to the CashierTrn object
    ''' below.
    ''' </summary>
    Public Property CashierAuto() As Integer
        Set(ByVal Value As Integer)
            mvarCashierAuto = Value
        End Set
        Get
            CashierAuto = mvarCashierAuto
        End Get
    End Property
    ''' <summary>
    ''' CashierTrn is Nothing until a caller assigns it, and blnUpdateCashier starts False; both are
    ''' public fields that any caller can set.
    ''' </summary>
    Public CashierTrn As bCashierTransactions
    Public blnUpdateCashier As Boolean
    ''' <summary>
    ''' Public field that the InsterstSlabs property also wraps, so writes through either name
    ''' change the same string.
    ''' </summary>
    Public mvarInsterstSlabs As String
#Region "mvarInsterstSlabs"
    ''' <summary>
    ''' Returns and stores mvarInsterstSlabs as given; it stays Nothing until one of the two paths
    ''' assigns it.
    ''' </summary>
    Public Property InsterstSlabs() As String
        Set(ByVal Value As String)
            mvarInsterstSlabs = Value
        End Set
        Get
            InsterstSlabs = mvarInsterstSlabs
        End Get
    End Property
#End Region
End Class
