' Holds the data of a clearing transaction as a mutable object: account, cheque, voucher,
' authorisation, correction, loan-recovery, utility-bill, government-head, currency and
' postage-return values, plus one event. Nearly every public property is a plain get/set over a
' private mvar field, so the property and its field are the same value. The class runs no logic
' over these values, and no setter checks, converts or links them. Callers set what they need and
' read it back in any order. Anything never assigned keeps the .NET default: 0 for numbers and
' enums, False for Booleans, and Nothing for strings and Object-typed dates.
#Region "Imports"
Imports System
Imports System.Convert
Imports Solroza.Banking.CBS.iCBSData
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSTableConstants
Imports Solroza.Banking.CBS.CBSCollection
Imports System.Data
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.CBSDataMapping
Imports Solroza.Banking.CBS.Enums
Imports TransactionException = Solroza.Banking.CBS.CBSData.TransactionException

#End Region

Partial Public Class uCleringTransactions
    Inherits BusinessCommon
#Region "Event"

    ''---------------------------------------------------------------
    ''' <summary>
    '''   Post Credit Event
    ''' </summary>
    ''---------------------------------------------------------------
    Public Event PostCreditEvent As PostCreditEventEventHandler

#End Region

#Region "Private & Public variables, Constants and Properties"

    ''' <summary>
    ''' Private compile-time text constant; only code inside this class can refer to it, and as a
    ''' Const it cannot be changed at run time.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.uClearingTransactions"

    ' For Transaction Deletion
    Private Const TRNDELETIONTYPE As Int16 = 51
    ''' <summary>
    ''' Fixed at 10. The Int16 constants in this region are Private, so changing one affects only
    ''' code within uCleringTransactions.
    ''' </summary>
    Private Const POSTCLGVCHCONST As Int16 = 10
    ''---------------------------------------------------------------
    ''' <summary>
    '''   This is to find the number of Rejected cheques vouchers can 
    '''   be deleted for a particular rejection voucher in Online
    ''' </summary>
    ''---------------------------------------------------------------
    Private Const RELCLGVCHCONST As Int16 = 10
    ''' <summary>
    ''' Fixed at 999, well inside the Int16 range of -32,768 to 32,767.
    ''' </summary>
    Private Const MULTICRCONST As Int16 = 999

    ''' <summary>
    ''' ErrorStr and WarningMsg are public fields, not properties, so callers read and write them
    ''' directly with no setter logic. Both start as Nothing rather than an empty string until
    ''' something assigns them.
    ''' </summary>
    Public ErrorStr As String
    Public WarningMsg As String
    ''' <summary>
    ''' Enum-typed public field. Until assigned it holds the enum's zero value, whichever member, if
    ''' any, that corresponds to.
    ''' </summary>
    Public TrnProcessType As Enums.EnumClass.TransProcessEnum

    ''' <summary>
    ''' Each mvar field below backs the public property of the matching name, except mvarType, which
    ''' backs TrnType, and mvarAuto and mvarOperator, which back Auto_Renamed and Operator_Renamed.
    ''' </summary>
    Private mvarAuto As Int32
    ''' <summary>
    ''' Typed Object, so it can carry a Date, Nothing or any other value. Neither the field nor the
    ''' TrnDate property converts or checks it, so code that reads it must do its own conversion.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Int32
    ''' <summary>
    ''' Account number kept as Double. Double holds whole numbers exactly only up to
    ''' 9,007,199,254,740,992, so any account number must stay within that to round-trip unchanged.
    ''' </summary>
    Private mvarAcNo As Double
    ''' <summary>
    ''' Int16 field, so the value must lie between -32,768 and 32,767. A wider value has to be
    ''' narrowed before it reaches the DepositNumber setter, and an out-of-range value fails at that
    ''' conversion.
    ''' </summary>
    Private mvarDepositNumber As Int16
    Private mvarStatus As Int16
    Private mvarType As Int16
    Private mvarClgType As Int16
    Private mvarCrDr As Int16
    ''' <summary>
    ''' Decimal, so amounts keep exact decimal fractions; for example, 0.1 + 0.2 is exactly 0.3
    ''' here, which it would not be in Double.
    ''' </summary>
    Private mvarAmount As Decimal
    Private mvarBankCode As Int32
    Private mvarClgBranch As Int32
    Private mvarCreditMultiIndicator As Int16
    Private mvarMarking As Int16
    Private mvarReasonCode As Int16
    Private mvarReturnIndicator As Int16
    Private mvarReturnCharges As Decimal
    Private mvarParticulars As String
    ''' <summary>
    ''' Lower-case name, matched by the drawername property, which reads and writes it unchanged.
    ''' </summary>
    Private mvardrawername As String
    Private mvarLocalHome As Int16
    Private mvarAcType As Int16
    Private mvarLedgerNumber As Int16
    Private mvarChequeNumber As Int32
    Private mvarChequeAlpha As String
    Private mvarChequeDate As Object
    Private mvarGovtHead As Int16
    Private mvarGovtSubHead As Int16
    Private mvarRefNo As String
    Private mvarRefDesc As String
    Private mvarPartyName As String
    Private mvarPassingIndicator As Int16
    Private mvarLoanAdjIndicator As Int16
    Private mvarFriTransIndicator As Int16
    Private mvarVoucherNumber As Int32
    ''' <summary>
    ''' Enum fields default to their zero value. VB lets any value of the enum's underlying type be
    ''' converted in, so the setter does not guarantee a defined member.
    ''' </summary>
    Private mvarVoucherTakenFrom As Enums.EnumClass.ModuleTypesEnum
    Private mvarVoucherType As Enums.EnumClass.VoucherTypesEnum
    Private mvarScrollID As Int32
    Private mvarTDBatchNumber As Int32
    Private mvarAdviceFlag As Int16
    Private mvarSystemGenerated As Int16
    Private mvarCorrectionInd As Int16
    Private mvarCorrectionTime As Object
    Private mvarCorrectionOperator As Int32
    Private mvarCorrectionAuthoriser As Int32
    Private mvarCorrectionNode As Int16
    Private mvarValueAuto As Int32
    ''' <summary>
    ''' Object-typed like the other date fields. ValueDate and TrnDate are stored separately, and
    ''' nothing here makes one follow the other.
    ''' </summary>
    Private mvarValueDate As Object
    Private mvarPrintedInPassBook As Int16
    Private mvarEntryTime As Object
    Private mvarEntryNode As Int16
    Private mvarAuthorisationTime As Object
    Private mvarAuthorisationNode As Int16
    Private mvarOperator As Int32
    Private mvarSupervisor As Int32
    Private mvarAuthorised As Int16
    Private mvarChannelID As Int16
    Private mvarChannelSubID As Int16
    Private mvarLotNo As Int32
    Private mvarLotDate As Object
    Private mvarLotMerged As Int16
    ''' <summary>
    ''' Int16 code stored as given. Nothing in this class ties it to mvarReasonCode or
    ''' mvarReturnIndicator.
    ''' </summary>
    Private mvarRejectCode As Int16
    Private mvarDeleteFlag As Int16
    ''' <summary>
    ''' Public string field placed among the private ones. Callers set it directly, and it is
    ''' Nothing until assigned.
    ''' </summary>
    Public NarrationRemarks As String
    ''' <summary>
    ''' Private Object with no property in this region, so only code inside the class can set or
    ''' read it.
    ''' </summary>
    Private WorkingDate As Object
    ''' <summary>
    ''' mvarAcName, mvarBankName, mvarClgBrName, mvarGovtHdName, mvarGovtSubHdName and
    ''' mvarUtilServiceTypeDescr back read-only properties. Outside callers cannot assign them; they
    ''' change only through code within this class.
    ''' </summary>
    Private mvarAcName As String
    Private mvarBankName As String
    Private mvarClgBrName As String
    Private mvarGovtHdName As String
    Private mvarGovtSubHdName As String
    Private mvarUtilServiceTypeDescr As String

    ''' <summary>
    ''' Private Boolean flags that start False for each new instance and have no public accessor
    ''' here.
    ''' </summary>
    Private blnPass As Boolean
    Private blnReject As Boolean
    Private mvarLockTrn As Int16
    ''' <summary>
    ''' Private message text. It starts as Nothing and has no property exposing it.
    ''' </summary>
    Private strEventMsg As String

    Private mvarFundsTrf As Int16
    Private mvarLoanRecPrinciple As Decimal
    Private mvarLoanRecInterest As Decimal
    Private mvarLoanRecCharges As Decimal
    Private mvarLoanRecPenal As Decimal
    ''' <summary>
    ''' Private string with no property. Unlike ReturnPattern, it cannot be set from outside the
    ''' class.
    ''' </summary>
    Private LoanRepPattern As String
    Private mvarUtilServiceType As Int16
    Private mvarUtilBillNo As String
    Private mvarUtilBillDate As Object
    Private mvarUtilRefDate As Object

    Private mvarGovtFromDate As Object
    Private mvarGovtToDate As Object
    Private mvarReturnPattern As String
    Private mvarReturnSubPattern As String
    ''' <summary>
    ''' Private Boolean, False by default. It is stored separately from the Int16 mvarDeleteFlag
    ''' behind DeleteFlag, and nothing here keeps the two in step.
    ''' </summary>
    Private setToDelete As Boolean

    ''---------------------------------------------------------------
    ''' <summary>
    '''   Post Credit
    ''' </summary> 
    ''---------------------------------------------------------------
    ''' <summary>
    ''' Public field, so callers set it directly. No check of the assigned value happens on
    ''' write.
    ''' </summary>
    Public MyTrnOption As Enums.EnumClass.BookingClgTrnOption
    ''' <summary>
    ''' Private Boolean defaulting to False, with no setter exposed here.
    ''' </summary>
    Private blnSamePassingUsr As Boolean
    ''' <summary>
    ''' Batch number held as Double, with the same exact-whole-number limit as mvarAcNo.
    ''' </summary>
    Private dblTrfBatchNo As Double

    ''' <summary>
    ''' NotifyMessage and WarningMessages are public strings separate from ErrorStr and WarningMsg.
    ''' Writing one pair does not change the other.
    ''' </summary>
    Public NotifyMessage As String
    Public WarningMessages As String

    ''' <summary>
    ''' Private counters of mixed width: flgCtrVchPost and lngTotVch are Int32, while fintCurrVch is
    ''' Int16 and so tops out at 32,767.
    ''' </summary>
    Private flgCtrVchPost As Int32
    Private fintCurrVch As Int16
    Private lngTotVch As Int32
    ''' <summary>
    ''' rsMain starts as Nothing. A DataRow such as drMain belongs to a single DataTable, so a row
    ''' taken from another table cannot simply be added to rsMain.
    ''' </summary>
    Private rsMain As DataTable
    Private drMain As DataRow
    ''' <summary>
    ''' Private enum field holding its zero value until assigned. It has no public accessor here.
    ''' </summary>
    Private Post_Credit As Enums.EnumClass.ClearingPostCreditEnum

    ''' <summary>
    ''' Private string with no property, so only class code can fill it.
    ''' </summary>
    Private ServiceTaxVouchInfo As String
    ''' <summary>
    ''' The three currency fields are independent: setting CurrencyRate or CurrencyAmount does not
    ''' recalculate Amount, and the reverse does not happen either.
    ''' </summary>
    Private mvarCurrencyCode As String
    Private mvarCurrencyRate As Decimal
    Private mvarCurrencyAmount As Decimal

    ''---------------------------------------------------------------
    ''' <summary>
    '''   Return Operator code
    ''' </summary>
    ''---------------------------------------------------------------
    Private mvarReturnOperator As Int32

    ''---------------------------------------------------------------
    ''' <summary>
    '''   Pattern holding denominations details in postage returns
    '''   Comma separated.
    ''' </summary>
    ''' <remarks>
    '''   example--> "10*1,20*2,40*5"
    '''   denomination*qty,denomination*qty,denomination*qty
    ''' </remarks>
    ''' <history>
    '''   To Handle postage returns
    '''   For Complient 30 and 31 : SB org vouchers
    ''' </history>
    ''---------------------------------------------------------------
    Private mvarPostageReturnPattern As String

    ''---------------------------------------------------------------
    ''' <summary>
    '''   Pattern holding sub denominations details in postage returns
    '''   Comma separated.
    ''' </summary>
    ''' <remarks>
    '''   example--> "0*1,0*2,0*5"
    '''   sub denomination*qty,sub denomination*qty, subdenomination*qty
    ''' </remarks>
    ''' <history>
    '''   To Handle postage returns
    '''   For Complient 30 and 31 : SB org vouchers
    ''' </history>
    ''---------------------------------------------------------------
    Private mvarPostageReturnSubPattern As String

    ''---------------------------------------------------------------
    ''' <summary>
    '''   Postage returns
    ''' </summary>
    ''' <history>
    '''   To Handle postage returns
    '''   For Complient 30 and 31 : SB org vouchers
    ''' </history>
    ''---------------------------------------------------------------
    Private mvarPostReturnCharges As Decimal

    ''' <summary>
    ''' dLCPAcno and dbloutGlAcno are Doubles like mvarAcNo, while lngoutGlAcnoAuto is a 64-bit
    ''' Long.
    ''' </summary>
    Private dLCPAcno As Double
    Private lngoutGlAcnoAuto As Long
    Private dbloutGlAcno As Double
    ''' <summary>
    ''' Byte field, so its range is 0 to 255.
    ''' </summary>
    Private bytOutBaseType As Byte

    ''' <summary>
    ''' Public fields, writable by any caller without checks. blnIsEnableHomeClearing starts False,
    ''' and bytHomeLocal is a Byte from 0 to 255.
    ''' </summary>
    Public blnIsEnableHomeClearing As Boolean
    ''' <summary>
    ''' Integer, the same 32-bit width as mvarTDBatchNumber, but a separate field with no property
    ''' here.
    ''' </summary>
    Private mDailyTdBatchNo As Integer
    ''' <summary>
    ''' This public Byte field is independent of the Int16 LocalHome property. Assigning one does
    ''' not change the other.
    ''' </summary>
    Public bytHomeLocal As Byte

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' The getter assigns the property's own name, which in VB sets the value that Get returns.
    ''' Every property in this region uses this form, so the getters add no logic.
    ''' </summary>
    Public Property Auto_Renamed() As Int32
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Int32)

            ' Stored as given, with no check for zero, negative or duplicate values.
            mvarAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object, so this setter accepts any value, including Nothing. The getter returns it
    ''' exactly as stored.
    ''' </summary>
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)

            mvarTrnDate = Value
        End Set
    End Property

    Public Property BranchCode() As Int32
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Int32)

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

    Public Property DepositNumber() As Int16
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal Value As Int16)

            mvarDepositNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Int16 status stored unchecked. No set of allowed values is enforced here.
    ''' </summary>
    Public Property Status() As Int16
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Int16)

            mvarStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' The public name differs from its backing field: this property reads and writes mvarType.
    ''' </summary>
    Public Property TrnType() As Int16
        Get
            TrnType = mvarType
        End Get
        Set(ByVal Value As Int16)

            mvarType = Value
        End Set
    End Property

    Public Property ClgType() As Int16
        Get
            ClgType = mvarClgType
        End Get
        Set(ByVal Value As Int16)

            mvarClgType = Value
        End Set
    End Property

    ''' <summary>
    ''' Int16 stored as given, so any value in the Int16 range passes, not just two values.
    ''' </summary>
    Public Property CrDr() As Int16
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal Value As Int16)

            mvarCrDr = Value
        End Set
    End Property

    ''' <summary>
    ''' Decimal stored unchanged. A negative or zero amount is accepted the same as a positive one.
    ''' </summary>
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)

            mvarAmount = Value
        End Set
    End Property

    Public Property BankCode() As Int32
        Get
            BankCode = mvarBankCode
        End Get
        Set(ByVal Value As Int32)

            mvarBankCode = Value
        End Set
    End Property

    Public Property ClgBranch() As Int32
        Get
            ClgBranch = mvarClgBranch
        End Get
        Set(ByVal Value As Int32)

            mvarClgBranch = Value
        End Set
    End Property

    ''' <summary>
    ''' Int16 stored unchanged. Nothing in this class compares it with the MULTICRCONST value of
    ''' 999.
    ''' </summary>
    Public Property CreditMultiIndicator() As Int16
        Get
            CreditMultiIndicator = mvarCreditMultiIndicator
        End Get
        Set(ByVal Value As Int16)

            mvarCreditMultiIndicator = Value
        End Set
    End Property

    Public Property Marking() As Int16
        Get
            Marking = mvarMarking
        End Get
        Set(ByVal Value As Int16)

            mvarMarking = Value
        End Set
    End Property

    Public Property ReturnIndicator() As Int16
        Get
            ReturnIndicator = mvarReturnIndicator
        End Get
        Set(ByVal Value As Int16)

            mvarReturnIndicator = Value
        End Set
    End Property

    Public Property ReturnCharges() As Decimal
        Get
            ReturnCharges = mvarReturnCharges
        End Get
        Set(ByVal Value As Decimal)

            mvarReturnCharges = Value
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

    ''' <summary>
    ''' This Int16 property is stored in mvarLocalHome, separate from the public Byte field
    ''' bytHomeLocal.
    ''' </summary>
    Public Property LocalHome() As Int16
        Get
            LocalHome = mvarLocalHome
        End Get
        Set(ByVal Value As Int16)

            mvarLocalHome = Value
        End Set
    End Property

    Public Property AcType() As Int16
        Get
            AcType = mvarAcType
        End Get
        Set(ByVal Value As Int16)

            mvarAcType = Value
        End Set
    End Property

    Public Property LedgerNumber() As Int16
        Get
            LedgerNumber = mvarLedgerNumber
        End Get
        Set(ByVal Value As Int16)

            mvarLedgerNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' The numeric part lives here, and the text part is in ChequeAlpha. The two are set
    ''' independently, and neither setter checks the other.
    ''' </summary>
    Public Property ChequeNumber() As Int32
        Get
            ChequeNumber = mvarChequeNumber
        End Get
        Set(ByVal Value As Int32)

            mvarChequeNumber = Value
        End Set
    End Property

    Public Property ChequeAlpha() As String
        Get
            ChequeAlpha = mvarChequeAlpha
        End Get
        Set(ByVal Value As String)

            mvarChequeAlpha = Value
        End Set
    End Property

    Public Property ChequeDate() As Object
        Get
            ChequeDate = mvarChequeDate
        End Get
        Set(ByVal Value As Object)

            mvarChequeDate = Value
        End Set
    End Property

    Public Property PassingIndicator() As Int16
        Get
            PassingIndicator = mvarPassingIndicator
        End Get
        Set(ByVal Value As Int16)

            mvarPassingIndicator = Value
        End Set
    End Property

    Public Property LoanAdjIndicator() As Int16
        Get
            LoanAdjIndicator = mvarLoanAdjIndicator
        End Get
        Set(ByVal Value As Int16)

            mvarLoanAdjIndicator = Value
        End Set
    End Property

    Public Property FriTransIndicator() As Int16
        Get
            FriTransIndicator = mvarFriTransIndicator
        End Get
        Set(ByVal Value As Int16)

            mvarFriTransIndicator = Value
        End Set
    End Property

    Public Property VoucherNumber() As Int32
        Get
            VoucherNumber = mvarVoucherNumber
        End Get
        Set(ByVal Value As Int32)

            mvarVoucherNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Enum-typed, so a caller can convert an undefined integer into the enum and it will be stored
    ''' without complaint.
    ''' </summary>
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

    ''' <summary>
    ''' Int32 identifier stored as given. The class does not generate or check it.
    ''' </summary>
    Public Property ScrollID() As Int32
        Get
            ScrollID = mvarScrollID
        End Get
        Set(ByVal Value As Int32)

            mvarScrollID = Value
        End Set
    End Property

    Public Property TDBatchNumber() As Int32
        Get
            TDBatchNumber = mvarTDBatchNumber
        End Get
        Set(ByVal Value As Int32)

            mvarTDBatchNumber = Value
        End Set
    End Property

    Public Property AdviceFlag() As Int16
        Get
            AdviceFlag = mvarAdviceFlag
        End Get
        Set(ByVal Value As Int16)

            mvarAdviceFlag = Value
        End Set
    End Property

    Public Property SystemGenerated() As Int16
        Get
            SystemGenerated = mvarSystemGenerated
        End Get
        Set(ByVal Value As Int16)

            mvarSystemGenerated = Value
        End Set
    End Property

    Public Property CorrectionInd() As Int16
        Get
            CorrectionInd = mvarCorrectionInd
        End Get
        Set(ByVal Value As Int16)

            mvarCorrectionInd = Value
        End Set
    End Property

    ''' <summary>
    ''' Object-typed like the other time fields, so the caller decides whether it holds a Date,
    ''' Nothing or some other value.
    ''' </summary>
    Public Property CorrectionTime() As Object
        Get
            CorrectionTime = mvarCorrectionTime
        End Get
        Set(ByVal Value As Object)

            mvarCorrectionTime = Value
        End Set
    End Property

    Public Property CorrectionOperator() As Int32
        Get
            CorrectionOperator = mvarCorrectionOperator
        End Get
        Set(ByVal Value As Int32)

            mvarCorrectionOperator = Value
        End Set
    End Property

    Public Property CorrectionAuthoriser() As Int32
        Get
            CorrectionAuthoriser = mvarCorrectionAuthoriser
        End Get
        Set(ByVal Value As Int32)

            mvarCorrectionAuthoriser = Value
        End Set
    End Property

    Public Property CorrectionNode() As Int16
        Get
            CorrectionNode = mvarCorrectionNode
        End Get
        Set(ByVal Value As Int16)

            mvarCorrectionNode = Value
        End Set
    End Property

    Public Property ValueAuto() As Int32
        Get
            ValueAuto = mvarValueAuto
        End Get
        Set(ByVal Value As Int32)

            mvarValueAuto = Value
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

    Public Property PrintedInPassBook() As Int16
        Get
            PrintedInPassBook = mvarPrintedInPassBook
        End Get
        Set(ByVal Value As Int16)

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

    Public Property EntryNode() As Int16
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Int16)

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

    Public Property AuthorisationNode() As Int16
        Get
            AuthorisationNode = mvarAuthorisationNode
        End Get
        Set(ByVal Value As Int16)

            mvarAuthorisationNode = Value
        End Set
    End Property

    ''' <summary>
    ''' The public name differs from its backing field: this property reads and writes mvarOperator.
    ''' </summary>
    Public Property Operator_Renamed() As Int32
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Int32)

            mvarOperator = Value
        End Set
    End Property

    Public Property Supervisor() As Int32
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Int32)

            mvarSupervisor = Value
        End Set
    End Property

    Public Property Authorised() As Int16
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Int16)

            mvarAuthorised = Value
        End Set
    End Property

    Public Property ChannelID() As Int16
        Get
            ChannelID = mvarChannelID
        End Get
        Set(ByVal Value As Int16)

            mvarChannelID = Value
        End Set
    End Property

    Public Property ChannelSubID() As Int16
        Get
            ChannelSubID = mvarChannelSubID
        End Get
        Set(ByVal Value As Int16)

            mvarChannelSubID = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only: there is no Set, so only code inside the class can change mvarAcName, and a
    ''' caller sees Nothing until that happens.
    ''' </summary>
    Public ReadOnly Property AccountName() As String
        Get
            AccountName = mvarAcName
        End Get
    End Property

    Public ReadOnly Property BankName() As String
        Get
            BankName = mvarBankName
        End Get
    End Property

    Public ReadOnly Property ClgBranchName() As String
        Get
            ClgBranchName = mvarClgBrName
        End Get
    End Property

    Public Property GovtHead() As Int16
        Get
            GovtHead = mvarGovtHead
        End Get
        Set(ByVal Value As Int16)

            mvarGovtHead = Value
        End Set
    End Property

    Public Property GovtSubHead() As Int16
        Get
            GovtSubHead = mvarGovtSubHead
        End Get
        Set(ByVal Value As Int16)

            mvarGovtSubHead = Value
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

    Public Property RefDesc() As String
        Get
            RefDesc = mvarRefDesc
        End Get
        Set(ByVal Value As String)

            mvarRefDesc = Value
        End Set
    End Property

    Public Property PartyName() As String
        Get
            PartyName = mvarPartyName
        End Get
        Set(ByVal Value As String)

            mvarPartyName = Value
        End Set
    End Property

    Public ReadOnly Property GovtHdName() As String
        Get
            GovtHdName = mvarGovtHdName
        End Get
    End Property

    Public ReadOnly Property GovtSubHdName() As String
        Get
            GovtSubHdName = mvarGovtSubHdName
        End Get
    End Property

    ''' <summary>
    ''' The lower-case name matches mvardrawername. VB is case-insensitive, so callers may write
    ''' DrawerName or drawername for the same property.
    ''' </summary>
    Public Property drawername() As String
        Get
            drawername = mvardrawername
        End Get
        Set(ByVal Value As String)

            mvardrawername = Value
        End Set
    End Property

    Public Property LockTrn() As Int16
        Get
            LockTrn = mvarLockTrn
        End Get
        Set(ByVal Value As Int16)

            mvarLockTrn = Value
        End Set
    End Property

    Public Property ReasonCode() As Int16
        Get
            ReasonCode = mvarReasonCode
        End Get
        Set(ByVal Value As Int16)

            mvarReasonCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Int16 but stored in the Int32 mvarLotNo. The setter widens without loss, while
    ''' the getter narrows again with CShort.
    ''' </summary>
    Public Property LotNo() As Int16
        Get
            ' CShort throws OverflowException if the field holds a value outside -32,768 to
            ' 32,767. For example, 500 reads back as 500, but 40000 written into the field from
            ' inside the class would throw here.
            LotNo = CShort(mvarLotNo)
        End Get
        Set(ByVal Value As Int16)

            ' An Int16 value fits an Int32 exactly, so the widening here never loses information.
            mvarLotNo = Value
        End Set
    End Property

    Public Property LotDate() As Object
        Get
            LotDate = mvarLotDate
        End Get
        Set(ByVal Value As Object)

            mvarLotDate = Value
        End Set
    End Property

    Public Property LotMerged() As Int16
        Get
            LotMerged = mvarLotMerged
        End Get
        Set(ByVal Value As Int16)

            mvarLotMerged = Value
        End Set
    End Property

    Public Property RejectCode() As Int16
        Get
            RejectCode = mvarRejectCode
        End Get
        Set(ByVal Value As Int16)

            mvarRejectCode = Value
        End Set
    End Property

    ' Loan Principal, Interest, Charges, Penal fields

    Public Property LoanRecPrinciple() As Decimal
        Get
            ' The four loan-recovery amounts (principal, interest, charges, penal) are stored
            ' independently. Nothing here sums them or checks them against Amount, so 100 + 20 + 5
            ' + 0 need not equal the transaction amount.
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
    ''' Setting the service type does not refresh UtilServiceTypeDescr. That description stays
    ''' whatever the class last assigned to its field.
    ''' </summary>
    Public Property UtilServiceType() As Int16
        Get
            UtilServiceType = mvarUtilServiceType
        End Get
        Set(ByVal Value As Int16)

            mvarUtilServiceType = Value
        End Set
    End Property

    Public Property UtilBillNo() As String
        Get
            UtilBillNo = mvarUtilBillNo
        End Get
        Set(ByVal Value As String)

            mvarUtilBillNo = Value
        End Set
    End Property

    Public Property UtilBillDate() As Object
        Get
            UtilBillDate = mvarUtilBillDate
        End Get
        Set(ByVal Value As Object)

            mvarUtilBillDate = Value
        End Set
    End Property

    Public Property UtilRefDate() As Object
        Get
            UtilRefDate = mvarUtilRefDate
        End Get
        Set(ByVal Value As Object)

            mvarUtilRefDate = Value
        End Set
    End Property

    ''' <summary>
    ''' GovtFromDate and GovtToDate are Objects stored separately. No check ensures the from date
    ''' falls on or before the to date.
    ''' </summary>
    Public Property GovtFromDate() As Object
        Get
            '      Returns the current GovtFromDate
            GovtFromDate = mvarGovtFromDate
        End Get
        Set(ByVal Value As Object)

            mvarGovtFromDate = Value
        End Set
    End Property

    Public Property GovtToDate() As Object
        Get
            '      Returns the current GovtToDate
            GovtToDate = mvarGovtToDate
        End Get
        Set(ByVal Value As Object)

            mvarGovtToDate = Value
        End Set
    End Property

    Public ReadOnly Property UtilServiceTypeDescr() As String
        Get
            '      Returns the current UtilServiceTypeDescr
            UtilServiceTypeDescr = mvarUtilServiceTypeDescr
        End Get
    End Property

    ''' <summary>
    ''' Int16 flag stored unchanged. It is not derived from any other field here.
    ''' </summary>
    Public Property FundsTrf() As Int16
        Get
            FundsTrf = mvarFundsTrf
        End Get
        Set(ByVal Value As Int16)
            mvarFundsTrf = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored verbatim. The setter does not parse, trim or validate the pattern text, and an unset
    ''' pattern reads back as Nothing.
    ''' </summary>
    Public Property ReturnPattern() As String
        Get
            ReturnPattern = mvarReturnPattern
        End Get
        Set(ByVal value As String)
            mvarReturnPattern = value
        End Set
    End Property

    ''' <summary>
    ''' Like ReturnPattern, stored exactly as given, and nothing ties its entries to those in
    ''' ReturnPattern.
    ''' </summary>
    Public Property ReturnSubPattern() As String
        Get
            ReturnSubPattern = mvarReturnSubPattern
        End Get
        Set(ByVal value As String)
            mvarReturnSubPattern = value
        End Set
    End Property

    ''' <summary>
    ''' Int16 property over mvarDeleteFlag. Setting it does not change the private Boolean
    ''' setToDelete.
    ''' </summary>
    Public Property DeleteFlag() As Int16
        Get
            DeleteFlag = mvarDeleteFlag
        End Get
        Set(ByVal Value As Int16)
            mvarDeleteFlag = Value
        End Set
    End Property

    'Currency
    Public Property CurrencyCode() As String
        Get
            ' Currency code text stored unchanged, with no lookup or format check.
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal pstrCurrCode As String)
            mvarCurrencyCode = pstrCurrCode
        End Set
    End Property
    ''' <summary>
    ''' Rate stored as given, zero included. No conversion uses it inside this property.
    ''' </summary>
    Public Property CurrencyRate() As Decimal
        Get
            CurrencyRate = mvarCurrencyRate
        End Get
        Set(ByVal pdecCurrRate As Decimal)
            mvarCurrencyRate = pdecCurrRate
        End Set
    End Property
    ''' <summary>
    ''' Stored independently: setting a rate of 2 and an amount of 50 leaves Amount unchanged,
    ''' because nothing here multiplies the two.
    ''' </summary>
    Public Property CurrencyAmount() As Decimal
        Get
            CurrencyAmount = mvarCurrencyAmount
        End Get
        Set(ByVal pdecCurrAmt As Decimal)
            mvarCurrencyAmount = pdecCurrAmt
        End Set
    End Property

    ''---------------------------------------------------------------
    ''' <summary>
    '''   This is to store the pattern holding denominations details in postage returns
    ''' </summary>
    ''' <remarks>
    '''   example--> "10*1,20*2,40*5"
    '''   denomination*qty,denomination*qty,denomination*qty
    ''' </remarks>
    ''' <history>
    '''   To Handle postage returns
    '''   For Complient 30 and 31 : SB org vouchers
    ''' </history>
    ''---------------------------------------------------------------
    Public Property PostageReturnPattern() As String
        Get
            ' Kept as one string. Nothing here splits it on commas or asterisks, so a malformed
            ' pattern is only discovered by whatever code parses it later.
            PostageReturnPattern = mvarPostageReturnPattern
        End Get
        Set(ByVal Value As String)
            mvarPostageReturnPattern = Value
        End Set
    End Property

    ''---------------------------------------------------------------
    ''' <summary>
    '''   This is to store the pattern holding sub denominations 
    '''   details in postage returns
    ''' </summary>
    ''' <remarks>
    '''   example--> ",0*1,0*2,0*5"
    '''   sub denomination*qty,sub denomination*qty, subdenomination*qty
    ''' </remarks>
    ''' <history>
    '''   To Handle postage returns
    '''   For Complient 30 and 31 : SB org vouchers
    ''' </history>
    ''---------------------------------------------------------------
    Public Property PostageReturnSubPattern() As String
        Get
            ' Stored verbatim like PostageReturnPattern. The setter does not require its entry
            ' count to match that pattern.
            PostageReturnSubPattern = mvarPostageReturnSubPattern
        End Get
        Set(ByVal Value As String)
            mvarPostageReturnSubPattern = Value
        End Set
    End Property

    ''---------------------------------------------------------------
    ''' <summary>
    '''   This is to store postage returns charges
    ''' </summary>
    ''' <history>
    '''   To Handle postage returns
    '''   For Complient 30 and 31 : SB org vouchers
    ''' </history>
    ''---------------------------------------------------------------
    Public Property PostReturnCharges() As Decimal
        Get
            ' Separate from ReturnCharges. Setting one does not add to, replace or check the
            ' other.
            PostReturnCharges = mvarPostReturnCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarPostReturnCharges = Value
        End Set
    End Property
#End Region

End Class
