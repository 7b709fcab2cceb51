' Keeps the state of a single bank guarantee for bGuaranteeIssue, which inherits BusinessCommon.
' It holds the branch, account and guarantee numbers, the issue terms, other-bank details and
' claim details. It also holds separate groups of values for the cancel, revoke, retire, invoke
' and extend steps, each with its own authorised flag, operator and supervisor. Every value lives
' in a private mvar field reached through a Public Property whose Get returns the field and whose
' Set stores the incoming value, and EntryNode is the only setter that converts (Integer narrowed
' to Short). No property validates, recalculates or reads another, so whoever sets related values,
' such as periods and expiry dates or margin percent and margin amount, must keep them in step.
#Region "Imports"
Imports iCBSData.DataLayer
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports Solroza.Banking.CBS.DBLayer
Imports Solroza.Banking.CBS.Enums
Imports Microsoft.VisualBasic.DateAndTime

#End Region


''' <remarks>
''' Do not set values to following variables:
''' AssetVchRecNo
''' LiabilityVchRecNo
''' RetireDate, RetireOprNo, RetireSprNo, RetireReason, RetirePrintedSw, RetirePrintedOn
''' Do not call Set of AuthNode without PrepareAuthQueue in Issue Guarantee
''' Do not call DeleteAll Method in Utils
''' </remarks>
Partial Public Class bGuaranteeIssue
    Inherits BusinessCommon

#Region "Constants&Variables"


    ''' <summary>
    ''' BranchCode, AcNo and GuaranteeNo are value types that start at 0, so reading these
    ''' properties cannot tell a record whose numbers were never assigned from one assigned 0.
    ''' </summary>
    Private mvarBranchCode As Integer 'copy this line into the form
    ''' <summary>
    ''' Held as Double, so whole numbers are exact only up to 2^53 = 9,007,199,254,740,992;
    ''' assigning 9,007,199,254,740,993 would read back as ...992, and FDAcno, ReferenceAcNo and the
    ''' two voucher record numbers share this limit.
    ''' </summary>
    Private mvarAcNo As Double 'copy this line into the form
    Private mvarGuaranteeNo As Integer 'copy this line into the form

    ''' <summary>
    ''' Typed Object so it can carry a Date, DBNull.Value or Nothing; the property hands back
    ''' exactly what was stored, so code needing a Date must test for Nothing and DBNull before
    ''' CDate, and every Object date field below behaves the same way.
    ''' </summary>
    Private mvarIssueDate As Object
    Private mvarAmount As Decimal
    Private mvarFavouring As String
    Private mvarAddress As String
    Private mvarDetails As String
    ''' <summary>
    ''' GuaranteeType, LimitNo and CommPattern are Short, holding only -32768 to 32767, so a caller
    ''' with a larger Integer fails in its own conversion before the setter can store anything.
    ''' </summary>
    Private mvarGuaranteeType As Short
    Private mvarLimitNo As Short
    Private mvarCommPattern As Short
    ''' <summary>
    ''' Commission and OtherCharges are stored as given; nothing here derives them from Amount or
    ''' CommPattern, so changing Amount leaves them as they were.
    ''' </summary>
    Private mvarCommission As Decimal
    Private mvarOtherCharges As Decimal
    Private mvarSigningAuthority As Integer
    Private mvarVoucherType As String
    Private mvarRefNo As String
    ''' <summary>
    ''' GrntPeriodMM and GrntPeriodDD are two separate counts; setting them does not move
    ''' EffectiveDate or ExpiryDate, so a caller changing a period must set the matching date
    ''' itself.
    ''' </summary>
    Private mvarGrntPeriodMM As Short
    Private mvarGrntPeriodDD As Short
    Private mvarEffectiveDate As Object
    Private mvarExpiryDate As Object
    ''' <summary>
    ''' The same holds for ClaimPeriodMM, ClaimPeriodDD and ClaimExpiryDate: no setter links the
    ''' pair to the date.
    ''' </summary>
    Private mvarClaimPeriodMM As Short
    Private mvarClaimPeriodDD As Short
    Private mvarClaimExpiryDate As Object
    Private mvarRemarks As String
    Private mvarSecurityRemarks As String
    ''' <summary>
    ''' Authorised is a Short, not a Boolean, and its setter takes any Short, so readers should not
    ''' assume only 0 and 1 appear.
    ''' </summary>
    Private mvarAuthorised As Short
    ''' <summary>
    ''' The operator id is exposed as Operator_Renamed, so the property name and the field name
    ''' differ here while Supervisor matches its field.
    ''' </summary>
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    ''' <summary>
    ''' GivenByOtherBank does not gate the OtherBank fields: setting it to 0 leaves OtherBankName,
    ''' OtherBankAcNo and the rest holding whatever they had.
    ''' </summary>
    Private mvarGivenByOtherBank As Short
    Private mvarOtherBankName As String
    ''' <summary>
    ''' OtherBankAcNo is a String while AcNo is a Double, so the two cannot be compared without
    ''' conversion, and leading zeros survive only in the String.
    ''' </summary>
    Private mvarOtherBankAcNo As String
    Private mvarOtherBankGntNo As String
    Private mvarOtherBankIssueDate As Object
    Private mvarOtherBankRemarks As String

    ''' <summary>
    ''' An enum field starts at underlying value 0, so Status reads as whichever eGuaranteeStatus
    ''' member has value 0, or an unnamed 0, until assigned.
    ''' </summary>
    Private mvarStatus As EnumClass.eGuaranteeStatus
    ''' <summary>
    ''' CancelCharges is a separate Decimal and is never added into Commission or OtherCharges by
    ''' this code.
    ''' </summary>
    Private mvarCancelDate As Object
    Private mvarCancelReason As String
    Private mvarCancelCharges As Decimal
    Private mvarCancelAuthorised As Short
    Private mvarCancelOperator As Integer
    Private mvarCancelSupervisor As Integer

    ''' <summary>
    ''' The revoke group mirrors the cancel one but has no charges field.
    ''' </summary>
    Private mvarRevokeDate As Object
    Private mvarRevokeReason As String
    Private mvarRevokeAuthorised As Short
    Private mvarRevokeOperator As Integer
    Private mvarRevokeSupervisor As Integer

    ''' <summary>
    ''' Besides date and reason, the retire group records the payout: PaymentBy, PaymentGivenTo and
    ''' the instrument number, date, favouring name and amount.
    ''' </summary>
    Private mvarRetireDate As Object
    Private mvarRetireReason As String
    Private mvarPaymentBy As String
    Private mvarPaymentGivenTo As String
    Private mvarInstrumentNo As String
    Private mvarInstrumentDate As Object
    Private mvarInstFavouring As String
    ''' <summary>
    ''' InstrumentAmount is not checked against Amount, so a value larger than the guarantee amount
    ''' is stored without complaint.
    ''' </summary>
    Private mvarInstrumentAmount As Decimal
    Private mvarRetireAuthorised As Short
    Private mvarRetireOperator As Integer
    Private mvarRetireSupervisor As Integer

    ''' <summary>
    ''' ClaimAmount and PassedAmount are kept apart and nothing requires PassedAmount to be no more
    ''' than ClaimAmount; a claim of 50,000 with 60,000 passed is stored as is.
    ''' </summary>
    Private mvarClaimRefNo As String
    Private mvarClaimDate As Object
    Private mvarClaimAmount As Decimal
    Private mvarAppraisalDate As Object
    Private mvarAppraisalBy As String
    Private mvarPassedAmount As Decimal
    ''' <summary>
    ''' PassedBy is an Integer id while AppraisalBy is free text, so the two are not
    ''' interchangeable.
    ''' </summary>
    Private mvarPassedBy As Integer
    Private mvarPassDate As Object
    Private mvarClaimRemtBy As String
    Private mvarClaimInstNo As String
    Private mvarClaimInstDate As Object

    ''' <summary>
    ''' The invoke group has a reason and the authorised, operator and supervisor trio, but no date
    ''' field of its own.
    ''' </summary>
    Private mvarInvokeReason As String
    Private mvarInvokeAuthorised As Short
    Private mvarInvokeOperator As Integer
    Private mvarInvokeSupervisor As Integer
    ''' <summary>
    ''' Stored as Short but exposed as Integer through EntryNode, whose setter narrows with CShort.
    ''' </summary>
    Private mvarEntryNode As Short

    'FORFEITURE STORED IN GENTRAN TABLE
    '********** VARIABLES ADDED ON 24 DEC 2007
    Private mvarExtPrdMM As Short
    ''' <summary>
    ''' ExtPrdMM, ExtPrdDD, ExtClPrdMM and ExtClPrdDD are further MM/DD pairs; like GrntPeriod and
    ''' ClaimPeriod they move no date when set.
    ''' </summary>
    Private mvarExtPrdDD As Short
    Private mvarExtClPrdMM As Short
    Private mvarExtClPrdDD As Short


    ''' <summary>
    ''' DPGRepaySchd is free text; no parsing or format check is applied to it here.
    ''' </summary>
    Private mvarDPGRepaySchd As String
    ''' <summary>
    ''' MarginPct and MarginAmt are separate: with Amount 200,000 and MarginPct 10, MarginAmt stays
    ''' at whatever was set (0 by default) rather than 20,000, since no setter computes one from the
    ''' other.
    ''' </summary>
    Private mvarMarginPct As Decimal
    '********** ADDED ON 1 JULY 2008
    Private mvarFDAcno As Double
    ''' <summary>
    ''' IsNewFD is a Short flag beside FDAcno; neither setter reads the other, so FDAcno can hold a
    ''' number while IsNewFD is 0, or the reverse.
    ''' </summary>
    Private mvarIsNewFD As Short

    '********** ADDED ON 1 JUNE 2009
    Private mvarExtendAuthorised As Short
    ''' <summary>
    ''' The extend operator and supervisor are reached through ExtendOpr and ExtendSpr, names
    ''' shorter than the fields.
    ''' </summary>
    Private mvarExtendOperator As Integer
    Private mvarExtendSupervisor As Integer

    ''' <summary>
    ''' ExtendedOnDate is an Object like the other dates and is not derived from ExtPrdMM or
    ''' ExtPrdDD.
    ''' </summary>
    Private mvarExtendedOnDate As Object

    '********** ADDED ON 15 JAN 2013
    Private mvarAuthorisedNode As Integer

    ''' <summary>
    ''' ErrorStr and FlashMsg are public fields that callers read and write directly with no
    ''' accessor; they are Nothing until something assigns them.
    ''' </summary>
    Public ErrorStr As String
    Public FlashMsg As String
    ''' <summary>
    ''' Private with no property, so only code inside the class reads or sets these; both start
    ''' False.
    ''' </summary>
    Private blnIsPassClick As Boolean
    Private blnIsRejectClick As Boolean

    '********** ADDED ON 10 OCT 2016
    Private mvarDocPrinted As Short
    ''' <summary>
    ''' AppropAmt and LastAppropDate are independent: setting the amount does not stamp a date.
    ''' </summary>
    Private mvarAppropAmt As Decimal
    Private mvarLastAppropDate As Object

    'for vpn project
    '********** ADDED ON 17 APR 2017
    Private mvarReferenceAcNo As Double
    ''' <summary>
    ''' The fields from ReferenceAcNo to SenderToReceeiver are plain text, number or Short slots
    ''' with no length, format or range rule applied here.
    ''' </summary>
    Private mvarFurtherIdent As String
    Private mvarApplicableRules As Short
    Private mvarOtherDescr As String
    Private mvarSenderToReceeiver As String

    ''' <summary>
    ''' vScrollId is a public Integer field starting at 0, written and read directly.
    ''' </summary>
    Public vScrollId As Integer
    '********** ADDED ON 29 MAY 2017
    Public AssetVchRecNo As Double 'copy this line into the form
    Public LiabilityVchRecNo As Double 'copy this line into the form

    '********** ADDED ON 22 JUN 2017
    Private mvarAmendmentdetails As String
    ''' <summary>
    ''' ForeignInland is a Short and accepts any value in its range; no enum limits it.
    ''' </summary>
    Private mvarForeignInland As Short

    Private mvarMarginAmt As Decimal

    ''' <summary>
    ''' Initialised to an empty string rather than left as Nothing, and with no property, so only
    ''' class code changes it.
    ''' </summary>
    Private pCurrencyCode As String = ""


    ''' <summary>
    ''' Private DataTable with no accessor; it is Nothing until class code assigns it.
    ''' </summary>
    Private rsMain As DataTable
#End Region

#Region "Enums"
#End Region

#Region "Properties"


    ''' <summary>
    ''' Each Get assigns to the property name, which in VB sets the value returned, so the effect
    ''' equals Return mvarExtPrdMM.
    ''' </summary>
    Public Property ExtPrdMM() As Short
        Get
            ExtPrdMM = mvarExtPrdMM
        End Get
        Set(ByVal Value As Short)
            mvarExtPrdMM = Value
        End Set
    End Property


    Public Property ExtPrdDD() As Short
        Get
            ExtPrdDD = mvarExtPrdDD
        End Get
        Set(ByVal Value As Short)
            mvarExtPrdDD = Value
        End Set
    End Property

    Public Property ExtClPrdMM() As Short
        Get
            ExtClPrdMM = mvarExtClPrdMM
        End Get
        Set(ByVal Value As Short)
            mvarExtClPrdMM = Value
        End Set
    End Property


    Public Property ExtClPrdDD() As Short
        Get
            ExtClPrdDD = mvarExtClPrdDD
        End Get
        Set(ByVal Value As Short)
            mvarExtClPrdDD = Value
        End Set
    End Property


    Public Property DPGRepaySchd() As String
        Get
            DPGRepaySchd = mvarDPGRepaySchd
        End Get
        Set(ByVal Value As String)
            mvarDPGRepaySchd = Value
        End Set
    End Property


    Public Property MarginPct() As Decimal
        Get
            MarginPct = mvarMarginPct
        End Get
        Set(ByVal Value As Decimal)
            mvarMarginPct = Value
        End Set
    End Property


    ''' <summary>
    ''' Like every property here except EntryNode, the setter stores Value without validation, so 0
    ''' or a negative branch code is accepted.
    ''' </summary>
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property

    Public Property GuaranteeNo() As Integer
        Get
            GuaranteeNo = mvarGuaranteeNo
        End Get
        Set(ByVal Value As Integer)
            mvarGuaranteeNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored Object as is; no conversion to Date happens on read or write.
    ''' </summary>
    Public Property IssueDate() As Object
        Get
            IssueDate = mvarIssueDate
        End Get
        Set(ByVal Value As Object)
            mvarIssueDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Amount accepts any Decimal, including 0 or negative, and nothing here compares it with the
    ''' limit or margin fields.
    ''' </summary>
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    Public Property Favouring() As String
        Get
            Favouring = mvarFavouring
        End Get
        Set(ByVal Value As String)
            mvarFavouring = Value
        End Set
    End Property

    Public Property Address() As String
        Get
            Address = mvarAddress
        End Get
        Set(ByVal Value As String)
            mvarAddress = Value
        End Set
    End Property

    Public Property Details() As String
        Get
            Details = mvarDetails
        End Get
        Set(ByVal Value As String)
            mvarDetails = Value
        End Set
    End Property

    Public Property GuaranteeType() As Short
        Get
            GuaranteeType = mvarGuaranteeType
        End Get
        Set(ByVal Value As Short)
            mvarGuaranteeType = Value
        End Set
    End Property

    Public Property LimitNo() As Short
        Get
            LimitNo = mvarLimitNo
        End Get
        Set(ByVal Value As Short)
            mvarLimitNo = Value
        End Set
    End Property

    Public Property CommPattern() As Short
        Get
            CommPattern = mvarCommPattern
        End Get
        Set(ByVal Value As Short)
            mvarCommPattern = Value
        End Set
    End Property

    Public Property Commission() As Decimal
        Get
            Commission = mvarCommission
        End Get
        Set(ByVal Value As Decimal)
            mvarCommission = Value
        End Set
    End Property

    Public Property OtherCharges() As Decimal
        Get
            OtherCharges = mvarOtherCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarOtherCharges = Value
        End Set
    End Property

    Public Property SigningAuthority() As Integer
        Get
            SigningAuthority = mvarSigningAuthority
        End Get
        Set(ByVal Value As Integer)
            mvarSigningAuthority = Value
        End Set
    End Property

    ''' <summary>
    ''' String fields start as Nothing, not empty, so VoucherType and RefNo return Nothing until
    ''' set.
    ''' </summary>
    Public Property VoucherType() As String
        Get
            VoucherType = mvarVoucherType
        End Get
        Set(ByVal Value As String)
            mvarVoucherType = Value
        End Set
    End Property

    Public Property RefNo() As String
        Get
            RefNo = mvarRefNo
        End Get
        Set(ByVal Value As String)
            mvarRefNo = Value
        End Set
    End Property

    Public Property GrntPeriodMM() As Short
        Get
            GrntPeriodMM = mvarGrntPeriodMM
        End Get
        Set(ByVal Value As Short)
            mvarGrntPeriodMM = Value
        End Set
    End Property

    Public Property GrntPeriodDD() As Short
        Get
            GrntPeriodDD = mvarGrntPeriodDD
        End Get
        Set(ByVal Value As Short)
            mvarGrntPeriodDD = Value
        End Set
    End Property

    Public Property EffectiveDate() As Object
        Get
            EffectiveDate = mvarEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarEffectiveDate = Value
        End Set
    End Property

    Public Property ExpiryDate() As Object
        Get
            ExpiryDate = mvarExpiryDate
        End Get
        Set(ByVal Value As Object)
            mvarExpiryDate = Value
        End Set
    End Property

    Public Property ClaimPeriodMM() As Short
        Get
            ClaimPeriodMM = mvarClaimPeriodMM
        End Get
        Set(ByVal Value As Short)
            mvarClaimPeriodMM = Value
        End Set
    End Property

    Public Property ClaimPeriodDD() As Short
        Get
            ClaimPeriodDD = mvarClaimPeriodDD
        End Get
        Set(ByVal Value As Short)
            mvarClaimPeriodDD = Value
        End Set
    End Property

    Public Property ClaimExpiryDate() As Object
        Get
            ClaimExpiryDate = mvarClaimExpiryDate
        End Get
        Set(ByVal Value As Object)
            mvarClaimExpiryDate = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property

    Public Property SecurityRemarks() As String
        Get
            SecurityRemarks = mvarSecurityRemarks
        End Get
        Set(ByVal Value As String)
            mvarSecurityRemarks = Value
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


    ''' <summary>
    ''' Operator_Renamed reads and writes mvarOperator, which is the name to search for in class
    ''' code.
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


    Public Property GivenByOtherBank() As Short
        Get
            GivenByOtherBank = mvarGivenByOtherBank
        End Get
        Set(ByVal Value As Short)
            mvarGivenByOtherBank = Value
        End Set
    End Property

    Public Property OtherBankName() As String
        Get
            OtherBankName = mvarOtherBankName
        End Get
        Set(ByVal Value As String)
            mvarOtherBankName = Value
        End Set
    End Property

    Public Property OtherBankAcNo() As String
        Get
            OtherBankAcNo = mvarOtherBankAcNo
        End Get
        Set(ByVal Value As String)
            mvarOtherBankAcNo = Value
        End Set
    End Property

    Public Property OtherBankGntNo() As String
        Get
            OtherBankGntNo = mvarOtherBankGntNo
        End Get
        Set(ByVal Value As String)
            mvarOtherBankGntNo = Value
        End Set
    End Property

    Public Property OtherBankIssueDate() As Object
        Get
            OtherBankIssueDate = mvarOtherBankIssueDate
        End Get
        Set(ByVal Value As Object)
            mvarOtherBankIssueDate = Value
        End Set
    End Property

    Public Property OtherBankRemarks() As String
        Get
            OtherBankRemarks = mvarOtherBankRemarks
        End Get
        Set(ByVal Value As String)
            mvarOtherBankRemarks = Value
        End Set
    End Property

    ''' <summary>
    ''' Status is typed to the enum, but VB lets any underlying integer be stored through it by
    ''' conversion, including values with no named member.
    ''' </summary>
    Public Property Status() As EnumClass.eGuaranteeStatus
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As EnumClass.eGuaranteeStatus)
            mvarStatus = Value
        End Set
    End Property

    Public Property CancelDate() As Object
        Get
            CancelDate = mvarCancelDate
        End Get
        Set(ByVal Value As Object)
            mvarCancelDate = Value
        End Set
    End Property

    Public Property CancelReason() As String
        Get
            CancelReason = mvarCancelReason
        End Get
        Set(ByVal Value As String)
            mvarCancelReason = Value
        End Set
    End Property

    ''' <summary>
    ''' CancelCharges never includes Commission or OtherCharges when read.
    ''' </summary>
    Public Property CancelCharges() As Decimal
        Get
            CancelCharges = mvarCancelCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarCancelCharges = Value
        End Set
    End Property

    Public Property CancelAuthorised() As Short
        Get
            CancelAuthorised = mvarCancelAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarCancelAuthorised = Value
        End Set
    End Property


    Public Property CancelOperator() As Integer
        Get
            CancelOperator = mvarCancelOperator
        End Get
        Set(ByVal Value As Integer)
            mvarCancelOperator = Value
        End Set
    End Property

    Public Property CancelSupervisor() As Integer
        Get
            CancelSupervisor = mvarCancelSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarCancelSupervisor = Value
        End Set
    End Property


    Public Property RevokeDate() As Object
        Get
            RevokeDate = mvarRevokeDate
        End Get
        Set(ByVal Value As Object)
            mvarRevokeDate = Value
        End Set
    End Property

    Public Property RevokeReason() As String
        Get
            RevokeReason = mvarRevokeReason
        End Get
        Set(ByVal Value As String)
            mvarRevokeReason = Value
        End Set
    End Property

    Public Property RevokeAuthorised() As Short
        Get
            RevokeAuthorised = mvarRevokeAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarRevokeAuthorised = Value
        End Set
    End Property


    Public Property RevokeOperator() As Integer
        Get
            RevokeOperator = mvarRevokeOperator
        End Get
        Set(ByVal Value As Integer)
            mvarRevokeOperator = Value
        End Set
    End Property

    Public Property RevokeSupervisor() As Integer
        Get
            RevokeSupervisor = mvarRevokeSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarRevokeSupervisor = Value
        End Set
    End Property


    Public Property RetireDate() As Object
        Get
            RetireDate = mvarRetireDate
        End Get
        Set(ByVal Value As Object)
            mvarRetireDate = Value
        End Set
    End Property

    Public Property RetireReason() As String
        Get
            RetireReason = mvarRetireReason
        End Get
        Set(ByVal Value As String)
            mvarRetireReason = Value
        End Set
    End Property


    Public Property PaymentBy() As String
        Get
            PaymentBy = mvarPaymentBy
        End Get
        Set(ByVal Value As String)
            mvarPaymentBy = Value
        End Set
    End Property

    Public Property PaymentGivenTo() As String
        Get
            PaymentGivenTo = mvarPaymentGivenTo
        End Get
        Set(ByVal Value As String)
            mvarPaymentGivenTo = Value
        End Set
    End Property

    Public Property InstrumentNo() As String
        Get
            InstrumentNo = mvarInstrumentNo
        End Get
        Set(ByVal Value As String)
            mvarInstrumentNo = Value
        End Set
    End Property

    Public Property InstrumentDate() As Object
        Get
            InstrumentDate = mvarInstrumentDate
        End Get
        Set(ByVal Value As Object)
            mvarInstrumentDate = Value
        End Set
    End Property

    Public Property InstrumentAmount() As Decimal
        Get
            InstrumentAmount = mvarInstrumentAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarInstrumentAmount = Value
        End Set
    End Property

    Public Property InstFavouring() As String
        Get
            InstFavouring = mvarInstFavouring
        End Get
        Set(ByVal Value As String)
            mvarInstFavouring = Value
        End Set
    End Property

    Public Property RetireAuthorised() As Short
        Get
            RetireAuthorised = mvarRetireAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarRetireAuthorised = Value
        End Set
    End Property

    Public Property RetireOperator() As Integer
        Get
            RetireOperator = mvarRetireOperator
        End Get
        Set(ByVal Value As Integer)
            mvarRetireOperator = Value
        End Set
    End Property

    Public Property RetireSupervisor() As Integer
        Get
            RetireSupervisor = mvarRetireSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarRetireSupervisor = Value
        End Set
    End Property

    Public Property ClaimRefNo() As String
        Get
            ClaimRefNo = mvarClaimRefNo
        End Get
        Set(ByVal Value As String)
            mvarClaimRefNo = Value
        End Set
    End Property

    Public Property ClaimDate() As Object
        Get
            ClaimDate = mvarClaimDate
        End Get
        Set(ByVal Value As Object)
            mvarClaimDate = Value
        End Set
    End Property

    Public Property ClaimAmount() As Decimal
        Get
            ClaimAmount = mvarClaimAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarClaimAmount = Value
        End Set
    End Property

    Public Property AppraisalDate() As Object
        Get
            AppraisalDate = mvarAppraisalDate
        End Get
        Set(ByVal Value As Object)
            mvarAppraisalDate = Value
        End Set
    End Property

    Public Property AppraisalBy() As String
        Get
            AppraisalBy = mvarAppraisalBy
        End Get
        Set(ByVal Value As String)
            mvarAppraisalBy = Value
        End Set
    End Property

    Public Property PassedAmount() As Decimal
        Get
            PassedAmount = mvarPassedAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarPassedAmount = Value
        End Set
    End Property

    Public Property PassedBy() As Integer
        Get
            PassedBy = mvarPassedBy
        End Get
        Set(ByVal Value As Integer)
            mvarPassedBy = Value
        End Set
    End Property

    Public Property PassDate() As Object
        Get
            PassDate = mvarPassDate
        End Get
        Set(ByVal Value As Object)
            mvarPassDate = Value
        End Set
    End Property

    Public Property ClaimRemtBy() As String
        Get
            ClaimRemtBy = mvarClaimRemtBy
        End Get
        Set(ByVal Value As String)
            mvarClaimRemtBy = Value
        End Set
    End Property

    Public Property ClaimInstNo() As String
        Get
            ClaimInstNo = mvarClaimInstNo
        End Get
        Set(ByVal Value As String)
            mvarClaimInstNo = Value
        End Set
    End Property

    Public Property ClaimInstDate() As Object
        Get
            ClaimInstDate = mvarClaimInstDate
        End Get
        Set(ByVal Value As Object)
            mvarClaimInstDate = Value
        End Set
    End Property

    Public Property InvokeReason() As String
        Get
            InvokeReason = mvarInvokeReason
        End Get
        Set(ByVal Value As String)
            mvarInvokeReason = Value
        End Set
    End Property

    Public Property InvokeAuthorised() As Short
        Get
            InvokeAuthorised = mvarInvokeAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarInvokeAuthorised = Value
        End Set
    End Property

    Public Property InvokeOperator() As Integer
        Get
            InvokeOperator = mvarInvokeOperator
        End Get
        Set(ByVal Value As Integer)
            mvarInvokeOperator = Value
        End Set
    End Property

    Public Property InvokeSupervisor() As Integer
        Get
            InvokeSupervisor = mvarInvokeSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarInvokeSupervisor = Value
        End Set
    End Property

    Public Property ExtendAuthorised() As Short
        Get
            ExtendAuthorised = mvarExtendAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarExtendAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' ExtendOpr maps to mvarExtendOperator, so the property name matches no field.
    ''' </summary>
    Public Property ExtendOpr() As Integer
        Get
            ExtendOpr = mvarExtendOperator
        End Get
        Set(ByVal Value As Integer)
            mvarExtendOperator = Value
        End Set
    End Property

    Public Property ExtendSpr() As Integer
        Get
            ExtendSpr = mvarExtendSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarExtendSupervisor = Value
        End Set
    End Property


    ''' <summary>
    ''' The getter widens the Short field to Integer, so every stored Short reads back unchanged.
    ''' </summary>
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            ' CShort narrows the incoming Integer: 12 is stored as 12, while 40000 raises
            ' OverflowException before assignment, leaving mvarEntryNode as it was.
            mvarEntryNode = CShort(Value)
        End Set
    End Property


    ''' <summary>
    ''' FDAcno shares AcNo's Double precision limit and is not checked against AcNo.
    ''' </summary>
    Public Property FDAcno() As Double
        Get
            FDAcno = mvarFDAcno
        End Get
        Set(ByVal Value As Double)
            mvarFDAcno = Value
        End Set
    End Property

    Public Property IsNewFD() As Short
        Get
            IsNewFD = mvarIsNewFD
        End Get
        Set(ByVal Value As Short)
            mvarIsNewFD = Value
        End Set
    End Property

    Public Property ExtendedOnDate() As Object
        Get
            ExtendedOnDate = mvarExtendedOnDate
        End Get
        Set(ByVal Value As Object)
            mvarExtendedOnDate = Value
        End Set
    End Property


    '********** ADDED ON 15 JAN 2013
    Public Property AuthorisedNode() As Integer
        Get
            ' AuthorisedNode is Integer on both sides with no narrowing, unlike EntryNode, so
            ' values above 32767 are kept.
            AuthorisedNode = mvarAuthorisedNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorisedNode = Value
        End Set
    End Property

    '********** ADDED ON 10 OCT 2016
    Public Property DocPrinted() As Short
        Get
            DocPrinted = mvarDocPrinted
        End Get
        Set(ByVal Value As Short)
            mvarDocPrinted = Value
        End Set
    End Property
    Public Property AppropAmt() As Decimal
        Get
            AppropAmt = mvarAppropAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarAppropAmt = Value
        End Set
    End Property

    Public Property LastAppropDate() As Object
        Get
            LastAppropDate = mvarLastAppropDate
        End Get
        Set(ByVal Value As Object)
            mvarLastAppropDate = Value
        End Set
    End Property

    'for vpn project
    Public Property ReferenceAcNo() As Double
        Get
            ' ReferenceAcNo is a Double like AcNo, and the setter does not compare the two.
            ReferenceAcNo = mvarReferenceAcNo
        End Get
        Set(ByVal Value As Double)
            mvarReferenceAcNo = Value
        End Set
    End Property

    Public Property FurtherIdent() As String
        Get
            FurtherIdent = mvarFurtherIdent
        End Get
        Set(ByVal Value As String)
            mvarFurtherIdent = Value
        End Set
    End Property


    Public Property ApplicableRules() As Short
        Get
            ApplicableRules = mvarApplicableRules
        End Get
        Set(ByVal Value As Short)
            mvarApplicableRules = Value
        End Set
    End Property


    Public Property OtherDescr() As String
        Get
            OtherDescr = mvarOtherDescr
        End Get
        Set(ByVal Value As String)
            mvarOtherDescr = Value
        End Set
    End Property


    ''' <summary>
    ''' SenderToReceeiver keeps this spelling in both field and property, so callers must use it as
    ''' written.
    ''' </summary>
    Public Property SenderToReceeiver() As String
        Get
            SenderToReceeiver = mvarSenderToReceeiver
        End Get
        Set(ByVal Value As String)
            mvarSenderToReceeiver = Value
        End Set
    End Property


    Public Property Amendmentdetails() As String
        Get
            Amendmentdetails = mvarAmendmentdetails
        End Get
        Set(ByVal Value As String)
            mvarAmendmentdetails = Value
        End Set
    End Property

    Public Property ForeignInland() As Short
        Get
            ForeignInland = mvarForeignInland
        End Get
        Set(ByVal Value As Short)
            mvarForeignInland = Value
        End Set
    End Property

    ''' <summary>
    ''' MarginAmt reads back exactly as set; a caller deriving it from Amount and MarginPct must do
    ''' the arithmetic and rounding itself.
    ''' </summary>
    Public Property MarginAmt() As Decimal
        Get
            MarginAmt = mvarMarginAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarMarginAmt = Value
        End Set
    End Property


#End Region
End Class
