' Holds the working state of one clearing transaction in private backing fields, each exposed
' through a public property whose getter and setter read and write that field directly, with no
' validation, range check or side effect. The writable properties store exactly what they are
' given. The name and description properties have no setter, so only code inside the class can
' assign them. Two accessors convert rather than pass values through: OperatorID parses the stored
' operator text as an Integer, and LotNo narrows the Integer lot field to Short. Option Strict Off
' lets the Object-typed date fields and these conversions work without explicit casts.
Option Strict Off
Option Explicit On
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Data

Partial Public Class bClearingTransactions
    Inherits BusinessCommon
	'***************************************************************************
    'Purpose    :   To enter deposited cheques data in temporary table TRNClearing
    '               Posting of cheque deposits in clearing system
    '               Facility for removing nearly posted but to be reversed transactions

    '***************************************************************************
    Const TRNDELETIONTYPE As Short = 51
    ''' <summary>
    ''' A Const with no access modifier is Private at class level, so these constants are visible
    ''' only inside this class, like the one above them. They are compiled in as literals, so
    ''' changing a value here changes every use in the class after a rebuild.
    ''' </summary>
    Const POSTCLGVCHCONST As Short = 10
    ''' <summary>
    ''' RELCLGVCHCONST has the same value as POSTCLGVCHCONST but is a separate name, so either can
    ''' be changed without affecting the code that uses the other.
    ''' </summary>
    Const RELCLGVCHCONST As Short = 10
    ''' <summary>
    ''' Declared As Short, so the value must stay between -32768 and 32767 or the declaration will
    ''' not compile.
    ''' </summary>
    Const MULTICRCONST As Short = 999

	'VB-PC
	Public ErrorStr As String
    ''' <summary>
    ''' These public string fields start as Nothing, not as an empty string. VB's = operator treats
    ''' Nothing as equal to "", but calling Length or another member on an unassigned field throws
    ''' NullReferenceException.
    ''' </summary>
    Public WarningMsg As String

	''' <summary>
	''' This is a public field, not a property, so callers read and write it with no accessor in
	''' between. Like every enum field here, it starts at the numeric value 0.
	''' </summary>
	Public TrnProcessType As Enums.EnumClass.TransProcessEnum

    ''' <summary>
    ''' Most properties below follow this pattern of one private mvar field per property. The
    ''' exceptions are OperatorID and OperatorStr, which share a field, and CTSAuto and
    ''' FDBookingAuto, which are backed by public fields.
    ''' </summary>
    Private mvarAuto As Integer 'copy this lines to declare a variable
    ''' <summary>
    ''' Held as Object rather than Date, so the field can carry Nothing or a database null as well
    ''' as a Date. TrnDate passes whatever object it receives straight through, with no conversion.
    ''' </summary>
    Private mvarTrnDate As Object 'copy this lines to declare a variable
    Private mvarBranchCode As Integer 'copy this lines to declare a variable
    Private mvarAcno As Double 'copy this lines to declare a variable
    ''' <summary>
    ''' Under Option Strict Off an Integer assigned to this Short narrows implicitly at run time.
    ''' For example, 40000 throws OverflowException, while 300 is stored unchanged.
    ''' </summary>
    Private mvarDepositNumber As Short 'copy this lines to declare a variable
    Private mvarStatus As Short 'copy this lines to declare a variable
    Private mvarType As Short 'copy this lines to declare a variable
    Private mvarClgType As Short 'copy this lines to declare a variable
    Private mvarCrDr As Short 'copy this lines to declare a variable
    ''' <summary>
    ''' Decimal keeps amounts exact in base 10. For example, 0.1 + 0.2 gives exactly 0.3 here, which
    ''' a Double would not.
    ''' </summary>
    Private mvarAmount As Decimal 'copy this lines to declare a variable
    Private mvarBankCode As Integer 'copy this lines to declare a variable
    Private mvarClgBranch As Integer 'copy this lines to declare a variable
    Private mvarCreditMultiIndicator As Short 'copy this lines to declare a variable
    Private mvarMarking As Short 'copy this lines to declare a variable
    Private mvarReasonCode As Short
    Private mvarReturnIndicator As Short
    Private mvarReturnCharges As Decimal
    Private mvarParticulars As String
    ''' <summary>
    ''' VB names are case-insensitive, so the lowercase drawername property below can also be
    ''' written as DrawerName by callers.
    ''' </summary>
    Private mvardrawername As String
    Private mvarLocalHome As Short 'copy this lines to declare a variable
    Private mvarAcType As Short 'copy this lines to declare a variable
    Private mvarLedgerNumber As Short 'copy this lines to declare a variable
    Private mvarChequeNumber As Integer 'copy this lines to declare a variable
    Private mvarChequeAlpha As String 'copy this lines to declare a variable
    Private mvarChequeDate As Object 'copy this lines to declare a variable
    Private mvarGovtHead As Short
    Private mvarGovtSubHead As Short
    Private mvarRefNo As String
    Private mvarRefDesc As String
    Private mvarPartyName As String
    Private mvarPassingIndicator As Short 'copy this lines to declare a variable
    Private mvarLoanAdjIndicator As Short 'copy this lines to declare a variable
    Private mvarFriTransIndicator As Short 'copy this lines to declare a variable
    Private mvarVoucherNumber As Integer 'copy this lines to declare a variable
    ''' <summary>
    ''' Enum fields default to the value 0 until assigned, whether or not the enum names a member
    ''' with that value.
    ''' </summary>
    Private mvarVoucherTakenFrom As Enums.EnumClass.ModuleTypesEnum
    Private mvarVoucherType As Enums.EnumClass.VoucherTypesEnum
    Private mvarScrollID As Integer
    Private mvarTDBatchNumber As Integer
    Private mvarAdviceFlag As Short
    Private mvarSystemGenerated As Short 'copy this lines to declare a variable
    Private mvarCorrectionInd As Short 'copy this lines to declare a variable
    Private mvarCorrectionTime As Object 'copy this lines to declare a variable
    Private mvarCorrectionOperator As Integer 'copy this lines to declare a variable
    Private mvarCorrectionAuthoriser As Integer 'copy this lines to declare a variable
    Private mvarCorrectionNode As Short 'copy this lines to declare a variable
    Private mvarValueAuto As Integer 'copy this lines to declare a variable
    Private mvarValueDate As Object 'copy this lines to declare a variable
    Private mvarPrintedInPassBook As Short 'copy this lines to declare a variable
    Private mvarEntryTime As Object 'copy this lines to declare a variable
    Private mvarEntryNode As Short 'copy this lines to declare a variable
    Private mvarAuthorisationTime As Object 'copy this lines to declare a variable
    Private mvarAuthorisationNode As Short 'copy this lines to declare a variable
    ''' <summary>
    ''' Stored as text even though OperatorID exposes it as an Integer. OperatorID and OperatorStr
    ''' both read and write this one field, so a value set through either is seen by the other.
    ''' </summary>
    Private mvarOperator As String 'copy this lines to declare a variable
    Private mvarSupervisor As Integer 'copy this lines to declare a variable
    Private mvarAuthorised As Short 'copy this lines to declare a variable
    Private mvarChannelID As Short 'copy this lines to declare a variable
    Private mvarChannelSubID As Short 'copy this lines to declare a variable
    Private mvarLotNo As Integer 'copy this lines to declare a variable
    Private mvarLotDate As Object 'copy this lines to declare a variable
    Private mvarLotMerged As Short 'copy this lines to declare a variable
    Private mvarRejectCode As Short 'copy this lines to declare a variable
    Private mvarDeleteFlag As Short 'copy this lines to declare a variable
    Public NarrationRemarks As String
    ''' <summary>
    ''' Dim at class level declares a Private field, so WorkingDate, blnSamePassingUsr,
    ''' dblTrfBatchNo, the counters and the currency fields below are private to the class despite
    ''' the different keyword.
    ''' </summary>
    Dim WorkingDate As Object
    ''' <summary>
    ''' The fields marked local copy back the read-only name properties further down. Because those
    ''' properties have no setter, they stay Nothing unless code inside this class assigns the
    ''' field.
    ''' </summary>
    Private mvarAcName As String 'local copy
    Private mvarBankName As String 'local copy
    Private mvarClgBrName As String 'local copy
    Private mvarGovtHdName As String 'local copy
    Private mvarGovtSubHdName As String 'local copy
    Private mvarUtilServiceTypeDescr As String
    Private mvarLockTrn As Short
    Private strEventMsg As String
    Private mvarFundsTrf As Short
    Private mvarDisplayAcAlphaCode As String
    Private mvarLoanRecPrinciple As Decimal
    Private mvarLoanRecInterest As Decimal
    Private mvarLoanRecCharges As Decimal
    Private mvarLoanRecPenal As Decimal
    ''' <summary>
    ''' LoanRepPattern, like strEventMsg and setToDelete, has no property here, so only code inside
    ''' the class reads or writes it.
    ''' </summary>
    Private LoanRepPattern As String
    Private mvarUtilServiceType As Short
    Private mvarUtilBillNo As String
    Private mvarUtilBillDate As Object
    Private mvarUtilRefDate As Object
    Private mvarGovtFromDate As Object
    Private mvarGovtToDate As Object
    Private mvarReturnPattern As String
    Private mvarReturnSubPattern As String
    ''' <summary>
    ''' A Boolean field starts as False until code in the class sets it.
    ''' </summary>
    Private setToDelete As Boolean
    ''' <summary>
    ''' Holds a bDailyTransactions instance that is Nothing until assigned, so any member access on
    ''' it before then throws NullReferenceException.
    ''' </summary>
    Private objDlyPost As bDailyTransactions
    ''' <summary>
    ''' This is a public enum field with no accessor, so any caller can change it at any time. It
    ''' starts at 0.
    ''' </summary>
    Public MyTrnOption As Enums.EnumClass.BookingClgTrnOption
    ''' <summary>
    ''' Starts as False, like the other Boolean fields.
    ''' </summary>
    Dim blnSamePassingUsr As Boolean
    ' TO HOLD THE BATCH NO. WHEN AN AMOUNT IS TRANSFERED
    Dim dblTrfBatchNo As Double
    ' ARRAYS TO CONTAIN THE TOTAL CHEQUE AMOUNT (MULTI TRN TYPES)
    Public NotifyMessage As String
    ''' <summary>
    ''' fintCurrVch is a Short while lngTotVch is an Integer. Under Option Strict Off, assigning a
    ''' value above 32767 to fintCurrVch throws OverflowException.
    ''' </summary>
    Dim flgCtrVchPost As Integer
    Dim fintCurrVch As Short
    Dim lngTotVch As Integer

    ''' <summary>
    ''' CurrencyCode, CurrencyRate and CurrencyAmount are independent fields. Nothing in their
    ''' accessors derives one from another or from Amount, so each must be set on its own.
    ''' </summary>
    Dim mvarCurrencyCode As String
    Dim mvarCurrencyRate As Decimal
    Dim mvarCurrencyAmount As Decimal
	
	'VB-PC
	Public SlipBookingAuto As Integer

    ''' <summary>
    ''' This field is separate from WarningMsg. Writing one leaves the other unchanged, so code that
    ''' reads warnings must pick the right field.
    ''' </summary>
    Public WarningMessages As String

    ''' <summary>
    ''' This is a public field that also backs the CTSAuto property. Code can reach it either
    ''' directly or through the property, and both routes see the same value.
    ''' </summary>
    Public mvarCTSAuto As Integer

    ''' <summary>
    ''' FDBookingAuto works the same way: the field is public and the property of the same stem
    ''' reads and writes it, so both routes share one value.
    ''' </summary>
    Public mvarFDBookingAuto As Integer

    ''' <summary>
    ''' Nothing until code in the class assigns a DataTable to it, so reading its Rows before then
    ''' throws NullReferenceException.
    ''' </summary>
    Private rsMain As DataTable
	
	'VB-PC
	Private Post_Credit As Enums.EnumClass.ClearingPostCreditEnum

    ''' <summary>
    ''' Only code inside this class can raise this event with RaiseEvent. Subscribers attach with
    ''' AddHandler or WithEvents, and raising it while no handler is attached does nothing.
    ''' </summary>
    Public Event PostCreditEvent As PostCreditEventEventHandler
	
    ' IF ENABLE CLEARING TRANSACTIONS WITHIN HOME IS TURNED ON THEN isEnableHomeClearing = TRUE
    Public blnIsEnableHomeClearing As Boolean

    ' IF ENABLE CLEARING TRANSACTIONS WITHIN HOME IS TURNED ON THEN THE BANKCODE AND CLGBRANCH ID IS TAKEN
    Public bytHomeLocal As Byte

    Public Property TrnAuto() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored object unchanged. With Option Strict Off a caller may assign it to a Date
    ''' variable and the conversion happens at run time, throwing InvalidCastException if the object
    ''' is DBNull.
    ''' </summary>
    Public Property TrnDate() As Object
        Get
            Return mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting Acno does not refresh AccountName or DisplayAcAlphaCode. Those read-only values
    ''' change only when code inside the class assigns their fields.
    ''' </summary>
    Public Property Acno() As Double
        Get
            Return mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property DepositNumber() As Short
        Get
            Return mvarDepositNumber
        End Get
        Set(ByVal Value As Short)
            mvarDepositNumber = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Return mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as TrnType but backed by mvarType, so search for mvarType when tracing where the
    ''' class changes the value internally.
    ''' </summary>
    Public Property TrnType() As Short
        Get
            Return mvarType
        End Get
        Set(ByVal Value As Short)
            mvarType = Value
        End Set
    End Property

    Public Property ClgType() As Short
        Get
            Return mvarClgType
        End Get
        Set(ByVal Value As Short)
            mvarClgType = Value
        End Set
    End Property

    Public Property CrDr() As Short
        Get
            Return mvarCrDr
        End Get
        Set(ByVal Value As Short)
            mvarCrDr = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts any Decimal, including zero and negative values. No sign or range rule is
    ''' applied here.
    ''' </summary>
    Public Property Amount() As Decimal
        Get
            Return mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting BankCode does not update BankName. The name keeps whatever the class last assigned
    ''' to it until class code sets it again.
    ''' </summary>
    Public Property BankCode() As Integer
        Get
            Return mvarBankCode
        End Get
        Set(ByVal Value As Integer)
            mvarBankCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Likewise, ClgBranchName is not refreshed when ClgBranch changes, so the two can disagree
    ''' until the class reassigns the name.
    ''' </summary>
    Public Property ClgBranch() As Integer
        Get
            Return mvarClgBranch
        End Get
        Set(ByVal Value As Integer)
            mvarClgBranch = Value
        End Set
    End Property

    Public Property CreditMultiIndicator() As Short
        Get
            Return mvarCreditMultiIndicator
        End Get
        Set(ByVal Value As Short)
            mvarCreditMultiIndicator = Value
        End Set
    End Property

    Public Property Marking() As Short
        Get
            Return mvarMarking
        End Get
        Set(ByVal Value As Short)
            mvarMarking = Value
        End Set
    End Property

    Public Property ReturnIndicator() As Short
        Get
            Return mvarReturnIndicator
        End Get
        Set(ByVal Value As Short)
            mvarReturnIndicator = Value
        End Set
    End Property

    Public Property ReturnCharges() As Decimal
        Get
            Return mvarReturnCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarReturnCharges = Value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Return mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    Public Property LocalHome() As Short
        Get
            Return mvarLocalHome
        End Get
        Set(ByVal Value As Short)
            mvarLocalHome = Value
        End Set
    End Property

    Public Property AcType() As Short
        Get
            Return mvarAcType
        End Get
        Set(ByVal Value As Short)
            mvarAcType = Value
        End Set
    End Property

    Public Property LedgerNumber() As Short
        Get
            Return mvarLedgerNumber
        End Get
        Set(ByVal Value As Short)
            mvarLedgerNumber = Value
        End Set
    End Property

    Public Property ChequeNumber() As Integer
        Get
            Return mvarChequeNumber
        End Get
        Set(ByVal Value As Integer)
            mvarChequeNumber = Value
        End Set
    End Property

    Public Property ChequeAlpha() As String
        Get
            Return mvarChequeAlpha
        End Get
        Set(ByVal Value As String)
            mvarChequeAlpha = Value
        End Set
    End Property

    ''' <summary>
    ''' ChequeDate is an Object like the other dates, so it may hold Nothing, a Date or a database
    ''' null. Readers must allow for all three.
    ''' </summary>
    Public Property ChequeDate() As Object
        Get
            Return mvarChequeDate
        End Get
        Set(ByVal Value As Object)
            mvarChequeDate = Value
        End Set
    End Property

    Public Property PassingIndicator() As Short
        Get
            Return mvarPassingIndicator
        End Get
        Set(ByVal Value As Short)
            mvarPassingIndicator = Value
        End Set
    End Property

    Public Property LoanAdjIndicator() As Short
        Get
            Return mvarLoanAdjIndicator
        End Get
        Set(ByVal Value As Short)
            mvarLoanAdjIndicator = Value
        End Set
    End Property

    Public Property FriTransIndicator() As Short
        Get
            Return mvarFriTransIndicator
        End Get
        Set(ByVal Value As Short)
            mvarFriTransIndicator = Value
        End Set
    End Property

    Public Property VoucherNumber() As Integer
        Get
            Return mvarVoucherNumber
        End Get
        Set(ByVal Value As Integer)
            mvarVoucherNumber = Value
        End Set
    End Property

    Public Property VoucherTakenFrom() As Enums.EnumClass.ModuleTypesEnum
        Get
            Return mvarVoucherTakenFrom
        End Get
        Set(ByVal Value As Enums.EnumClass.ModuleTypesEnum)
            mvarVoucherTakenFrom = Value
        End Set
    End Property

    Public Property VoucherType() As Enums.EnumClass.VoucherTypesEnum
        Get
            Return mvarVoucherType
        End Get
        Set(ByVal Value As Enums.EnumClass.VoucherTypesEnum)
            mvarVoucherType = Value
        End Set
    End Property

    Public Property ScrollID() As Integer
        Get
            Return mvarScrollID
        End Get
        Set(ByVal Value As Integer)
            mvarScrollID = Value
        End Set
    End Property

    Public Property TDBatchNumber() As Integer
        Get
            Return mvarTDBatchNumber
        End Get
        Set(ByVal Value As Integer)
            mvarTDBatchNumber = Value
        End Set
    End Property

    Public Property AdviceFlag() As Short
        Get
            Return mvarAdviceFlag
        End Get
        Set(ByVal Value As Short)
            mvarAdviceFlag = Value
        End Set
    End Property

    Public Property SystemGenerated() As Short
        Get
            Return mvarSystemGenerated
        End Get
        Set(ByVal Value As Short)
            mvarSystemGenerated = Value
        End Set
    End Property

    Public Property CorrectionInd() As Short
        Get
            Return mvarCorrectionInd
        End Get
        Set(ByVal Value As Short)
            mvarCorrectionInd = Value
        End Set
    End Property

    ''' <summary>
    ''' CorrectionTime, like EntryTime and AuthorisationTime, is stored as a bare Object with no
    ''' conversion, so its run-time type is whatever the caller assigned.
    ''' </summary>
    Public Property CorrectionTime() As Object
        Get
            Return mvarCorrectionTime
        End Get
        Set(ByVal Value As Object)
            mvarCorrectionTime = Value
        End Set
    End Property

    Public Property CorrectionOperator() As Integer
        Get
            Return mvarCorrectionOperator
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionOperator = Value
        End Set
    End Property

    Public Property CorrectionAuthoriser() As Integer
        Get
            Return mvarCorrectionAuthoriser
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionAuthoriser = Value
        End Set
    End Property

    Public Property CorrectionNode() As Short
        Get
            Return mvarCorrectionNode
        End Get
        Set(ByVal Value As Short)
            mvarCorrectionNode = Value
        End Set
    End Property

    Public Property ValueAuto() As Integer
        Get
            Return mvarValueAuto
        End Get
        Set(ByVal Value As Integer)
            mvarValueAuto = Value
        End Set
    End Property

    Public Property ValueDate() As Object
        Get
            Return mvarValueDate
        End Get
        Set(ByVal Value As Object)
            mvarValueDate = Value
        End Set
    End Property

    Public Property PrintedInPassBook() As Short
        Get
            Return mvarPrintedInPassBook
        End Get
        Set(ByVal Value As Short)
            mvarPrintedInPassBook = Value
        End Set
    End Property

    Public Property EntryTime() As Object
        Get
            Return mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
        End Set
    End Property

    Public Property EntryNode() As Short
        Get
            Return mvarEntryNode
        End Get
        Set(ByVal Value As Short)
            mvarEntryNode = Value
        End Set
    End Property

    Public Property AuthorisationTime() As Object
        Get
            Return mvarAuthorisationTime
        End Get
        Set(ByVal Value As Object)
            mvarAuthorisationTime = Value
        End Set
    End Property

    Public Property AuthorisationNode() As Short
        Get
            Return mvarAuthorisationNode
        End Get
        Set(ByVal Value As Short)
            mvarAuthorisationNode = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter parses the stored text with CInt. "42" returns 42, and "12.6" rounds to 13 using
    ''' banker's rounding, so "12.5" gives 12. Text that is not numeric throws InvalidCastException.
    ''' The setter stores the number as text, so 7 becomes "7".
    ''' </summary>
    Public Property OperatorID() As Integer
        Get
            Return CInt(mvarOperator)
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' Returns the raw text. If OperatorStr is "007", OperatorID reads 7, and writing 7 back
    ''' through OperatorID stores "7", so leading zeros are lost in a round trip.
    ''' </summary>
    Public Property OperatorStr() As String
        Get
            Return mvarOperator
        End Get
        Set(ByVal Value As String)
            mvarOperator = Value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Return mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Return mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property ChannelID() As Short
        Get
            Return mvarChannelID
        End Get
        Set(ByVal Value As Short)
            mvarChannelID = Value
        End Set
    End Property

    Public Property ChannelSubID() As Short
        Get
            Return mvarChannelSubID
        End Get
        Set(ByVal Value As Short)
            mvarChannelSubID = Value
        End Set
    End Property

    ''' <summary>
    ''' This property has no setter. It returns Nothing until code inside the class assigns
    ''' mvarAcName.
    ''' </summary>
    Public ReadOnly Property AccountName() As String
        Get
            Return mvarAcName
        End Get
    End Property

    Public ReadOnly Property BankName() As String
        Get
            Return mvarBankName
        End Get
    End Property

    Public ReadOnly Property ClgBranchName() As String
        Get
            Return mvarClgBrName
        End Get
    End Property

    ''' <summary>
    ''' Setting GovtHead or GovtSubHead does not update GovtHdName or GovtSubHdName. Those change
    ''' only when class code assigns their fields.
    ''' </summary>
    Public Property GovtHead() As Short
        Get
            Return mvarGovtHead
        End Get
        Set(ByVal Value As Short)
            mvarGovtHead = Value
        End Set
    End Property

    Public Property GovtSubHead() As Short
        Get
            Return mvarGovtSubHead
        End Get
        Set(ByVal Value As Short)
            mvarGovtSubHead = Value
        End Set
    End Property

    Public Property RefNo() As String
        Get
            Return mvarRefNo
        End Get
        Set(ByVal Value As String)
            mvarRefNo = Value
        End Set
    End Property

    Public Property RefDesc() As String
        Get
            Return mvarRefDesc
        End Get
        Set(ByVal Value As String)
            mvarRefDesc = Value
        End Set
    End Property

    Public Property PartyName() As String
        Get
            Return mvarPartyName
        End Get
        Set(ByVal Value As String)
            mvarPartyName = Value
        End Set
    End Property

    Public ReadOnly Property GovtHdName() As String
        Get
            Return mvarGovtHdName
        End Get
    End Property

    Public ReadOnly Property GovtSubHdName() As String
        Get
            Return mvarGovtSubHdName
        End Get
    End Property

    ''' <summary>
    ''' Lowercase name kept as is. Since VB is case-insensitive, callers may spell it in any case.
    ''' </summary>
    Public Property drawername() As String
        Get
            Return mvardrawername
        End Get
        Set(ByVal Value As String)
            mvardrawername = Value
        End Set
    End Property

    Public Property LockTrn() As Short
        Get
            Return mvarLockTrn
        End Get
        Set(ByVal Value As Short)
            mvarLockTrn = Value
        End Set
    End Property

    Public Property ReasonCode() As Short
        Get
            Return mvarReasonCode
        End Get
        Set(ByVal Value As Short)
            mvarReasonCode = Value
        End Set
    End Property

    ''' <summary>
    ''' The backing field is an Integer while the property is a Short. The setter widens safely, but
    ''' the getter narrows with CShort, so a value above 32767 put straight into mvarLotNo would
    ''' make this getter throw OverflowException. For example, 40000 throws, while 1200 returns
    ''' 1200.
    ''' </summary>
    Public Property LotNo() As Short
        Get
            Return CShort(mvarLotNo)
        End Get
        Set(ByVal Value As Short)
            mvarLotNo = Value
        End Set
    End Property

    ''' <summary>
    ''' LotDate is passed through as an Object, so it may be Nothing, a Date or a database null.
    ''' </summary>
    Public Property LotDate() As Object
        Get
            Return mvarLotDate
        End Get
        Set(ByVal Value As Object)
            mvarLotDate = Value
        End Set
    End Property

    Public Property LotMerged() As Short
        Get
            Return mvarLotMerged
        End Get
        Set(ByVal Value As Short)
            mvarLotMerged = Value
        End Set
    End Property

    Public Property RejectCode() As Short
        Get
            Return mvarRejectCode
        End Get
        Set(ByVal Value As Short)
            mvarRejectCode = Value
        End Set
    End Property

    ''' <summary>
    ''' The four loan recovery amounts are independent. No accessor totals them or checks them
    ''' against Amount, so any such check must be made by the caller or by other class code.
    ''' </summary>
    Public Property LoanRecPrinciple() As Decimal
        Get
            Return mvarLoanRecPrinciple
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanRecPrinciple = Value
        End Set
    End Property

    Public Property LoanRecInterest() As Decimal
        Get
            Return mvarLoanRecInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanRecInterest = Value
        End Set
    End Property

    Public Property LoanRecCharges() As Decimal
        Get
            Return mvarLoanRecCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanRecCharges = Value
        End Set
    End Property

    Public Property LoanRecPenal() As Decimal
        Get
            Return mvarLoanRecPenal
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanRecPenal = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting UtilServiceType does not change UtilServiceTypeDescr, which has no setter and
    ''' reflects only what class code last assigned.
    ''' </summary>
    Public Property UtilServiceType() As Short
        Get
            Return mvarUtilServiceType
        End Get
        Set(ByVal Value As Short)
            mvarUtilServiceType = Value
        End Set
    End Property

    Public Property UtilBillNo() As String
        Get
            Return mvarUtilBillNo
        End Get
        Set(ByVal Value As String)
            mvarUtilBillNo = Value
        End Set
    End Property

    Public Property UtilBillDate() As Object
        Get
            Return mvarUtilBillDate
        End Get
        Set(ByVal Value As Object)
            mvarUtilBillDate = Value
        End Set
    End Property

    Public Property UtilRefDate() As Object
        Get
            Return mvarUtilRefDate
        End Get
        Set(ByVal Value As Object)
            mvarUtilRefDate = Value
        End Set
    End Property

    ''' <summary>
    ''' GovtFromDate and GovtToDate are separate Objects. The accessors do not check that the from
    ''' date comes before the to date.
    ''' </summary>
    Public Property GovtFromDate() As Object
        Get
            Return mvarGovtFromDate
        End Get
        Set(ByVal Value As Object)
            mvarGovtFromDate = Value
        End Set
    End Property

    Public Property GovtToDate() As Object
        Get
            Return mvarGovtToDate
        End Get
        Set(ByVal Value As Object)
            mvarGovtToDate = Value
        End Set
    End Property

    Public ReadOnly Property UtilServiceTypeDescr() As String
        Get
            Return mvarUtilServiceTypeDescr
        End Get
    End Property

    Public Property FundsTrf() As Short
        Get
            Return mvarFundsTrf
        End Get
        Set(ByVal Value As Short)
            mvarFundsTrf = Value
        End Set
    End Property

    ''' <summary>
    ''' ReturnPattern and ReturnSubPattern are stored as plain strings, with no format check on
    ''' either.
    ''' </summary>
    Public Property ReturnPattern() As String
        Get
            Return mvarReturnPattern
        End Get
        Set(ByVal Value As String)
            mvarReturnPattern = Value
        End Set
    End Property

    Public Property ReturnSubPattern() As String
        Get
            Return mvarReturnSubPattern
        End Get
        Set(ByVal Value As String)
            mvarReturnSubPattern = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts any Short. The accessor gives no meaning to the values.
    ''' </summary>
    Public Property DeleteFlag() As Short
        Get
            Return mvarDeleteFlag
        End Get
        Set(ByVal Value As Short)
            mvarDeleteFlag = Value
        End Set
    End Property

    Public ReadOnly Property DisplayAcAlphaCode() As String
        Get
            Return mvarDisplayAcAlphaCode
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing until set. No default currency is supplied by the accessor.
    ''' </summary>
    Public Property CurrencyCode() As String
        Get
            Return mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property

    Public Property CurrencyRate() As Decimal
        Get
            Return mvarCurrencyRate
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyRate = Value
        End Set
    End Property

    Public Property CurrencyAmount() As Decimal
        Get
            Return mvarCurrencyAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' This property and the public mvarCTSAuto field refer to the same storage, so a write through
    ''' either is visible through the other.
    ''' </summary>
    Public Property CTSAuto() As Integer
        Get
            Return mvarCTSAuto
        End Get
        Set(ByVal Value As Integer)
            mvarCTSAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by the public mvarFDBookingAuto field, so direct field writes bypass this setter yet
    ''' are still returned by the getter.
    ''' </summary>
    Public Property FDBookingAuto() As Integer
        Get
            Return mvarFDBookingAuto
        End Get
        Set(ByVal Value As Integer)
            mvarFDBookingAuto = Value
        End Set
    End Property

End Class
