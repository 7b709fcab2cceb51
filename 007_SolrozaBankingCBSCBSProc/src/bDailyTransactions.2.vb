' Exposes the working state of bDailyTransactions as properties that wrap the class's backing
' fields one to one. Each getter returns its field and each setter stores the incoming value as
' given, with no validation, rounding or range checks. Read-only members publish values that can
' only be set from inside the class, and the one write-only member, OffLineInd, converts a Short
' into an enum on the way in. Because Option Strict is off, callers may pass wider numeric types,
' and the narrowing conversion happens at runtime.
Option Strict Off
Option Explicit On

Imports System
Imports Solroza.Banking.CBS.DBFactory

Partial Public Class bDailyTransactions : Inherits BusinessCommon : Implements IDisposable

#Region "Variable Declaration "

#End Region

#Region "Class Properties"

    ''' <summary>
    ''' The flag is stored exactly as passed, and no other property in this part changes when it is
    ''' set.
    ''' </summary>
    Public Property MultiCashTrn() As Boolean 'Read-write property
        Get
            Return mvarMultiCashTrn
        End Get
        Set(ByVal value As Boolean)
            mvarMultiCashTrn = value
        End Set
    End Property

    Public Property Increment_Scroll() As Boolean 'Read-write property
        Get
            Return mvarIncrementScroll
        End Get
        Set(ByVal value As Boolean)
            mvarIncrementScroll = value
        End Set
    End Property

    ''' <summary>
    ''' There is no setter, so mvarExchPatternDesc can only be assigned by code inside the class,
    ''' and callers read whatever it currently holds.
    ''' </summary>
    Public ReadOnly Property ExchPatternDesc() As String 'Read-only property
        Get
            Return mvarExchPatternDesc
        End Get
    End Property

    Public ReadOnly Property CommPatternDesc() As String 'Read-only property
        Get
            Return mvarCommPatternDesc
        End Get
    End Property

    ''' <summary>
    ''' Like Autho2Name below, this is read-only, so the name cannot be supplied from outside
    ''' through this property.
    ''' </summary>
    Public ReadOnly Property Autho1Name() As String 'Read-only property
        Get
            Return mvarAutho1Name
        End Get
    End Property

    Public ReadOnly Property Autho2Name() As String 'Read-only property
        Get
            Return mvarAutho2Name
        End Get
    End Property

    ''' <summary>
    ''' The description strings (GovtHeadDesc, GovtSubHeadDesc, RefBranchName, TrnTypeDesc) accept
    ''' Nothing or an empty string unchanged, since the setters do no checking.
    ''' </summary>
    Public Property GovtHeadDesc() As String 'Read-write property
        Get
            Return mvarGovtHeadDesc
        End Get
        Set(ByVal value As String)
            mvarGovtHeadDesc = value
        End Set
    End Property

    Public Property GovtSubHeadDesc() As String 'Read-write property
        Get
            Return mvarGovtSubHeadDesc
        End Get
        Set(ByVal value As String)
            mvarGovtSubHeadDesc = value
        End Set
    End Property

    Public Property ValidForCashierCorrTrn() As Boolean 'Read-write property
        Get
            Return mvarValidForCashierCorrTrn
        End Get
        Set(ByVal value As Boolean)
            mvarValidForCashierCorrTrn = value
        End Set
    End Property

    Public Property RefBranchName() As String 'Read-write property
        Get
            Return mvarRefBranchName
        End Get
        Set(ByVal value As String)
            mvarRefBranchName = value
        End Set
    End Property

    Public Property TrnTypeDesc() As String 'Read-write property
        Get
            Return mvarTrnTypeDesc
        End Get
        Set(ByVal value As String)
            mvarTrnTypeDesc = value
        End Set
    End Property

    ''' <summary>
    ''' The property name and its backing field differ: reads and writes go to
    ''' mvarCrRemmitBrDDIssueLmt, so trace that field name when following this value.
    ''' </summary>
    Public Property RemmitBrDDIssueLmt() As Decimal 'Read-write property
        Get
            Return mvarCrRemmitBrDDIssueLmt
        End Get
        Set(ByVal value As Decimal)
            mvarCrRemmitBrDDIssueLmt = value
        End Set
    End Property

    Public Property MakeEntryInIR() As Boolean 'Read-write property
        Get
            Return mvarblnMakeEntryInIR
        End Get
        Set(ByVal value As Boolean)
            mvarblnMakeEntryInIR = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal setters store the value as given, so a negative or fractional amount such as -50.255
    ''' is kept and returned unchanged rather than rounded or rejected.
    ''' </summary>
    Public Property WorkingBalance() As Decimal 'Read-write property
        Get
            Return mvarWorkingBalance
        End Get
        Set(ByVal value As Decimal)
            mvarWorkingBalance = value
        End Set
    End Property

    ''' <summary>
    ''' As a Short the code holds -32768 to 32767; with Option Strict off, an Integer such as 40000
    ''' compiles but throws an overflow exception when converted.
    ''' </summary>
    Public Property RejectCode() As Short 'Read-write property
        Get
            Return mvarRejectCode
        End Get
        Set(ByVal value As Short)
            mvarRejectCode = value
        End Set
    End Property

    Public Property ActualCharge() As Decimal 'Read-write property
        Get
            Return mvarActualCharge
        End Get
        Set(ByVal value As Decimal)
            mvarActualCharge = value
        End Set
    End Property

    ''' <summary>
    ''' The property is write-only, so the stored indicator cannot be read back through it. CType
    ''' does not check that the number matches a defined OffLineIndEnum member, so any Short is
    ''' stored as an enum value.
    ''' </summary>
    Public WriteOnly Property OffLineInd() As Short 'Write-only property
        Set(ByVal value As Short)
            mvarOffLineInd = CType(value, Solroza.Banking.CBS.Enums.EnumClass.OffLineIndEnum)
        End Set
    End Property

    ''' <summary>
    ''' A Byte rather than a Boolean backs this, so any value from 0 to 255 can be stored, and
    ''' nothing here limits it to 0 or 1.
    ''' </summary>
    Public Property IsChqOfConstituentBank() As Byte 'Read-write property
        Get
            Return mvarIsChqOfConstituentBank
        End Get
        Set(ByVal value As Byte)
            mvarIsChqOfConstituentBank = value
        End Set
    End Property

    ''' <summary>
    ''' The property name ends in "Descr", but its field is mvarUtilServiceTypeDesc, and only code
    ''' inside the class can assign it.
    ''' </summary>
    Public ReadOnly Property UtilServiceTypeDescr() As String 'Read-only property
        Get
            Return mvarUtilServiceTypeDesc
        End Get
    End Property

    ''' <summary>
    ''' FundsTrf and DeleteFlag are Short codes, while PayOrderType below is an Integer, so the
    ''' widths differ when values are passed between them.
    ''' </summary>
    Public Property FundsTrf() As Short 'Read-write property
        Get
            Return mvarFundsTrf
        End Get
        Set(ByVal value As Short)
            mvarFundsTrf = value
        End Set
    End Property

    Public Property DeleteFlag() As Short 'Read-write property
        Get
            Return mvarDeleteFlag
        End Get
        Set(ByVal value As Short)
            mvarDeleteFlag = value
        End Set
    End Property

    Public Property InwdClgThruFloppy() As Boolean 'Read-write property
        Get
            Return mvarInwdClgThruFloppy
        End Get
        Set(ByVal value As Boolean)
            mvarInwdClgThruFloppy = value
        End Set
    End Property

    Public Property CurrencyCode() As String 'Read-write property
        Get
            Return mvarCurrencyCode
        End Get
        Set(ByVal value As String)
            mvarCurrencyCode = value
        End Set
    End Property

    Public Property PayOrderType() As Integer 'Read-write property
        Get
            Return mvarPayOrderType
        End Get
        Set(ByVal value As Integer)
            mvarPayOrderType = value
        End Set
    End Property

    ''' <summary>
    ''' CurrencyRate and CurrencyAmount are independent fields; setting one does not recompute the
    ''' other here, so a rate of 2 with an amount of 100 stays as given even if a derived total is
    ''' expected.
    ''' </summary>
    Public Property CurrencyRate() As Decimal 'Read-write property
        Get
            Return mvarCurrencyRate
        End Get
        Set(ByVal value As Decimal)
            mvarCurrencyRate = value
        End Set
    End Property

    Public Property CurrencyAmount() As Decimal 'Read-write property
        Get
            Return mvarCurrencyAmount
        End Get
        Set(ByVal value As Decimal)
            mvarCurrencyAmount = value
        End Set
    End Property

    ''' <summary>
    ''' TaxAmount is stored on its own and is not folded into any other amount by this property.
    ''' </summary>
    Public Property TaxAmount() As Decimal 'Read-write property
        Get
            Return mvarTaxAmount
        End Get
        Set(ByVal value As Decimal)
            mvarTaxAmount = value
        End Set
    End Property

    ''' <summary>
    ''' A deposit number larger than 32767 overflows this Short, in the same way as RejectCode.
    ''' </summary>
    Public Property NewDepositNumber() As Short 'Read-write property
        Get
            Return mvarNewDepositNumber
        End Get
        Set(ByVal value As Short)
            mvarNewDepositNumber = value
        End Set
    End Property

    Public Property TotalCashForTD() As Decimal 'Read-write property
        Get
            Return mvarTotalCashForTD
        End Get
        Set(ByVal value As Decimal)
            mvarTotalCashForTD = value
        End Set
    End Property

    ''' <summary>
    ''' RenewToken uses the mRenewToken field rather than the mvar prefix used by most properties
    ''' here.
    ''' </summary>
    Public Property RenewToken() As String 'Read-write property
        Get
            Return mRenewToken
        End Get
        Set(ByVal value As String)
            mRenewToken = value
        End Set
    End Property

    Public Property RenewToOtherScheme() As Boolean 'Read-write property
        Get
            Return mvarRenewToOtherScheme
        End Get
        Set(ByVal value As Boolean)
            mvarRenewToOtherScheme = value
        End Set
    End Property

    Public Property LateIntRec() As Decimal 'Read-write property
        Get
            Return mvarLateIntRec
        End Get
        Set(ByVal value As Decimal)
            mvarLateIntRec = value
        End Set
    End Property

    Public Property LateIntDue() As Decimal 'Read-write property
        Get
            Return mvarLateIntDue
        End Get
        Set(ByVal value As Decimal)
            mvarLateIntDue = value
        End Set
    End Property

    ''' <summary>
    ''' The current buying and selling rates are kept apart from the OrigCurrency rates further
    ''' down, so updating one pair leaves the other untouched.
    ''' </summary>
    Public Property CurrencyBuyingRate() As Decimal 'Read-write property
        Get
            Return mvarCurrencyBuyingRate
        End Get
        Set(ByVal value As Decimal)
            mvarCurrencyBuyingRate = value
        End Set
    End Property

    Public Property CurrencySellingRate() As Decimal 'Read-write property
        Get
            Return mvarCurrencySellingRate
        End Get
        Set(ByVal value As Decimal)
            mvarCurrencySellingRate = value
        End Set
    End Property

    Public Property TrnFromSociety() As Boolean 'Read-write property
        Get
            Return mvarTrnFromSociety
        End Get
        Set(ByVal value As Boolean)
            mvarTrnFromSociety = value
        End Set
    End Property

    ''' <summary>
    ''' The field is read-only from outside, so callers can test it but cannot clear it through this
    ''' property.
    ''' </summary>
    Public ReadOnly Property IsBalanceShort() As Boolean 'Read-only property
        Get
            Return mvarIsBalanceShort
        End Get
    End Property

    ''' <summary>
    ''' The original buying rate is a separate field, so setting CurrencyBuyingRate never overwrites
    ''' it, and the original can be compared with a later rate.
    ''' </summary>
    Public Property OrigCurrencyBuyingRate() As Decimal 'Read-write property
        Get
            Return mvarOrigCurrencyBuyingRate
        End Get
        Set(ByVal value As Decimal)
            mvarOrigCurrencyBuyingRate = value
        End Set
    End Property

    Public Property OrigCurrencySellingRate() As Decimal 'Read-write property
        Get
            Return mvarOrigCurrencySellingRate
        End Get
        Set(ByVal value As Decimal)
            mvarOrigCurrencySellingRate = value
        End Set
    End Property

    ''' <summary>
    ''' OrigAmount is kept separately from CurrencyAmount, and neither setter changes the other.
    ''' </summary>
    Public Property OrigAmount() As Decimal 'Read-write property
        Get
            Return mvarOrigAmount
        End Get
        Set(ByVal value As Decimal)
            mvarOrigAmount = value
        End Set
    End Property

    Public Property SpecialChqAmount() As Decimal 'Read-write property
        Get
            Return mvarSpecialChqAmount
        End Get
        Set(ByVal value As Decimal)
            mvarSpecialChqAmount = value
        End Set
    End Property

    ''' <summary>
    ''' Penalty and stationery charges are stored as two separate amounts; no property here sums
    ''' them or compares them with ActualCharge.
    ''' </summary>
    Public Property PenaltyCharges() As Decimal 'Read-write property
        Get
            Return mvarPenaltyCharges
        End Get
        Set(ByVal value As Decimal)
            mvarPenaltyCharges = value
        End Set
    End Property

    Public Property StationaryCharges() As Decimal 'Read-write property
        Get
            Return mvarStationaryCharges
        End Get
        Set(ByVal value As Decimal)
            mvarStationaryCharges = value
        End Set
    End Property

    Public Property DailyDepPayment() As Boolean  'Read-write property
        Get
            Return mvarDailyDepPayment
        End Get
        Set(ByVal value As Boolean)
            mvarDailyDepPayment = value
        End Set
    End Property

    Public Property RenewalDiffRate() As Decimal 'Read-write property
        Get
            Return mvarRenewalDiffRate
        End Get
        Set(ByVal value As Decimal)
            mvarRenewalDiffRate = value
        End Set
    End Property

    ''' <summary>
    ''' NewPenalAmount is independent of PenaltyCharges, so setting one leaves the other as it was.
    ''' </summary>
    Public Property NewPenalAmount() As Decimal 'Read-write property
        Get
            Return mvarNewPenalAmount
        End Get
        Set(ByVal value As Decimal)
            mvarNewPenalAmount = value
        End Set
    End Property

    Public Property LoanRepayWithBreakup() As Boolean 'Read-write property
        Get
            Return mvarLoanRepayWithBreakup
        End Get
        Set(ByVal value As Boolean)
            mvarLoanRepayWithBreakup = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the properties above, this one has no trailing comment and is backed by
    ''' mDirectAcOpen.
    ''' </summary>
    Public Property DirectAcOpen As Boolean
        Get
            Return mDirectAcOpen
        End Get
        Set(ByVal value As Boolean)
            mDirectAcOpen = value
        End Set
    End Property

    ''' <summary>
    ''' The message text is stored as passed, including Nothing, and it is backed by mVarRTGSMsg,
    ''' whose prefix uses a capital V.
    ''' </summary>
    Public Property RTGSMsg As String
        Get
            Return mVarRTGSMsg
        End Get
        Set(ByVal value As String)
            mVarRTGSMsg = value
        End Set
    End Property

#End Region

    Public Sub AbortAll()

    End Sub
    Public Sub SaveAll()

    End Sub


End Class
