' Data access for BudgetGroupMaster, keyed by BudgetGroupId, each row tied to a main group through
' BudgetMAinGrpCode. GetRecord and two list queries read rows. InsertUpdateRecord saves a
' DataTable after numbering new rows from a sequence on Oracle. DeleteBudgetGroup marks a row with
' Status 9, and both list queries skip rows so marked.
Imports Solroza.Banking.CBS.Enums

Public Class dBudgetGroupMaster
    Inherits DataCommon

    Private Const TableName As String = "BudgetGroupMaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBudgetGroupMaster"

    Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            ' A non-blank sQuery is run as given; otherwise the default select fetches the group
            ' whose BudgetGroupID equals pAuto.
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where BudgetGroupID = " & _
                         pAuto
            End If
            Return MyBase.OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' On Oracle, each Added row takes its BudgetGroupId from seq_budgetgroupmaster before
            ' the save; rows in other states, and all rows on other database types, are saved with
            ' the key they already hold.
            If DBType = DataBaseTypeEnum.oracle Then
                For Each drowcheck As DataRow In dt.Rows
                    If drowcheck.RowState = DataRowState.Added Then
                        drowcheck("BudgetGroupId") = Val(GetNextSequenceValue("seq_budgetgroupmaster"))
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
            ' A pAuto of 0 returns every group not marked deleted.
            If pAuto <> 0 Then sFilter = " and BudgetGroupId = " & pAuto
            sSql = "Select * From BudgetGroupMaster" & _
                   " where " & GetIsNullForSQL() & "(Status,0) <> 9" & _
                   sFilter & _
                   " Order By BudgetGroupId "
            Return MyBase.OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Public Function GetListByMainGroupcode(ByVal bytMainGrpCode As Integer) As DataTable
        Try
            Dim sSql As String
            Dim sFilter As String
            sFilter = ""
            ' A main group code of 0 keeps the filter empty and lists all non-deleted groups
            ' across every main group, ordered by BudgetGroupId.
            If bytMainGrpCode <> 0 Then sFilter = " and BudgetMAinGrpCode = " & bytMainGrpCode
            sSql = "Select * From BudgetGroupMaster" & _
                   " where " & GetIsNullForSQL() & "(Status,0) <> 9  " & _
                   sFilter & _
                   " Order By BudgetGroupId "
            Return MyBase.OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function DeleteBudgetGroup(ByVal iAuto As Integer)
        Try
            Dim sSql As String
            ' The row stays in the table; GetList and GetListByMainGroupcode stop returning it
            ' because they exclude Status 9.
            sSql = " Update BudgetGroupMaster Set Status = 9 Where BudgetGroupId = " & iAuto
            Return MyBase.ExecuteQuery(sSql, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteBudgetGroup", gModuleName, True)
        End Try
    End Function
    Public Function GetNextAutoNo() As Integer
        Dim dt As New DataTable
        Try
            Dim SQLString As String
            ' Returns one more than the highest BudgetGroupId, rows marked deleted included; an
            ' empty table gives 0 + 1 = 1, and a highest id of 7 gives 8.
            SQLString = "Select " & GetIsNullForSQL() & "(Max(BudgetGroupId),0) As AutoNo From BudgetGroupMaster"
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
