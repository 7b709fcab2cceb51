' Holds the data of one limit on an account as typed private fields, each exposed through a
' read-write property. The fields cover classification codes, the sanctioned amount and its dates,
' margin and drawing power, document, stock, inspection and charge-registration details,
' resolution and letter references, the review schedule, processing charges, and operator,
' supervisor and node values. Each getter returns its backing field and each setter stores the
' value unchanged, so no property checks, converts or recomputes another, and callers may set them
' in any order. Public fields such as ErrorStr, WarningMessage and the description strings sit
' beside the properties and are read and written directly. With Option Strict Off, values reaching
' these members may be narrowed implicitly at run time rather than rejected when compiled.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data
Imports System
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.CBSEnum
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bLimitAccount
    Inherits BusinessCommon

#Region " Declaration Section, Class Level "

    ''' <summary>
    ''' BranchCode's backing Integer, which reads 0 until it is set.
    ''' </summary>
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Acno and ProcessingChgAcNo are Double, which holds whole numbers exactly only up to
    ''' 9,007,199,254,740,992 (2^53). A longer number loses its last digits.
    ''' </summary>
    Private mvarAcno As Double
    ''' <summary>
    ''' Short fields range from -32768 to 32767. A larger value handed to one of these properties
    ''' throws OverflowException on conversion instead of being truncated.
    ''' </summary>
    Private mvarLimitNumber As Short
    ''' <summary>
    ''' These code fields are Short with no lookup or range check, so a code that matches nothing is
    ''' stored as readily as a valid one.
    ''' </summary>
    Private mvarSecurityBaseCode As Short
    Private mvarLimitNature As Short
    Private mvarSecurityCode As Short
    Private mvarCustCreditLineNo As Integer
    Private mvarPurposeID As Short
    Private mvarSchemeID As Short
    Private mvarIndustryID As Short
    ''' <summary>
    ''' Money values are Decimal so cents stay exact. A new object starts every amount at 0, which
    ''' cannot be told apart from an amount deliberately set to zero.
    ''' </summary>
    Private mvarAmount As Decimal
    ''' <summary>
    ''' The limit, document, stock, inspection, registration and review dates are typed Object, so
    ''' they can hold Nothing or a database null for "no date". Nothing here checks that a stored
    ''' value is really a date, so test for Nothing and DBNull before converting one.
    ''' </summary>
    Private mvarSanctionDate As Object
    Private mvarEffectiveDate As Object
    Private mvarRenewalDate As Object
    ''' <summary>
    ''' The percentage is kept exactly as given, and nothing here fixes whether 25 or 0.25 stands
    ''' for a quarter, so callers and readers must agree on the scale.
    ''' </summary>
    Private mvarMarginPercentage As Decimal
    Private mvarDrawingPower As Decimal
    Private mvarDPEffectiveDate As Object
    Private mvarStockValue As Decimal
    Private mvarFileCode As Integer
    Private mvarDocumentType As Short
    Private mvarDocumentValue As Decimal
    Private mvarDocumentDate As Object
    Private mvarDocEffectiveDate As Object
    Private mvarDocRenewalDate As Object
    Private mvarStampAmount As Decimal
    Private mvarDocDetails As String
    ''' <summary>
    ''' Frequencies are plain Shorts with no unit or range enforced, so 0 or a negative count is
    ''' stored as it is.
    ''' </summary>
    Private mvarStockFreq As Short
    Private mvarStockEffectiveDate As Object
    Private mvarStockRenewalDate As Object
    Private mvarInspFreq As Short
    Private mvarInspBy As String
    Private mvarInspDate As Object
    Private mvarInspRenewalDate As Object
    ''' <summary>
    ''' A Short rather than a Boolean. Under Option Strict Off, assigning True stores -1 and
    ''' assigning False stores 0, so a test for exactly 1 would miss a value set from True.
    ''' </summary>
    Private mvarIsChargesReg As Short
    Private mvarRegistrationDate As Object
    Private mvarReceiptRef As String
    Private mvarAuthorityNature As String
    ''' <summary>
    ''' Status, Authorised and the node and operator numbers start at 0 on a new object. The setters
    ''' accept any value, so a 0 read back may mean never set.
    ''' </summary>
    Private mvarStatus As Short
    ''' <summary>
    ''' Authorised and Status are independent Shorts, and setting one never changes the other.
    ''' </summary>
    Private mvarAuthorised As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarCorrOpr As Integer
    Private mvarCorrSpr As Integer
    Private mvarEntryNode As Integer
    Private mvarAuthorisationNode As Integer
    ''' <summary>
    ''' Audit timestamps are typed Object, like the business dates, so they can hold Nothing or
    ''' DBNull.
    ''' </summary>
    Private mvarCreatedOn As Object
    Private mvarModifiedOn As Object
    Private mvarFlag As Short
    ''' <summary>
    ''' Public string fields start as Nothing rather than an empty string, so test them with
    ''' String.IsNullOrEmpty. Being plain fields, they take any value with no setter logic.
    ''' </summary>
    Public ErrorStr As String
    Public PurposeDesc As String
    Public SchemeDesc As String
    Public IndustryDesc As String
    Public LimitNatureDesc As String
    Public SecurityNatureDesc As String
    Public CreditLineTitle As String
    ''' <summary>
    ''' Starts at 0 on a new object, which cannot be told apart from a batch id deliberately set to
    ''' 0.
    ''' </summary>
    Public BatchIdForPassReject As Integer
    ''' <summary>
    ''' Private, with no property exposing it, so only code in this class can set or read the
    ''' previous limit amount.
    ''' </summary>
    Private crOldLmtAmount As Decimal
    Private mvarIsLimitFromFDODActivation As Boolean
    ''' <summary>
    ''' Backs TodAtInt and is stored unchanged, like the other Short fields.
    ''' </summary>
    Private mvarTodAtInt As Short
    ''' <summary>
    ''' Public and defaulting to False. No code here sets it, so its value depends entirely on
    ''' callers.
    ''' </summary>
    Public SendForApproval As Boolean
    Public WarningMessage As String

    Private mvarResolutionNo As String
    ''' <summary>
    ''' Unlike the Object dates, the resolution and letter dates are Date and can never be empty.
    ''' When never set they read as 1/1/0001, and that value is the only sign they were not
    ''' supplied.
    ''' </summary>
    Private mvarResolutionDate As Date

    Private mvarApexBankToCFALetterNo As String
    Private mvarApexBankToCFALetterDate As Date

    Private mvarCFAToNabardLetterNo As String
    Private mvarCFAToNabardLetterDate As Date


    ''' <summary>
    ''' The review frequency and both review dates are stored separately. NextReviewDate is never
    ''' derived from ReviewDate plus ReviewFreq.
    ''' </summary>
    Private mvarReviewFreq As Short
    Private mvarReviewDate As Object
    Private mvarNextReviewDate As Object

    ''' <summary>
    ''' Defaults to 0 until CorrectionID is set.
    ''' </summary>
    Private mvarCorrectionID As Integer

    Private mvarUpdateDirect As Boolean

    Public DispAcName As String 'Used for Correction Authorisation Screen
    ''' <summary>
    ''' Display-only strings held beside the business fields. They start as Nothing and have no
    ''' setter logic.
    ''' </summary>
    Public DispAcCurrency As String
    Public DispAcAlpha As String

    Private BankCreditLineCurrency As String

    Private mvarCountrycode As Integer
    Private mvarProcessingChgPer As Decimal
    Private mvarProcessingChgAmt As Decimal
    Private mvarProcessingChgAcNo As Double
    Private objDTrans As dLimitAccount

    ''' <summary>
    ''' Declared without an initializer, so it holds Nothing until code assigns it. Test it before
    ''' reading its members.
    ''' </summary>
    Public SecDataColl As bSecurityDataColl
    ''' <summary>
    ''' Defaults to False, and no property wraps it.
    ''' </summary>
    Public blnFromBulkAcOpen As Boolean

    ''' <summary>
    ''' Held only as a value. The Amount setter does not compare against it, so a limit above this
    ''' maximum is stored without complaint.
    ''' </summary>
    Public AcTypeMaxLimitAllowedPerAc As Decimal

    ''' <summary>
    ''' The table and row live at class level rather than inside a method, so whatever one call
    ''' leaves in them is still there for the next call on the same instance.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

#End Region

#Region " Properties Section, Class Level "

#End Region

#Region " Methods "
    Private mvarAccounts As bAccounts
    ''' <summary>
    ''' Write-only: callers can hand in the accounts object but cannot read it back. Only code
    ''' inside this class can use it.
    ''' </summary>
    Public WriteOnly Property AccountsObj() As bAccounts
        Set(value As bAccounts)
            ' Stores the reference as given, with no Nothing check. Code in this class that uses
            ' it must handle the case where no accounts object was supplied.
            mvarAccounts = value
        End Set
    End Property


#End Region

#Region "Public Properties"

#Region "Properties with Private Variables"

    Public Property CountryCode() As Integer
        Get
            ' Inside Get, assigning to the property's own name sets the return value and does not
            ' call the setter, so there is no recursion. Every getter in this class uses this
            ' pattern.
            CountryCode = mvarCountrycode
        End Get
        Set(ByVal Value As Integer)
            mvarCountrycode = Value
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
    ''' Read back as a Double. Default ToString formatting shows large values in exponent form, for
    ''' example 10^15 prints as 1E+15, so format explicitly before display or comparison as text.
    ''' </summary>
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public blnDisplayRegNo As Boolean

    ''' <summary>
    ''' With Option Strict Off, a fractional number assigned here is rounded to even. For example
    ''' 3.7 is stored as 4 and 2.5 is stored as 2.
    ''' </summary>
    Public Property LimitNumber() As Short
        Get
            LimitNumber = mvarLimitNumber
        End Get
        Set(ByVal Value As Short)
            mvarLimitNumber = Value
        End Set
    End Property

    Public Property SecurityBaseCode() As Short
        Get
            SecurityBaseCode = mvarSecurityBaseCode
        End Get
        Set(ByVal Value As Short)
            mvarSecurityBaseCode = Value
        End Set
    End Property

    Public Property LimitNature() As Short
        Get
            LimitNature = mvarLimitNature
        End Get
        Set(ByVal Value As Short)
            mvarLimitNature = Value
        End Set
    End Property

    Public Property SecurityCode() As Short
        Get
            SecurityCode = mvarSecurityCode
        End Get
        Set(ByVal Value As Short)
            mvarSecurityCode = Value
        End Set
    End Property

    Public Property CustCreditLineNo() As Integer
        Get
            CustCreditLineNo = mvarCustCreditLineNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustCreditLineNo = Value
        End Set
    End Property

    Public Property PurposeId() As Short
        Get
            PurposeId = mvarPurposeID
        End Get
        Set(ByVal Value As Short)
            mvarPurposeID = Value
        End Set
    End Property

    Public Property SchemeID() As Short
        Get
            SchemeID = mvarSchemeID
        End Get
        Set(ByVal Value As Short)
            mvarSchemeID = Value
        End Set
    End Property

    Public Property IndustryID() As Short
        Get
            IndustryID = mvarIndustryID
        End Get
        Set(ByVal Value As Short)
            mvarIndustryID = Value
        End Set
    End Property

    ''' <summary>
    ''' Any Decimal is accepted, including zero and negatives. Amount is not checked against
    ''' DrawingPower, StockValue or AcTypeMaxLimitAllowedPerAc. For example, Amount 100000 with
    ''' DrawingPower 150000 is kept as both values.
    ''' </summary>
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' The date is passed through as given, with no conversion and no null check. No ordering is
    ''' enforced between SanctionDate, EffectiveDate and RenewalDate, so an earlier renewal date is
    ''' stored as it is.
    ''' </summary>
    Public Property SanctionDate() As Object
        Get
            SanctionDate = mvarSanctionDate
        End Get
        Set(ByVal Value As Object)
            mvarSanctionDate = Value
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

    ''' <summary>
    ''' The renewal date is never computed from EffectiveDate, so a caller that changes
    ''' EffectiveDate must also set this date.
    ''' </summary>
    Public Property RenewalDate() As Object
        Get

            RenewalDate = mvarRenewalDate
        End Get
        Set(ByVal Value As Object)

            mvarRenewalDate = Value
        End Set
    End Property

    ''' <summary>
    ''' MarginPercentage and DrawingPower are separate fields. Setting one never recomputes the
    ''' other, so callers must keep them consistent.
    ''' </summary>
    Public Property MarginPercentage() As Decimal
        Get
            MarginPercentage = mvarMarginPercentage
        End Get
        Set(ByVal Value As Decimal)
            mvarMarginPercentage = Value
        End Set
    End Property

    ''' <summary>
    ''' Not capped at Amount or StockValue, and not derived from them through MarginPercentage.
    ''' Whatever the caller computed is stored.
    ''' </summary>
    Public Property DrawingPower() As Decimal
        Get
            DrawingPower = mvarDrawingPower
        End Get
        Set(ByVal Value As Decimal)
            mvarDrawingPower = Value
        End Set
    End Property

    ''' <summary>
    ''' Independent of EffectiveDate. The two dates may differ, and neither is adjusted when the
    ''' other is set.
    ''' </summary>
    Public Property DPEffectiveDate() As Object
        Get
            DPEffectiveDate = mvarDPEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarDPEffectiveDate = Value
        End Set
    End Property

    ''' <summary>
    ''' StockValue has no effect on DrawingPower here. Updating the stock value leaves the drawing
    ''' power as it was.
    ''' </summary>
    Public Property StockValue() As Decimal
        Get
            StockValue = mvarStockValue
        End Get
        Set(ByVal Value As Decimal)
            mvarStockValue = Value
        End Set
    End Property

    Public Property FileCode() As Integer
        Get
            FileCode = mvarFileCode
        End Get
        Set(ByVal Value As Integer)
            mvarFileCode = Value
        End Set
    End Property

    Public Property DocumentType() As Short
        Get
            DocumentType = mvarDocumentType
        End Get
        Set(ByVal Value As Short)
            mvarDocumentType = Value
        End Set
    End Property

    ''' <summary>
    ''' Document value and stamp amount are separate Decimals, and neither is checked against
    ''' Amount.
    ''' </summary>
    Public Property DocumentValue() As Decimal
        Get
            DocumentValue = mvarDocumentValue
        End Get
        Set(ByVal Value As Decimal)
            mvarDocumentValue = Value
        End Set
    End Property

    Public Property DocumentDate() As Object
        Get
            DocumentDate = mvarDocumentDate
        End Get
        Set(ByVal Value As Object)
            mvarDocumentDate = Value
        End Set
    End Property

    Public Property DocEffectiveDate() As Object
        Get
            DocEffectiveDate = mvarDocEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarDocEffectiveDate = Value
        End Set
    End Property

    Public Property DocRenewalDate() As Object
        Get

            DocRenewalDate = mvarDocRenewalDate
        End Get
        Set(ByVal Value As Object)
            mvarDocRenewalDate = Value
        End Set
    End Property

    Public Property StampAmount() As Decimal
        Get
            StampAmount = mvarStampAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarStampAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, with no trimming or length check. A string too long for its destination is
    ''' not caught here.
    ''' </summary>
    Public Property DocDetails() As String
        Get
            DocDetails = mvarDocDetails
        End Get
        Set(ByVal Value As String)
            mvarDocDetails = Value
        End Set
    End Property

    Public Property StockFreq() As Short
        Get
            StockFreq = mvarStockFreq
        End Get
        Set(ByVal Value As Short)
            mvarStockFreq = Value
        End Set
    End Property

    Public Property StockEffectiveDate() As Object
        Get
            StockEffectiveDate = mvarStockEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarStockEffectiveDate = Value
        End Set


    End Property

    ''' <summary>
    ''' Not derived from StockEffectiveDate plus StockFreq. Both dates must be set explicitly
    ''' whenever the frequency changes.
    ''' </summary>
    Public Property StockRenewalDate() As Object
        Get
            StockRenewalDate = mvarStockRenewalDate
        End Get
        Set(ByVal Value As Object)
            mvarStockRenewalDate = Value
        End Set


    End Property

    Public Property InspFreq() As Short
        Get
            InspFreq = mvarInspFreq
        End Get
        Set(ByVal Value As Short)
            mvarInspFreq = Value
        End Set
    End Property

    Public Property InspBy() As String
        Get
            InspBy = mvarInspBy
        End Get
        Set(ByVal Value As String)
            mvarInspBy = Value
        End Set
    End Property

    ''' <summary>
    ''' Inspection date, renewal date and InspFreq are independent. Changing InspFreq leaves
    ''' InspRenewalDate unchanged.
    ''' </summary>
    Public Property InspDate() As Object
        Get
            InspDate = mvarInspDate
        End Get
        Set(ByVal Value As Object)
            mvarInspDate = Value
        End Set


    End Property

    Public Property InspRenewalDate() As Object
        Get
            InspRenewalDate = mvarInspRenewalDate
        End Get
        Set(ByVal Value As Object)
            mvarInspRenewalDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this does not require RegistrationDate or ReceiptRef to be filled, and it does not
    ''' clear them when it is set back to 0.
    ''' </summary>
    Public Property IsChargesReg() As Short
        Get
            IsChargesReg = mvarIsChargesReg
        End Get
        Set(ByVal Value As Short)
            mvarIsChargesReg = Value
        End Set
    End Property

    Public Property RegistrationDate() As Object
        Get
            RegistrationDate = mvarRegistrationDate
        End Get
        Set(ByVal Value As Object)
            mvarRegistrationDate = Value
        End Set
    End Property

    Public Property ReceiptRef() As String
        Get
            ReceiptRef = mvarReceiptRef
        End Get
        Set(ByVal Value As String)
            mvarReceiptRef = Value
        End Set
    End Property

    Public Property AuthorityNature() As String
        Get
            AuthorityNature = mvarAuthorityNature
        End Get
        Set(ByVal Value As String)
            mvarAuthorityNature = Value
        End Set
    End Property

    ''' <summary>
    ''' Any Short is accepted. No set of allowed status values is enforced here.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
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
    ''' Backed by mvarOperator. Callers must use this exact property name, because no property named
    ''' after the field exists.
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

    Public Property CorrOpr() As Integer
        Get
            CorrOpr = mvarCorrOpr
        End Get
        Set(ByVal Value As Integer)
            mvarCorrOpr = Value
        End Set
    End Property

    Public Property CorrSpr() As Integer
        Get
            CorrSpr = mvarCorrSpr
        End Get
        Set(ByVal Value As Integer)
            mvarCorrSpr = Value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property

    Public Property AuthorisationNode() As Integer
        Get
            AuthorisationNode = mvarAuthorisationNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorisationNode = Value
        End Set
    End Property

    ''' <summary>
    ''' No ordering is enforced between CreatedOn and ModifiedOn, and neither is stamped
    ''' automatically when another property changes.
    ''' </summary>
    Public Property CreatedOn() As Object
        Get
            CreatedOn = mvarCreatedOn
        End Get
        Set(ByVal Value As Object)
            mvarCreatedOn = Value
        End Set
    End Property

    Public Property ModifiedOn() As Object
        Get
            ModifiedOn = mvarModifiedOn
        End Get
        Set(ByVal Value As Object)
            mvarModifiedOn = Value
        End Set
    End Property

    Public Property Flag() As Short
        Get
            Flag = mvarFlag
        End Get
        Set(ByVal Value As Short)
            mvarFlag = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored unchanged. Under Option Strict Off, assigning True stores -1, as with other Short
    ''' flags.
    ''' </summary>
    Public Property TodAtInt() As Short
        Get
            TodAtInt = mvarTodAtInt
        End Get
        Set(ByVal value As Short)
            mvarTodAtInt = value
        End Set
    End Property


    Public Property ResolutionNo() As String
        Get
            ResolutionNo = mvarResolutionNo
        End Get
        Set(ByVal Value As String)
            mvarResolutionNo = Value
        End Set
    End Property


    ''' <summary>
    ''' Assigning Nothing to this Date property stores Date.MinValue rather than clearing it.
    ''' Compare against Date.MinValue to detect an unset resolution date.
    ''' </summary>
    Public Property ResolutionDate() As Date
        Get
            ResolutionDate = mvarResolutionDate
        End Get
        Set(ByVal Value As Date)
            mvarResolutionDate = Value
        End Set
    End Property


    Public Property ApexBankToCFALetterNo() As String
        Get
            ApexBankToCFALetterNo = mvarApexBankToCFALetterNo
        End Get
        Set(ByVal Value As String)
            mvarApexBankToCFALetterNo = Value
        End Set
    End Property


    ''' <summary>
    ''' Like ResolutionDate, this Date cannot hold Nothing or DBNull. Assigning DBNull.Value fails
    ''' at run time instead of leaving the date empty.
    ''' </summary>
    Public Property ApexBankToCFALetterDate() As Date
        Get
            ApexBankToCFALetterDate = mvarApexBankToCFALetterDate
        End Get
        Set(ByVal Value As Date)
            mvarApexBankToCFALetterDate = Value
        End Set
    End Property


    Public Property CFAToNabardLetterNo() As String
        Get
            CFAToNabardLetterNo = mvarCFAToNabardLetterNo
        End Get
        Set(ByVal Value As String)
            mvarCFAToNabardLetterNo = Value
        End Set
    End Property


    ''' <summary>
    ''' Not ordered against ApexBankToCFALetterDate. A second letter dated before the first is
    ''' stored as it is.
    ''' </summary>
    Public Property CFAToNabardLetterDate() As Date
        Get
            CFAToNabardLetterDate = mvarCFAToNabardLetterDate
        End Get
        Set(ByVal Value As Date)
            mvarCFAToNabardLetterDate = Value
        End Set
    End Property

    ''' <summary>
    ''' UpdateDirect defaults to False on a new object until a caller sets it.
    ''' </summary>
    Public Property UpdateDirect() As Boolean
        Get
            UpdateDirect = mvarUpdateDirect
        End Get
        Set(ByVal Value As Boolean)
            mvarUpdateDirect = Value
        End Set
    End Property

    ''' <summary>
    ''' A Short frequency with no unit attached, and NextReviewDate is not recomputed when it
    ''' changes.
    ''' </summary>
    Public Property ReviewFreq() As Short
        Get
            ReviewFreq = mvarReviewFreq
        End Get
        Set(ByVal Value As Short)
            mvarReviewFreq = Value
        End Set
    End Property

    Public Property ReviewDate() As Object
        Get
            ReviewDate = mvarReviewDate
        End Get
        Set(ByVal Value As Object)
            mvarReviewDate = Value
        End Set
    End Property

    Public Property NextReviewDate() As Object
        Get
            NextReviewDate = mvarNextReviewDate
        End Get
        Set(ByVal Value As Object)
            mvarNextReviewDate = Value
        End Set
    End Property

    ''' <summary>
    ''' An Integer that reads 0 until set, so a 0 cannot be told apart from an unassigned
    ''' correction.
    ''' </summary>
    Public Property CorrectionID() As Integer
        Get
            CorrectionID = mvarCorrectionID
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionID = Value
        End Set
    End Property

    ''' <summary>
    ''' ProcessingChgPer and ProcessingChgAmt are independent. Setting the percentage does not
    ''' derive the amount from Amount, and setting the amount does not back-fill the percentage.
    ''' </summary>
    Public Property ProcessingChgPer() As Decimal
        Get
            ProcessingChgPer = mvarProcessingChgPer
        End Get
        Set(ByVal Value As Decimal)
            mvarProcessingChgPer = Value
        End Set
    End Property

    ''' <summary>
    ''' Not computed from Amount and ProcessingChgPer. With Amount 200000 and ProcessingChgPer 1,
    ''' this still reads 0 until the caller stores 2000 here.
    ''' </summary>
    Public Property ProcessingChgAmt() As Decimal
        Get
            ProcessingChgAmt = mvarProcessingChgAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarProcessingChgAmt = Value
        End Set
    End Property

    ''' <summary>
    ''' The account for the processing charge is independent of Acno. Nothing here checks that it is
    ''' set when ProcessingChgAmt is non-zero.
    ''' </summary>
    Public Property ProcessingChgAcNo() As Double
        Get
            ProcessingChgAcNo = mvarProcessingChgAcNo
        End Get
        Set(ByVal Value As Double)
            mvarProcessingChgAcNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only like AccountsObj. The flag defaults to False and can only be read by code inside
    ''' this class.
    ''' </summary>
    Public WriteOnly Property IsLimitFromFDODActivation() As Boolean
        Set(ByVal Value As Boolean)
            ' Stores the flag unchanged. A caller that never sets it leaves it False, and callers
            ' have no way to read it back.
            mvarIsLimitFromFDODActivation = Value
        End Set
    End Property

#End Region

#End Region

End Class
