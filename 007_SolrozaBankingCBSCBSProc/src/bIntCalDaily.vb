Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' Settings and daily-product engine shared by the interest calculators bSBCAintCal, bCCODIntCal,
''' bLoanIntCal and bLoanIntCalHAMA. The callers set the ranges and check flags, call one of the
''' fFind methods and read the Net results. A negative balance is a debit balance. Interest is the
''' sum of each day's balance times the rate in force that day, divided by 36500 (365 days times
''' 100 percent).
''' </summary>
Public MustInherit Class bIntCalDaily
    Inherits BusinessCommon

    Public Property EndDate As Object
    Public Property EndNo As Double
    Public Property UserStartDate As Object
    Public Property UserEndDate As Object
    Public Property UserStartNo As Double
    Public Property UserEndNo As Double
    Public Property PartyEffect As Integer
    Public Property PrintCombinedInt As Integer
    Public Property CreateProdTable As Integer
    Public Property AllowPrinting As Integer
    Public Property ChkAgClg As Integer
    Public Property ChkCredit As Integer
    Public Property ChkDebit As Integer
    Public Property ChkValueDate As Integer
    Public Property dtIntCalcDate As Object
    ''' <summary>When True the run covers UserStartDate to UserEndDate, whatever the last application dates are.</summary>
    Public Property CalcForUserDate As Boolean
    ''' <summary>The account row from sSetdataRowForAdvInt / sSetdataRowForLoanInt.</summary>
    Public Property drLoan As DataRow
    Public Property NetCrIntCalculated As Decimal
    Public Property NetDrIntCalculated As Decimal
    Public Property NetAgClIntCalculated As Decimal
    Public Property NetPnlIntCalculated As Decimal
    Public Property NetFLDSIQIntCalculated As Decimal
    Public Property NetCrTaxTotals As Decimal
    ''' <summary>One row per day calculated: ProductDate, balance and the products and interest.</summary>
    Public Property TempIntCalcDataTable As DataTable

    Protected objDIntCalc As New dIntCalc

    ''' <summary>
    ''' The first row of the interest-run account list for the given branch, account and type
    ''' range, or Nothing when no account qualifies.
    ''' </summary>
    Protected Function FirstIntCalRow(ByVal pFromBr As Integer, ByVal pToBr As Integer, ByVal pFromAcno As Double, ByVal pToAcno As Double, _
                                      ByVal pFrAcType As Short, ByVal pToAcType As Short, ByVal pblnForStaffOnly As Boolean, _
                                      ByVal pblnAtTimeOfIntcal As Boolean, ByVal pblnIsLoanAc As Boolean) As DataRow
        Dim dt As DataTable = objDIntCalc.sGetRsForIntCal(pFromBr, pToBr, pFromAcno, pToAcno, pFrAcType, pToAcType, pblnForStaffOnly, pblnAtTimeOfIntcal, pblnIsLoanAc)
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Start of the period: UserStartDate for user-date runs; otherwise the day after the last
    ''' debit (or credit) interest application on the account row, or the opening date when there
    ''' is none.
    ''' </summary>
    Protected Function PeriodStart(ByVal pAcno As Double, ByVal pblnUserDates As Boolean, ByVal pblnCredit As Boolean) As Date
        Dim strCol As String = IIf(pblnCredit, "CrInterestApplDate", "DrInterestApplDate")
        Dim dr As DataRow = drLoan
        If pblnUserDates Or CalcForUserDate Then Return CDate(UserStartDate)
        If dr Is Nothing OrElse Not dr.Table.Columns.Contains(strCol) Then
            Dim dt As DataTable = objDIntCalc.MasterReadAcMst(pAcno, pAcno)
            If dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0)(strCol)) Then Return CDate(dt.Rows(0)(strCol)).AddDays(1)
            dt = objDIntCalc.MasterReadAc(pAcno, pAcno)
            If dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0)("OpeningDate")) Then Return CDate(dt.Rows(0)("OpeningDate"))
            Return CDate(UserStartDate)
        End If
        If Not IsDBNull(dr(strCol)) Then Return CDate(dr(strCol)).AddDays(1)
        If dr.Table.Columns.Contains("OpeningDate") AndAlso Not IsDBNull(dr("OpeningDate")) Then Return CDate(dr("OpeningDate"))
        Return CDate(UserStartDate)
    End Function

    ''' <summary>End of the period: UserEndDate when set, else EndDate.</summary>
    Protected Function PeriodEnd() As Date
        If IsDate(UserEndDate) AndAlso CDate(UserEndDate) <> Date.MinValue Then Return CDate(UserEndDate)
        Return CDate(EndDate)
    End Function

    ''' <summary>
    ''' Day-end balances of the account for every day from pStart to pEnd, both included. The
    ''' balance before the first day is the opening balance of the first balances row on or after
    ''' pStart, or the account's clear balance when no such row exists.
    ''' </summary>
    Protected Overridable Function DailyBalances(ByVal pAcno As Double, ByVal pStart As Date, ByVal pEnd As Date) As Decimal()
        Dim decBal As Decimal
        Dim dt As DataTable
        Dim dtDays As New Dictionary(Of Date, Decimal)
        Dim arrBal(CInt(DateDiff(DateInterval.Day, pStart, pEnd))) As Decimal
        dt = objDIntCalc.GetTop1Bal(pStart.AddDays(-1), pAcno)
        If dt.Rows.Count > 0 Then
            decBal = GetDecimalValue(dt.Rows(0)("OpeningBalance"))
        Else
            dt = objDIntCalc.MasterReadAcMst(pAcno, pAcno)
            If dt.Rows.Count > 0 Then decBal = GetDecimalValue(dt.Rows(0)("ClearBalance"))
        End If
        For Each dr As DataRow In objDIntCalc.GetBalForAcNoNDate(pAcno, pStart.AddDays(-1), pEnd).Rows
            dtDays(CDate(dr("TrnDate")).Date) = GetDecimalValue(dr("ClosingBalance"))
        Next
        For i As Integer = 0 To arrBal.Length - 1
            If dtDays.ContainsKey(pStart.AddDays(i).Date) Then decBal = dtDays(pStart.AddDays(i).Date)
            arrBal(i) = decBal
        Next
        Return arrBal
    End Function

    ''' <summary>
    ''' The rate in force on each day from pStart to pEnd: the rate effective on pStart, then each
    ''' later change from the range rows. pCol names the InterestMaster column.
    ''' </summary>
    Protected Function DailyRates(ByVal pAcno As Double, ByVal pStart As Date, ByVal pEnd As Date, ByVal pCol As String) As Decimal()
        Dim arrRate(CInt(DateDiff(DateInterval.Day, pStart, pEnd))) As Decimal
        Dim dtStart As DataTable
        Dim dtRange As DataTable
        Dim decRate As Decimal
        Select Case pCol
            Case "CreditRate"
                dtStart = objDIntCalc.GetEffRateCr(pAcno, pStart) : dtRange = objDIntCalc.GetEffRateCrRange(pAcno, pStart)
            Case "DebitRate1"
                dtStart = objDIntCalc.GetEffRateDr(pAcno, pStart) : dtRange = objDIntCalc.GetEffRateDrRange(pAcno, pStart)
            Case "PenalRate"
                dtStart = objDIntCalc.GetEffRatePenal(pAcno, pStart) : dtRange = objDIntCalc.GetEffRatePenalRange(pAcno, pStart)
            Case Else
                dtStart = objDIntCalc.GetEffRateAgCl(pAcno, pStart) : dtRange = objDIntCalc.GetEffRateAgClRange(pAcno, pStart)
        End Select
        If dtStart IsNot Nothing AndAlso dtStart.Rows.Count > 0 Then decRate = GetDecimalValue(dtStart.Rows(0)(0))
        For i As Integer = 0 To arrRate.Length - 1
            If dtRange IsNot Nothing Then
                For Each dr As DataRow In dtRange.Rows
                    If CDate(dr("EffectiveDate")).Date = pStart.AddDays(i).Date AndAlso Not IsDBNull(dr(pCol)) Then decRate = GetDecimalValue(dr(pCol))
                Next
            End If
            arrRate(i) = decRate
        Next
        Return arrRate
    End Function

    ''' <summary>
    ''' Clears the Net results and builds TempIntCalcDataTable with one row per day of the period.
    ''' With pblnLimitPenal the part of a debit balance above pDrLimit also bears penal interest.
    ''' </summary>
    Protected Sub CalcProducts(ByVal pAcno As Double, ByVal pStart As Date, ByVal pEnd As Date, ByVal arrBal() As Decimal, ByVal pDrLimit As Decimal, ByVal pblnLimitPenal As Boolean)
        Dim arrCr() As Decimal, arrDr() As Decimal, arrPnl() As Decimal
        Dim decCrProd As Decimal, decDrProd As Decimal, decPnlProd As Decimal
        Dim dr As DataRow

        NetCrIntCalculated = 0 : NetDrIntCalculated = 0 : NetAgClIntCalculated = 0 : NetPnlIntCalculated = 0
        TempIntCalcDataTable = New DataTable("InterestCalcHistory")
        With TempIntCalcDataTable.Columns
            .Add("Acno", GetType(Double)) : .Add("ProductDate", GetType(Date)) : .Add("DrBalance", GetType(Decimal))
            .Add("CrProduct", GetType(Decimal)) : .Add("CrRate", GetType(Decimal)) : .Add("CrInterestAmt", GetType(Decimal))
            .Add("DrProduct", GetType(Decimal)) : .Add("DrRate", GetType(Decimal)) : .Add("DrInterestAmt", GetType(Decimal))
            .Add("PnlProduct", GetType(Decimal)) : .Add("PnlRate", GetType(Decimal)) : .Add("PnlInterestAmt", GetType(Decimal))
        End With
        If pEnd < pStart Then Exit Sub

        arrCr = DailyRates(pAcno, pStart, pEnd, "CreditRate")
        arrDr = DailyRates(pAcno, pStart, pEnd, "DebitRate1")
        arrPnl = DailyRates(pAcno, pStart, pEnd, "PenalRate")
        For i As Integer = 0 To arrBal.Length - 1
            decCrProd = 0 : decDrProd = 0 : decPnlProd = 0
            If arrBal(i) > 0 AndAlso ChkCredit <> 0 Then decCrProd = arrBal(i)
            If arrBal(i) < 0 AndAlso ChkDebit <> 0 Then
                decDrProd = -arrBal(i)
                ' Over a drawing limit, the excess also bears penal interest.
                If pblnLimitPenal AndAlso decDrProd > pDrLimit Then decPnlProd = decDrProd - pDrLimit
            End If
            dr = TempIntCalcDataTable.NewRow
            dr("Acno") = pAcno : dr("ProductDate") = pStart.AddDays(i) : dr("DrBalance") = arrBal(i)
            dr("CrProduct") = decCrProd : dr("CrRate") = arrCr(i) : dr("CrInterestAmt") = decCrProd * arrCr(i) / 36500
            dr("DrProduct") = decDrProd : dr("DrRate") = arrDr(i) : dr("DrInterestAmt") = decDrProd * arrDr(i) / 36500
            dr("PnlProduct") = decPnlProd : dr("PnlRate") = arrPnl(i) : dr("PnlInterestAmt") = decPnlProd * arrPnl(i) / 36500
            TempIntCalcDataTable.Rows.Add(dr)
            NetCrIntCalculated += CDec(dr("CrInterestAmt"))
            NetDrIntCalculated += CDec(dr("DrInterestAmt"))
            NetPnlIntCalculated += CDec(dr("PnlInterestAmt"))
        Next
        NetCrIntCalculated = Math.Round(NetCrIntCalculated, 2)
        NetDrIntCalculated = Math.Round(NetDrIntCalculated, 2)
        NetPnlIntCalculated = Math.Round(NetPnlIntCalculated, 2)
        If ChkAgClg <> 0 Then NetAgClIntCalculated = AgainstClearingInt(pAcno, pStart, pEnd)
        ' With party effect the figures are stored on the account master, where the interest
        ' application (bIntApply) reads them; the application dates stay as they are.
        If PartyEffect = 1 Then objDIntCalc.gUpdateAcMstDtlsDuringIntCalc(pAcno, NetCrIntCalculated, NetDrIntCalculated, NetAgClIntCalculated, NetPnlIntCalculated, 0, pStart, pEnd, NetCrTaxTotals, 0, Nothing, False)
    End Sub

    ''' <summary>
    ''' Interest on clearing credits still not realised: each amount from its transaction date (or
    ''' the period start, if later) to the period end, at the against-clearing rate of the start.
    ''' </summary>
    Private Function AgainstClearingInt(ByVal pAcno As Double, ByVal pStart As Date, ByVal pEnd As Date) As Decimal
        Dim decProd As Decimal
        Dim dtFrom As Date
        Dim arrRate() As Decimal = DailyRates(pAcno, pStart, pStart, "AgainstClearingRate")
        For Each dr As DataRow In objDIntCalc.GetPendingClgDetails(pAcno, pStart).Rows
            dtFrom = CDate(dr("TrnDate")).Date
            If dtFrom < pStart Then dtFrom = pStart
            If dtFrom <= pEnd Then decProd += GetDecimalValue(dr("Amount")) * (DateDiff(DateInterval.Day, dtFrom, pEnd) + 1)
        Next
        Return Math.Round(decProd * arrRate(0) / 36500, 2)
    End Function
End Class
