' Holds the parameters of one account type for one branch as an in-memory object that callers fill
' and read through public properties. Each property reads or writes exactly one private mvar
' field. Only LateIntRoundOff and minbalchgtype convert between types on the way, and
' HOStartingDate and HOEndingDate can be read but not set from outside. No setter validates,
' raises events or touches bDataChanged, rsMain or the database, so values can be assigned in any
' order and are kept as given until overwritten. Every field starts at its type default except
' mvarIntAsPerRepaySch, which starts at 1, and rsMain, which starts as a new empty DataTable.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums

Partial Public Class bAccountTypeBr
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Flag for the IDisposable contract the class declares; it starts False, and none of the
    ''' properties here read or change it.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Fully qualified name of this class, kept as a Const so it is fixed at compile time and
    ''' shared by every instance.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAccountTypeBr"

    ''' <summary>
    ''' Each backing field below holds exactly what its property last received. Numeric fields start
    ''' at 0, Boolean fields at False, and String and Object fields at Nothing until a caller
    ''' assigns them.
    ''' </summary>
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Code and ProductCode are Short while BranchCode is Integer, so a caller passing an Integer
    ''' code above 32767 into these properties fails on conversion before the setter runs.
    ''' </summary>
    Private mvarCode As Short
    Private mvarProductCode As Short
    ''' <summary>
    ''' Short holds -32768 to 32767, which caps this day count and mvarMaximumProductDay at 32767;
    ''' nothing here keeps the minimum at or below the maximum.
    ''' </summary>
    Private mvarMinimumProductDay As Short
    Private mvarClearNetBalance As Short
    Private mvarAgainstClearing As Short
    Private mvarProductRoundOff As Decimal
    ''' <summary>
    ''' Integer field, so the largest value it can hold is 2,147,483,647.
    ''' </summary>
    Private mvarLastAccountNumber As Integer

    ''' <summary>
    ''' Most on/off style options in this class, such as this one, are Short rather than Boolean,
    ''' and their setters store any Short without limiting it to 0 or 1.
    ''' </summary>
    Private mvarTODoption As Short
    Private mvarClearingOption As Short
    Private mvarWithdrawalPassing As Short
    ''' <summary>
    ''' Each rate here sits beside its own Min and Max fields, but the three are independent
    ''' storage; no setter compares them.
    ''' </summary>
    Private mvarCreditInterestRate As Decimal
    Private mvarMinCreditInterestRate As Decimal
    Private mvarMaxCreditInterestRate As Decimal
    Private mvarCreditInterestRoundOff As Decimal
    Private mvarMinInterestTopay As Decimal
    Private mvarDebitInterestRate As Decimal
    Private mvarMinDebitInterestRate As Decimal
    Private mvarMaxDebitInterestRate As Decimal
    Private mvarDebitInterestRoundOff As Decimal
    Private mvarDebitInterestTocharge As Decimal
    Private mvarMinDebitInterestTocharge As Decimal
    Private mvarAgainstClgInterestRate As Decimal
    Private mvarMinAgainstClgRate As Decimal
    Private mvarMaxAgainstClgRate As Decimal
    Private mvarAgainstClgInterestTocharge As Decimal
    Private mvarMinAgainstClgInterestTocharge As Decimal


    ''' <summary>
    ''' The penal group follows the same layout as the debit and against-clearing groups: a rate, a
    ''' min and max rate, an amount to charge and a minimum amount to charge.
    ''' </summary>
    Private mvarPenalInterestRate As Decimal
    Private mvarminPenalRate As Decimal
    Private mvarmaxPenalRate As Decimal
    Private mvarPenalInterestTocharge As Decimal
    Private mvarMinPenalInterestTocharge As Decimal

    Private mvarInterestApplyDays As Short
    ''' <summary>
    ''' Declared Object rather than Date, so it can hold a Date, Nothing or DBNull.Value. The same
    ''' holds for every date field in this class, and readers must test and cast before using the
    ''' value as a date.
    ''' </summary>
    Private mvarNextInterestDueDate As Object
    Private mvarTaxRateOnInterestRate As Decimal
    Private mvarTaxRateOnInterestAmount As Decimal


    Private mvarAcountClosingCharges As Decimal
    Private mvarMinimumBalance As Decimal
    Private mvarChargesAppliedDate As Object
    Private mvarInt7Cumm As Short
    Private mvarLive As Short
    ''' <summary>
    ''' Typed String, so it can be Nothing or any text; no setter restricts it to a fixed set of
    ''' codes.
    ''' </summary>
    Private mvarChargesType As String
    Private mvarFreeLeafs As Integer
    Private mvarChargePerLeafs As Decimal
    ''' <summary>
    ''' Typed String, unlike the Decimal balance fields such as mvarMinimumBalance, so any numeric
    ''' use needs a conversion by the caller.
    ''' </summary>
    Private mvarChargeMinBalance As String
    Private mvarNoofMonthForCharges As Decimal
    Private mvarChargesCutOffDate As Object
    Private mvarInterestRatePattern As Short
    Private mvarHolidayInterest As Short
    Private mvarInterestAfterMaturity As Short
    Private mvarNoOfPartWithdrawal As Short
    Private mvarMinAmountWithdrawal As Decimal
    Private mvarInMultipleOfAmount As Decimal
    Private mvarMaxAmountPartWithdrawal As Decimal
    Private mvarReceiptNumber As Integer
    Private mvarReceiptAlpha As String
    Private mvarPassBookCharges As Short
    ''' <summary>
    ''' GL account number held as Double. Whole numbers are exact only up to 2^53
    ''' (9,007,199,254,740,992), and the same limit applies to mvarLateIntAcno,
    ''' mvarChargesPayableAccount and mvarPenalPayableAccount.
    ''' </summary>
    Private mvarGLAcForPBCharges As Double
    Private mvarPBChargesAmt As Decimal
    Private mvarCrCashTrnsLimit As Decimal
    Private mvarCrOtherLimit As Decimal
    Private mvarDrCashTrnsLimit As Decimal
    Private mvarDrOtherLimit As Decimal
    Private mvarTaxRateOnDrInterest As Decimal
    Private mvarTDSRateOnCrInterest As Decimal
    Private mvarFirstEntryCashAllowed As Short
    Private mvarFirstEntryClgAllowed As Short
    Private mvarFirstEntryTrfAllowed As Short
    Private mvarMinFirstEntryCashAmt As Decimal
    Private mvarMinFirstEntryClgAmt As Decimal
    Private mvarMinFirstEntryTrfAmt As Decimal
    ''' <summary>
    ''' Only these two date fields have no setter, so they change only through code inside the
    ''' class; callers see them through read-only properties.
    ''' </summary>
    Private mvarHOStartingDate As Object
    Private mvarHOEndingDate As Object
    Private mvarStartingDate As Object
    Private mvarEndingDate As Object
    Private mvarAllowIntOnPartMth As Short
    Private mvarMaximumProductDay As Short
    Private mvarIntroducerReqd As Short
    Private mvarMaxLimitAllowedPerAc As Decimal
    Private mvarMinLimitAllowedPerAc As Decimal

    ''' <summary>
    ''' Public field with no property wrapper; it starts as Nothing and keeps whatever text was last
    ''' written to it.
    ''' </summary>
    Public ErrorStr As String
    Private mvarTODAllowed As Short
    ''' <summary>
    ''' Byte limits this option to 0 to 255; assigning a wider value from outside fails at the
    ''' conversion into Byte.
    ''' </summary>
    Private mvarPassUnderDisWithLimit As Byte
    Private mvarMaxLimitPeriodDays As Short
    Private mvarMinLimitAmt As Decimal
    Private mvarMaxLimitAmt As Decimal
    Private mvarMinBalanceWithChqBook As Decimal
    Private mvarCurrencyCode As String
    ''' <summary>
    ''' The late-interest group mixes types: Boolean applicability, Double round-off, Decimal
    ''' minimum, Integer option and a Double account number.
    ''' </summary>
    Private mvarLateIntApplicable As Boolean
    ''' <summary>
    ''' Stored as Double although the LateIntRoundOff property exposes Decimal, so every read and
    ''' write goes through a conversion.
    ''' </summary>
    Private mvarLateIntRoundOff As Double
    Private mvarMinLateInterest As Decimal
    Private mvarApplyLateIntOn As Integer
    Private mvarLateIntAcno As Double
    Private mvarReceivableAccounting As Boolean
    Private mvarChargesPayableAccount As Double
    Private mvarPenalPayableAccount As Double
    Private mvarCreatePartyVoucher As Boolean
    Private mvarReceivableEntry As Boolean
    Private mvarReceivedCPI As Boolean
    Private mvarCheckTDBalForChg As Boolean

    Private mvarTDBalanceForMinBal As Decimal
    Private mvarPassbookPrintingAllow As Short
    Private mvarMinBalForIntCal As Decimal
    Private mvarIsForMobile As Short

    Private mvarCalcMinBalChgAcClose As Short
    Private mvarCalcAvgBalChgAcClose As Short
    Private mvarNominalMemberLoanLimit As Decimal

    ''' <summary>
    ''' Byte holds only 0 to 255, although the minbalchgtype property takes and returns Decimal, so
    ''' its setter narrows the value.
    ''' </summary>
    Private mvarminbalchgtype As Byte
    Private mvarMinDueInstalmentPartWithdrawal As Short
    Private mvarSBCAIntLastProvisionDate As Object
    Private mvarSBCAIntProvisionAmt As Decimal
    ''' <summary>
    ''' Starts False, and no setter in this class sets it, so assigning properties does not by
    ''' itself mark the object as changed.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' These three public fields have no property wrappers and start at 0 until a caller assigns
    ''' them.
    ''' </summary>
    Public iBatchID As Integer
    Public LastCorrectionOpr As Integer
    Public CorrectedNode As Integer
    ''' <summary>
    ''' The only field with a non-default initializer: a fresh instance reports IntAsPerRepaySch =
    ''' 1, while every other numeric setting reads 0 until set.
    ''' </summary>
    Private mvarIntAsPerRepaySch As Byte = 1
    Private mvarAllowTrnWithoutChqNo As Short
    Private mvarCalcPeriodicChargeAcClose As Short
    Private mvarChkFolioForSBInt As Short
    Private mvarMaxFolioForSBInt As Short
    Private mvarIntroEligiblePeriod As Short


    'Add AddEdit param for add edit
    Public AddEdit As EnumClass.AcAddEditEnum
    ''' <summary>
    ''' Each instance gets its own DataTable at construction, so rsMain is not Nothing on a new
    ''' object, but it has no columns or rows until something fills it.
    ''' </summary>
    Private rsMain As New DataTable




    '-----AllowIntOnPartMth New Adding 20-03-2003------------

    Public Property AllowIntOnPartMth() As Short
        Get
            ' The getter assigns to the property's own name, which VB returns as the property
            ' value, so each getter in this class hands back its field unchanged; the same pattern
            ' repeats for every property below.
            AllowIntOnPartMth = mvarAllowIntOnPartMth
        End Get
        Set(ByVal value As Short)
            mvarAllowIntOnPartMth = value
        End Set
    End Property

    ''' <summary>
    ''' Setter copies the value straight into mvarBranchCode; any Integer is accepted, including 0
    ''' and negatives.
    ''' </summary>
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    ''' <summary>
    ''' Short code; values are stored as given, and two instances may hold the same Code without any
    ''' check here.
    ''' </summary>
    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal value As Short)
            mvarCode = value
        End Set
    End Property

    Public Property ProductCode() As Short
        Get
            ProductCode = mvarProductCode
        End Get
        Set(ByVal value As Short)
            mvarProductCode = value
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of MaximumProductDay; setting a minimum of 30 and a maximum of 10 is
    ''' accepted as is.
    ''' </summary>
    Public Property MinimumProductDay() As Short
        Get
            MinimumProductDay = mvarMinimumProductDay
        End Get
        Set(ByVal value As Short)
            mvarMinimumProductDay = value
        End Set
    End Property

    Public Property ClearNetBalance() As Short
        Get
            ClearNetBalance = mvarClearNetBalance
        End Get
        Set(ByVal value As Short)
            mvarClearNetBalance = value
        End Set
    End Property

    Public Property AgainstClearing() As Short
        Get
            AgainstClearing = mvarAgainstClearing
        End Get
        Set(ByVal value As Short)
            mvarAgainstClearing = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal round-off step kept as given; no setter applies it to any amount, so it only takes
    ''' effect where a caller reads and uses it.
    ''' </summary>
    Public Property ProductRoundOff() As Decimal
        Get
            ProductRoundOff = mvarProductRoundOff
        End Get
        Set(ByVal value As Decimal)
            mvarProductRoundOff = value
        End Set
    End Property

    ''' <summary>
    ''' Plain stored value: nothing here increments it, so code that issues account numbers must
    ''' read it, add one and write it back itself.
    ''' </summary>
    Public Property LastAccountNumber() As Integer
        Get
            LastAccountNumber = mvarLastAccountNumber
        End Get
        Set(ByVal value As Integer)
            mvarLastAccountNumber = value
        End Set
    End Property

    Public Property TODoption() As Short
        Get
            TODoption = mvarTODoption
        End Get
        Set(ByVal value As Short)
            mvarTODoption = value
        End Set
    End Property

    Public Property ClearingOption() As Short
        Get
            ClearingOption = mvarClearingOption
        End Get
        Set(ByVal value As Short)
            mvarClearingOption = value
        End Set
    End Property

    Public Property WithdrawalPassing() As Short
        Get
            WithdrawalPassing = mvarWithdrawalPassing
        End Get
        Set(ByVal value As Short)
            mvarWithdrawalPassing = value
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of MinCreditInterestRate and MaxCreditInterestRate. For example,
    ''' setting 12 while the max is 10 is accepted, so any range check has to happen before the
    ''' value reaches this setter.
    ''' </summary>
    Public Property CreditInterestRate() As Decimal
        Get
            CreditInterestRate = mvarCreditInterestRate
        End Get
        Set(ByVal value As Decimal)
            mvarCreditInterestRate = value
        End Set
    End Property

    Public Property MinCreditInterestRate() As Decimal
        Get
            MinCreditInterestRate = mvarMinCreditInterestRate
        End Get
        Set(ByVal value As Decimal)
            mvarMinCreditInterestRate = value
        End Set
    End Property

    Public Property MaxCreditInterestRate() As Decimal
        Get
            MaxCreditInterestRate = mvarMaxCreditInterestRate
        End Get
        Set(ByVal value As Decimal)
            mvarMaxCreditInterestRate = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal keeps round-off steps such as 0.01 or 0.05 exactly, unlike the Double-backed
    ''' LateIntRoundOff.
    ''' </summary>
    Public Property CreditInterestRoundOff() As Decimal
        Get
            CreditInterestRoundOff = mvarCreditInterestRoundOff
        End Get
        Set(ByVal value As Decimal)
            mvarCreditInterestRoundOff = value
        End Set
    End Property

    Public Property MinInterestTopay() As Decimal
        Get
            MinInterestTopay = mvarMinInterestTopay
        End Get
        Set(ByVal value As Decimal)
            mvarMinInterestTopay = value
        End Set
    End Property

    ''' <summary>
    ''' Debit rate with the same layout as the credit rate: independent Min and Max fields and no
    ''' comparison between them.
    ''' </summary>
    Public Property DebitInterestRate() As Decimal
        Get
            DebitInterestRate = mvarDebitInterestRate
        End Get
        Set(ByVal value As Decimal)
            mvarDebitInterestRate = value
        End Set
    End Property

    Public Property MinDebitInterestRate() As Decimal
        Get
            MinDebitInterestRate = mvarMinDebitInterestRate
        End Get
        Set(ByVal value As Decimal)
            mvarMinDebitInterestRate = value
        End Set
    End Property

    Public Property MaxDebitInterestRate() As Decimal
        Get
            MaxDebitInterestRate = mvarMaxDebitInterestRate
        End Get
        Set(ByVal value As Decimal)
            mvarMaxDebitInterestRate = value
        End Set
    End Property

    Public Property DebitInterestRoundOff() As Decimal
        Get
            DebitInterestRoundOff = mvarDebitInterestRoundOff
        End Get
        Set(ByVal value As Decimal)
            mvarDebitInterestRoundOff = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal amount stored as given; it is not derived from DebitInterestRate or any other field
    ''' here.
    ''' </summary>
    Public Property DebitInterestTocharge() As Decimal
        Get
            DebitInterestTocharge = mvarDebitInterestTocharge
        End Get
        Set(ByVal value As Decimal)
            mvarDebitInterestTocharge = value
        End Set
    End Property

    Public Property MinDebitInterestTocharge() As Decimal
        Get
            MinDebitInterestTocharge = mvarMinDebitInterestTocharge
        End Get
        Set(ByVal value As Decimal)
            mvarMinDebitInterestTocharge = value
        End Set
    End Property

    Public Property AgainstClgInterestRate() As Decimal
        Get
            AgainstClgInterestRate = mvarAgainstClgInterestRate
        End Get
        Set(ByVal value As Decimal)
            mvarAgainstClgInterestRate = value
        End Set
    End Property

    ''' <summary>
    ''' The property name starts in lowercase while its field is mvarMinAgainstClgRate; VB names are
    ''' case-insensitive, so callers may use either casing.
    ''' </summary>
    Public Property minAgainstClgRate() As Decimal
        Get
            minAgainstClgRate = mvarMinAgainstClgRate
        End Get
        Set(ByVal value As Decimal)
            mvarMinAgainstClgRate = value
        End Set
    End Property

    Public Property maxAgainstClgRate() As Decimal
        Get
            maxAgainstClgRate = mvarMaxAgainstClgRate
        End Get
        Set(ByVal value As Decimal)
            mvarMaxAgainstClgRate = value
        End Set
    End Property

    ''' <summary>
    ''' Amount for the against-clearing group, kept separate from the rate and its minimum; no
    ''' setter links them.
    ''' </summary>
    Public Property AgainstClgInterestTocharge() As Decimal
        Get
            AgainstClgInterestTocharge = mvarAgainstClgInterestTocharge
        End Get
        Set(ByVal value As Decimal)
            mvarAgainstClgInterestTocharge = value
        End Set
    End Property

    Public Property MinAgainstClgInterestTocharge() As Decimal
        Get
            MinAgainstClgInterestTocharge = mvarMinAgainstClgInterestTocharge
        End Get
        Set(ByVal value As Decimal)
            mvarMinAgainstClgInterestTocharge = value
        End Set
    End Property


    Public Property PenalInterestRate() As Decimal
        Get
            PenalInterestRate = mvarPenalInterestRate
        End Get
        Set(ByVal value As Decimal)
            mvarPenalInterestRate = value
        End Set
    End Property

    ''' <summary>
    ''' Lowercase property over the lowercase field mvarminPenalRate; like every rate pair here, it
    ''' is not compared with maxPenalRate.
    ''' </summary>
    Public Property minPenalRate() As Decimal
        Get
            minPenalRate = mvarminPenalRate
        End Get
        Set(ByVal value As Decimal)
            mvarminPenalRate = value
        End Set
    End Property

    Public Property maxPenalRate() As Decimal
        Get
            maxPenalRate = mvarmaxPenalRate
        End Get
        Set(ByVal value As Decimal)
            mvarmaxPenalRate = value
        End Set
    End Property

    Public Property PenalInterestTocharge() As Decimal
        Get
            PenalInterestTocharge = mvarPenalInterestTocharge
        End Get
        Set(ByVal value As Decimal)
            mvarPenalInterestTocharge = value
        End Set
    End Property

    Public Property MinPenalInterestTocharge() As Decimal
        Get
            MinPenalInterestTocharge = mvarMinPenalInterestTocharge
        End Get
        Set(ByVal value As Decimal)
            mvarMinPenalInterestTocharge = value
        End Set
    End Property
    ''' <summary>
    ''' Short day count; values above 32767 cannot be stored, and 0 or negative values pass through
    ''' unchanged.
    ''' </summary>
    Public Property InterestApplyDays() As Short
        Get
            InterestApplyDays = mvarInterestApplyDays
        End Get
        Set(ByVal value As Short)
            mvarInterestApplyDays = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores whatever object it receives, so a String holding a formatted date stays a
    ''' String; no conversion to Date happens here.
    ''' </summary>
    Public Property NextInterestDueDate() As Object
        Get
            NextInterestDueDate = mvarNextInterestDueDate
        End Get
        Set(ByVal value As Object)
            mvarNextInterestDueDate = value
        End Set
    End Property

    ''' <summary>
    ''' Two separate tax settings, one a rate and one an amount. Each is stored on its own, and
    ''' neither is computed from the other.
    ''' </summary>
    Public Property TaxRateOnInterestRate() As Decimal
        Get
            TaxRateOnInterestRate = mvarTaxRateOnInterestRate
        End Get
        Set(ByVal value As Decimal)
            mvarTaxRateOnInterestRate = value
        End Set
    End Property

    Public Property TaxRateOnInterestAmount() As Decimal
        Get
            TaxRateOnInterestAmount = mvarTaxRateOnInterestAmount
        End Get
        Set(ByVal value As Decimal)
            mvarTaxRateOnInterestAmount = value
        End Set
    End Property
    ''' <summary>
    ''' Decimal amount held as given; nothing here subtracts it from or applies it to any balance.
    ''' </summary>
    Public Property AcountClosingCharges() As Decimal
        Get
            AcountClosingCharges = mvarAcountClosingCharges
        End Get
        Set(ByVal value As Decimal)
            mvarAcountClosingCharges = value
        End Set
    End Property

    Public Property MinimumBalance() As Decimal
        Get
            MinimumBalance = mvarMinimumBalance
        End Get
        Set(ByVal value As Decimal)
            mvarMinimumBalance = value
        End Set
    End Property

    ''' <summary>
    ''' Object-typed like the other dates, so Nothing, DBNull.Value or a Date can come back from
    ''' this getter.
    ''' </summary>
    Public Property ChargesAppliedDate() As Object
        Get
            ChargesAppliedDate = mvarChargesAppliedDate
        End Get
        Set(ByVal value As Object)
            mvarChargesAppliedDate = value
        End Set
    End Property

    ''' <summary>
    ''' Short option stored without limits; any Short from -32768 to 32767 is accepted.
    ''' </summary>
    Public Property Int7Cumm() As Short
        Get
            Int7Cumm = mvarInt7Cumm
        End Get
        Set(ByVal value As Short)
            mvarInt7Cumm = value
        End Set
    End Property
    ''' <summary>
    ''' Short rather than Boolean, so callers comparing it must use the numeric values they stored,
    ''' not True or False.
    ''' </summary>
    Public Property Live() As Short
        Get
            Live = mvarLive
        End Get
        Set(ByVal value As Short)
            mvarLive = value
        End Set
    End Property

    ''' <summary>
    ''' String setting that may be Nothing on a new instance; callers should test before calling
    ''' string methods on it.
    ''' </summary>
    Public Property ChargesType() As String
        Get
            ChargesType = mvarChargesType
        End Get
        Set(ByVal value As String)
            mvarChargesType = value
        End Set
    End Property

    ''' <summary>
    ''' FreeLeafs and ChargePerLeafs are stored separately, and nothing here combines them into a
    ''' charge amount.
    ''' </summary>
    Public Property FreeLeafs() As Integer
        Get
            FreeLeafs = mvarFreeLeafs
        End Get
        Set(ByVal value As Integer)
            mvarFreeLeafs = value
        End Set
    End Property

    Public Property ChargePerLeafs() As Decimal
        Get
            ChargePerLeafs = mvarChargePerLeafs
        End Get
        Set(ByVal value As Decimal)
            mvarChargePerLeafs = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the String field as stored, so Nothing or non-numeric text reaches the caller
    ''' unchanged.
    ''' </summary>
    Public Property ChargeMinBalance() As String
        Get
            ChargeMinBalance = mvarChargeMinBalance
        End Get
        Set(ByVal value As String)
            mvarChargeMinBalance = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal rather than a whole-number type, so fractional month counts such as 1.5 are accepted
    ''' and kept.
    ''' </summary>
    Public Property NoofMonthForCharges() As Decimal
        Get
            NoofMonthForCharges = mvarNoofMonthForCharges
        End Get
        Set(ByVal value As Decimal)
            mvarNoofMonthForCharges = value
        End Set
    End Property

    ''' <summary>
    ''' Object-typed cut-off date; no ordering against ChargesAppliedDate is enforced.
    ''' </summary>
    Public Property ChargesCutOffDate() As Object
        Get
            ChargesCutOffDate = mvarChargesCutOffDate
        End Get
        Set(ByVal value As Object)
            mvarChargesCutOffDate = value
        End Set
    End Property

    ''' <summary>
    ''' Short pattern selector stored without mapping to any named values in this class.
    ''' </summary>
    Public Property InterestRatePattern() As Short
        Get
            InterestRatePattern = mvarInterestRatePattern
        End Get
        Set(ByVal value As Short)
            mvarInterestRatePattern = value
        End Set
    End Property
    Public Property HolidayInterest() As Short
        Get
            HolidayInterest = mvarHolidayInterest
        End Get
        Set(ByVal value As Short)
            mvarHolidayInterest = value
        End Set
    End Property

    ''' <summary>
    ''' PBChargesAmt, GLAcForPBCharges and PassBookCharges form one group but are stored
    ''' independently; setting the amount does not switch the option on.
    ''' </summary>
    Public Property PBChargesAmt() As Decimal
        Get
            PBChargesAmt = mvarPBChargesAmt
        End Get
        Set(ByVal value As Decimal)
            mvarPBChargesAmt = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the Double GL account field directly, with no conversion, so large account numbers
    ''' keep Double's exactness limit.
    ''' </summary>
    Public Property GLAcForPBCharges() As Double
        Get
            GLAcForPBCharges = mvarGLAcForPBCharges
        End Get
        Set(ByVal value As Double)
            mvarGLAcForPBCharges = value
        End Set
    End Property


    Public Property PassBookCharges() As Short
        Get
            PassBookCharges = mvarPassBookCharges
        End Get
        Set(ByVal value As Short)
            mvarPassBookCharges = value
        End Set
    End Property


    Public Property InterestAfterMaturity() As Short
        Get
            InterestAfterMaturity = mvarInterestAfterMaturity
        End Get
        Set(ByVal value As Short)
            mvarInterestAfterMaturity = value
        End Set
    End Property

    ''' <summary>
    ''' Count of part withdrawals as Short; 0 and negatives are stored as given.
    ''' </summary>
    Public Property NoOfPartWithdrawal() As Short
        Get
            NoOfPartWithdrawal = mvarNoOfPartWithdrawal
        End Get
        Set(ByVal value As Short)
            mvarNoOfPartWithdrawal = value
        End Set
    End Property

    ''' <summary>
    ''' The withdrawal limits are not cross-checked. For example, MinAmountWithdrawal 500 with
    ''' MaxAmountPartWithdrawal 100 is accepted.
    ''' </summary>
    Public Property MinAmountWithdrawal() As Decimal
        Get
            MinAmountWithdrawal = mvarMinAmountWithdrawal
        End Get
        Set(ByVal value As Decimal)
            mvarMinAmountWithdrawal = value
        End Set
    End Property


    ''' <summary>
    ''' Stored as given; a value of 0 is accepted here, so any step check that divides by it needs
    ''' its own guard.
    ''' </summary>
    Public Property InMultipleOfAmount() As Decimal
        Get
            InMultipleOfAmount = mvarInMultipleOfAmount
        End Get
        Set(ByVal value As Decimal)
            mvarInMultipleOfAmount = value
        End Set
    End Property


    Public Property MaxAmountPartWithdrawal() As Decimal
        Get
            MaxAmountPartWithdrawal = mvarMaxAmountPartWithdrawal
        End Get
        Set(ByVal value As Decimal)
            mvarMaxAmountPartWithdrawal = value
        End Set
    End Property

    ''' <summary>
    ''' The number and its alpha prefix or suffix are stored separately. Nothing here joins them or
    ''' advances ReceiptNumber.
    ''' </summary>
    Public Property ReceiptNumber() As Integer
        Get
            ReceiptNumber = mvarReceiptNumber
        End Get
        Set(ByVal value As Integer)
            mvarReceiptNumber = value
        End Set
    End Property

    Public Property ReceiptAlpha() As String
        Get
            ReceiptAlpha = mvarReceiptAlpha
        End Get
        Set(ByVal value As String)
            mvarReceiptAlpha = value
        End Set
    End Property

    ''' <summary>
    ''' The four transaction limits, credit and debit for cash and other modes, are independent
    ''' Decimal values with no cross-checks.
    ''' </summary>
    Public Property CrCashTrnsLimit() As Decimal
        Get
            CrCashTrnsLimit = mvarCrCashTrnsLimit
        End Get
        Set(ByVal value As Decimal)
            mvarCrCashTrnsLimit = value
        End Set
    End Property


    Public Property CrOtherLimit() As Decimal
        Get
            CrOtherLimit = mvarCrOtherLimit
        End Get
        Set(ByVal value As Decimal)
            mvarCrOtherLimit = value
        End Set
    End Property


    ''' <summary>
    ''' The blank line inside this getter has no effect; it returns mvarDrCashTrnsLimit like the
    ''' others.
    ''' </summary>
    Public Property DrCashTrnsLimit() As Decimal
        Get

            DrCashTrnsLimit = mvarDrCashTrnsLimit
        End Get
        Set(ByVal value As Decimal)
            mvarDrCashTrnsLimit = value
        End Set
    End Property


    Public Property DrOtherLimit() As Decimal
        Get
            DrOtherLimit = mvarDrOtherLimit
        End Get
        Set(ByVal value As Decimal)
            mvarDrOtherLimit = value
        End Set
    End Property

    ''' <summary>
    ''' The tax and TDS rates for debit and credit interest are stored separately from
    ''' TaxRateOnInterestRate and TaxRateOnInterestAmount.
    ''' </summary>
    Public Property TaxRateOnDrInterest() As Decimal
        Get
            TaxRateOnDrInterest = mvarTaxRateOnDrInterest
        End Get
        Set(ByVal value As Decimal)
            mvarTaxRateOnDrInterest = value
        End Set
    End Property

    Public Property TDSRateOnCrInterest() As Decimal
        Get
            TDSRateOnCrInterest = mvarTDSRateOnCrInterest
        End Get
        Set(ByVal value As Decimal)
            mvarTDSRateOnCrInterest = value
        End Set
    End Property


    ''' <summary>
    ''' Each first-entry mode has a Short permission and a matching Decimal minimum. Setting a
    ''' minimum does not change the permission.
    ''' </summary>
    Public Property FirstEntryCashAllowed() As Short
        Get
            FirstEntryCashAllowed = mvarFirstEntryCashAllowed
        End Get
        Set(ByVal value As Short)
            mvarFirstEntryCashAllowed = value
        End Set
    End Property


    Public Property FirstEntryClgAllowed() As Short
        Get
            FirstEntryClgAllowed = mvarFirstEntryClgAllowed
        End Get
        Set(ByVal value As Short)
            mvarFirstEntryClgAllowed = value
        End Set
    End Property

    Public Property FirstEntryTrfAllowed() As Short
        Get
            FirstEntryTrfAllowed = mvarFirstEntryTrfAllowed
        End Get
        Set(ByVal value As Short)
            mvarFirstEntryTrfAllowed = value
        End Set
    End Property

    Public Property MinFirstEntryCashAmt() As Decimal
        Get
            MinFirstEntryCashAmt = mvarMinFirstEntryCashAmt
        End Get
        Set(ByVal value As Decimal)
            mvarMinFirstEntryCashAmt = value
        End Set
    End Property

    Public Property MinFirstEntryClgAmt() As Decimal
        Get
            MinFirstEntryClgAmt = mvarMinFirstEntryClgAmt
        End Get
        Set(ByVal value As Decimal)
            mvarMinFirstEntryClgAmt = value
        End Set
    End Property

    Public Property MinFirstEntryTrfAmt() As Decimal
        Get
            MinFirstEntryTrfAmt = mvarMinFirstEntryTrfAmt
        End Get
        Set(ByVal value As Decimal)
            mvarMinFirstEntryTrfAmt = value
        End Set
    End Property

    ''' <summary>
    ''' StartingDate and EndingDate are writable, unlike HOStartingDate and HOEndingDate, and no
    ''' ordering between them is checked.
    ''' </summary>
    Public Property StartingDate() As Object
        Get
            StartingDate = mvarStartingDate
        End Get
        Set(ByVal value As Object)
            mvarStartingDate = value
        End Set
    End Property


    Public Property EndingDate() As Object
        Get
            EndingDate = mvarEndingDate
        End Get
        Set(ByVal value As Object)
            mvarEndingDate = value
        End Set
    End Property


    ''' <summary>
    ''' Read-only: callers can read the field but cannot change it through this class's public
    ''' surface.
    ''' </summary>
    Public ReadOnly Property HOStartingDate() As Object
        Get
            HOStartingDate = mvarHOStartingDate
        End Get
    End Property

    Public ReadOnly Property HOEndingDate() As Object
        Get
            HOEndingDate = mvarHOEndingDate
        End Get
    End Property


    ''' <summary>
    ''' Maximum day count paired with MinimumProductDay but not compared with it.
    ''' </summary>
    Public Property MaximumProductDay() As Short
        Get
            MaximumProductDay = mvarMaximumProductDay
        End Get
        Set(ByVal value As Short)
            mvarMaximumProductDay = value
        End Set
    End Property
    ''' <summary>
    ''' Short option kept as given; it is separate from IntroEligiblePeriod.
    ''' </summary>
    Public Property IntroducerReqd() As Short
        Get
            IntroducerReqd = mvarIntroducerReqd
        End Get
        Set(ByVal value As Short)
            mvarIntroducerReqd = value
        End Set
    End Property
    '6/10/2011
    Public Property PassbookPrintingAllow() As Short
        Get
            PassbookPrintingAllow = mvarPassbookPrintingAllow
        End Get
        Set(ByVal value As Short)
            mvarPassbookPrintingAllow = value
        End Set
    End Property
    '6/10/2011
    Public Property MaxLimitAllowedPerAc() As Decimal
        Get
            MaxLimitAllowedPerAc = mvarMaxLimitAllowedPerAc
        End Get
        Set(ByVal value As Decimal)
            mvarMaxLimitAllowedPerAc = value
        End Set
    End Property

    Public Property MinLimitAllowedPerAc() As Decimal
        Get
            MinLimitAllowedPerAc = mvarMinLimitAllowedPerAc
        End Get
        Set(ByVal value As Decimal)
            mvarMinLimitAllowedPerAc = value
        End Set
    End Property


    Public Property TODAllowed() As Short
        Get
            TODAllowed = mvarTODAllowed
        End Get
        Set(ByVal value As Short)
            mvarTODAllowed = value
        End Set
    End Property


    ''' <summary>
    ''' Byte property over a Byte field, so only 0 to 255 can be assigned.
    ''' </summary>
    Public Property PassUnderDisWithLimit() As Byte
        Get
            PassUnderDisWithLimit = mvarPassUnderDisWithLimit
        End Get
        Set(ByVal value As Byte)
            mvarPassUnderDisWithLimit = value
        End Set
    End Property

    ''' <summary>
    ''' MaxLimitPeriodDays, MinLimitAmt and MaxLimitAmt are stored as given; a period above 32767
    ''' days cannot fit the Short.
    ''' </summary>
    Public Property MaxLimitPeriodDays() As Short
        Get
            MaxLimitPeriodDays = mvarMaxLimitPeriodDays
        End Get
        Set(ByVal value As Short)
            mvarMaxLimitPeriodDays = value
        End Set
    End Property

    Public Property MinLimitAmt() As Decimal
        Get
            MinLimitAmt = mvarMinLimitAmt
        End Get
        Set(ByVal value As Decimal)
            mvarMinLimitAmt = value
        End Set
    End Property

    Public Property MaxLimitAmt() As Decimal
        Get
            MaxLimitAmt = mvarMaxLimitAmt
        End Get
        Set(ByVal value As Decimal)
            mvarMaxLimitAmt = value
        End Set
    End Property

    Public Property MinBalanceWithChqBook() As Decimal
        Get
            MinBalanceWithChqBook = mvarMinBalanceWithChqBook
        End Get
        Set(ByVal value As Decimal)
            mvarMinBalanceWithChqBook = value
        End Set
    End Property
    ''' <summary>
    ''' Currency code as a String, stored without length or format checks.
    ''' </summary>
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal value As String)
            mvarCurrencyCode = value
        End Set
    End Property

    ''' <summary>
    ''' One of the few true Boolean settings; a new instance reads False here.
    ''' </summary>
    Public Property LateIntApplicable() As Boolean
        Get
            LateIntApplicable = mvarLateIntApplicable
        End Get
        Set(ByVal value As Boolean)
            mvarLateIntApplicable = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal in, Double stored, Decimal out. Decimal-from-Double conversion keeps about 15
    ''' significant digits, so 0.05 reads back as 0.05, but 1.2345678901234567 reads back as
    ''' 1.23456789012346.
    ''' </summary>
    Public Property LateIntRoundOff() As Decimal
        Get
            LateIntRoundOff = CType(mvarLateIntRoundOff, Decimal)
        End Get
        Set(ByVal value As Decimal)
            mvarLateIntRoundOff = CType(value, Double)
        End Set
    End Property

    Public Property MinLateInterest() As Decimal
        Get
            MinLateInterest = mvarMinLateInterest
        End Get
        Set(ByVal value As Decimal)
            mvarMinLateInterest = value
        End Set
    End Property

    ''' <summary>
    ''' Integer option, wider than the Short options used elsewhere; it is stored without mapping to
    ''' named values.
    ''' </summary>
    Public Property ApplyLateIntOn() As Integer
        Get
            ApplyLateIntOn = mvarApplyLateIntOn
        End Get
        Set(ByVal value As Integer)
            mvarApplyLateIntOn = value
        End Set
    End Property
    ''' <summary>
    ''' Account number exposed as Double, with the 2^53 limit on exact whole numbers.
    ''' </summary>
    Public Property LateIntAcno() As Double
        Get
            LateIntAcno = mvarLateIntAcno
        End Get
        Set(ByVal value As Double)
            mvarLateIntAcno = value
        End Set
    End Property

    ''' <summary>
    ''' Boolean settings in this block start False on a new instance and pass straight through their
    ''' setters.
    ''' </summary>
    Public Property ReceivableAccounting() As Boolean
        Get
            ReceivableAccounting = mvarReceivableAccounting
        End Get
        Set(ByVal value As Boolean)
            mvarReceivableAccounting = value
        End Set
    End Property

    ''' <summary>
    ''' The payable-account numbers are Double, matching mvarGLAcForPBCharges and mvarLateIntAcno.
    ''' </summary>
    Public Property ChargesPayableAccount() As Double
        Get
            ChargesPayableAccount = mvarChargesPayableAccount
        End Get
        Set(ByVal value As Double)
            mvarChargesPayableAccount = value
        End Set
    End Property

    Public Property PenalPayableAccount() As Double
        Get
            PenalPayableAccount = mvarPenalPayableAccount
        End Get
        Set(ByVal value As Double)
            mvarPenalPayableAccount = value
        End Set
    End Property


    Public Property CreatePartyVoucher() As Boolean
        Get
            CreatePartyVoucher = mvarCreatePartyVoucher
        End Get
        Set(ByVal value As Boolean)
            mvarCreatePartyVoucher = value
        End Set
    End Property

    Public Property ReceivableEntry() As Boolean
        Get
            ReceivableEntry = mvarReceivableEntry
        End Get
        Set(ByVal value As Boolean)
            mvarReceivableEntry = value
        End Set
    End Property


    Public Property ReceivedCPI() As Boolean
        Get
            ReceivedCPI = mvarReceivedCPI
        End Get
        Set(ByVal value As Boolean)
            mvarReceivedCPI = value
        End Set

    End Property

    ''' <summary>
    ''' CheckTDBalForChg and TDBalanceForMinBal are stored separately; the Boolean does not gate
    ''' what the Decimal holds.
    ''' </summary>
    Public Property CheckTDBalForChg() As Boolean
        Get
            CheckTDBalForChg = mvarCheckTDBalForChg
        End Get
        Set(ByVal value As Boolean)
            mvarCheckTDBalForChg = value
        End Set
    End Property


    Public Property TDBalanceForMinBal() As Decimal
        Get
            TDBalanceForMinBal = mvarTDBalanceForMinBal
        End Get
        Set(ByVal value As Decimal)
            mvarTDBalanceForMinBal = value
        End Set
    End Property

    '9/10/2011
    Public Property MinBalForIntCal() As Decimal
        Get
            MinBalForIntCal = mvarMinBalForIntCal
        End Get
        Set(ByVal value As Decimal)
            mvarMinBalForIntCal = value
        End Set
    End Property
    '9/10/2011
    Public Property IsForMobile() As Short
        Get
            IsForMobile = mvarIsForMobile
        End Get
        Set(ByVal value As Short)
            mvarIsForMobile = value
        End Set
    End Property

    '10/10/2011
    Public Property CalcMinBalChgAcClose() As Short
        Get
            CalcMinBalChgAcClose = mvarCalcMinBalChgAcClose
        End Get
        Set(ByVal value As Short)
            mvarCalcMinBalChgAcClose = value
        End Set
    End Property
    Public Property CalcAvgBalChgAcClose() As Short
        Get
            CalcAvgBalChgAcClose = mvarCalcAvgBalChgAcClose
        End Get
        Set(ByVal value As Short)
            mvarCalcAvgBalChgAcClose = value
        End Set
    End Property


    ''' <summary>
    ''' Decimal limit stored as given, with no link to MaxLimitAllowedPerAc or MaxLimitAmt.
    ''' </summary>
    Public Property NominalMemberLoanLimit() As Decimal
        Get
            NominalMemberLoanLimit = mvarNominalMemberLoanLimit
        End Get
        Set(ByVal value As Decimal)
            mvarNominalMemberLoanLimit = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal property over a Byte field. The getter widens without loss, but the setter uses
    ''' CByte, which rounds half to even: 2.5 becomes 2, 3.5 becomes 4, and 256 or -1 throw an
    ''' OverflowException.
    ''' </summary>
    Public Property minbalchgtype() As Decimal
        Get
            minbalchgtype = mvarminbalchgtype
        End Get
        Set(ByVal value As Decimal)
            mvarminbalchgtype = CByte(value)
        End Set
    End Property

    ''' <summary>
    ''' Object-typed provision date; like the other dates, it may hold Nothing or DBNull.Value.
    ''' </summary>
    Public Property SBCAIntLastProvisionDate() As Object
        Get
            SBCAIntLastProvisionDate = mvarSBCAIntLastProvisionDate
        End Get
        Set(ByVal value As Object)
            mvarSBCAIntLastProvisionDate = value
        End Set
    End Property


    ''' <summary>
    ''' Decimal provision amount stored independently of SBCAIntLastProvisionDate; setting one does
    ''' not touch the other.
    ''' </summary>
    Public Property SBCAIntProvisionAmt() As Decimal
        Get
            SBCAIntProvisionAmt = mvarSBCAIntProvisionAmt
        End Get
        Set(ByVal value As Decimal)
            mvarSBCAIntProvisionAmt = value
        End Set
    End Property

    ''' <summary>
    ''' Short count stored without limits, separate from NoOfPartWithdrawal.
    ''' </summary>
    Public Property MinDueInstalmentPartWithdrawal() As Short
        Get
            MinDueInstalmentPartWithdrawal = mvarMinDueInstalmentPartWithdrawal
        End Get
        Set(ByVal value As Short)
            mvarMinDueInstalmentPartWithdrawal = value
        End Set
    End Property


    ''' <summary>
    ''' Byte property whose field starts at 1, so a new instance returns 1 here until a caller
    ''' assigns another value from 0 to 255.
    ''' </summary>
    Public Property IntAsPerRepaySch() As Byte
        Get
            IntAsPerRepaySch = mvarIntAsPerRepaySch
        End Get
        Set(ByVal value As Byte)
            mvarIntAsPerRepaySch = value
        End Set
    End Property


    ''' <summary>
    ''' Short option held as given; no check against any other cheque setting happens here.
    ''' </summary>
    Public Property AllowTrnWithoutChqNo() As Short
        Get
            AllowTrnWithoutChqNo = mvarAllowTrnWithoutChqNo
        End Get
        Set(ByVal value As Short)
            mvarAllowTrnWithoutChqNo = value
        End Set
    End Property

    Public Property CalcPeriodicChargeAcClose() As Short
        Get
            CalcPeriodicChargeAcClose = mvarCalcPeriodicChargeAcClose
        End Get
        Set(ByVal value As Short)
            mvarCalcPeriodicChargeAcClose = value
        End Set
    End Property

    ''' <summary>
    ''' ChkFolioForSBInt and MaxFolioForSBInt are stored separately; a nonzero check value does not
    ''' require a positive maximum.
    ''' </summary>
    Public Property ChkFolioForSBInt() As Short
        Get
            ChkFolioForSBInt = mvarChkFolioForSBInt
        End Get
        Set(ByVal value As Short)
            mvarChkFolioForSBInt = value
        End Set
    End Property

    Public Property MaxFolioForSBInt() As Short
        Get
            MaxFolioForSBInt = mvarMaxFolioForSBInt
        End Get
        Set(ByVal value As Short)
            mvarMaxFolioForSBInt = value
        End Set
    End Property


    ''' <summary>
    ''' Short period value stored as given, with no unit conversion in this class.
    ''' </summary>
    Public Property IntroEligiblePeriod() As Short
        Get
            IntroEligiblePeriod = mvarIntroEligiblePeriod
        End Get
        Set(ByVal value As Short)
            mvarIntroEligiblePeriod = value
        End Set
    End Property

End Class
