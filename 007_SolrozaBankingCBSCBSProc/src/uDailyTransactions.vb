' Holds the values of one transaction record: amounts, account numbers, dates, cheque and voucher
' data, operator and authorisation details, and loan, deposit, interest and tax break-up figures.
' Each value sits in a private field, and most are exposed through a property that copies the
' value in or out unchanged and does no checking. Per-instance helper objects for clearing,
' remittance, pay orders, accounts, cashier, locker, inward returns, government, utility and other
' payments are public fields, so callers fill the related detail on them directly. Construction
' runs the base constructor, then the field initializers, then Class_Initialize_Renamed, and reads
' the bank nature last. Two events pass messages and deletion codes to any handlers that are
' attached. Option Strict Off lets the Object-typed dates and the number-to-enum conversions
' compile without explicit casts.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' A compile-time constant holding the namespace-qualified class name. Because it is a literal,
    ''' it does not change if the class is renamed or moved, so it must be edited by hand to stay
    ''' accurate.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.uDailyTransactions"
    ''' <summary>
    ''' Declared as Short, the same type as the DeletionType argument of the DeleteTransaction
    ''' event, so it can be passed to that event without a conversion.
    ''' </summary>
    Private Const TRNDELETIONTYPE As Short = 51
    ''' <summary>
    ''' TDSTMT through FRMACOPENDT are five Short codes with the distinct values 1 to 5, so
    ''' comparing against one of them picks out exactly one case. Any new code added to this set
    ''' needs a value outside 1–5.
    ''' </summary>
    Private Const TDSTMT As Short = 1
    Private Const FRMLSTPRNDT As Short = 2
    Private Const FORCRMTH As Short = 3
    Private Const FORPRTDT As Short = 4
    Private Const FRMACOPENDT As Short = 5

    ''' <summary>
    ''' A public field with no property wrapper, so callers read and write it directly. A new
    ''' instance starts with the underlying value 0, whether or not TransProcessEnum names that
    ''' value.
    ''' </summary>
    Public TrnProcessType As Enums.EnumClass.TransProcessEnum

    ''' <summary>
    ''' Public Double field with no link to the private Decimal mvarDebitAcno. Setting one does not
    ''' change the other, and assigning between them relies on the implicit conversion that Option
    ''' Strict Off allows.
    ''' </summary>
    Public MDebitAcno As Double
    ''' <summary>
    ''' This public field is separate from mvarAuto, which backs the Auto_Renamed property. The two
    ''' can hold different numbers at the same time.
    ''' </summary>
    Public MAuto As Integer

    ''' <summary>
    ''' Backing store for Auto_Renamed. As an Integer, it holds values only up to 2,147,483,647.
    ''' </summary>
    Private mvarAuto As Integer
    ''' <summary>
    ''' Declared as Object, so it can hold a Date, Nothing, DBNull.Value or any other value. Code
    ''' that treats it as a date has to check for those cases first.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' An account number held as a Double. Whole numbers are exact only up to 2^53
    ''' (9,007,199,254,740,992); larger account numbers would lose their last digits.
    ''' </summary>
    Private mvarAcNo As Double
    Private mvarDepositNumber As Short
    Private mvarStatus As Short
    Private mvarTrnType As Short
    ''' <summary>
    ''' Holds the credit/debit nature as TransactionNatureEnum. A new instance starts at underlying
    ''' value 0.
    ''' </summary>
    Private mvarCrDr As Enums.EnumClass.TransactionNatureEnum
    ''' <summary>
    ''' Decimal keeps amounts exact in base 10, so 0.1 + 0.2 totals exactly 0.3 here, which would
    ''' not hold for a Double.
    ''' </summary>
    Private mvarAmount As Decimal
    Private mvarParticulars As String
    Private mvarAcType As Short
    Private mvarLedgerNumber As Short
    Private mvarChequeNumber As Integer
    Private mvarChequeAlpha As String
    Private mvarChequeDate As Object
    Private mvarPassingIndicator As Short
    Private mvarLoanAdjIndicator As Short
    Private mvarFriTransIndicator As Short
    Private mvarVoucherNumber As Integer
    ''' <summary>
    ''' The voucher source module and voucher type are held as enums. Both start at underlying value
    ''' 0 until they are set.
    ''' </summary>
    Private mvarVoucherTakenFrom As Enums.EnumClass.ModuleTypesEnum
    Private mvarVoucherType As Enums.EnumClass.VoucherTypesEnum
    Private mvarScrollID As Integer
    Private mvarTDBatchNumber As Integer
    Private mvarAdviceFlag As Short
    Private mvarSystemGenerated As Short
    Private mvarCorrectionInd As Short
    Private mvarCorrectionTime As Object
    Private mvarCorrectionOperator As Integer
    Private mvarCorrectionAuthoriser As Integer
    Private mvarCorrectionNode As Short
    Private mvarValueDate As Object
    Private mvarPrintedInPassBook As Short
    Private mvarEntryTime As Object
    Private mvarEntryNode As Short
    Private mvarAuthorisationTime As Object
    Private mvarAuthorisationNode As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    Private mvarTokenID As String
    Private mvarCashierOption As Short
    Private mvarDenominationFlag As Short
    ''' <summary>
    ''' Defaults to False for every new instance. It changes only when ValidForCashierCorrTrn is
    ''' set.
    ''' </summary>
    Private mvarValidForCashierCorrTrn As Boolean
    Private mvarCashierAuto As Integer
    Private mvarChannelID As Short
    Private mvarChannelSubID As Short
    Private mvarPrintAdvice As Short
    Private mvarPrintVoucher As Short
    Private mvarPrintReceipt As Short
    Private mvarPrintImmediate As Short
    Private mvarTransactionCode As Integer
    Private mvarblnMakeEntryInIR As Boolean

    'Deposit Amount and Intt. fields
    Private mvarWorkingBalance As Decimal

    Private mvarRejectCode As Short
    Private mvarActualCharge As Decimal

    ''' <summary>
    ''' Written only through the write-only OffLineInd property, which converts a Short into this
    ''' enum.
    ''' </summary>
    Private mvarOffLineInd As Enums.EnumClass.OffLineIndEnum

    ''' <summary>
    ''' A private flag that starts as False. No property exposes it, so only class code can change
    ''' it.
    ''' </summary>
    Private BranchInCoreBank As Boolean

    Private mvarFundsTrf As Short
    Private mvarMultiCashTrn As Boolean
    Private mvarIncrementScroll As Boolean
    ''' <summary>
    ''' Already False by default. Both Class_Initialize_Renamed and Class_Terminate_Renamed still
    ''' assign False to it explicitly.
    ''' </summary>
    Private PostOffLine As Boolean
    ''' <summary>
    ''' OldTrnAmount, OldChequeNumber and OldTokenNumber are private copies kept apart from Amount,
    ''' ChequeNumber and TokenID. Changing those properties does not update these fields.
    ''' OldChequeNumber is a Decimal, while ChequeNumber is an Integer.
    ''' </summary>
    Private OldTrnAmount As Decimal
    Private OldChequeNumber As Decimal
    Private OldTokenNumber As String
    ''' <summary>
    ''' ErrorStr and the three public message strings below start as Nothing. Callers read them
    ''' directly, with no property in between.
    ''' </summary>
    Public ErrorStr As String
    Public WarningMessages As String
    Public PassingMessages As String
    Public IsPANNoReqd As Boolean
    Public CustomerPANNo As String
    ''' <summary>
    ''' A private Decimal that starts at zero and is kept separate from the public IsBalanceShort
    ''' flag.
    ''' </summary>
    Private BalanceShortAmt As Decimal
    Public PassTrnMessages As String

    ''' <summary>
    ''' The description strings from here down are held privately. Some are settable through
    ''' properties, while ExchPatternDesc, CommPatternDesc, Autho1Name, Autho2Name and
    ''' UtilServiceTypeDescr can only be read by callers.
    ''' </summary>
    Private mvarDeleteFlag As Short
    Private mvarGovtHeadDesc As String
    Private mvarGovtSubHeadDesc As String
    Private mvarUtilServiceTypeDesc As String
    Private mvarExchPatternDesc As String
    Private mvarCommPatternDesc As String
    Private mvarAutho1Name As String
    Private mvarAutho2Name As String
    Private mvarRefBranchName As String
    Private mvarTrnTypeDesc As String

    ''' <summary>
    ''' The Decimal figures from here to mvarTDSCreditToTDSGL start at zero and have no properties
    ''' of their own, so only class code reads or writes them.
    ''' </summary>
    Private mvarAmountDebitCredit As Decimal
    Private mvarInterestCreditToAccount As Decimal
    Private mvarInterestDebitToAccount As Decimal
    Private mvarInterestCreditToPL As Decimal
    Private mvarInterestDebitToPL As Decimal
    Private mvarInterestCreditToPayable As Decimal
    Private mvarInterestDebitToPayable As Decimal
    Private mvarInterestProvisionCreditToPayable As Decimal
    Private mvarInterestProvisionDebitToPayable As Decimal
    Private mvarInterestProvisionCreditToPL As Decimal
    Private mvarInterestProvisionDebitToPL As Decimal
    Private mvarExcessInterestCreditToAccount As Decimal
    Private mvarExcessInterestDebitToPL As Decimal
    Private mvarExcessInterestCreditToPayable As Decimal
    Private mvarInterestCreditToOverdueAccount As Decimal
    Private mvarInterestDebitToOverdueAccount As Decimal
    Private mvarAmountCreditToOverdueAccount As Decimal
    Private mvarAmountDebitToOverDueAccount As Decimal
    Private mvarAmountCreditToAccount As Decimal
    Private mvarAmountDebitToAccount As Decimal
    Private mvarTDSCalcRecoverable As Decimal
    Private mvarTDSDebitToAccount As Decimal
    Private mvarTDSDebitToPayable As Decimal
    Private mvarTDSCreditToTDSGL As Decimal

    Private mvarExcessInterestDebitToPayable As Decimal
    Private mvarTaxAmount As Decimal
    ''' <summary>
    ''' A private flag that starts as False. No property exposes it.
    ''' </summary>
    Private blnNewAcPeriod As Boolean

    Private mvarCrRemmitBrDDIssueLmt As Decimal
    Public WaivedCommAmount As Decimal
    Public WaivedExchangeAmount As Decimal
    Public NoofTimesChequeReturned As Short
    Public MaxLoanDisbAmtAvailable As Decimal

    ''' <summary>
    ''' Each of these public helper objects is created once per instance, when the field
    ''' initializers run before the constructor body. Because they are public, a caller can replace
    ''' one or set it to Nothing, and later code then sees that value.
    ''' </summary>
    Public ClearingDetails As New bTrnClgDetails
    Public RemitDetails As New bTrnRemitDetails
    Public PayOrderDetails As New bPayOrderTransactions
    Public IBIT As New bibit
    Public Accounts As New bAccounts
    Public CashierTrn As New bCashierTransactions
    Public LockerDetails As New bTrnLocker
    Public InwardReturnTrn As New bInwardReturn
    Public GovtDetailsObj As New bTrnGovernment
    Public UtilityDetailsObj As New bTrnUtility
    ''' <summary>
    ''' BranchMaster, ChequeBook, objTrans and AccountType are private, so callers cannot reach or
    ''' replace them. Each instance gets its own copies.
    ''' </summary>
    Private BranchMaster As New bBranchMaster
    Private ChequeBook As New bChequeBook
    Private objTrans As New dDailytransactions
    Private AccountType As New bAccountType
    Public OtherPayment As New bTrnOthPayment
    Private TrnPassIndObj As New bTrnPassingInd
    ''' <summary>
    ''' A private message string kept separate from the public DisplayEventMsg. Writing to one does
    ''' not change the other.
    ''' </summary>
    Private strEventMsg As String

    Public DisplayEventMsg As String

    ''' <summary>
    ''' This field is created here and then created again in Class_Initialize_Renamed. The instance
    ''' kept after construction is the second one.
    ''' </summary>
    Public MyMultipleCashWithDr As New bMultipleCashColl

    ''' <summary>
    ''' PointerTrans and PensionPayment have no New, so they stay Nothing until a caller assigns an
    ''' object. Using a member on either one before that raises a NullReferenceException.
    ''' </summary>
    Public PointerTrans As bPointerTransactions
    Public PensionPayment As bTrnPensionPayment

    Private mvarConvMaturityAmount As Decimal
    Private mvarAutoRenewal As Short
    Private mvarConvToAcNo As Double

    Private mvarScheme As Short
    Private mvarNoOfRenewal As Short
    Private mvarTotalRenewal As Short
    Private mvarRatePattern As Short

    Private mvarinterestrate As Decimal

    Private mvarConvFromAcNo As Double

    Private mvarNewInterestFrequency As Short

    Private mvarIsFwdChqIssued As Byte
    Private mvarNewReceiptNumber As String
    Private mvarIntPaymentAcNo As Double

    Private mvarTDSAcNo As Double
    Private mvarMaturityAcNo As Double

    '///Loan Rec. and Due for Loan Transaction
    Private mvarLoanRecPrinciple As Decimal
    Private mvarLoanRecInterest As Decimal
    Private mvarLoanRecCharges As Decimal
    Private mvarLoanRecPenal As Decimal

    Private mvarLoanDuePrinciple As Decimal
    Private mvarLoanDueInterest As Decimal
    Private mvarLoanDueCharges As Decimal
    Private mvarLoanDuePenal As Decimal
    Private mvarLoanDueSilentCharges As Decimal
    Private mvarLoanDueSilentInterest As Decimal
    Private mvarLoanDueSilentPenal As Decimal
    Private mvarInsuranceChg As Decimal

    Private mvarTDRenewRatePattern As Short
    Private mvarTDRenewPeriodMonths As Short
    Private mvarTDRenewPeriodDays As Short

    ''' <summary>
    ''' RaiseEvent calls every attached handler one after another on the thread that raised the
    ''' event. If no handler is attached, raising the event does nothing.
    ''' </summary>
    Public Event NotifyEventMsg(ByVal Msg As String)
    Public Event DeleteTransaction(ByVal DeletionType As Short)

    ''' <summary>
    ''' A public helper created with each instance, like the detail objects above.
    ''' </summary>
    Public MySplTrnObj As New bTrnSpl

    Private mvarIsChqOfConstituentBank As Byte '0 - Not Of Constituent Bank; 1 - Of Constituent Bank
    ''' <summary>
    ''' Chr(28) is the ASCII file-separator control character. It is unlikely to occur in typed
    ''' text, so it can separate values packed into a single string. Splitting on any other
    ''' character would break strings built with this one.
    ''' </summary>
    Private Const vcTrnSplDelimiter As String = Chr(28) '(CH28)

    Private mvarOthPayDrAuto As Integer
    Private mvarOthPayCrAuto As Integer

    Private mvarTDIntDistributionStr As String
    Private mvarTDMatDistributionStr As String
    Private mvarTDIntDistributionAcNoStr As String
    Private mvarTDMatDistributionAcNoStr As String

    ''' <summary>
    ''' vcChkForIntDist and vcChkForMatDist are two distinct Byte codes, 1 and 2, so a comparison
    ''' against them separates two cases.
    ''' </summary>
    Private Const vcChkForIntDist As Byte = 1
    Private Const vcChkForMatDist As Byte = 2

    Private mvarInwdClgThruFloppy As Boolean
    Private mvarModuleCode As Integer
    Private MaxPANAmtForCashDeposit As Decimal

    ''' <summary>
    ''' A private enum that starts at underlying value 0. No property in this class sets it.
    ''' </summary>
    Private mvarBaseType As Enums.EnumClass.BaseTypeEnum

    Private mvarExcessInterest As Decimal
    Private mvarRemainAmtAcNo As Double
    Private mvarRemainAmtPayMode As Short
    Private mvarRenewMode As Byte
    Private mvarRenewAmtOverMat As Decimal
    ''' <summary>
    ''' Declared as Object like the other date fields, so it may hold Nothing or DBNull.Value as
    ''' well as a Date.
    ''' </summary>
    Private mvarEffRenewalDate As Object
    Private mvarLoanBreakUpDetails As String
    Public ServiceTaxVoucherInfo As String
    Private mvarCurrencyCode As String
    Private mvarCurrencyRate As Decimal
    Private mvarCurrencyAmount As Decimal
    ''' <summary>
    ''' A Decimal, unlike the public Double MDebitAcno. The two fields are unrelated.
    ''' </summary>
    Private mvarDebitAcno As Decimal

    Private mvarRemainAmt As Decimal
    Private mvarNewDepositNumber As Short
    Private mvarPrematureRateOfInt As Short

    Private blnDelFromTrfBatch As Boolean
    ''' <summary>
    ''' A public Double with no property. Whole numbers stay exact only up to 2^53.
    ''' </summary>
    Public PointerRefNoForFlash As Double
    Private mvarClearBalanceForLoanDisb As Decimal
    Private mvarLateIntRec As Decimal
    Private mvarLateIntDue As Decimal

    Private IsCalledFromBCTTTransactions As Boolean

    Private mvarIsBalanceShort As Boolean

    ''' <summary>
    ''' Each instance gets an empty DataTable with no columns or rows. Class_Terminate_Renamed sets
    ''' this reference to Nothing, and any later access through it would raise a
    ''' NullReferenceException.
    ''' </summary>
    Private rsMain As New DataTable

    Private sMsg As String
    Private BranchCityCode As Short

    ''' <summary>
    ''' Kept separate from mvarWorkingBalance. Setting WorkingBalance does not copy the old value
    ''' into this field.
    ''' </summary>
    Private mvarOldWorkingBalance As Decimal

    'mvarPartWithInttoPay contains the portion of interest payable including manual ROI used to
    'calculate TDS
    Private mvarPartWithInttoPay As Decimal
    Private mIsServiceChgVch As Boolean
    Private mvarServicechgAmt As Decimal
    Private mvarNewPenalAmount As Decimal
    Private mvarLoanRepayWithBreakup As Boolean
    ''' <summary>
    ''' A Double, so it can hold values beyond Integer.MaxValue (2,147,483,647), which the Integer
    ''' mvarAuto cannot. Converting such a value to Integer raises an OverflowException.
    ''' </summary>
    Private mvarOrgAutoNo As Double

    Private blnIsReceivableAccounting As Boolean

    Private mvarLoanRecRevInt As Decimal

    ''' <summary>
    ''' In VB.NET, Long is a 64-bit integer, so it covers a much wider range than the Integer fields
    ''' used elsewhere in this class.
    ''' </summary>
    Public lngProgid As Long
    Public blnFromCashier As Boolean 'To find the call is from Cashier module or Manual
    Public blnFromBCIssueAutho As Boolean

    Private mVarRTGSMsg As String
    ''' <summary>
    ''' Assigned once, in New, and never reset in this class. It keeps the value read at
    ''' construction for the whole life of the instance.
    ''' </summary>
    Private _BankNature As Enums.EnumClass.BankNatureEnum

    ''' <summary>
    ''' Called from New only after MyBase.New and all field initializers have run. This is why it
    ''' replaces the MyMultipleCashWithDr and InwardReturnTrn objects those initializers already
    ''' created, instead of filling empty fields.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        MyMultipleCashWithDr = New bMultipleCashColl
        InwardReturnTrn = New bInwardReturn
        PostOffLine = False
    End Sub

    ''' <summary>
    ''' Order of work: the base constructor runs, then every field initializer (creating the helper
    ''' objects and the DataTable), then Class_Initialize_Renamed, and finally the bank-nature
    ''' lookup. Moving that lookup ahead of MyBase.New is not allowed, because in VB.NET the base
    ''' constructor call must come first.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
        ' The bank nature is read once per instance. If the setting behind getBankNature
        ' changes later, an existing object keeps the old value until a new one is constructed.
        ' CType does not check that the returned number is a defined member of BankNatureEnum.
        _BankNature = CType(getBankNature(), Enums.EnumClass.BankNatureEnum)
    End Sub

    ''' <summary>
    ''' Sets the shared DataTable and most helper references to Nothing and clears PostOffLine.
    ''' After it runs, reaching Accounts, ClearingDetails or the other cleared public fields through
    ''' this object raises a NullReferenceException until new objects are assigned. Some fields,
    ''' such as CashierTrn, LockerDetails and InwardReturnTrn, are not cleared here.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        rsMain = Nothing
        ClearingDetails = Nothing
        RemitDetails = Nothing
        BranchMaster = Nothing
        Accounts = Nothing
        ChequeBook = Nothing
        PayOrderDetails = Nothing
        IBIT = Nothing
        MyMultipleCashWithDr = Nothing
        Accounts = Nothing
        GovtDetailsObj = Nothing
        OtherPayment = Nothing
        UtilityDetailsObj = Nothing
        PostOffLine = False
    End Sub

    ''' <summary>
    ''' Like most properties in this class, the getter assigns to the property name as its return
    ''' value, and the setter stores the value unchanged, with no range or sign check.
    ''' </summary>
    Public Property LoanRecRevInt() As Decimal
        Get
            LoanRecRevInt = mvarLoanRecRevInt
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanRecRevInt = Value
        End Set
    End Property

    Public Property RenewMode() As Byte
        Get
            RenewMode = mvarRenewMode
        End Get
        Set(ByVal Value As Byte)
            mvarRenewMode = Value
        End Set
    End Property

    Public Property ExcessInterest() As Decimal
        Get
            ExcessInterest = mvarExcessInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarExcessInterest = Value
        End Set
    End Property

    Public Property RemainAmtAcNo() As Double
        Get
            RemainAmtAcNo = mvarRemainAmtAcNo
        End Get
        Set(ByVal Value As Double)
            mvarRemainAmtAcNo = Value
        End Set
    End Property

    Public Property RemainAmtPayMode() As Short
        Get
            RemainAmtPayMode = mvarRemainAmtPayMode
        End Get
        Set(ByVal Value As Short)
            mvarRemainAmtPayMode = Value
        End Set
    End Property

    Public Property RenewAmtOverMat() As Decimal
        Get
            RenewAmtOverMat = mvarRenewAmtOverMat
        End Get
        Set(ByVal Value As Decimal)
            mvarRenewAmtOverMat = Value
        End Set
    End Property

    Public Property RemainAmt() As Decimal
        Get
            RemainAmt = mvarRemainAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarRemainAmt = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes mvarAuto, not the public MAuto field. Code that sets MAuto will not see the
    ''' change through this property.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns whatever Object was stored, with no conversion. A caller reading it as a Date gets
    ''' an InvalidCastException if the stored value cannot be converted, for example DBNull.Value.
    ''' </summary>
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores the Double unchanged. For example, account 12345678901234 stays exact, but a number
    ''' above 2^53 would be rounded.
    ''' </summary>
    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property

    Public Property DepositNumber() As Short
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal Value As Short)
            mvarDepositNumber = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property TrnType() As Short
        Get
            TrnType = mvarTrnType
        End Get
        Set(ByVal Value As Short)
            mvarTrnType = Value
        End Set
    End Property

    ''' <summary>
    ''' Any TransactionNatureEnum value is stored as given. Because no value is checked, an
    ''' undefined underlying number can also pass through.
    ''' </summary>
    Public Property CrDr() As Enums.EnumClass.TransactionNatureEnum
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal Value As Enums.EnumClass.TransactionNatureEnum)
            mvarCrDr = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the value as is, so zero and negative amounts are accepted here too.
    ''' </summary>
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    Public Property AcType() As Short
        Get
            AcType = mvarAcType
        End Get
        Set(ByVal Value As Short)
            mvarAcType = Value
        End Set
    End Property

    Public Property LedgerNumber() As Short
        Get
            LedgerNumber = mvarLedgerNumber
        End Get
        Set(ByVal Value As Short)
            mvarLedgerNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' As an Integer, a cheque number loses any leading zeros: a cheque printed as 000123 is stored
    ''' as 123. The alphabetic part is held separately in ChequeAlpha.
    ''' </summary>
    Public Property ChequeNumber() As Integer
        Get
            ChequeNumber = mvarChequeNumber
        End Get
        Set(ByVal Value As Integer)
            mvarChequeNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' The text part of the cheque reference, kept apart from the numeric ChequeNumber. Setting one
    ''' does not change the other.
    ''' </summary>
    Public Property ChequeAlpha() As String
        Get
            ChequeAlpha = mvarChequeAlpha
        End Get
        Set(ByVal Value As String)
            mvarChequeAlpha = Value
        End Set
    End Property

    ''' <summary>
    ''' Object-typed like TrnDate, so it may return Nothing or DBNull.Value as well as a Date.
    ''' </summary>
    Public Property ChequeDate() As Object
        Get
            ChequeDate = mvarChequeDate
        End Get
        Set(ByVal Value As Object)
            mvarChequeDate = Value
        End Set
    End Property

    Public Property PassingIndicator() As Short
        Get
            PassingIndicator = mvarPassingIndicator
        End Get
        Set(ByVal Value As Short)
            mvarPassingIndicator = Value
        End Set
    End Property

    Public Property LoanAdjIndicator() As Short
        Get
            LoanAdjIndicator = mvarLoanAdjIndicator
        End Get
        Set(ByVal Value As Short)
            mvarLoanAdjIndicator = Value
        End Set
    End Property

    Public Property FriTransIndicator() As Short
        Get
            FriTransIndicator = mvarFriTransIndicator
        End Get
        Set(ByVal Value As Short)
            mvarFriTransIndicator = Value
        End Set
    End Property

    Public Property VoucherNumber() As Integer
        Get
            VoucherNumber = mvarVoucherNumber
        End Get
        Set(ByVal Value As Integer)
            mvarVoucherNumber = Value
        End Set
    End Property

    Public Property VoucherTakenFrom() As Enums.EnumClass.ModuleTypesEnum
        Get
            VoucherTakenFrom = mvarVoucherTakenFrom
        End Get
        Set(ByVal Value As Enums.EnumClass.ModuleTypesEnum)
            mvarVoucherTakenFrom = Value
        End Set
    End Property

    Public Property VoucherType() As Enums.EnumClass.VoucherTypesEnum
        Get
            VoucherType = mvarVoucherType
        End Get
        Set(ByVal Value As Enums.EnumClass.VoucherTypesEnum)
            mvarVoucherType = Value
        End Set
    End Property

    Public Property ScrollID() As Integer
        Get
            ScrollID = mvarScrollID
        End Get
        Set(ByVal Value As Integer)
            mvarScrollID = Value
        End Set
    End Property

    Public Property TDBatchNumber() As Integer
        Get
            TDBatchNumber = mvarTDBatchNumber
        End Get
        Set(ByVal Value As Integer)
            mvarTDBatchNumber = Value
        End Set
    End Property

    Public Property AdviceFlag() As Short
        Get
            AdviceFlag = mvarAdviceFlag
        End Get
        Set(ByVal Value As Short)
            mvarAdviceFlag = Value
        End Set
    End Property

    Public Property SystemGenerated() As Short
        Get
            SystemGenerated = mvarSystemGenerated
        End Get
        Set(ByVal Value As Short)
            mvarSystemGenerated = Value
        End Set
    End Property

    Public Property CorrectionInd() As Short
        Get
            CorrectionInd = mvarCorrectionInd
        End Get
        Set(ByVal Value As Short)
            mvarCorrectionInd = Value
        End Set
    End Property

    Public Property CorrectionTime() As Object
        Get
            CorrectionTime = mvarCorrectionTime
        End Get
        Set(ByVal Value As Object)
            mvarCorrectionTime = Value
        End Set
    End Property

    Public Property CorrectionOperator() As Integer
        Get
            CorrectionOperator = mvarCorrectionOperator
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionOperator = Value
        End Set
    End Property

    Public Property CorrectionAuthoriser() As Integer
        Get
            CorrectionAuthoriser = mvarCorrectionAuthoriser
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionAuthoriser = Value
        End Set
    End Property

    Public Property CorrectionNode() As Short
        Get
            CorrectionNode = mvarCorrectionNode
        End Get
        Set(ByVal Value As Short)
            mvarCorrectionNode = Value
        End Set
    End Property

    Public Property ValueDate() As Object
        Get
            ValueDate = mvarValueDate
        End Get
        Set(ByVal Value As Object)
            mvarValueDate = Value
        End Set
    End Property

    Public Property PrintedInPassBook() As Short
        Get
            PrintedInPassBook = mvarPrintedInPassBook
        End Get
        Set(ByVal Value As Short)
            mvarPrintedInPassBook = Value
        End Set
    End Property

    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
        End Set
    End Property

    Public Property EntryNode() As Short
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Short)
            mvarEntryNode = Value
        End Set
    End Property

    Public Property AuthorisationTime() As Object
        Get
            AuthorisationTime = mvarAuthorisationTime
        End Get
        Set(ByVal Value As Object)
            mvarAuthorisationTime = Value
        End Set
    End Property

    Public Property AuthorisationNode() As Short
        Get
            AuthorisationNode = mvarAuthorisationNode
        End Get
        Set(ByVal Value As Short)
            mvarAuthorisationNode = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes mvarOperator. Supervisor uses a separate field, so the entry operator and
    ''' the supervisor can hold different codes.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property ChannelID() As Short
        Get
            ChannelID = mvarChannelID
        End Get
        Set(ByVal Value As Short)
            mvarChannelID = Value
        End Set
    End Property

    Public Property ChannelSubID() As Short
        Get
            ChannelSubID = mvarChannelSubID
        End Get
        Set(ByVal Value As Short)
            mvarChannelSubID = Value
        End Set
    End Property

    Public Property PrintAdvice() As Short
        Get
            PrintAdvice = mvarPrintAdvice
        End Get
        Set(ByVal Value As Short)
            mvarPrintAdvice = Value
        End Set
    End Property

    Public Property PrintVoucher() As Short
        Get
            PrintVoucher = mvarPrintVoucher
        End Get
        Set(ByVal Value As Short)
            mvarPrintVoucher = Value
        End Set
    End Property

    Public Property PrintReceipt() As Short
        Get
            PrintReceipt = mvarPrintReceipt
        End Get
        Set(ByVal Value As Short)
            mvarPrintReceipt = Value
        End Set
    End Property

    Public Property PrintImmediate() As Short
        Get
            PrintImmediate = mvarPrintImmediate
        End Get
        Set(ByVal Value As Short)
            mvarPrintImmediate = Value
        End Set
    End Property

    Public Property TransactionCode() As Integer
        Get
            TransactionCode = mvarTransactionCode
        End Get
        Set(ByVal Value As Integer)
            mvarTransactionCode = Value
        End Set
    End Property

    Public Property ConvMaturityAmount() As Decimal
        Get
            ConvMaturityAmount = mvarConvMaturityAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarConvMaturityAmount = Value
        End Set
    End Property

    Public Property IntPaymentAcNo() As Double
        Get
            IntPaymentAcNo = mvarIntPaymentAcNo
        End Get
        Set(ByVal Value As Double)
            mvarIntPaymentAcNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mvarTDSAcNo, not by a field whose name starts with "mvarNew", so search for that
    ''' field name when tracing how it is used.
    ''' </summary>
    Public Property NewTDSAcNo() As Double
        Get
            NewTDSAcNo = mvarTDSAcNo
        End Get
        Set(ByVal Value As Double)
            mvarTDSAcNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mvarMaturityAcNo.
    ''' </summary>
    Public Property NewMaturityAcNo() As Double
        Get
            NewMaturityAcNo = mvarMaturityAcNo
        End Get
        Set(ByVal Value As Double)
            mvarMaturityAcNo = Value
        End Set
    End Property

    Public Property ConvToAcNo() As Double
        Get
            ConvToAcNo = mvarConvToAcNo
        End Get
        Set(ByVal Value As Double)
            mvarConvToAcNo = Value
        End Set
    End Property

    Public Property ConvFromAcNo() As Double
        Get
            ConvFromAcNo = mvarConvFromAcNo
        End Get
        Set(ByVal Value As Double)
            mvarConvFromAcNo = Value
        End Set
    End Property

    Public Property NewInterestFrequency() As Short
        Get
            NewInterestFrequency = mvarNewInterestFrequency
        End Get
        Set(ByVal Value As Short)
            mvarNewInterestFrequency = Value
        End Set
    End Property

    Public Property NewReceiptNumber() As String
        Get
            NewReceiptNumber = mvarNewReceiptNumber
        End Get
        Set(ByVal Value As String)
            mvarNewReceiptNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Held as a Byte, so the setter accepts 0 to 255. Assigning a number outside that range raises
    ''' an OverflowException during conversion.
    ''' </summary>
    Public Property IsFwdChqIssued() As Byte
        Get
            IsFwdChqIssued = mvarIsFwdChqIssued
        End Get
        Set(ByVal Value As Byte)
            mvarIsFwdChqIssued = Value
        End Set
    End Property

    Public Property NoOfRenewal() As Short
        Get
            NoOfRenewal = mvarNoOfRenewal
        End Get
        Set(ByVal Value As Short)
            mvarNoOfRenewal = Value
        End Set
    End Property

    Public Property TotalRenewal() As Short
        Get
            TotalRenewal = mvarTotalRenewal
        End Get
        Set(ByVal Value As Short)
            mvarTotalRenewal = Value
        End Set
    End Property

    Public Property RatePattern() As Short
        Get
            RatePattern = mvarRatePattern
        End Get
        Set(ByVal Value As Short)
            mvarRatePattern = Value
        End Set
    End Property

    Public Property Scheme() As Short
        Get
            Scheme = mvarScheme
        End Get
        Set(ByVal Value As Short)
            mvarScheme = Value
        End Set
    End Property

    Public Property interestrate() As Decimal
        Get
            interestrate = mvarinterestrate
        End Get
        Set(ByVal Value As Decimal)
            mvarinterestrate = Value
        End Set
    End Property

    Public Property LoanRecPrinciple() As Decimal
        Get
            LoanRecPrinciple = mvarLoanRecPrinciple
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanRecPrinciple = Value
        End Set
    End Property

    Public Property LoanRecInterest() As Decimal
        Get
            LoanRecInterest = mvarLoanRecInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanRecInterest = Value
        End Set
    End Property

    Public Property LoanRecCharges() As Decimal
        Get
            LoanRecCharges = mvarLoanRecCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanRecCharges = Value
        End Set
    End Property

    Public Property LoanRecPenal() As Decimal
        Get
            LoanRecPenal = mvarLoanRecPenal
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanRecPenal = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only: callers can set the due principal but cannot read it back through this property,
    ''' so only class code sees mvarLoanDuePrinciple. LoanDueInterest, LoanDuePenal and
    ''' LoanDueSilentCharges follow the same pattern.
    ''' </summary>
    Public WriteOnly Property LoanDuePrinciple() As Decimal
        Set(ByVal Value As Decimal)
            mvarLoanDuePrinciple = Value
        End Set
    End Property

    Public WriteOnly Property LoanDueInterest() As Decimal
        Set(ByVal Value As Decimal)
            mvarLoanDueInterest = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the write-only due-principal, due-interest and due-penal properties, this one also
    ''' has a getter, so callers can read back the due charges.
    ''' </summary>
    Public Property LoanDueCharges() As Decimal
        Get
            LoanDueCharges = mvarLoanDueCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanDueCharges = Value
        End Set
    End Property

    Public WriteOnly Property LoanDuePenal() As Decimal
        Set(ByVal Value As Decimal)
            mvarLoanDuePenal = Value
        End Set
    End Property

    Public Property LoanDueSilentInterest() As Decimal
        Get
            LoanDueSilentInterest = mvarLoanDueSilentInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanDueSilentInterest = Value
        End Set
    End Property

    Public WriteOnly Property LoanDueSilentCharges() As Decimal
        Set(ByVal Value As Decimal)
            mvarLoanDueSilentCharges = Value
        End Set
    End Property

    Public Property LoanDueSilentPenal() As Decimal
        Get
            LoanDueSilentPenal = mvarLoanDueSilentPenal
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanDueSilentPenal = Value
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

    ''' <summary>
    ''' The three TD renewal settings can only be written. Their values are held in
    ''' mvarTDRenewRatePattern, mvarTDRenewPeriodMonths and mvarTDRenewPeriodDays, which only class
    ''' code can read.
    ''' </summary>
    Public WriteOnly Property TDRenewRatePattern() As Short
        Set(ByVal Value As Short)
            mvarTDRenewRatePattern = Value
        End Set
    End Property

    Public WriteOnly Property TDRenewPeriodMonths() As Short
        Set(ByVal Value As Short)
            mvarTDRenewPeriodMonths = Value
        End Set
    End Property

    Public WriteOnly Property TDRenewPeriodDays() As Short
        Set(ByVal Value As Short)
            mvarTDRenewPeriodDays = Value
        End Set
    End Property

    Public Property OthPayDrAuto() As Integer
        Get
            OthPayDrAuto = mvarOthPayDrAuto
        End Get
        Set(ByVal Value As Integer)
            mvarOthPayDrAuto = Value
        End Set
    End Property

    Public Property OthPayCrAuto() As Integer
        Get
            OthPayCrAuto = mvarOthPayCrAuto
        End Get
        Set(ByVal Value As Integer)
            mvarOthPayCrAuto = Value
        End Set
    End Property

    Public Property TDIntDistributionStr() As String
        Get
            TDIntDistributionStr = mvarTDIntDistributionStr
        End Get
        Set(ByVal Value As String)
            mvarTDIntDistributionStr = Value
        End Set
    End Property

    Public Property TDMatDistributionStr() As String
        Get
            TDMatDistributionStr = mvarTDMatDistributionStr
        End Get
        Set(ByVal Value As String)
            mvarTDMatDistributionStr = Value
        End Set
    End Property

    Public Property ModuleCode() As Integer
        Get
            ModuleCode = mvarModuleCode
        End Get
        Set(ByVal Value As Integer)
            mvarModuleCode = Value
        End Set
    End Property

    Public Property TokenID() As String
        Get
            TokenID = mvarTokenID
        End Get
        Set(ByVal Value As String)
            mvarTokenID = Value
        End Set
    End Property

    Public Property CashierOption() As Short
        Get
            CashierOption = mvarCashierOption
        End Get
        Set(ByVal Value As Short)
            mvarCashierOption = Value
        End Set
    End Property

    Public Property DenominationFlag() As Short
        Get
            DenominationFlag = mvarDenominationFlag
        End Get
        Set(ByVal Value As Short)
            mvarDenominationFlag = Value
        End Set
    End Property

    Public Property CashierAuto() As Integer
        Get
            CashierAuto = mvarCashierAuto
        End Get
        Set(ByVal Value As Integer)
            mvarCashierAuto = Value
        End Set
    End Property

    Public Property MultiCashTrn() As Boolean
        Get
            MultiCashTrn = mvarMultiCashTrn
        End Get
        Set(ByVal Value As Boolean)
            mvarMultiCashTrn = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes mvarIncrementScroll; the underscore in the property name is not part of the
    ''' field name.
    ''' </summary>
    Public Property Increment_Scroll() As Boolean
        Get
            Increment_Scroll = mvarIncrementScroll
        End Get
        Set(ByVal Value As Boolean)
            mvarIncrementScroll = Value
        End Set
    End Property

    ''' <summary>
    ''' Callers cannot set this value. It returns mvarExchPatternDesc, which is Nothing for a new
    ''' instance until class code assigns it. CommPatternDesc, Autho1Name and Autho2Name work the
    ''' same way.
    ''' </summary>
    Public ReadOnly Property ExchPatternDesc() As String
        Get
            ExchPatternDesc = mvarExchPatternDesc
        End Get
    End Property

    Public ReadOnly Property CommPatternDesc() As String
        Get
            CommPatternDesc = mvarCommPatternDesc
        End Get
    End Property

    Public ReadOnly Property Autho1Name() As String
        Get
            Autho1Name = mvarAutho1Name
        End Get
    End Property

    Public ReadOnly Property Autho2Name() As String
        Get
            Autho2Name = mvarAutho2Name
        End Get
    End Property

    Public Property GovtHeadDesc() As String
        Get
            GovtHeadDesc = mvarGovtHeadDesc
        End Get
        Set(ByVal Value As String)
            mvarGovtHeadDesc = Value
        End Set
    End Property

    Public Property GovtSubHeadDesc() As String
        Get
            GovtSubHeadDesc = mvarGovtSubHeadDesc
        End Get
        Set(ByVal Value As String)
            mvarGovtSubHeadDesc = Value
        End Set
    End Property

    Public Property ValidForCashierCorrTrn() As Boolean
        Get
            ValidForCashierCorrTrn = mvarValidForCashierCorrTrn
        End Get
        Set(ByVal Value As Boolean)
            mvarValidForCashierCorrTrn = Value
        End Set
    End Property

    Public Property RefBranchName() As String
        Get
            RefBranchName = mvarRefBranchName
        End Get
        Set(ByVal Value As String)
            mvarRefBranchName = Value
        End Set
    End Property

    Public Property TrnTypeDesc() As String
        Get
            TrnTypeDesc = mvarTrnTypeDesc
        End Get
        Set(ByVal Value As String)
            mvarTrnTypeDesc = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mvarCrRemmitBrDDIssueLmt, whose name carries an extra "Cr".
    ''' </summary>
    Public Property RemmitBrDDIssueLmt() As Decimal
        Get
            RemmitBrDDIssueLmt = mvarCrRemmitBrDDIssueLmt
        End Get
        Set(ByVal Value As Decimal)
            mvarCrRemmitBrDDIssueLmt = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes mvarblnMakeEntryInIR. It starts as False.
    ''' </summary>
    Public Property MakeEntryInIR() As Boolean
        Get
            MakeEntryInIR = mvarblnMakeEntryInIR
        End Get
        Set(ByVal Value As Boolean)
            mvarblnMakeEntryInIR = Value
        End Set
    End Property

    Public Property WorkingBalance() As Decimal
        Get
            WorkingBalance = mvarWorkingBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarWorkingBalance = Value
        End Set
    End Property

    Public Property RejectCode() As Short
        Get
            RejectCode = mvarRejectCode
        End Get
        Set(ByVal Value As Short)
            mvarRejectCode = Value
        End Set
    End Property

    Public Property ActualCharge() As Decimal
        Get
            ActualCharge = mvarActualCharge
        End Get
        Set(ByVal Value As Decimal)
            mvarActualCharge = Value
        End Set
    End Property

    ''' <summary>
    ''' CType turns the Short into OffLineIndEnum without checking that the number is a defined
    ''' member. For example, setting 99 stores 99 as given. There is no getter, so the value can
    ''' only be read inside the class.
    ''' </summary>
    Public WriteOnly Property OffLineInd() As Short
        Set(ByVal Value As Short)
            mvarOffLineInd = CType(Value, Enums.EnumClass.OffLineIndEnum)
        End Set
    End Property

    ''' <summary>
    ''' Stores any Byte from 0 to 255 unchanged. Nothing here limits it to the two values listed
    ''' beside mvarIsChqOfConstituentBank.
    ''' </summary>
    Public Property IsChqOfConstituentBank() As Byte
        Get
            IsChqOfConstituentBank = mvarIsChqOfConstituentBank
        End Get
        Set(ByVal Value As Byte)
            mvarIsChqOfConstituentBank = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only for callers. It returns mvarUtilServiceTypeDesc, and the property name ends in
    ''' "Descr" while the field name ends in "Desc".
    ''' </summary>
    Public ReadOnly Property UtilServiceTypeDescr() As String
        Get
            UtilServiceTypeDescr = mvarUtilServiceTypeDesc
        End Get
    End Property

    Public Property FundsTrf() As Short
        Get
            FundsTrf = mvarFundsTrf
        End Get
        Set(ByVal Value As Short)
            mvarFundsTrf = Value
        End Set
    End Property

    Public Property DeleteFlag() As Short
        Get
            DeleteFlag = mvarDeleteFlag
        End Get
        Set(ByVal Value As Short)
            mvarDeleteFlag = Value
        End Set
    End Property

    Public Property InwdClgThruFloppy() As Boolean
        Get
            InwdClgThruFloppy = mvarInwdClgThruFloppy
        End Get
        Set(ByVal Value As Boolean)
            mvarInwdClgThruFloppy = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only: the break-up string can be supplied by callers but is read only by class code.
    ''' </summary>
    Public WriteOnly Property LoanBreakUpDetails() As String
        Set(ByVal Value As String)
            mvarLoanBreakUpDetails = Value
        End Set
    End Property

    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property

    ''' <summary>
    ''' CurrencyRate and CurrencyAmount are stored independently. Setting the rate does not
    ''' recompute CurrencyAmount or Amount, so callers have to keep the three consistent themselves.
    ''' </summary>
    Public Property CurrencyRate() As Decimal
        Get
            CurrencyRate = mvarCurrencyRate
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyRate = Value
        End Set
    End Property

    Public Property CurrencyAmount() As Decimal
        Get
            CurrencyAmount = mvarCurrencyAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given. It is not derived from Amount or from any rate.
    ''' </summary>
    Public Property TaxAmount() As Decimal
        Get
            TaxAmount = mvarTaxAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarTaxAmount = Value
        End Set
    End Property

    Public Property NewDepositNumber() As Short
        Get
            NewDepositNumber = mvarNewDepositNumber
        End Get
        Set(ByVal Value As Short)
            mvarNewDepositNumber = Value
        End Set
    End Property

    Public Property LateIntRec() As Decimal
        Get
            LateIntRec = mvarLateIntRec
        End Get
        Set(ByVal Value As Decimal)
            mvarLateIntRec = Value
        End Set
    End Property

    Public Property LateIntDue() As Decimal
        Get
            LateIntDue = mvarLateIntDue
        End Get
        Set(ByVal Value As Decimal)
            mvarLateIntDue = Value
        End Set
    End Property

    Public Property IsBalanceShort() As Boolean
        Get
            IsBalanceShort = mvarIsBalanceShort
        End Get
        Set(ByVal Value As Boolean)
            mvarIsBalanceShort = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes mIsServiceChgVch, which uses the "m" prefix instead of "mvar".
    ''' </summary>
    Public Property IsServiceChgVch() As Boolean
        Get
            IsServiceChgVch = mIsServiceChgVch
        End Get
        Set(ByVal Value As Boolean)
            mIsServiceChgVch = Value
        End Set
    End Property

    Public Property NewPenalAmount() As Decimal
        Get
            NewPenalAmount = mvarNewPenalAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarNewPenalAmount = Value
        End Set
    End Property

    Public Property LoanRepayWithBreakup() As Boolean
        Get
            LoanRepayWithBreakup = mvarLoanRepayWithBreakup
        End Get
        Set(ByVal Value As Boolean)
            mvarLoanRepayWithBreakup = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the Double mvarOrgAutoNo. Values above 2,147,483,647 fit here but would overflow if
    ''' converted to the Integer used by Auto_Renamed.
    ''' </summary>
    Public Property OrgAutoNo() As Double
        Get
            OrgAutoNo = mvarOrgAutoNo
        End Get
        Set(ByVal Value As Double)
            mvarOrgAutoNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes mVarRTGSMsg, whose prefix uses a capital V, unlike the other backing
    ''' fields.
    ''' </summary>
    Public Property RTGSMsg() As String
        Get
            RTGSMsg = mVarRTGSMsg
        End Get
        Set(ByVal Value As String)
            mVarRTGSMsg = Value
        End Set
    End Property

    Public Sub AbortAll()

    End Sub

    Public Sub SaveAll()

    End Sub

End Class
