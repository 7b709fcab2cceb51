' Builds Crystal Reports documents for head-office views: one lists clearing branches queried from
' joined tables, the other renders a caller-supplied table as an NPA alert report. Each method has
' clsCallReport load a template by report id, binds data to the template's first table, then fills
' named page-header text objects. Header failures are swallowed so a report is still returned.
' Outer errors are wrapped by LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On

Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Functions
Imports System
Imports System.Web
Imports System.Data
Imports System.Data.OracleClient
Imports System.Windows.Forms
Imports VstlCKBarcode128
Imports System.Drawing.Printing
Imports System.Transactions

Partial Public Class ClsReportHO
    Inherits clsCommon



    ''' <summary>
    ''' BlnData is set True whenever no exception escapes, whether or not GetReport loaded the
    ''' template.
    ''' </summary>
    Public Function getClearingBranchesHO(ByRef BlnData As Boolean, ByVal RptTitle As String, ByVal frmBank As Integer, ByVal toBank As Integer, ByVal frmCity As Integer, ByVal toCity As Integer, ByVal frmBranch As Integer, ByVal toBranch As Integer, ByVal userid As String, ByVal terminalid As Integer, ByVal mBranchCode As String, ByVal workingdate As Date, Optional ByVal mCityCode As Integer = 0) As ReportDocument
        Dim mstrSelQuery As String = ""
        Dim mAddQuery As String = ""
        Dim ReportDoc As clsCallReport = New clsCallReport()
        Dim rset As DataTable = New DataTable
        Try

            If ReportDoc.GetReport(1008, RptFileTypeEnum.PDF, True) = True Then
                ' A city code of 0 adds no filter; a code of 5 appends " and clg.citycode = 5" to
                ' the ranges below.
                If mCityCode <> 0 Then
                    mAddQuery = " and clg.citycode = " & mCityCode
                End If
                ' BETWEEN makes both ranges inclusive, so branches 1 to 10 include 1 and 10. The
                ' clearing branch's city must also equal its bank's city.
                mstrSelQuery = " select clg.*,b.name as brname , bk.name as bankname,clg.citycode , c.name as cityname  " &
                            " from clearingbranches clg, branchmaster b , ClearingBanks bk , cities c  " &
                            " where clg.branchcode = b.code And clg.bankcode = bk.code And clg.citycode = c.code  " &
                            "and clg.citycode = bk.citycode and clg.branchcode  between " & frmBranch & " and " & toBranch & " and clg.citycode between " & frmCity & " and " & toCity & mAddQuery
                AddToLog("getClearingBranchesHO", mstrSelQuery)
                rset = OpenDataTable(mstrSelQuery, "", True)
                ' Binds the result to the template's first table, so column names must match what
                ' the template expects.
                ReportDoc.m_Report.Database.Tables(0).SetDataSource(rset)
                ' Header objects are looked up by name in the first section of PageHeaderArea1. A
                ' missing name throws, is ignored here, and leaves every later text unset.
                Try
                    ' Stamps the current date as dd/MM/yyyy followed by the time of day, not the
                    ' working date.
                    CType(ReportDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = Today.ToString("dd/MM/yyyy") & " " & TimeOfDay
                    CType(ReportDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = "User Id :- " & userid & "/" & terminalid
                    CType(ReportDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtTitle"), TextObject).Text = gStrRepHeader
                    ' The title uses the working date in dd/MMM/yyyy form, with a three-letter
                    ' month name.
                    CType(ReportDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = RptTitle & " As On Date : - " & workingdate.ToString("dd/MMM/yyyy")
                Catch ex As Exception

                End Try

            End If
            BlnData = True
            getClearingBranchesHO = ReportDoc.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getClearingBranchesHO", g_modName, True)
        Finally
            ' This runs on both success and failure, after the table has already been handed to
            ' the report.
            If Not rset Is Nothing Then
                rset.Clear()
                rset.Dispose()
                rset = Nothing
            End If
            If Not ReportDoc Is Nothing Then
                ReportDoc = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' The same table feeds the main report and the rptLoanDetails subreport. Period only appears
    ''' in the title text.
    ''' </summary>
    Public Function GetHONPAAlert(ByVal dt As DataTable, ByVal period As Integer, ByVal userid As String, ByVal terminalid As Integer, ByVal pblBankName As String, ByVal pblCityName As String, ByVal pblbranchname As String, ByVal workingdate As Date) As ReportDocument
        Dim mstrSelQuery As String = ""
        Dim ReportDoc As clsCallReport = New clsCallReport()
        Try

            If ReportDoc.GetReport(9028, RptFileTypeEnum.PDF, True) = True Then
                ReportDoc.m_Report.Database.Tables(0).SetDataSource(dt)
                Try
                    ' The subreport is bound inside the inner Try, so if it is missing, all header
                    ' texts below are skipped too.
                    ReportDoc.m_Report.Subreports("rptLoanDetails").Database.Tables(0).SetDataSource(dt)
                    CType(ReportDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = Today.ToString("dd/MM/yyyy") & " " & TimeOfDay
                    CType(ReportDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = userid & "/" & terminalid
                    CType(ReportDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = pblBankName & " " & pblbranchname & " " & pblCityName
                    ' workingdate is concatenated with the default Date-to-string conversion,
                    ' unlike the fixed format in the clearing branches report.
                    CType(ReportDoc.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text2"), TextObject).Text = "Npa Alert Account Details before " & period & " Months as on date " & workingdate
                Catch ex As Exception

                End Try

            End If

            GetHONPAAlert = ReportDoc.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHONPAAlert", g_modName, True)
        Finally
            ' The caller's table is not disposed here. Only the local report wrapper reference is
            ' released.
            If Not ReportDoc Is Nothing Then
                ReportDoc = Nothing
            End If
        End Try
    End Function

End Class
