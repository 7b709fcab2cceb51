' Builds a Crystal Reports document that lists ECS transaction rows for a branch range and a date
' range, in one of several layouts chosen by a report number. The one function runs in a fixed
' order. A clsCallReport first loads the report file into its m_Report, then an SQL text is
' written for that layout. Captions are then filled in and sections shown or hidden for summary or
' detail output, and only after that is the query run, logged and bound. vRptO.m_Report is the
' state every step shares, so no caption or section may be touched before GetReport has returned
' True. Each report branch owns its file, its SQL and its captions, and the branches come back
' together only at the shared query, logging and binding steps at the end.
Imports Solroza.Banking.CBS.Enums.EnumReports
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.DataAccess.SysFun
Imports VB = Microsoft.VisualBasic

Partial Public Class clsReport5
    Inherits clsCommon


    ''' <summary>
    ''' Loads one of four Crystal report files chosen by mReport, with 1, 5 and 6 sharing the
    ''' date-wise file. It then sets the captions and section visibility for summary or detail mode
    ''' and binds the ECS rows for the branch and date range. It returns the report with blndata
    ''' True, or Nothing with blndata False when no row matches. When the report file cannot be
    ''' loaded it returns Nothing and leaves blndata as the caller passed it.
    ''' </summary>
    Public Function GetECSReport(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, ByVal mFromBranch As Long, ByVal mToBranch As Long, ByVal FAcType As Integer, ByVal TAcType As Integer, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, ByVal mReport As Integer, ByVal mSummary As Boolean) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' mSQL starts empty and is filled only by the branch whose report file loaded. The same
        ' text is then passed to both OpenDataTable and AddToLog, so the log holds exactly the SQL
        ' that ran.
        Dim mSQL As String = ""
        ' This empty table is replaced by the one OpenDataTable returns, and rows are counted only
        ' on that returned table.
        Dim dataTable As New DataTable
        ' From GetReport onward, vRptO carries the loaded report in m_Report. Every caption, every
        ' suppression flag and the final SetDataSource act on that one object, and m_Report is
        ' also what the function returns on success.
        Dim vRptO As New clsCallReport
        Dim objEcs As New clsSqlServer
        ' Loading, layout, querying and binding all sit in this single Try, so a failure in any of
        ' them reaches the one Catch below. Finally runs on every exit, including the Exit
        ' Function paths inside the branches.
        Try

            ' Reports 5 and 6 reuse report 1's file and query and differ only in the objects they
            ' hide and relabel. Report 5's captions say debit, report 6's say credit.
            If mReport = 1 Or mReport = 5 Or mReport = 6 Then
                ' The date-wise file is requested as a Crystal file with True as the third
                ' argument, the same arguments the other three branches pass for their files. mSQL
                ' is written only when this load reports success.
                If vRptO.GetReport(ReportVchType.ECSByDate, RptFileTypeEnum.CrystalFile, True) = True Then
                    ' Each scalar subquery reads the row's own ECSTransAmount back through auto.
                    ' Code 66 feeds the Dr columns, 22 the Cr columns, and status 2 the Ret
                    ' columns. So only the one column matching the row's code and status is
                    ' filled, and the other three are NULL. This relies on auto picking out a
                    ' single row, since a scalar subquery fails when it matches two. The comma
                    ' joins are inner, so rows with no matching branch, account or account type
                    ' are dropped. All three BETWEEN ranges include both ends: branches 3 to 5
                    ' take 3, 4 and 5. A From greater than its To matches nothing and ends in the
                    ' empty-result path below.
                    mSQL = "Select  b.Code as ECSBrCd, b.Name as ECSBrName, DestAcNo as acno, DestAcHolder as Name, ECSTransDate as ""Date"", DestSortCode as BankCode, UserNumber, UserName, UserDebit,ECSTransDate," & _
                            " (Select ECSTransAmount from ECSRBIFileDtl d where d.auto = e.auto and ECSTransCode = 66 and status <> 2) as DrAmt," & _
                            " (Select ECSTransAmount from ECSRBIFileDtl d where d.auto = e.auto and ECSTransCode = 22 and status <> 2) as CrAmt ," & _
                            " (Select ECSTransAmount from ECSRBIFileDtl d where d.auto = e.auto and ECSTransCode = 66 and status = 2) as DrRetAmt ," & _
                            " (Select ECSTransAmount from ECSRBIFileDtl d where d.auto = e.auto and ECSTransCode = 22 and status = 2) as CrRetAmt, a.actype, ACType.AccountName AS ACTypeName,ACType.Alphacode " & _
                            " from ECSRBIFileDtl e, BranchMaster b ,Accounts a,accounttype ACType" & _
                            " Where e.branchcode = b.code and a.Actype = ACType.Code AND a.BaseType = ACType.BaseType and   e.BranchCode = a.BranchCode AND e.DestAcno = a.Acno  and" & _
                            "  b.Code between " & mFromBranch & " and " & mToBranch & _
                            " and ECSTransDate Between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'" & _
                            "  and ACType.Code between " & FAcType & "  and " & TAcType & _
                            " order by ECSTransDate"
                Else
                    ' Returns Nothing without touching blndata; the Finally block still runs.
                    Exit Function
                End If
                'code for the 1 report 
                If mReport = 1 Then
                    ' Summary mode hides the detail rows, GroupHeaderSection1, GroupFooterSection1
                    ' and 2, ReportFooterSection1 and PageHeaderSection1. It shows
                    ' GroupFooterSection4 and 5, ReportFooterSection3 and PageHeaderSection3.
                    ' Every one of these sections is set both ways in each mode, so the result
                    ' does not depend on the suppression saved in the report file.
                    If mSummary = True Then
                        ' Text17 is reached through PageHeaderSection3, which this mode shows.
                        ' Lookups through ReportDefinition.ReportObjects search the whole report,
                        ' so each object name must be unique across sections.
                        CType(vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection3").ReportObjects("Text17"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' For UserId "U1" and TerminalId 3 the caption reads "User Id :
                        ' U1/3", with the spaces kept as written.
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text28"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :      " & UserId & "/" & TerminalId
                        ' Today is read when the report is built, so System Date shows the
                        ' machine's current date while the title's As On part shows WorkingDate.
                        ' The two differ whenever the caller passes a WorkingDate other than the
                        ' current day.
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text30"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToShortDateString
                        ' ToShortDateString already returns a String, so the trailing ToString has
                        ' no effect. All three dates follow the current culture's short date
                        ' pattern, with two spaces on each side of To.
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text18"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "ECS Date Wise Report From " & Stdate.ToShortDateString.ToString & "  To  " & EnDate.ToShortDateString.ToString & " As On " & WorkingDate.ToShortDateString.ToString

                        ' Hiding DetailSection1 removes the one-line-per-row output, so summary
                        ' mode prints only the headers and the totals held in the sections shown
                        ' below.
                        vRptO.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                        ' In every report branch, GroupHeaderSection1 is hidden in summary mode
                        ' and shown in detail mode, so group headings never print in summary
                        ' output.
                        vRptO.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                        ' GroupFooterSection1 and GroupFooterSection2 are the detail-mode group
                        ' footers. Every summary branch hides both, and every detail branch shows
                        ' both.
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection2").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = True
                        ' ReportFooterSection1 and ReportFooterSection3 swap between modes in
                        ' every branch: 1 prints only in detail mode and 3 only in summary mode.
                        vRptO.m_Report.ReportDefinition.Sections("ReportFooterSection1").SectionFormat.EnableSuppress = True
                        ' PageHeaderSection1 and PageHeaderSection3 swap the same way, so each
                        ' mode prints exactly one of the two page headers.
                        vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection1").SectionFormat.EnableSuppress = True
                        ' GroupFooterSection4 is shown in summary mode for all four report files.
                        ' It holds objects such as CrTotal1 and SumofCrAmt5, as the report 5 and 6
                        ' branches show.
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection4").SectionFormat.EnableSuppress = False
                        ' GroupFooterSection5 is shown in summary mode here and for reports 3, 5
                        ' and 6, but is kept hidden for reports 2 and 4.
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection5").SectionFormat.EnableSuppress = False
                        ' ReportFooterSection3 holds sum and count objects such as SumofCrAmt6 and
                        ' CrCount1, which the report 5 and 6 branches name when they hide them.
                        vRptO.m_Report.ReportDefinition.Sections("ReportFooterSection3").SectionFormat.EnableSuppress = False
                        ' PageHeaderSection3 holds Text17 and, as the report 5 and 6 branches
                        ' show, the objects Text19 to Text25.
                        vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection3").SectionFormat.EnableSuppress = False

                    Else
                        ' Detail mode writes the title and user details to txtRpt, txtBrName,
                        ' Text27 and Text29 instead, and leaves the summary caption objects
                        ' untouched.
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("txtRpt"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "ECS Date Wise Report From " & Stdate.ToShortDateString.ToString & "  To  " & EnDate.ToShortDateString.ToString & " As On " & WorkingDate.ToShortDateString.ToString
                        ' txtBrName gets gStrRepHeader through a whole-report lookup, whereas
                        ' reports 2, 3, 5 and 6 reach it through PageHeaderSection1.
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' Text27 and Text29 are the detail-mode counterparts of Text28 and Text30,
                        ' and they receive the same User Id and System Date texts.
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text27"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :      " & UserId & "/" & TerminalId
                        ' Report 1 in both modes, and report 2 in summary mode, format System Date
                        ' with ToShortDateString. Most other branches append Today.ToString
                        ' instead.
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text29"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToShortDateString
                        ' Each section here is set the opposite way from summary mode.
                        vRptO.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                        ' Hiding PageHeaderSection3 also hides Text17, which only summary mode
                        ' fills. Detail mode writes its header text to txtBrName instead.
                        vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection3").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection4").SectionFormat.EnableSuppress = True
                        ' GroupFooterSection5 is hidden in detail mode in every report branch.
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection5").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("ReportFooterSection3").SectionFormat.EnableSuppress = True
                        ' Showing DetailSection1 prints one line per returned row, in the
                        ' ECSTransDate order the query sets.
                        vRptO.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection1").SectionFormat.EnableSuppress = False
                        ' GroupFooterSection1 and 2 come back in detail mode. They hold per-group
                        ' sums such as SumofDrAmt2, which reports 5 and 6 partly hide.
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection2").SectionFormat.EnableSuppress = False
                        ' ReportFooterSection1, with sums such as SumofCrAmt1, prints at the end
                        ' of detail output only.
                        vRptO.m_Report.ReportDefinition.Sections("ReportFooterSection1").SectionFormat.EnableSuppress = False

                    End If
                ElseIf mReport = 5 Then
                    ' These object-level suppressions are set apart from the section toggles, so
                    ' they hold in both summary and detail mode.
                    With vRptO.m_Report.ReportDefinition
                        ' Text19 to Text24 in the summary page header are hidden, while Text25
                        ' there stays visible. Report 6 hides the same six and then relabels
                        ' Text25.
                        .Sections("PageHeaderSection3").ReportObjects("Text19").ObjectFormat.EnableSuppress = True
                        .Sections("PageHeaderSection3").ReportObjects("Text20").ObjectFormat.EnableSuppress = True
                        .Sections("PageHeaderSection3").ReportObjects("Text21").ObjectFormat.EnableSuppress = True
                        .Sections("PageHeaderSection3").ReportObjects("Text22").ObjectFormat.EnableSuppress = True
                        .Sections("PageHeaderSection3").ReportObjects("Text23").ObjectFormat.EnableSuppress = True
                        .Sections("PageHeaderSection3").ReportObjects("Text24").ObjectFormat.EnableSuppress = True
                        ' In the detail page header, Text13, Text14 and Text16 are hidden, while
                        ' Text12 keeps the text saved in the file. Report 6 relabels Text12.
                        .Sections("PageHeaderSection1").ReportObjects("Text13").ObjectFormat.EnableSuppress = True
                        .Sections("PageHeaderSection1").ReportObjects("Text14").ObjectFormat.EnableSuppress = True
                        .Sections("PageHeaderSection1").ReportObjects("Text16").ObjectFormat.EnableSuppress = True

                        ' CrAmt1 and the two return-amount fields are hidden on every detail line,
                        ' so the credit and return columns drop out of report 5's detail output.
                        ' Detail objects not named here keep the visibility saved in the file.
                        .Sections("DetailSection1").ReportObjects("CrRetAmt1").ObjectFormat.EnableSuppress = True
                        .Sections("DetailSection1").ReportObjects("DrRetAmt1").ObjectFormat.EnableSuppress = True
                        .Sections("DetailSection1").ReportObjects("CrAmt1").ObjectFormat.EnableSuppress = True
                        ' Group footer 1 hides SumofDrAmt2 as well as the two return sums. Any
                        ' other object in this footer keeps the visibility saved in the file.
                        .Sections("GroupFooterSection1").ReportObjects("SumofDrAmt2").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection1").ReportObjects("SumofDrRetAmt3").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection1").ReportObjects("SumofCrRetAmt3").ObjectFormat.EnableSuppress = True
                        ' Going by their names, group footer 4 hides three pairs of objects, one
                        ' pair each for the credit, debit-return and credit-return columns.
                        .Sections("GroupFooterSection4").ReportObjects("CrTotal1").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection4").ReportObjects("SumofCrAmt5").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection4").ReportObjects("DrRettotal1").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection4").ReportObjects("SumofDrRetAmt4").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection4").ReportObjects("CrRetTotal1").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection4").ReportObjects("SumofCrRetAmt4").ObjectFormat.EnableSuppress = True
                        ' Group footer 2 hides its credit sum and both return sums.
                        .Sections("GroupFooterSection2").ReportObjects("SumofCrAmt2").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection2").ReportObjects("SumofDrRetAmt2").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection2").ReportObjects("SumofCrRetAmt2").ObjectFormat.EnableSuppress = True
                        ' In group footer 5 the three RTotal objects are hidden along with the
                        ' credit sum and both return sums, so that footer loses all six named
                        ' objects.
                        .Sections("GroupFooterSection5").ReportObjects("RTotal11").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection5").ReportObjects("SumofCrAmt4").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection5").ReportObjects("RTotal21").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection5").ReportObjects("SumofDrRetAmt5").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection5").ReportObjects("RTotal31").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection5").ReportObjects("SumofCrRetAmt5").ObjectFormat.EnableSuppress = True
                        ' ReportFooterSection1 prints only in detail mode, and its credit and
                        ' return totals are hidden here.
                        .Sections("ReportFooterSection1").ReportObjects("SumofCrAmt1").ObjectFormat.EnableSuppress = True
                        .Sections("ReportFooterSection1").ReportObjects("SumofDrRetAmt1").ObjectFormat.EnableSuppress = True
                        .Sections("ReportFooterSection1").ReportObjects("SumofCrRetAmt1").ObjectFormat.EnableSuppress = True
                        ' In ReportFooterSection3, which prints only in summary mode, each hidden
                        ' sum goes together with a count object, so neither the sums nor the
                        ' counts for the credit and return columns appear.
                        .Sections("ReportFooterSection3").ReportObjects("SumofCrRetAmt6").ObjectFormat.EnableSuppress = True
                        .Sections("ReportFooterSection3").ReportObjects("CrRetCount1").ObjectFormat.EnableSuppress = True
                        .Sections("ReportFooterSection3").ReportObjects("SumofDrRetAmt6").ObjectFormat.EnableSuppress = True
                        .Sections("ReportFooterSection3").ReportObjects("DrRetCount1").ObjectFormat.EnableSuppress = True
                        .Sections("ReportFooterSection3").ReportObjects("SumofCrAmt6").ObjectFormat.EnableSuppress = True
                        .Sections("ReportFooterSection3").ReportObjects("CrCount1").ObjectFormat.EnableSuppress = True

                        ' Inside the With, vRptO.m_Report.ReportDefinition and the leading-dot
                        ' members refer to the same definition.
                        If mSummary = True Then
                            ' gStrRepHeader is not set in this function, so whatever it holds at
                            ' call time is what Text17 prints.
                            CType(vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection3").ReportObjects("Text17"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            ' The title differs from report 1's only by the words Debit Amount &
                            ' after ECS.
                            CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text18"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "ECS Debit Amount & Date Wise Report From " & Stdate.ToShortDateString.ToString & "  To  " & EnDate.ToShortDateString.ToString & " As On " & WorkingDate.ToShortDateString.ToString
                            CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text28"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :      " & UserId & "/" & TerminalId
                            ' Concatenating Today directly uses Visual Basic's date conversion,
                            ' which leaves out the time of a midnight value. Today.ToString, used
                            ' in the detail branch, applies the general format and prints a
                            ' midnight time after the date.
                            CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text30"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today
                            ' These ten section toggles are the same as report 1's summary set,
                            ' and the object suppressions above still apply within the sections
                            ' shown.
                            .Sections("DetailSection1").SectionFormat.EnableSuppress = True
                            .Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                            .Sections("GroupFooterSection2").SectionFormat.EnableSuppress = True
                            .Sections("GroupFooterSection1").SectionFormat.EnableSuppress = True
                            .Sections("ReportFooterSection1").SectionFormat.EnableSuppress = True
                            .Sections("PageHeaderSection1").SectionFormat.EnableSuppress = True
                            .Sections("GroupFooterSection4").SectionFormat.EnableSuppress = False
                            .Sections("GroupFooterSection5").SectionFormat.EnableSuppress = False
                            .Sections("ReportFooterSection3").SectionFormat.EnableSuppress = False
                            .Sections("PageHeaderSection3").SectionFormat.EnableSuppress = False
                        Else
                            ' txtBrName is reached through PageHeaderSection1, as in reports 2, 3
                            ' and 6.
                            CType(vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection1").ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(vRptO.m_Report.ReportDefinition.ReportObjects("txtRpt"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "ECS Debit Amount & Date Wise Report From " & Stdate.ToShortDateString.ToString & "  To  " & EnDate.ToShortDateString.ToString & " As On " & WorkingDate.ToShortDateString.ToString
                            CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text27"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :      " & UserId & "/" & TerminalId
                            CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text29"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString
                            ' The ten detail toggles match report 1's, so report 5 differs from
                            ' report 1 only in its titles and in the objects hidden above.
                            .Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                            .Sections("PageHeaderSection3").SectionFormat.EnableSuppress = True
                            .Sections("GroupFooterSection4").SectionFormat.EnableSuppress = True
                            .Sections("GroupFooterSection5").SectionFormat.EnableSuppress = True
                            .Sections("ReportFooterSection3").SectionFormat.EnableSuppress = True
                            .Sections("DetailSection1").SectionFormat.EnableSuppress = False
                            .Sections("PageHeaderSection1").SectionFormat.EnableSuppress = False
                            .Sections("GroupFooterSection1").SectionFormat.EnableSuppress = False
                            .Sections("GroupFooterSection2").SectionFormat.EnableSuppress = False
                            .Sections("ReportFooterSection1").SectionFormat.EnableSuppress = False


                        End If
                    End With
                ElseIf mReport = 6 Then
                    ' Unlike report 5, this branch also writes its captions through the
                    ' leading-dot members of the With target.
                    With vRptO.m_Report.ReportDefinition
                        .Sections("PageHeaderSection3").ReportObjects("Text19").ObjectFormat.EnableSuppress = True
                        .Sections("PageHeaderSection3").ReportObjects("Text20").ObjectFormat.EnableSuppress = True
                        .Sections("PageHeaderSection3").ReportObjects("Text21").ObjectFormat.EnableSuppress = True
                        .Sections("PageHeaderSection3").ReportObjects("Text22").ObjectFormat.EnableSuppress = True
                        .Sections("PageHeaderSection3").ReportObjects("Text23").ObjectFormat.EnableSuppress = True
                        ' Once these six are hidden, Text25 is the only object in the Text19 to
                        ' Text25 range still showing in the summary header.
                        .Sections("PageHeaderSection3").ReportObjects("Text24").ObjectFormat.EnableSuppress = True
                        ' Report 6 hides the same objects as report 5. Relabelling Text25 here and
                        ' Text12 in PageHeaderSection1 is what gives its remaining amount column a
                        ' credit heading.
                        CType(.Sections("PageHeaderSection3").ReportObjects("Text25"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Cr. Amt."
                        .Sections("PageHeaderSection1").ReportObjects("Text13").ObjectFormat.EnableSuppress = True
                        .Sections("PageHeaderSection1").ReportObjects("Text14").ObjectFormat.EnableSuppress = True
                        .Sections("PageHeaderSection1").ReportObjects("Text16").ObjectFormat.EnableSuppress = True
                        CType(.Sections("PageHeaderSection1").ReportObjects("Text12"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Cr. Amt."
                        ' The fields and sums hidden from here on are the same list as in report
                        ' 5. Reports 5 and 6 therefore leave the same detail and footer objects
                        ' visible, and differ only in their headings and titles.
                        .Sections("DetailSection1").ReportObjects("CrRetAmt1").ObjectFormat.EnableSuppress = True
                        .Sections("DetailSection1").ReportObjects("DrRetAmt1").ObjectFormat.EnableSuppress = True
                        .Sections("DetailSection1").ReportObjects("CrAmt1").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection1").ReportObjects("SumofDrAmt2").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection1").ReportObjects("SumofDrRetAmt3").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection1").ReportObjects("SumofCrRetAmt3").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection4").ReportObjects("CrTotal1").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection4").ReportObjects("SumofCrAmt5").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection4").ReportObjects("DrRettotal1").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection4").ReportObjects("SumofDrRetAmt4").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection4").ReportObjects("CrRetTotal1").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection4").ReportObjects("SumofCrRetAmt4").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection2").ReportObjects("SumofCrAmt2").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection2").ReportObjects("SumofDrRetAmt2").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection2").ReportObjects("SumofCrRetAmt2").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection5").ReportObjects("RTotal11").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection5").ReportObjects("SumofCrAmt4").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection5").ReportObjects("RTotal21").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection5").ReportObjects("SumofDrRetAmt5").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection5").ReportObjects("RTotal31").ObjectFormat.EnableSuppress = True
                        .Sections("GroupFooterSection5").ReportObjects("SumofCrRetAmt5").ObjectFormat.EnableSuppress = True
                        .Sections("ReportFooterSection1").ReportObjects("SumofCrAmt1").ObjectFormat.EnableSuppress = True
                        .Sections("ReportFooterSection1").ReportObjects("SumofDrRetAmt1").ObjectFormat.EnableSuppress = True
                        .Sections("ReportFooterSection1").ReportObjects("SumofCrRetAmt1").ObjectFormat.EnableSuppress = True
                        .Sections("ReportFooterSection3").ReportObjects("SumofCrRetAmt6").ObjectFormat.EnableSuppress = True
                        .Sections("ReportFooterSection3").ReportObjects("CrRetCount1").ObjectFormat.EnableSuppress = True
                        .Sections("ReportFooterSection3").ReportObjects("SumofDrRetAmt6").ObjectFormat.EnableSuppress = True
                        .Sections("ReportFooterSection3").ReportObjects("DrRetCount1").ObjectFormat.EnableSuppress = True
                        .Sections("ReportFooterSection3").ReportObjects("SumofCrAmt6").ObjectFormat.EnableSuppress = True
                        .Sections("ReportFooterSection3").ReportObjects("CrCount1").ObjectFormat.EnableSuppress = True

                        ' Uses the same section set as report 1's summary mode, with the credit
                        ' title.
                        If mSummary = True Then
                            ' Text17 is reached through its section, and Text18, Text28 and Text30
                            ' through a whole-report lookup, all through the With target.
                            CType(.Sections("PageHeaderSection3").ReportObjects("Text17"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            ' The credit title differs from report 5's only by Credit in place of
                            ' Debit.
                            CType(.ReportObjects("Text18"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "ECS Credit Amount & Date Wise Report From " & Stdate.ToShortDateString.ToString & "  To  " & EnDate.ToShortDateString.ToString & " As On " & WorkingDate.ToShortDateString.ToString
                            CType(.ReportObjects("Text28"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :      " & UserId & "/" & TerminalId
                            CType(.ReportObjects("Text30"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString
                            ' The ten summary toggles are the same as in reports 1 and 5.
                            .Sections("DetailSection1").SectionFormat.EnableSuppress = True
                            .Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                            .Sections("GroupFooterSection2").SectionFormat.EnableSuppress = True
                            .Sections("GroupFooterSection1").SectionFormat.EnableSuppress = True
                            .Sections("ReportFooterSection1").SectionFormat.EnableSuppress = True
                            .Sections("PageHeaderSection1").SectionFormat.EnableSuppress = True
                            .Sections("GroupFooterSection4").SectionFormat.EnableSuppress = False
                            .Sections("GroupFooterSection5").SectionFormat.EnableSuppress = False
                            .Sections("ReportFooterSection3").SectionFormat.EnableSuppress = False
                            .Sections("PageHeaderSection3").SectionFormat.EnableSuppress = False
                        Else
                            ' The detail captions match report 5's, with Credit in place of Debit
                            ' in the title.
                            CType(.Sections("PageHeaderSection1").ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.ReportObjects("txtRpt"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "ECS Credit Amount & Date Wise Report From " & Stdate.ToShortDateString.ToString & "  To  " & EnDate.ToShortDateString.ToString & " As On " & WorkingDate.ToShortDateString.ToString
                            CType(.ReportObjects("Text27"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :      " & UserId & "/" & TerminalId
                            CType(.ReportObjects("Text29"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString
                            ' The ten detail toggles match those of reports 1 and 5.
                            .Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                            .Sections("PageHeaderSection3").SectionFormat.EnableSuppress = True
                            .Sections("GroupFooterSection4").SectionFormat.EnableSuppress = True
                            .Sections("GroupFooterSection5").SectionFormat.EnableSuppress = True
                            .Sections("ReportFooterSection3").SectionFormat.EnableSuppress = True
                            .Sections("DetailSection1").SectionFormat.EnableSuppress = False
                            .Sections("PageHeaderSection1").SectionFormat.EnableSuppress = False
                            .Sections("GroupFooterSection1").SectionFormat.EnableSuppress = False
                            .Sections("GroupFooterSection2").SectionFormat.EnableSuppress = False
                            .Sections("ReportFooterSection1").SectionFormat.EnableSuppress = False


                        End If
                    End With
                End If

            ElseIf mReport = 2 Then
                ' Report 2 pairs each row with its own amounts through four left self-joins on
                ' auto. Each is wrapped in the function from GetIsNullForSQL, so an amount that
                ' does not apply comes back as 0 rather than NULL as in reports 1, 5 and 6. In
                ' spite of the outer joins, the where on b.Code excludes rows with no BranchMaster
                ' match. The inner join to accounttype on ac's columns excludes rows with no
                ' account. FAcType and TAcType are not applied in this query. The aliases
                ' DrRetAmount and CrRetAmount differ from report 1's DrRetAmt and CrRetAmt; they
                ' are the field names the ECSBranchWise report file receives.
                If vRptO.GetReport(ReportVchType.ECSBranchWise, RptFileTypeEnum.CrystalFile, True) = True Then
                    ' a is the base row, and c, d, e and f each join back to it through auto plus
                    ' a code and status condition. A row whose auto matches more than one row
                    ' meeting one condition therefore comes out once per match. For a row with
                    ' code 22, status 0 and ECSTransAmount 500 whose auto no other row shares, d
                    ' matches that same row. CrAmt is then 500, while DrAmt, DrRetAmount and
                    ' CrRetAmount are 0.
                    mSQL = "Select b.Code as ECSBrCd, b.Name as ECSBrName, a.DestAcNo as acno, a.DestAcHolder as Name, a.ECSTransDate as ""Date"", a.ECSTransDate , a.DestSortCode as BankCode, a.UserNumber, a.UserName, a.UserDebit, " & _
                           GetIsNullForSQL() & "(c.ECSTransAmount,0) as DrAmt , " & GetIsNullForSQL() & "(d.ECSTransAmount,0) as CrAmt , " & GetIsNullForSQL() & "(e.ECSTransAmount,0) as DrRetAmount , " & GetIsNullForSQL() & "(f.ECSTransAmount,0) as CrRetAmount " & _
                           " , ac.actype, ACType.AccountName AS ACTypeName,ACType.Alphacode " & _
                           " from ECSRBIFileDtl a " & _
                           " LEFT OUTER JOIN BranchMaster b " & _
                           " ON a.branchcode=b.code " & _
                           " LEFT OUTER JOIN ECSRBIFileDtl c " & _
                           " ON a.auto=c.auto and c.ECSTransCode = 66 and c.status <> 2 " & _
                           " LEFT OUTER JOIN ECSRBIFileDtl d " & _
                           " ON a.auto=d.auto and d.ECSTransCode = 22 and d.status <> 2 " & _
                           " LEFT OUTER JOIN ECSRBIFileDtl e " & _
                           " ON a.auto=e.auto and e.ECSTransCode = 66 and e.status = 2 " & _
                           " LEFT OUTER JOIN ECSRBIFileDtl f " & _
                           " ON a.auto=f.auto and f.ECSTransCode = 22 and f.status = 2 " & _
                           " left outer join accounts ac on a.BranchCode=ac.BranchCode and a.DestAcno=ac.Acno " & _
                           " inner join accounttype actype on actype.Code=ac.Actype and actype.BaseType=ac.BaseType " & _
                           " where b.Code between " & mFromBranch & " and " & mToBranch & _
                           " and a.ECSTransDate Between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                           " order by a.ECSTransDate "


                    ' Same as report 1's summary mode, except that GroupFooterSection5 stays
                    ' hidden here.
                    If mSummary = True Then

                        ' Text18 is written before Text17 here. The order does not matter, because
                        ' each statement sets a different object.
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text18"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "ECS Branch & Date Wise Report From " & Stdate.ToShortDateString.ToString & "  To  " & EnDate.ToShortDateString.ToString & " As On " & WorkingDate.ToShortDateString.ToString
                        CType(vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection3").ReportObjects("Text17"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' The User Id caption is built the same way in every branch, joining
                        ' UserId and TerminalId with a slash.
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text28"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :      " & UserId & "/" & TerminalId
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text30"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToShortDateString
                        vRptO.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection2").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("ReportFooterSection1").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection1").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection4").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection5").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("ReportFooterSection3").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection3").SectionFormat.EnableSuppress = False

                    Else
                        ' txtBrName is reached through PageHeaderSection1, where it sits.
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("txtRpt"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "ECS Branch & Date Wise Report From " & Stdate.ToShortDateString.ToString & "  To  " & EnDate.ToShortDateString.ToString & " As On " & WorkingDate.ToShortDateString.ToString
                        CType(vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection1").ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text27"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :      " & UserId & "/" & TerminalId
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text29"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString
                        ' The ten detail toggles match those of every other report branch.
                        vRptO.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection3").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection4").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection5").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("ReportFooterSection3").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection1").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection2").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("ReportFooterSection1").SectionFormat.EnableSuppress = False
                    End If

                Else
                    ' Leaves without a report when the branch-wise file fails to load. blndata
                    ' keeps the caller's value, and Finally still clears the locals.
                    Exit Function
                End If

            ElseIf mReport = 3 Then
                ' Same query as report 2. The SQL only orders by date, so any grouping by month
                ' comes from the ECSMonthlyNBranchwise report file.
                If vRptO.GetReport(ReportVchType.ECSMonthlyNBranchwise, RptFileTypeEnum.CrystalFile, True) = True Then
                    ' The JOIN fragments here end without a trailing space, so the leading space
                    ' of the next fragment is what separates words such as b and ON; keep it when
                    ' editing. For a code 66, status 2 row of 300 whose auto no other row shares,
                    ' e matches it. DrRetAmount is then 300, and the other three amounts are 0.
                    mSQL = "Select b.Code as ECSBrCd, b.Name as ECSBrName, a.DestAcNo as acno, a.DestAcHolder as Name, a.ECSTransDate as ""Date"", a.ECSTransDate , a.DestSortCode as BankCode, a.UserNumber, a.UserName, a.UserDebit, " & _
                           GetIsNullForSQL() & "(c.ECSTransAmount,0) as DrAmt , " & GetIsNullForSQL() & "(d.ECSTransAmount,0) as CrAmt , " & GetIsNullForSQL() & "(e.ECSTransAmount,0) as DrRetAmount , " & GetIsNullForSQL() & "(f.ECSTransAmount,0) as CrRetAmount " & _
                           " , ac.actype, ACType.AccountName AS ACTypeName,ACType.Alphacode " & _
                           " from ECSRBIFileDtl a " & _
                           " LEFT OUTER JOIN BranchMaster b" & _
                           " ON a.branchcode=b.code " & _
                           " LEFT OUTER JOIN ECSRBIFileDtl c" & _
                           " ON a.auto=c.auto and c.ECSTransCode = 66 and c.status <> 2 " & _
                           " LEFT OUTER JOIN ECSRBIFileDtl d" & _
                           " ON a.auto=d.auto and d.ECSTransCode = 22 and d.status <> 2 " & _
                           " LEFT OUTER JOIN ECSRBIFileDtl e" & _
                           " ON a.auto=e.auto and e.ECSTransCode = 66 and e.status = 2 " & _
                           " LEFT OUTER JOIN ECSRBIFileDtl f" & _
                           " ON a.auto=f.auto and f.ECSTransCode = 22 and f.status = 2 " & _
                           " left outer join accounts ac on a.BranchCode=ac.BranchCode and a.DestAcno=ac.Acno " & _
                           " inner join accounttype actype on actype.Code=ac.Actype and actype.BaseType=ac.BaseType " & _
                           " where b.Code between " & mFromBranch & " and " & mToBranch & _
                           " and a.ECSTransDate Between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                           " order by a.ECSTransDate "

                    ' Unlike reports 2 and 4, summary mode here shows GroupFooterSection5.
                    If mSummary = True Then
                        ' Text17 goes through PageHeaderSection3, as in reports 1, 2, 5 and 6, and
                        ' Text18 gets the month-and-branch title.
                        CType(vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection3").ReportObjects("Text17"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text18"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "ECS Month & Branch Wise Report From " & Stdate.ToShortDateString.ToString & "  To  " & EnDate.ToShortDateString.ToString & " As On " & WorkingDate.ToShortDateString.ToString
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text28"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :      " & UserId & "/" & TerminalId
                        ' Unlike report 2's summary branch, this one formats System Date with
                        ' Today.ToString.
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text30"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString
                        ' Apart from GroupFooterSection5, these toggles are the same as report 2's
                        ' summary set.
                        vRptO.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection2").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("ReportFooterSection1").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection1").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection4").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection5").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("ReportFooterSection3").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection3").SectionFormat.EnableSuppress = False

                    Else
                        ' Detail mode writes the same four caption objects as report 2, with the
                        ' month-and-branch title.
                        CType(vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection1").ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("txtRpt"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "ECS Month & Branch Wise Report From " & Stdate.ToShortDateString.ToString & "  To  " & EnDate.ToShortDateString.ToString & " As On " & WorkingDate.ToShortDateString.ToString
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text27"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :      " & UserId & "/" & TerminalId
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text29"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString
                        ' The ten detail toggles match those of every other branch.
                        vRptO.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection3").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection4").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection5").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("ReportFooterSection3").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection1").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection2").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("ReportFooterSection1").SectionFormat.EnableSuppress = False
                    End If
                Else
                    ' Returns Nothing when the monthly file cannot be loaded, leaving blndata
                    ' untouched.
                    Exit Function
                End If

            ElseIf mReport = 4 Then
                ' The rejection summary file must load before the charges query is written;
                ' otherwise the Else below exits.
                If vRptO.GetReport(ReportVchType.ECSRejectionSummary, RptFileTypeEnum.CrystalFile, True) = True Then
                    ' Report 4 keeps only rows with e.status = 2 and reports ReturnCharge, not the
                    ' transaction amount. DrAmt is the charge on a code 66 row and CrAmt the
                    ' charge on a code 22 row, each 0 when it does not apply. A status 2 row with
                    ' any other code still appears, with both amounts 0. BranchMaster is joined by
                    ' a comma after the ANSI joins and matched in the where, so rows with no
                    ' branch match are dropped. No account type range is applied here.
                    mSQL = "Select  b.Code as ECSBrCd, b.Name as ECSBrName, e.ECSTransDate, e.DestAcNo as acno, e.DestAcHolder as Name, e.ECSTransDate as ""Date"", e.DestSortCode as BankCode,  " & _
                            GetIsNullForSQL() & "(f.ReturnCharge,0) DrAmt, " & GetIsNullForSQL() & "(g.ReturnCharge,0) CrAmt " & _
                           " , ac.actype, ACType.AccountName AS ACTypeName,ACType.Alphacode " & _
                           " from ECSRBIFileDtl e " & _
                           " LEFT OUTER JOIN ECSRBIFileDtl f" & _
                           " ON e.auto=f.auto and f.ECSTransCode = 66 and f.status = 2 " & _
                           "  LEFT OUTER JOIN ECSRBIFileDtl g" & _
                           " ON e.auto=g.auto and g.ECSTransCode = 22 and g.status = 2 " & _
                           " left outer join accounts ac on e.DestAcno=ac.Acno and e.branchcode=ac.branchcode " & _
                           " inner join accounttype actype on actype.Code=ac.Actype and actype.BaseType=ac.BaseType " & _
                           " ,BranchMaster b" & _
                           " Where e.status = 2 and e.BranchCode = b.Code" & _
                           " and b.Code between " & mFromBranch & " and " & mToBranch & " and e.ECSTransDate Between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                           " order by e.ECSTransDate"


                    ' Report 4 looks up Text17 and txtBrName across the whole report rather than
                    ' through a named section.
                    If mSummary = True Then
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text17"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' For a status 2 row with code 66 and ReturnCharge 50 whose auto no other
                        ' row shares, f matches that same row, so DrAmt is 50. g finds no code 22
                        ' match, so CrAmt is 0.
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text18"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "ECS Debit & Credit Charges & Date Wise Report From " & Stdate.ToShortDateString.ToString & "  To  " & EnDate.ToShortDateString.ToString & " As On " & WorkingDate.ToShortDateString.ToString
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text28"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :      " & UserId & "/" & TerminalId
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text30"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString
                        ' These summary toggles are the same as report 2's.
                        vRptO.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection2").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("ReportFooterSection1").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection1").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection4").SectionFormat.EnableSuppress = False
                        ' GroupFooterSection5 stays hidden in summary mode, as in report 2.
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection5").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("ReportFooterSection3").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection3").SectionFormat.EnableSuppress = False

                    Else
                        ' txtBrName is found by a whole-report lookup, as Text17 was in summary
                        ' mode.
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("txtRpt"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "ECS Debit & Credit Charges & Date Wise Report From " & Stdate.ToShortDateString.ToString & "  To  " & EnDate.ToShortDateString.ToString & " As On " & WorkingDate.ToShortDateString.ToString
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text27"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :      " & UserId & "/" & TerminalId
                        CType(vRptO.m_Report.ReportDefinition.ReportObjects("Text29"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString
                        ' The ten detail toggles match those of every other branch.
                        vRptO.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection3").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection4").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection5").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("ReportFooterSection3").SectionFormat.EnableSuppress = True
                        vRptO.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("PageHeaderSection1").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("GroupFooterSection2").SectionFormat.EnableSuppress = False
                        vRptO.m_Report.ReportDefinition.Sections("ReportFooterSection1").SectionFormat.EnableSuppress = False
                    End If

                Else
                    ' Returns Nothing when the rejection summary file cannot be loaded, and
                    ' blndata is not assigned.
                    Exit Function
                End If
            End If

            ' The query runs only after the layout has been set, so an empty result still leaves
            ' the loaded report modified but unreturned. Logging follows the query, so a query
            ' that throws goes straight to the Catch and its SQL is not logged.
            dataTable = OpenDataTable(mSQL, "", True)
            ' The log key carries the report number, for example "GetECSReport-4" for the
            ' rejection charges report.
            AddToLog("GetECSReport-" & mReport, mSQL)
            ' With zero rows, blndata is set to False and Nothing is returned, so callers must
            ' check blndata or the result before showing it.
            If dataTable.Rows.Count <= 0 Then
                ' Apart from the success path, this is the only place the function sets blndata,
                ' and here it sets it to False.
                blndata = False
                ' Assigning to the function name sets the value that Exit Function returns, and
                ' Finally still runs before control leaves.
                GetECSReport = Nothing
                Exit Function
            End If
            ' Only the first table of the report is bound, so the loaded file must read all its
            ' fields from that one table, under the names the query gives them.
            vRptO.m_Report.Database.Tables(0).SetDataSource(dataTable)
            ' blndata becomes True only after SetDataSource has returned, so a binding that throws
            ' reaches the Catch with blndata unchanged.
            blndata = True

            ' The return value is taken before Finally runs, so clearing vRptO there does not
            ' affect the report handed back.
            Return vRptO.m_Report

        Catch ex As Exception
            ' Any exception from loading, laying out, querying or binding leaves as the exception
            ' from LANVOVEXError tagged "GetECS". blndata is never assigned on this path, so it keeps
            ' the caller's value.
            Throw LANVOVEXError(ex, "GetECS", g_modName, True)
        Finally
            ' Setting these to Nothing only drops the local references and disposes neither
            ' object. The returned ReportDocument therefore stays usable, and its disposal falls
            ' to the caller.
            dataTable = Nothing
            ' Finally runs on the early exits and after the Throw as well as on success, so these
            ' clears happen on every path.
            vRptO = Nothing
        End Try
    End Function
End Class
