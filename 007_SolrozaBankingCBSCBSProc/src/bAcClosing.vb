' Collects the figures and checks used when an account is closed: unused cheque counts per cheque
' book, the PendingClg amount, shadow debit and credit, interest due at closing, pending SI, OCC
' and OBC and booking entries, and the closing charge. Callers set Acno, and CloseDate for the
' date-dependent checks, before calling; most methods read these properties instead of taking
' arguments. FillDetails loads the account master, copies its interest fields into properties, and
' then fills AgClBalance and the shadow balances through FindAgClgBalance and FindShadowBalance.
' The many other properties only hold closing-transaction and BC-prefixed values that callers set
' and read. Each function sends any runtime error through LANVOVEXError, tagged with its own name
' and gModuleName.
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Functions
Imports System.Math

Partial Public Class bAcClosing
    Inherits BusinessCommon

    ''' <summary>
    ''' Errors rethrown through LANVOVEXError carry this name together with the method name.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAcClosing"

    ''' <summary>
    ''' Account number stored as a Double. GetChqBookList, FindAgClgBalance, FindSIEntriesPending,
    ''' FindIfChqInBooking, FindShadowBalance and FillDetails all read it through Acno, so it must
    ''' be set before any of them is called.
    ''' </summary>
    Private mvarAcno As Double
    ''' <summary>
    ''' Read through CloseDate by FindInterest and FindIfChqInBooking. FindInterest takes loan
    ''' interest up to the day before this date and other accounts' interest up to the date itself.
    ''' </summary>
    Private mvarCloseDate As Date
    Private mvarClosingBranch As Integer
    Private mvarCrInterest As Decimal
    Private mvarDrInterest As Decimal
    Private mvarPnlInterest As Decimal
    Private mvarAgClInterest As Decimal
    ''' <summary>
    ''' FindShadowBalance sets this, together with mvarShadowCr, only when the account master shows
    ''' a nonzero shadow debit or credit; otherwise it keeps its earlier value.
    ''' </summary>
    Private mvarShadowDr As Decimal
    Private mvarShadowCr As Decimal
    ''' <summary>
    ''' FillDetails sets this from the result of FindAgClgBalance.
    ''' </summary>
    Private mvarAgClBalance As Decimal
    ''' <summary>
    ''' FillDetails copies AccumulatedInt from the account master into this field, and InterestInd7
    ''' into mvarInd7Int.
    ''' </summary>
    Private mvarAccumInt As Decimal
    Private mvarInd7Int As Decimal
    Private mvarClosingCharges As Decimal
    Private mvarfoliocharge As Decimal
    Private mvarTokenNo As String
    Private vstrPrdCharges As String
    Private vblnResult As Boolean

    Private mvarClosingAmount As Decimal
    Private mvarClosingCrDr As Short
    Private mvarClosingChequeNo As Integer
    Private mvarClosingChequeDate As Date
    Private mvarClosingOperator As Short
    Private mvarClosingSupervisor As Short
    Private mvarIsClosingAuthorised As Short
    Private mvarOldStatus As Short
    Private mvarStatus As Short
    Private mvarClosingTrsfAcNo As Double
    Private mvarDailyTrnNo As Integer
    Private mvarClosingPeriodChg As Decimal
    Private mvarClosingDate As Date

    'prop for Deposit
    Private mvarIsBCPO As Byte
    Private mvarDepositNumber As Short
    Private mvarParticulars As String
    Private mvarOptionType As Short
    Public trnDailtAuto As Integer

    Private mvarBCAuto As Integer
    Private mvarBCAcno As Double
    Private mvarBCFavouring As String
    Private mvarBCRemarks As String
    Private mvarBCProtectionNumber As String
    Private mvarBCRemmiterName As String
    Private mvarBCAuthoriseSign1 As Integer
    Private mvarBCAuthoriseSign2 As Integer
    Private mvarBCRePrintReason As Short
    Private mvarBCSubTrCode As String
    Private mvarBCCrossMarking As String
    ''' <summary>
    ''' FindInterest passes this through TaxOnCrInt into the interest calculation for every account
    ''' it finds, so set it before calling FindInterest.
    ''' </summary>
    Private mvarTaxOnCrInt As Decimal

    Private Const vcYesFlag As Short = 1
    Public ErrorStr As String
    Public WarningMessages As String
    Private mvarCloseChgPatt As String
    Private mvarCloseChgSubPatt As String
    Public strVoucherStr As String
    Private mvarServiceTaxVoucherInfo As String
    Private mvarMinBalChg As Decimal
    Private mvarAvgBalChg As Decimal
    Private mvarTrnType As Short
    Private mvarCashierAuto As Integer
    Public CashierTrn As bCashierTransactions
    Private mvarClosingChequeAlpha As String
    Private mvarPendingCharges As Decimal

    Private mvarclosereason As Integer
    Public Property closereason() As Integer
        Get
            closereason = mvarclosereason
        End Get
        Set(ByVal value As Integer)
            mvarclosereason = value
        End Set
    End Property

    Public Property TaxOnCrInt() As Decimal
        Get
            TaxOnCrInt = mvarTaxOnCrInt
        End Get
        Set(ByVal Value As Decimal)
            mvarTaxOnCrInt = Value
        End Set
    End Property

    Public Property CloseChgPatt() As String
        Get
            CloseChgPatt = mvarCloseChgPatt
        End Get
        Set(ByVal Value As String)
            mvarCloseChgPatt = Value
        End Set
    End Property

    Public Property CloseChgSubPatt() As String
        Get
            CloseChgSubPatt = mvarCloseChgSubPatt
        End Get
        Set(ByVal Value As String)
            mvarCloseChgSubPatt = Value
        End Set
    End Property

    Public Property TokenNo() As String
        Get
            TokenNo = mvarTokenNo
        End Get
        Set(ByVal Value As String)
            mvarTokenNo = Value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property CloseDate() As Date
        Get
            CloseDate = mvarCloseDate
        End Get
        Set(ByVal Value As Date)
            mvarCloseDate = Value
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

    Public Property DrInterest() As Decimal
        Get
            DrInterest = mvarDrInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarDrInterest = Value
        End Set
    End Property

    Public Property PnlInterest() As Decimal
        Get
            PnlInterest = mvarPnlInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarPnlInterest = Value
        End Set
    End Property

    Public Property CrInterest() As Decimal
        Get
            CrInterest = mvarCrInterest
        End Get
        Set(value As Decimal)
            mvarCrInterest = value
        End Set
    End Property

    Public Property AgClInterest() As Decimal
        Get
            AgClInterest = mvarAgClInterest
        End Get
        Set(value As Decimal)
            mvarAgClInterest = value
        End Set
    End Property

    Public Property ShadowDr() As Decimal
        Get
            ShadowDr = mvarShadowDr
        End Get
        Set(ByVal Value As Decimal)
            mvarShadowDr = Value
        End Set
    End Property

    Public Property ShadowCr() As Decimal
        Get
            ShadowCr = mvarShadowCr
        End Get
        Set(ByVal Value As Decimal)
            mvarShadowCr = Value
        End Set
    End Property

    Public Property AgClBalance() As Decimal
        Get
            AgClBalance = mvarAgClBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarAgClBalance = Value
        End Set
    End Property

    Public Property AccumInt() As Decimal
        Get
            AccumInt = mvarAccumInt
        End Get
        Set(ByVal Value As Decimal)
            mvarAccumInt = Value
        End Set
    End Property

    Public Property Ind7Int() As Decimal
        Get
            Ind7Int = mvarInd7Int
        End Get
        Set(ByVal Value As Decimal)
            mvarInd7Int = Value
        End Set
    End Property

    Public Property ClosingCharges() As Decimal
        Get
            ClosingCharges = mvarClosingCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarClosingCharges = Value
        End Set
    End Property

    Public Property FolioCharges() As Decimal
        Get
            FolioCharges = mvarfoliocharge
        End Get
        Set(ByVal Value As Decimal)
            mvarfoliocharge = Value
        End Set
    End Property

    Public Property OptionType() As Short
        Get
            OptionType = mvarOptionType
        End Get
        Set(ByVal Value As Short)
            mvarOptionType = Value
        End Set
    End Property

    Public Property DepositNumber() As Short
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal Value As Short)
            mvarDepositNumber = Value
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

    Public Property IsBCPO() As Byte
        Get
            IsBCPO = mvarIsBCPO
        End Get
        Set(ByVal Value As Byte)
            mvarIsBCPO = Value
        End Set
    End Property

    Public Property ClosingPeriodChg() As Decimal
        Get
            ClosingPeriodChg = mvarClosingPeriodChg
        End Get
        Set(ByVal Value As Decimal)
            mvarClosingPeriodChg = Value
        End Set
    End Property

    Public Property ClosingDate() As Date
        Get
            ClosingDate = mvarClosingDate
        End Get
        Set(ByVal Value As Date)
            mvarClosingDate = Value
        End Set
    End Property

    Public Property ClosingAmount() As Decimal
        Get
            ClosingAmount = mvarClosingAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarClosingAmount = Value
        End Set
    End Property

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

    Public Property ClosingChequeDate() As Date
        Get
            ClosingChequeDate = mvarClosingChequeDate
        End Get
        Set(ByVal Value As Date)
            mvarClosingChequeDate = Value
        End Set
    End Property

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

    Public Property OldStatus() As Short
        Get
            OldStatus = mvarOldStatus
        End Get
        Set(ByVal Value As Short)
            mvarOldStatus = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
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

    Public Property BCAuto() As Integer
        Get
            BCAuto = mvarBCAuto
        End Get
        Set(ByVal value As Integer)
            mvarBCAuto = value
        End Set
    End Property

    Public Property BCAcno() As Double
        Get
            BCAcno = mvarBCAcno
        End Get
        Set(ByVal value As Double)
            mvarBCAcno = value
        End Set
    End Property

    Public Property BCFavouring() As String
        Get
            BCFavouring = mvarBCFavouring
        End Get
        Set(ByVal value As String)
            mvarBCFavouring = value
        End Set
    End Property

    Public Property BCRemarks() As String
        Get
            BCRemarks = mvarBCRemarks
        End Get
        Set(ByVal value As String)
            mvarBCRemarks = value
        End Set
    End Property

    Public Property BCProtectionNumber() As Integer
        Get
            BCProtectionNumber = mvarBCProtectionNumber
        End Get
        Set(ByVal value As Integer)
            mvarBCProtectionNumber = value
        End Set
    End Property

    Public Property BCRemmiterName() As String
        Get
            BCRemmiterName = mvarBCRemmiterName
        End Get
        Set(ByVal value As String)
            mvarBCRemmiterName = value
        End Set
    End Property

    Public Property BCAuthoriseSign1() As Integer
        Get
            BCAuthoriseSign1 = mvarBCAuthoriseSign1
        End Get
        Set(ByVal value As Integer)
            mvarBCAuthoriseSign1 = value
        End Set
    End Property

    Public Property BCAuthoriseSign2() As Integer
        Get
            BCAuthoriseSign2 = mvarBCAuthoriseSign2
        End Get
        Set(ByVal value As Integer)
            mvarBCAuthoriseSign2 = value
        End Set
    End Property

    Public Property BCRePrintReason() As Short
        Get
            BCRePrintReason = mvarBCRePrintReason
        End Get
        Set(ByVal value As Short)
            mvarBCRePrintReason = value
        End Set
    End Property

    Public Property BCSubTrCode() As String
        Get
            BCSubTrCode = mvarBCSubTrCode
        End Get
        Set(ByVal value As String)
            mvarBCSubTrCode = value
        End Set
    End Property

    Public Property BCCrossMarking() As Short
        Get
            BCCrossMarking = mvarBCCrossMarking
        End Get
        Set(ByVal value As Short)
            mvarBCCrossMarking = value
        End Set
    End Property

    Public Property ServiceTaxVoucherInfo() As String
        Get
            ServiceTaxVoucherInfo = mvarServiceTaxVoucherInfo
        End Get
        Set(ByVal Value As String)
            mvarServiceTaxVoucherInfo = Value
        End Set
    End Property

    Public Property MinBalChg() As Decimal
        Get
            MinBalChg = mvarMinBalChg
        End Get
        Set(ByVal Value As Decimal)
            mvarMinBalChg = Value
        End Set
    End Property

    Public Property AvgBalChg() As Decimal
        Get
            AvgBalChg = mvarAvgBalChg
        End Get
        Set(ByVal Value As Decimal)
            mvarAvgBalChg = Value
        End Set
    End Property

    Public Property CashierAuto() As Integer
        Get
            CashierAuto = mvarCashierAuto
        End Get
        Set(ByVal value As Integer)
            mvarCashierAuto = value
        End Set
    End Property

    Public Property ClosingChequeAlpha() As String
        Get
            ClosingChequeAlpha = mvarClosingChequeAlpha
        End Get
        Set(ByVal value As String)
            mvarClosingChequeAlpha = value
        End Set
    End Property

    Public Property PendingCharges() As Decimal
        Get
            PendingCharges = mvarPendingCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarPendingCharges = Value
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
    ''' Returns the data layer's unused cheque book list for Acno, with each row's UnUsedCnt set to
    ''' the number of '0' characters in that row's PaidInd string.
    ''' </summary>
    Public Function GetChqBookList() As DataTable
        Dim vlngCntr As Short
        Dim vintNoChqs As Short

        On Error GoTo GetChqBookList_Error

        Dim DChequeBook As New dChequeBook
        Dim rsChqBook As New DataTable

        Dim vclsRow As DataRow
        rsChqBook = DChequeBook.GetUnUsedChqBookList(Me.Acno)

        For Each vclsRow In rsChqBook.Rows
            ' The counter restarts for each cheque book row, so every row's count reflects only
            ' its own PaidInd.
            vintNoChqs = 0
            ' Concatenating an empty string turns a DBNull PaidInd into an empty string. Such a
            ' row runs zero iterations and gets a count of 0.
            For vlngCntr = 1 To Len(vclsRow.Item("PaidInd") & "")
                ' Mid is 1-based, and each position holding '0' counts as one unused cheque. For
                ' example, PaidInd "1100101" has zeros at positions 3, 4 and 6, giving 3.
                If Mid(vclsRow.Item("PaidInd").ToString, vlngCntr, 1) = "0" Then
                    vintNoChqs = vintNoChqs + 1
                End If
            Next
            vclsRow.Item("UnUsedCnt") = vintNoChqs
        Next

        ' The table returned is the same one the data layer produced, with its UnUsedCnt values
        ' filled in above.
        GetChqBookList = rsChqBook

        Exit Function
GetChqBookList_Error:
        ' Any failure, including a missing UnUsedCnt column, is rethrown through LANVOVEXError and
        ' tagged with this method and module.
        Throw LANVOVEXError(Err.GetException, "GetChqBookList", gModuleName)
    End Function

    ''' <summary>
    ''' Loads the account master for Acno and returns its PendingClg when that value is nonzero.
    ''' When the record is not found, or PendingClg is 0, the result is the Decimal default of 0.
    ''' </summary>
    Public Function FindAgClgBalance() As Decimal

        On Error GoTo FindAgClgBalance_Error

        Dim BAcMaster As New bAccountMaster

        If BAcMaster.GetRecord(Me.Acno, True) Then
            If IsDBNull(BAcMaster.PendingClg) OrElse BAcMaster.PendingClg <> 0 Then
                FindAgClgBalance = BAcMaster.PendingClg
            End If
        End If

        Exit Function
FindAgClgBalance_Error:
        Throw LANVOVEXError(Err.GetException, "FindAgClgBalance", gModuleName)
    End Function

    Public Function FindSIEntriesPending() As Boolean

        On Error GoTo FindSIEntriesPending_Error

        Dim DAcClosing As New dAcClosing

        ' The answer from dAcClosing.FindSIEntries for Acno is returned unchanged.
        Return DAcClosing.FindSIEntries(Me.Acno)

        Exit Function
FindSIEntriesPending_Error:
        Throw LANVOVEXError(Err.GetException, "FindSIEntriesPending", gModuleName)
    End Function

    Public Function FindIfChqInBooking() As Boolean

        On Error GoTo FindIfChqInBooking_Error

        Dim DAcClosing As New dAcClosing
        ' The data-layer call takes no arguments, so both AcNo and CloseDate must be copied onto
        ' it first. If CloseDate was never set, the check runs with Date's default value.
        DAcClosing.AcNo = Me.Acno
        DAcClosing.CloseDate = Me.CloseDate

        FindIfChqInBooking = DAcClosing.FindIfChqInBooking()

        Exit Function
FindIfChqInBooking_Error:
        Throw LANVOVEXError(Err.GetException, "FindIfChqInBooking", gModuleName)
    End Function

    ''' <summary>
    ''' Computes closing interest for pAcNo through bIntCalc.FindIntForAcClosing and hands it back
    ''' in the ByRef amount arguments, rounded with the account type's branch round-off settings.
    ''' pRefIntType is filled by the calculation and then decides which round-off applies. The
    ''' optional penal arguments are passed through to the same calculation.
    ''' </summary>
    Public Function FindInterest(ByVal pAcNo As Double, ByRef pRefIntType As TransactionNatureEnum, ByRef pRefIntAmount As Decimal, ByRef pRefAgClIntAmount As Decimal, ByRef pRefPnlIntAmount As Decimal, Optional ByRef pPrinPenal As Decimal = 0, Optional ByRef pIntPenal As Decimal = 0) As Decimal
        Dim bIntCalc As bIntCalc
        Dim bAcc As bAccounts

        On Error GoTo FindInterest_Error
        bIntCalc = New bIntCalc
        bAcc = New bAccounts

        ' The three amounts are cleared first, so an account that GetRecord cannot find comes back
        ' with all three at 0.
        pRefIntAmount = 0
        pRefAgClIntAmount = 0
        pRefPnlIntAmount = 0
        If bAcc.GetRecord(pAcNo, Nothing, 0, 0, True, True) Then

            ' Loan interest is calculated up to the day before CloseDate, and other account types
            ' up to CloseDate itself. For example, a close date on day 15 gives day 14 for a loan
            ' and day 15 otherwise.
            If bAcc.BaseType = AccountBaseEnum.Loan Then
                bIntCalc.FindIntForAcClosing(pAcNo, bAcc.BaseType, Me.CloseDate.AddDays(-1), pRefIntType, pRefIntAmount, pRefAgClIntAmount, pRefPnlIntAmount, Date.MinValue, 0, 1, False, True, False, False, Date.MinValue, TaxOnCrInt, pPrinPenal, pIntPenal)

            Else
                bIntCalc.FindIntForAcClosing(pAcNo, bAcc.BaseType, Me.CloseDate, pRefIntType, pRefIntAmount, pRefAgClIntAmount, pRefPnlIntAmount, Date.MinValue, 0, 1, False, True, False, False, Date.MinValue, TaxOnCrInt, pPrinPenal, pIntPenal)

            End If

            ' The round-off settings come from AccountTypeBranch. If GetRecord left it unset, it
            ' is loaded here by account type, branch and currency, so the rounding below always
            ' has a record to read.
            If bAcc.AccountTypeBranch Is Nothing Then
                bAcc.AccountTypeBranch = New bAccountTypeBr
                bAcc.AccountTypeBranch.GetRecord(bAcc.AcType, bAcc.BranchCode, bAcc.CurrencyCode, True)
            End If

            ' Interest natures from IntCr up to, but not including, AccInt are rounded with the
            ' credit round-off. Every other nature, including AccInt and those above it, uses the
            ' debit round-off.
            If pRefIntType >= TransactionNatureEnum.IntCr And pRefIntType < TransactionNatureEnum.AccInt Then
                pRefIntAmount = RoundOff(pRefIntAmount, bAcc.AccountTypeBranch.CreditInterestRoundOff)
                pRefAgClIntAmount = RoundOff(pRefAgClIntAmount, bAcc.AccountTypeBranch.CreditInterestRoundOff)
                pRefPnlIntAmount = RoundOff(pRefPnlIntAmount, bAcc.AccountTypeBranch.CreditInterestRoundOff)

            Else
                pRefIntAmount = RoundOff(pRefIntAmount, bAcc.AccountTypeBranch.DebitInterestRoundOff)
                pRefAgClIntAmount = RoundOff(pRefAgClIntAmount, bAcc.AccountTypeBranch.DebitInterestRoundOff)
                pRefPnlIntAmount = RoundOff(pRefPnlIntAmount, bAcc.AccountTypeBranch.DebitInterestRoundOff)
                ' The two penal amounts are rounded only when GetBankNature returns PNB; for any
                ' other bank nature they come back as the calculation left them.
                If GetBankNature() = BankNatureEnum.PNB Then
                    pPrinPenal = RoundOff(pPrinPenal, bAcc.AccountTypeBranch.DebitInterestRoundOff)
                    pIntPenal = RoundOff(pIntPenal, bAcc.AccountTypeBranch.DebitInterestRoundOff)
                End If

            End If
        End If

        Exit Function

FindInterest_Error:

        Throw LANVOVEXError(Err.GetException(), "FindInterest", gModuleName)
    End Function

    Private Function IsLoanPending(ByVal pAcNo As Double) As Boolean

        On Error GoTo IsLoanPending_Error

        Exit Function
IsLoanPending_Error:
        Throw LANVOVEXError(Err.GetException, "IsLoanPending", gModuleName)
    End Function

    Public Function FindPendingCharges() As Decimal
        On Error GoTo FindPendingCharges_Error
        FindPendingCharges = 0
        Exit Function

FindPendingCharges_Error:
        Throw LANVOVEXError(Err.GetException, "FindPendingCharges", gModuleName)
    End Function

    ''' <summary>
    ''' When the account master has a nonzero shadow debit or credit, copies both values into the
    ''' ByRef arguments and into the ShadowDr and ShadowCr properties. If both are 0, or the record
    ''' is not found, the arguments and properties keep their previous values.
    ''' </summary>
    Public Function FindShadowBalance(ByVal pForDr As Boolean, ByVal pForCr As Boolean, ByRef pRetShadowDr As Decimal, ByRef pRetShadowCr As Decimal)

        On Error GoTo FindShadowBalance_Error

        Dim BAcMaster As New bAccountMaster

        If BAcMaster.GetRecord(Me.Acno, True) Then
            ' Using Or here means one nonzero side is enough to copy both sides, including a side
            ' that is 0.
            If BAcMaster.ShadowDr <> 0 Or BAcMaster.ShadowCr <> 0 Then
                pRetShadowCr = BAcMaster.ShadowCr
                pRetShadowDr = BAcMaster.ShadowDr
                ShadowCr = BAcMaster.ShadowCr
                ShadowDr = BAcMaster.ShadowDr
            End If
        End If

        Exit Function
FindShadowBalance_Error:
        Throw LANVOVEXError(Err.GetException, "FindShadowBalance", gModuleName)
    End Function

    ''' <summary>
    ''' Asks dAcClosing whether OCC entries are pending for the account as of pCloseDate. The
    ''' pending number comes back through a local that starts empty, so a successful call always
    ''' overwrites the caller's pPendingNo.
    ''' </summary>
    Public Function IsOCCPending(ByVal pAcNo As Double, ByVal pCloseDate As Date, ByRef pPendingNo As String) As Boolean
        On Error GoTo IsOCCPending_Error
        Dim ObjAcClosing As New dAcClosing
        Dim lstrPendingNo As String
        lstrPendingNo = ""

        ' The data-layer result is returned as is; this layer adds no check of its own.
        IsOCCPending = ObjAcClosing.IsOCCPending(pAcNo, pCloseDate, lstrPendingNo)
        pPendingNo = lstrPendingNo
        ObjAcClosing = Nothing

        Exit Function

IsOCCPending_Error:
        Throw LANVOVEXError(Err.GetException, "IsOCCPending", gModuleName)
    End Function
    ''' <summary>
    ''' Follows the same pattern as IsOCCPending, for OBC entries through dAcClosing.IsOBCPending.
    ''' </summary>
    Public Function IsOBCPending(ByVal pAcNo As Double, ByVal pCloseDate As Date, ByRef pPendingNo As String) As Boolean
        On Error GoTo IsOBCPending_Error
        Dim ObjAcClosing As New dAcClosing
        Dim lstrPendingNo As String
        lstrPendingNo = ""

        IsOBCPending = ObjAcClosing.IsOBCPending(pAcNo, pCloseDate, lstrPendingNo)

        ' pPendingNo is overwritten after every successful data-layer call, even when nothing is
        ' pending.
        pPendingNo = lstrPendingNo
        ObjAcClosing = Nothing

        Exit Function

IsOBCPending_Error:
        Throw LANVOVEXError(Err.GetException, "IsOBCPending", gModuleName)
    End Function

    ''' <summary>
    ''' Loads the closing figures for Acno into the object's properties. It sets AgClBalance,
    ''' AccumInt and Ind7Int directly, sets ShadowDr and ShadowCr through FindShadowBalance, and
    ''' finally runs GetFolioChargesOnAcClose.
    ''' </summary>
    Public Function FillDetails() As Boolean

        Dim vlngShadowDr As Decimal
        Dim vlngShadowCr As Decimal

        On Error GoTo FillDetails_Error
        Dim BAcMaster As New bAccountMaster

        ' AccumInt and Ind7Int below are read from the master object that this call loads.
        Call BAcMaster.GetRecord(Me.Acno, True)

        IsLoanPending(Me.Acno)
        ' FindAgClgBalance loads the master record again on its own bAccountMaster, separately
        ' from the one loaded above.
        Me.AgClBalance = FindAgClgBalance()

        Me.AccumInt = BAcMaster.AccumulatedInt
        Me.Ind7Int = BAcMaster.InterestInd7

        Dim vcFoliocharges As String
        Dim vcFoliochargessure As String
        vcFoliocharges = ""
        vcFoliochargessure = ""

        ' The two locals only receive the ByRef copies. The lasting result is the ShadowDr and
        ' ShadowCr properties that FindShadowBalance sets.
        FindShadowBalance(True, True, vlngShadowDr, vlngShadowCr)
        GetFolioChargesOnAcClose()

        Exit Function

FillDetails_Error:

        Throw LANVOVEXError(Err.GetException, "FillDetails", gModuleName)

    End Function

    ''' <summary>
    ''' Works out the closing charge for pAcNo through bChargeCalc. Only the Flat charge function
    ''' assigns a result; every other function type, or a value matching no case, leaves the result
    ''' at the Decimal default of 0.
    ''' </summary>
    Public Function GetAcClosingCharges(ByVal pAcNo As Double) As Decimal

        Dim vlngChargeAmount As Double
        Dim venmChgFunction As ChgCalFunction
        Dim vintChgCode As Integer
        Dim vintFolioAmt As Double
        Dim vdtCurrDate As Date

        On Error GoTo GetAcClosingCharges_Error
        Dim bchargecalc As New bChargeCalc
        Dim vcService As String = ""
        Dim vcSubService As String = ""

        ' The charge code is the first four characters of the account number as text. For example,
        ' 123456789012 becomes "1234", and Val turns that into 1234.
        vintChgCode = Val(Mid(CStr(pAcNo), 1, 4))

        ' Charges are dated by the working date from FetchWorkingDate(0), not by CloseDate.
        vdtCurrDate = FetchWorkingDate(0)

        vlngChargeAmount = 0

        ' The charge amount is set to 0 just before this call. The same code 13, vcSubService and
        ' vlngChargeAmount given here are passed again to TrnChgForFlat in the Flat branch.
        venmChgFunction = bchargecalc.GetFunctionType(pAcNo, 13, vintChgCode, vcService, vcSubService, vlngChargeAmount, 0, 0)
        vintFolioAmt = vlngChargeAmount

        Select Case venmChgFunction

            Case ChgCalFunction.Flat
                ' The flat charge is computed for the working date fetched above and returned
                ' directly as the function result.
                GetAcClosingCharges = bchargecalc.TrnChgForFlat(pAcNo, vintChgCode, vcSubService, 13, vdtCurrDate, vlngChargeAmount, 0, "", "")

            Case ChgCalFunction.PeriodicalCharge

            Case ChgCalFunction.Slab_On_Balance

            Case ChgCalFunction.Slab_On_Transactions

            Case ChgCalFunction.TrnPartLiq

        End Select

        bchargecalc = Nothing
        Exit Function
GetAcClosingCharges_Error:

        Throw LANVOVEXError(Err.GetException, "GetAcClosingCharges", gModuleName)
    End Function

End Class
