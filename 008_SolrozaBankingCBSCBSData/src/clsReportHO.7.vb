' Builds Crystal Reports documents for a set of head-office reports. Each function asks
' clsCallReport.GetReport to load a numbered template, binds one DataTable to the template's first
' table, writes the bank header from gStrRepHeader, a title, user and terminal text and dates into
' named text objects, and shows or hides objects by option. GetHOBCTTTransRep builds and runs its
' own SQL query, while the other functions take a DataTable from the caller. Each function clears
' and disposes its DataTable in a Finally block. Errors in the outer Try are rethrown through
' LANVOVEXError, and most text-object assignments sit in inner Try blocks that discard their
' errors.
Option Strict Off
Option Explicit On
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Data.OracleClient
Imports System.Windows.Forms

Imports System.Data
Imports Solroza.Banking.CBS.Enums
Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' Binds dt to template 9014 when WithoutSummary is True, or to template 9016 otherwise, and
    ''' sets header and footer text. The caller's dt is cleared and disposed before the function
    ''' returns, so the caller cannot reuse it. RptType only matters on the 9014 path.
    ''' </summary>
    Public Function GetHOPointerTrnRpt( _
    ByVal dt As DataTable, _
    ByVal WithoutSummary As Boolean, _
    ByVal strTName As String, _
    ByVal RptType As Short, _
    ByVal userid As String, _
    ByVal terminalid As Integer, _
    ByVal workingdate As Date _
    ) As CrystalDecisions.CrystalReports.Engine.ReportDocument


        ' objRpt holds the loaded template in m_Report, and that object is what the function hands
        ' back.
        Dim objRpt As New clsCallReport

        Try

            If WithoutSummary = True Then

                ' Each branch binds data and sets text only when GetReport returns True.
                If (objRpt.GetReport(9014, EnumClass.RptFileTypeEnum.Detail, True)) = True Then
                    ' Only table 0 of the template is bound, so any other tables in it get no data
                    ' from here.
                    objRpt.m_Report.Database.Tables(0).SetDataSource(dt)

                    With objRpt.m_Report


                        ' Errors here are discarded. If one named object is missing or is not a
                        ' TextObject, the assignments after it in this block are skipped and the
                        ' report is still returned.
                        Try
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text14"), TextObject).Text = strTName
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text13"), TextObject).Text = gStrRepHeader
                            ' The footer date is the working date passed in, but the time comes
                            ' from the machine clock. The "hh" pattern is a 12-hour hour with no
                            ' AM/PM marker, so 2:05 PM prints as 02:05.
                            CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("Text15"), TextObject).Text = "System Date " & CType(workingdate, Date).ToString("dd/MMM/yyyy") & " Time " & CType(Now, Date).ToString("hh:mm")
                            ' The terminal id is converted to text, so userid ADMIN and terminal 3
                            ' give "User Id ADMIN/3".
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text16"), TextObject).Text = "User Id " & CType(userid, String) & "/" & CType(terminalid, String)

                        Catch ex As Exception

                        End Try
                        Try
                            ' RptType 1 shows the Text11 heading in the second page-header section
                            ' and the AgingDays1 detail field. Values 2, 3 and 4 hide both, and
                            ' any other value leaves both as the template defines them.
                            Select Case RptType
                                Case 1
                                    .ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("Text11").ObjectFormat.EnableSuppress = False
                                    .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("AgingDays1").ObjectFormat.EnableSuppress = False
                                Case 2, 3, 4
                                    .ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("Text11").ObjectFormat.EnableSuppress = True
                                    .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("AgingDays1").ObjectFormat.EnableSuppress = True
                            End Select
                        Catch ex As Exception

                        End Try
                    End With
                End If


            Else
                ' On this path strTName is folded into a longer title instead of being used as the
                ' title itself.
                If (objRpt.GetReport(9016, EnumClass.RptFileTypeEnum.Detail, True)) = True Then
                    objRpt.m_Report.Database.Tables(0).SetDataSource(dt)

                    With objRpt.m_Report


                        Try
                            ' For strTName "X" the title reads "Pointer Transaction Report As On
                            ' X  Date " followed by the working date as dd/MMM/yyyy, with two
                            ' spaces on each side of X.
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text14"), TextObject).Text = "Pointer Transaction Report As On  " & strTName & "  Date " & CType(workingdate, Date).ToString("dd/MMM/yyyy") & ""
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text13"), TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("Text15"), TextObject).Text = "System Date " & CType(workingdate, Date).ToString("dd/MMM/yyyy") & " Time " & CType(Now, Date).ToString("hh:mm")
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text16"), TextObject).Text = "User Id " & CType(userid, String) & "/" & CType(terminalid, String)

                        Catch ex As Exception

                        End Try
                    End With

                End If

            End If

        Catch ex As Exception
            ' Errors outside the inner Try blocks are wrapped by LANVOVEXError with the method and
            ' module names and then rethrown.
            Throw LANVOVEXError(ex, "GetHOPointerTrnRpt", g_modName, True)
        Finally
            ' dt is passed ByVal, so setting it to Nothing only clears the local reference, while
            ' Clear and Dispose act on the caller's table object.
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
        End Try
        Return objRpt.m_Report
    End Function

    ''' <summary>
    ''' Queries BCTT transactions for one branch and a date range, binds them to template 9017, and
    ''' reports through blndata whether any rows were found.
    ''' </summary>
    Public Function GetHOBCTTTransRep(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, ByVal mBranchCode As Long, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strsql As String = ""
        Dim strBrCode As String = ""
        Dim dtTrans As New DataTable
        Dim objRpt As New clsCallReport
        Try


            If objRpt.GetReport(9017, EnumClass.RptFileTypeEnum.Detail, True) = True Then

                ' Each transaction is joined to its account by acno, and the account to its
                ' customer by CustomerNumber = Code, so transactions without a matching account or
                ' customer drop out. BETWEEN includes both Stdate and EnDate, and rows come back
                ' sorted by transaction date. Both dates pass through GetDateStringForSQL and are
                ' embedded as quoted literals.
                strsql = " select  C.Name , C.ResAddress1 ,C.ResAddress2 ,C.ResAddress3 ,B.Acno ,b.depositnumber, " & _
                        " b.TrnDate , C.PAN, b.Amount, b.TaxAmount, b.TaxPercent " & _
                        " from BCTTTransactions B,Customer C , Accounts A " & _
                        " where A.CustomerNumber = C.Code " & _
                        " and  a.acno = b.acno And b.BranchCode = " & mBranchCode & " " & _
                        " and B.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  Order By B.Trndate"

            End If
            ' The SQL text is logged before it runs, so the log holds the statement even when
            ' OpenDataTable throws.
            AddToLog("GetHOBCTTTransRep", strsql)
            dtTrans = OpenDataTable(strsql, "", True)

            ' When no rows come back, blndata is set to False and Exit Function returns Nothing.
            ' Finally still disposes dtTrans.
            If dtTrans.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            End If

            objRpt.m_Report.Database.Tables(0).SetDataSource(dtTrans)
            With objRpt.m_Report

                Try
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    ' The title carries the working date, not Stdate or EnDate.
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Bc TT Transaction Report As On " & WorkingDate.ToString("dd/MMM/yyyy")
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                Catch ex As Exception

                End Try


            End With

            ' blndata becomes True only on this path, after binding and header text.
            blndata = True
            Return objRpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHOBCTTTransRep", g_modName, True)


        Finally
            If Not dtTrans Is Nothing Then
                dtTrans.Clear()
                dtTrans.Dispose()
                dtTrans = Nothing
            End If
            ' Setting objRpt to Nothing only drops the local reference, so the m_Report already
            ' returned is unaffected.
            If Not objRpt Is Nothing Then objRpt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' blndata is True only when dt has rows and template 10044 loads. dt is bound to template
    ''' 10044, and its 13 column headings come from ColHead.
    ''' </summary>
    Public Function GetALMBillTypeWiseRep(ByRef blndata As Boolean, ByVal ColHead() As String, ByVal workingdate As Date, ByVal terminalid As Integer, ByVal userid As String, ByVal dt As DataTable) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objRpt As New clsCallReport

        Try
            ' A null dt throws here and is rethrown through LANVOVEXError. An empty dt sets blndata to
            ' False and returns Nothing. Finally still clears and disposes dt on that early exit.
            If dt.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            End If

            If (objRpt.GetReport(10044, EnumClass.RptFileTypeEnum.Detail, True)) = True Then
                objRpt.m_Report.Database.Tables(0).SetDataSource(dt)


                With objRpt.m_Report


                    Try
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                        ' CType(Date, String) uses Visual Basic's date conversion under the
                        ' current culture, not the dd/MMM/yyyy pattern used by other reports here.
                        CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & CType(workingdate, String)
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & CType(userid, String) & " / " & CType(terminalid, String)
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Bills Purchase/Discount : Rate/Period wise break-up on Due Date on " & CType(workingdate, String)

                        ' ColHead is read from index 1 to 13, so the array needs at least 14
                        ' elements, and index 0 is never used. A shorter array throws inside this
                        ' Try, the error is discarded, and the remaining headings keep the
                        ' template's text. Each heading gets a trailing space.
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtCol1"), TextObject).Text = ColHead(1) & " "
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtCol2"), TextObject).Text = ColHead(2) & " "
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtCol3"), TextObject).Text = ColHead(3) & " "
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtCol4"), TextObject).Text = ColHead(4) & " "
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtCol5"), TextObject).Text = ColHead(5) & " "
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtCol6"), TextObject).Text = ColHead(6) & " "
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtCol7"), TextObject).Text = ColHead(7) & " "
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtCol8"), TextObject).Text = ColHead(8) & " "
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtCol9"), TextObject).Text = ColHead(9) & " "
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtCol10"), TextObject).Text = ColHead(10) & " "
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtCol11"), TextObject).Text = ColHead(11) & " "
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtCol12"), TextObject).Text = ColHead(12) & " "
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtCol13"), TextObject).Text = ColHead(13) & " "
                        ' The axis labels are fixed: rows are labelled "Type" and columns "Amounts
                        ' ->".
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtVerDesc"), TextObject).Text = "Type"
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtHorDesc"), TextObject).Text = "Amounts ->"

                    Catch ex As Exception

                    End Try

                End With


                blndata = True
            Else
                ' When template 10044 fails to load, blndata is set to False and the function
                ' returns Nothing, but dt is still disposed.
                blndata = False
                Exit Function
            End If
            Return objRpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMBillTypeWiseRep", g_modName, True)


        Finally

            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If Not objRpt Is Nothing Then objRpt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' intCashOpt selects the template and title: 1, 2 and 4 load templates 9036, 9038 and 9040,
    ''' each with its own title. pFromCurrency only affects option 2.
    ''' </summary>
    Public Function GetHOBakhtRep(ByVal Dt As DataTable, ByVal pFromCurrency As String, ByVal intCashOpt As Integer, ByVal mBranchCode As Long, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objRpt As New clsCallReport
        Dim ReportTitle As String = ""


        Try
            Select Case intCashOpt
                Case 1
                    objRpt.GetReport(9036, EnumClass.RptFileTypeEnum.Detail, True)
                    ' Each title ends with a space because the header text appends "As On "
                    ' directly, giving for example "Balance Report As On " followed by the working
                    ' date.
                    ReportTitle = "Bakht Account Opening Register "
                Case 2
                    objRpt.GetReport(9038, EnumClass.RptFileTypeEnum.Detail, True)
                    ReportTitle = "Balance Report "
                Case 3

                    ReportTitle = "Minumum Balance Report"
                Case 4
                    objRpt.GetReport(9040, EnumClass.RptFileTypeEnum.Detail, True)
                    ReportTitle = "Summary Report "
            End Select

            ' Dt is bound to the template's first table whichever option was chosen.
            objRpt.m_Report.Database.Tables(0).SetDataSource(Dt)
            With objRpt.m_Report

                Try
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = ReportTitle & "As On " & CType(mWorkingDate, String)
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & CType(userid, String) & " / " & CType(terminalid, String)


                    ' Only option 2 switches currency columns. "USD" in any letter case shows USD1
                    ' and hides Other1, and any other currency value does the reverse.
                    Select Case intCashOpt
                        Case 2
                            If UCase(pFromCurrency) = "USD" Then
                                .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("Other1").ObjectFormat.EnableSuppress = True
                                .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("USD1").ObjectFormat.EnableSuppress = False
                            Else
                                .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("Other1").ObjectFormat.EnableSuppress = False
                                .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("USD1").ObjectFormat.EnableSuppress = True
                            End If
                    End Select
                Catch ex As Exception

                End Try


            End With

            Return objRpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHOBakhtRep", g_modName, True)
        Finally

            If Not objRpt Is Nothing Then objRpt = Nothing


            ' Dt is the caller's table, so after the call it is empty and disposed.
            If Not Dt Is Nothing Then
                Dt.Clear()
                Dt.Dispose()
                Dt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Binds Dt to template 9007 and sets the bank header, user and title. Returns Nothing when the
    ''' template does not load, and Dt is disposed either way.
    ''' </summary>
    Public Function GetHOShaheenRep(ByVal Dt As DataTable, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objRpt As New clsCallReport
        Dim ReportTitle As String = ""


        Try
            If (objRpt.GetReport(9007, EnumClass.RptFileTypeEnum.Detail, True)) = True Then
                objRpt.m_Report.Database.Tables(0).SetDataSource(Dt)
                ' Unlike the other functions, these assignments have no inner Try. A missing text
                ' object therefore raises an error that goes to the outer Catch and LANVOVEXError
                ' instead of being ignored.
                CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User ID : " & userid & "/" & terminalid
                ' The title date uses the pattern returned by SQLDATEFORMAT(False), so its layout
                ' follows that helper rather than dd/MMM/yyyy.
                CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Shaheen Report  As on Date " & mWorkingDate.ToString(SQLDATEFORMAT(False)) & ""
            Else
                Exit Function
            End If

            Return objRpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHOShaheenRep", g_modName, True)
        Finally

            If Not objRpt Is Nothing Then objRpt = Nothing


            If Not Dt Is Nothing Then
                Dt.Clear()
                Dt.Dispose()
                Dt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Binds dt to template 10023 for a change-history report whose title names a date range and a
    ''' user-id range. mShowSecondDate decides whether DetailSection2 is shown.
    ''' </summary>
    Public Function GetHOChangeHistory(ByVal dt As DataTable, ByVal FrmDate As Date, ByVal ToDate As Date, ByVal mBranchCode As Long, ByVal userid As String, ByVal terminalid As Integer, ByVal workingdate As Date, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal Fromuser As Integer = 0, Optional ByVal touser As Integer = 0, Optional ByVal Fusernm As String = "", Optional ByVal Tousernm As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dt1 As New DataTable
        Dim strSDate1 As String
        Dim strSDate As String = ""
        Dim strEDate1 As String = ""
        Dim objrpt As New clsCallReport

        Try
            ' When the template fails to load, Exit Function returns Nothing, and Finally still
            ' disposes dt.
            If (objrpt.GetReport(10023, EnumClass.RptFileTypeEnum.Detail, True)) = False Then Exit Function

            If mShowSecondDate = True And objrpt.mByteReportType <> EnumClass.RptFileTypeEnum.Summary Then
                strSDate = " ( " & GetRegionDateString(workingdate, True, 1, "", True) & " ) "
                strSDate1 = " ( " & GetRegionDateString(FrmDate, True, 1, "", True) & " ) "
                strEDate1 = " ( " & GetRegionDateString(ToDate, True, 1, "", True) & " ) "
            End If

            objrpt.m_Report.Database.Tables(0).SetDataSource(dt)

            With objrpt.m_Report

                Try
                    ' Fusernm "A", Fromuser 12, Tousernm "B" and touser 40 give a title ending
                    ' "and User ID between A (12) and B (40)". With the optional defaults, the
                    ' tail reads "between  (0) and  (0)".
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = "Change Historty Report between Period " & CType(FrmDate, Date).ToString("dd/MMM/yyyy") & " To " & CType(ToDate, Date).ToString("dd/MMM/yyyy") & " and User ID between " & Fusernm & " (" & Fromuser & ") and " & Tousernm & " (" & touser & ")"
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id " & userid & "/" & terminalid
                    ' DetailSection2 changes only when the loaded report type is not Summary: it
                    ' is shown when mShowSecondDate is True and hidden when it is False. For a
                    ' Summary report the template setting stays.
                    If mShowSecondDate Then
                        If objrpt.mByteReportType <> EnumClass.RptFileTypeEnum.Summary Then
                            objrpt.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = False
                        End If
                    Else
                        If objrpt.mByteReportType <> EnumClass.RptFileTypeEnum.Summary Then
                            objrpt.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = True
                        End If
                    End If
                Catch ex As Exception

                End Try

            End With

            Return objrpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHOChangeHistory", g_modName, True)
        Finally

            If Not objrpt Is Nothing Then objrpt = Nothing

            If Not dt1 Is Nothing Then
                dt1.Clear()
                dt1.Dispose()
                dt1 = Nothing
            End If

            ' As in the other functions, the caller's dt ends up cleared and disposed.
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function
End Class
