' Reads and saves branch budget proposal rows in the BudgetDetails table and builds the SQL for
' the budget reports. Most methods build a SQL string, hand it to OpenDataTable, ExecuteScalar or
' UpdateDataTable, and throw whatever LANVOVEXError returns when something fails. The report
' queries share one approach. They sum authorised, non-cancelled amounts from the daily and
' monthly transaction sources for a budget's accounts, split each sum into credit (crdr below 4)
' and debit (crdr above 3), and then net the two. The sign of that net depends on the balance
' sheet type of the budget group. GetUtilizedAmount uses GetDoubleValue to turn scalar results
' into numbers, and GetPraposalData uses GetInListForSQL to rebuild caller-supplied lists before
' putting them into an IN clause.
Imports System.Text
Imports VB = Microsoft.VisualBasic

''' <summary>
''' Data-access class for budget proposals; it builds its SQL with helpers declared outside this
''' class, such as OpenDataTable, ExecuteScalar, UpdateDataTable, GetIsNullForSQL,
''' GetDateStringForSQL, GetNextSequenceValue, DBType and dbHelper, so the SQL dialect depends on
''' those helpers rather than on this code.
''' </summary>
Public Class dBudgetPraposal
    Inherits DataCommon

#Region "Branch Budget Propasal "

    ''' <summary>
    ''' Table that the single-table methods read and update; it is also passed to OpenDataTable as
    ''' the name of the returned DataTable.
    ''' </summary>
    Private Const TableName As String = "BudgetDetails"
    ''' <summary>
    ''' Module name passed to LANVOVEXError with each wrapped exception, so errors from this class
    ''' can be traced back to it.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBudgetPraposal"

    ''' <summary>
    ''' Returns the detail rows for one budget, year and branch; when the caller passes a non-blank
    ''' sQuery, that query runs unchanged and all three keys are ignored.
    ''' </summary>
    Public Function GetRecord(ByVal BudgetYear As Integer, ByVal BranchCode As Integer, ByVal BudgetId As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            ' Trim is called on sQuery, so callers must pass a string or leave the default, never
            ' Nothing; a blank or whitespace-only value falls back to the built query.
            If sQuery.Trim = "" Then
                ' The null-replacement function from GetIsNullForSQL makes a null Status count as
                ' 0, so rows with a null status are kept and only rows with Status 9 are left out.
                sQuery = dbHelper.GetSelectQuery(TableName) & " where BudgetID = " & BudgetId & " and Budgetyear=" & BudgetYear & " and BranchCode=" & BranchCode & " and " & GetIsNullForSQL() & "(Status,0) <> 9 "
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            ' Every public method follows this pattern: the original exception goes to
            ' LANVOVEXError together with a method name and module name, and the result is thrown,
            ' so callers see that wrapped error rather than the raw one.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Like GetRecord but across every branch, and with no Status filter, so rows with Status 9 are
    ''' returned too; a non-blank sQuery again replaces the built query.
    ''' </summary>
    Public Function GetRecordForBudget(ByVal BudgetYear As Integer, ByVal BudgetId As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where BudgetID = " & BudgetId & " and Budgetyear=" & BudgetYear
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForBudget", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Saves added and changed rows of dt in one call; dt is passed ByRef, and key values may be
    ''' written into its rows before the save.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Only on Oracle does this method fill BudgetDetailId itself; on other database types
            ' the table is saved without a key being set here.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                For Each r As DataRow In dt.Rows
                    ' The comparison is read as (RowState = Added) = True, so only newly added
                    ' rows take a sequence value; rows that are modified or unchanged keep their
                    ' existing key.
                    If r.RowState = DataRowState.Added = True Then
                        ' Each new row takes its own value from SEQ_BudgetDetails, one call per
                        ' row, so three added rows use three consecutive sequence fetches before
                        ' anything is written.
                        r("BudgetDetailId") = GetNextSequenceValue("SEQ_BudgetDetails")
                    End If
                Next
            End If
            ' The key assignment above has to happen before this call, because the rows reach the
            ' database here; the Boolean that comes back is passed on to the caller unchanged.
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists the detail rows that are not deleted, ordered by BudgetId, either for one branch or
    ''' for every branch.
    ''' </summary>
    Public Function GetListForBranch(ByVal Branchcode As Integer) As DataTable
        Try
            Dim sCondition As String = ""
            ' Zero acts as the "all branches" value: with 0 no BranchCode filter is added, and any
            ' other value, negative ones included, restricts the rows to that code.
            If Branchcode <> 0 Then
                sCondition = " and BranchCode = " & Branchcode
            End If
            Dim sSQL As String = "Select * From BudgetDetails where " & GetIsNullForSQL() & "(Status,0) <> 9" & sCondition & " Order By BudgetId "
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Works out the next BudgetDetailId as the current maximum plus one, for databases where the
    ''' key is not taken from a sequence.
    ''' </summary>
    Public Function GetNextAutoNo() As Integer
        Dim dtTable As New DataTable
        Try
            ' An aggregate with no GROUP BY always returns exactly one row, so Rows(0) exists even
            ' when the table is empty, and the null-replacement turns an empty table's null
            ' maximum into 0.
            Dim sqlStr As String = "Select " & GetIsNullForSQL() & "(Max(BudgetDetailId),0)  AutoNo From BudgetDetails"
            dtTable = OpenDataTable(sqlStr, TableName, True)
            ' If the null-replacement did not apply and the maximum came back null, the first
            ' number handed out is 1.
            If dtTable.Rows(0).IsNull(0) = True Then Return 1
            ' A maximum of 41 returns 42, and an empty table (maximum 0) returns 1. Two callers
            ' that both run this before either inserts will get the same number.
            Return dtTable.Rows(0)("AutoNo") + 1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAutoNo", "DataCommon", True)
        Finally
            dtTable = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the proposal report rows for one budget year, joined to account, budget group,
    ''' branch and budget names, with optional filters on main group codes and branch codes.
    ''' </summary>
    Public Function GetPraposalData(ByVal BudgetYear As Long, ByVal BudgetGroups As String, ByVal Branchs As String) As DataTable
        Try
            ' plusminus chooses the column that increasedecrease goes into: 0 places it in
            ' Increase and 1 in Decrease, and the other column gets 0. Any other plusminus value
            ' puts 0 in both. The left joins to budgetaccounts give one output row per linked
            ' account, so a budget with two accounts appears twice.
            Dim sSQL As String = "select ba.acno,bg.budgetGroupname,br.Name  branchname,bm.budgetname,bd.prevyearbudget,bd.CurrYearApprovedBudget,bd.curryearutilizedbudgetmonth,bd.curryearutilizedbudget, bd.curryearremainingmonths,bd.curryearremainingmonthsbudget,Bd.Curryearactualbudget,case when Bd.plusminus=0 then Bd.increasedecrease else 0 End  Increase, case when bd.plusminus=1 then bd.increasedecrease else 0 End  Decrease,bd.nextyearestimatedbudget from budgetdetails bd left outer join budgetmaster bm on bd.budgetid=bm.budgetid left outer join branchmaster br on bd.branchcode=br.code left outer join budgetgroupmaster bg on bm.budgetgroupid=bg.budgetgroupid left outer join budgetaccounts ba on bd.budgetid=ba.budgetid where bd.budgetyear=" & BudgetYear
            ' An empty string skips the filter. A non-empty list is rebuilt by GetInListForSQL,
            ' which throws ArgumentException on a malformed element, and that exception then
            ' reaches the Catch and is wrapped.
            If BudgetGroups <> "" Then
                sSQL = sSQL & " and bg.budgetmaingrpcode in(" & GetInListForSQL(BudgetGroups) & ")"
            End If
            If Branchs <> "" Then
                sSQL = sSQL & " and br.code in(" & GetInListForSQL(Branchs) & ")"
            End If

            Return OpenDataTable(sSQL.ToString, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPraposalData", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds a comma-separated list item by item, either as a quoted text value or as a whole
    ''' number, and returns the canonical comma-joined form. For example "3, 7" becomes "3,7", and
    ''' "'A', 5" becomes "'A',5".
    ''' </summary>
    Private Function GetInListForSQL(ByVal sList As String) As String
        Dim sb As New StringBuilder
        Dim i As Integer = 0
        Do While i < sList.Length
            ' Leading spaces before each element are skipped, so spacing around separators does
            ' not change the result.
            Do While i < sList.Length AndAlso Char.IsWhiteSpace(sList(i))
                i += 1
            Loop
            ' The separator is written before every element except the first, which gives n-1
            ' commas for n elements without any trailing comma.
            If sb.Length > 0 Then sb.Append(",")
            ' An element that starts with a single quote is read as text up to its closing quote;
            ' anything else is read as an integer up to the next comma.
            If i < sList.Length AndAlso sList(i) = "'"c Then
                Dim sValue As New StringBuilder
                Dim bClosed As Boolean = False
                i += 1
                Do While i < sList.Length
                    If sList(i) = "'"c Then
                        ' A doubled quote inside quoted text stands for one literal quote: 'A''B'
                        ' is read as the value A'B, and i moves past both quote characters.
                        If i + 1 < sList.Length AndAlso sList(i + 1) = "'"c Then
                            sValue.Append("'"c)
                            i += 2
                        Else
                            i += 1
                            ' A single quote not followed by another quote ends the value; bClosed
                            ' records that the closing quote was found before the input ran out.
                            bClosed = True
                            Exit Do
                        End If
                    Else
                        sValue.Append(sList(i))
                        i += 1
                    End If
                Loop
                ' Input such as "'AB" that ends without a closing quote is rejected, not passed
                ' through.
                If Not bClosed Then Throw New ArgumentException("Invalid list value.")
                ' The value is quoted again with every embedded quote doubled, so A'B is written
                ' as 'A''B', the same form it was read from.
                sb.Append("'").Append(sValue.ToString.Replace("'", "''")).Append("'")
                Do While i < sList.Length AndAlso Char.IsWhiteSpace(sList(i))
                    i += 1
                Loop
                ' After the closing quote only spaces and then a comma or the end of input may
                ' follow. For example "'A'x" throws, and "'A' , 3" is accepted.
                If i < sList.Length AndAlso sList(i) <> ","c Then Throw New ArgumentException("Invalid list value.")
                ' This steps past the comma. At the end of input it simply pushes i past the
                ' length, and the outer loop then stops.
                i += 1
            Else
                ' An unquoted element runs to the next comma, or to the end of the string when
                ' there is no comma after it.
                Dim iEnd As Integer = sList.IndexOf(","c, i)
                If iEnd < 0 Then iEnd = sList.Length
                Dim lValue As Long
                ' The element must parse as a Long once trimmed, so "7 " is accepted but "7a"
                ' throws. An empty or whitespace-only element throws too: ",," and "3, " both
                ' fail. A bare trailing comma such as "3," ends the loop and is accepted.
                If Not Long.TryParse(sList.Substring(i, iEnd - i).Trim, lValue) Then Throw New ArgumentException("Invalid list value.")
                ' The number is written back in invariant form, so input "+007" becomes 7 whatever
                ' the thread culture is.
                sb.Append(lValue.ToString(System.Globalization.CultureInfo.InvariantCulture))
                ' i jumps to just past the comma, or past the end of the string for the last
                ' element, which ends the outer loop.
                i = iEnd + 1
            End If
        Loop
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Returns branch name, budget name and the Increase/Decrease split for one budget year, with
    ''' no group or branch filters; plusminus is split the same way as in GetPraposalData.
    ''' </summary>
    Public Function GetPraposalIncreaseDecreaseData(ByVal BudgetYear As Long) As DataTable
        Try
            Dim sSQL As String = " select br.Name  branchname,bm.budgetname,case when Bd.plusminus=0 then Bd.increasedecrease else 0 End  Increase, case when bd.plusminus=1 then bd.increasedecrease else 0 End  Decrease from budgetdetails bd left outer join budgetmaster bm on bd.budgetid=bm.budgetid left outer join branchmaster br on bd.branchcode=br.code  where bd.budgetyear=" & BudgetYear
            Return OpenDataTable(sSQL.ToString, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPraposalIncreaseDecreaseData", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns how much of a budget has been used: the net of its linked accounts' authorised,
    ''' active transactions over an optional date range and branch. The sign of the result follows
    ''' the balance sheet type of the budget's group.
    ''' </summary>
    Public Function GetUtilizedAmount(ByVal BudgetId As Long, Optional ByVal BranchCode As Integer = 0, Optional ByVal dtFromDate As Date = #12:00:00 AM#, Optional ByVal dtTODate As Date = #12:00:00 AM#) As Double
        Dim dt As DataTable = Nothing
        Dim sDrCondition, sCrCondition, sCondition As String
        Dim bs As Enums.EnumClass.BalanceSheetEnum
        Dim sqlstr, sSql As String
        Dim Credit, Debit As Double
        Try
            ' The balance sheet type comes from the group of the given budget, with a null type
            ' read as 0; it later decides which of debit and credit is subtracted from the other.
            bs = CType(ExecuteScalar("Select " & GetIsNullForSQL() & "(Balancesheettype,0) from budgetgroupmaster where budgetgroupid in(select budgetgroupid from budgetmaster where budgetid=" & BudgetId & ")", True), Enums.EnumClass.BalanceSheetEnum)
            ' Only transactions with Authorised=1 and a Status that is 0 or null are counted.
            sCondition = " Authorised=1 AND " & GetIsNullForSQL() & "(Status,0)=0 "
            ' The default date literal means "no bound", so each date limit is added only when the
            ' caller passes a real date; either bound can be left out separately.
            If IsNothing(dtFromDate) = False AndAlso IsDate(dtFromDate) = True AndAlso dtFromDate <> #12:00:00 AM# Then
                sCondition &= " and Trndate >= '" & GetDateStringForSQL(dtFromDate, False) & "'"
            End If
            If IsNothing(dtTODate) = False AndAlso IsDate(dtTODate) = True AndAlso dtTODate <> #12:00:00 AM# Then
                sCondition &= " and Trndate <= '" & GetDateStringForSQL(dtTODate, False) & "'"
            End If
            ' 9999 is the "all branches" value here. Every other value filters on that code,
            ' including the default 0, so leaving BranchCode out filters to branch 0.
            If BranchCode <> 9999 Then
                sCondition &= " and Branchcode=" & BranchCode
            End If
            ' One base condition gives two variants: crdr below 4 is summed as credit and crdr
            ' above 3 as debit, so a given crdr value falls on one side only.
            sCrCondition = sCondition & " and crdr < 4 "
            sDrCondition = sCondition & " and crdr > 3 "

            sCondition = sCrCondition
            ' The daily and monthly transaction tables are each summed separately for the budget's
            ' accounts, and the union is summed again, so a budget spread across both sources
            ' gives one total.
            sqlstr = sSql & " select sum(" & GetIsNullForSQL() & "(amount,0)) from (SELECT sum(" & GetIsNullForSQL() & "(amount,0))  Amount FROM DailyTransactions WHERE acno in(Select Acno from BudgetAccounts where Budgetid=" & BudgetId & ") and " & sCondition
            sqlstr &= " union all  SELECT sum(" & GetIsNullForSQL() & "(amount,0))  Amount FROM  MonthlyTransactions WHERE acno in(Select acno from BudgetAccounts where budgetId=" & BudgetId & ") and " & sCondition & " ) a  "
            ' When no transaction matches, the inner sums are null and GetDoubleValue reads the
            ' scalar as 0, so an unused budget gives credit 0 instead of an error.
            Credit = GetDoubleValue(ExecuteScalar(sqlstr, True))

            sCondition = sDrCondition
            ' This is the same union query as the credit one, now using the debit condition; both
            ' queries must keep the same account and date filters so the two totals can be
            ' compared.
            sqlstr = sSql & " select sum(" & GetIsNullForSQL() & "(amount,0)) from  (SELECT sum(" & GetIsNullForSQL() & "(amount,0))  Amount FROM DailyTransactions WHERE acno in(Select Acno from BudgetAccounts where Budgetid=" & BudgetId & ") and " & sCondition
            sqlstr &= " union all  SELECT sum(" & GetIsNullForSQL() & "(amount,0))  Amount FROM  MonthlyTransactions WHERE acno in(Select acno from BudgetAccounts where budgetId=" & BudgetId & ") and " & sCondition & " ) a  "
            Debit = GetDoubleValue(ExecuteScalar(sqlstr, True))

            ' With debits of 1500 and credits of 400, an Asset or Expenditure budget returns 1100
            ' and a Liability or Income budget returns -1100. For any other type no Return runs
            ' and the function yields 0.
            Select Case bs
                Case Enums.EnumClass.BalanceSheetEnum.Asset, Enums.EnumClass.BalanceSheetEnum.Expenditure
                    Return Debit - Credit
                Case Enums.EnumClass.BalanceSheetEnum.Liability, Enums.EnumClass.BalanceSheetEnum.Income
                    Return Credit - Debit
            End Select
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUtilizedAmount", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Turns a scalar database result into a Double and returns 0 when the value cannot be read as
    ''' a number.
    ''' </summary>
    Public Function GetDoubleValue(ByVal s As Object) As Double
        Try
            ' Nothing returns 0 before ToString is called, so a missing scalar result never throws
            ' here.
            If s Is Nothing Then Return 0
            ' A DBNull value gives an empty string from ToString, so a null SUM also returns 0.
            If s.ToString.Trim = "" Then Return 0

            Dim dOut As Double
            ' The result of TryParse is ignored; when parsing fails dOut keeps its default of 0.
            ' For example "12.5" returns 12.5 and "abc" returns 0.
            Double.TryParse(s, dOut)
            Return dOut
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDoubleValue", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns a code and name pair for each detail row of the budget that is not deleted, so a
    ''' branch with rows in several years appears once for each row. The left join leaves code and
    ''' name null for a branch code that is missing from branchmaster.
    ''' </summary>
    Public Function GetBranchListForBudget(ByVal BudgetId As Integer) As DataTable
        Try
            Dim sSQL As String = "select B.code,b.Name from BudgetDetails d left outer join branchmaster b on d.branchcode=b.code where " & GetIsNullForSQL() & "(d.status,0) <> 9 and d.budgetid=" & BudgetId
            Return OpenDataTable(sSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchListForBudget", gModuleName, True)

        End Try
    End Function

    ''' <summary>
    ''' Builds the budget view report for one budget year: each budget and branch gets actual
    ''' transaction amounts split into halves, quarters or months from YearStartDate, the matching
    ''' appropriation figures, and zone and group names. The layout depends on AppropriationType.
    ''' </summary>
    Public Function GetBudgetViewData(ByVal BudgetYear As Long, ByVal YearStartDate As DateTime, Optional ByVal BranchCode As Long = 0, Optional ByVal BudgetGroup As Long = 0, Optional ByVal AppropriationType As String = "A") As DataTable
        Try
            Dim sSQL As New StringBuilder

            Dim dtMonth1Start, dtMonth1End, dtMonth2Start, dtMonth2End, dtMonth3Start, dtMonth3End, dtMonth4Start, dtMonth4End, dtMonth5Start, dtMonth5End, dtMonth6Start, dtMonth6End As Date
            Dim dtMonth7Start, dtMonth7End, dtMonth8Start, dtMonth8End, dtMonth9Start, dtMonth9End, dtMonth10Start, dtMonth10End, dtMonth11Start, dtMonth11End, dtMonth12Start, dtMonth12End As Date

            ' The twelve windows are consecutive months from YearStartDate, each ending the day
            ' before the next one starts. A start on the 1st of a 30-day month gives window 1 as
            ' days 1 to 30. A start on the 31st is clamped by AddMonths, so when the next month
            ' has 30 days, window 1 ends on the 29th of that month.
            dtMonth1Start = YearStartDate
            dtMonth1End = YearStartDate.AddMonths(1).AddDays(-1)

            dtMonth2Start = YearStartDate.AddMonths(1)
            dtMonth2End = YearStartDate.AddMonths(2).AddDays(-1)

            dtMonth3Start = YearStartDate.AddMonths(2)
            dtMonth3End = YearStartDate.AddMonths(3).AddDays(-1)

            dtMonth4Start = YearStartDate.AddMonths(3)
            dtMonth4End = YearStartDate.AddMonths(4).AddDays(-1)

            dtMonth5Start = YearStartDate.AddMonths(4)
            dtMonth5End = YearStartDate.AddMonths(5).AddDays(-1)

            dtMonth6Start = YearStartDate.AddMonths(5)
            dtMonth6End = YearStartDate.AddMonths(6).AddDays(-1)

            dtMonth7Start = YearStartDate.AddMonths(6)
            dtMonth7End = YearStartDate.AddMonths(7).AddDays(-1)

            dtMonth8Start = YearStartDate.AddMonths(7)
            dtMonth8End = YearStartDate.AddMonths(8).AddDays(-1)

            dtMonth9Start = YearStartDate.AddMonths(8)
            dtMonth9End = YearStartDate.AddMonths(9).AddDays(-1)

            dtMonth10Start = YearStartDate.AddMonths(9)
            dtMonth10End = YearStartDate.AddMonths(10).AddDays(-1)

            dtMonth11Start = YearStartDate.AddMonths(10)
            dtMonth11End = YearStartDate.AddMonths(11).AddDays(-1)

            dtMonth12Start = YearStartDate.AddMonths(11)
            dtMonth12End = YearStartDate.AddMonths(12).AddDays(-1)
            ' The outermost select turns each period's credit and debit into one net amount.
            ' Balance sheet types 1 and 3 take credit minus debit, and every other type takes
            ' debit minus credit. Each generated column ends with a comma because the fixed column
            ' list follows.
            sSQL.Append("select ")
            ' "H" adds two half-year columns, "Q" adds four quarter columns and "M" adds twelve
            ' month columns. "A", or any value not listed, adds none, so the report then carries
            ' only the budget, group, branch and zone columns.
            Select Case AppropriationType
                Case "A"
                Case "H"
                    sSQL.Append("case when balancesheettype in(1,3) then Firstcreditamount-Firstdebitamount else Firstdebitamount - Firstcreditamount end  FirstAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Secondcreditamount-Seconddebitamount else Seconddebitamount - Secondcreditamount end  SecondAmount,")
                Case "Q"
                    sSQL.Append("case when balancesheettype in(1,3) then Firstcreditamount-Firstdebitamount else Firstdebitamount - Firstcreditamount end  FirstAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Secondcreditamount-Seconddebitamount else Seconddebitamount - Secondcreditamount end  SecondAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Thirdcreditamount-Thirddebitamount else Thirddebitamount - Thirdcreditamount end  ThirdAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Forthcreditamount-Forthdebitamount else Forthdebitamount - Forthcreditamount end  ForthAmount,")
                Case "M"
                    sSQL.Append("case when balancesheettype in(1,3) then Firstcreditamount-Firstdebitamount else Firstdebitamount - Firstcreditamount end  FirstAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Secondcreditamount-Seconddebitamount else Seconddebitamount - Secondcreditamount end  SecondAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Thirdcreditamount-Thirddebitamount else Thirddebitamount - Thirdcreditamount end  ThirdAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Forthcreditamount-Forthdebitamount else Forthdebitamount - Forthcreditamount end  ForthAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Fifthcreditamount-Fifthdebitamount else Fifthdebitamount - Fifthcreditamount end  FifthAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Sixthcreditamount-Sixthdebitamount else Sixthdebitamount - Sixthcreditamount end  SixthAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Seventhcreditamount-Seventhdebitamount else Seventhdebitamount - Seventhcreditamount end  SeventhAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Eighthcreditamount-Eighthdebitamount else Eighthdebitamount - Eighthcreditamount end  EighthAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Ninthcreditamount-Ninthdebitamount else Ninthdebitamount - Ninthcreditamount end  NinthAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Tenthcreditamount-Tenthdebitamount else Tenthdebitamount - Tenthcreditamount end  TenthAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Eleventhcreditamount-Eleventhdebitamount else Eleventhdebitamount - Eleventhcreditamount end   EleventhAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Twelfthcreditamount-Twelfthdebitamount else Twelfthdebitamount - Twelfthcreditamount end  TwelfthAmount,")

            End Select

            ' These fixed columns come after the optional period columns at every level. Zone and
            ' zonecode are null-replaced with 0 because a branch whose city, region or zone cannot
            ' be resolved leaves them null.
            sSQL.Append("budgetid,budgetgroupid,balancesheettype,budgetname,budgetgroupname,branchcode," & GetIsNullForSQL() & "(zone,0)  as zone," & GetIsNullForSQL() & "(zonecode,0) as zonecode,branchname")
            Select Case AppropriationType
                Case "A"
                Case "H"
                    sSQL.Append(",FirstHalf,SecondHalf")
                Case "Q"
                    sSQL.Append(",Firstquarter,secondquarter,thirdquarter,fourthquarter")
                Case "M"
                    sSQL.Append(",FirstMonth,SecondMonth,ThirdMonth,ForthMonth,FifthMonth,SixthMonth,SeventhMonth,EighthMonth,NinthMonth,TenthMonth,EleventhMonth,TwelfthMonth")
            End Select
            ' The period appropriation figures from budgetAppropriation are taken through the same
            ' AppropriationType switch, so the planned amounts line up with the actual amounts of
            ' the same period.
            sSQL.Append(" From ( select x.*,")
            Select Case AppropriationType
                Case "A"
                Case "H"
                    sSQL.Append("ba.FirstHalf,ba.SecondHalf,")
                Case "Q"
                    sSQL.Append("ba.Firstquarter,ba.secondquarter,ba.thirdquarter,ba.fourthquarter,")
                Case "M"
                    sSQL.Append("ba.FirstMonth,ba.SecondMonth,ba.ThirdMonth,ba.ForthMonth,ba.FifthMonth,ba.SixthMonth,ba.SeventhMonth,ba.EighthMonth,ba.NinthMonth,ba.TenthMonth,ba.EleventhMonth,ba.TwelfthMonth,")
            End Select
            ' The report is driven from budgetgroupmaster through budgetmaster, budgetdetails and
            ' budgetAppropriation, so its rows follow the detail rows. The final WHERE on
            ' d.budgetyear keeps only details of the requested year.
            sSQL.Append(" m.budgetgroupid,m.BalanceSheetType,b.budgetName,m.budgetgroupname from  budgetgroupmaster m ")
            sSQL.Append(" left outer join budgetmaster b on b.budgetgroupid=m.budgetgroupid  ")
            sSQL.Append(" left outer join budgetdetails d on d.budgetid=b.budgetid  ")
            sSQL.Append(" left outer join budgetAppropriation ba on d.budgetdetailid=ba.budgetdetailid ")
            ' This aggregate level adds up, per budget, branch and zone, the per-date credit and
            ' debit amounts produced by the level below.
            sSQL.Append(" left outer join ( select ")
            Select Case AppropriationType
                Case "A"
                Case "H"
                    sSQL.Append("Sum(FirstCreditAmount)  FirstCreditAmount,sum(FirstDebitAmount)  FirstDebitAmount,")
                    sSQL.Append("Sum(SecondCreditAmount)  SecondCreditAmount,sum(SecondDebitAmount)  SecondDebitAmount,")
                Case "Q"
                    sSQL.Append("Sum(FirstCreditAmount)  FirstCreditAmount,sum(FirstDebitAmount)  FirstDebitAmount,")
                    sSQL.Append("Sum(SecondCreditAmount)  SecondCreditAmount,sum(SecondDebitAmount)  SecondDebitAmount,")
                    sSQL.Append("Sum(ThirdCreditAmount)  ThirdCreditAmount,sum(ThirdDebitAmount)  ThirdDebitAmount,")
                    sSQL.Append("Sum(ForthCreditAmount)  ForthCreditAmount,sum(ForthDebitAmount)  ForthDebitAmount,")
                Case "M"
                    sSQL.Append("Sum(FirstCreditAmount)  FirstCreditAmount,sum(FirstDebitAmount)  FirstDebitAmount,")
                    sSQL.Append("Sum(SecondCreditAmount)  SecondCreditAmount,sum(SecondDebitAmount)  SecondDebitAmount,")
                    sSQL.Append("Sum(ThirdCreditAmount)  ThirdCreditAmount,sum(ThirdDebitAmount)  ThirdDebitAmount,")
                    sSQL.Append("Sum(ForthCreditAmount)  ForthCreditAmount,sum(ForthDebitAmount)  ForthDebitAmount,")
                    sSQL.Append("Sum(FifthCreditAmount)  FifthCreditAmount,sum(FifthDebitAmount)  FifthDebitAmount,")
                    sSQL.Append("Sum(SixthCreditAmount)  SixthCreditAmount,sum(SixthDebitAmount)  SixthDebitAmount,")
                    sSQL.Append("Sum(SeventhCreditAmount)  SeventhCreditAmount,sum(SeventhDebitAmount)  SeventhDebitAmount,")
                    sSQL.Append("Sum(EighthCreditAmount)  EighthCreditAmount,sum(EighthDebitAmount)  EighthDebitAmount,")
                    sSQL.Append("Sum(NinthCreditAmount)  NinthCreditAmount,sum(NinthDebitAmount)  NinthDebitAmount,")
                    sSQL.Append("Sum(TenthCreditAmount)  TenthCreditAmount,sum(TenthDebitAmount)  TenthDebitAmount,")
                    sSQL.Append("Sum(EleventhCreditAmount)  EleventhCreditAmount,sum(EleventhDebitAmount)  EleventhDebitAmount,")
                    sSQL.Append("Sum(TwelfthCreditAmount)  TwelfthCreditAmount,sum(TwelfthDebitAmount)  TwelfthDebitAmount,")
            End Select
            ' Each per-date amount becomes a credit amount when crdr is below 4 and a debit amount
            ' when it is above 3, with 0 on the other side, so the level above can sum the two
            ' separately.
            sSQL.Append(" budgetid,branchcode,zone,zonecode,branchname from ( select ")
            Select Case AppropriationType
                Case "A"
                Case "H"
                    sSQL.Append("case when crdr<4 then FirstAmount else 0 end  FirstCreditAmount,")
                    sSQL.Append("case when crdr>3 then FirstAmount else 0 end  FirstDebitAmount,")
                    sSQL.Append("case when crdr<4 then SecondAmount else 0 end  SecondCreditAmount,")
                    sSQL.Append("case when crdr>3 then SecondAmount else 0 end  SecondDebitAmount,")
                Case "Q"
                    sSQL.Append("case when crdr<4 then FirstAmount else 0 end  FirstCreditAmount,")
                    sSQL.Append("case when crdr>3 then FirstAmount else 0 end  FirstDebitAmount,")
                    sSQL.Append("case when crdr<4 then SecondAmount else 0 end  SecondCreditAmount,")
                    sSQL.Append("case when crdr>3 then SecondAmount else 0 end  SecondDebitAmount,")
                    sSQL.Append("case when crdr<4 then ThirdAmount else 0 end  ThirdCreditAmount,")
                    sSQL.Append("case when crdr>3 then ThirdAmount else 0 end  ThirdDebitAmount,")
                    sSQL.Append("case when crdr<4 then ForthAmount else 0 end  ForthCreditAmount,")
                    sSQL.Append("case when crdr>3 then ForthAmount else 0 end  ForthDebitAmount,")
                Case "M"
                    sSQL.Append("case when crdr<4 then FirstAmount else 0 end  FirstCreditAmount,")
                    sSQL.Append("case when crdr>3 then FirstAmount else 0 end  FirstDebitAmount,")
                    sSQL.Append("case when crdr<4 then SecondAmount else 0 end  SecondCreditAmount,")
                    sSQL.Append("case when crdr>3 then SecondAmount else 0 end  SecondDebitAmount,")
                    sSQL.Append("case when crdr<4 then ThirdAmount else 0 end  ThirdCreditAmount,")
                    sSQL.Append("case when crdr>3 then ThirdAmount else 0 end  ThirdDebitAmount,")
                    sSQL.Append("case when crdr<4 then ForthAmount else 0 end  ForthCreditAmount,")
                    sSQL.Append("case when crdr>3 then ForthAmount else 0 end  ForthDebitAmount,")
                    sSQL.Append("case when crdr<4 then FifthAmount else 0 end  FifthCreditAmount,")
                    sSQL.Append("case when crdr>3 then FifthAmount else 0 end  FifthDebitAmount,")
                    sSQL.Append("case when crdr<4 then SixthAmount else 0 end  SixthCreditAmount,")
                    sSQL.Append("case when crdr>3 then SixthAmount else 0 end  SixthDebitAmount,")
                    sSQL.Append("case when crdr<4 then SeventhAmount else 0 end  SeventhCreditAmount,")
                    sSQL.Append("case when crdr>3 then SeventhAmount else 0 end  SeventhDebitAmount,")
                    sSQL.Append("case when crdr<4 then EighthAmount else 0 end  EighthCreditAmount,")
                    sSQL.Append("case when crdr>3 then EighthAmount else 0 end  EighthDebitAmount,")
                    sSQL.Append("case when crdr<4 then NinthAmount else 0 end  NinthCreditAmount,")
                    sSQL.Append("case when crdr>3 then NinthAmount else 0 end  NinthDebitAmount,")
                    sSQL.Append("case when crdr<4 then TenthAmount else 0 end  TenthCreditAmount,")
                    sSQL.Append("case when crdr>3 then TenthAmount else 0 end  TenthDebitAmount,")
                    sSQL.Append("case when crdr<4 then EleventhAmount else 0 end  EleventhCreditAmount,")
                    sSQL.Append("case when crdr>3 then EleventhAmount else 0 end  EleventhDebitAmount,")
                    sSQL.Append("case when crdr<4 then TwelfthAmount else 0 end  TwelfthCreditAmount,")
                    sSQL.Append("case when crdr>3 then TwelfthAmount else 0 end  TwelfthDebitAmount,")

            End Select
            ' At the innermost level each row is one crdr and transaction date. The CASE sends
            ' that date's sum into the period whose window contains it, and every other period
            ' gets 0. A date outside all windows adds 0 everywhere.
            sSQL.Append(" budgetid,branchcode,zone,zonecode,branchname from( SELECT d.crdr, ")
            Select Case AppropriationType
                Case "A"
                Case "H"
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth1Start, False) & "' and '" & GetDateStringForSQL(dtMonth6End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  FirstAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth7Start, False) & "' and '" & GetDateStringForSQL(dtMonth12End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  SecondAmount,")
                Case "Q"
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth1Start, False) & "' and '" & GetDateStringForSQL(dtMonth3End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  FirstAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth4Start, False) & "' and '" & GetDateStringForSQL(dtMonth6End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  SecondAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth7Start, False) & "' and '" & GetDateStringForSQL(dtMonth9End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  ThirdAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth10Start, False) & "' and '" & GetDateStringForSQL(dtMonth12End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  ForthAmount,")
                Case "M"
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth1Start, False) & "' and '" & GetDateStringForSQL(dtMonth1End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  FirstAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth2Start, False) & "' and '" & GetDateStringForSQL(dtMonth2End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  SecondAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth3Start, False) & "' and '" & GetDateStringForSQL(dtMonth3End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  ThirdAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth4Start, False) & "' and '" & GetDateStringForSQL(dtMonth4End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  ForthAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth5Start, False) & "' and '" & GetDateStringForSQL(dtMonth5End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  FifthAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth6Start, False) & "' and '" & GetDateStringForSQL(dtMonth6End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  SixthAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth7Start, False) & "' and '" & GetDateStringForSQL(dtMonth7End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  SeventhAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth8Start, False) & "' and '" & GetDateStringForSQL(dtMonth8End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  EighthAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth9Start, False) & "' and '" & GetDateStringForSQL(dtMonth9End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  NinthAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth10Start, False) & "' and '" & GetDateStringForSQL(dtMonth10End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  TenthAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth11Start, False) & "' and '" & GetDateStringForSQL(dtMonth11End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  EleventhAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth12Start, False) & "' and '" & GetDateStringForSQL(dtMonth12End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  TwelfthAmount,")
            End Select
            ' The zone is found through the chain branch, city, region, zone; a break anywhere in
            ' that chain leaves zone and zonecode null, and those nulls become 0 in the outer
            ' select.
            sSQL.Append("bd.budgetId,bd.branchcode,z.name  zone,z.code  zonecode,bm.name  branchname FROM  BudgetDetails bd ")
            sSQL.Append("left outer join BudgetAccounts a on bd.budgetid=a.budgetid  ")
            ' Daily transactions count only when authorised, active, and posted at the same branch
            ' as the detail row, so another branch's postings to a shared account are not counted
            ' here.
            sSQL.Append("left outer join DailyTransactions d on a.acno=d.acno and d.Authorised=1 AND " & GetIsNullForSQL() & "(d.Status,0)=0 and bd.branchcode=d.branchcode ")
            sSQL.Append("left outer join Budgetmaster b on bd.budgetid=b.budgetid ")
            sSQL.Append("left outer join branchmaster bm on bd.branchcode=bm.code  ")
            sSQL.Append("left outer join cities s on bm.citycode=s.code  ")
            sSQL.Append(" left outer join regions r on s.region=r.code ")
            sSQL.Append("left outer join zones z on r.zone=z.code ")
            ' Budget account links with status 9 are left out, while a missing link, where
            ' a.status is null, passes the test.
            sSQL.Append("WHERE " & GetIsNullForSQL() & "(a.status,0)<>9 ")
            If BranchCode <> 0 Then
                sSQL.Append("and bd.Branchcode=" & BranchCode & " ")
            End If
            ' trndate has to be in the GROUP BY because each CASE tests trndate outside the
            ' aggregate; that gives one row per date, which the outer levels add up again.
            sSQL.Append(" group by crdr,bd.budgetid,bd.branchcode,z.name,z.code,bm.name,d.trndate ")
            ' Monthly amounts are appended to the daily ones with union all, so an amount present
            ' in both sources counts twice; both branches must produce the same columns in the
            ' same order.
            sSQL.Append(" union all  ")

            sSQL.Append(" SELECT M.crdr, ")
            Select Case AppropriationType
                Case "A"
                Case "H"
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth1Start, False) & "' and '" & GetDateStringForSQL(dtMonth6End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  FirstAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth7Start, False) & "' and '" & GetDateStringForSQL(dtMonth12End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  SecondAmount,")
                Case "Q"
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth1Start, False) & "' and '" & GetDateStringForSQL(dtMonth3End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  FirstAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth4Start, False) & "' and '" & GetDateStringForSQL(dtMonth6End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  SecondAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth7Start, False) & "' and '" & GetDateStringForSQL(dtMonth9End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  ThirdAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth10Start, False) & "' and '" & GetDateStringForSQL(dtMonth12End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  ForthAmount,")
                Case "M"
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth1Start, False) & "' and '" & GetDateStringForSQL(dtMonth1End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  FirstAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth2Start, False) & "' and '" & GetDateStringForSQL(dtMonth2End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  SecondAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth3Start, False) & "' and '" & GetDateStringForSQL(dtMonth3End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  ThirdAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth4Start, False) & "' and '" & GetDateStringForSQL(dtMonth4End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  ForthAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth5Start, False) & "' and '" & GetDateStringForSQL(dtMonth5End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  FifthAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth6Start, False) & "' and '" & GetDateStringForSQL(dtMonth6End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  SixthAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth7Start, False) & "' and '" & GetDateStringForSQL(dtMonth7End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  SeventhAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth8Start, False) & "' and '" & GetDateStringForSQL(dtMonth8End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  EighthAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth9Start, False) & "' and '" & GetDateStringForSQL(dtMonth9End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  NinthAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth10Start, False) & "' and '" & GetDateStringForSQL(dtMonth10End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  TenthAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth11Start, False) & "' and '" & GetDateStringForSQL(dtMonth11End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  EleventhAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth12Start, False) & "' and '" & GetDateStringForSQL(dtMonth12End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  TwelfthAmount,")
            End Select

            sSQL.Append("bd.budgetId,bd.branchcode,z.name  zone,z.code  zonecode,bm.name  branchname FROM BudgetDetails bd  ")
            sSQL.Append("left outer join BudgetAccounts a on bd.budgetid=a.budgetid ")

            ' The monthly side reads monthlytrnview and limits the join to the twelve-month year,
            ' to the detail row's branch and to rows with auto above 0. The daily side has no such
            ' year or auto limit in its join.
            sSQL.Append("left outer join monthlytrnview  m on a.acno=m.acno and m.Authorised=1 AND (m.Status is null or m.Status=0) and m.trndate between '" & GetDateStringForSQL(YearStartDate, False) & "' and '" & GetDateStringForSQL(dtMonth12End, False) & "' and bd.branchcode=m.branchcode and m.auto>0 ")
            sSQL.Append(" left outer join Budgetmaster b on bd.budgetid=b.budgetid ")
            sSQL.Append("left outer join branchmaster bm on bd.branchcode=bm.code ")
            sSQL.Append("left outer join cities s on bm.citycode=s.code ")
            sSQL.Append("left outer join regions r on s.region=r.code ")
            sSQL.Append("left outer join zones z on r.zone=z.code ")
            sSQL.Append("WHERE  " & GetIsNullForSQL() & "(a.status,0)<>9 ")
            If BranchCode <> 0 Then
                sSQL.Append("and bd.Branchcode=" & BranchCode)
            End If
            sSQL.Append(" group by crdr,bd.budgetid,bd.branchcode,z.name,z.code,bm.name,m.trndate ")
            ' This closes the crdr split level and the per-date level. The enclosing GROUP BY then
            ' reduces them to one row per budget, branch and zone.
            sSQL.Append(" ) a ) b ")
            sSQL.Append(" group by budgetid,branchcode,zone,zonecode,branchname ) x ")
            ' Actuals are joined to the detail rows by both budget and branch, so a branch's
            ' transactions only meet that same branch's budget row.
            sSQL.Append(" on b.budgetid=x.budgetid and x.branchcode=d.branchcode  ")

            ' Group master and budget master rows with status 9 are left out. Because these WHERE
            ' tests reference the left-joined tables, detail rows are kept only for the requested
            ' year.
            sSQL.Append(" where d.budgetyear=" & BudgetYear & " and " & GetIsNullForSQL() & "(m.status,0)<>9 and " & GetIsNullForSQL() & "(b.status,0)<>9  ")
            If BranchCode <> 0 Then
                sSQL.Append(" and d.branchcode=" & BranchCode)
            End If
            If BudgetGroup <> 0 Then
                ' The BudgetGroup filter is applied only at this outer level, after all actuals
                ' have already been aggregated.
                sSQL.Append(" and m.BudgetGroupId=" & BudgetGroup)
            End If
            ' The outer select computes the nets from the z derived table, and the result is
            ' ordered by budget group.
            sSQL.Append(" ) z order by budgetgroupid")

            Return OpenDataTable(sSQL.ToString, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBudgetViewData", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns one net Amount per budget and branch for any date range, together with the current
    ''' year approved budget and the group, zone and branch names, limited to details of BudgetYear.
    ''' </summary>
    Public Function GetBudgetYearlyDate(ByVal BudgetYear As Long, ByVal StartDate As Date, ByVal EndDate As Date, Optional ByVal Branchcode As Long = 0, Optional ByVal BudgetGroupId As Long = 0) As DataTable
        Try
            Dim sSQL As New StringBuilder

            ' The net uses the same sign rule as the view report: types 1 and 3 give credit minus
            ' debit and all others give debit minus credit. For example, credit 900 and debit 200
            ' give 700 for type 1 and -700 for type 2.
            sSQL.Append(" select case when balancesheettype in(1,3) then creditamount-debitamount else debitamount - creditamount end  Amount,budgetid,curryearapprovedbudget,budgetgroupid,balancesheettype,budgetname,budgetgroupname,branchcode,zone,zonecode,branchname from(")
            sSQL.Append(" select x.*,d.CurrYearApprovedBudget,m.budgetgroupid,m.BalanceSheetType,b.budgetName,m.budgetgroupname from budgetgroupmaster m")
            sSQL.Append(" left outer join budgetmaster b on b.budgetgroupid=m.budgetgroupid  ")
            sSQL.Append(" left outer join budgetdetails d on d.budgetid=b.budgetid  ")
            sSQL.Append(" left outer join budgetAppropriation ba on d.budgetdetailid=ba.budgetdetailid ")
            ' Credits and debits are added up per budget, branch and zone across both transaction
            ' sources before the outer query nets them.
            sSQL.Append(" left outer join ( select Sum(CreditAmount)  CreditAmount,sum(DebitAmount)  DebitAmount,budgetid,branchcode,zone,zonecode,branchname from (")
            sSQL.Append(" select case when crdr<4 then Amount else 0 end  CreditAmount,case when crdr>3 then Amount else 0 end  DebitAmount,budgetid,branchcode,zone,zonecode,branchname")
            sSQL.Append(" from(SELECT d.crdr,sum(" & GetIsNullForSQL() & "(d.amount,0))  Amount,bd.budgetId,bd.branchcode,z.name  zone,z.code  zonecode,bm.name  branchname FROM BudgetDetails bd ")
            sSQL.Append("left outer join BudgetAccounts a on bd.budgetid=a.budgetid  ")
            ' Here both sides apply the StartDate to EndDate range, the same-branch match and auto
            ' above 0 inside the join, so amounts outside the range or at other branches add
            ' nothing.
            sSQL.Append("left outer join DailyTransactions d on a.acno=d.acno and d.Authorised=1 AND (d.Status is null or d.Status=0) and d.trndate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' and bd.branchcode=d.branchcode and d.auto>0 ")
            sSQL.Append("left outer join Budgetmaster b on bd.budgetid=b.budgetid ")
            sSQL.Append("left outer join branchmaster bm on bd.branchcode=bm.code  ")
            sSQL.Append("left outer join cities s on bm.citycode=s.code  ")
            sSQL.Append(" left outer join regions r on s.region=r.code ")
            sSQL.Append("left outer join zones z on r.zone=z.code ")
            sSQL.Append("WHERE " & GetIsNullForSQL() & "(a.status,0)<>9 ")
            If Branchcode <> 0 Then
                sSQL.Append(" and bd.Branchcode=" & Branchcode)
            End If
            ' This groups by crdr without the date, giving one summed amount per crdr, budget and
            ' branch instead of per-date rows.
            sSQL.Append(" group by crdr,bd.budgetid,bd.branchcode,z.name,z.code,bm.name")
            sSQL.Append(" union all  ")

            sSQL.Append(" SELECT crdr,sum(" & GetIsNullForSQL() & "(amount,0))  Amount,bd.budgetid,bd.branchcode,z.name  zone,z.code  zonecode,bm.name  branchname FROM BudgetDetails bd ")
            sSQL.Append("left outer join BudgetAccounts a on bd.budgetid=a.budgetid ")

            ' The monthly side uses the same range and filters as the daily side, so both halves
            ' of the union cover the same window.
            sSQL.Append("left outer join monthlytrnview  m on a.acno=m.acno and m.Authorised=1 AND (m.Status is null or m.Status=0) and m.trndate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' and bd.branchcode=m.branchcode and m.auto>0 ")
            sSQL.Append(" left outer join Budgetmaster b on bd.budgetid=b.budgetid ")
            sSQL.Append("left outer join branchmaster bm on bd.branchcode=bm.code ")
            sSQL.Append("left outer join cities s on bm.citycode=s.code ")
            sSQL.Append("left outer join regions r on s.region=r.code ")
            sSQL.Append("left outer join zones z on r.zone=z.code ")

            sSQL.Append("WHERE  " & GetIsNullForSQL() & "(a.status,0)<>9 ")
            If Branchcode <> 0 Then
                sSQL.Append(" and bd.Branchcode=" & Branchcode)
            End If
            sSQL.Append(" group by crdr,bd.budgetid,bd.branchcode,z.name,z.code,bm.name")

            sSQL.Append(" ) a ) b group by budgetid,branchcode,zone,zonecode,branchname ) x")
            ' Totals join to detail rows by budget and branch. Only detail rows of BudgetYear are
            ' kept, and group or budget masters with status 9 are left out.
            sSQL.Append(" on b.budgetid=x.budgetid and x.branchcode=d.branchcode " & " where d.budgetyear=" & BudgetYear & " and " & GetIsNullForSQL() & "(m.status,0)<>9 and " & GetIsNullForSQL() & "(b.status,0)<>9 ")
            If Branchcode <> 0 Then
                sSQL.Append(" and d.Branchcode=" & Branchcode)
            End If
            If BudgetGroupId <> 0 Then
                sSQL.Append(" and m.BudgetGroupId=" & BudgetGroupId)
            End If
            sSQL.Append(" ) z")
            Return OpenDataTable(sSQL.ToString, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBudgetYearlyDate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns, for each budget-linked account and branch, the opening balance on StartDate and the
    ''' credit and debit totals for StartDate to EndDate. Results are limited to a currency code
    ''' range and a branch code range.
    ''' </summary>
    Public Function GetBudgetAccountDetails(ByVal StartDate As Date, ByVal EndDate As Date, ByVal FromCurrency As String, ByVal ToCurrency As String, ByVal FromBranch As Integer, ByVal ToBranch As Integer, ByVal ReportType As Int16) As DataTable
        Try
            Dim sCondition As String

            ' ReportType 3 or 4 limits the accounts to that glpl balance sheet type, and any other
            ' value leaves accounts of every type in.
            If ReportType = 3 Then
                sCondition = "and g.balancesheettype=3"
            ElseIf ReportType = 4 Then
                sCondition = "and g.balancesheettype=4"
            Else
                sCondition = ""
            End If

            ' Opening balances come from balances rows dated StartDate, together with account
            ' name, currency and notrate. The currency bounds have embedded quotes doubled before
            ' use. The totals union daily and monthly transactions per account and branch, with no
            ' authorisation or status filter, and they join to the balances by account and branch.
            ' The branch range is inclusive at both ends.
            Dim sSQL As String = "select a.currencycode,a.acno,a.openingbalance,a.branchcode,a.name,b.creditamount,b.debitamount,a.notrate,a.balancesheettype" + _
        " from((select a.currencycode,a.acno,b.openingbalance,b.branchcode,a.name,c.notrate,g.balancesheettype from balances b left outer join accounts a on a.acno=b.acno " + _
        " and b.trndate='" & GetDateStringForSQL(StartDate, False) & "'" + _
        " left outer join currency c on a.currencycode=c.code left outer join glpl g on a.acno=g.acno " & _
        " where a.acno in(select acno from budgetaccounts) " & sCondition & " and a.currencycode between  '" & Replace(FromCurrency, "'", "''") & "' and '" & Replace(ToCurrency, "'", "''") & "')) a " & _
        " left outer join (select sum(creditamount)  creditamount,sum(debitamount)  debitamount,acno,branchcode from(  select Sum(CreditAmount)  CreditAmount,sum(DebitAmount)  DebitAmount,acno,branchcode from(" + _
        " select case when crdr<4 then Amount else 0 end  CreditAmount,case when crdr>3 then Amount else 0 end  DebitAmount, acno,branchcode from( select d.crdr,sum(" & GetIsNullForSQL() & "(d.amount,0))  amount,d.acno,d.branchcode from DailyTransactions d " + _
        "left outer join branchmaster bm on d.branchcode=bm.code where d.acno in(select acno from budgetaccounts)" & _
           " and d.trndate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' group by d.crdr,d.acno,d.branchcode) z) y group by acno,branchcode union all" + _
        " select Sum(CreditAmount)  CreditAmount,sum(DebitAmount)  DebitAmount,acno,branchcode from( select case when crdr<4 then Amount else 0 end  CreditAmount,case when crdr>3 then Amount else 0 end  DebitAmount, acno,branchcode from( select d.crdr,sum(" & GetIsNullForSQL() & "(d.amount,0))  amount,d.acno,d.branchcode from MonthlyTransactions  d" + _
        " left outer join branchmaster bm on d.branchcode=bm.code where d.acno in(select acno from budgetaccounts)" & _
         "and d.trndate between '" & GetDateStringForSQL(StartDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' group by d.crdr,d.acno,d.branchcode) z) y  group by acno,branchcode) x group by acno,branchcode )" + _
        "  b on a.acno=b.acno and a.branchcode=b.branchcode where a.branchcode between " & FromBranch & " and " & ToBranch

            Return OpenDataTable(sSQL.ToString, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBudgetAccountDetails", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Works like GetBudgetViewData, but its rows are per budget account instead of per budget;
    ''' account name and acno are carried through every level and are part of each grouping.
    ''' </summary>
    Public Function GetBudgetViewDataWithAcNo(ByVal BudgetYear As Long, ByVal YearStartDate As DateTime, Optional ByVal BranchCode As Long = 0, Optional ByVal BudgetGroup As Long = 0, Optional ByVal AppropriationType As String = "A") As DataTable
        Try
            Dim sSQL As New StringBuilder

            Dim dtMonth1Start, dtMonth1End, dtMonth2Start, dtMonth2End, dtMonth3Start, dtMonth3End, dtMonth4Start, dtMonth4End, dtMonth5Start, dtMonth5End, dtMonth6Start, dtMonth6End As Date
            Dim dtMonth7Start, dtMonth7End, dtMonth8Start, dtMonth8End, dtMonth9Start, dtMonth9End, dtMonth10Start, dtMonth10End, dtMonth11Start, dtMonth11End, dtMonth12Start, dtMonth12End As Date

            ' The month windows follow the same rule as in GetBudgetViewData, consecutive months
            ' from YearStartDate, so the period columns of the two reports match.
            dtMonth1Start = YearStartDate
            dtMonth1End = YearStartDate.AddMonths(1).AddDays(-1)

            dtMonth2Start = YearStartDate.AddMonths(1)
            dtMonth2End = YearStartDate.AddMonths(2).AddDays(-1)

            dtMonth3Start = YearStartDate.AddMonths(2)
            dtMonth3End = YearStartDate.AddMonths(3).AddDays(-1)

            dtMonth4Start = YearStartDate.AddMonths(3)
            dtMonth4End = YearStartDate.AddMonths(4).AddDays(-1)

            dtMonth5Start = YearStartDate.AddMonths(4)
            dtMonth5End = YearStartDate.AddMonths(5).AddDays(-1)

            dtMonth6Start = YearStartDate.AddMonths(5)
            dtMonth6End = YearStartDate.AddMonths(6).AddDays(-1)

            dtMonth7Start = YearStartDate.AddMonths(6)
            dtMonth7End = YearStartDate.AddMonths(7).AddDays(-1)

            dtMonth8Start = YearStartDate.AddMonths(7)
            dtMonth8End = YearStartDate.AddMonths(8).AddDays(-1)

            dtMonth9Start = YearStartDate.AddMonths(8)
            dtMonth9End = YearStartDate.AddMonths(9).AddDays(-1)

            dtMonth10Start = YearStartDate.AddMonths(9)
            dtMonth10End = YearStartDate.AddMonths(10).AddDays(-1)

            dtMonth11Start = YearStartDate.AddMonths(10)
            dtMonth11End = YearStartDate.AddMonths(11).AddDays(-1)

            dtMonth12Start = YearStartDate.AddMonths(11)
            dtMonth12End = YearStartDate.AddMonths(12).AddDays(-1)

            sSQL.Append("select ")
            Select Case AppropriationType
                Case "A"
                Case "H"
                    sSQL.Append("case when balancesheettype in(1,3) then Firstcreditamount-Firstdebitamount else Firstdebitamount - Firstcreditamount end  FirstAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Secondcreditamount-Seconddebitamount else Seconddebitamount - Secondcreditamount end  SecondAmount,")
                Case "Q"
                    sSQL.Append("case when balancesheettype in(1,3) then Firstcreditamount-Firstdebitamount else Firstdebitamount - Firstcreditamount end  FirstAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Secondcreditamount-Seconddebitamount else Seconddebitamount - Secondcreditamount end  SecondAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Thirdcreditamount-Thirddebitamount else Thirddebitamount - Thirdcreditamount end  ThirdAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Forthcreditamount-Forthdebitamount else Forthdebitamount - Forthcreditamount end  ForthAmount,")
                Case "M"
                    sSQL.Append("case when balancesheettype in(1,3) then Firstcreditamount-Firstdebitamount else Firstdebitamount - Firstcreditamount end  FirstAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Secondcreditamount-Seconddebitamount else Seconddebitamount - Secondcreditamount end  SecondAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Thirdcreditamount-Thirddebitamount else Thirddebitamount - Thirdcreditamount end  ThirdAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Forthcreditamount-Forthdebitamount else Forthdebitamount - Forthcreditamount end  ForthAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Fifthcreditamount-Fifthdebitamount else Fifthdebitamount - Fifthcreditamount end  FifthAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Sixthcreditamount-Sixthdebitamount else Sixthdebitamount - Sixthcreditamount end  SixthAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Seventhcreditamount-Seventhdebitamount else Seventhdebitamount - Seventhcreditamount end  SeventhAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Eighthcreditamount-Eighthdebitamount else Eighthdebitamount - Eighthcreditamount end  EighthAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Ninthcreditamount-Ninthdebitamount else Ninthdebitamount - Ninthcreditamount end  NinthAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Tenthcreditamount-Tenthdebitamount else Tenthdebitamount - Tenthcreditamount end  TenthAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Eleventhcreditamount-Eleventhdebitamount else Eleventhdebitamount - Eleventhcreditamount end   EleventhAmount,")
                    sSQL.Append("case when balancesheettype in(1,3) then Twelfthcreditamount-Twelfthdebitamount else Twelfthdebitamount - Twelfthcreditamount end  TwelfthAmount,")
            End Select
            sSQL.Append("budgetid,name,acno,budgetgroupid,balancesheettype,budgetname,budgetgroupname,branchcode,zone,zonecode,branchname")
            Select Case AppropriationType
                Case "A"
                Case "H"
                    sSQL.Append(",FirstHalf,SecondHalf")
                Case "Q"
                    sSQL.Append(",Firstquarter,secondquarter,thirdquarter,fourthquarter")
                Case "M"
                    sSQL.Append(",FirstMonth,SecondMonth,ThirdMonth,ForthMonth,FifthMonth,SixthMonth,SeventhMonth,EighthMonth,NinthMonth,TenthMonth,EleventhMonth,TwelfthMonth")
            End Select
            sSQL.Append(" From ( select x.*,")
            Select Case AppropriationType
                Case "A"
                Case "H"
                    sSQL.Append("ba.FirstHalf,ba.SecondHalf,")
                Case "Q"
                    sSQL.Append("ba.Firstquarter,ba.secondquarter,ba.thirdquarter,ba.fourthquarter,")
                Case "M"
                    sSQL.Append("ba.FirstMonth,ba.SecondMonth,ba.ThirdMonth,ba.ForthMonth,ba.FifthMonth,ba.SixthMonth,ba.SeventhMonth,ba.EighthMonth,ba.NinthMonth,ba.TenthMonth,ba.EleventhMonth,ba.TwelfthMonth,")
            End Select
            ' Unlike the view report, this one starts from the aggregated actuals x and joins the
            ' masters and detail rows onto them afterwards, so only accounts with counted
            ' transactions produce rows.
            sSQL.Append(" m.budgetgroupid,m.BalanceSheetType,b.budgetName,m.budgetgroupname from ( select ")
            Select Case AppropriationType
                Case "A"
                Case "H"
                    sSQL.Append("Sum(FirstCreditAmount)  FirstCreditAmount,sum(FirstDebitAmount)  FirstDebitAmount,")
                    sSQL.Append("Sum(SecondCreditAmount)  SecondCreditAmount,sum(SecondDebitAmount)  SecondDebitAmount,")
                Case "Q"
                    sSQL.Append("Sum(FirstCreditAmount)  FirstCreditAmount,sum(FirstDebitAmount)  FirstDebitAmount,")
                    sSQL.Append("Sum(SecondCreditAmount)  SecondCreditAmount,sum(SecondDebitAmount)  SecondDebitAmount,")
                    sSQL.Append("Sum(ThirdCreditAmount)  ThirdCreditAmount,sum(ThirdDebitAmount)  ThirdDebitAmount,")
                    sSQL.Append("Sum(ForthCreditAmount)  ForthCreditAmount,sum(ForthDebitAmount)  ForthDebitAmount,")
                Case "M"
                    sSQL.Append("Sum(FirstCreditAmount)  FirstCreditAmount,sum(FirstDebitAmount)  FirstDebitAmount,")
                    sSQL.Append("Sum(SecondCreditAmount)  SecondCreditAmount,sum(SecondDebitAmount)  SecondDebitAmount,")
                    sSQL.Append("Sum(ThirdCreditAmount)  ThirdCreditAmount,sum(ThirdDebitAmount)  ThirdDebitAmount,")
                    sSQL.Append("Sum(ForthCreditAmount)  ForthCreditAmount,sum(ForthDebitAmount)  ForthDebitAmount,")
                    sSQL.Append("Sum(FifthCreditAmount)  FifthCreditAmount,sum(FifthDebitAmount)  FifthDebitAmount,")
                    sSQL.Append("Sum(SixthCreditAmount)  SixthCreditAmount,sum(SixthDebitAmount)  SixthDebitAmount,")
                    sSQL.Append("Sum(SeventhCreditAmount)  SeventhCreditAmount,sum(SeventhDebitAmount)  SeventhDebitAmount,")
                    sSQL.Append("Sum(EighthCreditAmount)  EighthCreditAmount,sum(EighthDebitAmount)  EighthDebitAmount,")
                    sSQL.Append("Sum(NinthCreditAmount)  NinthCreditAmount,sum(NinthDebitAmount)  NinthDebitAmount,")
                    sSQL.Append("Sum(TenthCreditAmount)  TenthCreditAmount,sum(TenthDebitAmount)  TenthDebitAmount,")
                    sSQL.Append("Sum(EleventhCreditAmount)  EleventhCreditAmount,sum(EleventhDebitAmount)  EleventhDebitAmount,")
                    sSQL.Append("Sum(TwelfthCreditAmount)  TwelfthCreditAmount,sum(TwelfthDebitAmount)  TwelfthDebitAmount,")
            End Select
            sSQL.Append(" budgetid,name,acno,branchcode,zone,zonecode,branchname from ( select ")
            Select Case AppropriationType
                Case "A"
                Case "H"
                    sSQL.Append("case when crdr<4 then FirstAmount else 0 end  FirstCreditAmount,")
                    sSQL.Append("case when crdr>3 then FirstAmount else 0 end  FirstDebitAmount,")
                    sSQL.Append("case when crdr<4 then SecondAmount else 0 end  SecondCreditAmount,")
                    sSQL.Append("case when crdr>3 then SecondAmount else 0 end  SecondDebitAmount,")
                Case "Q"
                    sSQL.Append("case when crdr<4 then FirstAmount else 0 end  FirstCreditAmount,")
                    sSQL.Append("case when crdr>3 then FirstAmount else 0 end  FirstDebitAmount,")
                    sSQL.Append("case when crdr<4 then SecondAmount else 0 end  SecondCreditAmount,")
                    sSQL.Append("case when crdr>3 then SecondAmount else 0 end  SecondDebitAmount,")
                    sSQL.Append("case when crdr<4 then ThirdAmount else 0 end  ThirdCreditAmount,")
                    sSQL.Append("case when crdr>3 then ThirdAmount else 0 end  ThirdDebitAmount,")
                    sSQL.Append("case when crdr<4 then ForthAmount else 0 end  ForthCreditAmount,")
                    sSQL.Append("case when crdr>3 then ForthAmount else 0 end  ForthDebitAmount,")
                Case "M"
                    sSQL.Append("case when crdr<4 then FirstAmount else 0 end  FirstCreditAmount,")
                    sSQL.Append("case when crdr>3 then FirstAmount else 0 end  FirstDebitAmount,")
                    sSQL.Append("case when crdr<4 then SecondAmount else 0 end  SecondCreditAmount,")
                    sSQL.Append("case when crdr>3 then SecondAmount else 0 end  SecondDebitAmount,")
                    sSQL.Append("case when crdr<4 then ThirdAmount else 0 end  ThirdCreditAmount,")
                    sSQL.Append("case when crdr>3 then ThirdAmount else 0 end  ThirdDebitAmount,")
                    sSQL.Append("case when crdr<4 then ForthAmount else 0 end  ForthCreditAmount,")
                    sSQL.Append("case when crdr>3 then ForthAmount else 0 end  ForthDebitAmount,")
                    sSQL.Append("case when crdr<4 then FifthAmount else 0 end  FifthCreditAmount,")
                    sSQL.Append("case when crdr>3 then FifthAmount else 0 end  FifthDebitAmount,")
                    sSQL.Append("case when crdr<4 then SixthAmount else 0 end  SixthCreditAmount,")
                    sSQL.Append("case when crdr>3 then SixthAmount else 0 end  SixthDebitAmount,")
                    sSQL.Append("case when crdr<4 then SeventhAmount else 0 end  SeventhCreditAmount,")
                    sSQL.Append("case when crdr>3 then SeventhAmount else 0 end  SeventhDebitAmount,")
                    sSQL.Append("case when crdr<4 then EighthAmount else 0 end  EighthCreditAmount,")
                    sSQL.Append("case when crdr>3 then EighthAmount else 0 end  EighthDebitAmount,")
                    sSQL.Append("case when crdr<4 then NinthAmount else 0 end  NinthCreditAmount,")
                    sSQL.Append("case when crdr>3 then NinthAmount else 0 end  NinthDebitAmount,")
                    sSQL.Append("case when crdr<4 then TenthAmount else 0 end  TenthCreditAmount,")
                    sSQL.Append("case when crdr>3 then TenthAmount else 0 end  TenthDebitAmount,")
                    sSQL.Append("case when crdr<4 then EleventhAmount else 0 end  EleventhCreditAmount,")
                    sSQL.Append("case when crdr>3 then EleventhAmount else 0 end  EleventhDebitAmount,")
                    sSQL.Append("case when crdr<4 then TwelfthAmount else 0 end  TwelfthCreditAmount,")
                    sSQL.Append("case when crdr>3 then TwelfthAmount else 0 end  TwelfthDebitAmount,")

            End Select
            sSQL.Append(" budgetid,Name,acno,branchcode,zone,zonecode,branchname from( SELECT d.crdr, ")
            Select Case AppropriationType
                Case "A"
                Case "H"
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth1Start, False) & "' and '" & GetDateStringForSQL(dtMonth6End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  FirstAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth7Start, False) & "' and '" & GetDateStringForSQL(dtMonth12End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  SecondAmount,")
                Case "Q"
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth1Start, False) & "' and '" & GetDateStringForSQL(dtMonth3End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  FirstAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth4Start, False) & "' and '" & GetDateStringForSQL(dtMonth6End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  SecondAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth7Start, False) & "' and '" & GetDateStringForSQL(dtMonth9End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  ThirdAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth10Start, False) & "' and '" & GetDateStringForSQL(dtMonth12End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  ForthAmount,")
                Case "M"
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth1Start, False) & "' and '" & GetDateStringForSQL(dtMonth1End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  FirstAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth2Start, False) & "' and '" & GetDateStringForSQL(dtMonth2End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  SecondAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth3Start, False) & "' and '" & GetDateStringForSQL(dtMonth3End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  ThirdAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth4Start, False) & "' and '" & GetDateStringForSQL(dtMonth4End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  ForthAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth5Start, False) & "' and '" & GetDateStringForSQL(dtMonth5End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  FifthAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth6Start, False) & "' and '" & GetDateStringForSQL(dtMonth6End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  SixthAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth7Start, False) & "' and '" & GetDateStringForSQL(dtMonth7End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  SeventhAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth8Start, False) & "' and '" & GetDateStringForSQL(dtMonth8End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  EighthAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth9Start, False) & "' and '" & GetDateStringForSQL(dtMonth9End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  NinthAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth10Start, False) & "' and '" & GetDateStringForSQL(dtMonth10End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  TenthAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth11Start, False) & "' and '" & GetDateStringForSQL(dtMonth11End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  EleventhAmount,")
                    sSQL.Append("case when trndate between '" & GetDateStringForSQL(dtMonth12Start, False) & "' and '" & GetDateStringForSQL(dtMonth12End, False) & "' then sum(" & GetIsNullForSQL() & "(d.amount,0)) else 0 end  TwelfthAmount,")
            End Select
            ' The inner queries start from Budgetmaster and take the branch from the transaction
            ' row instead of from a detail row, so each account is reported under every branch it
            ' was posted at.
            sSQL.Append("b.budgetId,c.name,c.acno,d.branchcode,z.name  zone,z.code  zonecode,bm.name  branchname FROM Budgetmaster b ")
            sSQL.Append("left outer join BudgetAccounts a on b.budgetid=a.budgetid ")
            ' vbTab only separates this join from the next one in the SQL text; the daily join
            ' matches on account alone, and its authorisation and status tests come in the WHERE.
            sSQL.Append("left outer join DailyTransactions d on a.acno=d.acno" & vbTab)
            sSQL.Append("left outer join accounts c on a.acno=c.acno ")
            sSQL.Append("left outer join branchmaster bm on d.branchcode=bm.code ")
            sSQL.Append("left outer join cities s on bm.citycode=s.code ")
            sSQL.Append("left outer join regions r on s.region=r.code ")
            sSQL.Append("left outer join zones z on r.zone=z.code ")

            ' Because the WHERE requires d.Authorised=1, an account with no daily transaction
            ' yields no daily row; the left join does not keep it.
            sSQL.Append("WHERE  d.Authorised=1 AND " & GetIsNullForSQL() & "(d.Status,0)=0 and " & GetIsNullForSQL() & "(a.status,0)<>9 ")
            If BranchCode <> 0 Then
                sSQL.Append("and d.Branchcode=" & BranchCode & " ")
            End If
            ' Grouping by account and transaction date gives one row per account, crdr and date,
            ' which the CASE buckets then assign to periods.
            sSQL.Append(" group by crdr,b.budgetid,c.name,c.acno,d.branchcode,z.name,z.code,bm.name,d.trndate ")
            sSQL.Append(" union all  ")

            sSQL.Append(" SELECT M.crdr, ")
            Select Case AppropriationType
                Case "A"
                Case "H"
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth1Start, False) & "' and '" & GetDateStringForSQL(dtMonth6End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  FirstAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth7Start, False) & "' and '" & GetDateStringForSQL(dtMonth12End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  SecondAmount,")
                Case "Q"
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth1Start, False) & "' and '" & GetDateStringForSQL(dtMonth3End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  FirstAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth4Start, False) & "' and '" & GetDateStringForSQL(dtMonth6End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  SecondAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth7Start, False) & "' and '" & GetDateStringForSQL(dtMonth9End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  ThirdAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth10Start, False) & "' and '" & GetDateStringForSQL(dtMonth12End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  ForthAmount,")
                Case "M"
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth1Start, False) & "' and '" & GetDateStringForSQL(dtMonth1End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  FirstAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth2Start, False) & "' and '" & GetDateStringForSQL(dtMonth2End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  SecondAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth3Start, False) & "' and '" & GetDateStringForSQL(dtMonth3End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  ThirdAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth4Start, False) & "' and '" & GetDateStringForSQL(dtMonth4End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  ForthAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth5Start, False) & "' and '" & GetDateStringForSQL(dtMonth5End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  FifthAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth6Start, False) & "' and '" & GetDateStringForSQL(dtMonth6End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  SixthAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth7Start, False) & "' and '" & GetDateStringForSQL(dtMonth7End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  SeventhAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth8Start, False) & "' and '" & GetDateStringForSQL(dtMonth8End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  EighthAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth9Start, False) & "' and '" & GetDateStringForSQL(dtMonth9End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  NinthAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth10Start, False) & "' and '" & GetDateStringForSQL(dtMonth10End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  TenthAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth11Start, False) & "' and '" & GetDateStringForSQL(dtMonth11End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  EleventhAmount,")
                    sSQL.Append("case when m.trndate between '" & GetDateStringForSQL(dtMonth12Start, False) & "' and '" & GetDateStringForSQL(dtMonth12End, False) & "' then sum(" & GetIsNullForSQL() & "(m.amount,0)) else 0 end  TwelfthAmount,")
            End Select

            sSQL.Append("b.budgetId,c.name,c.acno,m.branchcode,z.name  zone,z.code  zonecode,bm.name  branchname FROM Budgetmaster b ")
            sSQL.Append("left outer join BudgetAccounts a on b.budgetid=a.budgetid ")

            ' The monthly side reads MonthlyTransactions, not monthlytrnview, and it has no year
            ' range or auto filter in the join; dates outside the windows fall into no period.
            sSQL.Append("left outer join MonthlyTransactions  m on a.acno=m.acno" & vbTab)
            sSQL.Append("left outer join accounts c on a.acno=c.acno ")
            sSQL.Append("left outer join branchmaster bm on m.branchcode=bm.code ")
            sSQL.Append("left outer join cities s on bm.citycode=s.code ")
            sSQL.Append("left outer join regions r on s.region=r.code ")
            sSQL.Append("left outer join zones z on r.zone=z.code ")

            sSQL.Append("WHERE  m.Authorised=1 AND " & GetIsNullForSQL() & "(m.Status,0)=0 and " & GetIsNullForSQL() & "(a.status,0)<>9 ")
            If BranchCode <> 0 Then
                sSQL.Append("and m.Branchcode=" & BranchCode & " ")
            End If
            sSQL.Append(" group by crdr,b.budgetid,c.name,c.acno,m.branchcode,z.name,z.code,bm.name,m.trndate ")
            sSQL.Append(" ) a ) b ")
            ' The actuals are reduced to one row per budget, account, branch and zone before the
            ' budget, group, detail and appropriation rows are joined to them.
            sSQL.Append(" group by budgetid,name,acno,branchcode,zone,zonecode,branchname ) x ")
            sSQL.Append(" left outer join budgetmaster b on x.budgetid=b.budgetid")

            sSQL.Append(" left outer join budgetgroupmaster m on b.budgetgroupid=m.budgetgroupid ")

            ' Detail rows are matched on both budget and the transaction's branch, so actuals from
            ' a branch that has no detail row for the year are removed by the budgetyear filter.
            sSQL.Append(" left outer join budgetdetails d on d.budgetid=b.budgetid and x.branchcode=d.branchcode ")
            sSQL.Append(" left outer join budgetAppropriation ba on d.budgetdetailid=ba.budgetdetailid ")

            ' Only details of BudgetYear are kept, and master rows with status 9 are left out. The
            ' branch and group filters apply here as well as to the transactions inside.
            sSQL.Append(" where d.budgetyear=" & BudgetYear & " and " & GetIsNullForSQL() & "(m.status,0)<>9 and " & GetIsNullForSQL() & "(b.status,0)<>9  ")
            If BranchCode <> 0 Then
                sSQL.Append(" and d.branchcode=" & BranchCode)
            End If
            If BudgetGroup <> 0 Then
                sSQL.Append(" and m.BudgetGroupId=" & BudgetGroup)
            End If
            ' The outer select computes the period nets from the z derived table, and the rows are
            ' ordered by budget group like the view report.
            sSQL.Append(" ) z order by budgetgroupid")

            Return OpenDataTable(sSQL.ToString, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBudgetViewData", gModuleName, True)
        End Try
    End Function

#End Region

End Class
