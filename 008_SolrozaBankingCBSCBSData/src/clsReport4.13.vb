' Builds a Crystal Reports document that lists mutilated currency records between two dates. It
' loads the report template, queries master rows joined to branch, detail and operator data, and
' binds the result as the report's first table. It then fills in the header and footer text. The
' ByRef flag tells the caller whether rows were found, since Nothing comes back on several paths.
Imports System.Data
Imports System.Data.OracleClient
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Globalization

Partial Public Class clsReport4
    Inherits clsCommon

    Public Function GetMutilatedCurrency(ByRef blnData As Boolean, ByVal StartDate As Object, ByVal EndDate As Object, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rptMutilatedCurrency As New clsCallReport
        Dim objData As DataTable
        Dim strReportName As String
        Dim strSQL As String = ""
        Try
            ' The flag is cleared first so that every early Return leaves it False.
            blnData = False
            ' If either date is missing, the method stops before any template loading or query.
            If IsDateNull(StartDate) = True OrElse IsDateNull(EndDate) = True Then
                Return Nothing
            End If
            If rptMutilatedCurrency.GetReport(10111, Enums.EnumClass.RptFileTypeEnum.CrystalReports, True) = False Then Return Nothing
            ' An EN-US culture keeps the month abbreviations in English whatever the machine's
            ' culture is.
            strReportName = "Mutility Currency Report For Period From " & CDate(StartDate).ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & CDate(EndDate).ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            strReportName = strReportName & ", As on Date : " & mWorkingDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))

            strSQL = strSQL & " SELECT a.Auto,a.Name,b.Name AS BranchName,a.IdentityNo,a.TrnDate,a.BranchCode,a.CurrencyCode, "
            strSQL = strSQL & " a.Amount,a.NoOfDenos,u.AlphaCode AS Opr,c.Denomination,c.SeriesNo,c.Explanation "
            ' The outer join keeps master rows whose operator has no matching user and leaves Opr
            ' null. Branch and details are inner joins, so a master row without details is
            ' dropped, and a row with several details repeats once per detail.
            strSQL = strSQL & " FROM MutilatedCurrencyMaster a LEFT OUTER JOIN Users u ON a.Opr=u.Code, "
            strSQL = strSQL & " BranchMaster b , MutilatedCurrencyDetails c "
            strSQL = strSQL & " WHERE b.Code=a.BranchCode AND a.Auto=c.MasterAuto "
            ' BETWEEN includes both end dates.
            strSQL = strSQL & " AND a.TrnDate BETWEEN '" & GetDateStringForSQL(CDate(StartDate), False) & "' AND '" & GetDateStringForSQL(CDate(EndDate), False) & "' "
            strSQL = strSQL & " ORDER By a.Auto "

            objData = New DataTable
            AddToLog("GetMutilatedCurrency", strSQL)
            objData = OpenDataTable(strSQL, "", True)
            If objData.Rows.Count <= 0 Then blnData = False : Return Nothing
            ' The query result feeds the template's first table by position.
            rptMutilatedCurrency.m_Report.Database.Tables(0).SetDataSource(objData)

            Try
                DirectCast(rptMutilatedCurrency.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                DirectCast(rptMutilatedCurrency.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strReportName
                ' The footer shows the system clock, while mWorkingDate appears only in the title.
                DirectCast(rptMutilatedCurrency.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                DirectCast(rptMutilatedCurrency.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            Catch ex As Exception
            End Try
            blnData = True
            Return rptMutilatedCurrency.m_Report
        Catch ex As Exception
            ' Errors are wrapped with the method and module names and rethrown.
            Throw LANVOVEXError(ex, "GetMutilatedCurrency", g_modName, True)
        End Try
    End Function

End Class
