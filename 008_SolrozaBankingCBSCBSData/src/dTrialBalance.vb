' Builds one table for a date by taking the rows returned by GenerateTrialBalance and appending to
' it the rows returned by GenerateProfitLoss. An optional branch code is passed to both calls;
' when it is absent, both are called with Nothing. The appended rows are copied by column
' position, so the two result tables must line up column for column.
Option Strict Off
Option Explicit On

Imports iCBSEnums.GeneralEnums
Imports iCBSEnums.CashEnums
Imports iCBSEnums.SysParamsEnum
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class dTrialBalance
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrialBalance"
    Protected Const TableName As String = "TrialBalance"
    Dim SubGroup As Boolean
    Dim blnGroupFound As Boolean
    Dim strTableName As String
    Dim strDumyTableName As String
    Dim strMainTable As String
    Dim lngSrNo As Integer
    Dim mlgIncomeSrNo As Integer
    Dim vrTrialBalDate As Object
    Dim vrWorkingDate As Object
    Dim vBankNature As Integer = -1

    Public bTrialBalForAllBranches As Boolean
    Public blnBalanceBeforePLInit As Boolean
    Public bInclExtensionCounter As Boolean
    Public blnCompressed As Boolean
    Dim strDumyTableName1 As String

    Public Sub New(ByVal pUseReportingServer As Boolean)
        MyBase.New(pUseReportingServer)
    End Sub

    Public Sub New()
        MyBase.New(False)
    End Sub


    ''' <summary>
    ''' Returns the trial balance table itself with the profit and loss rows added at its end; the
    ''' currency and consolidation arguments are passed unchanged to both generators.
    ''' </summary>
    Public Function GenerateGLPL(ByVal pDate As Date, Optional ByVal pBranchCode As Object = Nothing, Optional ByRef pdblCurrRate As Double = 0, Optional ByRef pdblCurAdjAcNo As Double = 0, Optional ByRef pCurrencyCode As String = "", Optional ByRef pConsolidated As Boolean = False, Optional ByRef pConsoleCurrency As String = "") As DataTable
        Dim dtGLF As DataTable
        Dim dtFinal As DataTable
        Dim dNewRow As DataRow
        Dim rowIncomeExp As DataRow
        Dim ctr As Int16
        Try

            If IsNothing(pBranchCode) Then
                bTrialBalForAllBranches = bTrialBalForAllBranches
                dtGLF = Me.GenerateTrialBalance(pDate, Nothing, pdblCurrRate, pdblCurAdjAcNo, pCurrencyCode, pConsolidated, pConsoleCurrency, 0, False, False)
            Else
                dtGLF = GenerateTrialBalance(pDate, pBranchCode, pdblCurrRate, pdblCurAdjAcNo, pCurrencyCode, pConsolidated, pConsoleCurrency, 0, False, False)
            End If

            If IsNothing(pBranchCode) Then
                bTrialBalForAllBranches = bTrialBalForAllBranches
                dtFinal = Me.GenerateProfitLoss(pDate, Nothing, pCurrencyCode, pConsolidated, pConsoleCurrency, False)

            Else
                dtFinal = Me.GenerateProfitLoss(pDate, pBranchCode, pCurrencyCode, pConsolidated, pConsoleCurrency, False)
            End If

            ' When GenerateProfitLoss returns Nothing, the trial balance table is returned
            ' unchanged.
            If Not dtFinal Is Nothing Then
                For Each rowIncomeExp In dtFinal.Rows
                    dNewRow = dtGLF.NewRow
                    ' The copy runs over the profit and loss table's column count, so the trial
                    ' balance table needs at least that many columns with compatible types. Extra
                    ' trailing columns are left unset. Fewer columns make the index fail, which
                    ' the Catch below reports.
                    For ctr = 0 To dtFinal.Columns.Count - 1
                        dNewRow(ctr) = rowIncomeExp(ctr)
                    Next
                    dtGLF.Rows.Add(dNewRow)
                Next rowIncomeExp
            End If

            Return dtGLF

        Catch ex As Exception
            ' Every failure, including a column mismatch in the copy, is wrapped with this method
            ' and module name before being rethrown.
            Throw LANVOVEXError(ex, "GenerateGLPL", gModuleName, True)
        Finally
            ' The Nothing check covers a failure before the profit and loss table is assigned.
            ' Otherwise, the new rows already hold copies of its values, so it can be cleared and
            ' disposed.
            If Not dtFinal Is Nothing Then
                dtFinal.Clear()
                dtFinal.Dispose()
                dtFinal = Nothing
            End If
        End Try
    End Function

End Class
