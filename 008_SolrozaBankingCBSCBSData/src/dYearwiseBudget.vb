' Reads and saves yearly budget rows in BudgetYearWise, keyed by branch, financial year and
' account number. GetRecIns lists a branch's budgetable accounts that still lack a row for the
' year. GetList returns the existing rows with account names. InsertUpdateRecord passes edited
' tables to UpdateDataTable.
Option Strict Off
Option Explicit On

Imports System.Data


Public Class dYearwiseBudget
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dYearwiseBudget"
    Private Const TableName As String = "Budgetyearwise"


    Public Sub New()
    End Sub


    Public Function GetList(ByVal branchcode As Integer, ByVal financialyear As Integer) As DataTable
        'Language=StoredProcedure  

        Try
            Dim pSql As String
            ' The left outer join keeps budget rows whose AcNo has no Accounts row; their Name
            ' comes back null.
            pSql = " SELECT BYR.BranchCode, BYR.FinancialYear, BYR.AcNo, BYR.AllocatedAmt, BYR.ActualAmount, BYR.AmtForNextMonth, BYR.TotalAmount," & _
               " BYR.EntryOpr,  BYR.EntryNode, BYR.EntryTime, BYR.Status, BYR.CorrOpr, BYR.CorrNode, AC.Name " & _
               " FROM         BudgetYearWise AS BYR LEFT OUTER JOIN " & _
               " Accounts AS AC ON BYR.AcNo = AC.Acno" & _
               " where BYR.BranchCode=" & branchcode & " and  BYR.FinancialYear=" & financialyear & ""
            Return OpenDataTable(pSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetRecIns(ByVal branchcode As Integer, ByVal financialyear As Integer) As DataTable
        Try
            Dim pSql As String
            ' Finds candidates for new rows: GL accounts flagged allowbudgeting = 1 that are set
            ' up for this branch in branchglpl and are not yet in budgetyearwise for this branch
            ' and year. The result carries branchcode twice, once from each table.
            pSql = " select g.branchcode,g.acno,b.branchcode " & _
            " from glpl g,branchglpl b " & _
            " where g.allowbudgeting = 1 And b.acno = g.acno And b.branchcode = " & branchcode & " " & _
            " and g.acno not in (select acno from budgetyearwise where branchcode=" & branchcode & " and financialyear=" & financialyear & ")"

            Return OpenDataTable(pSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecIns", gModuleName, True)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecord(ByVal Branchcode As Integer, ByVal Fyear As Integer, ByVal AcNo As Double, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim pSql As String
        Try
            ' When sQuery is supplied, its text is run as is, and Branchcode, Fyear and AcNo are
            ' ignored.
            If IsNothing(sQuery) = True Then
                pSql = " SELECT BranchCode, FinancialYear, AcNo, AllocatedAmt, ActualAmount, AmtForNextMonth, TotalAmount, EntryOpr, EntryNode, EntryTime, Status, CorrOpr, " & _
                " CorrNode FROM BudgetYearWise where branchcode=" & Branchcode & " and Financialyear=" & Fyear & " and acno=" & AcNo & ""
            Else
                pSql = sQuery
            End If
            Return OpenDataTable(pSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

End Class
