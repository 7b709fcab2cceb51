' Holds the data of one standing instruction as fields behind properties, with no logic beyond
' storing and returning values. Each read-write property copies its argument into a private field
' on Set and returns that field on Get, so there is no validation and no required order of calls.
' The name and description properties are read-only but are backed by public fields, so they get
' their values only when those fields are written directly. Beside the values, the class keeps a
' DataTable and a DataRow as working storage, an event for notifications, and Decimal fields for
' cross-currency amounts.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports iCBSData.ClsMain.enumConnectionType
Imports iCBSData.ClsMain
Imports Solroza.Banking.CBS.Enums
Imports Microsoft.VisualBasic.Compatibility
Imports System.Math
Imports System.Net.Mail


Partial Public Class bStandingInstruction
	Inherits BusinessCommon

	''' <summary>
	''' Being Const, this dotted name is fixed at compile time and is the same for every instance of
	''' the class.
	''' </summary>
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bStandingInstruction"
	''' <summary>
	''' BranchCode and Code are stored as Integer with no range check, so zero, negative or
	''' duplicate codes are kept exactly as passed.
	''' </summary>
	Private mvarBranchCode As Integer 'local copy
	Private mvarCode As Integer 'local copy
	''' <summary>
	''' SIdate, ExpiryDate, NextMaturityDate and LastExecutedOn are typed Object rather than Date,
	''' so they can hold Nothing, a Date, a string or a database null. Under Option Strict Off, any
	''' conversion to Date happens later at the point of use, and an unconvertible value fails
	''' there, not when it is stored.
	''' </summary>
	Private mvarSIdate As Object 'local copy
	Private mvarExpiryDate As Object 'local copy
	Private mvarCreditTO As Short 'local copy
	''' <summary>
	''' Account numbers are held as Double, so whole numbers stay exact only up to 2^53
	''' (9,007,199,254,740,992). Beyond that, neighbouring numbers can share one stored value.
	''' </summary>
	Private mvarCreditAcno As Double 'local copy
	Private mvarDepositNumber As Short 'local copy
	Private mvarNextMaturityDate As Object 'local copy
	Private mvarLockerAlpha As String 'local copy
	Private mvarLockerNumber As Integer 'local copy
	Private mvarDebitAcno As Double 'local copy
	Private mvarFixedVariable As Short 'local copy
	Private mvarGracePeriod As Short 'local copy
	Private mvarPeriod As Integer 'local copy
	Private mvarTrnType As Short 'local copy
	''' <summary>
	''' Money amounts use Decimal, so 0.1 + 0.2 comes out exactly 0.3, which Double does not give.
	''' Each amount starts at 0 until it is set.
	''' </summary>
	Private mvarAmount As Decimal 'local copy
	Private mvarMinBalance As Decimal 'local copy
	Private mvarMultipleOf As Decimal 'local copy
	Private mvarCommission As Decimal 'local copy
	Private mvarTTcharges As Decimal 'local copy
	Private mvarExchange As Decimal 'local copy
	Private mvarPostage As Decimal 'local copy
	Private mvarSICharges As Decimal 'local copy
	''' <summary>
	''' String fields start as Nothing, not as an empty string, until a value is assigned, so
	''' callers that read them before setting them get Nothing back.
	''' </summary>
	Private mvarCreditParticulars As String 'local copy
	Private mvarDebitParticulars As String 'local copy
	Private mvarRemarks As String 'local copy
	Private mvarIndicator As Short 'local copy
	Private mvarRemBranchCode As Integer 'local copy
	Private mvarFavouring As String 'local copy
	Private mvarLastExecutedOn As Object 'local copy
	Private mvarDDCommPattern As Short 'local copy
	Private mvarDDCommSubPattern As Short 'local copy
	Private mvarDDExchPattern As Short 'local copy
	Private mvarDDExchSubPattern As Short 'local copy
	Private mvarSIChargesCode As Integer 'local copy
	Private mvarSIChargesSubCode As Integer 'local copy
	Private mvarSIPostageCode As Integer 'local copy
	Private mvarSIPostageSubCode As Integer 'local copy
	Private mvarOperator As Integer 'local copy
	Private mvarSupervisor As Integer 'local copy
	Private mvarAuthorised As Short 'local copy
	Private blnPass As Boolean 'local variable(s) to hold property value(s)
	Private blnReject As Boolean 'local variable(s) to hold property value(s)
	''' <summary>
	''' ErrorStr is a public field with no property, so any caller can read or overwrite it
	''' directly.
	''' </summary>
	Public ErrorStr As String
	''' <summary>
	''' These eight public fields back the read-only properties CrAcName, DrAcName, RemBrName,
	''' TrnTypeDesc, DDCommDesc, DDExchDesc, SIChgDesc and SIPostageDesc. Those properties have no
	''' setter, so writing these fields is the only way to give them a value.
	''' </summary>
	Public mvarCrAcName As String
	Public mvarDrAcName As String
	Public mvarRemBrName As String
	Public mvarTrnTypeDesc As String
	Public mvarDDCommDesc As String
	Public mvarDDExchDesc As String
	Public mvarSIChgDesc As String
	Public mvarSIPostageDesc As String
	''' <summary>
	''' mvarSIPriority is public and also backs the SIPriority property, so a write through either
	''' one changes the same Short value.
	''' </summary>
	Public mvarSIPriority As Short
	''' <summary>
	''' The currency and alpha values of the debit and credit accounts are plain public fields with
	''' no property wrapper, so they can be read and written freely.
	''' </summary>
	Public DrAcCurrency As String
	Public CrAcCurrency As String
	Public DrAcAlpha As String
	Public CrAcAlpha As String

	Private strEventMsg As String

	''' <summary>
	''' Handlers attached to this event must match the signature of
	''' StandingInstructionsEventEventHandler. Raising the event when no handler is attached does
	''' nothing.
	''' </summary>
	Public Event StandingInstructionsEvent As StandingInstructionsEventEventHandler

	''' <summary>
	''' rsMain and dr are instance fields, so a table or row held here lasts as long as the object
	''' and is shared by every method that uses it, rather than being created per call.
	''' </summary>
	Private rsMain As DataTable
	Private dr As DataRow
	'Variables for Form Properties
	Private mvarSTCommissionVoucherInfo As String
	Private mvarSTExchangeVoucherInfo As String
	Private mvarSTPostageVoucherInfo As String
	Private mvarSTSIChargesVoucherInfo As String
	''' <summary>
	''' The SysCalc amounts are held apart from Commission, Exchange, Postage and SIcharges, and no
	''' accessor copies one into the other. Both figures can therefore differ, for example
	''' Commission 50 alongside SysCalcCommission 45.
	''' </summary>
	Private mvarSysCalcCommission As Decimal
	Private mvarSysCalcExchange As Decimal
	Private mvarSysCalcPostage As Decimal
	Private mvarSysCalcSICharges As Decimal
	''' <summary>
	''' CrossMarking, IsForConstituentBank and the other Short fields take any value from -32768 to
	''' 32767. Nothing here limits them to 0 and 1.
	''' </summary>
	Private mvarCrossMarking As Short
	Private mvarIsForConstituentBank As Short
	Private mvarRemConstituentBankCode As Integer
	Private mvarRemConstituentBranchCode As Integer
	Private mvarCreationCharges As Decimal
	Private mvarCreationChgCode As Integer
	Private mvarSTCreatChgVoucherInfo As String
	Private mvarUnExecutionChg As Decimal
	Private mvarunExecChgCode As Integer
	Private mvarSTUnExecChgVoucherInfo As String
	Private mvarECSRefAuto As Integer
	''' <summary>
	''' mvarOverdueOnly is a Short, but its property OverdueOnly is typed Integer, so the setter
	''' narrows the value on assignment.
	''' </summary>
	Private mvarOverdueOnly As Short
	Private mvarIsFromIB As Short
	''' <summary>
	''' Every property below follows the same pattern. The getter returns its value by assigning to
	''' the property's own name, and the setter stores Value unchanged.
	''' </summary>
	Public Property BranchCode() As Integer
		Get
			BranchCode = mvarBranchCode
		End Get
		Set(ByVal Value As Integer)
			mvarBranchCode = Value
		End Set
	End Property

	Public Property Code() As Integer
		Get
			Code = mvarCode
		End Get
		Set(ByVal Value As Integer)
			mvarCode = Value
		End Set
	End Property

	''' <summary>
	''' For an Object value, the setter keeps whatever it is given, whether a boxed Date, a string
	''' or Nothing, with no conversion.
	''' </summary>
	Public Property SIdate() As Object
		Get
			SIdate = mvarSIdate
		End Get
		Set(ByVal Value As Object)
			mvarSIdate = Value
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

	Public Property CreditTO() As Short
		Get
			CreditTO = mvarCreditTO
		End Get
		Set(ByVal Value As Short)
			mvarCreditTO = Value
		End Set
	End Property

	''' <summary>
	''' Setting CreditAcno to a fractional number, such as 12.5, keeps the fraction, because Double
	''' does not round to a whole account number.
	''' </summary>
	Public Property CreditAcno() As Double
		Get
			CreditAcno = mvarCreditAcno
		End Get
		Set(ByVal Value As Double)
			mvarCreditAcno = Value
		End Set
	End Property

	Public Property NextMaturityDate() As Object
		Get
			NextMaturityDate = mvarNextMaturityDate
		End Get
		Set(ByVal Value As Object)
			mvarNextMaturityDate = Value
		End Set
	End Property

	Public Property LockerAlpha() As String
		Get
			LockerAlpha = mvarLockerAlpha
		End Get
		Set(ByVal Value As String)
			mvarLockerAlpha = Value
		End Set
	End Property

	Public Property LockerNumber() As Integer
		Get
			LockerNumber = mvarLockerNumber
		End Get
		Set(ByVal Value As Integer)
			mvarLockerNumber = Value
		End Set
	End Property

	Public Property DebitAcno() As Double
		Get
			DebitAcno = mvarDebitAcno
		End Get
		Set(ByVal Value As Double)
			mvarDebitAcno = Value
		End Set
	End Property

	Public Property FixedVariable() As Short
		Get
			FixedVariable = mvarFixedVariable
		End Get
		Set(ByVal Value As Short)
			mvarFixedVariable = Value
		End Set
	End Property

	Public Property GracePeriod() As Short
		Get
			GracePeriod = mvarGracePeriod
		End Get
		Set(ByVal Value As Short)
			mvarGracePeriod = Value
		End Set
	End Property

	Public Property Period() As Integer
		Get
			Period = mvarPeriod
		End Get
		Set(ByVal Value As Integer)
			mvarPeriod = Value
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
	''' Amount, Minbalance and MultipleOf are stored independently. No setter checks one against
	''' another, so a MultipleOf of 0 or an Amount below Minbalance is accepted.
	''' </summary>
	Public Property Amount() As Decimal
		Get
			Amount = mvarAmount
		End Get
		Set(ByVal Value As Decimal)
			mvarAmount = Value
		End Set
	End Property

	Public Property Minbalance() As Decimal
		Get
			Minbalance = mvarMinBalance
		End Get
		Set(ByVal Value As Decimal)
			mvarMinBalance = Value
		End Set
	End Property

	Public Property MultipleOf() As Decimal
		Get
			MultipleOf = mvarMultipleOf
		End Get
		Set(ByVal Value As Decimal)
			mvarMultipleOf = Value
		End Set
	End Property

	''' <summary>
	''' Commission, TTcharges, Exchange, Postage and SIcharges each keep the value last assigned,
	''' and no running total is kept across them.
	''' </summary>
	Public Property Commission() As Decimal
		Get
			Commission = mvarCommission
		End Get
		Set(ByVal Value As Decimal)
			mvarCommission = Value
		End Set
	End Property

	Public Property TTcharges() As Decimal
		Get
			TTcharges = mvarTTcharges
		End Get
		Set(ByVal Value As Decimal)
			mvarTTcharges = Value
		End Set
	End Property

	Public Property Exchange() As Decimal
		Get
			Exchange = mvarExchange
		End Get
		Set(ByVal Value As Decimal)
			mvarExchange = Value
		End Set
	End Property

	Public Property Postage() As Decimal
		Get
			Postage = mvarPostage
		End Get
		Set(ByVal Value As Decimal)
			mvarPostage = Value
		End Set
	End Property

	Public Property SIcharges() As Decimal
		Get
			SIcharges = mvarSICharges
		End Get
		Set(ByVal Value As Decimal)
			mvarSICharges = Value
		End Set
	End Property

	Public Property CreditParticulars() As String
		Get
			CreditParticulars = mvarCreditParticulars
		End Get
		Set(ByVal Value As String)
			mvarCreditParticulars = Value
		End Set
	End Property

	Public Property DebitParticulars() As String
		Get
			DebitParticulars = mvarDebitParticulars
		End Get
		Set(ByVal Value As String)
			mvarDebitParticulars = Value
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

	Public Property Indicator() As Short
		Get
			Indicator = mvarIndicator
		End Get
		Set(ByVal Value As Short)
			mvarIndicator = Value
		End Set
	End Property

	Public Property RemBranchCode() As Integer
		Get
			RemBranchCode = mvarRemBranchCode
		End Get
		Set(ByVal Value As Integer)
			mvarRemBranchCode = Value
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

	Public Property LastExecutedOn() As Object
		Get
			LastExecutedOn = mvarLastExecutedOn
		End Get
		Set(ByVal Value As Object)
			mvarLastExecutedOn = Value
		End Set
	End Property

	''' <summary>
	''' The pattern and sub-pattern pairs are separate Short fields. Setting one never resets or
	''' checks the other.
	''' </summary>
	Public Property DDCommPattern() As Short
		Get
			DDCommPattern = mvarDDCommPattern
		End Get
		Set(ByVal Value As Short)
			mvarDDCommPattern = Value
		End Set
	End Property

	Public Property DDCommSubPattern() As Short
		Get
			DDCommSubPattern = mvarDDCommSubPattern
		End Get
		Set(ByVal Value As Short)
			mvarDDCommSubPattern = Value
		End Set
	End Property

	Public Property DDExchPattern() As Short
		Get
			DDExchPattern = mvarDDExchPattern
		End Get
		Set(ByVal Value As Short)
			mvarDDExchPattern = Value
		End Set
	End Property

	Public Property DDExchSubPattern() As Short
		Get
			DDExchSubPattern = mvarDDExchSubPattern
		End Get
		Set(ByVal Value As Short)
			mvarDDExchSubPattern = Value
		End Set
	End Property

	Public Property SIChargesCode() As Integer
		Get
			SIChargesCode = mvarSIChargesCode
		End Get
		Set(ByVal Value As Integer)
			mvarSIChargesCode = Value
		End Set
	End Property

	Public Property SIChargesSubCode() As Integer
		Get
			SIChargesSubCode = mvarSIChargesSubCode
		End Get
		Set(ByVal Value As Integer)
			mvarSIChargesSubCode = Value
		End Set
	End Property

	Public Property SIPostageCode() As Integer
		Get
			SIPostageCode = mvarSIPostageCode
		End Get
		Set(ByVal Value As Integer)
			mvarSIPostageCode = Value
		End Set
	End Property

	Public Property SIPostageSubCode() As Integer
		Get
			SIPostageSubCode = mvarSIPostageSubCode
		End Get
		Set(ByVal Value As Integer)
			mvarSIPostageSubCode = Value
		End Set
	End Property

	''' <summary>
	''' The property takes the name Operator_Renamed because Operator is a reserved word in Visual
	''' Basic and cannot be used unbracketed as a member name. It reads and writes mvarOperator.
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

	''' <summary>
	''' SysCalcCommission keeps its own value. Changing Commission does not change it, and the
	''' reverse holds too.
	''' </summary>
	Public Property SysCalcCommission() As Decimal
		Get
			SysCalcCommission = mvarSysCalcCommission
		End Get
		Set(ByVal Value As Decimal)
			mvarSysCalcCommission = Value
		End Set
	End Property
	Public Property SysCalcExchange() As Decimal
		Get
			SysCalcExchange = mvarSysCalcExchange
		End Get
		Set(ByVal Value As Decimal)
			mvarSysCalcExchange = Value
		End Set
	End Property
	Public Property SysCalcPostage() As Decimal
		Get
			SysCalcPostage = mvarSysCalcPostage
		End Get
		Set(ByVal Value As Decimal)
			mvarSysCalcPostage = Value
		End Set
	End Property
	Public Property SysCalcSICharges() As Decimal
		Get
			SysCalcSICharges = mvarSysCalcSICharges
		End Get
		Set(ByVal Value As Decimal)
			mvarSysCalcSICharges = Value
		End Set
	End Property 'SysCalcSICharges

	''' <summary>
	''' Authorised is a Short rather than a Boolean, so values other than 0 and -1 can be stored and
	''' returned unchanged.
	''' </summary>
	Public Property Authorised() As Short
		Get
			Authorised = mvarAuthorised
		End Get
		Set(ByVal Value As Short)
			mvarAuthorised = Value
		End Set
	End Property

	''' <summary>
	''' No setter exists, so this property always returns mvarCrAcName as last written to that
	''' public field, or Nothing if it was never written.
	''' </summary>
	Public ReadOnly Property CrAcName() As String
		Get
			CrAcName = mvarCrAcName
		End Get
	End Property

	Public ReadOnly Property DrAcName() As String
		Get
			DrAcName = mvarDrAcName
		End Get
	End Property

	Public ReadOnly Property RemBrName() As String
		Get
			RemBrName = mvarRemBrName
		End Get
	End Property

	Public ReadOnly Property TrnTypeDesc() As String
		Get
			TrnTypeDesc = mvarTrnTypeDesc
		End Get
	End Property

	Public ReadOnly Property DDCommDesc() As String
		Get
			DDCommDesc = mvarDDCommDesc
		End Get
	End Property

	Public ReadOnly Property DDExchDesc() As String
		Get
			DDExchDesc = mvarDDExchDesc
		End Get
	End Property

	Public ReadOnly Property SIChgDesc() As String
		Get
			SIChgDesc = mvarSIChgDesc
		End Get
	End Property

	Public ReadOnly Property SIPostageDesc() As String
		Get
			SIPostageDesc = mvarSIPostageDesc
		End Get
	End Property

	Public Property DepositNumber() As Short
		Get
			DepositNumber = mvarDepositNumber
		End Get
		Set(ByVal Value As Short)
			mvarDepositNumber = Value
		End Set
	End Property

	''' <summary>
	''' SIPriority exposes the public field mvarSIPriority, so its value can also change without
	''' passing through this setter.
	''' </summary>
	Public Property SIPriority() As Short
		Get
			SIPriority = mvarSIPriority
		End Get
		Set(ByVal Value As Short)
			mvarSIPriority = Value
		End Set
	End Property

	'Property for StandingInstruction Form
	Public Property STCommissionVoucherInfo() As String
		Get
			STCommissionVoucherInfo = mvarSTCommissionVoucherInfo
		End Get
		Set(ByVal Value As String)
			mvarSTCommissionVoucherInfo = Value
		End Set
	End Property

	Public Property STExchangeVoucherInfo() As String
		Get
			STExchangeVoucherInfo = mvarSTExchangeVoucherInfo
		End Get
		Set(ByVal Value As String)
			mvarSTExchangeVoucherInfo = Value
		End Set
	End Property

	Public Property STPostageVoucherInfo() As String
		Get
			STPostageVoucherInfo = mvarSTPostageVoucherInfo
		End Get
		Set(ByVal Value As String)
			mvarSTPostageVoucherInfo = Value
		End Set
	End Property

	Public Property STSIChargesVoucherInfo() As String
		Get
			STSIChargesVoucherInfo = mvarSTSIChargesVoucherInfo
		End Get
		Set(ByVal Value As String)
			mvarSTSIChargesVoucherInfo = Value
		End Set
	End Property

	Public Property CrossMarking() As Short
		Get
			CrossMarking = mvarCrossMarking
		End Get
		Set(ByVal Value As Short)
			mvarCrossMarking = Value
		End Set
	End Property

	Public Property IsForConstituentBank() As Short
		Get
			IsForConstituentBank = mvarIsForConstituentBank
		End Get
		Set(ByVal Value As Short)
			mvarIsForConstituentBank = Value
		End Set
	End Property

	Public Property RemConstituentBankCode() As Integer
		Get
			RemConstituentBankCode = mvarRemConstituentBankCode
		End Get
		Set(ByVal Value As Integer)
			mvarRemConstituentBankCode = Value
		End Set
	End Property

	Public Property RemConstituentBranchCode() As Integer
		Get
			RemConstituentBranchCode = mvarRemConstituentBranchCode
		End Get
		Set(ByVal Value As Integer)
			mvarRemConstituentBranchCode = Value
		End Set
	End Property

	''' <summary>
	''' CreationCharges and CreationChgCode are stored separately. A nonzero charge with code 0 is
	''' accepted as is.
	''' </summary>
	Public Property CreationCharges() As Decimal
		Get
			CreationCharges = mvarCreationCharges
		End Get
		Set(ByVal Value As Decimal)
			mvarCreationCharges = Value
		End Set
	End Property

	Public Property CreationChgCode() As Integer
		Get
			CreationChgCode = mvarCreationChgCode
		End Get
		Set(ByVal Value As Integer)
			mvarCreationChgCode = Value
		End Set
	End Property

	Public Property STCreatChgVoucherInfo() As String
		Get
			STCreatChgVoucherInfo = mvarSTCreatChgVoucherInfo
		End Get
		Set(ByVal Value As String)
			mvarSTCreatChgVoucherInfo = Value
		End Set
	End Property

	''' <summary>
	''' UnExecutionChg and unExecChgCode are likewise independent fields with no check that they are
	''' set together.
	''' </summary>
	Public Property UnExecutionChg() As Decimal
		Get
			UnExecutionChg = mvarUnExecutionChg
		End Get
		Set(ByVal Value As Decimal)
			mvarUnExecutionChg = Value
		End Set
	End Property

	Public Property unExecChgCode() As Integer
		Get
			unExecChgCode = mvarunExecChgCode
		End Get
		Set(ByVal Value As Integer)
			mvarunExecChgCode = Value
		End Set
	End Property

	''' <summary>
	''' ECSRefAuto is a plain Integer store, and no number is generated or incremented here.
	''' </summary>
	Public Property ECSRefAuto() As Integer
		Get
			ECSRefAuto = mvarECSRefAuto
		End Get
		Set(ByVal Value As Integer)
			mvarECSRefAuto = Value
		End Set
	End Property

	Public Property STUnExecChgVoucherInfo() As String
		Get
			STUnExecChgVoucherInfo = mvarSTUnExecChgVoucherInfo
		End Get
		Set(ByVal Value As String)
			mvarSTUnExecChgVoucherInfo = Value
		End Set
	End Property

	''' <summary>
	''' The Integer value passed in is narrowed to Short. For example, 1 stores 1, but 40000 is
	''' outside -32768 to 32767 and throws an OverflowException during the assignment. On read, the
	''' Short widens back to Integer without loss.
	''' </summary>
	Public Property OverdueOnly() As Integer
		Get
			OverdueOnly = mvarOverdueOnly
		End Get
		Set(ByVal Value As Integer)
			mvarOverdueOnly = Value
		End Set
	End Property
	''' <summary>
	''' IsFromIB is a Short flag stored and returned as given, with no check of its value.
	''' </summary>
	Public Property IsFromIB() As Short
		Get
			IsFromIB = mvarIsFromIB
		End Get
		Set(ByVal Value As Short)
			mvarIsFromIB = Value
		End Set
	End Property

	'For Cross-Currency Concept
	Dim vsCharges3 As Decimal
	''' <summary>
	''' A Dim at class level declares Private instance fields, so these cross-currency amounts are
	''' per object and start at 0 for each new instance.
	''' </summary>
	Dim vsInterest3 As Decimal
	Dim vsPenal3 As Decimal
	Dim vsPrincipal3 As Decimal
	Dim vsReceivableNPAInt As Decimal
End Class
