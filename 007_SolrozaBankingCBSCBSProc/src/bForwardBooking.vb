' Keeps one forward-booked clearing credit in fields, loaded through dForwardBooking into the
' one-row table rsMain, copied into the fields by FillProperties and back by FillRs before each
' save. IsValid checks in layers: isValidGeneral for branch, clearing, cheque and date rules, then
' IsValidAccount for the account, then IsValidMultipleCredit for split credits held in
' ObjTrnClgMultipleCrColl, with messages gathered in ErrorStr and WarningMsg. InsertUpdateRecord
' saves a new entry or an update, and the flags blnPass and blnReject, set by PassTrn and
' RejectTrn, decide whether an update authorises or reverses the entry. PassTrnGlobally and
' IsOverMergingIntoBookingClg run those steps over lists and report through PostCreditEvent.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.CAD.CadEnums
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bForwardBooking
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name handed, with the method name, to LANVOVEXError in the Catch blocks of this
    ''' class, so a wrapped error shows which method it came from.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bForwardBooking"
    Const MULTICRCONST As Short = 999

    ''' <summary>
    ''' Collects validation and failure messages, each usually followed by "|". IsValid and
    ''' isValidGeneral clear it at the start, but a few paths (account not found, split total
    ''' mismatch, empty merge list) assign to it instead of appending, which drops earlier text.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Non-blocking notes: isValidGeneral assigns the high-value warning here and IsValidAccount
    ''' appends currency-conversion notes. Nothing in this class empties it, so it can carry notes
    ''' from an earlier entry.
    ''' </summary>
    Public WarningMsg As String

    Private mvarAuto As Integer
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarDepositNumber As Short
    Private mvarStatus As Short
    Private mvarTrnType As Short
    Private mvarClgType As Short
    Private mvarCrDr As Short
    Private mvarAmount As Decimal
    Private mvarBankCode As Integer
    Private mvarClgBranch As Integer
    Private mvarCreditMultiIndicator As Short
    Private mvarMarking As Short
    Private mvarReasonCode As Short
    Private mvarReturnIndicator As Short
    Private mvarReturnCharges As Decimal
    Private mvarParticulars As String
    Private mvardrawername As String
    Private mvarLocalHome As Short
    Private mvarAcType As Short
    Private mvarLedgerNumber As Short
    Private mvarChequeNumber As Integer
    Private mvarChequeAlpha As String
    Private mvarChequeDate As Object
    Private mvarForwardBookDate As Object
    Private mvarGovtHead As Short
    Private mvarGovtSubHead As Short
    Private mvarRefNo As String
    Private mvarRefDesc As String
    Private mvarPartyName As String
    Private mvarPassingIndicator As Short
    Private mvarLoanAdjIndicator As Short
    Private mvarFriTransIndicator As Short
    Private mvarVoucherNumber As Integer
    Private mvarVoucherTakenFrom As Short
    Private mvarVoucherType As Short
    Private mvarScrollID As Integer
    Private mvarTDBatchNumber As Integer
    Private mvarAdviceFlag As Short
    Private mvarSystemGenerated As Short
    Private mvarCorrectionInd As Short
    Private mvarCorrectionTime As Object
    Private mvarCorrectionOperator As Integer
    Private mvarCorrectionAuthoriser As Integer
    Private mvarCorrectionNode As Short
    Private mvarValueAuto As Integer
    Private mvarValueDate As Object
    Private mvarPrintedInPassBook As Short
    Private mvarLockTrn As Short
    Private mvarEntryTime As Object
    Private mvarEntryNode As Short
    Private mvarAuthorisationTime As Object
    Private mvarAuthorisationNode As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    Private mvarChannelID As Short
    Private mvarChannelSubID As Short
    Private mvarMergeStatus As Short
    ''' <summary>
    ''' Branch working date from FetchWorkingDate, refreshed by the insert step of
    ''' InsertUpdateRecord and by isValidGeneral. The 30-day forward limit is measured from it, and
    ''' AddMultipleCrTrns stamps it on each split credit.
    ''' </summary>
    Private WorkingDate As Object
    Private mvarAcName As String
    Private mvarBankName As String
    Private mvarClgBrName As String
    Private mvarGovtHdName As String
    Private mvarGovtSubHdName As String
    ''' <summary>
    ''' Mode flags read by InsertUpdateRecord: blnPass alone authorises, blnReject alone reverses,
    ''' and with neither set a save is a plain insert or update. PassTrn and RejectTrn set them
    ''' before loading the record, because GetRecord and the save both run while they are set.
    ''' </summary>
    Private blnPass As Boolean
    Private blnReject As Boolean
    Private strEventMsg As String
    Private blnSamePassingUsr As Boolean
    ''' <summary>
    ''' When True, GetRecord loads without running IsValid or the deposit account check;
    ''' MergeIntoBookingClg sets it back to False after each entry.
    ''' </summary>
    Private IsToMergeTrn As Boolean
    Private mvarDisplayAcAlphaCode As String
    Private dblTrfBatchNo As Double

    'for multiple credit
    Public ObjTrnClgMultipleCrColl As bTrnFwdClgMultipleCrColl
    Private mvarCurrencyCode As String
    Private mvarCurrencyRate As Decimal
    Private mvarCurrencyAmount As Decimal
    Private mvarUtilBillNo As String
    ''' <summary>
    ''' Cheques booked together; InsertUpdateForMultipleCheques saves them through ItemFwdBook and
    ''' then sets this field to Nothing.
    ''' </summary>
    Public ObjMultipleChq As bMultipleChqBookingClg
    ''' <summary>
    ''' Working table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord. Every read
    ''' and write uses Rows(0), so the first row the data layer returns is the record this object
    ''' stands for.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Raised with a formatted message for each entry that fails, is passed or is rejected in
    ''' PassTrnGlobally, and for each cheque saved in InsertUpdateForMultipleCheques.
    ''' </summary>
    Public Event PostCreditEvent(ByRef strEventMsg As String)
    Public MyTrnOption As BookingClgTrnOption

#Region "Properties"


    ''' <summary>
    ''' Key of the entry within its branch and date. After a plain insert it is read back from
    ''' rsMain, and AddMultipleCrTrns copies it to each split credit as their link to this entry.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property


    ''' <summary>
    ''' Object so that it can carry DBNull.Value from FillProperties; FillRs writes it unchanged,
    ''' and the insert step sets it to the branch working date.
    ''' </summary>
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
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
    ''' Must be non-zero to pass isValidGeneral; it is copied to every split credit on insert and to
    ''' the clearing transaction on merge.
    ''' </summary>
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property


    ''' <summary>
    ''' Zero makes IsValid check the account alone; a positive value is passed to the account lookup
    ''' as well, and GetRecord repeats that lookup after loading.
    ''' </summary>
    Public Property DepositNumber() As Short
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal Value As Short)
            mvarDepositNumber = Value
        End Set
    End Property


    ''' <summary>
    ''' Set to EffectedTransaction on insert and ReversedTransaction on reject. FillRs writes it
    ''' even when zero, unlike most numeric fields.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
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
    ''' Must not be NotClearingType. Its numeric value also picks the character of the clearing
    ''' branch's ClearingApplicable string that isValidGeneral tests.
    ''' </summary>
    Public Property ClgType() As Short
        Get
            ClgType = mvarClgType
        End Get
        Set(ByVal Value As Short)
            mvarClgType = Value
        End Set
    End Property


    ''' <summary>
    ''' Whatever the caller sets, the insert step forces TransactionNatureEnum.Credit here after
    ''' validation has run.
    ''' </summary>
    Public Property CrDr() As Short
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal Value As Short)
            mvarCrDr = Value
        End Set
    End Property


    ''' <summary>
    ''' Must be non-zero; isValidGeneral compares it with the branch high-value limit, and for split
    ''' credits it must equal their total when that total is checked.
    ''' </summary>
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property


    Public Property BankCode() As Integer
        Get
            BankCode = mvarBankCode
        End Get
        Set(ByVal Value As Integer)
            mvarBankCode = Value
        End Set
    End Property


    Public Property ClgBranch() As Integer
        Get
            ClgBranch = mvarClgBranch
        End Get
        Set(ByVal Value As Integer)
            mvarClgBranch = Value
        End Set
    End Property


    ''' <summary>
    ''' A value of 1 marks a cheque split across several credits in ObjTrnClgMultipleCrColl; only
    ''' then does GetRecord load them, IsValid check them and a plain insert save them.
    ''' </summary>
    Public Property CreditMultiIndicator() As Short
        Get
            CreditMultiIndicator = mvarCreditMultiIndicator
        End Get
        Set(ByVal Value As Short)
            mvarCreditMultiIndicator = Value
        End Set
    End Property


    Public Property Marking() As Short
        Get
            Marking = mvarMarking
        End Get
        Set(ByVal Value As Short)
            mvarMarking = Value
        End Set
    End Property


    Public Property ReasonCode() As Short
        Get
            ReasonCode = mvarReasonCode
        End Get
        Set(ByVal Value As Short)
            mvarReasonCode = Value
        End Set
    End Property


    Public Property ReturnIndicator() As Short
        Get
            ReturnIndicator = mvarReturnIndicator
        End Get
        Set(ByVal Value As Short)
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


    Public Property drawername() As String
        Get
            drawername = mvardrawername
        End Get
        Set(ByVal Value As String)
            mvardrawername = Value
        End Set
    End Property


    Public Property LocalHome() As Short
        Get
            LocalHome = mvarLocalHome
        End Get
        Set(ByVal Value As Short)
            mvarLocalHome = Value
        End Set
    End Property


    Public Property AcType() As Short
        Get
            AcType = mvarAcType
        End Get
        Set(ByVal Value As Short)
            mvarAcType = Value
        End Set
    End Property


    Public Property LedgerNumber() As Short
        Get
            LedgerNumber = mvarLedgerNumber
        End Get
        Set(ByVal Value As Short)
            mvarLedgerNumber = Value
        End Set
    End Property


    Public Property ChequeNumber() As Integer
        Get
            ChequeNumber = mvarChequeNumber
        End Get
        Set(ByVal Value As Integer)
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

    ''' <summary>
    ''' Must be set, not earlier than the branch presentation date or the cheque date, and at most
    ''' 30 days after the working date, as isValidGeneral checks.
    ''' </summary>
    Public Property ForwardBookDate() As Object
        Get
            ForwardBookDate = mvarForwardBookDate
        End Get
        Set(ByVal Value As Object)
            mvarForwardBookDate = Value
        End Set
    End Property


    Public Property GovtHead() As Short
        Get
            GovtHead = mvarGovtHead
        End Get
        Set(ByVal Value As Short)
            mvarGovtHead = Value
        End Set
    End Property


    Public Property GovtSubHead() As Short
        Get
            GovtSubHead = mvarGovtSubHead
        End Get
        Set(ByVal Value As Short)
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


    Public Property PassingIndicator() As Short
        Get
            PassingIndicator = mvarPassingIndicator
        End Get
        Set(ByVal Value As Short)
            mvarPassingIndicator = Value
        End Set
    End Property


    Public Property LoanAdjIndicator() As Short
        Get
            LoanAdjIndicator = mvarLoanAdjIndicator
        End Get
        Set(ByVal Value As Short)
            mvarLoanAdjIndicator = Value
        End Set
    End Property


    Public Property FriTransIndicator() As Short
        Get
            FriTransIndicator = mvarFriTransIndicator
        End Get
        Set(ByVal Value As Short)
            mvarFriTransIndicator = Value
        End Set
    End Property


    Public Property VoucherNumber() As Integer
        Get
            VoucherNumber = mvarVoucherNumber
        End Get
        Set(ByVal Value As Integer)
            mvarVoucherNumber = Value
        End Set
    End Property


    Public Property VoucherTakenFrom() As Short
        Get
            VoucherTakenFrom = mvarVoucherTakenFrom
        End Get
        Set(ByVal Value As Short)
            mvarVoucherTakenFrom = Value
        End Set
    End Property


    ''' <summary>
    ''' JournalVoucher and CB require RefNo and RefDesc, and CB also needs a government head and
    ''' sub-head. IsValidAccount overwrites it with CadVoucherType for loan, deposit and general
    ''' ledger accounts.
    ''' </summary>
    Public Property VoucherType() As Short
        Get
            VoucherType = mvarVoucherType
        End Get
        Set(ByVal Value As Short)
            mvarVoucherType = Value
        End Set
    End Property


    ''' <summary>
    ''' Taken from the ForwardBookingID running number when a new entry is inserted.
    ''' </summary>
    Public Property ScrollID() As Integer
        Get
            ScrollID = mvarScrollID
        End Get
        Set(ByVal Value As Integer)
            mvarScrollID = Value
        End Set
    End Property


    Public Property TDBatchNumber() As Integer
        Get
            TDBatchNumber = mvarTDBatchNumber
        End Get
        Set(ByVal Value As Integer)
            mvarTDBatchNumber = Value
        End Set
    End Property


    Public Property AdviceFlag() As Short
        Get
            AdviceFlag = mvarAdviceFlag
        End Get
        Set(ByVal Value As Short)
            mvarAdviceFlag = Value
        End Set
    End Property


    Public Property SystemGenerated() As Short
        Get
            SystemGenerated = mvarSystemGenerated
        End Get
        Set(ByVal Value As Short)
            mvarSystemGenerated = Value
        End Set
    End Property


    Public Property CorrectionInd() As Short
        Get
            CorrectionInd = mvarCorrectionInd
        End Get
        Set(ByVal Value As Short)
            mvarCorrectionInd = Value
        End Set
    End Property


    Public Property CorrectionTime() As Object
        Get
            CorrectionTime = mvarCorrectionTime
        End Get
        Set(ByVal Value As Object)
            mvarCorrectionTime = Value
        End Set
    End Property


    Public Property CorrectionOperator() As Integer
        Get
            CorrectionOperator = mvarCorrectionOperator
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionOperator = Value
        End Set
    End Property


    Public Property CorrectionAuthoriser() As Integer
        Get
            CorrectionAuthoriser = mvarCorrectionAuthoriser
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionAuthoriser = Value
        End Set
    End Property


    Public Property CorrectionNode() As Short
        Get
            CorrectionNode = mvarCorrectionNode
        End Get
        Set(ByVal Value As Short)
            mvarCorrectionNode = Value
        End Set
    End Property


    Public Property ValueAuto() As Integer
        Get
            ValueAuto = mvarValueAuto
        End Get
        Set(ByVal Value As Integer)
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


    Public Property PrintedInPassBook() As Short
        Get
            PrintedInPassBook = mvarPrintedInPassBook
        End Get
        Set(ByVal Value As Short)
            mvarPrintedInPassBook = Value
        End Set
    End Property


    Public Property LockTrn() As Short
        Get
            LockTrn = mvarLockTrn
        End Get
        Set(ByVal Value As Short)
            mvarLockTrn = Value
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


    ''' <summary>
    ''' Must be non-zero or isValidGeneral refuses the entry; it is copied to the clearing
    ''' transaction on merge.
    ''' </summary>
    Public Property EntryNode() As Short
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Short)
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


    Public Property AuthorisationNode() As Short
        Get
            AuthorisationNode = mvarAuthorisationNode
        End Get
        Set(ByVal Value As Short)
            mvarAuthorisationNode = Value
        End Set
    End Property


    ''' <summary>
    ''' PassTrn refuses to pass an entry when the passing Supervisor equals this value from the
    ''' loaded record.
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
    ''' Set to 1 by both the pass and the reject step of InsertUpdateRecord; FillRs writes it even
    ''' when zero.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property


    Public Property ChannelID() As Short
        Get
            ChannelID = mvarChannelID
        End Get
        Set(ByVal Value As Short)
            mvarChannelID = Value
        End Set
    End Property


    Public Property ChannelSubID() As Short
        Get
            ChannelSubID = mvarChannelSubID
        End Get
        Set(ByVal Value As Short)
            mvarChannelSubID = Value
        End Set
    End Property


    ''' <summary>
    ''' Set to ForwardBookingMergeStatus.Merged once the entry has been copied into a clearing
    ''' transaction; FillRs writes it even when zero.
    ''' </summary>
    Public Property MergeStatus() As Short
        Get
            MergeStatus = mvarMergeStatus
        End Get
        Set(ByVal Value As Short)
            mvarMergeStatus = Value
        End Set
    End Property


    ''' <summary>
    ''' Filled by IsValidAccount from the account record and cleared at the start of each
    ''' IsValidAccount call.
    ''' </summary>
    Public ReadOnly Property AccountName() As String
        Get
            AccountName = mvarAcName
        End Get
    End Property


    ''' <summary>
    ''' Filled by isValidGeneral after the bank lookup succeeds; the clearing branch and government
    ''' head names below work the same way and are all blanked at the start of each isValidGeneral
    ''' run.
    ''' </summary>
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
    ''' Set by IsValidAccount only when the account has an AccountType; it is not cleared, so it can
    ''' keep the code of an earlier account.
    ''' </summary>
    Public ReadOnly Property DisplayAcAlphaCode() As String
        Get
            DisplayAcAlphaCode = mvarDisplayAcAlphaCode
        End Get
    End Property

    ''' <summary>
    ''' IsValidAccount replaces it with the branch base currency, so a value set by the caller does
    ''' not survive validation; FillRs stores an empty code as DBNull.
    ''' </summary>
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property

    Public Property CurrencyRate() As Decimal
        Get
            CurrencyRate = mvarCurrencyRate
        End Get
        Set(ByVal Value As Decimal)
            mvarCurrencyRate = Value
        End Set
    End Property

    Public Property CurrencyAmount() As Decimal
        Get
            CurrencyAmount = mvarCurrencyAmount
        End Get
        Set(ByVal value As Decimal)
            mvarCurrencyAmount = value
        End Set
    End Property

    Public Property UtilBillNo() As String
        Get
            UtilBillNo = mvarUtilBillNo
        End Get
        Set(ByVal value As String)
            mvarUtilBillNo = value
        End Set
    End Property
    ''' <summary>
    ''' Copies Rows(0) of rsMain into the fields, turning DBNull into 0, an empty string, or
    ''' DBNull.Value for the Object date fields. With Option Strict Off each value is converted at
    ''' run time to its field's type, so a value out of range for a Short field throws and the Catch
    ''' wraps it. The column "Type" feeds mvarTrnType. A table with no rows makes the first access
    ''' throw, which is why GetRecord checks the count first.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                mvarAuto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, (.Rows(0).Item("Auto")))
                mvarTrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), DBNull.Value, (.Rows(0).Item("TrnDate")))
                mvarBranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, (.Rows(0).Item("BranchCode")))
                mvarAcno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, (.Rows(0).Item("Acno")))
                mvarDepositNumber = IIf(IsDBNull(.Rows(0).Item("DepositNumber")), 0, (.Rows(0).Item("DepositNumber")))
                mvarStatus = IIf(IsDBNull(.Rows(0).Item("Status")), 0, (.Rows(0).Item("Status")))
                mvarTrnType = IIf(IsDBNull(.Rows(0).Item("Type")), 0, (.Rows(0).Item("Type")))
                mvarClgType = IIf(IsDBNull(.Rows(0).Item("ClgType")), 0, (.Rows(0).Item("ClgType")))
                mvarCrDr = IIf(IsDBNull(.Rows(0).Item("CrDr")), 0, (.Rows(0).Item("CrDr")))
                mvarAmount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, (.Rows(0).Item("Amount")))
                mvarBankCode = IIf(IsDBNull(.Rows(0).Item("BankCode")), 0, (.Rows(0).Item("BankCode")))
                mvarClgBranch = IIf(IsDBNull(.Rows(0).Item("ClgBranch")), 0, (.Rows(0).Item("ClgBranch")))
                mvarCreditMultiIndicator = IIf(IsDBNull(.Rows(0).Item("CreditMultiIndicator")), 0, (.Rows(0).Item("CreditMultiIndicator")))
                mvarMarking = IIf(IsDBNull(.Rows(0).Item("Marking")), 0, (.Rows(0).Item("Marking")))
                mvarReasonCode = IIf(IsDBNull(.Rows(0).Item("ReasonCode")), 0, (.Rows(0).Item("ReasonCode")))
                mvarReturnIndicator = IIf(IsDBNull(.Rows(0).Item("ReturnIndicator")), 0, (.Rows(0).Item("ReturnIndicator")))
                mvarReturnCharges = IIf(IsDBNull(.Rows(0).Item("ReturnCharges")), 0, (.Rows(0).Item("ReturnCharges")))
                mvarParticulars = IIf(IsDBNull(.Rows(0).Item("Particulars")), "", (.Rows(0).Item("Particulars")))
                mvardrawername = IIf(IsDBNull(.Rows(0).Item("DrawerName")), "", (.Rows(0).Item("DrawerName")))
                mvarLocalHome = IIf(IsDBNull(.Rows(0).Item("LocalHome")), 0, (.Rows(0).Item("LocalHome")))
                mvarAcType = IIf(IsDBNull(.Rows(0).Item("AcType")), 0, (.Rows(0).Item("AcType")))
                mvarLedgerNumber = IIf(IsDBNull(.Rows(0).Item("LedgerNumber")), 0, (.Rows(0).Item("LedgerNumber")))
                mvarChequeNumber = IIf(IsDBNull(.Rows(0).Item("ChequeNumber")), 0, (.Rows(0).Item("ChequeNumber")))
                mvarChequeAlpha = IIf(IsDBNull(.Rows(0).Item("ChequeAlpha")), "", (.Rows(0).Item("ChequeAlpha")))
                mvarChequeDate = IIf(IsDBNull(.Rows(0).Item("ChequeDate")), DBNull.Value, (.Rows(0).Item("ChequeDate")))
                mvarForwardBookDate = IIf(IsDBNull(.Rows(0).Item("ForwardBookDate")), DBNull.Value, (.Rows(0).Item("ForwardBookDate")))
                mvarGovtHead = IIf(IsDBNull(.Rows(0).Item("GovtHead")), 0, (.Rows(0).Item("GovtHead")))
                mvarGovtSubHead = IIf(IsDBNull(.Rows(0).Item("GovtSubHead")), 0, (.Rows(0).Item("GovtSubHead")))
                mvarRefNo = IIf(IsDBNull(.Rows(0).Item("RefNo")), "", (.Rows(0).Item("RefNo")))
                mvarRefDesc = IIf(IsDBNull(.Rows(0).Item("RefDesc")), "", (.Rows(0).Item("RefDesc")))
                mvarPartyName = IIf(IsDBNull(.Rows(0).Item("PartyName")), "", (.Rows(0).Item("PartyName")))
                mvarPassingIndicator = IIf(IsDBNull(.Rows(0).Item("PassingIndicator")), 0, (.Rows(0).Item("PassingIndicator")))
                mvarLoanAdjIndicator = IIf(IsDBNull(.Rows(0).Item("LoanAdjIndicator")), 0, (.Rows(0).Item("LoanAdjIndicator")))
                mvarFriTransIndicator = IIf(IsDBNull(.Rows(0).Item("FriTransIndicator")), 0, (.Rows(0).Item("FriTransIndicator")))
                mvarVoucherNumber = IIf(IsDBNull(.Rows(0).Item("VoucherNumber")), 0, (.Rows(0).Item("VoucherNumber")))
                mvarVoucherTakenFrom = IIf(IsDBNull(.Rows(0).Item("VoucherTakenFrom")), 0, (.Rows(0).Item("VoucherTakenFrom")))
                mvarVoucherType = IIf(IsDBNull(.Rows(0).Item("VoucherType")), 0, (.Rows(0).Item("VoucherType")))
                mvarScrollID = IIf(IsDBNull(.Rows(0).Item("ScrollID")), 0, (.Rows(0).Item("ScrollID")))
                mvarTDBatchNumber = IIf(IsDBNull(.Rows(0).Item("TDBatchNumber")), 0, (.Rows(0).Item("TDBatchNumber")))
                mvarAdviceFlag = IIf(IsDBNull(.Rows(0).Item("AdviceFlag")), 0, (.Rows(0).Item("AdviceFlag")))
                mvarSystemGenerated = IIf(IsDBNull(.Rows(0).Item("SystemGenerated")), 0, (.Rows(0).Item("SystemGenerated")))
                mvarCorrectionInd = IIf(IsDBNull(.Rows(0).Item("CorrectionInd")), 0, (.Rows(0).Item("CorrectionInd")))
                mvarCorrectionTime = IIf(IsDBNull(.Rows(0).Item("CorrectionTime")), DBNull.Value, (.Rows(0).Item("CorrectionTime")))
                mvarCorrectionOperator = IIf(IsDBNull(.Rows(0).Item("CorrectionOperator")), 0, (.Rows(0).Item("CorrectionOperator")))
                mvarCorrectionAuthoriser = IIf(IsDBNull(.Rows(0).Item("CorrectionAuthoriser")), 0, (.Rows(0).Item("CorrectionAuthoriser")))
                mvarCorrectionNode = IIf(IsDBNull(.Rows(0).Item("CorrectionNode")), 0, (.Rows(0).Item("CorrectionNode")))
                mvarValueAuto = IIf(IsDBNull(.Rows(0).Item("ValueAuto")), 0, (.Rows(0).Item("ValueAuto")))
                mvarValueDate = IIf(IsDBNull(.Rows(0).Item("ValueDate")), DBNull.Value, (.Rows(0).Item("ValueDate")))
                mvarPrintedInPassBook = IIf(IsDBNull(.Rows(0).Item("PrintedInPassBook")), 0, (.Rows(0).Item("PrintedInPassBook")))
                mvarLockTrn = IIf(IsDBNull(.Rows(0).Item("LockTrn")), 0, (.Rows(0).Item("LockTrn")))
                mvarEntryTime = IIf(IsDBNull(.Rows(0).Item("EntryTime")), DBNull.Value, (.Rows(0).Item("EntryTime")))
                mvarEntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, (.Rows(0).Item("EntryNode")))
                mvarAuthorisationTime = IIf(IsDBNull(.Rows(0).Item("AuthorisationTime")), DBNull.Value, (.Rows(0).Item("AuthorisationTime")))
                mvarAuthorisationNode = IIf(IsDBNull(.Rows(0).Item("AuthorisationNode")), 0, (.Rows(0).Item("AuthorisationNode")))
                mvarOperator = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, (.Rows(0).Item("Operator")))
                mvarSupervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, (.Rows(0).Item("Supervisor")))
                mvarAuthorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, (.Rows(0).Item("Authorised")))
                mvarChannelID = IIf(IsDBNull(.Rows(0).Item("ChannelID")), 0, (.Rows(0).Item("ChannelID")))
                mvarChannelSubID = IIf(IsDBNull(.Rows(0).Item("ChannelSubID")), 0, (.Rows(0).Item("ChannelSubID")))
                mvarMergeStatus = IIf(IsDBNull(.Rows(0).Item("MergeStatus")), 0, (.Rows(0).Item("MergeStatus")))
                mvarCurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", (.Rows(0).Item("CurrencyCode")))
                mvarCurrencyRate = IIf(IsDBNull(.Rows(0).Item("CurrencyRate")), 0, (.Rows(0).Item("CurrencyRate")))
                mvarCurrencyAmount = IIf(IsDBNull(.Rows(0).Item("CurrencyAmount")), 0, (.Rows(0).Item("CurrencyAmount")))
                mvarUtilBillNo = IIf(IsDBNull(.Rows(0).Item("UtilBillNo")), "", (.Rows(0).Item("UtilBillNo")))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes the properties into Rows(0), storing 0 and empty strings
    ''' as DBNull, so a null column loaded as 0 goes back as null. Status, CreditMultiIndicator,
    ''' Authorised, MergeStatus, CurrencyRate and CurrencyAmount are written as they are, so their
    ''' zero stays zero and cannot become null.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' TrnDate, ChequeDate and ForwardBookDate are written unchanged, so a DBNull.Value
                ' loaded by FillProperties goes back as null.
                .Rows(0).Item("TrnDate") = TrnDate
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0).Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Rows(0).Item("DepositNumber") = IIf(DepositNumber = 0, DBNull.Value, DepositNumber)
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("Type") = IIf(TrnType = 0, DBNull.Value, TrnType)
                .Rows(0).Item("ClgType") = IIf(ClgType = 0, DBNull.Value, ClgType)
                .Rows(0).Item("CrDr") = IIf(CrDr = 0, DBNull.Value, CrDr)
                .Rows(0).Item("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
                .Rows(0).Item("BankCode") = IIf(BankCode = 0, DBNull.Value, BankCode)
                .Rows(0).Item("ClgBranch") = IIf(ClgBranch = 0, DBNull.Value, ClgBranch)
                .Rows(0).Item("CreditMultiIndicator") = CreditMultiIndicator
                .Rows(0).Item("Marking") = IIf(Marking = 0, DBNull.Value, Marking)
                .Rows(0).Item("ReasonCode") = IIf(ReasonCode = 0, DBNull.Value, ReasonCode)
                .Rows(0).Item("ReturnIndicator") = IIf(ReturnIndicator = 0, DBNull.Value, ReturnIndicator)
                .Rows(0).Item("ReturnCharges") = IIf(ReturnCharges = 0, DBNull.Value, ReturnCharges)
                .Rows(0).Item("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
                .Rows(0).Item("DrawerName") = IIf(drawername = "", DBNull.Value, drawername)
                .Rows(0).Item("LocalHome") = IIf(LocalHome = 0, DBNull.Value, LocalHome)
                .Rows(0).Item("AcType") = IIf(AcType = 0, DBNull.Value, AcType)
                .Rows(0).Item("LedgerNumber") = IIf(LedgerNumber = 0, DBNull.Value, LedgerNumber)
                .Rows(0).Item("ChequeNumber") = IIf(ChequeNumber = 0, DBNull.Value, ChequeNumber)
                .Rows(0).Item("ChequeAlpha") = IIf(ChequeAlpha = "", DBNull.Value, ChequeAlpha)
                .Rows(0).Item("ChequeDate") = ChequeDate
                .Rows(0).Item("ForwardBookDate") = ForwardBookDate
                .Rows(0).Item("GovtHead") = IIf(GovtHead = 0, DBNull.Value, GovtHead)
                .Rows(0).Item("GovtSubHead") = IIf(GovtSubHead = 0, DBNull.Value, GovtSubHead)
                .Rows(0).Item("RefNo") = IIf(RefNo = "", DBNull.Value, RefNo)
                .Rows(0).Item("RefDesc") = IIf(RefDesc = "", DBNull.Value, RefDesc)
                .Rows(0).Item("PartyName") = IIf(PartyName = "", DBNull.Value, PartyName)
                .Rows(0).Item("PassingIndicator") = IIf(PassingIndicator = 0, DBNull.Value, PassingIndicator)
                .Rows(0).Item("LoanAdjIndicator") = IIf(LoanAdjIndicator = 0, DBNull.Value, LoanAdjIndicator)
                .Rows(0).Item("FriTransIndicator") = IIf(FriTransIndicator = 0, DBNull.Value, FriTransIndicator)
                .Rows(0).Item("VoucherNumber") = IIf(VoucherNumber = 0, DBNull.Value, VoucherNumber)
                .Rows(0).Item("VoucherTakenFrom") = IIf(VoucherTakenFrom = 0, DBNull.Value, VoucherTakenFrom)
                .Rows(0).Item("VoucherType") = IIf(VoucherType = 0, DBNull.Value, VoucherType)
                .Rows(0).Item("ScrollID") = IIf(ScrollID = 0, DBNull.Value, ScrollID)
                .Rows(0).Item("TDBatchNumber") = IIf(TDBatchNumber = 0, DBNull.Value, TDBatchNumber)
                .Rows(0).Item("AdviceFlag") = IIf(AdviceFlag = 0, DBNull.Value, AdviceFlag)
                .Rows(0).Item("SystemGenerated") = IIf(SystemGenerated = 0, DBNull.Value, SystemGenerated)
                .Rows(0).Item("CorrectionInd") = IIf(CorrectionInd = 0, DBNull.Value, CorrectionInd)
                ' The time fields and ValueDate become DBNull only when Nothing; a DBNull.Value
                ' from FillProperties passes through as it is.
                .Rows(0).Item("CorrectionTime") = IIf(IsNothing(CorrectionTime), DBNull.Value, CorrectionTime)
                .Rows(0).Item("CorrectionOperator") = IIf(CorrectionOperator = 0, DBNull.Value, CorrectionOperator)
                .Rows(0).Item("CorrectionAuthoriser") = IIf(CorrectionAuthoriser = 0, DBNull.Value, CorrectionAuthoriser)
                .Rows(0).Item("CorrectionNode") = IIf(CorrectionNode = 0, DBNull.Value, CorrectionNode)
                .Rows(0).Item("ValueAuto") = IIf(ValueAuto = 0, DBNull.Value, ValueAuto)
                .Rows(0).Item("ValueDate") = IIf(IsNothing(ValueDate), DBNull.Value, ValueDate)
                .Rows(0).Item("PrintedInPassBook") = IIf(PrintedInPassBook = 0, DBNull.Value, PrintedInPassBook)
                .Rows(0).Item("EntryTime") = IIf(IsNothing(EntryTime), DBNull.Value, EntryTime)
                .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Rows(0).Item("AuthorisationTime") = IIf(IsNothing(AuthorisationTime), DBNull.Value, AuthorisationTime)
                .Rows(0).Item("AuthorisationNode") = IIf(AuthorisationNode = 0, DBNull.Value, AuthorisationNode)
                .Rows(0).Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0).Item("Authorised") = Authorised
                .Rows(0).Item("ChannelID") = IIf(ChannelID = 0, DBNull.Value, ChannelID)
                .Rows(0).Item("ChannelSubID") = IIf(ChannelSubID = 0, DBNull.Value, ChannelSubID)
                .Rows(0).Item("MergeStatus") = MergeStatus
                .Rows(0).Item("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
                .Rows(0).Item("CurrencyRate") = mvarCurrencyRate
                .Rows(0).Item("CurrencyAmount") = mvarCurrencyAmount
                .Rows(0).Item("UtilBillNo") = IIf(UtilBillNo = "", DBNull.Value, UtilBillNo)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Creates the split-credit collection and the multiple-cheque holder and clears both mode
    ''' flags, so a new object starts in plain insert/update mode.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        Try
            'for multiple credit
            ObjTrnClgMultipleCrColl = New bTrnFwdClgMultipleCrColl
            ObjMultipleChq = New bMultipleChqBookingClg()
            blnPass = False
            blnReject = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Class_Initialize_Renamed", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' rsMain starts as an empty table so it is not Nothing before the first load.
    ''' </summary>
    Public Sub New()
        MyBase.New
        ObjTrnClgMultipleCrColl = New bTrnFwdClgMultipleCrColl
        rsMain = New DataTable
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Loads the entry for Auto, date and branch, fills the properties and returns True, then
    ''' reruns validation unless IsToMergeTrn is set. A failed validation turns the result to False
    ''' with the properties already filled and the reasons in ErrorStr. When no row comes back the
    ''' properties keep their values and the result is False.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer, ByVal vrTrnDate As Object, ByVal lgBranchCode As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim ObjDataModel As New dForwardBooking
        Try
            ObjDataModel = New dForwardBooking
            rsMain = ObjDataModel.GetRecord(lgAuto, vrTrnDate, lgBranchCode)
            ' Rows.Count is converted to Boolean, so any non-zero count counts as found; only the
            ' first row is used.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
                'for multiple credit
                If Me.CreditMultiIndicator = 1 Then
                    ObjTrnClgMultipleCrColl.GetRecords(lgBranchCode, lgAuto, vrTrnDate)
                End If
                If Not IsToMergeTrn Then
                    If Me.CreditMultiIndicator = 1 Then
                        ' Passing 1 makes the split-credit check also require the total to equal
                        ' Amount: with Amount 1000, splits of 600 and 400 pass, and splits of 600
                        ' and 300 fail.
                        If Not IsValid(1) Then
                            GetRecord = False
                            Exit Function
                        End If
                    Else
                        If Not IsValid() Then
                            GetRecord = False
                            Exit Function
                        End If
                    End If
                    ' The result of this call is not used; it repeats the deposit-level lookup and
                    ' so refreshes AcType, the account name, the currency code and possibly
                    ' VoucherType.
                    If mvarDepositNumber > 0 Then
                        IsValidAccount(mvarAcno, mvarDepositNumber)
                    End If
                End If
            End If
            ObjDataModel = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the properties through dForwardBooking. On Insert it stamps the entry with working
    ''' date, scroll number, credit nature, effected status and entry time; in any mode the pass or
    ''' reject flag then sets the authorisation or reversal fields before FillRs and the save. The
    ''' new entry's own properties are not validated here. With neither flag set, a successful
    ''' insert reads back Auto and saves split credits, and a failed insert raises an error instead
    ''' of returning False.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim ObjDataModel As New dForwardBooking
        Dim ObjRunNo As New dRunningNumbers
        Dim objBsnsCmn As New BusinessCommon
        Try
            ObjDataModel = New dForwardBooking
            ObjRunNo = New dRunningNumbers
            objBsnsCmn = New BusinessCommon

            ' Ensures a table exists before FillRs; on insert GetRecord replaces it with the table
            ' from the data layer.
            If rsMain Is Nothing Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                'Global working date hence defined in bcommon
                WorkingDate = Me.FetchWorkingDate(Me.BranchCode)
                ' Without a working date the entry is refused before anything is written, with the
                ' reason in ErrorStr.
                If IsDateNull(WorkingDate) Then
                    Me.ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0670") 'Working date is not defined.
                    InsertUpdateRecord = False
                    Exit Function
                End If
                TrnDate = WorkingDate
                ' Loads with Auto 0 to get rsMain from the data layer, and its result is ignored.
                ' A new row is then appended, and because FillRs writes Rows(0), that row is the
                ' one saved only when this lookup returns no rows.
                GetRecord(0, Me.TrnDate, Me.BranchCode)
                rsMain.Rows.Add(rsMain.NewRow)
                ' AcType comes from cmAcType only when gAcBAT succeeds for the account; otherwise
                ' the current AcType stays.
                If objBsnsCmn.gAcBAT(Acno) Then AcType = objBsnsCmn.cmAcType
                Me.ScrollID = ObjRunNo.NextNumber(RunningNumbersEnum.ForwardBookingID)
                Me.CrDr = TransactionNatureEnum.Credit
                Me.Status = StatusTypeEnum.EffectedTransaction
                ' TrnDate is set again after the GetRecord call, which would have overwritten it
                ' had it found a row.
                Me.TrnDate = WorkingDate
                Me.EntryTime = Now
            End If
            ' Exactly one flag chooses the mode: pass sets Authorised and the authorisation time;
            ' reject marks the entry reversed and authorised with a correction time. With both or
            ' neither set these fields are left alone.
            If (blnPass = True And blnReject = False) Then
                Me.Authorised = 1
                Me.AuthorisationTime = Now
            ElseIf (blnReject = True And blnPass = False) Then
                Me.Status = StatusTypeEnum.ReversedTransaction   'Reversed.
                Me.Authorised = 1
                Me.CorrectionTime = Now
            End If
            FillRs()
            ' The data layer's result becomes the method's result; for pass and reject updates
            ' nothing else runs after it.
            InsertUpdateRecord = ObjDataModel.InsertUpdateRecord(rsMain)
            If blnPass = False And blnReject = False Then
                If UpdateMode = DataUpdateEnum.Insert Then
                    If InsertUpdateRecord Then
                        ' The new key is read from Rows(0) after the save and handed to each split
                        ' credit through AddMultipleCrTrns, whose result then replaces the
                        ' method's result.
                        Me.Auto_Renamed = rsMain.Rows(0).Item("Auto")
                        If Me.CreditMultiIndicator = 1 Then
                            InsertUpdateRecord = AddMultipleCrTrns()
                        End If
                    Else
                        ' A failed insert raises an error, which the Catch below wraps through
                        ' LANVOVEXError. Callers therefore see an exception rather than False.
                        Err.Raise(-2147220503, g_modName, "Data Update Failed")
                    End If
                End If
            End If
            ObjDataModel = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Runs isValidGeneral, then the account check at account or deposit level, then the
    ''' split-credit check when CreditMultiIndicator is 1, returning False at the first failing
    ''' stage. isValidGeneral runs first, so its voucher-type rules see the caller's VoucherType
    ''' before IsValidAccount can change it. ChkMultipleCr matters only by being Nothing or not: any
    ''' value turns on the total-amount comparison.
    ''' </summary>
    Public Function IsValid(Optional ByRef ChkMultipleCr As Object = Nothing) As Boolean
        Try
            ErrorStr = ""
            IsValid = True
            If Not isValidGeneral() Then
                IsValid = False
                Exit Function
            End If
            ' A negative DepositNumber matches neither branch, so no account check runs for it.
            If mvarDepositNumber = 0 Then
                If Not IsValidAccount(mvarAcno) Then
                    IsValid = False
                    Exit Function
                End If
            ElseIf mvarDepositNumber > 0 Then
                If Not IsValidAccount(mvarAcno, mvarDepositNumber) Then
                    IsValid = False
                    Exit Function
                End If
            End If
            If Me.CreditMultiIndicator = 1 Then
                ' Without ChkMultipleCr each split credit is validated but their total is not
                ' compared with Amount.
                If IsNothing(ChkMultipleCr) Then
                    If Not IsValidMultipleCredit() Then
                        IsValid = False
                        Exit Function
                    End If
                Else
                    If Not IsNothing(ChkMultipleCr) Then
                        If Not IsValidMultipleCredit(ChkMultipleCr) Then
                            IsValid = False
                            Exit Function
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Checks the entry against branch, clearing, cheque and voucher rules in a fixed order, mostly
    ''' stopping at the first failure with its message and "|" appended to ErrorStr. Along the way
    ''' it keeps the branch city code, presentation date and high-value limit from bBranchMaster for
    ''' later checks, and fills the bank, clearing-branch and government head names. WarningMsg may
    ''' receive the high-value warning without the check failing.
    ''' </summary>
    Private Function isValidGeneral() As Boolean
        Dim lgMaxAmount As Decimal
        Dim lgBranchCityCode As Short
        Dim objBrMaster As New bBranchMaster
        Dim objClgBank As New bClearingBanks
        Dim objClgBrnch As New bClearingBranches
        Dim objGovtHead As New bGovernmentHead
        Dim objGovtSubHead As New bGovernmentSubHead
        Dim strTemp As String
        Dim objTemp As Object = ""
        Dim cmbs As Boolean
        Try
            isValidGeneral = True
            mvarBankName = ""
            mvarClgBrName = ""
            mvarGovtHdName = ""
            mvarGovtSubHdName = ""
            ErrorStr = ""
            strTemp = ""
            ' Branch code 0 fails; a negative code skips the working-date fetch and the branch
            ' master lookup, leaving the city code and the high-value limit at 0 for the checks
            ' below.
            If Me.BranchCode = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0297") & "|"
                isValidGeneral = False
                Exit Function
            ElseIf Me.BranchCode > 0 Then
                'Global working date hence defined in bcommon
                WorkingDate = Me.FetchWorkingDate(Me.BranchCode)
                If IsDateNull(WorkingDate) Then
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0296") & "|"
                    isValidGeneral = False
                    Exit Function
                End If
            End If
            If Me.Acno = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0298") & "|"
                isValidGeneral = False
                Exit Function
            End If
            If Me.Amount = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0299") & "|"
                isValidGeneral = False
                Exit Function
            End If
            ' The allowed range runs from CrDrTypesEnum.Transaction to
            ' Transaction_Trf_Corporation, both ends included.
            If Me.CrDr < CrDrTypesEnum.Transaction Or Me.CrDr > CrDrTypesEnum.Transaction_Trf_Corporation Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0300") & "|"    'Invalid Credit Debit Indicator
                isValidGeneral = False
                Exit Function
            End If
            objBrMaster = New bBranchMaster
            With objBrMaster
                If Me.BranchCode > 0 Then
                    cmbs = .GetRecord(Me.BranchCode)
                    If Not cmbs Then
                        ErrorStr = ErrorStr & " Branch Code Not found " & "|"
                        isValidGeneral = False
                        Exit Function
                    End If
                    ' The city code scopes the bank and clearing-branch lookups, the presentation
                    ' date is kept for the forward-date check, and the high-value limit drives the
                    ' clearing-type amount check.
                    lgBranchCityCode = .CityCode
                    objTemp = .ClgPresentationDt
                    lgMaxAmount = .HighValueClgAmount
                    ' Any non-zero SystemLock or MaintainanceMode on the branch refuses the entry.
                    If .SystemLock <> 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0301") & "|"    'Branch is system locked
                        isValidGeneral = False
                        Exit Function
                    End If
                    If .MaintainanceMode <> 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0302") & "|"    'Branch is under maintainance mode
                        isValidGeneral = False
                        Exit Function
                    End If
                End If
            End With
            ' For high-value clearing the amount must reach the branch limit: with a limit of
            ' 200000, amounts of 200000 and 250000 pass and 150000 fails. For other clearing types
            ' an amount above the limit only sets WarningMsg, replacing any earlier warning.
            If Me.ClgType = ClearingTypesEnum.NotClearingType Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0303") & "|"      'Invalid clearing type.
                isValidGeneral = False
                Exit Function
            ElseIf Me.ClgType = ClearingTypesEnum.HighValue_Clg Then
                If Me.Amount >= lgMaxAmount Then
                    'Transaction should be above High value Clearing amount."
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0304") & "|"
                    isValidGeneral = False
                    Exit Function
                End If
            ElseIf Me.ClgType <> ClearingTypesEnum.HighValue_Clg Then
                If Me.Amount > lgMaxAmount Then
                    WarningMsg = GetBusinessMessage(BusinessResource.CommonResource, "Msg0305")
                Else
                    'OK
                End If
            End If
            If Me.BankCode = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0306") & "|"    'Invalid bank code.
                isValidGeneral = False
                Exit Function
            ElseIf Me.BankCode > 0 Then
                If Me.BranchCode > 0 Then
                    objClgBank = New bClearingBanks
                    ' The bank must exist for the branch's city; its trimmed name is kept for
                    ' BankName.
                    cmbs = objClgBank.GetRecordByCity_BankCode(lgBranchCityCode, Me.BankCode)
                    If Not cmbs Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0307") & "|"    'Branch code not found in list ().
                        isValidGeneral = False
                        Exit Function
                    End If
                    mvarBankName = Trim(objClgBank.Name)
                End If
            End If
            If Me.ClgBranch = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0309") & "|"    'Invalid clearing branch.
                isValidGeneral = False
                Exit Function
            ElseIf Val(Me.ClgBranch) > 0 Then
                If Val(Me.BankCode) > 0 Then
                    objClgBrnch = New bClearingBranches
                    ' The clearing branch is looked up by city, bank and branch code together, so
                    ' a branch code valid for another bank or city fails here.
                    cmbs = objClgBrnch.GetRecordByCity_Bank_BrCode(lgBranchCityCode, Me.BankCode, Me.ClgBranch)
                    If Not cmbs Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0310") & "|"    'Clearing branch code not found in bank code ()
                        isValidGeneral = False
                        Exit Function
                    End If
                    mvarClgBrName = objClgBrnch.Name
                    ' ClearingApplicable is read one character at the position given by ClgType
                    ' (Mid is 1-based), and a zero there refuses the entry: with "101", ClgType 1
                    ' or 3 passes and 2 fails. CTS clearing skips this test.
                    If Me.ClgType <> ClearingTypesEnum.CTS Then
                        If Val(Mid(objClgBrnch.ClearingApplicable, Me.ClgType, 1)) = 0 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0311") & "|"     'Clearing type is not allowed in selected branch.
                            isValidGeneral = False
                            Exit Function
                        End If
                    End If
                End If
            End If
            ' Unlike the other checks this one does not exit, so the method goes on and may append
            ' the next failure as well; the result is still False.
            If Me.ChequeNumber = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0314") & "|"    'Cheque number should be entered.
                isValidGeneral = False

            End If
            If IsDateNull(Me.ChequeDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0315") & "|"    'Cheque date should be entered.
                isValidGeneral = False
                Exit Function
            End If
            If IsDateNull(Me.ForwardBookDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0671") & "|"    'Forward Booking date should be entered.
                isValidGeneral = False
                Exit Function
            End If
            ' The three date checks run in this order, so when several apply only the first
            ' message is reported.
            If Not IsDateNull(Me.ChequeDate) Then
                If Not IsDateNull(Me.ForwardBookDate) Then
                    If IsDateNull(objTemp) Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0316") & "|"    'Clg branch presentation date should be entered in branch master.
                        isValidGeneral = False
                        Exit Function
                    ElseIf CDate(Me.ForwardBookDate) < CDate(objTemp) Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0672") & "|"    'Forward Booking Date should not be less than Clg branch presentation date.
                        isValidGeneral = False
                        Exit Function
                    ElseIf CDate(Me.ForwardBookDate) < CDate(Me.ChequeDate) Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0673") & "|"    'Forward Date should not be behind Cheque Date.
                        isValidGeneral = False
                        Exit Function
                    Else
                        'OK
                    End If
                    ' DateDiff counts calendar days from WorkingDate to ForwardBookDate: 30 days
                    ' ahead passes and 31 fails, while a date before the working date gives a
                    ' negative count that this test accepts.
                    If DateDiff(DateInterval.Day, WorkingDate, ForwardBookDate) > 30 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0674") & "|"    'Forward Booking day can not be greater than 30 days.
                        isValidGeneral = False
                        Exit Function
                    End If
                End If
            End If
            If Me.EntryNode = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0319") & "|"    'Terminal id is not passed.
                isValidGeneral = False
                Exit Function
            End If
            ' Journal and CB vouchers need a reference number and a description; values that are
            ' blank after Trim fail.
            If Me.VoucherType = VoucherTypesEnum.JournalVoucher Or Me.VoucherType = VoucherTypesEnum.CB Then
                If Trim(Me.RefNo) = "" Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0675") & "|"    'Voucher no. should be entered.
                    isValidGeneral = False
                    Exit Function
                End If
                If Trim(Me.RefDesc) = "" Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0676") & "|"    'Reference desc. should be entered.
                    isValidGeneral = False
                    Exit Function
                End If
            End If
            ' CB vouchers also need a government head and sub-head that exist, and their
            ' descriptions fill GovtHdName and GovtSubHdName. A negative head or sub-head matches
            ' neither branch and is accepted.
            If Me.VoucherType = VoucherTypesEnum.CB Then
                If Me.GovtHead = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0320") & "|"    'Govt. Head should be entered.
                    isValidGeneral = False
                    Exit Function
                ElseIf Me.GovtHead > 0 Then
                    objGovtHead = New bGovernmentHead
                    With objGovtHead
                        If .GetRecord(Me.GovtHead) Then
                            mvarGovtHdName = Trim(.Discription)
                        Else
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0321") & "|"    'Invalid Govt. head
                            isValidGeneral = False
                            Exit Function
                        End If
                    End With
                End If
                If Me.GovtSubHead = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0322") & "|" 'Govt. Sub Head should be entered.
                    isValidGeneral = False
                    Exit Function
                ElseIf Me.GovtSubHead > 0 Then
                    objGovtSubHead = New bGovernmentSubHead
                    If objGovtSubHead.GetRecord(Me.GovtSubHead) Then
                        mvarGovtSubHdName = Trim(objGovtSubHead.Descr)
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0323") & "|"    'Invalid Govt. Sub  Head
                        isValidGeneral = False
                        Exit Function
                    End If
                End If
            End If
            objBrMaster = Nothing
            objClgBank = Nothing
            objGovtHead = Nothing
            objGovtSubHead = Nothing
            objClgBrnch = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidGeneral", g_modName)
        End Try
    End Function

    'Here function needed for checking the mastertrn credit Amount  entered maually should be qual to the sum  of all credit amount
    Private Function IsValidMultipleCredit(Optional ByRef ChkMultipleCr As Object = Nothing) As Boolean
        ' Validates each split credit in collection order and stops at the first invalid one,
        ' appending its ErrorStr between "|" separators. The running total adds Val of each Amount
        ' and is compared with the master Amount only when ChkMultipleCr is not Nothing; a
        ' mismatch replaces ErrorStr rather than appending. An empty collection gives a total of
        ' 0, which fails that comparison for any non-zero Amount.
        Try
            IsValidMultipleCredit = True
            Dim objMultipleCredit As bTrnFwdClgMultipleCredit
            Dim i As Short
            Dim lgTotCreditAmount As Decimal
            lgTotCreditAmount = 0
            With ObjTrnClgMultipleCrColl
                ' The collection is indexed from 1 to Count.
                For i = 1 To .Count
                    objMultipleCredit = .Item(i)
                    If Not objMultipleCredit.IsValid() Then
                        Me.ErrorStr = Me.ErrorStr & "|" & ObjTrnClgMultipleCrColl.Item(i).ErrorStr & "|" ' Corresponding to object consising of multiple credit row.
                        IsValidMultipleCredit = False
                        Exit Function
                    Else
                        lgTotCreditAmount = lgTotCreditAmount + Val(.Item(i).Amount)
                    End If
                Next i
                If Not IsNothing(ChkMultipleCr) Then
                    If lgTotCreditAmount <> Me.Amount Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0333")    'Total credit amount is not equal to cheque amount.
                        IsValidMultipleCredit = False
                        Exit Function
                    End If
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidMultipleCredit", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the account in bAccounts, passing SerialNumber as the second argument when given
    ''' and 0 otherwise, then applies the account's own validation, dormancy rules, base-type limits
    ''' and the bibitdetails block. It also sets AcType, the account name, the display alpha code,
    ''' possibly VoucherType and the currency code, so it changes the object as well as checking it.
    ''' A currency mismatch adds warnings with the converted amount but does not fail.
    ''' </summary>
    Public Function IsValidAccount(ByVal dblAcNo As Double, Optional ByRef SerialNumber As Object = Nothing) As Boolean
        Dim objAccount As New bAccounts
        Dim curTrnAmt As Decimal
        Dim lgReturnCode As Boolean
        Dim dblNotRate1 As Decimal
        Dim lgCurrencyCode As Short
        Dim BnkPrmObj As New bBankParameters
        Dim lgOption As Short
        Dim strAcCurCode As String
        Dim objbibitdetails As bibitdetails
        Try
            ' AcType and the name are cleared first, so a failed lookup leaves them empty rather
            ' than holding an earlier account's values.
            AcType = 0
            mvarAcName = ""
            IsValidAccount = True
            objAccount = New bAccounts
            With objAccount
                If IsNothing(SerialNumber) Then
                    lgCurrencyCode = 0
                Else
                    lgCurrencyCode = SerialNumber
                End If
                lgReturnCode = .GetRecord(dblAcNo, lgCurrencyCode)
                If lgReturnCode = False Then
                    ' This message replaces ErrorStr rather than appending to it.
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0583")    'Account not found in main file.
                    IsValidAccount = False
                    Exit Function
                End If
                mvarAcName = Trim(.Name)
                If Not .IsValidAccount() Then
                    IsValidAccount = False
                    ErrorStr = ErrorStr & .ErrorStr
                    Exit Function
                Else
                    AcType = .AcType

                    If .AccountType IsNot Nothing Then
                        mvarDisplayAcAlphaCode = .AccountType.AlphaCode
                    End If

                    ' For deposit, loan, general ledger and subsidiary accounts the bank parameter
                    ' decides dormancy: 0 allows all, any positive value refuses inactive dormant
                    ' accounts, and only 2 also refuses active dormant ones.
                    Select Case .BaseType
                        Case BaseTypeEnum.Deposit, BaseTypeEnum.LoanAccounts, BaseTypeEnum.GeneralLedgerAccount, BaseTypeEnum.Subsidiary
                            lgOption = New dBankParameters().IsDormantOprationNotAllowed()
                            If lgOption > 0 Then
                                If .Status = AccountStatusEnum.ActiveDormant Then  'Active Dormant
                                    If lgOption = 2 Then     'Not allowed Dormant + All
                                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0054") & "|"
                                        IsValidAccount = False
                                        Exit Function
                                    End If
                                ElseIf .Status = AccountStatusEnum.InactiveDormant Then  'Inactive Dormant
                                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0055") & "|"
                                    IsValidAccount = False
                                    Exit Function
                                End If
                            End If
                    End Select
                    ' Non-customer accounts are accepted only from the non-customer voucher
                    ' module; subsidiary and bank-customer accounts are refused in every case,
                    ' subsidiary ones even after passing the dormancy test.
                    If .BaseType = BaseTypeEnum.General Then 'Non Customer
                        If Me.VoucherTakenFrom <> ModuleTypesEnum.NonCustomerVoucher Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0677") & "|" 'Non-Customer transactions is not allowed w.r.t voucherizaion module.
                            IsValidAccount = False
                            Exit Function
                        End If
                    ElseIf .BaseType = BaseTypeEnum.Subsidiary Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0678") & "|"
                        IsValidAccount = False
                        Exit Function
                    ElseIf .BaseType = BaseTypeEnum.BankCustomer Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0679") & "|" 'Bank customer trasactions not allowed.
                        IsValidAccount = False
                        Exit Function
                    End If
                    ' Overrides VoucherType for these base types, after isValidGeneral has already
                    ' checked the value the caller set.
                    If .BaseType = BaseTypeEnum.LoanAccounts Or .BaseType = BaseTypeEnum.Deposit Or .BaseType = BaseTypeEnum.GeneralLedgerAccount Then
                        Me.VoucherType = VoucherTypesEnum.CadVoucherType
                    End If

                    ' A bibitdetails record for the account makes the result False without
                    ' exiting, so the currency steps below still run; any exception from this
                    ' lookup is discarded and leaves the result as it was.
                    Try
                        objbibitdetails = New bibitdetails
                        If objbibitdetails.GetRecordByAcNo(dblAcNo) Then
                            IsValidAccount = False
                            ErrorStr = ErrorStr & "Booking Clearing is Not Allowed in IBIT Accounts.|"
                        End If
                    Catch ex As Exception
                    End Try
                    strAcCurCode = .CurrencyCode.Trim
                    ' bkcurrency is declared here with no value, so the branch base currency is
                    ' fetched on each call and becomes CurrencyCode.
                    Dim bkcurrency As String
                    If bkcurrency = "" Then
                        bkcurrency = Trim(gBranchBaseCurrency(Me.mvarBranchCode))
                    End If
                    mvarCurrencyCode = bkcurrency
                    ' A matching account currency ends the method with the result so far, which
                    ' can already be False from the bibitdetails check.
                    If strAcCurCode = mvarCurrencyCode Then
                        Exit Function
                    Else
                        WarningMsg = WarningMsg & GetBusinessMessage(BusinessResource.CommonResource, "Msg0341") & "|"
                        ' The conversion passes CurrencyCode as the transaction currency and the
                        ' account's code as the target; the converted amount and the rate appear
                        ' to four decimals in the second warning.
                        curTrnAmt = GetTransAmtConverToAcCurrency(mvarAmount, bkcurrency, mvarCurrencyCode, strAcCurCode, dblNotRate1)
                        WarningMsg = WarningMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0342"), VB6.Format(curTrnAmt, "0.0000"), VB6.Format(dblNotRate1, "0.0000")) & "|"
                    End If
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAccount", g_modName)
        End Try
    End Function

#Region "Add Edit Delete "
    'for multiple Credit
    Private Function AddMultipleCrTrns() As Boolean
        ' Stamps each split credit with this entry's Auto, account, branch and WorkingDate,
        ' validates it and inserts it, stopping at the first invalid or failed one with a message
        ' in ErrorStr. Its only caller runs it after the master row is saved, because the split
        ' credits need that Auto. Credits inserted before a failure are not removed by this
        ' method.
        Try
            AddMultipleCrTrns = True
            With ObjTrnClgMultipleCrColl
                Dim objTrnCrMultiple As bTrnFwdClgMultipleCredit
                Dim i As Short
                For i = 1 To .Count
                    objTrnCrMultiple = .Item(i)
                    objTrnCrMultiple.Auto_Renamed = Me.Auto_Renamed
                    objTrnCrMultiple.Acno = Me.Acno
                    objTrnCrMultiple.BranchCode = Me.BranchCode
                    ' The date stamped is the WorkingDate field set by the insert step or
                    ' isValidGeneral, not TrnDate.
                    objTrnCrMultiple.TrnDate = Me.WorkingDate
                    If objTrnCrMultiple.IsValid() Then
                        If Not .Item(i).InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            ErrorStr = ErrorStr & "TrnFwdClgMultipleCredit insertion failed" & "|"
                            AddMultipleCrTrns = False
                            Exit Function
                        End If
                    Else
                        ErrorStr = ErrorStr & .Item(i).ErrorStr & "|"
                        AddMultipleCrTrns = False
                        Exit Function
                    End If
                Next i
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddMultipleCrTrns", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Saves each cheque in ObjMultipleChq with the given mode through ItemFwdBook, raising
    ''' PostCreditEvent with the TrnAuto of the matching Item after each success. The first failure
    ''' returns False and leaves ObjMultipleChq in place; after all succeed the field is set to
    ''' Nothing, so it needs a new holder before another call. An empty holder returns True.
    ''' </summary>
    Public Function InsertUpdateForMultipleCheques(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            InsertUpdateForMultipleCheques = True
            With ObjMultipleChq
                Dim j As Short
                For j = 1 To .Count
                    If Not .ItemFwdBook(j).InsertUpdateRecord(UpdateMode) Then
                        InsertUpdateForMultipleCheques = False
                        Exit Function
                    Else
                        RaiseEvent PostCreditEvent(String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0361"), .Item(j).TrnAuto))  'Forward Booking Transaction inserted Successfully with Trans.Auto No.
                    End If
                Next j
            End With
            ObjMultipleChq = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateForMultipleCheques", g_modName)
        End Try
    End Function

#End Region

#Region "Pass/Reject/Match/Merge Pattern"
    ''' <summary>
    ''' Passes or rejects each entry in vTransList, a string of records each ending with "|", each
    ''' record holding branch, Auto and a third field separated by "^". Because the loop stops at
    ''' UBound - 1, the part after the last "|" is ignored: "a|b|" yields the records a and b. Each
    ''' entry raises PostCreditEvent for failure or success, and the result is False if any entry
    ''' failed.
    ''' </summary>
    Public Function PassTrnGlobally(ByVal OptionForAutho As TransactionPassRejectEnum, ByVal vTransList As Object) As Boolean
        Dim RecordNum As Integer
        Dim CurUserID, BrCode As Integer
        Dim BranchID As Integer
        Dim Indx As Integer
        Dim TrnRec As Object
        Dim UserID As Object
        Dim lgAutho As Object
        Dim bln As Boolean
        Try
            ' The caller's Supervisor and AuthorisationNode are captured once and put back before
            ' each entry, because loading a record in PassTrn overwrites them with stored values.
            CurUserID = Me.Supervisor
            BrCode = Me.AuthorisationNode
            lgAutho = Split(vTransList, "|")
            PassTrnGlobally = False
            bln = True
            For Indx = 0 To UBound(lgAutho) - 1
                TrnRec = Split(lgAutho(Indx), "^")
                BranchID = TrnRec(0)
                RecordNum = TrnRec(1)
                ' The third field goes to the TranDate parameter of PassTrn and RejectTrn, which
                ' pass it on as the date for GetRecord.
                UserID = TrnRec(2)
                Me.Supervisor = CurUserID
                Me.AuthorisationNode = BrCode
                blnSamePassingUsr = False
                If OptionForAutho = TransactionPassRejectEnum.Pass Then
                    PassTrnGlobally = PassTrn(BranchID, RecordNum, UserID)
                ElseIf OptionForAutho = TransactionPassRejectEnum.Reject Then
                    PassTrnGlobally = RejectTrn(BranchID, RecordNum, UserID)
                End If
                ' bln keeps the overall outcome because PassTrnGlobally is overwritten by each
                ' entry's result.
                If Not PassTrnGlobally Then
                    bln = False
                    strEventMsg = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0680"), RecordNum) & "|"  'In forward bookig trn.Fail to Pass Trn.at Branch 
                    RaiseEvent PostCreditEvent(strEventMsg)
                End If
                ' ErrorStr as left by the last call is put in front of each message, so failure
                ' reasons travel with the event text.
                If OptionForAutho = TransactionPassRejectEnum.Reject And PassTrnGlobally Then
                    strEventMsg = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0681"), RecordNum)  'In Bookng trn.Reject successfully at Branch 
                    RaiseEvent PostCreditEvent(strEventMsg)
                End If
                If PassTrnGlobally And OptionForAutho = TransactionPassRejectEnum.Pass Then
                    strEventMsg = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0682"), RecordNum)  'In Bokking trn.Pass Trn.Successfully at Branch 
                    RaiseEvent PostCreditEvent(strEventMsg)
                End If
            Next
            ' The result is False when any entry failed. Failures of single entries are also
            ' reported through PostCreditEvent.
            PassTrnGlobally = bln
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassTrnGlobally", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loads the entry with blnPass set, refuses it when the passing Supervisor is the entry's
    ''' Operator, and otherwise saves it in Update mode, which marks it authorised. Loading reruns
    ''' IsValid, so an entry that no longer passes validation cannot be passed. On success the
    ''' method returns with blnPass still True; the other paths clear the flags.
    ''' </summary>
    Public Function PassTrn(ByVal BranchID As Integer, ByVal RecordNo As Integer, ByVal TranDate As Object) As Boolean
        Dim PUserID As Integer
        Dim BrCode As Short
        Try
            PassTrn = False
            blnPass = False
            blnReject = False
            blnSamePassingUsr = False
            PUserID = Me.Supervisor
            BrCode = Me.AuthorisationNode
            ' blnPass has to be set before GetRecord and stay set through InsertUpdateRecord,
            ' which reads it to choose the authorise step.
            blnPass = True
            If GetRecord(RecordNo, TranDate, BranchID) = True Then
                ' GetRecord filled Supervisor and AuthorisationNode from the stored row; the
                ' passing user's values are put back before the comparison and the save.
                Me.Supervisor = PUserID
                Me.AuthorisationNode = BrCode
                If PUserID = Me.Operator_Renamed Then
                    blnSamePassingUsr = True
                    ErrorStr = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0683"), Me.Auto_Renamed)  'Vch. no.  is passed by same operator. Pass not possible.
                Else
                    If InsertUpdateRecord(DataUpdateEnum.Update) = True Then
                        PassTrn = True
                        Exit Function
                    End If
                End If
            End If
            blnPass = False
            blnReject = False
            blnSamePassingUsr = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassTrn", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Works like PassTrn with blnReject set: the rejecting user comes from CorrectionAuthoriser
    ''' and CorrectionNode, put back after loading, and the update marks the entry reversed and
    ''' authorised. There is no same-operator test, and on success blnReject stays True.
    ''' </summary>
    Public Function RejectTrn(ByVal BranchID As Integer, ByVal RecordNo As Integer, ByVal TranDate As Object) As Boolean
        Dim RUserID As Integer
        Dim BrCode As Short
        Try
            RejectTrn = False
            blnPass = False
            blnReject = False
            RUserID = Me.CorrectionAuthoriser
            BrCode = Me.CorrectionNode
            blnReject = True
            If GetRecord(RecordNo, TranDate, BranchID) Then
                Me.CorrectionAuthoriser = RUserID
                Me.CorrectionNode = BrCode
                If InsertUpdateRecord(DataUpdateEnum.Update) Then
                    RejectTrn = True
                    Exit Function
                End If
            End If
            blnPass = False
            blnReject = False
            RejectTrn = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectTrn", g_modName)
        End Try
    End Function

#End Region

#Region "Merge into booking Option "


    ''' <summary>
    ''' Fetches from dForwardBooking the branch's entries to merge, passing the branch's clearing
    ''' presentation date as the cut-off; if the branch is not found, the cut-off variable keeps its
    ''' initial value.
    ''' </summary>
    Public Function GetListToMergeIntoBookingClg(ByVal lgBranchId As Integer) As DataTable
        Dim objBranch As New bBranchMaster
        Dim oDataModel As New dForwardBooking
        Dim rsTrnList As New DataTable
        Dim lgCutOffDt As Object = ""
        Try
            objBranch = New bBranchMaster
            oDataModel = New dForwardBooking
            With objBranch
                If .GetRecord(lgBranchId) Then
                    lgCutOffDt = .ClgPresentationDt  'Branch wise CutOffDt
                End If
            End With
            objBranch = Nothing
            rsTrnList = oDataModel.GetListToMergeIntoBookingClg(lgBranchId, lgCutOffDt)
            objBranch = Nothing
            oDataModel = Nothing
            GetListToMergeIntoBookingClg = rsTrnList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMergeIntoBookingClg", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Loads one forward booking and copies its account, amount, voucher, clearing and cheque
    ''' details into a new bClearingTransactions record marked authorised, with entry and
    ''' authorisation times of now, then inserts it. Only after that insert succeeds is this entry
    ''' set to Merged and updated, so a failed insert leaves it unmerged. IsToMergeTrn is cleared
    ''' whatever the outcome.
    ''' </summary>
    Private Function MergeIntoBookingClg(ByVal lgAutoNo As Integer, ByVal vrTrnDate As Object, ByVal lgBranchId As Integer) As Boolean
        Dim objClgTrn As New bClearingTransactions
        Try
            objClgTrn = New bClearingTransactions
            MergeIntoBookingClg = True
            With objClgTrn
                If Me.GetRecord(lgAutoNo, vrTrnDate, lgBranchId) Then
                    .BranchCode = Me.BranchCode
                    .Acno = Me.Acno
                    .CrDr = Me.CrDr
                    .TrnType = Me.TrnType
                    .Amount = Me.Amount
                    .CreditMultiIndicator = Me.CreditMultiIndicator
                    .DepositNumber = Me.DepositNumber
                    .Particulars = Me.Particulars

                    .VoucherType = Me.VoucherType
                    .VoucherTakenFrom = Me.VoucherTakenFrom
                    .LedgerNumber = Me.LedgerNumber
                    .drawername = Me.drawername
                    .GovtHead = Me.GovtHead
                    .GovtSubHead = Me.GovtSubHead
                    .ClgType = Me.ClgType
                    .ClgBranch = Me.ClgBranch
                    .BankCode = Me.BankCode
                    .ChequeNumber = Me.ChequeNumber
                    .ChequeDate = Me.ChequeDate

                    .Authorised = 1
                    .OperatorID = Me.Operator_Renamed
                    .Supervisor = Me.Supervisor
                    .EntryNode = Me.EntryNode
                    .EntryTime = Now
                    .AuthorisationNode = Me.AuthorisationNode
                    .AuthorisationTime = Now

                    MergeIntoBookingClg = .InsertUpdateRecord(DataUpdateEnum.Insert)
                    If MergeIntoBookingClg Then
                        Me.MergeStatus = ForwardBookingMergeStatus.Merged
                        ' This update runs with whatever blnPass and blnReject hold, which are
                        ' False unless an earlier PassTrn or RejectTrn on this instance succeeded.
                        MergeIntoBookingClg = Me.InsertUpdateRecord(DataUpdateEnum.Update)
                    End If
                Else
                    MergeIntoBookingClg = False
                End If
                IsToMergeTrn = False
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MergeIntoBookingClg", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Merges each entry in the list, taking it from strInfo as a DataTable when given and fetching
    ''' it for the branch otherwise. Each row gives Auto in its first column and the transaction
    ''' date in its second. An empty list returns False with a message; otherwise the result is that
    ''' of the last row's merge, since each pass of the loop overwrites it.
    ''' </summary>
    Public Function IsOverMergingIntoBookingClg(ByVal lgBranchId As Integer, Optional ByRef strInfo As Object = Nothing) As Boolean
        Dim lsTrnList As New DataTable
        Dim lgAutoNo As Integer
        Try
            If IsNothing(strInfo) Then
                lsTrnList = Me.GetListToMergeIntoBookingClg(lgBranchId)
            Else
                lsTrnList = CType(strInfo, DataTable)
            End If

            If lsTrnList.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0684") & "|"     'No trn. found to merge into booking clearing.
                IsOverMergingIntoBookingClg = False
                Exit Function
            Else
                For Each lgRow As DataRow In lsTrnList.Rows
                    lgAutoNo = CType(lgRow(0), Integer)
                    Dim lgTrnDate As Object = lgRow(1)
                    IsOverMergingIntoBookingClg = MergeIntoBookingClg(lgAutoNo, lgTrnDate, lgBranchId)
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsOverMergingIntoBooking", g_modName)
        End Try
    End Function
#End Region

#Region "GetTrnAmtConvert"
    'open new function,Get Account currenc code and convert Trn amount in to Account currency code
    Private Function GetTransAmtConverToAcCurrency(ByVal pTransAmt As Decimal, ByVal pBaseCurrency As String, ByVal pTransAmtCurrency As String, ByVal pAcCurrency As String, ByRef pOutNotRate As Decimal) As Decimal
        ' Converts an amount between currencies by their NotRate values: amount times the
        ' transaction rate divided by the account rate, with the ratio returned in pOutNotRate.
        ' For example 1000 at rate 1 into a currency with rate 80 gives 12.5 and a ratio of
        ' 0.0125. A currency not found leaves its rate at 0, so a missing account rate falls back
        ' to amount times the transaction rate, and a missing transaction rate gives 0.
        Dim ClsCurr As bCurrency
        Dim TrnAmt As Decimal, NotRate As Decimal, OutAmt As Decimal
        Dim AcNotRate As Decimal
        Try
            ClsCurr = New bCurrency
            If ClsCurr.GetRecord(pTransAmtCurrency) Then ' if trn currency  Then
                NotRate = ClsCurr.NotRate
            End If
            If ClsCurr.GetRecord(pAcCurrency) Then  'Then if account currency
                AcNotRate = ClsCurr.NotRate
            End If
            If AcNotRate <> 0 Then
                OutAmt = pTransAmt * NotRate / AcNotRate
                pOutNotRate = NotRate / AcNotRate
            Else
                OutAmt = pTransAmt * NotRate
                pOutNotRate = NotRate
            End If
            Return OutAmt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTransAmtConverToAcCurrency", g_modName)
        Finally
            ClsCurr = Nothing
        End Try
    End Function
#End Region

End Class
