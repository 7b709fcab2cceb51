' Data access for BudgetMaster, keyed by BudgetId, with the same read, save, soft-delete and
' next-number pattern as the other budget tables. InsertUpdateRecord numbers new rows from
' seq_budgetmaster on Oracle. DeleteBudget sets Status to 9. GetList returns the budgets of one
' group and leaves out rows so marked.
Imports Solroza.Banking.CBS.Enums

Public Class dBudgetMaster
    Inherits DataCommon

    Private Const TableName As String = "BudgetMaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBudgetMaster"

    Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            ' A non-blank sQuery is used unchanged; otherwise the row whose BudgetID equals pAuto
            ' is read.
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where BudgetID = " & _
                         pAuto
            End If
            Return MyBase.OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            If DBType = DataBaseTypeEnum.oracle Then
                For Each dr As DataRow In dt.Rows
                    ' On Oracle, each new row has its budgetid filled from
                    ' seq_budgetmaster before the save.
                    If dr.RowState = DataRowState.Added Then
                        dr("budgetid") = Val(GetNextSequenceValue("seq_budgetmaster"))
                    End If
                Next
            End If
            Return MyBase.UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal pAuto As Integer) As DataTable
        Try
            Dim sSql As String
            Dim sFilter As String
            ' The parameter filters on BudgetGroupId, not BudgetId, so this returns all budgets of
            ' one group; 0 returns every budget not marked deleted, a null Status counting as 0.
            If pAuto <> 0 Then sFilter = " and BudgetGroupId= " & pAuto
            sSql = "Select * From BudgetMaster" & _
                   " where " & GetIsNullForSQL() & "(Status,0) <> 9 " & _
                   sFilter & _
                   " Order By BudgetId "
            Return MyBase.OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function DeleteBudget(ByVal iAuto As Integer)
        Try
            Dim sSql As String
            ' Only the Status column changes; the budget's links in BudgetAccounts are left as
            ' they are.
            sSql = " Update BudgetMaster Set Status = 9 Where BudgetId = " & iAuto
            Return MyBase.ExecuteQuery(sSql, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteBudget", gModuleName, True)
        End Try
    End Function
    Public Function GetNextAutoNo() As Integer
        Dim dt As New DataTable
        Try
            Dim SQLString As String
            ' Max counts rows marked deleted too, so the id of a deleted budget is never offered
            ' again; an empty table yields 0 + 1 = 1.
            SQLString = "Select " & GetIsNullForSQL() & "(Max(BudgetId),0) As AutoNo From BudgetMaster"
            dt = MyBase.OpenDataTable(SQLString, TableName, True)
            If dt.Rows(0).IsNull(0) Then
                GetNextAutoNo = 1
            Else
                GetNextAutoNo = dt.Rows(0)("AutoNo") + 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAutoNo", "DataCommon", True)
        Finally
            dt = Nothing
        End Try
    End Function
End Class
