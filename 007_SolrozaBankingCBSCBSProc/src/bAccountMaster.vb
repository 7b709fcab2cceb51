' Holds the in-memory state of one account master record in private fields exposed through
' properties: balances, interest accruals and their application dates, clearing amounts, charge
' settings, turnover statistics, limits, penal and NPA settings, and risk markers. Nearly every
' property is a plain pass-through. Its getter returns the field and its setter stores the value
' without checks, so callers may assign in any order and must keep values in range themselves.
' NetBalance and WithdrawableFund are read-only and recompute from other properties and the flexi
' fields on each read, so they reflect whatever was last assigned. Option Strict Off lets several
' properties convert implicitly between their declared type and a differently typed backing field.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Partial Public Class bAccountMaster
    Inherits BusinessCommon
    Implements IDisposable

#Region "Class Level Declarations"
    ''' <summary>
    ''' Fully qualified class name held as a constant string. Being Const, it is fixed at compile
    ''' time and shared by every instance instead of being stored per object.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAccountMaster"

    ''' <summary>
    ''' Disposal flag for the IDisposable contract the class declares. It is False on every newly
    ''' created instance.
    ''' </summary>
    Private disposed As Boolean = False

    ''' <summary>
    ''' Flexi account number and balance, kept apart from the ordinary property set. Neither has a
    ''' setter, so only code inside the class can change them, and both start at zero. FlxBalance
    ''' feeds both FlexiBalance and WithdrawableFund.
    ''' </summary>
    Private FlxAccountNo As Double
    Private FlxBalance As Decimal

#End Region

#Region "Class Level Variables"

    ''' <summary>
    ''' Backing store for BranchCode. Like the other mvar fields, it starts at its type's default
    ''' until a setter or the class assigns it: 0 for numerics, Nothing for String and Object, and
    ''' Date's default value for Date.
    ''' </summary>
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Account number kept as a Double. Double holds whole numbers exactly only up to 2^53, so a
    ''' longer account number would lose its low digits.
    ''' </summary>
    Private mvarAcno As Double
    ''' <summary>
    ''' Interest indicators are Short, with range -32768 to 32767. Under Option Strict Off, an
    ''' Integer outside that range passed to the property throws OverflowException at the
    ''' conversion, before the setter runs.
    ''' </summary>
    Private mvarInterestIndCr As Short
    Private mvarInterestIndDr As Short
    Private mvarInterestIndPenal As Short
    Private mvarInterestIndFLDSIQ As Short
    Private mvarCrInterest As Decimal
    ''' <summary>
    ''' Application dates are typed Object rather than Date. They can therefore hold Nothing or
    ''' DBNull as well as a Date, and a reader has to check which it got before using it as a Date.
    ''' </summary>
    Private mvarCrInterestApplDate As Object
    Private mvarDrInterest As Decimal
    Private mvarDrInterestApplDate As Object
    Private mvarPenalInterest As Decimal
    Private mvarPenalAccumulatedInt As Decimal
    Private mvarFLDSIQInterest As Decimal
    Private mvarFLDSIQAccumulatedInt As Decimal
    Private mvarAgClgInterest As Decimal
    Private mvarAgClgInterestApplDate As Object
    Private mvarAccumulatedInt As Decimal
    ''' <summary>
    ''' Decimal amount despite the indicator-style name. InterestInd7 reads and writes it as
    ''' Decimal, with no conversion.
    ''' </summary>
    Private mvarInterestInd7 As Decimal
    Private mvarNPAInterest As Decimal
    ''' <summary>
    ''' PendingClg and DraftClg are two of the four terms NetBalance adds. ClearBalance and
    ''' AccumulatedInt are the other two.
    ''' </summary>
    Private mvarPendingClg As Decimal
    Private mvarDraftClg As Decimal

    ''' <summary>
    ''' ClearBalance is the first term of both NetBalance and WithdrawableFund, so it is the only
    ''' figure both derived balances share apart from none of the others.
    ''' </summary>
    Private mvarClearBalance As Decimal
    Private mvarLastOperationDate As Object
    Private mvarMonthMinBal As Decimal
    ''' <summary>
    ''' FreezingAmount is subtracted in WithdrawableFund, lowering the withdrawable figure one for
    ''' one. It plays no part in NetBalance.
    ''' </summary>
    Private mvarFreezingAmount As Decimal
    Private mvarFiscalAmount As Decimal
    Private mvarPenalForcible As Short

    Private mvarPenalOnLimitRen As Short
    Private mvarPenalOnDocRen As Short
    Private mvarPenalOnStockRen As Short
    Private mvarPenalOnQISRen As Short
    Private mvarPenalOnInsuranceRen As Short
    Private mvarPenalOnNPA As Short
    Private mvarPenalApply As Short
    ''' <summary>
    ''' Charge settings are Strings, not amounts. They are stored verbatim with no parsing or
    ''' validation here, and stay Nothing until assigned.
    ''' </summary>
    Private mvarClosingCharges As String
    Private mvarChequeBookIssueCharges As String
    Private mvarStopPaymentCharges As String
    Private mvarStatementCharges As String
    Private mvarClgReturnCharges As String
    Private mvarDDIssueCharges As String
    Private mvarBCIssueCharges As String
    Private mvarOCCCharges As String
    Private mvarOBCCharges As String
    Private mvarFolioCharges As String
    Private mvarCrTurnOver As Decimal
    Private mvarDrTurnOver As Decimal
    Private mvarMaxCr As Decimal
    Private mvarMaxDr As Decimal
    Private mvarMinCr As Decimal
    Private mvarMinDr As Decimal
    Private mvarAverage As Decimal
    Private mvarWithBalLimit As Decimal
    Private mvarPremium As Decimal
    Private mvarPLR As Short
    Private mvarNPAAmount As Decimal
    Private mvarNPACode As Short
    Private mvarNpaDate As Object
    Private mvarCharges As Decimal
    Private mvarJoint As Short
    ''' <summary>
    ''' ShadowCr is added and ShadowDr subtracted in WithdrawableFund. Neither affects NetBalance.
    ''' </summary>
    Private mvarShadowCr As Decimal
    Private mvarShadowDr As Decimal
    Private mvarUnrecoverCharg As Decimal
    Private mvarSilentInterest As Decimal
    ''' <summary>
    ''' DrawingPower, Limit and StockValue are exposed only through read-only properties, so only
    ''' code inside this class can assign them. DrawingPower is also a term of WithdrawableFund.
    ''' </summary>
    Private mvarDrawingPower As Decimal
    Private mvarLimit As Decimal
    Private mvarStockValue As Decimal

    ''' <summary>
    ''' Renewal and due dates are Object fields behind read-only properties. They may hold Nothing,
    ''' DBNull or a Date, and only the class itself can set them.
    ''' </summary>
    Private mvarLimitRenewalDate As Object
    Private mvarDocumentRenewalDate As Object
    Private mvarStockDueDate As Object
    Private mvarInsuranceDueDate As Object

    Private mvarIntroducerAcno As Double
    Private mvarIntroducerName As String
    Private mvarQISApplicable As Short
    Private mvarQISFrequency As Short
    Private mvarPLRPattern As Short
    Private mvarPLRRate As Decimal
    Private mvarPLRMarginRate As Decimal

    ''' <summary>
    ''' DocumentDate follows the same pattern: an Object field exposed read-only through
    ''' DocumentDate.
    ''' </summary>
    Private mvarDocumentDate As Object

    ''' <summary>
    ''' AddEdit is a public field with no property wrapper. Any caller can overwrite it directly,
    ''' and it starts at the enum's zero value.
    ''' </summary>
    Public AddEdit As Solroza.Banking.CBS.Enums.EnumClass.AcAddEditEnum
    ''' <summary>
    ''' Public field, 0 until a caller assigns it.
    ''' </summary>
    Public iCorrectionBatchID As Integer
    Private mvarSignatoriesMemo As String


    Private mvarInterestGracePrd As Short
    Private mvarDrServiceChgAcno As Double
    Private mvarIntCalcStDate As Object
    Private mvarIntCrToOwnAc As Short
    Private mvarIntDrToOwnAc As Short
    Private mvarTrnThruABB As Short
    Private mvarTrnThruNet As Short
    Private mvarIntCrToOtherAc As Short
    Private mvarIntDrToOtherAc As Short
    Private mvarDeath As Short
    Private mvarInsolvent As Short
    ''' <summary>
    ''' LimitSanctionedDate is Object and read-only from outside, like the other limit and renewal
    ''' dates.
    ''' </summary>
    Private mvarLimitSanctionedDate As Object
    'Added to variable fo Penal Patterns of Credit Documents Stock and Insurance-----------------
    'They are required to store the no. of pattern code for these inorder to access date for
    'calculating penals.
    'If these variable are not added then we will have to repeat respective functions every time
    'whenever we come for penals calculation.
    Private mvarCrPattern As Short
    ''' <summary>
    ''' Each penal pattern is a separate Short. Setting one does not change the others or the
    ''' matching PenalOn flags.
    ''' </summary>
    Private mvarLimitPenalPattern As Short
    Private mvarDocPenalPattern As Short
    Private mvarStockPenalPattern As Short
    Private mvarInsPenalPattern As Short
    Private mvarQISPenalPattern As Short

    ''' <summary>
    ''' Tax amounts are Decimal, so they keep exact decimal fractions rather than binary
    ''' approximations.
    ''' </summary>
    Private mvarTaxOnCrInt As Decimal
    Private mvarTaxOnDrInt As Decimal
    Private mvarIntFromDate As Object
    Private mvarIntToDate As Object

    ''' <summary>
    ''' These two are stored as Decimal while their properties are Byte. On set, a Byte widens to
    ''' Decimal without loss. On get, the Decimal narrows to Byte, rounding a fraction to even (0.5
    ''' to 0, 1.5 to 2) and throwing OverflowException outside 0 to 255.
    ''' </summary>
    Private mvarIsOverDrawnAfterIntAppl As Decimal
    Private mvarIsOverDrawnBeforeIntAppl As Decimal
    
    ''' <summary>
    ''' CallBackStatus backing field, Short with default 0.
    ''' </summary>
    Private mvarCallBackStatus As Short

    ''' <summary>
    ''' ClosingPeriodChg and LastChgApplDate are independent. Setting one does not touch the other.
    ''' </summary>
    Private mvarClosingPeriodChg As Decimal
    Private mvarLastChgApplDate As Object


    ''' <summary>
    ''' Public Boolean field, False on construction. Nothing in this class sets it when a property
    ''' changes, so it reflects only what callers write.
    ''' </summary>
    Public bDataChanged As Boolean
    ''' <summary>
    ''' ProcessModified backing field, Short with default 0.
    ''' </summary>
    Private mvarProcessModified As Short

    ''' <summary>
    ''' Public field, 0 until a caller assigns it.
    ''' </summary>
    Public lngUserID As Integer
    ''' <summary>
    ''' NPA marker held as a Short, separate from NPACode, NPASubcode and NPAProjectedCode.
    ''' </summary>
    Private mvarNPA As Short

    ''' <summary>
    ''' Date-typed fields cannot hold Nothing as an unset marker. An unassigned one reads back as
    ''' Date's default value, which looks the same as an explicit assignment of that value.
    ''' </summary>
    Private mvarLastNPACalDate As Date
    Private mvarTODDate As Date
    Private mvarLastNPAProvRevDate As Date
    ''' <summary>
    ''' Integer count, defaulting to 0.
    ''' </summary>
    Private mvarNoOfUnitsEarned As Integer
    Private mvarCrCashTurnOver As Decimal
    Private mvarDrCashTurnOver As Decimal
    Private mvarAgainstClgLimit As Decimal

    ''' <summary>
    ''' Public reference to a bChangeHistory. Its declaration does not create an instance, so it is
    ''' Nothing until someone assigns it.
    ''' </summary>
    Public objHist As bChangeHistory

    ''' <summary>
    ''' Private DataTable that no property exposes. It is Nothing until the class assigns it.
    ''' </summary>
    Private rsMain As System.Data.DataTable
    Private mvarPPFAgentCode As Integer
    Private mvarDailyWithLimit As Decimal
    Private mvarWeeklyWithLimit As Decimal
    Private mvarWeeklyDrTurnOver As Decimal
    Private mvarPenalInterestInd7 As Decimal
    Private mvarPenalOnPrn As Decimal
    Private mvarPenalOnInt As Decimal
    Private mvarInsuranceChg As Decimal
    Private mvarNPAProjectedCode As Short
    ''' <summary>
    ''' Defaults to False. CheckRenewals stores it without affecting any penal flag.
    ''' </summary>
    Private mvarCheckRenewals As Boolean

    Private mvarSourceOfFund As Short
    Private mvarOtherSource As String
    Private mvarPurposeOfAc As String
    Private mvarRiskcategory As Short
    Private mvaropenby As String

    Private mvarLetterReceived As Short
    Private mvarNPASubcode As Short

    'Tran Variables
    Private mvarRiskcategoryType As Short
    ''' <summary>
    ''' Tran risk fields are kept separately from Riskcategory and RiskcategoryType. Writing one set
    ''' does not copy into the other.
    ''' </summary>
    Private mvarRiskCategoryTypeTran As Short
    Private mvarRiskCategoryTran As Short
    Private mvarCrQtrCashTurnOver As Decimal
    Private mvarDrQtrCashTurnOver As Decimal
    ''' <summary>
    ''' Date, so it shares the unset-default caveat of the other Date fields.
    ''' </summary>
    Private mvarAgainstClgLmtRenewDate As Date

    Private mvarrevInterestInd7 As Decimal

    ''' <summary>
    ''' Monthly turnovers are independent of CrTurnOver and DrTurnOver. No property keeps them in
    ''' step.
    ''' </summary>
    Private mvarCrMonthlyTurnOver As Decimal
    Private mvarDrMonthlyTurnOver As Decimal
    Private mvarRiskCategoryCr As Short
    Private mvarRiskLastReviewDate As Date
    Private mvarRiskNextReviewDate As Date
    Private mvarPendingCharges As Decimal

    ''' <summary>
    ''' Decimal rate with no range check on assignment.
    ''' </summary>
    Private mvarMoratoriumDrIntRate As Decimal

    ''' <summary>
    ''' Byte backing RateType. Values are limited to 0 through 255, and the property and field share
    ''' the type, so no conversion happens.
    ''' </summary>
    Private mvarratetype As Byte
    Private mvarloantenure As Integer
    ''' <summary>
    ''' Integer backing FixedFlaotPatterncode, used under that name as it stands.
    ''' </summary>
    Private mvarFixedFlaotPatterncode As Integer
    Private mvarminSpreadRate As Decimal
    Private mvarmaxSpreadRate As Decimal


    ''' <summary>
    ''' Integer store for a property declared Decimal. The narrowing conversion happens in
    ''' MonthForFixedRate's setter.
    ''' </summary>
    Private mvarMonthForFixedRate As Integer
   


    ''' <summary>
    ''' LogNumber and ApplicationNumber have no link to the account number fields. Each is stored as
    ''' given.
    ''' </summary>
    Private mvarLogNumber As Integer
    Private mvarApplicationNumber As String

    ''' <summary>
    ''' Public flag explicitly initialised to False, the same value Boolean defaults to. Any caller
    ''' can overwrite it directly.
    ''' </summary>
    Public blnNotReqLimitAndFlexi As Boolean = False

#End Region


#Region "Properties"


    ''' <summary>
    ''' Nothing ties minSpreadRate to maxSpreadRate. A minimum above the maximum is stored as given.
    ''' </summary>
    Public Property minSpreadRate() As Decimal
        Get
            Return mvarminSpreadRate
        End Get
        Set(ByVal Value As Decimal)
            mvarminSpreadRate = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored without comparison to minSpreadRate, so the range is only as consistent as the caller
    ''' makes it.
    ''' </summary>
    Public Property maxSpreadRate() As Decimal
        Get
            Return mvarmaxSpreadRate
        End Get
        Set(ByVal Value As Decimal)
            mvarmaxSpreadRate = Value
        End Set
    End Property

    ''' <summary>
    ''' Declared Decimal but backed by an Integer. A set rounds to even (2.5 to 2, 3.5 to 4) and
    ''' throws OverflowException beyond Integer range. A get widens the stored Integer back, so any
    ''' fraction written is lost.
    ''' </summary>
    Public Property MonthForFixedRate() As Decimal
        Get
            Return mvarMonthForFixedRate
        End Get
        Set(ByVal Value As Decimal)
            mvarMonthForFixedRate = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of LastChgApplDate.
    ''' </summary>
    Public Property ClosingPeriodChg() As Decimal
        Get
            Return mvarClosingPeriodChg
        End Get
        Set(ByVal Value As Decimal)
            mvarClosingPeriodChg = Value
        End Set
    End Property

    ''' <summary>
    ''' Byte property: under Option Strict Off, an Integer of 256 or more passed in throws
    ''' OverflowException before the setter runs.
    ''' </summary>
    Public Property RateType() As Byte
        Get
            Return mvarratetype
        End Get
        Set(ByVal Value As Byte)
            mvarratetype = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer tenure, stored without a lower bound, so zero or negative values are accepted.
    ''' </summary>
    Public Property loantenure() As Integer
        Get

            Return mvarloantenure
        End Get
        Set(ByVal Value As Integer)
            mvarloantenure = Value
        End Set
    End Property

    ''' <summary>
    ''' Pass-through for the pattern code.
    ''' </summary>
    Public Property FixedFlaotPatterncode() As Integer
        Get

            Return mvarFixedFlaotPatterncode
        End Get
        Set(ByVal Value As Integer)
            mvarFixedFlaotPatterncode = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigning to the property name inside Get sets the value returned, which is equivalent to
    ''' Return. The class mixes both styles with no difference in behaviour.
    ''' </summary>
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property



    ''' <summary>
    ''' Returns the Double as stored. Callers formatting it as text must avoid exponent notation for
    ''' long numbers themselves.
    ''' </summary>
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    ''' <summary>
    ''' Indicator stored as given. No mapping from codes to meanings is applied here.
    ''' </summary>
    Public Property InterestIndCr() As Short
        Get

            InterestIndCr = mvarInterestIndCr
        End Get
        Set(ByVal Value As Short)
            mvarInterestIndCr = Value
        End Set
    End Property


    ''' <summary>
    ''' Debit counterpart of InterestIndCr, with the same unchecked Short range.
    ''' </summary>
    Public Property InterestIndDr() As Short
        Get

            InterestIndDr = mvarInterestIndDr
        End Get
        Set(ByVal Value As Short)
            mvarInterestIndDr = Value
        End Set
    End Property


    ''' <summary>
    ''' Penal indicator, independent of PenalApply and PenalForcible.
    ''' </summary>
    Public Property InterestIndPenal() As Short
        Get

            InterestIndPenal = mvarInterestIndPenal
        End Get
        Set(ByVal Value As Short)
            mvarInterestIndPenal = Value
        End Set
    End Property

    ''' <summary>
    ''' Credit interest amount. It is separate from AccumulatedInt, and only AccumulatedInt enters
    ''' NetBalance.
    ''' </summary>
    Public Property CrInterest() As Decimal
        Get

            CrInterest = mvarCrInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarCrInterest = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns the stored Object unchanged, Nothing if never assigned.
    ''' </summary>
    Public Property CrInterestApplDate() As Object
        Get

            CrInterestApplDate = mvarCrInterestApplDate
        End Get
        Set(ByVal Value As Object)
            mvarCrInterestApplDate = Value
        End Set
    End Property


    ''' <summary>
    ''' Debit interest amount, not part of either derived balance.
    ''' </summary>
    Public Property DrInterest() As Decimal
        Get

            DrInterest = mvarDrInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarDrInterest = Value
        End Set
    End Property


    ''' <summary>
    ''' Same Object handling as CrInterestApplDate.
    ''' </summary>
    Public Property DrInterestApplDate() As Object
        Get

            DrInterestApplDate = mvarDrInterestApplDate
        End Get
        Set(ByVal Value As Object)
            mvarDrInterestApplDate = Value
        End Set
    End Property


    ''' <summary>
    ''' Penal interest amount, distinct from PenalAccumulatedInt.
    ''' </summary>
    Public Property PenalInterest() As Decimal
        Get

            PenalInterest = mvarPenalInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarPenalInterest = Value
        End Set
    End Property


    ''' <summary>
    ''' Accumulated penal interest. It is not part of NetBalance, which adds only AccumulatedInt.
    ''' </summary>
    Public Property PenalAccumulatedInt() As Decimal
        Get


            PenalAccumulatedInt = mvarPenalAccumulatedInt
        End Get
        Set(ByVal Value As Decimal)
            mvarPenalAccumulatedInt = Value
        End Set
    End Property


    ''' <summary>
    ''' Interest tied to the against-clearing amount, held apart from CrInterest and DrInterest.
    ''' </summary>
    Public Property AgClgInterest() As Decimal
        Get


            AgClgInterest = mvarAgClgInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarAgClgInterest = Value
        End Set
    End Property


    ''' <summary>
    ''' Object date, so it may be Nothing or DBNull.
    ''' </summary>
    Public Property AgClgInterestApplDate() As Object
        Get


            AgClgInterestApplDate = mvarAgClgInterestApplDate
        End Get
        Set(ByVal Value As Object)
            mvarAgClgInterestApplDate = Value
        End Set
    End Property


    ''' <summary>
    ''' Setting AccumulatedInt changes NetBalance on its next read, since NetBalance adds it as its
    ''' last term.
    ''' </summary>
    Public Property AccumulatedInt() As Decimal
        Get


            AccumulatedInt = mvarAccumulatedInt
        End Get
        Set(ByVal Value As Decimal)
            mvarAccumulatedInt = Value
        End Set
    End Property


    ''' <summary>
    ''' Decimal amount read and written without conversion.
    ''' </summary>
    Public Property InterestInd7() As Decimal
        Get


            InterestInd7 = mvarInterestInd7
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestInd7 = Value
        End Set
    End Property


    ''' <summary>
    ''' Stored separately from NPAAmount.
    ''' </summary>
    Public Property NPAInterest() As Decimal
        Get


            NPAInterest = mvarNPAInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarNPAInterest = Value
        End Set
    End Property


    ''' <summary>
    ''' Changing PendingClg moves NetBalance by the same amount. WithdrawableFund ignores it.
    ''' </summary>
    Public Property PendingClg() As Decimal
        Get


            PendingClg = mvarPendingClg
        End Get
        Set(ByVal Value As Decimal)
            mvarPendingClg = Value
        End Set
    End Property


    ''' <summary>
    ''' Changing DraftClg moves NetBalance by the same amount. WithdrawableFund ignores it.
    ''' </summary>
    Public Property DraftClg() As Decimal
        Get


            DraftClg = mvarDraftClg
        End Get
        Set(ByVal Value As Decimal)
            mvarDraftClg = Value
        End Set
    End Property


    ''' <summary>
    ''' Both NetBalance and WithdrawableFund recompute from ClearBalance on their next read, so a
    ''' change here shows in both.
    ''' </summary>
    Public Property ClearBalance() As Decimal
        Get


            ClearBalance = mvarClearBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarClearBalance = Value
        End Set
    End Property


    ''' <summary>
    ''' Object date that may hold Nothing, DBNull or a Date.
    ''' </summary>
    Public Property LastOperationDate() As Object
        Get


            LastOperationDate = mvarLastOperationDate
        End Get
        Set(ByVal Value As Object)
            mvarLastOperationDate = Value
        End Set
    End Property


    ''' <summary>
    ''' Minimum balance figure, stored without comparison to ClearBalance.
    ''' </summary>
    Public Property MonthMinBal() As Decimal
        Get


            MonthMinBal = mvarMonthMinBal
        End Get
        Set(ByVal Value As Decimal)
            mvarMonthMinBal = Value
        End Set
    End Property


    ''' <summary>
    ''' A larger FreezingAmount reduces WithdrawableFund by exactly the difference, and can drive it
    ''' negative, since nothing clamps the result.
    ''' </summary>
    Public Property FreezingAmount() As Decimal
        Get


            FreezingAmount = mvarFreezingAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarFreezingAmount = Value
        End Set
    End Property


    ''' <summary>
    ''' Stored as given. Neither derived balance uses it.
    ''' </summary>
    Public Property FiscalAmount() As Decimal
        Get


            FiscalAmount = mvarFiscalAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarFiscalAmount = Value
        End Set
    End Property


    ''' <summary>
    ''' Short flag, independent of PenalApply.
    ''' </summary>
    Public Property PenalForcible() As Short
        Get


            PenalForcible = mvarPenalForcible
        End Get
        Set(ByVal Value As Short)
            mvarPenalForcible = Value
        End Set
    End Property


    ''' <summary>
    ''' Renewal penal flags are each separate Shorts. Setting one does not set PenalApply.
    ''' </summary>
    Public Property PenalOnLimitRen() As Short
        Get

            PenalOnLimitRen = mvarPenalOnLimitRen
        End Get
        Set(ByVal Value As Short)
            mvarPenalOnLimitRen = Value
        End Set
    End Property


    Public Property PenalOnDocRen() As Short
        Get

            PenalOnDocRen = mvarPenalOnDocRen
        End Get
        Set(ByVal Value As Short)
            mvarPenalOnDocRen = Value
        End Set
    End Property

    Public Property PenalOnStockRen() As Short
        Get

            PenalOnStockRen = mvarPenalOnStockRen
        End Get
        Set(ByVal Value As Short)
            mvarPenalOnStockRen = Value
        End Set
    End Property


    Public Property PenalOnQISRen() As Short
        Get

            PenalOnQISRen = mvarPenalOnQISRen
        End Get
        Set(ByVal Value As Short)
            mvarPenalOnQISRen = Value
        End Set
    End Property


    Public Property PenalOnInsuranceRen() As Short
        Get

            PenalOnInsuranceRen = mvarPenalOnInsuranceRen
        End Get
        Set(ByVal Value As Short)
            mvarPenalOnInsuranceRen = Value
        End Set
    End Property


    ''' <summary>
    ''' NPA penal flag, stored without reference to NPA or NPACode.
    ''' </summary>
    Public Property PenalOnNPA() As Short
        Get

            PenalOnNPA = mvarPenalOnNPA
        End Get
        Set(ByVal Value As Short)
            mvarPenalOnNPA = Value
        End Set
    End Property


    ''' <summary>
    ''' Stored as given, with no link to the individual PenalOn flags.
    ''' </summary>
    Public Property PenalApply() As Short
        Get

            PenalApply = mvarPenalApply
        End Get
        Set(ByVal Value As Short)
            mvarPenalApply = Value
        End Set
    End Property

    ''' <summary>
    ''' String setting, stored verbatim.
    ''' </summary>
    Public Property ClosingCharges() As String
        Get

            ClosingCharges = mvarClosingCharges
        End Get
        Set(ByVal Value As String)
            mvarClosingCharges = Value
        End Set
    End Property


    Public Property ChequeBookIssueCharges() As String
        Get

            ChequeBookIssueCharges = mvarChequeBookIssueCharges
        End Get
        Set(ByVal Value As String)
            mvarChequeBookIssueCharges = Value
        End Set
    End Property

    Public Property StopPaymentCharges() As String
        Get

            StopPaymentCharges = mvarStopPaymentCharges
        End Get
        Set(ByVal Value As String)
            mvarStopPaymentCharges = Value
        End Set
    End Property


    Public Property StatementCharges() As String
        Get

            StatementCharges = mvarStatementCharges
        End Get
        Set(ByVal Value As String)
            mvarStatementCharges = Value
        End Set
    End Property


    Public Property ClgReturnCharges() As String
        Get

            ClgReturnCharges = mvarClgReturnCharges
        End Get
        Set(ByVal Value As String)
            mvarClgReturnCharges = Value
        End Set
    End Property

    Public Property DDIssueCharges() As String
        Get

            DDIssueCharges = mvarDDIssueCharges
        End Get
        Set(ByVal Value As String)
            mvarDDIssueCharges = Value
        End Set
    End Property


    Public Property BCIssueCharges() As String
        Get

            BCIssueCharges = mvarBCIssueCharges
        End Get
        Set(ByVal Value As String)
            mvarBCIssueCharges = Value
        End Set
    End Property

    Public Property OCCCharges() As String
        Get

            OCCCharges = mvarOCCCharges
        End Get
        Set(ByVal Value As String)
            mvarOCCCharges = Value
        End Set
    End Property

    Public Property OBCCharges() As String
        Get

            OBCCharges = mvarOBCCharges
        End Get
        Set(ByVal Value As String)
            mvarOBCCharges = Value
        End Set
    End Property

    ''' <summary>
    ''' Last of the String charge settings, Nothing until assigned.
    ''' </summary>
    Public Property FolioCharges() As String
        Get
            FolioCharges = mvarFolioCharges
        End Get
        Set(ByVal Value As String)
            mvarFolioCharges = Value
        End Set
    End Property

    ''' <summary>
    ''' Turnover totals are stored, not accumulated. The setter replaces the value rather than
    ''' adding to it.
    ''' </summary>
    Public Property CrTurnOver() As Decimal
        Get


            CrTurnOver = mvarCrTurnOver
        End Get
        Set(ByVal Value As Decimal)
            mvarCrTurnOver = Value
        End Set
    End Property


    Public Property DrTurnOver() As Decimal
        Get


            DrTurnOver = mvarDrTurnOver
        End Get
        Set(ByVal Value As Decimal)
            mvarDrTurnOver = Value
        End Set
    End Property


    ''' <summary>
    ''' Nothing checks MaxCr against MinCr, so inconsistent pairs are accepted.
    ''' </summary>
    Public Property MaxCr() As Decimal
        Get


            MaxCr = mvarMaxCr
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxCr = Value
        End Set
    End Property


    Public Property MaxDr() As Decimal
        Get


            MaxDr = mvarMaxDr
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxDr = Value
        End Set
    End Property


    Public Property MinCr() As Decimal
        Get


            MinCr = mvarMinCr
        End Get
        Set(ByVal Value As Decimal)
            mvarMinCr = Value
        End Set
    End Property


    Public Property MinDr() As Decimal
        Get


            MinDr = mvarMinDr
        End Get
        Set(ByVal Value As Decimal)
            mvarMinDr = Value
        End Set
    End Property


    ''' <summary>
    ''' Average is stored as given, not computed from the turnover figures.
    ''' </summary>
    Public Property Average() As Decimal
        Get


            Average = mvarAverage
        End Get
        Set(ByVal Value As Decimal)
            mvarAverage = Value
        End Set
    End Property


    ''' <summary>
    ''' Stored without reference to DrawingPower or Limit.
    ''' </summary>
    Public Property WithBalLimit() As Decimal
        Get


            WithBalLimit = mvarWithBalLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarWithBalLimit = Value
        End Set
    End Property


    Public Property Premium() As Decimal
        Get


            Premium = mvarPremium
        End Get
        Set(ByVal Value As Decimal)
            mvarPremium = Value
        End Set
    End Property


    ''' <summary>
    ''' PLR flag, separate from PLRPattern, PLRRate and PLRMarginRate.
    ''' </summary>
    Public Property PLR() As Short
        Get


            PLR = mvarPLR
        End Get
        Set(ByVal Value As Short)
            mvarPLR = Value
        End Set
    End Property


    Public Property NPAAmount() As Decimal
        Get


            NPAAmount = mvarNPAAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarNPAAmount = Value
        End Set
    End Property


    ''' <summary>
    ''' Code and subcode are independent. Changing NPACode does not reset NPASubCode.
    ''' </summary>
    Public Property NPACode() As Short
        Get


            NPACode = mvarNPACode
        End Get
        Set(ByVal Value As Short)
            mvarNPACode = Value
        End Set
    End Property

    ''' <summary>
    ''' Object date, so it can be Nothing or DBNull for an account without an NPA date.
    ''' </summary>
    Public Property NpaDate() As Object
        Get


            NpaDate = mvarNpaDate
        End Get
        Set(ByVal Value As Object)
            mvarNpaDate = Value
        End Set
    End Property


    Public Property Charges() As Decimal
        Get


            Charges = mvarCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarCharges = Value
        End Set
    End Property


    ''' <summary>
    ''' Short flag, stored as given.
    ''' </summary>
    Public Property Joint() As Short
        Get


            Joint = mvarJoint
        End Get
        Set(ByVal Value As Short)
            mvarJoint = Value
        End Set
    End Property


    ''' <summary>
    ''' ShadowCr adds to WithdrawableFund on its next read.
    ''' </summary>
    Public Property ShadowCr() As Decimal
        Get

            ShadowCr = mvarShadowCr
        End Get
        Set(ByVal Value As Decimal)
            mvarShadowCr = Value
        End Set
    End Property


    ''' <summary>
    ''' ShadowDr subtracts from WithdrawableFund on its next read.
    ''' </summary>
    Public Property ShadowDr() As Decimal
        Get


            ShadowDr = mvarShadowDr
        End Get
        Set(ByVal Value As Decimal)
            mvarShadowDr = Value
        End Set
    End Property


    ''' <summary>
    ''' Stored separately from Charges and PendingCharges. No total of them is derived here.
    ''' </summary>
    Public Property UnrecoverCharg() As Decimal
        Get


            UnrecoverCharg = mvarUnrecoverCharg
        End Get
        Set(ByVal Value As Decimal)
            mvarUnrecoverCharg = Value
        End Set
    End Property


    Public Property SilentInterest() As Decimal
        Get


            SilentInterest = mvarSilentInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarSilentInterest = Value
        End Set
    End Property


    'Definitions of Properties for Cr Pattern, Limit Pattern, Documents pattern, 
    'Stock Pattern, Insurance Pattern and QIS Pattern 
    Public Property CrPattern() As Short
        Get

            ' Returns the stored pattern code, 0 until assigned.
            CrPattern = mvarCrPattern
        End Get
        Set(ByVal Value As Short)
            mvarCrPattern = Value
        End Set
    End Property

    Public Property LimitPenalPattern() As Short
        Get

            LimitPenalPattern = mvarLimitPenalPattern
        End Get
        Set(ByVal Value As Short)
            mvarLimitPenalPattern = Value
        End Set
    End Property

    Public Property DocPenalPattern() As Short
        Get

            DocPenalPattern = mvarDocPenalPattern
        End Get
        Set(ByVal Value As Short)
            mvarDocPenalPattern = Value
        End Set
    End Property


    Public Property StockPenalPattern() As Short
        Get

            StockPenalPattern = mvarStockPenalPattern
        End Get
        Set(ByVal Value As Short)
            mvarStockPenalPattern = Value
        End Set
    End Property

    Public Property InsPenalPattern() As Short
        Get

            InsPenalPattern = mvarInsPenalPattern
        End Get
        Set(ByVal Value As Short)
            mvarInsPenalPattern = Value
        End Set
    End Property

    Public Property QISPenalPattern() As Short
        Get

            QISPenalPattern = mvarQISPenalPattern
        End Get
        Set(ByVal Value As Short)
            mvarQISPenalPattern = Value
        End Set
    End Property


    ''' <summary>
    ''' Accumulated amount, separate from FLDSIQInterest.
    ''' </summary>
    Public Property FLDSIQAccumulatedInt() As Decimal
        Get

            FLDSIQAccumulatedInt = mvarFLDSIQAccumulatedInt
        End Get
        Set(ByVal Value As Decimal)
            mvarFLDSIQAccumulatedInt = Value
        End Set
    End Property

    ''' <summary>
    ''' Short indicator, with the same unchecked range as the other interest indicators.
    ''' </summary>
    Public Property InterestIndFLDSIQ() As Short
        Get

            InterestIndFLDSIQ = mvarInterestIndFLDSIQ
        End Get
        Set(ByVal Value As Short)
            mvarInterestIndFLDSIQ = Value
        End Set
    End Property

    Public Property FLDSIQInterest() As Decimal
        Get

            FLDSIQInterest = mvarFLDSIQInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarFLDSIQInterest = Value
        End Set
    End Property

    Public Property TaxOnCrInt() As Decimal
        'This property Gets the saved Tax on Allowed Cr Interest for this particular account
        Get

            TaxOnCrInt = mvarTaxOnCrInt
        End Get
        'This property Sets the saved Tax on Allowed Cr Interest for this particular account
        Set(ByVal Value As Decimal)
            mvarTaxOnCrInt = Value
        End Set
    End Property
    Public Property TaxOnDrInt() As Decimal
        'This property Gets the saved Tax on Allowed Dr Interest for this particular account
        Get

            TaxOnDrInt = mvarTaxOnDrInt
        End Get
        'This property Sets the saved Tax on Allowed Dr Interest for this particular account
        Set(ByVal Value As Decimal)
            mvarTaxOnDrInt = Value
        End Set
    End Property

    'This property Gets the saved Start Date of the period for which Interest Incidence is 
    'charged for this particular account
    Public Property IntFromDate() As Object
        Get

            IntFromDate = mvarIntFromDate
        End Get
        'This property Sets the saved Start Date of the period for which Interest Incidence is 
        'charged for this particular account
        Set(ByVal Value As Object)
            mvarIntFromDate = Value
        End Set
    End Property

    'This property Gets the saved End Date of the period for which Interest Incidence is 
    'charged for this particular account
    Public Property IntToDate() As Object
        Get

            IntToDate = mvarIntToDate
        End Get
        'This property Sets the saved End Date of the period for which Interest Incidence is 
        'charged for this particular account
        Set(ByVal Value As Object)
            mvarIntToDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Getter narrows the Decimal field to Byte, throwing OverflowException if the field holds a
    ''' value outside 0 to 255.
    ''' </summary>
    Public Property IsOverDrawnAfterIntAppl() As Byte
        Get

            IsOverDrawnAfterIntAppl = mvarIsOverDrawnAfterIntAppl
        End Get
        Set(ByVal Value As Byte)
            mvarIsOverDrawnAfterIntAppl = Value
        End Set
    End Property

    ''' <summary>
    ''' Same Byte/Decimal conversions as IsOverDrawnAfterIntAppl.
    ''' </summary>
    Public Property IsOverDrawnBeforeIntAppl() As Byte
        Get

            IsOverDrawnBeforeIntAppl = mvarIsOverDrawnBeforeIntAppl
        End Get
        Set(ByVal Value As Byte)
            mvarIsOverDrawnBeforeIntAppl = Value
        End Set
    End Property


    ''' <summary>
    ''' Recomputed on every read. Example: ClearBalance 1000, PendingClg 200, DraftClg 50,
    ''' AccumulatedInt 12.50 gives 1262.50. Shadow amounts, freezing, drawing power and FlxBalance
    ''' play no part, unlike in WithdrawableFund.
    ''' </summary>
    Public ReadOnly Property NetBalance() As Decimal
        Get

            NetBalance = Me.ClearBalance + Me.PendingClg + Me.DraftClg + Me.AccumulatedInt
        End Get
    End Property


    ''' <summary>
    ''' Read-only view of FlxBalance. The same field is added inside WithdrawableFund.
    ''' </summary>
    Public ReadOnly Property FlexiBalance() As Decimal
        Get
            FlexiBalance = FlxBalance
        End Get
    End Property

    ''' <summary>
    ''' Narrows the Double field to Decimal on each read, which Option Strict Off allows. A Double
    ''' outside Decimal's range would throw OverflowException.
    ''' </summary>
    Public ReadOnly Property FlexiAccountNo() As Decimal
        Get
            FlexiAccountNo = FlxAccountNo
        End Get
    End Property


    ''' <summary>
    ''' Worked example: ClearBalance 1000 + ShadowCr 300 - ShadowDr 100 - FreezingAmount 150 +
    ''' DrawingPower 500 + FlxBalance 250 = 1800. The Decimal arithmetic throws OverflowException
    ''' rather than wrapping on extreme values, and nothing stops a negative result.
    ''' </summary>
    Public ReadOnly Property WithdrawableFund() As Decimal
        Get

            WithdrawableFund = Me.ClearBalance + Me.ShadowCr - Me.ShadowDr - Me.FreezingAmount + Me.DrawingPower + FlxBalance

        End Get
    End Property


    ''' <summary>
    ''' Read-only. Only the class can set the backing field, which WithdrawableFund adds.
    ''' </summary>
    Public ReadOnly Property DrawingPower() As Decimal
        Get

            DrawingPower = mvarDrawingPower
        End Get
    End Property

    ''' <summary>
    ''' Read-only from outside. It is not used by either derived balance.
    ''' </summary>
    Public ReadOnly Property Limit() As Decimal
        Get

            Limit = mvarLimit
        End Get
    End Property


    ''' <summary>
    ''' Read-only Decimal, 0 until the class assigns it.
    ''' </summary>
    Public ReadOnly Property StockValue() As Decimal
        Get

            StockValue = mvarStockValue
        End Get
    End Property


    ''' <summary>
    ''' Object return, so callers must allow for Nothing or DBNull.
    ''' </summary>
    Public ReadOnly Property LimitRenewalDate() As Object
        Get

            LimitRenewalDate = mvarLimitRenewalDate
        End Get
    End Property

    ''' <summary>
    ''' Object return, with the same caveats as the other read-only dates.
    ''' </summary>
    Public ReadOnly Property LimitSanctionedDate() As Object
        Get

            LimitSanctionedDate = mvarLimitSanctionedDate
        End Get
    End Property

    Public ReadOnly Property DocumentRenewalDate() As Object
        Get

            DocumentRenewalDate = mvarDocumentRenewalDate
        End Get
    End Property

    Public ReadOnly Property StockDueDate() As Object
        Get

            StockDueDate = mvarStockDueDate
        End Get
    End Property

    Public ReadOnly Property DocumentDate() As Object
        Get

            DocumentDate = mvarDocumentDate
        End Get
    End Property

    Public ReadOnly Property InsuranceDueDate() As Object
        Get

            InsuranceDueDate = mvarInsuranceDueDate
        End Get
    End Property

    ''' <summary>
    ''' String, Nothing until assigned, stored verbatim.
    ''' </summary>
    Public Property SignatoriesMemo() As String
        Get
            SignatoriesMemo = mvarSignatoriesMemo
        End Get
        Set(ByVal Value As String)
            mvarSignatoriesMemo = Value
        End Set
    End Property

    Public Property InterestGracePrd() As Short
        Get
            InterestGracePrd = mvarInterestGracePrd
        End Get
        Set(ByVal Value As Short)
            mvarInterestGracePrd = Value
        End Set
    End Property

    ''' <summary>
    ''' Account number held as a Double, so it has the same 2^53 exact-integer bound as Acno.
    ''' </summary>
    Public Property DrServiceChgAcno() As Double
        Get
            DrServiceChgAcno = mvarDrServiceChgAcno
        End Get
        Set(ByVal Value As Double)
            mvarDrServiceChgAcno = Value
        End Set
    End Property

    Public Property IntCalcStDate() As Object
        Get
            ' Returns the stored Object unchanged.
            IntCalcStDate = mvarIntCalcStDate
        End Get
        Set(ByVal Value As Object)
            mvarIntCalcStDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Own-account and other-account interest flags are independent. Setting IntCrToOwnAc does not
    ''' clear IntCrToOtherAc.
    ''' </summary>
    Public Property IntCrToOwnAc() As Short
        Get
            IntCrToOwnAc = mvarIntCrToOwnAc
        End Get
        Set(ByVal Value As Short)
            mvarIntCrToOwnAc = Value
        End Set
    End Property

    Public Property IntDrToOwnAc() As Short
        Get
            IntDrToOwnAc = mvarIntDrToOwnAc
        End Get
        Set(ByVal Value As Short)
            mvarIntDrToOwnAc = Value
        End Set
    End Property

    Public Property TrnThruABB() As Short
        Get
            TrnThruABB = mvarTrnThruABB
        End Get
        Set(ByVal Value As Short)
            mvarTrnThruABB = Value
        End Set
    End Property

    Public Property TrnThruNet() As Short
        Get
            TrnThruNet = mvarTrnThruNet
        End Get
        Set(ByVal Value As Short)
            mvarTrnThruNet = Value
        End Set
    End Property

    ''' <summary>
    ''' Double, like Acno.
    ''' </summary>
    Public Property IntroducerAcno() As Double
        Get


            IntroducerAcno = mvarIntroducerAcno
        End Get
        Set(ByVal Value As Double)
            mvarIntroducerAcno = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored without checking that it matches IntroducerAcno.
    ''' </summary>
    Public Property IntroducerName() As String
        Get


            IntroducerName = mvarIntroducerName
        End Get
        Set(ByVal Value As String)
            mvarIntroducerName = Value
        End Set
    End Property

    Public Property IntCrToOtherAc() As Short
        Get
            IntCrToOtherAc = mvarIntCrToOtherAc
        End Get
        Set(ByVal Value As Short)
            mvarIntCrToOtherAc = Value
        End Set
    End Property

    Public Property IntDrToOtherAc() As Short
        Get
            IntDrToOtherAc = mvarIntDrToOtherAc
        End Get
        Set(ByVal Value As Short)
            mvarIntDrToOtherAc = Value
        End Set
    End Property

    ''' <summary>
    ''' Short flag stored as given.
    ''' </summary>
    Public Property Death() As Short
        Get
            Death = mvarDeath
        End Get
        Set(ByVal Value As Short)
            mvarDeath = Value
        End Set
    End Property

    ''' <summary>
    ''' The property name differs from its field's name, but the getter and setter both use
    ''' mvarInsolvent.
    ''' </summary>
    Public Property InSolvent() As Short
        Get
            InSolvent = mvarInsolvent
        End Get
        Set(ByVal Value As Short)
            mvarInsolvent = Value
        End Set
    End Property


    ''' <summary>
    ''' QISApplicable and QISFrequency are stored separately, so a frequency can be set while QIS is
    ''' not applicable.
    ''' </summary>
    Public Property QISApplicable() As Short
        Get
            QISApplicable = mvarQISApplicable
        End Get
        Set(ByVal Value As Short)
            mvarQISApplicable = Value
        End Set
    End Property

    Public Property QISFrequency() As Short
        Get
            QISFrequency = mvarQISFrequency
        End Get
        Set(ByVal Value As Short)
            mvarQISFrequency = Value
        End Set
    End Property

    Public Property PLRPattern() As Short
        Get
            PLRPattern = mvarPLRPattern
        End Get
        Set(ByVal Value As Short)
            mvarPLRPattern = Value
        End Set
    End Property
    ''' <summary>
    ''' Rate and margin are stored separately. No effective rate is derived from them here.
    ''' </summary>
    Public Property PLRRate() As Decimal
        Get
            PLRRate = mvarPLRRate
        End Get
        Set(ByVal Value As Decimal)
            mvarPLRRate = Value
        End Set
    End Property
    Public Property PLRMarginRate() As Decimal
        Get
            PLRMarginRate = mvarPLRMarginRate
        End Get
        Set(ByVal Value As Decimal)
            mvarPLRMarginRate = Value
        End Set
    End Property

    ''' <summary>
    ''' Short marker, stored as given.
    ''' </summary>
    Public Property ProcessModified() As Short
        Get
            ProcessModified = mvarProcessModified
        End Get
        Set(ByVal Value As Short)
            mvarProcessModified = Value
        End Set
    End Property

    Public Property CallBackStatus() As Short
        Get

            CallBackStatus = mvarCallBackStatus
        End Get
        Set(ByVal Value As Short)
            mvarCallBackStatus = Value
        End Set
    End Property

    Public Property LastChgApplDate() As Object
        Get

            LastChgApplDate = mvarLastChgApplDate
        End Get
        Set(ByVal Value As Object)
            mvarLastChgApplDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Short marker, independent of NPACode and NPAAmount.
    ''' </summary>
    Public Property NPA() As Short
        Get
            NPA = mvarNPA
        End Get
        Set(ByVal Value As Short)
            mvarNPA = Value
        End Set
    End Property


    ''' <summary>
    ''' Date property, so an unset value reads as Date's default rather than Nothing.
    ''' </summary>
    Public Property LastNPACalDate() As Date
        Get
            LastNPACalDate = mvarLastNPACalDate
        End Get
        Set(ByVal Value As Date)
            mvarLastNPACalDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Same Date default behaviour as LastNPACalDate.
    ''' </summary>
    Public Property TODDate() As Date
        Get

            TODDate = mvarTODDate
        End Get
        Set(ByVal Value As Date)
            mvarTODDate = Value
        End Set
    End Property


    Public Property LastNPAProvRevDate() As Date
        Get
            LastNPAProvRevDate = mvarLastNPAProvRevDate
        End Get
        Set(ByVal Value As Date)
            mvarLastNPAProvRevDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer count, stored as given.
    ''' </summary>
    Public Property NoOfUnitsEarned() As Integer
        Get
            NoOfUnitsEarned = mvarNoOfUnitsEarned
        End Get
        Set(ByVal Value As Integer)
            mvarNoOfUnitsEarned = Value
        End Set
    End Property

    Public Property PPFAgentCode() As Integer
        Get
            PPFAgentCode = mvarPPFAgentCode
        End Get
        Set(ByVal Value As Integer)
            mvarPPFAgentCode = Value
        End Set
    End Property

    Public Property CrCashTurnOver() As Decimal
        Get
            CrCashTurnOver = mvarCrCashTurnOver
        End Get
        Set(ByVal Value As Decimal)
            mvarCrCashTurnOver = Value
        End Set
    End Property

    Public Property DrCashTurnOver() As Decimal
        Get
            DrCashTurnOver = mvarDrCashTurnOver
        End Get
        Set(ByVal Value As Decimal)
            mvarDrCashTurnOver = Value
        End Set
    End Property

    Public Property AgainstClgLimit() As Decimal
        Get
            AgainstClgLimit = mvarAgainstClgLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarAgainstClgLimit = Value
        End Set
    End Property

    ''' <summary>
    ''' Daily and weekly limits are not compared with each other or with WeeklyDrTurnOver.
    ''' </summary>
    Public Property DailyWithLimit() As Decimal
        Get
            DailyWithLimit = mvarDailyWithLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarDailyWithLimit = Value
        End Set
    End Property

    Public Property WeeklyWithLimit() As Decimal
        Get
            WeeklyWithLimit = mvarWeeklyWithLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarWeeklyWithLimit = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored, not accumulated. Each set replaces the prior value.
    ''' </summary>
    Public Property WeeklyDrTurnOver() As Decimal
        Get
            WeeklyDrTurnOver = mvarWeeklyDrTurnOver
        End Get
        Set(ByVal Value As Decimal)
            mvarWeeklyDrTurnOver = Value
        End Set
    End Property

    Public Property PenalInterestInd7() As Decimal
        Get
            PenalInterestInd7 = mvarPenalInterestInd7
        End Get
        Set(ByVal Value As Decimal)
            mvarPenalInterestInd7 = Value
        End Set
    End Property

    Public Property PenalOnPrn() As Decimal
        Get
            PenalOnPrn = mvarPenalOnPrn
        End Get
        Set(ByVal Value As Decimal)
            mvarPenalOnPrn = Value
        End Set
    End Property

    Public Property PenalOnInt() As Decimal
        Get
            PenalOnInt = mvarPenalOnInt
        End Get
        Set(ByVal Value As Decimal)
            mvarPenalOnInt = Value
        End Set
    End Property

    Public Property InsuranceChg() As Decimal
        Get
            InsuranceChg = mvarInsuranceChg
        End Get
        Set(ByVal Value As Decimal)
            mvarInsuranceChg = Value
        End Set
    End Property


    Public Property NPAProjectedCode() As Short
        Get
            NPAProjectedCode = mvarNPAProjectedCode
        End Get
        Set(ByVal Value As Short)
            mvarNPAProjectedCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean switch, False until set.
    ''' </summary>
    Public Property CheckRenewals() As Boolean
        Get
            CheckRenewals = mvarCheckRenewals
        End Get
        Set(ByVal Value As Boolean)
            mvarCheckRenewals = Value
        End Set
    End Property

    Public Property SourceOfFund() As Short
        Get
            SourceOfFund = mvarSourceOfFund
        End Get
        Set(ByVal Value As Short)
            mvarSourceOfFund = Value
        End Set
    End Property


    ''' <summary>
    ''' String, Nothing until assigned.
    ''' </summary>
    Public Property OtherSource() As String
        Get
            OtherSource = mvarOtherSource
        End Get
        Set(ByVal Value As String)
            mvarOtherSource = Value
        End Set
    End Property

    Public Property PurposeOfAc() As String
        Get
            PurposeOfAc = mvarPurposeOfAc
        End Get
        Set(ByVal Value As String)
            mvarPurposeOfAc = Value
        End Set
    End Property

    ''' <summary>
    ''' Each risk property is independent. Setting Riskcategory does not update RiskcategoryType,
    ''' RiskCategoryTran, RiskCategoryTypeTran or RiskCategoryCr.
    ''' </summary>
    Public Property Riskcategory() As Short
        Get
            Riskcategory = mvarRiskcategory
        End Get
        Set(ByVal Value As Short)
            mvarRiskcategory = Value
        End Set
    End Property

    Public Property openby() As String
        Get
            openby = mvaropenby
        End Get
        Set(ByVal Value As String)
            mvaropenby = Value
        End Set
    End Property

    Public Property LetterReceived() As Short
        Get
            LetterReceived = mvarLetterReceived
        End Get
        Set(ByVal Value As Short)
            mvarLetterReceived = Value
        End Set
    End Property

    Public Property NPASubCode() As Short
        Get
            NPASubCode = mvarNPASubcode
        End Get
        Set(ByVal Value As Short)
            mvarNPASubcode = Value
        End Set
    End Property

    Public Property DrQtrCashTurnOver() As Decimal
        Get
            DrQtrCashTurnOver = mvarDrQtrCashTurnOver
        End Get
        Set(ByVal Value As Decimal)
            mvarDrQtrCashTurnOver = Value
        End Set
    End Property

    Public Property CrQtrCashTurnOver() As Decimal
        Get
            CrQtrCashTurnOver = mvarCrQtrCashTurnOver
        End Get
        Set(ByVal Value As Decimal)
            mvarCrQtrCashTurnOver = Value
        End Set
    End Property

    '' Tran Propeties
    Public Property RiskcategoryType() As Short
        Get
            RiskcategoryType = mvarRiskcategoryType
        End Get
        Set(ByVal Value As Short)
            mvarRiskcategoryType = Value
        End Set
    End Property

    Public Property RiskCategoryTypeTran() As Short
        Get
            RiskCategoryTypeTran = mvarRiskCategoryTypeTran
        End Get
        Set(ByVal Value As Short)
            mvarRiskCategoryTypeTran = Value
        End Set
    End Property

    Public Property RiskCategoryTran() As Short
        Get
            RiskCategoryTran = mvarRiskCategoryTran
        End Get
        Set(ByVal Value As Short)
            mvarRiskCategoryTran = Value
        End Set
    End Property


    ''' <summary>
    ''' Date property, which reads Date's default value when never assigned.
    ''' </summary>
    Public Property AgainstClgLmtRenewDate() As Date
        Get
            AgainstClgLmtRenewDate = mvarAgainstClgLmtRenewDate
        End Get
        Set(ByVal Value As Date)
            mvarAgainstClgLmtRenewDate = Value
        End Set
    End Property

    Public Property RevInterestInd7() As Decimal
        Get
            RevInterestInd7 = mvarrevInterestInd7
        End Get
        Set(ByVal Value As Decimal)
            mvarrevInterestInd7 = Value
        End Set
    End Property

    Public Property CrMonthlyTurnOver() As Decimal
        Get
            CrMonthlyTurnOver = mvarCrMonthlyTurnOver
        End Get
        Set(ByVal Value As Decimal)
            mvarCrMonthlyTurnOver = Value
        End Set
    End Property

    Public Property DrMonthlyTurnOver() As Decimal
        Get
            DrMonthlyTurnOver = mvarDrMonthlyTurnOver
        End Get
        Set(ByVal Value As Decimal)
            mvarDrMonthlyTurnOver = Value
        End Set
    End Property

    ''' <summary>
    ''' Uses a parameter named vdata and Return, but behaves like the other pass-through properties.
    ''' </summary>
    Public Property RiskCategoryCr() As Short
        Get
            Return mvarRiskCategoryCr
        End Get
        Set(ByVal vdata As Short)
            mvarRiskCategoryCr = vdata
        End Set
    End Property

    ''' <summary>
    ''' No check that RiskNextReviewDate follows RiskLastReviewDate.
    ''' </summary>
    Public Property RiskLastReviewDate() As Date
        Get
            Return mvarRiskLastReviewDate
        End Get
        Set(ByVal vdata As Date)
            mvarRiskLastReviewDate = vdata
        End Set
    End Property

    Public Property RiskNextReviewDate() As Date
        Get
            Return mvarRiskNextReviewDate
        End Get
        Set(ByVal vdata As Date)
            mvarRiskNextReviewDate = vdata
        End Set
    End Property

    ''' <summary>
    ''' Replaces the stored value on each set. It is not added to Charges.
    ''' </summary>
    Public Property PendingCharges() As Decimal
        Get
            Return mvarPendingCharges
        End Get
        Set(ByVal vdata As Decimal)
            mvarPendingCharges = vdata
        End Set
    End Property

    ''' <summary>
    ''' Decimal rate with no range check.
    ''' </summary>
    Public Property MoratoriumDrIntRate() As Decimal
        Get
            Return mvarMoratoriumDrIntRate
        End Get
        Set(ByVal Value As Decimal)
            mvarMoratoriumDrIntRate = Value
        End Set
    End Property

    '' -------------------- Property of Agriculture
    Public Property LogNumber() As Integer
        Get
            ' Integer, 0 until assigned.
            Return mvarLogNumber
        End Get
        Set(ByVal Value As Integer)
            mvarLogNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' String, Nothing until assigned, stored verbatim.
    ''' </summary>
    Public Property ApplicationNumber() As String
        Get
            Return mvarApplicationNumber
        End Get
        Set(ByVal Value As String)
            mvarApplicationNumber = Value
        End Set
    End Property

#End Region

End Class
