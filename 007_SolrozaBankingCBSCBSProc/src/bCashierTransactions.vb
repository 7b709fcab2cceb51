' Holds the state of one cashier transaction: identifying values such as branch, account, cashier
' and scroll; a set of Integer counts with C- and Coin-prefixed names; loan recovery amounts;
' currency values; and cash-handling charge fields. Every property here is a plain pass-through to
' a private backing field, with no validation, conversion or side effect, so any checking falls to
' the code that reads the values. Some state is exposed as public fields, and some private fields
' have no accessor, so only code inside the class can change them. The accessors impose no call
' order, and any value never assigned keeps its type default.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Functions

Partial Public Class bCashierTransactions
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' A compile-time constant holding the class's fully qualified name; being Const, it cannot be
    ''' changed at run time.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCashierTransactions"
    Private mvarAuto As Integer
    ''' <summary>
    ''' Declared As Object, so it accepts a value of any type or Nothing, and readers must convert
    ''' it themselves.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Stored as Double, so whole account numbers above 2^53 lose precision; for example,
    ''' 9007199254740993 would be held as 9007199254740992.
    ''' </summary>
    Private mvarAcNo As Double
    Private mvarDepositNumber As Short
    Private mvarCashierNumber As Short
    Private mvarScrollID As Integer
    Private mvarCashierID As Short
    Private mvarTokenID As String
    ''' <summary>
    ''' These count fields are Integer, so they start at 0 and hold whole numbers only; no rule here
    ''' stops a negative count.
    ''' </summary>
    Private mvarC10000 As Integer
    Private mvarC5000 As Integer
    Private mvarC2000 As Integer
    Private mvarC1000 As Integer
    Private mvarC500 As Integer
    Private mvarC200 As Integer
    Private mvarC100 As Integer
    Private mvarC50 As Integer
    Private mvarC25 As Integer
    Private mvarC20 As Integer
    Private mvarC10 As Integer
    Private mvarC5 As Integer
    Private mvarC2 As Integer
    Private mvarC1 As Integer
    ''' <summary>
    ''' Unlike the Integer counts around it, this is Decimal, so it can hold a fractional value.
    ''' </summary>
    Private mvarCoins As Decimal
    ''' <summary>
    ''' This dnUpdate group has no public property, so only code inside the class can read or change
    ''' it; each field starts at 0.
    ''' </summary>
    Private dnUpdateC10000 As Integer
    Private dnUpdateC5000 As Integer
    Private dnUpdateC2000 As Integer
    Private dnUpdateC1000 As Integer
    Private dnUpdateC500 As Integer
    Private dnUpdateC200 As Integer
    Private dnUpdateC100 As Integer
    Private dnUpdateC50 As Integer
    Private dnUpdateC25 As Integer
    Private dnUpdateC20 As Integer
    Private dnUpdateC10 As Integer
    Private dnUpdateC5 As Integer
    Private dnUpdateC2 As Integer
    Private dnUpdateC1 As Integer
    Private dnUpdateCoins As Decimal
    ''' <summary>
    ''' These later count fields follow the same Integer pattern and start at 0, and each has a
    ''' matching pass-through property below.
    ''' </summary>
    Private mvarC250 As Integer
    Private mvarCoin1 As Integer
    Private mvarCoin2 As Integer
    Private mvarCoin5 As Integer
    Private mvarCoin10 As Integer
    Private dnUpdateC250 As Integer
    Private dnUpdateCoin1 As Integer
    Private dnUpdateCoin2 As Integer
    Private dnUpdateCoin3 As Integer
    Private dnUpdateCoin5 As Integer
    Private dnUpdateCoin10 As Integer
    Private mvarOptionID As Short
    Private mvarDailyAuto As Integer
    Private mvarAmount As Decimal
    Private mvarCrDr As Short
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    Private mvarEntryNode As Short
    ''' <summary>
    ''' Both flags are private, have no accessor and start as False.
    ''' </summary>
    Private blnPass As Boolean
    Private blnReject As Boolean
    Private mvarOldOptionId As Short
    Private mvarAcName As String
    Private mvarVchTp As Short
    Private mvarToCashierNo As Integer
    Private mvarRecdByCashier As Short
    Private mvarblnValidForTrn As Boolean
    Private mvarLoanRecPrinciple As Decimal
    Private mvarLoanRecInterest As Decimal
    Private mvarLoanRecCharges As Decimal
    Private mvarLoanRecPenal As Decimal
    Private mvarLoanDueSilentInterest As Decimal
    Private mvarIsReversed As Short
    Private mvarLoanRecRevInt As Decimal
    Private mvarCashHandlingChgPattern As String
    Private mvarCashHandlingChgSubPattern As String
    Private mvarCashHandlingChgAmount As Decimal
    ''' <summary>
    ''' From here, several members are public fields rather than properties, so any caller can
    ''' overwrite them directly and no setter logic runs.
    ''' </summary>
    Public DivertForAutho As Boolean
    Public OnlyDenominationEntry As Boolean
    Public POAExists As Boolean
    Public PartyWithDrawalFund As Decimal
    Public PartyClearBalance As Decimal
    Public PartyAcCurrency As String
    Public PartyAcType As String
    Public CustomerNumber As Integer
    Public pblBuyRateForCCyRecpt As Decimal
    Public pblSellRateForCCyRecpt As Decimal
    Public CashDepoScrollNo As Integer
    ''' <summary>
    ''' This public field is also the backing store of the LoanRepayWithBreakup property, so writing
    ''' either one changes the same value.
    ''' </summary>
    Public mvarLoanRepayWithBreakup As Boolean
    Private mvarVaultCode As Short
    ''' <summary>
    ''' In VB one As clause covers both names, so both fields are Boolean and start as False.
    ''' </summary>
    Public blnFromTellerToHC, blnFromTellerToTellerAckReject As Boolean
    ''' <summary>
    ''' Byte only holds 0 to 255, so copying a Short such as OptionId into it throws an overflow
    ''' exception when the value is outside that range.
    ''' </summary>
    Private OrgOptionId As Byte
    Public TrnSubOption As CashierTrnSubOptionEnum
    Public CashierType As Short
    Public ErrorStr As String
    Private objDCashier As dCashierTransactions

    ''' <summary>
    ''' Declared WithEvents, so any handler in the class written with Handles PostDailyTrn is
    ''' attached to whichever bDailyTransactions instance this field currently holds, and assigning
    ''' a new instance moves the handlers to it.
    ''' </summary>
    Private WithEvents PostDailyTrn As bDailyTransactions

    ''' <summary>
    ''' These public object references stay Nothing until a caller assigns them.
    ''' </summary>
    Public MyTrnCurrConvObj As bTrnCurrencyConversion
    Public MYTrnSelectedBidObj As bTrnSelectedBid
    Private mvarGovtHeadDesc As String
    Private mvarGovtSubHeadDesc As String
    Public NotifyEventMsg As String
    Public WarningMessage As String

    Private mvarCurrencyCode As String
    Private mvarCurrencyRate As Decimal
    Private mvarCurrencyAmount As Decimal

    ''' <summary>
    ''' Private with no accessor, so only code inside the class can set it; it starts as False.
    ''' </summary>
    Private IsHeadCashierTrn As Boolean

    ''' <summary>
    ''' Long, while BranchCode is Integer, so copying this value into BranchCode is a narrowing
    ''' conversion that overflows above 2147483647.
    ''' </summary>
    Public PointerOppBrCode As Long
    Public PointerOppBrName As String

    ''' <summary>
    ''' Backs AccountOprBranchCode and is Long, unlike the Integer mvarBranchCode.
    ''' </summary>
    Private mvarAcOprBranchCode As Long
    ''' <summary>
    ''' Long, while ToCashierNo is Integer, so moving a value from this field into that property
    ''' narrows it.
    ''' </summary>
    Private TempToCashierNo As Long
    Private mvarC99 As Integer

    ''' <summary>
    ''' Holds a DataTable reference that stays Nothing until something inside the class assigns it.
    ''' </summary>
    Private rsMain As DataTable
    Private objDCashSP As dTransactions

    ''' <summary>
    ''' Plain pass-through to mvarAuto with no range check; zero is returned until a value is set.
    ''' </summary>
    Public Property Auto() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    ''' <summary>
    ''' Returns exactly the object that was stored, without conversion, so a caller may get Nothing
    ''' or a value of an unexpected type.
    ''' </summary>
    Public Property TrnDate() As Object
        Get
            Return mvarTrnDate
        End Get
        Set(ByVal value As Object)
            mvarTrnDate = value
        End Set
    End Property

    ''' <summary>
    ''' Integer storage; a value from the Long fields PointerOppBrCode or AccountOprBranchCode must
    ''' be narrowed to fit here.
    ''' </summary>
    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    ''' <summary>
    ''' Any Double can be stored, including fractions, negatives or NaN, since the setter does not
    ''' check the value.
    ''' </summary>
    Public Property AcNo() As Double
        Get
            Return mvarAcNo
        End Get
        Set(ByVal value As Double)
            mvarAcNo = value
        End Set
    End Property

    ''' <summary>
    ''' Short limits the value to -32768 to 32767; wider Integer values overflow when converted for
    ''' this setter.
    ''' </summary>
    Public Property CashierNumber() As Short
        Get
            Return mvarCashierNumber
        End Get
        Set(ByVal value As Short)
            mvarCashierNumber = value
        End Set
    End Property

    Public Property CashierID() As Short
        Get
            Return mvarCashierID
        End Get
        Set(ByVal value As Short)
            mvarCashierID = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing, not a string value, until a value has been assigned.
    ''' </summary>
    Public Property TokenID() As String
        Get
            Return mvarTokenID
        End Get
        Set(ByVal value As String)
            mvarTokenID = value
        End Set
    End Property

    ''' <summary>
    ''' Pass-through with no check, so a negative count is stored and returned unchanged.
    ''' </summary>
    Public Property C1000() As Integer
        Get
            Return mvarC1000
        End Get
        Set(ByVal value As Integer)
            mvarC1000 = value
        End Set
    End Property

    Public Property C500() As Integer
        Get
            Return mvarC500
        End Get
        Set(ByVal value As Integer)
            mvarC500 = value
        End Set
    End Property

    Public Property C100() As Integer
        Get
            Return mvarC100
        End Get
        Set(ByVal value As Integer)
            mvarC100 = value
        End Set
    End Property

    Public Property C50() As Integer
        Get
            Return mvarC50
        End Get
        Set(ByVal value As Integer)
            mvarC50 = value
        End Set
    End Property

    Public Property C20() As Integer
        Get
            Return mvarC20
        End Get
        Set(ByVal value As Integer)
            mvarC20 = value
        End Set
    End Property

    Public Property C10() As Integer
        Get
            Return mvarC10
        End Get
        Set(ByVal value As Integer)
            mvarC10 = value
        End Set
    End Property

    Public Property C5() As Integer
        Get
            Return mvarC5
        End Get
        Set(ByVal value As Integer)
            mvarC5 = value
        End Set
    End Property

    Public Property C2() As Integer
        Get
            Return mvarC2
        End Get
        Set(ByVal value As Integer)
            mvarC2 = value
        End Set
    End Property

    Public Property C1() As Integer
        Get
            Return mvarC1
        End Get
        Set(ByVal value As Integer)
            mvarC1 = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal pass-through, so a fractional value such as 0.5 is kept exactly, with no rounding.
    ''' </summary>
    Public Property Coins() As Decimal
        Get
            Return mvarCoins
        End Get
        Set(ByVal value As Decimal)
            mvarCoins = value
        End Set
    End Property

    Public Property C250() As Integer
        Get
            Return mvarC250
        End Get
        Set(ByVal value As Integer)
            mvarC250 = value
        End Set
    End Property

    Public Property Coin1() As Integer
        Get
            Return mvarCoin1
        End Get
        Set(ByVal value As Integer)
            mvarCoin1 = value
        End Set
    End Property

    Public Property Coin2() As Integer
        Get
            Return mvarCoin2
        End Get
        Set(ByVal value As Integer)
            mvarCoin2 = value
        End Set
    End Property

    Public Property Coin5() As Integer
        Get
            Return mvarCoin5
        End Get
        Set(ByVal value As Integer)
            mvarCoin5 = value
        End Set
    End Property

    Public Property Coin10() As Integer
        Get
            Return mvarCoin10
        End Get
        Set(ByVal value As Integer)
            mvarCoin10 = value
        End Set
    End Property

    ''' <summary>
    ''' Writes only mvarOptionID; mvarOldOptionId and OrgOptionId are separate fields and do not
    ''' follow this value.
    ''' </summary>
    Public Property OptionId() As Short
        Get
            Return mvarOptionID
        End Get
        Set(ByVal value As Short)
            mvarOptionID = value
        End Set
    End Property

    Public Property DailyAuto() As Integer
        Get
            Return mvarDailyAuto
        End Get
        Set(ByVal value As Integer)
            mvarDailyAuto = value
        End Set
    End Property

    ''' <summary>
    ''' The setter does not recompute Amount from the denomination counts, so it can differ from
    ''' them unless other code keeps them in step.
    ''' </summary>
    Public Property Amount() As Decimal
        Get
            Return mvarAmount
        End Get
        Set(ByVal value As Decimal)
            mvarAmount = value
        End Set
    End Property

    ''' <summary>
    ''' Any Short is accepted here; the setter does not limit it to particular codes.
    ''' </summary>
    Public Property CrDr() As Short
        Get
            Return mvarCrDr
        End Get
        Set(ByVal value As Short)
            mvarCrDr = value
        End Set
    End Property

    Public Property ScrollID() As Integer
        Get
            Return mvarScrollID
        End Get
        Set(ByVal value As Integer)
            mvarScrollID = value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Return mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Return mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
        End Set
    End Property

    Public Property EntryNode() As Short
        Get
            Return mvarEntryNode
        End Get
        Set(ByVal value As Short)
            mvarEntryNode = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only from outside, so only code inside the class can change mvarGovtHeadDesc; it
    ''' returns Nothing until then.
    ''' </summary>
    Public ReadOnly Property GovtHeadDesc() As String
        Get
            Return mvarGovtHeadDesc
        End Get
    End Property

    ''' <summary>
    ''' Read-only in the same way as GovtHeadDesc, and backed by its own field mvarGovtSubHeadDesc.
    ''' </summary>
    Public ReadOnly Property GovtSubHeadDesc() As String
        Get
            Return mvarGovtSubHeadDesc
        End Get
    End Property

    Public Property OldOptionId() As Short
        Get
            Return mvarOldOptionId
        End Get
        Set(ByVal value As Short)
            mvarOldOptionId = value
        End Set
    End Property

    Public Property AcName() As String
        Get
            Return mvarAcName
        End Get
        Set(ByVal value As String)
            mvarAcName = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mvarblnValidForTrn, which starts as False, so the result reads False until a value
    ''' is set.
    ''' </summary>
    Public Property ValidForTrn() As Boolean
        Get
            Return mvarblnValidForTrn
        End Get
        Set(ByVal value As Boolean)
            mvarblnValidForTrn = value
        End Set
    End Property

    Public Property DepositNumber() As Short
        Get
            Return mvarDepositNumber
        End Get
        Set(ByVal value As Short)
            mvarDepositNumber = value
        End Set
    End Property

    Public Property VoucherType() As Short
        Get
            Return mvarVchTp
        End Get
        Set(ByVal value As Short)
            mvarVchTp = value
        End Set
    End Property

    Public Property LoanRecPrinciple() As Decimal
        Get
            Return mvarLoanRecPrinciple
        End Get
        Set(ByVal value As Decimal)
            mvarLoanRecPrinciple = value
        End Set
    End Property

    Public Property LoanRecRevInt() As Decimal
        Get
            Return mvarLoanRecRevInt
        End Get
        Set(ByVal value As Decimal)
            mvarLoanRecRevInt = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the public field mvarLoanRepayWithBreakup, so a value set through either
    ''' one is seen by the other.
    ''' </summary>
    Public Property LoanRepayWithBreakup() As Boolean
        Get
            Return mvarLoanRepayWithBreakup
        End Get
        Set(ByVal value As Boolean)
            mvarLoanRepayWithBreakup = value
        End Set
    End Property

    Public Property LoanRecInterest() As Decimal
        Get
            Return mvarLoanRecInterest
        End Get
        Set(ByVal value As Decimal)
            mvarLoanRecInterest = value
        End Set
    End Property

    Public Property LoanRecCharges() As Decimal
        Get
            Return mvarLoanRecCharges
        End Get
        Set(ByVal value As Decimal)
            mvarLoanRecCharges = value
        End Set
    End Property

    Public Property LoanRecPenal() As Decimal
        Get
            Return mvarLoanRecPenal
        End Get
        Set(ByVal value As Decimal)
            mvarLoanRecPenal = value
        End Set
    End Property

    ''' <summary>
    ''' Stored on its own; none of the loan recovery setters totals or checks the others.
    ''' </summary>
    Public Property LoanDueSilentInterest() As Decimal
        Get
            Return mvarLoanDueSilentInterest
        End Get
        Set(ByVal value As Decimal)
            mvarLoanDueSilentInterest = value
        End Set
    End Property

    ''' <summary>
    ''' Integer storage with no check that the value names an existing cashier.
    ''' </summary>
    Public Property ToCashierNo() As Integer
        Get
            Return mvarToCashierNo
        End Get
        Set(ByVal value As Integer)
            mvarToCashierNo = value
        End Set
    End Property

    Public Property RecdByCashier() As Short
        Get
            Return mvarRecdByCashier
        End Get
        Set(ByVal value As Short)
            mvarRecdByCashier = value
        End Set
    End Property

    Public Property CurrencyCode() As String
        Get
            Return mvarCurrencyCode
        End Get
        Set(ByVal value As String)
            mvarCurrencyCode = value
        End Set
    End Property

    ''' <summary>
    ''' CurrencyRate, CurrencyAmount and Amount are stored independently; for example, setting a
    ''' rate of 2 and a currency amount of 50 leaves Amount unchanged, not 100.
    ''' </summary>
    Public Property CurrencyRate() As Decimal
        Get
            Return mvarCurrencyRate
        End Get
        Set(ByVal value As Decimal)
            mvarCurrencyRate = value
        End Set
    End Property

    Public Property CurrencyAmount() As Decimal
        Get
            Return mvarCurrencyAmount
        End Get
        Set(ByVal value As Decimal)
            mvarCurrencyAmount = value
        End Set
    End Property

    Public Property C10000() As Integer
        Get
            Return mvarC10000
        End Get
        Set(ByVal value As Integer)
            mvarC10000 = value
        End Set
    End Property

    Public Property C5000() As Integer
        Get
            Return mvarC5000
        End Get
        Set(ByVal value As Integer)
            mvarC5000 = value
        End Set
    End Property

    Public Property C2000() As Integer
        Get
            Return mvarC2000
        End Get
        Set(ByVal value As Integer)
            mvarC2000 = value
        End Set
    End Property

    Public Property C200() As Integer
        Get
            Return mvarC200
        End Get
        Set(ByVal value As Integer)
            mvarC200 = value
        End Set
    End Property

    Public Property C25() As Integer
        Get
            Return mvarC25
        End Get
        Set(ByVal value As Integer)
            mvarC25 = value
        End Set
    End Property

    ''' <summary>
    ''' Long storage, wider than BranchCode, so the two can hold values that the other cannot.
    ''' </summary>
    Public Property AccountOprBranchCode() As Long
        Get
            Return mvarAcOprBranchCode
        End Get
        Set(ByVal value As Long)
            mvarAcOprBranchCode = value
        End Set
    End Property

    Public Property IsReversed() As Short
        Get
            Return mvarIsReversed
        End Get
        Set(ByVal value As Short)
            mvarIsReversed = value
        End Set
    End Property

    ''' <summary>
    ''' Short storage with the same -32768 to 32767 range as the other Short properties.
    ''' </summary>
    Public Property VaultCode() As Short
        Get
            Return mvarVaultCode
        End Get
        Set(ByVal value As Short)
            mvarVaultCode = value
        End Set
    End Property

    ''' <summary>
    ''' String pass-through that returns Nothing until assigned; its value is not checked against
    ''' CashHandlingChgSubPattern.
    ''' </summary>
    Public Property CashHandlingChgPattern() As String
        Get
            Return mvarCashHandlingChgPattern
        End Get
        Set(ByVal value As String)
            mvarCashHandlingChgPattern = value
        End Set
    End Property

    Public Property CashHandlingChgSubPattern() As String
        Get
            Return mvarCashHandlingChgSubPattern
        End Get
        Set(ByVal value As String)
            mvarCashHandlingChgSubPattern = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal pass-through; the setter does not derive this amount from the pattern fields or from
    ''' Amount.
    ''' </summary>
    Public Property CashHandlingChgAmount() As Decimal
        Get
            Return mvarCashHandlingChgAmount
        End Get
        Set(ByVal value As Decimal)
            mvarCashHandlingChgAmount = value
        End Set
    End Property

End Class
