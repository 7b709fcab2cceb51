' Exposes a term deposit's stored fields as properties and derives from them its maturity state,
' the months and days it has run before maturity, post-maturity excess interest and the net amount
' payable. The derived getters read mvar fields filled elsewhere in the class, branch by the
' scheme nature letter, and use the branch working date, which WorkingDate fetches on first use
' and then caches. IsPreMature feeds PreMatureMonths, which in turn feeds PreMatureFDMonthsAfterRD
' and PreMatureDays, while IsMatured gates ExcessInterestFD and the maturity branches of
' NetPayable. NetPayable and ExcessInterestFD also write fields such as NewInterest, the maturity
' amount and ExcessIntRate while being read, so reading them changes later results. A getter that
' leaves its value unassigned on some path returns False or 0, the type default.
#Region "Imports"
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Control
#End Region
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42106 ' Function doesn't return a value on all code paths. Are you missing a 'Return' statement?
Partial Public Class bDepositMaster
    Inherits BusinessCommon
    Implements IDisposable

    Public Property TenderDepositName() As String
        Get
            TenderDepositName = mvarTenderDepositName
        End Get
        Set(ByVal Value As String)
            mvarTenderDepositName = Value
        End Set
    End Property

    Public Property CorrOperator() As Integer
        Get
            CorrOperator = mvarCorrOperator
        End Get
        Set(ByVal Value As Integer)
            mvarCorrOperator = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the date one month before maturity, or DBNull when the maturity date is DBNull or
    ''' not a date. For a maturity of 15 Dec this gives 15 Nov.
    ''' </summary>
    Public ReadOnly Property LastInstallmentDueON() As Object
        Get
            If IsDBNull(mvarMaturityDate) Or Not IsDate(mvarMaturityDate) Then
                Return DBNull.Value
            End If
            Return DateAdd(DateInterval.Month, -1, CDate(mvarMaturityDate))
        End Get
    End Property

    ''' <summary>
    ''' True only when the maturity date has been reached and no installments are outstanding (due
    ''' &lt;= paid). Every other path, including a missing or invalid maturity date or working date,
    ''' falls through and returns False.
    ''' </summary>
    Public ReadOnly Property IsMatured() As Boolean
        Get
            ' The working date is read once into a local so the DBNull test and the comparison use
            ' the same value.
            Dim WDate As Object
            WDate = WorkingDate
            If IsDBNull(mvarMaturityDate) Then
                IsMatured = False
            ElseIf Not IsDate(mvarMaturityDate) Then
                IsMatured = False
            ElseIf IsDBNull(WDate) Then
                IsMatured = False
            ElseIf CDate(mvarMaturityDate) <= CDate(WDate) And mvarDueInstallament <= mvarPaidInstallment Then
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' For nature D, only a maturity date still in the future makes the deposit premature. Other
    ''' natures are also premature while installments are outstanding. For example, an R deposit
    ''' past its maturity date with 10 due and 8 paid installments is premature here and not matured
    ''' in IsMatured.
    ''' </summary>
    Public ReadOnly Property IsPreMature() As Boolean
        Get
            If IsDBNull(mvarMaturityDate) Then
                IsPreMature = False
            ElseIf Not IsDate(mvarMaturityDate) Then
                IsPreMature = False
            ElseIf IsDBNull(WorkingDate) Then
                IsPreMature = False
            Else
                If mvarSchemeNature = "D" Then
                    If CDate(mvarMaturityDate) > CDate(WorkingDate) Then
                        IsPreMature = True
                    End If
                Else

                    If CDate(mvarMaturityDate) > CDate(WorkingDate) Or mvarDueInstallament > mvarPaidInstallment Then
                        IsPreMature = True
                    End If
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' True when an overdue date is recorded and the deposit is not premature. It does not compare
    ''' the overdue date with the working date.
    ''' </summary>
    Public ReadOnly Property IsOverdue() As Boolean
        Get
            If IsDBNull(mvaroverduedate) Then Return False
            If IsPreMature Then Return False
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Counts the whole months from the deposit date up to the working date, or 0 when the deposit
    ''' is not premature or the nature matches none of R, F, M and D. The nature is compared exactly
    ''' as stored, without trimming or case change.
    ''' </summary>
    Public ReadOnly Property PreMatureMonths() As Short
        Get
            Dim PrevDate, NextDate As Date
            Dim m As Short = 0
            If Me.IsPreMature Then
                ' For R, the count also stops once it reaches the number of paid installments.
                ' Deposit on 1 Jan with 2 paid and a working date of 20 Jun: tempdate is 1 Mar, so
                ' the loop runs to m=2, then stops because 1 Mar is not later than PrevDate 1 Mar.
                If mvarSchemeNature = "R" Then
                    PrevDate = CDate(mvarDepositDate)
                    NextDate = DateAdd(DateInterval.Month, m + 1, CDate(mvarDepositDate))
                    Dim tempdate As Date = DateAdd(DateInterval.Month, mvarPaidInstallment, CDate(mvarDepositDate))
                    While NextDate <= WorkingDate And tempdate > PrevDate
                        m = m + 1
                        PrevDate = DateAdd(DateInterval.Month, m, CDate(mvarDepositDate))
                        NextDate = DateAdd(DateInterval.Month, m + 1, CDate(mvarDepositDate))
                    End While
                ElseIf mvarSchemeNature = "F" Or mvarSchemeNature = "M" Then
                    PrevDate = CDate(mvarDepositDate)
                    NextDate = DateAdd(DateInterval.Month, m + 1, CDate(mvarDepositDate))
                    ' Each pass moves NextDate to the next monthly anniversary. Deposit on 15 Jan
                    ' with a working date of 20 Apr gives m=3, because 15 Feb, 15 Mar and 15 Apr
                    ' are reached and 15 May is not.
                    While NextDate <= WorkingDate
                        m = m + 1
                        PrevDate = DateAdd(DateInterval.Month, m + 1, CDate(mvarDepositDate))
                        NextDate = PrevDate
                    End While
                ElseIf mvarSchemeNature = "D" Then
                    PrevDate = CDate(mvarDepositDate)
                    NextDate = DateAdd(DateInterval.Month, m + 1, CDate(mvarDepositDate))
                    ' Steps each month from the previous NextDate rather than from the deposit
                    ' date. A deposit on the 31st therefore stays on the shorter day once it has
                    ' passed a short month (31 Jan, 28 Feb, 28 Mar).
                    While NextDate <= WorkingDate
                        m = m + 1
                        NextDate = DateAdd(DateInterval.Month, 1, NextDate)
                    End While

                End If
            End If
            PreMatureMonths = m
        End Get
    End Property

    ''' <summary>
    ''' Days elapsed since the last counted monthly anniversary, clamped to 0 if negative. It stays
    ''' 0 when the deposit is not premature or the nature is C; an unlisted nature leaves DueDate at
    ''' its default date.
    ''' </summary>
    Public ReadOnly Property PreMatureDays() As Short
        Get
            Dim DueDate As DateTime
            Dim m, l As Short
            m = 0

            If Me.IsPreMature Then
                If Me.mvarSchemeNature.Trim.ToUpper() <> "C" Then
                    l = PreMatureMonths()
                    If Me.mvarSchemeNature.Trim.ToUpper() = "R" Then
                        ' For R, DueDate also skips the whole months run after the installment
                        ' months. Deposit on 1 Jan with 2 months and 3 further months gives a
                        ' DueDate of 1 Jun, so a working date of 20 Jun yields 19 days.
                        DueDate = DateAdd(DateInterval.Month, l + PreMatureFDMonthsAfterRD, CDate(mvarDepositDate))
                    ElseIf Me.mvarSchemeNature.Trim.ToUpper() = "F" Or Me.mvarSchemeNature.Trim.ToUpper() = "M" Then
                        DueDate = DateAdd(DateInterval.Month, l, CDate(DepositDate))
                    ElseIf Me.mvarSchemeNature.Trim.ToUpper() = "D" Then
                        DueDate = DateAdd(DateInterval.Month, l, CDate(DepositDate))
                    ElseIf Me.mvarSchemeNature.Trim.ToUpper() = "B" Then
                        DueDate = DateAdd(DateInterval.Month, l, CDate(DepositDate))
                    End If
                    m = DateDiff(DateInterval.Day, DueDate, CDate(WorkingDate))
                    If m < 0 Then
                        m = 0
                    End If
                End If
            End If
            PreMatureDays = m
        End Get
    End Property

    ''' <summary>
    ''' For R only, counts whole months from the end of the PreMatureMonths span up to the working
    ''' date. Deposit on 1 Jan, Months=2 and a working date of 20 Jun: p=1 Mar, and q reaches 1 Apr,
    ''' 1 May and 1 Jun, giving 3. Other natures, and Months=0, return 0.
    ''' </summary>
    Public ReadOnly Property PreMatureFDMonthsAfterRD() As Short
        Get
            If mvarSchemeNature = "R" Then
                Dim Months As Short = PreMatureMonths
                Dim p, q As Date
                Dim i As Short = 0
                If Months > 0 Then
                    p = DateAdd(DateInterval.Month, Months, CDate(DepositDate))
                    q = DateAdd(DateInterval.Month, 1, p)
                    While q <= WorkingDate
                        i = i + 1
                        ' q is rebuilt from the deposit date each pass, not from the previous q.
                        q = DateAdd(DateInterval.Month, Months + i + 1, CDate(DepositDate))
                    End While
                    Return i
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property PreMatureInterestRate() As Single
        Get
            PreMatureInterestRate = mvarPreMatureInterestRate
        End Get
    End Property

    Public ReadOnly Property PreMatureInterest() As Decimal
        Get
            PreMatureInterest = mvarPreMatureInterest
        End Get
    End Property

    Public Property IntThroughECS() As Boolean
        Get
            IntThroughECS = mvarIntThroughECS
        End Get
        Set(ByVal Value As Boolean)
            mvarIntThroughECS = Value
        End Set
    End Property

    Public Property ECSRefAuto() As Integer
        Get
            ECSRefAuto = mvarECSRefAuto
        End Get
        Set(ByVal Value As Integer)
            mvarECSRefAuto = Value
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

    Public Property DoNotFillOtherProperties() As Boolean
        Get
            DoNotFillOtherProperties = mvarDoNotFillOtherProperties
        End Get
        Set(ByVal Value As Boolean)
            mvarDoNotFillOtherProperties = Value
        End Set
    End Property

    Public Property DailyDepPayment() As Boolean
        Get
            DailyDepPayment = mvarDailyDepPayment
        End Get
        Set(ByVal value As Boolean)
            mvarDailyDepPayment = value
        End Set
    End Property

    Public Property PLACForPenalPremComm() As Double
        Get
            PLACForPenalPremComm = mvarPLACForPenalPremComm
        End Get
        Set(ByVal Value As Double)
            mvarPLACForPenalPremComm = Value
        End Set
    End Property

    Public Property PenalonPrematureClose() As Decimal
        Get
            PenalonPrematureClose = mvarPenalonPrematureClose
        End Get
        Set(ByVal Value As Decimal)
            mvarPenalonPrematureClose = Value
        End Set
    End Property

    ''' <summary>
    ''' Always 0; no excess interest is computed for recurring deposits.
    ''' </summary>
    Public ReadOnly Property ExcessInterestRD() As Decimal
        Get
            Return 0D
        End Get
    End Property


    ''' <summary>
    ''' Computes interest for the period after maturity, and only for a matured deposit; otherwise
    ''' it returns 0. Optional arguments override the start and end dates, rate, balance add-on,
    ''' slab days and compounding mode. Reading it also sets ExcessIntRate to the rate finally used.
    ''' </summary>
    Public ReadOnly Property ExcessInterestFD(Optional ByVal pNewRateByUser As Decimal = 0D, Optional ByVal pCalcOnDepOrMat As Short = 0, Optional ByVal pSBRate As Decimal = 0D, Optional ByVal pUserInputRate As Boolean = False, Optional ByVal pSlabDays As Integer = 0, Optional ByVal pFromDate As Date = Nothing, Optional ByVal pTillDate As Date = Nothing, Optional ByVal pAddAmount As Decimal = 0, Optional ByVal pCalcSimpleInt As Boolean = False, Optional ByVal pCurrencycode As String = "") As Decimal
        Get
            Dim PrevDate As Date
            Dim Months As Short
            Dim Days As Short
            Dim Bal As Decimal
            Dim IntRate As Decimal
            Dim Interest As Decimal
            Dim lBankMethod As Integer
            Dim aInterestslabs() As String, aInterestslab() As String
            Dim sinterestslab As Short
            ExcessInterestFD = 0
            If IsMatured() Then
                lBankMethod = gBankingMethod(mvarAcno)
                ' When interest slabs are stored, the result is simply the sum of their fourth
                ' fields, and no date or rate calculation follows. Entries are split on '~' and
                ' fields on '^', and entries with fewer than four fields are skipped.
                If Not (String.Concat(mvarInterestSlabs, "").Trim() = "") Then
                    aInterestslabs = mvarInterestSlabs.Split(CChar(Chr(126)))
                    For sinterestslab = 0 To CShort(aInterestslabs.Length() - 1)
                        aInterestslab = aInterestslabs(sinterestslab).Split(CChar(Chr(94)))
                        If aInterestslab.Length > 3 Then
                            ExcessInterestFD = ExcessInterestFD + CDbl(aInterestslab(3))
                        End If
                    Next
                    Return ExcessInterestFD
                End If
                ' The period runs from maturity, or pFromDate when given, up to pTillDate, which
                ' defaults to the working date.
                PrevDate = CDate(mvarMaturityDate)
                If Not IsDateNull(pFromDate) Then
                    PrevDate = pFromDate
                End If
                If IsDateNull(pTillDate) Then
                    pTillDate = WorkingDate()
                End If

                ' Months starts at its default 0 and counts whole months in the period. The
                ' remainder becomes Days. Maturity on 10 Mar with a till date of 25 May gives
                ' Months=2 (10 Apr and 10 May are reached, 10 Jun is not), PrevToDate 10 May and
                ' Days=15.
                While DateAdd(DateInterval.Month, Months + 1, PrevDate) <= pTillDate
                    Months = Months + 1
                End While
                Dim PrevToDate As Object
                PrevToDate = DateAdd(DateInterval.Month, Months, PrevDate)

                Days = DateDiff(DateInterval.Day, CDate(PrevToDate), pTillDate)
                If Days < 0 Then
                    Days = 0
                End If

                ' The interest base depends on the banking method and the interest indicator. With
                ' indicator 2 under a banking method, the full net balance with accrued interest
                ' is used only once six months have passed since maturity and the till date lies
                ' after maturity; otherwise only principal less withdrawals is used.
                If lBankMethod > 0 And mvarInterestIndicator = 2 Then
                    If CDate(mvarMaturityDate).AddMonths(6) <= WorkingDate AndAlso Not IsDateNull(pTillDate) AndAlso pTillDate > mvarMaturityDate Then
                        Bal = mvarDepositAmount - mvarPartWithdrawal + mvarInterestAmount - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount - mvarTDSRecoverable
                        If pAddAmount > 0 Then
                            Bal = Bal + pAddAmount
                        End If
                    Else
                        Bal = mvarDepositAmount - mvarPartWithdrawal
                    End If
                Else
                    If mvarInterestIndicator = 2 Then
                        Bal = mvarDepositAmount - mvarPartWithdrawal - mvarCummulativeTax - mvarTDSRecoverable
                    Else
                        ' When the indicator is not 2, accrued interest not yet paid stays in the
                        ' balance.
                        Bal = mvarDepositAmount + mvarInterestAmount - mvarPartWithdrawal - (mvarInterestPaid + mvarCummulativeTax) - mvarTDSRecoverable
                    End If
                    If lBankMethod > 0 And pAddAmount > 0 Then
                        Bal = Bal + pAddAmount
                    End If
                End If

                ' A nonzero pSBRate is used directly. Otherwise the rate is looked up for the
                ' maturity date, the balance and the period just counted.
                If Not pSBRate = 0 Then
                    IntRate = pSBRate
                Else
                    IntRate = CDec(FindRate(mvarInterestPattern, CDate(mvarMaturityDate), Bal, Months, Days, False))
                End If
                ' When the bank nature is 19 under a banking method, the rate is looked up again
                ' as of the last quarter date for the deposit's own period, and pUserInputRate
                ' chooses between that rate and pNewRateByUser.
                If lBankMethod > 0 And GetBankNature() = 19 Then
                    Dim LastQuterDate As Date = GetLastQuarterDate(WorkingDate)
                    IntRate = CDec(FindRate(mvarInterestPattern, LastQuterDate, Bal, mvarPeriodMonth, mvarPeriodDays, False))
                    If Not pUserInputRate = True Then
                        mvarExcessIntRate = IntRate
                    Else
                        IntRate = pNewRateByUser
                    End If
                ElseIf pNewRateByUser = IntRate Then
                    mvarExcessIntRate = IntRate
                Else
                    IntRate = pNewRateByUser
                End If
                mvarExcessIntRate = IntRate
                ' A positive pSlabDays replaces the counted period with that many days and no
                ' months.
                If pSlabDays > 0 Then
                    Months = 0
                    Days = pSlabDays
                End If
                ' pCalcSimpleInt passes True for both compounding flags; otherwise the deposit's
                ' PrematureCompoundedreq and CalcInterestOnIntRest settings are passed.
                If pCalcSimpleInt Then
                    Interest = GetInterest(EnumClass.TDNatureEnum.PrematureWithdrawal, AccountType, Bal, Months, Days, PrevDate, pTillDate, Math.Abs(IntRate), InterestIndicator, InterestFrequency, CBool(IIf(IsDBNull(InterestReference) Or InterestReference = 0, False, True)), 0, True, True, pCurrencycode, False, 0.0F, 0D)
                Else
                    Interest = GetInterest(EnumClass.TDNatureEnum.PrematureWithdrawal, AccountType, Bal, Months, Days, PrevDate, pTillDate, Math.Abs(IntRate), InterestIndicator, InterestFrequency, CBool(IIf(IsDBNull(InterestReference) Or InterestReference = 0, False, True)), 0, PrematureCompoundedreq, CalcInterestOnIntRest, pCurrencycode, False, 0.0F, 0D)
                End If

                ' GetInterest receives the absolute rate, so a negative rate is applied here by
                ' flipping the sign of the result.
                If IntRate < 0 Then
                    Interest = -Interest
                End If
                Return Interest
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property LateInstallmentCharges() As Decimal
        Get
            Return mvarLateInstallmentCharges
        End Get
    End Property

    Public ReadOnly Property ErrorStr() As String
        Get
            ErrorStr = mvarErrorStr
        End Get
    End Property

    ''' <summary>
    ''' Fetches the branch working date on the first read and caches it in mvarWorkingDate. Later
    ''' reads reuse it even if mvarBranchCode changes.
    ''' </summary>
    Private ReadOnly Property WorkingDate() As Object
        Get
            If IsDBNull(mvarWorkingDate) Or IsNothing(mvarWorkingDate) Then
                mvarWorkingDate = FetchWorkingDate(mvarBranchCode)
            End If
            WorkingDate = mvarWorkingDate
        End Get
    End Property
    ''' <summary>
    ''' Net amount payable on the deposit: principal less part withdrawals plus interest, minus
    ''' interest already paid, tax, penalty and, for some natures, TDS. The interest term and the
    ''' maturity handling differ by scheme nature. Reading it also sets NewInterest for nature D and
    ''' can rewrite the maturity amount for nature R.
    ''' </summary>
    Public ReadOnly Property NetPayable() As Decimal
        Get
            Dim DepInterest As Decimal
            Dim vWorkingDate As Object = ""
            If SchemeNature = "D" Then
                ' For D, the last daily interest becomes NewInterest. A premature deposit counts
                ' only that figure; otherwise it is added to InterestAmount, or InterestAmount is
                ' used alone when it is 0.
                DepInterest = GetLastDailyInterest(mvarAcno, mvarDepositNumber)
                NewInterest = DepInterest
                If Me.IsPreMature Then
                    Return mvarDepositAmount - mvarPartWithdrawal + NewInterest - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount
                Else
                    If DepInterest = 0 Then
                        Return mvarDepositAmount - mvarPartWithdrawal + InterestAmount - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount
                    Else
                        Return mvarDepositAmount - mvarPartWithdrawal + (InterestAmount + DepInterest) - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount
                    End If
                End If
            ElseIf SchemeNature = "R" Then
                Dim temp As Decimal

                temp = mvarDepositAmount - mvarPartWithdrawal + NewInterest - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount
                vWorkingDate = WorkingDate
                ' A matured R deposit is paid from the maturity amount rather than from principal
                ' plus NewInterest, after the adjustments below.
                If IsMatured() Then
                    ' For one configured bank short name, when more installments were paid than
                    ' were due, each extra installment adds InstallmentAmount to the maturity
                    ' amount. For example, 12 due and 14 paid at 500 raises 10000 to 11000.
                    If DueInstallament < PaidInstallment And mvarDepositAmount > DueInstallament * InstallmentAmount And (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "SSBL" Then
                        ' mvarOldMatAmt holds the first maturity amount seen, and later reads
                        ' restore it before adjusting. Repeated reads therefore give 11000 each
                        ' time instead of adding another 1000 on every read.
                        If mvarOldMatAmt = 0 Then
                            mvarOldMatAmt = mvarMaturityAmount
                        Else
                            mvarMaturityAmount = mvarOldMatAmt
                        End If
                        mvarMaturityAmount = mvarMaturityAmount + (PaidInstallment - DueInstallament) * InstallmentAmount
                        ' VB evaluates And before Or, so this test reads as (extra installments
                        ' paid and deposit above maturity less interest) or (paid installments
                        ' times amount differs from the deposit) or (configured bank, installments
                        ' exactly cover the deposit, and maturity gain exceeds accrued interest).
                        temp = mvarMaturityAmount - mvarPartWithdrawal - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount
                    ElseIf DueInstallament < PaidInstallment And mvarDepositAmount > mvarMaturityAmount - NewInterest Or PaidInstallment * InstallmentAmount <> mvarDepositAmount Or (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "SSBL" And (PaidInstallment * InstallmentAmount = mvarDepositAmount) And (mvarMaturityAmount - mvarDepositAmount) > mvarInterestAmount Then
                        If mvarOldMatAmt = 0 Then
                            mvarOldMatAmt = mvarMaturityAmount
                        Else
                            mvarMaturityAmount = mvarOldMatAmt
                        End If
                        ' In this case the maturity amount is rebuilt as principal plus
                        ' NewInterest.
                        mvarMaturityAmount = mvarDepositAmount + NewInterest
                        temp = mvarMaturityAmount - mvarPartWithdrawal - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount
                    Else
                        temp = mvarMaturityAmount - mvarPartWithdrawal - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount
                    End If
                End If
                Return temp
            Else
                Dim temp As Decimal

                ' For a reversal of a part-withdrawal voucher, only part-withdrawal principal,
                ' interest and tax are netted. Interest paid, tax amount, penalty and TDS are not
                ' deducted.
                If IsForSafixReversal And IsVoucherTypePartWith Then
                    temp = mvarDepositAmount - mvarPartWithdrawal + NewInterest - (mvarCummulativeTax - mvarPartWithdrawalTax)
                Else
                    temp = mvarDepositAmount - mvarPartWithdrawal + NewInterest - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount - mvarTDSRecoverable
                End If
                vWorkingDate = WorkingDate
                If IsMatured() Then
                    ' A matured flexi scheme with part withdrawals keeps the figure computed above
                    ' instead of switching to the maturity amount.
                    If mvarPartWithdrawal > 0 AndAlso New dAccountType().IsActypeFlexi(mvarScheme) Then
                    ElseIf GetBankNature() = 19 AndAlso gBankingMethod(Acno) > 0 Then
                        temp = mvarMaturityAmount + mvarInterestAmount - mvarPartWithdrawal - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount - mvarTDSRecoverable - mvarTdsMaturity
                    Else
                        temp = mvarMaturityAmount - mvarPartWithdrawal - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount - mvarTDSRecoverable - mvarTdsMaturity
                    End If
                End If
                Return temp
            End If
        End Get
    End Property
    Public ReadOnly Property DepositType() As String
        Get
            DepositType = mvarDepositType
        End Get
    End Property
    Public ReadOnly Property ITCodeDesc() As String
        Get
            ITCodeDesc = mvarITCodeDesc
        End Get
    End Property
    Public ReadOnly Property AcStatusDesc() As String
        Get
            AcStatusDesc = mvarAcStatusDesc
        End Get
    End Property
    Public Property RenewWithInterest() As Short
        Get
            RenewWithInterest = mvarRenewWithInterest
        End Get
        Set(ByVal Value As Short)
            mvarRenewWithInterest = Value
        End Set
    End Property

    Public Property RenewalPeriodMonth() As Short
        Get
            RenewalPeriodMonth = mvarRenewalPeriodMonth
        End Get
        Set(ByVal Value As Short)
            mvarRenewalPeriodMonth = Value
        End Set
    End Property

    Public Property RenewalPeriodDays() As Short
        Get
            RenewalPeriodDays = mvarRenewalPeriodDays
        End Get
        Set(ByVal Value As Short)
            mvarRenewalPeriodDays = Value
        End Set
    End Property

    Public Property RenewInstruction() As Short
        Get
            RenewInstruction = mvarRenewInstruction
        End Get
        Set(ByVal Value As Short)
            mvarRenewInstruction = Value
        End Set
    End Property

    Public Property TDIntDistributionStr() As String
        Get
            TDIntDistributionStr = mvarTDIntDistributionStr
        End Get
        Set(ByVal Value As String)
            mvarTDIntDistributionStr = Value
        End Set
    End Property

    Public Property TDMatDistributionStr() As String
        Get
            TDMatDistributionStr = mvarTDMatDistributionStr
        End Get
        Set(ByVal Value As String)
            mvarTDMatDistributionStr = Value
        End Set
    End Property

    Public ReadOnly Property NetDepositPayableAmt() As Decimal
        Get
            Return mvarNetDepositPayableAmt
        End Get
    End Property

    Public ReadOnly Property PrematureCompoundedreq() As Boolean
        Get
            Return mvarPrematureCompoundedReq
        End Get
    End Property

    ''' <summary>
    ''' Passed to GetInterest in ExcessInterestFD unless simple interest is requested.
    ''' </summary>
    Public ReadOnly Property CalcInterestOnIntRest() As Boolean
        Get
            Return mvarCalcInterestOnIntRest
        End Get
    End Property

    ''' <summary>
    ''' Also set as a side effect of reading ExcessInterestFD, to the rate that read used.
    ''' </summary>
    Public Property ExcessIntRate() As Decimal
        Get
            Return mvarExcessIntRate
        End Get
        Set(ByVal Value As Decimal)
            mvarExcessIntRate = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the same field as CalcInterestOnIntRest, so the two properties always agree.
    ''' </summary>
    Public ReadOnly Property WithdrawalWithInterest() As Boolean
        Get
            Return mvarCalcInterestOnIntRest
        End Get
    End Property

    Public Property PrematureRate() As Decimal
        Get
            Return mvarPrematureRate
        End Get
        Set(ByVal Value As Decimal)
            mvarPrematureRate = Value
        End Set
    End Property

    Public Property PrematureAmount() As Decimal
        Get
            Return mvarPrematureAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarPrematureAmount = Value
        End Set
    End Property
    Public ReadOnly Property OtherDepInTDCashLimit() As Byte
        Get
            Return mvarOtherDepInTDCashLimit
        End Get
    End Property
    Public ReadOnly Property PremMonthForSimpleInt() As Boolean
        Get
            Return mvarPremMonthForSimpleInt
        End Get
    End Property

    Public Property InstAmt() As Decimal
        Get
            Return mvarInstAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarInstAmt = Value
        End Set
    End Property

    ''' <summary>
    ''' Deducted from the balance in ExcessInterestFD and from NetPayable for natures other than D
    ''' and R.
    ''' </summary>
    Public Property TDSRecoverable() As Decimal
        Get
            Return mvarTDSRecoverable
        End Get
        Set(ByVal Value As Decimal)
            mvarTDSRecoverable = Value
        End Set
    End Property


    Public Property TDSCalcRecoverable() As Decimal
        Get
            Return mvarTDSCalcRecoverable
        End Get
        Set(ByVal Value As Decimal)
            mvarTDSCalcRecoverable = Value
        End Set
    End Property
End Class
#Enable Warning BC42106 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
