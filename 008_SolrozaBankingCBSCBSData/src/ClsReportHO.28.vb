' Builds the interest, balance-comparison, cash-flow, user-activity and agent-commission reports,
' mostly as Crystal ReportDocument objects loaded through clsCallReport.GetReport by template
' number and bound to a DataTable. Data comes from three places: dIntAdvice summary methods, a SQL
' query run here through OpenDataTable, or a table the caller passes in. Every function reports
' through the ByRef blnData flag, which is False when there are no rows or no template was loaded,
' and returns Nothing in those cases. Header text objects are filled inside inner Try blocks that
' swallow errors, so a template missing an object still returns a report. Outer errors are
' rethrown through LANVOVEXError, and Finally blocks clear and dispose the tables that were used.
Imports System.Data
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReportHO
    Inherits ClsCommon

#Region "Report Interest Advice"

    ''' <summary>
    ''' Builds the applied-interest summary from one template, 10012, grouped by branch when
    ''' optBranchWise is True and by account type otherwise. OptDetail shows or hides the group and
    ''' detail sections. blnData comes back True only when rows exist and the template loaded.
    ''' </summary>
    Public Function GetInterestReport(ByRef blnData As Boolean, ByVal UserId As String, ByVal TerminalId As Integer, ByVal optBranchWise As Boolean, ByVal OptDetail As Boolean, _
                                ByVal startBranch As Integer, ByVal EndBranch As Integer, ByVal RepDate As Date, ByVal StartAcno As Double, ByVal EndAcno As Double, Optional ByVal pStAcType As Integer = 0, _
                                Optional ByVal pEnActype As Integer = 0, Optional ByVal pBranchCode As Integer = 9999) As ReportDocument

        Dim rs As New DataTable
        Dim strsql As String = ""
        Dim ds As New DataTable
        Dim Mint As dIntAdvice
        Dim mRpt As New clsCallReport
        Try
            ' The advice covers a single day, because StartDate, EndDate and RepDate all receive
            ' RepDate.
            Mint = New dIntAdvice
            Mint.StartBranch = startBranch
            Mint.EndBranch = EndBranch
            Mint.StartDate = RepDate
            Mint.EndDate = RepDate
            Mint.StartAcNo = StartAcno
            Mint.EndAcno = EndAcno
            Mint.RepDate = RepDate
            ' CShort throws OverflowException for values beyond the Short range. That exception is
            ' rethrown through LANVOVEXError.
            Mint.StartAcType = CShort(pStAcType)
            ' When the defaults of 0 are left in place, both account-type bounds are 0. How
            ' dIntAdvice reads that range is decided inside its summary methods.
            Mint.EndAcType = CShort(pEnActype)
            Dim strRepTitle As String
            If optBranchWise Then
                strRepTitle = "Interest Applied Branchwise Summary for the period"
                ' The branch-wise summary takes no branch code, so pBranchCode affects only the
                ' account-type branch below.
                rs = Mint.fBrAcTypeWiseSummary()
                ' An empty result ends the call before any template is loaded. Finally still runs
                ' and disposes rs.
                If rs.Rows.Count <= 0 Then
                    blnData = False
                    Return Nothing
                End If
                If mRpt.GetReport(10012, RptFileTypeEnum.PDF, True) Then
                    mRpt.m_Report.Database.Tables(0).SetDataSource(rs)
                    ' blnData is set True once the data is bound, even if a header object is
                    ' missing, and the report is returned.
                    Try
                        If Not OptDetail Then
                            ' The summary-only layout hides the group header, group footer and
                            ' detail sections, leaving only the totals the template prints
                            ' elsewhere.
                            mRpt.m_Report.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                            mRpt.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(0).SectionFormat.EnableSuppress = True
                            mRpt.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = True
                        Else
                            mRpt.m_Report.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                            mRpt.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(0).SectionFormat.EnableSuppress = False
                            mRpt.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = False
                        End If
                        ' RepDate is turned into text with VB's default date-to-string conversion,
                        ' so the title follows the current culture's short date format.
                        CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = strRepTitle & " As On " & RepDate
                        CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                        CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = UserId & "/" & TerminalId

                    Catch ex As Exception

                    End Try
                    blnData = True
                Else
                    blnData = False
                    Return Nothing
                End If


            Else
                'Acctypewise summary
                strRepTitle = "Interest Applied Account Typewise Summary for the period"
                ' pBranchCode defaults to 9999 when the caller omits it.
                rs = Mint.fAcTypeBrWiseSummary(pBranchCode)
                If rs.Rows.Count <= 0 Then
                    blnData = False
                    Return Nothing
                End If

                If mRpt.GetReport(10012, RptFileTypeEnum.PDF, True) Then
                    mRpt.m_Report.Database.Tables(0).SetDataSource(rs)

                    Try
                        If Not OptDetail Then
                            ' This layout has no GroupFooterArea1 toggle, so only the group header
                            ' and detail sections change with OptDetail.
                            mRpt.m_Report.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                            mRpt.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = True
                        Else
                            mRpt.m_Report.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                            mRpt.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = False
                        End If
                        ' If any of these three lookups fails, the lines after it are skipped, and
                        ' the report is still returned with blnData True.
                        CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = strRepTitle & " As On " & RepDate
                        CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                        CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = UserId & "/" & TerminalId

                    Catch ex As Exception

                    End Try
                    blnData = True
                Else
                    blnData = False
                    Return Nothing
                End If


            End If
            ' Both branches reach this line only after binding data and setting blnData to True.
            ' Every failure path has already returned Nothing.
            Return mRpt.m_Report
        Catch ex As Exception
            ' Any error from dIntAdvice, from the template load or from the CShort conversions
            ' ends up here, while header-object errors were already swallowed.
            Throw LANVOVEXError(ex, "GetInterestReport", g_modName, True)
        Finally
            If rs Is Nothing = False Then
                rs.Clear()
                rs.Dispose()
                rs = Nothing
            End If
            If ds Is Nothing = False Then
                ds.Clear()
                ds.Dispose()
                ds = Nothing
            End If

            Mint = Nothing
            mRpt = Nothing
        End Try


    End Function

#End Region


#Region "For Further Interest Advice"
    ''' <summary>
    ''' Returns the raw forward-interest rows from dIntAdvice.fGetForwardInt instead of a report.
    ''' blnData reports whether any rows came back.
    ''' </summary>
    Public Function GetForwardInterest(ByRef blnData As Boolean, ByVal UserId As String, ByVal TerminalId As Integer, _
                            ByVal startBranch As Integer, ByVal EndBranch As Integer, ByVal RepDate As Date, ByVal StartAcno As Double, ByVal EndAcno As Double, _
                            Optional ByVal pEnDate As Date = Nothing) As DataTable

        Dim rs As New DataTable
        Dim Mint As dIntAdvice

        Try
            Mint = New dIntAdvice
            Mint.StartBranch = startBranch
            Mint.EndBranch = EndBranch
            Mint.StartDate = RepDate
            ' If pEnDate is omitted, Nothing for a Date is DateTime.MinValue, 01/01/0001, and that
            ' value is what dIntAdvice receives as the end date.
            Mint.EndDate = pEnDate
            Mint.RepDate = RepDate
            Mint.StartAcNo = StartAcno
            Mint.EndAcno = EndAcno

            ' rs is not disposed in Finally, so the table returned to the caller stays intact.
            rs = Mint.fGetForwardInt()
            If rs.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            Else
                blnData = True
                Return rs
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetForwardInterest", g_modName, True)
        Finally
            Mint = Nothing
        End Try
    End Function

#End Region

    '***** GET BRANCH GLPL AND HO GLPL VS BRANCH GLPL BALANCES ****'
    Public Function GetBrGLPLHOGLPL(ByRef blnData As Boolean, ByVal dtSupdate As Object, ByVal mworkingdate As Date,
                                    ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim mrs As New DataTable
        Dim mrs1 As New DataTable
        Dim strSql As String
        Dim mRpt As New clsCallReport
        Dim strServerSideFileName As String
        Try
            If mRpt.GetReport(9063, RptFileTypeEnum.PDF, True) Then
                ' A past date reads stored closing balances for that date from balances. The
                ' current working date reads the live glpl and branchglpl tables. The comparison
                ' includes the time part, so a time on dtSupdate sends the query down the
                ' historical path.
                If mworkingdate <> CDate(dtSupdate) Then
                    ' The inner query sums closing balances across every branch code except 9999,
                    ' for accounts with basetype 1. The outer join takes the head-office figure
                    ' from the branchcode 9999 row on the same date. Only accounts present in
                    ' glpl, in the branch totals and in both balance rows appear.
                    strSql = "select  glpl.Acno,ac.name," +
                    "b.ClosingBalance  as HoBalacne,a1.branchglplbal as BrTotalBalance " +
                    "from glpl,balances b ,(select bl.acno,sum(closingbalance) as branchglplbal from balances bl,accounts acs  where " +
                    "bl.acno=acs.acno and acs.basetype=1 and bl.branchcode <> 9999 and bl.trndate='" & GetDateStringForSQL(dtSupdate, False) & "'  " +
                    " group by bl.acno) a1 ,accounts ac where glpl.acno=a1.acno  and glpl.acno=ac.acno" &
                    " and b.acno=ac.acno  and b.trndate='" & GetDateStringForSQL(dtSupdate, False) & "' and b.branchcode=9999  order by  glpl.acno "
                Else
                    ' In the live case the head-office figure is glpl.clearbalance and the branch
                    ' total is the sum over branchglpl, with no date filter.
                    strSql = " select  glpl.Acno,ac.name," +
                             "glpl.clearbalance as HoBalacne,a1.branchglplbal as BrTotalBalance " +
                             " from glpl,(select acno,sum(closingbalance) as branchglplbal from branchglpl group by acno) a1 ,accounts ac " +
                             "  where glpl.acno=a1.acno  and glpl.acno=ac.acno order by  glpl.acno "

                End If


                AddToLog("GetBrGLPLHOGLPL", strSql)
                mrs = OpenDataTable(strSql, "", True)
                ' The query runs only after the template has loaded. An empty result returns
                ' Nothing, and blnData is False.
                If mrs.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If
                mRpt.m_Report.Database.Tables(0).SetDataSource(mrs)
                AddToLog("GetTokenregester", strServerSideFileName)
                Try
                    ' The title shows dtSupdate as passed, converted to text by VB's default
                    ' conversion.
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).
                          ReportObjects("txtRptT"), TextObject).Text = "Branch GlPl v/s Ho GLPL " & dtSupdate
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).
                          ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).
                          ReportObjects("Text1"), TextObject).Text = userid & " / " & terminalid
                Catch ex As Exception

                End Try
                ' blnData becomes True even if the header objects were not found, because their
                ' errors are swallowed above.
                blnData = True
            Else
                blnData = False
                Return Nothing
            End If

            Return mRpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBrGLPLHOGLPL", g_modName, True)
        Finally
            If mrs Is Nothing = False Then
                mrs.Clear()
                mrs.Dispose()
                mrs = Nothing
            End If
            If mrs1 Is Nothing = False Then
                mrs1.Clear()
                mrs1.Dispose()
                mrs1 = Nothing
            End If

            mRpt = Nothing
        End Try

    End Function

#Region "CR Pattern Advice"
    ''' <summary>
    ''' Returns rate-pattern history rows as a DataTable. StrRateSelection picks which dIntAdvice
    ''' method supplies them, and the value must match one of the three literals exactly, including
    ''' case and punctuation.
    ''' </summary>
    Public Function GetCrPattern(ByRef blnData As Boolean, ByVal UserId As String, ByVal TerminalId As Integer, _
                                ByVal startBranch As Integer, ByVal EndBranch As Integer, ByVal StartDate As Date, ByVal EndDate As Date, _
                                ByVal StartAcno As Double, ByVal EndAcno As Double, ByVal valRegister As Integer, ByVal valOrderBy As Integer, _
                                ByVal StrRateSelection As String) As DataTable

        Dim rs As New DataTable
        Dim Mint As dIntAdvice

        Try
            Mint = New dIntAdvice
            Mint.StartBranch = startBranch
            Mint.EndBranch = EndBranch
            Mint.StartDate = StartDate
            Mint.EndDate = EndDate
            ' RepDate takes the start of the range here, while EndDate carries the end separately.
            Mint.RepDate = StartDate
            Mint.StartAcNo = StartAcno
            Mint.EndAcno = EndAcno
            ' CByte throws OverflowException outside 0 to 255, and that exception is rethrown
            ' through LANVOVEXError.
            Mint.Register = CByte(valRegister)
            ' OrderBy is handed over as the numeric code converted to text, for example 2 becomes
            ' "2".
            Mint.OrderBy = CStr(valOrderBy)

            ' An unmatched selection leaves rs as the empty table created above, so the call
            ' returns Nothing with blnData False.
            Select Case StrRateSelection
                Case "Cr. Interest"
                    rs = Mint.fGetCrPatternHist()
                Case "FLDSIQ Rate"
                    rs = Mint.fGetFLDSIQPatternHist()
                Case "PLR Rate"
                    rs = Mint.fGetPLRPatternHist()
            End Select
            If rs.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            Else
                blnData = True
                Dim dtResult As DataTable = rs
                ' rs is detached before returning so the Finally block does not clear and dispose
                ' the table the caller receives.
                rs = Nothing
                Return dtResult
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCrPattern", g_modName, True)
        Finally
            If rs Is Nothing = False Then
                rs.Clear()
                rs.Dispose()
                rs = Nothing
            End If

            Mint = Nothing

        End Try
    End Function
#End Region

    ''' <summary>
    ''' Binds a caller-supplied interest register table to template 254 and stamps the bank header,
    ''' the user and terminal, and the system date and time.
    ''' </summary>
    Public Function getIntRegister(ByRef blnData As Boolean, ByVal rs As DataTable, ByVal mworkingdate As Date, ByVal userid As String, _
                                    ByVal terminalid As Integer) As ReportDocument

        Dim mRpt As New clsCallReport
        Try
            ' If the template fails to load, control falls past the If and the function returns
            ' Nothing without assigning blnData.
            If mRpt.GetReport(254, RptFileTypeEnum.PDF, True) Then

                ' A DataTable is passed by reference even though the parameter is ByVal, so the
                ' Clear and Dispose in Finally act on the caller's own table.
                If rs.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If

                mRpt.m_Report.Database.Tables(0).SetDataSource(rs)

                Try
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                    ' The footer uses the machine clock rather than mworkingdate, formatted with
                    ' fixed dd/MM/yyyy and HH:mm patterns. For example, 5 March at 14:07 prints
                    ' "System Date : 05/03/yyyy Time : 14:07" with the actual year.
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSystemDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & _
                                               " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "User Id : " & userid & "/" & terminalid
                Catch ex As Exception

                End Try
                blnData = True
                Return mRpt.m_Report
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getIntRegister", g_modName, True)
        Finally
            mRpt = Nothing
            If rs Is Nothing = False Then
                rs.Clear()
                rs.Dispose()
                rs = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Binds the caller's table to template 9146 and to its subreport rptProductWiseSumm, so both
    ''' show the same rows.
    ''' </summary>
    Public Function GetProductWiseSumm(ByRef blnData As Boolean, ByVal rs As DataTable, ByVal mworkingdate As Date, _
                                      ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        Dim mRpt As New clsCallReport
        Try
            If mRpt.GetReport(9146, RptFileTypeEnum.PDF, True) Then
                If rs.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If

                mRpt.m_Report.Database.Tables(0).SetDataSource(rs)
                Try
                    ' The subreport binding is inside the swallowed Try. If the subreport is
                    ' missing, the three header texts below are skipped too, but the main report
                    ' is still returned.
                    mRpt.m_Report.Subreports("rptProductWiseSumm").Database.Tables(0).SetDataSource(rs)
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "ProductWise Summary " & " as on date " & mworkingdate
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid

                Catch ex As Exception

                End Try
                blnData = True
                Return mRpt.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetProductWiseSumm", g_modName, True)
        Finally
            If rs Is Nothing = False Then
                rs.Clear()
                rs.Dispose()
                rs = Nothing
            End If
            mRpt = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Produces the monthly cash-flow forecast from template 13561 and labels twelve month columns
    ''' starting at mFromDate's month.
    ''' </summary>
    Public Function GetCashflowForeCast(ByRef blnData As Boolean, ByVal rs As DataTable, ByVal rs1 As DataTable, ByVal mworkingdate As Date,
                                            ByVal mFromDate As Date, ByVal mtoDate As Date,
                                        ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        Dim mRpt As New clsCallReport
        Dim lngMoth As Byte
        Dim i As Integer
        Try
            If mRpt.GetReport(13561, RptFileTypeEnum.PDF, True) Then

                ' The row check is made on rs, while rs1 supplies the rows bound to the report. rs
                ' is the table the Finally block clears and disposes.
                If rs.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If

                mRpt.m_Report.Database.Tables(0).SetDataSource(rs1)
                Try
                    ' The columns rotate from the start month and wrap after December. For a start
                    ' in April, Text2 gets April, Text3 through Text10 get May through December,
                    ' Text11 and Text12 get January and February, and Text15 gets March.
                    lngMoth = CByte(mFromDate.Month)
                    For i = 1 To 12
                        Select Case i
                            Case 12
                                ' The twelfth label goes to Text15 instead of Text13, because
                                ' Text13 and Text14 are the page header's bank and title objects
                                ' set below.
                                CType(mRpt.m_Report.ReportDefinition.Areas(1).Sections(2).ReportObjects("Text15"), TextObject).Text = GetMonthName(lngMoth, True)

                            Case Else
                                ' The month objects are looked up by position, the second area and
                                ' its third section, not by name. A template with a different
                                ' layout makes this Try fail silently, and whatever labels were
                                ' already set remain.
                                CType(mRpt.m_Report.ReportDefinition.Areas(1).Sections(2).ReportObjects("Text" & CStr(i + 1)), TextObject).Text = GetMonthName(lngMoth, True)

                        End Select
                        ' The counter goes to 13 only after December, so the reset keeps it in the
                        ' 1 to 12 range that GetMonthName receives.
                        lngMoth = CByte(lngMoth + 1)
                        If lngMoth = 13 Then lngMoth = 1
                    Next
                Catch ex As Exception

                End Try
                Try
                    ' The title shows mworkingdate and both period dates using the default
                    ' date-to-string conversion.
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Cash Flow ForeCast" & " as on date " & mworkingdate & " For : " & mFromDate & " and " & mtoDate
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
                Catch ex As Exception

                End Try
                blnData = True
                Return mRpt.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetProductWiseSumm", g_modName, True)
        Finally
            If rs Is Nothing = False Then
                rs.Clear()
                rs.Dispose()
                rs = Nothing
            End If
            mRpt = Nothing
        End Try

    End Function

    '*** GetUserActivity Rep.....
    Public Function GETUserActivity(ByRef blnData As Boolean, ByVal rs As DataTable, ByVal mworkingdate As Date,
                                            ByVal mFromDate As Date, ByVal mtoDate As Date,
                                        ByVal userid As String, ByVal terminalid As Integer,
                                        ByVal strAlphacode As String) As ReportDocument

        Dim mRpt As New clsCallReport
        Try
            If mRpt.GetReport(13675, RptFileTypeEnum.PDF, True) Then

                If rs.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If

                mRpt.m_Report.Database.Tables(0).SetDataSource(rs)
                Try
                    ' userid appears both in the title and, with the terminal, in text16.
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "User Activity Report For " & " User " & userid & " - " & strAlphacode & " For : " & mFromDate & " and " & mtoDate
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
                Catch ex As Exception

                End Try
                blnData = True
                Return mRpt.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetProductWiseSumm", g_modName, True)
        Finally
            If rs Is Nothing = False Then
                rs.Clear()
                rs.Dispose()
                rs = Nothing
            End If
            mRpt = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Day-wise cash-flow forecast on template 13565. It follows the monthly version's pattern,
    ''' checking rs for rows and binding rs1, but sets no month labels.
    ''' </summary>
    Public Function GetCashflowForeCastDayWise(ByRef blnData As Boolean, ByVal rs As DataTable, ByVal rs1 As DataTable, ByVal mworkingdate As Date, _
                                            ByVal mFromDate As Date, ByVal mtoDate As Date, _
                                        ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        Dim mRpt As New clsCallReport
        Try
            If mRpt.GetReport(13565, RptFileTypeEnum.PDF, True) Then

                If rs.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If

                mRpt.m_Report.Database.Tables(0).SetDataSource(rs1)
                Try
                    ' mFromDate and mtoDate are not used in this title, which shows only
                    ' mworkingdate.
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Cash Flow ForeCast" & " as on date " & mworkingdate
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
                Catch ex As Exception

                End Try
                blnData = True
                Return mRpt.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashflowForeCastDayWise", g_modName, True)
        Finally
            ' Only rs is released here. rs1, which the report is bound to, is left to the caller.
            If rs Is Nothing = False Then
                rs.Clear()
                rs.Dispose()
                rs = Nothing
            End If
            mRpt = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds the agent commission report on one of three templates. The row check comes before any
    ''' template is loaded, unlike the other report methods in this class.
    ''' </summary>
    Public Function GetAgentCoommissionCal(ByRef blnData As Boolean, ByVal rs As DataTable, ByVal mworkingdate As Date,
                                           ByVal userid As String, ByVal terminalid As Integer, Optional pIsForNewRep As Boolean = False,
                                           Optional pIsForDetail As Short = 0, Optional pFromDate As Object = Nothing,
                                           Optional pToDate As Object = Nothing) As ReportDocument

        Dim mRpt As New clsCallReport

        Try
            If rs.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            Dim result As Boolean
            ' pIsForNewRep False always uses 9148 and ignores pIsForDetail. When it is True, 0
            ' selects 13639 and any other value, including negative ones, selects 13644.
            If pIsForNewRep Then
                If pIsForDetail = 0 Then
                    result = mRpt.GetReport(13639, RptFileTypeEnum.PDF, True)
                Else
                    result = mRpt.GetReport(13644, RptFileTypeEnum.PDF, True)
                End If
            Else
                result = mRpt.GetReport(9148, RptFileTypeEnum.PDF, True)
            End If
            ' When the template fails to load, the function returns Nothing and blnData keeps
            ' whatever value the caller passed in.
            If result Then

                mRpt.m_Report.Database.Tables(0).SetDataSource(rs)
                Try
                    ' pFromDate and pToDate are Objects, so when they are omitted they add empty
                    ' text to the title, giving "For Period  and ".
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Agent Commission Calculation" & " as on date " & mworkingdate & " For Period " & pFromDate & " and " & pToDate
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                    CType(mRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
                Catch ex As Exception

                End Try
                blnData = True
                Return mRpt.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAgentCoommissionCal", g_modName, True)
        Finally
            ' The caller's table is cleared and disposed here, even when the report was built from
            ' it, so callers must not reuse rs after this call.
            If rs Is Nothing = False Then
                rs.Clear()
                rs.Dispose()
                rs = Nothing
            End If
            mRpt = Nothing
        End Try

    End Function

End Class
