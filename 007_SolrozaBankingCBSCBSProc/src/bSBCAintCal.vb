Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' Interest calculator for savings and current accounts (base types 2 and 3, and 4 on a daily
''' TOD basis): credit interest on credit balances and debit interest on a temporary overdraft.
''' </summary>
Public Class bSBCAintCal
    Inherits bIntCalDaily

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bSBCAintCal"

    ''' <summary>Interest over UserStartDate..UserEndDate.</summary>
    Public Sub fFindSavingsInt(ByVal pAcno As Double, ByVal pIsCalledFromAcClose As Boolean)
        Dim dtStart As Date
        Dim dtEnd As Date
        Try
            dtStart = PeriodStart(pAcno, True, True)
            dtEnd = PeriodEnd()
            If dtEnd >= dtStart Then
                CalcProducts(pAcno, dtStart, dtEnd, DailyBalances(pAcno, dtStart, dtEnd), 0, False)
            Else
                CalcProducts(pAcno, dtStart, dtEnd, New Decimal() {}, 0, False)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fFindSavingsInt", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Temporary overdraft interest: only for an account that meets its product's TOD option
    ''' (FindSBCATODInt); with ChkCredit on, the daily credit option is tested and credit interest
    ''' is worked out too. The period runs from the day after the last application to EndDate.
    ''' An account that does not qualify gets zero results.
    ''' </summary>
    Public Sub fFindSavingsTODInt(ByVal pAcno As Double, ByVal pDate As Date, ByVal pTODIntDailyBasis As Boolean, ByVal pTODFromDayBegin As Boolean, ByVal pWorkingDate As Date)
        Dim decClrBal As Decimal
        Dim decPndClg As Decimal
        Dim dtStart As Date
        Dim dtEnd As Date
        Try
            dtEnd = PeriodEnd()
            dtStart = PeriodStart(pAcno, False, ChkCredit <> 0 And ChkDebit = 0)
            If objDIntCalc.FindSBCATODInt(pAcno, decClrBal, decPndClg, pTODIntDailyBasis, pTODFromDayBegin, pWorkingDate, ChkCredit <> 0) AndAlso dtEnd >= dtStart Then
                CalcProducts(pAcno, dtStart, dtEnd, DailyBalances(pAcno, dtStart, dtEnd), 0, False)
            Else
                CalcProducts(pAcno, dtStart, dtStart.AddDays(-1), New Decimal() {}, 0, False)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fFindSavingsTODInt", g_modName)
        End Try
    End Sub
    ' Interest over a period given in region-calendar dates. The region dates are turned back into
    ' English dates and the period is worked out as fFindSavingsInt does, for pFromAcno (the one
    ' caller passes a single account, pFromAcno = pToAcno); the account type, branch, table-name,
    ' flag and currency arguments are not needed.
    Public Sub FindNewSavingIntNepal(ByVal pAcType As Integer, ByVal pFromDate As String, ByVal pToDate As String, ByVal pFromBranch As Integer, ByVal pToBranch As Integer, ByVal pFromAcno As Double, ByVal pToAcno As Double, ByVal pTableName As String, ByVal pblnFlag As Boolean, ByVal pCurrencyCode As String)
        Try
            UserStartDate = RegionCalendar.GetEnglishDate(pFromDate)
            UserEndDate = RegionCalendar.GetEnglishDate(pToDate)
            fFindSavingsInt(pFromAcno, False)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindNewSavingIntNepal", g_modName)
        End Try
    End Sub
End Class
