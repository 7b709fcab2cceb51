' Builds Crystal Reports documents for banking reports and looks up single values from the
' database. Most report methods follow one path: they fetch a DataTable from a data-access object,
' stop early when it has no rows, load a layout by numeric code through clsCallReport.GetReport,
' bind the table to the layout's first table, and then fill named header and footer text objects.
' Header and footer filling sits in an inner Try that discards errors, so a failed text assignment
' never stops the report from being returned. Outer errors are rethrown through LANVOVEXError with
' the method name and g_modName. Option Strict Off lets implicit conversions compile here, such as
' an Integer going into a formula's Text or 0 being returned as a String.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data.OracleClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums



Partial Public Class ClsReportBr1
	Inherits clsCommon

    ''' <summary>
    ''' Builds the group balance report for one date. blndata comes back False with no report when
    ''' the query returns no rows or the layout cannot be loaded; otherwise it is True. pType 1 or 2
    ''' picks which report footer section shows, and any other value leaves the footers as designed.
    ''' </summary>
    Public Function getGrpBalance(ByRef blndata As Boolean, ByVal vardate As Date, ByVal branchid As Integer, ByVal bankname As String, ByVal branchname As String, ByVal cityname As String, ByVal userid As String, ByVal terminalid As Integer, ByVal workingdate As DateTime, Optional ByVal pType As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dGroupBalanceAccounts As New dGroupBalanceAccounts
        Dim rsData As New DataTable
        Dim clsCallReport As New clsCallReport
        Try
            ' Created inside the Try and used only to read the branch's base currency for the
            ' BaseCurrency formula.
            Dim dBranchMaster As New dBranchMaster

            ' pType goes to the query as well as choosing the footer, so the rows fetched can also
            ' differ by type.
            rsData = dGroupBalanceAccounts.GetRsToDisplayReport(vardate, branchid, workingdate, pType)

            ' The early exit leaves the return value as Nothing; the Finally block still runs and
            ' releases the locals.
            If rsData.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            End If

            ' Layout 9050 is loaded into clsCallReport.m_Report; a False result means no layout,
            ' so blndata is set False and Nothing is returned.
            If clsCallReport.GetReport(9050, EnumClass.RptFileTypeEnum.REPORT_PREVIEWS, True) = True Then
                ' The DataTable is bound to the first table of the layout before any text is set,
                ' so the layout's fields read from these rows.
                clsCallReport.m_Report.Database.Tables(0).SetDataSource(rsData)
                ' Any error in this block is swallowed. Once one assignment throws, the lines
                ' after it in the block are skipped, yet blndata still ends True and the report is
                ' returned with those fields as designed.
                Try
                    CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtBrname"), TextObject).Text = branchname
                    CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtReptitle"), TextObject).Text = "Group Balance Report For The Date:" & vardate.ToString("dd/MM/yyyy")
                    ' Joins user and terminal with a slash, so userid "TELLER1" with terminal 4
                    ' shows "TELLER1/4".
                    CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = userid & "/" & terminalid
                    ' Takes the date from the system clock (Today), while the FD reports below
                    ' print workingdate in this field.
                    CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                    ' With pType 1 the first report footer section shows and the second is hidden;
                    ' pType 2 reverses this.
                    If pType = 1 Then
                        clsCallReport.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).SectionFormat.EnableSuppress = False
                        clsCallReport.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(1).SectionFormat.EnableSuppress = True
                    ElseIf pType = 2 Then
                        clsCallReport.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).SectionFormat.EnableSuppress = True
                        clsCallReport.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(1).SectionFormat.EnableSuppress = False
                    End If

                    ' The bank nature value goes into the formula as a number, with no quotes
                    ' around it.
                    clsCallReport.m_Report.DataDefinition.FormulaFields.Item("BankNature").Text = CInt(getBankNature)
                    ' The currency is wrapped in single quotes so the formula text reads as a
                    ' string literal, for example code INR becomes 'INR'.
                    clsCallReport.m_Report.DataDefinition.FormulaFields.Item("BaseCurrency").Text = "'" & dBranchMaster.GetBranchBaseCurrency(branchid) & "'"
                Catch ex As Exception
                End Try
            Else
                blndata = False
                Exit Function
            End If
            ' Reached only when rows exist and the layout loaded; errors in the text block above
            ' do not prevent it.
            blndata = True
            getGrpBalance = clsCallReport.m_Report
        Catch ex As Exception

            ' Every handler rethrows through LANVOVEXError with the method name and g_modName, so
            ' callers only see the wrapped error.
            Throw LANVOVEXError(ex, "getGrpBalance", g_modName, True)

        Finally
            ' Finally runs on every exit, including the early Exit Function paths, and drops the
            ' local references.
            If dGroupBalanceAccounts IsNot Nothing Then
                dGroupBalanceAccounts = Nothing
            End If
            If clsCallReport IsNot Nothing Then
                clsCallReport = Nothing
            End If
            If rsData IsNot Nothing Then
                rsData.Clear()
                rsData.Dispose()
                rsData = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Fetches interest rows for an account-number range and a date range, filtered by type and the
    ''' optional account types, and binds them to layout 10021 for preview. blndata follows the same
    ''' rules as getGrpBalance.
    ''' </summary>
    Public Function getFDIntApplyRpt(ByRef blndata As Boolean, ByVal dblStAcno As Double, ByVal dblEnAcno As Double, ByVal varfrmdate As DateTime, ByVal varToDate As DateTime, ByVal branchid As Integer, ByVal bankname As String, ByVal branchname As String, ByVal cityname As String, ByVal userid As String, ByVal terminalid As Integer, ByVal workingdate As DateTime, ByVal type As Short, Optional ByVal pAcType As Integer = 0, Optional ByVal pTAcType As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objSys As dDepositmaster
        Dim rsacbscan As New DataTable
        Dim Clscallreport As New clsCallReport
        objSys = New dDepositmaster
        Try
            ' All filter arguments go straight to GetRsForIntApplyToAc; bankname and cityname are
            ' not used in this method.
            rsacbscan = objSys.GetRsForIntApplyToAc(dblStAcno, dblEnAcno, varfrmdate, varToDate, branchid, workingdate, type, pAcType, pTAcType)
            If rsacbscan.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            End If
            If Clscallreport.GetReport(10021, EnumClass.RptFileTypeEnum.REPORT_PREVIEWS, True) = True Then
                Clscallreport.m_Report.Database.Tables(0).SetDataSource(rsacbscan)
                Try
                    CType(Clscallreport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), TextObject).Text = branchname
                    ' Both dates are formatted with the string that SQLDATEFORMAT(False) returns,
                    ' so the title follows that shared format.
                    CType(Clscallreport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtReptitle"), TextObject).Text = "FD Interest Transfer Report For The Date Between " & varfrmdate.ToString(SQLDATEFORMAT(False)) & " And " & varToDate.ToString(SQLDATEFORMAT(False))
                    CType(Clscallreport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = userid & "/" & terminalid
                    ' The date part comes from workingdate while the time comes from the system
                    ' clock; "hh" gives hours on a 12-hour clock.
                    CType(Clscallreport.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & workingdate.ToString("dd/MMM/yyyy") & " Time : " & (Now).ToString("hh:mm:ss")
                Catch ex As Exception
                End Try
            Else
                blndata = False
                Exit Function
            End If
            blndata = True
            getFDIntApplyRpt = Clscallreport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getFDIntApplyRpt", g_modName, True)
        Finally
            If objSys IsNot Nothing Then
                objSys = Nothing
            End If
            If Clscallreport IsNot Nothing Then
                Clscallreport = Nothing
            End If
            If rsacbscan IsNot Nothing Then
                rsacbscan.Clear()
                rsacbscan.Dispose()
                rsacbscan = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Fetches interest rows for FD or RD accounts and binds them to a print layout. mIntAdv picks
    ''' both the layout and the title. blndata is False when there are no rows or no layout, and
    ''' True otherwise.
    ''' </summary>
    Public Function getFDIntApplySumRpt(ByRef blndata As Boolean, ByVal dblStAcno As Double, ByVal dblEnAcno As Double, ByVal varfrmdate As DateTime, ByVal varToDate As DateTime, ByVal branchid As Integer, ByVal bankname As String, ByVal branchname As String, ByVal cityname As String, ByVal userid As String, ByVal terminalid As Integer, ByVal workingdate As DateTime, Optional ByVal mForRd As Boolean = False, Optional ByVal mIntAdv As Boolean = False, Optional ByVal pFCalcDate As Object = Nothing, Optional ByVal pTCalcDate As Object = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objSys As dDepositmaster
        Dim rsacbscan As New DataTable
        Dim Clscallreport As New clsCallReport
        Dim RptCode As Integer
        Dim RptTitle As String
        objSys = New dDepositmaster
        Try
            ' mForRd and the calculation-date objects are only passed on to the query; this method
            ' does not use them itself.
            rsacbscan = objSys.GetRsForIntApplySumToAc(dblStAcno, dblEnAcno, varfrmdate, varToDate, branchid, workingdate, mForRd, mIntAdv, pFCalcDate, pTCalcDate)
            If rsacbscan.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            End If
            ' When mIntAdv is False, layout 10140 is used with a dated transfer title; otherwise
            ' layout 10175 is used with the fixed title "Interest Advice".
            If mIntAdv = False Then
                RptCode = 10140
                RptTitle = "FD/RD Interest Transfer Report For The Date Between " & varfrmdate.ToString(SQLDATEFORMAT(False)) & " And " & varToDate.ToString(SQLDATEFORMAT(False))
            Else
                RptCode = 10175
                RptTitle = "Interest Advice"
            End If

            ' Uses REPORT_PRINTS rather than REPORT_PREVIEWS, unlike the other reports here.
            If Clscallreport.GetReport(RptCode, EnumClass.RptFileTypeEnum.REPORT_PRINTS, True) = True Then
                Clscallreport.m_Report.Database.Tables(0).SetDataSource(rsacbscan)
                Try
                    CType(Clscallreport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), TextObject).Text = branchname
                    CType(Clscallreport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtReptitle"), TextObject).Text = RptTitle

                    CType(Clscallreport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = userid & "/" & terminalid

                    CType(Clscallreport.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & workingdate.ToString("dd/MMM/yyyy") & " Time : " & (Now).ToString("hh:mm:ss")
                Catch ex As Exception
                End Try
            Else
                blndata = False
                Exit Function
            End If
            blndata = True
            getFDIntApplySumRpt = Clscallreport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getFDIntApplySumRpt", g_modName, True)
        Finally
            If objSys IsNot Nothing Then
                objSys = Nothing
            End If
            If Clscallreport IsNot Nothing Then
                Clscallreport = Nothing
            End If
            If rsacbscan IsNot Nothing Then
                rsacbscan.Clear()
                rsacbscan.Dispose()
                rsacbscan = Nothing
            End If
        End Try
    End Function


#Region "Issue Cheque Book Ascii "

    ''' <summary>
    ''' Binds a caller-supplied table to layout 9051. It has no blndata flag: an empty table returns
    ''' Nothing, and a failed GetReport still returns whatever clsCallReport.m_Report holds.
    ''' </summary>
    Public Function GetClerinfAscii(ByVal dt As System.Data.DataTable, ByVal BrName As String, ByVal userid As String, ByVal TerminalNub As Integer, ByVal mworkingdate As DateTime) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim clsCallReport As New clsCallReport
        Try

            ' Only this row check guards the load; the DataTable itself is not disposed here
            ' because it belongs to the caller.
            If dt.Rows.Count <= 0 Then
                GetClerinfAscii = Nothing
                Exit Function
            End If
            If clsCallReport.GetReport(9051, EnumClass.RptFileTypeEnum.REPORT_PREVIEWS, True) = True Then
                clsCallReport.m_Report.Database.Tables(0).SetDataSource(dt)

                Try
                    ' The bank name comes from the shared gStrRepHeader value rather than from a
                    ' parameter.
                    CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Clering Ascii Register AS on Date " & mworkingdate.ToString(SQLDATEFORMAT(False))
                    CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = userid & "/" & TerminalNub
                    CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & mworkingdate.ToString("dd/MMM/yyyy") & " Time : " & Now.ToString("hh:mm:ss")
                Catch ex As Exception

                End Try
            End If
            GetClerinfAscii = clsCallReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getClerinfAscii", g_modName, True)
        Finally
            If clsCallReport IsNot Nothing Then
                clsCallReport = Nothing
            End If
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Returns the numeric code of the user whose alphacode matches userid without regard to case,
    ''' or 0 when none matches.
    ''' </summary>
    Public Function GetUserCode(ByVal userid As String) As Integer
        Dim rs_user As DataTable
        Try
            'Open Recordset for Selected record.
            Dim sql As String
            ' Both sides are upper-cased, and each single quote in userid is doubled, so "ab'c"
            ' becomes 'AB''C' inside the SQL literal.
            sql = "select code, alphacode from users where upper(alphacode) ='" & userid.ToUpper.Replace("'", "''") & "'"
            rs_user = OpenDataTable(sql, "", True)
            If rs_user.Rows.Count <= 0 Then
                GetUserCode = 0
                Exit Function
            End If
            ' If several rows match, the first row's code is used.
            GetUserCode = rs_user.Rows(0).Item("code")
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetUserCode", g_modName, True)
        Finally
            rs_user = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the Name column of the BranchMaster row whose Code equals BranchId.
    ''' </summary>
    Public Function GetBranchName(ByVal BranchId As Long) As String
        Dim rs_Branch As DataTable
        Try
            'Open Recordset for Selected record.
            Dim sql As String
            ' BranchId is a Long, so it is appended without quotes; branch 12 produces "... where
            ' Code = 12".
            sql = dbHelper.GetSelectQuery("BranchMaster") & " where Code = " & BranchId
            rs_Branch = OpenDataTable(sql, "", True)
            If rs_Branch.Rows.Count <= 0 Then
                ' Under Option Strict Off the 0 converts to the String "0", so callers get "0"
                ' rather than Nothing for an unknown branch.
                GetBranchName = 0
                Exit Function
            End If
            GetBranchName = rs_Branch.Rows(0).Item("Name")
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetBranchName", g_modName, True)
        Finally
            rs_Branch = Nothing
        End Try
    End Function

    ''' <summary>
    ''' ind picks the layout: 0 loads 10051, 1 loads 10052 and 2 loads 10053. Any other value loads
    ''' nothing, yet the method still returns clsCallReport.m_Report. The rs table is bound without
    ''' checking whether it has rows.
    ''' </summary>
    Public Function UtilityReceipt(ByVal rs As System.Data.DataTable, ByVal ind As Short, ByVal dtpfrmdt As DateTime, ByVal workingdate As DateTime, ByVal branchid As Integer, ByVal vstype As Short, ByVal servicetype As String, ByVal bankname As String, ByVal branchname As String, ByVal cityname As String, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim clsCallReport As New clsCallReport

        Try
            ' This inner Try wraps the GetReport calls as well as the text assignments, so a
            ' failure to load a layout is also swallowed instead of reaching LANVOVEXError.
            Try
                If ind = 0 Then
                    If clsCallReport.GetReport(10051, EnumClass.RptFileTypeEnum.REPORT_PREVIEWS, True) = True Then
                        With clsCallReport.m_Report
                            clsCallReport.m_Report.Database.Tables(0).SetDataSource(rs)
                            ' Now.Date has a midnight time, and VB's Date-to-String conversion
                            ' leaves out a midnight time, so only the date follows the "Date/Time"
                            ' label.
                            CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date/Time : - " & Now.Date
                            ' Only the ind 0 title uses servicetype; ind 1 and ind 2 both print
                            ' the fixed "Utility Summary" title.
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = servicetype & " As On Date : " & dtpfrmdt.ToString("dd/MMM/yyyy")
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                        End With
                    End If
                ElseIf ind = 1 Then
                    If clsCallReport.GetReport(10052, EnumClass.RptFileTypeEnum.REPORT_PREVIEWS, True) = True Then
                        With clsCallReport.m_Report
                            clsCallReport.m_Report.Database.Tables(0).SetDataSource(rs)
                            CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date/Time : - " & Now.Date
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Utility Summary As On Date : " & dtpfrmdt.ToString("dd/MMM/yyyy")
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                        End With
                    End If
                ElseIf ind = 2 Then
                    If clsCallReport.GetReport(10053, EnumClass.RptFileTypeEnum.REPORT_PREVIEWS, True) = True Then
                        With clsCallReport.m_Report
                            clsCallReport.m_Report.Database.Tables(0).SetDataSource(rs)
                            CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date/Time : - " & Now.Date
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Utility Summary As On Date : " & dtpfrmdt.ToString("dd/MMM/yyyy")
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                        End With
                    End If
                End If
            Catch ex As Exception
            End Try
            UtilityReceipt = clsCallReport.m_Report

        Catch ex As Exception

            Throw LANVOVEXError(ex, "UtilityReceipt", g_modName, True)
        Finally
            If clsCallReport IsNot Nothing Then
                clsCallReport = Nothing
            End If

        End Try
    End Function
    Public Function PrintPRT(ByRef dtReport As System.Data.DataTable, ByVal PRTName As String, ByVal terminalid As Integer) As String
        Try

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PrintPRT", g_modName, True)

        End Try

    End Function

End Class
