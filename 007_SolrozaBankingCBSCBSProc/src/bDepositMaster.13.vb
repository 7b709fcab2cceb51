' Works out premature-withdrawal interest for term and recurring deposits, builds the interest
' payment schedule for non-cumulative fixed deposits, and lowers a deposit's fiscal amount after a
' part withdrawal. GetNewPrematureInt and GenerateFDNonCummIntSch step through interest periods
' whose end dates come from GetProvisionDueDate, which uses IsProvDateAsPerPartyQuarter and
' getLastDayOfMonth. CalcRDDepIntForPreMature sums month-by-month interest on minimum balances,
' then adds interest for the time after maturity measured by PreMatureFDMonthsAfterRDNew and
' PreMatureDaysForRD. These methods read the mvar member fields and properties, so the deposit
' record must already be loaded. Most methods rethrow failures through LANVOVEXError with their
' own name and g_modName.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bDepositMaster
    Inherits BusinessCommon

    Implements IDisposable

#Region "Implementation of Entity Class bDepositmaster"

    'Member Variables

#Region "ADOX OBJECT"

    ''' <summary>
    ''' Passes the account number to the dDepositmaster data layer and returns its table unchanged.
    ''' </summary>
    Public Function DepositqueryDetailsForEVBEFEN(ByVal pAcno As Double) As DataTable
        Try
            Dim recDepositmaster As New dDepositmaster
            DepositqueryDetailsForEVBEFEN = recDepositmaster.DepositqueryDetailsForEVBEFEN(pAcno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DepositqueryDetailsForEVBEFEN", g_modName)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Reads the rate, frequency, dates and amounts from member fields. Each pass of the loop
    ''' covers one interest period, from pCurDate to the next provision due date, and the last
    ''' period is cut off at WorkingDate.
    ''' </summary>
    Private Function GetNewPrematureInt() As Decimal
        Try
            Dim intMonths As Integer
            Dim intDays As Integer
            Dim decIntAmount As Decimal
            Dim pPrematureIntRate As Double
            Dim lDepDate As Date
            Dim pIntFrequency As Short
            Dim dblBaseAmount As Double
            Dim pCurDate As Date
            Dim pCurProvDueDate As Date
            Dim intMonthsDep As Integer

            Dim decTotTempIntAmt As Decimal = 0

            pPrematureIntRate = mvarPreMatureInterestRate
            pIntFrequency = mvarInterestFrequency
            lDepDate = CDate(mvarDepositDate)

            ' Maps the frequency code to months per period. Code 5 gives 99, so the whole-month
            ' formula below never applies to it. Any other code leaves 0, which also falls to the
            ' daily formula.
            Select Case pIntFrequency
                Case 0, 1 : intMonthsDep = 1
                Case 2 : intMonthsDep = 3
                Case 3 : intMonthsDep = 6
                Case 4 : intMonthsDep = 12
                Case 5 : intMonthsDep = 99
            End Select

            ' Interest runs only on what is left after part withdrawals, for example 100000 -
            ' 20000 = 80000.
            dblBaseAmount = CDbl(mvarDepositAmount - mvarPartWithdrawal)

            Dim dblBaselineBalance As Double = dblBaseAmount
            pCurDate = lDepDate

            ' The loop ends only because pCurDate moves to the day after each due date. For
            ' frequency 5, GetProvisionDueDate returns the start date itself, so each pass covers
            ' a single day.
            While pCurDate <= WorkingDate

                ' An empty currency code on the deposit falls back to the account's currency from
                ' gAcCurrency.
                If mvarCurrencyCode = "" Then
                    pCurProvDueDate = GetProvisionDueDate(pCurDate, mvarInterestFrequency, mvarScheme, CType(gAcCurrency(mvarAcno), String))
                Else
                    pCurProvDueDate = GetProvisionDueDate(pCurDate, mvarInterestFrequency, mvarScheme, mvarCurrencyCode)
                End If
                ' A full period counts its days inclusively. For example, 1 Apr to 30 Jun is 90 +
                ' 1 = 91 days. A period cut off at WorkingDate counts without the extra day.
                If pCurProvDueDate > WorkingDate Then
                    pCurProvDueDate = WorkingDate
                    intDays = CInt(DateDiff(DateInterval.Day, pCurDate, pCurProvDueDate))
                Else
                    intDays = CInt(DateDiff(DateInterval.Day, pCurDate, pCurProvDueDate) + 1)
                End If

                ' Whole months are used only for a completed quarterly, half-yearly or yearly
                ' period. Counting from the day before the start gives 31 Mar to 30 Jun = 3
                ' months. So 80000 x 3 x 6 / 1200 = 1200.00, while the daily formula would give
                ' 80000 x 91 x 6 / 36500 = 1196.71.
                If (intMonthsDep = 3 And intDays >= 90) Or (intMonthsDep = 6 And intDays >= 180) Or (intMonthsDep = 12 And intDays >= 360) Then
                    intMonths = CInt(DateDiff(DateInterval.Month, DateAdd(DateInterval.Day, -1, pCurDate), pCurProvDueDate))

                    decIntAmount = CDec(((dblBaselineBalance * intMonths) * pPrematureIntRate) / 1200)
                Else
                    decIntAmount = CDec(((dblBaselineBalance * intDays) * pPrematureIntRate) / 36500)
                End If

                pCurDate = DateAdd(DateInterval.Day, 1, pCurProvDueDate)
                ' Rounds each period's interest to 2 places before any compounding, so the next
                ' period's balance uses the rounded figure.
                decIntAmount = Math.Round(decIntAmount, 2)
                ' Indicator 1 compounds: this period's interest raises the balance that the next
                ' period's interest is calculated on.
                If mvarInterestIndicator = 1 Then
                    dblBaselineBalance = dblBaselineBalance + decIntAmount
                End If

                decTotTempIntAmt = decTotTempIntAmt + decIntAmount
            End While

            ' The total goes through AmountRoundOff with 1 as its round-off argument.
            decTotTempIntAmt = AmountRoundOff(decTotTempIntAmt, 1)
            Return decTotTempIntAmt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNewPrematureInt", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the end date of the interest period that begins on pDepositDate, boxed as Object.
    ''' Callers turn it back into a Date. There are two modes: periods measured from the start date,
    ''' or periods aligned to calendar or fiscal ends.
    ''' </summary>
    Private Function GetProvisionDueDate(ByVal pDepositDate As Date, ByVal pInterestFreq As Short, Optional ByVal intActype As Integer = 0, Optional ByVal strCurrencyCode As String = "") As Object
        Try
            Dim pMonth As Integer
            Dim pMonthsDep As Integer
            Dim pTempDate As Object
            pTempDate = pDepositDate
            pMonth = DateAndTime.Month(pDepositDate)
            Select Case pInterestFreq
                Case 0, 1 : pMonthsDep = 1
                Case 2 : pMonthsDep = 3
                Case 3 : pMonthsDep = 6
                Case 4 : pMonthsDep = 12
                Case 5 : pMonthsDep = 99
            End Select
            ' In this mode the due date is the start date plus the period's months, for example 15
            ' May quarterly gives 15 Aug. Code 5 leaves the start date unchanged.
            If IsProvDateAsPerPartyQuarter(intActype, strCurrencyCode) = True Then
                If pMonthsDep = 1 Then
                    pTempDate = DateAdd(DateInterval.Month, 1, pDepositDate)
                ElseIf pMonthsDep = 3 Then
                    pTempDate = DateAdd(DateInterval.Month, 3, pDepositDate)
                ElseIf pMonthsDep = 6 Then
                    pTempDate = DateAdd(DateInterval.Month, 6, pDepositDate)
                ElseIf pMonthsDep = 12 Then
                    pTempDate = DateAdd(DateInterval.Month, 12, pDepositDate)
                End If
            Else
                ' Monthly and quarterly periods move up to the month that ends the period, then
                ' take that month's last day. For May quarterly, 5 Mod 3 = 2, so 5 + (3 - 2) = 6,
                ' which gives 30 Jun. For June, the IIf yields 3, so the month stays 6. Monthly
                ' periods always stay in the same month.
                If pMonthsDep = 1 Or pMonthsDep = 3 Then
                    pMonth = pMonth + (pMonthsDep - IIf(pMonth Mod pMonthsDep = 0, pMonthsDep, pMonth Mod pMonthsDep))
                    Dim dt As Date
                    dt = New DateTime(pDepositDate.Year, pMonth, getLastDayOfMonth(pMonth, pDepositDate.Year))
                    pTempDate = dt
                End If

                ' Half-yearly periods end on 31 Mar for January to March, on 30 Sep for April to
                ' September, and on 31 Mar of the next year for October to December.
                If pMonthsDep = 6 Then
                    Dim pMonthCtrl As Integer
                    pMonthCtrl = CInt(pDepositDate.Month)
                    If pMonthCtrl >= 1 And pMonthCtrl < 4 Then
                        Dim dt As Date
                        dt = New DateTime(pDepositDate.Year, 3, 31)
                        pTempDate = dt
                    ElseIf pMonthCtrl > 3 And pMonthCtrl < 10 Then
                        Dim dt As Date
                        dt = New DateTime(pDepositDate.Year, 9, 30)
                        pTempDate = dt
                    Else
                        Dim dt As Date
                        dt = New DateTime(pDepositDate.Year + 1, 3, 31)
                        pTempDate = dt
                    End If
                End If

                ' Yearly periods end on 31 Mar of the same year for January to March, otherwise on
                ' 31 Mar of the next year. pMonth still holds the start month here, because only
                ' the monthly and quarterly branch changes it.
                If pMonthsDep = 12 Then
                    Dim dt As Date
                    dt = New DateTime(pDepositDate.Year, 3, 31)
                    pTempDate = dt
                    If pMonth > 3 Then
                        Dim dt1 As Date
                        dt1 = New DateTime(pDepositDate.Year + 1, 3, 31)
                        pTempDate = dt1
                    End If
                End If
            End If

            Return pTempDate

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetProvisionDueDate", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Months 4, 6, 9 and 11, and any number outside 1 to 12, give 30. February gives 29 whenever
    ''' the year divides by 4, so the Mod 400 test never changes the result.
    ''' </summary>
    Public Function getLastDayOfMonth(ByVal pMonth As Integer, ByVal pYear As Integer) As Integer
        Select Case pMonth
            Case 1, 3, 5, 7, 8, 10, 12
                Return 31
            Case 2
                getLastDayOfMonth = 28
                If pYear Mod 4 = 0 Or pYear Mod 400 = 0 Then
                    getLastDayOfMonth = 29
                End If
            Case Else
                Return 30
        End Select
    End Function

    ''' <summary>
    ''' Recurring-deposit premature interest. It is monthly interest on a capped minimum balance
    ''' from pStDt to pEndDt, plus interest after maturity, rounded by the branch rule. The result
    ''' is also stored in mvarPreMatureInterest.
    ''' </summary>
    Private Function CalcRDDepIntForPreMature(ByVal pblnIsPreMat As Boolean, ByVal pStDt As Date, ByVal pEndDt As Date, ByVal objDeposit As bDepositMaster, ByVal sPrematureRate As Single, ByVal pRDIntOnEntPrd As Short) As Decimal

        Dim pInstAmt As Decimal
        Dim pMinProdDays As Short
        Dim dblPrematureInterest As Decimal
        ' Holds month lengths indexed 1 to 12, and index 0 is unused. A leap-year February is
        ' handled separately in the loop.
        Dim intDays(12) As Short
        Dim intMonths As Integer
        Dim pIntDays As Integer
        Dim bAllowIntOnPartPrd As Boolean
        Dim dblTotBalance As Decimal
        Dim pDepositDate As Date
        Dim recAccountTypeBr As bAccountTypeBr

        Try
            Dim pCurrDate As Date
            Dim dblCurBal As Decimal
            Dim dblIntOnCurBal As Decimal
            recAccountTypeBr = New bAccountTypeBr
            intDays(1) = 31
            intDays(2) = 28
            intDays(3) = 31
            intDays(4) = 30
            intDays(5) = 31
            intDays(6) = 30
            intDays(7) = 31
            intDays(8) = 31
            intDays(9) = 30
            intDays(10) = 31
            intDays(11) = 30
            intDays(12) = 31
            recAccountTypeBr.GetRecord(Scheme, BranchCode, CurrencyCode, True)

            ' The monthly loop stops at maturity. Time after maturity is added after the loop
            ' instead.
            If pEndDt > MaturityDate Then pEndDt = MaturityDate

            ' When the branch sets a minimum product day, the loop dates are moved onto that day
            ' of the month. True is then passed to GetMinBalBetweenDate.
            If Not IsDBNull(recAccountTypeBr.MinimumProductDay) And recAccountTypeBr.MinimumProductDay > 0 Then
                pMinProdDays = recAccountTypeBr.MinimumProductDay
            End If
            If Not IsDBNull(recAccountTypeBr.AllowIntOnPartMth) And recAccountTypeBr.AllowIntOnPartMth = 1 Then
                bAllowIntOnPartPrd = True
            Else
                bAllowIntOnPartPrd = False
            End If
            pCurrDate = pStDt
            ' When the start is the deposit date, one installment earns daily interest up to the
            ' month's end, inclusive. intMonths holds that day count here. For example, a deposit
            ' on 10 Jan gives 22 days, and 1000 x 6 x 22 / 36500 = 3.62. The loop then starts on
            ' the 1st of the next month, and DateSerial rolls December over into January.
            If objDeposit.DepositDate = pStDt Then
                intMonths = CInt(DateDiff(DateInterval.Day, CDate(objDeposit.DepositDate), DateSerial(CDate(objDeposit.DepositDate).Year, CDate(objDeposit.DepositDate).Month, System.DateTime.DaysInMonth(CDate(objDeposit.DepositDate).Year, CDate(objDeposit.DepositDate).Month))) + 1)
                dblIntOnCurBal = CDec((CSng(objDeposit.InstallmentAmount) * sPrematureRate * intMonths) / 36500)
                pCurrDate = DateSerial(CDate(objDeposit.DepositDate).Year, CDate(objDeposit.DepositDate).Month + 1, 1)
                dblPrematureInterest = dblPrematureInterest + dblIntOnCurBal
            End If

            If pMinProdDays > 0 Then
                pCurrDate = New DateTime(pCurrDate.Year, pCurrDate.Month, pMinProdDays)

            End If
            dblCurBal = 0
            While pCurrDate <= pEndDt
                Dim pProvDueDate As Date
                Dim pProvDueDateCtrl As Date

                pProvDueDate = pCurrDate
                '*****Has to be revise for complete months here only
                If DateAndTime.Month(pCurrDate) = 2 And (DateAndTime.Year(pCurrDate) Mod 4) = 0 Then
                    pProvDueDateCtrl = New DateTime(CInt(pCurrDate.Year), CInt(pCurrDate.Month), 29)
                Else
                    pProvDueDateCtrl = New DateTime(CInt(pCurrDate.Year), CInt(pCurrDate.Month), CInt(intDays(pCurrDate.Month)))
                End If
                ' For a month that runs past pEndDt, either no interest is charged when part
                ' months are not allowed, or the month is cut off at pEndDt. The jump still
                ' reaches the compounding step and the date advance.
                If pProvDueDateCtrl > pEndDt Then
                    If bAllowIntOnPartPrd = False Then GoTo LoopForward
                    pProvDueDateCtrl = pEndDt
                End If

                ' Counts the installments due by this month: months since deposit plus one for
                ' frequency 1, halved for 5, thirded for 3. CInt rounds halves to even, so 5 / 2
                ' gives 2. Other frequencies leave 0, so pInstAmt is 0.
                If objDeposit.InstallmentFrequency = 1 Then
                    pIntDays = CInt(DateDiff(DateInterval.Month, CDate(objDeposit.DepositDate), pCurrDate) + 1)
                ElseIf objDeposit.InstallmentFrequency = 5 Then
                    pIntDays = CInt(DateDiff(DateInterval.Month, CDate(objDeposit.DepositDate), pCurrDate) + 1)
                    pIntDays = CInt(pIntDays / 2)
                ElseIf objDeposit.InstallmentFrequency = 3 Then
                    pIntDays = CInt(DateDiff(DateInterval.Month, CDate(objDeposit.DepositDate), pCurrDate) + 1)
                    pIntDays = CInt(pIntDays / 3)
                End If
                pInstAmt = pIntDays * objDeposit.InstallmentAmount
                ' The month's minimum balance is capped at deposit plus interest, then at least
                ' the expected installments are used. The interest carried from the last
                ' quarter-end is added on top.
                dblTotBalance = GetMinBalBetweenDate(pCurrDate, pProvDueDateCtrl, pProvDueDate, objDeposit.Acno, IIf(pMinProdDays = 0, False, True))
                If dblTotBalance > (objDeposit.DepositAmount + objDeposit.InterestAmount) Then
                    dblTotBalance = objDeposit.DepositAmount + objDeposit.InterestAmount
                End If
                ' If the First Installment could have not been paid on the Date of Premature,
                '    Interest on that also has to be paid.....
                If pInstAmt <> 0 And dblTotBalance < pInstAmt Then
                    dblTotBalance = pInstAmt + dblCurBal
                Else
                    dblTotBalance = dblTotBalance + dblCurBal
                End If

                ' When the next installment falls due after the working date but within pEndDt,
                ' and none are overdue, the balance is taken as the expected installments plus the
                ' carried interest.
                If Not IsDBNull(objDeposit.InstallmentDueDate) AndAlso (objDeposit.InstallmentDueDate > mvarWorkingDate) And (objDeposit.InstallmentDueDate <= pEndDt) And (objDeposit.DueInstallament = objDeposit.PaidInstallment) Then
                    dblTotBalance = pInstAmt + dblCurBal
                End If
                ' One month's interest is balance x rate / 1200, for example 12000 x 6 / 1200 =
                ' 60.
                dblIntOnCurBal = CDec((CSng(dblTotBalance) * sPrematureRate) / 1200)
                dblPrematureInterest = dblPrematureInterest + dblIntOnCurBal
LoopForward:
                ' In March, June, September and December, compounding deposits replace the carried
                ' balance with all interest so far. Later months then earn interest on it.
                If DateAndTime.Month(pCurrDate) Mod 3 = 0 Then
                    If objDeposit.InterestIndicator = 1 Then

                        dblCurBal = dblPrematureInterest
                    End If
                End If
                ' AddMonths keeps the day of the month and clamps it to shorter months. So a date
                ' on the 31st stays at 28 or 29 after February.
                pCurrDate = pCurrDate.AddMonths(1)

            End While

            ' Adds interest for the whole months and extra days after maturity, measured from the
            ' capped end date. It runs on the full deposit at the premature rate. With unpaid
            ' installments, this is added only when pRDIntOnEntPrd is 1, and then uses the
            ' premature compounding flag.
            intMonths = PreMatureFDMonthsAfterRDNew
            pIntDays = PreMatureDaysForRD
            If intMonths <> 0 Or pIntDays <> 0 Then
                pDepositDate = pEndDt
                pEndDt = DateAdd(DateInterval.Month, CDbl(intMonths), pDepositDate)
                If pIntDays <> 0 Then
                    pEndDt = DateAdd(DateInterval.Day, CDbl(pIntDays), pEndDt)
                End If
                If IsPreMature And mvarDueInstallament > mvarPaidInstallment Then
                    If pRDIntOnEntPrd = 1 Then

                        dblPrematureInterest = dblPrematureInterest + GetInterest(TDNatureEnum.PrematureWithdrawal, AccountType, mvarDepositAmount, intMonths, pIntDays, pDepositDate, pEndDt, CDec(mvarPreMatureInterestRate), mvarInterestIndicator, mvarInterestFrequency, IIf(IsDBNull(InterestReference) Or InterestReference = 0, False, True), 0, mvarPrematureCompoundedReq, True)
                    End If
                Else
                    dblPrematureInterest = dblPrematureInterest + GetInterest(TDNatureEnum.PrematureWithdrawal, AccountType, mvarDepositAmount, intMonths, pIntDays, pDepositDate, pEndDt, CDec(mvarPreMatureInterestRate), mvarInterestIndicator, mvarInterestFrequency, IIf(IsDBNull(InterestReference) Or InterestReference = 0, False, True), 0, False, True)
                End If
            End If
            ' A missing or zero branch round-off becomes 0.01. This value is set only on the local
            ' record, which is disposed below.
            If IsDBNull(recAccountTypeBr.CreditInterestRoundOff) Or recAccountTypeBr.CreditInterestRoundOff = 0 Then recAccountTypeBr.CreditInterestRoundOff = 0.01D
            dblPrematureInterest = AmountRoundOff(dblPrematureInterest, CSng(recAccountTypeBr.CreditInterestRoundOff))
            CalcRDDepIntForPreMature = dblPrematureInterest
            mvarPreMatureInterest = dblPrematureInterest
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalcRDDepIntForPreMature", g_modName)
        Finally
            ' Disposes the branch record whether or not the calculation failed.
            If Not (recAccountTypeBr Is Nothing) Then
                recAccountTypeBr.Dispose()
                recAccountTypeBr = Nothing
            End If
        End Try
    End Function

    Public ReadOnly Property PreMatureFDMonthsAfterRDNew() As Short
        Get
            If mvarSchemeNature = "R" Then
                Dim pMonths As Short
                pMonths = 0
                ' Counts whole months from maturity to the working date, and a working date before
                ' maturity gives 0. Natures other than "R" get Nothing, which is 0 for Short.
                pMonths = DateDiff(DateInterval.Month, CDate(MaturityDate), CDate(WorkingDate))
                ' Month DateDiff counts calendar boundaries. For 28 Jan to 5 Mar it gives 2, but
                ' 28 Jan plus 2 months is 28 Mar, which is past 5 Mar, so the count drops to 1.
                If DateAdd(DateInterval.Month, pMonths, CDate(MaturityDate)) > CDate(WorkingDate) Then pMonths = pMonths - 1
                If pMonths < 0 Then pMonths = 0
                Return pMonths
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Counts the days left after a reference date up to the working date. Nothing is counted
    ''' unless the deposit is premature and its nature is not "C". pMonths is never assigned, so it
    ''' is 0. For "R", the reference is maturity plus the whole months after it. For example,
    ''' maturity 10 Jan and working date 25 Mar give 10 Mar, which is 15 days. For F, M, D and B it
    ''' is the deposit date. Negative counts become 0.
    ''' </summary>
    Public ReadOnly Property PreMatureDaysForRD() As Short
        Get

            Dim pDepositDate As Date
            Dim pDays As Short = 0
            If IsPreMature AndAlso mvarSchemeNature.Trim.ToUpper <> "C" Then
                Dim pMonths As Short
                If mvarSchemeNature.Trim.ToUpper = "R" Then
                    pDepositDate = DateAdd(DateInterval.Month, CDbl(pMonths + PreMatureFDMonthsAfterRDNew), CDate(mvarMaturityDate))
                ElseIf mvarSchemeNature.Trim.ToUpper = "F" Or mvarSchemeNature.Trim.ToUpper = "M" Then
                    pDepositDate = DateAdd(DateInterval.Month, pMonths, CDate(DepositDate))
                ElseIf mvarSchemeNature.Trim.ToUpper = "D" Then
                    pDepositDate = DateAdd(DateInterval.Month, pMonths, CDate(DepositDate))
                ElseIf mvarSchemeNature.Trim.ToUpper = "B" Then
                    pDepositDate = DateAdd(DateInterval.Month, pMonths, CDate(DepositDate))
                End If
                pDays = CShort(DateDiff(DateInterval.Day, pDepositDate, CDate(WorkingDate)))
                If pDays < 0 Then pDays = 0
            End If
            Return pDays
        End Get
    End Property

    ''' <summary>
    ''' Loads the deposit, then works out interest on the withdrawn amount. It runs from pFromDate,
    ''' but not before the deposit date, to ProvisionDate at the contract rate. That interest is
    ''' subtracted from FiscalAmount, with a floor of 0, through the data layer. True is returned
    ''' even when the record is not found.
    ''' </summary>
    Public Function RevertFiscalForPartWithdrawalInt(ByVal pAcno As Double, ByVal pDepNo As Integer, ByVal pAmount As Decimal, ByVal pFromDate As Date) As Boolean
        Dim decInt As Decimal
        Dim objDepositmaster As dDepositmaster
        Try
            If GetRecord(pAcno, pDepNo) = True Then


                If pFromDate < DepositDate Then pFromDate = DepositDate
                decInt = GetInterest(TDNatureEnum.PrematureWithdrawal, Scheme, pAmount, 0, 0, pFromDate, ProvisionDate, InterestRate, InterestIndicator, InterestFrequency, IIf(IsDBNull(InterestReference) Or InterestReference = 0, False, True))
                If decInt <> 0 Then
                    objDepositmaster = New dDepositmaster
                    If FiscalAmount < decInt Then
                        objDepositmaster.RevertFiscalForPartWithdrawalInt(pAcno, pDepNo, 0)
                    Else
                        objDepositmaster.RevertFiscalForPartWithdrawalInt(pAcno, pDepNo, FiscalAmount - decInt)
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RevertFiscalForPartWithdrawalInt", g_modName)
        Finally
            objDepositmaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' For deposits with interest indicator 2, builds one row per due date up to maturity and a
    ''' final balancing row. All rows are saved together.
    ''' </summary>
    Public Sub GenerateFDNonCummIntSch(ByVal objDepositMst As bDepositMaster, ByVal strCurrencyCode As String)
        Dim dblAmount As Double, decIntAmount As Decimal, sngIntRate As Double
        Dim dtRow As DataRow
        Dim dtSchedule As New DataTable
        Dim dtTemProvisionDate As Date
        Dim sngRoundOffTo As Single = 0
        Dim intSno As Integer
        Dim lngAcType As Integer
        Dim intIntDays As Integer
        Dim bytFrequency As Byte
        Dim decTotGeneratedIntAmt As Decimal
        Dim objAccountTypeBr As bAccountTypeBr
        Dim objCustomer As bCustomer
        Dim dRepPayInterestSchedule As dFDIntPaySchedule
        Try
            Dim lngStDate As Date
            Dim lngEndDate As Date
            Dim lngProvDueDate As Date

            dRepPayInterestSchedule = New dFDIntPaySchedule
            dtSchedule = dRepPayInterestSchedule.GetEmptyDataTable
            objAccountTypeBr = New bAccountTypeBr
            With objAccountTypeBr
                ' The round-off unit stays 0 when the branch account-type record is not found.
                If .GetRecord(objDepositMst.Scheme, objDepositMst.BranchCode, strCurrencyCode, True) Then
                    sngRoundOffTo = .CreditInterestRoundOff
                End If
            End With

            lngEndDate = objDepositMst.MaturityDate
            dblAmount = CDbl(objDepositMst.DepositAmount)
            sngIntRate = CDbl(objDepositMst.InterestRate)
            bytFrequency = objDepositMst.InterestFrequency
            ' Other indicators leave without building or saving anything. The Finally block still
            ' releases the objects.
            If objDepositMst.InterestIndicator <> 2 Then Exit Sub
            lngStDate = CDate(FormatDateForDB(objDepositMst.DepositDate))
            lngEndDate = CDate(objDepositMst.MaturityDate)
            lngProvDueDate = CDate(objDepositMst.ProvisionDueDate)
            dtTemProvisionDate = CDate(objDepositMst.DepositDate)
            ' The first row counts inclusive days from the deposit date. For example, 10 May to 30
            ' Jun is 51 + 1 = 52 days, and 100000 x 7 x 52 / 36500 = 997.26. Later rows use a
            ' fixed per-period formula.
            Do Until lngProvDueDate > lngEndDate
                If dtTemProvisionDate = lngStDate Then
                    intIntDays = CInt(DateDiff(DateInterval.Day, lngStDate, lngProvDueDate) + 1)
                    decIntAmount = CDec((dblAmount * sngIntRate * (intIntDays / 36500))) 'Interest on First Month-Half
                    dtTemProvisionDate = lngProvDueDate
                Else
                    dtTemProvisionDate = lngProvDueDate
                    objCustomer = New bCustomer
                    objCustomer.GetCustNoAndBaseType(objDepositMst.Acno, lngAcType, 0)
                    If Not lngAcType = 2 And bytFrequency = 1 Then
                        ' Choose picks 1, 3, 6 or 12 months for frequencies 1 to 4. Monthly
                        ' deposits whose lngAcType, as left by GetCustNoAndBaseType, is not 2 use
                        ' 1200 + rate as the divisor: 700000 / 1207 = 579.95 instead of 583.33.
                        decIntAmount = CDec((dblAmount * sngIntRate) * (Choose(bytFrequency, 1, 3, 6, 12) / (1200 + sngIntRate))) 'Interest
                    Else
                        decIntAmount = CDec((dblAmount * sngIntRate) * (Choose(bytFrequency, 1, 3, 6, 12) / 1200)) 'Interest
                    End If

                End If

                dtRow = dtSchedule.NewRow
                intSno = intSno + 1
                ' Each row is rounded with the branch unit, and the running total adds up these
                ' rounded amounts.
                decIntAmount = CDec(objAccountTypeBr.AmountRoundOff(decIntAmount, sngRoundOffTo))
                dtRow.Item("SerialNo") = intSno
                dtRow.Item("Acno") = objDepositMst.Acno
                dtRow.Item("DepositNumber") = objDepositMst.DepositNumber
                dtRow.Item("IntPaymentDate") = lngProvDueDate
                dtRow.Item("InterestAmount") = decIntAmount
                dtSchedule.Rows.Add(dtRow)
                ' The next due date is worked out from the day after the current one, which moves
                ' the loop forward.
                lngProvDueDate = CDate(GetProvisionDueDate(lngProvDueDate.AddDays(1), bytFrequency, objDepositMst.Scheme, strCurrencyCode))
                decTotGeneratedIntAmt = decTotGeneratedIntAmt + decIntAmount
            Loop
            ' The final stub runs from the last due date to maturity, without the extra day. When
            ' the stub is positive, its row date lands on maturity.
            intIntDays = CInt(DateDiff(DateInterval.Day, dtTemProvisionDate, lngEndDate))
            If intIntDays > 0 Then
                decIntAmount = CDec((dblAmount * sngIntRate) * (intIntDays / 36500))
            Else
                decIntAmount = 0
            End If
            lngProvDueDate = DateAdd(DateInterval.Day, intIntDays, dtTemProvisionDate)
            intSno += 1

            ' When a maturity amount is set, the last row becomes the difference. For example,
            ' 121000 - (100000 + 20500) = 500, so the rows add up to the promised interest.
            If Val(objDepositMst.MaturityAmount) <> 0 Then
                decIntAmount = objDepositMst.MaturityAmount - (objDepositMst.DepositAmount + decTotGeneratedIntAmt)
            End If
            dtRow = dtSchedule.NewRow
            decIntAmount = CDec(objAccountTypeBr.AmountRoundOff(decIntAmount, sngRoundOffTo))
            dtRow.Item("SerialNo") = intSno
            dtRow.Item("Acno") = objDepositMst.Acno
            dtRow.Item("DepositNumber") = objDepositMst.DepositNumber
            dtRow.Item("IntPaymentDate") = lngProvDueDate
            dtRow.Item("InterestAmount") = decIntAmount
            dtSchedule.Rows.Add(dtRow)
            dRepPayInterestSchedule.InsertUpdateRecord(dtSchedule)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenereRepaymentScheduleforNonCummFD", g_modName)
        Finally
            dRepPayInterestSchedule = Nothing
            If Not (objAccountTypeBr Is Nothing) Then
                objAccountTypeBr.Dispose()
            End If
            objAccountTypeBr = Nothing
            objDepositMst = Nothing
            objCustomer = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the account type is found with IntOnPartyQtr 1 and
    ''' CummulativeNoncummulative 2. It returns False in every other case, including a missing
    ''' record.
    ''' </summary>
    Private Function IsProvDateAsPerPartyQuarter(ByVal intActype As Integer, ByVal strcurrency As String) As Boolean
        Dim blnIsProvDate As Boolean
        Dim objAccountTybr As bAccountType
        Try
            objAccountTybr = New bAccountType
            If objAccountTybr.GetRecord(CType(intActype, Short), CType(strcurrency, String)) Then
                If objAccountTybr.IntOnPartyQtr = 1 And objAccountTybr.CummulativeNoncummulative = 2 Then
                    blnIsProvDate = True
                Else
                    blnIsProvDate = False
                End If
            End If

            Return blnIsProvDate
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsProvDateAsPerPartyQuarter", g_modName)
        Finally
            objAccountTybr = Nothing
        End Try
    End Function

    Public Function GetListForInterest(ByVal iAcno As Double, ByVal dtToDate As Date, Optional ByVal pIsForTDSProjection As Boolean = False) As DataTable
        Dim objPPSBData As dDepositmaster
        Try
            objPPSBData = New dDepositmaster
            ' The account number is converted to Long, which rounds any fraction, before the data
            ' layer builds the list.
            GetListForInterest = objPPSBData.GetListForInterest(CType(iAcno, Long), dtToDate, pIsForTDSProjection)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForInterest", g_modName)
        Finally
            objPPSBData = Nothing
        End Try
    End Function


#End Region

End Class
