' Builds an estimated interest schedule for fixed deposits as a DataTable with one row per
' schedule line. GetReport fetches the deposits in an account and deposit-number range and loads
' each one into this class's properties. For each deposit it writes an opening row, then calls
' GetInterest to walk from the deposit date to maturity one interest period at a time.
' GetProvisionDueDate sets where each period ends: it either counts whole months from the deposit
' date or snaps to fixed calendar period ends. FillRs copies the current property values into a
' row, so every property must be set before each FillRs call; Balance and Credit carry the running
' figures from one row to the next.
Imports System.Data.DataTable
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Holds one deposit's values at a time in its properties and gathers every row produced for all
''' deposits into a single table.
''' </summary>
Public Class bFDEstimatedInterest
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bFDEstimatedInterest"
    ''' <summary>
    ''' Created once in the constructor and never cleared, so a second GetReport call on the same
    ''' instance returns the earlier rows as well.
    ''' </summary>
    Private dtData As DataTable
    Private mBranchName As String
    Private mAccountName As String
    Private mResAddress1 As String
    Private mResAddress2 As String
    Private mResAddress3 As String
    Private mResCity As String
    Private mResPin As String
    Private mBranchCode As Short
    Private mActype As Short
    Private macno As Long
    Private mCurrencyCode As String
    Private mCustomerNumber As Integer
    Private mName As String
    Private mDepositNumber As Short
    Private mReceiptNumber As String
    Private mDepositAmount As Decimal
    Private mDepositDate As Date
    Private mPeriodMonth As Short
    Private mPeriodDays As Short
    Private mInterestIndicator As Short
    Private mInterestRate As Decimal
    Private mInterestFrequency As Short
    Private mMaturityAmount As Decimal
    ''' <summary>
    ''' Typed Object rather than Date so it can hold DBNull.Value when a deposit has no maturity
    ''' date; GetReport relies on that to skip the interest walk.
    ''' </summary>
    Private mMaturityDate As Object
    Private mTrnDate As Date
    Private mParticulars As String
    Private mDebit As Decimal
    Private mCredit As Decimal
    Private mBalance As Decimal
    Private mPartyQtr As Boolean

    Public Property BranchName() As String
        Get
            BranchName = mBranchName
        End Get
        Set(ByVal Value As String)
            mBranchName = Value
        End Set
    End Property

    Public Property AccountName() As String
        Get
            AccountName = mAccountName
        End Get
        Set(ByVal Value As String)
            mAccountName = Value
        End Set
    End Property

    Public Property ResAddress1() As String
        Get
            ResAddress1 = mResAddress1
        End Get
        Set(ByVal Value As String)
            mResAddress1 = Value
        End Set
    End Property

    Public Property ResAddress2() As String
        Get
            ResAddress2 = mResAddress2
        End Get
        Set(ByVal Value As String)
            mResAddress2 = Value
        End Set
    End Property

    Public Property ResAddress3() As String
        Get
            ResAddress3 = mResAddress3
        End Get
        Set(ByVal Value As String)
            mResAddress3 = Value
        End Set
    End Property

    Public Property ResCity() As String
        Get
            ResCity = mResCity
        End Get
        Set(ByVal Value As String)
            mResCity = Value
        End Set
    End Property

    Public Property ResPin() As String
        Get
            ResPin = mResPin
        End Get
        Set(ByVal Value As String)
            mResPin = Value
        End Set
    End Property

    Public Property BranchCode() As Short
        Get
            BranchCode = mBranchCode
        End Get
        Set(ByVal Value As Short)
            mBranchCode = Value
        End Set
    End Property

    Public Property Actype() As Short
        Get
            Actype = mActype
        End Get
        Set(ByVal Value As Short)
            mActype = Value
        End Set
    End Property

    Public Property Acno() As Long
        Get
            Acno = macno
        End Get
        Set(ByVal Value As Long)
            macno = Value
        End Set
    End Property

    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mCurrencyCode
        End Get
        Set(ByVal Value As String)
            mCurrencyCode = Value
        End Set
    End Property

    Public Property CustomerNumber() As Integer
        Get
            CustomerNumber = mCustomerNumber
        End Get
        Set(ByVal Value As Integer)
            mCustomerNumber = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Public Property DepositNumber() As Short
        Get
            DepositNumber = mDepositNumber
        End Get
        Set(ByVal Value As Short)
            mDepositNumber = Value
        End Set
    End Property

    Public Property ReceiptNumber() As String
        Get
            ReceiptNumber = mReceiptNumber
        End Get
        Set(ByVal Value As String)
            mReceiptNumber = Value
        End Set
    End Property

    Public Property DepositAmount() As Decimal
        Get
            DepositAmount = mDepositAmount
        End Get
        Set(ByVal Value As Decimal)
            mDepositAmount = Value
        End Set
    End Property

    Public Property DepositDate() As Date
        Get
            DepositDate = mDepositDate
        End Get
        Set(ByVal Value As Date)
            mDepositDate = Value
        End Set
    End Property

    Public Property PeriodMonth() As Short
        Get
            PeriodMonth = mPeriodMonth
        End Get
        Set(ByVal Value As Short)
            mPeriodMonth = Value
        End Set
    End Property

    Public Property PeriodDays() As Short
        Get
            PeriodDays = mPeriodDays
        End Get
        Set(ByVal Value As Short)
            mPeriodDays = Value
        End Set
    End Property

    Public Property InterestIndicator() As Short
        Get
            InterestIndicator = mInterestIndicator
        End Get
        Set(ByVal Value As Short)
            mInterestIndicator = Value
        End Set
    End Property

    Public Property InterestRate() As Decimal
        Get
            InterestRate = mInterestRate
        End Get
        Set(ByVal Value As Decimal)
            mInterestRate = Value
        End Set
    End Property

    Public Property InterestFrequency() As Short
        Get
            InterestFrequency = mInterestFrequency
        End Get
        Set(ByVal Value As Short)
            mInterestFrequency = Value
        End Set
    End Property

    Public Property MaturityAmount() As Decimal
        Get
            MaturityAmount = mMaturityAmount
        End Get
        Set(ByVal Value As Decimal)
            mMaturityAmount = Value
        End Set
    End Property

    Public Property MaturityDate() As Object
        Get
            MaturityDate = mMaturityDate
        End Get
        Set(ByVal Value As Object)
            mMaturityDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Object, but the setter stores into a Date field, so any value assigned here must
    ''' convert to a date.
    ''' </summary>
    Public Property TrnDate() As Object
        Get
            TrnDate = mTrnDate
        End Get
        Set(ByVal Value As Object)
            mTrnDate = Value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mParticulars
        End Get
        Set(ByVal Value As String)
            mParticulars = Value
        End Set
    End Property

    Public Property Debit() As Decimal
        Get
            Debit = mDebit
        End Get
        Set(ByVal Value As Decimal)
            mDebit = Value
        End Set
    End Property

    Public Property Credit() As Decimal
        Get
            Credit = mCredit
        End Get
        Set(ByVal Value As Decimal)
            mCredit = Value
        End Set
    End Property

    Public Property Balance() As Decimal
        Get
            Balance = mBalance
        End Get
        Set(ByVal Value As Decimal)
            mBalance = Value
        End Set
    End Property

    ''' <summary>
    ''' Defines the report columns in three groups: branch and address header, account and deposit
    ''' terms, and per-line transaction figures. FillRs fills them by name, so a column added here
    ''' must also be set there.
    ''' </summary>
    Public Sub New()
        Dim mMessage As String

        Try
            dtData = New DataTable
            'Branch Header Details
            dtData.Columns.Add("BranchName", GetType(String))
            dtData.Columns.Add("AccountName", GetType(String))
            dtData.Columns.Add("ResAddress1", GetType(String))
            dtData.Columns.Add("ResAddress2", GetType(String))
            dtData.Columns.Add("ResAddress3", GetType(String))
            dtData.Columns.Add("ResCity", GetType(String))
            dtData.Columns.Add("ResPin", GetType(String))
            '-----------------------------------------------------SHARE INFORMATION-----------------------------------------------------
            dtData.Columns.Add("BranchCode", GetType(Short))
            dtData.Columns.Add("Actype", GetType(Short))
            dtData.Columns.Add("Acno", GetType(Long))
            dtData.Columns.Add("CurrencyCode", GetType(String))
            dtData.Columns.Add("CustomerNumber", GetType(Integer))
            dtData.Columns.Add("Name", GetType(String))
            '-----------------------------------------------------SHARE INFORMATION-----------------------------------------------------
            dtData.Columns.Add("DepositNumber", GetType(Integer))
            dtData.Columns.Add("ReceiptNumber", GetType(String))
            dtData.Columns.Add("DepositAmount", GetType(Decimal))
            dtData.Columns.Add("DepositDate", GetType(Date))
            dtData.Columns.Add("PeriodMonth", GetType(Integer))
            dtData.Columns.Add("PeriodDays", GetType(Integer))
            dtData.Columns.Add("InterestIndicator", GetType(Short))
            dtData.Columns.Add("InterestRate", GetType(Decimal))
            dtData.Columns.Add("InterestFrequency", GetType(Short))
            dtData.Columns.Add("MaturityAmount", GetType(Decimal))
            dtData.Columns.Add("MaturityDate", GetType(Date))
            '-----------------------------------------------------Transaction Details----------------------------------------------
            dtData.Columns.Add("TrnDate", GetType(Date))
            dtData.Columns.Add("Particulars", GetType(String))
            dtData.Columns.Add("Debit", GetType(Decimal))
            dtData.Columns.Add("Credit", GetType(Decimal))
            dtData.Columns.Add("Balance", GetType(Decimal))
            ' Not backed by a property; FillRs builds it from the account and deposit numbers.
            dtData.Columns.Add("GenAcno", GetType(String))
            '----------------------------------------------------Transaction Details---------------------------------------------------
        Catch ex As Exception
            Throw LANVOVEXError(ex, "New", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the current property values into a new row and appends it. Each schedule line is
    ''' produced by setting Particulars, TrnDate, Credit and Balance first and then calling this.
    ''' </summary>
    Private Sub FillRs()
        Dim mRow As DataRow
        Dim mMessage As String

        Try
            mRow = dtData.NewRow

            mRow.Item("BranchName") = BranchName
            mRow.Item("AccountName") = AccountName
            mRow.Item("ResAddress1") = ResAddress1
            mRow.Item("ResAddress2") = ResAddress2
            mRow.Item("ResAddress3") = ResAddress3
            mRow.Item("ResCity") = ResCity
            mRow.Item("ResPin") = ResPin

            mRow.Item("BranchCode") = BranchCode
            mRow.Item("Actype") = Actype
            mRow.Item("Acno") = Acno
            mRow.Item("CurrencyCode") = CurrencyCode
            mRow.Item("CustomerNumber") = CustomerNumber
            mRow.Item("Name") = Name

            mRow.Item("DepositNumber") = DepositNumber
            mRow.Item("ReceiptNumber") = ReceiptNumber

            mRow.Item("DepositAmount") = DepositAmount
            mRow.Item("DepositDate") = DepositDate
            mRow.Item("PeriodMonth") = PeriodMonth
            mRow.Item("PeriodDays") = PeriodDays
            mRow.Item("InterestIndicator") = InterestIndicator
            mRow.Item("InterestRate") = InterestRate
            mRow.Item("InterestFrequency") = InterestFrequency
            mRow.Item("MaturityAmount") = MaturityAmount
            ' MaturityDate may be DBNull.Value, which the Date column accepts as a null cell.
            mRow.Item("MaturityDate") = MaturityDate

            mRow.Item("TrnDate") = TrnDate
            mRow.Item("Particulars") = Particulars
            mRow.Item("Credit") = Credit
            ' Debit is never assigned inside this class, so unless a caller sets it, every row
            ' carries 0 here.
            mRow.Item("Debit") = Debit
            mRow.Item("Balance") = Balance
            ' Joins the account and deposit numbers with a slash, so account 1234 with deposit 2
            ' gives "1234/2". The name differs in case from the "GenAcno" column, and DataTable
            ' name lookup still matches it.
            mRow("GenAcNo") = Acno.ToString + "/" + DepositNumber.ToString

            dtData.Rows.Add(mRow)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Appends one "By Int." row per interest period between DepositDate and MaturityDate. It needs
    ''' DepositDate, MaturityDate, Balance and the deposit terms already set, so it is only called
    ''' from GetReport after the opening row. It returns an empty string; its real output is the
    ''' rows it adds.
    ''' </summary>
    Private Function GetInterest() As Object
        Dim I As Integer
        Dim xI As Integer
        Dim X As Integer
        Dim mTotalAmount As Double
        Dim mMonths As Integer
        Dim mDays As Integer
        Dim mArrAmount() As Double
        Dim Pdd As Object
        Dim ldd As Object
        Dim mInterest As Object
        Dim cFD As bDepositMaster
        Dim mTmpResult As String = ""

        Try
            cFD = New bDepositMaster
            ' mTotalAmount is the principal passed to the interest calculation each period. It
            ' grows only when interest is compounded.
            mTotalAmount = CDbl(DepositAmount)

            ' The month count spans deposit to maturity inclusive. For example, 15-Jan to 14-Apr
            ' gives 3 + 1 = 4.
            xI = DateDiff(DateInterval.Month, DepositDate, CDate(MaturityDate), WeekOfYear:=FirstWeekOfYear.Jan1) + 1

            I = 0

            If xI > 0 Then
                ReDim Preserve mArrAmount(xI)
            Else
                ReDim Preserve mArrAmount(1)
            End If

            ' Pdd is the first day of the current period. It starts at the deposit date and moves
            ' to the day after each due date.
            Pdd = DepositDate
            Do While CDate(Pdd) <= CDate(MaturityDate)
                ' ldd is the last day of the current period, taken from the frequency and the
                ' account type's period rule.
                ldd = GetProvisionDueDate(Actype, CurrencyCode, Pdd, InterestFrequency)
                ' A period reaching or passing maturity is cut at maturity. Its credit is whatever
                ' lifts the running balance to the stored MaturityAmount, so the schedule always
                ' ends exactly on that figure whatever the earlier estimates were.
                If ldd >= MaturityDate Then
                    ldd = MaturityDate
                    Credit = MaturityAmount - Balance
                    Balance = MaturityAmount
                    Particulars = "By Int."
                    TrnDate = ldd
                    Call FillRs()
                    Exit Do
                Else
                    ' VB DateDiff counts calendar month boundaries crossed. From 15-Jun to 30-Jun
                    ' gives 0 months; from 16-Jun to 30-Sep gives 3.
                    mMonths = DateDiff(DateInterval.Month, CDate(Pdd), CDate(ldd), WeekOfYear:=FirstWeekOfYear.Jan1)

                    ' A full financial year from 1-Apr to 31-Mar is measured up to the following
                    ' 1-Apr. For 1-Apr-2023 to 31-Mar-2024 that is 11 months, and then 31 days
                    ' from 1-Mar-2024 to 1-Apr-2024.
                    If CDate(Pdd).Day = 1 And Month(CDate(Pdd)) = 4 And CDate(ldd).Day = 31 And Month(CDate(ldd)) = 3 Then
                        mDays = DateDiff(DateInterval.Day, DateAdd(DateInterval.Month, mMonths, CDate(Pdd)), CDate(ldd).AddDays(1), WeekOfYear:=FirstWeekOfYear.Jan1)
                    ElseIf ldd = MaturityDate Then
                        mDays = DateDiff(DateInterval.Day, DateAdd(DateInterval.Month, mMonths, CDate(Pdd)), CDate(ldd), WeekOfYear:=FirstWeekOfYear.Jan1)
                    Else
                        ' Leftover days run from Pdd plus the whole months to ldd. For 16-Jun to
                        ' 30-Sep: 3 months gives 16-Sep, leaving 14 days.
                        mDays = DateDiff(DateInterval.Day, DateAdd(DateInterval.Month, mMonths, CDate(Pdd)), CDate(ldd), WeekOfYear:=FirstWeekOfYear.Jan1)
                    End If
                    ' The calculator object is reused for every period, so the branch is set again
                    ' on each pass before the call.
                    cFD.BranchCode = BranchCode
                    ' The three calls differ only in the start and end dates passed. An
                    ' April-to-March year passes Pdd and ldd + 1. A 1-Oct to 31-Dec period passes
                    ' both dates shifted back one day. Every other period passes Pdd - 1 and ldd.
                    If CDate(Pdd).Day = 1 And Month(CDate(Pdd)) = 4 And CDate(ldd).Day = 31 And Month(CDate(ldd)) = 3 Then    'PdD.Day=1 And PDD.Month=4 And LDD.Day=31 And LDD.Month=3 Then
                        Credit = cFD.GetInterest(Enums.EnumClass.TDNatureEnum.TD, mActype, CDec(mTotalAmount), CShort(mMonths), CShort(mDays), CDate(Pdd), CDate(ldd).AddDays(1), InterestRate, InterestIndicator, InterestFrequency, False, 0, False, True, mCurrencyCode, False, 0, 0)
                    ElseIf CDate(Pdd).Day = 1 And Month(CDate(Pdd)) = 10 And CDate(ldd).Day = 31 And Month(CDate(ldd)) = 12 Then
                        Credit = cFD.GetInterest(Enums.EnumClass.TDNatureEnum.TD, mActype, CDec(mTotalAmount), CShort(mMonths), CShort(mDays), CDate(Pdd).AddDays(-1), CDate(ldd).AddDays(-1), InterestRate, InterestIndicator, InterestFrequency, False, 0, False, True, mCurrencyCode, False, 0, 0)
                    Else
                        Credit = cFD.GetInterest(Enums.EnumClass.TDNatureEnum.TD, mActype, CDec(mTotalAmount), CShort(mMonths), CShort(mDays), CDate(Pdd).AddDays(-1), CDate(ldd), InterestRate, InterestIndicator, InterestFrequency, False, 0, False, True, mCurrencyCode, False, 0, 0)
                    End If
                    ' The running balance is the deposit amount plus every interest credit so far.
                    Balance = Balance + Credit


                    Particulars = "By Int."
                    TrnDate = ldd
                    Call FillRs()

                    ' With indicator 1, each period's interest joins the principal, so later
                    ' periods earn interest on it. Any other value keeps the original amount
                    ' throughout.
                    If InterestIndicator = 1 Then
                        mTotalAmount = mTotalAmount + CDbl(Credit)
                    End If
                    ' The next period starts the day after this due date. GetProvisionDueDate uses
                    ' that to tell later periods from the first.
                    Pdd = DateAdd(DateInterval.Day, 1, ldd)


                End If
                I = I + 1
            Loop

            Return mTmpResult

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterest", g_modName)
        Finally
            cFD = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns the last day of the interest period that starts on pDepositDate. The frequency codes
    ''' map to a month count: 0 and 1 to 1, 2 to 3, 3 to 6, 4 to 12, and 5 to an "at maturity"
    ''' marker of 99. For any other code the count stays 0 and the input date comes back unchanged.
    ''' </summary>
    Private Function GetProvisionDueDate(ByVal mAcType As Short, ByVal mCurrency As String, ByVal pDepositDate As Date, ByVal pInterestFreq As Short) As Object
        Dim mMonth As Integer
        Dim mQuarter As Integer
        Dim pDateDue As Object
        Dim mFirstDateOfMonth As Date
        Dim mPeriodStart As Date

        Try
            pDateDue = pDepositDate
            mMonth = Month(pDepositDate)

            Select Case pInterestFreq
                Case 0, 1
                    mQuarter = 1
                Case 2
                    mQuarter = 3
                Case 3
                    mQuarter = 6
                Case 4
                    mQuarter = 12
                Case 5
                    mQuarter = 99
            End Select

            ' Party-quarter account types count whole months from the deposit instead of using
            ' calendar period ends.
            If IsProvDateAsPerPartyQuarter(mAcType, mCurrency) = True Then
                ' Later periods start the day after the previous due date, so count from that due date.
                mPeriodStart = pDepositDate
                ' DepositDate here is the deposit's own date, not the parameter. Any later period
                ' starts one day after a due date, so stepping back a day lands on that due date
                ' again. A deposit on 10-Jan with quarterly interest therefore runs to 10-Apr,
                ' then 10-Apr to 10-Jul.
                If pDepositDate > DepositDate Then mPeriodStart = pDepositDate.AddDays(-1)
                If mQuarter = 1 Then
                    pDateDue = DateAdd(DateInterval.Month, 1, mPeriodStart)
                ElseIf mQuarter = 3 Then
                    pDateDue = DateAdd(DateInterval.Month, 3, mPeriodStart)
                ElseIf mQuarter = 6 Then
                    pDateDue = DateAdd(DateInterval.Month, 6, mPeriodStart)
                ElseIf mQuarter = 12 Then
                    pDateDue = DateAdd(DateInterval.Month, 12, mPeriodStart)
                End If
            Else
                ' Monthly and quarterly periods end on the last day of the current month or
                ' quarter. Monthly: mMonth Mod 1 is 0, so the month is unchanged and 15-Jun gives
                ' 30-Jun. Quarterly: May gives 5 + (3 - 2) = 6, so 30-Jun; December gives 12 + (3
                ' - 3) = 12, so 31-Dec.
                If mQuarter = 1 Or mQuarter = 3 Then
                    mMonth = mMonth + (mQuarter - Iif(mMonth Mod mQuarter = 0, mQuarter, mMonth Mod mQuarter))
                    ' The day number comes from getLastDayOfMonth, so February gets 28 or 29
                    ' depending on the deposit's year.
                    mFirstDateOfMonth = New Date(pDepositDate.Year, mMonth, getLastDayOfMonth(mMonth, pDepositDate.Year))
                    pDateDue = mFirstDateOfMonth
                End If

                ' Half-yearly periods end on 31-Mar or 30-Sep. Deposits made in October to
                ' December run to 31-Mar of the next year.
                If mQuarter = 6 Then
                    If mMonth >= 1 And mMonth < 4 Then
                        mFirstDateOfMonth = New Date(pDepositDate.Year, 3, 31)
                        pDateDue = mFirstDateOfMonth
                    ElseIf mMonth > 3 And mMonth < 10 Then
                        mFirstDateOfMonth = New Date(pDepositDate.Year, 9, 30)
                        pDateDue = mFirstDateOfMonth
                    Else
                        mFirstDateOfMonth = New Date(pDepositDate.Year + 1, 3, 31)
                        pDateDue = mFirstDateOfMonth
                    End If
                End If

                ' Annual periods end on 31-Mar: in the same year for January to March deposits,
                ' otherwise in the next year. A deposit on 1-Apr-2023 runs to 31-Mar-2024.
                If mQuarter = 12 Then 'When FD Interest freq is annual and provision date as per party qtr is = no
                    mFirstDateOfMonth = New Date(pDepositDate.Year, 3, 31)
                    pDateDue = mFirstDateOfMonth
                    If mMonth > 3 Then
                        mFirstDateOfMonth = New Date(pDepositDate.Year + 1, 3, 31)
                        pDateDue = mFirstDateOfMonth
                    End If
                End If
            End If

            ' Frequency 5 makes the whole deposit one period ending at maturity, whichever branch
            ' ran above.
            If mQuarter = 99 Then
                pDateDue = MaturityDate
            End If

            GetProvisionDueDate = pDateDue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetProvisionDueDate", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Looks up the account type for this currency. It returns True only when the record exists,
    ''' IntOnPartyQtr is 1 and CummulativeNoncummulative is 2. A missing record leaves mFlag at its
    ''' default of False. GetInterest reaches it through GetProvisionDueDate once per period, so
    ''' each period makes a fresh lookup.
    ''' </summary>
    Private Function IsProvDateAsPerPartyQuarter(ByVal mActype As Short, ByVal mCurrency As String) As Boolean
        Dim cActypes As bAccountType
        Dim mFlag As Boolean
        Try
            cActypes = New bAccountType
            If cActypes.GetRecord(mActype, mCurrency) Then
                If cActypes.IntOnPartyQtr = 1 And cActypes.CummulativeNoncummulative = 2 Then
                    mFlag = True
                Else
                    mFlag = False
                End If
            End If
            Return mFlag
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateFDIntthroughECS", g_modName)
        Finally
            cActypes = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Main entry point. It fetches deposits for the account and deposit-number ranges and adds an
    ''' opening row for each deposit. Interest rows follow only when the source row has both a
    ''' deposit date and a maturity date. It returns the shared table holding every row built so
    ''' far.
    ''' </summary>
    Public Function GetReport(ByVal mFromAcno As Long, ByVal mToAcno As Long, ByVal mFromDepNo As Integer, ByVal mToDepNo As Integer) As System.Data.DataTable
        Dim dt As System.Data.DataTable
        Dim dtTrn As System.Data.DataTable

        Dim cls As clsSociety

        Dim dr As DataRow
        Dim mMessage As String

        Try
            dt = New System.Data.DataTable
            cls = New clsSociety
            dt = cls.GetFDEstimatedInterest(mFromAcno, mToAcno, mFromDepNo, mToDepNo)

            ' Each source row overwrites every property before any rows are written for it, so
            ' values never leak from the previous deposit except Debit and the period state that
            ' GetInterest resets.
            For Each dr In dt.Rows
                BranchName = IIf(IsDBNull(dr.Item("BranchName")) = True, 0, dr.Item("BranchName"))
                AccountName = IIf(IsDBNull(dr.Item("AccountName")) = True, "", dr.Item("AccountName"))
                ResAddress1 = IIf(IsDBNull(dr.Item("ResAddress1")) = True, "", dr.Item("ResAddress1"))
                ResAddress2 = IIf(IsDBNull(dr.Item("ResAddress2")) = True, "", dr.Item("ResAddress2"))
                ResAddress3 = IIf(IsDBNull(dr.Item("ResAddress3")) = True, "", dr.Item("ResAddress3"))
                ResCity = IIf(IsDBNull(dr.Item("ResCity")) = True, "", dr.Item("ResCity"))
                ResPin = IIf(IsDBNull(dr.Item("ResPin")) = True, 0, dr.Item("ResPin"))

                BranchCode = IIf(IsDBNull(dr.Item("BranchCode")) = True, 0, dr.Item("BranchCode"))
                Actype = IIf(IsDBNull(dr.Item("Actype")) = True, 0, dr.Item("Actype"))
                Acno = IIf(IsDBNull(dr.Item("Acno")) = True, 0, dr.Item("Acno"))
                CurrencyCode = IIf(IsDBNull(dr.Item("CurrencyCode")) = True, "", dr.Item("CurrencyCode"))
                CustomerNumber = IIf(IsDBNull(dr.Item("CustomerNumber")) = True, 0, dr.Item("CustomerNumber"))
                Name = IIf(IsDBNull(dr.Item("Name")) = True, "", dr.Item("Name"))
                DepositNumber = IIf(IsDBNull(dr.Item("DepositNumber")) = True, 0, dr.Item("DepositNumber"))
                ReceiptNumber = IIf(IsDBNull(dr.Item("ReceiptNumber")) = True, "", dr.Item("ReceiptNumber"))
                DepositAmount = IIf(IsDBNull(dr.Item("DepositAmount")) = True, 0, dr.Item("DepositAmount"))
                ' A missing deposit date becomes the Date default, and the opening row is still
                ' written with it.
                DepositDate = IIf(IsDBNull(dr.Item("DepositDate")) = True, Nothing, dr.Item("DepositDate"))
                PeriodMonth = IIf(IsDBNull(dr.Item("PeriodMonth")) = True, 0, dr.Item("PeriodMonth"))
                PeriodDays = IIf(IsDBNull(dr.Item("PeriodDays")) = True, 0, dr.Item("PeriodDays"))
                InterestIndicator = IIf(IsDBNull(dr.Item("InterestIndicator")) = True, 0, dr.Item("InterestIndicator"))
                InterestRate = IIf(IsDBNull(dr.Item("InterestRate")) = True, 0, dr.Item("InterestRate"))
                InterestFrequency = IIf(IsDBNull(dr.Item("InterestFrequency")) = True, 0, dr.Item("InterestFrequency"))
                MaturityAmount = IIf(IsDBNull(dr.Item("MaturityAmount")) = True, 0, dr.Item("MaturityAmount"))
                ' DBNull.Value is kept rather than a default date so the check before GetInterest
                ' can see that there is no maturity date.
                MaturityDate = IIf(IsDBNull(dr.Item("MaturityDate")) = True, DBNull.Value, dr.Item("MaturityDate"))

                ' The opening row credits the full deposit amount as the first schedule line.
                Credit = DepositAmount

                dtTrn = New System.Data.DataTable
                ' The first posting on the deposit date decides how the deposit was received. CrDr
                ' 1 means cash and 2 means clearing; any other code, or no posting at all, is
                ' shown as transfer.
                If Not IsDBNull(dr.Item("DepositDate")) Then dtTrn = cls.GetCRDRForFDEstimatedInterest(DepositDate, Acno, CInt(DepositNumber))

                If dtTrn.Rows.Count > 0 Then
                    If dtTrn.Rows(0)("CrDr") = 1 Then
                        Particulars = "By Cash"
                    ElseIf dtTrn.Rows(0)("CrDr") = 2 Then
                        Particulars = "By Clearing"
                    Else
                        Particulars = "By Transfer"
                    End If
                Else
                    Particulars = "By Transfer"
                End If
                dtTrn = Nothing

                TrnDate = DepositDate
                ' Setting Balance here restarts the running total for each deposit before
                ' GetInterest adds interest to it.
                Balance = DepositAmount

                mPartyQtr = IsProvDateAsPerPartyQuarter(mActype, mCurrencyCode)

                FillRs()
                ' Both checks read the source row and the stored MaturityDate, so a deposit with
                ' either date missing gets only its opening row.
                If Not IsDBNull(dr.Item("DepositDate")) And Not IsDBNull(MaturityDate) Then
                    GetInterest()
                End If
            Next

            GetReport = dtData
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReport", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the month's length, using the Gregorian leap-year rule for February: 2024 gives 29,
    ''' 1900 gives 28 and 2000 gives 29. Any month number outside the 31-day and February cases,
    ''' including invalid ones, gives 30.
    ''' </summary>
    Private Function getLastDayOfMonth(ByVal pMonth As Integer, ByVal pYear As Integer) As Integer
        Select Case pMonth
            Case 1, 3, 5, 7, 8, 10, 12
                getLastDayOfMonth = 31
            Case 2
                getLastDayOfMonth = 28
                If (pYear Mod 4 = 0 And pYear Mod 100 <> 0) Or pYear Mod 400 = 0 Then
                    getLastDayOfMonth = 29
                End If
            Case Else
                getLastDayOfMonth = 30
        End Select
    End Function

End Class
