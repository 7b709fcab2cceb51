' Builds Crystal Reports documents that list utility master records grouped by service type,
' other-payment and VAT account settings, and rate records from PLRRate. Each method can narrow
' its rows with an IN filter built from mSelection on the column mfldname, and loads the rows
' through dControlPara.GetParaList. Three of the methods turn each row into fixed-width text lines
' stored in a two-column table (RecordNo, RecordDetail) and bind that table to the shared layout
' 10022. The PLR method instead binds its query result directly to layout 1013. After binding,
' each method fills the title, bank/branch, system date and user/terminal text objects. The ByRef
' flag tells the caller whether a report came back, and Nothing is returned otherwise.
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class ClsReportHO
    Inherits clsCommon

#Region "Transaction Reports"
    ''' <summary>
    ''' Joins UtilityMaster with UtilServiceType for the description and writes one block of lines
    ''' per service type, followed by a dash rule. Returns the loaded report, or Nothing with
    ''' blndata False when no lines were produced or the layout failed to load.
    ''' </summary>
    Public Function ShowUtlMst(ByRef blndata As Boolean, ByVal mSelection As String, ByVal mfldname As String, ByVal lblHd As String, ByVal workingdate As Date, ByVal pblBankName As String, _
                       ByVal pblBranchName As String, ByVal pblCityName As String, ByVal pblUserName As String, ByVal pblTerminalID As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dt As DataTable
        Dim dr() As DataRow
        Dim drGro() As DataRow
        Dim dtGro As DataTable
        Dim strSrvTy As String
        Dim i As Long
        Dim tmp As Integer
        Dim dc As New dControlPara
        ' dtg is the only data bound to the report, and each StringToRs call appends one text line
        ' to it, so column alignment depends entirely on the padding arithmetic below.
        Dim dtg As New DataTable
        Dim reportobj As New clsCallReport
        Try
            Dim strt As String
            Dim j As Integer
            dtg.Columns.Add("RecordNo", GetType(Integer))
            dtg.Columns.Add("RecordDetail", GetType(String))
            Dim whrclause As String
            ' With an empty mSelection, whrclause stays Nothing and concatenates as an empty
            ' string, so every UtilityMaster row is listed. mSelection is inserted as given, so it
            ' must already be a valid IN list for the column mfldname.
            If mSelection <> "" Then
                whrclause = " where " & mfldname & " IN (" & mSelection & ")"
            End If
            ' Ordering by A.ServiceType keeps equal service types adjacent, and the skip test
            ' below relies on that to print each group once.
            dt = dc.GetParaList("select A.*,B.Descr as SrvDesc from UtilityMaster A left outer join UtilServiceType B on  (A.ServiceType=B.Code)  " & whrclause & " Order By A.ServiceType")
            ' A Nothing result leaves dtg empty, so the method returns Nothing. A non-null table
            ' with no rows still gets the three header lines, so a report holding only headings is
            ' returned.
            If IsNothing(dt) = False Then
                With dt
                    tmp = 0
                    ' The header block is an "=" rule, the column caption and a second "=" rule,
                    ' written once before any group.
                    StringToRs(dtg, Replace(GetSpace(130), " ", "="))
                    strt = GetSpace(5) & "GL A/c No.    Ref No.              Particulars / Report Name                          PRT Name"
                    StringToRs(dtg, strt)
                    StringToRs(dtg, Replace(GetSpace(130), " ", "="))
                    For i = 0 To .Rows.Count - 1
                        tmp = 0
                        ' strSrvTy holds the service type of the group printed last, and an empty
                        ' value means no group has been printed yet.
                        If strSrvTy = String.Empty Then
                            strSrvTy = .Rows(i).Item("ServiceType") & ""
                        Else
                            ' Rows sharing the last printed service type were already output by
                            ' the Select below, so they jump to nxti. For example, with types 1,
                            ' 1, 2, group 1 prints at row 0, row 1 is skipped, and group 2 prints
                            ' at row 2.
                            If strSrvTy = Trim(.Rows(i).Item("ServiceType") & "") Then
                                GoTo nxti
                            Else
                                strSrvTy = .Rows(i).Item("ServiceType") & ""
                            End If
                        End If
                        ' Select gathers every row of this service type from dt at once, and all
                        ' of them are printed together under the one group.
                        dr = .Select(" ServiceType = " & strSrvTy)
                        For j = 0 To dr.Length - 1
                            tmp = 2
                            ' The first line of each record is AcNo through GetNumStr with width
                            ' 15, then RefNo padded by GetSpace(41 - its length), then
                            ' Particulars, then PRTFileName. Particulars of length 20 gets
                            ' GetSpace(31), while one longer than 50 gets a single space. DBNull
                            ' fields become empty strings.
                            strt = GetNumStr((dr(j).Item("AcNo") & ""), 0, 15) & GetSpace(1) & IIf(IsDBNull(dr(j).Item("RefNo")) = True, "", dr(j).Item("RefNo")) & _
                             GetSpace(41 - FindLen(IIf(IsDBNull(dr(j).Item("RefNo")) = True, "", dr(j).Item("RefNo")) & "")) & _
                             IIf(IsDBNull(dr(j).Item("Particulars")) = True, "", dr(j).Item("Particulars")) & _
                             IIf(FindLen(IIf(IsDBNull(dr(j).Item("Particulars")) = True, "", dr(j).Item("Particulars"))) > 50, " ", GetSpace(CInt(51 - FindLen(IIf(IsDBNull(dr(j).Item("Particulars")) = True, "", dr(j).Item("Particulars"))) & ""))) & _
                             IIf(IsDBNull(dr(j).Item("PRTFileName")) = True, "", dr(j).Item("PRTFileName")) & ""
                            StringToRs(dtg, strt)
                            ' The second line of each record carries RepName alone, indented by
                            ' GetSpace(38).
                            strt = GetSpace(38) & _
                             IIf(IsDBNull(dr(j).Item("RepName")) = True, "", dr(j).Item("RepName")) & ""
                            StringToRs(dtg, strt)
                        Next
                        tmp = 0
                        ' A dash rule closes each service-type group.
                        StringToRs(dtg, Replace(GetSpace(130), " ", "-"))
' The label is the jump target for rows already covered by an earlier group.
nxti:
                    Next
                End With
            End If
            If dtg.Rows.Count > 0 Then
                ' GetReport loads layout 10022, which ShowOthPay and ShowVATPay also use. If it
                ' fails to load, the method returns Nothing with blndata False.
                If reportobj.GetReport(10022, RptFileTypeEnum.MainReport, True) Then
                    reportobj.m_Report.Database.Tables(0).SetDataSource(dtg)
                    ' The text objects are looked up by name. Any exception here is swallowed, so
                    ' the report is still returned carrying whatever texts were set before the
                    ' failure.
                    Try
                        CType(reportobj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = lblHd & " As On Date " & workingdate
                        CType(reportobj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblBankName & ", " & pblBranchName & ", " & pblCityName
                        CType(reportobj.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date " & Now.Date
                        CType(reportobj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblUserName & "/" & pblTerminalID
                    Catch ex As Exception

                    End Try
                    blndata = True
                    Return reportobj.m_Report
                Else
                    blndata = False
                    Return Nothing
                End If
            Else
                blndata = False
                Return Nothing
            End If
        Catch ex As Exception
            ' Every other failure is wrapped by LANVOVEXError with the method name and g_modName,
            ' then rethrown.
            Throw LANVOVEXError(ex, "ShowUtlMst", g_modName, True)
        Finally
            ' Finally runs on every exit, including the Returns above and the rethrow, and clears
            ' and disposes the local tables.
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If Not dc Is Nothing Then
                dc = Nothing
            End If
            If Not dtg Is Nothing Then
                dtg.Clear()
                dtg.Dispose()
                dtg = Nothing
            End If
            If Not dr Is Nothing Then
                dr = Nothing
            End If

            If Not reportobj Is Nothing Then
                reportobj = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Lists the rows of the stored query "othPayGLPLMAster", one text line per row, then binds
    ''' them to layout 10022 with the same header fill and return rules as ShowUtlMst.
    ''' </summary>
    Public Function ShowOthPay(ByRef blndata As Boolean, ByVal mSelection As String, ByVal mfldname As String, ByVal lblHd As String, ByVal workingdate As Date, ByVal pblBankName As String, _
                      ByVal pblBranchName As String, ByVal pblCityName As String, ByVal pblUserName As String, ByVal pblTerminalID As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dt As DataTable
        Dim dr As DataRow
        Dim i As Integer
        Dim dc As New dControlPara
        Dim dtg As New DataTable
        Dim reportobj As New clsCallReport
        Try
            Dim strt As String
            Dim whrclause As String = ""
            dtg.Columns.Add("RecordNo", GetType(Integer))
            dtg.Columns.Add("RecordDetail", GetType(String))
            If mSelection <> "" Then
                ' The filter is appended after the text from dbHelper.GetSelectQuery, so that
                ' query must end where a WHERE clause can validly follow.
                whrclause = " WHERE " & mfldname & " IN (" & mSelection & ")"
            End If
            dt = dc.GetParaList(dbHelper.GetSelectQuery("othPayGLPLMAster") & "  " & whrclause & "")
            With dt
                i = 0
                ' The header rows are added before the loop, so dtg has at least three rows and
                ' the Rows.Count check below passes even when no record matched.
                StringToRs(dtg, Replace(GetSpace(130), " ", "="))
                strt = "   A/c No.       Tax Applicable? Tax Pattern Clause     Certificate No.      Return Form No.      Cr A/c No."
                StringToRs(dtg, strt)
                StringToRs(dtg, Replace(GetSpace(130), " ", "="))
                For Each dr In .Rows
                    ' GetNumStr fits the account to width 15, and GetYN renders IsTaxApplicable.
                    ' Each text column is padded by its width minus its length: TaxPatternNo 11,
                    ' Clause 21, CertificateNo 21, ReturnFormNo 41. For example, a 5-character
                    ' Clause gets GetSpace(16), so CertificateNo starts at a fixed offset.
                    strt = GetNumStr((dr("GlPlAcNo") & ""), 0, 15) & GetSpace(5) & GetYN(dr("IsTaxApplicable") & "") & GetSpace(11) & dr("TaxPatternNo") & GetSpace(11 - FindLen(dr("TaxPatternNo") & "")) & dr("Clause") & GetSpace(21 - FindLen(dr("Clause") & "")) & _
                          dr("CertificateNo") & GetSpace(21 - FindLen(dr("CertificateNo") & "")) & dr("ReturnFormNo") & GetSpace(41 - FindLen(dr("ReturnFormNo") & "")) & dr("AcNoForCredit")
                    StringToRs(dtg, strt)
                Next
            End With
            If dtg.Rows.Count > 0 Then
                ' The layout and header texts match ShowUtlMst, so a change to layout 10022
                ' affects all three text-line reports.
                If reportobj.GetReport(10022, RptFileTypeEnum.MainReport, True) Then
                    reportobj.m_Report.Database.Tables(0).SetDataSource(dtg)
                    Try
                        CType(reportobj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = lblHd & " As On Date " & workingdate
                        CType(reportobj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblBankName & ", " & pblBranchName & ", " & pblCityName
                        CType(reportobj.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date " & Now.Date
                        CType(reportobj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblUserName & "/" & pblTerminalID
                    Catch ex As Exception

                    End Try
                    blndata = True
                    Return reportobj.m_Report
                Else
                    blndata = False
                    Return Nothing
                End If
            Else
                blndata = False
                Return Nothing
            End If
        Catch ex As Exception
            ' Failures are wrapped by LANVOVEXError and rethrown, with the method name as context.
            Throw LANVOVEXError(ex, "ShowOthPay", g_modName, True)
        Finally
            ' The cleanup runs on every exit path, including the early Nothing returns.
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If Not dc Is Nothing Then
                dc = Nothing
            End If
            If Not dtg Is Nothing Then
                dtg.Clear()
                dtg.Dispose()
                dtg = Nothing
            End If
            If Not reportobj Is Nothing Then
                reportobj = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Works like ShowOthPay but reads the "VATGLPLMaster" query. It prints VATPatternNo in place
    ''' of TaxPatternNo and has no certificate or return-form columns.
    ''' </summary>
    Public Function ShowVATPay(ByRef blndata As Boolean, ByVal mSelection As String, ByVal mfldname As String, ByVal lblHd As String, ByVal workingdate As Date, ByVal pblBankName As String, _
                      ByVal pblBranchName As String, ByVal pblCityName As String, ByVal pblUserName As String, ByVal pblTerminalID As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dt As DataTable
        Dim dr As DataRow
        Dim i As Integer
        Dim dc As New dControlPara
        Dim dtg As New DataTable
        Dim reportobj As New clsCallReport
        Try
            Dim strt As String
            Dim whrclause As String = ""
            dtg.Columns.Add("RecordNo", GetType(Integer))
            dtg.Columns.Add("RecordDetail", GetType(String))
            If mSelection <> "" Then
                whrclause = " WHERE " & mfldname & " IN (" & mSelection & ")"
            End If
            ' mSelection and mfldname form the same IN filter as in the other methods, and an
            ' empty mSelection lists all rows.
            dt = dc.GetParaList(dbHelper.GetSelectQuery("VATGLPLMaster") & "  " & whrclause & "")
            With dt
                i = 0
                ' The same three header rows guarantee dtg is non-empty, so an unmatched filter
                ' still yields a report with headings only.
                StringToRs(dtg, Replace(GetSpace(130), " ", "="))
                strt = "   A/c No.       Tax Applicable? Tax Pattern Clause     Cr A/c No."
                StringToRs(dtg, strt)
                StringToRs(dtg, Replace(GetSpace(130), " ", "="))
                For Each dr In .Rows
                    ' Padding widths here are 11 for both VATPatternNo and Clause. A 4-character
                    ' VATPatternNo gets GetSpace(7) before Clause, and AcNoForCredit ends the
                    ' line.
                    strt = GetNumStr((dr("GlPlAcNo") & ""), 0, 15) & GetSpace(5) & GetYN(dr("IsTaxApplicable") & "") & GetSpace(11) & dr("VATPatternNo") & GetSpace(11 - FindLen(dr("VATPatternNo") & "")) & dr("Clause") & GetSpace(11 - FindLen(dr("Clause") & "")) & dr("AcNoForCredit")
                    StringToRs(dtg, strt)
                Next
            End With
            If dtg.Rows.Count > 0 Then
                ' The layout load and header fill are identical to ShowOthPay, and a layout load
                ' failure returns Nothing.
                If reportobj.GetReport(10022, RptFileTypeEnum.MainReport, True) Then
                    reportobj.m_Report.Database.Tables(0).SetDataSource(dtg)
                    Try
                        CType(reportobj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = lblHd & " As On Date " & workingdate
                        CType(reportobj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblBankName & ", " & pblBranchName & ", " & pblCityName
                        CType(reportobj.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date " & Now.Date
                        CType(reportobj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblUserName & "/" & pblTerminalID
                    Catch ex As Exception

                    End Try
                    blndata = True
                    Return reportobj.m_Report
                Else
                    blndata = False
                    Return Nothing
                End If
            Else
                blndata = False
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowVATPay", g_modName, True)
        Finally
            ' Tables are cleared and disposed, and the helper objects are released, on every exit.
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If Not dc Is Nothing Then
                dc = Nothing
            End If
            If Not dtg Is Nothing Then
                dtg.Clear()
                dtg.Dispose()
                dtg = Nothing
            End If
            If Not reportobj Is Nothing Then
                reportobj = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Joins PLRRate with PatternMaster to add the pattern description, and binds the query table
    ''' itself to layout 1013 rather than building text lines. The bank line is taken from
    ''' BranchCode and global values instead of parameters.
    ''' </summary>
    Public Function ShowPLR(ByRef blnData As Boolean, ByVal mSelection As String, ByVal mFldName As String, ByVal lblHd As String, ByVal BranchCode As Integer, ByVal WorkingDate As Date, _
                            ByVal UserId As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dc As dControlPara
        Dim dr() As DataRow
        Dim strPLRNo As String
        Dim strWhr As String = ""
        Dim dt As New DataTable
        Dim dtInstrList As DataTable
        strPLRNo = String.Empty
        Dim dtResult As New DataTable
        Dim reportobj As New clsCallReport
        Try
            dc = New dControlPara
            If mSelection <> "" Then
                strWhr = " where " & mFldName & " IN (" & mSelection & ")"
            End If
            ' The ordering by A.PLRNo sets the row order the layout receives. The filter works as
            ' in the other methods.
            dt = dc.GetParaList("select B.Description,A.* from PLRRate A left outer join PatternMaster B on A.plrno=B.Code " & strWhr & " Order By A.PLRNo")
            ' With no rows the method sets blnData False and returns Nothing before any layout is
            ' loaded, and Finally still runs.
            If dt.Rows.Count <= 0 Then blnData = False : Return Nothing
            If reportobj.GetReport(1013, Enums.EnumClass.RptFileTypeEnum.MainReport, True) Then

                ' Because the raw query table is the data source, the layout's fields must match
                ' the column names produced by B.Description and A.*.
                reportobj.m_Report.Database.Tables(0).SetDataSource(dt)
                Try
                    CType(reportobj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = lblHd & " As On Date " & WorkingDate
                    ' The branch line uses BranchCode followed by gBankName, gBranchState and
                    ' gBranchCity, unlike the other methods, which take bank, branch and city as
                    ' parameters.
                    CType(reportobj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = BranchCode & ", " & gBankName & ", " & gBranchState & ", " & gBranchCity
                    CType(reportobj.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date " & Now.Date()
                    CType(reportobj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = UserId & "/" & TerminalId
                Catch ex As Exception
                End Try
                ' The flag is set true only after the data source is bound. Header text failures
                ' above do not change it.
                blnData = True
            Else
                blnData = False
                Return Nothing
            End If
            ' This line is reached only when the layout loaded, so m_Report is the bound document.
            Return reportobj.m_Report
        Catch ex As Exception
            ' Errors from the query, the layout load or the binding are wrapped with the method
            ' name and rethrown.
            Throw LANVOVEXError(ex, "ShowPLR", g_modName, True)
        Finally
            ' Finally releases dtResult, dc, dt, dr and reportobj whichever path was taken,
            ' including the early return on zero rows.
            If Not dtResult Is Nothing Then
                dtResult.Clear()
                dtResult.Dispose()
                dtResult = Nothing
            End If
            If Not dc Is Nothing Then
                dc = Nothing
            End If
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If Not dr Is Nothing Then
                dr = Nothing
            End If
            If Not reportobj Is Nothing Then
                reportobj = Nothing
            End If
        End Try
    End Function

#End Region

End Class
