' Reads deposit records and works out interest figures for term deposits. Most public methods
' create a data-layer object per call and forward their arguments to it. Every method except the
' Dispose pair rethrows any failure wrapped by LANVOVEXError with its own name.
' GetRecordForIntCalc loads rsMain and fills the instance properties. CalculatePartWithInterest
' and GetHolidayInterest then read those properties and write their results back into module
' fields, so the load has to come first. The private CalcRDDepInt walks month by month, summing
' interest on the balances that GetMinBalBetweenDate returns.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports iCBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports BaseClass
Imports CBSEncrDecr
Imports Solroza.Banking.CBS.CBSData.DataCommon

Partial Public Class bDepositMaster
    Inherits BusinessCommon
    Implements IDisposable

#Region "Get Records"

    ''' <summary>
    ''' Looks up the description for a rate pattern code through a fresh dDepositmaster.
    ''' </summary>
    Public Function GetRatePatternDescr(ByVal pPatternCode As Short) As String
        Dim objDepositMaster As dDepositmaster
        Try
            objDepositMaster = New dDepositmaster
            With objDepositMaster
                Return .GetRatePatternDescr(pPatternCode)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRatePatternDescr", g_modName)
        Finally
            objDepositMaster = Nothing
        End Try
    End Function


    ''' <summary>
    ''' check fixed deposit is valid on given another deposit is created for due interest.
    ''' Not to be used for any other purpose.
    ''' </summary>
    Public Function IsValidforDepPayment(mAcno As Double, mDepositnumber As Short) As Boolean
        Dim objTrnFixedDeposit As dTrnFixedDeposit
        Dim dt As DataTable

        Try
            ' The result starts as True, so a deposit with no transaction record is treated as
            ' valid.
            IsValidforDepPayment = True
            objTrnFixedDeposit = New dTrnFixedDeposit
            dt = objTrnFixedDeposit.GetRecordByAcNoDepNo(mAcno, mDepositnumber)
            If dt.Rows.Count = 0 Then Exit Function
            ' Rejects the deposit only when its transaction is a Renewed option and Authorised is
            ' not 9. The message is appended with a "|" separator, so earlier messages in
            ' mvarErrorStr are kept.
            If dt.Rows(0)("Authorised") <> 9 And dt.Rows(0)("OptionType") = EnumClass.TrnFDOptionEnum.Renewed Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0081") & "|"
                IsValidforDepPayment = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidforDepPayment", g_modName)
        Finally
            objTrnFixedDeposit = Nothing
            dt = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Works out premature interest on a part withdrawal of mPartWithAmount and leaves it in
    ''' mvarPreMatureInterest and NewInterest. Unless withdrawal with interest or safix reversal
    ''' applies, it also splits the interest into the debit and credit ledger fields. For Treasury
    ''' banks it returns without changing anything.
    ''' </summary>
    Public Sub CalculatePartWithInterest(ByVal mPartWithAmount As Decimal, Optional ByVal pCurrencyCode As String = "")
        Dim mMaturityDate As Date
        Dim mMinPerBalAmount As Decimal
        Dim mLateDays As Short, NewMatDate As Date, mFDLateMonths As Short
        Dim mDueInterest As Decimal
        Dim mLateMonths As Short

        Try
            If GetBankNature() = EnumClass.BankNatureEnum.Treasury Then
                Exit Sub
            End If
            ' The premature maturity date is the deposit date plus PreMatureMonths. For example, a
            ' 15 January deposit with 7 months gives 15 August.
            mLateMonths = PreMatureMonths
            mMaturityDate = DateAdd(DateInterval.Month, mLateMonths, DepositDate)
            ' Recurring scheme: recurring interest on the withdrawn amount at the premature rate
            ' for the premature months. The last flag is True only when InterestReference is
            ' non-zero.
            If mvarSchemeNature = "R" Then
                mMinPerBalAmount = CType(GetInterest(EnumClass.TDNatureEnum.RecurringDeposit, AccountType, mPartWithAmount, mLateMonths, 0, mvarDepositDate, mMaturityDate, mvarPreMatureInterestRate, mvarInterestIndicator,
                        mvarInterestFrequency, CType(iif(IsDBNull(InterestReference) Or InterestReference = 0, False, True), Boolean), mvarInstallmentAmount, False, True, pCurrencyCode), Decimal)

                mFDLateMonths = PreMatureFDMonthsAfterRD
                mLateDays = PreMatureDays
                ' When extra fixed-deposit months or days follow the recurring period, the
                ' maturity date moves on by them. For example, 15 August plus 2 months and 10 days
                ' gives 25 October.
                If mFDLateMonths <> 0 Or mLateDays <> 0 Then
                    NewMatDate = mMaturityDate
                    If mLateDays <> 0 Then
                        mMaturityDate = DateAdd(DateInterval.Day, mLateDays, DateAdd(DateInterval.Month, mFDLateMonths, NewMatDate))
                    Else
                        mMaturityDate = DateAdd(DateInterval.Month, mFDLateMonths, NewMatDate)
                    End If
                    ' A second, fixed-deposit interest segment is added on DepositAmount from the
                    ' recurring maturity to the new date. It is skipped when the payment is
                    ' premature and installments are still due.
                    If IsPreMature And mvarDueInstallament > mvarPaidInstallment Then
                        'for future payment inataclment not needed
                    Else
                        mMinPerBalAmount = mMinPerBalAmount + CType(GetInterest(EnumClass.TDNatureEnum.FixedDeposit, AccountType, DepositAmount, mFDLateMonths, mLateDays, NewMatDate, mMaturityDate, mvarPreMatureInterestRate, mvarInterestIndicator, mvarInterestFrequency,
                   CType(iif(IsDBNull(InterestReference) Or InterestReference = 0, False, True), Boolean), , False, True), Decimal)
                    End If

                End If
            ElseIf mvarSchemeNature = "F" Or mvarSchemeNature = "M" Then
                ' Fixed or monthly scheme: premature days extend the maturity date past the whole
                ' months.
                mLateDays = PreMatureDays
                If mLateDays <> 0 Then
                    mMaturityDate = DateAdd(DateInterval.Day, mLateDays, mMaturityDate)
                End If

                If mvarWithdrawalWithInterest Then
                    ' Gives the withdrawal its proportional share of unreleased interest, rounded
                    ' half up by Fix(x + 0.5). For example, with 803 left, 5000 withdrawn and
                    ' 20000 remaining: 200.75 + 0.5 gives 201. The share is capped at
                    ' InterestAmount.
                    mPartWithdrawalDue = CType(Fix(((InterestAmount - PartWithdrawalDue) * mPartWithAmount) / (DepositAmount - PartWithdrawal) + 0.5), Decimal)
                    If InterestAmount - mPartWithdrawalDue < 0 Then mPartWithdrawalDue = InterestAmount
                End If

                ' The same ratio of withdrawn to remaining principal apportions paid interest,
                ' each share capped at its total.
                mPartWithdrawalPaid = CType(Fix(((InterestPaid - PartWithdrawalPaid) * mPartWithAmount) / (DepositAmount - PartWithdrawal) + 0.5), Decimal)
                If InterestPaid - mPartWithdrawalPaid < 0 Then mPartWithdrawalPaid = InterestPaid

                ' The same ratio apportions cumulative tax.
                mPartWithdrawalTax = CType(Fix(((CummulativeTax - PartWithdrawalTax) * mPartWithAmount) / (DepositAmount - PartWithdrawal) + 0.5), Decimal)
                If CummulativeTax - mPartWithdrawalTax < 0 Then mPartWithdrawalTax = CummulativeTax

                ' The same ratio apportions maturity TDS.
                mPartWithdrawalTdsMaturity = CType(Fix(((TdsMaturity) * mPartWithAmount) / (DepositAmount - PartWithdrawal) + 0.5), Decimal)
                If TdsMaturity - mPartWithdrawalTdsMaturity < 0 Then
                    mPartWithdrawalTdsMaturity = TdsMaturity
                End If
                ' A maturity-amount share is carried only when the withdrawal takes interest;
                ' otherwise it is zero.
                If WithdrawalWithInterest Then
                    mPartWithdrawalMaturity = CType(Fix(((MaturityAmount - mPartWithdrawalMaturity) * mPartWithAmount) / (DepositAmount - PartWithdrawal) + 0.5), Decimal)
                    If MaturityAmount - mPartWithdrawalMaturity < 0 Then mPartWithdrawalMaturity = MaturityAmount
                Else
                    mPartWithdrawalMaturity = 0
                End If

                'The provision date is passed to GetInterest as the computation date.

                mDueInterest = CType(GetInterest(EnumClass.TDNatureEnum.FixedDeposit, AccountType, mPartWithAmount, 0, 0, mvarDepositDate, mvarProvisionDate, mvarInterestRate, mvarInterestIndicator, mvarInterestFrequency,
                               CType(iif(IsDBNull(InterestReference) Or InterestReference = 0, False, True), Boolean), , PrematureCompoundedreq, CalcInterestOnIntRest, pCurrencyCode), Decimal)
                ' Safix reversal uses the contract rate for the premature period; every other case
                ' uses the premature rate.
                If (IsForSafixReversal) Then
                    mMinPerBalAmount = CType(GetInterest(EnumClass.TDNatureEnum.FixedDeposit, AccountType, mPartWithAmount, mLateMonths, mLateDays, mvarDepositDate, mMaturityDate, mvarInterestRate, mvarInterestIndicator, mvarInterestFrequency,
                             CType(iif(IsDBNull(InterestReference) Or InterestReference = 0, False, True), Boolean), , PrematureCompoundedreq, CalcInterestOnIntRest, pCurrencyCode), Decimal)
                Else
                    mMinPerBalAmount = CType(GetInterest(EnumClass.TDNatureEnum.FixedDeposit, AccountType, mPartWithAmount, mLateMonths, mLateDays, mvarDepositDate, mMaturityDate, mvarPreMatureInterestRate, mvarInterestIndicator, mvarInterestFrequency,
                             CType(iif(IsDBNull(InterestReference) Or InterestReference = 0, False, True), Boolean), , PrematureCompoundedreq, CalcInterestOnIntRest, pCurrencyCode), Decimal)
                End If

            End If

            ' The premature interest is net of the interest due up to the provision date. In the
            ' recurring branch mDueInterest stays 0, so nothing is deducted.
            mMinPerBalAmount = mMinPerBalAmount - mDueInterest
            mvarPreMatureInterest = mMinPerBalAmount
            NewInterest = mvarPreMatureInterest

            'if we allowed Interest Withdrawal on Premature then 'we do not have to calculate minimun amount.
            If mvarWithdrawalWithInterest Then
            ElseIf IsForSafixReversal Then
            Else
                ' Here mMinPerBalAmount holds a rate: the lower of the premature and contract
                ' rates. For example, a contract rate of 8 and a premature rate of 6.5 give intR =
                ' 1.5.
                If mvarPreMatureInterestRate > CSng(InterestRate) Then
                    mMinPerBalAmount = InterestRate
                Else
                    mMinPerBalAmount = CType(mvarPreMatureInterestRate, Decimal)
                End If

                Dim intR As Decimal = (InterestRate - mMinPerBalAmount)
                ' Overwrites the PartWithdrawalDue property with interest on NewInterest at the
                ' rate gap, from the deposit date to the working date.
                PartWithdrawalDue = GetInterest(EnumClass.TDNatureEnum.FixedDeposit, AccountType, NewInterest, 0, 0, DepositDate, WorkingDate, intR, InterestIndicator, InterestFrequency,
                           CType(IIf(InterestReference <> 0, True, False), Boolean), InstallmentAmount, False, True)

                ' When NewInterest falls short, the gap is credited to P&L. NewInterest less paid
                ' interest and taxes is debited to payable and to the account. For example, 300 −
                ' 250 − 20 − 40 = −10 moves 10 into mvarAmountDebitToAccount and leaves the
                ' interest debit at 0.
                If (NewInterest < PartWithdrawalDue) Then
                    mvarInterestDebitToPL = 0
                    mvarInterestCreditToPL = 0
                    mvarInterestCreditToPayable = 0

                    mvarInterestDebitToPayable = NewInterest - PartWithdrawalPaid - PartWithdrawalTax - TaxAmount
                    If mvarInterestDebitToPayable < 0 Then mvarInterestDebitToPayable = 0


                    mvarInterestDebitToAccount = NewInterest - PartWithdrawalPaid - PartWithdrawalTax - TaxAmount
                    If mvarInterestDebitToAccount < 0 Then
                        mvarAmountDebitToAccount = CType(Math.Abs(mvarInterestDebitToAccount), Decimal)
                        mvarInterestDebitToAccount = 0
                    End If

                    mvarInterestCreditToPL = PartWithdrawalDue - NewInterest
                Else
                    mvarInterestCreditToPL = 0

                    mvarInterestDebitToPayable = 0
                    mvarInterestDebitToPayable = 0
                    mvarInterestDebitToAccount = 0


                    ' Otherwise the surplus over PartWithdrawalDue is credited to the account and
                    ' debited to P&L, and payable gets the surplus net of TaxAmount.
                    mvarIntAmtCreditToAc = NewInterest - PartWithdrawalDue
                    mvarInterestCreditToPayable = NewInterest - PartWithdrawalDue - TaxAmount

                    mvarInterestDebitToPL = NewInterest - PartWithdrawalDue
                    ' A negative payable credit becomes a payable debit. For example, a surplus of
                    ' 50 with tax of 80 gives −30, so 30 is debited and the credit is set to 0.
                    If mvarInterestCreditToPayable < 0 Then
                        mvarInterestDebitToPayable = mvarInterestDebitToPayable - mvarInterestCreditToPayable
                        mvarInterestCreditToPayable = 0
                    End If

                End If
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalculatePartWithInterest", g_modName)
        End Try

    End Sub
    Public Function GetTotalForDepositAcNo(ByVal DepositAcNo As Long, Optional ByVal pCustomerNo As Integer = 0) As DataTable
        Try
            Return New dDepositmaster().GetTotalForDepositAcNo(DepositAcNo, pCustomerNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalForDepositAcNo", g_modName)
        End Try
    End Function
    Public Function GetTotalDepositAmountForCustomer(pCustNo As Integer) As Decimal
        Dim mDepAmount As Decimal
        Dim mIntAmount As Decimal
        Try
            ' Passes account number 0 together with the customer number.
            Dim tblDataTotal = GetTotalForDepositAcNo(0, pCustNo)
            If Not tblDataTotal Is Nothing AndAlso tblDataTotal.Rows.Count > 0 Then
                ' A DBNull total counts as 0, and Val parses the value through its string form.
                ' With no rows, the sum is 0.
                mDepAmount = Val(IIf(IsDBNull(tblDataTotal.Rows(0)("TotalDepositAmount")), 0, (tblDataTotal.Rows(0)("TotalDepositAmount"))))
                mIntAmount = Val(IIf(IsDBNull(tblDataTotal.Rows(0)("TotalInterestAmount")), 0, (tblDataTotal.Rows(0)("TotalInterestAmount"))))
            Else
                mDepAmount = 0
                mIntAmount = 0
            End If
            Return mDepAmount + mIntAmount
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalForDepositAcNo", g_modName)
        End Try
    End Function
    Public Function GetSIDebitAcNo(ByVal AcNo As Long, ByVal DepositNo As Integer) As Long
        Dim mDebitAcNo As Long = 0
        Try
            ' Returns whatever standing-instruction debit account the data layer finds for this
            ' deposit.
            mDebitAcNo = New dDepositmaster().GetSIDebitAcNo(AcNo, DepositNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSIDebitAcNo", g_modName)
        End Try
        Return mDebitAcNo
    End Function
    Public Function GetDataForInterestDisplay(ByVal pAcNo As Long, ByVal pDepositNo As Integer) As DataTable
        Try
            Return New dDepositmaster().GetDataForInterestDisplay(pAcNo, pDepositNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForInterestDisplay", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loads one deposit into rsMain and fills the instance properties that the interest routines
    ''' read.
    ''' </summary>
    Public Function GetRecordForIntCalc(ByVal AccountID As Double, ByRef SerialNumber As Short, Optional ByRef pTrnFDType As Enums.EnumClass.TrnFDOptionEnum = Nothing, _
    Optional dt As DataTable = Nothing, Optional pIntRateForPremature As Short = 0, Optional pPreMatRate As Single = 0) As Boolean
        Dim objDeposit As dDepositmaster
        Dim objAccounts As dAccounts

        Try
            GetRecordForIntCalc = False
            objDeposit = New dDepositmaster
            rsMain = objDeposit.GetRecord(CType(AccountID, Long), SerialNumber)
            ' On a miss, the message replaces mvarErrorStr rather than appending to it, and the
            ' result is False.
            If rsMain.Rows.Count = 0 Then
                mvarErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0510") & "|"
                GetRecordForIntCalc = False
                Exit Function
            End If
            ' Both premature rate arguments are stored before FillProperties runs.
            mvarIntRateForPremature = pIntRateForPremature
            mvarPreMatureInterestRate = pPreMatRate

            FillProperties()
            ' The account alpha, name and currency are looked up from the accounts table only when
            ' the loaded record left one of them blank.
            If DispAcAlpha = "" Or DispAcCurrency = "" Then
                objAccounts = New dAccounts
                objAccounts.GetAcAlpha_Name_Currency(Acno, DispAcAlpha, AcName, DispAcCurrency)
            End If
            ' A blank scheme nature is taken from the account type.
            If mvarSchemeNature.ToString.Trim = "" Then
                mvarSchemeNature = GetSchemeNature(AccountType)
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForIntCalc", g_modName)
        Finally
            objDeposit = Nothing
            objAccounts = Nothing
        End Try
    End Function

    Public Function DenominationNotEntered(pAcNo As Double, pDepNo As Short) As Boolean
        Dim objDepositMaster As dDepositmaster
        Try
            objDepositMaster = New dDepositmaster
            ' The answer comes straight from the data layer for this account and deposit number.
            DenominationNotEntered = objDepositMaster.DenominationNotEntered(pAcNo, pDepNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DenominationNotEntered", g_modName)
        End Try

    End Function

    Public Function GetDepositListForFDODRateChange(mWorkingDate As Date, Optional mDoNotCheckMaturityDate As Boolean = False, Optional mAcno As Double = 0, Optional mDepno As Integer = 0) As DataTable
        Dim objDepositMaster As dDepositmaster
        Try
            objDepositMaster = New dDepositmaster
            ' Both optional filters and the maturity-date switch go to the data layer unchanged.
            GetDepositListForFDODRateChange = objDepositMaster.GetDepositListForFDODRateChange(mWorkingDate, mDoNotCheckMaturityDate, mAcno, mDepno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DenominationNotEntered", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Interest for the days a deposit runs past a maturity date that falls on a branch holiday.
    ''' The calculation runs from maturity to the first working day. pMonths and pDays are ByRef, so
    ''' the caller receives the month and day counts that were used.
    ''' </summary>
    Public Function GetHolidayInterest(ByRef pMonths As Integer, ByRef pDays As Integer, Optional pNewRateByUser As Decimal = 0, Optional ByVal pCalcOnDepOrMat As Short = 0) As Decimal
        Dim drs() As DataRow
        Dim dtHolidayCalender As DataTable
        Dim WorkingDateTemp As Date
        Dim mIDBalance As Decimal
        Dim mIDInterest As Decimal
        Dim mIDNewRate As Decimal
        Dim mobjCalender As dCalender
        Dim MonthsTemp
        Dim mResetMonth As Date

        Try
            mobjCalender = New dCalender
            WorkingDateTemp = mvarMaturityDate
            ' Loads the branch's holiday calendar, ordered by date.
            dtHolidayCalender = mobjCalender.OpenDataTable("select * from calender where Branchcode = " & mvarBranchCode & " order by holidaydate ", Nothing)
            WorkingDateTemp = mvarMaturityDate
            drs = dtHolidayCalender.Select("holidaydate = '" & WorkingDateTemp & "'")

            If drs.Length > 0 Then

                ' Steps one day at a time until a date has no holiday row. For example, if
                ' maturity is the 10th and the 10th and 11th are holidays, WorkingDateTemp ends on
                ' the 12th.
                Do
                    WorkingDateTemp = WorkingDateTemp.AddDays(1)
                    drs = dtHolidayCalender.Select("holidaydate = '" & WorkingDateTemp & "'")
                    If drs.Length = 0 Then
                        Exit Do
                    End If
                    If dtHolidayCalender.Rows.Count <= 0 Then Exit Do

                Loop
            End If

            ' Adds each whole month that fits between maturity and the working day to the incoming
            ' pMonths. It stops as soon as maturity plus pMonths + 1 months passes that day.
            Do While (DateAdd(DateInterval.Month, (pMonths + 1), mvarMaturityDate) <= WorkingDateTemp)
                pMonths = pMonths + 1
            Loop
            ' With interest indicator 2, months are cut down to whole years, so 14 becomes 12.
            If mvarInterestIndicator = 2 Then
                'change for date=date for premature
                pMonths = pMonths - pMonths Mod 12
                mResetMonth = CDate(mvarMaturityDate).AddMonths(pMonths)
            End If

            MonthsTemp = DateAdd(DateInterval.Month, pMonths, WorkingDateTemp)
            ' Counts all days from maturity to the working day, for example 10th to 12th gives 2.
            ' A negative count is clamped to 0.
            pDays = DateDiff(DateInterval.Day, mvarMaturityDate, WorkingDateTemp)
            If pDays < 0 Then
                pDays = 0
            End If
            ' The balance is principal less part withdrawals, unapportioned cumulative tax,
            ' current tax, penalty and recoverable TDS.
            mIDBalance = DepositAmount - mvarPartWithdrawal - (CummulativeTax - PartWithdrawalTax) - TaxAmount - PenalAmount - TDSRecoverable
            mIDNewRate = FindRate(mvarInterestPattern, mvarMaturityDate, mIDBalance, pMonths, pDays, False)
            ' Either branch leaves the user's rate as the one applied. FindRate's value survives
            ' only when it already equals that rate.
            If mIDNewRate = pNewRateByUser Then
                mvarExcessIntRate = mIDNewRate
            Else
                mIDNewRate = pNewRateByUser
            End If
            mvarExcessIntRate = mIDNewRate
            ' Fixed-deposit interest on that balance from the maturity date to the first working
            ' day.
            mIDInterest = GetInterest(EnumClass.TDNatureEnum.FixedDeposit, AccountType, mIDBalance, pMonths, pDays, mvarMaturityDate, WorkingDateTemp, mIDNewRate, InterestIndicator, InterestFrequency,
                            CType(IIf(IsDBNull(InterestReference) Or InterestReference = 0, False, True), Boolean), , False, True)
            Return mIDInterest
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHolidayInterest", g_modName)
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Releases rsMain; no finalizer work remains, so finalization is suppressed.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub Dispose(ByVal disposing As Boolean)
        ' The disposed flag makes repeat calls do nothing. After disposal, GetRecordForIntCalc
        ' must run again before rsMain is read.
        If Not disposed Then
            disposed = True
            If rsMain IsNot Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            rsMain = Nothing
        End If
    End Sub

    Public Function GetFDReceiptNumber(ByVal pAcNo As Long, ByVal pDepositNo As Integer) As String
        Dim dt As DataTable
        Try
            Dim objDepositMaster As dDepositmaster = New dDepositmaster
            dt = objDepositMaster.GetFDReceiptNumber(pAcNo, pDepositNo)
            If dt.Rows.Count > 0 Then
                ' Returns the first column of the first row, or "" for DBNull or when there are no
                ' rows.
                Return If(IsDBNull(dt.Rows(0)(0)), "", dt.Rows(0)(0).ToString)
            End If
            Return ""
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDReceiptNumber", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Monthly-product interest between two dates. Each month adds its balance × rate / 1200,
    ''' rounded once at the end by the scheme's credit round-off.
    ''' </summary>
    Private Function CalcRDDepInt(ByVal pblnIsPreMat As Boolean, ByVal pStDt As Date, ByVal pEndDt As Date, ByVal mvarBlnIsForPreMatPay As Boolean, ByVal mPreamtureRate As Decimal) As Decimal
        Dim mTotalInterest As Decimal
        Dim mMinProductDay As Short
        ' The table is indexed 1 to 12 and index 0 is unused. February holds 28 here; leap years
        ' are handled by the year Mod 4 test below.
        Dim mMonthDays(12) As Short
        Dim objAccountType As bAccountTypeBr
        Dim mCompoundedInterest As Decimal
        Dim mRate As Single
        Dim mCutOffDate As Date, mMonthEndDate As Date, mMonthStartDate As Date
        Dim mAllowPartMonth As Boolean
        Dim mMonthInterest As Decimal, mMinBalance As Decimal

        Try
            objAccountType = New bAccountTypeBr
            mMonthDays(1) = 31
            mMonthDays(2) = 28
            mMonthDays(3) = 31
            mMonthDays(4) = 30
            mMonthDays(5) = 31
            mMonthDays(6) = 30
            mMonthDays(7) = 31
            mMonthDays(8) = 31
            mMonthDays(9) = 30
            mMonthDays(10) = 31
            mMonthDays(11) = 30
            mMonthDays(12) = 31
            objAccountType.GetRecord(Scheme, BranchCode, CurrencyCode, True)
            ' Premature payment uses the supplied premature rate; otherwise the contract rate
            ' applies.
            If mvarBlnIsForPreMatPay Then
                mRate = CSng(mPreamtureRate)
            Else
                mRate = CSng(InterestRate)
            End If
            If Not IsDBNull(objAccountType.MinimumProductDay) And objAccountType.MinimumProductDay > 0 Then
                mMinProductDay = objAccountType.MinimumProductDay
            End If
            If Not IsDBNull(objAccountType.AllowIntOnPartMth) And objAccountType.AllowIntOnPartMth = 1 Then
                mAllowPartMonth = True
            Else
                mAllowPartMonth = False
            End If
            mMonthStartDate = pStDt
            If mMinProductDay > 0 Then
                ' With a minimum product day, each month starts on that day of the start month.
                ' That date can fall before pStDt.
                mMonthStartDate = New Date(mMonthStartDate.Year, mMonthStartDate.Month, mMinProductDay)
            End If
            mCompoundedInterest = 0
            Do While mMonthStartDate <= pEndDt
                mCutOffDate = mMonthStartDate
                If Month(mMonthStartDate) = 2 And Year(mMonthStartDate) Mod 4 = 0 Then
                    mMonthEndDate = New Date(mMonthStartDate.Year, mMonthStartDate.Month, 29)
                Else
                    mMonthEndDate = New Date(mMonthStartDate.Year, mMonthStartDate.Month, mMonthDays(mMonthStartDate.Month))
                End If
                ' A month that ends after pEndDt counts only when the scheme allows part months,
                ' and it is then cut short at pEndDt.
                If mMonthEndDate <= pEndDt OrElse mAllowPartMonth Then
                    If mMonthEndDate > pEndDt Then
                        mMonthEndDate = pEndDt
                    End If
                    mMinBalance = GetMinBalBetweenDate(mMonthStartDate, mMonthEndDate, mCutOffDate, Acno, CType(IIf(mMinProductDay = 0, False, True), Boolean), False)
                    mMinBalance = mMinBalance + mCompoundedInterest
                    ' For example, a balance of 12000 at 7.5 gives 12000 × 7.5 / 1200 = 75.
                    mMonthInterest = mMinBalance * CDec(mRate) / 1200
                    mTotalInterest = mTotalInterest + mMonthInterest
                End If
                ' With interest indicator 1, at months 3, 6, 9 and 12 the running total becomes
                ' the compounded interest. That amount is added to the balance of every later
                ' month.
                If Month(mMonthStartDate) Mod 3 = 0 And InterestIndicator = 1 Then
                    mCompoundedInterest = mTotalInterest
                End If
                mMonthStartDate = mMonthStartDate.AddMonths(1)
            Loop
            ' A missing or zero round-off defaults to 0.01 and is written back onto the account
            ' type object.
            If IsDBNull(objAccountType.CreditInterestRoundOff) Or objAccountType.CreditInterestRoundOff = 0 Then
                objAccountType.CreditInterestRoundOff = 0.01D
            End If
            mTotalInterest = AmountRoundOff(mTotalInterest, CSng(objAccountType.CreditInterestRoundOff), False)
            Return mTotalInterest
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalcRDDepInt", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the balance that interest is worked on for one period. It uses the opening balance
    ''' of the day after pEndDate, or of the day after pStartDate in daily mode. For recurring
    ''' deposits it uses the period minimum instead.
    ''' </summary>
    Private Function GetMinBalBetweenDate(ByVal pStartDate As Date, ByVal pEndDate As Date, ByVal pCutOffDate As Date, ByVal pdblAcNo As Double, Optional ByVal pIsForRD As Boolean = False, Optional ByVal pIsForDaily As Boolean = False) As Decimal
        Dim objBalances As bBalances
        Dim mMinBalance As Decimal
        Dim mOpBalance As Decimal
        Try
            objBalances = New bBalances
            objBalances = New bBalances
            If pIsForDaily Then
                mOpBalance = objBalances.GetOpBalOnDate(pdblAcNo, DateAdd(DateInterval.Day, 1, pStartDate))
            Else
                objBalances.GetOpeningBalForSpecificDates(pdblAcNo, DateAdd(DateInterval.Day, 1, pEndDate), DateAdd(DateInterval.Day, 1, pEndDate), mOpBalance)
                ' This call sets mOpBalance, replacing the value the call above left there.
                mOpBalance = objBalances.GetOpBalOnDate(pdblAcNo, DateAdd(DateInterval.Day, 1, pEndDate))
            End If
            If pIsForRD Then
                ' The result is never above that closing balance. A higher period minimum is
                ' replaced by it, and so is the 0 given for a period with no balance rows.
                mMinBalance = objBalances.GetMinBalForAcNoPeriod(pdblAcNo, pCutOffDate, pEndDate, False)
                If mMinBalance > mOpBalance OrElse mMinBalance = 0 Then
                    mMinBalance = mOpBalance
                End If
            Else
                ' Outside recurring mode, the closing balance alone is the result.
                mMinBalance = mOpBalance
            End If
            GetMinBalBetweenDate = mMinBalance
            objBalances = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMinBalBetweenDate", g_modName)
        End Try
    End Function

#End Region

End Class
