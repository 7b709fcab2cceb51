' Stores the inputs and working state for a charge-processing object derived from BusinessCommon.
' It holds ranges of account numbers, branches, account types and charge numbers, several dates
' typed as Object, Boolean switches, and DataTable fields. Each value is exposed through a plain
' get/set property or a public field that stores exactly what it is given, with no validation or
' conversion. Ranges and dates must therefore be consistent when assigned. Indexed Column
' properties pass a Short index straight through to per-column storage, and four events are
' declared for subscribers.
#Region "Imports"

Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Microsoft.VisualBasic.Compatibility
Imports iCBSComponent.CBSType
Imports Solroza.Banking.CBS.CBSCommon
Imports Solroza.Banking.CBS.Enums
Imports iCBSComponent.AccountsPosting
Imports Solroza.Banking.CBS.CBSComponent


#End Region

Partial Public Class bChargeCalcARS
    Inherits BusinessCommon
    'Variable Used

#Region "Declarations"
    ''' <summary>
    ''' Fixed, fully qualified class name kept as a private constant, so it cannot be changed at run
    ''' time.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChargeCalcARS"
    ''' <summary>
    ''' The three dates are typed Object, so Nothing, a DateTime or a string are all accepted; with
    ''' Option Strict Off, any conversion happens implicitly wherever the value is later read.
    ''' </summary>
    Private mvarStartDate As Object
    Private mvarEndDate As Object
    Private mvarApplyDate As Object
    ''' <summary>
    ''' Account numbers are held as Double, so values beyond the Integer range fit, but whole
    ''' numbers above 2^53 can no longer be told apart exactly.
    ''' </summary>
    Private mvarStartAcNo As Double
    Private mvarEndAcno As Double
    Private mvarStartBranch As Integer
    Private mvarEndBranch As Integer
    Private mvarStartAcType As Integer
    Private mvarEndAcType As Integer
    Private mvarStartChargeNo As Integer
    Private mvarEndChargeNo As Integer
    Private mvarAcType As Integer
    ''' <summary>
    ''' Byte limits this flag to 0 through 255; with Option Strict Off, assigning a larger number
    ''' through IsCalForPeriodical throws an OverflowException at the implicit conversion.
    ''' </summary>
    Private mvarIsPeriodical As Byte
    Private rsFinalOutPut As System.Data.DataTable
    Private rsPendingChg As System.Data.DataTable
    Private mvarPartyEffect As Boolean
    Private mvarOperator As Short
    Private mvarSupervisor As Short
    Private mvarNodeID As Short
    Private mvarValueDate As Object
    ''' <summary>
    ''' Three fixed day counts, declared alongside the other settings.
    ''' </summary>
    Private Const vcMtlyDiffDays As Short = 15
    Private Const vcQtlyDiffDays As Short = 60
    Private Const vcHylyDiffDays As Short = 150
    ''' <summary>
    ''' Public field with no property wrapper, so callers read and write it directly; it starts as
    ''' Nothing, not an empty string.
    ''' </summary>
    Public ErrorStr As String


    Private mvarAcName As String
    Private mvarOpDt As Object

    Private mvarBrGrade As Short


    ''' <summary>
    ''' Backing field for ApplyAmtType; until it is set, it holds the enum value whose underlying
    ''' number is zero.
    ''' </summary>
    Private mvarApplyAmtType As Solroza.Banking.CBS.Enums.EnumClass.ChgApplyAmtTypeEnum

    ''' <summary>
    ''' Public Decimal accumulator; it starts at 0 and nothing here resets it between uses of the
    ''' same instance.
    ''' </summary>
    Public mvarAcCloseTotalChg As Decimal
    Private mvarChgForAcNo As Decimal
    ''' <summary>
    ''' Codes 1 through 13 are each used exactly once across these constants, so every code is
    ''' distinct and can be compared with a single Short.
    ''' </summary>
    Private Const vcAcClosing As Short = 1
    Private Const vcChqBookIssue As Short = 6
    Private Const vcStopPay As Short = 2
    Private Const vcStatPrint As Short = 7
    Private Const vcClearRet As Short = 5    ''Clearing Charges
    Private Const vcDDIssue As Short = 3
    Private Const vcBCIssue As Short = 8
    Private Const vcOCC As Short = 4
    Private Const vcOBC As Short = 9
    Private Const vcFolio As Short = 10
    Private Const vcPPFAgent As Short = 11
    Private Const vcBrokerage As Short = 12
    Private Const vcGOVTBond As Short = 13

    ''' <summary>
    ''' Integer counter that defaults to 0 for each new instance.
    ''' </summary>
    Private vlngPendingAuto As Integer
    ''' <summary>
    ''' Kept as a string so the leading zeros survive; compared as text, "001" does not equal "1".
    ''' </summary>
    Private Const vcDefMstSubPatNo As String = "001"
#End Region

#Region "Events Raised"
    ''' <summary>
    ''' Handlers attach through AddHandler or a WithEvents variable; the delegate types come from
    ''' the imported namespaces.
    ''' </summary>
    Public Event InfoMsg As InfoMsgEventHandler
    Public Event PrintData As PrintDataEventHandler
    Public Event PrintNewChgType As PrintNewChgTypeEventHandler
    Public Event ErrorProcess As ErrorProcessEventHandler

#End Region

#Region "Attributes"

    Private mTotalMsg As String
    Private mStrTmptable As String
    Private mvarPattern As String
    Private mvarSubPattern As String
    Private mvarForDayBegin As Boolean
    Private mvarCheckBalance As Boolean
    Private mvarSingleVoucher As Boolean
    Private mvarChgFreq As Integer
    Private mvarUpToBalance As Integer
    Private mVarCheckTrnExists As Boolean
    Private mvarPerMonthCharges As Boolean
    Private mvarFolioPerEntry As Boolean
    Private mvarCheckOnlyWithBal As Boolean
    Private mvarCalcInoperativeAc As Boolean
    ''' <summary>
    ''' Decimal amount, held separately from the Integer UpToBalance; setting one property never
    ''' changes the other.
    ''' </summary>
    Private mvarUpToBalanceAmt As Decimal
    Private mvarForLimitExpire As Boolean
    ''' <summary>
    ''' The public fields in this group bypass properties entirely, so any caller holding the
    ''' instance can change them at any time.
    ''' </summary>
    Public blnChargesAtDayEndTime As Boolean
    'Chrage apply in boolean
    Public blnSinglePartyVch As Boolean
    Public DoNotCalcForStaff As Boolean
    Public blnStaxApplicable As Boolean
    Public mvarStaxType As Short
    Public mvarStaxPattern As Short
    ''' <summary>
    ''' Unassigned DateTime fields hold DateTime.MinValue rather than Nothing, so an unset date
    ''' cannot be told apart from that value.
    ''' </summary>
    Public mvarWorkingDate As DateTime
    Public mMinBalWithAvgBal As Boolean
    Public mIsYearlyFolioCheck As Boolean
    Public mFinYearStDate As DateTime


#End Region

    ''' <summary>
    ''' These helper objects and tables are Nothing until assigned, so any member that dereferences
    ''' them before they are assigned throws a NullReferenceException.
    ''' </summary>
    Private BankParamters As bBankParameters
    Private BranchMaster As bBranchMaster
    Private rsPatNoMain As System.Data.DataTable
    Private rsCalSlabsMain As System.Data.DataTable
    ''' <summary>
    ''' The two pattern values are strings, so comparisons against codes such as vcDefMstSubPatNo
    ''' are textual.
    ''' </summary>
    Private pSubPatNoMain As String
    Private vnPatnoMain As String
    Private rsCalRulesMain As System.Data.DataTable

#Region "Properties"
    ''' <summary>
    ''' The getter returns the stored Object unchanged; no check ensures it is a date.
    ''' </summary>
    Public Property ValueDate() As Object
        Get
            Return mvarValueDate
        End Get
        Set(ByVal value As Object)
            mvarValueDate = value
        End Set
    End Property

    Public Property ApplyAmtType() As Solroza.Banking.CBS.Enums.EnumClass.ChgApplyAmtTypeEnum
        Get
            Return mvarApplyAmtType
        End Get
        Set(ByVal value As Solroza.Banking.CBS.Enums.EnumClass.ChgApplyAmtTypeEnum)
            mvarApplyAmtType = value
        End Set
    End Property

    Public Property PartyEffect() As Boolean
        Get
            Return mvarPartyEffect
        End Get
        Set(ByVal value As Boolean)
            mvarPartyEffect = value
        End Set
    End Property

    ''' <summary>
    ''' Startdate and EndDate are independent, and nothing here enforces that the start precedes the
    ''' end.
    ''' </summary>
    Public Property Startdate() As Object
        Get
            Return mvarStartDate
        End Get
        Set(ByVal value As Object)
            mvarStartDate = value
        End Set
    End Property

    Public Property EndDate() As Object
        Get
            Return mvarEndDate
        End Get
        Set(ByVal value As Object)
            mvarEndDate = value
        End Set
    End Property

    ''' <summary>
    ''' The start and end account numbers are set separately; a start larger than the end is stored
    ''' without complaint.
    ''' </summary>
    Public Property StartAcNo() As Double
        Get
            Return mvarStartAcNo
        End Get
        Set(ByVal value As Double)
            mvarStartAcNo = value
        End Set
    End Property

    Public Property ApplyDate() As Object
        Get
            Return mvarApplyDate
        End Get
        Set(ByVal value As Object)
            mvarApplyDate = value
        End Set
    End Property

    Public Property EndAcno() As Double
        Get
            Return mvarEndAcno
        End Get
        Set(ByVal value As Double)
            mvarEndAcno = value
        End Set
    End Property

    ''' <summary>
    ''' The branch, account type and charge number ranges follow the same rule: each bound is stored
    ''' as given, with no ordering check between them.
    ''' </summary>
    Public Property StartBranch() As Integer
        Get
            Return mvarStartBranch
        End Get
        Set(ByVal value As Integer)
            mvarStartBranch = value
        End Set
    End Property

    Public Property EndBranch() As Integer
        Get
            Return mvarEndBranch
        End Get
        Set(ByVal value As Integer)
            mvarEndBranch = value
        End Set
    End Property

    Public Property StartAcType() As Integer
        Get
            Return mvarStartAcType
        End Get
        Set(ByVal value As Integer)
            mvarStartAcType = value
        End Set
    End Property

    Public Property EndAcType() As Integer
        Get
            Return mvarEndAcType
        End Get
        Set(ByVal value As Integer)
            mvarEndAcType = value
        End Set
    End Property

    Public Property StartChargeNo() As Integer
        Get
            Return mvarStartChargeNo
        End Get
        Set(ByVal value As Integer)
            mvarStartChargeNo = value
        End Set
    End Property

    Public Property EndChargeNo() As Integer
        Get
            Return mvarEndChargeNo
        End Get
        Set(ByVal value As Integer)
            mvarEndChargeNo = value
        End Set
    End Property

    ''' <summary>
    ''' The property name differs from its backing field mvarIsPeriodical; it exposes the Byte value
    ''' directly.
    ''' </summary>
    Public Property IsCalForPeriodical() As Byte
        Get
            Return mvarIsPeriodical
        End Get
        Set(ByVal value As Byte)
            mvarIsPeriodical = value
        End Set
    End Property

    ''' <summary>
    ''' Backs mvarOperator; a property cannot be named Operator without brackets because that is a
    ''' Visual Basic keyword.
    ''' </summary>
    Public Property Operator1() As Short
        Get
            Return mvarOperator
        End Get
        Set(ByVal value As Short)
            mvarOperator = value
        End Set
    End Property

    Public Property Supervisor() As Short
        Get
            Return mvarSupervisor
        End Get
        Set(ByVal value As Short)
            mvarSupervisor = value
        End Set
    End Property

    Public Property NodeID() As Short
        Get
            Return mvarNodeID
        End Get
        Set(ByVal value As Short)
            mvarNodeID = value
        End Set
    End Property

    ''' <summary>
    ''' Because this is the Default property, callers can write obj(3) instead of obj.Column1(3);
    ''' the Short index is passed through unchanged to the storage for column 1.
    ''' </summary>
    Default Public Property Column1(ByVal i As Short) As Integer
        Get
            Return mCol1(i)
        End Get
        Set(ByVal value As Integer)
            mCol1(i) = value
        End Set
    End Property

    ''' <summary>
    ''' Column3 through Column6 return Double rather than the Integer used by Column1, and each one
    ''' indexes its own storage by the same Short argument.
    ''' </summary>
    Public Property Column3(ByVal i As Short) As Double
        Get
            Return mcol3(i)
        End Get
        Set(ByVal Value As Double)
            mcol3(i) = Value
        End Set
    End Property

    Public Property Column4(ByVal i As Short) As Double
        Get
            Return mCol4(i)
        End Get
        Set(ByVal Value As Double)
            mCol4(i) = Value
        End Set
    End Property

    Public Property Column5(ByVal i As Short) As Double
        Get
            Return mCol5(i)
        End Get
        Set(ByVal Value As Double)
            mCol5(i) = Value
        End Set
    End Property

    Public Property Column6(ByVal i As Short) As Double
        Get
            Return mcol6(i)
        End Get
        Set(ByVal Value As Double)
            mcol6(i) = Value
        End Set
    End Property

    ''' <summary>
    ''' Pattern and SubPattern are plain strings that start as Nothing until set.
    ''' </summary>
    Public Property Pattern() As String
        Get
            Return mvarPattern
        End Get
        Set(ByVal value As String)
            mvarPattern = value
        End Set
    End Property

    Public Property SubPattern() As String
        Get
            Return mvarSubPattern
        End Get
        Set(ByVal value As String)
            mvarSubPattern = value
        End Set
    End Property

    Public Property ForDayBegin() As Boolean
        Get
            Return mvarForDayBegin
        End Get
        Set(ByVal value As Boolean)
            mvarForDayBegin = value
        End Set
    End Property

    Public Property CheckBalance() As Boolean
        Get
            Return mvarCheckBalance
        End Get
        Set(ByVal value As Boolean)
            mvarCheckBalance = value
        End Set
    End Property

    Public Property SingleVoucher() As Boolean
        Get
            Return mvarSingleVoucher
        End Get
        Set(ByVal value As Boolean)
            mvarSingleVoucher = value
        End Set
    End Property

    Public Property ChgFreq() As Integer
        Get
            Return mvarChgFreq
        End Get
        Set(ByVal value As Integer)
            mvarChgFreq = value
        End Set
    End Property

    ''' <summary>
    ''' Integer companion to UpToBalanceAmt, stored separately, so callers must keep the two in step
    ''' themselves.
    ''' </summary>
    Public Property UpToBalance() As Integer
        Get
            Return mvarUpToBalance
        End Get
        Set(ByVal value As Integer)
            mvarUpToBalance = value
        End Set
    End Property

    Public Property CheckTrnExists() As Boolean
        Get
            Return mVarCheckTrnExists
        End Get
        Set(ByVal value As Boolean)
            mVarCheckTrnExists = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal avoids binary rounding for currency amounts: 0.1 plus 0.2 gives exactly 0.3.
    ''' </summary>
    Public Property UpToBalanceAmt() As Decimal
        Get
            Return mvarUpToBalanceAmt
        End Get
        Set(ByVal value As Decimal)
            mvarUpToBalanceAmt = value
        End Set
    End Property

    Public Property PerMonthCharges() As Boolean
        Get
            Return mvarPerMonthCharges
        End Get
        Set(ByVal value As Boolean)
            mvarPerMonthCharges = value
        End Set
    End Property

    Public Property FolioPerEntry() As Boolean
        Get
            Return mvarFolioPerEntry
        End Get
        Set(ByVal value As Boolean)
            mvarFolioPerEntry = value
        End Set
    End Property

    Public Property CheckOnlyWithBal() As Boolean
        Get
            Return mvarCheckOnlyWithBal
        End Get
        Set(ByVal value As Boolean)
            mvarCheckOnlyWithBal = value
        End Set
    End Property

    ''' <summary>
    ''' The property name CalculateInOpAc maps to the field mvarCalcInoperativeAc; searches by name
    ''' must use both spellings.
    ''' </summary>
    Public Property CalculateInOpAc() As Boolean
        Get
            Return mvarCalcInoperativeAc
        End Get
        Set(ByVal value As Boolean)
            mvarCalcInoperativeAc = value
        End Set
    End Property

    ''' <summary>
    ''' Like the other Boolean switches, this defaults to False until a caller sets it.
    ''' </summary>
    Public Property ForLimitExpire() As Boolean
        Get
            Return mvarForLimitExpire
        End Get
        Set(ByVal value As Boolean)
            mvarForLimitExpire = value
        End Set
    End Property
#End Region

End Class
