' Builds two Crystal budget reports by staging rows in a temporary database table, filling its
' computed columns with correlated UPDATE statements, and binding the finished table to a report
' template loaded through clsCallReport. Each method loads its template, creates a table named
' from the clock with the budget rows for the year, computes per-budget balance movement from the
' balances table, reads the table back ordered by budget group, then sets header text objects. The
' ByRef blndata flag and a Nothing result signal that no rows were found. Otherwise the loaded
' ReportDocument is returned.
Option Strict Off
Option Explicit On
Imports System.Data
Imports System.Data.OracleClient
Imports Microsoft.VisualBasic
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.ApplicationSettings.DBUtils
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.ApplicationSettings.UtilFunctions

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Compares actual movement for two earlier periods with the current year's approved budget and
    ''' its utilization, per budget, for profit-and-loss groups (balancesheettype 3 or 4).
    ''' mWorkingDate is accepted but not read here.
    ''' </summary>
    Public Function GetBudgetEstimatedReport(ByRef blndata As Boolean, ByVal mYear As Integer, ByVal mWorkingDate As Object,
                                           ByVal mYearOneStartDate As Date, ByVal mYearOneEndDate As Date, ByVal mYearTwoStartDate As Date, ByVal mYearTwoEndDate As Date,
                                           ByVal mYearStartDate As Date, ByVal mYearEndDate As Date,
                                           ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, ByVal ReportTitle As String) As ReportDocument
        Dim dsData As DataTable
        Dim StrQuery, TmpBudgetPL As String
        Dim clsReport As clsCallReport
        dsData = New DataTable
        clsReport = New clsCallReport
        Try

            ' When the template does not load, dsData stays as the empty table created above, so
            ' the row check below returns Nothing with blndata False.
            If clsReport.GetReport(13643, RptFileTypeEnum.CrystalReport, True) Then

                ' DBType 2 takes the Oracle-style path (create table as select, NVL). The other
                ' path uses select into and isnull instead.
                If DBType = 2 Then
                    ' The suffix format mixes 12-hour hour, month, seconds, day and minutes. Runs
                    ' started in different seconds therefore get different table names.
                    TmpBudgetPL = "tmpBudgetPL" & Now.ToString("hhMMssddmm")
                    DropTableExist(TmpBudgetPL, True)
                    ' Every actual and utilized column starts at 0.00 and is overwritten by the
                    ' updates below. YearThreeEstimated is copied straight from the approved
                    ' budget for the year.
                    StrQuery = " create table " & TmpBudgetPL & "  as select bm.BudgetId,bm.BudgetName,bg.budgetgroupname, bm.BudgetGroupId,0.00 as YearOneActual,0.00 as YearTowActual,b.curryearapprovedbudget as YearThreeEstimated" &
                               ",0.00 as YearThreeUtilized,b.branchcode  from budgetmaster bm,budgetdetails b,budgetgroupmaster bg  where b.BudgetId = bm.BudgetId And BudgetYear = " & mYear & " and bm.budgetgroupid = bg.budgetgroupid and bg.balancesheettype in(3,4)" &
                               " and nvl(bg.status,0) <> 9 "
                    ' The head-office branch code is the only value that skips the branch filter,
                    ' so it sees budget rows of all branches.
                    If mBranchCode <> HOBRANCHCODE Then
                        StrQuery = StrQuery + " and Branchcode = " & mBranchCode
                    End If
                    ExecuteQuery(StrQuery, True, 180)
                    ' Sets YearOneActual to abs(sum of end-date balances) minus abs(sum of
                    ' start-date balances) over the budget's accounts, each converted by the
                    ' currency's notrate. An end balance is the closing balance on
                    ' mYearOneEndDate. Failing that it is the opening balance on the first later
                    ' transaction date, and failing that the branchglpl opening balance. Example
                    ' with notrate 1: end 1500, start 400 gives 1100.
                    StrQuery = " update " & TmpBudgetPL & "  set YearOneActual = (select abs( sum(NVL((select  c.notrate * closingbalance from balances b where b.acno=m.acno and b.trndate='" & GetDateStringForSQL(mYearOneEndDate, False) & "' and b.branchcode=" & mBranchCode & "),  NVL((select c.notrate * openingbalance from balances b where b.trndate = (Select min(TrnDate) From Balances b1 where b1.acno = b.acno  " & _
                               " and b1.branchcode = b.branchcode and trndate >'" & GetDateStringForSQL(mYearOneEndDate, False) & "')  and b.branchcode=" & mBranchCode & " and b.acno = m.acno),   c.notrate * NVL(a.openingbalance,0))))) - " & _
                               " abs( sum(NVL((select  c.notrate *  openingbalance from balances b where b.acno=m.acno and b.trndate='" & GetDateStringForSQL(mYearOneStartDate, False) & "' and b.branchcode=" & mBranchCode & "),  NVL((select  c.notrate * openingbalance from balances b where b.trndate = (Select min(TrnDate) From Balances b1 where b1.acno = b.acno " & _
                               " and b1.branchcode = b.branchcode and trndate >'" & GetDateStringForSQL(mYearOneStartDate, False) & "')  and b.branchcode=" & mBranchCode & " and b.acno = m.acno )," & _
                               "   c.notrate * NVL(a.openingbalance,0))))) as openingbalance  from budgetaccounts m,branchglpl a ,CURRENCY C ,ACCOUNTS S " & _
                               " where m.acno=a.acno  AND m.acno=s.acno and s.currencycode=c.code  and " & TmpBudgetPL & ".budgetid = m.budgetid  group by m.budgetid) "
                    ExecuteQuery(StrQuery, True, 180)
                    ' Same formula as above, over mYearTwoStartDate to mYearTwoEndDate, written to
                    ' YearTowActual.
                    StrQuery = " update " & TmpBudgetPL & "  set YearTowActual = (select abs( sum(NVL((select  c.notrate * closingbalance from balances b where b.acno=m.acno and b.trndate='" & GetDateStringForSQL(mYearTwoEndDate, False) & "' and b.branchcode=" & mBranchCode & "),  NVL((select c.notrate * openingbalance from balances b where b.trndate = (Select min(TrnDate) From Balances b1 where b1.acno = b.acno  " & _
                               " and b1.branchcode = b.branchcode and trndate >'" & GetDateStringForSQL(mYearTwoEndDate, False) & "')  and b.branchcode=" & mBranchCode & " and b.acno = m.acno),   c.notrate * NVL(a.openingbalance,0))))) - " & _
                               " abs( sum(NVL((select  c.notrate *  openingbalance from balances b where b.acno=m.acno and b.trndate='" & GetDateStringForSQL(mYearTwoStartDate, False) & "' and b.branchcode=" & mBranchCode & "),  NVL((select  c.notrate * openingbalance from balances b where b.trndate = (Select min(TrnDate) From Balances b1 where b1.acno = b.acno " & _
                               " and b1.branchcode = b.branchcode and trndate >'" & GetDateStringForSQL(mYearTwoStartDate, False) & "')  and b.branchcode=" & mBranchCode & " and b.acno = m.acno )," & _
                               "   c.notrate * NVL(a.openingbalance,0))))) as openingbalance  from budgetaccounts m,branchglpl a ,CURRENCY C ,ACCOUNTS S " & _
                               " where m.acno=a.acno  AND m.acno=s.acno and s.currencycode=c.code  and " & TmpBudgetPL & ".budgetid = m.budgetid  group by m.budgetid) "
                    ExecuteQuery(StrQuery, True, 180)
                    ' Same formula over the current year's mYearStartDate to mYearEndDate gives
                    ' YearThreeUtilized, shown beside the approved estimate.
                    StrQuery = " update " & TmpBudgetPL & "  set YearThreeUtilized = (select abs( sum(NVL((select  c.notrate * closingbalance from balances b where b.acno=m.acno and b.trndate='" & GetDateStringForSQL(mYearEndDate, False) & "' and b.branchcode=" & mBranchCode & "),  NVL((select c.notrate * openingbalance from balances b where b.trndate = (Select min(TrnDate) From Balances b1 where b1.acno = b.acno  " & _
                               " and b1.branchcode = b.branchcode and trndate >'" & GetDateStringForSQL(mYearEndDate, False) & "')  and b.branchcode=" & mBranchCode & " and b.acno = m.acno),   c.notrate * NVL(a.openingbalance,0))))) - " & _
                               " abs( sum(NVL((select  c.notrate *  openingbalance from balances b where b.acno=m.acno and b.trndate='" & GetDateStringForSQL(mYearStartDate, False) & "' and b.branchcode=" & mBranchCode & "),  NVL((select  c.notrate * openingbalance from balances b where b.trndate = (Select min(TrnDate) From Balances b1 where b1.acno = b.acno " & _
                               " and b1.branchcode = b.branchcode and trndate >'" & GetDateStringForSQL(mYearStartDate, False) & "')  and b.branchcode=" & mBranchCode & " and b.acno = m.acno )," & _
                               "   c.notrate * NVL(a.openingbalance,0))))) as openingbalance  from budgetaccounts m,branchglpl a ,CURRENCY C ,ACCOUNTS S " & _
                               " where m.acno=a.acno  AND m.acno=s.acno and s.currencycode=c.code  and " & TmpBudgetPL & ".budgetid = m.budgetid  group by m.budgetid) "
                    ExecuteQuery(StrQuery, True, 180)

                    ' Ordering by budget group keeps each group's budgets together for the report.
                    StrQuery = "select * from " & TmpBudgetPL & " order by budgetgroupid "
                    dsData = OpenDataTable(StrQuery, "", True)
                Else
                    ' Same clock-based name and pre-drop as the other path, so the select into
                    ' does not find an existing table.
                    TmpBudgetPL = "tmpBudgetPL" & Now.ToString("hhMMssddmm")
                    DropTableExist(TmpBudgetPL, True)
                    ' Unlike the other path this joins BudgetAppropriation, so only budgets with
                    ' appropriation rows appear, and it carries FirstHalf, SecondHalf and
                    ' balancesheettype.
                    StrQuery = " select bm.BudgetId,bm.BudgetName,bg.budgetgroupname, bm.BudgetGroupId,0.00 as PastSixMonth,FirstHalf,SecondHalf,b.BudgetYear,b.branchcode,0.00 as ProvExpPrev,0.00 as ProvExpEst ,bg.balancesheettype " &
                               " into " & TmpBudgetPL & "  from budgetmaster bm,budgetdetails b,BudgetAppropriation ba,budgetgroupmaster bg  where b.BudgetDetailId = ba.BudgetDetailId And b.BudgetId = bm.BudgetId And BudgetYear = " & mYear & " and bm.budgetgroupid = bg.budgetgroupid and bg.balancesheettype in(3,4) and isnull(bg.status,0) <> 9 "
                    If mBranchCode <> HOBRANCHCODE Then
                        StrQuery = StrQuery + " and Branchcode = " & mBranchCode
                    End If
                    ExecuteQuery(StrQuery, True, 180)
                    ' Fills PastSixMonth using the same end-minus-start balance formula, with
                    ' mYearTwoStartDate as the date.
                    StrQuery = "  update " & TmpBudgetPL & " " &
                        " set PastSixMonth = openingbalance " &
                        " from (select abs( sum(isnull((select  c.notrate * closingbalance from balances b where b.acno=m.acno and b.trndate='" & GetDateStringForSQL(mYearTwoStartDate, False) & "' and b.branchcode=" & mBranchCode & "),  isnull((select c.notrate * openingbalance from balances b where b.trndate = (Select min(TrnDate) From Balances b1 where b1.acno = b.acno  " &
                        " and b1.branchcode = b.branchcode and trndate >'" & GetDateStringForSQL(mYearTwoStartDate, False) & "')  and b.branchcode=" & mBranchCode & " and b.acno = m.acno),   c.notrate * isnull(a.openingbalance,0))))) - " &
                        " abs( sum(isnull((select  c.notrate *  openingbalance from balances b where b.acno=m.acno and b.trndate='" & GetDateStringForSQL(mYearTwoStartDate, False) & "' and b.branchcode=" & mBranchCode & "),  isnull((select  c.notrate * openingbalance from balances b where b.trndate = (Select min(TrnDate) From Balances b1 where b1.acno = b.acno " &
                        " and b1.branchcode = b.branchcode and trndate >'" & GetDateStringForSQL(mYearTwoStartDate, False) & "')  and b.branchcode=" & mBranchCode & " and b.acno = m.acno )," &
                        "   c.notrate * isnull(a.openingbalance,0))))) as openingbalance  from budgetaccounts m,branchglpl a ,CURRENCY C ,ACCOUNTS S" &
                        " where m.acno=a.acno  AND m.acno=s.acno and s.currencycode=c.code  and " & TmpBudgetPL & ".budgetid = m.budgetid  group by m.budgetid "
                    ExecuteQuery(StrQuery, True, 180)


                    StrQuery = "select * from " & TmpBudgetPL & " order by budgetgroupid "
                    dsData = OpenDataTable(StrQuery, "tmpProfitloss", True)

                End If

            End If
            ' An empty table covers both an unloaded template and a year with no matching budgets.
            ' Exit Function still runs Finally, so the staging table is dropped.
            If dsData.Rows.Count = 0 Then
                blndata = False
                GetBudgetEstimatedReport = Nothing
                Exit Function
            End If

            ' The report's first table takes the staged rows, so column names must match what the
            ' template expects.
            clsReport.m_Report.Database.Tables(0).SetDataSource(dsData)

            ' Header assignments sit in their own swallowed Try, so a missing text object leaves
            ' its label unchanged instead of failing the report.
            Try
                CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserId & " / " & TerminalId

                CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ReportTitle
                ' Each period heading shows the regionyear mapped to that period's end date in
                ' RegionDateMst, then "(Actual)" and the calendar year.
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtLastTwoYear"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " " & ExecuteScalar("select regionyear from RegionDateMst where englishdate='" & GetDateStringForSQL(mYearOneEndDate, False) & "'", True) & " (Actual) " & mYearOneEndDate.Year
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtLastOneYear"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " " & ExecuteScalar("select regionyear from RegionDateMst where englishdate='" & GetDateStringForSQL(mYearTwoEndDate, False) & "'", True) & " (Actual) " & mYearTwoEndDate.Year
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtCurrentYearEstimated"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " " & ExecuteScalar("select regionyear from RegionDateMst where englishdate='" & GetDateStringForSQL(mYearEndDate, False) & "'", True) & " (Actual) " & mYearEndDate.Year
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtCurrentYearUtilized"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Utilized Budget For " & mYearEndDate.Year

            Catch ex As Exception
            End Try

            ' Reached only when rows exist and the data source is bound.
            blndata = True
            GetBudgetEstimatedReport = clsReport.m_Report
        Catch ex As Exception
            ' Any failure in loading, staging or binding is rethrown wrapped by LANVOVEXError with
            ' the module name.
            Throw LANVOVEXError(ex, "GetBudgetProfitLoss", g_modName, True)
        Finally
            ' Runs on success, on empty data and on error, so the staging table is removed in each
            ' case.
            DropTableExist(TmpBudgetPL, True)
        End Try
    End Function


    ''' <summary>
    ''' Lists every budget's estimate against its actual expense between StartDate and EndDate for
    ''' year mYear. It can be limited to one budget group, and bytAprYear chooses whole-year or
    ''' first-half figures. BudgetYear is accepted but not read here.
    ''' </summary>
    Public Function GetAllAccountsBudget(ByRef blndata As Boolean, ByVal mYear As Integer, ByVal mWorkingDate As Object,
                                           ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, ByVal ReportTitle As String, ByVal BudgetYear As Long, ByVal StartDate As Date, ByVal EndDate As Date, ByVal lngbudgetGrpId As Long, ByVal bytAprYear As Byte) As ReportDocument
        Dim dsData As DataTable
        Dim StrQuery As String
        Dim clsReport As clsCallReport
        Dim TmpBudgetPL As String
        dsData = New DataTable
        clsReport = New clsCallReport
        Try

            ' Only the DBType 2 branch stages data. For any other DBType, or an unloaded template,
            ' dsData stays empty and the method returns Nothing.
            If clsReport.GetReport(13633, RptFileTypeEnum.CrystalReport, True) Then

                If DBType = 2 Then


                    TmpBudgetPL = "tmpBudgetPL" & Now.ToString("hhMMssddmm")
                    DropTableExist(TmpBudgetPL, True)
                    ' With bytAprYear 1, Estimated is FirstHalf plus SecondHalf, and the approved
                    ' budget comes from budgetdetails. Example: halves 500 and 300 give Estimated
                    ' 800.
                    If bytAprYear = 1 Then
                        StrQuery = " create table " & TmpBudgetPL & "  as select bm.BudgetId,bm.BudgetName,bg.budgetgroupname, bm.BudgetGroupId,0.00 as RealExpense,CURRYEARAPPROVEDBUDGET,FirstHalf,SecondHalf,b.BudgetYear,b.branchcode,0.00 as ProvExpPrev,0.00 as ProvExpEst ,bg.balancesheettype,(" & GetIsNullForSQL() & "(ba.FirstHalf,0)  + " & GetIsNullForSQL() & "(ba.SecondHalf,0)) as Estimated   from budgetmaster bm,budgetdetails b,BudgetAppropriation ba,budgetgroupmaster bg  where b.BudgetDetailId = ba.BudgetDetailId And b.BudgetId = bm.BudgetId And BudgetYear = " & mYear & " and bm.budgetgroupid = bg.budgetgroupid and  " & GetIsNullForSQL() & "(bg.status,0) <> 9 "
                        ' A group id of zero or less applies no group filter, so all groups are
                        ' listed.
                        If lngbudgetGrpId > 0 Then
                            StrQuery = StrQuery + " and bm.BudgetGroupId = " & lngbudgetGrpId
                        End If
                    Else

                        ' In any other mode both CURRYEARAPPROVEDBUDGET and Estimated take
                        ' FirstHalf. With halves 500 and 300, both show 500.
                        StrQuery = " create table " & TmpBudgetPL & "  as select bm.BudgetId,bm.BudgetName,bg.budgetgroupname, bm.BudgetGroupId,0.00 as RealExpense,FirstHalf as CURRYEARAPPROVEDBUDGET,FirstHalf,SecondHalf,b.BudgetYear,b.branchcode,0.00 as ProvExpPrev,0.00 as ProvExpEst ,bg.balancesheettype, " & GetIsNullForSQL() & "(ba.FirstHalf,0)   as Estimated   from budgetmaster bm,budgetdetails b,BudgetAppropriation ba,budgetgroupmaster bg  where b.BudgetDetailId = ba.BudgetDetailId And b.BudgetId = bm.BudgetId And BudgetYear = " & mYear & " and bm.budgetgroupid = bg.budgetgroupid and  " & GetIsNullForSQL() & "(bg.status,0) <> 9 "

                        If lngbudgetGrpId > 0 Then
                            StrQuery = StrQuery + " and bm.BudgetGroupId = " & lngbudgetGrpId
                        End If

                    End If

                    ' Added after the group filter. Both are ANDed onto the same where clause, so
                    ' the filters combine.
                    If mBranchCode <> HOBRANCHCODE Then
                        StrQuery = StrQuery + " and Branchcode = " & mBranchCode
                    End If

                    ExecuteQuery(StrQuery, True, 180)

                    ' RealExpense uses the same end-minus-start balance formula as the estimated
                    ' report, over StartDate to EndDate. End balances fall back from the closing
                    ' balance on the date, to the next later opening balance, to the branchglpl
                    ' opening balance. Each is multiplied by the currency's notrate.
                    StrQuery = " update " & TmpBudgetPL & "  set RealExpense = (select abs( sum(NVL((select  c.notrate * closingbalance from balances b where b.acno=m.acno and b.trndate='" & GetDateStringForSQL(EndDate, False) & "' and b.branchcode=" & mBranchCode & "),  NVL((select c.notrate * openingbalance from balances b where b.trndate = (Select min(TrnDate) From Balances b1 where b1.acno = b.acno  " & _
                               " and b1.branchcode = b.branchcode and trndate >'" & GetDateStringForSQL(EndDate, False) & "')  and b.branchcode=" & mBranchCode & " and b.acno = m.acno),   c.notrate * NVL(a.openingbalance,0))))) - " & _
                               " abs( sum(NVL((select  c.notrate *  openingbalance from balances b where b.acno=m.acno and b.trndate='" & GetDateStringForSQL(StartDate, False) & "' and b.branchcode=" & mBranchCode & "),  NVL((select  c.notrate * openingbalance from balances b where b.trndate = (Select min(TrnDate) From Balances b1 where b1.acno = b.acno " & _
                               " and b1.branchcode = b.branchcode and trndate >'" & GetDateStringForSQL(StartDate, False) & "')  and b.branchcode=" & mBranchCode & " and b.acno = m.acno )," & _
                               "   c.notrate * NVL(a.openingbalance,0))))) as openingbalance  from budgetaccounts m,branchglpl a ,CURRENCY C ,ACCOUNTS S " & _
                               " where m.acno=a.acno  AND m.acno=s.acno and s.currencycode=c.code  and " & TmpBudgetPL & ".budgetid = m.budgetid  group by m.budgetid) "

                    ExecuteQuery(StrQuery, True, 180)
                    StrQuery = "select * from " & TmpBudgetPL & " order by budgetgroupid "
                    dsData = OpenDataTable(StrQuery, "", True)
                End If

            End If
            ' Exit Function here returns Nothing with blndata False, leaving the report unbound.
            If dsData.Rows.Count = 0 Then
                blndata = False
                GetAllAccountsBudget = Nothing
                Exit Function
            End If

            clsReport.m_Report.Database.Tables(0).SetDataSource(dsData)

            Try
                ' Only mode 2 relabels the two column headings for half-year figures. Other modes
                ' keep the template's wording.
                If bytAprYear = 2 Then
                    CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Budget Last six M"
                    CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text4"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Esitmate Budget six M"

                End If

            Catch ex As Exception
            End Try
            ' mWorkingDate is an Object, so the title shows whatever its string conversion yields.
            ' The footer stamps the local date and time when the report is built.
            Try
                CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Budget All accounts Report for year " & mYear & " as on " & mWorkingDate
                CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserId & " / " & TerminalId
            Catch ex As Exception
            End Try

            ' The caller receives the same ReportDocument that clsCallReport loaded and populated.
            blndata = True
            GetAllAccountsBudget = clsReport.m_Report


        Catch ex As Exception
            ' Errors are rethrown wrapped with this method's name. The empty Finally removes
            ' nothing.
            Throw LANVOVEXError(ex, "GetAllAccountsBudget", g_modName, True)
        Finally
        End Try
    End Function
End Class
