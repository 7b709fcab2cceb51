Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' Interest calculator for loan accounts (base type 5): debit interest on the debit balance and
''' penal interest on instalments that are due and unpaid.
''' </summary>
Public Class bLoanIntCal
    Inherits bIntCalDaily

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLoanIntCal"

    ''' <summary>When True, debit interest stops the day before the first unpaid instalment if that comes first.</summary>
    Public Property blnIntAtInstallmentdue As Boolean

    ''' <summary>
    ''' Reads the loan account row for the interest run (pCalcType 1 is the loan list).
    ''' </summary>
    Public Function sSetdataRowForLoanInt(ByVal pWorkingDate As Date, ByVal pFromBr As Integer, ByVal pToBr As Integer, ByVal pFromAcno As Double, ByVal pToAcno As Double, _
                                          ByVal pFrAcType As Short, ByVal pToAcType As Short, ByVal pblnForStaffOnly As Boolean, ByVal pblnAtTimeOfIntcal As Boolean, _
                                          ByVal pCalcType As Short, ByVal pblnIsLoanAc As Boolean) As DataRow
        Try
            dtIntCalcDate = pWorkingDate
            Return FirstIntCalRow(pFromBr, pToBr, pFromAcno, pToAcno, pFrAcType, pToAcType, pblnForStaffOnly, pblnAtTimeOfIntcal, pblnIsLoanAc)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sSetdataRowForLoanInt", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Debit interest from the day after the last debit interest application (UserStartDate when
    ''' closing) to UserEndDate, and penal interest on the overdue instalments over the same days.
    ''' </summary>
    Public Sub fFindLoanInt(ByVal pAcno As Double, ByVal pIsAcClose As Boolean)
        Dim dtStart As Date
        Dim dtEnd As Date
        Dim dt As DataTable
        Try
            dtStart = PeriodStart(pAcno, pIsAcClose, False)
            dtEnd = PeriodEnd()
            If blnIntAtInstallmentdue Then
                dt = objDIntCalc.GetLoanRepaymentForDrIntCalc(pAcno, IIf(IsDate(dtIntCalcDate), dtIntCalcDate, dtEnd), True)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0)("InstalmentDate")) Then
                    If CDate(dt.Rows(0)("InstalmentDate")).AddDays(-1) < dtEnd Then dtEnd = CDate(dt.Rows(0)("InstalmentDate")).AddDays(-1)
                End If
            End If
            If dtEnd >= dtStart Then
                CalcProducts(pAcno, dtStart, dtEnd, DailyBalances(pAcno, dtStart, dtEnd), 0, False)
            Else
                CalcProducts(pAcno, dtStart, dtEnd, New Decimal() {}, 0, False)
            End If
            If ChkDebit <> 0 Then NetPnlIntCalculated = OverduePenal(pAcno, dtStart, dtEnd)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fFindLoanInt", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Penal interest on each instalment due and unpaid: the instalment amount, from the day after
    ''' it fell due (or after the last penal calculation, or pStart, whichever is latest) to pEnd,
    ''' at the penal rate in force on pEnd. Fills the principal and interest shares.
    ''' </summary>
    Protected Function OverduePenal(ByVal pAcno As Double, ByVal pStart As Date, ByVal pEnd As Date) As Decimal
        Dim decRate As Decimal
        Dim dtFrom As Date
        Dim intDays As Integer
        Dim decInst As Decimal
        Dim decInt As Decimal
        PenalOnPrincipal = 0 : PenalOnInterest = 0
        If pEnd < pStart Then Return 0
        decRate = DailyRates(pAcno, pEnd, pEnd, "PenalRate")(0)
        For Each dr As DataRow In objDIntCalc.GetLoanRepayForPenal(pAcno, pEnd).Rows
            dtFrom = CDate(dr("InstalmentDate")).AddDays(1)
            If Not IsDBNull(dr("LastPenalcalcdate")) AndAlso CDate(dr("LastPenalcalcdate")).AddDays(1) > dtFrom Then dtFrom = CDate(dr("LastPenalcalcdate")).AddDays(1)
            If pStart > dtFrom Then dtFrom = pStart
            intDays = DateDiff(DateInterval.Day, dtFrom, pEnd) + 1
            If intDays > 0 Then
                decInst = GetDecimalValue(dr("InstalmentAmount"))
                decInt = GetDecimalValue(dr("Interest"))
                PenalOnPrincipal += (decInst - decInt) * intDays * decRate / 36500
                PenalOnInterest += decInt * intDays * decRate / 36500
            End If
        Next
        PenalOnPrincipal = Math.Round(PenalOnPrincipal, 2)
        PenalOnInterest = Math.Round(PenalOnInterest, 2)
        Return PenalOnPrincipal + PenalOnInterest
    End Function

    Protected PenalOnPrincipal As Decimal
    Protected PenalOnInterest As Decimal

    ''' <summary>
    ''' Penal interest on the loan's overdue instalments up to pWorkingDate, less pPenalRecovered.
    ''' With pblnIntApply the last penal calculation date moves to pWorkingDate; otherwise the
    ''' amount is stored as the account's penal interest.
    ''' </summary>
    Public Function CalculatePenalInterestForAB(ByVal pAcno As Double, ByVal pblnIntApply As Boolean, ByVal pWorkingDate As Date, ByVal pPenalRecovered As Decimal) As Decimal
        Dim decPenal As Decimal
        Try
            decPenal = OverduePenal(pAcno, Date.MinValue.AddDays(1), pWorkingDate) - pPenalRecovered
            If decPenal < 0 Then decPenal = 0
            objDIntCalc.UpdatePenalInt(pAcno, decPenal, pWorkingDate, pblnIntApply)
            Return decPenal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalculatePenalInterestForAB", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The same penal calculation per instalment row of the schedule: the total, less
    ''' pPenalRecovered, is stored as the account's penal interest, and with pblnIntApply each
    ''' overdue instalment's penal date moves to pWorkingDate. pAcType and pCurrencyCode name the
    ''' loan product of the account; the rate is the account's own penal rate.
    ''' </summary>
    Public Function CalculatePenalInterestForBMA(ByVal pAcno As Double, ByVal pblnIntApply As Boolean, ByVal pWorkingDate As Date, ByVal pPenalRecovered As Decimal, ByVal pAcType As Short, ByVal pCurrencyCode As String) As Decimal
        Dim decPenal As Decimal
        Dim decRate As Decimal
        Dim dtFrom As Date
        Dim intDays As Integer
        Try
            decRate = DailyRates(pAcno, pWorkingDate, pWorkingDate, "PenalRate")(0)
            For Each dr As DataRow In objDIntCalc.GetLoanRepayForPenalFORBMA(pAcno, pWorkingDate).Rows
                dtFrom = CDate(dr("InstalmentDate")).AddDays(1)
                If dr.Table.Columns.Contains("LastPenalcalcdate") AndAlso Not IsDBNull(dr("LastPenalcalcdate")) Then
                    If CDate(dr("LastPenalcalcdate")).AddDays(1) > dtFrom Then dtFrom = CDate(dr("LastPenalcalcdate")).AddDays(1)
                End If
                intDays = DateDiff(DateInterval.Day, dtFrom, pWorkingDate) + 1
                If intDays > 0 Then
                    decPenal += GetDecimalValue(dr("InstalmentAmount")) * intDays * decRate / 36500
                    If pblnIntApply Then objDIntCalc.UpdatePenalIntDtFORBMA(pAcno, GetIntegerValue(dr("SerialNo")), pWorkingDate)
                End If
            Next
            decPenal = Math.Round(decPenal, 2) - pPenalRecovered
            If decPenal < 0 Then decPenal = 0
            objDIntCalc.UpdatePenalIntFORBMA(pAcno, decPenal)
            Return decPenal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalculatePenalInterestForBMA", g_modName)
        End Try
    End Function
End Class
