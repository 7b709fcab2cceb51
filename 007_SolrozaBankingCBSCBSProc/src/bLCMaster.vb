' Holds the values of one record in private backing fields and exposes each through a get/set
' property that stores and returns the value without checks, so nothing here enforces ranges,
' required values or agreement between related fields. No property touches a database or another
' property, so callers may fill them in any order. Most dates are typed Object and keep whatever
' is assigned, while the four Date-typed dates default to Date.MinValue. Option Strict Off lets a
' few properties narrow or widen between their declared type and their field at runtime, which is
' where rounding and exceptions can arise.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.DataEngine
Imports System.Transactions
Imports iCBSApplication
Imports Microsoft.VisualBasic.Compatibility
Partial Public Class bLCMaster
	Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

	''' <summary>
	''' Public field of this class's own type that starts as Nothing and is never created here, so
	''' dereferencing it before a caller assigns an instance throws NullReferenceException.
	''' </summary>
	Public mLcControl As bLCMaster
	''' <summary>
	''' Starts as Nothing like any String field; no code here writes to it, so it holds only what
	''' callers assign.
	''' </summary>
	Public ErrorStr As String
	''' <summary>
	''' Account and LC numbers are Doubles, which hold whole numbers exactly only up to 2^53
	''' (9,007,199,254,740,992); larger values lose their low digits.
	''' </summary>
	Dim mvarLCNo As Double
	''' <summary>
	''' Object-typed dates accept a Date, Nothing, DBNull or any other value, and their properties
	''' pass it through with no conversion, so readers must check the type themselves.
	''' </summary>
	Dim mvarLCDate As Object
	Dim mvarAcNo As Double
	Dim mVarAcName As String
	Dim mVarCurrencyCode As String
	Dim mVarBalance As Double
	Dim mvarReferenceNo As String
	Dim mvarTenorType As Integer
	Dim mvarTenorDays As Integer
	Dim mvarUsanceFrom As String
	Dim mvarAmount As Double
	Dim mvarTolerance As Double
	Dim mvarLastShipmentDate As Object
	Dim mvarLCExpiryDate As Object
	Dim mvarPlaceofExpiry As String
	Dim mvarLcStatus As Integer
	Dim mvarCommitmentCharge As Double
	Dim mvarMarginPer As Double
	Dim mvarOtherCharges As Double
	Dim mvarCommissionPer As Double
	Dim mvarServiceTax As Double
	Dim mvarInsuranceCompany As String
	Dim mvarPolicyNo As String
	Dim mvarInsuranceAmount As Double
	Dim mvarInsuranceExpDate As Object
	Dim mvarLcTerms As String
	Dim mvarBeneficiaryName As String
	Dim mvarBeneficiaryAddress As String
	Dim mvarCommodityName As String
	Dim mvarPartShipment As Integer
	Dim mvarTranShipment As Integer
	Dim mvarDockShipment As Integer
	Dim mvarTransportMode As String
	''' <summary>
	''' An unset enum field holds the member whose value is 0, or plain 0 if the enum has no such
	''' member.
	''' </summary>
	Dim mvarMode As EnumClass.DataUpdateEnum
	Dim mvarShipmentFrom As Object
	Dim mvarShipmentTo As Object
	Dim mvarRemarks As String
	Dim mvarGoodDescription As String
	Dim mvarDocumentRequired As String
	Dim mvarAdditionalCondition As String
	Dim mvarInstructionToBank As String
	Dim mvarChargesDetailsInstruction As String
	Dim mvarSenderToReceiverInformation As String
	Dim mvarRetireDate As Object
	Dim mvarRetireOperator As Integer
	Dim mvarRetireSupervisor As Integer
	Dim mvarRetireEntryDate As Object
	Dim mvarRetireAuthoDate As Object
	Dim mvarRetireAuthorised As Integer
	Dim mvarRetireEntryNode As Integer
	Dim mvarRetireAuthoNode As Integer
	Dim mvarRetireRemarks As Object
	Dim mvarCanAmount As Double
	Dim mvarRemAmount As Double
	Dim mvarModuleId As Integer
	Dim mvarOperator As Integer
	Dim mvarSupervisor As Integer
	Dim mvarEntryDate As Object
	Dim mvarAuthoDate As Object
	Dim mvarStatus As Integer
	Dim mvarAuthorised As Integer
	Dim mvarEntryNode As Integer
	Dim mvarAuthoNode As Integer
	Dim mvarBranchCode As Integer
	Dim mvarDiffAmount As Double
	Dim mvarAmdDate As Object
	Dim mvarAmdCharges As Double
	Dim mvarAmdOperator As Integer
	Dim mvarAmdSupervisor As Integer
	Dim mvarAmdEntryDate As Object
	Dim mvarAmdAuthoDate As Object
	Dim mvarAmdRemarks As String
	''' <summary>
	''' DataTable is a reference type, so the property hands out the same instance it holds and
	''' edits made through the getter change the stored table.
	''' </summary>
	Dim mvardtAmdmentTable As DataTable
	Dim mvarCanDate As Object
	Dim mvarCanCharges As Double
	Dim mvarCanOperator As Integer
	Dim mvarCanSupervisor As Integer
	Dim mvarCanEntryDate As Object
	Dim mvarCanAuthoDate As Object
	Dim mvarCanRemarks As String
	Dim mvarApplicableRules As String
	Dim mvarApplName As String
	Dim mvarApplAddress As String
	Dim mvarApplBank As String
	Dim mvarReimbursingBank As String
	Dim mvarAvailableBy As String
	Dim mvarConfirmationInstruction As String
	''' <summary>
	''' Short fields range from -32,768 to 32,767, and with Option Strict Off an Integer assignment
	''' outside that range, such as 40,000, throws OverflowException at runtime.
	''' </summary>
	Dim mvarCommChargesNo As Short
	Dim mvarCommChargeCode As String
	Dim mvarDepositNo As Short
	Dim mvarLimitType As Integer
	Dim mvarFreezAuto As Integer
	Dim mvarLimitAc As Double
	Dim mvarLIMITNO As Double
	Dim mvarAVAILABLELIMIT As Double
	Dim mvarFDAcno As Double
	''' <summary>
	''' Date fields cannot be Nothing; when unset they hold Date.MinValue, so a never-assigned date
	''' cannot be told apart from one explicitly set to that minimum.
	''' </summary>
	Dim mvarBillLandingDate As Date
	Dim mvarBillLandingPeriod As Short
	Dim mvarBillLandingDueDate As Date
	Dim mvarDocumentRecDate As Date

	Dim rsMain As DataTable

	''' <summary>
	''' Public Long fields with no property wrapper; they start at 0 and change only when a caller
	''' writes them directly.
	''' </summary>
	Public lcScrollId As Long
	Public lcTdBatchNumber As Long
	''' <summary>
	''' Backs RemAmountOrg and is kept apart from mvarRemAmount, so the two amounts can differ.
	''' </summary>
	Dim mvarRemAmountOrg As Double

	Public Property LCNo() As Double
		Get
			' Assigning to the property name sets the getter's return value, the VB form used by
			' every getter in this class.
			LCNo = mvarLCNo
		End Get
		Set(ByVal Value As Double)
			mvarLCNo = Value
		End Set
	End Property

	''' <summary>
	''' Returns the stored object as is, so a caller that set DBNull gets DBNull back, not Nothing.
	''' </summary>
	Public Property LCDate() As Object
		Get
			LCDate = mvarLCDate
		End Get
		Set(ByVal Value As Object)
			mvarLCDate = Value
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

	Public Property AcName() As String
		Get
			AcName = mVarAcName
		End Get
		Set(ByVal Value As String)
			mVarAcName = Value
		End Set
	End Property
	''' <summary>
	''' Stored as given, with no trimming or case change, so "usd" and "USD" are kept as different
	''' values.
	''' </summary>
	Public Property CurrencyCode() As String
		Get
			CurrencyCode = mVarCurrencyCode
		End Get
		Set(ByVal Value As String)
			mVarCurrencyCode = Value
		End Set
	End Property

	''' <summary>
	''' Balance is a plain stored number, not worked out from Amount or any other field.
	''' </summary>
	Public Property Balance() As Double
		Get
			Balance = mVarBalance
		End Get
		Set(ByVal Value As Double)
			mVarBalance = Value
		End Set
	End Property

	Public Property ReferenceNo() As String
		Get
			ReferenceNo = mvarReferenceNo
		End Get
		Set(ByVal Value As String)
			mvarReferenceNo = Value
		End Set
	End Property

	''' <summary>
	''' The tenor type and day count are independent, so setting TenorType does not reset or check
	''' TenorDays.
	''' </summary>
	Public Property TenorType() As Integer
		Get
			TenorType = mvarTenorType
		End Get
		Set(ByVal Value As Integer)
			mvarTenorType = Value
		End Set
	End Property

	Public Property TenorDays() As Integer
		Get
			TenorDays = mvarTenorDays
		End Get
		Set(ByVal Value As Integer)
			mvarTenorDays = Value
		End Set
	End Property

	Public Property UsanceFrom() As String
		Get
			UsanceFrom = mvarUsanceFrom
		End Get
		Set(ByVal Value As String)
			mvarUsanceFrom = Value
		End Set
	End Property

	''' <summary>
	''' Amount is not tied to RemAmount, CanAmount or DiffAmount; setting Amount to 1000 leaves
	''' those fields unchanged.
	''' </summary>
	Public Property Amount() As Double
		Get
			Amount = mvarAmount
		End Get
		Set(ByVal Value As Double)
			mvarAmount = Value
		End Set
	End Property

	''' <summary>
	''' Tolerance, MarginPer and CommissionPer are kept as raw Doubles with no scaling, so their
	''' units depend entirely on callers.
	''' </summary>
	Public Property Tolerance() As Double
		Get
			Tolerance = mvarTolerance
		End Get
		Set(ByVal Value As Double)
			mvarTolerance = Value
		End Set
	End Property

	''' <summary>
	''' Shipment and expiry dates are not compared with each other or with LCDate, so any order of
	''' dates is accepted.
	''' </summary>
	Public Property LastShipmentDate() As Object
		Get
			LastShipmentDate = mvarLastShipmentDate
		End Get
		Set(ByVal Value As Object)
			mvarLastShipmentDate = Value
		End Set
	End Property

	Public Property LCExpiryDate() As Object
		Get
			LCExpiryDate = mvarLCExpiryDate
		End Get
		Set(ByVal Value As Object)
			mvarLCExpiryDate = Value
		End Set
	End Property

	Public Property PlaceofExpiry() As String
		Get
			PlaceofExpiry = mvarPlaceofExpiry
		End Get
		Set(ByVal Value As String)
			mvarPlaceofExpiry = Value
		End Set
	End Property

	Public Property LcStatus() As Integer
		Get
			LcStatus = mvarLcStatus
		End Get
		Set(ByVal Value As Integer)
			mvarLcStatus = Value
		End Set
	End Property

	Public Property CommitmentCharge() As Double
		Get
			CommitmentCharge = mvarCommitmentCharge
		End Get
		Set(ByVal Value As Double)
			mvarCommitmentCharge = Value
		End Set
	End Property

	Public Property MarginPer() As Double
		Get
			MarginPer = mvarMarginPer
		End Get
		Set(ByVal Value As Double)
			mvarMarginPer = Value
		End Set
	End Property

	Public Property OtherCharges() As Double
		Get
			OtherCharges = mvarOtherCharges
		End Get
		Set(ByVal Value As Double)
			mvarOtherCharges = Value
		End Set
	End Property

	Public Property CommissionPer() As Double
		Get
			CommissionPer = mvarCommissionPer
		End Get
		Set(ByVal Value As Double)
			mvarCommissionPer = Value
		End Set
	End Property

	Public Property ServiceTax() As Double
		Get
			ServiceTax = mvarServiceTax
		End Get
		Set(ByVal Value As Double)
			mvarServiceTax = Value
		End Set
	End Property

	Public Property InsuranceCompany() As String
		Get
			InsuranceCompany = mvarInsuranceCompany
		End Get
		Set(ByVal Value As String)
			mvarInsuranceCompany = Value
		End Set
	End Property

	Public Property PolicyNo() As String
		Get
			PolicyNo = mvarPolicyNo
		End Get
		Set(ByVal Value As String)
			mvarPolicyNo = Value
		End Set
	End Property

	Public Property InsuranceAmount() As Double
		Get
			InsuranceAmount = mvarInsuranceAmount
		End Get
		Set(ByVal Value As Double)
			mvarInsuranceAmount = Value
		End Set
	End Property

	Public Property InsuranceExpDate() As Object
		Get
			InsuranceExpDate = mvarInsuranceExpDate
		End Get
		Set(ByVal Value As Object)
			mvarInsuranceExpDate = Value
		End Set
	End Property

	Public Property LcTerms() As String
		Get
			LcTerms = mvarLcTerms
		End Get
		Set(ByVal Value As String)
			mvarLcTerms = Value
		End Set
	End Property

	Public Property BeneficiaryName() As String
		Get
			BeneficiaryName = mvarBeneficiaryName
		End Get
		Set(ByVal Value As String)
			mvarBeneficiaryName = Value
		End Set
	End Property

	Public Property BeneficiaryAddress() As String
		Get
			BeneficiaryAddress = mvarBeneficiaryAddress
		End Get
		Set(ByVal Value As String)
			mvarBeneficiaryAddress = Value
		End Set
	End Property

	Public Property CommodityName() As String
		Get
			CommodityName = mvarCommodityName
		End Get
		Set(ByVal Value As String)
			mvarCommodityName = Value
		End Set
	End Property

	''' <summary>
	''' These shipment values are plain Integers with no restriction to particular codes.
	''' </summary>
	Public Property PartShipment() As Integer
		Get
			PartShipment = mvarPartShipment
		End Get
		Set(ByVal Value As Integer)
			mvarPartShipment = Value
		End Set
	End Property

	Public Property TranShipment() As Integer
		Get
			TranShipment = mvarTranShipment
		End Get
		Set(ByVal Value As Integer)
			mvarTranShipment = Value
		End Set
	End Property

	Public Property DockShipment() As Integer
		Get
			DockShipment = mvarDockShipment
		End Get
		Set(ByVal Value As Integer)
			mvarDockShipment = Value
		End Set
	End Property

	Public Property TransportMode() As String
		Get
			TransportMode = mvarTransportMode
		End Get
		Set(ByVal Value As String)
			mvarTransportMode = Value
		End Set
	End Property


	Public Property ShipmentFrom() As Object
		Get
			ShipmentFrom = mvarShipmentFrom
		End Get
		Set(ByVal Value As Object)
			mvarShipmentFrom = Value
		End Set
	End Property


	Public Property ShipmentTo() As Object
		Get
			ShipmentTo = mvarShipmentTo
		End Get
		Set(ByVal Value As Object)
			mvarShipmentTo = Value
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

	Public Property GoodDescription() As String
		Get
			GoodDescription = mvarGoodDescription
		End Get
		Set(ByVal Value As String)
			mvarGoodDescription = Value
		End Set
	End Property

	Public Property DocumentRequired() As String
		Get
			DocumentRequired = mvarDocumentRequired
		End Get
		Set(ByVal Value As String)
			mvarDocumentRequired = Value
		End Set
	End Property

	Public Property AdditionalCondition() As String
		Get
			AdditionalCondition = mvarAdditionalCondition
		End Get
		Set(ByVal Value As String)
			mvarAdditionalCondition = Value
		End Set
	End Property

	Public Property InstructionToBank() As String
		Get
			InstructionToBank = mvarInstructionToBank
		End Get
		Set(ByVal Value As String)
			mvarInstructionToBank = Value
		End Set
	End Property

	Public Property ChargesDetailsInstruction() As String
		Get
			ChargesDetailsInstruction = mvarChargesDetailsInstruction
		End Get
		Set(ByVal Value As String)
			mvarChargesDetailsInstruction = Value
		End Set
	End Property

	Public Property SenderToReceiverInformation() As String
		Get
			SenderToReceiverInformation = mvarSenderToReceiverInformation
		End Get
		Set(ByVal Value As String)
			mvarSenderToReceiverInformation = Value
		End Set
	End Property

	''' <summary>
	''' Retirement values form their own group, separate from the entry and authorisation fields
	''' further down.
	''' </summary>
	Public Property RetireDate() As Object
		Get
			RetireDate = mvarRetireDate
		End Get
		Set(ByVal Value As Object)
			mvarRetireDate = Value
		End Set
	End Property

	''' <summary>
	''' The field is Object but only this String setter writes it, so the CStr in the getter turns
	''' back into text what was stored as text.
	''' </summary>
	Public Property RetireRemarks() As String
		Get
			RetireRemarks = CStr(mvarRetireRemarks)
		End Get
		Set(ByVal Value As String)
			mvarRetireRemarks = Value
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

	Public Property RetireEntryDate() As Object
		Get
			RetireEntryDate = mvarRetireEntryDate
		End Get
		Set(ByVal Value As Object)
			mvarRetireEntryDate = Value
		End Set
	End Property

	Public Property RetireAuthoDate() As Object
		Get
			RetireAuthoDate = mvarRetireAuthoDate
		End Get
		Set(ByVal Value As Object)
			mvarRetireAuthoDate = Value
		End Set
	End Property

	Public Property RetireAuthorised() As Integer
		Get
			RetireAuthorised = mvarRetireAuthorised
		End Get
		Set(ByVal Value As Integer)
			mvarRetireAuthorised = Value
		End Set
	End Property

	Public Property RetireEntryNode() As Integer
		Get
			RetireEntryNode = mvarRetireEntryNode
		End Get
		Set(ByVal Value As Integer)
			mvarRetireEntryNode = Value
		End Set
	End Property

	Public Property RetireAuthoNode() As Integer
		Get
			RetireAuthoNode = mvarRetireAuthoNode
		End Get
		Set(ByVal Value As Integer)
			mvarRetireAuthoNode = Value
		End Set
	End Property

	''' <summary>
	''' Holds whatever remaining amount the caller sets; it is not reduced when CanAmount or
	''' DiffAmount change.
	''' </summary>
	Public Property RemAmount() As Double
		Get
			RemAmount = mvarRemAmount
		End Get
		Set(ByVal Value As Double)
			mvarRemAmount = Value
		End Set
	End Property

	Public Property CanAmount() As Double
		Get
			CanAmount = mvarCanAmount
		End Get
		Set(ByVal Value As Double)
			mvarCanAmount = Value
		End Set
	End Property

	Public Property ModuleId() As Integer
		Get
			ModuleId = mvarModuleId
		End Get
		Set(ByVal Value As Integer)
			mvarModuleId = Value
		End Set
	End Property

	''' <summary>
	''' Named Entry_Operator while its field is mvarOperator, so searching for the field name does
	''' not find the property.
	''' </summary>
	Public Property Entry_Operator() As Integer
		Get
			Entry_Operator = mvarOperator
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

	Public Property EntryDate() As Object
		Get
			EntryDate = mvarEntryDate
		End Get
		Set(ByVal Value As Object)
			mvarEntryDate = Value
		End Set
	End Property

	Public Property AuthoDate() As Object
		Get
			AuthoDate = mvarAuthoDate
		End Get
		Set(ByVal Value As Object)
			mvarAuthoDate = Value
		End Set
	End Property

	''' <summary>
	''' Status and Authorised are separate Integers, and setting one does not change the other.
	''' </summary>
	Public Property Status() As Integer
		Get
			Status = mvarStatus
		End Get
		Set(ByVal Value As Integer)
			mvarStatus = Value
		End Set
	End Property

	Public Property Authorised() As Integer
		Get
			Authorised = mvarAuthorised
		End Get
		Set(ByVal Value As Integer)
			mvarAuthorised = Value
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

	Public Property AuthoNode() As Integer
		Get
			AuthoNode = mvarAuthoNode
		End Get
		Set(ByVal Value As Integer)
			mvarAuthoNode = Value
		End Set
	End Property
	''' <summary>
	''' BranchCode is an Integer with no check against any list of branches.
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
	''' The field is a Double but the property is Object; the getter always returns a boxed Double,
	''' never Nothing, and the setter converts at runtime, so Nothing becomes 0, "12.5" becomes
	''' 12.5, and text that is not a number throws InvalidCastException.
	''' </summary>
	Public Property DiffAmount() As Object
		Get
			DiffAmount = mvarDiffAmount
		End Get
		Set(ByVal Value As Object)
			mvarDiffAmount = Value
		End Set
	End Property

	Public Property AmdDate() As Object
		Get
			AmdDate = mvarAmdDate
		End Get
		Set(ByVal Value As Object)
			mvarAmdDate = Value
		End Set
	End Property

	''' <summary>
	''' The field is a Double but the property is Integer, so the getter rounds to the nearest whole
	''' number with ties to even (2.5 gives 2, 3.5 gives 4), and a stored value beyond the Integer
	''' range throws OverflowException on read.
	''' </summary>
	Public Property AmdCharges() As Integer
		Get
			AmdCharges = mvarAmdCharges
		End Get
		Set(ByVal Value As Integer)
			mvarAmdCharges = Value
		End Set
	End Property

	Public Property AmdOperator() As Integer
		Get
			AmdOperator = mvarAmdOperator
		End Get
		Set(ByVal Value As Integer)
			mvarAmdOperator = Value
		End Set
	End Property

	Public Property AmdSupervisor() As Integer
		Get
			AmdSupervisor = mvarAmdSupervisor
		End Get
		Set(ByVal Value As Integer)
			mvarAmdSupervisor = Value
		End Set
	End Property

	Public Property AmdEntryDate() As Object
		Get
			AmdEntryDate = mvarAmdEntryDate
		End Get
		Set(ByVal Value As Object)
			mvarAmdEntryDate = Value
		End Set
	End Property

	Public Property AmdAuthoDate() As Object
		Get
			AmdAuthoDate = mvarAmdAuthoDate
		End Get
		Set(ByVal Value As Object)
			mvarAmdAuthoDate = Value
		End Set
	End Property

	Public Property AmdRemarks() As String
		Get
			AmdRemarks = mvarAmdRemarks
		End Get
		Set(ByVal Value As String)
			mvarAmdRemarks = Value
		End Set
	End Property
	''' <summary>
	''' Returns the held table itself, so callers and this object share one instance.
	''' </summary>
	Public Property dtAmdmentTable() As DataTable
		Get
			dtAmdmentTable = mvardtAmdmentTable
		End Get
		Set(ByVal Value As DataTable)
			mvardtAmdmentTable = Value
		End Set
	End Property

	Public Property CanDate() As Object
		Get
			CanDate = mvarCanDate
		End Get
		Set(ByVal Value As Object)
			mvarCanDate = Value
		End Set
	End Property

	''' <summary>
	''' Same Integer-over-Double narrowing as AmdCharges: the setter widens exactly, while the
	''' getter rounds half to even, so 7.5 reads back as 8.
	''' </summary>
	Public Property CanCharges() As Integer
		Get
			CanCharges = mvarCanCharges
		End Get
		Set(ByVal Value As Integer)
			mvarCanCharges = Value
		End Set
	End Property

	Public Property CanOperator() As Integer
		Get
			CanOperator = mvarCanOperator
		End Get
		Set(ByVal Value As Integer)
			mvarCanOperator = Value
		End Set
	End Property

	Public Property CanSupervisor() As Integer
		Get
			CanSupervisor = mvarCanSupervisor
		End Get
		Set(ByVal Value As Integer)
			mvarCanSupervisor = Value
		End Set
	End Property

	Public Property CanEntryDate() As Object
		Get
			CanEntryDate = mvarCanEntryDate
		End Get
		Set(ByVal Value As Object)
			mvarCanEntryDate = Value
		End Set
	End Property

	Public Property CanAuthoDate() As Object
		Get
			CanAuthoDate = mvarCanAuthoDate
		End Get
		Set(ByVal Value As Object)
			mvarCanAuthoDate = Value
		End Set
	End Property

	''' <summary>
	''' The property is Object but the field is String, so the setter runs CStr and stores text (12
	''' becomes "12"), and the getter returns that text boxed as Object.
	''' </summary>
	Public Property CanRemarks() As Object
		Get
			CanRemarks = mvarCanRemarks
		End Get
		Set(ByVal Value As Object)
			mvarCanRemarks = CStr(Value)
		End Set
	End Property

	''' <summary>
	''' Kept separate from RemAmount and never synced with it, so updating either leaves the other
	''' as it was.
	''' </summary>
	Public Property RemAmountOrg() As Double
		Get
			RemAmountOrg = mvarRemAmountOrg
		End Get
		Set(ByVal Value As Double)
			mvarRemAmountOrg = Value
		End Set
	End Property

	''' <summary>
	''' The applicant, bank and rule fields are free text saved exactly as given, with no length
	''' limit applied here.
	''' </summary>
	Public Property ApplicableRules() As String
		Get
			ApplicableRules = mvarApplicableRules
		End Get
		Set(ByVal Value As String)
			mvarApplicableRules = Value
		End Set
	End Property

	Public Property ApplName() As String
		Get
			ApplName = mvarApplName
		End Get
		Set(ByVal Value As String)
			mvarApplName = Value
		End Set
	End Property

	Public Property ApplAddress() As String
		Get
			ApplAddress = mvarApplAddress
		End Get
		Set(ByVal Value As String)
			mvarApplAddress = Value
		End Set
	End Property

	Public Property ApplBank() As String
		Get
			ApplBank = mvarApplBank
		End Get
		Set(ByVal Value As String)
			mvarApplBank = Value
		End Set
	End Property

	Public Property ReimbursingBank() As String
		Get
			ReimbursingBank = mvarReimbursingBank
		End Get
		Set(ByVal Value As String)
			mvarReimbursingBank = Value
		End Set
	End Property

	Public Property AvailableBy() As String
		Get
			AvailableBy = mvarAvailableBy
		End Get
		Set(ByVal Value As String)
			mvarAvailableBy = Value
		End Set
	End Property

	Public Property ConfirmationInstruction() As String
		Get
			ConfirmationInstruction = mvarConfirmationInstruction
		End Get
		Set(ByVal Value As String)
			mvarConfirmationInstruction = Value
		End Set
	End Property

	''' <summary>
	''' CommChargesNo is Short while CommChargeCode is String; the two are stored separately and not
	''' checked against each other.
	''' </summary>
	Public Property CommChargesNo() As Short
		Get
			CommChargesNo = mvarCommChargesNo
		End Get
		Set(ByVal Value As Short)
			mvarCommChargesNo = Value
		End Set
	End Property

	Public Property CommChargeCode() As String
		Get
			CommChargeCode = mvarCommChargeCode
		End Get
		Set(ByVal Value As String)
			mvarCommChargeCode = Value
		End Set
	End Property

''' <summary>
''' Limit values are stored apart from the amount fields, so AVAILABLELIMIT is not reduced when
''' Amount changes.
''' </summary>
Public Property LimitType() As Integer
    Get
        LimitType = mvarLimitType
    End Get
    Set(ByVal Value As Integer)
        mvarLimitType = Value
    End Set
End Property

Public Property FreezAuto() As Integer
    Get
        FreezAuto = mvarFreezAuto
    End Get
    Set(ByVal Value As Integer)
        mvarFreezAuto = Value
    End Set
End Property

Public Property LimitAc() As Double
    Get
        LimitAc = mvarLimitAc
    End Get
    Set(ByVal Value As Double)
        mvarLimitAc = Value
    End Set
End Property

Public Property LIMITNO() As Double
    Get
        LIMITNO = mvarLIMITNO
    End Get
    Set(ByVal Value As Double)
        mvarLIMITNO = Value
    End Set
End Property

''' <summary>
''' AVAILABLELIMIT is only what the caller last assigned; it is not worked out from LIMITNO, LimitAc
''' or any amount.
''' </summary>
Public Property AVAILABLELIMIT() As Double
    Get
        AVAILABLELIMIT = mvarAVAILABLELIMIT
    End Get
    Set(ByVal Value As Double)
        mvarAVAILABLELIMIT = Value
    End Set
End Property

	''' <summary>
	''' DepositNo is Short and subject to the same -32,768 to 32,767 range and runtime overflow as
	''' CommChargesNo.
	''' </summary>
	Public Property DepositNo() As Short
		Get
			DepositNo = mvarDepositNo
		End Get
		Set(ByVal Value As Short)
			mvarDepositNo = Value
		End Set
	End Property

	Public Property FDAcno() As Double
		Get
			' Copying into a local first has no effect on the result; the getter returns the
			' stored Double unchanged.
			Dim accountNo As Double = mvarFDAcno
			FDAcno = accountNo
		End Get
		Set(ByVal Value As Double)
			mvarFDAcno = Value
		End Set
	End Property

	''' <summary>
	''' The bill landing date, period and due date are stored independently.
	''' </summary>
	Public Property BillLandingDate() As Date
		Get
			BillLandingDate = mvarBillLandingDate
		End Get
		Set(ByVal Value As Date)
			mvarBillLandingDate = Value
		End Set
	End Property


	''' <summary>
	''' The period is not applied to BillLandingDate; setting it to 30 leaves BillLandingDueDate
	''' exactly as it was.
	''' </summary>
	Public Property BillLandingPeriod() As Short
		Get
			BillLandingPeriod = mvarBillLandingPeriod
		End Get
		Set(ByVal Value As Short)
			mvarBillLandingPeriod = Value
		End Set
	End Property

	''' <summary>
	''' The due date is never computed here, so it keeps Date.MinValue until a caller assigns it.
	''' </summary>
	Public Property BillLandingDueDate() As Date
		Get
			BillLandingDueDate = mvarBillLandingDueDate
		End Get
		Set(ByVal Value As Date)
			mvarBillLandingDueDate = Value
		End Set
	End Property

	''' <summary>
	''' DocumentRecDate is a Date like the bill landing dates, so when unset it reads as
	''' Date.MinValue, not Nothing.
	''' </summary>
	Public Property DocumentRecDate() As Date
		Get
			DocumentRecDate = mvarDocumentRecDate
		End Get
		Set(ByVal Value As Date)
			mvarDocumentRecDate = Value
		End Set
	End Property

End Class
