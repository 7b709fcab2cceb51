' Holds the settings and working state for a charge calculation run. Callers set these values
' before a run: the account, branch, account-type and charge-number ranges, a date window, posting
' flags and indexed column values. Every property is a plain pass-through to a private backing
' field with no validation, so a range whose start exceeds its end, or a date left as Nothing, is
' kept as given. Several settings are public fields that callers can write directly without a
' property. The four declared events notify any attached handlers when raised and do nothing when
' no handler is attached.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports iCBSData.DBHelper

Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System
Imports Solroza.Banking.CBS.Data.ModuleUtility
Imports Solroza.Banking.CBS.Data.DBHelper

Partial Public Class bChargeCalc
    Inherits BusinessCommon

#Region "Class level / Member Variables"

    ''' <summary>
    ''' These dates are typed Object, so they accept Nothing, a Date or a string. With Option Strict
    ''' Off, any comparison or arithmetic on them is resolved by conversion at runtime, and a value
    ''' that cannot convert fails only at that point.
    ''' </summary>
    Private mvarStartDate As Object
    Private mvarEndDate As Object
    Private mvarApplyDate As Object
    ''' <summary>
    ''' Account numbers are held as Double. Whole numbers up to 2^53 are exact, but above that two
    ''' numbers that differ by 1 can round to the same value and compare equal.
    ''' </summary>
    Private mvarStartAcNo As Double
    Private mvarEndAcno As Double
    ''' <summary>
    ''' Branch, account-type and charge-number bounds default to zero until set, so an unset range
    ''' covers only zero.
    ''' </summary>
    Private mvarStartBranch As Integer
    Private mvarEndBranch As Integer
    Private mvarStartAcType As Integer
    Private mvarEndAcType As Integer
    Private mvarStartChargeNo As Integer
    Private mvarEndChargeNo As Integer
    Private mvarAcType As Integer
    ''' <summary>
    ''' A Byte holds 0 to 255. Because Option Strict is Off, passing 256 through IsCalForPeriodical
    ''' converts implicitly and throws OverflowException rather than wrapping.
    ''' </summary>
    Private mvarIsPeriodical As Byte

    ''' <summary>
    ''' Dim at class level makes these tables private to the class, and they stay Nothing until
    ''' assigned.
    ''' </summary>
    Dim rsFinalOutPut As Data.DataTable
    Dim rsPendingChg As Data.DataTable

    Private mvarPartyEffect As Boolean
    ''' <summary>
    ''' Short limits the operator, supervisor and node identifiers to -32768 through 32767.
    ''' </summary>
    Private mvarOperator As Short
    Private mvarSupervisor As Short
    Private mvarNodeID As Short
    Private mvarValueDate As Object

    Const vcMtlyDiffDays As Short = 15
    Const vcQtlyDiffDays As Short = 60
    Const vcHylyDiffDays As Short = 150

    ''' <summary>
    ''' ErrorStr is a public field with no property, so any caller can read or overwrite it
    ''' directly.
    ''' </summary>
    Public ErrorStr As String

    Private mvarAcName As String
    Private mvarOpDt As Object
    Private mvarBrGrade As Short
    ''' <summary>
    ''' An enum field that is never set holds the underlying value 0, whether or not
    ''' ChgApplyAmtTypeEnum names that value.
    ''' </summary>
    Private mvarApplyAmtType As Solroza.Banking.CBS.Enums.EnumClass.ChgApplyAmtTypeEnum
    ''' <summary>
    ''' This field is public, unlike its neighbour mvarChgForAcNo, so callers can read or overwrite
    ''' it directly. Decimal keeps currency amounts free of binary rounding.
    ''' </summary>
    Public mvarAcCloseTotalChg As Decimal
    Dim mvarChgForAcNo As Decimal

    ''' <summary>
    ''' The thirteen charge-type codes take the values 1 through 13, each used once, so a value
    ''' matching one code can never match another.
    ''' </summary>
    Const vcAcClosing As Short = 1
    Const vcChqBookIssue As Short = 6
    Const vcStopPay As Short = 2
    Const vcStatPrint As Short = 7
    Const vcClearRet As Short = 5
    Const vcDDIssue As Short = 3
    Const vcBCIssue As Short = 8
    Const vcOCC As Short = 4
    Const vcOBC As Short = 9
    Const vcFolio As Short = 10
    Const vcPPFAgent As Short = 11
    Const vcBrokerage As Short = 12
    Const vcGOVTBond As Short = 13
    Private vlngPendingAuto As Integer
    ''' <summary>
    ''' Kept as a String so the leading zeros survive; converting it to a number would give 1.
    ''' </summary>
    Const vcDefMstSubPatNo As String = "001"

    ''' <summary>
    ''' RaiseEvent on any of these events calls each attached handler in turn, and does nothing when
    ''' none is attached.
    ''' </summary>
    Public Event InfoMsg As InfoMsgEventHandler
    Public Event PrintData As PrintDataEventHandler
    Public Event PrintNewChgType As PrintNewChgTypeEventHandler

    Public Event ErrorProcess As ErrorProcessEventHandler

    Dim mTotalMsg As String

    Dim mStrTmptable As String

    ''' <summary>
    ''' Pattern and sub-pattern stay Nothing until set through their properties.
    ''' </summary>
    Dim mvarPattern As String
    Dim mvarSubPattern As String

    Dim mvarForDayBegin As Boolean
    Dim mvarCheckBalance As Boolean
    Dim mvarSingleVoucher As Boolean
    Dim mvarChgFreq As Integer
    Dim mvarUpToBalance As Integer
    Dim mVarCheckTrnExists As Boolean
    Dim mvarPerMonthCharges As Boolean
    Dim mvarFolioPerEntry As Boolean
    Dim mvarCheckOnlyWithBal As Boolean
    Dim mvarCalcInoperativeAc As Boolean
    Dim mvarUpToBalanceAmt As Decimal
    Dim mvarForLimitExpire As Boolean
    ''' <summary>
    ''' These public flags default to False and bypass any property, so a caller's assignment takes
    ''' effect immediately.
    ''' </summary>
    Public blnChargesAtDayEndTime As Boolean
    Public blnSinglePartyVch As Boolean
    Public DoNotCalcForStaff As Boolean

    Public blnStaxApplicable As Boolean
    Public mvarStaxType As Short
    Public mvarStaxPattern As Short
    ''' <summary>
    ''' An unset Date holds the minimum Date value, not Nothing, so a check against Nothing will not
    ''' detect it.
    ''' </summary>
    Public mvarWorkingDate As Date

    Public mMinBalWithAvgBal As Boolean
    Public mIsYearlyFolioCheck As Boolean
    Public mFinYearStDate As Date

    ''' <summary>
    ''' Both helper objects stay Nothing until assigned.
    ''' </summary>
    Private BankParamters As bBankParameters
    Private BranchMaster As bBranchMaster
    Dim rsPatNoMain As Data.DataTable
    Dim rsCalSlabsMain As Data.DataTable
    ''' <summary>
    ''' In VB.NET, "Dim a, b As String" types both names as String, so pSubPatNoMain is a String
    ''' here and not an Object.
    ''' </summary>
    Dim pSubPatNoMain, vnPatnoMain As String
    Dim rsCalRulesMain As Data.DataTable

    Private mBankNature As Solroza.Banking.CBS.Enums.EnumClass.BankNatureEnum

#End Region

#Region "Class Properites"

    ' Public Property
    Public Property ValueDate() As Object
        Get
            ' Assigning to the property name inside Get sets the value that the getter returns.
            ValueDate = mvarValueDate
        End Get
        Set(ByVal Value As Object)
            mvarValueDate = Value
        End Set
    End Property

    Public Property ApplyAmtType() As Solroza.Banking.CBS.Enums.EnumClass.ChgApplyAmtTypeEnum
        Get
            ApplyAmtType = mvarApplyAmtType
        End Get
        Set(ByVal Value As Solroza.Banking.CBS.Enums.EnumClass.ChgApplyAmtTypeEnum)
            mvarApplyAmtType = Value
        End Set
    End Property

    Public Property PartyEffect() As Boolean
        Get
            PartyEffect = mvarPartyEffect
        End Get
        Set(ByVal Value As Boolean)
            mvarPartyEffect = Value
        End Set
    End Property

    Public Property Startdate() As Object
        Get
            Startdate = mvarStartDate
        End Get
        Set(ByVal Value As Object)
            mvarStartDate = Value
        End Set
    End Property

    Public Property EndDate() As Object
        Get
            EndDate = mvarEndDate
        End Get
        Set(ByVal Value As Object)
            mvarEndDate = Value
        End Set
    End Property

    Public Property StartAcNo() As Double
        Get
            StartAcNo = mvarStartAcNo
        End Get
        Set(ByVal Value As Double)
            mvarStartAcNo = Value
        End Set
    End Property

    Public Property ApplyDate() As Object
        Get
            ApplyDate = mvarApplyDate
        End Get
        Set(ByVal Value As Object)
            mvarApplyDate = Value
        End Set
    End Property

    Public Property EndAcno() As Double
        Get
            EndAcno = mvarEndAcno
        End Get
        Set(ByVal Value As Double)
            mvarEndAcno = Value
        End Set
    End Property

    Public Property StartBranch() As Integer
        Get
            StartBranch = mvarStartBranch
        End Get
        Set(ByVal Value As Integer)
            mvarStartBranch = Value
        End Set
    End Property

    Public Property EndBranch() As Integer
        Get
            EndBranch = mvarEndBranch
        End Get
        Set(ByVal Value As Integer)
            mvarEndBranch = Value
        End Set
    End Property

    Public Property StartAcType() As Integer
        Get
            StartAcType = mvarStartAcType
        End Get
        Set(ByVal Value As Integer)
            mvarStartAcType = Value
        End Set
    End Property

    Public Property EndAcType() As Integer
        Get
            EndAcType = mvarEndAcType
        End Get
        Set(ByVal Value As Integer)
            mvarEndAcType = Value
        End Set
    End Property

    Public Property StartChargeNo() As Integer
        Get
            StartChargeNo = mvarStartChargeNo
        End Get
        Set(ByVal Value As Integer)
            mvarStartChargeNo = Value
        End Set
    End Property

    Public Property EndChargeNo() As Integer
        Get
            EndChargeNo = mvarEndChargeNo
        End Get
        Set(ByVal Value As Integer)
            mvarEndChargeNo = Value
        End Set
    End Property

    Public Property IsCalForPeriodical() As Byte
        Get
            IsCalForPeriodical = mvarIsPeriodical

        End Get
        Set(ByVal Value As Byte)
            mvarIsPeriodical = Value
        End Set
    End Property

    Public Property Operator1() As Short
        Get
            Operator1 = mvarOperator
        End Get
        Set(ByVal Value As Short)
            mvarOperator = Value
        End Set
    End Property

    Public Property Supervisor() As Short
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Short)
            mvarSupervisor = Value
        End Set
    End Property
    Public Property NodeID() As Short
        Get
            NodeID = mvarNodeID
        End Get
        Set(ByVal Value As Short)
            mvarNodeID = Value
        End Set
    End Property
    ''' <summary>
    ''' Because Column1 is the Default property, obj(3) reads the same as obj.Column1(3). Any index
    ''' range check is left to mCol1 itself.
    ''' </summary>
    Default Public Property Column1(ByVal i As Short) As Integer
        Get
            Column1 = mCol1(i)
        End Get
        Set(ByVal Value As Integer)
            mCol1(i) = Value
        End Set
    End Property

    ''' <summary>
    ''' Column3 to Column6 each read and write their own Double-valued store by the same index i.
    ''' Writing Column3(i) leaves Column4(i) unchanged.
    ''' </summary>
    Public Property Column3(ByVal i As Short) As Double
        Get
            Column3 = mcol3(i)
        End Get
        Set(ByVal Value As Double)
            mcol3(i) = Value
        End Set
    End Property

    Public Property Column4(ByVal i As Short) As Double
        Get
            Column4 = mCol4(i)
        End Get
        Set(ByVal Value As Double)
            mCol4(i) = Value
        End Set
    End Property
    Public Property Column5(ByVal i As Short) As Double
        Get
            Column5 = mCol5(i)
        End Get
        Set(ByVal Value As Double)
            mCol5(i) = Value
        End Set
    End Property

    Public Property Column6(ByVal i As Short) As Double
        Get
            Column6 = mcol6(i)
        End Get
        Set(ByVal Value As Double)
            mcol6(i) = Value
        End Set
    End Property

    Public Property Pattern() As String
        Get
            Pattern = mvarPattern
        End Get
        Set(ByVal Value As String)
            mvarPattern = Value
        End Set
    End Property

    Public Property SubPattern() As String
        Get
            SubPattern = mvarSubPattern
        End Get
        Set(ByVal Value As String)
            mvarSubPattern = Value
        End Set
    End Property

    Public Property ForDayBegin() As Boolean
        Get
            ForDayBegin = mvarForDayBegin
        End Get
        Set(ByVal Value As Boolean)
            mvarForDayBegin = Value
        End Set

    End Property

    Public Property CheckBalance() As Boolean
        Get
            CheckBalance = mvarCheckBalance
        End Get
        Set(ByVal Value As Boolean)
            mvarCheckBalance = Value
        End Set
    End Property

    Public Property SingleVoucher() As Boolean
        Get
            SingleVoucher = mvarSingleVoucher
        End Get
        Set(ByVal Value As Boolean)
            mvarSingleVoucher = Value
        End Set
    End Property

    Public Property ChgFreq() As Integer
        Get
            ChgFreq = mvarChgFreq
        End Get
        Set(ByVal Value As Integer)
            mvarChgFreq = Value
        End Set
    End Property

    ''' <summary>
    ''' UpToBalance (an Integer) and UpToBalanceAmt (a Decimal) are separate fields. Setting one
    ''' never updates the other, so a caller relying on both must set both.
    ''' </summary>
    Public Property UpToBalance() As Integer
        Get
            UpToBalance = mvarUpToBalance
        End Get
        Set(ByVal Value As Integer)
            mvarUpToBalance = Value
        End Set
    End Property

    Public Property CheckTrnExists() As Boolean
        Get
            CheckTrnExists = mVarCheckTrnExists
        End Get
        Set(ByVal Value As Boolean)
            mVarCheckTrnExists = Value
        End Set
    End Property
    ''' <summary>
    ''' Decimal accepts fractional amounts that the Integer UpToBalance cannot hold. For example,
    ''' 100.50 is kept exactly here, while the same value assigned to UpToBalance would round to
    ''' 100.
    ''' </summary>
    Public Property UpToBalanceAmt() As Decimal
        Get
            UpToBalanceAmt = mvarUpToBalanceAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarUpToBalanceAmt = Value
        End Set
    End Property

    ''' <summary>
    ''' The monthly, folio and balance flags below are independent Booleans that default to False.
    ''' Enabling one neither sets nor clears the others.
    ''' </summary>
    Public Property PerMonthCharges() As Boolean
        Get
            PerMonthCharges = mvarPerMonthCharges
        End Get
        Set(ByVal Value As Boolean)
            mvarPerMonthCharges = Value
        End Set
    End Property

    Public Property FolioPerEntry() As Boolean
        Get
            FolioPerEntry = mvarFolioPerEntry
        End Get
        Set(ByVal Value As Boolean)
            mvarFolioPerEntry = Value
        End Set
    End Property

    Public Property CheckOnlyWithBal() As Boolean
        Get
            CheckOnlyWithBal = mvarCheckOnlyWithBal
        End Get
        Set(ByVal Value As Boolean)
            mvarCheckOnlyWithBal = Value
        End Set
    End Property

    ''' <summary>
    ''' This property is named CalculateInOpAc but stores to mvarCalcInoperativeAc, so a search for
    ''' either name alone will miss the other.
    ''' </summary>
    Public Property CalculateInOpAc() As Boolean
        Get
            CalculateInOpAc = mvarCalcInoperativeAc
        End Get
        Set(ByVal Value As Boolean)
            mvarCalcInoperativeAc = Value
        End Set
    End Property

    ''' <summary>
    ''' The last flag, like the rest, is a plain store with no side effects, and it is reset only by
    ''' assigning False.
    ''' </summary>
    Public Property ForLimitExpire() As Boolean
        Get
            ForLimitExpire = mvarForLimitExpire
        End Get
        Set(ByVal Value As Boolean)
            mvarForLimitExpire = Value
        End Set
    End Property

#End Region

End Class
