' Builds the data for two reports on bank data, using query helpers inherited from clsCommon
' (OpenDataTable, ExecuteQuery, DropTableExist). GetMoneyExchangeChart returns per-currency buy
' and sell totals taken from freceiptpayment and its detail rows. GetBudgetProfitLoss loads a
' Crystal report through clsCallReport and fills a timestamp-named scratch table with budget rows.
' It then updates that table's PastSixMonth from account balances, binds the rows to the report
' and sets its header text, dropping the scratch table in Finally. Both methods rethrow errors
' through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CBSEnums = Solroza.Banking.CBS.Enums

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' pOpt picks the query. 1 gives buys and sells for pDate alone. 2 and 3 compare the previous
    ''' month with the current month for buys and sells. 4 and 5 compare the previous day with
    ''' pDate. Buys sum Amount where rptype is 0, and sells sum NetEqual where rptype is 1. Options
    ''' 3 and 5 also name their columns PrevBuy and CurrBuy.
    ''' </summary>
    Public Function GetMoneyExchangeChart(ByVal pDate As Object, ByVal pBranchCode As Integer, ByVal pOpt As Integer) As DataTable
        Dim mDtTemp As DataTable
        Dim mStr As String
        Dim mMonth As Integer, mYear As Integer
        Dim mPrevMonth As Integer, mPrevYear As Integer, mPrevDate As Object
        Try
            ' This is the calendar day before pDate, so 1 Mar 2024 gives 29 Feb 2024. Only options
            ' 4 and 5 use it.
            mPrevDate = CDate(pDate).AddDays(-1)
            mMonth = CDate(pDate).Month
            mYear = CDate(pDate).Year
            ' For the head office branch, mStr stays Nothing, which VB concatenates as an empty
            ' string, so rows from every branch are summed.
            If pBranchCode <> HOBRANCHCODE Then
                mStr = " And f.branchcode = " & pBranchCode
            End If
            ' January wraps to the previous year. A pDate in Jan 2024 gives mPrevMonth 12 and
            ' mPrevYear 2023, so options 2 and 3 scan from '01-Dec-2023' up to pDate.
            If mMonth = 1 Then
                mPrevMonth = 12
                mPrevYear = mYear - 1
            Else
                mPrevMonth = mMonth - 1
                mPrevYear = mYear
            End If
            ' Every option skips headers with status 9 and groups by currency. A CASE without ELSE
            ' inside SUM gives NULL, not 0, for a currency that has no matching rows in that
            ' column.
            If pOpt = 1 Then
                ' Only this option formats the date with SQLDATEFORMAT(False). The later options
                ' hard-code dd-MMM-yyyy.
                mDtTemp = OpenDataTable("select f1.CurrencyCode, sum(case when f1.rptype = 0 then f1.Amount end)  as Buy, " & _
                                        "sum(case when f1.rptype = 1 then f1.NetEqual end) as Sell " & _
                                        "from freceiptpaymentdet f1, freceiptpayment f  where " & _
                                        "f.currencydate = f1.currencydate and f.refno = f1.refno " & mStr & " and f.status <> 9 and f.currencydate = '" & CDate(pDate).ToString(SQLDATEFORMAT(False)) & "' group by f1.CurrencyCode", "", True)
            ElseIf pOpt = 2 Then
                'Previous month buy & current month buy
                mDtTemp = OpenDataTable("select f1.CurrencyCode, sum(case when month(f.currencydate) = " & mPrevMonth & " and f1.rptype = 0 then f1.Amount end)  as PrevBuy , " & _
                                        "sum(case when month(f.currencydate) = " & mMonth & " and f1.rptype = 0 then f1.Amount end)  as CurrBuy " & _
                                        "from freceiptpaymentdet f1, freceiptpayment f where " & _
                                        "f.currencydate = f1.currencydate and f.refno = f1.refno " & _
                                        "and f.status <> 9 and f.currencydate between '01-" & MonthName(mPrevMonth, True) & "-" & mPrevYear & "' and '" & CDate(pDate).ToString("dd-MMM-yyyy") & "' " & _
                                        mStr & " group by f1.CurrencyCode", "", True)
            ElseIf pOpt = 3 Then
                'Previuos month sell & Current month sell
                mDtTemp = OpenDataTable("select f1.CurrencyCode, sum(case when month(f.currencydate) = " & mPrevMonth & " and f1.rptype = 1 then f1.NetEqual end)  as PrevBuy , " & _
                                        "sum(case when month(f.currencydate) = " & mMonth & " and f1.rptype = 1 then f1.NetEqual end)  as CurrBuy " & _
                                        "from freceiptpaymentdet f1, freceiptpayment f where " & _
                                        "f.currencydate = f1.currencydate and f.refno = f1.refno " & _
                                        "and f.status <> 9 and f.currencydate between '01-" & MonthName(mPrevMonth, True) & "-" & mPrevYear & "' and '" & CDate(pDate).ToString("dd-MMM-yyyy") & "' " & _
                                         mStr & " group by f1.CurrencyCode", "", True)
            ElseIf pOpt = 4 Then
                'Buy(Purchase) for Prev day and Today
                'Same Code 2, Use Pref day code here
                mDtTemp = OpenDataTable("select f1.CurrencyCode, sum(case when f.currencydate = '" & CDate(mPrevDate).ToString("dd-MMM-yyyy") & "' and f1.rptype = 0 then f1.Amount end)  as PrevBuy , " & _
                              "sum(case when f.currencydate = '" & CDate(pDate).ToString("dd-MMM-yyyy") & "' and f1.rptype = 0 then f1.Amount end)  as CurrBuy " & _
                              "from freceiptpaymentdet f1, freceiptpayment f where " & _
                              "f.currencydate = f1.currencydate and f.refno = f1.refno " & _
                              "and f.status <> 9 and f.currencydate between '" & CDate(mPrevDate).ToString("dd-MMM-yyyy") & "' and '" & CDate(pDate).ToString("dd-MMM-yyyy") & "' " & _
                               mStr & " group by f1.CurrencyCode", "", True)
            ElseIf pOpt = 5 Then
                'Sell(Sold) for Prev day and Today
                'Same Code, Use Pref day code here
                mDtTemp = OpenDataTable("select f1.CurrencyCode, sum(case when f.currencydate = '" & CDate(mPrevDate).ToString("dd-MMM-yyyy") & "' and f1.rptype = 1 then f1.NetEqual end)  as PrevBuy , " & _
                             "sum(case when f.currencydate = '" & CDate(pDate).ToString("dd-MMM-yyyy") & "' and f1.rptype = 1 then f1.NetEqual end)  as CurrBuy " & _
                             "from freceiptpaymentdet f1, freceiptpayment f where " & _
                             "f.currencydate = f1.currencydate and f.refno = f1.refno " & _
                             "and f.status <> 9 and f.currencydate between '" & CDate(mPrevDate).ToString("dd-MMM-yyyy") & "' and '" & CDate(pDate).ToString("dd-MMM-yyyy") & "' " & _
                              mStr & " group by f1.CurrencyCode", "", True)
            End If
            ' mDtTemp is still Nothing when pOpt is not between 1 and 5, so such calls return
            ' Nothing.
            Return mDtTemp
        Catch ex As Exception
            ' Errors are rethrown wrapped by LANVOVEXError with the method and module names.
            Throw LANVOVEXError(ex, "GetMoneyExchangeChart", g_modName, True)
        Finally

        End Try
    End Function


    ''' <summary>
    ''' blndata is set to False and Nothing is returned when no rows are produced. On success it is
    ''' True and the loaded report document is returned. StartDate and EndDate bound the balance
    ''' difference written to PastSixMonth.
    ''' </summary>
    Public Function GetBudgetProfitLoss(ByRef blndata As Boolean, ByVal mYear As Integer, _
        ByVal mWorkingDate As Object, ByVal mBranchCode As Integer, _
        ByVal UserId As String, ByVal TerminalId As Integer, _
        ByVal ReportTitle As String, ByVal BudgetYear As Long, ByVal StartDate As DateTime, ByVal EndDate As DateTime) As ReportDocument
        Dim mstrSQL As String, TempTable As String
        ' Starting with an empty table makes a failed GetReport fall through to the no-data path
        ' below.
        Dim dt As New DataTable
        Dim clsBal As New clsCallReport

        Try
            ' The Oracle and non-Oracle branches run the same logic. Oracle uses CREATE TABLE AS
            ' SELECT with NVL, while the other dialect uses SELECT INTO with isnull.
            If clsBal.GetReport(13632, CBSEnums.EnumClass.RptFileTypeEnum.Pdf_File, True) Then
                If DBType = CBSEnums.EnumClass.DataBaseTypeEnum.ORACLE Then

                    ' The pattern is 12-hour hour, month, seconds, day, minutes. At 14:05:09 on 23
                    ' July this gives tmpBudgetPL0207092305. Two runs in the same second of the
                    ' same hour would share a name.
                    TempTable = ("tmpBudgetPL" & Now.ToString("hhMMssddmm"))
                    ' A leftover table with this name is dropped first so that the CREATE below
                    ' does not fail.
                    Call DropTableExist((TempTable), True)

                    ' PastSixMonth, ProvExpPrev and ProvExpEst start at 0.00 so the columns exist
                    ' with a numeric type. Only PastSixMonth is filled in later. Rows are limited
                    ' to the given year, balancesheettype 3 or 4, and groups whose status is not
                    ' 9.
                    mstrSQL = " create table " & TempTable & _
                    "  as select bm.BudgetId,bm.BudgetName,bg.budgetgroupname, bm.BudgetGroupId,0.00 as PastSixMonth," & _
                    "FirstHalf,SecondHalf,b.BudgetYear,b.branchcode,0.00 as ProvExpPrev,0.00 as ProvExpEst ,bg.balancesheettype " & _
                    " from budgetmaster bm,budgetdetails b,BudgetAppropriation ba,budgetgroupmaster bg " & _
                    " where b.BudgetDetailId = ba.BudgetDetailId And b.BudgetId = bm.BudgetId And " & _
                    "BudgetYear = " & mYear & " and bm.budgetgroupid = bg.budgetgroupid and bg.balancesheettype in(3,4) and nvl(bg.status,0) <> 9 "

                    ' A branch user only sees that branch's budget rows. The head office gets
                    ' every branch.
                    If mBranchCode <> HOBRANCHCODE Then
                        mstrSQL = mstrSQL & " and Branchcode = " & mBranchCode
                    End If

                    Call ExecuteQuery(mstrSQL, True, 180)


                    ' For each row, a correlated sum runs over the budget's accounts at the row's
                    ' branch, with each amount scaled by its currency's notrate. The result is
                    ' abs(sum of balances at EndDate) minus abs(sum of balances at StartDate). A
                    ' balance is the closing (or opening) balance on that date. If there is none,
                    ' it is the opening balance at the first later trndate, and failing that the
                    ' branchglpl opening balance. For example, sums of 1500 and -400 give 1500 -
                    ' 400 = 1100. A budget with no accounts gets NULL.
                    mstrSQL = " update " & TempTable & _
                            "  set PastSixMonth = (select abs( sum(NVL((select  c.notrate * closingbalance" & _
                            " from balances b where b.acno=m.acno and b.trndate='" & GetDateStringForSQL(EndDate, False) & "'" & _
                            " and b.branchcode=" & TempTable & ".branchcode)," & " NVL((select c.notrate * openingbalance" & _
                            " from balances b where b.trndate = (Select min(TrnDate) From Balances b1 where b1.acno = b.acno  " & _
                            " and b1.branchcode = b.branchcode and trndate >'" & GetDateStringForSQL(EndDate, False) & "') " & _
                            " and b.branchcode=" & TempTable & ".branchcode and b.acno = m.acno), " & _
                             "  c.notrate * NVL(a.openingbalance,0))))) -  abs( sum(NVL((select  c.notrate *  openingbalance" & _
                            " from balances b where b.acno=m.acno and b.trndate='" & GetDateStringForSQL(StartDate, False) & "'" & _
                            " and b.branchcode=" & TempTable & ".branchcode)," & " NVL((select  c.notrate * openingbalance" & _
                            " from balances b where b.trndate = (Select min(TrnDate) From Balances b1 where b1.acno = b.acno  and b1.branchcode = b.branchcode" & _
                            " and trndate >'" & GetDateStringForSQL(StartDate, False) & "') " & _
                            " and b.branchcode=" & TempTable & ".branchcode and b.acno = m.acno ), " & _
                            "  c.notrate * NVL(a.openingbalance,0))))) as openingbalance " & _
                            " from budgetaccounts m,branchglpl a ,CURRENCY C ,ACCOUNTS S  where m.acno=a.acno and a.branchcode=" & TempTable & ".branchcode AND m.acno=s.acno and s.currencycode=c.code  and " & TempTable & ".budgetid = m.budgetid  group by m.budgetid) "

                    Call ExecuteQuery(mstrSQL, True, 180)

                    ' The rows are returned sorted by budgetgroupid.
                    mstrSQL = "select * from " & TempTable & " order by budgetgroupid "
                    dt = OpenDataTable(mstrSQL, "", True)

                Else

                    TempTable = ("tmpBudgetPL" & Now.ToString("hhMMssddmm"))
                    Call DropTableExist((TempTable), True)

                    mstrSQL = " select bm.BudgetId,bm.BudgetName,bg.budgetgroupname, bm.BudgetGroupId,0.00 as PastSixMonth," & _
                    "FirstHalf,SecondHalf,b.BudgetYear,b.branchcode,0.00 as ProvExpPrev,0.00 as ProvExpEst ,bg.balancesheettype " & _
                    " into " & TempTable & "  from budgetmaster bm,budgetdetails b,BudgetAppropriation ba,budgetgroupmaster bg " & _
                    " where b.BudgetDetailId = ba.BudgetDetailId And b.BudgetId = bm.BudgetId And " & _
                    "BudgetYear = " & mYear & " and bm.budgetgroupid = bg.budgetgroupid and bg.balancesheettype in(3,4) and isnull(bg.status,0) <> 9 "

                    If mBranchCode <> HOBRANCHCODE Then
                        mstrSQL = mstrSQL & " and Branchcode = " & mBranchCode
                    End If

                    Call ExecuteQuery(mstrSQL, True, 180)

                    mstrSQL = "  update " & TempTable & _
                            "  set PastSixMonth = (select abs( sum(isnull((select  c.notrate * closingbalance" & _
                            " from balances b where b.acno=m.acno and b.trndate='" & GetDateStringForSQL(EndDate, False) & "'" & _
                            " and b.branchcode=" & TempTable & ".branchcode)," & " isnull((select c.notrate * openingbalance" & _
                            " from balances b where b.trndate = (Select min(TrnDate) From Balances b1 where b1.acno = b.acno  " & _
                            " and b1.branchcode = b.branchcode and trndate >'" & GetDateStringForSQL(EndDate, False) & "') " & _
                            " and b.branchcode=" & TempTable & ".branchcode and b.acno = m.acno), " & _
                             "  c.notrate * isnull(a.openingbalance,0))))) -  abs( sum(isnull((select  c.notrate *  openingbalance" & _
                            " from balances b where b.acno=m.acno and b.trndate='" & GetDateStringForSQL(StartDate, False) & "'" & _
                            " and b.branchcode=" & TempTable & ".branchcode)," & " isnull((select  c.notrate * openingbalance" & _
                            " from balances b where b.trndate = (Select min(TrnDate) From Balances b1 where b1.acno = b.acno  and b1.branchcode = b.branchcode" & _
                            " and trndate >'" & GetDateStringForSQL(StartDate, False) & "') " & _
                            " and b.branchcode=" & TempTable & ".branchcode and b.acno = m.acno ), " & _
                            "  c.notrate * isnull(a.openingbalance,0))))) as openingbalance " & _
                            " from budgetaccounts m,branchglpl a ,CURRENCY C ,ACCOUNTS S where m.acno=a.acno and a.branchcode=" & TempTable & ".branchcode AND m.acno=s.acno and s.currencycode=c.code  and " & TempTable & ".budgetid = m.budgetid  group by m.budgetid) "

                    Call ExecuteQuery(mstrSQL, True, 180)

                    mstrSQL = "select * from " & TempTable & " order by budgetgroupid "
                    ' Unlike the Oracle branch, this one names the returned DataTable
                    ' tmpProfitloss.
                    dt = OpenDataTable(mstrSQL, "tmpProfitloss", True)

                End If

            End If

            ' This path also covers a GetReport failure. The report is closed when it was loaded,
            ' so the caller receives no document.
            If dt.Rows.Count = 0 Then
                If clsBal.m_Report IsNot Nothing Then clsBal.m_Report.Close()
                blndata = False
                Return Nothing
            End If

            ' All rows are bound to the report's first table.
            clsBal.m_Report.Database.Tables(0).SetDataSource(dt)
            ' Failures while setting the header text are swallowed, so a report without these text
            ' objects is still returned with its data.
            Try
                CType(clsBal.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
                CType(clsBal.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserId & " / " & TerminalId
                CType(clsBal.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects("txtRepTitle"), TextObject).Text = ReportTitle
            Catch ex As Exception
            End Try
            blndata = True
            Return clsBal.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBudgetProfitLoss", g_modName, True)
        Finally
            ' This runs on the data, no-data and error paths alike, so the scratch table is
            ' removed once the report has its DataTable.
            DropTableExist((TempTable), True)
        End Try

    End Function

End Class
