' Builds a Crystal Reports document for one of two ledger statements by staging balances in a
' per-call work table and binding that table to a loaded report layout. The one method first
' copies exchange rates for each comparison date into their own tables. It then builds one of
' several SELECT shapes, chosen by statement type, report option, whether the report date equals
' the working date and whether the branch is head office. After the work table is filled, balances
' are multiplied by each account's currency rate, may be divided by a consolidation currency's
' rate, may be scaled to thousands or millions, and are read back sorted. On every exit path the
' Finally block runs: on Oracle it drops the work table and the current-rate table, and on SQL
' Server it calls cnClose.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.OracleClient
Imports System.Math
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Core.iCBSFunctionUtilities
Imports System.Text

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns the filled report, or Nothing when the layout fails to load or the work table ends
    ''' up empty; blnData is set to False for the empty case and to True once data is bound. pGLPL
    ''' picks the path: ProfitLoss gets three-date comparisons, and BalanceSheet with the
    ''' TripleColumn option gets five date columns. Every other combination uses the same three-date
    ''' shape as ProfitLoss. The caller's dtAuditedDate is never used, because each branch
    ''' overwrites it from the bank year-end date. pFDate is converted with CDate wherever it is
    ''' read, so a value that is not a date fails there and is rethrown from the outer Catch.
    ''' </summary>
    Public Function GetFinalacialPositionAndComprehensive(ByRef blnData As Boolean, ByVal pBrCode As Integer, ByVal pFDate As Object, ByVal pGLPL As Integer, ByVal mReportOption As Short, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal dtPrYearDate As Date, _
                               ByVal dtAuditedDate As Date, Optional ByRef pCurrencyCode As String = "", Optional ByRef pConsolidated As Boolean = False, Optional ByRef pConsoleCurrency As String = "", Optional ByRef pFiguresIn As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' Used only as the tag for the AddToLog entry that records the main build query.
        Const cModName As String = "GetFinalacialPositionAndComprehensive"

        ' Filled through GetYearEndDate on the ProfitLoss path. One year earlier, it becomes the
        ' audited date.
        Dim dtmClosingDate As Date
        ' The same year-end lookup on the other path. One year earlier, it feeds both dtmColomn5
        ' and dtAuditedDate.
        Dim dtmStartofYear As Date

        ' Holds the main build query first. It is cleared and reused for the final read of the
        ' work table.
        Dim sSQL As New System.Text.StringBuilder
        Dim bnkNature As Short

        ' The rows handed to the report, read back from the work table after every update has run.
        Dim mdtRptData As New DataTable
        ' Loads the layout into m_Report through GetReport. That same document object is what the
        ' method returns.
        Dim cCallReport As New clsCallReport
        Dim rdoRptData As New DataTable
        ' Report title text built from the statement type and report option, later written into
        ' the txtRep header object.
        Dim sFigures As String
        ' Name of the work table that every build query fills and every later update and read
        ' targets.
        Dim sTmpTable As String
        ' Rate snapshot for pFDate. Used for ClearBalance in all conversions.
        Dim strCurrTable As String
        ' Rate snapshot for dtPrYearDate. Used for ClosingBalance in the three-date shape.
        Dim strCurrPreYearDtmTable As String
        Dim strTmpColumn2 As String
        Dim strTmpColumn3 As String
        Dim strTmpColumn4 As String
        Dim strTmpColumn5 As String
        Dim strAuditedDtmTable As String
        ' Figures-in divisor. It stays 1 unless thousands or millions are asked for.
        Dim pDivisor As Long

        ' Comparison dates for the five-column layout. They are assigned only on the
        ' non-ProfitLoss path. The five-column code runs only for BalanceSheet, so they are set
        ' whenever they are read.
        Dim dtmColumn2 As Date
        Dim dtmColumn3 As Date
        Dim dtmColumn4 As Date
        Dim dtmColomn5 As Date

        ' Nothing assigns this after it is emptied. The IIf calls that test its length therefore
        ' always fall back to the quoted dtPrYearDate literal.
        Dim strTripleColumnDate As String

        ' All names start empty. On Oracle, strAuditedDtmTable and the Column tables are never
        ' named, because only the SQL Server branch and the non-ProfitLoss branch assign them.
        strCurrTable = ""
        strCurrPreYearDtmTable = ""
        strAuditedDtmTable = ""
        strTmpColumn2 = ""
        strTmpColumn3 = ""
        strTmpColumn4 = ""
        strTmpColumn5 = ""

        ' The bank nature only decides the ascending or descending direction of the
        ' BalanceSheettype sort in the build queries.
        bnkNature = getBankNature()

        strTripleColumnDate = ""

        Dim strQuery As String
        Try
            'used to create table temp-table for NRBPLandBL
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The suffix joins the time with a random part, so each call works on its own
                ' set of tables.
                Dim tmpSuffix As String = Now.ToString("HHmmss") & Guid.NewGuid.ToString("N").Substring(0, 10)
                ' Oracle uses plain CREATE TABLE ... AS, which makes permanent tables. The work
                ' table and current-rate table are dropped again in Finally.
                sTmpTable = "NRBPLandBL" & tmpSuffix
                strCurrTable = "Curr" & tmpSuffix
                strCurrPreYearDtmTable = "CurrPreYearDt" & tmpSuffix
            Else
                ' SQL Server names carry the '#' prefix, so they are session-local temp tables.
                ' The suffix is the twelve-digit day, month, two-digit year and 12-hour time of
                ' the call.
                sTmpTable = "#NRBPLandBL" & Now.ToString("ddMMyyhhmmss")
                strCurrTable = "#Curr" & Now.ToString("ddMMyyhhmmss")
                strCurrPreYearDtmTable = "#CurrPreYearDt" & Now.ToString("ddMMyyhhmmss")
                strAuditedDtmTable = "#AuditedDt" & Now.ToString("ddMMyyhhmmss")
            End If

            ' Rates for a date before the working date are read from Currencyhistory, and rates
            ' for the working date or later from Currency. Either way only rows whose
            ' ApplcableRateDate equals pFDate are copied, so a date with no stored rates gives an
            ' empty snapshot.
            If CDate(pFDate) < mworkingdate Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The second ExecuteQuery argument is True on every Oracle call and False on
                    ' SQL Server calls, matching the DBType test around it.
                    ExecuteQuery("create table " & strCurrTable & " as Select * from Currencyhistory WHERE ApplcableRateDate='" & GetDateStringForSQL(pFDate, False) & "'", True, 180)
                Else
                    ExecuteQuery("Select * into " & strCurrTable & " from Currencyhistory WHERE ApplcableRateDate='" & GetDateStringForSQL(pFDate, False) & "'", False, 180)
                End If
            Else
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery("create table " & strCurrTable & " as Select * from Currency WHERE ApplcableRateDate='" & GetDateStringForSQL(pFDate, False) & "'", True, 180)
                Else
                    ExecuteQuery("Select * into " & strCurrTable & " from Currency WHERE ApplcableRateDate='" & GetDateStringForSQL(pFDate, False) & "'", False, 180)
                End If

            End If

            'Previous Year balances for GL PL
            If pGLPL = EnumClass.Statement.ProfitLoss Then
                ' The previous-year snapshot follows the same rule as the current one, keyed on
                ' dtPrYearDate instead of pFDate.
                If dtPrYearDate < mworkingdate Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ExecuteQuery("create table " & strCurrPreYearDtmTable & " as Select * from Currencyhistory WHERE ApplcableRateDate='" & GetDateStringForSQL(dtPrYearDate, False) & "'", True, 180)
                    Else
                        ExecuteQuery("Select * into " & strCurrPreYearDtmTable & " from Currencyhistory WHERE ApplcableRateDate='" & GetDateStringForSQL(dtPrYearDate, False) & "'", False, 180)
                    End If
                Else
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ExecuteQuery("create table " & strCurrPreYearDtmTable & " as Select * from Currency WHERE ApplcableRateDate='" & GetDateStringForSQL(dtPrYearDate, False) & "'", True, 180)
                    Else
                        ExecuteQuery("Select * into " & strCurrPreYearDtmTable & " from Currency WHERE ApplcableRateDate='" & GetDateStringForSQL(dtPrYearDate, False) & "'", False, 180)
                    End If
                End If
                ' The audited date is the bank year-end minus one year, whatever the caller passed
                ' in dtAuditedDate.
                Dim bnk As New dBankParameters
                bnk.GetYearEndDate(dtmClosingDate)
                dtAuditedDate = dtmClosingDate.AddYears(-1)

                ' The audited-date rates feed the auditedbalance conversion and the consolidation
                ' division on SQL Server.
                If dtAuditedDate < mworkingdate Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ExecuteQuery("create table " & strAuditedDtmTable & " as Select * from Currencyhistory WHERE ApplcableRateDate='" & GetDateStringForSQL(dtAuditedDate, False) & "'", True, 180)
                    Else
                        ExecuteQuery("Select * into " & strAuditedDtmTable & " from Currencyhistory WHERE ApplcableRateDate='" & GetDateStringForSQL(dtAuditedDate, False) & "'", False, 180)
                    End If

                Else
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ExecuteQuery("create table " & strAuditedDtmTable & " as Select * from Currency WHERE ApplcableRateDate='" & GetDateStringForSQL(dtAuditedDate, False) & "'", True, 180)
                    Else
                        ExecuteQuery("Select * into " & strAuditedDtmTable & " from Currency WHERE ApplcableRateDate='" & GetDateStringForSQL(dtAuditedDate, False) & "'", False, 180)
                    End If
                End If
            Else
                ' Column2 is three months before pFDate. AddMonths clamps to the last valid day,
                ' so a 31st landing in a shorter month becomes that month's last day.
                dtmColumn2 = CDate(pFDate).AddMonths(-3)
                ' These names use the '#' prefix on every database type. The SELECT INTO
                ' statements below are likewise SQL Server syntax.
                strTmpColumn2 = "#Column2" & Now.ToString("ddMMyyhhmmss")

                ' Column3 is twelve months and Column4 fifteen months before pFDate, which puts
                ' them at the same points of the prior year as pFDate and Column2.
                dtmColumn3 = CDate(pFDate).AddMonths(-12)
                strTmpColumn3 = "#Column3" & Now.ToString("ddMMyyhhmmss")

                dtmColumn4 = CDate(pFDate).AddMonths(-15)
                strTmpColumn4 = "#Column4" & Now.ToString("ddMMyyhhmmss")

                ' Column5 is the bank year-end minus one year and doubles as the audited date,
                ' which labels Column5 in the report.
                Dim bnk As New dBankParameters
                bnk.GetYearEndDate(dtmStartofYear)
                dtmColomn5 = dtmStartofYear.AddYears(-1)
                dtAuditedDate = dtmColomn5
                strTmpColumn5 = "#Column5" & Now.ToString("ddMMyyhhmmss")

                ' Each comparison date gets its own snapshot, read from Currencyhistory regardless
                ' of whether the date is before the working date.
                ExecuteQuery("Select * into " & strTmpColumn2 & " from Currencyhistory WHERE ApplcableRateDate='" & GetDateStringForSQL(dtmColumn2, False) & "'", False, 180)
                ExecuteQuery("Select * into " & strTmpColumn3 & " from Currencyhistory WHERE ApplcableRateDate='" & GetDateStringForSQL(dtmColumn3, False) & "'", False, 180)
                ExecuteQuery("Select * into " & strTmpColumn4 & " from Currencyhistory WHERE ApplcableRateDate='" & GetDateStringForSQL(dtmColumn4, False) & "'", False, 180)
                ExecuteQuery("Select * into " & strTmpColumn5 & " from Currencyhistory WHERE ApplcableRateDate='" & GetDateStringForSQL(dtmColomn5, False) & "'", False, 180)
            End If

            ' Builds the title from pFDate as two-digit day, full month name and four-digit year.
            ' ProfitLoss gets the financial-position wording, and everything else gets the
            ' comprehensive-income wording.
            If pGLPL = EnumClass.Statement.ProfitLoss Then
                If mReportOption = EnumClass.ReportOption.DetailedReport Then
                    sFigures = " STATEMENT OF FINANCIAL POSITION (DETAIL) As On : " & CDate(pFDate).ToString("dd") & " " & MonthName(CDate(pFDate).Month) & " " & CDate(pFDate).ToString("yyyy")
                ElseIf mReportOption = EnumClass.ReportOption.Summary Then
                    sFigures = " STATEMENT OF FINANCIAL POSITION (SUMMARY) As On : " & CDate(pFDate).ToString("dd") & " " & MonthName(CDate(pFDate).Month) & " " & CDate(pFDate).ToString("yyyy")
                Else
                    sFigures = " STATEMENT OF FINANCIAL POSITION AT " & CDate(pFDate).ToString("dd") & " " & MonthName(CDate(pFDate).Month) & " " & CDate(pFDate).ToString("yyyy")
                End If
            Else
                If mReportOption = EnumClass.ReportOption.DetailedReport Then
                    sFigures = " STATEMENT OF COMPREHENSIVE INCOME FOR PERIOD ENDED (DETAIL) As On : " & CDate(pFDate).ToString("dd") & " " & MonthName(CDate(pFDate).Month) & " " & CDate(pFDate).ToString("yyyy")
                ElseIf mReportOption = EnumClass.ReportOption.Summary Then
                    sFigures = " STATEMENT OF COMPREHENSIVE INCOME FOR PERIOD ENDED (SUMMARY) As On : " & CDate(pFDate).ToString("dd") & " " & MonthName(CDate(pFDate).Month) & " " & CDate(pFDate).ToString("yyyy")
                Else
                    sFigures = " STATEMENT OF COMPREHENSIVE INCOME FOR PERIOD ENDED " & CDate(pFDate).ToString("dd") & " " & MonthName(CDate(pFDate).Month) & " " & CDate(pFDate).ToString("yyyy")
                End If
            End If

            ' The five-column shape. ClearBalance holds pFDate and column2 to column5 hold the
            ' four comparison dates, all sharing the scheduleMainGroup and scheduleGroup columns.
            If pGLPL = EnumClass.Statement.BalanceSheet AndAlso mReportOption = EnumClass.ReportOption.TripleColumn Then
                ' Loads the layout for this shape. If loading fails the method returns Nothing at
                ' once, and the Finally block still runs.
                If cCallReport.GetReport(13556, EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                    ' On the working date, ClearBalance comes straight from the live ledger
                    ' tables. Other dates rebuild every value from the balances history.
                    If CDate(pFDate) = mworkingdate Then
                        ' Head office reads the GLPL table filtered to HOBRANCHCODE. Any other
                        ' branch reads BranchGLPL for pBrCode.
                        If pBrCode = HOBRANCHCODE Then
                            sSQL.Length = 0

                            ' Oracle wraps the SELECT as CREATE TABLE ... AS at the front. SQL
                            ' Server puts INTO after the select list, which is why the target name
                            ' is appended in two different places.
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                sSQL.Append("Create table " & sTmpTable & " as ")
                            End If


                            ' Schedules 4.18 through 4.24 form main group 1 and every other
                            ' schedule, including a null one, forms group 2. For example, '4.21'
                            ' gives main group 1.
                            sSQL.Append(" Select  case when b.scheduleno = '4.18' or b.scheduleno = '4.19' or b.scheduleno = '4.20' or b.scheduleno = '4.21' or b.scheduleno = '4.22' or b.scheduleno = '4.23' or b.scheduleno = '4.24' then 1 else 2 end scheduleMainGroup, ")
                            ' Each schedule is mapped to a subgroup 1 to 6, and anything unlisted
                            ' gets 10. For example, '4.20' gives 2, '4.27' gives 5 and '4.30'
                            ' gives 10.
                            sSQL.Append(" case when b.scheduleno = '4.18' or b.scheduleno = '4.19' then 1 when b.scheduleno = '4.20' or b.scheduleno = '4.21' or b.scheduleno = '4.22' then 2 when b.scheduleno = '4.23' or b.scheduleno = '4.24' then 3 when b.scheduleno = '4.25' then 4 when b.scheduleno = '4.26' or b.scheduleno = '4.27' then 5 when b.scheduleno = '4.28' then 6 else 10 end scheduleGroup,")
                            ' The report option number is written into every row as Reporttype.
                            ' Null balances from unmatched joins become 0 through the database's
                            ' null-replacement function.
                            sSQL.Append("" & mReportOption & " as Reporttype, BalanceSheettype, " & GetIsNullForSQL & "(d.clearbalance,0) as clearbalance, " & GetIsNullForSQL & "(d.column2,0) as column2, " & GetIsNullForSQL & "(d.column3,0) as column3, " & GetIsNullForSQL & "(d.column4,0) as column4, " & GetIsNullForSQL & "(d.column5,0) as column5, d.acno,a.code, a.descr as Group1, a.indexid Aindexid, b.subgroupcode, b.descr as Group2, b.indexid Bindexid, b.scheduleno, c.descr as  group3, c.finalgroupcode, c.indexid Cindexid ")


                            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                                sSQL.Append(" into " & sTmpTable)
                            End If

                            ' Left joins run from heading to subgroup to final group, so headings
                            ' and groups with no mapped account still appear, with a null acno and
                            ' zero balances.
                            sSQL.Append(" from balancesheetheadentry a left outer join balancesheetsubgrpentry b on a.code = b.groupid ")
                            sSQL.Append("Left outer join (Select c.* from balancesheetsubgrpentry b left outer join balancesheetfinalgroup c ")
                            sSQL.Append(" on c.groupid = b.groupid and b.subgroupcode = c.subgroupcode) ")
                            sSQL.Append("c on c.subgroupcode = b.subgroupcode and c.groupid = b.groupid ")
                            sSQL.Append("Left Outer join ")

                            ' The derived table d pairs each mapped GL account with its current
                            ' balance and the four latest-on-or-before balances.
                            sSQL.Append("(Select FinalGroupCode, SubGroupCode, g.Acno, Name, ClearBalance,c2.closingbalance column2,c3.closingbalance column3,c4.closingbalance column4,c5.closingbalance column5 From ")
                            ' The left joins attach to accounts a, the last table in the comma
                            ' list, so their ON clauses can refer only to a.
                            sSQL.Append(" glheadfinalmapping d, GLPL g, accounts a  ")
                            ' Max(TrnDate) is taken per account and branch. An account with no row
                            ' on or before that day gets a null,
                            ' which GetIsNullForSQL turns into 0.
                            sSQL.Append(" left outer join " & LatestBalancesSql("'" & GetDateStringForSQL(dtmColumn2, False) & "'", HOBRANCHCODE) & " c2 on a.acno = c2.acno ")
                            sSQL.Append(" left outer join " & LatestBalancesSql("'" & GetDateStringForSQL(dtmColumn3, False) & "'", HOBRANCHCODE) & " c3 on a.acno = c3.acno ")
                            sSQL.Append(" left outer join " & LatestBalancesSql("'" & GetDateStringForSQL(dtmColumn4, False) & "'", HOBRANCHCODE) & " c4 on a.acno = c4.acno ")
                            sSQL.Append(" left outer join " & LatestBalancesSql("'" & GetDateStringForSQL(dtmColomn5, False) & "'", HOBRANCHCODE) & " c5 on a.acno = c5.acno ")
                            ' The ledger rows are limited to HOBRANCHCODE, and the same branch
                            ' code is passed to every balance lookup above.
                            sSQL.Append(" where d.glacno = g.acno and g.acno = a.acno  and g.BranchCode = " & HOBRANCHCODE & " ) d ")
                            sSQL.Append(" on d.finalgroupcode = c.finalgroupcode and c.subgroupcode = d.subgroupcode ")
                            ' On this path pGLPL is always BalanceSheet, so the filter always
                            ' resolves to types 3 and 4.
                            sSQL.Append(" where BalanceSheettype in (" & IIf(pGLPL = EnumClass.Statement.ProfitLoss, "1,2,5", "3,4") & ") ")
                            ' Co-operative banks sort BalanceSheettype descending here and other
                            ' banks ascending. The final read sorts again by BalanceSheettype and
                            ' code, and that later ordering is the one the report receives.
                            If bnkNature = BankNatureEnum.CoOperativeBank Then
                                sSQL.Append(" order by Balancesheettype " & IIf(pGLPL = EnumClass.Statement.ProfitLoss, " ", "desc") & ", a.indexid, b.indexid, c.indexid ")
                            Else
                                sSQL.Append(" order by Balancesheettype " & IIf(pGLPL = EnumClass.Statement.ProfitLoss, "desc", " ") & ", a.indexid, b.indexid, c.indexid ")
                            End If
                        Else

                            ' The same query shape for a single branch. Every ledger and balance
                            ' lookup uses pBrCode.
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                sSQL.Append("Create table " & sTmpTable & " as ")
                            End If

                            sSQL.Append("Select  case when b.scheduleno = '4.18' or b.scheduleno = '4.19' or b.scheduleno = '4.20' or b.scheduleno = '4.21' or b.scheduleno = '4.22' or b.scheduleno = '4.23' or b.scheduleno = '4.24' then 1 else 2 end scheduleMainGroup, ")
                            sSQL.Append("case when b.scheduleno = '4.18' or b.scheduleno = '4.19' then 1 when b.scheduleno = '4.20' or b.scheduleno = '4.21' or b.scheduleno = '4.22' then 2 when b.scheduleno = '4.23' or b.scheduleno = '4.24' then 3 when b.scheduleno = '4.25' then 4 when b.scheduleno = '4.26' or b.scheduleno = '4.27' then 5 when b.scheduleno = '4.28' then 6 else 10 end scheduleGroup,")

                            sSQL.Append(mReportOption & " as Reporttype,BalanceSheettype, " & GetIsNullForSQL & "(d.clearbalance,0) as clearbalance, " & GetIsNullForSQL & "(d.column2,0) as column2, " & GetIsNullForSQL & "(d.column3,0) as column3, " & GetIsNullForSQL & "(d.column4,0) as column4, " & GetIsNullForSQL & "(d.column5,0) as column5, d.acno,a.code, a.descr as Group1, a.indexid Aindexid, b.subgroupcode, b.descr as Group2, b.indexid Bindexid, b.scheduleno, c.descr as  group3, c.finalgroupcode, c.indexid Cindexid ")

                            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                                sSQL.Append(" into " & sTmpTable)
                            End If

                            sSQL.Append(" from balancesheetheadentry a left outer join balancesheetsubgrpentry b on a.code = b.groupid ")
                            sSQL.Append("Left outer join (Select c.* from balancesheetsubgrpentry b left outer join balancesheetfinalgroup c ")
                            sSQL.Append(" on c.groupid = b.groupid and b.subgroupcode = c.subgroupcode) ")
                            sSQL.Append("c on c.subgroupcode = b.subgroupcode and c.groupid = b.groupid ")
                            sSQL.Append("Left Outer join ")

                            ' BranchGLPL's closingbalance is aliased as ClearBalance, so both
                            ' branch variants give the later updates the same column names.
                            sSQL.Append("(Select  FinalGroupCode, SubGroupCode, g.Acno, Name, g.closingbalance as ClearBalance,c2.closingbalance column2,c3.closingbalance column3,c4.closingbalance column4,c5.closingbalance column5 From ")
                            sSQL.Append(" glheadfinalmapping d, BranchGLPL g, accounts a  ")
                            sSQL.Append(" left outer join " & LatestBalancesSql("'" & GetDateStringForSQL(dtmColumn2, False) & "'", pBrCode) & " c2 on c2.acno = a.acno ")
                            sSQL.Append(" left outer join " & LatestBalancesSql("'" & GetDateStringForSQL(dtmColumn3, False) & "'", pBrCode) & " c3 on c3.acno = a.acno ")
                            sSQL.Append(" left outer join " & LatestBalancesSql("'" & GetDateStringForSQL(dtmColumn4, False) & "'", pBrCode) & " c4 on c4.acno = a.acno ")
                            sSQL.Append(" left outer join " & LatestBalancesSql("'" & GetDateStringForSQL(dtmColomn5, False) & "'", pBrCode) & " c5 on c5.acno = a.acno ")
                            sSQL.Append(" where d.glacno = g.acno and g.acno = a.acno  and g.BranchCode = " & pBrCode & " ) d ")
                            sSQL.Append(" on d.finalgroupcode = c.finalgroupcode and c.subgroupcode = d.subgroupcode ")
                            sSQL.Append(" where BalanceSheettype in (" & IIf(pGLPL = EnumClass.Statement.ProfitLoss, "1,2,5", "3,4") & ") ")
                            If bnkNature = BankNatureEnum.CoOperativeBank Then
                                ' The branch variant puts b.scheduleno ahead of BalanceSheettype
                                ' in its sort. The final read re-sorts all the same.
                                sSQL.Append(" order by b.scheduleno,Balancesheettype  " & IIf(pGLPL = EnumClass.Statement.ProfitLoss, " ", "desc") & " , a.indexid, b.indexid, c.indexid ")
                            Else
                                sSQL.Append(" order by b.scheduleno,Balancesheettype  " & IIf(pGLPL = EnumClass.Statement.ProfitLoss, "desc", " ") & " , a.indexid, b.indexid, c.indexid ")
                            End If
                        End If
                    Else


                        ' Historical-date path, sent as one batch. Each '#tmpbal' table copies the
                        ' branch's mapped balance rows dated on or after one comparison date,
                        ' which is all the lookups below need.
                        sSQL.Append(" select * into #tmpbalFromDate from balances b inner join glheadfinalmapping f  on b.acno =f.glacno where branchcode = " & pBrCode)
                        sSQL.Append(" and trndate >='" & GetDateStringForSQL(CDate(pFDate), False) & "'; ")

                        sSQL.Append(" select * into #tmpbalColumn2Date from balances b inner join glheadfinalmapping f  on b.acno =f.glacno where branchcode =" & pBrCode)
                        sSQL.Append(" and trndate >='" & GetDateStringForSQL(dtmColumn2, False) & "'; ")

                        sSQL.Append(" select * into #tmpbalColumn3Date from balances b inner join glheadfinalmapping f  on b.acno =f.glacno where branchcode =" & pBrCode)
                        sSQL.Append(" and trndate >='" & GetDateStringForSQL(dtmColumn3, False) & "'; ")

                        sSQL.Append(" select * into #tmpbalColumn4Date from balances b inner join glheadfinalmapping f  on b.acno =f.glacno where branchcode =" & pBrCode)
                        sSQL.Append(" and trndate >='" & GetDateStringForSQL(dtmColumn4, False) & "'; ")

                        sSQL.Append(" select * into #tmpbalColumn5Date from balances b inner join glheadfinalmapping f  on b.acno =f.glacno where branchcode =" & pBrCode)
                        sSQL.Append(" and trndate >='" & GetDateStringForSQL(dtmColomn5, False) & "'; ")

                        ' Here bsg is the subgroup alias and b the heading alias. This differs
                        ' from the earlier statements in the same batch, where b is the balances
                        ' table.
                        sSQL.Append("Select  case when bsg.scheduleno = '4.18' or bsg.scheduleno = '4.19' or bsg.scheduleno = '4.20' or bsg.scheduleno = '4.21' or bsg.scheduleno = '4.22' or bsg.scheduleno = '4.23' or bsg.scheduleno = '4.24' then 1 else 2 end scheduleMainGroup, ")
                        sSQL.Append("case when bsg.scheduleno = '4.18' or bsg.scheduleno = '4.19' then 1 when bsg.scheduleno = '4.20' or bsg.scheduleno = '4.21' or bsg.scheduleno = '4.22' then 2 when bsg.scheduleno = '4.23' or bsg.scheduleno = '4.24' then 3 when bsg.scheduleno = '4.25' then 4 when bsg.scheduleno = '4.26' or bsg.scheduleno = '4.27' then 5 when bsg.scheduleno = '4.28' then 6 else 10 end scheduleGroup,")
                        ' Each balance falls back three ways. First comes the closing balance on
                        ' the exact date. Failing that, it takes the opening balance of the
                        ' earliest later row, then the account's opening balance. For example,
                        ' with no row on pFDate but a later row opening at 500, Clearbalance is
                        ' 500.
                        sSQL.Append(" 3 as Reporttype,Clearbalance=isnull((select closingbalance from #tmpbalFromDate where acno=f.glacno and branchcode=" & pBrCode & " and trndate='" & GetDateStringForSQL(CDate(pFDate), False) & "'), ")
                        sSQL.Append(" isnull((select top 1 openingbalance from #tmpbalFromDate where acno=f.glacno  and branchcode=" & pBrCode & " and trndate>'" & GetDateStringForSQL(CDate(pFDate), False) & "' order by trndate), ")
                        sSQL.Append(" (select  openingbalance from accounts where acno=f.glacno and branchcode=" & pBrCode & "))), ")
                        sSQL.Append(" column2=isnull((select closingbalance from #tmpbalcolumn2Date where acno=f.glacno and branchcode=" & pBrCode & " and trndate='" & GetDateStringForSQL(dtmColumn2, False) & "'), ")
                        sSQL.Append(" isnull((select top 1 openingbalance from #tmpbalcolumn2Date where acno=f.glacno  and branchcode=" & pBrCode & " and trndate>'" & GetDateStringForSQL(dtmColumn2, False) & "' order by trndate), ")
                        sSQL.Append(" (select  openingbalance from accounts where acno=f.glacno and branchcode=" & pBrCode & "))), ")
                        sSQL.Append(" column3=isnull((select closingbalance from #tmpbalcolumn3Date where acno=f.glacno and branchcode=" & pBrCode & " and trndate='" & GetDateStringForSQL(dtmColumn3, False) & "'), ")
                        sSQL.Append(" isnull((select top 1 openingbalance from #tmpbalcolumn3Date where acno=f.glacno  and branchcode=" & pBrCode & " and trndate>'" & GetDateStringForSQL(dtmColumn3, False) & "' order by trndate), ")
                        sSQL.Append(" (select  openingbalance from accounts where acno=f.glacno and branchcode=" & pBrCode & "))), ")
                        sSQL.Append(" column4=isnull((select closingbalance from #tmpbalcolumn4Date where acno=f.glacno and branchcode=" & pBrCode & " and trndate='" & GetDateStringForSQL(dtmColumn4, False) & "'), ")
                        sSQL.Append(" isnull((select top 1 openingbalance from #tmpbalcolumn4Date where acno=f.glacno  and branchcode=" & pBrCode & " and trndate>'" & GetDateStringForSQL(dtmColumn4, False) & "' order by trndate), ")
                        sSQL.Append(" (select  openingbalance from accounts where acno=f.glacno and branchcode=" & pBrCode & "))), ")
                        sSQL.Append(" column5=isnull((select closingbalance from #tmpbalcolumn5Date where acno=f.glacno and branchcode=" & pBrCode & " and trndate='" & GetDateStringForSQL(dtmColomn5, False) & "'), ")
                        sSQL.Append(" isnull((select top 1 openingbalance from #tmpbalcolumn5Date where acno=f.glacno  and branchcode=" & pBrCode & " and trndate>'" & GetDateStringForSQL(dtmColomn5, False) & "' order by trndate), ")
                        sSQL.Append(" (select  openingbalance from accounts where acno=f.glacno and branchcode=" & pBrCode & "))), ")
                        ' The heading's BalanceSheettype and code feed the final sort. glacno is
                        ' renamed acno so the currency updates can join on AcNo.
                        sSQL.Append(" b.BalanceSheettype,b.code, b.descr as Group1,b.indexid Aindexid, bsg.subgroupcode, bsg.descr as Group2, bsg.indexid Bindexid, bsg.scheduleno,  ")

                        sSQL.Append(" bfg.descr as  group3, bfg.finalgroupcode, bfg.indexid Cindexid,glacno as acno ")
                        ' The historical shape always uses SQL Server's SELECT INTO, even when
                        ' DBType is Oracle.
                        sSQL.Append(" into " & sTmpTable)


                        ' Inner joins here keep only final groups that have mapped accounts, so
                        ' headings without accounts are absent, unlike the working-date path. The
                        ' type filter is fixed at 3 and 4.
                        sSQL.Append("  from balancesheetheadentry  b inner join  balancesheetsubgrpentry bsg on b.code =  bsg.groupid inner join balancesheetfinalgroup bfg on  b.code =bfg.groupid and ")

                        sSQL.Append(" bsg.groupid =bfg.groupid and bsg.subgroupcode =bfg.subgroupcode inner  join" & vbTab & "  glheadfinalmapping f on  b.code = f.finalgroupcode and ")
                        sSQL.Append(" bsg.groupid =f.finalgroupcode and  bsg.subgroupcode =f.subgroupcode and b.BalanceSheettype in (3,4) ")

                        ' Outside consolidation, a non-empty currency code keeps only accounts in
                        ' that currency. The comparison is case-insensitive, and quotes are
                        ' doubled, so o'x matches 'O''X'.
                        If pConsolidated = False AndAlso pCurrencyCode <> "" Then
                            sSQL.Append(" inner join accounts act on f.glacno=act.acno and upper(act.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "' ")
                        End If


                        ' The sort terms name the select-list aliases aindexid, bindexid and
                        ' cindexid rather than the table columns.
                        If bnkNature = BankNatureEnum.CoOperativeBank Then
                            sSQL.Append(" order by Balancesheettype  " & IIf(pGLPL = EnumClass.Statement.ProfitLoss, " ", "desc") & ", aindexid, bindexid, cindexid ")
                        Else
                            sSQL.Append(" order by Balancesheettype " & IIf(pGLPL = EnumClass.Statement.ProfitLoss, "desc", " ") & ", aindexid, bindexid, cindexid")
                        End If
                    End If
                Else
                    Return Nothing
                End If

            Else
                ' The three-date shape. ClosingBalance holds dtPrYearDate, clearbalance holds
                ' pFDate and auditedbalance holds the audited date.
                If cCallReport.GetReport(13555, EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                    If CDate(pFDate) = mworkingdate Then
                        If pBrCode = HOBRANCHCODE Then
                            sSQL.Length = 0

                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                sSQL.Append("Create table " & sTmpTable & " as ")
                            End If
                            ' This shape has no schedule grouping columns. The final read adds a
                            ' constant scheduleGroup of 0 so the layout still gets that column.
                            sSQL.Append("Select " & mReportOption & " as Reporttype, BalanceSheettype, " & GetIsNullForSQL & "(d.ClosingBalance,0) as ClosingBalance, " & GetIsNullForSQL & "(d.clearbalance,0) as clearbalance, " & GetIsNullForSQL & "(d.auditedbalance,0) as auditedbalance, d.acno,a.code, a.descr as Group1, a.indexid Aindexid, b.subgroupcode, b.descr as Group2, b.indexid Bindexid, b.scheduleno, c.descr as  group3, c.finalgroupcode, c.indexid Cindexid ")

                            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                                sSQL.Append(" into " & sTmpTable)
                            End If

                            sSQL.Append(" from balancesheetheadentry a left outer join balancesheetsubgrpentry b on a.code = b.groupid ")
                            sSQL.Append("Left outer join (Select c.* from balancesheetsubgrpentry b left outer join balancesheetfinalgroup c ")
                            sSQL.Append(" on c.groupid = b.groupid and b.subgroupcode = c.subgroupcode) ")
                            sSQL.Append("c on c.subgroupcode = b.subgroupcode and c.groupid = b.groupid ")
                            sSQL.Append("Left Outer join ")

                            sSQL.Append("(Select x.ClosingBalance , FinalGroupCode, SubGroupCode, g.Acno, Name, ClearBalance,au.closingbalance auditedbalance From ")
                            ' x is the latest balance on or before dtPrYearDate and becomes
                            ' ClosingBalance. au does the same for the audited date.
                            sSQL.Append(" glheadfinalmapping d, GLPL g, accounts a left outer join " & LatestBalancesSql(IIf(strTripleColumnDate.Trim.Length = 0, "'" & GetDateStringForSQL(dtPrYearDate, False) & "'", strTripleColumnDate.Trim), HOBRANCHCODE) & " x on a.acno = x.acno ")
                            sSQL.Append(" left outer join " & LatestBalancesSql("'" & GetDateStringForSQL(dtAuditedDate, False) & "'", HOBRANCHCODE) & " au on a.acno = au.acno ")
                            sSQL.Append(" where d.glacno = g.acno and g.acno = a.acno  and g.BranchCode = " & HOBRANCHCODE & "  ) d ")
                            sSQL.Append(" on d.finalgroupcode = c.finalgroupcode and c.subgroupcode = d.subgroupcode ")
                            sSQL.Append(" where BalanceSheettype in (" & IIf(pGLPL = EnumClass.Statement.ProfitLoss, "1,2,5", "3,4") & ")")

                            If bnkNature = BankNatureEnum.CoOperativeBank Then
                                sSQL.Append(" order by Balancesheettype " & IIf(pGLPL = EnumClass.Statement.ProfitLoss, " ", "desc") & ", a.indexid, b.indexid, c.indexid ")
                            Else
                                sSQL.Append(" order by Balancesheettype " & IIf(pGLPL = EnumClass.Statement.ProfitLoss, "desc", " ") & ", a.indexid, b.indexid, c.indexid")
                            End If
                        Else
                            ' This branch clears the builder like the others. Nothing has been
                            ' appended before it on any path.
                            sSQL.Length = 0

                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                sSQL.Append("Create table " & sTmpTable & " as ")
                            End If
                            sSQL.Append("Select " & mReportOption & " as Reporttype,BalanceSheettype, " & GetIsNullForSQL & "(d.ClosingBalance,0) as ClosingBalance, " & GetIsNullForSQL & "(d.clearbalance,0) as clearbalance, " & GetIsNullForSQL & "(d.auditedbalance,0) as auditedbalance, d.acno,a.code, a.descr as Group1, a.indexid Aindexid, b.subgroupcode, b.descr as Group2, b.indexid Bindexid, b.scheduleno, c.descr as  group3, c.finalgroupcode, c.indexid Cindexid ")

                            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                                sSQL.Append(" into " & sTmpTable)
                            End If

                            sSQL.Append(" from balancesheetheadentry a left outer join balancesheetsubgrpentry b on a.code = b.groupid ")

                            sSQL.Append("Left outer join (Select c.* from balancesheetsubgrpentry b left outer join balancesheetfinalgroup c ")
                            sSQL.Append(" on c.groupid = b.groupid and b.subgroupcode = c.subgroupcode) ")
                            sSQL.Append("c on c.subgroupcode = b.subgroupcode and c.groupid = b.groupid ")
                            sSQL.Append("Left Outer join ")

                            ' Branch-level ledger closing balance stands in for ClearBalance,
                            ' matching the head-office column names.
                            sSQL.Append("(Select x.ClosingBalance , FinalGroupCode, SubGroupCode, g.Acno, Name, g.closingbalance as ClearBalance,au.closingbalance auditedbalance From ")
                            sSQL.Append(" glheadfinalmapping d, BranchGLPL g, accounts a left outer join " & LatestBalancesSql(IIf(strTripleColumnDate.Trim.Length = 0, "'" & GetDateStringForSQL(dtPrYearDate, False) & "'", strTripleColumnDate.Trim), pBrCode) & " x on x.acno = a.acno ")
                            sSQL.Append(" left outer join " & LatestBalancesSql("'" & GetDateStringForSQL(dtAuditedDate, False) & "'", pBrCode) & " au on au.acno = a.acno ")
                            sSQL.Append(" where d.glacno = g.acno and g.acno = a.acno and g.BranchCode = " & pBrCode & ") d ")
                            sSQL.Append(" on d.finalgroupcode = c.finalgroupcode and c.subgroupcode = d.subgroupcode ")
                            sSQL.Append(" where BalanceSheettype in (" & IIf(pGLPL = EnumClass.Statement.ProfitLoss, "1,2,5", "3,4") & ") ")
                            If bnkNature = BankNatureEnum.CoOperativeBank Then
                                sSQL.Append(" order by Balancesheettype  " & IIf(pGLPL = EnumClass.Statement.ProfitLoss, " ", "desc") & " , a.indexid, b.indexid, c.indexid ")
                            Else
                                sSQL.Append(" order by Balancesheettype " & IIf(pGLPL = EnumClass.Statement.ProfitLoss, "desc", " ") & ", a.indexid, b.indexid, c.indexid")
                            End If
                        End If

                    Else
                        ' The same three-way fallback as the five-column history path, applied to
                        ' pFDate, dtPrYearDate and the audited date.
                        sSQL.Append(" select * into #tmpbalFromDate from balances b inner join glheadfinalmapping f  on b.acno =f.glacno where branchcode = " & pBrCode)
                        sSQL.Append(" and trndate >='" & GetDateStringForSQL(CDate(pFDate), False) & "'; ")

                        sSQL.Append(" select * into #tmpbalPreviousDate from balances b inner join glheadfinalmapping f  on b.acno =f.glacno where branchcode =" & pBrCode)
                        sSQL.Append(" and trndate >='" & GetDateStringForSQL(dtPrYearDate, False) & "'; ")

                        sSQL.Append(" select * into #tmpbalAuditedDate from balances b inner join glheadfinalmapping f  on b.acno =f.glacno where branchcode =" & pBrCode)
                        sSQL.Append(" and trndate >='" & GetDateStringForSQL(dtAuditedDate, False) & "'; ")

                        ' Reporttype comes from mReportOption here. The five-column history path
                        ' writes a fixed 3 instead.
                        sSQL.Append(" Select " & mReportOption & " as Reporttype,Clearbalance=isnull((select closingbalance from #tmpbalFromDate where acno=f.glacno and branchcode=" & pBrCode & " and trndate='" & GetDateStringForSQL(CDate(pFDate), False) & "'), ")
                        sSQL.Append(" isnull((select top 1 openingbalance from #tmpbalFromDate where acno=f.glacno  and branchcode=" & pBrCode & " and trndate>'" & GetDateStringForSQL(CDate(pFDate), False) & "' order by trndate), ")
                        sSQL.Append(" (select  openingbalance from accounts where acno=f.glacno and branchcode=" & pBrCode & "))), ")
                        ' ClosingBalance is the previous-year figure. It falls back to the first
                        ' later opening balance and then to the account's opening balance.
                        sSQL.Append(" closingbalance=isnull((select closingbalance from #tmpbalPreviousDate where acno=f.glacno and branchcode=" & pBrCode & " and trndate='" & GetDateStringForSQL(dtPrYearDate, False) & "'), ")
                        sSQL.Append(" isnull((select top 1 openingbalance from #tmpbalPreviousDate where acno=f.glacno  and branchcode=" & pBrCode & " and trndate>'" & GetDateStringForSQL(dtPrYearDate, False) & "' order by trndate), ")
                        sSQL.Append(" (select  openingbalance from accounts where acno=f.glacno and branchcode=" & pBrCode & "))), ")
                        sSQL.Append(" auditedbalance=isnull((select closingbalance from #tmpbalAuditedDate where acno=f.glacno and branchcode=" & pBrCode & " and trndate='" & GetDateStringForSQL(dtAuditedDate, False) & "'), ")
                        sSQL.Append(" isnull((select top 1 openingbalance from #tmpbalAuditedDate where acno=f.glacno  and branchcode=" & pBrCode & " and trndate>'" & GetDateStringForSQL(dtAuditedDate, False) & "' order by trndate), ")
                        sSQL.Append(" (select  openingbalance from accounts where acno=f.glacno and branchcode=" & pBrCode & "))), ")

                        sSQL.Append(" b.BalanceSheettype,b.code, b.descr as Group1,b.indexid Aindexid, bsg.subgroupcode, bsg.descr as Group2, bsg.indexid Bindexid, bsg.scheduleno,  ")

                        sSQL.Append(" bfg.descr as  group3, bfg.finalgroupcode, bfg.indexid Cindexid,glacno as acno ")
                        sSQL.Append(" into " & sTmpTable)

                        sSQL.Append("  from balancesheetheadentry  b inner join  balancesheetsubgrpentry bsg on b.code =  bsg.groupid inner join balancesheetfinalgroup bfg on  b.code =bfg.groupid and ")

                        sSQL.Append(" bsg.groupid =bfg.groupid and bsg.subgroupcode =bfg.subgroupcode inner  join" & vbTab & "  glheadfinalmapping f on  b.code = f.finalgroupcode and ")
                        ' The type list is chosen by pGLPL: 1, 2 and 5 for ProfitLoss, and 3 and 4
                        ' otherwise.
                        sSQL.Append(" bsg.groupid =f.finalgroupcode and  bsg.subgroupcode =f.subgroupcode and b.BalanceSheettype in ")
                        If pGLPL = EnumClass.Statement.ProfitLoss Then
                            sSQL.Append(" (1,2,5) ")
                        Else
                            sSQL.Append(" (3,4) ")
                        End If


                        ' The same single-currency filter as the five-column history path, applied
                        ' only when not consolidating.
                        If pConsolidated = False AndAlso pCurrencyCode <> "" Then
                            sSQL.Append(" inner join accounts act on f.glacno=act.acno and upper(act.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "' ")
                        End If


                        If bnkNature = BankNatureEnum.CoOperativeBank Then
                            sSQL.Append(" order by Balancesheettype  " & IIf(pGLPL = EnumClass.Statement.ProfitLoss, " ", "desc") & ", aindexid, bindexid, cindexid ")
                        Else
                            sSQL.Append(" order by Balancesheettype " & IIf(pGLPL = EnumClass.Statement.ProfitLoss, "desc", " ") & ", aindexid, bindexid, cindexid")
                        End If
                    End If
                Else
                    Return Nothing
                End If
            End If

            ' Logs the full build query under cModName before running it.
            AddToLog(cModName, sSQL.ToString)

            ' One execution creates and fills the work table. Every update below needs that table
            ' to exist.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(sSQL.ToString, True, 180)
            Else
                ExecuteQuery(sSQL.ToString, False, 180)
            End If


            ' Converts each account's balances using its own currency's rates. Each balance column
            ' is multiplied by the rate for that column's date.
            If pGLPL = EnumClass.Statement.ProfitLoss Then
                ' to get the foreign currency
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' On Oracle the WHERE clause limits the update to accounts that have a rate
                    ' row in both snapshots. Without it, the correlated subquery would write nulls
                    ' into the other rows. auditedbalance is not converted on this path.
                    strQuery = "update " & sTmpTable & " t set (ClosingBalance,ClearBalance)=(select t.ClosingBalance * D.NotRate, " & _
                                "t.ClearBalance * C.NotRate  From Accounts A, " & strCurrTable & " C," & strCurrPreYearDtmTable & " D " & _
                                "Where t.AcNo = A.AcNo And A.CurrencyCode = C.Code And A.CurrencyCode = D.Code) " & _
                                " where t.acno in (select t.acno from  " & sTmpTable & " T, Accounts A, " & strCurrTable & " C," & strCurrPreYearDtmTable & " D " & _
                                " Where T.AcNo = A.AcNo And A.CurrencyCode = C.Code And A.CurrencyCode = D.Code) "


                    ExecuteQuery(strQuery, True, 180)
                Else
                    ' The join makes UPDATE ... FROM touch only rows whose currency appears in all
                    ' three snapshots, and other rows keep their amounts. For example, with rates
                    ' of 2 at pFDate and 1.5 at dtPrYearDate, 100 becomes 200 in ClearBalance and
                    ' 150 in ClosingBalance.
                    strQuery = " Update " & sTmpTable & " Set ClosingBalance = T.ClosingBalance * D.NotRate, " & _
                                "ClearBalance = T.ClearBalance * C.NotRate, auditedbalance = T.auditedBalance * AU.NotRate  From " & sTmpTable & " T, Accounts A, " & strCurrTable & " C," & strCurrPreYearDtmTable & " D," & strAuditedDtmTable & " AU " & _
                                "Where T.AcNo = A.AcNo And A.CurrencyCode = C.Code And A.CurrencyCode = D.Code  And A.CurrencyCode = AU.Code "


                    ExecuteQuery(strQuery, False, 180)
                End If


                If pConsoleCurrency.Trim <> "" Then

                    ' The converted amount is divided by the consolidation currency's NotRate for
                    ' the same date. If that currency has no row in the rate table, a divisor of 1
                    ' is used and the figure stays as it is. For
                    ' example, 13250 at a NotRate of 132.5 gives 100.
                    strQuery = " Update " & sTmpTable & " Set ClosingBalance = " & GetIsNullForSQL & "(ClosingBalance / " & GetIsNullForSQL & "((Select NotRate From " & strCurrPreYearDtmTable & " Where Code = '" & pConsoleCurrency.Replace("'", "''") & "' and ApplcableRateDate='" & GetDateStringForSQL(dtPrYearDate, False) & "'),1),0), " & _
                                "ClearBalance = " & GetIsNullForSQL & "(ClearBalance / " & GetIsNullForSQL & "((Select NotRate From " & strCurrTable & " Where Code = '" & pConsoleCurrency.Replace("'", "''") & "' and ApplcableRateDate='" & GetDateStringForSQL(pFDate, False) & "'),1),0),AuditedBalance = " & GetIsNullForSQL & "(AuditedBalance / " & GetIsNullForSQL & "((Select NotRate From " & strAuditedDtmTable & " Where Code = '" & pConsoleCurrency.Replace("'", "''") & "' and ApplcableRateDate='" & GetDateStringForSQL(dtAuditedDate, False) & "'),1),0) "

                    ExecuteQuery(strQuery, False, 180)

                End If

            Else
                ' to get the foreign currency
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The Oracle conversion runs for every non-ProfitLoss shape and converts only
                    ' ClosingBalance and ClearBalance.
                    strQuery = "update " & sTmpTable & " t set (ClosingBalance,ClearBalance)=(select t.ClosingBalance * D.NotRate, " & _
                                "t.ClearBalance * C.NotRate  From Accounts A, " & strCurrTable & " C," & strCurrPreYearDtmTable & " D " & _
                                "Where t.AcNo = A.AcNo And A.CurrencyCode = C.Code And A.CurrencyCode = D.Code) " & _
                                " where t.acno in (select t.acno from  " & sTmpTable & " T, Accounts A, " & strCurrTable & " C," & strCurrPreYearDtmTable & " D " & _
                                " Where T.AcNo = A.AcNo And A.CurrencyCode = C.Code And A.CurrencyCode = D.Code) "


                    ExecuteQuery(strQuery, True, 180)
                Else
                    ' On SQL Server only the five-column shape is converted here. Each column uses
                    ' the snapshot for its own comparison date, and only accounts whose currency
                    ' has a rate on all five dates are updated.
                    If pGLPL = EnumClass.Statement.BalanceSheet AndAlso mReportOption = EnumClass.ReportOption.TripleColumn Then
                    strQuery = " Update " & sTmpTable & " Set ClearBalance = T.ClearBalance * C.NotRate, column2 = T.column2 * C2.NotRate, column3 = T.column3 * C3.NotRate, column4 = T.column4 * C4.NotRate, column5 = T.column5 * C5.NotRate " & _
                                                            " From " & sTmpTable & " T, Accounts A, " & strCurrTable & " C," & strTmpColumn2 & " c2," & strTmpColumn3 & " C3," & strTmpColumn4 & " c4," & strTmpColumn5 & " C5 " & _
                                                            "Where T.AcNo = A.AcNo And A.CurrencyCode = C.Code And A.CurrencyCode = C2.Code " & _
                                                            " And A.CurrencyCode = C3.Code And A.CurrencyCode = C4.Code And A.CurrencyCode = C5.Code "


                    ExecuteQuery(strQuery, False, 180)
                    End If
                End If

                ' Consolidation division runs only for the five-column shape, using the same
                ' unmatched-rate fallback of 1 as the ProfitLoss branch.
                If pConsoleCurrency.Trim <> "" AndAlso pGLPL = EnumClass.Statement.BalanceSheet AndAlso mReportOption = EnumClass.ReportOption.TripleColumn Then


                    ' Each column is divided by the consolidation currency's rate for its own
                    ' date. A missing rate gives a divisor of 1, and a null balance becomes 0.
                    strQuery = " Update " & sTmpTable & " Set ClearBalance = " & GetIsNullForSQL & "(ClearBalance / " & GetIsNullForSQL & "((Select NotRate From " & strCurrTable & " Where Code = '" & pConsoleCurrency.Replace("'", "''") & "' and ApplcableRateDate='" & GetDateStringForSQL(pFDate, False) & "'),1),0), " & _
                        "column2 = " & GetIsNullForSQL & "(column2 / " & GetIsNullForSQL & "((Select NotRate From " & strTmpColumn2 & " Where Code = '" & pConsoleCurrency.Replace("'", "''") & "' and ApplcableRateDate='" & GetDateStringForSQL(dtmColumn2, False) & "'),1),0), " & _
                               "column3 = " & GetIsNullForSQL & "(column3/ " & GetIsNullForSQL & "((Select NotRate From " & strTmpColumn3 & " Where Code = '" & pConsoleCurrency.Replace("'", "''") & "' and ApplcableRateDate='" & GetDateStringForSQL(dtmColumn3, False) & "'),1),0),  " & _
                               "column4 = " & GetIsNullForSQL & "(column4 / " & GetIsNullForSQL & "((Select NotRate From " & strTmpColumn4 & " Where Code = '" & pConsoleCurrency.Replace("'", "''") & "' and ApplcableRateDate='" & GetDateStringForSQL(dtmColumn4, False) & "'),1),0),  " & _
                               "column5 = " & GetIsNullForSQL & "(column5 / " & GetIsNullForSQL & "((Select NotRate From " & strTmpColumn5 & " Where Code = '" & pConsoleCurrency.Replace("'", "''") & "' and ApplcableRateDate='" & GetDateStringForSQL(dtmColomn5, False) & "'),1),0) "

                    ExecuteQuery(strQuery, False, 180)

                End If
            End If
            ' Every balance column of the temp table is scaled. In thousands, 2,345,000 becomes
            ' 2345. Any other pFiguresIn value leaves the divisor at 1, and no update runs.
            pDivisor = 1
            ' Each FiguresIn value maps to a divisor, with thousands giving 1000 and millions
            ' giving 1000000.
            If pFiguresIn = EnumClass.FiguresIn.Thousands Then
                pDivisor = 1000
            ElseIf pFiguresIn = EnumClass.FiguresIn.Millions Then
                pDivisor = 1000000
            End If

            ' Skips the update when no scaling is asked for, so the table is not rewritten
            ' needlessly.
            If pDivisor > 1 Then
                If pGLPL = EnumClass.Statement.BalanceSheet AndAlso mReportOption = EnumClass.ReportOption.TripleColumn Then
                    ' The five-column shape scales ClearBalance and column2 to column5. The other
                    ' shapes scale ClosingBalance, ClearBalance and auditedbalance.
                    strQuery = " Update " & sTmpTable & " Set ClearBalance = Clearbalance /" & pDivisor & ", column2 = column2 /" & pDivisor & ", column3 = column3 /" & pDivisor & ", column4 = column4 /" & pDivisor & ", column5 = column5 /" & pDivisor
                Else
                    strQuery = " Update " & sTmpTable & " Set ClosingBalance = ClosingBalance /" & pDivisor & ", ClearBalance = Clearbalance /" & pDivisor & ", auditedbalance = auditedbalance /" & pDivisor
                End If

                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(strQuery, True, 180)
                Else
                    ExecuteQuery(strQuery, False, 180)
                End If

            End If

            ' The builder is reused for the final read, so it must be cleared first.
            sSQL.Length = 0

            sSQL.Append(" Select ")
            ' The five-column table already has scheduleGroup from its build query. The other
            ' shapes get a constant 0 column so both layouts find that field.
            If pGLPL = EnumClass.Statement.BalanceSheet AndAlso mReportOption = EnumClass.ReportOption.TripleColumn Then
                sSQL.Append("* from " & sTmpTable & " order by BalanceSheettype,code ")
            Else
                sSQL.Append(" 0 scheduleGroup, " & sTmpTable & ".* from " & sTmpTable & "  order by BalanceSheettype,code ")
            End If

            ' Reads the whole work table after every conversion and scaling step, sorted by
            ' BalanceSheettype and code.
            mdtRptData = OpenDataTable(sSQL.ToString, "", True)

            ' No rows means nothing to print. blnData is cleared and Nothing is returned, while
            ' the Finally block still drops or closes.
            If mdtRptData.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' Binds the rows to the first table of the loaded layout. The column names built above
            ' must match what that layout expects.
            cCallReport.m_Report.Database.Tables(0).SetDataSource(mdtRptData)
            ' The bank header text comes from gStrRepHeader. The user field shows user id and
            ' terminal, for example "u1 / 7".
            CType(cCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
            CType(cCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = userid & " / " & terminalid
            ' Errors while setting the title or column-label formulas are caught and ignored, so a
            ' layout missing one of these objects still returns the report with blnData True.
            Try

                If pGLPL = EnumClass.Statement.BalanceSheet AndAlso mReportOption = EnumClass.ReportOption.TripleColumn Then
                    CType(cCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRep"), TextObject).Text = sFigures
                    ' Crystal formula text must be a quoted string literal, hence the single
                    ' quotes. Column1 and Column2 name pFDate's month and year, and Column3 and
                    ' Column4 name the same month one year earlier.
                    CType(cCallReport.m_Report.DataDefinition.FormulaFields.Item("Column1"), FormulaFieldDefinition).Text = "' 6 Months to " & MonthName(CDate(pFDate).Month) & " " & CDate(pFDate).ToString("yyyy") & "'"
                    CType(cCallReport.m_Report.DataDefinition.FormulaFields.Item("Column2"), FormulaFieldDefinition).Text = "' 3 Months to " & MonthName(CDate(pFDate).Month) & " " & CDate(pFDate).ToString("yyyy") & "'"
                    CType(cCallReport.m_Report.DataDefinition.FormulaFields.Item("Column3"), FormulaFieldDefinition).Text = "' 6 Months to " & MonthName(CDate(pFDate).Month) & " " & CDate(pFDate).AddYears(-1).ToString("yyyy") & "'"
                    CType(cCallReport.m_Report.DataDefinition.FormulaFields.Item("Column4"), FormulaFieldDefinition).Text = "' 3 Months to " & MonthName(CDate(pFDate).Month) & " " & CDate(pFDate).AddYears(-1).ToString("yyyy") & "'"
                    ' Column5 shows the audited date in the same day, month name and year format
                    ' as the title.
                    CType(cCallReport.m_Report.DataDefinition.FormulaFields.Item("Column5"), FormulaFieldDefinition).Text = "' Audited " & (dtAuditedDate.ToString("dd") & " " & MonthName(dtAuditedDate.Month) & " " & dtAuditedDate.ToString("yyyy")) & "'"

                Else


                    CType(cCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRep"), TextObject).Text = sFigures
                    ' The three-date layout gets pFDate, dtPrYearDate and the audited date as its
                    ' column headings.
                    CType(cCallReport.m_Report.DataDefinition.FormulaFields.Item("ThisYear"), FormulaFieldDefinition).Text = "' " & (CDate(pFDate).ToString("dd") & " " & MonthName(CDate(pFDate).Month) & " " & CDate(pFDate).ToString("yyyy")) & "'"
                    CType(cCallReport.m_Report.DataDefinition.FormulaFields.Item("PreviousYear"), FormulaFieldDefinition).Text = "' " & (dtPrYearDate.ToString("dd") & " " & MonthName(dtPrYearDate.Month) & " " & dtPrYearDate.ToString("yyyy")) & "'"
                    CType(cCallReport.m_Report.DataDefinition.FormulaFields.Item("AuditedYear"), FormulaFieldDefinition).Text = "' Audited " & (dtAuditedDate.ToString("dd") & " " & MonthName(dtAuditedDate.Month) & " " & dtAuditedDate.ToString("yyyy")) & "'"
                End If
            Catch ex As Exception

            End Try
            ' Set only after the data is bound and the labels have been attempted.
            blnData = True

            ' Hands back the report document object that cCallReport holds.
            GetFinalacialPositionAndComprehensive = cCallReport.m_Report

        Catch ex As Exception
            ' Any failure in the method is rethrown as the exception that LANVOVEXError builds
            ' from it, the method name and g_modName.
            Throw LANVOVEXError(ex, "GetFinalacialPositionAndComprehensive", g_modName, True)
        Finally
            ' Runs after every return, including the early Nothing returns and thrown errors.
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.Oracle
                    ' Oracle drops the work table and the current-rate table by name.
                    DropTableExist(sTmpTable, True)
                    DropTableExist(strCurrTable, True)
                Case EnumClass.DataBaseTypeEnum.SQLSERVER
                    ' On SQL Server nothing is dropped by name. cnClose is called instead.
                    cnClose()
            End Select
        End Try
    End Function


End Class
