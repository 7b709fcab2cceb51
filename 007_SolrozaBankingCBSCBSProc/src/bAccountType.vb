' Holds one account-type setup as a flat set of typed properties and moves it to and from a
' DataTable that CBSData.dAccountType reads and saves. GetRecord keeps the fetched table in rsMain
' and fills the properties from it. Callers then change properties and call InsertUpdateRecord,
' which writes them back into that same table through FillRs and hands it to the data layer, so
' GetRecord must run first; Dispose ends the cycle by dropping rsMain. GetBaseType,
' GetListByBaseType and GetAcTypeForDailyDeposit each build a fresh data object and never touch
' rsMain or the properties. Exceptions in the two record methods go to LANVOVEXError with the
' method name and gModuleName, and what it returns is thrown.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Data
Imports Solroza.Banking.CBS.Common
Imports Solroza.Banking.CBS.EnterpriseServices.Common
Imports System.Transactions
Imports System.EnterpriseServices
Imports Solroza.Banking.CBS.Common.Attributes
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bAccountType
    Inherits BusinessCommon
    Implements IDisposable

#Region "Record fields and properties"
    ''' <summary>
    ''' The class path is a literal, so it does not follow a rename of the class. It is only the
    ''' text handed to LANVOVEXError, so that a thrown error names this module alongside the failing
    ''' method.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAccountType"
    ''' <summary>
    ''' Shared state between the record methods: GetRecord replaces it with whatever table the data
    ''' layer returns, InsertUpdateRecord edits and resubmits that same table, and Dispose sets it
    ''' to Nothing. Until GetRecord has run it is Nothing, which InsertUpdateRecord treats as
    ''' nothing loaded.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Account numbers here are Double, as are the other ...Account properties in this region. The
    ''' exactness limit described at SilentIntGLAccount applies to each of them, and an unset one
    ''' reads as 0.
    ''' </summary>
    Public Property AccountClosingChargesAccount As Double
    Public Property AccountName As String
    ''' <summary>
    ''' AcountClosingPeriod is a Short, so periods above 32767 cannot be held, unlike DormentPeriod,
    ''' MinimumPeriod and MaximumPeriod, which are Integer. Copying one of those into it throws
    ''' OverflowException above that limit.
    ''' </summary>
    Public Property AcountClosingPeriod As Short
    Public Property AgainstClgInterestAccount As Double
    Public Property AlphaCode As String
    ''' <summary>
    ''' The auto-transfer and auto-opening settings are Integer, while most neighbouring switches
    ''' are Short. All of them read as 0 until set, and nothing here restricts them to 0 or 1.
    ''' </summary>
    Public Property AutoOpeningFromFDToOD As Integer
    Public Property AutoPaymentofLien As Short
    Public Property AutoTransferFromRDToFd As Integer
    Public Property AutoTransferFromSBToFD As Integer
    ''' <summary>
    ''' BaseType is a Short, while GetListByBaseType takes a BaseTypeEnum. Any Short stored here is
    ''' therefore accepted, and it reaches that method as an enum value even when no member has that
    ''' number.
    ''' </summary>
    Public Property BaseType As Short
    Public Property CalculateMaturityAmount As Short
    Public Property CalculateTDS As Short
    Public Property ChangeComputerValue As Short
    Public Property ChangeDepositPeriod As Short
    Public Property ChangeInterestDetail As Short
    Public Property ChargeReceivedAccount As Double
    Public Property ChargesCalculationAtAcClosing As Short
    Public Property ChequeIssuedChargesAccount As Double
    ''' <summary>
    ''' GetRecord needs both a code and a currency code, so a Code value alone is not enough to
    ''' reload this record; keep CurrencyCode alongside it when saving a reference to it.
    ''' </summary>
    Public Property Code As Short
    Public Property ContraGLAccount As Double
    Public Property ConversionAllows As Short
    Public Property CummulativeNoncummulative As Short
    ''' <summary>
    ''' DepositPeriodUnit is a free string with no list of allowed values in this class. Like the
    ''' other String fields, it is Nothing until set, not an empty string.
    ''' </summary>
    Public Property DepositPeriodUnit As String
    Public Property DormentPeriod As Integer
    ''' <summary>
    ''' EndingDate and StartingFromDate are Object and start as Nothing. CDate throws
    ''' InvalidCastException on DBNull, while CDate of Nothing quietly gives the minimum Date, so
    ''' readers must test for both before converting.
    ''' </summary>
    Public Property EndingDate As Object
    Public Property ExtensionAllows As Short
    ''' <summary>
    ''' The five FD withdrawal month slots, like the other numbered 1 to 5 groups below, are
    ''' separate properties with no array behind them. Each index is set and read on its own, and
    ''' nothing keeps the months in ascending order. The mixed casing of FDwithdrawal and
    ''' FDWithdrawal does not matter, because Visual Basic ignores case.
    ''' </summary>
    Public Property FDwithdrawalAfterThisMonth1 As Short
    Public Property FDwithdrawalAfterThisMonth2 As Short
    Public Property FDWithdrawalAfterThisMonth3 As Short
    Public Property FDwithdrawalAfterThisMonth4 As Short
    Public Property FDWithdrawalAfterThisMonth5 As Short
    Public Property GLAccountNumber As Double
    Public Property InoperativePeriod As Short
    Public Property InstallmentChangePeriod1 As Short
    Public Property InstallmentChangePeriod2 As Short
    Public Property InstallmentChangePeriod3 As Short
    Public Property InstallmentChangePeriod4 As Short
    Public Property InstallmentChangePeriod5 As Short
    Public Property InstallmentIncreaseDescrese As Short
    Public Property InStepOfPeriod As Integer
    Public Property InterestApplicationProvision As Short
    Public Property InterestPaidAccount As Double
    Public Property InterestPayableAccount As Double
    Public Property InterestReceivedAccount As Double
    Public Property InterestRest As Short
    Public Property InterestTypeCumNcm As Short
    Public Property IntProvisionRateOldNew As Short
    ''' <summary>
    ''' IsFloatingFD, like ThanksLetterAckReq further down, is a Byte, so assigning any Integer
    ''' outside 0 to 255, -1 included, throws OverflowException instead of being clipped.
    ''' </summary>
    Public Property IsFloatingFD As Byte
    Public Property LateInstallmentCutOffDays As Short
    Public Property LateInstallmentPenalPattern As Short
    ''' <summary>
    ''' MaturityAmountRoundOff is a Decimal, so a step such as 0.01 or 10 is stored exactly, without
    ''' the binary rounding a Double would add.
    ''' </summary>
    Public Property MaturityAmountRoundOff As Decimal
    Public Property MaturityDaysAfterLastInstallment As Short
    ''' <summary>
    ''' Amount limits in this region are Decimal, while account numbers are Double. Arithmetic that
    ''' mixes a Decimal with a Double is done in Double, which brings binary rounding back into a
    ''' limit comparison.
    ''' </summary>
    Public Property MaxAmountForInterest As Decimal
    Public Property MaximumAmount As Decimal
    Public Property MaximumPeriod As Integer
    Public Property MaxInstallmentForInterest As Short
    Public Property MaxOfInstallmentWithdrawal As Short
    Public Property MaxWithdrawalAmount1 As Decimal
    Public Property MaxWithdrawalAmount2 As Decimal
    Public Property MaxWithdrawalAmount3 As Decimal
    Public Property MaxWithdrawalAmount4 As Decimal
    Public Property MaxWithdrawalAmount5 As Decimal
    Public Property MaxWithdrawalInstallment1 As Short
    Public Property MaxWithdrawalInstallment2 As Short
    Public Property MaxWithdrawalInstallment3 As Short
    Public Property MaxWithdrawalInstallment4 As Short
    Public Property MaxWithdrawalInstallment5 As Short
    Public Property MinDaysAfterRenewal As Integer
    Public Property MinDaysPrematuredWithdrawl As Integer
    Public Property MinimumAmount As Decimal
    Public Property MinimumPeriod As Integer
    Public Property MinOfInstallmentWithdrawal As Short
    ''' <summary>
    ''' MultipleOfAmount is Decimal, MultipleOfInstallment is Short and MultipleOfRevFD is Long, and
    ''' all three start at 0. A Decimal division or Mod by that unset 0 throws
    ''' DivideByZeroException, so code that divides by one of them must check it first.
    ''' </summary>
    Public Property MultipleOfAmount As Decimal
    Public Property MultipleOfInstallment As Short
    Public Property NewAccountPeriod As Short
    Public Property NoofAutomaticRenewal As Short
    Public Property NoticeToBeSent As Short
    Public Property OverdueDays As Short
    Public Property OverdueGLAccount As Double
    Public Property OverdueIntGLAccount As Double
    Public Property OverdueIntGLProvision As Double
    Public Property PenalInterestAccount As Double
    Public Property ProvisionOfIntOnOverdue As Short
    Public Property RDwithdrawalAfterThisMonth1 As Short
    Public Property RDwithdrawalAfterThisMonth2 As Short
    Public Property RDwithdrawalAfterThisMonth3 As Short
    Public Property RDwithdrawalAfterThisMonth4 As Short
    Public Property RDwithdrawalAfterThisMonth5 As Short
    ''' <summary>
    ''' ReceiptAlphaCode and AlphaCode are plain strings with nothing tying them together here, and
    ''' each is Nothing until set.
    ''' </summary>
    Public Property ReceiptAlphaCode As String
    Public Property ReceiptGLAccountNo As Double
    Public Property ReceiptIssue As Short
    Public Property ReceiptPrinting As Short
    Public Property RenewDepositAfterMaturity As Short
    Public Property SchemeNature As String
    Public Property StartingFromDate As Object
    Public Property StatementChargeAccount As Double
    Public Property StoppayChargesAccount As Double
    Public Property TDSMaturityCalculation As Short
    Public Property TDSPayableGLAccount As Double
    Public Property ThanksLetterAckReq As Byte
    Public Property TotalRenewalPeriodNotMoreThan As Short
    Public Property TreatFDAfterRD As Short
    Public Property TruncateMaturityPeriod As Short
    ''' <summary>
    ''' UnClaimedPeriod keeps an explicit field while its neighbours are auto-properties; both forms
    ''' behave alike. Unlike the other periods it is a Double, so a fractional value is stored as
    ''' given. Copying 2.5 into a Short or Integer period gives 2 under banker's rounding, and 3.5
    ''' gives 4.
    ''' </summary>
    Private mvarUnClaimedPeriod As Double
    Public Property UnClaimedPeriod() As Double
        Get
            Return mvarUnClaimedPeriod
        End Get
        Set(ByVal value As Double)
            mvarUnClaimedPeriod = value
        End Set
    End Property
    Public Property WithdrawalWithInterest As Short
    Public Property YearCompleteAmount As Decimal
#End Region

#Region "Record functions"
    ''' <summary>
    ''' Loads account type pCode in currency pCurrencyCode into the properties. False when no row
    ''' is found.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Short, ByVal pCurrencyCode As String) As Boolean
        ' Each call makes its own data object. Once the method ends, only the table stored in
        ' rsMain remains from the call.
        Dim objData As New CBSData.dAccountType
        Try
            ' rsMain is replaced even when the table comes back empty, so a record loaded earlier
            ' is dropped. A following InsertUpdateRecord then returns False instead of saving that
            ' earlier row.
            rsMain = objData.GetRecord(pCode, pCurrencyCode)
            ' With no rows the function leaves its result at the default False and skips
            ' FillProperties. The properties then keep whatever they held before, so a failed
            ' lookup does not clear values from an earlier record.
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            ' The Finally block below still runs before the exception produced here leaves the
            ' method.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            ' This only drops the local reference; nothing is closed or disposed by it.
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes the properties over the row GetRecord loaded and saves it; the callers only update.
    ''' False when nothing is loaded.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim objData As New CBSData.dAccountType
        Try
            ' This covers the states with nothing to save: GetRecord never called, Dispose already
            ' called, or the last GetRecord found no row. In each of them no data call is made and
            ' False comes back.
            If rsMain Is Nothing OrElse rsMain.Rows.Count = 0 Then Return False
            ' FillRs must run before the data call so that the table carries the current property
            ' values. Without it, rsMain would go out holding the values as GetRecord loaded them.
            FillRs()
            ' The result is whatever the data layer reports for the table; this method adds no
            ' check of its own after the call.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' CurrencyCode is passed through unchanged, including the optional default, and a new data
    ''' object is built for each call. Neither rsMain nor any property is read or changed.
    ''' </summary>
    Public Function GetBaseType(ByVal AcType As Short, Optional ByVal CurrencyCode As String = "") As Short
        Return New CBSData.dAccountType().GetBaseType(AcType, CurrencyCode)
    End Function

    ''' <summary>
    ''' Every optional filter is forwarded unchanged and in the same order, so what each filter and
    ''' each default does is decided by the data layer, not here.
    ''' </summary>
    Public Function GetListByBaseType(ByVal intBaseType As BaseTypeEnum, Optional ByVal pBranchCode As Long = 0, _
    Optional ByVal pAcType As Integer = 0, Optional ByVal pCurrencyCode As String = "", _
    Optional ByVal pWithoutEMI As Boolean = False, Optional ByVal pForIslamic As Boolean = False, Optional ByVal mSchemeNAture As String = "") As DataTable
        Return New CBSData.dAccountType().GetListByBaseType(intBaseType, pBranchCode, pAcType, pCurrencyCode, pWithoutEMI, pForIslamic, mSchemeNAture)
    End Function

    ''' <summary>
    ''' The account type code of the daily-deposit scheme; "" when none is set up.
    ''' </summary>
    Public Function GetAcTypeForDailyDeposit() As String
        ' Only the first row is read, so when the table holds several rows the caller gets
        ' whichever one the data layer put first.
        Dim dt As DataTable = New CBSData.dAccountType().GetAcTypeForDailyDeposit()
        ' CStr throws InvalidCastException if Code holds DBNull. The text result must be converted
        ' back to Short before it can be passed to GetRecord, and the no-row result has to be
        ' checked before that conversion.
        If dt.Rows.Count > 0 Then Return CStr(dt.Rows(0)("Code"))
        Return ""
    End Function

    ''' <summary>
    ''' The account type part of account number pAcNo.
    ''' </summary>
    Public Function GetAcTypeForAcNo(ByVal pAcNo As Double) As Short
        ' pAcNo is a Double, so an account number beyond the exact-integer range noted at
        ' SilentIntGLAccount may already be altered before gAccountType sees it.
        Return gAccountType(pAcNo)
    End Function

    ''' <summary>
    ''' Only rsMain is cleared. The properties keep their values, and the object stays usable
    ''' because a new GetRecord refills rsMain; until then InsertUpdateRecord returns False.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        rsMain = Nothing
    End Sub
#End Region



#Region "Properties"
    ''' <summary>
    ''' Every property in this class only stores what it is given. No setter validates, clamps or
    ''' cross-checks, so ranges and pairings between settings are the callers' to enforce.
    ''' </summary>
    Public Enum eStmtFormat
        ''' <summary>
        ''' Zero is the default for an unset field, so an account type whose DefStmtType was never
        ''' assigned reads as _Manual.
        ''' </summary>
        [_Manual] = 0
        ''' <summary>
        ''' DefStmtType stores the numbers, not the names, so renumbering a member changes how
        ''' stored values read back. For example, swapping 1 and 2 would make a stored 1 read as
        ''' On_Demand.
        ''' </summary>
        [Automated_Cyclic] = 1
        [On_Demand] = 2
    End Enum
    ''' <summary>
    ''' The member names are public as written, underscores included, and ToString returns them
    ''' unchanged (for example Half_Yearly). Renaming a member changes any text built from it or
    ''' parsed back into it.
    ''' </summary>
    Public Enum eStmtFreq
        ''' <summary>
        ''' For the same reason, an unset DefStmtFreq reads as _Monthly.
        ''' </summary>
        [_Monthly] = 0
        ''' <summary>
        ''' The same holds here: a stored 2 reads as Half_Yearly only while Half_Yearly keeps the
        ''' number 2.
        ''' </summary>
        [Quaterly] = 1
        [Half_Yearly] = 2
        [Yearly] = 3
    End Enum

    ''' <summary>
    ''' CustodyCharges and the other Int16 switches below read as 0 until set. Each holds -32768 to
    ''' 32767, and a larger Integer copied in throws OverflowException.
    ''' </summary>
    Private mvarCustodyCharges As Int16
    Public Property CustodyCharges() As Int16
        Get
            ' Assigning to the property name inside Get sets the return value. This form and the
            ' Return statements used further down behave the same.
            CustodyCharges = mvarCustodyCharges
        End Get
        Set(ByVal Value As Int16)
            mvarCustodyCharges = Value
        End Set
    End Property

    Private mvarAgClgOverDrawnChargesAccount As Double
    Public Property AgClgOverDrawnChargesAccount() As Double
        Get
            AgClgOverDrawnChargesAccount = mvarAgClgOverDrawnChargesAccount
        End Get
        Set(ByVal Value As Double)
            mvarAgClgOverDrawnChargesAccount = Value
        End Set
    End Property

    ''' <summary>
    ''' ChargesAmount is a Decimal amount, unlike charge switches such as SweepCharges, which are
    ''' Int16, so the two kinds do not convert into each other without loss or overflow.
    ''' </summary>
    Private mvarChargesAmount As Decimal
    Public Property ChargesAmount() As Decimal
        Get
            ChargesAmount = mvarChargesAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarChargesAmount = Value
        End Set
    End Property

    Private mvarSilentIntGLPLVoucher As Int16
    Public Property SilentIntGLPLVoucher() As Int16
        Get
            SilentIntGLPLVoucher = mvarSilentIntGLPLVoucher
        End Get
        Set(ByVal Value As Int16)
            mvarSilentIntGLPLVoucher = Value
        End Set
    End Property

    Private mvarSilentIntGLAccount As Double
    ''' <summary>
    ''' GL account numbers are held as Double. A Double holds every whole number up to
    ''' 9,007,199,254,740,992 exactly, so a 15-digit account number round-trips, while longer
    ''' numbers can come back altered in the last digits.
    ''' </summary>
    Public Property SilentIntGLAccount() As Double
        Get
            SilentIntGLAccount = mvarSilentIntGLAccount
        End Get
        Set(ByVal Value As Double)
            mvarSilentIntGLAccount = Value
        End Set
    End Property

    Private mvarSilentIntPLAccount As Double
    Public Property SilentIntPLAccount() As Double
        Get
            SilentIntPLAccount = mvarSilentIntPLAccount
        End Get
        Set(ByVal Value As Double)
            mvarSilentIntPLAccount = Value
        End Set
    End Property

    ''' <summary>
    ''' SilentIntPartyVchr and SilentIntGLPLVoucher are separate Int16 switches, and
    ''' SilentIntGLAccount and SilentIntPLAccount separate Doubles. Setting any one of the four
    ''' changes none of the others.
    ''' </summary>
    Private mvarSilentIntPartyVchr As Int16
    Public Property SilentIntPartyVchr() As Int16
        Get
            SilentIntPartyVchr = mvarSilentIntPartyVchr
        End Get
        Set(ByVal Value As Int16)
            mvarSilentIntPartyVchr = Value
        End Set
    End Property

    ''' <summary>
    ''' FirstTimeMinBalForFd, RegMinBalForFlexi and MinBalForRevFD are separate Decimal balances
    ''' that all start at 0; none is derived from another.
    ''' </summary>
    Private mvarFirstTimeMinBalForFd As Decimal
    Public Property FirstTimeMinBalForFd() As Decimal
        Get
            Return mvarFirstTimeMinBalForFd
        End Get
        Set(ByVal Value As Decimal)
            mvarFirstTimeMinBalForFd = Value
        End Set
    End Property

    Private mvarRegMinBalForFlexi As Decimal
    Public Property RegMinBalForFlexi() As Decimal
        Get
            Return mvarRegMinBalForFlexi
        End Get
        Set(ByVal Value As Decimal)
            mvarRegMinBalForFlexi = Value
        End Set
    End Property

    Private mvarMinBalForRevFD As Decimal
    Public Property MinBalForRevFD() As Decimal
        Get
            Return mvarMinBalForRevFD
        End Get
        Set(ByVal Value As Decimal)
            mvarMinBalForRevFD = Value
        End Set
    End Property

    Private mvarMultipleOfRevFD As Long
    ''' <summary>
    ''' This is a Long, so a multiple taken from a Decimal or Double source is rounded to a whole
    ''' number on assignment.
    ''' </summary>
    Public Property MultipleOfRevFD() As Long
        Get
            Return mvarMultipleOfRevFD
        End Get
        Set(ByVal Value As Long)
            mvarMultipleOfRevFD = Value
        End Set
    End Property

    ''' <summary>
    ''' RevSweepType and SweepPatNo are Int16 codes with no enum behind them, so any number in range
    ''' is accepted, and their meaning is decided wherever they are read.
    ''' </summary>
    Private mvarRevSweepType As Int16
    Public Property RevSweepType() As Int16
        Get
            Return mvarRevSweepType
        End Get
        Set(ByVal Value As Int16)
            mvarRevSweepType = Value
        End Set
    End Property

    Private mvarRevSweepCharges As Int16
    Public Property RevSweepCharges() As Int16
        Get
            Return mvarRevSweepCharges
        End Get
        Set(ByVal Value As Int16)
            mvarRevSweepCharges = Value
        End Set
    End Property

    Private mvarSweepCharges As Int16
    Public Property SweepCharges() As Int16
        Get
            Return mvarSweepCharges
        End Get
        Set(ByVal Value As Int16)
            mvarSweepCharges = Value
        End Set
    End Property

    ''' <summary>
    ''' SweepAdvPrn, RevSweepAdvPrn, RenewFDAdvicePrint and RenewFDReceiptPrint are independent
    ''' Int16 print switches; setting one changes none of the others.
    ''' </summary>
    Private mvarSweepAdvPrn As Int16
    Public Property SweepAdvPrn() As Int16
        Get
            Return mvarSweepAdvPrn
        End Get
        Set(ByVal Value As Int16)
            mvarSweepAdvPrn = Value
        End Set
    End Property

    Private mvarRevSweepAdvPrn As Int16
    Public Property RevSweepAdvPrn() As Int16
        Get
            Return mvarRevSweepAdvPrn
        End Get
        Set(ByVal Value As Int16)
            mvarRevSweepAdvPrn = Value
        End Set
    End Property

    Private mvarSweepPatNo As Int16
    Public Property SweepPatNo() As Int16
        Get
            Return mvarSweepPatNo
        End Get
        Set(ByVal Value As Int16)
            mvarSweepPatNo = Value
        End Set
    End Property

    Private mvarRenewFDAdvicePrint As Int16
    Public Property RenewFDAdvicePrint() As Int16
        Get
            Return mvarRenewFDAdvicePrint
        End Get
        Set(ByVal Value As Int16)
            mvarRenewFDAdvicePrint = Value
        End Set
    End Property

    Private mvarRenewFDReceiptPrint As Int16
    Public Property RenewFDReceiptPrint() As Int16
        Get
            Return mvarRenewFDReceiptPrint
        End Get
        Set(ByVal Value As Int16)
            mvarRenewFDReceiptPrint = Value
        End Set
    End Property

    ''' <summary>
    ''' PrematureAllow is independent of PrematureRateForRD and PrematureCompounded further down,
    ''' and each of the three is set on its own.
    ''' </summary>
    Private mvarPrematureAllow As Int16
    Public Property PrematureAllow() As Int16
        Get
            Return mvarPrematureAllow
        End Get
        Set(ByVal Value As Int16)
            mvarPrematureAllow = Value
        End Set
    End Property

    ''' <summary>
    ''' ForwardIntCheque, LastFwdIntChqNo, LastFwdIntChqDate and FwdIntChequeGLAC are separate
    ''' fields. Updating the number does not touch the date, so a caller that advances one must set
    ''' the other itself.
    ''' </summary>
    Private mvarForwardIntCheque As Int16
    Public Property ForwardIntCheque() As Int16
        Get
            Return mvarForwardIntCheque
        End Get
        Set(ByVal Value As Int16)
            mvarForwardIntCheque = Value
        End Set
    End Property

    Private mvarDayEndMinBal As Decimal
    Public Property DayEndMinBal() As Decimal
        Get
            Return mvarDayEndMinBal
        End Get
        Set(ByVal Value As Decimal)
            mvarDayEndMinBal = Value
        End Set
    End Property

    Private mvarDayEndMaxBal As Decimal
    ''' <summary>
    ''' Nothing keeps DayEndMinBal at or below DayEndMaxBal. Both start at 0, so a type that sets
    ''' only one of them leaves the other at 0.
    ''' </summary>
    Public Property DayEndMaxBal() As Decimal
        Get
            Return mvarDayEndMaxBal
        End Get
        Set(ByVal Value As Decimal)
            mvarDayEndMaxBal = Value
        End Set
    End Property

    Private mvarLastFwdIntChqDate
    ''' <summary>
    ''' This property has no declared type, so it and its field are Object. It takes a Date, a
    ''' string, DBNull or Nothing as given, every reader has to convert the value itself, and it
    ''' reads as Nothing until set.
    ''' </summary>
    Public Property LastFwdIntChqDate()
        Get
            Return mvarLastFwdIntChqDate
        End Get
        Set(ByVal Value)
            mvarLastFwdIntChqDate = Value
        End Set
    End Property

    ''' <summary>
    ''' This number is a Double, so the exactness limit noted at SilentIntGLAccount applies to it
    ''' too. Adding 1 stays exact only inside that range.
    ''' </summary>
    Private mvarLastFwdIntChqNo As Double
    Public Property LastFwdIntChqNo() As Double
        Get
            Return mvarLastFwdIntChqNo
        End Get
        Set(ByVal Value As Double)
            mvarLastFwdIntChqNo = Value
        End Set
    End Property

    Private mvarFwdIntChequeGLAC As Double
    Public Property FwdIntChequeGLAC() As Double
        Get
            Return mvarFwdIntChequeGLAC
        End Get
        Set(ByVal Value As Double)
            mvarFwdIntChequeGLAC = Value
        End Set
    End Property

    Private mvarIsOpenEndedFD As Byte
    ''' <summary>
    ''' This is stored as a Byte, so only 0 to 255 can be assigned.
    ''' </summary>
    Public Property IsOpenEndedFD() As Byte
        Get
            Return mvarIsOpenEndedFD
        End Get
        Set(ByVal Value As Byte)
            mvarIsOpenEndedFD = Value
        End Set
    End Property

    ''' <summary>
    ''' OffLineBankLimit and OffLineBranchLimit are separate Decimal limits that both start at 0,
    ''' and nothing keeps the branch figure within the bank figure.
    ''' </summary>
    Private mvarOffLineBankLimit As Decimal
    Public Property OffLineBankLimit() As Decimal
        Get
            Return mvarOffLineBankLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarOffLineBankLimit = Value
        End Set
    End Property

    Private mvarOffLineBranchLimit As Decimal
    Public Property OffLineBranchLimit() As Decimal
        Get
            Return mvarOffLineBranchLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarOffLineBranchLimit = Value
        End Set
    End Property

    Private mvarNoOfJointNames As Int16
    Public Property NoOfJointNames() As Int16
        Get
            Return mvarNoOfJointNames
        End Get
        Set(ByVal Value As Int16)
            mvarNoOfJointNames = Value
        End Set
    End Property

    ''' <summary>
    ''' DrNPAInterest and CrNPAInterest are Doubles like the GL numbers, not Decimals like the
    ''' amounts, and each is stored as given.
    ''' </summary>
    Private mvarDrNPAInterest As Double
    Public Property DrNPAInterest() As Double
        Get
            Return mvarDrNPAInterest
        End Get
        Set(ByVal Value As Double)
            mvarDrNPAInterest = Value
        End Set
    End Property

    Private mvarCrNPAInterest As Double
    Public Property CrNPAInterest() As Double
        Get
            Return mvarCrNPAInterest
        End Get
        Set(ByVal Value As Double)
            mvarCrNPAInterest = Value
        End Set
    End Property

    Private mvarIsITaxInDrRate As Decimal
    ''' <summary>
    ''' This is Decimal, like IsITOnDrIntCombOrSep below, so comparisons against whole-number
    ''' literals match only exact whole values.
    ''' </summary>
    Public Property IsITaxInDrRate() As Decimal
        Get
            Return mvarIsITaxInDrRate
        End Get
        Set(ByVal Value As Decimal)
            mvarIsITaxInDrRate = Value
        End Set
    End Property

    Private mvarIsITOnDrIntCombOrSep As Decimal
    Public Property IsITOnDrIntCombOrSep() As Decimal
        Get
            Return mvarIsITOnDrIntCombOrSep
        End Get
        Set(ByVal Value As Decimal)
            mvarIsITOnDrIntCombOrSep = Value
        End Set
    End Property

    Private mvarTaxOnDrIntGLAc As Double
    Public Property TaxOnDrIntGLAc() As Double
        Get
            Return mvarTaxOnDrIntGLAc
        End Get
        Set(ByVal Value As Double)
            mvarTaxOnDrIntGLAc = Value
        End Set
    End Property

    Private mvarDefStmtType As eStmtFormat
    ''' <summary>
    ''' Any integer cast to eStmtFormat is accepted here, so values outside 0 to 2 can be stored and
    ''' will read back with no matching member name.
    ''' </summary>
    Public Property DefStmtType() As eStmtFormat
        Get
            Return mvarDefStmtType
        End Get
        Set(ByVal Value As eStmtFormat)
            mvarDefStmtType = Value
        End Set
    End Property

    Private mvarDefStmtFreq As eStmtFreq
    ''' <summary>
    ''' Any integer cast to eStmtFreq is accepted here as well, not only 0 to 3.
    ''' </summary>
    Public Property DefStmtFreq() As eStmtFreq
        Get
            Return mvarDefStmtFreq
        End Get
        Set(ByVal Value As eStmtFreq)
            mvarDefStmtFreq = Value
        End Set
    End Property

    ''' <summary>
    ''' StatementAllowed and PassbookAllowed are independent Int16 switches. DefStmtType and
    ''' DefStmtFreq keep their values whatever StatementAllowed holds.
    ''' </summary>
    Private mvarStatementAllowed As Int16
    Public Property StatementAllowed() As Int16
        Get
            Return mvarStatementAllowed
        End Get
        Set(ByVal Value As Int16)
            mvarStatementAllowed = Value
        End Set
    End Property

    Private mvarPassbookAllowed As Int16
    Public Property PassbookAllowed() As Int16
        Get
            Return mvarPassbookAllowed
        End Get
        Set(ByVal Value As Int16)
            mvarPassbookAllowed = Value
        End Set
    End Property

    Private mvarLoanRepPattern As String
    ''' <summary>
    ''' String settings start as Nothing, not as an empty string. Readers that call string members
    ''' on this value, or on CurrencyCode, CurrencyForAmtPerUnit, AllowedCustomerType and ChqpgList,
    ''' need a Nothing check first.
    ''' </summary>
    Public Property LoanRepPattern() As String
        Get
            Return mvarLoanRepPattern
        End Get
        Set(ByVal Value As String)
            mvarLoanRepPattern = Value
        End Set
    End Property

    Private mvarDrAllowedAfterInsExpired As Int16
    Public Property DrAllowedAfterInsExpired() As Int16
        Get
            Return mvarDrAllowedAfterInsExpired
        End Get
        Set(ByVal Value As Int16)
            mvarDrAllowedAfterInsExpired = Value
        End Set
    End Property

    Private mvarPatternMandatory As Int16
    Public Property PatternMandatory() As Int16
        Get
            Return mvarPatternMandatory
        End Get
        Set(ByVal Value As Int16)
            mvarPatternMandatory = Value
        End Set
    End Property

    ''' <summary>
    ''' The six NPA provision fields come as Cr and Dr pairs of Doubles. Each half is set
    ''' separately, so a caller changing one side must also set its partner.
    ''' </summary>
    Private mvarTurnNpaInterestProvisionCr As Double
    Public Property TurnNpaInterestProvisionCr() As Double
        Get
            Return mvarTurnNpaInterestProvisionCr
        End Get
        Set(ByVal Value As Double)
            mvarTurnNpaInterestProvisionCr = Value
        End Set
    End Property

    Private mvarTurnNpaInterestProvisionDr As Double
    Public Property TurnNpaInterestProvisionDr() As Double
        Get
            Return mvarTurnNpaInterestProvisionDr
        End Get
        Set(ByVal Value As Double)
            mvarTurnNpaInterestProvisionDr = Value
        End Set
    End Property

    Private mvarNpaPrincipalProvisionCr As Double
    Public Property NpaPrincipalProvisionCr() As Double
        Get
            Return mvarNpaPrincipalProvisionCr
        End Get
        Set(ByVal Value As Double)
            mvarNpaPrincipalProvisionCr = Value
        End Set
    End Property

    Private mvarNpaPrincipalProvisionDr As Double
    Public Property NpaPrincipalProvisionDr() As Double
        Get
            Return mvarNpaPrincipalProvisionDr
        End Get
        Set(ByVal Value As Double)
            mvarNpaPrincipalProvisionDr = Value
        End Set
    End Property

    Private mvarNpaInterestProvisionCr As Double
    Public Property NpaInterestProvisionCr() As Double
        Get
            Return mvarNpaInterestProvisionCr
        End Get
        Set(ByVal Value As Double)
            mvarNpaInterestProvisionCr = Value
        End Set
    End Property

    Private mvarNpaInterestProvisionDr As Double
    Public Property NpaInterestProvisionDr() As Double
        Get
            Return mvarNpaInterestProvisionDr
        End Get
        Set(ByVal Value As Double)
            mvarNpaInterestProvisionDr = Value
        End Set
    End Property

    Private mvarNpaCalculationDate
    ''' <summary>
    ''' Like LastFwdIntChqDate, this is untyped and therefore Object. The stored value is whatever
    ''' the caller assigned, and it is Nothing until set.
    ''' </summary>
    Public Property NpaCalculationDate()
        Get
            Return mvarNpaCalculationDate
        End Get
        Set(ByVal Value)
            mvarNpaCalculationDate = Value
        End Set
    End Property

    ''' <summary>
    ''' The three first-entry switches and the three minimum first-entry amounts (Cash, Clg, Trf)
    ''' pair only by name. A minimum amount stays stored even while its switch is 0.
    ''' </summary>
    Private mvarFirstEntryCashAllowed As Int16
    Public Property FirstEntryCashAllowed() As Int16
        Get
            Return mvarFirstEntryCashAllowed
        End Get
        Set(ByVal Value As Int16)
            mvarFirstEntryCashAllowed = Value
        End Set
    End Property

    Private mvarFirstEntryClgAllowed As Int16
    Public Property FirstEntryClgAllowed() As Int16
        Get
            Return mvarFirstEntryClgAllowed
        End Get
        Set(ByVal Value As Int16)
            mvarFirstEntryClgAllowed = Value
        End Set
    End Property

    Private mvarFirstEntryTrfAllowed As Int16
    Public Property FirstEntryTrfAllowed() As Int16
        Get
            Return mvarFirstEntryTrfAllowed
        End Get
        Set(ByVal Value As Int16)
            mvarFirstEntryTrfAllowed = Value
        End Set
    End Property

    Private mvarMinFirstEntryCashAmt As Decimal
    Public Property MinFirstEntryCashAmt() As Decimal
        Get
            Return mvarMinFirstEntryCashAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarMinFirstEntryCashAmt = Value
        End Set
    End Property

    Private mvarMinFirstEntryClgAmt As Decimal
    Public Property MinFirstEntryClgAmt() As Decimal
        Get
            Return mvarMinFirstEntryClgAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarMinFirstEntryClgAmt = Value
        End Set
    End Property

    Private mvarMinFirstEntryTrfAmt As Decimal
    Public Property MinFirstEntryTrfAmt() As Decimal
        Get
            Return mvarMinFirstEntryTrfAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarMinFirstEntryTrfAmt = Value
        End Set
    End Property

    ''' <summary>
    ''' Credit and debit limits are each split into cash and other, giving four independent Decimals
    ''' that are all 0 until set.
    ''' </summary>
    Private mvarCrCashTrnsLimit As Decimal
    Public Property CrCashTrnsLimit() As Decimal
        Get
            Return mvarCrCashTrnsLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarCrCashTrnsLimit = Value
        End Set
    End Property

    Private mvarCrOtherLimit As Decimal
    Public Property CrOtherLimit() As Decimal
        Get
            Return mvarCrOtherLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarCrOtherLimit = Value
        End Set
    End Property

    Private mvarDrCashTrnsLimit As Decimal
    Public Property DrCashTrnsLimit() As Decimal
        Get
            Return mvarDrCashTrnsLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarDrCashTrnsLimit = Value
        End Set
    End Property

    Private mvarDrOtherLimit As Decimal
    Public Property DrOtherLimit() As Decimal
        Get
            Return mvarDrOtherLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarDrOtherLimit = Value
        End Set
    End Property

    Private mvarFDODDiffIntRate As Decimal
    Public Property FDODDiffIntRate() As Decimal
        Get
            Return mvarFDODDiffIntRate
        End Get
        Set(ByVal Value As Decimal)
            mvarFDODDiffIntRate = Value
        End Set
    End Property

    ''' <summary>
    ''' YearDaysForIntCal is 0 until set. In that state a Decimal division by it throws
    ''' DivideByZeroException, and a Double division gives infinity or NaN, so readers must check
    ''' for 0 first.
    ''' </summary>
    Private mvarYearDaysForIntCal As Int16
    Public Property YearDaysForIntCal() As Int16
        Get
            Return mvarYearDaysForIntCal
        End Get
        Set(ByVal Value As Int16)
            mvarYearDaysForIntCal = Value
        End Set
    End Property


    ''' <summary>
    ''' ArbitrationCode is a Short code and ArbitrationGLAcno a separate Double number; neither is
    ''' looked up or checked here.
    ''' </summary>
    Private mvarArbitrationCode As Short
    Public Property ArbitrationCode() As Short
        Get
            Return mvarArbitrationCode
        End Get
        Set(ByVal Value As Short)
            mvarArbitrationCode = Value
        End Set
    End Property


    Private mvarArbitrationGLAcno As Double
    Public Property ArbitrationGLAcno() As Double
        Get
            Return mvarArbitrationGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarArbitrationGLAcno = Value
        End Set
    End Property

    ''' <summary>
    ''' ExRatePtnForRenew and DaysAllowedForExRatePtn are independent Int16 fields, and the day
    ''' count stays stored even while the pattern is 0.
    ''' </summary>
    Private mvarExRatePtnForRenew As Int16
    Public Property ExRatePtnForRenew() As Int16
        Get
            Return mvarExRatePtnForRenew
        End Get
        Set(ByVal Value As Int16)
            mvarExRatePtnForRenew = Value
        End Set
    End Property

    Private mvarDaysAllowedForExRatePtn As Int16
    Public Property DaysAllowedForExRatePtn() As Int16
        Get
            Return mvarDaysAllowedForExRatePtn
        End Get
        Set(ByVal Value As Int16)
            mvarDaysAllowedForExRatePtn = Value
        End Set
    End Property

    Private mvarCurrencyCode As String
    ''' <summary>
    ''' This is Nothing until set; an unset currency code is not an empty string.
    ''' </summary>
    Public Property CurrencyCode() As String
        Get
            Return mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property

    Private mvarNostroGLAcno As Double
    Public Property NostroGLAcno() As Double
        Get
            Return mvarNostroGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarNostroGLAcno = Value
        End Set
    End Property

    Private mSubTypeIND As SubAcTypeIND
    ''' <summary>
    ''' This reads as the SubAcTypeIND value 0 until it is set.
    ''' </summary>
    Public Property SubTypeIND() As SubAcTypeIND
        Get
            Return mSubTypeIND
        End Get
        Set(ByVal Value As SubAcTypeIND)
            mSubTypeIND = Value
        End Set
    End Property

    Private mvarNetPinMinimumAmt As Decimal
    Public Property NetPinMinimumAmt() As Decimal
        Get
            Return mvarNetPinMinimumAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarNetPinMinimumAmt = Value
        End Set
    End Property

    Private mvarIBBeneficiaryAllowed As Integer
    Public Property IBBeneficiaryAllowed() As Integer
        Get
            Return mvarIBBeneficiaryAllowed
        End Get
        Set(ByVal Value As Integer)
            mvarIBBeneficiaryAllowed = Value
        End Set
    End Property

    ''' <summary>
    ''' UnitsApplicable, AmountPerUnit and CurrencyForAmtPerUnit are set separately. AmountPerUnit
    ''' carries its own currency code, which need not match CurrencyCode, and nothing here converts
    ''' between the two.
    ''' </summary>
    Private mvarUnitsApplicable As Integer
    Public Property UnitsApplicable() As Integer
        Get
            Return mvarUnitsApplicable
        End Get
        Set(ByVal Value As Integer)
            mvarUnitsApplicable = Value
        End Set
    End Property
    Private mvarAmountPerUnit As Decimal
    Public Property AmountPerUnit() As Decimal
        Get
            Return mvarAmountPerUnit
        End Get
        Set(ByVal Value As Decimal)
            mvarAmountPerUnit = Value
        End Set
    End Property
    Private mvarCurrencyForAmtPerUnit As String
    Public Property CurrencyForAmtPerUnit() As String
        Get
            Return mvarCurrencyForAmtPerUnit
        End Get
        Set(ByVal Value As String)
            mvarCurrencyForAmtPerUnit = Value
        End Set
    End Property

    Private mvarInterestReceivableGLAcno As Double
    Public Property InterestReceivableGLAcno() As Double
        Get
            Return mvarInterestReceivableGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarInterestReceivableGLAcno = Value
        End Set
    End Property

    Private mvarMemberDividendGLAcNo As Double
    Public Property MemberDividendGLAcNo() As Double
        Get
            Return mvarMemberDividendGLAcNo
        End Get
        Set(ByVal Value As Double)
            mvarMemberDividendGLAcNo = Value
        End Set
    End Property

    Private mvarWrittenOfGLAcno As Double
    Public Property WrittenOfGLAcno() As Double
        Get
            Return mvarWrittenOfGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarWrittenOfGLAcno = Value
        End Set
    End Property

    Private mvarMaxLimitAllowedPerAc As Decimal
    Public Property MaxLimitAllowedPerAc() As Decimal
        Get
            Return mvarMaxLimitAllowedPerAc
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxLimitAllowedPerAc = Value
        End Set
    End Property

    ''' <summary>
    ''' CheqBkFacilityApplicable and CustEmailIDReqd are Integer switches, not Int16, and like every
    ''' numeric field here they read as 0 until set.
    ''' </summary>
    Private mvarCheqBkFacilityApplicable As Integer
    Public Property CheqBkFacilityApplicable() As Integer
        Get
            Return mvarCheqBkFacilityApplicable
        End Get
        Set(ByVal Value As Integer)
            mvarCheqBkFacilityApplicable = Value
        End Set
    End Property

    Private mvarCustEmailIDReqd As Integer
    Public Property CustEmailIDReqd() As Integer
        Get
            Return mvarCustEmailIDReqd
        End Get
        Set(ByVal Value As Integer)
            mvarCustEmailIDReqd = Value
        End Set
    End Property

    Private mvarCustMobileNoReqd As Decimal
    ''' <summary>
    ''' This is typed Decimal, while the neighbouring CustEmailIDReqd is Integer. A fractional value
    ''' can be stored here, and it is rounded if copied into one of the Integer settings.
    ''' </summary>
    Public Property CustMobileNoReqd() As Decimal
        Get
            Return mvarCustMobileNoReqd
        End Get
        Set(ByVal Value As Decimal)
            mvarCustMobileNoReqd = Value
        End Set
    End Property

    ''' <summary>
    ''' NPAAcType is an Int16, the same width as Code, so an account type code copies into it
    ''' without conversion or overflow.
    ''' </summary>
    Private mvarNPAAcType As Int16
    Public Property NPAAcType() As Int16
        Get
            Return mvarNPAAcType
        End Get
        Set(ByVal Value As Int16)
            mvarNPAAcType = Value
        End Set
    End Property

    ''' <summary>
    ''' TaxRateOnDrInt is a Double, so a rate such as 0.1 is held as the nearest binary value, and
    ''' sums of many such rates can drift in the last digits.
    ''' </summary>
    Private mvarTaxRateOnDrInt As Double
    Public Property TaxRateOnDrInt() As Double
        Get
            Return mvarTaxRateOnDrInt
        End Get
        Set(ByVal Value As Double)
            mvarTaxRateOnDrInt = Value
        End Set
    End Property

    ''' <summary>
    ''' ThirdPartyCrTrfAllow and ThirdPartyDrTrfAllow are independent Integer switches, one for each
    ''' direction.
    ''' </summary>
    Private mvarThirdPartyCrTrfAllow As Integer
    Public Property ThirdPartyCrTrfAllow() As Integer
        Get
            Return mvarThirdPartyCrTrfAllow
        End Get
        Set(ByVal Value As Integer)
            mvarThirdPartyCrTrfAllow = Value
        End Set
    End Property

    Private mvarThirdPartyDrTrfAllow As Integer
    Public Property ThirdPartyDrTrfAllow() As Integer
        Get
            Return mvarThirdPartyDrTrfAllow
        End Get
        Set(ByVal Value As Integer)
            mvarThirdPartyDrTrfAllow = Value
        End Set
    End Property

    Private mvarOnLineAcOpenInd As Integer
    Public Property OnLineAcOpenInd() As Integer
        Get
            Return mvarOnLineAcOpenInd
        End Get
        Set(ByVal Value As Integer)
            mvarOnLineAcOpenInd = Value
        End Set
    End Property

    ''' <summary>
    ''' AllowPartWithdrawal and AllowFlexi are independent Int16 switches. Neither one changes the
    ''' withdrawal limits or the Flexi balances, which stay as set.
    ''' </summary>
    Private mvarAllowPartWithdrawal As Int16
    Public Property AllowPartWithdrawal() As Int16
        Get
            Return mvarAllowPartWithdrawal
        End Get
        Set(ByVal Value As Int16)
            mvarAllowPartWithdrawal = Value
        End Set
    End Property

    Private mvarAllowFlexi As Int16
    Public Property AllowFlexi() As Int16
        Get
            Return mvarAllowFlexi
        End Get
        Set(ByVal Value As Int16)
            mvarAllowFlexi = Value
        End Set
    End Property

    ''' <summary>
    ''' SchemeIsOfDoublingNature and SchemeIsOfTriplingNature are separate switches, and both can
    ''' hold 1 at once because nothing here makes them exclusive.
    ''' </summary>
    Private mvarSchemeIsOfDoublingNature As Int16
    Public Property SchemeIsOfDoublingNature() As Int16
        Get
            Return mvarSchemeIsOfDoublingNature
        End Get
        Set(ByVal Value As Int16)
            mvarSchemeIsOfDoublingNature = Value
        End Set
    End Property

    Private mvarSchemeIsOfTriplingNature As Int16
    Public Property SchemeIsOfTriplingNature() As Int16
        Get
            Return mvarSchemeIsOfTriplingNature
        End Get
        Set(ByVal Value As Int16)
            mvarSchemeIsOfTriplingNature = Value
        End Set
    End Property

    Private mvarPrematureCompounded As Int16
    Public Property PrematureCompounded() As Int16
        Get
            Return mvarPrematureCompounded
        End Get
        Set(ByVal Value As Int16)
            mvarPrematureCompounded = Value
        End Set
    End Property

    Private mvarCalIntOnIntRest As Int16
    Public Property CalIntOnIntRest() As Int16
        Get
            Return mvarCalIntOnIntRest
        End Get
        Set(ByVal Value As Int16)
            mvarCalIntOnIntRest = Value
        End Set
    End Property

    ''' <summary>
    ''' The loan fields from LoanType to LoanClassification are plain Int16 codes with no enum,
    ''' unlike LoanPurpose below, so any number is stored and read back as given.
    ''' </summary>
    Private mvarLoanType As Int16
    Public Property LoanType() As Int16
        Get
            Return mvarLoanType
        End Get
        Set(ByVal Value As Int16)
            mvarLoanType = Value
        End Set
    End Property

    Private mvarSocOrMemType As Int16
    Public Property SocOrMemType() As Int16
        Get
            Return mvarSocOrMemType
        End Get
        Set(ByVal Value As Int16)
            mvarSocOrMemType = Value
        End Set
    End Property

    Private mvarLoannature As Int16
    Public Property Loannature() As Int16
        Get
            Return mvarLoannature
        End Get
        Set(ByVal Value As Int16)
            mvarLoannature = Value
        End Set
    End Property

    Private mvarLoanSector As Int16
    Public Property LoanSector() As Int16
        Get
            ' mvarLoansector and mvarLoanSector are the same field, because Visual Basic names are
            ' not case-sensitive. Changing the casing here changes nothing.
            Return mvarLoansector
        End Get
        Set(ByVal Value As Int16)
            mvarLoansector = Value
        End Set
    End Property

    Private mvarLoanTerm As Int16
    Public Property LoanTerm() As Int16
        Get
            Return mvarLoanTerm
        End Get
        Set(ByVal Value As Int16)
            mvarLoanTerm = Value
        End Set
    End Property

    Private mvarLoanScheme As Int16
    Public Property LoanScheme() As Int16
        Get
            Return mvarLoanScheme
        End Get
        Set(ByVal Value As Int16)
            mvarLoanScheme = Value
        End Set
    End Property

    Private mvarLoanCategory As Int16
    Public Property LoanCategory() As Int16
        Get
            Return mvarLoanCategory
        End Get
        Set(ByVal Value As Int16)
            mvarLoanCategory = Value
        End Set
    End Property

    Private mvarLoanClassification As Int16
    Public Property LoanClassification() As Int16
        Get
            Return mvarLoanClassification
        End Get
        Set(ByVal Value As Int16)
            mvarLoanClassification = Value
        End Set
    End Property


    ''' <summary>
    ''' BondCode is an Integer, wider than the Int16 codes around it, so it cannot be copied into
    ''' them above 32767.
    ''' </summary>
    Private mvarBondCode As Integer
    Public Property BondCode() As Integer
        Get
            Return mvarBondCode
        End Get
        Set(ByVal Value As Integer)
            mvarBondCode = Value
        End Set
    End Property

    ''' <summary>
    ''' SubsidyApplicable and CheckSubsidyInIntCalc are separate switches, and the second keeps its
    ''' value even while the first is 0.
    ''' </summary>
    Private mvarSubsidyApplicable As Int16
    Public Property SubsidyApplicable() As Int16
        Get
            Return mvarSubsidyApplicable
        End Get
        Set(ByVal Value As Int16)
            mvarSubsidyApplicable = Value
        End Set
    End Property

    Private mvarCheckSubsidyInIntCalc As Int16
    Public Property CheckSubsidyInIntCalc() As Int16
        Get
            Return mvarCheckSubsidyInIntCalc
        End Get
        Set(ByVal Value As Int16)
            mvarCheckSubsidyInIntCalc = Value
        End Set
    End Property

    Private mvarSecurityType As Int16
    Public Property SecurityType() As Int16
        Get
            Return mvarSecurityType
        End Get
        Set(ByVal Value As Int16)
            mvarSecurityType = Value
        End Set
    End Property

    Private mvarCollateralReq As Int16
    Public Property CollateralReq() As Int16
        Get
            Return mvarCollateralReq
        End Get
        Set(ByVal Value As Int16)
            mvarCollateralReq = Value
        End Set
    End Property


    ''' <summary>
    ''' LmtAmtForInt, PerForLimitIntCalc and CalcIntOnLimit are set independently.
    ''' PerForLimitIntCalc is stored exactly as assigned, so whether 75 or 0.75 goes in decides the
    ''' scale its readers see.
    ''' </summary>
    Private mvarLmtAmtForInt As Decimal
    Public Property LmtAmtForInt() As Decimal
        Get
            Return mvarLmtAmtForInt
        End Get
        Set(ByVal Value As Decimal)
            mvarLmtAmtForInt = Value
        End Set
    End Property

    Private mvarPerForLimitIntCalc As Decimal
    Public Property PerForLimitIntCalc() As Decimal
        Get
            Return mvarPerForLimitIntCalc
        End Get
        Set(ByVal Value As Decimal)
            mvarPerForLimitIntCalc = Value
        End Set
    End Property

    Private mvarCalcIntOnLimit As Int16
    Public Property CalcIntOnLimit() As Int16
        Get
            Return mvarCalcIntOnLimit
        End Get
        Set(ByVal Value As Int16)
            mvarCalcIntOnLimit = Value
        End Set
    End Property


    Private mvarIntOnPartyQtr As Int16
    Public Property IntOnPartyQtr() As Int16
        Get
            Return mvarIntOnPartyQtr
        End Get
        Set(ByVal Value As Int16)
            mvarIntOnPartyQtr = Value
        End Set
    End Property


    Private mvarCalIntAtMonthEnd As Int16
    Public Property CalIntAtMonthEnd() As Int16
        Get
            Return mvarCalIntAtMonthEnd
        End Get
        Set(ByVal Value As Int16)
            mvarCalIntAtMonthEnd = Value
        End Set
    End Property

    Private mvarBankingMethod As Int16
    Public Property BankingMethod() As Int16
        Get
            Return mvarBankingMethod
        End Get
        Set(ByVal Value As Int16)
            mvarBankingMethod = Value
        End Set
    End Property

    Private mvarCreditline As Integer
    ''' <summary>
    ''' This is an Integer while most other settings are Int16, so values above 32767 fit here but
    ''' overflow if copied into an Int16 setting.
    ''' </summary>
    Public Property Creditline() As Integer
        Get
            Return mvarCreditline
        End Get
        Set(ByVal Value As Integer)
            mvarCreditline = Value
        End Set
    End Property


    Private mvarLoanRefNoAllow As Int16
    Public Property LoanRefNoAllow() As Int16
        Get
            Return mvarLoanRefNoAllow
        End Get
        Set(ByVal Value As Int16)
            mvarLoanRefNoAllow = Value
        End Set
    End Property


    ''' <summary>
    ''' intgracePeriod and LimitGracePeriod are separate Int16 periods. The lowercase start is part
    ''' of the public name, though Visual Basic callers may write it in any case.
    ''' </summary>
    Private mvarintgracePeriod As Int16
    Public Property intgracePeriod() As Int16
        Get
            Return mvarintgracePeriod
        End Get
        Set(ByVal Value As Int16)
            mvarintgracePeriod = Value
        End Set
    End Property

    Private mvarODIntOnDeposit As Int16
    Public Property ODIntOnDeposit() As Int16
        Get
            Return mvarODIntOnDeposit
        End Get
        Set(ByVal Value As Int16)
            mvarODIntOnDeposit = Value
        End Set
    End Property

    ''' <summary>
    ''' DailyWithLimit and WeeklyWithLimit are independent. For example, a daily limit of 5000 with
    ''' a weekly limit of 2000 is stored exactly as given.
    ''' </summary>
    Private mvarDailyWithLimit As Decimal
    Public Property DailyWithLimit() As Decimal
        Get
            Return mvarDailyWithLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarDailyWithLimit = Value
        End Set
    End Property

    Private mvarWeeklyWithLimit As Decimal
    Public Property WeeklyWithLimit() As Decimal
        Get
            Return mvarWeeklyWithLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarWeeklyWithLimit = Value
        End Set
    End Property

    Private mvarPrematureRateForRD As Int16
    Public Property PrematureRateForRD() As Int16
        Get
            Return mvarPrematureRateForRD
        End Get
        Set(ByVal Value As Int16)
            mvarPrematureRateForRD = Value
        End Set
    End Property

    Private mvarRDIntOnEntirePeriod As Int16
    Public Property RDIntOnEntirePeriod() As Int16
        Get
            Return mvarRDIntOnEntirePeriod
        End Get
        Set(ByVal Value As Int16)
            mvarRDIntOnEntirePeriod = Value
        End Set
    End Property

    Private mvarFDODAcWithoutLimit As Int16
    Public Property FDODAcWithoutLimit() As Int16
        Get
            Return mvarFDODAcWithoutLimit
        End Get
        Set(ByVal Value As Int16)
            mvarFDODAcWithoutLimit = Value
        End Set
    End Property

    ''' <summary>
    ''' The field name starts with mVar rather than mvar. The two spellings name different fields
    ''' only because the rest of the name differs, since case is ignored.
    ''' </summary>
    Private mVarODMargin As Decimal
    Public Property ODMargin() As Decimal
        Get
            Return mVarODMargin
        End Get
        Set(ByVal Value As Decimal)
            mVarODMargin = Value
        End Set
    End Property


    Private mVarDoNotCalcPenalOnOverdrawn As Int16
    Public Property DoNotCalcPenalOnOverdrawn() As Int16
        Get
            Return mVarDoNotCalcPenalOnOverdrawn
        End Get
        Set(ByVal Value As Int16)
            mVarDoNotCalcPenalOnOverdrawn = Value
        End Set
    End Property


    Private mvarAcOpenType As Int16
    Public Property AcOpenType() As Int16
        Get
            Return mvarAcOpenType
        End Get
        Set(ByVal Value As Int16)
            mvarAcOpenType = Value
        End Set
    End Property

    ''' <summary>
    ''' IsBorrowerType is Int16 while BorrowerAcType is Integer. Copying BorrowerAcType into Code, a
    ''' Short, throws OverflowException above 32767.
    ''' </summary>
    Private mvarIsBorrowerType As Int16
    Public Property IsBorrowerType() As Int16
        Get
            Return mvarIsBorrowerType
        End Get
        Set(ByVal Value As Int16)
            mvarIsBorrowerType = Value
        End Set
    End Property

    Private mvarBorrowerAcType As Integer

    Public Property BorrowerAcType() As Integer
        Get
            Return mvarBorrowerAcType
        End Get
        Set(ByVal Value As Integer)
            mvarBorrowerAcType = Value
        End Set
    End Property

    Private mvarRBIGLAcNo As Double
    Public Property RBIGLAcNo() As Double
        Get
            Return mvarRBIGLAcNo
        End Get
        Set(ByVal Value As Double)
            mvarRBIGLAcNo = Value
        End Set
    End Property


    Private mvarLimitGracePeriod As Int16
    Public Property LimitGracePeriod() As Int16
        Get
            Return mvarLimitGracePeriod
        End Get
        Set(ByVal Value As Int16)
            mvarLimitGracePeriod = Value
        End Set
    End Property

    Private mvarMaxNoofInst As Integer
    ''' <summary>
    ''' MaxNoofInst and MinNoofInst are set independently, with no check that the minimum stays at
    ''' or below the maximum. Both are 0 until set.
    ''' </summary>
    Public Property MaxNoofInst() As Integer
        Get
            Return mvarMaxNoofInst
        End Get
        Set(ByVal Value As Integer)
            mvarMaxNoofInst = Value
        End Set
    End Property

    Private mvarMinNoofInst As Integer
    Public Property MinNoofInst() As Integer
        Get
            Return mvarMinNoofInst
        End Get
        Set(ByVal Value As Integer)
            mvarMinNoofInst = Value
        End Set
    End Property

    Private mvarGenerateInt7RecPayVch As Byte
    ''' <summary>
    ''' The value is kept in a Byte behind an Integer property, so only 0 to 255 survive a set. Any
    ''' other number, negative ones included, throws OverflowException at the assignment rather than
    ''' being clipped.
    ''' </summary>
    Public Property GenerateInt7RecPayVch() As Integer
        Get
            Return mvarGenerateInt7RecPayVch
        End Get
        Set(ByVal Value As Integer)
            mvarGenerateInt7RecPayVch = Value
        End Set
    End Property
    ''' <summary>
    ''' ChargesReceivableAcno and ChargesPayableAcno, like the NPA and insurance receivable and
    ''' payable pairs after them, are separate Doubles set one at a time.
    ''' </summary>
    Private mvarChargesReceivableAcno As Double
    Public Property ChargesReceivableAcno() As Double
        Get
            Return mvarChargesReceivableAcno
        End Get
        Set(ByVal Value As Double)
            mvarChargesReceivableAcno = Value
        End Set
    End Property
    Private mvarChargesPayableAcno As Double
    Public Property ChargesPayableAcno() As Double
        Get
            Return mvarChargesPayableAcno
        End Get
        Set(ByVal Value As Double)
            mvarChargesPayableAcno = Value
        End Set
    End Property
    Private mvarNPAReceivable As Double
    Public Property NPAReceivable() As Double
        Get
            Return mvarNPAReceivable
        End Get
        Set(ByVal Value As Double)
            mvarNPAReceivable = Value
        End Set
    End Property
    Private mvarNPAPayable As Double
    Public Property NPAPayable() As Double
        Get
            Return mvarNPAPayable
        End Get
        Set(ByVal Value As Double)
            mvarNPAPayable = Value
        End Set
    End Property
    Private mvarIsDirectSociety As Int16
    Public Property IsDirectSociety() As Int16
        Get
            Return mvarIsDirectSociety
        End Get
        Set(ByVal Value As Int16)
            mvarIsDirectSociety = Value
        End Set
    End Property

    Private mvarApplyIntAtTran As Int16
    Public Property ApplyIntAtTran() As Int16
        Get
            Return mvarApplyIntAtTran
        End Get
        Set(ByVal Value As Int16)
            mvarApplyIntAtTran = Value
        End Set
    End Property
    Private mvarInsuranceChgReceivableAcno As Double
    Public Property InsuranceChgReceivableAcno() As Double
        Get
            Return mvarInsuranceChgReceivableAcno
        End Get
        Set(ByVal Value As Double)
            mvarInsuranceChgReceivableAcno = Value
        End Set
    End Property
    Private mvarInsuranceChgPaybleAcno As Double
    Public Property InsuranceChgPaybleAcno() As Double
        Get
            Return mvarInsuranceChgPaybleAcno
        End Get
        Set(ByVal Value As Double)
            mvarInsuranceChgPaybleAcno = Value
        End Set
    End Property
    Private mvarIsNPAExempted As Int16
    Public Property IsNPAExempted() As Int16
        Get
            Return mvarIsNPAExempted
        End Get
        Set(ByVal Value As Int16)
            mvarIsNPAExempted = Value
        End Set
    End Property

    Private mvarLoanPurpose As Int16
    ''' <summary>
    ''' The enum is kept in an Int16 field and converted back on every read. An enum value outside
    ''' -32768 to 32767 throws OverflowException on set, and any stored Int16 reads back as a
    ''' LoanPurpose even when no member has that number.
    ''' </summary>
    Public Property LoanPurpose() As EnumClass.LoanPurpose
        Get
            Return mvarLoanPurpose
        End Get
        Set(ByVal Value As EnumClass.LoanPurpose)
            mvarLoanPurpose = Value
        End Set
    End Property

    ''' <summary>
    ''' NPAExumptedPeriod is an Int32 while IsNPAExempted is Int16, and the period stays stored even
    ''' while IsNPAExempted is 0.
    ''' </summary>
    Private mvarNPAExumptedPeriod As Int32
    Public Property NPAExumptedPeriod() As Int32
        Get
            Return mvarNPAExumptedPeriod
        End Get
        Set(ByVal Value As Int32)
            mvarNPAExumptedPeriod = Value
        End Set
    End Property


    ''' <summary>
    ''' These two penal GL numbers are independent of PenalInterestAccount near the top of the
    ''' class, and each is set separately.
    ''' </summary>
    Private mvarPenalIntPayableAccount As Double
    Public Property PenalIntPayableAccount() As Double
        Get
            Return mvarPenalIntPayableAccount
        End Get
        Set(ByVal Value As Double)
            mvarPenalIntPayableAccount = Value
        End Set
    End Property

    Private mvarPenalIntReceivableGLAcno As Double
    Public Property PenalIntReceivableGLAcno() As Double
        Get
            Return mvarPenalIntReceivableGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarPenalIntReceivableGLAcno = Value
        End Set
    End Property
    ''' <summary>
    ''' TrnAmtForMobileAlert and TrnAmtForMobileAlertCr are separate Decimal thresholds. Setting one
    ''' leaves the other at its last value, or 0 if it was never set.
    ''' </summary>
    Private mvarTrnAmtForMobileAlert As Decimal
    Public Property TrnAmtForMobileAlert() As Decimal
        Get
            Return mvarTrnAmtForMobileAlert
        End Get
        Set(ByVal Value As Decimal)
            mvarTrnAmtForMobileAlert = Value
        End Set
    End Property

    Private mvarTrnAmtForMobileAlertCr As Decimal
    Public Property TrnAmtForMobileAlertCr() As Decimal
        Get
            Return mvarTrnAmtForMobileAlertCr
        End Get
        Set(ByVal Value As Decimal)
            mvarTrnAmtForMobileAlertCr = Value
        End Set
    End Property


    Private mvarAcOpenWithoutKYC As Int16
    Public Property AcOpenWithoutKYC() As Int16
        Get
            Return mvarAcOpenWithoutKYC
        End Get
        Set(ByVal Value As Int16)
            mvarAcOpenWithoutKYC = Value
        End Set
    End Property
    Private mvarMaxBalanceLmt As Decimal
    Public Property MaxBalanceLmt() As Decimal
        Get
            Return mvarMaxBalanceLmt
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxBalanceLmt = Value
        End Set
    End Property
    Private mvarMaxCrLimitPerMonth As Decimal
    Public Property MaxCrLimitPerMonth() As Decimal
        Get
            Return mvarMaxCrLimitPerMonth
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxCrLimitPerMonth = Value
        End Set
    End Property
    Private mvarMinBalForMobileAlert As Decimal
    Public Property MinBalForMobileAlert() As Decimal
        Get
            Return mvarMinBalForMobileAlert
        End Get
        Set(ByVal Value As Decimal)
            mvarMinBalForMobileAlert = Value
        End Set
    End Property
    ''' <summary>
    ''' CheckTurnOverForDrIntCalc and InterestAfterPeriodMonth are Integer, not Int16 like most
    ''' switches and periods here.
    ''' </summary>
    Private mvarCheckTurnOverForDrIntCalc As Integer
    Public Property CheckTurnOverForDrIntCalc() As Integer
        Get
            Return mvarCheckTurnOverForDrIntCalc
        End Get
        Set(ByVal Value As Integer)
            mvarCheckTurnOverForDrIntCalc = Value
        End Set
    End Property
    Private mvarInterestAfterPeriodMonth As Integer
    Public Property InterestAfterPeriodMonth() As Integer
        Get
            Return mvarInterestAfterPeriodMonth
        End Get
        Set(ByVal Value As Integer)
            mvarInterestAfterPeriodMonth = Value
        End Set
    End Property
    Private mvarOtherPrimarySecReq As Int16
    Public Property OtherPrimarySecReq() As Int16
        Get
            Return mvarOtherPrimarySecReq
        End Get
        Set(ByVal Value As Int16)
            mvarOtherPrimarySecReq = Value
        End Set
    End Property
    Private mvarPanLimitForDay As Decimal
    Public Property PanLimitForDay() As Decimal
        Get
            Return mvarPanLimitForDay
        End Get
        Set(ByVal Value As Decimal)
            mvarPanLimitForDay = Value
        End Set
    End Property

    Private mvarIntOnEMIBasis As Int16
    Public Property IntOnEMIBasis() As Int16
        Get
            Return mvarIntOnEMIBasis
        End Get
        Set(ByVal Value As Int16)
            mvarIntOnEMIBasis = Value
        End Set
    End Property
    Private mvarSecurityAuctionGL As Long
    ''' <summary>
    ''' This GL number is a Long, while most GL numbers in this class are Double. Copying a Double
    ''' into it needs a conversion that rounds any fraction to the nearest whole number, with ties
    ''' going to the even number.
    ''' </summary>
    Public Property SecurityAuctionGL() As Long
        Get
            Return mvarSecurityAuctionGL
        End Get
        Set(ByVal Value As Long)
            mvarSecurityAuctionGL = Value
        End Set
    End Property
    Private mvarSuretyDetailRequire As Int16
    Public Property SuretyDetailRequire() As Int16
        Get
            Return mvarSuretyDetailRequire
        End Get
        Set(ByVal Value As Int16)
            mvarSuretyDetailRequire = Value
        End Set
    End Property
    Private mvarUnAuthoTrnAmtchecknotReqInBal As Byte
    ''' <summary>
    ''' The public name carries the Is prefix and the field does not. Callers and any binding by
    ''' name must use IsUnAuthoTrnAmtchecknotReqInBal.
    ''' </summary>
    Public Property IsUnAuthoTrnAmtchecknotReqInBal() As Byte
        Get
            Return mvarUnAuthoTrnAmtchecknotReqInBal
        End Get
        Set(ByVal Value As Byte)
            mvarUnAuthoTrnAmtchecknotReqInBal = Value
        End Set
    End Property

    Private mvarCalcIntOnValDate As Int16
    Public Property CalcIntOnValDate() As Int16
        Get
            Return mvarCalcIntOnValDate
        End Get
        Set(ByVal Value As Int16)
            mvarCalcIntOnValDate = Value
        End Set
    End Property

    Private mvarAllowATM As Int16
    Public Property AllowATM() As Int16
        Get
            Return mvarAllowATM
        End Get
        Set(ByVal Value As Int16)
            mvarAllowATM = Value
        End Set
    End Property

    Private mvartdspaybleglreverse As Long
    ''' <summary>
    ''' This is also a Long, so the same rounding applies when a Double GL number is copied in.
    ''' </summary>
    Public Property tdspaybleglreverse() As Long
        Get
            Return mvartdspaybleglreverse
        End Get
        Set(ByVal Value As Long)
            mvartdspaybleglreverse = Value
        End Set
    End Property
    Private mvarPANNoRequired As Int16
    Public Property PANNoRequired() As Int16
        Get
            Return mvarPANNoRequired
        End Get
        Set(ByVal Value As Int16)
            mvarPANNoRequired = Value
        End Set
    End Property
    Private mvarcalculatedailyproduct As Byte
    ''' <summary>
    ''' This is the same narrowing as GenerateInt7RecPayVch: an Int16 comes in but a Byte is stored.
    ''' Values outside 0 to 255, such as -1, throw OverflowException on set.
    ''' </summary>
    Public Property calculatedailyproduct() As Int16
        Get
            Return mvarcalculatedailyproduct
        End Get
        Set(ByVal Value As Int16)
            mvarcalculatedailyproduct = Value
        End Set
    End Property
    Private mvarMaxDepLimitForMinor As Decimal
    Public Property MaxDepLimitForMinor() As Decimal
        Get
            Return mvarMaxDepLimitForMinor
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxDepLimitForMinor = Value
        End Set
    End Property
    Private mvarAllowedCustomerType As String
    ''' <summary>
    ''' This is Nothing until set, so code that splits or searches it must handle Nothing first.
    ''' </summary>
    Public Property AllowedCustomerType() As String
        Get
            Return mvarAllowedCustomerType
        End Get
        Set(ByVal Value As String)
            mvarAllowedCustomerType = Value
        End Set
    End Property

    Private mvarAcOpeningThroughCAMS As Int16
    Public Property AcOpeningThroughCAMS() As Int16
        Get
            Return mvarAcOpeningThroughCAMS
        End Get
        Set(ByVal Value As Int16)
            mvarAcOpeningThroughCAMS = Value
        End Set
    End Property
    Private mvarNoOfWithPerMonth As Int16
    Public Property NoOfWithPerMonth() As Int16
        Get
            Return mvarNoOfWithPerMonth
        End Get
        Set(ByVal Value As Int16)
            mvarNoOfWithPerMonth = Value
        End Set
    End Property
    Private mvarDisAcNoByUser As Byte
    ''' <summary>
    ''' This is stored as a Byte, so only 0 to 255 can be assigned.
    ''' </summary>
    Public Property DisAcNoByUser() As Byte
        Get
            Return mvarDisAcNoByUser
        End Get
        Set(ByVal Value As Byte)
            mvarDisAcNoByUser = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter omits ByVal, but Visual Basic passes by value by default, so it behaves like the
    ''' other setters.
    ''' </summary>
    Private mvarSubsidyGLAccount As Double
    Public Property SubsidyGLAccount As Double
        Get
            Return mvarSubsidyGLAccount
        End Get
        Set(value As Double)
            mvarSubsidyGLAccount = value
        End Set
    End Property
    ''' <summary>
    ''' SubsidyAcType is an Int16 like Code and is set independently of SubsidyGLAccount and
    ''' SubsidyApplicable.
    ''' </summary>
    Private mvarSubsidyAcType As Int16
    Public Property SubsidyAcType() As Int16
        Get
            Return mvarSubsidyAcType
        End Get
        Set(ByVal Value As Int16)
            mvarSubsidyAcType = Value
        End Set
    End Property
    Private mvarChqpgList As String
    ''' <summary>
    ''' This is Nothing until set, so code that splits or searches it must handle Nothing first.
    ''' </summary>
    Public Property ChqpgList() As String
        Get
            Return mvarChqpgList
        End Get
        Set(ByVal Value As String)
            mvarChqpgList = Value
        End Set
    End Property

    ''' <summary>
    ''' The IB group pairs an Int16 switch with a Decimal limit for Cash, Clg and Trf, alongside
    ''' CheckIBLimit and IBPeriod. All eight are set independently, so a limit stays stored while
    ''' its switch is 0.
    ''' </summary>
    Private mvarCheckIBLimit As Int16
    Public Property CheckIBLimit() As Int16
        Get
            Return mvarCheckIBLimit
        End Get
        Set(ByVal Value As Int16)
            mvarCheckIBLimit = Value
        End Set
    End Property
    Private mvarIBPeriod As Int16
    Public Property IBPeriod() As Int16
        Get
            Return mvarIBPeriod
        End Get
        Set(ByVal Value As Int16)
            mvarIBPeriod = Value
        End Set
    End Property
    Private mvarIBCashRec As Int16
    Public Property IBCashRec() As Int16
        Get
            Return mvarIBCashRec
        End Get
        Set(ByVal Value As Int16)
            mvarIBCashRec = Value
        End Set
    End Property

    Private mvarIBCashLimit As Decimal
    Public Property IBCashLimit() As Decimal
        Get
            Return mvarIBCashLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarIBCashLimit = Value
        End Set
    End Property
    Private mvarIBClgRec As Int16
    Public Property IBClgRec() As Int16
        Get
            Return mvarIBClgRec
        End Get
        Set(ByVal Value As Int16)
            mvarIBClgRec = Value
        End Set
    End Property

    Private mvarIBClgLimit As Decimal
    Public Property IBClgLimit() As Decimal
        Get
            Return mvarIBClgLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarIBClgLimit = Value
        End Set
    End Property
    Private mvarIBTrfRec As Int16
    Public Property IBTrfRec() As Int16
        Get
            Return mvarIBTrfRec
        End Get
        Set(ByVal Value As Int16)
            mvarIBTrfRec = Value
        End Set
    End Property

    Private mvarIBTrfLimit As Decimal
    Public Property IBTrfLimit() As Decimal
        Get
            Return mvarIBTrfLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarIBTrfLimit = Value
        End Set
    End Property
    Private mvarPreRateSelNotReq As Int16
    Public Property PreRateSelNotReq() As Int16
        Get
            Return mvarPreRateSelNotReq
        End Get
        Set(ByVal Value As Int16)
            mvarPreRateSelNotReq = Value
        End Set
    End Property

    ''' <summary>
    ''' AllowedToOpenOnlyOneAc and FDRenewalRequestAllowed are independent Int16 switches.
    ''' </summary>
    Private mvarAllowedToOpenOnlyOneAc As Int16
    Public Property AllowedToOpenOnlyOneAc() As Int16
        Get
            Return mvarAllowedToOpenOnlyOneAc
        End Get
        Set(ByVal Value As Int16)
            mvarAllowedToOpenOnlyOneAc = Value
        End Set
    End Property
    Private mvarFDRenewalRequestAllowed As Int16
    Public Property FDRenewalRequestAllowed() As Int16
        Get
            Return mvarFDRenewalRequestAllowed
        End Get
        Set(ByVal Value As Int16)
            mvarFDRenewalRequestAllowed = Value
        End Set
    End Property

    ''' <summary>
    ''' InMultipleOfInstAmt is an Int16 switch separate from MultipleOfInstallment at the top, and
    ''' setting one does not change the other.
    ''' </summary>
    Private mvarInMultipleOfInstAmt As Int16
    Public Property InMultipleOfInstAmt() As Int16
        Get
            Return mvarInMultipleOfInstAmt
        End Get
        Set(ByVal Value As Int16)
            mvarInMultipleOfInstAmt = Value
        End Set
    End Property

    ''' <summary>
    ''' GetListByBaseType takes its own pForIslamic argument and never reads this property, so
    ''' callers must pass that flag themselves.
    ''' </summary>
    Private mvarIslamicBankingSubType As Int16
    Public Property IslamicBankingSubType() As Int16
        Get
            Return mvarIslamicBankingSubType
        End Get
        Set(ByVal Value As Int16)
            mvarIslamicBankingSubType = Value
        End Set
    End Property

#End Region
End Class
