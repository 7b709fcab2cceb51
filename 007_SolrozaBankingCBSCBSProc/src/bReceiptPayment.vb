' Holds one receipt or payment entry: header row 0 of dtMain mirrored into the fields behind the
' properties, plus a table of per-currency detail rows, delegating database work to
' dReceiptPayment. GetRecord loads both tables and FillProperties fills the fields.
' InsertUpdateRecord writes the fields back through FillRs, saves the header, stamps RefNo on the
' details, books cashier transactions for the detail rows through InsertData1, then saves the
' details. PassRejectRecord reloads an entry and rejects its cashier transactions, or passes them
' and posts daily transactions. InsertPaymentData, InsertData and InsertData1 clear dtMain on
' exit, so GetRecord must precede later header use.
Imports Solroza.Banking.CBS

''' <summary>
''' Every method that touches the database creates its own data-layer object, so the only state kept
''' between calls lives in this instance's fields and tables. One instance handles one entry at a
''' time: GetRecord, PassRejectRecord and GetRateApprovalData all overwrite the same fields, and a
''' later call replaces whatever an earlier one loaded. Callers that need two entries at once should
''' use two instances.
''' </summary>
Public Class bReceiptPayment
    Inherits BusinessCommon
    Private Const TableName As String = "FReceiptPayment"
    Private Const HisTableName As String = "FHReceiptPayment"
    Dim CashTableName As String = "cashier"
    Dim CashDetailTableName As String = "cashiertransactions"
    Private Const DtlTableName As String = "FReceiptPaymentdet"
    Private Const HisDtlTableName As String = "FHReceiptPaymentDet"
    ''' <summary>
    ''' Passed as the module argument each time a caught exception is wrapped by LANVOVEXError and
    ''' rethrown, together with the name of the method that caught it, so wrapped errors from every
    ''' method here carry the same module name.
    ''' </summary>
    Private Const gModuleName As String = "dReceiptPayment"

    ''' <summary>
    ''' Header table. GetRecord and PassRejectRecord replace it with the data layer's result,
    ''' FillProperties reads its row 0, and InsertUpdateRecord adds or edits that row and saves it.
    ''' It starts with no columns, so an Insert before any GetRecord fails in FillRs when the first
    ''' column is written. InsertPaymentData, InsertData and InsertData1 set it to Nothing in their
    ''' Finally blocks, so it must be reloaded after any of them runs.
    ''' </summary>
    Dim dtMain As New DataTable
    Dim dtDetail As New DataTable
    Dim dtDetail1 As New DataTable
    Dim dtHistroy As New DataTable
    Dim dtHistroy1 As New DataTable
    Dim dtHistroy2 As New DataTable
    Dim dtTemp As New DataTable
    ''' <summary>
    ''' Cashier balance and cashier detail tables shared by InsertPaymentData and InsertData. Each
    ''' call reloads them through GetCash and GetCashDetail, so nothing carries over between calls
    ''' except the last table loaded; drCash and drCashDtl point at rows of these tables while a
    ''' call is editing them.
    ''' </summary>
    Dim dtCash As DataTable
    Dim dtCashDtl As DataTable
    Dim dr As DataRow
    Dim drCash As DataRow
    Dim drCashDtl As DataRow
    Dim i As Int32
    Dim strSql As String
    ''' <summary>
    ''' Values passed to GetCashDetail and written to the Mode column of cashier detail rows. In
    ''' this class InsertPaymentData writes Payment, and InsertData writes Receipt for the currency
    ''' taken in and Payment for the settlement currency paid out.
    ''' </summary>
    Public Enum Mode
        Receipt = 0
        Payment = 1
        Opening = 2
        StockTransferPayment = 3
        StockTransferReceipt = 4
        MoneyTransfer = 5
        MoneyReceipt = 6
    End Enum

#Region " Member Variables and Class Instances "
    Private m_RefNo As String
    Private m_Type As String
    Private m_Branchcode As String
    Private m_SubCode As String
    Private m_PartyCode As String
    Private m_CbsAccountNo As String
    Private m_PartyName As String
    Private m_CurrencyCode As String
    Private m_CrLedgerCode As String
    Private m_DrLedgerCode As String
    Private m_Narration1 As String
    Private m_Narration2 As String
    Private m_ECFlag As String
    Private m_AcNo As Long
    Private m_PartyCurrency As String
    Private m_PartyAddress1 As String
    Private m_PartyAddress2 As String
    Private m_PartyAddress3 As String
    Private m_PassportNo As String
    Private m_IssuePlace As String
    Private m_PassIssueDate As Object
    Private m_PassExpDate As Object
    Private m_CurrencyDate As Object
    Private m_Rate As Double
    Private m_Amount As Double
    Private m_BuyingRate As Double
    Private m_SellingRate As Double
    Private m_RsEqual As Double
    Private m_EEFCAAmount As Double
    Private m_MarketAmt As Double
    Private m_RrType As Short
    Private m_RrTypeName As String
    Private m_CurrencyName As String
    Private m_DrLedgerName As String
    Private m_CrLedgerName As String
    Private m_BranchName As String
    Private m_NoteCoin As Short
    Private m_TerminalId As Short
    Private m_AuthoInd As String
    Private m_SupUserId As Int32
    Private m_SupRunDate As Object
    Private m_OprUserId As Int32
    Private m_OprRunDate As Object
    Private m_Status As Int32
    Private m_PayCurrencyCode As String
    Private m_PayCurrencyName As String
    Private m_Commission As Double
    Private m_NetEqual As Double
    Private m_NationalId As String
    Private m_RateChangeRefNo As Int32
    ''' <summary>
    ''' Holds the message of the last failure that a method reported by returning False, copied
    ''' either from a literal message or from a helper object's ErrorStr. Nothing in this class
    ''' clears it on success, so callers should read it only after a False result.
    ''' </summary>
    Private m_ErrorStr As String
    Public Property ErrorStr() As String
        Get
            Return Me.m_ErrorStr
        End Get
        Set(ByVal Value As String)
            Me.m_ErrorStr = Value
        End Set
    End Property
    ''' <summary>
    ''' Denomination counts for the cash taken in. InsertData writes them into the C10000 to Coins
    ''' columns of the Receipt-mode cashier detail row. The _C fields below carry the counts paid
    ''' out, used by InsertPaymentData and by the Payment-mode settlement row in InsertData.
    ''' </summary>
    Private _RC10000 As Int32
    Private _RC5000 As Int32
    Private _RC2000 As Int32
    Private _RC1000 As Int32
    Private _RC500 As Int32
    Private _RC200 As Int32
    Private _RC100 As Int32
    Private _RC50 As Int32
    Private _RC25 As Int32
    Private _RC20 As Int32
    Private _RC10 As Int32
    Private _RC5 As Int32
    Private _RC2 As Int32
    Private _RC1 As Int32
    Private _RCoins As Int32
    Private _C10000 As Int32
    Private _C5000 As Int32
    Private _C2000 As Int32
    Private _C1000 As Int32
    Private _C500 As Int32
    Private _C200 As Int32
    Private _C100 As Int32
    Private _C50 As Int32
    Private _C25 As Int32
    Private _C20 As Int32
    Private _C10 As Int32
    Private _C5 As Int32
    Private _C2 As Int32
    Private _C1 As Int32
    Private _Coins As Int32
    ''' <summary>
    ''' TrnType 1 combined with TrnSubType 2 changes two flows: InsertData1 then skips detail rows
    ''' whose RPType is 0, and PassRejectRecord adds a credit of each detail row's Amount to AcNo.
    ''' FillRs stores each of these three fields as DBNull when it is 0, and FillProperties reads a
    ''' null column back as 0.
    ''' </summary>
    Private m_TrnNature As Int32
    Private m_TrnType As Int32
    Private m_TrnSubType As Int32
    Private m_Email As String
    ''' <summary>
    ''' The fifteen paid-out denomination counts below are plain fields with no range check, so zero
    ''' or negative values pass through unchanged. InsertPaymentData subtracts them from, or adds
    ''' them back to, the cashier's stored counts, and InsertData copies them onto the settlement
    ''' row.
    ''' </summary>
    Public Property C10000() As Int32
        Get
            Return _C10000
        End Get
        Set(ByVal Value As Int32)
            _C10000 = Value
        End Set
    End Property
    Public Property C5000() As Int32
        Get
            Return _C5000
        End Get
        Set(ByVal Value As Int32)
            _C5000 = Value
        End Set
    End Property
    Public Property C2000() As Int32
        Get
            Return _C2000
        End Get
        Set(ByVal Value As Int32)
            _C2000 = Value
        End Set
    End Property
    Public Property C1000() As Int32
        Get
            Return _C1000
        End Get
        Set(ByVal Value As Int32)
            _C1000 = Value
        End Set
    End Property
    Public Property C500() As Int32
        Get
            Return _C500
        End Get
        Set(ByVal Value As Int32)
            _C500 = Value
        End Set
    End Property
    Public Property C200() As Int32
        Get
            Return _C200
        End Get
        Set(ByVal Value As Int32)
            _C200 = Value
        End Set
    End Property
    Public Property C100() As Int32
        Get
            Return _C100
        End Get
        Set(ByVal Value As Int32)
            _C100 = Value
        End Set
    End Property
    Public Property C50() As Int32
        Get
            Return _C50
        End Get
        Set(ByVal Value As Int32)
            _C50 = Value
        End Set
    End Property
    Public Property C25() As Int32
        Get
            Return _C25
        End Get
        Set(ByVal Value As Int32)
            _C25 = Value
        End Set
    End Property
    Public Property C20() As Int32
        Get
            Return _C20
        End Get
        Set(ByVal Value As Int32)
            _C20 = Value
        End Set
    End Property
    Public Property C10() As Int32
        Get
            Return _C10
        End Get
        Set(ByVal Value As Int32)
            _C10 = Value
        End Set
    End Property
    Public Property C5() As Int32
        Get
            Return _C5
        End Get
        Set(ByVal Value As Int32)
            _C5 = Value
        End Set
    End Property
    Public Property C2() As Int32
        Get
            Return _C2
        End Get
        Set(ByVal Value As Int32)
            _C2 = Value
        End Set
    End Property
    Public Property C1() As Int32
        Get
            Return _C1
        End Get
        Set(ByVal Value As Int32)
            _C1 = Value
        End Set
    End Property
    Public Property Coins() As Int32
        Get
            Return _Coins
        End Get
        Set(ByVal Value As Int32)
            _Coins = Value
        End Set
    End Property
    ''' <summary>
    ''' The fifteen received-denomination counts below are likewise unchecked. InsertData is the
    ''' only method here that reads them, copying each into the matching column of the Receipt-mode
    ''' cashier detail row.
    ''' </summary>
    Public Property RC10000() As Int32
        Get
            Return _RC10000
        End Get
        Set(ByVal Value As Int32)
            _RC10000 = Value
        End Set
    End Property
    Public Property RC5000() As Int32
        Get
            Return _RC5000
        End Get
        Set(ByVal Value As Int32)
            _RC5000 = Value
        End Set
    End Property
    Public Property RC2000() As Int32
        Get
            Return _RC2000
        End Get
        Set(ByVal Value As Int32)
            _RC2000 = Value
        End Set
    End Property
    Public Property RC1000() As Int32
        Get
            Return _RC1000
        End Get
        Set(ByVal Value As Int32)
            _RC1000 = Value
        End Set
    End Property
    Public Property RC500() As Int32
        Get
            Return _RC500
        End Get
        Set(ByVal Value As Int32)
            _RC500 = Value
        End Set
    End Property
    Public Property RC200() As Int32
        Get
            Return _RC200
        End Get
        Set(ByVal Value As Int32)
            _RC200 = Value
        End Set
    End Property
    Public Property RC100() As Int32
        Get
            Return _RC100
        End Get
        Set(ByVal Value As Int32)
            _RC100 = Value
        End Set
    End Property
    Public Property RC50() As Int32
        Get
            Return _RC50
        End Get
        Set(ByVal Value As Int32)
            _RC50 = Value
        End Set
    End Property
    Public Property RC25() As Int32
        Get
            Return _RC25
        End Get
        Set(ByVal Value As Int32)
            _RC25 = Value
        End Set
    End Property
    Public Property RC20() As Int32
        Get
            Return _RC20
        End Get
        Set(ByVal Value As Int32)
            _RC20 = Value
        End Set
    End Property
    Public Property RC10() As Int32
        Get
            Return _RC10
        End Get
        Set(ByVal Value As Int32)
            _RC10 = Value
        End Set
    End Property
    Public Property RC5() As Int32
        Get
            Return _RC5
        End Get
        Set(ByVal Value As Int32)
            _RC5 = Value
        End Set
    End Property
    Public Property RC2() As Int32
        Get
            Return _RC2
        End Get
        Set(ByVal Value As Int32)
            _RC2 = Value
        End Set
    End Property
    Public Property RC1() As Int32
        Get
            Return _RC1
        End Get
        Set(ByVal Value As Int32)
            _RC1 = Value
        End Set
    End Property
    Public Property RCoins() As Int32
        Get
            Return _RCoins
        End Get
        Set(ByVal Value As Int32)
            _RCoins = Value
        End Set
    End Property
    ''' <summary>
    ''' Set by GetREFNo when InsertUpdateRecord inserts, and copied into every detail row before
    ''' they are saved; FillRs writes DBNull when it is an empty string. GetLastNo1,
    ''' InsertPaymentData and InsertData use it, together with CurrencyDate, as the lookup key.
    ''' </summary>
    Public Property RefNo() As String
        Get
            Return Me.m_RefNo
        End Get
        Set(ByVal Value As String)
            Me.m_RefNo = Value
        End Set
    End Property
    Public Property Type() As String
        Get
            Return Me.m_Type
        End Get
        Set(ByVal Value As String)
            Me.m_Type = Value
        End Set
    End Property
    Public Property Branchcode() As String
        Get
            Return Me.m_Branchcode
        End Get
        Set(ByVal Value As String)
            Me.m_Branchcode = Value
        End Set
    End Property
    Public Property SubCode() As String
        Get
            Return Me.m_SubCode
        End Get
        Set(ByVal Value As String)
            Me.m_SubCode = Value
        End Set
    End Property
    Public Property PartyCode() As String
        Get
            Return Me.m_PartyCode
        End Get
        Set(ByVal Value As String)
            Me.m_PartyCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Kept as text. FillRs writes it only when IsNumeric accepts it, so an empty or alphabetic
    ''' value is stored as DBNull. FillProperties turns a null column into 0, which IsNumeric
    ''' accepts, so loading and then saving such a record writes 0. GetRateApprovalData fills it
    ''' from the approval row's AcNo.
    ''' </summary>
    Public Property CbsAccountNo() As String
        Get
            Return Me.m_CbsAccountNo
        End Get
        Set(ByVal Value As String)
            Me.m_CbsAccountNo = Value
        End Set
    End Property
    Public Property PartyName() As String
        Get
            Return Me.m_PartyName
        End Get
        Set(ByVal Value As String)
            Me.m_PartyName = Value
        End Set
    End Property
    Public Property CurrencyName() As String
        Get
            Return Me.m_CurrencyName
        End Get
        Set(ByVal Value As String)
            Me.m_CurrencyName = Value
        End Set
    End Property
    Public Property DrLedgerName() As String
        Get
            Return Me.m_DrLedgerName
        End Get
        Set(ByVal Value As String)
            Me.m_DrLedgerName = Value
        End Set
    End Property
    Public Property CrLedgerName() As String
        Get
            Return Me.m_CrLedgerName
        End Get
        Set(ByVal Value As String)
            Me.m_CrLedgerName = Value
        End Set
    End Property
    Public Property BranchName() As String
        Get
            Return Me.m_BranchName
        End Get
        Set(ByVal Value As String)
            Me.m_BranchName = Value
        End Set
    End Property
    Public Property CurrencyCode() As String
        Get
            Return Me.m_CurrencyCode
        End Get
        Set(ByVal Value As String)
            Me.m_CurrencyCode = Value
        End Set
    End Property
    ''' <summary>
    ''' The credit and debit ledger codes are only loaded and saved with the header; the postings in
    ''' PassRejectRecord use accounts looked up at run time (pool, AcNo and charge accounts) rather
    ''' than these codes.
    ''' </summary>
    Public Property CrLedgerCode() As String
        Get
            Return Me.m_CrLedgerCode
        End Get
        Set(ByVal Value As String)
            Me.m_CrLedgerCode = Value
        End Set
    End Property
    Public Property DrLedgerCode() As String
        Get
            Return Me.m_DrLedgerCode
        End Get
        Set(ByVal Value As String)
            Me.m_DrLedgerCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Narration1 becomes the Particulars of each daily transaction InsertData1 books, and
    ''' GetRateApprovalData fills it from the approval row's Remarks column.
    ''' </summary>
    Public Property Narration1() As String
        Get
            Return Me.m_Narration1
        End Get
        Set(ByVal Value As String)
            Me.m_Narration1 = Value
        End Set
    End Property
    Public Property Narration2() As String
        Get
            Return Me.m_Narration2
        End Get
        Set(ByVal Value As String)
            Me.m_Narration2 = Value
        End Set
    End Property
    Public Property ECFlag() As String
        Get
            Return Me.m_ECFlag
        End Get
        Set(ByVal Value As String)
            Me.m_ECFlag = Value
        End Set
    End Property

    ''' <summary>
    ''' Party account number. FillRs writes DBNull when it is 0, and PassRejectRecord credits it
    ''' directly when TrnType is 1 and TrnSubType is 2. GetRateApprovalData assigns it the text form
    ''' of the approval row's AcNo, which is converted to Long on assignment.
    ''' </summary>
    Public Property AcNo() As Long
        Get
            Return Me.m_AcNo
        End Get
        Set(ByVal Value As Long)
            Me.m_AcNo = Value
        End Set
    End Property
    Public Property PartyCurrency() As String
        Get
            Return Me.m_PartyCurrency
        End Get
        Set(ByVal Value As String)
            Me.m_PartyCurrency = Value
        End Set
    End Property
    Public Property PartyAddress1() As String
        Get
            Return Me.m_PartyAddress1
        End Get
        Set(ByVal Value As String)
            Me.m_PartyAddress1 = Value
        End Set
    End Property
    Public Property PartyAddress2() As String
        Get
            Return Me.m_PartyAddress2
        End Get
        Set(ByVal Value As String)
            Me.m_PartyAddress2 = Value
        End Set
    End Property
    Public Property PartyAddress3() As String
        Get
            Return Me.m_PartyAddress3
        End Get
        Set(ByVal Value As String)
            Me.m_PartyAddress3 = Value
        End Set
    End Property
    Public Property PassportNo() As String
        Get
            Return Me.m_PassportNo
        End Get
        Set(ByVal Value As String)
            Me.m_PassportNo = Value
        End Set
    End Property
    Public Property IssuePlace() As String
        Get
            Return Me.m_IssuePlace
        End Get
        Set(ByVal Value As String)
            Me.m_IssuePlace = Value
        End Set
    End Property
    ''' <summary>
    ''' The three date properties below are Object so they can hold either a date or the empty
    ''' string that FillProperties and GetRateApprovalData leave for a missing date. FillRs writes
    ''' DBNull for any value IsDate rejects, so the empty string never reaches the database.
    ''' </summary>
    Public Property PassIssueDate() As Object
        Get
            Return Me.m_PassIssueDate
        End Get
        Set(ByVal Value As Object)
            Me.m_PassIssueDate = Value
        End Set
    End Property
    Public Property PassExpDate() As Object
        Get
            Return Me.m_PassExpDate
        End Get
        Set(ByVal Value As Object)
            Me.m_PassExpDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Used as the transaction date throughout: header and detail lookups, cashier detail rows and
    ''' the TrnDate of InsertData1's transactions. GetREFNo reads m_CurrencyDate.Year and DayOfYear
    ''' through late binding, so it must hold a Date, not an empty string, whenever an Insert
    ''' generates a reference number.
    ''' </summary>
    Public Property CurrencyDate() As Object
        Get
            Return Me.m_CurrencyDate
        End Get
        Set(ByVal Value As Object)
            Me.m_CurrencyDate = Value
        End Set
    End Property
    Public Property Rate() As Double
        Get
            Return Me.m_Rate
        End Get
        Set(ByVal Value As Double)
            Me.m_Rate = Value
        End Set
    End Property
    Public Property Amount() As Double
        Get
            Return Me.m_Amount
        End Get
        Set(ByVal Value As Double)
            Me.m_Amount = Value
        End Set
    End Property
    Public Property BuyingRate() As Double
        Get
            Return Me.m_BuyingRate
        End Get
        Set(ByVal Value As Double)
            Me.m_BuyingRate = Value
        End Set
    End Property
    Public Property SellingRate() As Double
        Get
            Return Me.m_SellingRate
        End Get
        Set(ByVal Value As Double)
            Me.m_SellingRate = Value
        End Set
    End Property
    Public Property RsEqual() As Double
        Get
            Return Me.m_RsEqual
        End Get
        Set(ByVal Value As Double)
            Me.m_RsEqual = Value
        End Set
    End Property
    Public Property EEFCAAmount() As Double
        Get
            Return Me.m_EEFCAAmount
        End Get
        Set(ByVal Value As Double)
            Me.m_EEFCAAmount = Value
        End Set
    End Property
    Public Property MarketAmt() As Double
        Get
            Return Me.m_MarketAmt
        End Get
        Set(ByVal Value As Double)
            Me.m_MarketAmt = Value
        End Set
    End Property
    Public Property RrType() As Short
        Get
            Return Me.m_RrType
        End Get
        Set(ByVal Value As Short)
            Me.m_RrType = Value
        End Set
    End Property
    Public Property RrTypeName() As String
        Get
            Return Me.m_RrTypeName
        End Get
        Set(ByVal Value As String)
            Me.m_RrTypeName = Value
        End Set
    End Property
    Public Property NoteCoin() As Short
        Get
            Return Me.m_NoteCoin
        End Get
        Set(ByVal Value As Short)
            Me.m_NoteCoin = Value
        End Set
    End Property
    ''' <summary>
    ''' Written as EntryNode. FillRs replaces 0 with 1 and FillProperties reads a missing or
    ''' non-numeric EntryNode as 1, so the stored node is never 0 or null after a round trip. It
    ''' also becomes EntryNode on every cashier and daily transaction built from this entry.
    ''' </summary>
    Public Property TerminalId() As Short
        Get
            Return Me.m_TerminalId
        End Get
        Set(ByVal Value As Short)
            Me.m_TerminalId = Value
        End Set
    End Property
    ''' <summary>
    ''' Written to the header unchanged, with no DBNull mapping; FillProperties turns a null column
    ''' into the text 0. PassRejectRecord sets the column to 1 directly on the loaded row rather
    ''' than through this field.
    ''' </summary>
    Public Property AuthoInd() As String
        Get
            Return Me.m_AuthoInd
        End Get
        Set(ByVal Value As String)
            Me.m_AuthoInd = Value
        End Set
    End Property
    ''' <summary>
    ''' Supervisor of the header; FillRs saves DBNull when it is 0. PassRejectRecord writes the
    ''' authorising operator into the row itself and also into every daily transaction it posts.
    ''' </summary>
    Public Property SupUserId() As Int32
        Get
            Return Me.m_SupUserId
        End Get
        Set(ByVal Value As Int32)
            Me.m_SupUserId = Value
        End Set
    End Property
    ''' <summary>
    ''' Also written unchanged by FillRs, so 0 is saved as 0. PassRejectRecord sets the header
    ''' column to 0 when passing and to 9 when rejecting, editing dtMain directly.
    ''' </summary>
    Public Property Status() As Int32
        Get
            Return Me.m_Status
        End Get
        Set(ByVal Value As Int32)
            Me.m_Status = Value
        End Set
    End Property
    ''' <summary>
    ''' The entering operator. PassRejectRecord refuses authorisation when it equals the authorising
    ''' operator, InsertData1 uses it as cashier id, cashier number and operator of each transaction
    ''' it books, and InsertPaymentData uses it as the Code of a new cashier balance row.
    ''' </summary>
    Public Property OprUserId() As Int32
        Get
            Return Me.m_OprUserId
        End Get
        Set(ByVal Value As Int32)
            Me.m_OprUserId = Value
        End Set
    End Property
    Public Property SupRunDate() As Object
        Get
            Return Me.m_SupRunDate
        End Get
        Set(ByVal Value As Object)
            Me.m_SupRunDate = Value
        End Set
    End Property
    ''' <summary>
    ''' OprRunDate becomes the EntryTime of every daily transaction PassRejectRecord posts and the
    ''' OprRunDate column of both cashier detail rows written by InsertData.
    ''' </summary>
    Public Property OprRunDate() As Object
        Get
            Return Me.m_OprRunDate
        End Get
        Set(ByVal Value As Object)
            Me.m_OprRunDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Currency of the settlement leg: InsertData writes it on the Payment-mode row, while
    ''' CurrencyCode goes on the Receipt-mode row. GetRateApprovalData fills it from the PayCurrency
    ''' column.
    ''' </summary>
    Public Property PayCurrencyCode() As String
        Get
            Return Me.m_PayCurrencyCode
        End Get
        Set(ByVal Value As String)
            Me.m_PayCurrencyCode = Value
        End Set
    End Property
    Public Property NationalId() As String
        Get
            Return Me.m_NationalId
        End Get
        Set(ByVal Value As String)
            Me.m_NationalId = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposed as text over an Int32 field: the getter returns the number's text and the setter
    ''' converts the text to Int32, so text that does not convert to a number throws at assignment.
    ''' FillRs writes DBNull when the field is 0.
    ''' </summary>
    Public Property RateChangeRefNo() As String
        Get
            Return Me.m_RateChangeRefNo
        End Get
        Set(ByVal Value As String)
            Me.m_RateChangeRefNo = Value
        End Set
    End Property
    Public Property PayCurrencyName() As String
        Get
            Return Me.m_PayCurrencyName
        End Get
        Set(ByVal Value As String)
            Me.m_PayCurrencyName = Value
        End Set
    End Property
    ''' <summary>
    ''' Header-level commission. PassRejectRecord posts commission from each detail row's own
    ''' Commission column, not from this field, so changing it alone does not change the posted
    ''' charge.
    ''' </summary>
    Public Property Commission() As Double
        Get
            Return Me.m_Commission
        End Get
        Set(ByVal Value As Double)
            Me.m_Commission = Value
        End Set
    End Property
    ''' <summary>
    ''' InsertData uses this header value as the Amount of the settlement row, while InsertData1 and
    ''' PassRejectRecord read NetEqual from each detail row instead.
    ''' </summary>
    Public Property NetEqual() As Double
        Get
            Return Me.m_NetEqual
        End Get
        Set(ByVal Value As Double)
            Me.m_NetEqual = Value
        End Set
    End Property
    Public Property TrnNature() As Int32
        Get
            Return Me.m_TrnNature
        End Get
        Set(ByVal Value As Int32)
            Me.m_TrnNature = Value
        End Set
    End Property
    Public Property TrnType() As Int32
        Get
            Return Me.m_TrnType
        End Get
        Set(ByVal Value As Int32)
            Me.m_TrnType = Value
        End Set
    End Property
    Public Property TrnSubType() As Int32
        Get
            Return Me.m_TrnSubType
        End Get
        Set(ByVal Value As Int32)
            Me.m_TrnSubType = Value
        End Set
    End Property
    Public Property Email() As String
        Get
            Return Me.m_Email
        End Get
        Set(ByVal Value As String)
            Me.m_Email = Value
        End Set
    End Property

    Private m_FReceiptPaymentdet As DataTable
    ''' <summary>
    ''' Detail rows of the entry, replaced by the data layer's table in GetRecord and
    ''' PassRejectRecord. InsertUpdateRecord stamps RefNo on each row and InsertData1 fills
    ''' DailyAuto, ScrollId and TDBatchNumber before they are saved. PassRejectRecord reads
    ''' dailyauto, RPTYPE, CurrencyCode, Amount, NetEqual, Commission, ScrollID and TDBatchNumber.
    ''' It must be set before InsertUpdateRecord, which iterates it without a null check.
    ''' </summary>
    Public Property dtFReceiptPaymentdet() As DataTable
        Get
            dtFReceiptPaymentdet = Me.m_FReceiptPaymentdet
        End Get
        Set(ByVal Value As DataTable)
            Me.m_FReceiptPaymentdet = Value
        End Set
    End Property
    Private m_ChargesCode As String
    Public Property ChargesCode() As String
        Get
            Return Me.m_ChargesCode
        End Get
        Set(ByVal Value As String)
            Me.m_ChargesCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Used only by InsertData1, to look up the teller GL account for each detail row's currency.
    ''' The cashier id and number on those transactions come from OprUserId instead, so both must be
    ''' set before an Insert.
    ''' </summary>
    Private m_CashierCode As Int16
    Public Property CashierCode() As Int16
        Get
            CashierCode = Me.m_CashierCode
        End Get
        Set(ByVal Value As Int16)
            Me.m_CashierCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Saved as DBNull when 0; FillProperties reads a missing or non-numeric column back as 0.
    ''' </summary>
    Private m_BeneficiaryCode As Int32
    Public Property BeneficiaryCode() As Int32
        Get
            Return Me.m_BeneficiaryCode
        End Get
        Set(ByVal Value As Int32)
            Me.m_BeneficiaryCode = Value
        End Set
    End Property
#End Region

#Region " GetRecord "
    ''' <summary>
    ''' Fetches the header into dtMain and the detail rows into dtFReceiptPaymentdet, replacing both
    ''' even when nothing is found. It returns True only when the header table has at least one row,
    ''' after FillProperties copies row 0 into the fields; otherwise control reaches the end of the
    ''' function and the default False is returned, leaving the fields as they were. m_refno1 is
    ''' passed by reference so the data layer can hand a value back through it.
    ''' </summary>
    Public Function GetRecord(ByVal CurrencyDate As Date, ByVal RefNo As String, ByVal Type As String, Optional ByRef m_refno1 As String = "", Optional ByVal sQuery As String = "") As Boolean
        Const gVSTErrorPath As String = ""
        Dim mydata As Solroza.Banking.CBS.CBSData.dReceiptPayment = Nothing
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment
            ' CurrencyDate, RefNo and Type form the lookup key; sQuery and m_refno1 are forwarded
            ' unchanged, and how they narrow the lookup is decided by the data layer.
            dtMain = mydata.GetRecord(CurrencyDate, RefNo, Type, m_refno1, sQuery)
            Me.dtFReceiptPaymentdet = mydata.dtFReceiptPaymentdet
            ' Only row 0 is copied by FillProperties; any further header rows the query returns
            ' stay in dtMain but are not reflected in the properties, and an Update would edit
            ' only row 0.
            If dtMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            mydata = Nothing
        End Try
    End Function
    ''the following function gets all the detail
    ''records from the table
    Public Function GetDetail(ByVal TrnDate As Date, ByVal RefNo As String, ByVal Type As String, Optional ByVal sQuery As String = "") As DataTable
        Const gVSTErrorPath As String = ""
        Dim mydata As New Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment
            GetDetail = mydata.GetDetail(TrnDate, RefNo, Type, sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDetail", gModuleName)
        Finally
            mydata = Nothing
        End Try
    End Function
#End Region

#Region " InsertUpdateRecord "
    ''' <summary>
    ''' Saves the entry in a fixed order: header first, then cashier transactions through
    ''' InsertData1, then the detail rows, returning False at the first step that reports False.
    ''' Insert needs dtMain to carry the header columns and Update needs dtMain row 0 from a prior
    ''' GetRecord, and dtFReceiptPaymentdet must hold the rows to save. A False from a later step is
    ''' returned after the header has already been written.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum, ByVal pModuleId As Int32, Optional ByVal m_refno1 As String = "") As Boolean
        Dim sProc As String = ""
        Dim iCnt As Int32
        Dim strWhere As String = ""
        Dim pAutoNo As Int32 = 0
        Dim dtTemp As New DataTable

        Const gVSTErrorPath As String = "InsertUpdateRecord"
        Dim dr As DataRow = Nothing
        Dim mydata As Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment
            ''Fill RowS and updae the table to the database
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                dr = dtMain.NewRow
                ' The reference number is generated before FillRs so the new header row receives
                ' it, and it stays in m_RefNo for stamping the detail rows after the header save.
                ' Update keeps the m_RefNo that FillProperties loaded.
                m_RefNo = GetREFNo()
            Else
                dr = dtMain.Rows(0)
            End If
            ' On Update FillRs overwrites every mapped column of the existing row, so each
            ' property must hold the full intended record, not just the values being changed.
            Call FillRs(dr)
            ''if this is insertion mode then add the record to
            ''main table
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Added only after FillRs, so the row enters the table fully populated; on Update
                ' the row is already in dtMain and only its values change.
                dtMain.Rows.Add(dr)
            End If
            ''update the table
            If mydata.UpdateData(dtMain) Then
                ' Each detail row gets the header's reference number, overwriting whatever RefNo
                ' it had; on Update this reapplies the number loaded by FillProperties.
                For iCnt = 0 To dtFReceiptPaymentdet.Rows.Count - 1
                    dtFReceiptPaymentdet.Rows(iCnt).Item("RefNo") = m_RefNo
                Next
                '' enter data to details table
                If InsertData1(pModuleId) = False Then Return False
                If mydata.UpdateData(dtFReceiptPaymentdet) = False Then Return False
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dtTemp = Nothing
            mydata = Nothing
        End Try
    End Function
#End Region

#Region " private functions "
    ''the following procedure fills the 
    ''property variables frim the 
    ''datatable 
    ''This function fills all the properties of the class
    ''	from the table
    Public Sub FillProperties()
        Const gVSTErrorPath As String = "FillProperties"
        Dim dt As DataTable

        Try
            ''fill the main properties from the table
            dt = dtMain
            ' Example: an AcNo of DBNull fails IsNumeric and gives 0, while a stored 1001 passes
            ' and converts implicitly to the Long field; a non-numeric text would also give 0
            ' rather than throwing.
            m_AcNo = IIf(Not IsNumeric(dt.Rows(0).Item("AcNo")), 0, dt.Rows(0).Item("AcNo"))
            m_AuthoInd = IIf(IsDBNull(dt.Rows(0).Item("AuthoInd")), 0, dt.Rows(0).Item("AuthoInd"))
            m_SupUserId = IIf(Not IsNumeric(dt.Rows(0).Item("Supervisor")), 0, dt.Rows(0).Item("Supervisor"))
            m_OprUserId = IIf(Not IsNumeric(dt.Rows(0).Item("Operator")), 0, dt.Rows(0).Item("Operator"))
            ' A missing SupRunDate becomes an empty string; FillRs turns anything IsDate rejects
            ' back into DBNull, so a null value survives a load and save as null.
            m_SupRunDate = IIf(Not IsDate(dt.Rows(0).Item("SupRunDate")), "", dt.Rows(0).Item("SupRunDate"))
            m_OprRunDate = IIf(Not IsDate(dt.Rows(0).Item("OprRundate")), "", dt.Rows(0).Item("OprRundate"))
            m_TerminalId = CType(IIf(Not IsNumeric(dt.Rows(0).Item("EntryNode")), 1, dt.Rows(0).Item("EntryNode")), Short)
            m_ChargesCode = IIf(IsDBNull(dt.Rows(0).Item("ChargesCode")), "", dt.Rows(0).Item("ChargesCode"))
            m_RefNo = IIf(IsDBNull(dt.Rows(0).Item("RefNo")), "", dt.Rows(0).Item("RefNo"))
            m_Type = IIf(IsDBNull(dt.Rows(0).Item("Type")), "", dt.Rows(0).Item("Type"))
            m_Branchcode = IIf(IsDBNull(dt.Rows(0).Item("Branchcode")), "", dt.Rows(0).Item("Branchcode"))
            m_SubCode = IIf(IsDBNull(dt.Rows(0).Item("SubCode")), "", dt.Rows(0).Item("SubCode"))
            m_PartyCode = IIf(IsDBNull(dt.Rows(0).Item("PartyCode")), "", dt.Rows(0).Item("PartyCode"))
            m_CbsAccountNo = IIf(IsDBNull(dt.Rows(0).Item("CbsAccountNo")), 0, dt.Rows(0).Item("CbsAccountNo"))
            m_PartyName = IIf(IsDBNull(dt.Rows(0).Item("PartyName")), "", dt.Rows(0).Item("PartyName"))
            m_CurrencyCode = IIf(IsDBNull(dt.Rows(0).Item("CurrencyCode")), "", dt.Rows(0).Item("CurrencyCode"))
            m_CrLedgerCode = IIf(IsDBNull(dt.Rows(0).Item("CrLedgerCode")), "", dt.Rows(0).Item("CrLedgerCode"))
            m_DrLedgerCode = IIf(IsDBNull(dt.Rows(0).Item("DrLedgerCode")), "", dt.Rows(0).Item("DrLedgerCode"))
            m_Narration1 = IIf(IsDBNull(dt.Rows(0).Item("Narration1")), "", dt.Rows(0).Item("Narration1"))
            m_Narration2 = IIf(IsDBNull(dt.Rows(0).Item("Narration2")), "", dt.Rows(0).Item("Narration2"))
            m_ECFlag = IIf(IsDBNull(dt.Rows(0).Item("ECFlag")), "", dt.Rows(0).Item("ECFlag"))
            m_PartyCurrency = IIf(IsDBNull(dt.Rows(0).Item("PartyCurrency")), "", dt.Rows(0).Item("PartyCurrency"))
            m_PartyAddress1 = IIf(IsDBNull(dt.Rows(0).Item("PartyAddress1")), "", dt.Rows(0).Item("PartyAddress1"))
            m_PartyAddress2 = IIf(IsDBNull(dt.Rows(0).Item("PartyAddress2")), "", dt.Rows(0).Item("PartyAddress2"))
            m_PartyAddress3 = IIf(IsDBNull(dt.Rows(0).Item("PartyAddress3")), "", dt.Rows(0).Item("PartyAddress3"))
            m_PassportNo = IIf(IsDBNull(dt.Rows(0).Item("PassportNo")), "", dt.Rows(0).Item("PassportNo"))
            m_IssuePlace = IIf(IsDBNull(dt.Rows(0).Item("IssuePlace")), "", dt.Rows(0).Item("IssuePlace"))
            m_PassIssueDate = IIf(Not IsDate(dt.Rows(0).Item("PassIssueDate")), "", dt.Rows(0).Item("PassIssueDate"))
            m_PassExpDate = IIf(Not IsDate(dt.Rows(0).Item("PassExpDate")), "", dt.Rows(0).Item("PassExpDate"))
            m_CurrencyDate = IIf(Not IsDate(dt.Rows(0).Item("CurrencyDate")), "", dt.Rows(0).Item("CurrencyDate"))
            m_PayCurrencyCode = IIf(IsDBNull(dt.Rows(0).Item("PayCurrencyCode")), "", dt.Rows(0).Item("PayCurrencyCode"))
            m_PayCurrencyName = IIf(IsDBNull(dt.Rows(0).Item("PayCurrencyName")), "", dt.Rows(0).Item("PayCurrencyName"))
            m_Commission = IIf(Not IsNumeric(dt.Rows(0).Item("Commission")), 0, dt.Rows(0).Item("Commission"))
            m_NetEqual = IIf(Not IsNumeric(dt.Rows(0).Item("NetEqual")), 0, dt.Rows(0).Item("NetEqual"))
            m_NationalId = IIf(IsDBNull(dt.Rows(0).Item("NationalId")), "", dt.Rows(0).Item("NationalId"))
            m_RateChangeRefNo = IIf(Not IsNumeric(dt.Rows(0).Item("RateChangeRefNo")), 0, dt.Rows(0).Item("RateChangeRefNo"))
            m_Rate = IIf(Not IsNumeric(dt.Rows(0).Item("Rate")), 0, dt.Rows(0).Item("Rate"))
            m_Amount = IIf(Not IsNumeric(dt.Rows(0).Item("Amount")), 0, dt.Rows(0).Item("Amount"))
            m_BuyingRate = IIf(Not IsNumeric(dt.Rows(0).Item("BuyingRate")), 0, dt.Rows(0).Item("BuyingRate"))
            m_SellingRate = IIf(Not IsNumeric(dt.Rows(0).Item("SellingRate")), 0, dt.Rows(0).Item("SellingRate"))
            m_RsEqual = IIf(Not IsNumeric(dt.Rows(0).Item("RsEqual")), 0, dt.Rows(0).Item("RsEqual"))
            m_EEFCAAmount = IIf(Not IsNumeric(dt.Rows(0).Item("EEFCAAmount")), 0, dt.Rows(0).Item("EEFCAAmount"))
            m_MarketAmt = IIf(Not IsNumeric(dt.Rows(0).Item("MarketAmt")), 0, dt.Rows(0).Item("MarketAmt"))
            ' RrType and the three Trn columns use only an IsDBNull test, so a non-null value that
            ' does not convert to the field's numeric type throws here rather than defaulting to
            ' 0.
            m_RrType = CType(IIf(IsDBNull(dt.Rows(0).Item("RrType")), 0, dt.Rows(0).Item("RrType")), Short)
            m_TrnNature = IIf(IsDBNull(dt.Rows(0).Item("TrnNature")), 0, dt.Rows(0).Item("TrnNature"))
            m_TrnType = IIf(IsDBNull(dt.Rows(0).Item("TrnType")), 0, dt.Rows(0).Item("TrnType"))
            m_TrnSubType = IIf(IsDBNull(dt.Rows(0).Item("TrnSubType")), 0, dt.Rows(0).Item("TrnSubType"))
            ' RrTypeName comes from the RReturnName column. It and the four name fields below are
            ' display values from the header query; FillRs never writes them back, so changing
            ' them has no effect on a save.
            m_RrTypeName = IIf(IsDBNull(dt.Rows(0).Item("RReturnName")), "", dt.Rows(0).Item("RReturnName"))
            m_BranchName = IIf(IsDBNull(dt.Rows(0).Item("BranchName")), "", dt.Rows(0).Item("BranchName"))
            m_CurrencyName = IIf(IsDBNull(dt.Rows(0).Item("CurrencyName")), "", dt.Rows(0).Item("CurrencyName"))
            m_DrLedgerName = IIf(IsDBNull(dt.Rows(0).Item("DrLedgerName")), "", dt.Rows(0).Item("DrLedgerName"))
            m_CrLedgerName = IIf(IsDBNull(dt.Rows(0).Item("CrLedgerName")), "", dt.Rows(0).Item("CrLedgerName"))
            m_Email = IIf(IsDBNull(dt.Rows(0).Item("Email")), "", dt.Rows(0).Item("Email"))
            m_Status = IIf(Not IsNumeric(dt.Rows(0).Item("Status")), 0, dt.Rows(0).Item("Status"))
            m_BeneficiaryCode = IIf(Not IsNumeric(dt.Rows(0).Item("BeneficiaryCode")), 0, dt.Rows(0).Item("BeneficiaryCode"))

            dt = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the fields into the given header row, the reverse of FillProperties. Text fields
    ''' become DBNull when empty and most integer fields when 0, while Double amounts are guarded by
    ''' IsNumeric, which a Double always passes. For example, an Amount of 0 is stored as 0, but an
    ''' EEFCAAmount or MarketAmt of 0 is stored as DBNull. The row must have every column named
    ''' below, or the assignment throws and the wrapped exception ends the save.
    ''' </summary>
    Private Sub FillRs(ByRef dr As DataRow)
        Const gVSTErrorPath As String = "FillRs"
        Try
            dr("AcNo") = IIf(m_AcNo = 0, DBNull.Value, m_AcNo)
            dr("RefNo") = IIf(m_RefNo = "", DBNull.Value, m_RefNo)
            dr("Type") = IIf(m_Type = "", DBNull.Value, m_Type)
            ' CurrencyDate, and later the passport and supervisor dates, are tested with IsDate,
            ' so a Date or text that parses as a date is stored, and anything else, including the
            ' empty string, becomes DBNull.
            dr("CurrencyDate") = IIf(Not IsDate(m_CurrencyDate), DBNull.Value, m_CurrencyDate)
            dr("ChargesCode") = IIf(m_ChargesCode = "", DBNull.Value, m_ChargesCode)
            dr("Branchcode") = IIf(m_Branchcode = "", DBNull.Value, m_Branchcode)
            dr("SubCode") = IIf(m_SubCode = "", DBNull.Value, m_SubCode)
            dr("PartyCode") = IIf(m_PartyCode = "", DBNull.Value, m_PartyCode)
            ' IsNumeric on the text: 12345 is stored as given, while empty or alphabetic text
            ' becomes DBNull.
            dr("CbsAccountNo") = IIf(Not IsNumeric(m_CbsAccountNo), DBNull.Value, m_CbsAccountNo)
            dr("PartyName") = IIf(m_PartyName = "", DBNull.Value, m_PartyName)
            dr("Rate") = IIf(Not IsNumeric(m_Rate), DBNull.Value, m_Rate)
            dr("CurrencyCode") = IIf(m_CurrencyCode = "", DBNull.Value, m_CurrencyCode)
            dr("Amount") = IIf(Not IsNumeric(m_Amount), DBNull.Value, m_Amount)
            dr("BuyingRate") = IIf(Not IsNumeric(m_BuyingRate), DBNull.Value, m_BuyingRate)
            dr("SellingRate") = IIf(Not IsNumeric(m_SellingRate), DBNull.Value, m_SellingRate)
            dr("RsEqual") = IIf(Not IsNumeric(m_RsEqual), DBNull.Value, m_RsEqual)
            dr("CrLedgerCode") = IIf(m_CrLedgerCode = "", DBNull.Value, m_CrLedgerCode)
            dr("DrLedgerCode") = IIf(m_DrLedgerCode = "", DBNull.Value, m_DrLedgerCode)
            ' An RrType of 0 is stored as DBNull, as are RateChangeRefNo, TrnNature, TrnType,
            ' TrnSubType, Supervisor, Operator and BeneficiaryCode when they are 0.
            dr("RrType") = IIf(m_RrType = 0, DBNull.Value, m_RrType)
            dr("Narration1") = IIf(m_Narration1 = "", DBNull.Value, m_Narration1)
            dr("Narration2") = IIf(m_Narration2 = "", DBNull.Value, m_Narration2)
            dr("ECFlag") = IIf(m_ECFlag = "", DBNull.Value, m_ECFlag)
            dr("EEFCAAmount") = IIf(m_EEFCAAmount = 0, DBNull.Value, m_EEFCAAmount)
            dr("MarketAmt") = IIf(m_MarketAmt = 0, DBNull.Value, m_MarketAmt)
            dr("PartyAddress1") = IIf(m_PartyAddress1 = "", DBNull.Value, m_PartyAddress1)
            dr("PartyAddress2") = IIf(m_PartyAddress2 = "", DBNull.Value, m_PartyAddress2)
            dr("PartyAddress3") = IIf(m_PartyAddress3 = "", DBNull.Value, m_PartyAddress3)
            dr("PassportNo") = IIf(m_PassportNo = "", DBNull.Value, m_PassportNo)
            dr("IssuePlace") = IIf(m_IssuePlace = "", DBNull.Value, m_IssuePlace)
            dr("PayCurrencyCode") = IIf(m_PayCurrencyCode = "", DBNull.Value, m_PayCurrencyCode)
            dr("Commission") = IIf(Not IsNumeric(m_Commission), DBNull.Value, m_Commission)
            dr("NetEqual") = IIf(Not IsNumeric(m_NetEqual), DBNull.Value, m_NetEqual)
            dr("NationalId") = IIf(m_NationalId = "", DBNull.Value, m_NationalId)
            dr("RateChangeRefNo") = IIf(m_RateChangeRefNo = 0, DBNull.Value, m_RateChangeRefNo)
            dr("TrnNature") = IIf(m_TrnNature = 0, DBNull.Value, m_TrnNature)
            dr("TrnType") = IIf(m_TrnType = 0, DBNull.Value, m_TrnType)
            dr("TrnSubType") = IIf(m_TrnSubType = 0, DBNull.Value, m_TrnSubType)
            dr("PassIssueDate") = IIf(Not IsDate(m_PassIssueDate), DBNull.Value, m_PassIssueDate)
            dr("PassExpDate") = IIf(Not IsDate(m_PassExpDate), DBNull.Value, m_PassExpDate)
            dr("PartyCurrency") = IIf(m_PartyCurrency = "", DBNull.Value, m_PartyCurrency)
            dr("Email") = IIf(m_Email = "", DBNull.Value, m_Email)
            dr("EntryNode") = IIf(m_TerminalId = 0, 1, m_TerminalId)
            ' AuthoInd and Status are written without any null or zero mapping, so whatever the
            ' fields hold, including a Status of 0, reaches the row.
            dr("AuthoInd") = m_AuthoInd
            dr("Status") = m_Status
            dr("Supervisor") = IIf(m_SupUserId = 0, DBNull.Value, m_SupUserId)
            dr("SupRunDate") = IIf(Not IsDate(m_SupRunDate), DBNull.Value, m_SupRunDate)
            dr("Operator") = IIf(m_OprUserId = 0, DBNull.Value, m_OprUserId)
            ' The operator run date is treated as a day, and the current clock time is added
            ' to it. For example, a value at midnight saved at 14:05:09 is stored as that day
            ' at 14:05:09. Any time part already on the value is dropped first, so the clock
            ' time replaces it. m_OprRunDate must convert with CDate. The empty string that
            ' FillProperties leaves for a missing date throws here, and the whole save fails.
            dr("OprRundate") = CDate(m_OprRunDate).Date.AddHours(Date.Now.Hour).AddMinutes(Date.Now.Minute).AddSeconds(Date.Now.Second)
            dr("BeneficiaryCode") = IIf(m_BeneficiaryCode = 0, DBNull.Value, m_BeneficiaryCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub



    ''' <summary>
    ''' Passes the key straight to the data layer and returns its result. dtMain, the detail table
    ''' and the fields are left as they are, so a deleted entry can still be read from this instance
    ''' until it is reloaded.
    ''' </summary>
    Public Function DeleteFunction(ByVal CurrencyDate As Date, ByVal RefNo As String, ByVal Type As String) As Boolean
        Const gVSTErrorPath As String = "Delete"
        Dim mydata As New Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment

            Return mydata.DeleteFunction(CurrencyDate, RefNo, Type)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteFunction", gModuleName)
        Finally
            mydata = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Authorises one entry loaded by date and reference. Rejecting marks the header Status 9 and
    ''' rejects each detail row's cashier transaction before saving the header. Passing saves the
    ''' header with Status 0 first, then passes each cashier transaction and posts daily
    ''' transactions per detail row: a pool entry, an extra credit to AcNo for TrnType 1 with
    ''' TrnSubType 2, and a commission pair for RPTYPE 1 rows with Commission above 0. Any failed
    ''' step returns False with ErrorStr set.
    ''' </summary>
    Public Function PassRejectRecord(ByVal iPassRej As Solroza.Banking.CBS.Enums.EnumClass.TransactionPassRejectEnum, ByVal pBranchCode As Int32, ByVal pRefNo As String, ByVal pTranDate As DateTime, ByVal pAuthoNode As Int32, ByVal pAuthoOpr As Int32, ByVal pWorkingDate As DateTime) As Boolean
        Dim mydata As Solroza.Banking.CBS.CBSData.dReceiptPayment
        Dim obCT As bCashierTransactions
        Dim iCnt As Integer
        Dim icnt1 As Integer
        Dim strRefNo As String
        Dim oStatus As Short
        Dim oChargesCalculator As bChargeCalc
        Dim mCashAccount As Long
        Const gVSTErrorPath As String = "PassRejectRecord"
        Dim tempCashDiscriptor As Solroza.Banking.CBS.CBSData.dCashierAccounts
        Dim iResult As Boolean
        Dim oDailyTrn As bDailyTransactions
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment
            oChargesCalculator = New bChargeCalc
            tempCashDiscriptor = New Solroza.Banking.CBS.CBSData.dCashierAccounts

            ''retrieve the record that has to be classified


            Me.dtMain = mydata.GetRecord(pTranDate, pRefNo, "FRP", "", "")
            Me.dtFReceiptPaymentdet = mydata.dtFReceiptPaymentdet
            If dtMain Is Nothing OrElse dtMain.Rows.Count = 0 Then
                Me.ErrorStr = "Specifed Record Not Found For Authorisation"
                Return False
            Else
                Call FillProperties()
                ' Maker-checker rule: the operator who entered the record cannot authorise it. The
                ' check needs FillProperties to have run, so OprUserId holds the stored Operator
                ' column; nothing in the header has been changed yet when it fails.
                If OprUserId = pAuthoOpr Then
                    Me.ErrorStr = "Entry operator and authoriser can not be same."
                    PassRejectRecord = False : Exit Function
                End If
                ' These edits are made on the loaded DataRow, not the fields, and reach the
                ' database only through mydata.UpdateData(dtMain). Both paths save them, the
                ' reject path overriding Status with 9.
                dtMain.Rows(0).Item("AuthoNode") = pAuthoNode
                dtMain.Rows(0).Item("Supervisor") = pAuthoOpr
                dtMain.Rows(0).Item("SupRunDate") = Now
                dtMain.Rows(0).Item("AuthoInd") = 1
                dtMain.Rows(0).Item("Status") = 0
                ''if you get to reject the transaction, then set the
                ''status and store in the history file
                If iPassRej = Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                    dtMain.Rows(0).Item("Status") = 9
                    ' Detail rows whose daily or cashier transaction lookup returns False are
                    ' skipped without error. A Reject that returns False stops the loop and
                    ' returns False before the header is saved; rejections already made for
                    ' earlier rows are not undone here.
                    For iCnt = 0 To Me.dtFReceiptPaymentdet.Rows.Count - 1
                        obCT = New bCashierTransactions
                        ''reject the cashiertransactions rows
                        If obCT.MyDailyTrn.GetRecord(branchcode, currencydate, dtFReceiptPaymentdet.Rows(iCnt).Item("dailyauto"), pWorkingDate) Then
                            If obCT.GetRecordByDailyAuto(dtFReceiptPaymentdet.Rows(iCnt).Item("dailyauto"), CurrencyDate, BranchCode) Then
                                obCT.MyDailyTrn.Supervisor = pAuthoOpr
                                obCT.MyDailyTrn.AuthorisationNode = pAuthoNode
                                obCT.MyDailyTrn.AuthorisationTime = Date.Now
                                Dim oDC As New Solroza.Banking.CBS.CBSData.DataCommon
                                If obCT.Reject(branchcode, currencydate, dtFReceiptPaymentdet.Rows(iCnt).Item("dailyauto"), obCT.MyDailyTrn.CashierAuto, pAuthoOpr, pAuthoNode) = False Then
                                    Me.ErrorStr = obCT.ErrorStr : Return False
                                End If
                                oDC = Nothing

                            End If
                        End If
                        obCT = Nothing
                    Next
                    ''update the main table with the status
                    Return mydata.UpdateData(dtMain)
                Else
                    ' On the pass path the header is saved first, so its authorisation fields are
                    ' written before any cashier transaction is passed or any posting made.
                    If mydata.UpdateData(dtMain) = False Then
                        Me.ErrorStr = "Unable to update the record for authorisation." : Return False
                    End If


                    ' strRefNo is a single space. Because oDailyTrn is reused for all postings,
                    ' Particulars carries over from the previous posting; trimming before
                    ' appending keeps exactly one trailing space instead of letting spaces pile up
                    ' across postings.
                    strRefNo = " "
                    For iCnt = 0 To Me.dtFReceiptPaymentdet.Rows.Count - 1
                        ''pass cash account and all the accounts
                        ''and also update the logtable
                        obCT = New bCashierTransactions
                        ''pass the cashiertransactions rows
                        If obCT.MyDailyTrn.GetRecord(branchcode, currencydate, dtFReceiptPaymentdet.Rows(iCnt).Item("dailyauto"), pWorkingDate) Then
                            If obCT.GetRecordByDailyAuto(dtFReceiptPaymentdet.Rows(iCnt).Item("dailyauto"), CurrencyDate, BranchCode) Then
                                obCT.MyDailyTrn.Supervisor = pAuthoOpr
                                obCT.MyDailyTrn.AuthorisationNode = pAuthoNode
                                obCT.MyDailyTrn.AuthorisationTime = Date.Now
                                Dim oDC As New Solroza.Banking.CBS.CBSData.DataCommon
                                ' The VerifyLiquidisation stored procedure is run once per detail
                                ' row that was found, and its Boolean result is handed to Pass
                                ' along with the entering and authorising operators and node.
                                iResult = mydata.ExecuteByStoredProcedure(Enums.EnumClass.StoredProcedureType.VerifyLiquidisation)
                                If obCT.Pass(branchcode, currencydate, dtFReceiptPaymentdet.Rows(iCnt).Item("dailyauto"), OprUserId, pAuthoOpr, pAuthoNode, iResult, False) = False Then
                                    Me.ErrorStr = obCT.ErrorStr : Return False
                                End If
                                oDC = Nothing
                            End If
                        End If
                        obCT = Nothing
                    Next

                    ' One daily transaction object serves every posting for every detail row. Each
                    ' posting overwrites the properties it needs, and any property not set here
                    ' keeps its value from the previous posting.
                    oDailyTrn = New bDailyTransactions
                    For icnt1 = 0 To Me.dtFReceiptPaymentdet.Rows.Count - 1
                        With oDailyTrn
                            .BranchCode = branchcode
                            .TrnDate = currencydate
                            .CurrencyCode = dtFReceiptPaymentdet.Rows(icnt1).Item("CurrencyCode")
                            ' The money exchange pool account is looked up per currency, so each
                            ' detail row posts to the pool of its own currency.
                            .AcNo = mydata.GetMoneyExchangePoolAcNo(.CurrencyCode)

                            ''Amount is updated in the moneyexchange pool
                            If basGen.GetIntegerValue(dtFReceiptPaymentdet.Rows(icnt1).Item("RPTYPE")) = 1 Then
                                .CrDr = Enums.EnumClass.TransactionNatureEnum.Debit
                                .TrnType = 1
                                .Amount = CDec(Me.getDoubleValue(dtFReceiptPaymentdet.Rows(icnt1).Item("NetEqual")))
                                .CurrencyAmount = CDec(Me.getDoubleValue(dtFReceiptPaymentdet.Rows(icnt1).Item("NetEqual")))
                            Else

                                .CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
                                .TrnType = 1
                                .Amount = CDec(Me.getDoubleValue(dtFReceiptPaymentdet.Rows(icnt1).Item("Amount")))
                                .CurrencyAmount = CDec(Me.getDoubleValue(dtFReceiptPaymentdet.Rows(icnt1).Item("Amount")))
                            End If
                            .Particulars = Me.GetString(.Particulars).Trim + strRefNo
                            .EntryNode = TerminalId
                            .OperatorID = OprUserId
                            .AuthorisationNode = pAuthoNode
                            .Supervisor = pAuthoOpr
                            .VoucherType = Enums.EnumClass.VoucherTypesEnum.ExForeignCurrencyReceiptPayment
                            .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.RegionalOffice_FrontOffice
                            .TrnProcessType = Enums.EnumClass.TransProcessEnum.Authorisation
                            .Authorised = 0
                            ' With CurrencyRate fixed at 1, Amount and CurrencyAmount are set to
                            ' the same figure on every posting in this loop.
                            .CurrencyRate = 1
                            .EntryTime = OprRunDate
                            .ScrollID = dtFReceiptPaymentdet.Rows(icnt1).Item("ScrollID")
                            .TDBatchNumber = dtFReceiptPaymentdet.Rows(icnt1).Item("TDBatchNumber")
                            ' Each posting runs IsValid, then IsPassing under the Authorisation
                            ' process type, then switches the type to PassingOrRejecting before
                            ' InsertUpdateRecord. The same sequence is repeated for every posting
                            ' below, and a False at any step returns False with the helper's
                            ' ErrorStr.
                            If .IsValid() = False Then
                                Me.ErrorStr = .ErrorStr : Return False
                            End If


                            If .IsPassing(oStatus, pAuthoOpr, "") = False Then
                                Me.ErrorStr = .ErrorStr : Return False
                            End If
                            .TrnProcessType = Enums.EnumClass.TransProcessEnum.PassingOrRejecting

                            If .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert) = False Then
                                Me.ErrorStr = .ErrorStr : Return False
                            End If
                            ' Extra posting for TrnType 1 with TrnSubType 2: every detail row,
                            ' whatever its RPTYPE, also credits an account with the row's Amount,
                            ' using the row's currency, scroll and batch.
                            If Me.TrnType = 1 AndAlso Me.TrnSubType = 2 Then

                                .BranchCode = branchcode
                                .TrnDate = currencydate
                                .CurrencyCode = dtFReceiptPaymentdet.Rows(icnt1).Item("CurrencyCode")
                                ' Unlike the pool entry, the account here is the header's AcNo
                                ' loaded by FillProperties, so this credit goes to the party
                                ' account rather than to a pool.
                                .AcNo = Me.AcNo

                                .CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
                                .TrnType = 1
                                .Amount = CDec(Me.getDoubleValue(dtFReceiptPaymentdet.Rows(icnt1).Item("Amount")))
                                .CurrencyAmount = CDec(Me.getDoubleValue(dtFReceiptPaymentdet.Rows(icnt1).Item("Amount")))
                                .Particulars = .Particulars.Trim + strRefNo
                                .EntryNode = TerminalId
                                .OperatorID = OprUserId
                                .AuthorisationNode = pAuthoNode
                                .Supervisor = pAuthoOpr
                                .VoucherType = Enums.EnumClass.VoucherTypesEnum.ExForeignCurrencyReceiptPayment
                                .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.RegionalOffice_FrontOffice
                                .TrnProcessType = Enums.EnumClass.TransProcessEnum.Authorisation
                                .Authorised = 0
                                .CurrencyRate = 1
                                .EntryTime = OprRunDate
                                .ScrollID = dtFReceiptPaymentdet.Rows(icnt1).Item("ScrollID")
                                .TDBatchNumber = dtFReceiptPaymentdet.Rows(icnt1).Item("TDBatchNumber")
                                If .IsValid() = False Then
                                    Me.ErrorStr = .ErrorStr : Return False
                                End If


                                If .IsPassing(oStatus, pAuthoOpr, "") = False Then
                                    Me.ErrorStr = .ErrorStr : Return False
                                End If
                                .TrnProcessType = Enums.EnumClass.TransProcessEnum.PassingOrRejecting

                                If .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert) = False Then
                                    Me.ErrorStr = .ErrorStr : Return False
                                End If

                            End If
                            ' Commission is posted only for RPTYPE 1 rows with a positive
                            ' Commission, as two transfer entries (TrnType 3) of the same amount:
                            ' a market-amount debit on the currency's pool account, then a due-to
                            ' credit on the account GetPlAcNoForChg returns.
                            If basGen.GetIntegerValue(dtFReceiptPaymentdet.Rows(icnt1).Item("RPTYPE")) = 1 Then
                                If Me.getDoubleValue(dtFReceiptPaymentdet.Rows(icnt1).Item("Commission")) > 0 Then

                                    .BranchCode = branchcode
                                    .TrnDate = currencydate
                                    .CurrencyCode = dtFReceiptPaymentdet.Rows(icnt1).Item("CurrencyCode")

                                    ' mCashAccount is the entering operator's teller GL account
                                    ' for the row currency; the second commission entry passes it
                                    ' to GetPlAcNoForChg, with the money exchange charge type and
                                    ' 0, to choose the credit account.
                                    mCashAccount = tempCashDiscriptor.GetTellerGlAcno(m_OprUserId, dtFReceiptPaymentdet.Rows(icnt1).Item("CurrencyCode"))

                                    .AcNo = mydata.GetMoneyExchangePoolAcNo(dtFReceiptPaymentdet.Rows(icnt1).Item("CurrencyCode"))

                                    ''Amount is updated in the moneyexchange pool
                                    .CrDr = Enums.EnumClass.TransactionNatureEnum.NonFundBased_OTC_DebitMarketAmt
                                    .TrnType = 3 ' commission / chageres / charge accounts are for transfer only
                                    .Amount = CDec(Me.getDoubleValue(dtFReceiptPaymentdet.Rows(icnt1).Item("Commission")))
                                    .CurrencyAmount = CDec(Me.getDoubleValue(dtFReceiptPaymentdet.Rows(icnt1).Item("Commission")))
                                    .Particulars = .Particulars.Trim + strRefNo
                                    .EntryNode = TerminalId
                                    .OperatorID = OprUserId
                                    .AuthorisationNode = pAuthoNode
                                    .Supervisor = pAuthoOpr
                                    .VoucherType = Enums.EnumClass.VoucherTypesEnum.ExForeignCurrencyReceiptPayment
                                    .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.RegionalOffice_FrontOffice
                                    .TrnProcessType = Enums.EnumClass.TransProcessEnum.Authorisation
                                    .Authorised = 0
                                    .CurrencyRate = 1
                                    .EntryTime = OprRunDate
                                    .ScrollID = dtFReceiptPaymentdet.Rows(icnt1).Item("ScrollID")
                                    .TDBatchNumber = dtFReceiptPaymentdet.Rows(icnt1).Item("TDBatchNumber")
                                    If .IsValid() = False Then
                                        Me.ErrorStr = .ErrorStr : Return False
                                    End If


                                    If .IsPassing(oStatus, pAuthoOpr, "") = False Then
                                        Me.ErrorStr = .ErrorStr : Return False
                                    End If
                                    .TrnProcessType = Enums.EnumClass.TransProcessEnum.PassingOrRejecting

                                    If .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert) = False Then
                                        Me.ErrorStr = .ErrorStr : Return False
                                    End If

                                    ''second entry
                                    .BranchCode = branchcode
                                    .TrnDate = currencydate
                                    .CurrencyCode = dtFReceiptPaymentdet.Rows(icnt1).Item("CurrencyCode")

                                    mCashAccount = tempCashDiscriptor.GetTellerGlAcno(m_OprUserId, dtFReceiptPaymentdet.Rows(icnt1).Item("CurrencyCode"))

                                    .AcNo = oChargesCalculator.GetPlAcNoForChg(Enums.EnumCharges.ChargesEnum.chgMoneyExchange, mCashAccount, 0)

                                    .CrDr = Enums.EnumClass.TransactionNatureEnum.NonFundBased_OTC_CreditDueTo
                                    .TrnType = 3 ' commission / chageres / charge accounts are for transfer only
                                    .Amount = CDec(Me.getDoubleValue(dtFReceiptPaymentdet.Rows(icnt1).Item("Commission")))
                                    .CurrencyAmount = CDec(Me.getDoubleValue(dtFReceiptPaymentdet.Rows(icnt1).Item("Commission")))
                                    .Particulars = .Particulars.Trim + strRefNo
                                    .EntryNode = TerminalId
                                    .OperatorID = OprUserId
                                    .AuthorisationNode = pAuthoNode
                                    .Supervisor = pAuthoOpr
                                    .VoucherType = Enums.EnumClass.VoucherTypesEnum.ExForeignCurrencyReceiptPayment
                                    .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.RegionalOffice_FrontOffice
                                    .TrnProcessType = Enums.EnumClass.TransProcessEnum.Authorisation
                                    .Authorised = 0
                                    .CurrencyRate = 1
                                    .EntryTime = OprRunDate
                                    .ScrollID = dtFReceiptPaymentdet.Rows(icnt1).Item("ScrollID")
                                    .TDBatchNumber = dtFReceiptPaymentdet.Rows(icnt1).Item("TDBatchNumber")
                                    If .IsValid() = False Then
                                        Me.ErrorStr = .ErrorStr : Return False
                                    End If


                                    If .IsPassing(oStatus, pAuthoOpr, "") = False Then
                                        Me.ErrorStr = .ErrorStr : Return False
                                    End If
                                    .TrnProcessType = Enums.EnumClass.TransProcessEnum.PassingOrRejecting

                                    If .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert) = False Then
                                        Me.ErrorStr = .ErrorStr : Return False
                                    End If
                                End If
                            End If
                        End With
                    Next

                End If
                ' Reached only on the pass path after every detail row has been processed, the
                ' reject path having already returned; with no detail rows, the header save alone
                ' leads here and True is returned.
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectRecord", gModuleName)
        Finally
            mydata = Nothing
            oDailyTrn = Nothing
            oChargesCalculator = Nothing
            tempCashDiscriptor = Nothing
        End Try
    End Function

    Public Function RejectRecord() As Boolean

    End Function
    ''' <summary>
    ''' Passes a table name and the entry key to the data layer and returns its number; failures are
    ''' rethrown with this method's name.
    ''' </summary>
    Private Function GetAutoNo(ByVal TableName1 As String, ByVal CurrencyDate As Date, ByVal RefNo As String, ByVal Type As String) As Int32
        Const gVSTErrorPath As String = "GetAutoNo"
        Dim mydata As New Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment

            Return mydata.GetAutoNo(TableName1, CurrencyDate, RefNo, Type)
        Catch ex As Exception
            Throw LANVOVEXError(ex, gVSTErrorPath, gModuleName)
        Finally
            mydata = Nothing
        End Try
    End Function
#End Region

#Region "Other Functions"
    ''' <summary>
    ''' The TableName parameter hides the class constant of the same name, so the caller's table
    ''' name, with the optional query, is what reaches the data layer.
    ''' </summary>
    Public Function GetEmptyTable(ByVal TableName As String, Optional ByVal query As String = "") As DataTable
        Const gVSTErrorPath As String = "GetEmptyTable"
        Dim mydata As New Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment
            Return mydata.GetEmptyTable(TableName, query)
        Catch ex As Exception
            Throw LANVOVEXError(ex, gVSTErrorPath, gModuleName)
        Finally
            mydata = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's number as a Double; no arguments are passed and none of this
    ''' instance's fields are read or changed.
    ''' </summary>
    Public Function GetLastNo() As Double
        Const gVSTErrorPath As String = "GetLastNo"
        Dim mydata As New Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment

            Return mydata.GetLastNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastNo", gModuleName)
        Finally
            mydata = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike GetLastNo, this reads the RefNo, CurrencyDate and Type properties of the instance, so
    ''' they must be set or loaded first; only the table name and the update mode, Insert by
    ''' default, come from the caller.
    ''' </summary>
    Public Function GetLastNo1(ByVal TableName As String, Optional ByVal UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum = Enums.EnumClass.DataUpdateEnum.Insert) As Double
        Const gVSTErrorPath As String = "GetLastNo1"
        Dim mydata As New Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment


            Return mydata.GetLastNo1(RefNo, CurrencyDate, Type, TableName, UpdateMode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastNo1", gModuleName)
        Finally
            mydata = Nothing
        End Try
    End Function

#End Region

#Region "Cash Transaction"
    ''' <summary>
    ''' Forwards every argument unchanged. InsertPaymentData in Insert mode passes -1 as the branch
    ''' and then only adds a new row to the result, so that call needs the table's columns rather
    ''' than any of its rows.
    ''' </summary>
    Public Function GetCashDetail(ByVal ReferenceNo As String, ByVal TransactionDate As Object, ByVal Mode As bReceiptPayment.Mode, ByVal pBranchCode As Int32, Optional ByVal blank As Boolean = False, Optional ByVal pModuleId As Int32 = 0, Optional ByVal pWithTransaction As Boolean = False, Optional ByVal pCurrencyCode As String = "") As DataTable
        Const gVSTErrorPath As String = "GetCashDetail"
        Dim mydata As New Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment

            Return mydata.GetCashDetail(ReferenceNo, TransactionDate, Mode, pBranchCode, blank, pModuleId, pWithTransaction, pCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashDetail", gModuleName)
        Finally
            mydata = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the cashier balance table for a currency, user and branch; InsertPaymentData treats
    ''' its row 0, if any, as the balance row to update.
    ''' </summary>
    Public Function GetCash(ByVal Currencyode As String, ByVal UserId As String, ByVal BranchCode As String, Optional ByVal blank As Boolean = False) As DataTable
        Const gVSTErrorPath As String = "GetCash"
        Dim mydata As New Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment
            Return mydata.GetCash(Currencyode, UserId, BranchCode, blank)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCash", gModuleName)
        Finally
            mydata = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Records a cash payment in the cashier tables: a Payment-mode detail row for RefNo, and the
    ''' running balance row of OprUserId in CurrencyCode. Insert always adds a detail row; Update
    ''' edits the existing detail row and reverses its old figures from the balance, or behaves like
    ''' Insert when none is found. The detail table is saved before the balance table, and False is
    ''' returned if either save reports False.
    ''' </summary>
    Public Function InsertPaymentData(ByVal Mode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Const gVSTErrorPath As String = "InsertPaymentData"
        Try
            ' OprUserId is passed where text is expected and converted implicitly; the balance row
            ' is looked up by currency, operator and branch, and is reused by both the Insert and
            ' Update branches below.
            dtCash = GetCash(CurrencyCode, OprUserId, Me.Branchcode)
            If Mode = Enums.EnumClass.DataUpdateEnum.Insert Then
                dtCashDtl = GetCashDetail(RefNo, CurrencyDate, bReceiptPayment.Mode.Payment, -1)
                drCashDtl = dtCashDtl.NewRow()
                drCashDtl("TrnDate") = CurrencyDate
                drCashDtl("Mode") = bReceiptPayment.Mode.Payment
                drCashDtl("ReferenceNo") = RefNo
                drCashDtl("BranchCode") = Me.BranchCode
                drCashDtl("CustomerName") = PartyName
                drCashDtl("Amount") = Amount
                drCashDtl("C10000") = C10000
                drCashDtl("C5000") = C5000
                drCashDtl("C2000") = C2000
                drCashDtl("C1000") = C1000
                drCashDtl("C500") = C500
                drCashDtl("C200") = C200
                drCashDtl("C100") = C100
                drCashDtl("C50") = C50
                drCashDtl("C25") = C25
                drCashDtl("C20") = C20
                drCashDtl("C10") = C10
                drCashDtl("C5") = C5
                drCashDtl("C2") = C2
                drCashDtl("C1") = C1
                drCashDtl("Coins") = Coins
                drCashDtl("CurrencyCode") = CurrencyCode
                drCashDtl("UnitCode") = Me.BranchCode
                dtCashDtl.Rows.Add(drCashDtl)

                If Not dtCash Is Nothing AndAlso dtCash.Rows.Count > 0 Then
                    drCash = dtCash.Rows(0)
                    drCash.BeginEdit()

                    ' Payment, Debit, OpeningBalance and Credit must already hold numbers; only
                    ' the denomination columns are guarded, with a non-numeric stored count
                    ' treated as 0. Example: Opening 5000, Credit 2000, Debit 1000 and a payment
                    ' of 500 give Debit 1500 and ClosingBalance 5000 + 2000 - 1500 = 5500.
                    drCash("Payment") += 1
                    drCash("Debit") += Amount
                    drCash("ClosingBalance") = CDbl(drCash("OpeningBalance")) + CDbl(drCash("Credit")) - CDbl(drCash("Debit"))

                    ' Paid-out notes are taken off the stored counts: a stored C500 of 10 and a
                    ' C500 property of 1 leave 9.
                    drCash("C10000") = IIf(Not IsNumeric(drCash("C10000")), 0, drCash("C10000")) - C10000
                    drCash("C5000") = IIf(Not IsNumeric(drCash("C5000")), 0, drCash("C5000")) - C5000
                    drCash("C2000") = IIf(Not IsNumeric(drCash("C2000")), 0, drCash("C2000")) - C2000
                    drCash("C1000") = IIf(Not IsNumeric(drCash("C1000")), 0, drCash("C1000")) - C1000
                    drCash("C500") = IIf(Not IsNumeric(drCash("C500")), 0, drCash("C500")) - C500
                    drCash("C200") = IIf(Not IsNumeric(drCash("C200")), 0, drCash("C200")) - C200
                    drCash("C100") = IIf(Not IsNumeric(drCash("C100")), 0, drCash("C100")) - C100
                    drCash("C50") = IIf(Not IsNumeric(drCash("C50")), 0, drCash("C50")) - C50
                    drCash("C25") = IIf(Not IsNumeric(drCash("C25")), 0, drCash("C25")) - C25
                    drCash("C20") = IIf(Not IsNumeric(drCash("C20")), 0, drCash("C20")) - C20
                    drCash("C10") = IIf(Not IsNumeric(drCash("C10")), 0, drCash("C10")) - C10
                    drCash("C5") = IIf(Not IsNumeric(drCash("C5")), 0, drCash("C5")) - C5
                    drCash("C2") = IIf(Not IsNumeric(drCash("C2")), 0, drCash("C2")) - C2
                    drCash("C1") = IIf(Not IsNumeric(drCash("C1")), 0, drCash("C1")) - C1
                    drCash("Coins") = IIf(Not IsNumeric(drCash("Coins")), 0, drCash("Coins")) - Coins

                    drCash.EndEdit()
                Else
                    ' With no balance row yet, one is created with zero opening and credit, so
                    ' ClosingBalance is simply the negated Amount; a payment of 500 gives -500,
                    ' and the Payment count starts at 1.
                    drCash = dtCash.NewRow
                    drCash("BranchCode") = Me.BranchCode
                    drCash("Code") = OprUserId
                    drCash("BalanceDate") = CurrencyDate
                    drCash("OpeningBalance") = 0
                    drCash("Receipt") = 0
                    drCash("Credit") = 0
                    drCash("Payment") = 1
                    drCash("Debit") = Amount
                    drCash("ClosingBalance") = -Amount
                    drCash("C10000") = C10000
                    drCash("C5000") = C5000
                    drCash("C2000") = C2000
                    drCash("C1000") = C1000
                    drCash("C500") = C500
                    drCash("C200") = C200
                    drCash("C100") = C100
                    drCash("C50") = C50
                    drCash("C25") = C25
                    drCash("C20") = C20
                    drCash("C10") = C10
                    drCash("C5") = C5
                    drCash("C2") = C2
                    drCash("C1") = C1
                    drCash("Coins") = Coins
                    drCash("CurrencyCode") = CurrencyCode
                    dtCash.Rows.Add(drCash)
                End If


            ElseIf Mode = Enums.EnumClass.DataUpdateEnum.Update Then
                ' Update looks the detail row up by RefNo and the actual branch code, where Insert
                ' passed -1.
                dtCashDtl = GetCashDetail(RefNo, CurrencyDate, bReceiptPayment.Mode.Payment, Me.BranchCode)

                If Not dtCashDtl Is Nothing AndAlso dtCashDtl.Rows.Count > 0 Then
                    drCashDtl = dtCashDtl.Rows(0)
                    ' Row 0 of dtCash is used without a count check, so a balance row must exist
                    ' whenever an earlier payment detail row exists for this reference.
                    drCash = dtCash.Rows(0)
                    drCash.BeginEdit()

                    ' The old payment is reversed and the new one applied in one step. Example:
                    ' Debit 1500, old detail Amount 500 and new Amount 700 give 1500 + 700 - 500 =
                    ' 1700, and ClosingBalance is recomputed from it.
                    drCash("Debit") = drCash("Debit") + Amount - drCashDtl("Amount")
                    drCash("ClosingBalance") = CDbl(drCash("OpeningBalance")) + CDbl(drCash("Credit")) - CDbl(drCash("Debit"))

                    ' Denominations move the opposite way: the new counts are subtracted and the
                    ' old detail counts added back. These lines have no IsNumeric guard, so the
                    ' stored counts must already be numeric.
                    drCash("C10000") = drCash("C10000") - C10000 + drCashDtl("C10000")
                    drCash("C5000") = drCash("C5000") - C5000 + drCashDtl("C5000")
                    drCash("C2000") = drCash("C2000") - C2000 + drCashDtl("C2000")
                    drCash("C1000") = drCash("C1000") - C1000 + drCashDtl("C1000")
                    drCash("C500") = drCash("C500") - C500 + drCashDtl("C500")
                    drCash("C200") = drCash("C200") - C200 + drCashDtl("C200")
                    drCash("C100") = drCash("C100") - C100 + drCashDtl("C100")
                    drCash("C50") = drCash("C50") - C50 + drCashDtl("C50")
                    drCash("C25") = drCash("C25") - C25 + drCashDtl("C25")
                    drCash("C20") = drCash("C20") - C20 + drCashDtl("C20")
                    drCash("C10") = drCash("C10") - C10 + drCashDtl("C10")
                    drCash("C5") = drCash("C5") - C5 + drCashDtl("C5")
                    drCash("C2") = drCash("C2") - C2 + drCashDtl("C2")
                    drCash("C1") = drCash("C1") - C1 + drCashDtl("C1")
                    drCash("Coins") = drCash("Coins") - Coins + drCashDtl("Coins")
                    drCash.EndEdit()

                    drCashDtl.BeginEdit()
                    drCashDtl("TrnDate") = CurrencyDate
                    drCashDtl("ReferenceNo") = RefNo
                    drCashDtl("BranchCode") = Me.BranchCode
                    drCashDtl("CustomerName") = PartyName
                    drCashDtl("Amount") = Amount
                    drCashDtl("C10000") = C10000
                    drCashDtl("C5000") = C5000
                    drCashDtl("C2000") = C2000
                    drCashDtl("C1000") = C1000
                    drCashDtl("C500") = C500
                    drCashDtl("C200") = C200
                    drCashDtl("C100") = C100
                    drCashDtl("C50") = C50
                    drCashDtl("C25") = C25
                    drCashDtl("C20") = C20
                    drCashDtl("C10") = C10
                    drCashDtl("C5") = C5
                    drCashDtl("C2") = C2
                    drCashDtl("C1") = C1
                    drCashDtl("Coins") = Coins
                    drCashDtl("CurrencyCode") = CurrencyCode
                    drCashDtl("UnitCode") = Me.BranchCode
                    drCashDtl.EndEdit()
                Else
                    ' No earlier detail row for this reference: the same steps as Insert are
                    ' repeated, including incrementing the Payment count on an existing balance
                    ' row.
                    drCashDtl = dtCashDtl.NewRow()
                    drCashDtl("TrnDate") = CurrencyDate
                    drCashDtl("Mode") = bReceiptPayment.Mode.Payment
                    drCashDtl("ReferenceNo") = RefNo
                    drCashDtl("BranchCode") = Me.BranchCode
                    drCashDtl("CustomerName") = PartyName
                    drCashDtl("Amount") = Amount
                    drCashDtl("C10000") = C10000
                    drCashDtl("C5000") = C5000
                    drCashDtl("C2000") = C2000
                    drCashDtl("C1000") = C1000
                    drCashDtl("C500") = C500
                    drCashDtl("C200") = C200
                    drCashDtl("C100") = C100
                    drCashDtl("C50") = C50
                    drCashDtl("C25") = C25
                    drCashDtl("C20") = C20
                    drCashDtl("C10") = C10
                    drCashDtl("C5") = C5
                    drCashDtl("C2") = C2
                    drCashDtl("C1") = C1
                    drCashDtl("Coins") = Coins
                    drCashDtl("CurrencyCode") = CurrencyCode
                    drCashDtl("UnitCode") = Me.BranchCode
                    dtCashDtl.Rows.Add(drCashDtl)

                    If Not dtCash Is Nothing AndAlso dtCash.Rows.Count > 0 Then
                        drCash = dtCash.Rows(0)
                        drCash.BeginEdit()

                        drCash("Payment") += 1
                        drCash("Debit") += Amount
                        drCash("ClosingBalance") = CDbl(drCash("OpeningBalance")) + CDbl(drCash("Credit")) - CDbl(drCash("Debit"))

                        drCash("C10000") = IIf(Not IsNumeric(drCash("C10000")), 0, drCash("C10000")) - C10000
                        drCash("C5000") = IIf(Not IsNumeric(drCash("C5000")), 0, drCash("C5000")) - C5000
                        drCash("C2000") = IIf(Not IsNumeric(drCash("C2000")), 0, drCash("C2000")) - C2000
                        drCash("C1000") = IIf(Not IsNumeric(drCash("C1000")), 0, drCash("C1000")) - C1000
                        drCash("C500") = IIf(Not IsNumeric(drCash("C500")), 0, drCash("C500")) - C500
                        drCash("C200") = IIf(Not IsNumeric(drCash("C200")), 0, drCash("C200")) - C200
                        drCash("C100") = IIf(Not IsNumeric(drCash("C100")), 0, drCash("C100")) - C100
                        drCash("C50") = IIf(Not IsNumeric(drCash("C50")), 0, drCash("C50")) - C50
                        drCash("C25") = IIf(Not IsNumeric(drCash("C25")), 0, drCash("C25")) - C25
                        drCash("C20") = IIf(Not IsNumeric(drCash("C20")), 0, drCash("C20")) - C20
                        drCash("C10") = IIf(Not IsNumeric(drCash("C10")), 0, drCash("C10")) - C10
                        drCash("C5") = IIf(Not IsNumeric(drCash("C5")), 0, drCash("C5")) - C5
                        drCash("C2") = IIf(Not IsNumeric(drCash("C2")), 0, drCash("C2")) - C2
                        drCash("C1") = IIf(Not IsNumeric(drCash("C1")), 0, drCash("C1")) - C1
                        drCash("Coins") = IIf(Not IsNumeric(drCash("Coins")), 0, drCash("Coins")) - Coins

                        drCash.EndEdit()
                    Else
                        drCash = dtCash.NewRow
                        drCash("BranchCode") = Me.BranchCode
                        drCash("Code") = OprUserId
                        drCash("BalanceDate") = CurrencyDate
                        drCash("OpeningBalance") = 0
                        drCash("Receipt") = 0
                        drCash("Credit") = 0
                        drCash("Payment") = 1
                        drCash("Debit") = Amount
                        drCash("ClosingBalance") = -Amount
                        drCash("C10000") = C10000
                        drCash("C5000") = C5000
                        drCash("C2000") = C2000
                        drCash("C1000") = C1000
                        drCash("C500") = C500
                        drCash("C200") = C200
                        drCash("C100") = C100
                        drCash("C50") = C50
                        drCash("C25") = C25
                        drCash("C20") = C20
                        drCash("C10") = C10
                        drCash("C5") = C5
                        drCash("C2") = C2
                        drCash("C1") = C1
                        drCash("Coins") = Coins
                        drCash("CurrencyCode") = CurrencyCode
                        dtCash.Rows.Add(drCash)
                    End If
                End If
            End If

            ' Detail rows are saved before the balance row; if the balance save reports False, the
            ' detail save has already been made when False is returned.
            If UpdateDataTable(dtCashDtl, "*") = True Then
                If UpdateDataTable(dtCash, "*") = True Then
                    Return True
                End If
                Return False
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertPaymentData", gModuleName)
        Finally
            ' dtMain is dropped here on every exit, so GetRecord must run again before
            ' FillProperties or an InsertUpdateRecord on this instance.
            dtMain = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Writes two cashier detail rows for one exchange: a Receipt-mode row for Amount in
    ''' CurrencyCode with the received counts, then a Payment-mode settlement row for NetEqual in
    ''' PayCurrencyCode with the paid-out counts. Each row is updated when GetCashDetail finds one
    ''' and added otherwise, and each is saved before the next step, so a False from the first save
    ''' returns before the settlement row is read. Unlike InsertPaymentData, it does not touch the
    ''' cashier balance table.
    ''' </summary>
    Public Function InsertData(ByVal Mode As Enums.EnumClass.DataUpdateEnum, ByVal pModuleId As Int32) As Boolean
        Const gVSTErrorPath As String = "InsertData"
        Try
            dtCashDtl = GetCashDetail(RefNo, CurrencyDate, bReceiptPayment.Mode.Receipt, Me.BranchCode, , pModuleId)
            If Not dtCashDtl Is Nothing AndAlso dtCashDtl.Rows.Count > 0 Then
                drCashDtl = dtCashDtl.Rows(0)
                drCashDtl.BeginEdit()
                drCashDtl("TrnDate") = CurrencyDate
                drCashDtl("ReferenceNo") = RefNo
                drCashDtl("BranchCode") = Me.BranchCode
                drCashDtl("CustomerName") = PartyName
                drCashDtl("Amount") = Amount
                drCashDtl("C10000") = RC10000
                drCashDtl("C5000") = RC5000
                drCashDtl("C2000") = RC2000
                drCashDtl("C1000") = RC1000
                drCashDtl("C500") = RC500
                drCashDtl("C200") = RC200
                drCashDtl("C100") = RC100
                drCashDtl("C50") = RC50
                drCashDtl("C25") = RC25
                drCashDtl("C20") = RC20
                drCashDtl("C10") = RC10
                drCashDtl("C5") = RC5
                drCashDtl("C2") = RC2
                drCashDtl("C1") = RC1


                drCashDtl("Coins") = RCoins
                drCashDtl("CurrencyCode") = CurrencyCode
                drCashDtl("UnitCode") = Me.BranchCode
                ' An existing row is marked AuthoInd 1, while a newly added row gets AuthoInd 2
                ' and the ModuleId; existing rows keep their stored Mode and ModuleId.
                drCashDtl("AuthoInd") = 1
                drCashDtl("Status") = 0
                drCashDtl("Operator") = oprUserId
                drCashDtl("OprRunDate") = OprRunDate
                drCashDtl.EndEdit()
            Else
                drCashDtl = dtCashDtl.NewRow()
                drCashDtl("TrnDate") = CurrencyDate
                drCashDtl("Mode") = bReceiptPayment.Mode.Receipt
                drCashDtl("ReferenceNo") = RefNo
                drCashDtl("BranchCode") = Me.BranchCode
                drCashDtl("CustomerName") = PartyName
                drCashDtl("Amount") = Amount
                drCashDtl("C10000") = RC10000
                drCashDtl("C5000") = RC5000
                drCashDtl("C2000") = RC2000
                drCashDtl("C1000") = RC1000
                drCashDtl("C500") = RC500
                drCashDtl("C200") = RC200
                drCashDtl("C100") = RC100
                drCashDtl("C50") = RC50
                drCashDtl("C25") = RC25
                drCashDtl("C20") = RC20
                drCashDtl("C10") = RC10
                drCashDtl("C5") = RC5
                drCashDtl("C2") = RC2
                drCashDtl("C1") = RC1


                drCashDtl("Coins") = RCoins
                drCashDtl("CurrencyCode") = CurrencyCode
                drCashDtl("UnitCode") = Me.BranchCode
                drCashDtl("AuthoInd") = 2
                drCashDtl("Status") = 0
                drCashDtl("Operator") = oprUserId
                drCashDtl("OprRunDate") = OprRunDate
                drCashDtl("ModuleId") = pModuleId
                dtCashDtl.Rows.Add(drCashDtl)
            End If

            If UpdateDataTable(dtCashDtl, "*") <> True Then
                Return False
            End If


            ''settlement currencydetail
            dtCashDtl = GetCashDetail(RefNo, CurrencyDate, bReceiptPayment.Mode.Payment, Me.BranchCode, , pModuleId, True)
            If Not dtCashDtl Is Nothing AndAlso dtCashDtl.Rows.Count > 0 Then
                drCashDtl = dtCashDtl.Rows(0)
                drCashDtl.BeginEdit()
                drCashDtl("TrnDate") = CurrencyDate
                drCashDtl("ReferenceNo") = RefNo
                drCashDtl("BranchCode") = Me.BranchCode
                drCashDtl("CustomerName") = PartyName
                ' The settlement row carries NetEqual, not Amount, in the pay currency. Example:
                ' receiving Amount 100 in CurrencyCode with NetEqual 9500 gives a receipt row of
                ' 100 and a settlement row of 9500 in PayCurrencyCode.
                drCashDtl("Amount") = NetEqual
                drCashDtl("C10000") = C10000
                drCashDtl("C5000") = C5000
                drCashDtl("C2000") = C2000
                drCashDtl("C1000") = C1000
                drCashDtl("C500") = C500
                drCashDtl("C200") = C200
                drCashDtl("C100") = C100
                drCashDtl("C50") = C50
                drCashDtl("C25") = C25
                drCashDtl("C20") = C20
                drCashDtl("C10") = C10
                drCashDtl("C5") = C5
                drCashDtl("C2") = C2
                drCashDtl("C1") = C1


                drCashDtl("Coins") = Coins
                drCashDtl("CurrencyCode") = PayCurrencyCode
                drCashDtl("UnitCode") = Me.BranchCode
                drCashDtl("Status") = 0
                drCashDtl("Operator") = oprUserId
                drCashDtl("OprRunDate") = OprRunDate
                drCashDtl("AuthoInd") = 1
                drCashDtl.EndEdit()
            Else
                drCashDtl = dtCashDtl.NewRow()
                drCashDtl("TrnDate") = CurrencyDate
                drCashDtl("Mode") = bReceiptPayment.Mode.Payment
                drCashDtl("ReferenceNo") = RefNo
                drCashDtl("BranchCode") = Me.BranchCode
                drCashDtl("CustomerName") = PartyName
                drCashDtl("Amount") = NetEqual
                drCashDtl("C10000") = C10000
                drCashDtl("C5000") = C5000
                drCashDtl("C2000") = C2000
                drCashDtl("C1000") = C1000
                drCashDtl("C500") = C500
                drCashDtl("C200") = C200
                drCashDtl("C100") = C100
                drCashDtl("C50") = C50
                drCashDtl("C25") = C25
                drCashDtl("C20") = C20
                drCashDtl("C10") = C10
                drCashDtl("C5") = C5
                drCashDtl("C2") = C2
                drCashDtl("C1") = C1


                drCashDtl("Coins") = Coins
                drCashDtl("CurrencyCode") = PayCurrencyCode
                drCashDtl("UnitCode") = Me.BranchCode
                drCashDtl("Status") = 0
                drCashDtl("Operator") = oprUserId
                drCashDtl("OprRunDate") = OprRunDate
                drCashDtl("AuthoInd") = 2

                drCashDtl("ModuleId") = pModuleId
                dtCashDtl.Rows.Add(drCashDtl)
            End If

            If UpdateDataTable(dtCashDtl, "*") <> True Then
                Return False
            End If

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertData", gModuleName)
        Finally
            dtMain = Nothing
        End Try

    End Function
    Public Function getDoubleValue(ByVal s As Object) As Double
        Try
            If s Is Nothing Then Return 0
            If s.ToString.Trim() = "" Then
                Return 0
            Else
                Return Convert.ToDouble(s.ToString.Trim())
            End If
        Catch ex As Exception
            basGen.LANVOVEXError(ex, "DataCommon", "GetDoubleValue")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Creates one teller cash transaction and its daily transaction for each detail row. It
    ''' then writes the new daily transaction number, scroll and batch back into the row, so
    ''' that the detail save and PassRejectRecord can use them. It returns False as soon as
    ''' one row's insert reports False, and True when every row succeeds.
    ''' </summary>
    Public Function InsertData1(ByVal pModuleId As Int32) As Boolean
        Dim obCT As bCashierTransactions
        Dim tdupdate As Integer = 0, tdupdateScroll As Integer = 0
        Const gVSTErrorPath As String = "InsertData"
        Dim tempCashDiscriptor As Solroza.Banking.CBS.CBSData.dCashierAccounts
        Try

            ' Iterates the detail rows that InsertUpdateRecord is about to save; with no rows the
            ' method books nothing and returns True.
            For Each dr As DataRow In Me.dtFReceiptPaymentdet.Rows
                ' The condition is False only when TrnType is 1, TrnSubType is 2 and RPType is 0,
                ' because the RPType integer is used as a Boolean and any non-zero value counts as
                ' True. Example: TrnType 1, TrnSubType 2 and RPType 1 still books a cashier
                ' transaction, while RPType 0 skips the row and leaves its DailyAuto unset.
                If Me.TrnType <> 1 OrElse Me.TrnSubType <> 2 OrElse basGen.GetIntegerValue(dr.Item("RPType")) Then

                    obCT = New bCashierTransactions
                    tempCashDiscriptor = New Solroza.Banking.CBS.CBSData.dCashierAccounts
                    With obCT
                        ' The teller GL account comes from CashierCode and the row's currency, and
                        ' is also used as the daily transaction's account below.
                        .AcNo = tempCashDiscriptor.GetTellerGlAcno(Me.m_CashierCode, dr.Item("CurrencyCode"))
                        .BranchCode = Me.m_Branchcode
                        .CurrencyCode = dr.Item("CurrencyCode")
                        .C10000 = getDoubleValue(dr.Item("C10000"))
                        .C5000 = getDoubleValue(dr.Item("C5000"))
                        .C2000 = getDoubleValue(dr.Item("C2000"))
                        .C1000 = getDoubleValue(dr.Item("C1000"))
                        .C500 = getDoubleValue(dr.Item("C500"))
                        .C200 = getDoubleValue(dr.Item("C200"))
                        .C100 = getDoubleValue(dr.Item("C100"))
                        .C50 = getDoubleValue(dr.Item("C50"))
                        .C25 = getDoubleValue(dr.Item("C25"))
                        .C20 = getDoubleValue(dr.Item("C20"))
                        .C10 = getDoubleValue(dr.Item("C10"))
                        .C5 = getDoubleValue(dr.Item("C5"))
                        .C2 = getDoubleValue(dr.Item("C2"))
                        .C1 = getDoubleValue(dr.Item("C1"))
                        .Coins = getDoubleValue(dr.Item("Coins"))
                        ' The cashier side and the daily transaction side take opposite natures:
                        ' RPType 1 books NetEqual as a cashier Debit with OptionId 2 and a daily
                        ' Credit, while any other RPType books Amount as a cashier Credit with
                        ' OptionId 1 and a daily Debit.
                        If basGen.GetIntegerValue(dr.Item("RPType")) = 1 Then
                            .Amount = CDec(Me.getDoubleValue(dr.Item("NetEqual")))
                            .OptionId = 2
                            .CrDr = Enums.EnumClass.TransactionNatureEnum.Debit
                        Else
                            .Amount = CDec(Me.getDoubleValue(dr.Item("Amount")))
                            .OptionId = 1
                            .CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
                        End If

                        ' Every transaction booked here uses sub-option cshCrGeneral and is marked
                        ' DivertForAutho, whatever the row's RPType.
                        .TrnSubOption = bCashierTransactions.CashierTrnSubOptionEnum.cshCrGeneral
                        .EntryNode = m_TerminalId
                        .CashierID = m_OprUserId
                        .CashierNumber = m_OprUserId
                        .TrnDate = m_CurrencyDate
                        .DivertForAutho = True
                    End With

                    With obCT.MyDailyTrn
                        .AcNo = obCT.AcNo
                        ' The first row booked leaves ScrollID and TDBatchNumber to the insert;
                        ' each later row is given the values returned by the previous row's
                        ' insert, and a 0 means the property is not set.
                        If tdupdateScroll > 0 Then
                            .ScrollID = tdupdateScroll
                        End If
                        If tdupdate > 0 Then .TDBatchNumber = tdupdate
                        .BranchCode = Me.Branchcode
                        If basGen.GetIntegerValue(dr.Item("RPType")) = 1 Then
                            .Amount = CDec(Me.getDoubleValue(dr.Item("NetEqual")))
                            .CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
                        Else
                            .Amount = CDec(Me.getDoubleValue(dr.Item("Amount")))
                            .CrDr = Enums.EnumClass.TransactionNatureEnum.Debit
                        End If
                        .Particulars = m_Narration1
                        .TrnDate = m_CurrencyDate
                        .TrnType = 1
                        .VoucherType = Enums.EnumClass.VoucherTypesEnum.ExForeignCurrencyReceiptPayment
                        .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.MoneyExchange
                        .OperatorID = m_OprUserId
                        .CashierOption = 1
                        .EntryNode = m_TerminalId
                        'Insert dtFReceiptPaymentdetRow with Rate as ExchangeRate and conversion TrnAuto in DailyAuto row dtFReceiptPaymentdet
                        .CurrencyCode = dr.Item("CurrencyCode")
                        .TrnDate = m_CurrencyDate
                        .LoanAdjIndicator = 0
                        .DenominationFlag = 1
                        ' The row's RATE becomes the daily transaction's CurrencyRate; the amounts
                        ' above are taken from the row as they are, with no conversion here.
                        .CurrencyRate = dr.Item("RATE")
                    End With

                    If obCT.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert, False, 0) Then
                        tdupdateScroll = obCT.MyDailyTrn.ScrollID
                        tdupdate = obCT.MyDailyTrn.TDBatchNumber
                        ' DailyAuto is the link PassRejectRecord uses to reach this cash
                        ' transaction. A row whose insert returns False stops the loop, and
                        ' False is returned with ErrorStr set.
                        dr.Item("DailyAuto") = obCT.MyDailyTrn.TrnAuto
                        ' The ScrollId and TDBatchNumber written here are copied into every daily
                        ' transaction PassRejectRecord later posts for this row.
                        dr.Item("ScrollId") = tdupdateScroll
                        dr.Item("TDBatchNumber") = tdupdate
                    Else
                        Me.ErrorStr = obCT.ErrorStr : Return False
                    End If

                    obCT = Nothing
                    tempCashDiscriptor = Nothing
                End If
            Next
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertData", gModuleName)
        Finally
            ' Clearing dtMain here happens while InsertUpdateRecord is still running, after its
            ' header save; the instance no longer holds the header table once that save returns.
            dtMain = Nothing
            obCT = Nothing
        End Try

    End Function
    Public Function PassCashData() As Boolean

    End Function
#End Region

#Region "GetPartyAddress"
    ''' <summary>
    ''' Looks up address data for the account number through the data layer and returns its table
    ''' unchanged; no fields of this instance are filled.
    ''' </summary>
    Public Function GetPartyAddress(ByVal pAcNo As Long) As DataTable
        Const gVSTErrorPath As String = "GetPartyAddress"
        Dim mydata As New Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment

            Return mydata.GetPartyAddress(pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPartyAddress", gModuleName)
        Finally
            mydata = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns the data layer's name for the currency code without storing it in CurrencyName.
    ''' </summary>
    Public Function GetCurrencyName(ByVal CurrencyCode As String) As String
        Const gVSTErrorPath As String = "GetCurrencyName"
        Dim mydata As New Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment

            Return mydata.GetCurrencyName(CurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrencyName", gModuleName)
        Finally
            mydata = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Forwards the search kind and value unchanged and returns the data layer's table; no fields
    ''' are filled.
    ''' </summary>
    Public Function GetPartyDetails(ByVal pType As Int32, ByVal pValue As String) As DataTable     ''pType 1 ==> AcNo,2==name
        Const gVSTErrorPath As String = "GetPartyDetails"
        Dim mydata As New Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment
            Return mydata.GetPartyDetails(pType, pValue)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPartyDetails", gModuleName)
        Finally
            mydata = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns the rate between the buy and sell currencies as the data layer computes it; nothing
    ''' is stored on this instance.
    ''' </summary>
    Public Function GetCrossRate(ByVal pBuyCurrency As String, ByVal pSellCurrency As String) As Double
        Const gVSTErrorPath As String = "GetCrossRate"
        Dim mydata As New Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment
            Return mydata.GetCrossRate(pBuyCurrency, pSellCurrency)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrencyName", gModuleName)
        Finally
            mydata = Nothing
        End Try

    End Function

    ''' <summary>
    ''' pFieldName selects which rate the data layer returns for the currency.
    ''' </summary>
    Public Function GetCurrRate(ByVal pCurrency As String, ByVal pFieldName As String) As Double
        Const gVSTErrorPath As String = "GetCurrRate"
        Dim mydata As New Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment
            Return mydata.GetCurrRate(pCurrency, pFieldName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrRate", gModuleName)
        Finally
            mydata = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Forwards the connection flag, the money exchange flag and the optional field name, whose
    ''' defaults are False and an empty name, and returns the data layer's rate.
    ''' </summary>
    Public Function GetCBSCurrencyRate(ByVal pCurrencyCode As String, ByVal pCBSConnected As Boolean, Optional ByVal IsMoneyExchange As Boolean = False, Optional ByVal pFieldName As String = "") As Double
        Const gVSTErrorPath As String = "GetCBSCurrencyRate"
        Dim mydata As New Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment
            Return mydata.GetCBSCurrencyRate(pCurrencyCode, pCBSConnected, IsMoneyExchange, pFieldName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCBSCurrencyRate", gModuleName)
        Finally
            mydata = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Nothing and DBNull become an empty string; any other value goes through CType to String, so
    ''' a number such as 12345 becomes its text, and a value with no string conversion throws
    ''' InvalidCastException, which is not wrapped here.
    ''' </summary>
    Public Function GetString(ByVal obj As Object) As String

        If obj Is Nothing OrElse IsDBNull(obj) Then
            Return ""
        Else
            Return CType(obj, String)
        End If
    End Function

#End Region

    ''' <summary>
    ''' Loads an approved rate request for the user and reference into the party, currency, amount
    ''' and rate properties and returns True. The approval row's column names differ from the
    ''' header's: RecCurrency fills CurrencyCode, PayCurrency fills PayCurrencyCode, ApprovRate
    ''' fills Rate and Remarks fills Narration1. When nothing is found, it clears a wider set of
    ''' properties, including branch, sub code and party code, and returns False; the found path
    ''' leaves those untouched.
    ''' </summary>
    Public Function GetRateApprovalData(ByVal pUserId As Int32, ByVal pRefNo As Int32) As Boolean
        Dim dt As DataTable
        Const gVSTErrorPath As String = "GetRateApprovalData"
        Dim mydata As New Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment

            dt = mydata.GetRateApprovalData(pUserId, pRefNo)

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then

                PartyCurrency = GetString(dt.Rows(0).Item("PartyCurrency"))
                CbsAccountNo = GetString(dt.Rows(0).Item("AcNo"))
                ' AcNo receives the text form and is converted to Long on assignment, so the
                ' approval row's AcNo must be numeric; an empty value does not convert.
                AcNo = GetString(dt.Rows(0).Item("AcNo"))
                PartyAddress1 = GetString(dt.Rows(0).Item("PartyAddress1"))
                PartyAddress2 = GetString(dt.Rows(0).Item("PartyAddress2"))
                PartyAddress3 = GetString(dt.Rows(0).Item("PartyAddress3"))
                PassportNo = GetString(dt.Rows(0).Item("PassportNo"))
                NationalId = GetString(dt.Rows(0).Item("NationalId"))
                ' Passport dates follow FillProperties: a value IsDate rejects becomes an empty
                ' string, which FillRs later saves as DBNull.
                PassIssueDate = IIf(Not IsDate(dt.Rows(0).Item("PassIssueDate")), "", dt.Rows(0).Item("PassIssueDate"))
                PassExpDate = IIf(Not IsDate(dt.Rows(0).Item("PassExpDate")), "", dt.Rows(0).Item("PassExpDate"))
                IssuePlace = GetString(dt.Rows(0).Item("IssuePlace"))

                PartyName = GetString(dt.Rows(0).Item("PartyName"))
                CurrencyCode = GetString(dt.Rows(0).Item("RecCurrency"))
                PayCurrencyCode = GetString(dt.Rows(0).Item("PayCurrency"))
                Amount = getDoubleValue(dt.Rows(0).Item("Amount"))
                BuyingRate = getDoubleValue(dt.Rows(0).Item("ApproveBuyingRate"))
                SellingRate = getDoubleValue(dt.Rows(0).Item("ApproveSellingRate"))
                Rate = getDoubleValue(dt.Rows(0).Item("ApprovRate"))
                Narration1 = GetString(dt.Rows(0).Item("Remarks"))
                Email = GetString(dt.Rows(0).Item("Email"))

                Return True
            Else
                Me.Branchcode = ""
                Me.BranchName = ""
                Me.SubCode = ""
                Me.PartyCode = ""
                Me.PartyName = ""
                Me.PartyCurrency = ""
                Me.CbsAccountNo = ""
                Me.AcNo = 0
                Me.PartyAddress1 = ""
                Me.PartyAddress2 = ""
                Me.PartyAddress3 = ""
                Me.PassportNo = ""
                Me.NationalId = ""
                Me.PassIssueDate = ""
                Me.PassExpDate = ""
                Me.IssuePlace = ""

                Me.CurrencyCode = ""
                Me.CurrencyName = ""
                Me.PayCurrencyCode = ""
                Me.PayCurrencyName = ""
                Me.Amount = 0
                Me.Rate = 0
                Me.BuyingRate = 0
                Me.SellingRate = 0
                Me.Narration1 = ""
                Me.Email = ""

                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRateApprovalData", gModuleName)
        Finally
            mydata = Nothing

            ' The table is cleared and disposed on every exit, after the values needed have been
            ' copied into the fields.
            If Not dt Is Nothing Then
                dt.Rows.Clear()
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's integer for the currency code unchanged; no field of this instance
    ''' is read or set.
    ''' </summary>
    Public Function GetMaxDenomination(ByVal pCurrencyCode As String) As Int32
        Const gVSTErrorPath As String = "GetCurrencyName"
        Dim mydata As New Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment

            Return mydata.GetMaxDenomination(pCurrencyCode)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrencyName", gModuleName)
        Finally
            mydata = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns the data layer's Boolean for the currency code unchanged; nothing in this instance
    ''' changes.
    ''' </summary>
    Public Function CheckControl(ByVal pCurrencyCode As String) As Boolean
        Const gVSTErrorPath As String = "GetCurrencyName"
        Dim mydata As New Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment

            Return mydata.CheckControl(pCurrencyCode)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrencyName", gModuleName)
        Finally
            mydata = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Builds a reference as prefix, the letter H, the last two digits of the year of
    ''' m_CurrencyDate, its day of year padded to three digits and the next MoneyExchangeNumber
    ''' padded to six. The prefix is the BankShortName app setting, or XBNK when that setting is
    ''' missing or empty. Example: day 45 and running number 123 give prefix, H, the two year
    ''' digits, 045 and 000123. PadLeft never truncates, so a running number above 999999 lengthens
    ''' the reference.
    ''' </summary>
    Public Function GetREFNo() As String
        Dim mydata As New Solroza.Banking.CBS.CBSData.dRunningNumbers
        GetREFNo = ""
        Const gVSTErrorPath As String = "InsertUpdateRecord"
        Try
            If System.Configuration.ConfigurationManager.AppSettings("BankShortName") IsNot Nothing Then
                GetREFNo = System.Configuration.ConfigurationManager.AppSettings("BankShortName")
            End If
            If GetREFNo = "" Then
                GetREFNo = "XBNK"
            End If
            GetREFNo = GetREFNo & "H" & Right(m_CurrencyDate.Year.ToString, 2) & m_CurrencyDate.DayOfYear.ToString.PadLeft(3, "0") & mydata.NextNumber(Enums.EnumClass.RunningNumbersEnum.MoneyExchangeNumber).ToString.PadLeft(6, "0")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's list of entries for the date and branch; pSpr defaults to 0 and is
    ''' passed through as is.
    ''' </summary>
    Public Function GetListForAuthoirsation(ByVal pTrnDate As Date, ByVal pBranchCode As Int32, Optional ByVal pSpr As Int32 = 0) As DataTable
        Const cProcedureName As String = "GetListForAuthorisation"
        Try
            Return New Solroza.Banking.CBS.CBSData.dReceiptPayment().GetListForAuthoirsation(pTrnDate, pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcedureName, gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Forwards the charge, branch and optional filters unchanged; pCheckBankPara defaults to True.
    ''' </summary>
    Public Function GetListByChargeId(ByVal pChargeId As Int32, ByVal pBranchId As Int32, Optional ByVal pAcType As Int32 = 0, Optional ByVal pCurrencyCode As String = "", Optional ByVal pCheckBankPara As Boolean = True) As DataTable
        Const cProcedureName As String = "GetListByChargeId"
        Dim mydata As Solroza.Banking.CBS.CBSData.dReceiptPayment
        Try
            mydata = New Solroza.Banking.CBS.CBSData.dReceiptPayment()
            Return mydata.GetListByChargeId(pChargeId, pBranchId, pAcType, pCurrencyCode, pCheckBankPara)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcedureName, gModuleName)
        Finally
            mydata = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns the data layer's verdict on pRate for the account, cashier, branch, currency and
    ''' type; pCheckOnlyMinMaxRate is passed through, False by default.
    ''' </summary>
    Public Function ValidateRatewithPattern(ByVal pAcNo As Long, ByVal pCashierId As Int32, ByVal pBranchCode As Int32, ByVal pCurrency As String, ByVal pRate As Double, ByVal pType As Int32, Optional ByVal pCheckOnlyMinMaxRate As Boolean = False) As Boolean
        Const cProcedureName As String = "ValidateRatewithPattern"
        Try
            Return New Solroza.Banking.CBS.CBSData.dReceiptPayment().ValidateRatewithPattern(pAcNo, pCashierId, pBranchCode, pCurrency, pRate, pType, pCheckOnlyMinMaxRate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcedureName, gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' pEnable is passed by reference, so the data layer can set it for the caller alongside the
    ''' returned rate.
    ''' </summary>
    Public Function GetPatternWiseRate(ByVal pAcNo As Long, ByVal pCashierId As Int32, ByVal pBranchCode As Int32, ByVal pCurrency As String, ByVal pType As Double, ByRef pEnable As Boolean) As Double
        Const cProcedureName As String = "ValidateRatewithPattern"
        Try
            Return New Solroza.Banking.CBS.CBSData.dReceiptPayment().GetPatternWiseRate(pAcNo, pCashierId, pBranchCode, pCurrency, pType, pEnable)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcedureName, gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's table for the cashier id without changing any field, including
    ''' RateChangeRefNo.
    ''' </summary>
    Public Function GetRateChangeData(ByVal pCashierId As Int32) As DataTable
        Const cProcedureName As String = "GetRateChangeData"
        Try
            Return New Solroza.Banking.CBS.CBSData.dReceiptPayment().GetRateChangeData(pCashierId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcedureName, gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' pdt and pdtDetail are passed by reference so the data layer can hand back two tables along
    ''' with the Boolean result.
    ''' </summary>
    Public Function GetReceiptPringingData(ByVal pRefNo As String, ByVal pRefDate As DateTime, ByRef pdt As DataTable, ByRef pdtDetail As DataTable) As Boolean
        Const cProcedureName As String = "GetReceiptPringingData"
        Try
            Return New Solroza.Banking.CBS.CBSData.dReceiptPayment().GetReceiptPringingData(pRefNo, pRefDate, pdt, pdtDetail)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcedureName, gModuleName)
        End Try
    End Function
End Class
