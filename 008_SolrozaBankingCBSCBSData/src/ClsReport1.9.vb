' Builds a duration-wise register as a Crystal Reports document covering accounts and their
' limits. GetDurationWiseReg loads a report template through clsCallReport and builds one SQL
' query, either account-wise or slab-wise. It runs the query through OpenDataTable and binds the
' resulting table to the main report and to two subreports. It then writes header text, user and
' terminal details and the fourteen period boundaries into report objects and formula fields, and
' suppresses or shows detail sections. ToCodeList reformats the comma-separated security code list
' before it is placed into the SQL IN clauses, and the caller learns through the ByRef blnData
' flag whether any rows were found.
Imports Solroza.Banking.CBS.Enums
Imports System.Globalization.CultureInfo
Imports System.Threading
Imports System.Windows.Forms.ToolTipIcon
Imports System.Windows.Forms.MessageBox
Imports System.Windows.Forms.Application
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine


Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' Returns the prepared report, or Nothing when the template cannot be loaded or the query
    ''' yields no rows. mPeriod1 to mPeriod14 are the period boundaries passed to the report as
    ''' formulas p1 to p14. The optional numeric arguments become 0 when omitted, so the slab-wise
    ''' query then filters on basetype 0 and on account type and branch ranges of 0 to 0. The
    ''' account-wise query does not use them.
    ''' </summary>
    Public Function GetDurationWiseReg(ByRef blnData As Boolean, ByVal mSacno As Double, _
                                    ByVal mEacno As Double, ByVal mDetail As Boolean, _
                                    ByVal mAcWise As Boolean, ByVal mStrSel As String, _
                                    ByVal mPeriod1 As Double, _
                                    ByVal mPeriod2 As Double, ByVal mPeriod3 As Double, _
                                    ByVal mPeriod4 As Double, ByVal mPeriod5 As Double, _
                                    ByVal mPeriod6 As Double, ByVal mPeriod7 As Double, _
                                    ByVal mPeriod8 As Double, ByVal mPeriod9 As Double, _
                                    ByVal mPeriod10 As Double, ByVal mPeriod11 As Double, _
                                    ByVal mPeriod12 As Double, ByVal mPeriod13 As Double, _
                                    ByVal mPeriod14 As Double, ByVal mWorkingDate As Date, _
                                    ByVal mbranchcode As Int32, ByVal UserID As String, ByVal TerminalId As Int32, _
                                    Optional ByVal baseType As Short = Nothing, Optional ByVal fromBranchCode As Int32 = Nothing, _
                                    Optional ByVal toBranchCode As Int32 = Nothing, Optional ByVal fromAcType As Int32 = Nothing, _
                                    Optional ByVal toAcType As Int32 = Nothing) _
                                    As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim objRpt As clsCallReport
        Dim RptDataTable As New DataTable
        Dim MaxPeriod As Double
        Dim Strsql As String
        objRpt = New clsCallReport
        Dim clsObj As clsSqlServer
        Strsql = ""
        clsObj = New clsSqlServer
        Dim ci As System.Globalization.CultureInfo
        Dim culture As String
        culture = ""
        ' The UI culture name is used only by the slab-wise query, where GetSubQueryForLang
        ' supplies the language-specific SecurityNature source.
        ci = Thread.CurrentThread.CurrentUICulture
        culture = ci.TextInfo.CultureName
        Try


            ' When GetReport returns False the function returns Nothing without assigning blnData,
            ' so the caller keeps whatever value it passed in.
            If objRpt.GetReport(75, 1, True) = True Then

                ' The list is reformatted before either query concatenates it into an IN clause.
                ' An element that is not a number makes ToCodeList throw, and the outer Catch
                ' passes that on through LANVOVEXError.
                If mStrSel <> "" Then mStrSel = ToCodeList(mStrSel)

                ' Account-wise mode yields one row per account, with limit totals summed by
                ' subqueries. It fills the code and descr columns with placeholders (0 and a
                ' space), so both modes return the same column names to the report.
                If mAcWise = True Then


                    ' Without a code list the drawing power and limit sums cover every limit of
                    ' the account whose status is not 9. Accounts are restricted to basetype 5, a
                    ' status other than 9 or null, and the account number range.
                    If mStrSel = "" Then
                        Strsql = "select " & _
                            " s.acno,s.name, a.clearbalance as rbal,0 as crdr, a.accumulatedint , a.pendingclg," & _
                            " b.code as accode, b.alphacode" & _
                            " ,(select sum(drawingpower) from limitaccount l where l.acno = s.acno and " & GetIsNullForSQL() & "(l.status,0)<>9" & _
                            ") as drpower" & _
                            " ,(select sum(amount) from limitaccount l " & _
                            " where l.acno = s.acno and " & GetIsNullForSQL() & "(l.status,0)<>9)" & _
                            " as limitamt" & _
                            " ,0 as code,' ' as descr" & _
                            " ,(select numberofinst from loandetails where acno = s.acno) as numberofinst,b.CurrencyCode" & _
                            " from accounts s, accountmaster a,accounttype b" & _
                            " where s.acno = a.acno and s.actype = b.code and s.CurrencyCode = b.CurrencyCode and a.acno = s.acno" & _
                            " and (" & GetIsNullForSQL() & "(s.status,0) <> 9 or s.status is null)" & _
                            " and s.basetype = 5" & _
                            " and a.acno between " & Val(CStr(mSacno)) & " and " & Val(CStr(mEacno)) & _
                            ""
                    Else
                        ' With a code list the limit sums are joined to securitydetails on account
                        ' and limit number, so only limits carrying one of the selected security
                        ' codes contribute. An account with no such limit still appears, with null
                        ' sums, because the filter sits inside the subqueries and not in the outer
                        ' WHERE.
                        Strsql = "select " & _
                            " s.acno,s.name, a.clearbalance as rbal,0 as crdr, a.accumulatedint , a.pendingclg, b.code as accode, b.alphacode" & _
                            " ,(select sum(drawingpower) from limitaccount l,securitydetails sd where l.acno = s.acno and " & GetIsNullForSQL() & "(l.status,0)<>9 and l.acno = sd.acno and l.limitnumber = sd.limitno" & _
                            " and sd.code in(" & mStrSel & ")) as drpower," & _
                            " (select sum(amount) from limitaccount l,securitydetails sd " & _
                            " where l.acno = s.acno and " & GetIsNullForSQL() & "(l.status,0)<>9 and l.acno = sd.acno and l.limitnumber = sd.limitno" & _
                            " and sd.code in(" & mStrSel & ")) as limitamt" & _
                            " ,0 as code,' ' as descr" & _
                            " ,(select numberofinst from loandetails where acno = s.acno) as numberofinst,b.CurrencyCode " & _
                            " from accounts s, accountmaster a,accounttype b" & _
                            " where s.acno = a.acno and s.actype = b.code and s.CurrencyCode =  b.CurrencyCode and (" & GetIsNullForSQL() & "(s.status,0) <> 9 or s.status is null)" & _
                            " and s.basetype = 5 " & _
                            " and a.acno between " & Val(CStr(mSacno)) & " and " & Val(CStr(mEacno)) & _
                            ""
                    End If

                    ' Header text goes to different section indexes in the two modes: sections 2
                    ' and 1 here, and sections 1 and 0 in slab-wise mode. These indexes must match
                    ' the template layout for each option.
                    CType(objRpt.m_Report.Subreports("rptDurationWiseregSumm").ReportDefinition.Areas("ReportHeaderArea1").Sections(2).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "duration wise report as on date " & mWorkingDate.ToString("dd/MM/yyyy") & " and option : a/c. wise "
                    CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Duration Wise Report as on date " & mWorkingDate.ToString("dd/MM/yyyy") & " and option : a/c. wise "

                Else
                    Dim intMaxSel As Double
                    If intMaxSel < mPeriod1 Then intMaxSel = mPeriod1
                    If intMaxSel < mPeriod2 Then intMaxSel = mPeriod2
                    If intMaxSel < mPeriod3 Then intMaxSel = mPeriod3
                    If intMaxSel < mPeriod4 Then intMaxSel = mPeriod4
                    If intMaxSel < mPeriod5 Then intMaxSel = mPeriod5
                    If intMaxSel < mPeriod6 Then intMaxSel = mPeriod6
                    If intMaxSel < mPeriod7 Then intMaxSel = mPeriod7
                    If intMaxSel < mPeriod8 Then intMaxSel = mPeriod8
                    If intMaxSel < mPeriod9 Then intMaxSel = mPeriod9
                    If intMaxSel < mPeriod10 Then intMaxSel = mPeriod11
                    If intMaxSel < mPeriod12 Then intMaxSel = mPeriod12
                    If intMaxSel < mPeriod13 Then intMaxSel = mPeriod13
                    If intMaxSel < mPeriod14 Then intMaxSel = mPeriod14
                    ' Slab-wise mode yields one row per active limit rather than per account. Each
                    ' limit is joined to the language-specific SecurityNature source on its
                    ' security code, and the row also carries the limit's renewal and document
                    ' dates.
                    Strsql = "select " & _
                        " s.acno,s.name, a.clearbalance as rbal,0 as crdr, " & _
                        " a.accumulatedint , a.pendingclg, b.code as accode, b.alphacode" & _
                        " ,l.drawingpower as drpower,l.amount as limitamt,SecurityNature.code,SecurityNature.descr," & _
                        " ( select  numberofinst from loandetails where acno = s.acno) as numberofinst,b.CurrencyCode" & _
                        ",l.renewaldate" & _
                        ",l.documentdate " & _
                        " from accounts s, accountmaster a,accounttype b," & _
                        " limitaccount l inner join " & GetSubQueryForLang("SecurityNature", culture) & " on L.securitycode = SecurityNature.code  " & _
                        " where s.acno = a.acno and s.actype = b.code and s.CurrencyCode = b.CurrencyCode and l.acno = s.acno " & _
                        " and (" & GetIsNullForSQL() & "(s.status,0) <> 9 or s.status is null)" & _
                        " and (" & GetIsNullForSQL() & "(l.status,0)<>9 or l.status is null)"

                    ' These filters are concatenated as numbers. For example, baseType 5,
                    ' fromAcType 10 and toAcType 20 append "and s.basetype = 5 and s.actype
                    ' between 10 and 20".
                    Strsql = Strsql & " and s.basetype = " & baseType & _
                                        " and s.actype between " & fromAcType & " and " & toAcType
                    Strsql = Strsql & " and s.branchcode between " & fromBranchCode & " and " & toBranchCode
                    Strsql = Strsql & " and a.acno between " & mSacno & " and " & mEacno
                    ' The security filter is appended only when a code list was given; otherwise
                    ' every security nature is included.
                    If mStrSel <> "" Then
                        Strsql = Strsql & " and SecurityNature.code in (" & mStrSel & ")"
                    End If

                    CType(objRpt.m_Report.Subreports("rptDurationWiseregSumm").ReportDefinition.Areas("ReportHeaderArea1").Sections(1).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Duration Wise Report As On Date " & mWorkingDate.ToString("dd/MM/yyyy") & " And Option : Inst. Slab Wise "
                    CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Duration Wise Report As On Date " & mWorkingDate.ToString("dd/MM/yyyy") & " And Option : Inst. Slab Wise "
                End If
                ' The query text is logged only after OpenDataTable returns.
                RptDataTable = OpenDataTable(Strsql, "", True)
                AddToLog("GetDurationWiseReg", Strsql)
                ' With no rows, blnData is set False and Exit Function leaves the return value at
                ' Nothing, so no data is bound and no header text beyond the date line is written.
                If RptDataTable.Rows.Count <= 0 Then
                    blnData = False
                    Exit Function
                End If

                ' The same DataTable feeds the main report and both subreports, so all three see
                ' identical rows and columns.
                objRpt.m_Report.Database.Tables(0).SetDataSource(RptDataTable)
                With objRpt.m_Report.Subreports("rptDurationWiseregSumm")
                    .Database.Tables(0).SetDataSource(RptDataTable)
                    ' Each fill block has its own empty Catch. If an object or formula field named
                    ' here is missing from the template, the remaining assignments in that block
                    ' are skipped silently and the report is still returned.
                    Try
                        CType(.ReportDefinition.Areas("ReportHeaderArea1").Sections(1).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(.ReportDefinition.Areas("ReportHeaderArea1").Sections(1).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & UserID & " / " & TerminalId
                        CType(.ReportDefinition.Areas("ReportFooterArea1").Sections(1).ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & Today.ToString("dd/MM/yyyy") & "  " & TimeOfDay
                        CType(.ReportDefinition.Areas("ReportHeaderArea1").Sections(1).ReportObjects("txtacno"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "A/c No Between " & mSacno & " To " & mEacno

                        ' Each period is written as text into its formula field while a running
                        ' maximum is kept. p14 then receives the larger of mPeriod14 and that
                        ' maximum, so the last boundary is never below an earlier one. For
                        ' example, with p1 to p13 at 30, 60 and so on up to 390 and mPeriod14 at
                        ' 0, p14 becomes 390.
                        Dim Max As Double = 0
                        .DataDefinition.FormulaFields("p1").Text = mPeriod1
                        If Max < mPeriod1 Then Max = mPeriod1
                        .DataDefinition.FormulaFields("p2").Text = mPeriod2
                        If Max < mPeriod2 Then Max = mPeriod2
                        .DataDefinition.FormulaFields("p3").Text = mPeriod3
                        If Max < mPeriod3 Then Max = mPeriod3
                        .DataDefinition.FormulaFields("p4").Text = mPeriod4
                        If Max < mPeriod4 Then Max = mPeriod4
                        .DataDefinition.FormulaFields("p5").Text = mPeriod5
                        If Max < mPeriod5 Then Max = mPeriod5
                        .DataDefinition.FormulaFields("p6").Text = mPeriod6
                        If Max < mPeriod6 Then Max = mPeriod6
                        .DataDefinition.FormulaFields("p7").Text = mPeriod7
                        If Max < mPeriod7 Then Max = mPeriod7
                        .DataDefinition.FormulaFields("p8").Text = mPeriod8
                        If Max < mPeriod8 Then Max = mPeriod8
                        .DataDefinition.FormulaFields("p9").Text = mPeriod9
                        If Max < mPeriod9 Then Max = mPeriod9
                        .DataDefinition.FormulaFields("p10").Text = mPeriod10
                        If Max < mPeriod10 Then Max = mPeriod10
                        .DataDefinition.FormulaFields("p11").Text = mPeriod11
                        If Max < mPeriod11 Then Max = mPeriod11
                        .DataDefinition.FormulaFields("p12").Text = mPeriod12
                        If Max < mPeriod12 Then Max = mPeriod12
                        .DataDefinition.FormulaFields("p13").Text = mPeriod13
                        If Max < mPeriod13 Then Max = mPeriod13
                        ' IIf returns an Object holding the chosen Double, which is converted to
                        ' text for the formula. If every period is zero or negative, Max stays 0
                        ' and p14 is 0 or mPeriod14, whichever is larger.
                        .DataDefinition.FormulaFields("p14").Text = IIf(Max < mPeriod14, mPeriod14, Max)

                    Catch ex As Exception
                    End Try
                End With
                ' The second subreport gets the same data, bank name, user line, timestamp and
                ' period formulas, but no account range text.
                With objRpt.m_Report.Subreports("rptDurationWiseClubSumm")
                    .Database.Tables(0).SetDataSource(RptDataTable)
                    Try
                        CType(.ReportDefinition.Areas("ReportHeaderArea1").Sections(1).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(.ReportDefinition.Areas("ReportHeaderArea1").Sections(1).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & UserID & " / " & TerminalId
                        CType(.ReportDefinition.Areas("ReportFooterArea1").Sections(1).ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & Today.ToString("dd/MM/yyyy") & "  " & TimeOfDay

                        Dim Max As Double = 0
                        .DataDefinition.FormulaFields("p1").Text = mPeriod1
                        If Max < mPeriod1 Then Max = mPeriod1
                        .DataDefinition.FormulaFields("p2").Text = mPeriod2
                        If Max < mPeriod2 Then Max = mPeriod2
                        .DataDefinition.FormulaFields("p3").Text = mPeriod3
                        If Max < mPeriod3 Then Max = mPeriod3
                        .DataDefinition.FormulaFields("p4").Text = mPeriod4
                        If Max < mPeriod4 Then Max = mPeriod4
                        .DataDefinition.FormulaFields("p5").Text = mPeriod5
                        If Max < mPeriod5 Then Max = mPeriod5
                        .DataDefinition.FormulaFields("p6").Text = mPeriod6
                        If Max < mPeriod6 Then Max = mPeriod6
                        .DataDefinition.FormulaFields("p7").Text = mPeriod7
                        If Max < mPeriod7 Then Max = mPeriod7
                        .DataDefinition.FormulaFields("p8").Text = mPeriod8
                        If Max < mPeriod8 Then Max = mPeriod8
                        .DataDefinition.FormulaFields("p9").Text = mPeriod9
                        If Max < mPeriod9 Then Max = mPeriod9
                        .DataDefinition.FormulaFields("p10").Text = mPeriod10
                        If Max < mPeriod10 Then Max = mPeriod10
                        .DataDefinition.FormulaFields("p11").Text = mPeriod11
                        If Max < mPeriod11 Then Max = mPeriod11
                        .DataDefinition.FormulaFields("p12").Text = mPeriod12
                        If Max < mPeriod12 Then Max = mPeriod12
                        .DataDefinition.FormulaFields("p13").Text = mPeriod13
                        If Max < mPeriod13 Then Max = mPeriod13
                        .DataDefinition.FormulaFields("p14").Text = IIf(Max < mPeriod14, mPeriod14, Max)
                    Catch ex As Exception
                    End Try
                End With
                ' The main report writes its text into page header and footer sections rather than
                ' report header and footer. It repeats the period logic using the method-level
                ' MaxPeriod.
                With objRpt.m_Report
                    Try
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & UserID & " / " & TerminalId
                        CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & Today.ToString("dd/MM/yyyy") & "  " & TimeOfDay
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtacno"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "A/c No Between " & mSacno & " To " & mEacno

                        MaxPeriod = 0
                        .DataDefinition.FormulaFields("p1").Text = mPeriod1
                        If MaxPeriod < mPeriod1 Then MaxPeriod = mPeriod1
                        .DataDefinition.FormulaFields("p2").Text = mPeriod2
                        If MaxPeriod < mPeriod2 Then MaxPeriod = mPeriod2
                        .DataDefinition.FormulaFields("p3").Text = mPeriod3
                        If MaxPeriod < mPeriod3 Then MaxPeriod = mPeriod3
                        .DataDefinition.FormulaFields("p4").Text = mPeriod4
                        If MaxPeriod < mPeriod4 Then MaxPeriod = mPeriod4
                        .DataDefinition.FormulaFields("p5").Text = mPeriod5
                        If MaxPeriod < mPeriod5 Then MaxPeriod = mPeriod5
                        .DataDefinition.FormulaFields("p6").Text = mPeriod6
                        If MaxPeriod < mPeriod6 Then MaxPeriod = mPeriod6
                        .DataDefinition.FormulaFields("p7").Text = mPeriod7
                        If MaxPeriod < mPeriod7 Then MaxPeriod = mPeriod7
                        .DataDefinition.FormulaFields("p8").Text = mPeriod8
                        If MaxPeriod < mPeriod8 Then MaxPeriod = mPeriod8
                        .DataDefinition.FormulaFields("p9").Text = mPeriod9
                        If MaxPeriod < mPeriod9 Then MaxPeriod = mPeriod9
                        .DataDefinition.FormulaFields("p10").Text = mPeriod10
                        If MaxPeriod < mPeriod10 Then MaxPeriod = mPeriod10
                        .DataDefinition.FormulaFields("p11").Text = mPeriod11
                        If MaxPeriod < mPeriod11 Then MaxPeriod = mPeriod11
                        .DataDefinition.FormulaFields("p12").Text = mPeriod12
                        If MaxPeriod < mPeriod12 Then MaxPeriod = mPeriod12
                        .DataDefinition.FormulaFields("p13").Text = mPeriod13
                        If MaxPeriod < mPeriod13 Then MaxPeriod = mPeriod13
                        .DataDefinition.FormulaFields("p14").Text = IIf(MaxPeriod < mPeriod14, mPeriod14, MaxPeriod)
                    Catch ex As Exception
                    End Try
                End With
                Try

                    ' When mDetail is True, four sections are suppressed: the second page header
                    ' section, the detail section, the first group header and the second group
                    ' footer.
                    If mDetail = True Then

                        With objRpt.m_Report
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(1).SectionFormat.EnableSuppress = True
                            .ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = True
                            .ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                            .ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = True
                        End With
                    Else
                        ' When mDetail is False, the detail, group header and group footer
                        ' sections are shown again. The second page header section is left as the
                        ' template sets it.
                        objRpt.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = False
                        objRpt.m_Report.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                        objRpt.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = False
                    End If
                Catch ex As Exception
                End Try
                ' blnData becomes True only on this path, after the data is bound. Formatting
                ' errors swallowed above do not change it.
                blnData = True
                GetDurationWiseReg = objRpt.m_Report


            Else


                GetDurationWiseReg = Nothing


            End If
        Catch ex As Exception
            ' Any other exception, including the ArgumentException from ToCodeList and errors
            ' raised while querying, is wrapped by LANVOVEXError with the module name and
            ' rethrown.
            Throw LANVOVEXError(ex, "GetDurationWiserReg", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Parses each comma-separated element as a Decimal in the invariant culture and writes it back
    ''' in invariant form, so only numeric text reaches the SQL IN list. For example, " 12, 7 ,3.5"
    ''' becomes "12,7,3.5". "12,,7" or "12,ab" throws ArgumentException, because an empty or
    ''' non-numeric element fails the parse.
    ''' </summary>
    Private Shared Function ToCodeList(ByVal codes As String) As String
        Dim items As New System.Collections.Generic.List(Of String)
        For Each item As String In codes.Split(","c)
            Dim code As Decimal
            ' NumberStyles.Float accepts surrounding spaces, a leading sign, a decimal point and
            ' an exponent, but no thousands separator. Because the split happens first, "1,000" is
            ' read as the two codes 1 and 000 and becomes "1,0".
            If Not Decimal.TryParse(item.Trim(), System.Globalization.NumberStyles.Float, InvariantCulture, code) Then
                Throw New ArgumentException("Invalid security code list.", "mStrSel")
            End If
            items.Add(code.ToString(InvariantCulture))
        Next
        ' Joining without spaces gives text that both queries embed unchanged between "in(" and
        ' ")".
        Return String.Join(",", items)
    End Function



End Class
