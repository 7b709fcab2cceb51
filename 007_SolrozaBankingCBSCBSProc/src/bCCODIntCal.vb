Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' Interest calculator for cash credit / overdraft accounts (base type 4): debit interest on the
''' debit balance, penal interest on the part above the live limits, credit and against-clearing
''' interest when their checks are on.
''' </summary>
Public Class bCCODIntCal
    Inherits bIntCalDaily

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bCCODIntCal"

    ''' <summary>0 = include the back-dated transaction below; 1 = skip it.</summary>
    Public Property SkipBackDateEffect As Integer = 1
    Public Property BackDate As Object
    Public Property BackDateAmount As Decimal
    ''' <summary>TransactionNatureEnum: Credit adds BackDateAmount from BackDate on, Debit takes it off.</summary>
    Public Property BackDateCrDr As Short
    Public Property IsForNPAProj As Boolean

    ''' <summary>
    ''' Reads the account row for the interest run. pCalcType 2 is the advance (CC/OD) list.
    ''' </summary>
    Public Function sSetdataRowForAdvInt(ByVal pWorkingDate As Date, ByVal pFromBr As Integer, ByVal pToBr As Integer, ByVal pFromAcno As Double, ByVal pToAcno As Double, _
                                         ByVal pFrAcType As Short, ByVal pToAcType As Short, ByVal pblnForStaffOnly As Boolean, ByVal pblnAtTimeOfIntcal As Boolean, _
                                         Optional ByVal pCalcType As Short = 2) As DataRow
        Try
            dtIntCalcDate = pWorkingDate
            Return FirstIntCalRow(pFromBr, pToBr, pFromAcno, pToAcno, pFrAcType, pToAcType, pblnForStaffOnly, pblnAtTimeOfIntcal, False)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sSetdataRowForAdvInt", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Interest from the day after the last debit interest application (UserStartDate when
    ''' closing or on a user-date run) to UserEndDate.
    ''' </summary>
    Public Overridable Sub fFindLoanInt(ByVal pAcno As Double, Optional ByVal pIsAcClose As Boolean = False)
        Try
            Calc(pAcno, PeriodStart(pAcno, pIsAcClose, False), PeriodEnd())
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fFindLoanInt", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Interest till date over UserStartDate..UserEndDate, with the back-dated transaction
    ''' (BackDate, BackDateAmount, BackDateCrDr) unless SkipBackDateEffect is 1.
    ''' </summary>
    Public Sub fFindCCODTODInt(ByVal pAcno As Double, ByVal pWorkingDate As Date)
        Try
            dtIntCalcDate = pWorkingDate
            Calc(pAcno, CDate(UserStartDate), PeriodEnd())
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fFindCCODTODInt", g_modName)
        End Try
    End Sub

    Private Sub Calc(ByVal pAcno As Double, ByVal pStart As Date, ByVal pEnd As Date)
        Dim arrBal() As Decimal = {}
        Dim decLimit As Decimal
        Dim blnHasLimit As Boolean
        If pEnd >= pStart Then
            arrBal = DailyBalances(pAcno, pStart, pEnd)
            If SkipBackDateEffect = 0 AndAlso IsDate(BackDate) Then
                For i As Integer = 0 To arrBal.Length - 1
                    If pStart.AddDays(i) >= CDate(BackDate).Date Then
                        arrBal(i) += IIf(BackDateCrDr = TransactionNatureEnum.Credit, BackDateAmount, -BackDateAmount)
                    End If
                Next
            End If
            ' Live limits: not closed (status 9) and effective by the period end. Only an account
            ' with a limit bears penal interest, on the debit balance above the limits.
            For Each dr As DataRow In objDIntCalc.GetDPLimitMst(pAcno).Rows
                If GetIntegerValue(dr("Status")) <> 9 AndAlso Not IsDBNull(dr("EffectiveDate")) AndAlso CDate(dr("EffectiveDate")) <= pEnd Then
                    decLimit += GetDecimalValue(dr("Amount"))
                    blnHasLimit = True
                End If
            Next
        End If
        CalcProducts(pAcno, pStart, pEnd, arrBal, decLimit, blnHasLimit)
    End Sub
End Class
