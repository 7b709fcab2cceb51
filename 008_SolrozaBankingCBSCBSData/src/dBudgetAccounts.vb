' Data access for BudgetAccounts, which links account numbers to budgets by BudgetId, together
' with the expense queries that read and update BudgetDetails. Account links are listed per budget
' or per budget group and saved through UpdateDataTable. They are removed per budget with a hard
' delete, not the Status 9 mark the budget master tables use. GetAccountList offers accounts still
' free to attach. BudgetAcActualExpense reports spending against the approved figure, and
' UpdateBudgetAcActualExpense folds qualifying daily transactions into the stored expense; both
' build either Oracle or SQL Server SQL, depending on DBType.
Imports Solroza.Banking.CBS.Enums

Public Class dBudgetAccounts
    Inherits DataCommon

    Private Const TableName As String = "BudgetAccounts"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBudgetAccounts"

    ''' <summary>
    ''' No column is filled in before the save, so new rows are written with exactly the values the
    ''' caller set.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return MyBase.UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal pAuto As Integer) As DataTable
        Try
            Dim sSql As String
            Dim sFilter As String
            ' A pAuto of 0 leaves the filter empty and returns the links of every budget whose
            ' Status is not 9, with null counted as 0.
            If pAuto <> 0 Then sFilter = " and BudgetId = " & pAuto
            sSql = "Select * From BudgetAccounts" & _
                   " where " & GetIsNullForSQL() & "(Status,0) <> 9  " & _
                    sFilter
            Return MyBase.OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function DeleteBudgetAccounts(ByVal iAuto As Integer)
        Try
            Dim sSql As String
            ' Removes every account row of the budget outright, so nothing of it remains for a
            ' later GetList, not even a row marked deleted.
            sSql = " Delete From BudgetAccounts Where BudgetId = " & iAuto
            Return MyBase.ExecuteQuery(sSql, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteBudgetAccounts", gModuleName, True)
        End Try
    End Function

    Public Function GetAccountList(ByVal BalanceSheetType As Short, ByVal BudgetId As Long, Optional ByVal chkBalance As Boolean = False) As DataTable
        Dim sSql As String
        Try
            ' Lists glpl accounts of the given balance sheet type with their name from Accounts;
            ' the left join keeps accounts that have no Accounts row, giving them a null name.
            ' Accounts already linked to a different budget with Status 0 or null are excluded,
            ' while those linked to BudgetId itself stay, so a budget being edited still sees its
            ' own accounts.
            sSql = "select g.acno,a.name from glpl g left outer join Accounts a on g.acno=a.acno where g.balancesheettype= " & BalanceSheetType & " and g.acno not in(select acno from budgetaccounts where budgetid<>" & BudgetId & " and " & GetIsNullForSQL() & "(status,0)=0)"
            If chkBalance Then
                ' With chkBalance set, only accounts whose clearbalance is non-zero remain, a null
                ' balance counting as 0.
                sSql &= " and " & GetIsNullForSQL() & "(g.clearbalance,0) <> 0 "
            End If
            Return MyBase.OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountList", gModuleName, True)
        End Try
    End Function
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            ' pAuto and any passed sQuery are replaced: 1<>1 matches no row, so the result is an
            ' empty table with the BudgetAccounts columns, to which rows can be added and saved
            ' through InsertUpdateRecord.
            sQuery = dbHelper.GetSelectQuery(TableName) & " where 1<>1"
            Return MyBase.OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetListForGroup(ByVal BudgetGroupId As Integer) As DataTable
        Try
            Dim sSql As String
            Dim sFilter As String
            ' A group of 0 means no filter; ordering by BudgetId keeps the rows of one budget
            ' together.
            If BudgetGroupId <> 0 Then sFilter = " and BudgetGroupId = " & BudgetGroupId

            sSql = "Select * From BudgetAccounts" & _
                   " where " & GetIsNullForSQL() & "(Status,0) <> 9" & _
                   sFilter & _
                   " Order By BudgetId "
            Return MyBase.OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForGroup", gModuleName, True)
        End Try
    End Function

    Public Function IsValidBudgetAccount(ByVal acNo As Long) As Boolean
        Dim iCount As Short = 0
        Try
            ' Counts link rows for the account whatever their Status, so a row marked 9 still
            ' makes the account valid; any count of one or more returns True.
            iCount = ExecuteScalar("select count(acno) from budgetaccounts where acno=" & acNo, True)
            If iCount > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidBudgetAccount", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Result is the CurrYrActualExpense stored in BudgetDetails for this branch and the budget
    ''' holding acNo, plus the authorised, Status 0, crdr above 3 dailytransactions amounts posted
    ''' to any account of that same budget; a stored 5000 plus postings of 1200 returns 6200. The
    ''' approved budget for the same branch and year goes back through currYrApporvedBudget. For any
    ''' other DBType both queries are skipped, 0 is returned and the ByRef value is left as it was.
    ''' </summary>
    Public Function BudgetAcActualExpense(ByVal acNo As Long, ByVal branchCode As Integer, ByRef currYrApporvedBudget As Decimal) As Decimal
        Dim curBudgetAc As Decimal
        Dim strSql As New Text.StringBuilder()
        Try
            Select Case DBType
                Case DataBaseTypeEnum.oracle
                    ' Each half is wrapped in nvl so that a missing BudgetDetails row or no
                    ' matching transactions adds 0 instead of making the sum null; the budget year
                    ' is the four-digit year of yearenddate in bankparameters, and from dual lets
                    ' Oracle select a bare expression.
                    strSql.Append(" select nvl((select nvl(CurrYrActualExpense,0) from BudgetDetails ")
                    strSql.Append(" where branchcode=" & branchCode & " and budgetyear=(select to_char(yearenddate,'yyyy') from bankparameters) ")
                    strSql.Append(" and budgetid in (select budgetid from BudgetAccounts where acno=" & acNo & ")),0) ")
                    strSql.Append(" + ")
                    strSql.Append(" nvl((select nvl(sum(amount),0) from dailytransactions d where acno in (select acno from budgetaccounts where budgetid in (select budgetid from budgetaccounts where acno=" & acNo & ")) and d.Authorised=1 AND nvl(d.Status,0)=0 and crdr > 3),0) ")
                    strSql.Append(" from dual ")
                    curBudgetAc = ExecuteScalar(strSql.ToString, True)

                    ' Empties the builder so the approved-budget query starts clean.
                    strSql.Length = 0
                    strSql.Append(" select nvl(CurrYearApprovedBudget,0) from BudgetDetails ")
                    strSql.Append(" where branchcode=" & branchCode & " and budgetyear=(select to_char(yearenddate,'yyyy') from bankparameters) ")
                    strSql.Append(" and budgetid in (select budgetid from BudgetAccounts where acno=" & acNo & ") ")
                    currYrApporvedBudget = ExecuteScalar(strSql.ToString, True)

                Case DataBaseTypeEnum.SQLSERVER
                    ' Same two-part sum as the Oracle branch, with isnull and year() in place of
                    ' nvl and to_char.
                    strSql.Append(" select isnull((select isnull(CurrYrActualExpense,0) from BudgetDetails  ")
                    strSql.Append(" where branchcode=" & branchCode & " and budgetyear=(select year(yearenddate) from bankparameters)  ")
                    strSql.Append(" and budgetid in (select budgetid from BudgetAccounts where acno=" & acNo & ")),0) ")
                    strSql.Append(" + ")
                    strSql.Append(" isnull((select isnull(sum(amount),0) from dailytransactions d where acno in (select acno from budgetaccounts where budgetid in (select budgetid from budgetaccounts where acno=" & acNo & ")) and d.Authorised=1 AND isnull(d.Status,0)=0 and crdr > 3),0) ")
                    curBudgetAc = ExecuteScalar(strSql.ToString, True)
                    'current year actual expense amount

                    strSql.Length = 0
                    strSql.Append(" select isnull(CurrYearApprovedBudget,0) from BudgetDetails  ")
                    strSql.Append(" where branchcode=" & branchCode & " and budgetyear=(select year(yearenddate) from bankparameters)  ")
                    strSql.Append(" and budgetid in (select budgetid from BudgetAccounts where acno=" & acNo & ") ")
                    strSql.Append("  ")
                    currYrApporvedBudget = ExecuteScalar(strSql.ToString, True)
            End Select
            Return curBudgetAc
        Catch ex As Exception
            Throw LANVOVEXError(ex, "BudgetAcActualExpense", gModuleName, True)
        Finally
            strSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' For each BudgetDetails row of the current budget year, adds the sum of authorised, Status 0,
    ''' crdr above 3 dailytransactions amounts posted in that row's branch to accounts linked to its
    ''' budget. The sum is added onto the stored value rather than replacing it, so running this
    ''' twice over the same dailytransactions rows counts them twice.
    ''' </summary>
    Public Function UpdateBudgetAcActualExpense() As Boolean
        Dim strSql As New Text.StringBuilder()
        Try
            Select Case DBType
                Case DataBaseTypeEnum.oracle
                    strSql.Append(" update BudgetDetails set CurrYrActualExpense=CurrYrActualExpense+ ")
                    strSql.Append(" (select sum(amount) from dailytransactions d , budgetaccounts b,BudgetDetails bd ")
                    strSql.Append(" where d.acno = b.acno and b.budgetid=bd.budgetid and d.branchcode = bd.branchcode ")
                    strSql.Append(" and bd.budgetyear=(select to_char(yearenddate,'yyyy') from bankparameters) ")
                    strSql.Append(" and b.budgetid=BudgetDetails.budgetid and d.branchcode=BudgetDetails.branchcode ")
                    strSql.Append(" and d.Authorised=1 AND nvl(d.Status,0)=0 and crdr > 3 ")
                    strSql.Append(" group by b.budgetid,d.branchcode) ")
                    strSql.Append(" where budgetyear=(select to_char(yearenddate,'yyyy') from bankparameters) ")
                    ' The tuple IN restricts the update to budget and branch pairs that have
                    ' qualifying transactions, so the correlated sum above is never null for an
                    ' updated row.
                    strSql.Append(" and (budgetid,branchcode) in (select b.budgetid,d.branchcode ")
                    strSql.Append(" from dailytransactions d , budgetaccounts b,BudgetDetails bd ")
                    strSql.Append(" where d.acno = b.acno and b.budgetid=bd.budgetid and d.branchcode = bd.branchcode ")
                    strSql.Append(" and d.Authorised=1 AND nvl(d.Status,0)=0 and crdr > 3 ")
                    strSql.Append(" group by b.budgetid,d.branchcode) ")

                Case DataBaseTypeEnum.SQLSERVER
                    ' Derived table a holds one summed amount per budget and branch, joined back
                    ' to BudgetDetails on both keys and the current budget year.
                    strSql.Append(" update BudgetDetails set CurrYrActualExpense=CurrYrActualExpense+a.amount ")
                    strSql.Append(" from (select b.budgetid,sum(amount) amount,d.branchcode ")
                    strSql.Append(" from dailytransactions d , budgetaccounts b,BudgetDetails bd ")
                    strSql.Append(" where d.acno = b.acno and b.budgetid=bd.budgetid and d.branchcode = bd.branchcode ")
                    'update from daily transaction amount
                    strSql.Append(" and d.Authorised=1 AND isnull(d.Status,0)=0 and crdr > 3 ")
                    strSql.Append(" and bd.budgetyear=(select year(yearenddate) from bankparameters) ")
                    strSql.Append(" group by b.budgetid,d.branchcode) a ")
                    strSql.Append(" where a.budgetid =BudgetDetails.budgetid and a.branchcode = BudgetDetails.branchcode ")
                    strSql.Append(" and BudgetDetails.budgetyear=(select year(yearenddate) from bankparameters) ")
            End Select
            Return ExecuteQuery(strSql.ToString, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBudgetAcActualExpense", gModuleName, True)
        Finally
            strSql = Nothing
        End Try
    End Function

End Class
