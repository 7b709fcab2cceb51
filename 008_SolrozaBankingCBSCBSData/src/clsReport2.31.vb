' Builds Crystal Reports documents for one branch: a token register of transactions with crdr = 4,
' and an NPA position net report. Each method loads a report template by numeric id through
' clsCallReport, binds a DataTable to the template's first table, fills the page-header text
' objects and returns the document. The ByRef blnData flag tells the caller whether a usable
' report came back. When blnData is False the function exits early and returns Nothing. Other
' exceptions are wrapped by LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Data.OracleClient


Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Loads template 201 and fills it with token rows for the date in dtSupdate. blnData ends
    ''' False if the template fails to load or the query returns no rows.
    ''' </summary>
    Public Function GetTokenregester(ByRef blnData As Boolean, ByVal dtSupdate As Object, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rsReport As New DataTable
        Dim rptAcNames As New DataTable
        Dim clsreport As New clsCallReport
        Dim query As String
        Dim qry1 As String
        Dim stTrnparty As String = ""

        Try
            If clsreport.GetReport(201, Enums.EnumClass.RptFileTypeEnum.Rpt, True) Then
                ' The date picks the source table. If the working date is the 10th and dtSupdate
                ' is also the 10th, dailytransactions is read. If dtSupdate is the 9th, the
                ' monthly table from GetTrnMonthTableName is read, filtered by trndate.
                If mworkingdate <> CDate(dtSupdate) Then
                    stTrnparty = GetTrnMonthTableName(CDate(dtSupdate), True)
                    query = "select a.auto,a.tokenid,a.vouchernumber,a.entrynode,a.amount, " _
                    & " a.chequenumber,a.acno as acno, b.name,c.alphacode,a.particulars, " _
                    & "(select alphacode from users where code = a.operator) as opr, (select alphacode from users where code = a.supervisor) as spr,a.currencycode, " _
                    & " a.authorised from " & stTrnparty & " a, accounts b,accounttype c " _
                     & " where c.code = b.actype and UPPER(c.currencycode) = UPPER(b.currencycode) and a.crdr = 4 and a.acno = b.acno and b.actype = c.code " _
                       & " and a.trndate ='" & GetDateStringForSQL(CDate(dtSupdate), False) & "' "

                Else
                    ' The daily query takes currencyamount as amount and leaves out status 1 rows.
                    ' The monthly query uses amount and has no status filter.
                    query = "select a.auto,a.tokenid,a.vouchernumber,a.entrynode,(a.currencyamount) as amount, a.chequenumber,a.acno as acno, b.name,c.alphacode,a.particulars, " _
                    & "(select alphacode from users where code = a.operator) as opr, (select alphacode from users where code = a.supervisor) as spr,a.currencycode, a.authorised from dailytransactions a, accounts b,accounttype c where a.status <>1 and c.code =b.actype and UPPER(c.currencycode) = UPPER(b.currencycode) and  a.crdr = 4" _
                    & " and a.acno = b.acno and b.actype = c.code "
                End If

                ' Both query forms are extended here, so the branch filter and the ordering by
                ' account-type alphacode apply to either source.
                query = query & " and a.branchcode = " & mbranchcode

                query = query & " order by c.alphacode"
                AddToLog("GetTokenregester", query)
                rsReport = OpenDataTable(query, "", True)
                ' Returning before SetDataSource means an empty result never reaches the caller as
                ' a blank report.
                If rsReport.Rows.Count = 0 Then
                    blnData = False
                    Exit Function
                End If

                clsreport.m_Report.Database.Tables(0).SetDataSource(rsReport)

                qry1 = "select acno, name, birthdate from jointnames order by auto"
                AddToLog("GetTokenregester", qry1)
                rptAcNames = OpenDataTable(qry1, "", True)

                ' The header objects are looked up by name in the template. Any error here, such
                ' as a missing object, is swallowed, so the report is still returned.
                Try
                    ' The date is formatted as dd/MM/yyyy whatever the culture settings are.
                    CType(clsreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Token Register as on date " & CDate(dtSupdate).ToString("dd/MM/yyyy")
                    CType(clsreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(clsreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                Catch ex As Exception

                End Try
            Else
                blnData = False
                Exit Function
            End If
            ' This line is reached only after a successful load and a non-empty result.
            blnData = True

            Return clsreport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "gettokenregester", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Loads template 9078 and binds rsReport as created here. blnData is True whenever the
    ''' template loads.
    ''' </summary>
    Public Function GetNPAPositionNet(ByRef blnData As Boolean, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rsReport As New DataTable
        Dim rptAcNames As New DataTable
        Dim clsreport As New clsCallReport

        Try
            If clsreport.GetReport(9078, Enums.EnumClass.RptFileTypeEnum.Rpt, True) Then
                clsreport.m_Report.Database.Tables(0).SetDataSource(rsReport)


                Try
                    ' Unlike the token register, the date is joined through VB's default
                    ' Date-to-String conversion, so its format follows the current culture.
                    CType(clsreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "NPA Position Net as on date " & mworkingdate
                    CType(clsreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(clsreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                Catch ex As Exception

                End Try
            Else
                blnData = False
                Exit Function
            End If

            blnData = True

            Return clsreport.m_Report

        Catch ex As Exception
            ' The method name is passed so the wrapped error identifies which report failed.
            Throw LANVOVEXError(ex, "GetNPAPositionNet", g_modName, True)
        End Try
    End Function
End Class
