' Builds the ALM fixed deposit Rate/Period report, a Crystal Reports document that shows deposit
' amounts and account counts in a grid for a range of account numbers and schemes. The caller
' passes pipe-delimited row and column bucket strings, which fill the class-level arrays ArrRow,
' ArrCol and ArrPeriod. RowHeadRatePeriod and ColHeadRatePeriod are then called, and the loops
' read RowCondition, ColCondition, RowHead and ColHead, which this method never assigns itself.
' For each scheme, and each row and column condition, one aggregate SQL query fills one cell of a
' DataTable. That table then feeds the main report and two subreports.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Configuration
Imports System.Data.OracleClient
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Partial Public Class dALM
    Inherits DataCommon

#Region "ALM Reports"

    ''' <summary>
    ''' Returns the filled report, or Nothing with blndata set to False when no rows or no report
    ''' definition are found. varRowHead and varColHead are pipe-delimited bucket lists, and each
    ''' column entry has the form value^period. The intDepAmt through intCummulative and intMatAmt
    ''' flags are only passed on to MakeAmountString. trnDate is an optional as-on date. When it
    ''' differs from WorkingDate, the SQL Server queries rebuild the deposit set as it stood on that
    ''' date.
    ''' </summary>
    Public Function GetALMFDRatePeriod(ByRef blndata As Boolean, ByVal lngStBranch As Integer, ByVal lngEnBranch As Integer, ByVal intStAcType As Int16, ByVal intEnAcType As Int16, ByVal dblStAcno As Double, ByVal dblEnAcNo As Double, ByVal varRowHead As Object, ByRef varColHead As Object, ByVal intDepAmt As Int16, ByVal intIntDue As Int16, ByVal intIntPaid As Int16, ByVal IntPartWithdrawal As Int16, ByVal intCummulative As Int16, ByVal intMatAmt As Int16, ByVal intODue As Int16, ByVal WorkingDate As DateTime, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal gBranchCity As String, ByVal pblCityName As String, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal trnDate As Object = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Try
            ' intFlag becomes 1 only when an as-on date other than the working date is requested.
            ' It chooses the SQL Server date-filtered query form and is also passed to
            ' MakeAmountString.
            Dim intFlag As Int16 = 0
            Dim rowData As DataRow
            Dim rowTmp As DataRow
            Dim ArrTmp() As DataRow
            Dim varTmp As Object
            Dim varCol As Object
            Dim tblData As DataTable
            Dim tblScheme As DataTable
            Dim tblTmp As DataTable
            Dim strCondition As String
            Dim strDepAmt As String = ""
            Dim strMatAmt As String = ""
            Dim i As Int16
            Dim Mflag As Int16
            ' Report loader. Its m_Report becomes the returned ReportDocument once GetReport
            ' succeeds.
            Dim objReport As clsCallReport
            Dim strOdue As String = ""
            Dim strDate As String = ""
            Dim strSql As String = ""

            objReport = New clsCallReport
            tblData = New DataTable
            tblScheme = New DataTable
            strDepAmt = ""
            strMatAmt = ""
            strOdue = ""
            strDate = ""
            strSql = ""

            ' BETWEEN is inclusive, so both boundary account numbers are in scope. Every scheme
            ' lookup and every cell query uses this filter.
            strCondition = " a.acno between " & dblStAcno & " and " & dblEnAcNo

            ' The setting is read case-insensitively. Concatenating "" turns a missing setting
            ' into an empty string, so ToUpper cannot fail on Nothing. For this bank, overdue
            ' status comes from comparing maturitydate with the as-on date. Other banks use the
            ' stored OverdueDate column.
            If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "MIDETIA" Then
                Select Case intODue
                    Case 0    ' Over Due
                        ' Each fragment ends in "and " because it is spliced directly in front of
                        ' RowCondition in the queries. Case 2 contributes only a space, which
                        ' leaves the row condition as the next predicate.
                        strOdue = " a.maturitydate < '" & GetDateStringForSQL(CDate(trnDate), False) & "' and "
                    Case 1    ' Not Over Due
                        strOdue = " a.maturitydate >= '" & GetDateStringForSQL(CDate(trnDate), False) & "' and "
                    Case 2    ' Without Factor segregation
                        strOdue = " "
                End Select
            Else
                ' Overdue here means a deposit that already has an OverdueDate recorded, whatever
                ' the report date is.
                Select Case intODue
                    Case 0    ' Over Due
                        strOdue = " a.OverdueDate is not null and "
                    Case 1    ' Not Over Due
                        strOdue = " a.OverdueDate is null and "
                    Case 2    ' Without Factor segregation
                        strOdue = " "
                End Select
            End If

            ' With Option Strict Off, WorkingDate is compared with the Object trnDate by late
            ' binding. strDate is only filled on this path, and only the intFlag branch of the SQL
            ' Server queries uses it.
            If Not IsNothing(trnDate) AndAlso WorkingDate <> trnDate Then
                intFlag = 1
                strDate = GetDateStringForSQL(CDate(trnDate), False)
            End If

            ' Row buckets fill ArrRow(0..12). The loop stops at UBound-1, so the last split
            ' element is never copied. For example, "5|7|9|" splits into four items, the last one
            ' empty, so slots 0 to 2 get 5, 7 and 9.
            varTmp = Split(varRowHead, "|")
            For i = 0 To UBound(varTmp) - 1
                ArrRow(i) = varTmp(i)
            Next
            ' Every slot from UBound up to 12 is reset to 0, so ArrRow always holds 13 values. In
            ' the example above, slots 3 to 12 become 0.
            For i = UBound(varTmp) To 12
                ArrRow(i) = 0
            Next
            ' Column buckets are read the same way, and the last split element is skipped in the
            ' same way.
            varTmp = Split(varColHead, "|")
            For i = 0 To UBound(varTmp) - 1
                ' Each entry splits on "^" into a column value and a period. For example, "100^M"
                ' gives ArrCol(i)=100 and ArrPeriod(i)="M". An entry without "^" would fail at
                ' varCol(1).
                varCol = Split(varTmp(i), "^")
                ArrCol(i) = varCol(0)
                ArrPeriod(i) = varCol(1)
            Next
            ' Unused column slots from UBound up to 12 are zeroed in both arrays, so stale values
            ' from an earlier call on the same instance do not carry over.
            For i = UBound(varTmp) To 12
                ArrCol(i) = 0
                ArrPeriod(i) = 0
            Next

            ' This is called once, after ArrRow is filled. Row conditions do not depend on the
            ' scheme, unlike the column headings, which are rebuilt inside the scheme loop.
            RowHeadRatePeriod()

            ' The condition acno = 0 is meant to return only the shape of the result table. Column
            ' positions matter: col0 to col12 are indexes 0 to 12, RwHead is 13, scheme is 14,
            ' AccountName is 15, repindex is 16, and sum0 to sum12 are 17 to 29. That is why a
            ' count for column i is written to index i + 17.
            strSql = "select depositamount as col0," & _
                "depositamount as col1,depositamount as col2, " & _
                " depositamount as col3,depositamount as col4,depositamount as col5, " & _
                " depositamount as col6,depositamount as col7,depositamount as col8, " & _
                " depositamount as col9,depositamount as col10,depositamount as col11, " & _
                " depositamount as col12,accounts.name as RwHead, scheme, accounts.name as AccountName, " & _
                " scheme as repindex, " & _
                " accounts.branchcode as sum0,accounts.branchcode as sum1,accounts.branchcode as sum2,accounts.branchcode as sum3, " & _
                " accounts.branchcode as sum4,accounts.branchcode as sum5,accounts.branchcode as sum6,accounts.branchcode as sum7, " & _
                " accounts.branchcode as sum8,accounts.branchcode as sum9,accounts.branchcode as sum10,accounts.branchcode as sum11, " & _
                " accounts.branchcode as sum12 " & _
                "from depositmaster, accounts " & _
                "where depositmaster.acno = accounts.acno and accounts.acno =0 "

            tblData = OpenDataTable(strSql, tblData, TableName, True)

            ' Lists each scheme in the requested code range that has at least one deposit in the
            ' account range whose account currency matches the scheme's currency. It also supplies
            ' the label used for cells with no data.
            strSql = "Select distinct a.Scheme,b.AccountName " & _
                    "From DepositMaster a, AccountType b , accounts c " & _
                    " Where b.code = a.Scheme and a.acno = c.acno " & _
                    "and UPPER(c.currencycode) = UPPER(b.currencycode) and " & strCondition & _
                    " and a.scheme between " & intStAcType & " and " & intEnAcType & _
                    " order by a.Scheme "

            tblScheme = OpenDataTable(strSql, tblScheme, TableName, True)
            ' Only the error text is set, and processing continues. The scheme loop then runs zero
            ' times, tblData stays empty, and the method returns Nothing further down.
            If tblScheme.Rows.Count <= 0 Then
                strError = "Record Not Found "
            End If

            ' Schemes are visited in ascending order because of the ORDER BY, so the report rows
            ' come out grouped by scheme.
            For Each rowTmp In tblScheme.Rows
                ' The amount expressions that go inside sum(...) below, strDepAmt and strMatAmt,
                ' are produced per scheme by this call. The as-on flag and date are passed so the
                ' call can take the report date into account.
                MakeAmountString(rowTmp.Item("Scheme"), strDepAmt, strMatAmt, intDepAmt, intIntDue, intIntPaid, IntPartWithdrawal, intCummulative, intMatAmt, intFlag, trnDate)
                ' Column headings and conditions are rebuilt for every scheme before the cell
                ' queries run.
                ColHeadRatePeriod(WorkingDate)

                ' One output row is produced per non-blank row condition. For example, 3 schemes
                ' with 4 row buckets give 12 rows whether or not they contain deposits.
                For Mflag = 0 To 12
                    ' The first blank row condition ends the row list, so buckets after a gap are
                    ' ignored.
                    If Trim(RowCondition(Mflag)) = "" Then Exit For

                    With tblData
                        rowData = tblData.NewRow
                        ' All 13 amount cells and all 13 count cells start at 0. Columns cut off
                        ' by a blank condition therefore show zero instead of DBNull.
                        For i = 0 To 12                         ' Set Amount To Zero
                            rowData.Item(i) = 0
                            rowData.Item(i + 17) = 0
                        Next
                        ' Each non-blank column condition costs one database round trip. For
                        ' example, 4 rows and 5 columns for 3 schemes means 60 queries.
                        For i = 0 To 12
                            If Trim(ColCondition(i)) = "" Then Exit For
                            ' The database type decides the SQL dialect. Oracle uses nvl, SQL
                            ' Server uses IsNull.
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                If intODue = 0 Then     ' Over Due
                                    ' For overdue deposits, Oracle sums the maturity-amount
                                    ' expression. Closed accounts and closed deposits (status 9)
                                    ' are excluded on both tables. The cell is narrowed by the row
                                    ' condition, the column condition and the current scheme.
                                    strSql = " select nvl(sum(" & strMatAmt & "),0) as DepAmt, nvl(count(*),0) as TotRec, a.scheme, " & _
                                        " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                        " Where a.Acno = b.Acno " & _
                                        "and c.currencycode = b.currencycode " & _
                                        "And a.scheme = c.Code And NVL(b.Status,0) <> 9 And NVl(a.status,0) <>9 " & _
                                        " and " & strCondition & " and " & strOdue & RowCondition(Mflag) & _
                                        " and " & ColCondition(i) & " and scheme = " & rowTmp.Item("Scheme") & _
                                        " group by a.scheme, c.AccountName "
                                ElseIf intODue = 1 Then    'Not Over Due
                                    ' For deposits that are not overdue, Oracle sums the
                                    ' deposit-amount expression instead of the maturity amount.
                                    strSql = " select nvl(sum(" & strDepAmt & "),0) as DepAmt, nvl(count(*),0) as TotRec, a.scheme, " & _
                                        " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                        " Where a.Acno = b.Acno " & _
                                        " and UPPER(c.currencycode) = UPPER(b.currencycode) " & _
                                        "And a.scheme = c.Code And nvl(b.Status,0) <> 9 And nvl(a.status,0) <>9 " & _
                                        " and " & strCondition & " and " & strOdue & RowCondition(Mflag) & _
                                        " and " & ColCondition(i) & " and scheme = " & rowTmp.Item("Scheme") & _
                                        " group by a.scheme, c.AccountName "
                                ElseIf intODue = 2 Then    'Without OverDue Factor
                                    ' When overdue status is ignored, the overdue fragment is left
                                    ' out and the maturity-amount expression is summed over all
                                    ' open deposits in the cell.
                                    strSql = " select nvl(sum(" & strMatAmt & "),0) as DepAmt, nvl(count(*),0) as TotRec, a.scheme, " & _
                                        " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                        " Where a.Acno = b.Acno " & _
                                        " and UPPER(c.currencycode) = UPPER(b.currencycode) " & _
                                        "And a.scheme = c.Code And nvl(b.Status,0) <> 9 And nvl(a.status,0) <>9 " & _
                                        " and " & strCondition & " and  " & RowCondition(Mflag) & _
                                        " and " & ColCondition(i) & " and scheme = " & rowTmp.Item("Scheme") & _
                                        " group by a.scheme, c.AccountName "
                                End If
                            ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                                ' This is the as-on path. It must see deposits as they stood on
                                ' strDate, so it cannot simply exclude status 9.
                                If intFlag <> 0 Then
                                    ' The CTE computes one amount per deposit. The deposit
                                    ' expression is used for not-overdue and the maturity
                                    ' expression otherwise. Deposits are identified by acno and
                                    ' depositnumber, because one account can hold several
                                    ' deposits.
                                    strSql = " with temp as ( select a.acno,a.depositnumber," & IIf(intODue = 1, strDepAmt, strMatAmt) & " as DepAmt "
                                    ' A deposit is kept if it was opened and renewed (or never
                                    ' renewed) on or before strDate, and if it was either closed
                                    ' after strDate (status 9) or is still open with no closing
                                    ' date. For example, a deposit closed the day after strDate
                                    ' still counts.
                                    strSql = strSql & "from DepositMaster a,accounts b, accounttype c " & _
                                        " Where a.Acno = b.Acno and c.currencycode = b.currencycode " & _
                                        " And a.scheme = c.Code And IsNull(b.Status,0) <> 9 " & _
                                        " and " & strCondition & " and " & strOdue & RowCondition(Mflag) & _
                                        " and " & ColCondition(i) & " and scheme = " & rowTmp.Item("Scheme") & _
                                        " and a.dateofdeposit<='" & strDate & "'" & _
                                        " and (a.Renewaldate<='" & strDate & "' " & _
                                        " or a.renewaldate is null ) " & _
                                        " and ((IsNull(a.Status,0)=9 and (a.closingdate>'" & strDate & "'))" & _
                                        " or (a.closingdate is null and IsNull(a.status,0)<>9))" & _
                                        " ) "
                                    ' The outer query joins the CTE on acno and depositnumber and
                                    ' applies the same filters again. It sums the amounts already
                                    ' computed in temp and counts the matching deposits, grouped
                                    ' by scheme and account type name.
                                    If intODue = 0 Then     ' Over Due
                                        strSql = strSql & " select isnull(sum(temp.DepAmt),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                            " c.AccountName from DepositMaster a inner join temp " & _
                                            "on a.acno = temp.acno and a.depositnumber= temp.depositnumber," & _
                                            "accounts b, accounttype c " & _
                                            " Where a.Acno = b.Acno and c.currencycode = b.currencycode " & _
                                            " And a.scheme = c.Code And IsNull(b.Status,0) <> 9 " & _
                                            " and " & strCondition & " and " & strOdue & RowCondition(Mflag) & _
                                            " and " & ColCondition(i) & " and scheme = " & rowTmp.Item("Scheme") & _
                                            " and a.dateofdeposit<='" & strDate & "'" & _
                                            " and (a.Renewaldate<='" & strDate & "' " & _
                                            " or a.renewaldate is null ) " & _
                                            " and ((IsNull(a.Status,0)=9 and (a.closingdate>'" & strDate & "'))" & _
                                            " or (a.closingdate is null and IsNull(a.status,0)<>9))" & _
                                            " group by a.scheme, c.AccountName "
                                    ElseIf intODue = 1 Then    'Not Over Due
                                        strSql = strSql & " select isnull(sum(temp.DepAmt),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                            " c.AccountName from DepositMaster a inner join temp " & _
                                            "on a.acno = temp.acno and a.depositnumber= temp.depositnumber," & _
                                            "accounts b, accounttype c " & _
                                            " Where a.Acno = b.Acno and c.currencycode = b.currencycode " & _
                                            " And a.scheme = c.Code And IsNull(b.Status,0) <> 9 " & _
                                            " and " & strCondition & " and " & strOdue & RowCondition(Mflag) & _
                                            " and " & ColCondition(i) & " and scheme = " & rowTmp.Item("Scheme") & _
                                            " and a.dateofdeposit<='" & strDate & "'" & _
                                            " and (a.Renewaldate<='" & strDate & "' " & _
                                            " or a.renewaldate is null ) " & _
                                            " and ((IsNull(a.Status,0)=9 and (a.closingdate>'" & strDate & "'))" & _
                                            " or (a.closingdate is null and IsNull(a.status,0)<>9))" & _
                                            " group by a.scheme, c.AccountName "
                                    ElseIf intODue = 2 Then    'Without OverDue Factor
                                        ' With overdue status ignored, only the outer query leaves
                                        ' out the overdue fragment. The CTE's fragment is just a
                                        ' space in this case, so both parts select the same
                                        ' deposits.
                                        strSql = strSql & " select isnull(sum(temp.DepAmt),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                            " c.AccountName from DepositMaster a inner join temp " & _
                                            "on a.acno = temp.acno and a.depositnumber= temp.depositnumber," & _
                                            "accounts b, accounttype c " & _
                                            " Where a.Acno = b.Acno  and c.currencycode = b.currencycode" & _
                                            " And a.scheme = c.Code And IsNull(b.Status,0) <> 9 " & _
                                            " and " & strCondition & _
                                            " and " & RowCondition(Mflag) & _
                                            " and " & ColCondition(i) & " and scheme = " & rowTmp.Item("Scheme") & _
                                            " and a.dateofdeposit<='" & strDate & "'" & _
                                            " and (a.Renewaldate<='" & strDate & "' " & _
                                            " or a.renewaldate is null ) " & _
                                            " and ((IsNull(a.Status,0)=9 and (a.closingdate>'" & strDate & "'))" & _
                                            " or (a.closingdate is null and IsNull(a.status,0)<>9)) " & _
                                            " group by a.scheme, c.AccountName "

                                    End If
                                Else
                                    ' This is the current-date path on SQL Server. It mirrors the
                                    ' Oracle queries: status 9 is excluded on both the account and
                                    ' the deposit, and the amount expression follows the overdue
                                    ' choice.
                                    If intODue = 0 Then     ' Over Due
                                        strSql = " select isnull(sum(" & strMatAmt & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                            " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                            " Where a.Acno = b.Acno and c.currencycode = b.currencycode " & _
                                            " And a.scheme = c.Code And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                            " and " & strCondition & " and " & strOdue & RowCondition(Mflag) & _
                                            " and " & ColCondition(i) & " and scheme = " & rowTmp.Item("Scheme") & _
                                            " group by a.scheme, c.AccountName "
                                    ElseIf intODue = 1 Then    'Not Over Due
                                        ' For deposits that are not overdue, the deposit-amount
                                        ' expression is summed.
                                        strSql = " select isnull(sum(" & strDepAmt & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                            " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                            " Where a.Acno = b.Acno and c.currencycode = b.currencycode " & _
                                            " And a.scheme = c.Code And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                            " and " & strCondition & " and " & strOdue & RowCondition(Mflag) & _
                                            " and " & ColCondition(i) & " and scheme = " & rowTmp.Item("Scheme") & _
                                            " group by a.scheme, c.AccountName "
                                    ElseIf intODue = 2 Then    'Without OverDue Factor
                                        ' With overdue status ignored, the maturity-amount
                                        ' expression is summed and no overdue fragment is added.
                                        strSql = " select isnull(sum(" & strMatAmt & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                            " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                            " Where a.Acno = b.Acno  and c.currencycode = b.currencycode" & _
                                            " And a.scheme = c.Code And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                            " and " & strCondition & " and " & _
                                            RowCondition(Mflag) & _
                                            " and " & ColCondition(i) & " and scheme = " & rowTmp.Item("Scheme") & _
                                            " group by a.scheme, c.AccountName "
                                    End If
                                End If
                            ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                                If intODue = 0 Then     ' Over Due
                                    strSql = " select isnull(sum(" & strMatAmt & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                        " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                        " Where a.Acno = b.Acno  and c.currencycode = b.currencycode " & _
                                        "And a.scheme = c.Code And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                        " and " & strCondition & " and " & strOdue & RowCondition(Mflag) & _
                                        " and " & ColCondition(i) & " and scheme = " & rowTmp.Item("Scheme") & _
                                        " group by a.scheme, c.AccountName "
                                ElseIf intODue = 1 Then    'Not Over Due
                                    strSql = " select isnull(sum(" & strDepAmt & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                        " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                        " Where a.Acno = b.Acno  and c.currencycode = b.currencycode " & _
                                        "And a.scheme = c.Code And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                        " and " & strCondition & " and " & strOdue & RowCondition(Mflag) & _
                                        " and " & ColCondition(i) & " and scheme = " & rowTmp.Item("Scheme") & _
                                        " group by a.scheme, c.AccountName "
                                ElseIf intODue = 2 Then    'Without OverDue Factor
                                    strSql = " select isnull(sum(" & strMatAmt & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                        " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                        " Where a.Acno = b.Acno and c.currencycode = b.currencycode " & _
                                        " And a.scheme = c.Code And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                        " and " & strCondition & " and OverdueDate is not null and " & _
                                        RowCondition(Mflag) & _
                                        " and " & ColCondition(i) & " and scheme = " & rowTmp.Item("Scheme") & _
                                        " group by a.scheme, c.AccountName "
                                    strSql = strSql & " Union all "
                                    strSql = strSql & " select isnull(sum(" & strDepAmt & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                        " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                        " Where a.Acno = b.Acno and c.currencycode = b.currencycode " & _
                                        " And a.scheme = c.Code And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                        " and " & strCondition & " and OverdueDate is null and " & _
                                        RowCondition(Mflag) & _
                                        " and " & ColCondition(i) & " and scheme = " & rowTmp.Item("Scheme") & _
                                        " group by a.scheme, c.AccountName "
                                End If
                            End If
                            ' A fresh table is used for each cell, so rows from the previous query
                            ' cannot leak into this cell's sums.
                            tblTmp = New DataTable
                            ' The SQL text is passed through ReplaceIsNull before it is run, for
                            ' every database type.
                            strSql = ReplaceIsNull(strSql)
                            tblTmp = OpenDataTable(strSql, tblTmp, TableName, True)
                            ' If any row comes back, the cell has data. The row labels and
                            ' RepIndex are also written, and later cells in the same row write the
                            ' same values again.
                            If tblTmp.Rows.Count > 0 Then
                                rowData.Item("RwHead") = RowHead(Mflag)
                                rowData.Item("Scheme") = tblTmp.Rows(0).Item("Scheme")
                                rowData.Item("AccountName") = tblTmp.Rows(0).Item("AccountName")
                                rowData.Item("RepIndex") = Mflag
                                ' IIf evaluates both arguments. The cell was already zeroed, so
                                ' the result is 0 plus the sum of DepAmt over every returned row.
                                ' For example, returned rows of 1000 and 250 give 1250.
                                rowData.Item(i) = IIf(IsDBNull(rowData.Item(i)), 0, rowData.Item(i)) + tblTmp.Compute("Sum(depamt)", "")
                                ' The matching count column, 17 places to the right, gets the
                                ' total of TotRec. For example, row counts of 3 and 1 give 4.
                                rowData.Item(i + 17) = tblTmp.Compute("Sum(totrec)", "")
                            Else
                                ' No rows came back, so the row still needs its labels for the
                                ' report groupings. They are taken from the scheme list instead of
                                ' the empty query result.
                                rowData.Item("RwHead") = RowHead(Mflag)
                                ' The filter expression compares Scheme numerically, so it returns
                                ' the scheme-list entry for the current scheme.
                                ArrTmp = tblScheme.Select("Scheme=" & rowTmp.Item("Scheme"))
                                If Not IsNothing(ArrTmp) AndAlso ArrTmp.Length > 0 Then
                                    rowData.Item("Scheme") = ArrTmp(0).Item("Scheme")
                                    rowData.Item("AccountName") = ArrTmp(0).Item("AccountName")
                                Else
                                    ' If the scheme is not found in the list, the first scheme's
                                    ' labels are used as a fallback, so the row never carries a
                                    ' null scheme.
                                    rowData.Item("Scheme") = tblScheme.Rows(0).Item("Scheme")
                                    rowData.Item("AccountName") = tblScheme.Rows(0).Item("AccountName")
                                End If
                                rowData.Item("RepIndex") = Mflag
                                rowData.Item(i) = 0
                                rowData.Item(i + 17) = 0
                            End If
                        Next i
                        ' The row is added only after all column cells are set, so each row is
                        ' complete when the report reads it.
                        tblData.Rows.Add(rowData)
                    End With
                Next
            Next
            ' Both outputs are set in one statement. If no scheme matched, the caller gets Nothing
            ' and a False flag before any report is loaded.
            If tblData.Rows.Count <= 0 Then blndata = False : Return Nothing
            ' Loads report definition 10024 as a ReportDocument. If loading fails, the method
            ' returns Nothing with blndata set to False.
            If objReport.GetReport(10024, EnumClass.RptFileTypeEnum.RPT_REPORTDOCUMENT, True) = True Then
                ' The main report's first table is bound to the assembled grid. The subreports are
                ' bound separately below.
                objReport.m_Report.Database.Tables(0).SetDataSource(tblData)


                With objReport.m_Report
                    ' The column headings from ColHeadRatePeriod go into the Title0 to Title12
                    ' text objects in the same order as col0 to col12, so heading k labels amount
                    ' column k.
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title0"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(0)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(1)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(2)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(3)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title4"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(4)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title5"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(5)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(6)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title7"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(7)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title8"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(8)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title9"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(9)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title10"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(10)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(11)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title12"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(12)

                    'Branch Name print 
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Text10"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblBankName & " " & pblBranchName & " " & gBranchCity & " " & pblCityName
                    'Date printing 
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Text11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date :" & Now.Date
                    ' Prints the user ID and the terminal ID separated by a slash.
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & "/" & terminalid

                    ' The title shows WorkingDate, even when the figures were computed for a
                    ' different as-on date.
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "ALM FD Rate / Period Report As On " & WorkingDate
                End With


                ' The same grid is bound to the first subreport. It must be bound before its text
                ' objects are edited below.
                objReport.m_Report.OpenSubreport("AlmFdGrandTotalHOA4.rpt").Database.Tables(0).SetDataSource(tblData)

                With objReport.m_Report.Subreports("AlmFdGrandTotalHOA4.rpt")
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title0"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(0)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(1)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(2)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(3)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title4"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(4)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title5"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(5)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(6)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title7"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(7)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title8"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(8)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title9"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(9)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title10"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(10)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(11)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title12"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(12)
                    ' The horizontal caption labels the columns as amounts. The vertical caption
                    ' for this subreport is "Rates".
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("HorTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Amounts -->"
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("VerTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Rates"
                End With


                ' The second subreport also uses tblData and gets the same headings. Its vertical
                ' caption is "Scheme".
                objReport.m_Report.OpenSubreport("AlmFdGrandTotalsHOA4.rpt").Database.Tables(0).SetDataSource(tblData)
                With objReport.m_Report.Subreports("AlmFdGrandTotalsHOA4.rpt")
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title0"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(0)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(1)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(2)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(3)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title4"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(4)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title5"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(5)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(6)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title7"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(7)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title8"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(8)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title9"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(9)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title10"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(10)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(11)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Title12"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ColHead(12)
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("HorTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Amounts -->"
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("VerTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Scheme"
                End With


            Else
                ' The report definition could not be loaded, so the caller gets the same empty
                ' result as when no data is found.
                blndata = False : Return Nothing
            End If

            ' The flag is set only after the report and both subreports are populated.
            blndata = True

            ' The caller receives the populated ReportDocument held by the loader.
            Return objReport.m_Report

        Catch ex As Exception
            ' Any failure in query building, data access or report setup is wrapped with this
            ' method's name and the module name, then rethrown. The caller never receives a
            ' partial report.
            Throw LANVOVEXError(ex, "GetALMFDRatePeriod", gModuleName, True)
        End Try
    End Function
#End Region

End Class
