' Builds the constitution-wise account report. It copies the accounts in an account-number range,
' with each customer's constitution code, into a scratch table. It then adds each account's summed
' limit and drawing power and binds the rows to a loaded report and its two summary subreports.
' The scratch table is a real table on Oracle and a local temporary table on other databases, and
' the Finally block drops it on every exit. The fourteen amounts become slab formula values p1 to
' p14 in all three reports, and the detail flag picks which main-report sections are printed.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReport2
   Inherits clsCommon

    ''' <summary>
    ''' Returns the filled report, or Nothing when the report cannot be loaded or no account
    ''' matches. blndata is set to True only when rows were found, and to False on an empty result.
    ''' mSacno and mEacno bound the account numbers inclusively through SQL BETWEEN.
    ''' </summary>
    Function GetConstitutionWise(ByRef blndata As Boolean, ByVal mSacno As Long, ByVal mEacno As Long, ByVal mDetail As Boolean, ByVal Amt1 As Double, ByVal Amt2 As Double, ByVal Amt3 As Double, ByVal Amt4 As Double, ByVal Amt5 As Double, ByVal Amt6 As Double, ByVal Amt7 As Double, ByVal Amt8 As Double, ByVal Amt9 As Double, ByVal Amt10 As Double, ByVal Amt11 As Double, ByVal Amt12 As Double, ByVal Amt13 As Double, ByVal Amt14 As Double, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim rsTmp As New DataTable
        Dim m_Report As ReportDocument
        Dim SQLStr As String
        Dim mTableName As String
        Dim clsObj As New clsCallReport
        ' Running maximum of the slab amounts, reset before each of the three reports so that p14
        ' can be lifted to the largest amount.
        Dim mMaxStr As Decimal
Try
            m_Report = Nothing
            ' Loads report 76 into clsObj.m_Report; on failure control jumps to ReportErr with
            ' m_Report still Nothing and no table name set, so the Finally block has nothing to
            ' drop.
            If clsObj.GetReport(76, 1, True) = False Then
                GoTo ReportErr
            End If

            If DBType = DataBaseTypeEnum.Oracle Then
                ' The name joins the time to the second, a random number from 0 to 999 and the
                ' terminal id, so two terminals running the report in the same second are unlikely
                ' to collide on the same table name.
                mTableName = "TemConstitution" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                ' Oracle builds a permanent table with CREATE TABLE AS, so any leftover table with
                ' this name is dropped first or the create would fail.
                DropTableExist(mTableName, True)
                ' Takes one row per account that passes the filters: constitution descriptions
                ' only in EN-US, account currency matching the account type's currency, and
                ' customers whose status is null or not 9. samount, eamount and crdr are fixed
                ' placeholder columns for the report layout.
                SQLStr = "Create table  " & mTableName & " as select distinct d.alphacode,d.accountname,b.acno as sacno,b.acno,s.name, " & _
                         " b.clearbalance as rbal,0 as samount,0 as eamount, 'c' as crdr,c.code,c.descr " & _
                         " from accounts s,accountmaster b,constitution c,accounttype d,customer cm " & _
                         " Where UPPER(c.langid) = 'EN-US' And s.Acno = b.Acno And s.CustomerNumber = cm.Code And cm.Constitution = c.Code And s.AcType = d.Code and UPPER(s.CurrencyCode) = UPPER(d.CurrencyCode) " & _
                         " and (" & GetIsNullForSQL() & "(cm.status,0) <> 9 or cm.status is null) and b.acno between " & mSacno & " and " & mEacno
            Else
                ' The leading # makes SQL Server create a session-local temporary table through
                ' SELECT INTO, so no drop is needed before it.
                mTableName = "#TemConstitution" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                SQLStr = "select distinct d.alphacode,d.accountname,b.acno as sacno,b.acno,s.name, " & _
                         " b.clearbalance as rbal,0 as samount,0 as eamount, 'c' as crdr,c.code,c.descr into " & mTableName & " " & _
                         " from accounts s,accountmaster b,constitution c,accounttype d,customer cm " & _
                         " Where UPPER(c.langid) = 'EN-US' And s.Acno = b.Acno And s.CustomerNumber = cm.Code And cm.Constitution = c.Code And s.AcType = d.Code and UPPER(s.CurrencyCode) = UPPER(d.CurrencyCode) " & _
                         " and (" & GetIsNullForSQL() & "(cm.status,0) <> 9 or cm.status is null) and b.acno between " & mSacno & " and " & mEacno

            End If
            ' The head-office branch code sees every branch; any other branch code adds a filter
            ' to its own accounts.
            If mBranchCode <> HOBRANCHCODE Then
                SQLStr = SQLStr & " and b.branchcode = " & mBranchCode
            End If
            ' The same 180 value is passed on both paths; only the second argument differs between
            ' Oracle and other databases.
            If DBType = DataBaseTypeEnum.Oracle Then
                ExecuteQuery(SQLStr, True, 180)
            Else
                ExecuteQuery(SQLStr, False, 180)
            End If

            ' The left join keeps accounts that have no limit, and their drpower and limitamt come
            ' back NULL. Limits with status 9 are left out, and the group by over every scratch
            ' column gives one row per account with its limits summed, so an account with two
            ' limits of 500 and 300 shows 800.
            SQLStr = " select  l.alphacode,l.accountname,l.sacno,l.acno,l.name," & _
                     " l.rbal,l.samount,l.eamount, " & _
                     "   l.crdr,l.code,l.descr,sum(la.drawingpower) as drpower, sum(la.amount) as limitamt " & _
                     "  from " & mTableName & " l" & _
                     " left Outer Join LimitAccount la on l.acno = la.acno and " & GetIsNullForSQL() & "(la.status,0) <> 9  " & _
                     " Group by l.alphacode,l.accountname,l.sacno,l.acno,l.name," & _
                     " l.rbal,l.samount,l.eamount," & _
                     " l.crdr,l.code,l.descr "
            ' Logs the final query text before it runs, which helps trace a failing or empty
            ' report.
            AddToLog("GetConstitutionWise", SQLStr)
            rsTmp = OpenDataTable(SQLStr, "", True)
            ' No matching accounts means no report; the Finally block still drops the scratch
            ' table.
            If rsTmp.Rows.Count <= 0 Then
                blndata = False
                m_Report = Nothing
                Return m_Report
            End If


            ' The main report and both subreports are bound to the same rsTmp table, so a column
            ' added to the query is seen by all three.
            clsObj.m_Report.Database.Tables(0).SetDataSource(rsTmp)
            ' Header text objects are found by name in the first section, so renaming a text
            ' object in the report layout breaks these lines at run time.
            CType(clsObj.m_Report.ReportDefinition.Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
            CType(clsObj.m_Report.ReportDefinition.Sections(0).ReportObjects("txtDate"), TextObject).Text = "Constitution Code Wise Report As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
            CType(clsObj.m_Report.ReportDefinition.Sections(0).ReportObjects("txtuser"), TextObject).Text = "User ID : " & userid & "/" & terminalid
            CType(clsObj.m_Report.ReportDefinition.Sections(0).ReportObjects("txtSysDateTime"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")


            CType(clsObj.m_Report.ReportDefinition.Sections(0).ReportObjects("txtacno"), TextObject).Text = "A/c No Between " & mSacno & " To " & mEacno
            ' Each amount is sent to its formula field in turn and the running maximum is updated
            ' after it. With Option Strict Off the Double is turned into the formula text
            ' implicitly.
            mMaxStr = 0
            clsObj.m_Report.DataDefinition.FormulaFields("p1").Text = Amt1
            If mMaxStr < Amt1 Then mMaxStr = Amt1
            clsObj.m_Report.DataDefinition.FormulaFields("p2").Text = Amt2
            If mMaxStr < Amt2 Then mMaxStr = Amt2
            clsObj.m_Report.DataDefinition.FormulaFields("p3").Text = Amt3
            If mMaxStr < Amt3 Then mMaxStr = Amt3
            clsObj.m_Report.DataDefinition.FormulaFields("p4").Text = Amt4
            If mMaxStr < Amt4 Then mMaxStr = Amt4
            clsObj.m_Report.DataDefinition.FormulaFields("p5").Text = Amt5
            If mMaxStr < Amt5 Then mMaxStr = Amt5
            clsObj.m_Report.DataDefinition.FormulaFields("p6").Text = Amt6
            If mMaxStr < Amt6 Then mMaxStr = Amt6
            clsObj.m_Report.DataDefinition.FormulaFields("p7").Text = Amt7
            If mMaxStr < Amt7 Then mMaxStr = Amt7
            clsObj.m_Report.DataDefinition.FormulaFields("p8").Text = Amt8
            If mMaxStr < Amt8 Then mMaxStr = Amt8
            clsObj.m_Report.DataDefinition.FormulaFields("p9").Text = Amt9
            If mMaxStr < Amt9 Then mMaxStr = Amt9
            clsObj.m_Report.DataDefinition.FormulaFields("p10").Text = Amt10
            If mMaxStr < Amt10 Then mMaxStr = Amt10
            clsObj.m_Report.DataDefinition.FormulaFields("p11").Text = Amt11
            If mMaxStr < Amt11 Then mMaxStr = Amt11
            clsObj.m_Report.DataDefinition.FormulaFields("p12").Text = Amt12
            If mMaxStr < Amt12 Then mMaxStr = Amt12
            clsObj.m_Report.DataDefinition.FormulaFields("p13").Text = Amt13
            If mMaxStr < Amt13 Then mMaxStr = Amt13
            ' p14 gets the larger of Amt14 and the highest of Amt1 to Amt13, or 0 when those are
            ' all negative. For example, Amt1 to Amt13 of 1000 up to 13000 with Amt14 at 0 give
            ' p14 = 13000, so the last slab never ends below an earlier one.
            clsObj.m_Report.DataDefinition.FormulaFields("p14").Text = IIf(mMaxStr < Amt14, Amt14, mMaxStr)

            ' The first summary subreport repeats the main report's header texts and slab formulas
            ' against the same data.
            clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").Database.Tables(0).SetDataSource(rsTmp)
            CType(clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").ReportDefinition.Sections(0).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
            CType(clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").ReportDefinition.Sections(0).ReportObjects("txtDate"), TextObject).Text = "Constitution Summary Report As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
            CType(clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").ReportDefinition.Sections(0).ReportObjects("txtuser"), TextObject).Text = "User ID : " & userid & "/" & terminalid
            CType(clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").ReportDefinition.Sections(0).ReportObjects("txtSysDateTime"), TextObject).Text = "System Date: " & Today.ToString("dd/MM/yyyy")
            CType(clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").ReportDefinition.Sections(0).ReportObjects("txtacno"), TextObject).Text = "A/c No Between " & mSacno & " To " & mEacno


            ' The maximum is reset so that this subreport's p14 is worked out on its own, the same
            ' way as the main report's.
            mMaxStr = 0
            clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").DataDefinition.FormulaFields("p1").Text = Amt1
            If mMaxStr < Amt1 Then mMaxStr = Amt1
            clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").DataDefinition.FormulaFields("p2").Text = Amt2
            If mMaxStr < Amt2 Then mMaxStr = Amt2
            clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").DataDefinition.FormulaFields("p3").Text = Amt3
            If mMaxStr < Amt3 Then mMaxStr = Amt3
            clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").DataDefinition.FormulaFields("p4").Text = Amt4
            If mMaxStr < Amt4 Then mMaxStr = Amt4
            clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").DataDefinition.FormulaFields("p5").Text = Amt5
            If mMaxStr < Amt5 Then mMaxStr = Amt5
            clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").DataDefinition.FormulaFields("p6").Text = Amt6
            If mMaxStr < Amt6 Then mMaxStr = Amt6
            clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").DataDefinition.FormulaFields("p7").Text = Amt7
            If mMaxStr < Amt7 Then mMaxStr = Amt7
            clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").DataDefinition.FormulaFields("p8").Text = Amt8
            If mMaxStr < Amt8 Then mMaxStr = Amt8
            clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").DataDefinition.FormulaFields("p9").Text = Amt9
            If mMaxStr < Amt9 Then mMaxStr = Amt9
            clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").DataDefinition.FormulaFields("p10").Text = Amt10
            If mMaxStr < Amt10 Then mMaxStr = Amt10
            clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").DataDefinition.FormulaFields("p11").Text = Amt11
            If mMaxStr < Amt11 Then mMaxStr = Amt11
            clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").DataDefinition.FormulaFields("p12").Text = Amt12
            If mMaxStr < Amt12 Then mMaxStr = Amt12
            clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").DataDefinition.FormulaFields("p13").Text = Amt13
            If mMaxStr < Amt13 Then mMaxStr = Amt13
            clsObj.m_Report.OpenSubreport("rptConstiSlabSummery").DataDefinition.FormulaFields("p14").Text = IIf(mMaxStr < Amt14, Amt14, mMaxStr)


            ' The second summary subreport takes the same data and slabs but sets no account-range
            ' text.
            clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").Database.Tables(0).SetDataSource(rsTmp)
            CType(clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").ReportDefinition.Sections(0).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
            CType(clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").ReportDefinition.Sections(0).ReportObjects("txtDate"), TextObject).Text = "Constitution Summary Report As On Date : " & mWorkingDate.ToString("dd/MM/yyyy") & "  "
            CType(clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").ReportDefinition.Sections(0).ReportObjects("txtuser"), TextObject).Text = "User ID : " & userid & "/" & terminalid
            CType(clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").ReportDefinition.Sections(0).ReportObjects("txtSysDateTime"), TextObject).Text = "System Date-Time : " & Today.ToString("dd/MM/yyyy")

            ' Same slab sequence and p14 rule as for the main report.
            mMaxStr = 0
            clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").DataDefinition.FormulaFields("p1").Text = Amt1
            If mMaxStr < Amt1 Then mMaxStr = Amt1
            clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").DataDefinition.FormulaFields("p2").Text = Amt2
            If mMaxStr < Amt2 Then mMaxStr = Amt2
            clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").DataDefinition.FormulaFields("p3").Text = Amt3
            If mMaxStr < Amt3 Then mMaxStr = Amt3
            clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").DataDefinition.FormulaFields("p4").Text = Amt4
            If mMaxStr < Amt4 Then mMaxStr = Amt4
            clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").DataDefinition.FormulaFields("p5").Text = Amt5
            If mMaxStr < Amt5 Then mMaxStr = Amt5
            clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").DataDefinition.FormulaFields("p6").Text = Amt6
            If mMaxStr < Amt6 Then mMaxStr = Amt6
            clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").DataDefinition.FormulaFields("p7").Text = Amt7
            If mMaxStr < Amt7 Then mMaxStr = Amt7
            clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").DataDefinition.FormulaFields("p8").Text = Amt8
            If mMaxStr < Amt8 Then mMaxStr = Amt8
            clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").DataDefinition.FormulaFields("p9").Text = Amt9
            If mMaxStr < Amt9 Then mMaxStr = Amt9
            clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").DataDefinition.FormulaFields("p10").Text = Amt10
            If mMaxStr < Amt10 Then mMaxStr = Amt10
            clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").DataDefinition.FormulaFields("p11").Text = Amt11
            If mMaxStr < Amt11 Then mMaxStr = Amt11
            clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").DataDefinition.FormulaFields("p12").Text = Amt12
            If mMaxStr < Amt12 Then mMaxStr = Amt12
            clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").DataDefinition.FormulaFields("p13").Text = Amt13
            If mMaxStr < Amt13 Then mMaxStr = Amt13
            clsObj.m_Report.OpenSubreport("rptConstiSlabClubSummery").DataDefinition.FormulaFields("p14").Text = IIf(mMaxStr < Amt14, Amt14, mMaxStr)

            ' The report footer, which holds the summaries, is always shown whatever the detail
            ' flag.
            clsObj.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).SectionFormat.EnableSuppress = False

            ' When mDetail is not True, the detail rows, account group header and footer and the
            ' extra page header sections 1 to 3 are shown. When it is True, they are all
            ' suppressed and only the summary output remains.
            If mDetail <> True Then
                clsObj.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = True
                clsObj.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = False
                clsObj.m_Report.ReportDefinition.Areas("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = False
                clsObj.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = False
                clsObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).SectionFormat.EnableSuppress = False
                clsObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(2).SectionFormat.EnableSuppress = False
                clsObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(3).SectionFormat.EnableSuppress = False
            Else
                clsObj.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = True
                clsObj.m_Report.ReportDefinition.Areas("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = True
                clsObj.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = True
                clsObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).SectionFormat.EnableSuppress = True
                clsObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(2).SectionFormat.EnableSuppress = True
                clsObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(3).SectionFormat.EnableSuppress = True
            End If

            ' Reached only after every binding succeeded; the report object from clsCallReport is
            ' handed back to the caller.
            blndata = True
            m_Report = clsObj.m_Report


' Shared exit for success and for a failed report load.
ReportErr:
            rsTmp = Nothing
            Return m_Report
        Catch ex As Exception
            ' Any error is wrapped with the method and module name and rethrown, and the Finally
            ' block still runs first.
            Throw LANVOVEXError(ex, "GetConstitutionWise", g_modName, True)
        Finally
            ' Runs on every path, including the early empty-result return, so the scratch table is
            ' removed even after a failure. Trim turns an unassigned name into an empty string, so
            ' nothing is dropped when the table was never named.
            If Trim(mTableName) <> "" Then DropTableExist(mTableName, True)
            clsObj = Nothing
        End Try
End Function

End Class
