' Builds one of three cheque-book register Crystal reports from a single parameter set, picked by
' mReportFlag and ChqBkStat: the stock ledger or outstanding register (template 14), the lost-book
' register (template 270) or the account-wise register filtered by status (template 15). Each path
' loads its template through clsCallReport.GetReport, builds a SQL string, writes title and user
' texts into named report objects, fetches rows with OpenDataTable, logs the SQL with AddToLog,
' and binds the table to the report. blndata tells the caller whether rows were found, and Nothing
' is returned when there are none or the template fails to load. When mShowSecondDate is set and
' the report type is not 2, the title dates get a bracketed regional date and regional-date
' columns are selected and shown.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.Common
Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' Flags 1 and 3 take the stock-register path and every other value takes the status path. The
    ''' page, cheque, date and account bounds all become inclusive BETWEEN filters. mStAcNo and
    ''' mEndAcNo are used only by the account-wise path, and mCancChqBk only by flag 1.
    ''' </summary>
    Function getCheqStockOsReg(ByRef blndata As Boolean, ByVal mReportFlag As Short, ByVal mDateStart As Date, _
    ByVal mDateEnd As Date, ByVal mCheqStart As Integer, _
    ByVal mCheqEnd As Integer, _
    ByVal mPageStart As Short, ByVal mPageEnd As Short, _
    ByVal mWorkingDate As Date, ByVal ChqBkStat As String, _
    ByVal mStAcNo As Double, ByVal mEndAcNo As Double, ByVal mCancChqBk As Boolean, _
    ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mShowSecondDate As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        'Common for Active,Dorment Accounts
        'For Cheque Book Status Other Than Lost Cheque Book
        Dim oDs As New DataTable
        ' After GetReport succeeds, Rep holds the loaded template in m_Report and its layout kind
        ' in mByteReportType, and type 2 layouts skip the regional-date objects.
        Dim Rep As clsCallReport = New clsCallReport

        ' Holds the SQL text. Each path rebuilds it from scratch, so the initial space is never
        ' run.
        Dim BrDetails As String = " "
        Dim RepHeader As String = ""

        ' The three bracketed regional-date suffixes (working date, start date, end date) stay
        ' empty unless mShowSecondDate is set and the report type is not 2, so titles can always
        ' append them.
        Dim StrRepHeaderForDate1 As String = ""
        Dim StrRepHeaderForDate As String = ""
        Dim StrRepHeaderForDate3 As String = ""

        Try
            ' Set up front so that an early Exit Function, for example after a failed GetReport,
            ' returns Nothing.
            getCheqStockOsReg = Nothing

            ' A zero flag is mapped to 2, which sends it to the status path and not to the stock
            ' register.
            If mReportFlag = 0 Then mReportFlag = 2

            If mReportFlag = 1 Or mReportFlag = 3 Then

                ' If template 14 cannot be loaded, the function returns Nothing and leaves blndata
                ' as the caller passed it.
                If (Rep.GetReport(14)) = False Then Exit Function

                If mShowSecondDate = True And Rep.mByteReportType <> 2 Then
                    StrRepHeaderForDate1 = " ( " & GetRegionDateString(mWorkingDate, True) & " ) "
                    StrRepHeaderForDate = " ( " & GetRegionDateString(mDateStart, , , "", True) & " ) "
                    StrRepHeaderForDate3 = " ( " & GetRegionDateString(mDateEnd, , , "", True) & " ) "
                End If
                ' Columns shared by flags 1 and 3. narration is an empty literal and startpage is
                ' aliased startno to match the report fields.
                BrDetails = "select status,pages,startpage as startno,series,'' as narration"

                If mReportFlag = 3 Then
                    ' recdate is aliased cmdate so that the later ORDER BY cmdate works in both
                    ' stock sub-cases.
                    BrDetails = BrDetails & ",recdate as cmdate,'USD' as CurrencyCode,BranchCode "
                    If mShowSecondDate = True Then
                        If Rep.mByteReportType <> 2 Then
                            ' A scalar subquery reads the regional date whose englishdate equals
                            ' the row's recdate and returns it as ocmddate for the report field.
                            BrDetails = BrDetails & " , (Select regiondate from regiondatemst where englishdate = recdate) as ocmddate "
                            Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtDate1").Text = "Issue Date"
                        End If
                    Else
                        If Rep.mByteReportType <> 2 Then
                            ' Flag 3 still selects an empty ocmddate when second dates are off, so
                            ' the report field always finds its column, and the header label is
                            ' blanked.
                            BrDetails = BrDetails & " , '' as ocmddate "
                            Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtDate1").Text = ""
                        End If
                    End If

                    ' Outstanding means a status of null or 0. A zero mCheqEnd widens the cheque
                    ' upper bound to 999999, so mCheqStart 100 with mCheqEnd 0 gives startpage
                    ' between 100 and 999999.
                    BrDetails = BrDetails & " from chequebookstocktrnbr where " & GetIsNullForSQL() & "(status,0)=0 and recdate " & _
                        " between '" & GetDateStringForSQL(mDateStart) & "' and '" & GetDateStringForSQL(mDateEnd) & "' " & _
                        " and pages between " & mPageStart & " and " & mPageEnd & _
                        " and startpage between " & mCheqStart & " and " & IIf(mCheqEnd = 0, 999999, mCheqEnd)

                    ' The title repeats the filter values as passed in and adds the bracketed
                    ' regional dates when they were computed.
                    RepHeader = "O/s Cheque Book Register For Type Between " & mPageStart & " And " & mPageEnd & _
                    " And Cheque No Between " & mCheqStart & " And " & mCheqEnd & _
                    " And Receive Date Between " & mDateStart & StrRepHeaderForDate & " And " & mDateEnd & StrRepHeaderForDate3 & " As On " & GetDateStringForSQL(mWorkingDate) & StrRepHeaderForDate1
                    Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtDate").Text = "Issue Date"

                Else
                    ' Flag 1 is the stock ledger. Here ocmddate is added only when second dates
                    ' are shown.
                    BrDetails = BrDetails & ",recdate as cmdate,'USD' as CurrencyCode,BranchCode  "
                    If mShowSecondDate = True Then
                        If Rep.mByteReportType <> 2 Then
                            BrDetails = BrDetails & " , (Select regiondate from regiondatemst where englishdate = recdate) as ocmddate "
                            Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtDate1").Text = "Recd Date"
                        End If
                    End If
                    ' The ledger filters only by receive date and page count, with no status or
                    ' cheque-number range.
                    BrDetails = BrDetails & " from chequebookstocktrnbr  where   recdate  between '" & GetDateStringForSQL(mDateStart) & _
                    "' and '" & GetDateStringForSQL(mDateEnd) & "'  and pages between " & mPageStart & " and " & mPageEnd
                    ' With mCancChqBk set, cancelled books (status 2) are dropped. A null status
                    ' counts as 0 and stays in.
                    If mCancChqBk Then BrDetails = BrDetails & " and " & GetIsNullForSQL() & "(status,0) <>2 "

                    ' A zero mPageEnd is printed as 100 in the title, while the query uses the
                    ' value as given.
                    RepHeader = "Cheque Book Stock Ledger Register For Type Between " & mPageStart & _
                    " And " & IIf(mPageEnd = 0, 100, mPageEnd) & " And Receive Date Between " & _
                    mDateStart & StrRepHeaderForDate & " And " & mDateEnd & _
                    StrRepHeaderForDate3 & " As On " & mWorkingDate.ToString("dd/MMM/yyyy") & StrRepHeaderForDate1
                    Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtDate").Text = "Recd Date"
                End If
                ' The head-office branch code sees every branch. Any other code limits rows to
                ' that branch. This is appended after the WHERE clause, so it fits both stock
                ' sub-cases.
                If mBranchCode <> HOBRANCHCODE Then
                    BrDetails = BrDetails & " and branchcode = " & mBranchCode
                End If
                ' Rows are ordered by book size, then first cheque number, then receive date.
                BrDetails = BrDetails & " order by pages,startpage,cmdate"

                ' Header writes sit in their own Try with an empty Catch, so a template that lacks
                ' one of these objects still gets its data and is returned.
                Try
                    Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbk").Text = gStrRepHeader
                    Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser").Text = "User Id : " & UserID & " / " & TerminalId
                    Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle").Text = RepHeader
                    If mShowSecondDate = True Then
                        If Rep.mByteReportType <> 2 Then
                            ' The regional-date objects in Section3 are shown only when the
                            ' matching column was selected above, and hidden otherwise.
                            Rep.m_Report.ReportDefinition.Sections.Item("Section3").ReportObjects.Item("txtdate1").ObjectFormat.EnableSuppress = False
                            Rep.m_Report.ReportDefinition.Sections.Item("Section3").ReportObjects.Item("ocmddate1").ObjectFormat.EnableSuppress = False
                        End If
                    Else
                        If Rep.mByteReportType <> 2 Then
                            Rep.m_Report.ReportDefinition.Sections.Item("Section3").ReportObjects.Item("txtdate1").ObjectFormat.EnableSuppress = True
                            Rep.m_Report.ReportDefinition.Sections.Item("Section3").ReportObjects.Item("ocmddate1").ObjectFormat.EnableSuppress = True
                        End If
                    End If
                Catch ex As Exception
                End Try
                ' The SQL is logged under this function's name after the query runs.
                oDs = OpenDataTable(BrDetails)
                Call AddToLog("getCheqStockOsReg", BrDetails)
                ' An empty result clears blndata and returns Nothing, so callers must check
                ' blndata or the return value before showing the report.
                If oDs.Rows.Count <= 0 Then
                    blndata = False
                    getCheqStockOsReg = Nothing
                    Exit Function
                Else
                    ' The same table feeds both the main report and the rptCheqStockOsRegSummary
                    ' subreport.
                    Rep.m_Report.Database.Tables(0).SetDataSource(oDs)
                    Rep.m_Report.Subreports.Item("rptCheqStockOsRegSummary").Database.Tables(0).SetDataSource(oDs)
                    blndata = True
                    getCheqStockOsReg = Rep.m_Report
                End If

            Else

                ' Status "99" selects the lost-book register. Every other status, including "6"
                ' for all, goes to the account-wise register.
                Select Case UCase(ChqBkStat)
                    Case "99"
                        If (Rep.GetReport(270)) = False Then Exit Function

                        If mShowSecondDate = True And Rep.mByteReportType <> 2 Then
                            StrRepHeaderForDate1 = " ( " & GetRegionDateString(mWorkingDate, True) & " ) "
                            StrRepHeaderForDate = " ( " & GetRegionDateString(mDateStart, , , "", True) & " ) "
                            StrRepHeaderForDate3 = " ( " & GetRegionDateString(mDateEnd, , , "", True) & " ) "
                        End If

                        ' Lost inward cheque entries are joined to branchmaster by branch code to
                        ' get the branch name.
                        BrDetails = " select a.pages,a.branchcode,b.name as BrName, a.entrydate,a.series,a.startno, " & _
                            " a.noofbooks,a.referstr,'USD' as CurrencyCode from lostinwardchqtrn a, branchmaster b " & _
                            " where a.branchcode = b.code "

                        If mBranchCode <> HOBRANCHCODE Then
                            BrDetails = BrDetails & " and a.branchcode = " & mBranchCode
                        End If

                        RepHeader = "Cheque Book Register For Lost "
                        ' Here mCheqEnd is used as given, without the 999999 substitution from the
                        ' outstanding register. Results are ordered by branch, then page count,
                        ' then series.
                        BrDetails = BrDetails & " and a.entrydate between '" & GetDateStringForSQL(mDateStart) & _
                            "' and '" & GetDateStringForSQL(mDateEnd) & "' and a.startno between " & mCheqStart & _
                            " and " & mCheqEnd & " and a.pages between " & mPageStart & " and " & mPageEnd & _
                           " order by a.branchcode,a.pages,a.series"

                        Try

                            ' Dates in this title are formatted as dd/MMM/yyyy, for example
                            ' 05/Mar/2021.
                            RepHeader = RepHeader & " Type Between " & mPageStart & " And " & mPageEnd & _
                           " And Cheque No Between " & mCheqStart & " And " & mCheqEnd & _
                            " And Entry Date Between " & mDateStart.ToString("dd/MMM/yyyy") & " And " & mDateEnd.ToString("dd/MMM/yyyy") & _
                            " As On " & mWorkingDate.ToString("dd/MMM/yyyy")

                            ' This template names its bank header object txtbrname, not txtbk.
                            Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname").Text = gStrRepHeader
                            Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser").Text = "User Id : " & UserID & " / " & TerminalId
                            Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle").Text = RepHeader

                        Catch ex As Exception
                        End Try

                        ' Run and logged the same way as the stock path.
                        oDs = OpenDataTable(BrDetails)
                        Call AddToLog("getCheqStockOsReg", BrDetails)

                        If oDs.Rows.Count <= 0 Then
                            blndata = False
                            getCheqStockOsReg = Nothing
                            Exit Function
                        Else
                            ' Only the main table is bound here, because this path binds no
                            ' subreport.
                            Rep.m_Report.Database.Tables(0).SetDataSource(oDs)
                            blndata = True
                            getCheqStockOsReg = Rep.m_Report
                        End If

                    Case Else
                        ' The account-wise register needs template 15. A load failure returns
                        ' Nothing.
                        If (Rep.GetReport(15)) = False Then Exit Function

                        If mShowSecondDate = True And Rep.mByteReportType <> 2 Then
                            StrRepHeaderForDate1 = " ( " & GetRegionDateString(mWorkingDate, True) & " ) "
                            StrRepHeaderForDate = " ( " & GetRegionDateString(mDateStart, , , "", True) & " ) "
                            StrRepHeaderForDate3 = " ( " & GetRegionDateString(mDateEnd, , , "", True) & " ) "
                        End If
                        ' Columns are aliased stat, type and cheq to match the template's fields.
                        ' actype carries the account type's alphacode.
                        BrDetails = "select a.acno, c.name ,b.alphacode as actype, a.status as stat," & _
                                    "a.pages as type,a.startpage as cheq,a.series as series, a.recdate,'' as narration,b.CurrencyCode,a.BranchCode "

                        If mShowSecondDate And Rep.mByteReportType <> 2 Then
                            ' orecdate is selected only when the regional-date field will be
                            ' shown.
                            BrDetails = BrDetails & " , (Select RegionDate From RegionDateMst where Englishdate = a.recdate ) as orecdate "
                        End If
                        ' The account type is matched on both code and currency, and the account
                        ' on the same branch. Account numbers between mStAcNo and mEndAcNo are
                        ' included at both ends.
                        BrDetails = BrDetails & " from chequebookstocktrnbr a,accounttype b,accounts c" + _
                                " where a.acno = c.acno and c.actype = b.code and c.CurrencyCode=b.CurrencyCode and a.BranchCode =c.BranchCode " + _
                                " and  a.acno between " & mStAcNo & " and " & mEndAcNo

                        If mBranchCode <> HOBRANCHCODE Then
                            BrDetails = BrDetails & " and a.branchcode = " & mBranchCode
                        End If
                        ' Any status other than "6" filters rows to exactly that numeric status,
                        ' with null counted as 0. For example, "5" gives status=5 and the title
                        ' "Issue". A value not listed in the Case leaves the title prefix empty.
                        If UCase(ChqBkStat) <> "6" Then

                            BrDetails = BrDetails & " and " & GetIsNullForSQL() & "(a.status,0)=" & CInt(ChqBkStat)
                            Select Case ChqBkStat
                                Case "0"
                                    RepHeader = "Cheque Book Register For Received  And"
                                Case "2"
                                    RepHeader = "Cheque Book Register For Cancel And"
                                Case "3"
                                    RepHeader = "Cheque Book Register For Transfer And"
                                Case "5"
                                    RepHeader = "Cheque Book Register For Issue And"

                                Case "9"
                                    RepHeader = "Cheque Book Register For Delete And"


                            End Select
                        Else
                            RepHeader = "Cheque Book Register For All"

                        End If


                        ' This register filters on issuedate, not recdate, and sorts by the type
                        ' alias, then cheque, account and receive date.
                        BrDetails = BrDetails & " and a.issuedate between '" & GetDateStringForSQL(mDateStart) & _
                        "' and '" & GetDateStringForSQL(mDateEnd) & "' and startpage" & _
                            " between " & mCheqStart & " and " & mCheqEnd & " and pages between " & mPageStart & _
                            " and " & mPageEnd & " order by type,a.startpage,a.acno,a.recdate"

                        ' The title ends with the working date in the same SQL date format used in
                        ' the query.
                        RepHeader = RepHeader & " Type Between " & mPageStart & " And " & mPageEnd & _
                        " And Cheque No Between " & mCheqStart & " And " & mCheqEnd & _
                        " And Issue Date Between " & mDateStart & " And " & mDateEnd & _
                        " And A/c Between " & mStAcNo & " And " & mEndAcNo & _
                        " As On " & GetDateStringForSQL(mWorkingDate)

                        Try

                            Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbk").Text = gStrRepHeader
                            ' Type 2 layouts carry txtUser and a txtSysDate stamped with the
                            ' current time. Other layouts put the user line in TEXT17.
                            If Rep.mByteReportType = 2 Then

                                Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser").Text = "User Id : " & UserID & " / " & TerminalId
                                Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSysDate").Text = Now().ToString()

                            Else

                                Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("TEXT17").Text = "User Id : " & UserID & " / " & TerminalId

                            End If
                            Rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle").Text = RepHeader


                            If mShowSecondDate = True Then
                                If Rep.mByteReportType <> 2 Then
                                    ' orecdate1 is shown or hidden to match whether orecdate was
                                    ' selected.
                                    Rep.m_Report.ReportDefinition.Sections.Item("Section3").ReportObjects.Item("orecdate1").ObjectFormat.EnableSuppress = False

                                End If
                            Else
                                If Rep.mByteReportType <> 2 Then
                                    Rep.m_Report.ReportDefinition.Sections.Item("Section3").ReportObjects.Item("orecdate1").ObjectFormat.EnableSuppress = True

                                End If
                            End If
                        Catch ex As Exception
                        End Try
                        ' The query runs outside the header Try, so database errors reach the
                        ' outer Catch.
                        oDs = OpenDataTable(BrDetails)
                        Call AddToLog("getCheqStockOsReg", BrDetails)

                        ' No rows means blndata is False and Nothing is returned.
                        If oDs.Rows.Count <= 0 Then
                            blndata = False
                            getCheqStockOsReg = Nothing
                            Exit Function
                        Else
                            ' A non-empty result is bound, blndata is set to True and the loaded
                            ' report is returned.
                            Rep.m_Report.Database.Tables(0).SetDataSource(oDs)
                            blndata = True
                            getCheqStockOsReg = Rep.m_Report
                        End If
                End Select
            End If
        Catch ex As Exception
            ' Errors from loading, querying or binding are passed to LANVOVEXError with the
            ' function name and g_modName, and its result is thrown. Errors inside the header Try
            ' blocks are swallowed and never reach here.
            Throw LANVOVEXError(ex, "getCheqStockOsReg", g_modName)

        End Try

    End Function


End Class
