' Holds one bank account's state in private fields behind property wrappers, alongside public
' fields for related business objects, collections and opening-workflow values. Nearly every
' setter stores its input as given without range or consistency checks, so those rules fall to
' callers. AuthoDateTime is the one setter that converts its input. The only calculation is the
' LoanOverDue getter, which combines the dues and recoveries in LoanDetails with the balance in
' AccountMaster, so both references must be assigned before it is read. With Option Strict Off,
' the Object-typed date fields and the mixes of Short, Integer and enum values convert implicitly
' at run time rather than failing at compile time.
Option Strict Off
Option Explicit On


Imports Solroza.Banking.CBS.Data.DataFunctions
Imports Solroza.Banking.CBS.Data.DBConnect
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports System.Data

Partial Public Class bAccounts
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Account business object. It holds an account's identity, statement, dormancy,
    ''' opening-workflow step flags and closing details, and works out the loan overdue figure.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAccounts"
    ''' <summary>
    ''' The constant is a String, not a Date. Any code that turns it into a Date must parse
    ''' day-month-year text with an English month abbreviation, and that parse depends on the
    ''' culture doing it.
    ''' </summary>
    Private Const CSTINTENDDATE As String = "31-Dec-2025"

    ''' <summary>
    ''' The setter stores any Integer, including zero or a negative number, without checking it
    ''' against a branch list.
    ''' </summary>
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' The account number is held as a Double. Whole numbers stay exact only up to 2^53
    ''' (9,007,199,254,740,992), and comparisons are floating-point.
    ''' </summary>
    Private mvarAcNo As Double
    ''' <summary>
    ''' Account type and base type are separate Short fields. LoanOverDue tests only BaseType, so
    ''' the AcType value has no effect on that figure.
    ''' </summary>
    Private mvarAcType As Short
    Private mvarBaseType As Short
    ''' <summary>
    ''' Customer number is an Integer, while the account number is a Double. Copying between them
    ''' needs a conversion, which Option Strict Off performs implicitly.
    ''' </summary>
    Private mvarCustomerNumber As Integer
    Private mvarName As String
    ''' <summary>
    ''' Date-like fields in this class are typed Object, so whatever is assigned is kept as given,
    ''' Nothing or DBNull included. Check the value before treating it as a Date.
    ''' </summary>
    Private mvarOpeningDate As Object
    Private mvarLedger As Short
    ''' <summary>
    ''' An enum-typed field can hold any value of its underlying type. A number with no matching
    ''' enum name, assigned through the setter, is therefore kept as it is.
    ''' </summary>
    Private mvarStatus As EnumClass.AccountStatusEnum
    Private mvarOperationMode As Short
    Private mvarOpeningBalance As Decimal
    ''' <summary>
    ''' Statement frequency here and statement format further down are enum-typed in the same way,
    ''' so unnamed values pass through their setters unchanged.
    ''' </summary>
    Private mvarStatementFrequency As bAccountType.eStmtFreq
    Private mvarStatementDate As Object
    Private mvarNextStmtDate As Object
    ''' <summary>
    ''' Operator and supervisor are Integer here, but the closing operator and closing supervisor
    ''' are Short. An ID above 32,767 fits these fields but not the closing ones.
    ''' </summary>
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    ''' <summary>
    ''' Authorised is a Short flag, not a Boolean, and its setter does not limit it to 0 and 1.
    ''' </summary>
    Private mvarAuthorised As Short
    Private mvarClosingDate As Object
    Private mvarStatementInd As bAccountType.eStmtFormat
    ''' <summary>
    ''' The dormancy flag is a Short, while the dormancy dates next to it are Object. Setting the
    ''' flag does not set or clear any of those dates.
    ''' </summary>
    Private mvarIsInActive As Short
    Private mvarInActiveDate As Object
    Private mvarInActiveUptoDate As Object
    Private mvarAutoReActive As Short
    Private mvarReActiveDate As Object
    ''' <summary>
    ''' Each opening-workflow step has its own Short. Their setters accept any value, so whether a
    ''' step is done or pending is decided by the code that reads them.
    ''' </summary>
    Private mvarGeneralDetProccess As Short
    Private mvarJointProcess As Short
    Private mvarNomineesProcess As Short
    Private mvarSignatoriesProcess As Short
    Private mvarRemarksProcess As Short
    Private mvarPowerofAttProcess As Short
    Private mvarStatCodesProcess As Short
    Private mvarLimitSecProcess As Short
    Private mvarSuretyProcess As Short
    Private mvarLoanDetailsProcess As Short
    Private mvarDisbProcess As Short
    Private mvarRepaySchProcess As Short
    Private mvarTDLinkProcess As Short
    Private mvarChargesProcess As Short
    Private mvarDrIntProcess As Short
    Private mvarCrIntProcess As Short
    Private mvarPenalIntProcess As Short
    Private mvarPenalIntCalcProcess As Short
    Private mvarAgClgIntProcess As Short
    Private mvarDailyDepositProcess As Short
    ''' <summary>
    ''' ProcessOver, CurrentProcess and LastProcess are plain Shorts, kept apart from the step flags
    ''' above. Changing a step flag updates none of them.
    ''' </summary>
    Private mvarProcessOver As Short
    Private mvarCurrentProcess As Short
    Private mvarLastProcess As Short
    ''' <summary>
    ''' Screens that do not apply are kept as one string. The property returns it exactly as stored,
    ''' with no splitting or parsing.
    ''' </summary>
    Private mvarNotApplScreens As String
    Private mvarAvailForFDReceiptIssue As Boolean
    Private mvarSchemeNature As String
    Private mvarLastCorrectionOpr As Integer
    ''' <summary>
    ''' A public field, not a property, so callers read and write it directly with nothing run on
    ''' assignment.
    ''' </summary>
    Public iBatchID As Integer
    Private mvarResumeAcOpening As Boolean
    ''' <summary>
    ''' Closing details follow. The amount is Decimal, so exact cents are kept, and the cheque date
    ''' is an Object like the other date fields.
    ''' </summary>
    Private mvarClosingAmount As Decimal
    Private mvarClosingCrDr As Short
    Private mvarClosingChequeNo As Integer
    Private mvarClosingChequeDate As Object
    Private mvarClosingOperator As Short
    Private mvarClosingSupervisor As Short
    Private mvarIsClosingAuthorised As Short
    ''' <summary>
    ''' Short here, while Status is typed by the status enum. Moving a value between the two depends
    ''' on implicit conversion under Option Strict Off.
    ''' </summary>
    Private mvarOldStatus As Short
    ''' <summary>
    ''' Another Double account number, with the same exactness limit as mvarAcNo.
    ''' </summary>
    Private mvarClosingTrsfAcNo As Double
    Private mvarClosingBranch As Integer
    Private mvarDailyTrnNo As Integer

    ''' <summary>
    ''' Public string fields for messages. They are written and read directly by callers, with no
    ''' setter logic.
    ''' </summary>
    Public ErrorStr As String
    ' Set by the caller while an authorised account is altered midway, or while accounts are
    ' created in a batch; either stops GetRecord from resuming the opening screens.
    Public gblnAlterInMiddle As Boolean
    Public gblnMultiCreation As Boolean
    Public OtherAcInterestWarning As String
    Public WarningMsg As String
    Public AddEdit As EnumClass.AcAddEditEnum
    Public CreditEntry As Boolean
    ''' <summary>
    ''' Typed by the opening-process enum, while NextScreenToProcess is a plain Short. Comparing the
    ''' two needs a conversion.
    ''' </summary>
    Public intProcessToSave As EnumClass.AccountOpeningProcessEnum
    Public NextScreenToProcess As Short

    ''' <summary>
    ''' Deposit number is a Short, which holds whole numbers from -32,768 to 32,767.
    ''' </summary>
    Public DepositNumber As Short
    Public LastProcessedMsg As String
    Public NextProcessedMsg As String
    Private mvarTDAcName As String
    Private mvarLastCorrectedProcess As Short
    Private blnNotOtherProcess As Boolean
    Private mvarGuardianNo As Integer
    Private mvarGuardianName As String
    ''' <summary>
    ''' Minor is a public Boolean kept separate from the guardian number and name. Nothing here sets
    ''' or clears the guardian fields when Minor changes.
    ''' </summary>
    Public Minor As Boolean
    Private blnRecordChanges As Boolean
    Private mvarCustomerBaseType As EnumClass.CustomerTypesEnum
    Private mvarAllowAccessFromOtherBranch As Short

    ''' <summary>
    ''' Related collections are public fields, so callers can replace a whole collection reference,
    ''' not just its contents.
    ''' </summary>
    Public JointNames As bJointNamesColl
    Public Nominees As bNomineesColl
    Public PowerOfAttorney As bPowerOfAttorneyColl
    Public Remarks As bRemarksColl
    Public LoanReference As bLoanReferenceColl
    Public Signatories As bSignatoriesColl
    Public SuretyAccounts As bSuretyAccountColl
    Public LoanRepC As bLoanRepaymentSchColl
    Public lngUserID As Integer

    ''' <summary>
    ''' The balance side of LoanOverDue comes from this object.
    ''' </summary>
    Public AccountMaster As bAccountMaster
    Public StatisticsCodes As bAccountCodes
    Public InterestRates As bIntRateMaster
    Public TDLink As bTDLink
    Public AccountType As bAccountType
    Public AccountTypeBranch As bAccountTypeBr
    Public GLPL As bGLPL
    ''' <summary>
    ''' Source of every loan figure LoanOverDue reads: the four due heads, the four recovered heads,
    ''' Principle, InstallmentType, InstalmentAmount, DueInstalment and NumberOfInst.
    ''' </summary>
    Public LoanDetails As bLoanDetails
    Public LoanRefNoDtl As bLoanReference
    Public DepositMaster As bDepositMaster
    Public LockerAccount As bLockerAccount
    Public Introducer As bIntroducer
    Public PPFMaster As bPPFMaster

    Private objHist As bChangeHistory


    Private rsMain As DataTable
    Private bDataChanged As Boolean

    Private mvarCurrencyCode As String
    Private mvarIsForexAppl As Short
    Private mvarEefcaCurr As String
    Private mvarEefcaPer As Decimal

    Private mvarCombinedLimitFlag As Short

    Private mvarNetBankingAllow As Short
    Private mvarNetBankingTransAllow As Short

    Private mvarIsAcOpenedFromPigmy As Boolean
    ''' <summary>
    ''' This public Boolean is separate from the Short NetBankingAllow property, so setting one does
    ''' not change the other.
    ''' </summary>
    Public CustNetBankAllow As Boolean
    Public CustIBPrefUserID As String
    Private mvarAcnoCardNo As String

    ''' <summary>
    ''' Public Boolean field, set and read directly by callers.
    ''' </summary>
    Public IsNewAcOpenedAuthorisedDirectly As Boolean
    Private mvarIsAcOpenedFromBGIssue As Boolean
    Public BGLimitObj As bGuaranteeLimit

    Private mEntryNode As Integer
    Public Property EntryNode() As Integer
        Get
            ' CInt on an Integer field changes nothing, so the getter returns the value exactly as
            ' stored.
            EntryNode = CInt(mEntryNode)
        End Get
        Set(ByVal Value As Integer)
            mEntryNode = Value
        End Set
    End Property
    ''' <summary>
    ''' The backing field mvarclosingReason is declared in the Declaration region further down.
    ''' </summary>
    Public Property closingReason() As Integer
        Get
            closingReason = mvarclosingReason
        End Get
        Set(ByVal Value As Integer)
            mvarclosingReason = Value
        End Set
    End Property
    Private mAuthoNode As Integer
    Public Property AuthoNode() As Integer
        Get
            ' Same pattern as EntryNode: CInt leaves the stored Integer unchanged.
            AuthoNode = CInt(mAuthoNode)
        End Get
        Set(ByVal Value As Integer)
            mAuthoNode = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the AuthoDateTime field, this one keeps whatever is assigned, strings and DBNull
    ''' included, with no conversion.
    ''' </summary>
    Private mOpeningTime As Object
    Public Property OpeningTime() As Object
        Get
            OpeningTime = mOpeningTime
        End Get
        Set(ByVal Value As Object)
            mOpeningTime = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored as a Date but exposed as Object. An unset value reads back as the default Date,
    ''' Date.MinValue, never as Nothing.
    ''' </summary>
    Private mAuthoDateTime As Date
    ''' <summary>
    ''' The value is stored as a Date through CDate. Nothing becomes the default Date, while DBNull
    ''' or a string that cannot be read as a date throws InvalidCastException. The getter therefore
    ''' always returns a boxed Date, never Nothing or DBNull.
    ''' </summary>
    Public Property AuthoDateTime() As Object
        Get
            AuthoDateTime = mAuthoDateTime
        End Get
        Set(ByVal Value As Object)
            mAuthoDateTime = CDate(Value)
        End Set
    End Property
    ''' <summary>
    ''' IsAcOpenedFromPigmy, IsAcOpenedFromBGIssue and IsAcOpenedFromCapitalNotes are independent
    ''' Booleans. No setter clears the others, so more than one can be true at the same time.
    ''' </summary>
    Public Property IsAcOpenedFromPigmy() As Boolean
        Get
            IsAcOpenedFromPigmy = mvarIsAcOpenedFromPigmy
        End Get
        Set(ByVal Value As Boolean)
            mvarIsAcOpenedFromPigmy = Value
        End Set
    End Property
    Public Property IsAcOpenedFromBGIssue() As Boolean
        Get
            IsAcOpenedFromBGIssue = mvarIsAcOpenedFromBGIssue
        End Get
        Set(ByVal Value As Boolean)
            mvarIsAcOpenedFromBGIssue = Value
        End Set
    End Property

    Private mvarIMFCode As Integer
    Private mvarIsAcOpenedFromCapitalNotes As Boolean

    Public Property IsAcOpenedFromCapitalNotes() As Boolean
        Get
            IsAcOpenedFromCapitalNotes = mvarIsAcOpenedFromCapitalNotes
        End Get
        Set(ByVal Value As Boolean)
            mvarIsAcOpenedFromCapitalNotes = Value
        End Set
    End Property

    Private mvarSocietyMember As Short
    ''' <summary>
    ''' Society account number is a Long, so it stays exact up to 9,223,372,036,854,775,807. That is
    ''' a wider exact range than the Double used for AcNo.
    ''' </summary>
    Private mvarSocietyAcNo As Long
    Private mvarIsForPartWith As Boolean
    Private mvarNRBCode As Integer
    Private mvarIsMOF As Short

    ''' <summary>
    ''' IsMOF and IsACSSMOF have separate backing fields, so setting one leaves the other unchanged.
    ''' </summary>
    Public Property IsMOF() As Short
        Get
            IsMOF = mvarIsMOF
        End Get
        Set(ByVal Value As Short)
            mvarIsMOF = Value
        End Set
    End Property

    Private mvarIsMultiCurrency As Short

    Private mvarBalanceVisibleLevel As String
    ''' <summary>
    ''' A Byte holds only 0 to 255, so a larger or negative value cannot be stored in this field.
    ''' </summary>
    Private mvarSignAtAccount As Byte
    Public sRejectReason As String

    Private mvarCheckRenewals As Boolean
    ''' <summary>
    ''' LoanOverDue uses LoanDetails.InstalmentAmount, not this field, so changing InstAmt does not
    ''' affect the overdue figure.
    ''' </summary>
    Private mvarInstAmt As Decimal


    Private mvarIsAcssMof As Short
    Private mvarBalanceHideForOtherBranch As Short

    ''' <summary>
    ''' Capital amount and bank share are Decimals, each stored independently. Nothing here checks
    ''' that one is within the other.
    ''' </summary>
    Private mvarCapitalAmount As Decimal
    Private mvarBankShare As Decimal

    Private blnAcMultiPassProcStarted As Boolean
    Private mDirectAcOpen As Boolean
    ''' <summary>
    ''' Plain Boolean pass-through. Setting it changes no other field.
    ''' </summary>
    Public Property DirectAcOpen() As Boolean
        Get
            DirectAcOpen = mDirectAcOpen
        End Get
        Set(ByVal Value As Boolean)
            mDirectAcOpen = Value
        End Set
    End Property
    Public blnFromCorrectinAutho As Boolean

    ''' <summary>
    ''' Stores the branch as given. ClosingBranch is a separate field and is not updated with it.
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
    ''' The setter stores the Double as given. A fractional value such as 1234.5 is kept, because
    ''' nothing here rounds it.
    ''' </summary>
    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Short type code. Any value from -32,768 to 32,767 is stored without a lookup.
    ''' </summary>
    Public Property AcType() As Short
        Get
            AcType = mvarAcType
        End Get
        Set(ByVal Value As Short)
            mvarAcType = Value
        End Set
    End Property

    Public Property BaseType() As Short
        Get
            BaseType = mvarBaseType
        End Get
        Set(ByVal Value As Short)
            mvarBaseType = Value
        End Set
    End Property

    Public Property CustomerNumber() As Integer
        Get
            CustomerNumber = mvarCustomerNumber
        End Get
        Set(ByVal Value As Integer)
            mvarCustomerNumber = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    ''' <summary>
    ''' A string assigned here stays a string. If later code reads it as a Date, the conversion
    ''' happens then, under the current culture.
    ''' </summary>
    Public Property OpeningDate() As Object
        Get
            OpeningDate = mvarOpeningDate
        End Get
        Set(ByVal Value As Object)
            mvarOpeningDate = Value
        End Set
    End Property

    Public Property Ledger() As Short
        Get
            Ledger = mvarLedger
        End Get
        Set(ByVal Value As Short)
            mvarLedger = Value
        End Set
    End Property

    ''' <summary>
    ''' Accepts any enum value without checking the change from the current status. OldStatus is not
    ''' updated when Status changes.
    ''' </summary>
    Public Property Status() As EnumClass.AccountStatusEnum
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As EnumClass.AccountStatusEnum)
            mvarStatus = Value
        End Set
    End Property

    Public Property OperationMode() As Short
        Get
            OperationMode = mvarOperationMode
        End Get
        Set(ByVal Value As Short)
            mvarOperationMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Decimal keeps the opening balance exact to the cent. The setter allows negative amounts.
    ''' </summary>
    Public Property OpeningBalance() As Decimal
        Get
            OpeningBalance = mvarOpeningBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarOpeningBalance = Value
        End Set
    End Property

    Public Property StatementFrequency() As bAccountType.eStmtFreq
        Get
            StatementFrequency = mvarStatementFrequency
        End Get
        Set(ByVal Value As bAccountType.eStmtFreq)
            mvarStatementFrequency = Value
        End Set
    End Property

    Public Property StatementDate() As Object
        Get
            StatementDate = mvarStatementDate
        End Get
        Set(ByVal Value As Object)
            mvarStatementDate = Value
        End Set
    End Property

    Public Property NextStmtDate() As Object
        Get
            NextStmtDate = mvarNextStmtDate
        End Get
        Set(ByVal Value As Object)
            mvarNextStmtDate = Value
        End Set
    End Property

    ''' <summary>
    ''' The property name differs from its field, mvarOperator. Both refer to the same Integer.
    ''' </summary>
    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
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
    ''' The Short flag is kept as given. Setting it does not touch Supervisor or AuthoDateTime.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property ClosingDate() As Object
        Get
            ClosingDate = mvarClosingDate
        End Get
        Set(ByVal Value As Object)
            mvarClosingDate = Value
        End Set
    End Property

    Public Property StatementInd() As bAccountType.eStmtFormat
        Get
            StatementInd = mvarStatementInd
        End Get
        Set(ByVal Value As bAccountType.eStmtFormat)
            mvarStatementInd = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain Short flag. InActiveDate, InActiveUptoDate and ReActiveDate are not set or checked
    ''' when it changes.
    ''' </summary>
    Public Property IsInActive() As Short
        Get
            IsInActive = mvarIsInActive
        End Get
        Set(ByVal Value As Short)
            mvarIsInActive = Value
        End Set
    End Property

    Public Property InActiveDate() As Object
        Get
            InActiveDate = mvarInActiveDate
        End Get
        Set(ByVal Value As Object)
            mvarInActiveDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Object-typed like the other dates, so the upto date and the reactivation date can hold
    ''' DBNull or text. Nothing orders them against InActiveDate.
    ''' </summary>
    Public Property InActiveUptoDate() As Object
        Get
            InActiveUptoDate = mvarInActiveUptoDate
        End Get
        Set(ByVal Value As Object)
            mvarInActiveUptoDate = Value
        End Set
    End Property

    Public Property AutoReActive() As Short
        Get
            AutoReActive = mvarAutoReActive
        End Get
        Set(ByVal Value As Short)
            mvarAutoReActive = Value
        End Set
    End Property

    Public Property ReActiveDate() As Object
        Get
            ReActiveDate = mvarReActiveDate
        End Get
        Set(ByVal Value As Object)
            mvarReActiveDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Each step property from here through AgClgIntProcess is a plain Short pass-through. A caller
    ''' may set them in any order, and none of them updates CurrentProcess, LastProcess or
    ''' ProcessOver.
    ''' </summary>
    Public Property GeneralDetProccess() As Short
        Get
            GeneralDetProccess = mvarGeneralDetProccess
        End Get
        Set(ByVal Value As Short)
            mvarGeneralDetProccess = Value
        End Set
    End Property

    Public Property JointProcess() As Short
        Get
            JointProcess = mvarJointProcess
        End Get
        Set(ByVal Value As Short)
            mvarJointProcess = Value
        End Set
    End Property

    Public Property NomineesProcess() As Short
        Get
            NomineesProcess = mvarNomineesProcess
        End Get
        Set(ByVal Value As Short)
            mvarNomineesProcess = Value
        End Set
    End Property

    Public Property SignatoriesProcess() As Short
        Get
            SignatoriesProcess = mvarSignatoriesProcess
        End Get
        Set(ByVal Value As Short)
            mvarSignatoriesProcess = Value
        End Set
    End Property

    Public Property RemarksProcess() As Short
        Get
            RemarksProcess = mvarRemarksProcess
        End Get
        Set(ByVal Value As Short)
            mvarRemarksProcess = Value
        End Set
    End Property

    Public Property PowerofAttProcess() As Short
        Get
            PowerofAttProcess = mvarPowerofAttProcess
        End Get
        Set(ByVal Value As Short)
            mvarPowerofAttProcess = Value
        End Set
    End Property

    Public Property StatCodesProcess() As Short
        Get
            StatCodesProcess = mvarStatCodesProcess
        End Get
        Set(ByVal Value As Short)
            mvarStatCodesProcess = Value
        End Set
    End Property

    Public Property LimitSecProcess() As Short
        Get
            LimitSecProcess = mvarLimitSecProcess
        End Get
        Set(ByVal Value As Short)
            mvarLimitSecProcess = Value
        End Set
    End Property

    Public Property SuretyProcess() As Short
        Get
            SuretyProcess = mvarSuretyProcess
        End Get
        Set(ByVal Value As Short)
            mvarSuretyProcess = Value
        End Set
    End Property

    Public Property LoanDetailsProcess() As Short
        Get
            LoanDetailsProcess = mvarLoanDetailsProcess
        End Get
        Set(ByVal Value As Short)
            mvarLoanDetailsProcess = Value
        End Set
    End Property

    Public Property DisbProcess() As Short
        Get
            DisbProcess = mvarDisbProcess
        End Get
        Set(ByVal Value As Short)
            mvarDisbProcess = Value
        End Set
    End Property

    Public Property RepaySchProcess() As Short
        Get
            RepaySchProcess = mvarRepaySchProcess
        End Get
        Set(ByVal Value As Short)
            mvarRepaySchProcess = Value
        End Set
    End Property

    Public Property TDLinkProcess() As Short
        Get
            TDLinkProcess = mvarTDLinkProcess
        End Get
        Set(ByVal Value As Short)
            mvarTDLinkProcess = Value
        End Set
    End Property

    Public Property ChargesProcess() As Short
        Get
            ChargesProcess = mvarChargesProcess
        End Get
        Set(ByVal Value As Short)
            mvarChargesProcess = Value
        End Set
    End Property

    Public Property DrIntProcess() As Short
        Get
            DrIntProcess = mvarDrIntProcess
        End Get
        Set(ByVal Value As Short)
            mvarDrIntProcess = Value
        End Set
    End Property

    Public Property CrIntProcess() As Short
        Get
            CrIntProcess = mvarCrIntProcess
        End Get
        Set(ByVal Value As Short)
            mvarCrIntProcess = Value
        End Set
    End Property

    Public Property PenalIntProcess() As Short
        Get
            PenalIntProcess = mvarPenalIntProcess
        End Get
        Set(ByVal Value As Short)
            mvarPenalIntProcess = Value
        End Set
    End Property

    Public Property PenalIntCalcProcess() As Short
        Get
            PenalIntCalcProcess = mvarPenalIntCalcProcess
        End Get
        Set(ByVal Value As Short)
            mvarPenalIntCalcProcess = Value
        End Set
    End Property

    Public Property AgClgIntProcess() As Short
        Get
            AgClgIntProcess = mvarAgClgIntProcess
        End Get
        Set(ByVal Value As Short)
            mvarAgClgIntProcess = Value
        End Set
    End Property

    ''' <summary>
    ''' Set only through this setter. Nothing here derives it from the individual step flags.
    ''' </summary>
    Public Property ProcessOver() As Short
        Get
            ProcessOver = mvarProcessOver
        End Get
        Set(ByVal Value As Short)
            mvarProcessOver = Value
        End Set
    End Property

    ''' <summary>
    ''' There is no setter, so mvarTDAcName can be assigned only from code inside bAccounts.
    ''' </summary>
    Public ReadOnly Property TDAcName() As String
        Get
            TDAcName = mvarTDAcName
        End Get
    End Property

    ''' <summary>
    ''' Decimal closing amount, kept as given. ClosingCrDr is a separate Short, so the sign of this
    ''' amount and that field are not tied together here.
    ''' </summary>
    Public Property ClosingAmount() As Decimal
        Get
            ClosingAmount = mvarClosingAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarClosingAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Short debit/credit indicator, stored without limiting it to two values.
    ''' </summary>
    Public Property ClosingCrDr() As Short
        Get
            ClosingCrDr = mvarClosingCrDr
        End Get
        Set(ByVal Value As Short)
            mvarClosingCrDr = Value
        End Set
    End Property

    Public Property ClosingChequeNo() As Integer
        Get
            ClosingChequeNo = mvarClosingChequeNo
        End Get
        Set(ByVal Value As Integer)
            mvarClosingChequeNo = Value
        End Set
    End Property

    Public Property ClosingChequeDate() As Object
        Get
            ClosingChequeDate = mvarClosingChequeDate
        End Get
        Set(ByVal Value As Object)
            mvarClosingChequeDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Short, unlike the Integer OperatorID. An operator ID above 32,767 cannot be stored here.
    ''' </summary>
    Public Property ClosingOperator() As Short
        Get
            ClosingOperator = mvarClosingOperator
        End Get
        Set(ByVal Value As Short)
            mvarClosingOperator = Value
        End Set
    End Property

    Public Property ClosingSupervisor() As Short
        Get
            ClosingSupervisor = mvarClosingSupervisor
        End Get
        Set(ByVal Value As Short)
            mvarClosingSupervisor = Value
        End Set
    End Property

    ''' <summary>
    ''' Double, like AcNo, so fractional values are kept as given and whole numbers beyond 2^53 lose
    ''' exactness.
    ''' </summary>
    Public Property ClosingTrsfAcNo() As Double
        Get
            ClosingTrsfAcNo = mvarClosingTrsfAcNo
        End Get
        Set(ByVal Value As Double)
            mvarClosingTrsfAcNo = Value
        End Set
    End Property

    Public Property IsClosingAuthorised() As Short
        Get
            IsClosingAuthorised = mvarIsClosingAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarIsClosingAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' A Short copy of a status, separate from the enum-typed Status. Neither property writes the
    ''' other.
    ''' </summary>
    Public Property OldStatus() As Short
        Get
            OldStatus = mvarOldStatus
        End Get
        Set(ByVal Value As Short)
            mvarOldStatus = Value
        End Set
    End Property

    Public Property ClosingBranch() As Integer
        Get
            ClosingBranch = mvarClosingBranch
        End Get
        Set(ByVal Value As Integer)
            mvarClosingBranch = Value
        End Set
    End Property

    Public Property DailyTrnNo() As Integer
        Get
            DailyTrnNo = mvarDailyTrnNo
        End Get
        Set(ByVal Value As Integer)
            mvarDailyTrnNo = Value
        End Set
    End Property

    ''' <summary>
    ''' LastProcess, CurrentProcess and LastCorrectedProcess are three independent Shorts. Setting
    ''' one leaves the other two unchanged.
    ''' </summary>
    Public Property LastProcess() As Short
        Get
            LastProcess = mvarLastProcess
        End Get
        Set(ByVal Value As Short)
            mvarLastProcess = Value
        End Set
    End Property

    Public Property NotApplicableScreens() As String
        Get
            NotApplicableScreens = mvarNotApplScreens
        End Get
        Set(ByVal Value As String)
            mvarNotApplScreens = Value
        End Set
    End Property

    Public Property CurrentProcess() As Short
        Get
            CurrentProcess = mvarCurrentProcess
        End Get
        Set(ByVal Value As Short)
            mvarCurrentProcess = Value
        End Set
    End Property

    ''' <summary>
    ''' Short step value, distinct from LastCorrectionOpr, which is an Integer operator field.
    ''' </summary>
    Public Property LastCorrectedProcess() As Short
        Get
            LastCorrectedProcess = mvarLastCorrectedProcess
        End Get
        Set(ByVal Value As Short)
            mvarLastCorrectedProcess = Value
        End Set
    End Property

    Public Property GuardianNo() As Integer
        Get
            GuardianNo = mvarGuardianNo
        End Get
        Set(ByVal Value As Integer)
            mvarGuardianNo = Value
        End Set
    End Property

    Public Property GuardianName() As String
        Get
            GuardianName = mvarGuardianName
        End Get
        Set(ByVal Value As String)
            mvarGuardianName = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mvarIsAcssMof, not mvarIsMOF, despite the similar name.
    ''' </summary>
    Public Property IsACSSMOF() As Short
        Get
            IsACSSMOF = mvarIsAcssMof
        End Get
        Set(ByVal Value As Short)
            mvarIsAcssMof = Value
        End Set
    End Property

    Public Property BalanceHideForOtherBranch() As Short
        Get
            BalanceHideForOtherBranch = mvarBalanceHideForOtherBranch
        End Get
        Set(ByVal Value As Short)
            mvarBalanceHideForOtherBranch = Value
        End Set
    End Property

    Public Property CapitalAmount() As Decimal
        Get
            CapitalAmount = mvarCapitalAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCapitalAmount = Value
        End Set
    End Property

    Public Property BankShare() As Decimal
        Get
            BankShare = mvarBankShare
        End Get
        Set(ByVal Value As Decimal)
            mvarBankShare = Value
        End Set
    End Property

    Public Property IsMultiCurrency() As Short
        Get
            IsMultiCurrency = mvarIsMultiCurrency
        End Get
        Set(ByVal Value As Short)
            mvarIsMultiCurrency = Value
        End Set
    End Property

    Public Property BalanceVisibleLevel() As String
        Get
            BalanceVisibleLevel = mvarBalanceVisibleLevel
        End Get
        Set(ByVal Value As String)
            mvarBalanceVisibleLevel = Value
        End Set
    End Property

    ''' <summary>
    ''' Byte property. Assigning a value outside 0 to 255 cannot be stored in the field.
    ''' </summary>
    Public Property SignAtAccount() As Byte
        Get
            SignAtAccount = mvarSignAtAccount
        End Get
        Set(ByVal Value As Byte)
            mvarSignAtAccount = Value
        End Set
    End Property

#Region "Declaration"
    Private mvarclosingReason As Integer
    ''' <summary>
    ''' Statement mode, default contact and the IsKYC flag are Shorts, exposed by plain properties
    ''' near the end of the class.
    ''' </summary>
    Private mvarStmtMode As Short
    Private mvarDefContact As Short
    Private mvarIsKYC As Short
#End Region

#Region "Property Stubs"

    ''' <summary>
    ''' Worked out afresh on every read and never stored. Only locals are assigned, so reading it
    ''' leaves LoanDetails and AccountMaster as they were.
    ''' </summary>
    Public ReadOnly Property LoanOverDue() As Decimal
        Get
            Dim DueInst As Integer

            ' Only base type 5 is worked out. For any other base type, or when LoanDetails or
            ' AccountMaster is Nothing, the getter ends without a Return and the property yields
            ' 0.
            If BaseType = 5 Then
                If LoanDetails Is Nothing Then Exit Property
                If AccountMaster Is Nothing Then Exit Property

                ' The money locals are Decimal, so the head shifts and totals below are exact
                ' decimal arithmetic, with no binary rounding.
                Dim CrPri As Decimal
                Dim crInt As Decimal
                Dim crCh As Decimal
                Dim CrPen As Decimal
                Dim RecPri As Decimal
                Dim RecInt As Decimal
                Dim RecCh As Decimal
                Dim RecPen As Decimal
                ' Dues and recoveries are copied into locals so that the shifts below between
                ' heads change only these copies.
                With LoanDetails
                    CrPri = .DuePrinciple
                    crInt = .DueInterest
                    crCh = .DueCharges
                    CrPen = .DuePenal
                    RecPri = .RecPrinciple
                    RecInt = .RecInterest
                    RecCh = .RecCharges
                    RecPen = .RecPenal
                End With

                Dim DueAmount As Decimal = 0
                Dim LBalance As Decimal
                Dim LoanODue As Decimal
                Dim ODueInst As Integer
                Dim TotalDue As Decimal
                Dim TotalRec As Decimal


                ' Clear balance plus pending clearing. The check below treats a positive sum as
                ' nothing overdue and otherwise uses its magnitude as the ceiling on the overdue
                ' figure.
                LBalance = AccountMaster.ClearBalance + AccountMaster.PendingClg
                ' Instalment type 1 caps principal due at the loan's Principle and moves the
                ' excess into interest due. E.g. CrPri 12,000 with Principle 10,000 gives CrPri
                ' 10,000 and raises crInt by 2,000. This branch skips the zero floor and the
                ' recovery top-ups of the other branch.
                If LoanDetails.InstallmentType = 1 Then
                    DueAmount = CrPri
                    If DueAmount > LoanDetails.Principle Then
                        crInt = crInt + (DueAmount - LoanDetails.Principle)
                        DueAmount = LoanDetails.Principle
                    End If
                    ' DueAmount drops below CrPri only through the cap just applied, so this step
                    ' copies the capped figure back into CrPri.
                    If DueAmount < CrPri Then
                        CrPri = DueAmount
                    End If
                Else
                    ' A negative principal due is counted as zero, so it cannot offset interest,
                    ' charges or penal due in the totals.
                    If CrPri < 0 Then CrPri = 0
                    DueAmount = CrPri + crInt + crCh + CrPen
                    ' Principal recovered makes up any shortfall in penal first, then interest,
                    ' then charges. Changing this order changes which head stays short. E.g. CrPen
                    ' 500, RecPen 200 and RecPri 1,000 give RecPen 500 and RecPri 700. With RecPri
                    ' 100 instead, RecPen becomes 300 and RecPri 0.
                    If CrPen > RecPen And RecPri > 0 Then
                        If RecPen + RecPri > CrPen Then
                            RecPri = (RecPri + RecPen) - CrPen
                            RecPen = CrPen
                        Else
                            RecPen = RecPen + RecPri
                            RecPri = 0
                        End If
                    End If
                    ' Same top-up for interest, drawn from whatever principal recovery the penal
                    ' step left.
                    If crInt > RecInt And RecPri > 0 Then
                        If RecInt + RecPri > crInt Then
                            RecPri = (RecPri + RecInt) - crInt
                            RecInt = crInt
                        Else
                            RecInt = RecInt + RecPri
                            RecPri = 0
                        End If
                    End If
                    ' Same top-up for charges, last in line.
                    If crCh > RecCh And RecPri > 0 Then
                        If RecCh + RecPri > crCh Then
                            RecPri = (RecPri + RecCh) - crCh
                            RecCh = crCh
                        Else
                            RecCh = RecCh + RecPri
                            RecPri = 0
                        End If
                    End If
                End If

                ' For both instalment types, any recovery above its own due is moved back to
                ' principal recovered, so no head shows more recovered than due. E.g. crInt 300
                ' and RecInt 450 give RecInt 300 and add 150 to RecPri.
                If RecPen > CrPen Then      'Dec.22.99
                    RecPri = RecPri + RecPen - CrPen
                    RecPen = CrPen
                End If
                If RecInt > crInt Then      'Dec.22.99
                    RecPri = RecPri + RecInt - crInt
                    RecInt = crInt
                End If
                If RecCh > crCh Then      'Dec.22.99
                    RecPri = RecPri + RecCh - crCh
                    RecCh = crCh
                End If

                ' Lets the matured-loan step below send control back to RECHECK once. The flag is
                ' set before the jump, so the block runs at most two passes.
                Dim PendingPickedUp As Boolean = False
RECHECK:
                ' Each pass rebuilds the totals from the four due heads and the four recovered
                ' heads. That way the second pass includes any principal reset and any charges
                ' added for a matured loan. E.g. dues 4,000, 600, 100 and 300 give TotalDue 5,000,
                ' and recoveries of 1,000 then give LoanODue 4,000.
                TotalDue = CrPri + crInt + crCh + CrPen
                TotalRec = RecPri + RecInt + RecCh + RecPen

                LoanODue = TotalDue - TotalRec

                ' A negative difference, a positive balance or zero due instalments each give 0.
                ' Or evaluates all three conditions, so LoanDetails.DueInstalment is read even
                ' when an earlier condition is already true.
                If LoanODue < 0 Or LBalance > 0 Or LoanDetails.DueInstalment = 0 Then
                    LoanODue = 0
                End If
                ' Caps the overdue at the balance magnitude by resetting principal due so the
                ' totals agree with it. E.g. TotalDue 5,000, TotalRec 1,000 and LBalance -3,000:
                ' CrPri becomes 1,000 less the other dues plus 3,000, TotalDue becomes 4,000 and
                ' LoanODue 3,000.
                If LoanODue > 0 And LoanDetails.DueInstalment <> 0 Then
                    If LoanODue > Math.Abs(LBalance) Then
                        CrPri = TotalRec - crInt - crCh - CrPen + Math.Abs(LBalance)
                        TotalDue = CrPri + crInt + crCh + CrPen
                        LoanODue = Math.Abs(LBalance)
                    End If
                End If

                ' On the first pass, once due instalments reach the number of instalments, any
                ' part of the balance magnitude not yet counted as overdue is added to charges
                ' due. The totals are then worked out again. E.g. LBalance -8,000 with LoanODue
                ' 6,000 adds 2,000 to crCh, so the second pass starts with TotalDue 2,000 higher.
                If LoanDetails.DueInstalment >= LoanDetails.NumberOfInst And Not PendingPickedUp Then
                    If LoanODue < Math.Abs(LBalance) Then
                        crCh = crCh + Math.Abs(LBalance) - LoanODue
                        LoanODue = LoanODue + Math.Abs(LBalance) - LoanODue
                    End If
                    If LBalance < 0 Then
                        LoanODue = -LBalance
                    Else
                        LoanODue = 0
                    End If
                    PendingPickedUp = True
                    GoTo RECHECK
                End If
                ' Unless zeroed above, the figure returned is taken afresh from the totals. It therefore carries the
                ' principal reset by the balance cap and any charges added for a matured loan.
                If LoanODue <> 0 Then LoanODue = TotalDue - TotalRec

                ' Guards the division by InstalmentAmount below. When it is 0, ODueInst keeps its
                ' initial 0.
                If LoanDetails.InstalmentAmount <> 0 Then
                    ' InstallmentType 0 counts principal, interest and charges, leaving penal out.
                    ' Any other type, including 1, counts principal alone.
                    If LoanDetails.InstallmentType = 0 Then
                        TotalDue = CrPri + crInt + crCh
                        TotalRec = RecPri + RecInt + RecCh
                    Else
                        TotalDue = CrPri
                        TotalRec = RecPri
                    End If
                    If TotalDue >= TotalRec Then
                        ' Both branches subtract the absolute gap between due and recovered,
                        ' measured in instalments, from DueInstalment. E.g. DueInstalment 10,
                        ' TotalDue 6,000, TotalRec 4,750 and InstalmentAmount 500 give a gap of
                        ' 2.5 instalments. CInt then rounds 7.5 to 8, since halves go to the even
                        ' number.
                        ODueInst = CInt(LoanDetails.DueInstalment - (TotalDue - TotalRec) / LoanDetails.InstalmentAmount)
                    Else
                        ' Here TotalDue - TotalRec is negative, so adding it also lowers the
                        ' count. E.g. TotalDue 3,000, TotalRec 4,000, InstalmentAmount 500 and
                        ' DueInstalment 10 give 10 - 2 = 8.
                        ODueInst = CInt(LoanDetails.DueInstalment + (TotalDue - TotalRec) / LoanDetails.InstalmentAmount)
                    End If
                End If

                ' E.g. DueInstalment 10 and ODueInst 8 give DueInst 2. When InstalmentAmount is 0,
                ' ODueInst stays 0 and DueInst equals DueInstalment.
                DueInst = CInt(LoanDetails.DueInstalment) - CInt(ODueInst)

                ' Returns LoanODue as left by the zero check, the balance cap and the
                ' recomputation from the totals. The instalment counts worked out above do not
                ' change it.
                Return LoanODue
            End If

        End Get
    End Property

    ''' <summary>
    ''' Plain Boolean pass-through. No other account field is read or updated when it is set.
    ''' </summary>
    Public Property AvailForFdReceiptIssue() As Boolean
        Get
            AvailForFdReceiptIssue = mvarAvailForFDReceiptIssue
        End Get
        Set(ByVal Value As Boolean)
            mvarAvailForFDReceiptIssue = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only, so mvarSchemeNature can be assigned only from code inside bAccounts.
    ''' </summary>
    Public ReadOnly Property SchemeNature() As String
        Get
            SchemeNature = mvarSchemeNature
        End Get
    End Property

    ''' <summary>
    ''' Integer operator ID for the last correction, separate from LastCorrectedProcess, which holds
    ''' a step value.
    ''' </summary>
    Public Property LastCorrectionOpr() As Integer
        Get
            LastCorrectionOpr = mvarLastCorrectionOpr
        End Get
        Set(ByVal Value As Integer)
            mvarLastCorrectionOpr = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain Boolean pass-through. Setting it does not change CurrentProcess or any step flag.
    ''' </summary>
    Public Property ResumeAcOpening() As Boolean
        Get
            ResumeAcOpening = mvarResumeAcOpening
        End Get
        Set(ByVal Value As Boolean)
            mvarResumeAcOpening = Value
        End Set
    End Property

    ''' <summary>
    ''' Another opening-step Short, stored as given like the step flags above.
    ''' </summary>
    Public Property DailyDepositProcess() As Short
        Get
            DailyDepositProcess = mvarDailyDepositProcess
        End Get
        Set(ByVal Value As Short)
            mvarDailyDepositProcess = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only, so mvarCustomerBaseType can be assigned only from code inside bAccounts.
    ''' </summary>
    Public ReadOnly Property CustomerBaseType() As EnumClass.CustomerTypesEnum
        Get
            CustomerBaseType = mvarCustomerBaseType
        End Get
    End Property

    ''' <summary>
    ''' Short flag kept as given. BalanceHideForOtherBranch and BalanceVisibleLevel are separate
    ''' fields and do not change with it.
    ''' </summary>
    Public Property AllowAccessFromOtherBranch() As Short
        Get
            AllowAccessFromOtherBranch = mvarAllowAccessFromOtherBranch
        End Get
        Set(ByVal Value As Short)
            mvarAllowAccessFromOtherBranch = Value
        End Set
    End Property

    ''' <summary>
    ''' Currency code is a free string. The setter stores any text, empty included, without a
    ''' lookup.
    ''' </summary>
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property

    Public Property IsForexAppl() As Short
        Get
            IsForexAppl = mvarIsForexAppl
        End Get
        Set(ByVal Value As Short)
            mvarIsForexAppl = Value
        End Set
    End Property

    Public Property EefcaCurr() As String
        Get
            EefcaCurr = mvarEefcaCurr
        End Get
        Set(ByVal Value As String)
            mvarEefcaCurr = Value
        End Set
    End Property

    Public Property EefcaPer() As Decimal
        Get
            EefcaPer = mvarEefcaPer
        End Get
        Set(ByVal Value As Decimal)
            mvarEefcaPer = Value
        End Set
    End Property

    ''' <summary>
    ''' NetBankingAllow and NetBankingTransAllow are independent Shorts. Setting the transaction
    ''' flag does not require or change the access flag.
    ''' </summary>
    Public Property NetBankingAllow() As Short
        Get
            NetBankingAllow = mvarNetBankingAllow
        End Get
        Set(ByVal Value As Short)
            mvarNetBankingAllow = Value
        End Set
    End Property

    Public Property NetBankingTransAllow() As Short
        Get
            NetBankingTransAllow = mvarNetBankingTransAllow
        End Get
        Set(ByVal Value As Short)
            mvarNetBankingTransAllow = Value
        End Set
    End Property

    ''' <summary>
    ''' Short flag stored without limiting it to 0 and 1.
    ''' </summary>
    Public Property CombinedLimitFlag() As Short
        Get
            CombinedLimitFlag = mvarCombinedLimitFlag
        End Get
        Set(ByVal Value As Short)
            mvarCombinedLimitFlag = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept as a String, so leading zeros and non-digit characters survive, unlike the Double AcNo.
    ''' </summary>
    Public Property AcnoCardNo() As String
        Get
            AcnoCardNo = mvarAcnoCardNo
        End Get
        Set(ByVal Value As String)
            mvarAcnoCardNo = Value
        End Set
    End Property

    Public Property IMFCode() As Integer
        Get
            IMFCode = mvarIMFCode
        End Get
        Set(ByVal Value As Integer)
            mvarIMFCode = Value
        End Set
    End Property

    Public Property SocietyMember() As Short
        Get
            SocietyMember = mvarSocietyMember
        End Get
        Set(ByVal Value As Short)
            mvarSocietyMember = Value
        End Set
    End Property

    ''' <summary>
    ''' Long pass-through. Assigning a Double with a fraction rounds it to a whole number through
    ''' implicit conversion.
    ''' </summary>
    Public Property SocietyAcNo() As Long
        Get
            SocietyAcNo = mvarSocietyAcNo
        End Get
        Set(ByVal Value As Long)
            mvarSocietyAcNo = Value
        End Set
    End Property

    Public Property IsForPartWith() As Boolean
        Get
            IsForPartWith = mvarIsForPartWith
        End Get
        Set(ByVal Value As Boolean)
            mvarIsForPartWith = Value
        End Set
    End Property

    Public Property NRBCode() As Integer
        Get
            NRBCode = mvarNRBCode
        End Get
        Set(ByVal Value As Integer)
            mvarNRBCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean pass-through. Setting it runs no renewal check here.
    ''' </summary>
    Public Property CheckRenewals() As Boolean
        Get
            CheckRenewals = mvarCheckRenewals
        End Get
        Set(ByVal Value As Boolean)
            mvarCheckRenewals = Value
        End Set
    End Property

    ''' <summary>
    ''' Decimal instalment amount kept as given. LoanOverDue does not read it.
    ''' </summary>
    Public Property InstAmt() As Decimal
        Get
            InstAmt = mvarInstAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarInstAmt = Value
        End Set
    End Property

    ''' <summary>
    ''' StmtMode, DefContact and IsKYC are Short pass-throughs, backed by the fields in the
    ''' Declaration region.
    ''' </summary>
    Public Property StmtMode() As Short
        Get
            StmtMode = mvarStmtMode
        End Get
        Set(ByVal Value As Short)
            mvarStmtMode = Value
        End Set
    End Property

    Public Property DefContact() As Short
        Get
            DefContact = mvarDefContact
        End Get
        Set(ByVal Value As Short)
            mvarDefContact = Value
        End Set
    End Property

    Public Property IsKYC() As Short
        Get
            IsKYC = mvarIsKYC
        End Get
        Set(ByVal Value As Short)
            mvarIsKYC = Value
        End Set
    End Property

#End Region

End Class
