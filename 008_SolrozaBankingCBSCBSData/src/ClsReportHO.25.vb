' Builds Crystal Reports documents for head-office reports: large cash transactions, branch
' closing cash position, a three-part snap report and the Friday report. Each method creates a
' clsCallReport, asks GetReport to load a report by numeric id, binds a DataTable to the report's
' first table, then writes header text into named TextObjects in PageHeaderArea1. Header writing
' sits in its own empty Catch, so a missing object leaves the template's text and the report is
' still returned. Any other failure is wrapped by LANVOVEXError with the method name and the
' module name, then rethrown.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Configuration
Imports Solroza.Banking.CBS.Enums

Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' Fetches its own rows through GetLCTRRepData and hands them back through ByRef dt, so the
    ''' caller receives the table as well. blndata tells the caller whether a report came back.
    ''' rptsel 1 loads report 9056 and any other value loads 9057. Both get the same header fields
    ''' and differ only in the title wording.
    ''' </summary>
    Public Function GetLCTRRep(ByRef dt As DataTable, ByRef blndata As Boolean, ByVal rptsel As Integer, ByVal FDate As Date, ByVal TDate As Date, _
ByVal STAmt As Double, ByVal EndAmt As Double, ByVal FAcNo As Double, ByVal TAcNo As Double, _
ByVal CRDR As Integer, ByVal TrnType As Integer, ByVal Curr As String, ByVal mWorkingDate As Object, ByVal mBranchCode As Long, _
ByVal workingdate As Date, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, _
ByVal userid As String, ByVal terminalid As Integer, ByVal dtpprepdate As Date, ByVal dtptransdate As Date, ByVal pCustType As Integer, Optional ByVal BankNature As Long = 0) As ReportDocument
        Dim ObjCallReports As New clsCallReport
        Try
            Dim varTitle As String = "LCTR(Large Cash Transactions Report)"
            ' The bank short name comes from the BankShortName app setting and prefixes the
            ' date-range line written to RIK.
            Dim varName As String = "Report Identifer : " & ConfigurationManager.AppSettings.Item("BankShortName") & " : "
            dt = GetLCTRRepData(blndata, rptsel, FDate, TDate, STAmt, EndAmt, FAcNo, TAcNo, CRDR, TrnType, Curr, mWorkingDate, mBranchCode, workingdate, _
                            pblBankName, pblBranchName, pblCityName, userid, terminalid, dtpprepdate, dtptransdate, pCustType, BankNature)
            ' Only an empty table ends early, returning Nothing with blndata False. A Nothing
            ' table is not caught here and goes on to be bound as the data source.
            If Not IsNothing(dt) Then
                If dt.Rows.Count <= 0 Then
                    blndata = False
                    Exit Function
                End If
            End If
            ' Reset before loading so that blndata turns True only after GetReport succeeds. It
            ' then decides whether anything is returned at the end.
            blndata = False
            If rptsel = 1 Then
                If ObjCallReports.GetReport(9056, EnumClass.RptFileTypeEnum.Report, True) Then
                    blndata = True


                    ObjCallReports.m_Report.Database.Tables(0).SetDataSource(dt)
                    With ObjCallReports.m_Report.ReportDefinition
                        Try
                            DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = pblBankName & " " & pblBranchName & " " & pblCityName
                            ' Dates here and in the lines below use VB's default Date-to-String
                            ' conversion, so their format follows the current culture.
                            DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = varTitle & "As On " & workingdate
                            DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User ID : " & userid & "/" & terminalid
                            DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("RIK"), TextObject).Text = varName & " From Date : " & FDate & "  TO Date : " & TDate
                            DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("RPD"), TextObject).Text = "Report Preparation Date : " & dtpprepdate
                            DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("RTD"), TextObject).Text = "Report Transmission Date : " & dtptransdate
                        Catch ex As Exception
                        End Try
                    End With
                End If
            Else
                If ObjCallReports.GetReport(9057, EnumClass.RptFileTypeEnum.Report, True) Then
                    blndata = True

                    ObjCallReports.m_Report.Database.Tables(0).SetDataSource(dt)
                    Try
                        With ObjCallReports.m_Report.ReportDefinition.Areas("PageHeaderArea1")
                            DirectCast(.Sections(0).ReportObjects("txtBankName"), TextObject).Text = pblBankName & " " & pblBranchName & " " & pblCityName
                            ' The only difference from the rptsel = 1 branch is the extra word
                            ' "Report" in the title.
                            DirectCast(.Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = varTitle & "Report As On " & workingdate
                            CType(.Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User ID : " & userid & "/" & terminalid
                            CType(.Sections(0).ReportObjects("RIK"), TextObject).Text = varName & " From Date : " & FDate & "  TO Date : " & TDate
                            CType(.Sections(0).ReportObjects("RPD"), TextObject).Text = "Report Preparation Date : " & dtpprepdate
                            CType(.Sections(0).ReportObjects("RTD"), TextObject).Text = "Report Transmission Date : " & dtptransdate
                        End With
                    Catch ex As Exception
                    End Try
                End If
            End If
            ' If GetReport returned False, blndata is still False and the function returns
            ' Nothing.
            If blndata Then GetLCTRRep = ObjCallReports.m_Report
        Catch ex As Exception
            ' Every failure is wrapped by LANVOVEXError with this method's name and the module
            ' name, then rethrown.
            Throw LANVOVEXError(ex, "GetLCTRRep", g_modName, True)
        Finally
            ' This drops only the local reference. The returned ReportDocument stays reachable
            ' through the caller.
            ObjCallReports = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads report 10047, binds Dt unchanged, and fills the bank line from gStrRepHeader, the
    ''' title from StrTitle, and the user and terminal line. The assignment after the If runs even
    ''' when GetReport returns False, so the caller then gets whatever m_Report holds.
    ''' </summary>
    Public Function GetHOClosingCashPossOfBrnch(ByVal Dt As DataTable, ByVal StrTitle As String, ByVal mBranchCode As Long, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As ReportDocument
        Dim varName As String = ""
        Dim varTitle As String = ""

        Dim dtLocal As DataTable
        Dim ObjCallReports As New clsCallReport
        dtLocal = New DataTable
        Try
            If ObjCallReports.GetReport(10047, EnumClass.RptFileTypeEnum.Report, True) Then
                ObjCallReports.m_Report.Database.Tables(0).SetDataSource(Dt)
                Try
                    With ObjCallReports.m_Report.ReportDefinition
                        DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                        DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtTitle"), TextObject).Text = StrTitle
                        DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                    End With
                Catch ex As Exception
                End Try
            End If
            GetHOClosingCashPossOfBrnch = ObjCallReports.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHOClosingCashPossOfBrnch", g_modName, True)
        Finally
            If dtLocal IsNot Nothing Then
                dtLocal.Clear()
                dtLocal.Dispose()
                dtLocal = Nothing
            End If
            If ObjCallReports IsNot Nothing Then
                ObjCallReports = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' ReportType 0, 1 and 2 select reports 9041, 9042 and 9043 and set the caption used in the
    ''' title. If GetReport fails, the method exits with the Nothing assigned at the start.
    ''' </summary>
    Public Function GetHOSnapReport(ByVal Dt As DataTable, ByVal ReportType As Short, ByVal mBranchCode As Long, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As ReportDocument
        Dim varName As String = ""
        Dim varTitle As String = ""

        Dim ObjCallReports As New clsCallReport
        Dim varRCaption As String = ""
        Try

            GetHOSnapReport = Nothing
            Select Case ReportType
                Case 0
                    'Part I
                    If ObjCallReports.GetReport(9041, EnumClass.RptFileTypeEnum.Report, True) Then
                        ObjCallReports.m_Report.OpenSubreport("rptSummary").Database.Tables(0).SetDataSource(Dt)
                    Else
                        Exit Function
                    End If

                    varRCaption = "Transaction Wise Snap Report Part I "
                Case 1
                    'Part II
                    If ObjCallReports.GetReport(9042, EnumClass.RptFileTypeEnum.Report, True) Then
                    Else
                        Exit Function
                    End If

                    varRCaption = "Account Opening Report Snap Report Part II"
                Case 2
                    'Part III
                    If ObjCallReports.GetReport(9043, EnumClass.RptFileTypeEnum.Report, True) Then
                    Else
                        Exit Function
                    End If

                    varRCaption = "Account Type Wise Opening Closing Snap Report Part III"
            End Select
            ' For all three parts, Dt becomes the data source of the main report's first table.
            ObjCallReports.m_Report.Database.Tables(0).SetDataSource(Dt)
            Try
                With ObjCallReports.m_Report.ReportDefinition
                    DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    ' Unlike the LCTR report, this date is formatted explicitly with the
                    ' dd/MMM/yyyy pattern: day, abbreviated month name, four-digit year.
                    DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = varRCaption & " As On " & WorkingDate.ToString("dd/MMM/yyyy")
                    DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                End With
            Catch ex As Exception
            End Try
            GetHOSnapReport = ObjCallReports.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHOSnapReport", g_modName, True)
        Finally
            ObjCallReports = Nothing
        End Try
    End Function

    ''' <summary>
    ''' intPrintingFormat 1 to 4 and intReportType 1 to 3 together choose one of report ids 10026 to
    ''' 10036. Format 2 has no type 1 report. varlstPrint supplies the heading formulas. blnData
    ''' becomes True only when the whole method runs through.
    ''' </summary>
    Public Function getFridayReport(ByRef blnData As Boolean, ByVal Dt As DataTable, ByVal varlstPrint As String, ByVal intReportType As Integer, ByVal intPrintingFormat As Integer, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, ByVal blnCashBal As Boolean, Optional ByVal arrbalance As Object = Nothing, Optional ByVal arrdate As Object = Nothing, Optional ByVal dtFridaySub As DataTable = Nothing) As ReportDocument
        Dim FridayRepot As ReportDocument
        Dim varName As String = ""
        Dim varTitle As String = ""
        Dim ObjCallReports As New clsCallReport
        Try
            Dim Display As Boolean
            Dim blnBalance As Boolean
            blnData = False
            Dim mSalarydate As String
            Select Case intPrintingFormat
                Case 1
                    Select Case intReportType
                        Case 1
                            Display = ObjCallReports.GetReport(10026, EnumClass.RptFileTypeEnum.Report, True)
                        Case 2
                            Display = ObjCallReports.GetReport(10027, EnumClass.RptFileTypeEnum.Report, True)
                        Case 3
                            Display = ObjCallReports.GetReport(10028, EnumClass.RptFileTypeEnum.Report, True)
                    End Select
                Case 2
                    Select Case intReportType
                        Case 2
                            Display = ObjCallReports.GetReport(10029, EnumClass.RptFileTypeEnum.Report, True)
                        Case 3
                            Display = ObjCallReports.GetReport(10030, EnumClass.RptFileTypeEnum.Report, True)
                    End Select
                Case 3
                    Select Case intReportType
                        Case 1
                            Display = ObjCallReports.GetReport(10031, EnumClass.RptFileTypeEnum.Report, True)
                        Case 2
                            Display = ObjCallReports.GetReport(10032, EnumClass.RptFileTypeEnum.Report, True)
                        Case 3
                            Display = ObjCallReports.GetReport(10033, EnumClass.RptFileTypeEnum.Report, True)
                    End Select
                Case 4
                    Select Case intReportType
                        Case 1
                            Display = ObjCallReports.GetReport(10034, EnumClass.RptFileTypeEnum.Report, True)
                        Case 2
                            Display = ObjCallReports.GetReport(10035, EnumClass.RptFileTypeEnum.Report, True)
                        Case 3
                            Display = ObjCallReports.GetReport(10036, EnumClass.RptFileTypeEnum.Report, True)
                    End Select

            End Select
            ' With no matching combination, or a failed load, Display stays False. The method then
            ' returns m_Report unbound and leaves blnData False.
            If Display Then
                ObjCallReports.m_Report.Database.Tables(0).SetDataSource(Dt)
            Else
                getFridayReport = ObjCallReports.m_Report
                Exit Function
            End If
            ' The FridaySub subreport is bound only when getBankNature returns 17, the printing
            ' format is 1, the report type is 2, and dtFridaySub was supplied.
            If getBankNature() = 17 AndAlso (intPrintingFormat = 1 And intReportType = 2) Then
                If Not IsNothing(dtFridaySub) Then
                    ObjCallReports.m_Report.Subreports("FridaySub").Database.Tables(0).SetDataSource(dtFridaySub)
                End If
            End If
            Try
                ' And binds tighter than Or. blnBalance keeps its default False in this method, so
                ' the right side is False and Area4 is suppressed exactly when blnCashBal is
                ' False.
                If blnCashBal = False Or blnBalance And arrbalance Is Nothing Then
                    ObjCallReports.m_Report.ReportDefinition.Areas("Area4").Sections(0).SectionFormat.EnableSuppress = True
                Else
                    Dim arrdat() As String = Split(arrdate, "|")
                    ObjCallReports.m_Report.ReportDefinition.Areas("Area4").Sections(0).SectionFormat.EnableSuppress = False
                End If
            Catch ex As Exception
            End Try
            Dim arrPrint, arrSub, strSub As Object
            Dim f, k As Integer
            Dim mHeading As String
            Dim strTmp, strHeading As String
            Dim f1 As Integer

            ' Each '|' entry is split on '^', and its fourth part becomes the text of formula
            ' HeadingN, where N is the entry's position plus one. For example, "a^b^c^Cash
            ' Summary|x^y^z^Totals" sets Heading1 to 'Cash Summary' and Heading2 to 'Totals'.
            arrPrint = Split(varlstPrint, "|")
            ' UBound above zero needs at least two entries. A list with no '|' is one entry and
            ' sets no headings at all.
            If UBound(arrPrint) > 0 Then
                For f = 0 To UBound(arrPrint)
                    arrSub = Split(arrPrint(f), "^")
                    Select Case f
                        Case 0
                            strHeading = "Heading1"
                        Case 1
                            strHeading = "Heading2"
                        Case 2
                            strHeading = "Heading3"
                        Case 3
                            strHeading = "Heading4"
                        Case 4
                            strHeading = "Heading5"
                        Case 5
                            strHeading = "Heading6"
                        Case 6
                            strHeading = "Heading7"
                        Case 7
                            strHeading = "Heading8"
                        Case 8
                            strHeading = "Heading9"
                        Case 9
                            strHeading = "Heading10"
                        ' Entries after the tenth get an empty name, which matches no formula
                        ' field, so they change nothing.
                        Case Else
                            strHeading = ""
                    End Select
                    ' An entry with fewer than four '^' parts throws here. The error surfaces
                    ' through LANVOVEXError.
                    strTmp = arrSub(3)
                    f1 = InStr(UCase(strTmp), "$DATE")
                    If f1 <> 0 Then
                    Else
                    End If
                    ' Every formula field is scanned for each entry. Only the one whose Name
                    ' equals strHeading is rewritten.
                    For Each field As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition In ObjCallReports.m_Report.DataDefinition.FormulaFields
                        If field.Name = strHeading Then
                            ' The text is wrapped as a Crystal string literal with single quotes
                            ' doubled, so Bank's becomes 'Bank''s' and the formula still parses.
                            field.Text = "'" & Replace(strTmp, "'", "''") & "'"
                        End If
                    Next
                Next
            End If
            blnData = True
            getFridayReport = ObjCallReports.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getFridayReport", g_modName, True)
        Finally
            ' Dt refers to the caller's table, so that table is cleared and disposed once the
            ' report is built, and the caller should not reuse it. Setting Dt to Nothing affects
            ' only the local parameter.
            If Dt IsNot Nothing Then
                Dt.Clear()
                Dt.Dispose()
                Dt = Nothing
            End If
            If ObjCallReports IsNot Nothing Then
                ObjCallReports = Nothing
            End If
        End Try
    End Function

End Class
