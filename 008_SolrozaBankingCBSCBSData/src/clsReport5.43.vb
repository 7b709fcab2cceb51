' Builds a Crystal balance sheet or profit-and-loss report that shows current and prior-year
' balances of GL accounts, grouped under the balance-sheet head, subgroup and final-group tables.
' It first copies the currency rates for the report date and for the prior-year date into working
' tables. It then looks up the region date of the report date for the title, and writes one
' grouped result row per mapped account into a third working table. That table is converted by the
' two rate snapshots, and is optionally consolidated and scaled to thousands or millions. It is
' then read back and bound to the report, with header text set. LatestBalancesSql supplies the
' prior-year balance lookup, and the working tables must exist before the main query and the
' update statements that read them.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OracleClient
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports VB6 = Microsoft
Imports VstlCKBarcode128

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns the loaded report, or Nothing when the report file cannot be loaded or the result
    ''' has no rows. blnData is set to False on an empty result and to True on success, and is left
    ''' unchanged when the report file fails to load. pGLPL 1 selects balance-sheet heads (types 1,
    ''' 2, 5) and any other value selects profit-and-loss heads (types 3, 4). mReportOption 1 and 2
    ''' pick detail and summary titles. pGLPL 2 with mReportOption 3 uses report 10296 with schedule
    ''' grouping columns, and every other combination uses report 10115.
    ''' </summary>
    Public Function GetNRBBalSheetAndProfitLoss(ByRef blnData As Boolean, ByVal pBrCode As Integer, ByVal pFDate As Object, ByVal pGLPL As Integer, ByVal mReportOption As Short, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal dtPrYearDate As Date, Optional ByRef pCurrencyCode As String = "", Optional ByRef pConsolidated As Boolean = False, Optional ByRef pConsoleCurrency As String = "", Optional ByRef pFiguresIn As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim regionYear As Integer
        Dim tmpSQL As New StringBuilder
        Dim RptTable As New DataTable
        Dim objCallReport As New clsCallReport
        Dim datRpt As New DataTable
        Dim tmpCurrTable As String = ""
        Dim tmpPreCurrTable As String = ""
        Dim tmpCTable As String
        Dim curDate As Date
        Dim strSql As String
        Dim strRepTitle As String
        Dim sqlPre As String
        ' Bank nature decides both the shape of the region-date lookup and the sort direction of
        ' the result rows.
        Dim iNat As Short = getBankNature
        ' Divisor applied to every balance at the end; it stays 1 unless pFiguresIn asks for
        ' thousands or millions.
        Dim figuredDiv As Long
        Dim bDate As String = ""
        Dim strRegionDate As String

        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' On Oracle the suffix joins the time with a random part, so each call works on
                ' its own set of tables. On SQL Server the "#" prefix makes them session temp
                ' tables; on Oracle they are real tables that Finally drops.
                Dim tmpSuffix As String = Now.ToString("HHmmss") & Guid.NewGuid.ToString("N").Substring(0, 10)
                tmpCTable = "NRBPLandBL" & tmpSuffix
                tmpCurrTable = "Curr" & tmpSuffix
                tmpPreCurrTable = "CurrPreYearDt" & tmpSuffix
            Else
                ' All three SQL Server names share one timestamp, so the tables of one call carry
                ' the same suffix.
                tmpCTable = "#NRBPLandBL" & Now.ToString("ddMMyyhhmmss")
                tmpCurrTable = "#Curr" & Now.ToString("ddMMyyhhmmss")
                tmpPreCurrTable = "#CurrPreYearDt" & Now.ToString("ddMMyyhhmmss")
            End If

            ' The report-date rate snapshot comes from Currencyhistory for a past date and from
            ' Currency when pFDate is the working date or later. Both sources are filtered on
            ' ApplcableRateDate equal to that date. Its NotRate later converts the current-balance
            ' column.
            If CDate(pFDate) < mworkingdate Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery("create table " & tmpCurrTable & " as Select * from Currencyhistory WHERE ApplcableRateDate='" & GetDateStringForSQL(pFDate) & "'")
                Else
                    ExecuteQuery("Select * into " & tmpCurrTable & " from Currencyhistory WHERE ApplcableRateDate='" & GetDateStringForSQL(pFDate) & "'", False)
                End If
            Else
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery("create table " & tmpCurrTable & " as Select * from Currency WHERE ApplcableRateDate='" & GetDateStringForSQL(pFDate) & "'")
                Else
                    ExecuteQuery("Select * into " & tmpCurrTable & " from Currency WHERE ApplcableRateDate='" & GetDateStringForSQL(pFDate) & "'", False)
                End If
            End If

            ' The same choice for the prior-year date. This snapshot's NotRate converts the
            ' prior-year column, so the two columns can use different rates for one currency.
            If dtPrYearDate < mworkingdate Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery("create table " & tmpPreCurrTable & " as Select * from Currencyhistory WHERE ApplcableRateDate='" & GetDateStringForSQL(dtPrYearDate) & "'")
                Else
                    ExecuteQuery("Select * into " & tmpPreCurrTable & " from Currencyhistory WHERE ApplcableRateDate='" & GetDateStringForSQL(dtPrYearDate) & "'", False)
                End If
            Else
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery("create table " & tmpPreCurrTable & " as Select * from Currency WHERE ApplcableRateDate='" & GetDateStringForSQL(dtPrYearDate) & "'")
                Else
                    ExecuteQuery("Select * into " & tmpPreCurrTable & " from Currency WHERE ApplcableRateDate='" & GetDateStringForSQL(dtPrYearDate) & "'", False)
                End If
            End If

            ' Reads the region date of pFDate and, as PreviousYear, the English date whose region
            ' date is the region year followed by a 03-31 suffix. For example, with Regionyear
            ' 1400 the Islamic form builds '1400/03/31', and the other forms build ' 1400-03-31'
            ' with a leading space.
            If iNat = BankNatureEnum.Islamic_Afghani Or iNat = BankNatureEnum.Islamic_Dinar Or iNat = BankNatureEnum.Islamic_Rupee Then
                sqlPre = "Select RegionDate,(Select englishDate From regiondatemst " & _
                    "where regionDate =(Select ltrim(rtrim(cast(Regionyear as char))) + '/03/31' " & _
                    "From regiondatemst where EnglishDate ='" & GetDateStringForSQL(pFDate) & "')) PreviousYear " & _
                    "From regiondatemst where EnglishDate ='" & GetDateStringForSQL(pFDate) & "'"
            ElseIf iNat = BankNatureEnum.British Then
                sqlPre = "Select RegionDate,(Select englishDate From regiondatemst " & _
                    "where regionDate =(Select ' ' + ltrim(rtrim(cast(Regionyear as char))) + '-03-31' " & _
                    "From regiondatemst where EnglishDate ='" & GetDateStringForSQL(pFDate) & "')) PreviousYear " & _
                    "From regiondatemst where EnglishDate ='" & GetDateStringForSQL(pFDate) & "'"
            Else
                sqlPre = "Select RegionDate,(Select englishDate From regiondatemst " & _
                     "where regionDate =(Select ' ' + ltrim(rtrim(cast(Regionyear as char))) + '-03-31' " & _
                     "From regiondatemst where EnglishDate ='" & GetDateStringForSQL(pFDate) & "')) PreviousYear " & _
                     "From regiondatemst where EnglishDate ='" & GetDateStringForSQL(pFDate) & "'"
            End If
            ' Oracle needs a sized varchar2 cast and uses || for concatenation. Every '+' in the
            ' text is replaced, and here the only '+' characters are the concatenations.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sqlPre = sqlPre.Replace("cast(Regionyear as char)", "cast(Regionyear as varchar2(10))")
                sqlPre = sqlPre.Replace("+", "||")
            End If
            ' For a database type that is neither Oracle nor SQL Server, RptTable stays the empty
            ' table created above, and the title is built without a region date.
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.Oracle
                    RptTable = OpenDataTable(sqlPre, , True)
                Case EnumClass.DataBaseTypeEnum.SQLServer
                    RptTable = OpenDataTable(sqlPre)
            End Select
            ' strRegionDate is set only when pFDate has a row in regiondatemst.
            ' Every prior-year balance query below uses curDate as its cutoff.
            curDate = dtPrYearDate
            ' Only the first matching row is used. regionYear is the first four characters of the
            ' trimmed region date, converted implicitly because Option Strict is off; for example
            ' "1400/05/12" gives 1400.
            If RptTable.Rows.Count >= 1 Then
                strRegionDate = RptTable.Rows(0).Item("RegionDate")
                regionYear = strRegionDate.Trim.Substring(0, 4)
                RptTable.Rows.Clear()
                RptTable.Clear()
                RptTable = Nothing

            End If
            ' The title combines the region date with pFDate in the default Date text form.
            ' Balance sheets use DETAIL for option 1, SUMMARY for option 2 and a plain title
            ' otherwise, while profit and loss uses SUMMARY only for option 2.
            If pGLPL = 1 Then
                If mReportOption = 1 Then
                    strRepTitle = "BALANCE SHEET (DETAIL) As On : " & strRegionDate & "  " & CDate(pFDate)
                ElseIf mReportOption = 2 Then
                    strRepTitle = "BALANCE SHEET (SUMMARY) As On : " & strRegionDate & "  " & CDate(pFDate)
                Else
                    If iNat = BankNatureEnum.Islamic_Afghani Then
                        strRepTitle = " Balance Sheet As On " & strRegionDate & "   " & CDate(pFDate)
                        If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                        Else
                        End If
                    Else
                        strRepTitle = " Balance Sheet As On " & strRegionDate & "   " & CDate(pFDate)
                    End If
                End If
            Else
                If mReportOption = 2 Then
                    strRepTitle = "Profit And Loss Account  (SUMMARY) As On : " & strRegionDate & "  " & CDate(pFDate)
                Else
                    strRepTitle = " Profit And Loss Account As On " & strRegionDate & "   " & CDate(pFDate)
                End If
            End If
            ' The prior-year balances of pBrCode, joined as x on the working-date paths: each
            ' account's latest Balances row on or before curDate (with bDate empty, the cutoff
            ' is curDate). On the head-office paths pBrCode is HOBRANCHCODE.
            Dim prevBalances As String = LatestBalancesSql(IIf(bDate.Trim.Length = 0, "'" & GetDateStringForSQL(curDate) & "'", bDate.Trim), pBrCode)
            ' If GetReport fails the function returns Nothing before any SQL runs, and Finally
            ' still cleans up the rate tables.
            If pGLPL = 2 AndAlso mReportOption = 3 Then
                If objCallReport.GetReport(10296, EnumClass.RptFileTypeEnum.CrystalReportFile, True) Then
                    ' Three data paths follow. The report date equal to the working date at head
                    ' office reads GLPL, the working date at another branch reads BranchGLPL, and
                    ' an earlier date rebuilds both columns from Balances.
                    If CDate(pFDate) = mworkingdate Then
                        If pBrCode = HOBRANCHCODE Then
                            tmpSQL.Length = 0
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                ' Oracle wraps the select in CREATE TABLE AS, while SQL Server
                                ' adds INTO after the select list, so one select text serves both.
                                tmpSQL.Append("Create table " & tmpCTable & " as ")
                            End If
                            ' scheduleMainGroup puts schedules 4.18 to 4.24 in group 1 and every
                            ' other schedule, including a null one, in group 2.
                            tmpSQL.Append("Select  " & _
                                    "case when b.scheduleno = '4.18' or b.scheduleno = '4.19' or b.scheduleno = '4.20' or " & _
                                    "b.scheduleno = '4.21' or b.scheduleno = '4.22' or b.scheduleno = '4.23' or " & _
                                    "b.scheduleno = '4.24' then 1 else 2 end scheduleMainGroup, ")
                            ' scheduleGroup buckets schedules for the report: 4.18 and 4.19 give
                            ' 1, 4.20 to 4.22 give 2, 4.23 and 4.24 give 3, 4.25 gives 4, 4.26 and
                            ' 4.27 give 5, 4.28 gives 6, and anything else such as '4.30' gives
                            ' 10.
                            tmpSQL.Append(" case when b.scheduleno = '4.18' or b.scheduleno = '4.19' then 1 " & _
                                    "when b.scheduleno = '4.20' or b.scheduleno = '4.21' or b.scheduleno = '4.22' then 2 " & _
                                    "when b.scheduleno = '4.23' or b.scheduleno = '4.24' then 3 when b.scheduleno = '4.25' " & _
                                    "then 4 when b.scheduleno = '4.26' or b.scheduleno = '4.27' then 5 when " & _
                                    "b.scheduleno = '4.28' then 6 else 10 end scheduleGroup,")

                            ' ClosingBalance here is the prior-year amount taken from x, and
                            ' ClearBalance is the current GL balance. Headings with no mapped
                            ' account come through the outer joins with nulls, which the null
                            ' check turns into 0.
                            tmpSQL.Append(mReportOption & " as Reporttype, BalanceSheettype, " & GetIsNullForSQL() & "(d.ClosingBalance,0) as ClosingBalance, " & GetIsNullForSQL() & "(d.clearbalance,0) as clearbalance, " & _
                                                   "d.acno,a.code, a.descr as Group1, a.indexid Aindexid, b.subgroupcode, b.descr as Group2, b.indexid Bindexid, b.scheduleno, c.descr as  group3, " & _
                                                   "c.finalgroupcode, c.indexid Cindexid ")

                            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                                tmpSQL.Append(" into " & tmpCTable)
                            End If

                            ' Head entries a are left-joined to subgroups b, then to final groups
                            ' c, then to the mapped GL rows d. Every heading therefore appears
                            ' even when no account is mapped to it.
                            tmpSQL.Append(" from balancesheetheadentry a left outer join balancesheetsubgrpentry b on a.code = b.groupid " & _
                                    "Left outer join (Select c.* from balancesheetsubgrpentry b left outer join balancesheetfinalgroup c ")
                            tmpSQL.Append(" on c.groupid = b.groupid and b.subgroupcode = c.subgroupcode) c on c.subgroupcode = b.subgroupcode and c.groupid = b.groupid " & _
                                    "Left Outer join (Select x.ClosingBalance , FinalGroupCode, SubGroupCode, g.Acno, " & _
                                    "Name, ClearBalance From ")
                            tmpSQL.Append(" glheadfinalmapping d, GLPL g, accounts a left outer join " & _
                                    prevBalances & " x on a.acno = x.acno ")

                            ' An account with no Balances row at the cutoff keeps its current
                            ' balance; its prior-year amount becomes 0 through the null check.
                            tmpSQL.Append(" where d.glacno = g.acno and g.acno = a.acno  " & _
                             "and g.BranchCode = " & HOBRANCHCODE & " ) d on d.finalgroupcode = c.finalgroupcode " & _
                     "and c.subgroupcode = d.subgroupcode ")

                            ' Inside this branch pGLPL is always 2, so the filter is always types
                            ' 3 and 4.
                            tmpSQL.Append(" where BalanceSheettype in (" & IIf(pGLPL = 1, "1,2,5", "3,4") & ") ")
                            ' For Islamic_Afghani, types sort ascending when pGLPL is 1 and
                            ' descending otherwise, and other natures get the reverse. Here that
                            ' means descending for Islamic_Afghani and ascending for the rest. The
                            ' final read of this path sorts again by Aindexid only.
                            If iNat = BankNatureEnum.Islamic_Afghani Then
                                tmpSQL.Append(" order by Balancesheettype " & IIf(pGLPL = 1, " ", "desc") & ", a.indexid, b.indexid, c.indexid ")
                            Else
                                tmpSQL.Append(" order by Balancesheettype " & IIf(pGLPL = 1, "desc", " ") & ", a.indexid, b.indexid, c.indexid ")
                            End If
                        Else
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                tmpSQL.Append("Create table " & tmpCTable & " as ")
                            End If
                            ' The branch form of the same query: BranchGLPL rows of pBrCode supply
                            ' the current balance through g.closingbalance, and prevBalances is
                            ' also for pBrCode.
                            tmpSQL.Append("Select  " & _
                                    "case when b.scheduleno = '4.18' or b.scheduleno = '4.19' or b.scheduleno = '4.20' or " & _
                                    "b.scheduleno = '4.21' or b.scheduleno = '4.22' or b.scheduleno = '4.23' or " & _
                                    "b.scheduleno = '4.24' then 1 else 2 end scheduleMainGroup, ")
                            tmpSQL.Append("case when b.scheduleno = '4.18' or b.scheduleno = '4.19' then 1 " & _
                                    "when b.scheduleno = '4.20' or b.scheduleno = '4.21' or b.scheduleno = '4.22' then 2 " & _
                                    "when b.scheduleno = '4.23' or b.scheduleno = '4.24' then 3 when b.scheduleno = '4.25' " & _
                                    "then 4 when b.scheduleno = '4.26' or b.scheduleno = '4.27' then 5 when " & _
                                    "b.scheduleno = '4.28' then 6 else 10 end scheduleGroup,")
                            tmpSQL.Append(mReportOption & " as Reporttype,BalanceSheettype, " & GetIsNullForSQL() & "(d.ClosingBalance,0) as ClosingBalance, " & GetIsNullForSQL() & "(d.clearbalance,0) as clearbalance, " & _
                                                   "d.acno,a.code, a.descr as Group1, a.indexid Aindexid, b.subgroupcode, b.descr as Group2, b.indexid Bindexid, b.scheduleno, c.descr as  group3, " & _
                                                   "c.finalgroupcode, c.indexid Cindexid ")

                            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                                tmpSQL.Append(" into " & tmpCTable)
                            End If

                            tmpSQL.Append(" from balancesheetheadentry a left outer join balancesheetsubgrpentry b on a.code = b.groupid " & _
                                    "Left outer join (Select c.* from balancesheetsubgrpentry b left outer join balancesheetfinalgroup c ")
                            tmpSQL.Append(" on c.groupid = b.groupid and b.subgroupcode = c.subgroupcode) c on c.subgroupcode = b.subgroupcode and c.groupid = b.groupid " & _
                                    "Left Outer join (Select x.ClosingBalance , FinalGroupCode, SubGroupCode, g.Acno, " & _
                                    "Name, g.closingbalance as ClearBalance From ")
                            tmpSQL.Append(" glheadfinalmapping d, BranchGLPL g, accounts a left outer join " & _
                                    prevBalances & " x on x.acno = a.acno ")

                            tmpSQL.Append(" where d.glacno = g.acno and g.acno = a.acno  " & _
                             "and g.BranchCode = " & pBrCode & " ) d on d.finalgroupcode = c.finalgroupcode " & _
                     "and c.subgroupcode = d.subgroupcode ")

                            tmpSQL.Append(" where BalanceSheettype in (" & IIf(pGLPL = 1, "1,2,5", "3,4") & ") ")
                            If iNat = BankNatureEnum.Islamic_Afghani Then
                                ' The branch form sorts by schedule number before balance-sheet
                                ' type.
                                tmpSQL.Append(" order by b.scheduleno,Balancesheettype  " & IIf(pGLPL = 1, " ", "desc") & " , a.indexid, b.indexid, c.indexid ")
                            Else
                                tmpSQL.Append(" order by b.scheduleno,Balancesheettype  " & IIf(pGLPL = 1, "desc", " ") & " , a.indexid, b.indexid, c.indexid ")
                            End If
                        End If

                    Else

                        ' Copies the branch's Balances rows of mapped GL accounts dated on or
                        ' after pFDate, and separately on or after curDate, into two # tables. The
                        ' statements are separated by ';' and run as one batch with the main
                        ' select.
                        tmpSQL.Append(" select * into #tmpbalFromDate from balances b inner join glheadfinalmapping f  on b.acno =f.glacno where branchcode = " & pBrCode)
                        tmpSQL.Append(" and trndate >='" & GetDateStringForSQL(pFDate) & "'; ")
                        tmpSQL.Append(" select * into #tmpbalPreviousDate from balances b inner join glheadfinalmapping f  on b.acno =f.glacno where branchcode =" & pBrCode)
                        tmpSQL.Append(" and trndate >='" & GetDateStringForSQL(curDate) & "'; ")

                        tmpSQL.Append("Select  " & _
                                    "case when bsg.scheduleno = '4.18' or bsg.scheduleno = '4.19' or bsg.scheduleno = '4.20' or " & _
                                    "bsg.scheduleno = '4.21' or bsg.scheduleno = '4.22' or bsg.scheduleno = '4.23' or " & _
                                    "bsg.scheduleno = '4.24' then 1 else 2 end scheduleMainGroup, ")
                        tmpSQL.Append("case when bsg.scheduleno = '4.18' or bsg.scheduleno = '4.19' then 1 " & _
                                    "when bsg.scheduleno = '4.20' or bsg.scheduleno = '4.21' or bsg.scheduleno = '4.22' then 2 " & _
                                    "when bsg.scheduleno = '4.23' or bsg.scheduleno = '4.24' then 3 when bsg.scheduleno = '4.25' " & _
                                    "then 4 when bsg.scheduleno = '4.26' or bsg.scheduleno = '4.27' then 5 when " & _
                                    "bsg.scheduleno = '4.28' then 6 else 10 end scheduleGroup,")

                        ' Current balance: the closing balance dated exactly pFDate. Failing that,
                        ' the opening balance of the earliest later row is used, and failing that,
                        ' the account's opening balance. For example, with no row on the report
                        ' date and a later row whose opening balance is 500, the value is 500.
                        tmpSQL.Append(" 3 as Reporttype,Clearbalance=isnull((select closingbalance from #tmpbalFromDate where acno=f.glacno and branchcode=" & pBrCode & " and trndate='" & GetDateStringForSQL(pFDate) & "'), ")
                        tmpSQL.Append(" isnull((select top 1 openingbalance from #tmpbalFromDate where acno=f.glacno  and branchcode=" & pBrCode & " and trndate>'" & GetDateStringForSQL(pFDate) & "' order by trndate), ")
                        tmpSQL.Append(" (select  openingbalance from accounts where acno=f.glacno and branchcode=" & pBrCode & "))), ")

                        ' The prior-year column uses the same three-step fallback with curDate as
                        ' the date.
                        tmpSQL.Append(" closingbalance=isnull((select closingbalance from #tmpbalPreviousDate where acno=f.glacno and branchcode=" & pBrCode & " and trndate='" & GetDateStringForSQL(curDate) & "'), ")
                        tmpSQL.Append(" isnull((select top 1 openingbalance from #tmpbalPreviousDate where acno=f.glacno  and branchcode=" & pBrCode & " and trndate>'" & GetDateStringForSQL(curDate) & "' order by trndate), ")
                        tmpSQL.Append(" (select  openingbalance from accounts where acno=f.glacno and branchcode=" & pBrCode & "))), ")

                        ' Unlike the working-date paths, these are inner joins, so headings with
                        ' no mapped account produce no row.
                        tmpSQL.Append(" b.BalanceSheettype,b.code, b.descr as Group1,b.indexid Aindexid, bsg.subgroupcode, bsg.descr as Group2, bsg.indexid Bindexid, bsg.scheduleno,  ")

                        tmpSQL.Append(" bfg.descr as  group3, bfg.finalgroupcode, bfg.indexid Cindexid,glacno as acno ")
                        tmpSQL.Append(" into " & tmpCTable)

                        tmpSQL.Append("  from balancesheetheadentry  b inner join  balancesheetsubgrpentry bsg on b.code =  bsg.groupid inner join balancesheetfinalgroup bfg on  b.code =bfg.groupid and ")
                        tmpSQL.Append(" bsg.groupid =bfg.groupid and bsg.subgroupcode =bfg.subgroupcode inner  join	  glheadfinalmapping f on  b.code = f.finalgroupcode and ")
                        ' This branch always uses the profit-and-loss types 3 and 4, whatever
                        ' pGLPL holds.
                        tmpSQL.Append(" bsg.groupid =f.finalgroupcode and  bsg.subgroupcode =f.subgroupcode and b.BalanceSheettype in (3,4) ")
                        ' Without consolidation, a given currency code keeps only accounts in that
                        ' currency. The code is upper-cased and its quotes are doubled, and it is
                        ' compared with the upper-cased account currency.
                        If (pConsolidated = False AndAlso pCurrencyCode <> "") Then
                            tmpSQL.Append(" inner join accounts act on f.glacno=act.acno and upper(act.currencycode)='" & Replace(pCurrencyCode.ToUpper, "'", "''") & "' ")
                        End If
                        If iNat = BankNatureEnum.Islamic_Afghani Then
                            ' The sort uses output aliases (aindexid and others), because this
                            ' select reads different table aliases.
                            tmpSQL.Append(" order by Balancesheettype  " & IIf(pGLPL = 1, " ", "desc") & ", aindexid, bindexid, cindexid ")
                        Else
                            tmpSQL.Append(" order by Balancesheettype " & IIf(pGLPL = 1, "desc", " ") & ", aindexid, bindexid, cindexid")
                        End If
                    End If

                Else
                    ' blnData is not touched on this return.
                    GetNRBBalSheetAndProfitLoss = Nothing
                    Exit Function
                End If
            Else
                ' Report 10115 covers every case except profit and loss with option 3. It has the
                ' same three data paths without the schedule columns, and its type filter follows
                ' pGLPL.
                If objCallReport.GetReport(10115, EnumClass.RptFileTypeEnum.CrystalReportFile, True) Then
                    If CDate(pFDate) = mworkingdate Then
                        If pBrCode = HOBRANCHCODE Then
                            tmpSQL.Length = 0
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                tmpSQL.Append("Create table " & tmpCTable & " as ")
                            End If
                            ' Reporttype carries mReportOption into the report.
                            tmpSQL.Append("Select " & mReportOption & " as Reporttype, BalanceSheettype, " & GetIsNullForSQL() & "(d.ClosingBalance,0) as ClosingBalance, " & GetIsNullForSQL() & "(d.clearbalance,0) as clearbalance, " & _
                                                   "d.acno,a.code, a.descr as Group1, a.indexid Aindexid, b.subgroupcode, b.descr as Group2, b.indexid Bindexid, b.scheduleno, c.descr as  group3, " & _
                                                   "c.finalgroupcode, c.indexid Cindexid ")

                            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                                tmpSQL.Append(" into " & tmpCTable)
                            End If

                            tmpSQL.Append(" from balancesheetheadentry a left outer join balancesheetsubgrpentry b on a.code = b.groupid " & _
                                    "Left outer join (Select c.* from balancesheetsubgrpentry b left outer join balancesheetfinalgroup c ")
                            tmpSQL.Append(" on c.groupid = b.groupid and b.subgroupcode = c.subgroupcode) c on c.subgroupcode = b.subgroupcode and c.groupid = b.groupid " & _
                                    "Left Outer join (Select x.ClosingBalance , FinalGroupCode, SubGroupCode, g.Acno, " & _
                                    "Name, ClearBalance From ")
                            tmpSQL.Append(" glheadfinalmapping d, GLPL g, accounts a left outer join " & _
                                    prevBalances & " x on a.acno = x.acno ")

                            tmpSQL.Append(" where d.glacno = g.acno and g.acno = a.acno  " & _
                             "and g.BranchCode = " & HOBRANCHCODE & "  ) d on d.finalgroupcode = c.finalgroupcode " & _
                     "and c.subgroupcode = d.subgroupcode ")

                            tmpSQL.Append(" where BalanceSheettype in (" & IIf(pGLPL = 1, "1,2,5", "3,4") & ")")

                            If iNat = BankNatureEnum.Islamic_Afghani Then
                                tmpSQL.Append(" order by Balancesheettype " & IIf(pGLPL = 1, " ", "desc") & ", a.indexid, b.indexid, c.indexid ")
                            Else
                                tmpSQL.Append(" order by Balancesheettype " & IIf(pGLPL = 1, "desc", " ") & ", a.indexid, b.indexid, c.indexid")
                            End If
                        Else
                            tmpSQL.Length = 0
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                tmpSQL.Append("Create table " & tmpCTable & " as ")
                            End If
                            tmpSQL.Append("Select " & mReportOption & " as Reporttype,BalanceSheettype, " & GetIsNullForSQL() & "(d.ClosingBalance,0) as ClosingBalance, " & GetIsNullForSQL() & "(d.clearbalance,0) as clearbalance, " & _
                                                   "d.acno,a.code, a.descr as Group1, a.indexid Aindexid, b.subgroupcode, b.descr as Group2, b.indexid Bindexid, b.scheduleno, c.descr as  group3, " & _
                                                   "c.finalgroupcode, c.indexid Cindexid ")

                            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                                tmpSQL.Append(" into " & tmpCTable)
                            End If

                            tmpSQL.Append(" from balancesheetheadentry a left outer join balancesheetsubgrpentry b on a.code = b.groupid " & _
                                    "Left outer join (Select c.* from balancesheetsubgrpentry b left outer join balancesheetfinalgroup c ")
                            tmpSQL.Append(" on c.groupid = b.groupid and b.subgroupcode = c.subgroupcode) c on c.subgroupcode = b.subgroupcode and c.groupid = b.groupid " & _
                                    "Left Outer join (Select x.ClosingBalance , FinalGroupCode, SubGroupCode, g.Acno, " & _
                                    "Name, g.closingbalance as ClearBalance From ")
                            tmpSQL.Append(" glheadfinalmapping d, BranchGLPL g, accounts a left outer join " & _
                                    prevBalances & " x on x.acno = a.acno ")

                            ' Only GL rows of pBrCode contribute current balances on the branch
                            ' path.
                            tmpSQL.Append(" where d.glacno = g.acno and g.acno = a.acno and g.BranchCode = " & pBrCode & ") d on d.finalgroupcode = c.finalgroupcode " & _
                     "and c.subgroupcode = d.subgroupcode ")

                            tmpSQL.Append(" where BalanceSheettype in (" & IIf(pGLPL = 1, "1,2,5", "3,4") & ") ")
                            If iNat = BankNatureEnum.Islamic_Afghani Then
                                tmpSQL.Append(" order by Balancesheettype  " & IIf(pGLPL = 1, " ", "desc") & " , a.indexid, b.indexid, c.indexid ")
                            Else
                                tmpSQL.Append(" order by Balancesheettype " & IIf(pGLPL = 1, "desc", " ") & ", a.indexid, b.indexid, c.indexid")
                            End If
                        End If
                    Else

                        ' The historical path for report 10115 has the same fallback logic as the
                        ' schedule path, but Reporttype is mReportOption instead of a fixed 3.
                        tmpSQL.Append(" select * into #tmpbalFromDate from balances b inner join glheadfinalmapping f  on b.acno =f.glacno where branchcode = " & pBrCode)
                        tmpSQL.Append(" and trndate >='" & GetDateStringForSQL(pFDate) & "'; ")
                        tmpSQL.Append(" select * into #tmpbalPreviousDate from balances b inner join glheadfinalmapping f  on b.acno =f.glacno where branchcode =" & pBrCode)
                        tmpSQL.Append(" and trndate >='" & GetDateStringForSQL(curDate) & "'; ")
                        tmpSQL.Append(" Select " & mReportOption & " as Reporttype,Clearbalance=isnull((select closingbalance from #tmpbalFromDate where acno=f.glacno and branchcode=" & pBrCode & " and trndate='" & GetDateStringForSQL(pFDate) & "'), ")
                        tmpSQL.Append(" isnull((select top 1 openingbalance from #tmpbalFromDate where acno=f.glacno  and branchcode=" & pBrCode & " and trndate>'" & GetDateStringForSQL(pFDate) & "' order by trndate), ")
                        tmpSQL.Append(" (select  openingbalance from accounts where acno=f.glacno and branchcode=" & pBrCode & "))), ")

                        tmpSQL.Append(" closingbalance=isnull((select closingbalance from #tmpbalPreviousDate where acno=f.glacno and branchcode=" & pBrCode & " and trndate='" & GetDateStringForSQL(curDate) & "'), ")
                        tmpSQL.Append(" isnull((select top 1 openingbalance from #tmpbalPreviousDate where acno=f.glacno  and branchcode=" & pBrCode & " and trndate>'" & GetDateStringForSQL(curDate) & "' order by trndate), ")
                        tmpSQL.Append(" (select  openingbalance from accounts where acno=f.glacno and branchcode=" & pBrCode & "))), ")

                        tmpSQL.Append(" b.BalanceSheettype,b.code, b.descr as Group1,b.indexid Aindexid, bsg.subgroupcode, bsg.descr as Group2, bsg.indexid Bindexid, bsg.scheduleno,  ")

                        tmpSQL.Append(" bfg.descr as  group3, bfg.finalgroupcode, bfg.indexid Cindexid,glacno as acno ")
                        tmpSQL.Append(" into " & tmpCTable)

                        tmpSQL.Append("  from balancesheetheadentry  b inner join  balancesheetsubgrpentry bsg on b.code =  bsg.groupid inner join balancesheetfinalgroup bfg on  b.code =bfg.groupid and ")
                        tmpSQL.Append(" bsg.groupid =bfg.groupid and bsg.subgroupcode =bfg.subgroupcode inner  join	  glheadfinalmapping f on  b.code = f.finalgroupcode and ")
                        tmpSQL.Append(" bsg.groupid =f.finalgroupcode and  bsg.subgroupcode =f.subgroupcode and b.BalanceSheettype in ")
                        ' Here the type filter follows pGLPL: 1 gives (1,2,5) and anything else
                        ' gives (3,4).
                        If pGLPL = 1 Then
                            tmpSQL.Append(" (1,2,5) ")
                        Else
                            tmpSQL.Append(" (3,4) ")
                        End If
                        If (pConsolidated = False AndAlso pCurrencyCode <> "") Then
                            tmpSQL.Append(" inner join accounts act on f.glacno=act.acno and upper(act.currencycode)='" & Replace(pCurrencyCode.ToUpper, "'", "''") & "' ")
                        End If
                        If iNat = BankNatureEnum.Islamic_Afghani Then
                            tmpSQL.Append(" order by Balancesheettype  " & IIf(pGLPL = 1, " ", "desc") & ", aindexid, bindexid, cindexid ")
                        Else
                            tmpSQL.Append(" order by Balancesheettype " & IIf(pGLPL = 1, "desc", " ") & ", aindexid, bindexid, cindexid")
                        End If

                    End If

                Else
                    GetNRBBalSheetAndProfitLoss = Nothing
                    Exit Function
                End If
            End If

            ' The full statement is logged before it runs.
            AddToLog("GetNRBBalSheetAndProfitLoss", tmpSQL.ToString)

            ' One call runs the whole text, which on the historical path includes the two # table
            ' statements and the main select.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(tmpSQL.ToString)
            Else
                ExecuteQuery(tmpSQL.ToString, False)
            End If

            ' Converts both columns to base amounts. The prior-year ClosingBalance uses the
            ' prior-year rate D, and ClearBalance uses the report-date rate C; for example 100 at
            ' a NotRate of 120 gives 12000. Oracle needs a correlated subquery. The IN filter
            ' limits the update to rows whose account currency has a rate in both snapshots, so
            ' unmatched rows keep their values instead of becoming null.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSql = "update " & tmpCTable & " t set (ClosingBalance,ClearBalance)=(select t.ClosingBalance * D.NotRate, t.ClearBalance * C.NotRate " & _
                              " From Accounts A, " & tmpCurrTable & " C," & _
                              tmpPreCurrTable & " D Where t.AcNo = A.AcNo And A.CurrencyCode = C.Code And A.CurrencyCode = D.Code) " & _
                              " where t.acno in (select t.acno from  " & tmpCTable & " T, Accounts A, " & tmpCurrTable & " C," & _
                              tmpPreCurrTable & " D Where T.AcNo = A.AcNo And A.CurrencyCode = C.Code And A.CurrencyCode = D.Code) "

                ExecuteQuery(strSql)
            Else
                ' The SQL Server join form updates only rows that match an account and both rate
                ' snapshots. Heading rows with no account are not changed.
                strSql = " Update " & tmpCTable & " Set ClosingBalance = T.ClosingBalance * D.NotRate, ClearBalance = T.ClearBalance * C.NotRate " & _
                         " From " & tmpCTable & " T, Accounts A, " & tmpCurrTable & " C," & _
                         tmpPreCurrTable & " D Where T.AcNo = A.AcNo And A.CurrencyCode = C.Code And A.CurrencyCode = D.Code "
                ExecuteQuery(strSql, False)

            End If

            ' Consolidation divides each column by the target currency's rate for the same
            ' date, which reverses the conversion above. For example, 12000 at a target
            ' NotRate of 120 gives 100. If the currency has no rate row on that date, the
            ' amount stays as it is. A NotRate of 0 makes the division fail.
            If pConsoleCurrency.Trim <> "" Then
                ' The outer null check also turns a null balance into 0. Both rate lookups filter
                ' on the date again, although each snapshot already holds only that date.
                strSql = " Update " & tmpCTable & " Set ClosingBalance = " & GetIsNullForSQL() & "(ClosingBalance / " & GetIsNullForSQL() & "((Select " & _
                        "NotRate From " & tmpPreCurrTable & " Where Code = '" & _
                        Replace(pConsoleCurrency, "'", "''") & "' and ApplcableRateDate='" & GetDateStringForSQL(dtPrYearDate) & "'),1),0), ClearBalance = " & GetIsNullForSQL() & "(ClearBalance / " & GetIsNullForSQL() & "((Select " & _
                        "NotRate " & _
                        "From " & tmpCurrTable & " Where Code = '" & Replace(pConsoleCurrency, "'", "''") & "' and ApplcableRateDate='" & GetDateStringForSQL(pFDate) & "'),1),0)"

                ExecuteQuery(strSql, False)
            End If
            ' pFiguresIn 1 divides by 1000 and 2 by 1000000, so 2500000 becomes 2500 or 2.5. Any
            ' other value leaves the amounts as they are and skips the update.
            figuredDiv = 1

            If pFiguresIn = 1 Then
                figuredDiv = 1000
            ElseIf pFiguresIn = 2 Then
                figuredDiv = 1000000
            End If
            If figuredDiv > 1 Then
                strSql = " Update " & tmpCTable & " Set ClosingBalance = ClosingBalance /" & figuredDiv & ", ClearBalance = Clearbalance /" & figuredDiv
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(strSql)
                Else
                    ExecuteQuery(strSql, False)
                End If
            End If

            tmpSQL.Length = 0
            tmpSQL.Append(" Select ")

            ' The schedule report reads every column sorted by Aindexid. The other report gets a
            ' constant scheduleGroup of 0 and no sort.
            If pGLPL = 2 AndAlso mReportOption = 3 Then
                tmpSQL.Append("* from " & tmpCTable & " order by Aindexid ")
            Else
                tmpSQL.Append(" 0 scheduleGroup, " & tmpCTable & ".* from " & tmpCTable)
            End If

            datRpt = OpenDataTable(tmpSQL.ToString, , True)

            ' An empty result returns Nothing with blnData False, and Finally still removes the
            ' working tables.
            If datRpt.Rows.Count = 0 Then
                blnData = False
                GetNRBBalSheetAndProfitLoss = Nothing
                Exit Function
            End If

            ' The data is bound to the report's first table. The three text objects must exist in
            ' the first page-header section, or the lookup fails and the outer handler rethrows.
            objCallReport.m_Report.Database.Tables(0).SetDataSource(datRpt)
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRep"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strRepTitle
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & CStr(terminalid)
            ' Formula errors are ignored, so a report without these fields, or a region date that
            ' does not start with a year, still returns. For example, "1400/05/12" gives ' Year
            ' AFN (1400)' and ' Year AFN (1399)'.
            Try
                objCallReport.m_Report.DataDefinition.FormulaFields("ThisYear").Text = "' Year AFN (" & Left(strRegionDate, 4) & ")'"
                objCallReport.m_Report.DataDefinition.FormulaFields("PreviousYear").Text = "' Year AFN (" & CStr(CInt(Left(strRegionDate, 4)) - 1) & ")'"
            Catch ex As Exception
            End Try
            blnData = True
            ' The returned document is the one held by objCallReport.
            GetNRBBalSheetAndProfitLoss = objCallReport.m_Report
        Catch ex As Exception
            ' Any failure is rethrown wrapped with the method name and g_modName.
            Throw LANVOVEXError(ex, "GetNRBBalSheetAndProfitLoss", g_modName)
        Finally
            ' Runs on every exit, including the early returns. On Oracle the three working tables
            ' are dropped; on SQL Server no table is dropped and cnClose is called instead.
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.Oracle
                    DropTableExist(tmpCTable)
                    DropTableExist(tmpCurrTable)
                    DropTableExist(tmpPreCurrTable)
                Case EnumClass.DataBaseTypeEnum.SQLServer
                    cnClose()
            End Select
        End Try
    End Function

    ' A derived table of each account's latest Balances row of branch pBranchCode on or before
    ' pCutoff (SQL text: a quoted date or an expression), with its Acno and ClosingBalance.
    Private Function LatestBalancesSql(ByVal pCutoff As String, ByVal pBranchCode As Integer) As String
        ' Keeps a Balances row of the branch when its TrnDate equals the latest TrnDate for that
        ' account and branch on or before the cutoff. With rows on the 10th and 28th and a cutoff
        ' of the 31st, the 28th row is kept. An account with no row by the cutoff gives no row,
        ' and two rows on the same latest date are both returned. pCutoff is inserted as raw SQL,
        ' so a date must arrive already quoted.
        Return "(Select b1.Acno, b1.ClosingBalance From Balances b1 where b1.TrnDate = (Select Max(b2.TrnDate) From Balances b2 where b2.Acno = b1.Acno And b2.BranchCode = b1.BranchCode And b2.trndate <= " & pCutoff & ") And b1.BranchCode = " & pBranchCode & ")"
    End Function


End Class
