' Builds the account risk category summary as a Crystal report. It creates a session temp table,
' fills it with account counts grouped by base type and risk category, and reads it back. It then
' reshapes those rows into a second table with exactly three rows (Low, Medium, High Risk) per
' base type found. Finally it sets the header texts and binds the reshaped table as the report's
' data source.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports System

Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' blnData is set True only when a report is returned. crDr = 1 switches every risk-category
    ''' reference to the RiskCategoryCr column.
    ''' </summary>
    Public Function GetAccountRiskCategorySummaryReport(ByRef blnData As Boolean, ByVal baseType As Short,
      ByVal fromAcType As Integer, ByVal toAcType As Integer, ByVal fromBranchCode As Integer, ByVal toBranchCode As Integer,
      ByVal sAcNo As Long, ByVal eAcNo As Long, ByVal mworkingdate As Date, ByVal mbranchcode As Short,
      ByVal userid As String, ByVal terminalid As Integer, Optional ByVal crDr As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strQuery As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim dtReportData As DataTable = New DataTable
        Dim rptObj As clsCallReport = New clsCallReport
        Dim strBaseType As String = ""
        Dim objOtherData As DataTable
        ' A '#' prefix makes this a session-local temp table in SQL Server. The day, month, year,
        ' hour and second stamp keeps names apart across runs.
        Dim tempTableName As String = "#tRiskCategory" & Now.ToString("ddMMyyhhss")
        Dim objParameter As dBankParameters = New dBankParameters
        Try
            If rptObj.GetReport(iCBSReportEnum.AccountRiskCategorySummaryReport, EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                ' For example, a year end of 31/03/2024 gives a previous-year start of 31/03/2023.
                ' Adding a day and taking a year gives 01/04/2022.
                Dim yearEndDate As DateTime : objParameter.GetYearEndDate(yearEndDate)
                Dim lPrevYearStarteDate As DateTime = yearEndDate.AddYears(-1)
                Dim lPrevYearEndDate As DateTime = lPrevYearStarteDate.AddDays(1).AddYears(-1)
                ' A baseType of 7 or more adds no base type filter, so all base types are counted.
                If baseType < 7 Then strBaseType = " and a.basetype=" & CInt(baseType)
                strQuery.Append(" create table " & tempTableName & "(basetype numeric(1),riskcategory numeric(1),descr nvarchar(50),prevyeartotal numeric(10),currentyeartotal numeric(10)); ")
                ExecuteScalar(strQuery.ToString, False)
                ' Reading the still-empty temp table yields a DataTable that has its columns but
                ' no rows. The reshaping loop later uses it as the template for its new rows.
                objOtherData = OpenDataTable("select * from " & tempTableName, "", False)
                strQuery.Length = 0
                ' prevyeartotal is always inserted as 0 here. Only currentyeartotal carries a real
                ' count.
                strQuery.Append(" insert into " & tempTableName & " select a.basetype,")
                If crDr = 1 Then
                    ' The Cr column is aliased to RiskCategory. This lets the later Select filter
                    ' use one column name whichever mode is chosen.
                    strQuery.Append(" ac.RiskCategoryCr RiskCategory,'' descr,0")
                Else
                    strQuery.Append(" ac.RiskCategory,'' descr,0 ")
                End If
                strQuery.Append(" ,count(a.acno) currentyeartotal ")
                strQuery.Append(" from accounts a   ")
                strQuery.Append(" inner join accountmaster ac on a.Acno = ac.Acno ")
                If crDr = 1 Then
                    ' Accounts with a null category become 0 and are dropped. Only categories 1 to
                    ' 3 reach the report.
                    strQuery.Append(" and ISNULL(ac.RiskCategoryCr,0) in (1,2,3)   ")
                Else
                    strQuery.Append(" and ISNULL(ac.RiskCategory,0) in (1,2,3)   ")
                End If
                strQuery.Append(" and a.Actype between " & CInt(fromAcType) & " and " & CInt(toAcType))
                strQuery.Append(" and a.acno Between " & CLng(sAcNo) & " And " & CLng(eAcNo))
                strQuery.Append(strBaseType)
                If crDr = 1 Then
                    strQuery.Append(" group by a.basetype,ac.RiskCategoryCr ")
                Else
                    strQuery.Append(" group by a.basetype,ac.RiskCategory ")
                End If

                ExecuteScalar(strQuery.ToString, False)

                strQuery.Length = 0
                ' Ordering by basetype keeps each base type's rows next to each other. The change
                ' check in the loop depends on this.
                strQuery.Append(" select * from " & tempTableName & " order by basetype ")

                dtReportData = OpenDataTable(strQuery.ToString, "", True)

                ' Returns here without touching blnData.
                If IsNothing(dtReportData) OrElse dtReportData.Rows.Count = 0 Then Return Nothing

                Dim row As DataRow
                Dim prevRow As DataRow
                Dim dr As DataRow()
                Dim type As Short = 0
                Dim desc As String = ""
                Dim idx As Short
                ' Only the first row of each base type triggers output. For example, base type 2
                ' with rows for categories 1 and 3 yields three rows: its counts for 1 and 3, and
                ' zeros for 2.
                For Each prevRow In dtReportData.Rows
                    desc = ""
                    If type <> prevRow("basetype") Then
                        For idx = 1 To 3
                            ' Filters the fetched rows for one base type and one category. At most
                            ' one row exists because the insert grouped on both.
                            dr = dtReportData.Select("basetype=" & prevRow("basetype") & " and RiskCategory=" & idx)
                            If idx = 1 Then
                                desc = "Low Risk"
                            ElseIf idx = 2 Then
                                desc = "Medium Risk"
                            ElseIf idx = 3 Then
                                desc = "High Risk"
                            End If
                            If dr.Length > 0 Then
                                row = objOtherData.NewRow
                                row("basetype") = prevRow("basetype")
                                row("RiskCategory") = idx
                                row("descr") = desc
                                ' Appending "" before Val turns a DBNull into 0 instead of raising
                                ' an error.
                                row("prevyeartotal") = Val(dr(0)("prevyeartotal") & "")
                                row("currentyeartotal") = Val(dr(0)("currentyeartotal") & "")
                                objOtherData.Rows.Add(row)
                            Else
                                row = objOtherData.NewRow
                                row("basetype") = prevRow("basetype")
                                row("RiskCategory") = idx
                                row("descr") = desc
                                row("prevyeartotal") = 0
                                row("currentyeartotal") = 0
                                objOtherData.Rows.Add(row)
                            End If

                        Next
                    End If
                    ' Remembers the base type so that its remaining rows add nothing more.
                    type = prevRow("basetype")
                Next

            End If

            AddToLog("GetAccountRiskCategoryReport", strQuery.ToString)

            ' This also covers the case where the report file could not be loaded, because
            ' objOtherData is then still Nothing.
            If objOtherData Is Nothing OrElse objOtherData.Rows.Count = 0 Then blnData = False : Return Nothing

            ' If setting any header text fails, the remaining texts are skipped. The report is
            ' still bound to its data and returned.
            Try

                CType(rptObj.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Account Risk Category Summary Report For Date " & mworkingdate.ToString("dd/MM/yyyy") & _
                    " ,Branch Code " & fromBranchCode & " to " & toBranchCode & " ,Ac type :" & fromAcType & " to " & toAcType
                CType(rptObj.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(rptObj.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

            Catch ex As Exception

            End Try

            ' The bound table is the reshaped one, not the raw query result.
            rptObj.m_Report.Database.Tables(0).SetDataSource(objOtherData)
            blnData = True
            Return rptObj.m_Report
        Catch ex As Exception
            ' Every error in the method is wrapped with the method name and module name and then
            ' rethrown.
            Throw basGen.LANVOVEXError(ex, "GetAccountRiskCategorySummaryReport", g_modName, True)
        End Try
    End Function

End Class
