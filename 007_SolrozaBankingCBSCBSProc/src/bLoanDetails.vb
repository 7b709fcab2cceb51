Option Strict Off
Option Explicit On

Imports System.Configuration
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' An instance carries the state of one loan account between calls: most methods read or change the
''' property fields, rsMain, bDataChanged and the two public collections, so calls made on one
''' instance affect each other.
''' </summary>
Public Class bLoanDetails
    Inherits BusinessCommon
    Implements IDisposable
    ''' <summary>
    ''' Set by the first Dispose call so that the cleanup in Dispose(Boolean) runs once; later
    ''' Dispose calls do nothing.
    ''' </summary>
    Private disposed As Boolean = False

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in the catch blocks, so a wrapped exception
    ''' names both this class and the method it came from.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLoanDetails"


    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarInstalmentAmount As Decimal
    Private mvarPrinciple As Decimal
    Private mvarDuePrinciple As Decimal
    Private mvarDueInterest As Decimal
    Private mvarDueCharges As Decimal
    Private mvarRecPrinciple As Decimal
    Private mvarRecInterest As Decimal
    Private mvarRecCharges As Decimal
    Private mvarOverDue1 As Decimal
    Private mvarOverDue2 As Decimal
    Private mvarOverDue3 As Decimal
    Private mvarOverdue4 As Decimal
    Private mvarOverdue5 As Decimal
    ''' <summary>
    ''' The date fields are Object so that they can hold DBNull.Value. FillProperties stores
    ''' DBNull.Value for a null date column, and FillRs writes it back unchanged because
    ''' IsNothing(DBNull.Value) is False.
    ''' </summary>
    Private mvarFirstInstDate As Object
    Private mvarNextInstDate As Object
    Private mvarLastDisbDate As Object
    Private mvarNumberOfInst As Integer
    Private mvarDueInstalment As Integer
    Private mvarPaidInstalment As Integer
    Private mvarInstFrequency As Short
    Private mvarInstallmentType As Short
    Private mvarDueSilentInterest As Decimal
    Private mvarRecSilentInterest As Decimal
    Private mvarDueSilentPenal As Decimal
    Private mvarDueSilentCharges As Decimal
    Private mvarDuePenal As Decimal
    Private mvarRecPenal As Decimal
    Private mvarLoanMaturityDate As Object
    Private mvarShadowPrinciple As Decimal
    Private mvarShadowInterest As Decimal
    Private mvarShadowPenal As Decimal
    Private mvarShadowCharges As Decimal
    Private mvarLoanType As Short
    Private mvarGracePrdReq As Boolean
    Private mvarGracePeriod As Integer
    Private mvarSlabReq As Boolean

    ''' <summary>
    ''' Declared with upper bound 5, so each array has six slots (0 to 5). FillProperties and FillRs
    ''' use only slots 0 to 4, mapping slot k to columns Inst(k+1) and InstAmt(k+1); slot 5 is never
    ''' loaded or saved.
    ''' </summary>
    Private mvarNoOfInst1(5) As Integer
    Private mvarInstAmount1(5) As Decimal
    Private mvarLoanRepPattern As String
    ''' <summary>
    ''' Read by InsertUpdateRecord: only Modify combined with Update mode runs RecordChanges and the
    ''' shortcut that skips the write when nothing tracked changed.
    ''' </summary>
    Public AddEdit As AcAddEditEnum
    ''' <summary>
    ''' Operator stored with every change-history entry that RecordChanges and UpdateDisbSchd write.
    ''' </summary>
    Public LastCorrectionOpr As Integer
    ''' <summary>
    ''' Shared flag. RecordChanges only ever sets it to True, so a True left by an earlier call
    ''' carries over. UpdateDisbSchd resets it for each disbursement, so after that method it
    ''' reflects the last item only.
    ''' </summary>
    Public bDataChanged As Boolean
    ''' <summary>
    ''' Change-history batch used by RecordChanges. When it is zero, RecordChanges draws a new
    ''' number and stores it here, so later calls on the same instance log under the same batch
    ''' until a caller resets it.
    ''' </summary>
    Public CorrectionBatchNumber As Integer
    ''' <summary>
    ''' Added to whichever slab rate is chosen in UpdateLoanRepaySch and GenerateNewSchd. For
    ''' example, a slab rate of 10 plus 1.5 here gives 11.5, which is then divided by 1200 for the
    ''' per-period rate.
    ''' </summary>
    Public ApplPLRRate As Decimal

    ''' <summary>
    ''' Caller-filled repayment rows, read 1-based by UpdateLoanRepaySch. Each row's Status decides
    ''' whether it is written (Active) or removed (Deleted); CreateNewRepaySchedule passes it on in
    ''' Insert mode.
    ''' </summary>
    Public MyLoanRepaymentSchColl As New bLoanRepaymentSchColl
    ''' <summary>
    ''' Caller-filled disbursement rows. UpdateDisbSchd compares and writes them, and
    ''' isValidTotDisbAmt sums their DisbAmount against the stored principle.
    ''' </summary>
    Public myDisbSchdColl As New bDisbursementColl
    ''' <summary>
    ''' Account number that UpdateDisbSchd uses to look up stored disbursements. It is separate from
    ''' Acno and stays 0 unless the caller sets it.
    ''' </summary>
    Public dblAcNo As Double
    ''' <summary>
    ''' Message output of the validators and of GenerateChargesVoucher. IsValidNewRepaySchd and the
    ''' other checks join resource messages with a trailing '|', and one branch appends to the
    ''' existing text, so a reused instance can still hold earlier messages.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' AccountName, CurrencyCode and AlphaCode are filled by IsValidNewRepaySchd from the account
    ''' record when that record is found; otherwise they keep their previous values.
    ''' </summary>
    Public AccountName As String
    Public CurrencyCode As String
    Public AlphaCode As String

    Private mvarLateIntDue As Decimal
    Private mvarLateIntRec As Decimal
    Private mvarSubsidyAmount As Decimal

    Private mvarInitialPayment As Decimal
    Private mvarTerminalValue As Decimal
    Private mvarAMSAllotementNo As String
    Private mvarAMSStatus As Short
    Private mvarOwnedBy As Short

    Private mvarServiceChgPer As Decimal
    Private mvarProcessingChgPattern As Integer
    Private mvarProcessingCharges As Decimal
    Private mvarModeofProcessChg As Short
    Private mvarprocessingChgAcNo As Double
    Private mvarIntRevers As Byte
    Private mvarIntFreq As Short
    Private mvarLoanDepCode As Short
    Private mvarDepAmount As Decimal
    Private mvarisConsortium As Boolean
    Private mvarTotalLoanAmt As Decimal
    Private mvarRespStatus As Short
    Private mvarBalloonPercAmt As Short
    Private mvarBalloonValue As Decimal
    Private mvarNoOfBalloonPayments As Integer
    Private mvarUnEarnedProfitRebat As Decimal
    Private mvarBankProfitShare As Decimal
    Private mvarCustomerProfitShare As Decimal
    Private mvarProfitCollectionFreq As Short
    Private mvarConsortiumRefAcNo As Long

    ''' <summary>
    ''' Loan-details table returned by dLoanDetails.GetRecord. Row 0 is the working row:
    ''' FillProperties reads it, FillRs writes it, RecordChanges reads the stored values from it
    ''' before FillRs runs, and ReverseCorrectionDetails edits it by column ordinal.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row used by InsertUpdateRecord to append a new row and by FillRs as a handle on Rows(0).
    ''' FillRs always targets row 0, not whichever row was last appended.
    ''' </summary>
    Private dr As DataRow

    ''' <summary>
    ''' Chooses the working date through FetchWorkingDate for the slab-rate lookup, change-history
    ''' dates, UpdateDisbSchd and the overdue report.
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
    ''' Key for GetRecord, the rate lookup, the schedule numbers and the account checks.
    ''' UpdateDisbSchd uses dblAcNo instead.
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
    ''' Fixed amount given to every generated repayment row. GenerateNewSchd also divides the
    ''' recovered amount by it to count how many instalments are already covered.
    ''' </summary>
    Public Property InstalmentAmount() As Decimal
        Get
            InstalmentAmount = mvarInstalmentAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarInstalmentAmount = Value
        End Set
    End Property
    ''' <summary>
    ''' Loan amount used as the PPmt present value in UpdateLoanRepaySch and as the default amount
    ''' to schedule in GenerateNewSchd. CreateNewRepaySchedule treats a value the caller sets here
    ''' as an increment to the stored principle.
    ''' </summary>
    Public Property Principle() As Decimal
        Get
            Principle = mvarPrinciple
        End Get
        Set(ByVal Value As Decimal)
            mvarPrinciple = Value
        End Set
    End Property
    Public Property DuePrinciple() As Decimal
        Get
            DuePrinciple = mvarDuePrinciple
        End Get
        Set(ByVal Value As Decimal)
            mvarDuePrinciple = Value
        End Set
    End Property
    Public Property DueInterest() As Decimal
        Get
            DueInterest = mvarDueInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarDueInterest = Value
        End Set
    End Property
    Public Property DueCharges() As Decimal
        Get
            DueCharges = mvarDueCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarDueCharges = Value
        End Set
    End Property
    ''' <summary>
    ''' Together with RecInterest, gives the recovered amount that GenerateNewSchd turns into a
    ''' count of covered instalments; only RecPrinciple counts for non-zero instalment types.
    ''' </summary>
    Public Property RecPrinciple() As Decimal
        Get
            RecPrinciple = mvarRecPrinciple
        End Get
        Set(ByVal Value As Decimal)
            mvarRecPrinciple = Value
        End Set
    End Property
    Public Property RecInterest() As Decimal
        Get
            RecInterest = mvarRecInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarRecInterest = Value
        End Set
    End Property
    Public Property RecCharges() As Decimal
        Get
            RecCharges = mvarRecCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarRecCharges = Value
        End Set
    End Property
    Public Property OverDue1() As Decimal
        Get
            OverDue1 = mvarOverDue1
        End Get
        Set(ByVal Value As Decimal)
            mvarOverDue1 = Value
        End Set
    End Property
    Public Property OverDue2() As Decimal
        Get
            OverDue2 = mvarOverDue2
        End Get
        Set(ByVal Value As Decimal)
            mvarOverDue2 = Value
        End Set
    End Property
    Public Property OverDue3() As Decimal
        Get
            OverDue3 = mvarOverDue3
        End Get
        Set(ByVal Value As Decimal)
            mvarOverDue3 = Value
        End Set
    End Property
    Public Property Overdue4() As Decimal
        Get
            Overdue4 = mvarOverdue4
        End Get
        Set(ByVal Value As Decimal)
            mvarOverdue4 = Value
        End Set
    End Property
    Public Property Overdue5() As Decimal
        Get
            Overdue5 = mvarOverdue5
        End Get
        Set(ByVal Value As Decimal)
            mvarOverdue5 = Value
        End Set
    End Property
    ''' <summary>
    ''' Base date for instalment dates in GenerateNewSchd outside the grouped bank natures, and the
    ''' start date that is converted when region-calendar dates are enabled.
    ''' </summary>
    Public Property FirstInstDate() As Object
        Get
            FirstInstDate = mvarFirstInstDate
        End Get
        Set(ByVal Value As Object)
            mvarFirstInstDate = Value
        End Set
    End Property
    Public Property NextInstDate() As Object
        Get
            NextInstDate = mvarNextInstDate
        End Get
        Set(ByVal Value As Object)
            mvarNextInstDate = Value
        End Set
    End Property
    Public Property LastDisbDate() As Object
        Get
            LastDisbDate = mvarLastDisbDate
        End Get
        Set(ByVal Value As Object)
            mvarLastDisbDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Planned instalment count. GenerateNewSchd writes this many rows plus any moratorium rows and
    ''' uses it as the PPmt period count.
    ''' </summary>
    Public Property NumberOfInst() As Integer
        Get
            NumberOfInst = mvarNumberOfInst
        End Get
        Set(ByVal Value As Integer)
            mvarNumberOfInst = Value
        End Set
    End Property
    ''' <summary>
    ''' DueInstalment and PaidInstalment shift the instalment dates for the grouped bank natures in
    ''' GenerateNewSchd and decide the counters it passes to UpdateLoanInfo.
    ''' </summary>
    Public Property DueInstalment() As Integer
        Get
            DueInstalment = mvarDueInstalment
        End Get
        Set(ByVal Value As Integer)
            mvarDueInstalment = Value
        End Set
    End Property
    Public Property PaidInstalment() As Integer
        Get
            PaidInstalment = mvarPaidInstalment
        End Get
        Set(ByVal Value As Integer)
            mvarPaidInstalment = Value
        End Set
    End Property
    ''' <summary>
    ''' Instalment spacing for GenerateNewSchd: values divisible by 30 are counted in months (30
    ''' gives 1 month, 90 gives 3) and other values in days.
    ''' </summary>
    Public Property InstFrequency() As Short
        Get
            InstFrequency = mvarInstFrequency
        End Get
        Set(ByVal Value As Short)
            mvarInstFrequency = Value
        End Set
    End Property
    ''' <summary>
    ''' RecordChanges writes 0 as "Equated" and any other value as "Normal" in the history text. The
    ''' schedule code splits on this value: type 0 uses PPmt, other types use flat principal
    ''' instalments with interest on the remaining balance.
    ''' </summary>
    Public Property InstallmentType() As Short
        Get
            InstallmentType = mvarInstallmentType
        End Get
        Set(ByVal Value As Short)
            mvarInstallmentType = Value
        End Set
    End Property
    Public Property DueSilentInterest() As Decimal
        Get
            DueSilentInterest = mvarDueSilentInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarDueSilentInterest = Value
        End Set
    End Property
    Public Property RecSilentInterest() As Decimal
        Get
            RecSilentInterest = mvarRecSilentInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarRecSilentInterest = Value
        End Set
    End Property
    Public Property DueSilentPenal() As Decimal
        Get
            DueSilentPenal = mvarDueSilentPenal
        End Get
        Set(ByVal Value As Decimal)
            mvarDueSilentPenal = Value
        End Set
    End Property
    Public Property DueSilentCharges() As Decimal
        Get
            DueSilentCharges = mvarDueSilentCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarDueSilentCharges = Value
        End Set
    End Property
    Public Property DuePenal() As Decimal
        Get
            DuePenal = mvarDuePenal
        End Get
        Set(ByVal Value As Decimal)
            mvarDuePenal = Value
        End Set
    End Property
    Public Property RecPenal() As Decimal
        Get
            RecPenal = mvarRecPenal
        End Get
        Set(ByVal Value As Decimal)
            mvarRecPenal = Value
        End Set
    End Property
    Public Property LoanMaturityDate() As Object
        Get
            LoanMaturityDate = mvarLoanMaturityDate
        End Get
        Set(ByVal Value As Object)
            mvarLoanMaturityDate = Value
        End Set
    End Property
    Public Property LoanRepPattern() As String
        Get
            LoanRepPattern = mvarLoanRepPattern
        End Get
        Set(ByVal Value As String)
            mvarLoanRepPattern = Value
        End Set
    End Property
    Public Property ShadowPrinciple() As Decimal
        Get
            ShadowPrinciple = mvarShadowPrinciple
        End Get
        Set(ByVal Value As Decimal)
            mvarShadowPrinciple = Value
        End Set
    End Property
    Public Property ShadowInterest() As Decimal
        Get
            ShadowInterest = mvarShadowInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarShadowInterest = Value
        End Set
    End Property
    Public Property ShadowPenal() As Decimal
        Get
            ShadowPenal = mvarShadowPenal
        End Get
        Set(ByVal Value As Decimal)
            mvarShadowPenal = Value
        End Set
    End Property
    Public Property ShadowCharges() As Decimal
        Get
            ShadowCharges = mvarShadowCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarShadowCharges = Value
        End Set
    End Property
    Public Property LoanType() As Short
        Get
            LoanType = mvarLoanType
        End Get
        Set(ByVal Value As Short)
            mvarLoanType = Value
        End Set
    End Property

    Public Property GracePrdReq() As Boolean
        Get
            GracePrdReq = mvarGracePrdReq
        End Get
        Set(ByVal Value As Boolean)
            mvarGracePrdReq = Value
        End Set
    End Property
    ''' <summary>
    ''' The property is Short while the field is Integer. Set widens the value and Get narrows it,
    ''' so a stored value outside the Short range raises OverflowException when it is read.
    ''' </summary>
    Public Property GracePeriod() As Short
        Get
            GracePeriod = mvarGracePeriod
        End Get
        Set(ByVal Value As Short)
            mvarGracePeriod = Value
        End Set
    End Property

    Public Property SlabReq() As Boolean
        Get
            SlabReq = mvarSlabReq
        End Get
        Set(ByVal Value As Boolean)
            mvarSlabReq = Value
        End Set
    End Property

    ''' <summary>
    ''' Default property, so indexing an instance directly, as in obj(2), reads slot 2 of the
    ''' instalment-count array. Any index outside 0 to 5 throws IndexOutOfRangeException.
    ''' </summary>
    Default Public Property NoOfInst1(ByVal i As Integer) As Integer
        Get
            NoOfInst1 = mvarNoOfInst1(i)
        End Get
        Set(ByVal Value As Integer)
            mvarNoOfInst1(i) = Value
        End Set
    End Property

    ''' <summary>
    ''' Slot 0 is also read by UpdateLoanRepaySch: a first repayment row whose amount equals a
    ''' positive InstAmount1(0) keeps that amount instead of InstalmentAmount.
    ''' </summary>
    Public Property InstAmount1(ByVal i As Integer) As Decimal
        Get
            InstAmount1 = mvarInstAmount1(i)
        End Get
        Set(ByVal Value As Decimal)
            mvarInstAmount1(i) = Value
        End Set
    End Property

    Property LateIntDue() As Decimal
        Get
            LateIntDue = mvarLateIntDue
        End Get
        Set(ByVal Value As Decimal)
            mvarLateIntDue = Value
        End Set
    End Property

    Property LateIntRec() As Decimal
        Get
            Dim result As Decimal
            result = mvarLateIntRec
            LateIntRec = result
        End Get
        Set(ByVal Value As Decimal)
            mvarLateIntRec = Value
        End Set
    End Property

    Property SubsidyAmount() As Decimal
        Get
            Dim result As Decimal
            result = mvarSubsidyAmount
            SubsidyAmount = result
        End Get
        Set(ByVal Value As Decimal)
            mvarSubsidyAmount = Value
        End Set
    End Property

    Property InitialPayment() As Decimal
        Get
            InitialPayment = mvarInitialPayment
        End Get
        Set(ByVal Value As Decimal)
            mvarInitialPayment = Value
        End Set
    End Property

    Property TerminalValue() As Decimal
        Get
            TerminalValue = mvarTerminalValue
        End Get
        Set(ByVal Value As Decimal)
            mvarTerminalValue = Value
        End Set
    End Property

    Property AMSAllotementNo() As String
        Get
            AMSAllotementNo = mvarAMSAllotementNo
        End Get
        Set(ByVal Value As String)
            mvarAMSAllotementNo = Value
        End Set
    End Property

    Property AMSStatus() As Short
        Get
            AMSStatus = mvarAMSStatus
        End Get
        Set(ByVal Value As Short)
            mvarAMSStatus = Value
        End Set
    End Property

    Property OwnedBy() As Short
        Get
            OwnedBy = mvarOwnedBy
        End Get
        Set(ByVal Value As Short)
            mvarOwnedBy = Value
        End Set
    End Property

    Public Property ServiceChgPer() As Decimal
        Get
            ServiceChgPer = mvarServiceChgPer
        End Get
        Set(ByVal Value As Decimal)
            mvarServiceChgPer = Value
        End Set
    End Property

    Public Property ProcessingChgPattern() As Integer
        Get
            ProcessingChgPattern = mvarProcessingChgPattern
        End Get
        Set(ByVal Value As Integer)
            mvarProcessingChgPattern = Value
        End Set
    End Property

    Public Property ProcessingCharges() As Decimal
        Get
            ProcessingCharges = mvarProcessingCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarProcessingCharges = Value
        End Set
    End Property

    Public Property ModeofProcessChg() As Short
        Get
            ModeofProcessChg = mvarModeofProcessChg
        End Get
        Set(ByVal Value As Short)
            mvarModeofProcessChg = Value
        End Set
    End Property

    Public Property processingChgAcNo() As Double
        Get
            processingChgAcNo = mvarprocessingChgAcNo
        End Get
        Set(ByVal Value As Double)
            mvarprocessingChgAcNo = Value
        End Set
    End Property

    Public Property IntFreq() As Short
        Get
            IntFreq = mvarIntFreq
        End Get
        Set(ByVal Value As Short)
            mvarIntFreq = Value
        End Set
    End Property

    Public Property IntRevers() As Byte
        Get
            IntRevers = mvarIntRevers
        End Get
        Set(ByVal Value As Byte)
            mvarIntRevers = Value
        End Set
    End Property

    Public Property LoanDepCode() As Short
        Get
            LoanDepCode = mvarLoanDepCode
        End Get
        Set(ByVal Value As Short)
            mvarLoanDepCode = Value
        End Set
    End Property

    Public Property DepAmount() As Decimal
        Get
            DepAmount = mvarDepAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarDepAmount = Value
        End Set
    End Property

    Public Property isConsortium() As Boolean
        Get
            isConsortium = mvarisConsortium
        End Get
        Set(ByVal Value As Boolean)
            mvarisConsortium = Value
        End Set
    End Property

    Public Property TotalLoanAmt() As Decimal
        Get
            TotalLoanAmt = mvarTotalLoanAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarTotalLoanAmt = Value
        End Set
    End Property
    Public Property RespStatus() As Short
        Get
            RespStatus = mvarRespStatus
        End Get
        Set(ByVal Value As Short)
            mvarRespStatus = Value
        End Set
    End Property

    Public Property BalloonPercAmt() As Short
        Get
            BalloonPercAmt = mvarBalloonPercAmt
        End Get
        Set(ByVal Value As Short)
            mvarBalloonPercAmt = Value
        End Set
    End Property

    Public Property BalloonValue() As Decimal
        Get
            BalloonValue = mvarBalloonValue
        End Get
        Set(ByVal Value As Decimal)
            mvarBalloonValue = Value
        End Set
    End Property

    Public Property NoOfBalloonPayments() As Integer
        Get
            NoOfBalloonPayments = mvarNoOfBalloonPayments
        End Get
        Set(ByVal Value As Integer)
            mvarNoOfBalloonPayments = Value
        End Set
    End Property

    Public Property UnEarnedProfitRebat() As Decimal
        Get
            UnEarnedProfitRebat = mvarUnEarnedProfitRebat
        End Get
        Set(ByVal Value As Decimal)
            mvarUnEarnedProfitRebat = Value
        End Set
    End Property

    Public Property BankProfitShare() As Decimal
        Get
            BankProfitShare = mvarBankProfitShare
        End Get
        Set(ByVal Value As Decimal)
            mvarBankProfitShare = Value
        End Set
    End Property

    Public Property CustomerProfitShare() As Decimal
        Get
            CustomerProfitShare = mvarCustomerProfitShare
        End Get
        Set(ByVal Value As Decimal)
            mvarCustomerProfitShare = Value
        End Set
    End Property

    ''' <summary>
    ''' The property is Decimal while the field is Short. With Option Strict Off the setter converts
    ''' implicitly, rounding any fraction to a whole number and raising OverflowException outside
    ''' the Short range.
    ''' </summary>
    Public Property ProfitCollectionFreq() As Decimal
        Get
            ProfitCollectionFreq = mvarProfitCollectionFreq
        End Get
        Set(ByVal Value As Decimal)
            mvarProfitCollectionFreq = Value
        End Set
    End Property
    Public Property ConsortiumRefAcNo() As Long
        Get
            ConsortiumRefAcNo = mvarConsortiumRefAcNo
        End Get
        Set(ByVal Value As Long)
            mvarConsortiumRefAcNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the fields, turning each DBNull into 0, False, an empty string,
    ''' or DBNull.Value for dates. GetRecord must have loaded at least one row first; on an empty
    ''' table Rows(0) throws, and the error is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            ' With Option Strict Off, the Object from IIf is converted to the property type on
            ' assignment. A stored value outside a Short or Byte property's range throws
            ' OverflowException, which surfaces through LANVOVEXError.
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
            InstalmentAmount = IIf(IsDBNull(rsMain.Rows(0).Item("InstalmentAmount")), 0, rsMain.Rows(0).Item("InstalmentAmount"))
            Principle = IIf(IsDBNull(rsMain.Rows(0).Item("Principle")), 0, rsMain.Rows(0).Item("Principle"))
            DuePrinciple = IIf(IsDBNull(rsMain.Rows(0).Item("DuePrinciple")), 0, rsMain.Rows(0).Item("DuePrinciple"))
            DueInterest = IIf(IsDBNull(rsMain.Rows(0).Item("DueInterest")), 0, rsMain.Rows(0).Item("DueInterest"))
            DueCharges = IIf(IsDBNull(rsMain.Rows(0).Item("DueCharges")), 0, rsMain.Rows(0).Item("DueCharges"))
            RecPrinciple = IIf(IsDBNull(rsMain.Rows(0).Item("RecPrinciple")), 0, rsMain.Rows(0).Item("RecPrinciple"))
            RecInterest = IIf(IsDBNull(rsMain.Rows(0).Item("RecInterest")), 0, rsMain.Rows(0).Item("RecInterest"))
            RecCharges = IIf(IsDBNull(rsMain.Rows(0).Item("RecCharges")), 0, rsMain.Rows(0).Item("RecCharges"))
            OverDue1 = IIf(IsDBNull(rsMain.Rows(0).Item("OverDue1")), 0, rsMain.Rows(0).Item("OverDue1"))
            OverDue2 = IIf(IsDBNull(rsMain.Rows(0).Item("OverDue2")), 0, rsMain.Rows(0).Item("OverDue2"))
            OverDue3 = IIf(IsDBNull(rsMain.Rows(0).Item("OverDue3")), 0, rsMain.Rows(0).Item("OverDue3"))
            Overdue4 = IIf(IsDBNull(rsMain.Rows(0).Item("Overdue4")), 0, rsMain.Rows(0).Item("Overdue4"))
            Overdue5 = IIf(IsDBNull(rsMain.Rows(0).Item("Overdue5")), 0, rsMain.Rows(0).Item("Overdue5"))
            ' A null date stays DBNull.Value rather than Nothing, which lets FillRs write it back
            ' as null without any special case.
            FirstInstDate = IIf(IsDBNull(rsMain.Rows(0).Item("FirstInstDate")), DBNull.Value, rsMain.Rows(0).Item("FirstInstDate"))
            NextInstDate = IIf(IsDBNull(rsMain.Rows(0).Item("NextInstDate")), DBNull.Value, rsMain.Rows(0).Item("NextInstDate"))
            LastDisbDate = IIf(IsDBNull(rsMain.Rows(0).Item("LastDisbDate")), DBNull.Value, rsMain.Rows(0).Item("LastDisbDate"))
            NumberOfInst = IIf(IsDBNull(rsMain.Rows(0).Item("NumberOfInst")), 0, rsMain.Rows(0).Item("NumberOfInst"))
            DueInstalment = IIf(IsDBNull(rsMain.Rows(0).Item("DueInstalment")), 0, rsMain.Rows(0).Item("DueInstalment"))
            PaidInstalment = IIf(IsDBNull(rsMain.Rows(0).Item("PaidInstalment")), 0, rsMain.Rows(0).Item("PaidInstalment"))
            InstFrequency = IIf(IsDBNull(rsMain.Rows(0).Item("InstFrequency")), 0, rsMain.Rows(0).Item("InstFrequency"))
            InstallmentType = IIf(IsDBNull(rsMain.Rows(0).Item("InstallmentType")), 0, rsMain.Rows(0).Item("InstallmentType"))
            DueSilentInterest = IIf(IsDBNull(rsMain.Rows(0).Item("DueSilentInterest")), 0, rsMain.Rows(0).Item("DueSilentInterest"))
            RecSilentInterest = IIf(IsDBNull(rsMain.Rows(0).Item("RecSilentInterest")), 0, rsMain.Rows(0).Item("RecSilentInterest"))
            DueSilentPenal = IIf(IsDBNull(rsMain.Rows(0).Item("DueSilentPenal")), 0, rsMain.Rows(0).Item("DueSilentPenal"))
            DueSilentCharges = IIf(IsDBNull(rsMain.Rows(0).Item("DueSilentCharges")), 0, rsMain.Rows(0).Item("DueSilentCharges"))
            DuePenal = IIf(IsDBNull(rsMain.Rows(0).Item("DuePenal")), 0, rsMain.Rows(0).Item("DuePenal"))
            RecPenal = IIf(IsDBNull(rsMain.Rows(0).Item("RecPenal")), 0, rsMain.Rows(0).Item("RecPenal"))
            ' Read without a null check; a null maturity date is simply held as DBNull.Value, the
            ' same result the IIf lines give for the other dates.
            LoanMaturityDate = rsMain.Rows(0).Item("LoanMaturityDate")
            LoanRepPattern = IIf(IsDBNull(rsMain.Rows(0).Item("LoanRepPattern")), "", rsMain.Rows(0).Item("LoanRepPattern"))
            ShadowPrinciple = IIf(IsDBNull(rsMain.Rows(0).Item("ShadowPrinciple")), 0, rsMain.Rows(0).Item("ShadowPrinciple"))
            ShadowInterest = IIf(IsDBNull(rsMain.Rows(0).Item("ShadowInterest")), 0, rsMain.Rows(0).Item("ShadowInterest"))
            ShadowPenal = IIf(IsDBNull(rsMain.Rows(0).Item("ShadowPenal")), 0, rsMain.Rows(0).Item("ShadowPenal"))
            ShadowCharges = IIf(IsDBNull(rsMain.Rows(0).Item("ShadowCharges")), 0, rsMain.Rows(0).Item("ShadowCharges"))
            LoanType = IIf(IsDBNull(rsMain.Rows(0).Item("LoanType")), 0, rsMain.Rows(0).Item("LoanType"))
            ' The column is named gracePeriodReq while the property is GracePrdReq; FillRs writes
            ' to the same column name.
            GracePrdReq = IIf(IsDBNull(rsMain.Rows(0).Item("gracePeriodReq")), False, rsMain.Rows(0).Item("gracePeriodReq"))
            GracePeriod = IIf(IsDBNull(rsMain.Rows(0).Item("GracePeriod")), 0, rsMain.Rows(0).Item("GracePeriod"))
            SlabReq = IIf(IsDBNull(rsMain.Rows(0).Item("SlabReq")), False, rsMain.Rows(0).Item("SlabReq"))

            Dim i As Integer
            ' Columns Inst1 to Inst5 fill slots 0 to 4 through the default indexer; for example, i
            ' = 2 reads column Inst3. The InstAmt loop below follows the same mapping.
            For i = 0 To 4
                NoOfInst1(i) = IIf(IsDBNull(rsMain.Rows(0)("Inst" & i + 1)), 0, rsMain.Rows(0)("Inst" & i + 1))
            Next

            For i = 0 To 4
                InstAmount1(i) = IIf(IsDBNull(rsMain.Rows(0)("InstAmt" & i + 1)), 0, rsMain.Rows(0)("InstAmt" & i + 1))
            Next

            LateIntDue = IIf(IsDBNull(rsMain.Rows(0)("LateIntDue")), 0, rsMain.Rows(0).Item("LateIntDue"))
            LateIntRec = IIf(IsDBNull(rsMain.Rows(0)("LateIntRec")), 0, rsMain.Rows(0).Item("LateIntRec"))
            SubsidyAmount = IIf(IsDBNull(rsMain.Rows(0).Item("SubsidyAmount")), 0, rsMain.Rows(0).Item("SubsidyAmount"))

            ' These five fields are assigned directly instead of through their properties, with
            ' the same null defaults (0 or an empty string) as the IIf lines.
            If rsMain.Rows(0).IsNull("InitialPayment") Then
                mvarInitialPayment = 0
            Else
                mvarInitialPayment = rsMain.Rows(0).Item("InitialPayment")
            End If

            If rsMain.Rows(0).IsNull("TerminalValue") Then
                mvarTerminalValue = 0
            Else
                mvarTerminalValue = rsMain.Rows(0).Item("TerminalValue")
            End If

            If rsMain.Rows(0).IsNull("AMSAllotementNo") Then
                mvarAMSAllotementNo = ""
            Else
                mvarAMSAllotementNo = rsMain.Rows(0).Item("AMSAllotementNo")
            End If

            If rsMain.Rows(0).IsNull("AMSStatus") Then
                mvarAMSStatus = 0
            Else
                mvarAMSStatus = rsMain.Rows(0).Item("AMSStatus")
            End If

            If rsMain.Rows(0).IsNull("OwnedBy") Then
                mvarOwnedBy = 0
            Else
                mvarOwnedBy = rsMain.Rows(0).Item("OwnedBy")
            End If

            ServiceChgPer = IIf(IsDBNull(rsMain.Rows(0).Item("ServiceChgPer")), 0, rsMain.Rows(0).Item("ServiceChgPer"))
            ProcessingChgPattern = IIf(IsDBNull(rsMain.Rows(0).Item("ProcessingChgPattern")), 0, rsMain.Rows(0).Item("ProcessingChgPattern"))
            ProcessingCharges = IIf(IsDBNull(rsMain.Rows(0).Item("ProcessingCharges")), 0, rsMain.Rows(0).Item("ProcessingCharges"))
            ModeofProcessChg = IIf(IsDBNull(rsMain.Rows(0).Item("ModeofProcessChg")), 0, rsMain.Rows(0).Item("ModeofProcessChg"))
            processingChgAcNo = IIf(IsDBNull(rsMain.Rows(0).Item("processingChgAcNo")), 0, rsMain.Rows(0).Item("processingChgAcNo"))
            IntFreq = IIf(IsDBNull(rsMain.Rows(0).Item("IntFreq")), 0, rsMain.Rows(0).Item("IntFreq"))
            IntRevers = IIf(IsDBNull(rsMain.Rows(0).Item("IntRevers")), 0, rsMain.Rows(0).Item("IntRevers"))
            LoanDepCode = IIf(IsDBNull(rsMain.Rows(0).Item("LoanDepCode")), 0, rsMain.Rows(0).Item("LoanDepCode"))
            DepAmount = IIf(IsDBNull(rsMain.Rows(0).Item("DepAmount")), 0, rsMain.Rows(0).Item("DepAmount"))
            isConsortium = IIf(IsDBNull(rsMain.Rows(0).Item("isConsortium")), False, rsMain.Rows(0).Item("isConsortium"))
            TotalLoanAmt = IIf(IsDBNull(rsMain.Rows(0).Item("TotalLoanAmt")), 0, rsMain.Rows(0).Item("TotalLoanAmt"))
            RespStatus = IIf(IsDBNull(rsMain.Rows(0).Item("RespStatus")), 0, rsMain.Rows(0).Item("RespStatus"))

            BalloonPercAmt = IIf(IsDBNull(rsMain.Rows(0).Item("BalloonPercAmt")), 0, rsMain.Rows(0).Item("BalloonPercAmt"))
            BalloonValue = IIf(IsDBNull(rsMain.Rows(0).Item("BalloonValue")), 0, rsMain.Rows(0).Item("BalloonValue"))
            NoOfBalloonPayments = IIf(IsDBNull(rsMain.Rows(0).Item("NoOfBalloonPayments")), 0, rsMain.Rows(0).Item("NoOfBalloonPayments"))
            UnEarnedProfitRebat = IIf(IsDBNull(rsMain.Rows(0).Item("UnEarnedProfitRebat")), 0, rsMain.Rows(0).Item("UnEarnedProfitRebat"))
            BankProfitShare = IIf(IsDBNull(rsMain.Rows(0).Item("BankProfitShare")), 0, rsMain.Rows(0).Item("BankProfitShare"))
            CustomerProfitShare = IIf(IsDBNull(rsMain.Rows(0).Item("CustomerProfitShare")), 0, rsMain.Rows(0).Item("CustomerProfitShare"))
            ProfitCollectionFreq = IIf(IsDBNull(rsMain.Rows(0).Item("ProfitCollectionFreq")), 0, rsMain.Rows(0).Item("ProfitCollectionFreq"))
            ConsortiumRefAcNo = IIf(IsDBNull(rsMain.Rows(0).Item("ConsortiumRefAcNo")), 0, rsMain.Rows(0).Item("ConsortiumRefAcNo"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes the fields into row 0 of rsMain. Most amount and count
    ''' columns are written as DBNull when the value is 0, so a stored zero and a stored null both
    ''' load back as 0. Columns written directly, such as the shadow amounts, LoanType, the slab
    ''' pairs, the processing, deposit and profit fields, store an actual 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr.Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr.Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr.Item("InstalmentAmount") = IIf(InstalmentAmount = 0, DBNull.Value, InstalmentAmount)
            dr.Item("Principle") = IIf(Principle = 0, DBNull.Value, Principle)
            dr.Item("DuePrinciple") = IIf(DuePrinciple = 0, DBNull.Value, DuePrinciple)
            dr.Item("DueInterest") = IIf(DueInterest = 0, DBNull.Value, DueInterest)
            dr.Item("DueCharges") = IIf(DueCharges = 0, DBNull.Value, DueCharges)
            dr.Item("RecPrinciple") = IIf(RecPrinciple = 0, DBNull.Value, RecPrinciple)
            dr.Item("RecInterest") = IIf(RecInterest = 0, DBNull.Value, RecInterest)
            dr.Item("RecCharges") = IIf(RecCharges = 0, DBNull.Value, RecCharges)
            dr.Item("OverDue1") = IIf(OverDue1 = 0, DBNull.Value, OverDue1)
            dr.Item("OverDue2") = IIf(OverDue2 = 0, DBNull.Value, OverDue2)
            dr.Item("OverDue3") = IIf(OverDue3 = 0, DBNull.Value, OverDue3)
            dr.Item("Overdue4") = IIf(Overdue4 = 0, DBNull.Value, Overdue4)
            dr.Item("Overdue5") = IIf(Overdue5 = 0, DBNull.Value, Overdue5)
            dr.Item("FirstInstDate") = IIf(IsNothing(FirstInstDate), DBNull.Value, FirstInstDate)
            dr.Item("NextInstDate") = IIf(IsNothing(NextInstDate), DBNull.Value, NextInstDate)
            dr.Item("LastDisbDate") = IIf(IsNothing(LastDisbDate), DBNull.Value, LastDisbDate)
            ' Both IIf branches give the property's own value, so NumberOfInst and InstFrequency
            ' are stored as 0 rather than DBNull when they are zero.
            dr.Item("NumberOfInst") = IIf(NumberOfInst = 0, 0, NumberOfInst)
            dr.Item("DueInstalment") = IIf(DueInstalment = 0, DBNull.Value, DueInstalment)
            dr.Item("PaidInstalment") = IIf(PaidInstalment = 0, DBNull.Value, PaidInstalment)
            dr.Item("InstFrequency") = IIf(InstFrequency = 0, 0, InstFrequency)
            dr.Item("InstallmentType") = InstallmentType
            dr.Item("DueSilentInterest") = IIf(DueSilentInterest = 0, DBNull.Value, DueSilentInterest)
            dr.Item("RecSilentInterest") = IIf(RecSilentInterest = 0, DBNull.Value, RecSilentInterest)
            dr.Item("DueSilentPenal") = IIf(DueSilentPenal = 0, DBNull.Value, DueSilentPenal)
            dr.Item("DueSilentCharges") = IIf(DueSilentCharges = 0, DBNull.Value, DueSilentCharges)
            dr.Item("DuePenal") = IIf(DuePenal = 0, DBNull.Value, DuePenal)
            dr.Item("RecPenal") = IIf(RecPenal = 0, DBNull.Value, RecPenal)
            dr.Item("LoanMaturityDate") = IIf(IsNothing(LoanMaturityDate), DBNull.Value, LoanMaturityDate)
            ' An empty LoanRepPattern is stored as DBNull, and FillProperties turns DBNull back
            ' into an empty string, so the value survives a round trip.
            dr.Item("LoanRepPattern") = IIf(LoanRepPattern = "", DBNull.Value, LoanRepPattern)
            dr.Item("ShadowPrinciple") = ShadowPrinciple
            dr.Item("ShadowInterest") = ShadowInterest
            dr.Item("ShadowPenal") = ShadowPenal
            dr.Item("ShadowCharges") = ShadowCharges
            dr.Item("LoanType") = LoanType
            dr.Item("gracePeriodReq") = GracePrdReq
            dr.Item("GracePeriod") = GracePeriod
            dr.Item("SlabReq") = SlabReq
            Dim i As Integer
            ' All five slab pairs are written every time, even when zero, unlike most amount
            ' columns above.
            For i = 0 To 4
                dr("Inst" & i + 1) = NoOfInst1(i)
            Next

            For i = 0 To 4
                dr("InstAmt" & i + 1) = InstAmount1(i)
            Next

            dr.Item("LateIntDue") = IIf(LateIntDue = 0, DBNull.Value, LateIntDue)
            dr.Item("LateIntRec") = IIf(LateIntRec = 0, DBNull.Value, LateIntRec)
            dr.Item("SubsidyAmount") = IIf(SubsidyAmount = 0, DBNull.Value, SubsidyAmount)
            ' Written from the backing fields without a zero check, so these columns store 0 or an
            ' empty string rather than DBNull.
            dr.Item("InitialPayment") = mvarInitialPayment
            dr.Item("TerminalValue") = mvarTerminalValue
            dr.Item("AMSAllotementNo") = mvarAMSAllotementNo
            dr.Item("AMSStatus") = mvarAMSStatus
            dr.Item("OwnedBy") = mvarOwnedBy
            dr.Item("ServiceChgPer") = IIf(ServiceChgPer = 0, DBNull.Value, ServiceChgPer)
            dr.Item("ProcessingChgPattern") = IIf(ProcessingChgPattern = 0, DBNull.Value, ProcessingChgPattern)
            dr.Item("ProcessingCharges") = IIf(ProcessingCharges = 0, DBNull.Value, ProcessingCharges)
            dr.Item("ModeofProcessChg") = ModeofProcessChg
            dr.Item("processingChgAcNo") = IIf(processingChgAcNo = 0, DBNull.Value, processingChgAcNo)
            dr.Item("IntFreq") = IntFreq
            dr.Item("IntRevers") = IntRevers
            dr.Item("LoanDepCode") = LoanDepCode
            dr.Item("DepAmount") = DepAmount
            dr.Item("isConsortium") = isConsortium
            dr.Item("TotalLoanAmt") = TotalLoanAmt
            dr.Item("RespStatus") = RespStatus

            dr.Item("BalloonPercAmt") = BalloonPercAmt
            dr.Item("BalloonValue") = BalloonValue
            dr.Item("NoOfBalloonPayments") = NoOfBalloonPayments
            dr.Item("UnEarnedProfitRebat") = UnEarnedProfitRebat
            dr.Item("BankProfitShare") = BankProfitShare
            dr.Item("CustomerProfitShare") = CustomerProfitShare
            dr.Item("ProfitCollectionFreq") = ProfitCollectionFreq
            dr.Item("ConsortiumRefAcNo") = ConsortiumRefAcNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the loan-details row for AccountID into rsMain and the properties. It returns True
    ''' only when a row exists. With no row it returns False and leaves every property untouched,
    ''' but it still replaces rsMain with the empty table, and InsertUpdateRecord relies on that to
    ''' add a new row.
    ''' </summary>
    Public Function GetRecord(ByVal AccountID As Double) As Boolean
        Dim LoanDetails As dLoanDetails
        Try
            LoanDetails = New dLoanDetails
            rsMain = LoanDetails.GetRecord(AccountID, Nothing)
            If rsMain.Rows.Count = 0 Then
                Exit Function
            End If
            FillProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            LoanDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes the properties through dLoanDetails and returns its result. For an insert the row is
    ''' created here. For a modification, RecordChanges runs first and the write is skipped when
    ''' none of the tracked fields changed.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim LoanDetails As dLoanDetails

        Try
            LoanDetails = New dLoanDetails

            ' GetRecord supplies a table with the right columns. When no row exists for Acno, the
            ' row appended here becomes Rows(0), which is the row FillRs fills. If a row for Acno
            ' does exist, GetRecord's FillProperties first replaces the caller's property values
            ' with the stored ones.
            If (rsMain Is Nothing) Or (UpdateMode = DataUpdateEnum.Insert) Then
                GetRecord(Acno)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            ' RecordChanges reads the stored values from rsMain, so it has to run before FillRs
            ' overwrites the row with the new values; in the other order every comparison would
            ' see equal old and new values.
            If UpdateMode = EnumClass.DataUpdateEnum.Update And AddEdit = EnumClass.AcAddEditEnum.Modify Then
                RecordChanges()
                ' Only instalment amount, number of instalments, instalment type and principle are
                ' compared. When none of these differ, the call returns True without writing any
                ' of the other properties.
                If bDataChanged = False Then
                    Return True
                End If
            End If

            FillRs()

            InsertUpdateRecord = LoanDetails.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            LoanDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves MyLoanRepaymentSchColl row by row. For Equated rows (type 0), except for the bank
    ''' natures excluded below, it first recomputes amount, principal part and interest from the
    ''' slab rate and PPmt. Active rows are then updated or inserted and Deleted rows removed. In
    ''' Update mode it returns False at the first failed write or delete; in Insert mode a failed
    ''' insert sets False while the loop continues.
    ''' </summary>
    Public Function UpdateLoanRepaySch(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim RepaySchRs As dLoanRepaymentsSchedule
        Dim RepaySch As bLoanRepaymentsSchedule
        Dim SerialNoforNewInstallment As Short

        Try
            UpdateLoanRepaySch = True
            With MyLoanRepaymentSchColl
                RepaySchRs = New dLoanRepaymentsSchedule
                RepaySch = New bLoanRepaymentsSchedule

                ' A new schedule number is drawn only for inserts. In Update mode
                ' SerialNoforNewInstallment stays 0, and the copy below still assigns it to
                ' RepaySchdNo; the Update branch later takes RepaySchdNo back from the collection.
                If UpdateMode = DataUpdateEnum.Insert Then
                    SerialNoforNewInstallment = RepaySchRs.GetNextRepaySchdNo(Acno)
                End If

                ' These running figures are assigned only inside the Equated recomputation branch.
                ' For rows that skip it they keep the previous row's values, or zero, and the
                ' Update branch below still writes them.
                Dim InstPrinciple As Decimal
                Dim InstInterest As Decimal
                Dim tmpCumulativeInstlPrinciple As Decimal
                Dim CummulativePrinciple As Decimal

                Dim mvarSlab1 As Decimal
                Dim mvarSlab2 As Decimal
                Dim mvarSlab3 As Decimal
                Dim mvarSlab4 As Decimal
                Dim mvarSlab5 As Decimal
                Dim mvarRate1 As Decimal
                Dim mvarRate2 As Decimal
                Dim mvarRate3 As Decimal
                Dim mvarRate4 As Decimal
                Dim mvarRate5 As Decimal

                Dim mdcApplicableRate As Decimal

                ' Slab limits and rates come back through ByRef arguments. If no rate record is
                ' found they stay 0, and the band checks below then match only a zero balance.
                getSlabRates(Acno, mvarSlab1, mvarSlab2, mvarSlab3, mvarSlab4, mvarSlab5, _
                                    mvarRate1, mvarRate2, mvarRate3, mvarRate4, mvarRate5, BranchCode)

                Dim i As Short

                ' The collection is read 1-based, and i also serves as the PPmt period number, so
                ' the collection order must match instalment order.
                For i = 1 To .Count

                    ' RepaySch is a single object reused for every row, starting from the
                    ' collection's values each time; a field that is not reassigned keeps the
                    ' previous row's value.
                    With RepaySch
                        .Acno = Acno
                        .BranchCode = BranchCode
                        .SerialNo = MyLoanRepaymentSchColl.Item(i).SerialNo
                        .InstalmentDate = MyLoanRepaymentSchColl.Item(i).InstalmentDate
                        .Amount = MyLoanRepaymentSchColl.Item(i).Amount
                        .BalancePrincipal = MyLoanRepaymentSchColl.Item(i).BalancePrincipal
                        .OverdueOnDueDate = MyLoanRepaymentSchColl.Item(i).OverdueOnDueDate
                        .PaymentDate = MyLoanRepaymentSchColl.Item(i).PaymentDate
                        .InstalmentType = MyLoanRepaymentSchColl.Item(i).InstalmentType
                        .ActiveIndicator = MyLoanRepaymentSchColl.Item(i).ActiveIndicator
                        .Operator_Renamed = MyLoanRepaymentSchColl.Item(i).Operator_Renamed
                        .Status = MyLoanRepaymentSchColl.Item(i).Status
                        .interest = MyLoanRepaymentSchColl.Item(i).interest
                        .CreditAmount = MyLoanRepaymentSchColl.Item(i).CreditAmount
                        .RepaySchdNo = MyLoanRepaymentSchColl.Item(i).RepaySchdNo
                        .PrincipleBreakUp = MyLoanRepaymentSchColl.Item(i).PrincipleBreakUp
                        .RepaySchdNo = SerialNoforNewInstallment
                    End With
                    ' Type 0 is the type RecordChanges labels Equated; only these rows are
                    ' recomputed here.
                    If RepaySch.InstalmentType = 0 Then
                        ' The recomputation is skipped for one bank nature always, and for another
                        ' only when inserting; those rows keep the amounts that came from the
                        ' collection.
                        If Not (getBankNature = BankNatureEnum.UBI Or (UpdateMode = DataUpdateEnum.Insert AndAlso getBankNature = BankNatureEnum.BGB)) Then
                            RepaySch.Amount = InstalmentAmount

                            ' Keeps a distinct first instalment: when row 1's amount equals a
                            ' positive InstAmount1(0), that amount replaces InstalmentAmount for
                            ' this row only.
                            If i = 1 And InstAmount1(0) > 0 And InstAmount1(0) = MyLoanRepaymentSchColl.Item(i).Amount Then
                                RepaySch.Amount = MyLoanRepaymentSchColl.Item(i).Amount
                            End If

                            ' BalancePrincipal here is the running total of instalment amounts
                            ' including this row, for example 1067 for the first row and 2134 for
                            ' the second when each amount is 1067. It chooses the slab band below.
                            RepaySch.BalancePrincipal = CummulativePrinciple + RepaySch.Amount

                            ' Chooses the band whose upper limit covers the balance: up to Slab1
                            ' uses Rate1, above Slab1 up to Slab2 uses Rate2, and so on. With
                            ' Slab1 100000, Slab2 500000 and a balance of 250000, Rate2 +
                            ' ApplPLRRate applies. A balance above Slab5 matches no band and keeps
                            ' the previous row's rate.
                            If mvarSlab1 >= RepaySch.BalancePrincipal Then
                                mdcApplicableRate = mvarRate1 + ApplPLRRate
                            End If
                            If mvarSlab2 >= RepaySch.BalancePrincipal And mvarSlab1 < RepaySch.BalancePrincipal Then
                                mdcApplicableRate = mvarRate2 + ApplPLRRate
                            End If
                            If mvarSlab3 >= RepaySch.BalancePrincipal And mvarSlab2 < RepaySch.BalancePrincipal Then
                                mdcApplicableRate = mvarRate3 + ApplPLRRate
                            End If
                            If mvarSlab4 >= RepaySch.BalancePrincipal And mvarSlab3 < RepaySch.BalancePrincipal Then
                                mdcApplicableRate = mvarRate4 + ApplPLRRate
                            End If
                            If mvarSlab5 >= RepaySch.BalancePrincipal And mvarSlab4 < RepaySch.BalancePrincipal Then
                                mdcApplicableRate = mvarRate5 + ApplPLRRate
                            End If
                            ' PPmt returns the principal part of period i of a level payment over
                            ' .Count periods. The rate is divided by 1200 (100 × 12), and the
                            ' present value is negated so the result is positive; Int then drops
                            ' the fraction. Example: Principle 12000 at 12 over 12 periods gives
                            ' about 946.19 for period 1, which becomes 946.
                            InstPrinciple = Int(PPmt(CDbl(mdcApplicableRate / 1200), i, .Count, CDbl(-(Principle)), 0, DueDate.EndOfPeriod))

                            ' Interest is whatever remains of the instalment after the truncated
                            ' principal: 1067 - 946 = 121 in the example above.
                            InstInterest = RepaySch.Amount - InstPrinciple
                            RepaySch.interest = InstInterest
                            RepaySch.PrincipleBreakUp = InstPrinciple
                            tmpCumulativeInstlPrinciple = tmpCumulativeInstlPrinciple + InstPrinciple
                            CummulativePrinciple = CummulativePrinciple + RepaySch.Amount
                            RepaySch.BalancePrincipal = CummulativePrinciple
                            ' On the last row the losses from truncation are settled. If the
                            ' principal parts add up to less than Principle, the gap is added to
                            ' both the principal part and the amount; a total of 11994 against
                            ' 12000 adds 6 to each.
                            If i = .Count Then
                                If tmpCumulativeInstlPrinciple <= Principle Then
                                    RepaySch.PrincipleBreakUp = InstPrinciple + (Principle - tmpCumulativeInstlPrinciple)
                                    RepaySch.Amount = RepaySch.Amount + (Principle - tmpCumulativeInstlPrinciple)
                                Else
                                    RepaySch.PrincipleBreakUp = InstPrinciple - (tmpCumulativeInstlPrinciple - Principle)
                                    RepaySch.Amount = RepaySch.Amount - (Principle - tmpCumulativeInstlPrinciple)
                                End If

                                ' Interest is floored at zero when the adjusted principal part is
                                ' larger than the amount.
                                If RepaySch.PrincipleBreakUp > RepaySch.Amount Then
                                    RepaySch.interest = 0
                                Else
                                    RepaySch.interest = RepaySch.Amount - RepaySch.PrincipleBreakUp
                                End If
                            End If
                        End If
                    End If
                    ' Only Active and Deleted statuses are acted on; rows with any other status
                    ' are neither written nor removed.
                    If RepaySch.Status = TransactionStatusEnum.Active Then
                        If UpdateMode = DataUpdateEnum.Update Then
                            ' GetRecord, keyed by account and SerialNo, decides between update and
                            ' insert. When the row is found, the assignments below replace what it
                            ' loaded.
                            If RepaySch.GetRecord(Acno, RepaySch.SerialNo, Nothing) Then
                                With RepaySch
                                    .Acno = Acno
                                    .BranchCode = BranchCode
                                    .SerialNo = MyLoanRepaymentSchColl.Item(i).SerialNo
                                    .InstalmentDate = MyLoanRepaymentSchColl.Item(i).InstalmentDate
                                    .Amount = MyLoanRepaymentSchColl.Item(i).Amount
                                    ' Balance, interest and principal part come from the
                                    ' recomputation above rather than from the collection, while
                                    ' the other fields, including RepaySchdNo, come from the
                                    ' collection.
                                    .BalancePrincipal = CummulativePrinciple
                                    .OverdueOnDueDate = MyLoanRepaymentSchColl.Item(i).OverdueOnDueDate
                                    .PaymentDate = MyLoanRepaymentSchColl.Item(i).PaymentDate
                                    .InstalmentType = MyLoanRepaymentSchColl.Item(i).InstalmentType
                                    .ActiveIndicator = MyLoanRepaymentSchColl.Item(i).ActiveIndicator
                                    .Operator_Renamed = MyLoanRepaymentSchColl.Item(i).Operator_Renamed
                                    .Status = MyLoanRepaymentSchColl.Item(i).Status
                                    .interest = InstInterest
                                    .CreditAmount = MyLoanRepaymentSchColl.Item(i).CreditAmount
                                    .RepaySchdNo = MyLoanRepaymentSchColl.Item(i).RepaySchdNo
                                    .PrincipleBreakUp = InstPrinciple
                                    ' The last row is settled again here, this time with
                                    ' BalancePrincipal set to Principle itself, and interest is
                                    ' floored at zero as before.
                                    If i = MyLoanRepaymentSchColl.Count Then
                                        .BalancePrincipal = Principle
                                        If tmpCumulativeInstlPrinciple <= Principle Then
                                            .PrincipleBreakUp = InstPrinciple + (Principle - tmpCumulativeInstlPrinciple)
                                        Else
                                            .PrincipleBreakUp = InstPrinciple - (tmpCumulativeInstlPrinciple - Principle)
                                        End If
                                        If .PrincipleBreakUp > .Amount Then
                                            .interest = 0
                                        Else
                                            .interest = .Amount - .PrincipleBreakUp
                                        End If
                                    End If
                                End With
                                If RepaySch.InsertUpdateRecord(DataUpdateEnum.Update) = False Then
                                    Return False
                                End If
                            Else
                                ' A row with no stored counterpart is inserted with the values
                                ' prepared before the status check, including any recomputed
                                ' figures.
                                If Not RepaySch.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                    Return False
                                End If
                            End If
                        ElseIf UpdateMode = DataUpdateEnum.Insert Then
                            RepaySch.RepaySchdNo = SerialNoforNewInstallment
                            If Not RepaySch.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                ' Unlike Update mode, a failed insert here does not stop the loop:
                                ' the remaining rows are still written and the function returns
                                ' False at the end.
                                UpdateLoanRepaySch = False
                            End If
                        End If
                    ElseIf RepaySch.Status = TransactionStatusEnum.Deleted Then
                        ' Deletion is keyed by account and SerialNo; a failed delete returns False
                        ' at once, leaving later rows unprocessed.
                        If Not RepaySch.DeleteInstallmentNo(Acno, RepaySch.SerialNo) Then
                            Return False
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLoanRepaySch", g_modName)
        Finally
            RepaySch = Nothing
            RepaySchRs = Nothing
        End Try
    End Function

    '---------------------------------------------------------------------------------------
    ' Method   : UpdateDisbSchd
    ' Purpose  : Method to update DisbursementSchedule after correctionEntry for LoanAcc
    ' Outputs  : True when the schedule has been processed
    '------------------------------------------------------------------------------

    Public Function UpdateDisbSchd(ByRef UpdateMode As DataUpdateEnum) As Boolean
        ' Saves the caller's disbursement collection. In Update mode each item is compared with
        ' its stored row; differences in date, amount or a Deleted status are logged to change
        ' history under one batch, and the row is then updated, or inserted if it is new. In any
        ' other mode every item is inserted directly. Returns True whenever the loop finishes
        ' without an exception.
        Dim myDisbSchd As bDisbursementSchedule
        Dim myDisbSchdColl_old As bDisbursementColl
        Dim mychangehistory As bChangeHistory
        Dim intI As Short
        Dim myrunning As bRunningNumbers
        Dim lngEDID As Integer
        Dim DtpostingDate

        Try
            myDisbSchd = New bDisbursementSchedule
            mychangehistory = New bChangeHistory
            myrunning = New bRunningNumbers

            ' The stored collection is loaded for dblAcNo, but the comparisons below fetch each
            ' stored row individually through myDisbSchd.GetRecord.
            myDisbSchdColl_old = New bDisbursementColl()
            myDisbSchdColl_old.GetRecords(dblAcNo)
            ' One batch ID from the running numbers covers every change-history entry written by
            ' this call, so the whole correction can be traced as one batch.
            lngEDID = myrunning.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            Dim bRecFound As Boolean
            ' History entries are dated with the branch's working date, not the system clock.
            DtpostingDate = FetchWorkingDate(mvarBranchCode)

            With Me.myDisbSchdColl
                For intI = 1 To .Count
                    ' Update mode compares each item with its stored row, looked up by dblAcNo and
                    ' DisbNo. myDisbSchd is reused for all items, but every field written below is
                    ' reassigned for each item.
                    If UpdateMode = DataUpdateEnum.Update Then
                        bRecFound = myDisbSchd.GetRecord(dblAcNo, .Item(intI).DisbNo, Nothing)
                        ' Reset for each item so that the write decision below depends only on
                        ' this disbursement.
                        bDataChanged = False
                        If bRecFound Then
                            ' CDate throws InvalidCastException when either date cannot be
                            ' converted; the error surfaces through LANVOVEXError.
                            If CDate(myDisbSchd.DisbDate) <> CDate(myDisbSchdColl.Item(intI).DisbDate) Then
                                bDataChanged = True
                                mychangehistory.AddChanges(myDisbSchdColl.Item(intI).BranchCode, _
                                                         lngEDID, _
                                                         "Disbursementschedule", _
                                                         "DisbDate", _
                                                         myDisbSchd.DisbDate, _
                                                              "Disb No:" & CStr(myDisbSchd.DisbNo) & " Old Disb Date : " & myDisbSchd.DisbDate, _
                                                             myDisbSchdColl.Item(intI).DisbDate, _
                                                             "New Disb Date : " & myDisbSchdColl.Item(intI).DisbDate, myDisbSchdColl.Item(intI).Acno, 0, DtpostingDate, _
                                                             LastCorrectionOpr, 0, 0, 0, DBNull.Value, myDisbSchd.DisbNo, 0, AccountOpeningProcessEnum.CorrectionMenu, Nothing)
                            End If

                            ' Amounts are compared exactly; any difference is logged, with the old
                            ' and new values also written into the description text.
                            If myDisbSchd.DisbAmount <> myDisbSchdColl.Item(intI).DisbAmount Then
                                bDataChanged = True
                                mychangehistory.AddChanges(myDisbSchdColl.Item(intI).BranchCode, _
                                                         lngEDID, _
                                                         "Disbursementschedule", _
                                                         "DisbAmount", _
                                                         myDisbSchd.DisbAmount, _
                                                              "Disb No:" & CStr(myDisbSchd.DisbNo) & " Old Disb Amount : " & myDisbSchd.DisbAmount, _
                                                             myDisbSchdColl.Item(intI).DisbAmount, _
                                                             "New Disb Amount : " & myDisbSchdColl.Item(intI).DisbAmount, myDisbSchdColl.Item(intI).Acno, 0, DtpostingDate, _
                                                             LastCorrectionOpr, 0, 0, 0, DBNull.Value, myDisbSchd.DisbNo, 0, AccountOpeningProcessEnum.CorrectionMenu, Nothing)
                            End If

                            ' Marking an item Deleted is logged as a status change from Active;
                            ' the stored row is then updated with the Deleted status rather than
                            ' removed.
                            If myDisbSchdColl.Item(intI).Status = TransactionStatusEnum.Deleted Then
                                bDataChanged = True
                                mychangehistory.AddChanges(myDisbSchdColl.Item(intI).BranchCode, _
                                             lngEDID, _
                                             "Disbursementschedule", _
                                             "Status", _
                                             myDisbSchd.Status, _
                                             "Disb No:" & CStr(myDisbSchd.DisbNo) & " Disb Amt:" & myDisbSchd.DisbAmount & " Old Status : Active", _
                                              myDisbSchdColl.Item(intI).Status, _
                                              "New Status : Deleted", myDisbSchdColl.Item(intI).Acno, 0, DtpostingDate, _
                                               LastCorrectionOpr, 0, 0, 0, DBNull.Value, myDisbSchd.DisbNo, 0, AccountOpeningProcessEnum.CorrectionMenu, Nothing)
                            End If
                        Else
                            ' A DisbNo with no stored row counts as changed, so it reaches the
                            ' insert branch below.
                            bDataChanged = True
                        End If
                        If bDataChanged Then
                            myDisbSchd.BranchCode = myDisbSchdColl.Item(intI).BranchCode
                            myDisbSchd.Acno = myDisbSchdColl.Item(intI).Acno
                            myDisbSchd.DisbNo = myDisbSchdColl.Item(intI).DisbNo
                            myDisbSchd.DisbDate = myDisbSchdColl.Item(intI).DisbDate
                            myDisbSchd.DisbAmount = myDisbSchdColl.Item(intI).DisbAmount
                            myDisbSchd.ActualDate = myDisbSchdColl.Item(intI).ActualDate
                            myDisbSchd.ActualAmount = myDisbSchdColl.Item(intI).ActualAmount
                            myDisbSchd.Operator_Renamed = myDisbSchdColl.Item(intI).Operator_Renamed
                            myDisbSchd.Status = myDisbSchdColl.Item(intI).Status

                            ' Existing rows are updated and flagged AuthDataUpdated. New rows are
                            ' inserted as AuthUnauthorised and get an extra "New Record" history
                            ' entry describing the new DisbNo and amount.
                            If bRecFound Then
                                myDisbSchd.Authorised = AuthenticationEnum.AuthDataUpdated
                                Call myDisbSchd.InsertUpdateRecord(DataUpdateEnum.Update)
                            Else
                                myDisbSchd.Authorised = AuthenticationEnum.AuthUnauthorised
                                Call myDisbSchd.InsertUpdateRecord(DataUpdateEnum.Insert)
                                mychangehistory.AddChanges(myDisbSchdColl.Item(intI).BranchCode, _
                                            lngEDID, _
                                             "Disbursementschedule", _
                                             "Disbno", _
                                             "New Record", _
                                             "New Record", _
                                              "New Record", _
                                              "New Disb No:" & CStr(myDisbSchd.DisbNo) & " Disb Amount : " & myDisbSchdColl.Item(intI).DisbAmount, myDisbSchdColl.Item(intI).Acno, 0, DtpostingDate, _
                                             LastCorrectionOpr, 0, 0, 0, DBNull.Value, myDisbSchd.DisbNo, 0, AccountOpeningProcessEnum.CorrectionMenu, Nothing)

                            End If

                        End If
                    Else
                        ' Outside Update mode each item is inserted with Status 0 and Authorised
                        ' 1, with no comparison and no history entry.
                        myDisbSchd.BranchCode = myDisbSchdColl.Item(intI).BranchCode
                        myDisbSchd.Acno = myDisbSchdColl.Item(intI).Acno
                        myDisbSchd.DisbNo = myDisbSchdColl.Item(intI).DisbNo
                        myDisbSchd.DisbDate = myDisbSchdColl.Item(intI).DisbDate
                        myDisbSchd.DisbAmount = myDisbSchdColl.Item(intI).DisbAmount
                        myDisbSchd.ActualDate = myDisbSchdColl.Item(intI).ActualDate
                        myDisbSchd.ActualAmount = myDisbSchdColl.Item(intI).ActualAmount
                        myDisbSchd.Operator_Renamed = myDisbSchdColl.Item(intI).Operator_Renamed
                        myDisbSchd.Status = 0
                        myDisbSchd.Authorised = 1
                        myDisbSchd.InsertUpdateRecord(DataUpdateEnum.Insert)

                    End If
                Next

            End With
            ' Reached after every item has been handled; only an exception, rethrown through
            ' LANVOVEXError, prevents a True result.
            UpdateDisbSchd = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDisbSchd", g_modName)
        Finally
            myDisbSchd = Nothing
            myDisbSchdColl_old = Nothing
            mychangehistory = Nothing
            myrunning = Nothing
        End Try
    End Function


    'written for both a/cs LoanDetails & AccountMaster
    '---------------------------------------------------------------------------------------
    ' Method   : IsValidNewRepaySchd
    ' Purpose  : Funtion to Validate whether the Repayment Schedule can be created member function
    ' Outputs  : true else false
    '------------------------------------------------------------------------------

    Public Function IsValidNewRepaySchd() As Boolean
        ' Checks whether a new repayment schedule may be created for Acno. The result starts as
        ' True; the account must load, its BaseType must be 5 and its stored instalment type must
        ' be non-zero, and each failure sets False with a resource message in ErrorStr.
        Dim objAccounts As bAccounts
        Try
            IsValidNewRepaySchd = True
            objAccounts = New bAccounts
            If objAccounts.GetRecord(Acno, Nothing, 0, 0, True, True) Then
                '---------------------------------
                'Set values in return Variable
                '---------------------------------
                AccountName = objAccounts.Name
                CurrencyCode = objAccounts.CurrencyCode
                AlphaCode = objAccounts.AccountType.AlphaCode

                ' The literal text is replaced at once by resource message Msg1027, which is what
                ' the caller receives. The function then returns without checking the instalment
                ' type.
                If objAccounts.BaseType <> 5 Then
                    IsValidNewRepaySchd = False
                    ErrorStr = "A/c is not of Loan Type"
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1027")
                    Exit Function
                End If
                ' A zero (Equated) instalment type fails with Msg1028, appended to any text
                ' already in ErrorStr with a '|' separator.
                If objAccounts.LoanDetails.InstallmentType = 0 Then
                    IsValidNewRepaySchd = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1028") & "|"

                End If
            Else
                ' An account that cannot be loaded fails with Msg0171, which replaces ErrorStr.
                IsValidNewRepaySchd = False
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0171")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidNewRepaySchd", g_modName)
        Finally
            objAccounts = Nothing
        End Try
    End Function

    '------------------------------------------------------------------------------
    ' Method   : CreateNewRepaySchedule
    ' Purpose  : Function to create new Repayment Schedule for the given Loan Account.
    '------------------------------------------------------------------------------
    Public Function CreateNewRepaySchedule() As Boolean
        ' Treats the caller-set Principle and NumberOfInst as increments. They are captured before
        ' GetRecord overwrites the properties with the stored values and are then added back; for
        ' example, a stored 50000 over 10 instalments plus 20000 over 4 gives 70000 over 14. The
        ' loan row is saved before the new schedule rows.
        Try
            CreateNewRepaySchedule = True
            Dim LoanAmount As Decimal = Principle
            ' LoanInstallment is Short, so an increment above 32767 overflows on this assignment
            ' and is rethrown through LANVOVEXError.
            Dim LoanInstallment As Short = NumberOfInst
            Dim bUpdated As Boolean
            ' When no row exists for Acno nothing is saved and the function still returns True.
            If GetRecord(Acno) Then

                Principle = Principle + LoanAmount
                NumberOfInst = NumberOfInst + LoanInstallment

                ' InsertUpdateRecord in Update mode runs RecordChanges only when AddEdit is
                ' Modify. The schedule rows then come from MyLoanRepaymentSchColl in Insert mode,
                ' so the caller fills that collection before calling.
                bUpdated = InsertUpdateRecord(DataUpdateEnum.Update)
                If bUpdated Then
                    bUpdated = UpdateLoanRepaySch(DataUpdateEnum.Insert)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateNewRepaySchedule", g_modName)
        End Try
    End Function

    '------------------------------------------------------------------------------
    ' Method   : isValidTotDisbAmt
    ' Purpose  : Function to check the Disb Principle amount and 
    '            NEWPrinciple Amount entered in the DisbSchd Collection
    ' Outputs  : True/false
    '------------------------------------------------------------------------------
    Public Function isValidTotDisbAmt() As Boolean
        ' Checks that the disbursement collection does not exceed the loan's principle. The
        ' principle compared is the stored one, because GetRecord replaces the properties, so an
        ' unsaved edit to Principle is not what gets checked.
        Dim AddDisbAmount As Decimal
        Dim Principel As Decimal
        Dim i As Short
        Try
            '---------------------------------
            'Set value of return variable
            '---------------------------------
            isValidTotDisbAmt = True
            ' A missing loan row fails with Msg1030. An empty collection passes, since there is
            ' nothing to compare.
            If GetRecord(Acno) Then
                Principel = Principle
                'If Disb Amounts are not entered then return true
                If myDisbSchdColl.Count > 0 Then
                    ' Every item is summed regardless of its Status. For example, 60000 + 50000 =
                    ' 110000 against a principle of 100000 fails with Msg1029; a total exactly
                    ' equal to the principle passes.
                    For i = 1 To myDisbSchdColl.Count
                        AddDisbAmount = AddDisbAmount + myDisbSchdColl.Item(i).DisbAmount
                    Next
                    'AddDisbAmount is greater than Principel amt then SHOW Error 
                    If AddDisbAmount > Principel Then
                        isValidTotDisbAmt = False
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1029") & "|"
                    End If
                End If
            Else
                isValidTotDisbAmt = False
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1030") & "|"
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidTotDisbAmt", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Fetches the loan interest-rate record for the account, effective on the branch's working
    ''' date, and returns its five slab limits and five rates through the ByRef arguments. When no
    ''' record is found the arguments keep the values the caller passed in, which both callers leave
    ''' at 0.
    ''' </summary>
    Private Function getSlabRates(ByVal dblLoanAc As Double, ByRef rtnSlab1Amt As Decimal, ByRef rtnSlab2Amt As Decimal, ByRef rtnSlab3Amt As Decimal, ByRef rtnSlab4Amt As Decimal, ByRef rtnSlab5Amt As Decimal, _
                                 ByRef rtnRate1 As Decimal, ByRef rtnRate2 As Decimal, ByRef rtnRate3 As Decimal, ByRef rtnRate4 As Decimal, ByRef rtnRate5 As Decimal, ByVal pBranchId As Integer)

        Dim objIntRate As bIntRateMaster
        Try
            objIntRate = New bIntRateMaster
            Dim dtPostingdate
            dtPostingdate = FetchWorkingDate(pBranchId)
            With objIntRate
                If .GetRecord(dblLoanAc, InterestRateTypeEnum.IntRateLoan, dtPostingdate) Then
                    rtnSlab1Amt = .Amount1
                    rtnSlab2Amt = .Amount2
                    rtnSlab3Amt = .Amount3
                    rtnSlab4Amt = .Amount4
                    rtnSlab5Amt = .Amount5
                    rtnRate1 = .Rate1
                    rtnRate2 = .Rate2
                    rtnRate3 = .Rate3
                    rtnRate4 = .Rate4
                    rtnRate5 = .Rate5
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getSlabRates", g_modName)
        Finally
            objIntRate = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Computes a run-time charge on the account from a chosen base amount. The charge comes back
    ''' in crRtnChgAmt and the profit-and-loss account in dblReturnPLAc. Returns False with strMsg
    ''' set when the account fails IsValidAccount or the charge calculator reports an error.
    ''' </summary>
    Public Function GetAmountForChargesGeneration(ByVal intChgType As ChgApplyAmtTypeEnum, ByVal dblAcNo As Double, ByVal lgBranchCode As Integer, _
                                               ByVal intMainChgNo As Short, ByVal strPatNo As String, ByVal strSubPatNo As String, ByVal vrTrnDate As Object, _
                                               ByRef dblReturnPLAc As Double, ByRef crRtnChgAmt As Decimal, ByRef strMsg As String) As Boolean
        Const FuncName As String = "GetAmountForChargesGeneration"

        Dim mvarAcc As bAccounts
        Dim mvarChgCalcClass As bChargeCalc
        Dim mdcReturnAmount As Decimal
        Dim dblPLAcNo As Double

        Try
            '---------------------------------
            'Set Value of return variable
            '---------------------------------
            GetAmountForChargesGeneration = True
            strMsg = ""
            crRtnChgAmt = 0

            mvarAcc = New bAccounts
            mvarChgCalcClass = New bChargeCalc

            ' An account that loads but fails IsValidAccount stops here, returning its own
            ' ErrorStr as the message.
            If mvarAcc.GetRecord(dblAcNo, Nothing, 0, 0, True, True) Then
                If mvarAcc.IsValidAccount = False Then
                    GetAmountForChargesGeneration = False
                    strMsg = mvarAcc.ErrorStr
                    Exit Function
                End If
            End If

            ' The base is the clear balance or the limit. The TotalLoanAmt case assigns nothing,
            ' so its base stays 0.
            Select Case intChgType
                Case ChgApplyAmtTypeEnum.AccountBalance
                    mdcReturnAmount = mvarAcc.AccountMaster.ClearBalance

                Case ChgApplyAmtTypeEnum.Limit
                    mdcReturnAmount = mvarAcc.AccountMaster.Limit

                Case ChgApplyAmtTypeEnum.TotalLoanAmt

            End Select

            'Calling the charges Get runtimecharges function to calcuate the Charges Amount on basic parameters
            crRtnChgAmt = mvarChgCalcClass.GetRunTimeChgForPatternSubPattern(dblAcNo, intMainChgNo, strPatNo, strSubPatNo, dblPLAcNo, _
                                                        mdcReturnAmount, mdcReturnAmount, 0, False, False, 0, 0, "", "", 0, False, 0, 0)
            ' The calculator receives the same base amount in two argument positions and returns
            ' the profit-and-loss account through dblPLAcNo, which is copied out here.
            dblReturnPLAc = dblPLAcNo

            '------------------------------------------------------------------------------------------------
            ' If rtMainChgAmount is Zero, There might be the Error in calculating the Charges amount
            'If Error Populate the global error message in return error parameter
            '------------------------------------------------------------------------------------------------
            If crRtnChgAmt = 0 Then
                ' A zero charge with an empty ErrorStr is a valid result: Exit Try leaves through
                ' Finally with True and a charge of 0. Only a calculator message turns a zero
                ' charge into a failure.
                If mvarChgCalcClass.ErrorStr = "" Then
                    Exit Try
                Else
                    GetAmountForChargesGeneration = False
                    strMsg = mvarChgCalcClass.ErrorStr
                    Exit Function
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, FuncName, g_modName)
        Finally
            mvarAcc = Nothing
            mvarChgCalcClass = Nothing
        End Try
    End Function

    'written for both a/cs LoanDetails & AccountMaster
    '---------------------------------------------------------------------------------------
    ' Method   : MarkPaidDateInRepaySchd
    ' Purpose  : Mark paid date  approriviate and clear existing installment for loan account
    ' Outputs  : true on success else false
    '------------------------------------------------------------------------------
    Public Function MarkPaidDateInRepaySchd(ByVal pAcNo As Double, ByVal pTrnAmount As Decimal, ByVal pInstlAmt As Decimal, ByVal pMarkPaidDate As Object, Optional ByVal pTrnAuto As Integer = 0, Optional ByVal pMarkCFARepay As Boolean = False) As Boolean
        ' Delegates to bLoanRepaymentsSchedule.MarkPaidDateByTrn and returns its result; the
        ' optional arguments are passed through unchanged.
        Const FuncName As String = "MarkPaidDateInRepaySchd"
        Dim objLoanRepaySch As bLoanRepaymentsSchedule

        Try
            objLoanRepaySch = New bLoanRepaymentsSchedule
            MarkPaidDateInRepaySchd = objLoanRepaySch.MarkPaidDateByTrn(pAcNo, pTrnAmount, pInstlAmt, pMarkPaidDate, pTrnAuto, pMarkCFARepay)
        Catch ex As Exception
            Throw LANVOVEXError(ex, FuncName, g_modName)
        Finally
            objLoanRepaySch = Nothing
        End Try
    End Function
    Public Function UnMarkPaidDateInRepaySchd(ByVal pAcNo As Double, ByVal pTrnAmount As Decimal, ByVal pInstlAmt As Decimal) As Boolean
        ' Reverse of MarkPaidDateInRepaySchd: delegates to UnMarkPaidDateByTrn with the same
        ' account, transaction amount and instalment amount.
        Const FuncName As String = "UnMarkPaidDateInRepaySchd "
        Dim objLoanRepaySch As bLoanRepaymentsSchedule

        Try
            objLoanRepaySch = New bLoanRepaymentsSchedule
            UnMarkPaidDateInRepaySchd = objLoanRepaySch.UnMarkPaidDateByTrn(pAcNo, pTrnAmount, pInstlAmt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, FuncName, g_modName)
        Finally
            objLoanRepaySch = Nothing
        End Try
    End Function
    '---------------------------------------------------------------------------------------
    ' Method   : GetLoanInterestAmount
    ' Purpose  : for the given rate & installmentAmount calculate the Amount
    ' Outputs  : Loan amount
    '------------------------------------------------------------------------------
    Private Function GetLoanInterestAmount(ByVal intNoofInst As Short, ByVal crInstAmt As Decimal, ByVal crRate As Decimal) As Decimal
        Try
            ' Computes n(n+1)/2 × instalment × rate / 1200 in Double and converts the result to
            ' Decimal. The '/' operator divides in floating point, so odd counts work: 5
            ' instalments of 1000 at 12 give 2.5 × 6 × 1000 × 12 / 1200 = 150, and 12 instalments
            ' give 6 × 13 × 1000 × 12 / 1200 = 780.
            GetLoanInterestAmount = ((intNoofInst / 2) * (intNoofInst + 1) * CDbl(crInstAmt) * CDbl(crRate)) / 1200
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanInterestAmount", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Compares four stored columns in row 0 of rsMain with the current properties and writes one
    ''' change-history entry for each difference, setting bDataChanged. rsMain must already hold the
    ''' stored row loaded by GetRecord; otherwise row 0 cannot be read and the error is rethrown
    ''' through LANVOVEXError.
    ''' </summary>
    Private Sub RecordChanges()

        Dim mychnagehistory As bChangeHistory
        Dim dtPostingdate
        Dim mvarrunnum As bRunningNumbers
        Try
            Dim InstlAmt As Decimal
            Dim NoofInst As Double
            Dim InstType As Short
            ' This local hides the Principle property inside the method, which is why the property
            ' is read as Me.Principle below.
            Dim Principle As Decimal
            mychnagehistory = New bChangeHistory

            dtPostingdate = FetchWorkingDate(BranchCode)
            ' The batch number is drawn once per instance and reused by later calls for as long as
            ' CorrectionBatchNumber stays non-zero.
            If CorrectionBatchNumber = 0 Then
                mvarrunnum = New bRunningNumbers
                Me.CorrectionBatchNumber = mvarrunnum.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            End If

            ' Stored nulls default to 0, matching FillProperties, so a null column and a zero
            ' property count as unchanged.
            InstlAmt = IIf(IsDBNull(rsMain.Rows(0).Item("InstalmentAmount")), 0, rsMain.Rows(0).Item("InstalmentAmount"))
            NoofInst = IIf(IsDBNull(rsMain.Rows(0).Item("NumberOfInst")), 0, rsMain.Rows(0).Item("NumberOfInst"))
            InstType = IIf(IsDBNull(rsMain.Rows(0).Item("InstallmentType")), 0, rsMain.Rows(0).Item("InstallmentType"))
            Principle = IIf(IsDBNull(rsMain.Rows(0).Item("Principle")), 0, rsMain.Rows(0).Item("Principle"))

            If InstlAmt <> Me.InstalmentAmount Then
                bDataChanged = True
                mychnagehistory.AddChanges(Me.BranchCode, _
                                           CorrectionBatchNumber, _
                                 "LoanDetails", _
                                 "InstalmentAmount", _
                                 InstlAmt, _
                                 "Old Installment Amount: " & InstlAmt, _
                                 Me.InstalmentAmount, _
                                 "New Installment Amount: " & Me.InstalmentAmount, Me.Acno, 0, dtPostingdate, _
                                 LastCorrectionOpr, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.LoanAccountModification, Nothing)
            End If

            If NoofInst <> Me.NumberOfInst Then
                bDataChanged = True
                mychnagehistory.AddChanges(Me.BranchCode, _
                                           CorrectionBatchNumber, _
                                 "LoanDetails", _
                                 "NumberofInst", _
                                 NoofInst, _
                                    "Old Number of Inst: " & NoofInst, _
                                         Me.NumberOfInst, _
                                     "New Number of Inst: " & Me.NumberOfInst, Me.Acno, 0, dtPostingdate, _
                                     LastCorrectionOpr, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.LoanAccountModification, Nothing)
            End If

            ' In the history text, type 0 is described as Equated and every other value as Normal,
            ' for both the old and the new value.
            If InstType <> Me.InstallmentType Then
                bDataChanged = True
                mychnagehistory.AddChanges(Me.BranchCode, _
                                        CorrectionBatchNumber, _
                                "LoanDetails", _
                                "InstallmentType", _
                                InstType, _
                                "Old Installment Type: " & IIf(InstType = 0, "Equated", "Normal"), _
                                 Me.InstallmentType, _
                             "New Installment Type: " & IIf(Me.InstallmentType = 0, "Equated", "Normal"), Me.Acno, 0, dtPostingdate, _
                             LastCorrectionOpr, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.LoanAccountModification, Nothing)
            End If

            If Me.Principle <> Principle Then
                bDataChanged = True
                mychnagehistory.AddChanges(Me.BranchCode, _
                                        CorrectionBatchNumber, _
                                "LoanDetails", _
                                "Principle", _
                                Principle, _
                                "Old Principle Amount: " & Principle, _
                                Me.Principle, _
                                "New Principl Amount: " & Me.Principle, Me.Acno, 0, dtPostingdate, _
                                LastCorrectionOpr, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.LoanAccountModification, Nothing)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        Finally
            mychnagehistory = Nothing
            mvarrunnum = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Restores values from change-history rows into rsMain and saves it. Each row's FieldCode is
    ''' taken as a column ordinal, so FieldCode 3 writes OldValue into column 3 of row 0; codes
    ''' beyond the last column are ignored. rsMain must already hold the loan row. With no history
    ''' rows nothing is saved and True is returned.
    ''' </summary>
    Public Function ReverseCorrectionDetails(ByRef rsHist As DataTable) As Boolean
        Const FuncName As String = "ReverseCorrectionDetails"
        Dim intI As Short
        Dim LoanDetails As dLoanDetails
        ' This local dr hides the class field of the same name, so the loop leaves the row held by
        ' InsertUpdateRecord and FillRs untouched.
        Dim dr As DataRow

        Try
            ReverseCorrectionDetails = True
            ' Each history row changes at most one column: the first whose ordinal equals its
            ' FieldCode.
            If rsHist.Rows.Count > 0 Then
                For Each dr In rsHist.Rows
                    For intI = 0 To rsMain.Columns.Count - 1
                        ' With Option Strict Off the comparison converts FieldCode at run time; a
                        ' code that cannot be read as a number throws InvalidCastException, which
                        ' is rethrown through LANVOVEXError.
                        If dr("FieldCode") = intI Then
                            rsMain.Rows(0).Item(intI) = dr("OldValue")
                            Exit For
                        End If
                    Next intI
                Next
                LoanDetails = New dLoanDetails
                ReverseCorrectionDetails = LoanDetails.InsertUpdateRecord(rsMain)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, FuncName, g_modName)

        Finally
            LoanDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the overdue table for the account range as of the working date of the branch held in
    ''' BranchCode.
    ''' </summary>
    Public Function GetLoanOverDueDetails(ByVal pFromAcno As Double, ByVal pToAcno As Double) As DataTable
        Dim objLoanDetails As dLoanDetails
        Try
            Dim dtPostingdate
            objLoanDetails = New dLoanDetails
            dtPostingdate = FetchWorkingDate(mvarBranchCode)
            GetLoanOverDueDetails = objLoanDetails.CreateLoanOverdueTable(pFromAcno, pToAcno, dtPostingdate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanOverDueDetails", g_modName)
        Finally
            objLoanDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the same overdue table but passes no date, then flattens it with GetStrings using '^'
    ''' and '|' as the two delimiters. A missing or empty table gives an empty string.
    ''' </summary>
    Public Function GetLoanOverDueDetailsByString(ByVal pFromAcno As Double, ByVal pToAcno As Double) As String
        Dim objLoanDetails As dLoanDetails
        Dim rsLoanFldDetails As DataTable
        Try
            objLoanDetails = New dLoanDetails
            rsLoanFldDetails = objLoanDetails.CreateLoanOverdueTable(pFromAcno, pToAcno, Nothing)
            If Not rsLoanFldDetails Is Nothing Then
                If rsLoanFldDetails.Rows.Count > 0 Then
                    GetLoanOverDueDetailsByString = GetStrings(rsLoanFldDetails, "^", "|")
                Else
                    GetLoanOverDueDetailsByString = ""
                End If
            Else
                GetLoanOverDueDetailsByString = ""
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanOverDueDetailsByString", g_modName)
        Finally
            rsLoanFldDetails = Nothing
            objLoanDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the table from dLoanDetails.GetRSForDAB for the account range.
    ''' </summary>
    Public Function GetRSForDAB(ByVal StAcno As Double, ByVal EndAcno As Double) As DataTable

        Dim rsDab As DataTable
        Dim objLoanDetails As dLoanDetails

        objLoanDetails = New dLoanDetails()

        Try
            rsDab = objLoanDetails.GetRSForDAB(StAcno, EndAcno)
        Catch ex As Exception
            objLoanDetails = Nothing
        End Try
        Return rsDab
    End Function
    '********************************************************************************
    'Procedure Name	            :	GenerateNewSchd	
    'Argument list with Description	    : 
    '   pAcno :Loan Account number
    '   pFromInstNo : New schedule generated from this installment no
    'Return type	                                :	Boolean
    'Brief Description of the Procedure	: This function generates new Schedule 
    '******************************************************************************
    Public Function GenerateNewSchd(ByVal pAcno As Double, ByVal pFromInstNo As Long, ByVal pOpr As Long, Optional ByVal ForCorrection As Boolean = False, Optional ByVal pMorotoriemDate As Date = Nothing, Optional ByVal pMonotoriemInst As Integer = 0, Optional ByVal pOnDPower As Boolean = False, Optional ByVal pDuePrin As Decimal = 0) As Boolean

        ' Rebuilds the repayment schedule from instalment pFromInstNo onward, then updates the
        ' loan summary through dLoanDetails.UpdateLoanInfo. The result depends on the bank nature,
        ' on a BankShortName setting that enables the five-instalment rules, on the RegionCalendar
        ' setting, on the instalment type and on the moratorium arguments. "Grouped natures" below
        ' means the three bank natures tested together with blnIsFiveInstCalculation.
        Dim GrossReceipt As Decimal
        Dim GrossDue As Decimal
        Dim LoanRecovered As Decimal
        Dim InstPrinciple As Decimal
        Dim mtmpRemainingPrinciple As Decimal
        Dim InstInterest As Decimal
        Dim mdcExistingPrinciple As Decimal
        Dim LoanRecInterest As Decimal
        Dim rsRepayTemp As DataTable
        Dim mdcPrevCumuPrinciple As Decimal
        Dim mvarPrevSerialNo As Long
        Dim tmpCumulativeInstlPrinciple As Decimal
        Dim CummulativeDueDate As Object

        Dim mvarSlab1 As Decimal
        Dim mvarSlab2 As Decimal
        Dim mvarSlab3 As Decimal
        Dim mvarSlab4 As Decimal
        Dim mvarSlab5 As Decimal
        Dim mvarRate1 As Decimal
        Dim mvarRate2 As Decimal
        Dim mvarRate3 As Decimal
        Dim mvarRate4 As Decimal
        Dim mvarRate5 As Decimal

        Dim lngLastReceiptInstNo As Long
        Dim mvarLoanAcc As bAccounts
        Dim mvarInstlDate As Object
        Dim mvarLoanRepaySch As New bLoanRepaymentsSchedule
        Dim mvarLoanRepaySchRs As New dLoanRepaymentsSchedule
        Dim mvarLoanDetails As New dLoanDetails
        Dim lngI As Long
        Dim intI As Integer
        Dim intJ As Integer
        Dim intMoratoriumCount As Integer
        Dim mvarApparentLoanAmount As Decimal
        Dim mvarInstlStartDate As Date
        Dim strBrokenDate As String = ""
        Dim strFixedBrokenDate As String = ""
        Dim intRegionCalendar As Integer
        Dim blnIsFiveInstCalculation As Boolean

        Try
            ' Concatenating with an empty string turns a missing setting into an empty string, so
            ' the comparison never sees Nothing; ToUpper makes the match ignore case.
            If String.Concat(System.Configuration.ConfigurationManager.AppSettings("BankShortName"), "").ToUpper() = "MHC" Then
                blnIsFiveInstCalculation = True
            End If
            ' TryParse leaves 0 when the setting is missing or not numeric, so region-calendar
            ' dates are used only when the setting is exactly 1.
            Integer.TryParse(String.Concat(System.Configuration.ConfigurationManager.AppSettings("RegionCalendar"), ""), intRegionCalendar)

            Dim intBankNature As BankNatureEnum = getBankNature()

            GenerateNewSchd = True
            Dim dtPostingdate

            ' The head-office working date, not a branch date, decides which generated instalment
            ' is the first one still due.
            dtPostingdate = gWorkingDateOfHO()
            mvarLoanAcc = New bAccounts
            mvarLoanAcc.GetRecord(Acno, Nothing, 0, 0, True, True)
            ' The stored account's instalment type decides what counts as recovered: principal
            ' only for non-zero types, principal plus interest for type 0. GrossDue is computed
            ' the same way in both branches.
            If mvarLoanAcc.LoanDetails.InstallmentType <> 0 Then
                LoanRecovered = RecPrinciple
                GrossDue = DuePrinciple + DueCharges + DueInterest + DuePenal
            Else
                LoanRecovered = RecPrinciple + RecInterest
                GrossDue = DuePrinciple + DueCharges + DueInterest + DuePenal
            End If


            If intRegionCalendar = 1 Then
                strFixedBrokenDate = RegionCalendar.GetRegionDate(CDate(FirstInstDate))
            End If

            ' Counts the instalments already covered: a recovered 5500 with an instalment of 1000
            ' gives Int(5.5) = 5. If both this instalment amount and the stored one are 0, the
            ' Decimal division throws DivideByZeroException, which is rethrown through
            ' LANVOVEXError.
            If InstalmentAmount > 0 Then
                lngLastReceiptInstNo = CLng(Int(LoanRecovered / InstalmentAmount))
            Else
                lngLastReceiptInstNo = CLng(Int(LoanRecovered / mvarLoanAcc.LoanDetails.InstalmentAmount))
            End If

            'Store cleared instalments as recovered instalments
            If intBankNature = BankNatureEnum.AAB Or intBankNature = BankNatureEnum.JAKA Or intBankNature = BankNatureEnum.IndianOverseas Or blnIsFiveInstCalculation Then
                ' For the grouped natures the covered count is replaced by the loan's own figure:
                ' 0 for type 0, PaidInstalment otherwise.
                If InstallmentType = 0 Then
                    lngLastReceiptInstNo = 0
                Else
                    lngLastReceiptInstNo = PaidInstalment
                End If
            End If

            ' The amount to schedule is Principle, unless it is not positive or the call is a
            ' correction. In that case, without pOnDPower, grouped natures use the absolute clear
            ' balance and the others the drawing power. With pOnDPower every nature uses drawing
            ' power less pDuePrin, for example 100000 - 15000 = 85000.
            mvarApparentLoanAmount = Principle
            If mvarApparentLoanAmount <= 0 OrElse ForCorrection Then
                If (intBankNature = BankNatureEnum.AAB Or intBankNature = BankNatureEnum.JAKA Or intBankNature = BankNatureEnum.IndianOverseas Or blnIsFiveInstCalculation) And Not pOnDPower Then
                    mvarApparentLoanAmount = Math.Abs(mvarLoanAcc.AccountMaster.ClearBalance)
                Else
                    If pOnDPower Then
                        mvarApparentLoanAmount = mvarLoanAcc.AccountMaster.DrawingPower - pDuePrin
                    Else
                        mvarApparentLoanAmount = mvarLoanAcc.AccountMaster.DrawingPower
                    End If
                End If
            End If
            With mvarLoanRepaySch
                ' DeleteExistingSchd runs before GetList, so the sums below cover only the rows it
                ' leaves in place.
                .DeleteExistingSchd(pAcno, pFromInstNo)
                If (intBankNature = BankNatureEnum.AAB Or intBankNature = BankNatureEnum.JAKA Or intBankNature = BankNatureEnum.IndianOverseas Or blnIsFiveInstCalculation) And pFromInstNo > 1 Then
                    rsRepayTemp = mvarLoanRepaySch.GetList(pAcno)
                    If rsRepayTemp.Rows.Count > 0 Then
                        ' Compute returns DBNull when every PrincipleBreakUp is null; its ToString
                        ' is empty, and Val of that gives 0.
                        mdcExistingPrinciple = Val(rsRepayTemp.Compute("SUM(PrincipleBreakUp)", "").ToString())
                        ' The remaining balance is rebuilt by adding back the kept principal parts
                        ' and then subtracting them row by row. With 60000 to schedule and kept
                        ' parts of 10000 and 10000, the start is 80000 and the rows' balances
                        ' become 70000 and 60000. Only non-zero types write these balances back
                        ' before the table is saved.
                        mtmpRemainingPrinciple = mvarApparentLoanAmount + mdcExistingPrinciple

                        If InstallmentType = 0 Then
                            For Each drows As DataRow In rsRepayTemp.Rows
                                mtmpRemainingPrinciple = mtmpRemainingPrinciple - Val(drows("PrincipleBreakUp").ToString)
                            Next
                        Else
                            For Each drows As DataRow In rsRepayTemp.Rows
                                mtmpRemainingPrinciple = mtmpRemainingPrinciple - Val(drows("PrincipleBreakUp").ToString)
                                drows("BalancePrincipal") = mtmpRemainingPrinciple
                            Next
                        End If
                        ' New dates are counted from the last kept row's instalment date; when no
                        ' rows are kept, or for other natures, the loan's first instalment date is
                        ' used instead.
                        mvarInstlStartDate = CDate(rsRepayTemp.Rows(rsRepayTemp.Rows.Count - 1).Item("InstalmentDate"))
                        rsRepayTemp.TableName = "LoanRepaymentsSchedule"
                        mvarLoanRepaySchRs.InsertUpdateRecord(rsRepayTemp)
                    Else
                        mvarInstlStartDate = CDate(mvarLoanAcc.LoanDetails.FirstInstDate)
                    End If
                Else
                    mvarInstlStartDate = CDate(mvarLoanAcc.LoanDetails.FirstInstDate)
                End If


                Dim intI1 As Integer = 0
                intI1 = mvarLoanRepaySchRs.GetNextRepaySchdNo(Acno)

                getSlabRates(Acno, mvarSlab1, mvarSlab2, mvarSlab3, mvarSlab4, mvarSlab5, _
                                        mvarRate1, mvarRate2, mvarRate3, mvarRate4, mvarRate5, Me.BranchCode)

                'PriciplePart is for all inst...it will not change
                mtmpRemainingPrinciple = mvarApparentLoanAmount
                ' For non-zero types the balance counts down from the full amount. For type 0 it
                ' counts up from 0, or from the kept principal for one bank nature, which is why
                ' the Equated branch below adds amounts instead of subtracting them.
                If InstallmentType = 0 Then
                    mtmpRemainingPrinciple = 0
                    If intBankNature = BankNatureEnum.IndianOverseas And mdcExistingPrinciple <> 0 Then
                        mtmpRemainingPrinciple = mdcExistingPrinciple
                    End If
                End If
                ' Instalment numbering starts at 1, so a start of 0 means the whole schedule.
                If pFromInstNo = 0 Then
                    pFromInstNo = 1
                End If
                ' A moratorium adds pMonotoriemInst extra rows: 12 instalments with 3 moratorium
                ' instalments, starting from 1, make the loop write 15 rows. Without a moratorium
                ' date intI stays 0.
                If Not IsDateNull(pMorotoriemDate) Then
                    If pMonotoriemInst > 0 Then
                        intI = pMonotoriemInst
                    End If
                End If

                ' mvarLoanRepaySch is reused for every row, so any field not set in an iteration
                ' keeps the previous row's value; that includes PaymentDate and CreditAmount on
                ' covered rows.
                For lngI = pFromInstNo To NumberOfInst + intI
                    .Acno = Acno
                    .BranchCode = BranchCode
                    .SerialNo = intI1
                    .InstalmentType = InstallmentType

                    ' Frequencies divisible by 30 count in months (frequency × periods \ 30) and
                    ' the rest in days. Instalment 4 is 3 periods after the base: frequency 30
                    ' gives 3 months, 90 gives 9 months and 15 gives 45 days. Region dates are
                    ' computed on the region calendar and converted back with GetEnglishDate.
                    If intRegionCalendar = 1 Then
                        If InstFrequency Mod 30 = 0 Then
                            strBrokenDate = RegionCalendar.AddRegionMonths(strFixedBrokenDate, CInt((InstFrequency * (lngI - 1)) \ 30))
                        Else
                            strBrokenDate = RegionCalendar.AddRegionDays(strFixedBrokenDate, CInt(InstFrequency * (lngI - 1)))
                        End If
                        .InstalmentDate = RegionCalendar.GetEnglishDate(strBrokenDate)
                    Else
                        ' Grouped natures count periods from the start date chosen above. When Due
                        ' equals Paid, instalment pFromInstNo falls one period after it. Otherwise
                        ' the offset changes by Due - Paid - 1: starting from 5 with Due 8 and
                        ' Paid 5, instalment 5 falls 3 periods after the start date.
                        If intBankNature = BankNatureEnum.AAB Or intBankNature = BankNatureEnum.JAKA Or intBankNature = BankNatureEnum.IndianOverseas Or blnIsFiveInstCalculation Then
                            If DueInstalment = PaidInstalment Then
                                If InstFrequency Mod 30 = 0 Then
                                    .InstalmentDate = DateAdd("m", CDbl((InstFrequency * (lngI - pFromInstNo + 1 + DueInstalment - PaidInstalment)) \ 30), mvarInstlStartDate)
                                Else
                                    .InstalmentDate = DateAdd("d", CDbl(InstFrequency * (lngI - pFromInstNo + 1 + DueInstalment - PaidInstalment)), mvarInstlStartDate)
                                End If
                            Else
                                ' Align Installment Date as Due Date
                                If InstFrequency Mod 30 = 0 Then
                                    .InstalmentDate = DateAdd("m", CDbl((InstFrequency * (lngI - pFromInstNo + 1 + DueInstalment - PaidInstalment - 1)) \ 30), mvarInstlStartDate)
                                Else
                                    .InstalmentDate = DateAdd("d", CDbl(InstFrequency * (lngI - pFromInstNo + 1 + DueInstalment - PaidInstalment - 1)), mvarInstlStartDate)
                                End If
                            End If
                        Else
                            'Calculate the next instalment date based on the Broken period
                            If InstFrequency Mod 30 = 0 Then
                                ' Other natures always count from FirstInstDate, so instalment n
                                ' falls n - 1 periods after it whatever pFromInstNo is.
                                .InstalmentDate = DateAdd("m", CDbl((InstFrequency * (lngI - 1)) \ 30), FirstInstDate)
                            Else
                                .InstalmentDate = DateAdd("d", CDbl(InstFrequency * (lngI - 1)), FirstInstDate)
                            End If
                        End If
                    End If
                    ' Records the first instalment dated on or after the head-office working date,
                    ' and how many instalments come before it. With monthly dates from January and
                    ' a working date of 15 April, May is instalment 5, so mvarPrevSerialNo becomes
                    ' 4. If instalment 1 qualifies, the count stays 0 but the date is still
                    ' recorded.
                    If IsDateNull(CummulativeDueDate) Then
                        If mvarPrevSerialNo = 0 Then
                            If CDate(.InstalmentDate) >= CDate(dtPostingdate) Then
                                CummulativeDueDate = CDate(.InstalmentDate)
                                mvarPrevSerialNo = lngI - 1
                                If mvarPrevSerialNo < 0 Then
                                    mvarPrevSerialNo = 0
                                End If
                            End If
                        End If
                    End If
                    mvarInstlDate = .InstalmentDate


                    .Amount = InstalmentAmount
                    .Operator_Renamed = pOpr
                    .Status = TransactionStatusEnum.Active
                    .RepaySchdNo = 1
                    'If Due Instl Nos < Receipt Nos Then...Popuate the repay schd values
                    If lngI <= lngLastReceiptInstNo Then
                        ' Instalments already covered by recoveries are marked paid: the payment
                        ' date defaults to the instalment date, and the credit to the instalment
                        ' amount, when they are not already set. Later rows clear both.
                        If IsDateNull(.PaymentDate) Then
                            .PaymentDate = .InstalmentDate
                        End If
                        If .CreditAmount = 0 Then
                            .CreditAmount = InstalmentAmount
                        End If
                    Else
                        .PaymentDate = Nothing
                        .CreditAmount = 0
                    End If

                    ' Up to intI instalments dated after the moratorium date are written as zero
                    ' rows that leave the balance unchanged. Once intI such rows are written, the
                    ' remaining rows are scheduled normally.
                    If intI > 0 And intMoratoriumCount < intI And .InstalmentDate > pMorotoriemDate Then
                        .Amount = 0
                        .Operator_Renamed = pOpr
                        .Status = TransactionStatusEnum.Active
                        .RepaySchdNo = 1
                        .PrincipleBreakUp = 0
                        .interest = 0
                        .BalancePrincipal = mtmpRemainingPrinciple

                        intMoratoriumCount = intMoratoriumCount + 1
                    Else
                        ' Non-zero types: the slab is chosen as in UpdateLoanRepaySch but by the
                        ' remaining balance, and interest for the period is balance × rate / 1200.
                        If InstallmentType <> 0 Then
                            If mvarSlab1 >= mtmpRemainingPrinciple Then
                                LoanRecInterest = mvarRate1 + ApplPLRRate
                            End If
                            If mvarSlab2 >= mtmpRemainingPrinciple And mvarSlab1 < mtmpRemainingPrinciple Then
                                LoanRecInterest = mvarRate2 + ApplPLRRate
                            End If
                            If mvarSlab3 >= mtmpRemainingPrinciple And mvarSlab2 < mtmpRemainingPrinciple Then
                                LoanRecInterest = mvarRate3 + ApplPLRRate
                            End If
                            If mvarSlab4 >= mtmpRemainingPrinciple And mvarSlab3 < mtmpRemainingPrinciple Then
                                LoanRecInterest = mvarRate4 + ApplPLRRate
                            End If
                            If mvarSlab5 >= mtmpRemainingPrinciple And mvarSlab4 < mtmpRemainingPrinciple Then
                                LoanRecInterest = mvarRate5 + ApplPLRRate
                            End If
                            ' The next line rounds half-up to cents with Fix((x + 0.005) × 100) /
                            ' 100: 50000 at 8 gives 333.333…, which becomes 333.33, and 333.335
                            ' would become 333.34.
                            .interest = ((mtmpRemainingPrinciple * LoanRecInterest) / 1200)
                            .interest = Fix((.interest + 0.005) * 100) / 100

                            .BalancePrincipal = mtmpRemainingPrinciple - InstalmentAmount
                            mtmpRemainingPrinciple = .BalancePrincipal
                            'Resolve the issue with last installment
                            If lngI = NumberOfInst + intI Then
                                ' The last row absorbs what is left of the balance. With 10000
                                ' over three instalments of 3000 the balances are 7000, 4000 and
                                ' 1000, so the last amount becomes 4000. With instalments of 4000
                                ' the balance reaches -2000 and the last amount becomes 4000 -
                                ' |10000 - 12000| = 2000; grouped natures count only the
                                ' instalments from pFromInstNo in that product.
                                If .BalancePrincipal < 0 Then
                                    If intBankNature = BankNatureEnum.AAB Or intBankNature = BankNatureEnum.JAKA Or intBankNature = BankNatureEnum.IndianOverseas Or blnIsFiveInstCalculation Then
                                        .Amount = .Amount - Math.Abs(mvarApparentLoanAmount - (InstalmentAmount * (NumberOfInst - (pFromInstNo - 1))))
                                    Else
                                        .Amount = .Amount - Math.Abs(mvarApparentLoanAmount - (InstalmentAmount * NumberOfInst))
                                    End If
                                    .BalancePrincipal = 0
                                Else
                                    .Amount = .Amount + .BalancePrincipal
                                    .BalancePrincipal = 0
                                End If
                            End If

                            ' For these types the whole instalment is principal, so
                            ' PrincipleBreakUp equals Amount and interest is recorded separately.
                            .PrincipleBreakUp = .Amount
                        End If

                        ' Equated (type 0): BalancePrincipal is the running total of amounts
                        ' including this row and chooses the slab; PPmt then splits the instalment
                        ' into principal and interest as in UpdateLoanRepaySch.
                        If InstallmentType = 0 Then
                            .Amount = InstalmentAmount

                            .BalancePrincipal = mtmpRemainingPrinciple + .Amount

                            If mvarSlab1 >= .BalancePrincipal Then
                                LoanRecInterest = mvarRate1 + ApplPLRRate
                            End If
                            If mvarSlab2 >= .BalancePrincipal And mvarSlab1 < .BalancePrincipal Then
                                LoanRecInterest = mvarRate2 + ApplPLRRate
                            End If
                            If mvarSlab3 >= .BalancePrincipal And mvarSlab2 < .BalancePrincipal Then
                                LoanRecInterest = mvarRate3 + ApplPLRRate
                            End If
                            If mvarSlab4 >= .BalancePrincipal And mvarSlab3 < .BalancePrincipal Then
                                LoanRecInterest = mvarRate4 + ApplPLRRate
                            End If
                            If mvarSlab5 >= .BalancePrincipal And mvarSlab4 < .BalancePrincipal Then
                                LoanRecInterest = mvarRate5 + ApplPLRRate
                            End If

                            ' For one bank nature the PPmt period and count are shifted by
                            ' DueInstalment and rounded rather than truncated: with 12 instalments
                            ' and 4 due, instalment 6 uses period 2 of 8. The other natures in
                            ' this outer test do not assign InstPrinciple here, so it keeps its
                            ' previous value. All other natures use period lngI of NumberOfInst,
                            ' truncated.
                            If (intBankNature = BankNatureEnum.AAB Or intBankNature = BankNatureEnum.IndianOverseas Or blnIsFiveInstCalculation) And InstallmentType = 0 Then
                                If intBankNature = BankNatureEnum.IndianOverseas Then
                                    InstPrinciple = Math.Round(PPmt(CDbl(LoanRecInterest / 1200), CDbl(lngI - DueInstalment), CDbl(NumberOfInst - DueInstalment), CDbl(-(mvarApparentLoanAmount)), 0, DueDate.EndOfPeriod))
                                End If
                            Else
                                InstPrinciple = Int(PPmt(CDbl(LoanRecInterest / 1200), lngI, NumberOfInst, CDbl(-(mvarApparentLoanAmount)), 0, DueDate.EndOfPeriod))
                            End If

                            InstInterest = .Amount - InstPrinciple
                            .interest = InstInterest
                            .PrincipleBreakUp = InstPrinciple
                            tmpCumulativeInstlPrinciple = tmpCumulativeInstlPrinciple + InstPrinciple
                            ' mdcPrevCumuPrinciple keeps the running total through the
                            ' second-to-last row; it is used to rebuild the last row's balance
                            ' when that row's amount is reduced.
                            If lngI < NumberOfInst + intI Then
                                mdcPrevCumuPrinciple = mtmpRemainingPrinciple + .Amount
                            End If
                            mtmpRemainingPrinciple = mtmpRemainingPrinciple + .Amount
                            ' Last-row settlement as in UpdateLoanRepaySch, but measured against
                            ' mvarApparentLoanAmount instead of Principle.
                            If lngI = NumberOfInst + intI Then
                                If tmpCumulativeInstlPrinciple <= mvarApparentLoanAmount Then

                                    .PrincipleBreakUp = InstPrinciple + (mvarApparentLoanAmount - tmpCumulativeInstlPrinciple)
                                    .Amount = .Amount + (mvarApparentLoanAmount - tmpCumulativeInstlPrinciple)

                                Else
                                    .PrincipleBreakUp = InstPrinciple - (tmpCumulativeInstlPrinciple - mvarApparentLoanAmount)
                                    .Amount = .Amount - (tmpCumulativeInstlPrinciple - mvarApparentLoanAmount)
                                    .BalancePrincipal = mdcPrevCumuPrinciple + .Amount
                                End If
                                If .PrincipleBreakUp > .Amount Then
                                    .interest = 0
                                Else
                                    .interest = .Amount - .PrincipleBreakUp
                                End If

                            End If
                        End If
                    End If

                    ' A failed insert marks the result False but the loop continues; the
                    ' UpdateLoanInfo step below is then skipped.
                    If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        GenerateNewSchd = False
                    End If
                Next
            End With

            '------------------------------------------------------------------------------------------------------------------ 
            'Update loan Installment info ie instl amount, principle , due principle and Last payment date
            '------------------------------------------------------------------------------------------------------------------ 
            If GenerateNewSchd Then

                ' Outside the grouped natures, GrossReceipt adds up the principal parts of the
                ' mvarPrevSerialNo rows that come before the first instalment still due; four such
                ' rows of 1000 give 4000.
                If Not (intBankNature = BankNatureEnum.AAB) And Not (intBankNature = BankNatureEnum.JAKA) And Not (intBankNature = BankNatureEnum.IndianOverseas) And Not blnIsFiveInstCalculation Then
                    rsRepayTemp = mvarLoanRepaySch.GetList(pAcno)
                    For intJ = 0 To mvarPrevSerialNo - 1
                        GrossReceipt = GrossReceipt + Val(rsRepayTemp.Rows(intJ).Item("PrincipleBreakUp").ToString)
                    Next
                End If
                mvarLoanDetails = New dLoanDetails

                With mvarLoanDetails
                    ' Without an instalment on or after the working date, the last generated date
                    ' is used. A first instalment date that is still on or after the working date
                    ' takes precedence over both.
                    If IsDateNull(CummulativeDueDate) Then
                        CummulativeDueDate = mvarInstlDate
                    End If

                    If FirstInstDate >= dtPostingdate Then
                        CummulativeDueDate = FirstInstDate
                    End If

                    ' Sets the amount and counters for UpdateLoanInfo. One nature with type 0 uses
                    ' DueInstalment and no receipts; the other case in this pair uses
                    ' PaidInstalment for both counters. Both add the kept principal, and every
                    ' remaining nature falls back to Principle.
                    If intBankNature = BankNatureEnum.AAB Or intBankNature = BankNatureEnum.JAKA Then
                        If intBankNature = BankNatureEnum.AAB And InstallmentType = 0 Then
                            mvarApparentLoanAmount = mvarApparentLoanAmount + mdcExistingPrinciple
                            lngLastReceiptInstNo = 0
                            mvarPrevSerialNo = DueInstalment
                        Else
                            mvarApparentLoanAmount = mvarApparentLoanAmount + mdcExistingPrinciple
                            lngLastReceiptInstNo = PaidInstalment
                            mvarPrevSerialNo = PaidInstalment
                        End If
                    Else
                        mvarApparentLoanAmount = Principle

                    End If
                    ' For its natures this block overrides the assignment above: the amount is
                    ' Principle again, PaidInstalment is used as receipts, and DueInstalment
                    ' replaces PaidInstalment when scheduling on drawing power.
                    If intBankNature = BankNatureEnum.IndianOverseas Or blnIsFiveInstCalculation Then
                        mvarApparentLoanAmount = Principle

                        lngLastReceiptInstNo = PaidInstalment
                        If pOnDPower = False Then
                            mvarPrevSerialNo = PaidInstalment
                        Else
                            mvarPrevSerialNo = DueInstalment
                        End If
                    End If
                    ' The UpdateLoanInfo arguments depend on nature and flags. On drawing power,
                    ' one nature passes 0 for both amount arguments, and the other grouped natures
                    ' pass 0 and the kept principal. One nature with type 0 passes the amount and
                    ' RecPrinciple. All other cases pass the amount and the kept principal.
                    If (intBankNature = BankNatureEnum.AAB Or intBankNature = BankNatureEnum.JAKA Or intBankNature = BankNatureEnum.IndianOverseas Or blnIsFiveInstCalculation) And pOnDPower Then
                        If intBankNature = BankNatureEnum.IndianOverseas Then
                            GenerateNewSchd = .UpdateLoanInfo(pAcno, InstalmentAmount, CLng(NumberOfInst + intI), lngLastReceiptInstNo, mvarPrevSerialNo, CummulativeDueDate, 0, 0, GrossReceipt, CDate(mvarInstlDate))
                        Else
                            GenerateNewSchd = .UpdateLoanInfo(pAcno, InstalmentAmount, CLng(NumberOfInst + intI), lngLastReceiptInstNo, mvarPrevSerialNo, CummulativeDueDate, 0, mdcExistingPrinciple, GrossReceipt, CDate(mvarInstlDate))
                        End If

                    ElseIf intBankNature = BankNatureEnum.AAB And InstallmentType = 0 Then
                        GenerateNewSchd = .UpdateLoanInfo(pAcno, InstalmentAmount, CLng(NumberOfInst + intI), lngLastReceiptInstNo, mvarPrevSerialNo, CummulativeDueDate, mvarApparentLoanAmount, RecPrinciple, GrossReceipt, CDate(mvarInstlDate))
                    Else
                        GenerateNewSchd = .UpdateLoanInfo(pAcno, InstalmentAmount, CLng(NumberOfInst + intI), lngLastReceiptInstNo, mvarPrevSerialNo, CummulativeDueDate, mvarApparentLoanAmount, mdcExistingPrinciple, GrossReceipt, CDate(mvarInstlDate))
                    End If
                End With
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateNewSchd", g_modName)
        Finally
            ' The repayment-schedule and account objects are disposed even when generation fails.
            mvarLoanDetails = Nothing

            If mvarLoanRepaySch IsNot Nothing Then
                mvarLoanRepaySch.Dispose()
                mvarLoanRepaySch = Nothing
            End If

            mvarLoanRepaySchRs = Nothing

            If mvarLoanAcc IsNot Nothing Then
                mvarLoanAcc.Dispose()
                mvarLoanAcc = Nothing
            End If

        End Try

    End Function

    '********************************************************************************
    'Procedure Name	            :	GetRecoveryAmount	
    'Return type	                                :	Function returns data table
    'Brief Description of the Procedure	: Get recovery amount within the given period 
    '******************************************************************************
    Public Function GetRecoveryAmount(ByVal pFromTrnDate As Date, ByVal pToTrnDate As Date, ByVal pFromAcNo As Long, ByVal pToAcNo As Long) As DataTable
        ' Passes the date and account ranges to dLoanDetails.GetRecoveryAmount and returns its
        ' table unchanged.
        Const FuncName As String = "GetRecoveryAmount"

        ' These variable used to create object.
        Dim mvarLoanDetail As dLoanDetails

        Try
            ' Create new object for database connection.
            mvarLoanDetail = New dLoanDetails
            GetRecoveryAmount = mvarLoanDetail.GetRecoveryAmount(pFromTrnDate, pToTrnDate, pFromAcNo, pToAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, FuncName, g_modName)
        Finally
            mvarLoanDetail = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the cleanup once and suppresses finalization for this instance.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The disposing argument is not read. The first call clears and disposes rsMain and drops both
    ''' collections, and later calls do nothing. Afterwards, methods that read rsMain directly, such
    ''' as RecordChanges and ReverseCorrectionDetails, fail until GetRecord loads it again.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            ' There are no unmanaged resources to release, but
            ' if we add them, they need to be released here.
            disposed = True

            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then rsMain.Rows.Clear()
                rsMain.Dispose()
            End If
            rsMain = Nothing
            MyLoanRepaymentSchColl = Nothing
            myDisbSchdColl = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Posts a loan-processing charge. The profit-and-loss account comes from bChargeCalc. Mode 0
    ''' writes a single debit against that account; any other mode writes a transfer entry on
    ''' pTrfAcNo and a matching credit to the profit-and-loss account in the same batch. Returns
    ''' False when pAcNo or the profit-and-loss account is 0, or when the transfer entry fails
    ''' validation.
    ''' </summary>
    Public Function GenerateChargesVoucher(ByVal pWorkingdate As Object, ByVal pAcNo As Double, ByVal pTrnMode As Integer, ByVal pChgAmt As Decimal, ByVal pOprId As Integer, ByVal pTerminalId As Integer, ByVal pBranchId As Integer, ByVal pTrfAcNo As Double) As Boolean
        'This function is used for generating the charges voucher or updating of the batch of the charges against the given account number
        Const FuncName As String = "GenerateChargesVoucher"

        Dim mvarChgCalcClass As bChargeCalc
        Dim mvarDailyTrnClass As bDailyTransactions
        ' Holds the account number returned by GetPlAcNoForChg; 0 means none was found and stops
        ' the posting.
        Dim mdcLoanProcessingCharges As Double
        ' Batch and scroll start at 0. The transfer path reads them back after its first insert so
        ' that the credit entry joins the same batch.
        Dim intScrollID As Integer
        Dim intBatchNo As Integer

        Try

            GenerateChargesVoucher = True
            mvarChgCalcClass = New bChargeCalc

            '----------------------------------------------------------------------------------------------
            'Fetch the P & L Account Number for the Loan Disb Chg for Loan Account Debit & PL Credit
            '----------------------------------------------------------------------------------------------
            mdcLoanProcessingCharges = mvarChgCalcClass.GetPlAcNoForChg(EnumCharges.ChargesEnum.chgLoanProcessCharges, pAcNo, 0)
            If pAcNo = 0 Or mdcLoanProcessingCharges = 0 Then
                GenerateChargesVoucher = False
                Exit Try
            End If
            mvarDailyTrnClass = New bDailyTransactions

            '-----------------------------------------------------------------------------------------------
            ' Actual Voucher transaction
            '-----------------------------------------------------------------------------------------------
            If pTrnMode = 0 Then

                ' Mode 0 writes only one entry: a debit of pChgAmt on the profit-and-loss account,
                ' marked TrnType 1.
                mvarDailyTrnClass.TrnDate = pWorkingdate
                mvarDailyTrnClass.CrDr = EnumClass.TransactionNatureEnum.Debit
                mvarDailyTrnClass.TrnType = 1 ' Cash
                mvarDailyTrnClass.AcType = CShort(mvarDailyTrnClass.gAccountType(mdcLoanProcessingCharges))
                mvarDailyTrnClass.AcNo = mdcLoanProcessingCharges
                ' The currency comes from the loan account pAcNo in both modes, not from the
                ' account being posted to.
                mvarDailyTrnClass.CurrencyCode = gAcCurrency(pAcNo)
                mvarDailyTrnClass.ChequeNumber = 0
                mvarDailyTrnClass.Amount = pChgAmt
                mvarDailyTrnClass.BranchCode = pBranchId
                mvarDailyTrnClass.OperatorID = pOprId
                mvarDailyTrnClass.Supervisor = pOprId
                mvarDailyTrnClass.EntryNode = CShort(pTerminalId)
                mvarDailyTrnClass.Particulars = "Loan Processing Charges For A/c : " & pAcNo
                mvarDailyTrnClass.Authorised = EnumClass.AuthenticationEnum.AuthTransactionCreated
                mvarDailyTrnClass.AuthorisationNode = CShort(pTerminalId)
                mvarDailyTrnClass.AuthorisationTime = Now
                mvarDailyTrnClass.VoucherTakenFrom = ModuleTypesEnum.LoanAccounts
                mvarDailyTrnClass.VoucherType = EnumClass.VoucherTypesEnum.LoanProcessingCharges
                mvarDailyTrnClass.TrnProcessType = EnumClass.TransProcessEnum.DeptNonDeptOtherSimpleChgs
                mvarDailyTrnClass.DepositNumber = 0
                mvarDailyTrnClass.SystemGenerated = 1
                mvarDailyTrnClass.TDBatchNumber = intBatchNo
                mvarDailyTrnClass.ScrollID = intScrollID

                mvarDailyTrnClass.InsertUpdateRecord(DataUpdateEnum.Insert)

            Else     'if transfermode <>0

                ' First leg of the transfer: an entry of nature Transfer on pTrfAcNo, TrnType 3,
                ' for the full charge.
                mvarDailyTrnClass.TrnDate = pWorkingdate
                mvarDailyTrnClass.CrDr = EnumClass.TransactionNatureEnum.Transfer
                mvarDailyTrnClass.TrnType = 3 'TRANSFER
                mvarDailyTrnClass.AcType = CShort(mvarDailyTrnClass.gAccountType(pTrfAcNo))
                mvarDailyTrnClass.AcNo = pTrfAcNo
                mvarDailyTrnClass.CurrencyCode = gAcCurrency(pAcNo)
                mvarDailyTrnClass.ChequeNumber = 0
                mvarDailyTrnClass.Amount = pChgAmt
                mvarDailyTrnClass.BranchCode = pBranchId
                mvarDailyTrnClass.OperatorID = pOprId
                mvarDailyTrnClass.Supervisor = pOprId
                mvarDailyTrnClass.EntryNode = CShort(pTerminalId)
                mvarDailyTrnClass.Particulars = "Loan Processing Charges For A/c : " & pAcNo
                mvarDailyTrnClass.Authorised = EnumClass.AuthenticationEnum.AuthTransactionCreated
                mvarDailyTrnClass.AuthorisationNode = CShort(pTerminalId)
                mvarDailyTrnClass.AuthorisationTime = Now
                mvarDailyTrnClass.VoucherTakenFrom = ModuleTypesEnum.LoanAccounts
                mvarDailyTrnClass.VoucherType = EnumClass.VoucherTypesEnum.LoanProcessingCharges
                mvarDailyTrnClass.TrnProcessType = EnumClass.TransProcessEnum.DeptNonDeptOtherSimpleChgs
                mvarDailyTrnClass.DepositNumber = 0
                mvarDailyTrnClass.SystemGenerated = 1
                mvarDailyTrnClass.TDBatchNumber = intBatchNo
                mvarDailyTrnClass.ScrollID = intScrollID

                'If Accounts are not valid then Exit
                If mvarDailyTrnClass.IsValid = False Then
                    ' Validation runs only on this leg. A failure returns False with the
                    ' transaction's own ErrorStr and writes nothing.
                    ErrorStr = mvarDailyTrnClass.ErrorStr
                    mvarDailyTrnClass = Nothing
                    GenerateChargesVoucher = False
                    Exit Try
                End If
                Dim rettmp As Boolean = True

                If rettmp = True Then
                    mvarDailyTrnClass.InsertUpdateRecord(DataUpdateEnum.Insert)
                    '------------------------------------------------------------------------------
                    'Set value in batch parameters
                    '------------------------------------------------------------------------------
                    intBatchNo = mvarDailyTrnClass.TDBatchNumber
                    ' Reading these back after the insert carries the batch assigned to the first
                    ' leg over to the credit leg.
                    intScrollID = mvarDailyTrnClass.ScrollID
                End If

                '------------------------------------------------------------------------------------------------
                'Credit Entry in the batch used for the debit entry
                '------------------------------------------------------------------------------------------------
                mvarDailyTrnClass.TrnDate = pWorkingdate
                ' The same transaction object is reused for the credit leg. CurrencyCode is not
                ' reassigned, so it carries over from the first leg.
                mvarDailyTrnClass.CrDr = EnumClass.TransactionNatureEnum.Credit

                mvarDailyTrnClass.TrnType = 3
                mvarDailyTrnClass.AcType = CShort(mvarDailyTrnClass.gAccountType(mdcLoanProcessingCharges))
                mvarDailyTrnClass.AcNo = mdcLoanProcessingCharges
                mvarDailyTrnClass.ChequeNumber = 0
                mvarDailyTrnClass.Amount = pChgAmt
                ' The ledger number is taken from the transaction object's Accounts, which is set
                ' only on this credit leg.
                mvarDailyTrnClass.LedgerNumber = mvarDailyTrnClass.Accounts.Ledger
                mvarDailyTrnClass.BranchCode = pBranchId
                mvarDailyTrnClass.OperatorID = pOprId
                mvarDailyTrnClass.Supervisor = pOprId
                mvarDailyTrnClass.EntryNode = CShort(pTerminalId)
                mvarDailyTrnClass.Particulars = "Loan Processing Charges For A/c : " & pAcNo
                mvarDailyTrnClass.Authorised = EnumClass.AuthenticationEnum.AuthTransactionCreated
                mvarDailyTrnClass.AuthorisationNode = CShort(pTerminalId)
                mvarDailyTrnClass.AuthorisationTime = Now
                mvarDailyTrnClass.VoucherTakenFrom = ModuleTypesEnum.LoanAccounts
                mvarDailyTrnClass.VoucherType = EnumClass.VoucherTypesEnum.LoanProcessingCharges
                mvarDailyTrnClass.TrnProcessType = EnumClass.TransProcessEnum.DeptNonDeptOtherSimpleChgs
                mvarDailyTrnClass.DepositNumber = 0
                mvarDailyTrnClass.SystemGenerated = 1
                mvarDailyTrnClass.TDBatchNumber = intBatchNo
                mvarDailyTrnClass.ScrollID = intScrollID
                mvarDailyTrnClass.InsertUpdateRecord(DataUpdateEnum.Insert)

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, FuncName, g_modName)

        Finally
            mvarChgCalcClass = Nothing
            mvarDailyTrnClass = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Delegates to dLoanDetails.UpdateTransactionAmount and returns True unless that call throws,
    ''' in which case the error is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function UpdateTransactionAmount(ByVal iBranchCode As Double, ByVal iBatchID As Integer, ByVal iAuto As Integer, _
                         ByVal mAmount As Decimal, ByVal mCurrencyAmount As Decimal, Optional ByVal blnByAcno As Boolean = False, Optional ByVal dblAcno As Double = 0) As Boolean
        Dim mvarLoanDetails As dLoanDetails
        Dim strErr As String = ""
        Try

            mvarLoanDetails = New dLoanDetails()
            mvarLoanDetails.UpdateTransactionAmount(iBranchCode, iBatchID, iAuto, mAmount, mCurrencyAmount, blnByAcno, dblAcno)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateTransactionAmount", g_modName)
        Finally
            mvarLoanDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Delegates to dLoanDetails.UpdateAcBalacne and returns True unless that call throws.
    ''' </summary>
    Public Function UpdateAcBalance(ByVal dblAcno As Double, ByVal mAmount As Decimal) As Boolean
        Dim mvarLoanDetails As dLoanDetails
        Dim strErr As String = ""
        Try

            mvarLoanDetails = New dLoanDetails()
            mvarLoanDetails.UpdateAcBalacne(dblAcno, mAmount)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAcBalance", g_modName)
        Finally
            mvarLoanDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the principlebreakup of the first row the data layer gives for the account and start
    ''' date, or 0 when there are no rows. Appending an empty string turns DBNull into an empty
    ''' string, which Val reads as 0.
    ''' </summary>
    Public Function GetDuePrincipleFromSch(ByVal PAcno As Double, ByVal pStartDate As Date) As Decimal
        ' Fetch recordset of principle break up details.
        Dim rsBreakup As DataTable
        ' Create new object form Database class for Loan Details.
        Dim mvarDLoanDetails As dLoanDetails

        Try
            mvarDLoanDetails = New dLoanDetails
            rsBreakup = mvarDLoanDetails.GetDuePrincipleFromSch(PAcno, pStartDate)
            If rsBreakup.Rows.Count > 0 Then
                GetDuePrincipleFromSch = Val(rsBreakup.Rows(0).Item("principlebreakup") & "")
            Else
                GetDuePrincipleFromSch = 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDuePrincipleFromSch", g_modName)
        Finally
            mvarDLoanDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's figure for the account and transaction date without change.
    ''' </summary>
    Public Function GetAdvanceInstRecAmtFromSchForEMI(ByVal pAcno As Double, ByVal mTrnDate As Date) As Decimal
        ' Create new object form Database class for Loan Details.
        Dim mvarDLoanDetails As dLoanDetails

        Try
            mvarDLoanDetails = New dLoanDetails
            GetAdvanceInstRecAmtFromSchForEMI = mvarDLoanDetails.GetAdvanceInstRecAmtFromSchForEMI(pAcno, mTrnDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAdvanceInstRecAmtFromSchForEMI", g_modName)
        Finally
            mvarDLoanDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's figure for the account, the date range and the instalment type
    ''' without change.
    ''' </summary>
    Public Function GetFutureDuePrinciple(ByVal pAcno As Double, ByVal pStartDate As Date, ByVal pEndDate As Date, ByVal pInstType As Short) As Decimal
        ' Create new object form Database class for Loan Details.
        Dim mvarDLoanDetails As dLoanDetails

        Try
            mvarDLoanDetails = New dLoanDetails
            GetFutureDuePrinciple = mvarDLoanDetails.GetFutureDuePrinciple(pAcno, pStartDate, pEndDate, pInstType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFutureDuePrinciple", g_modName)
        Finally
            mvarDLoanDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's count for the account and transaction date without change.
    ''' </summary>
    Public Function GetNoOfAdvInstForChg(ByVal pAcno As Double, ByVal mTrnDate As Date) As Integer
        ' Create new object form Database class for Loan Details.
        Dim mvarDLoanDetails As dLoanDetails

        Try
            mvarDLoanDetails = New dLoanDetails
            GetNoOfAdvInstForChg = mvarDLoanDetails.GetNoOfAdvInstForChg(pAcno, mTrnDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFutureDuePrinciple", g_modName)
        Finally
            mvarDLoanDetails = Nothing
        End Try
    End Function
End Class
