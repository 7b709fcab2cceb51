' Holds one receive record as a set of properties, each backed by a private mvar field, along with
' an OperationType selector and a few public fields. FillProperties is the only loading path
' shown. It reads the first row of the rsMain table column by column and writes each value through
' the matching property, turning database nulls into 0, an empty string or DBNull depending on the
' field. rsMain must already hold at least one row containing every column it names before
' FillProperties runs. Option Strict Off is what lets the Object results of IIf and DataRow.Item
' be assigned to typed properties by implicit conversion.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Imports System
Imports Solroza.Banking.CBS.CBSData.eCBS


Partial Public Class bOCCOBCReceive
	Inherits BusinessCommon



	''' <summary>
	''' Passed to LANVOVEXError so errors raised in this class carry the module name.
	''' </summary>
	Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bOCCOBCReceive" 

       'local variable to hold property value(s)

       Private mvarOCCReceivetransactionCode As Integer
       ''' <summary>
       ''' These backing fields map one to one onto the public properties below. FillProperties
       ''' writes them only through those properties, so any conversion a property performs, such as
       ''' the one in SendingBranchCode, also applies when loading.
       ''' </summary>
       Private mvarBatchNo As Integer
       Private mvarReceiveBy As Short
       ''' <summary>
       ''' Dates are held as Object rather than Date so that a database null can be kept as
       ''' DBNull.Value. AdviceDate, ChequeDate and realisedate work the same way, so callers must
       ''' test for DBNull before converting any of them to a date.
       ''' </summary>
       Private mvarReceiveDate As Object
       Private mvarBaseType As Integer
       Private mvarBranchCode As Integer
       Private mvarBillType As Integer
       Private mvarNumber As Integer
       Private mvarYear As Short
       Private mvaroccamount As Decimal
       Private mvarCommission As Decimal
       Private mvarPostage As Decimal
       Private mvarExchange As Decimal
       Private mvarRebate As Decimal
       Private mvarODInterest As Decimal
       Private mvarCreditAmount As Decimal
       Private mvarreturned As Short
       Private mvarReturnCode As Integer
       ''' <summary>
       ''' Stored as an Integer even though the SendingBranchCode property exposes it as a String;
       ''' the property converts in both directions.
       ''' </summary>
       Private mvarSendingBranchCode As Integer
       Private mvarSendingBranchName As String
       ''' <summary>
       ''' Long rather than Integer, so ScheduleNumber values outside the 32-bit range still fit.
       ''' </summary>
       Private mvarschedulenumber As Long
       Private mvarScheduleType As String
       Private mvarSubTrnCode As String
       Private mvarAdviceDate As Object
       ''' <summary>
       ''' Held as a Double, which keeps whole numbers exact only up to 2^53, about 9.0e15.
       ''' </summary>
       Private mvarGLAccount As Double
       Private mvarReceiveAmount As Decimal
       Private mvarClgBankCode As Integer
       Private mvarClgBranchCode As Integer
       Private mvarClearingtype As String
       Private mvarChequeNumber As Integer
       Private mvarChequeDate As Object
       Private mvarParticulars As String
       Private mvarOperator As Integer
       Private mvarSupervisor As Integer
       Private mvarrealised As Short
       Private mvarrealisedate As Object
       Private mvarreceiveauthorised As Short
       Private mvarReturnCharges As Decimal
       Private mvarEntryNode As Integer
       Private mvarChequeReference As String
       Private mvarisCanceled As Short
       Private mvarStatus As Short
       Private mvarBankCode As Integer
       Private mvarReturnPostage As Decimal

       Private Const vcStatusEntry As Short = 0
       Private Const vcStatusAuthorised As Short = 1
       Private Const vcStatusRealized As Short = 2
       Private Const vcStatusCancel As Short = 9
       Private mvarOCCGlAccount As Boolean
       ''' <summary>
       ''' Backs OperationType. The setter does no validation, so any value of the enum type is
       ''' stored, including an Integer cast to it that matches no named member.
       ''' </summary>
       Private mvarOperationType As Enums.EnumClass.OCCOBCReceiveOperations

       Public Property OperationType() As Enums.EnumClass.OCCOBCReceiveOperations
           Get
               OperationType = mvarOperationType
           End Get
           Set(ByVal Value As Enums.EnumClass.OCCOBCReceiveOperations)
               mvarOperationType = Value
           End Set
       End Property
	'String normally used as return parameter
	'that can be used to get error desc on error
	Public ErrorStr As String
	
	
	'recordset for internal use
	Private rsMain As DataTable
	Private dr As DataRow
	
	Private Const vcYesFlag As Byte = 1
	
	Private Const vcMAXALLOWEDBACKDAYS As Short = 180
	
	Public ScrollID As Integer
	Public mOrgBranchCode As Integer

       Public Property OCCReceivetransactionCode() As Integer
           Get
               OCCReceivetransactionCode = mvarOCCReceivetransactionCode
           End Get
           Set(ByVal value As Integer)
               mvarOCCReceivetransactionCode = value
           End Set
       End Property

       Public Property BatchNo() As Integer
           Get
               BatchNo = mvarBatchNo
           End Get
           Set(ByVal value As Integer)
               mvarBatchNo = value
           End Set
       End Property

       Public Property ReceiveBy() As Short
           Get
               ReceiveBy = mvarReceiveBy
           End Get
           Set(ByVal value As Short)
               mvarReceiveBy = value
           End Set
       End Property


       Public Property ReceiveDate() As Object
           Get
               ReceiveDate = mvarReceiveDate
           End Get
           Set(ByVal value As Object)
               mvarReceiveDate = value
           End Set
       End Property

       Public Property BaseType() As Integer
           Get
               BaseType = mvarBaseType
           End Get
           Set(ByVal value As Integer)
               mvarBaseType = value
           End Set
       End Property


       Public Property BranchCode() As Integer
           Get
               BranchCode = mvarBranchCode
           End Get
           Set(ByVal value As Integer)
               mvarBranchCode = value
           End Set
       End Property

       Public Property BillType() As Integer
           Get
               BillType = mvarBillType
           End Get
           Set(ByVal value As Integer)
               mvarBillType = value
           End Set
       End Property

       ''' <summary>
       ''' Filled from the OccObcNo column, not from a column named Number.
       ''' </summary>
       Public Property Number() As Integer
           Get
               Number = mvarNumber
           End Get
           Set(ByVal value As Integer)
               mvarNumber = value
           End Set
       End Property
       ''' <summary>
       ''' Backed by mvarYear and filled from the ReceiveYear column.
       ''' </summary>
       Public Property ReceiveYear() As Short
           Get
               ReceiveYear = mvarYear
           End Get
           Set(ByVal value As Short)
               mvarYear = value
           End Set
       End Property

       Public Property occamount() As Decimal
           Get
               occamount = mvaroccamount
           End Get
           Set(ByVal value As Decimal)
               mvaroccamount = value
           End Set
       End Property

       Public Property Commission() As Decimal
           Get
               Commission = mvarCommission
           End Get
           Set(ByVal value As Decimal)
               mvarCommission = value
           End Set
       End Property

       Public Property Postage() As Decimal
           Get
               Postage = mvarPostage
           End Get
           Set(ByVal value As Decimal)
               mvarPostage = value
           End Set
       End Property

       Public Property Exchange() As Decimal
           Get
               Exchange = mvarExchange
           End Get
           Set(ByVal value As Decimal)
               mvarExchange = value
           End Set
       End Property
       Public Property Rebate() As Decimal
           Get
               Rebate = mvarRebate
           End Get
           Set(ByVal value As Decimal)
               mvarRebate = value
           End Set
       End Property
       Public Property ODInterest() As Decimal
           Get
               ODInterest = mvarODInterest
           End Get
           Set(ByVal value As Decimal)
               mvarODInterest = value
           End Set
       End Property
       Public Property CreditAmount() As Decimal
           Get
               CreditAmount = mvarCreditAmount
           End Get
           Set(ByVal value As Decimal)
               mvarCreditAmount = value
           End Set
       End Property
       Public Property returned() As Short
           Get
               returned = mvarreturned
           End Get
           Set(ByVal value As Short)
               mvarreturned = value
           End Set
       End Property
       Public Property ReturnCode() As Integer
           Get
               ReturnCode = mvarReturnCode
           End Get
           Set(ByVal value As Integer)
               mvarReturnCode = value
           End Set
       End Property
       ''' <summary>
       ''' Converts between the String seen by callers and the Integer that is stored, so a round
       ''' trip normalises the text: setting "007" and reading it back gives "7".
       ''' </summary>
       Public Property SendingBranchCode() As String
           Get
               ' CStr of the stored Integer, so the null default of 0 comes back as "0" and never
               ' as an empty string.
               SendingBranchCode = CStr(mvarSendingBranchCode)
           End Get
           Set(ByVal value As String)
               ' CInt throws InvalidCastException for an empty or non-numeric string. It rounds
               ' fractions to the nearest even whole number, so "12.5" becomes 12 and "13.5"
               ' becomes 14.
               mvarSendingBranchCode = CInt(value)
           End Set
       End Property
       Public Property SendingBranchName() As String
           Get
               SendingBranchName = mvarSendingBranchName
           End Get
           Set(ByVal Value As String)
               mvarSendingBranchName = Value
           End Set
       End Property
       Public Property schedulenumber() As Long
           Get
               schedulenumber = mvarschedulenumber
           End Get
           Set(ByVal Value As Long)
               mvarschedulenumber = Value
           End Set
       End Property

       Public Property ScheduleType() As String
           Get
               ScheduleType = mvarScheduleType
           End Get
           Set(ByVal Value As String)
               mvarScheduleType = Value
           End Set
       End Property

       Public Property SubTrnCode() As String
           Get
               SubTrnCode = mvarSubTrnCode
           End Get
           Set(ByVal Value As String)
               mvarSubTrnCode = Value
           End Set
       End Property

       Public Property AdviceDate() As Object
           Get
               AdviceDate = mvarAdviceDate
           End Get
           Set(ByVal Value As Object)
               mvarAdviceDate = Value
           End Set
       End Property

       Public Property GLAccount() As Double
           Get
               GLAccount = mvarGLAccount
           End Get
           Set(ByVal Value As Double)
               mvarGLAccount = Value
           End Set
       End Property

       Public Property ReceiveAmount() As Decimal
           Get
               ReceiveAmount = mvarReceiveAmount
           End Get
           Set(ByVal value As Decimal)
               mvarReceiveAmount = value
           End Set
       End Property

       Public Property ClgBankCode() As Integer
           Get
               ClgBankCode = mvarClgBankCode
           End Get
           Set(ByVal Value As Integer)
               mvarClgBankCode = Value
           End Set
       End Property

       Public Property ClgBranchCode() As Integer
           Get
               ClgBranchCode = mvarClgBranchCode
           End Get
           Set(ByVal Value As Integer)
               mvarClgBranchCode = Value
           End Set
       End Property

       Public Property ClearingType() As String
           Get
               ClearingType = mvarClearingtype
           End Get
           Set(ByVal value As String)
               mvarClearingtype = value
           End Set
       End Property

       Public Property ChequeNumber() As Integer
           Get
               ChequeNumber = mvarChequeNumber
           End Get
           Set(ByVal value As Integer)
               mvarChequeNumber = value
           End Set
       End Property

       Public Property ChequeDate() As Object
           Get
               ChequeDate = mvarChequeDate
           End Get
           Set(ByVal value As Object)
               mvarChequeDate = value
           End Set
       End Property
       Public Property Particulars() As String
           Get
               Particulars = mvarParticulars
           End Get
           Set(ByVal value As String)
               mvarParticulars = value
           End Set
       End Property

       Public Property chequereference() As String
           Get
               chequereference = mvarChequeReference
           End Get
           Set(ByVal value As String)
               mvarChequeReference = value
           End Set
       End Property

       ''' <summary>
       ''' Filled from the Operator column in FillProperties; the property name differs from the
       ''' column name.
       ''' </summary>
       Public Property Operator_Renamed() As Integer
           Get
               Operator_Renamed = mvarOperator
           End Get
           Set(ByVal value As Integer)
               mvarOperator = value
           End Set
       End Property

       Public Property Supervisor() As Integer
           Get
               Supervisor = mvarSupervisor
           End Get
           Set(ByVal value As Integer)
               mvarSupervisor = value
           End Set
       End Property

       Public Property realised() As Short
           Get
               realised = mvarrealised
           End Get
           Set(ByVal value As Short)
               mvarrealised = value
           End Set
       End Property
       Public Property realisedate() As Object
           Get
               realisedate = mvarrealisedate
           End Get
           Set(ByVal Value As Object)
               mvarrealisedate = Value
           End Set
       End Property
       Public Property receiveauthorised() As Short
           Get
               receiveauthorised = mvarreceiveauthorised
           End Get
           Set(ByVal value As Short)
               mvarreceiveauthorised = value
           End Set
       End Property

       Public Property ReturnCharges() As Decimal
           Get
               ReturnCharges = mvarReturnCharges
           End Get
           Set(ByVal value As Decimal)
               mvarReturnCharges = value
           End Set
       End Property

       Public Property EntryNode() As Integer
           Get
               EntryNode = mvarEntryNode
           End Get
           Set(ByVal value As Integer)
               mvarEntryNode = value
           End Set
       End Property

       ''' <summary>
       ''' Kept as a Short flag read from the iscanceled column, separate from Status, so the two
       ''' can disagree.
       ''' </summary>
       Public Property IsCanceled() As Short
           Get
               IsCanceled = mvarisCanceled
           End Get
           Set(ByVal Value As Short)
               mvarisCanceled = Value
           End Set
       End Property


       Public Property Status() As Short
           Get
               Status = mvarStatus
           End Get
           Set(ByVal value As Short)
               mvarStatus = value
           End Set
       End Property

       Public Property BankCode() As Integer
           Get
               BankCode = mvarBankCode
           End Get
           Set(ByVal value As Integer)
               mvarBankCode = value
           End Set
       End Property

       Public Property ReturnPostage() As Decimal
           Get
               ReturnPostage = mvarReturnPostage
           End Get
           Set(ByVal value As Decimal)
               mvarReturnPostage = value
           End Set
       End Property


       Public Property OCCGLAccount() As Boolean
           Get
               OCCGLAccount = mvarOCCGlAccount
           End Get
           Set(ByVal value As Boolean)
               mvarOCCGlAccount = value
           End Set
       End Property
       ''' <summary>
       ''' Copies row 0 of rsMain into the properties. Only the first row is read, and any further
       ''' rows are ignored. Numeric and flag columns default to 0 and text columns default to an
       ''' empty string. Date columns default to DBNull.Value, so a caller can still tell a missing
       ''' date apart from a real one. Properties are assigned in the order listed, so a failure
       ''' partway through leaves the earlier properties holding new values and the later ones
       ''' holding whatever they held before.
       ''' </summary>
       Private Sub FillProperties()
           Const cFnName As String = "FillProperties"
           ' Any failure, including an empty rsMain (Rows(0) out of range) or a missing column
           ' name, lands in the Catch below.
           Try
               ' IIf evaluates both of its arguments, so Item is read even when the column is
               ' null. The Object result is then converted implicitly to the property's type. For
               ' example, a BatchNo of 15 stored as a decimal becomes the Integer 15, and a null
               ' becomes 0.
               BatchNo = IIf(IsDBNull(rsMain.Rows(0).Item("BatchNo")), 0, rsMain.Rows(0).Item("BatchNo"))
               ' ReceiveBy is set here, before the AdviceDate test further down, so that test sees
               ' this row's value and not an older one.
               ReceiveBy = IIf(IsDBNull(rsMain.Rows(0).Item("ReceiveBy")), 0, rsMain.Rows(0).Item("ReceiveBy"))
               ' The null branch stores DBNull.Value itself, so ReceiveDate holds either a date
               ' from the row or DBNull, never Nothing.
               ReceiveDate = IIf(IsDBNull(rsMain.Rows(0).Item("ReceiveDate")), System.DBNull.Value, rsMain.Rows(0).Item("ReceiveDate"))
               BaseType = IIf(IsDBNull(rsMain.Rows(0).Item("Basetype")), 0, rsMain.Rows(0).Item("Basetype"))
               BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
               BillType = IIf(IsDBNull(rsMain.Rows(0).Item("BillType")), 0, rsMain.Rows(0).Item("BillType"))
               ' Number is loaded from OccObcNo; this is the one place where that column is tied
               ' to the property.
               Number = IIf(IsDBNull(rsMain.Rows(0).Item("OccObcNo")), 0, rsMain.Rows(0).Item("OccObcNo"))
               ReceiveYear = IIf(IsDBNull(rsMain.Rows(0).Item("ReceiveYear")), 0, rsMain.Rows(0).Item("ReceiveYear"))
               ' Money columns fall back to 0, which converts to a Decimal zero, so a null amount
               ' cannot be told apart from a real zero once it is loaded.
               occamount = IIf(IsDBNull(rsMain.Rows(0).Item("OCCAmount")), 0, rsMain.Rows(0).Item("OCCAmount"))
               Commission = IIf(IsDBNull(rsMain.Rows(0).Item("Commission")), 0, rsMain.Rows(0).Item("Commission"))
               Postage = IIf(IsDBNull(rsMain.Rows(0).Item("Postage")), 0, rsMain.Rows(0).Item("Postage"))
               Exchange = IIf(IsDBNull(rsMain.Rows(0).Item("Exchange")), 0, rsMain.Rows(0).Item("Exchange"))
               Rebate = IIf(IsDBNull(rsMain.Rows(0).Item("Rebate")), 0, rsMain.Rows(0).Item("Rebate"))
               ODInterest = IIf(IsDBNull(rsMain.Rows(0).Item("ODInterest")), 0, rsMain.Rows(0).Item("ODInterest"))
               CreditAmount = IIf(IsDBNull(rsMain.Rows(0).Item("CreditAmount")), 0, rsMain.Rows(0).Item("CreditAmount"))
               returned = IIf(IsDBNull(rsMain.Rows(0).Item("Returned")), 0, rsMain.Rows(0).Item("Returned"))
               ReturnCode = IIf(IsDBNull(rsMain.Rows(0).Item("ReturnCode")), 0, rsMain.Rows(0).Item("ReturnCode"))
               ' A null column gives the Integer 0, which Option Strict Off turns into the String
               ' "0" for the property setter, which then stores CInt("0") = 0. A column value of
               ' 12 goes through "12" and is stored as 12.
               SendingBranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("SendingBranchCode")), 0, rsMain.Rows(0).Item("SendingBranchCode"))
               ' Null text columns become an empty string rather than Nothing, so string methods
               ' can be called on the result without a null check.
               SendingBranchName = IIf(IsDBNull(rsMain.Rows(0).Item("SendingBranchName")), "", rsMain.Rows(0).Item("SendingBranchName"))
               schedulenumber = IIf(IsDBNull(rsMain.Rows(0).Item("ScheduleNumber")), 0, rsMain.Rows(0).Item("ScheduleNumber"))
               ScheduleType = IIf(IsDBNull(rsMain.Rows(0).Item("ScheduleType")), "", rsMain.Rows(0).Item("ScheduleType"))
               SubTrnCode = IIf(IsDBNull(rsMain.Rows(0).Item("SubTrnCode")), "", rsMain.Rows(0).Item("SubTrnCode"))
               ' AdviceDate is read only when ReceiveBy is not 1. A null ReceiveBy was turned into
               ' 0 above, so that case also reads AdviceDate. When ReceiveBy is 1, the AdviceDate
               ' column is never touched, so it need not exist in rsMain. AdviceDate then keeps
               ' its earlier value, which on a new instance is Nothing rather than DBNull.
               If ReceiveBy <> 1 Then
                   ' Like the other dates, a null here is stored as DBNull.Value.
                   AdviceDate = IIf(IsDBNull(rsMain.Rows(0).Item("AdviceDate")), System.DBNull.Value, rsMain.Rows(0).Item("AdviceDate"))
               End If
               ' The value is widened to Double. A whole account number of 16 or more digits can
               ' be rounded at this step.
               GLAccount = IIf(IsDBNull(rsMain.Rows(0).Item("GLAccount")), 0, rsMain.Rows(0).Item("GLAccount"))
               ReceiveAmount = IIf(IsDBNull(rsMain.Rows(0).Item("ReceiveAmount")), 0, rsMain.Rows(0).Item("ReceiveAmount"))
               ClgBankCode = IIf(IsDBNull(rsMain.Rows(0).Item("ClgBankCode")), 0, rsMain.Rows(0).Item("ClgBankCode"))
               ClgBranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("ClgBranchCode")), 0, rsMain.Rows(0).Item("ClgBranchCode"))
               ClearingType = IIf(IsDBNull(rsMain.Rows(0).Item("ClearingType")), "", rsMain.Rows(0).Item("ClearingType"))
               ChequeNumber = IIf(IsDBNull(rsMain.Rows(0).Item("ChequeNumber")), 0, rsMain.Rows(0).Item("ChequeNumber"))
               ' ChequeDate, like the other date columns, stays DBNull when the column is null,
               ' and the chequereference column just below uses a lowercase column name.
               ChequeDate = IIf(IsDBNull(rsMain.Rows(0).Item("ChequeDate")), System.DBNull.Value, rsMain.Rows(0).Item("ChequeDate"))
               chequereference = IIf(IsDBNull(rsMain.Rows(0).Item("chequereference")), "", rsMain.Rows(0).Item("chequereference"))
               Particulars = IIf(IsDBNull(rsMain.Rows(0).Item("Particulars")), "", rsMain.Rows(0).Item("Particulars"))
               ' The Operator column is read into Operator_Renamed, so code that looks for a
               ' property named Operator will not find this value.
               Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
               Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
               realised = IIf(IsDBNull(rsMain.Rows(0).Item("Realised")), 0, rsMain.Rows(0).Item("Realised"))
               realisedate = IIf(IsDBNull(rsMain.Rows(0).Item("RealiseDate")), System.DBNull.Value, rsMain.Rows(0).Item("RealiseDate"))
               ' receiveauthorised and realised are separate Short flags, each defaulting to 0
               ' when null.
               receiveauthorised = IIf(IsDBNull(rsMain.Rows(0).Item("ReceiveAuthorised")), 0, rsMain.Rows(0).Item("ReceiveAuthorised"))
               ReturnCharges = IIf(IsDBNull(rsMain.Rows(0).Item("ReturnCharges")), 0, rsMain.Rows(0).Item("ReturnCharges"))
               ' iscanceled and status are read as separate columns, and each defaults to 0 when
               ' null.
               IsCanceled = IIf(IsDBNull(rsMain.Rows(0).Item("iscanceled")), 0, rsMain.Rows(0).Item("iscanceled"))
               Status = IIf(IsDBNull(rsMain.Rows(0).Item("status")), 0, rsMain.Rows(0).Item("status"))

               ' BankCode is read from its own column and is separate from ClgBankCode, which was
               ' loaded from ClgBankCode above.
               BankCode = IIf(IsDBNull(rsMain.Rows(0).Item("BankCode")), 0, rsMain.Rows(0).Item("BankCode"))
               ReturnPostage = IIf(IsDBNull(rsMain.Rows(0).Item("ReturnPostage")), 0, rsMain.Rows(0).Item("ReturnPostage"))
           Catch ex As Exception
               ' The caught exception is passed to LANVOVEXError together with this method's name
               ' from cFnName, and the object it returns is thrown instead of the original. No
               ' properties are rolled back, so the object may be left partly filled.
               Throw LANVOVEXError(ex, cFnName, g_modName)
           End Try
       End Sub

   End Class
