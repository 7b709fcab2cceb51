' Builds Crystal Reports documents for branch reports: term-deposit and other account statements,
' clearing lot schedules and summaries, and government receipt scrolls, plus one variant that
' mails a statement as HTML. Each method asks a new clsCallReport to load a report by number
' through GetReport, binds the caller's DataTables to the main table and to any named subreports,
' and then writes header and footer text objects from the arguments and the shared values
' gStrRepHeader, gBankName and gBranchName. Binding errors go through LANVOVEXError and are
' rethrown, while most text stamps sit in a Try whose errors are dropped. The methods differ when
' GetReport fails: some return Nothing, and others still return whatever report clsRpt holds.
Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class ClsReportBr1
    Inherits clsCommon
    ''' <summary>
    ''' Builds the term-deposit passbook from report 9069. DtDep feeds the main table, and DtNom,
    ''' DtLien and DtTrn feed the subreports rptNominee, rptLien and rptTrns. If GetReport returns
    ''' False, nothing is bound, but the method still returns clsRpt.m_Report rather than Nothing.
    ''' </summary>
    Public Function getTDPartyStmt(ByVal DtTrn As DataTable, ByVal DtNom As DataTable,
                           ByVal DtLien As DataTable, ByVal DtDep As DataTable,
                           ByVal FDt As Date, ByVal TDt As Date,
                           ByVal mWorkingDate As Date, ByVal mBranchCode As Integer,
                           ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument
        Dim clsRpt As New clsCallReport
        Try

            ' The third argument True and the CBO file type are passed the same way by every
            ' method here, so a change to GetReport's signature affects all of them.
            If clsRpt.GetReport(9069, EnumClass.RptFileTypeEnum.CBO, True) = True Then
                ' The main table is bound before any text object is set, so a binding failure
                ' skips every stamp and is rethrown by the outer handler.
                clsRpt.m_Report.Database.Tables(0).SetDataSource(DtDep)
                With clsRpt.m_Report
                    'TitleArea
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader

                    ' Only the title is guarded. The branch header, system date, user stamp and
                    ' the three subreport bindings are not, so a missing object among those makes
                    ' the whole call throw.
                    Try
                        ' The dd/MMM/yyyy format gives a two-digit day, an abbreviated month name
                        ' and a four-digit year, joined here as "from - to".
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "TD PassBook for the period of " & FDt.ToString("dd/MMM/yyyy") & " - " & TDt.ToString("dd/MMM/yyyy")
                    Catch ex As Exception

                    End Try

                    ' TimeOfDay is the machine's current time, while the date part comes from the
                    ' passed working date, so the two can belong to different days.
                    CType(.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    ' TerminalId is an Integer, and string concatenation turns it into text.
                    ' UserID "ABC" with terminal 7 prints "User Id : ABC / 7".
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserID & " / " & TerminalId
                    ' Subreports are looked up by name, and an unknown name throws, which the
                    ' outer Catch rethrows.
                    .Subreports("rptNominee").Database.Tables(0).SetDataSource(DtNom)
                    .Subreports("rptLien").Database.Tables(0).SetDataSource(DtLien)
                    .Subreports("rptTrns").Database.Tables(0).SetDataSource(DtTrn)
                End With

            End If
            ' The report is assigned as the function result before the locals are cleared, so
            ' clearing the ByVal table parameters does not affect what the caller receives.
            getTDPartyStmt = clsRpt.m_Report
            DtTrn = Nothing
            DtNom = Nothing
            DtDep = Nothing
            DtLien = Nothing

        Catch ex As Exception
            ' The leading space in the method name is passed to LANVOVEXError unchanged.
            Throw LANVOVEXError(ex, " getTDPartyStmt", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Builds the non-TD statement from report 9003, with its three subreports named including
    ''' ".rpt". A subreport binding failure is rethrown. The stamps share one swallowed Try. A
    ''' failure on any one skips the rest, and the partly filled report is still returned.
    ''' </summary>
    Public Function getNONTDPartyStmt(ByVal Dt As DataTable, ByVal DtCust As DataTable, ByVal DtLmt As DataTable,
                                   ByVal DtInt As DataTable, ByVal FDt As Date, ByVal TDt As Date,
                                   ByVal mWorkingDate As Date, ByVal mBranchCode As Integer,
                           ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument


        ' GetReport loads the report into m_Report only when it succeeds; on failure the method
        ' still returns m_Report without binding anything.
        Dim clsRpt As New clsCallReport
        Try
            If clsRpt.GetReport(9003, EnumClass.RptFileTypeEnum.CBO, True) = True Then
                clsRpt.m_Report.Database.Tables(0).SetDataSource(Dt)
                With clsRpt.m_Report
                    ' These three subreport bindings sit outside the swallowed Try, so a wrong
                    ' subreport name aborts the method instead of leaving an unbound section.
                    .Subreports("CustAddBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(DtCust)
                    .Subreports("LimitDetailsBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(DtLmt)
                    .Subreports("IntRateDetailsBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(DtInt)
                    Try
                        CType(clsRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("tBoxBankTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' Unlike the TD passbook, the title here holds only the date range,
                        ' printed as " From: <FDt> To :<TDt>".
                        CType(clsRpt.m_Report.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).ReportObjects("tBoxReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " From: " & FDt.ToString("dd/MMM/yyyy") & " To :" & TDt.ToString("dd/MMM/yyyy")

                        CType(clsRpt.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(0).ReportObjects("tBoxBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gBankName
                        CType(clsRpt.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(0).ReportObjects("tBoxBranchName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gBranchName

                    Catch ex As Exception

                    End Try

                End With

            End If
            ' mWorkingDate, UserID and TerminalId are accepted but not stamped on this report.
            getNONTDPartyStmt = clsRpt.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, " getNONTDPartyStmt", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Prints the combined clearing schedule. An intTrack of 1 loads report 9047, and any other
    ''' value loads 9048. If the chosen report does not load, the method returns Nothing.
    ''' </summary>
    Public Function getLots_BankwiseSchdSrv(ByVal Dt As DataTable, ByVal TrnDt As Date, ByVal ClgType As String,
                                            ByVal intTrack As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer,
                           ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument
        Dim clsRpt As New clsCallReport
        Try
            If intTrack = 1 Then
                If clsRpt.GetReport(9047, EnumClass.RptFileTypeEnum.CBO, True) = True Then
                    clsRpt.m_Report.Database.Tables(0).SetDataSource(Dt)
                Else
                    Return Nothing
                End If
            Else
                If clsRpt.GetReport(9048, EnumClass.RptFileTypeEnum.CBO, True) = True Then
                    clsRpt.m_Report.Database.Tables(0).SetDataSource(Dt)
                Else
                    Return Nothing
                End If
            End If
            ' All stamps share one swallowed Try, so an error on the title also skips the branch
            ' header, the system date and the user stamp.
            Try
                If intTrack = 1 Then
                    ' Both branches write the same title text. Only the report layout differs
                    ' between the two tracks.
                    CType(clsRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Combined Scheduled Of All Banks For The Type :" & ClgType & " And Date :" & TrnDt.ToString("dd/MMM/yyyy")
                Else
                    CType(clsRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Combined Scheduled Of All Banks For The Type :" & ClgType & " And Date :" & TrnDt.ToString("dd/MMM/yyyy")

                End If
                With clsRpt.m_Report

                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader

                    CType(.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserID & " / " & TerminalId

                End With
            Catch ex As Exception

            End Try
            ' This is reached only after a report has loaded, because both failure paths have
            ' already returned Nothing.
            getLots_BankwiseSchdSrv = clsRpt.m_Report
            Dt = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getLots_BankwiseSchdSrv", g_modName, True)
        End Try

    End Function
    ''' <summary>
    ''' Builds the lot-wise summary from report 10045 over a date range and a clearing-type range.
    ''' Both ranges are shown only in the title, and filtering is left to whatever produced Dt.
    ''' </summary>
    Public Function getLotswiseSummary(ByVal Dt As DataTable, ByVal varFdate As Date, ByVal varTDate As Date, ByVal strFClgType As String, ByVal strTClgType As String, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer,
                           ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument
        Dim clsRpt As New clsCallReport
        Try
            ' When GetReport fails, the Else returns Nothing, so callers must check the result
            ' before viewing it.
            If clsRpt.GetReport(10045, EnumClass.RptFileTypeEnum.CBO, True) = True Then
                clsRpt.m_Report.Database.Tables(0).SetDataSource(Dt)
                Try
                    ' The title combines both ranges. For example, types "A" to "C" end with " And
                    ' Clearing Type From A To C".
                    CType(clsRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Lot Wise Summary Report For Period From " & varFdate.ToString("dd/MMM/yyyy") & " To " & varTDate.ToString("dd/MMM/yyyy") & " And Clearing Type From " & strFClgType & " To " & strTClgType
                    CType(clsRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(clsRpt.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(clsRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserID & " / " & TerminalId
                Catch ex As Exception

                End Try
            Else
                Return Nothing
            End If
            getLotswiseSummary = clsRpt.m_Report
            Dt = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getLotswiseSummary", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Summary False loads report 10041 with a "Scroll" title, and Summary True loads 10042 with a
    ''' "Summary" title. The rest of the binding and stamping is the same in both branches, and a
    ''' failed load returns Nothing.
    ''' </summary>
    Public Function getGovtReceipt(ByVal Dt As DataTable, ByVal Summary As Boolean, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer,
                           ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument
        Dim clsRpt As New clsCallReport
        Try
            If Summary = False Then
                If clsRpt.GetReport(10041, EnumClass.RptFileTypeEnum.CBO, True) = True Then
                    clsRpt.m_Report.Database.Tables(0).SetDataSource(Dt)
                    Try
                        ' In this layout the system-date object sits in PageFooterArea1, not in
                        ' the report footer used elsewhere, so it prints on every page.
                        CType(clsRpt.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        ' The title date is the working date itself, because this report takes no
                        ' date range.
                        CType(clsRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Government Scroll As On Date : " & mWorkingDate.ToString("dd/MMM/yyyy")

                        ' The header object here is txtBankName, not txtBrName, yet it receives
                        ' the same gStrRepHeader text.
                        CType(clsRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(clsRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserID & " / " & TerminalId
                    Catch ex As Exception

                    End Try

                Else
                    Return Nothing
                End If
            Else
                ' The summary branch repeats the scroll branch. Object names must match in both
                ' report layouts, or those stamps are silently skipped.
                If clsRpt.GetReport(10042, EnumClass.RptFileTypeEnum.CBO, True) = True Then
                    clsRpt.m_Report.Database.Tables(0).SetDataSource(Dt)
                    Try
                        CType(clsRpt.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(clsRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Government Summary As On Date : " & mWorkingDate.ToString("dd/MMM/yyyy")
                        CType(clsRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(clsRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserID & " / " & TerminalId
                    Catch ex As Exception

                    End Try

                Else
                    Return Nothing
                End If

            End If
            ' Both branches return Nothing when their load fails, so this line runs only for a
            ' loaded report.
            getGovtReceipt = clsRpt.m_Report
            Dt = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getGovtReceipt", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Builds the same 9003 statement, exports it to HTML and sends it by SMTP. It needs at least
    ''' one row in rscust, with Custno and EmailID, and one row in rs, with Acno. An empty table
    ''' throws here, and the exception is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function getCustomerMailList(ByRef blndata As Boolean, ByVal rs As DataTable, ByVal rscust As DataTable, ByVal rslmt As DataTable, ByVal rsint As DataTable, ByVal bankname As String, ByVal cityname As String, ByVal branchname As String) As ReportDocument
        ' Attach starts as Nothing so the Finally block can tell whether an attachment was ever
        ' created.
        Dim Attach As Net.Mail.Attachment = Nothing
        Dim clsrpt As New clsCallReport
        Dim MailMsg As New Net.Mail.MailMessage
        Dim mailobj As New Net.Mail.SmtpClient
        Try
            ' If GetReport returns False, nothing is exported or sent, and blndata comes back False.
            If clsrpt.GetReport(9003, EnumClass.RptFileTypeEnum.CBO, True) = True Then
                ' The report is built the same way as getNONTDPartyStmt, but with a fixed
                ' "Statement of Accounts " title in place of a date range.
                clsrpt.m_Report.Database.Tables(0).SetDataSource(rs)

                With clsrpt
                    .m_Report.Subreports("CustAddBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rscust)
                    .m_Report.Subreports("LimitDetailsBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rslmt)
                    .m_Report.Subreports("IntRateDetailsBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rsint)
                    Try

                        CType(clsrpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("tBoxBankTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(clsrpt.m_Report.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).ReportObjects("tBoxReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Statement of Accounts "
                        CType(clsrpt.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(0).ReportObjects("tBoxBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gBankName
                        CType(clsrpt.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(0).ReportObjects("tBoxBranchName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gBranchName
                    Catch ex As Exception
                    End Try

                    ' The export file is named after the first customer row's Custno, so a second
                    ' mailing for the same customer overwrites the earlier file.
                    .m_Report.ExportToDisk(ExportFormatType.HTML40, "e:\StatementMails\" & rscust.Rows(0)("Custno") & ".html")
                    ' The attachment reads the file that was just exported, so the export must
                    ' happen first or the attachment has no file to open.
                    Attach = New Net.Mail.Attachment("e:\StatementMails\" & rscust.Rows(0)("Custno") & ".html")
                    MailMsg.Attachments.Add(Attach)
                    Dim fromMail As New Net.Mail.MailAddress("statements@bank.example")
                    MailMsg.From = fromMail
                    ' Only the first row of rscust supplies the recipient, so any further rows in
                    ' that table are ignored for addressing.
                    MailMsg.To.Add(rscust.Rows(0)("EmailID"))
                    MailMsg.Body = "We thank you for Banking with " & bankname & ". We Enclose herewith as an Attachment the statement of your Account with us for the period specified by you. We Seek your kind patronage. Do not hesitate to contact us for any queries. " & vbCrLf & vbCrLf & "With Regards, Chief Executive Officer."
                    ' The account number in the subject comes from the first row of rs. bankname
                    ' and branchname appear here, and bankname also appears in the body.
                    MailMsg.Subject = "STATEMENT OF YOUR ACCOUNT WITH " & bankname & " " & branchname & ", ACCOUNT NUMBER " & rs.Rows(0)("Acno")
                    mailobj.Host = "smtp.bank.example"
                    ' Send blocks until the SMTP server accepts the message. A send failure lands
                    ' in the outer Catch, and blndata is left unchanged.
                    mailobj.Send(MailMsg)
                End With
            Else
                blndata = False
                ' Exit Function leaves the result unassigned, so the caller receives Nothing. The
                ' Finally block still runs and disposes the mail objects.
                Exit Function
            End If
            ' This flag is set once the mail has gone out.
            blndata = True
            ' The statement is returned as well as mailed, so the caller can also show it.
            getCustomerMailList = clsrpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getCustomerMaillist", g_modName, True)
        Finally
            ' Disposal runs on success, on the Exit Function path and on a rethrow alike,
            ' releasing the message, the attachment's file handle and the SMTP client.
            If MailMsg IsNot Nothing Then
                MailMsg.Dispose()
                MailMsg = Nothing
            End If
            If Attach IsNot Nothing Then
                Attach.Dispose()
                Attach = Nothing
            End If
            If mailobj IsNot Nothing Then
                mailobj.Dispose()
                mailobj = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds the same 9003 statement as getCustomerMailList without exporting or sending it. An
    ''' rsJoint table, when supplied, binds a fourth subreport for joint names.
    ''' </summary>
    Public Function getCustomerMailListRpt(ByRef blndata As Boolean, ByVal rs As DataTable, ByVal rscust As DataTable, ByVal rslmt As DataTable, ByVal rsint As DataTable, ByVal bankname As String, ByVal cityname As String, ByVal branchname As String, Optional ByVal rsJoint As DataTable = Nothing) As ReportDocument
        Try
            ' clsrpt is declared inside the Try, so it is not visible to the handler, and nothing
            ' here disposes it.
            Dim clsrpt As New clsCallReport
            If clsrpt.GetReport(9003, EnumClass.RptFileTypeEnum.CBO, True) = True Then
                clsrpt.m_Report.Database.Tables(0).SetDataSource(rs)
                With clsrpt
                    .m_Report.Subreports("CustAddBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rscust)
                    .m_Report.Subreports("LimitDetailsBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rslmt)
                    .m_Report.Subreports("IntRateDetailsBrForInkjetA4.rpt").Database.Tables(0).SetDataSource(rsint)
                    ' This sits outside the swallowed Try. If the named subreport is absent,
                    ' the error is rethrown through the outer handler.
                    If Not rsJoint Is Nothing Then .m_Report.Subreports("JointNamePartyInkjet.rpt").Database.Tables(0).SetDataSource(rsJoint)
                    Try
                        CType(clsrpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("tBoxBankTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(clsrpt.m_Report.ReportDefinition.Areas("GroupHeaderArea1").Sections(0).ReportObjects("tBoxReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Statement of Accounts "
                        CType(clsrpt.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(0).ReportObjects("tBoxBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gBankName
                        CType(clsrpt.m_Report.ReportDefinition.Areas("GroupFooterArea1").Sections(0).ReportObjects("tBoxBranchName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gBranchName
                    Catch ex As Exception
                    End Try

                End With
            Else
                ' As in the mailing variant, blndata False comes with an unassigned result, so the
                ' function returns Nothing.
                blndata = False
                Exit Function
            End If
            ' blndata is True only when the report loaded and every subreport binding succeeded,
            ' including the joint-name one when rsJoint was supplied.
            blndata = True
            getCustomerMailListRpt = clsrpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getCustomerMailListRpt", g_modName, True)
        End Try
    End Function

End Class
