' Builds the last inspection register, a Crystal report of limit accounts filtered by account
' number range and a chosen set of location codes. GetLastInspectionRegLocationWise loads report
' 10122 through clsCallReport, picks one of two queries by Type, appends an IN list of location
' codes, runs the query with OpenDataTable and binds the rows to the report before filling its
' header text objects. blnData tells the caller whether a report came back, and Nothing is
' returned when the report cannot be loaded, no locations are given or no rows match.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.CBSData.basGen
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData.gTran
Imports System.Data.OracleClient
Imports System.Data

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Type 0 lists accounts inspected between FromDate and ToDate; any other value lists accounts
    ''' whose InspRenewalDate is before ToDate, so FromDate only filters in the Type 0 branch and
    ''' otherwise appears just in the heading.
    ''' </summary>
    Public Function GetLastInspectionRegLocationWise(ByRef blnData As Boolean, _
                                      ByVal FromACNo As Double, ByVal ToACNo As Double, ByVal FromDate As Date, _
                                      ByVal ToDate As Date, ByVal mworkingdate As Date, _
                                      ByVal Type As Integer, _
                                      ByVal ary() As Integer, ByVal mbranchcode As Short, _
                                      ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        Dim strSQL As String
        Dim RsCol As New DataTable
        Dim crd As New clsCallReport
        Dim i As Integer, j As Integer

        Try

            ' The report template must load before any SQL is built; if GetReport fails, blnData
            ' is set False and Nothing is returned.
            If crd.GetReport(10122, RptFileTypeEnum.LoanRegisterReports, True) Then

                If Type = 0 Then

                    ' Location is joined by the comma and the later condition LC.Code =
                    ' Customer.Location; rows with status 9 on the account or the limit are
                    ' dropped, with a null status counted as 0, and only rows whose todatint is 0
                    ' or null are kept. The date range is inclusive at both ends because BETWEEN
                    ' is used.
                    strSQL = " SELECT  LC.Descr Area, LA.Branchcode, LA.AcNo, LA.Amount, LA.SanctionDate, LA.RenewalDate, AC.Name, " & _
                             "Customer.Name AS CustName, Customer.ShortName, " & _
                             "LA.InspDate,  LA.InspBy, LA.InspRenewalDate, " & _
                             GetIsNullForSQL() & "(ACM.ClearBalance, 0) AS ClearBalance,AC.actype, ACType.AlphaCode," & _
                             "actype.accountname as ACTypename,Customer.code as CustCode,Customer.ResAddress1,Customer.ResAddress2,Customer.ResAddress3,Customer.ResCity,Customer.ResPin  " & _
                             "FROM         Customer INNER JOIN  " & _
                             "Accounts AC ON Customer.BranchCode = AC.BranchCode AND Customer.Code = AC.CustomerNumber INNER JOIN  " & _
                             "AccountMaster ACM ON AC.Acno = ACM.Acno AND AC.BranchCode = ACM.BranchCode INNER JOIN  " & _
                             "accounttype ACType ON AC.BaseType = ACType.BaseType AND AC.Actype = ACType.Code RIGHT OUTER JOIN  " & _
                             "LimitAccount LA ON AC.BranchCode = LA.Branchcode AND AC.Acno = LA.AcNo and UPPER(ac.currencycode)=UPPER(actype.currencycode),Location LC  " & _
                             "where LA.InspDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' and LA.Acno between " & FromACNo & " and " & ToACNo & " and " & _
                             GetIsNullForSQL() & "(AC.status,0)<>9 " & _
                             " and  LC.Code = Customer.Location and " & _
                             GetIsNullForSQL() & "(LA.Status,0) <> 9 " & _
                             " and " & GetIsNullForSQL() & "(LA.todatint,0) = 0 "
                    ' Builds the location filter from ary: for {3, 7, 12} the steps add " and
                    ' LC.Code in(3,", then "7,", then "12)", giving in(3,7,12); for a single
                    ' element {5} the first step closes it at once as in(5).
                    If ary.Length > 0 Then
                        For i = 0 To ary.Length - 1
                            If i = 0 Then
                                strSQL = strSQL & " and LC.Code in(" & ary(i) & If(ary.Length = 1, ")", ",")
                            ElseIf i = ary.Length - 1 Then
                                strSQL = strSQL & ary(i) & ")"
                            Else
                                strSQL = strSQL & ary(i) & ","
                            End If
                        Next
                    Else
                        ' An empty location list ends the method before any query runs, and
                        ' blnData is left as the caller passed it.
                        Return Nothing
                    End If
                Else
                    ' This query has no inspection date range; it keeps only accounts whose
                    ' inspection renewal date is strictly before ToDate.
                    strSQL = " SELECT LC.Descr Area,LA.Branchcode, LA.AcNo, LA.Amount, LA.SanctionDate, LA.RenewalDate, AC.Name, " & _
                             "Customer.Name AS CustName, Customer.ShortName, " & _
                             "LA.InspDate,  LA.InspBy, LA.InspRenewalDate, " & _
                             GetIsNullForSQL() & "(ACM.ClearBalance, 0) AS ClearBalance,AC.actype, ACType.AlphaCode,actype.accountname as ACTypename ,Customer.code as CustCode,Customer.ResAddress1,Customer.ResAddress2,Customer.ResAddress3,Customer.ResCity,Customer.ResPin  " & _
                             "FROM         Customer INNER JOIN  " & _
                             "Accounts AC ON Customer.BranchCode = AC.BranchCode AND Customer.Code = AC.CustomerNumber INNER JOIN  " & _
                             "AccountMaster ACM ON AC.Acno = ACM.Acno AND AC.BranchCode = ACM.BranchCode INNER JOIN  " & _
                             "accounttype ACType ON AC.BaseType = ACType.BaseType AND AC.Actype = ACType.Code RIGHT OUTER JOIN  " & _
                             "LimitAccount LA ON AC.BranchCode = LA.Branchcode AND AC.Acno = LA.AcNo and UPPER(ac.currencycode)=UPPER(actype.currencycode),Location LC  " & _
                             "where LA.Acno between " & FromACNo & " and " & ToACNo & " and " & _
                             GetIsNullForSQL() & "(AC.status,0) <> 9 " & _
                             "and LA.InspRenewalDate < '" & GetDateStringForSQL(ToDate, False) & "' " & _
                             "and LC.Code = Customer.Location and  " & _
                             GetIsNullForSQL() & "(LA.Status,0) <> 9 " & _
                             "and " & GetIsNullForSQL() & "(LA.todatint,0) = 0 "

                    ' Same IN list construction as the Type 0 branch, so both queries filter on
                    ' exactly the locations in ary.
                    If ary.Length > 0 Then
                        For j = 0 To ary.Length - 1
                            If j = 0 Then
                                strSQL = strSQL & " and LC.Code in(" & ary(j) & If(ary.Length = 1, ")", ",")
                            ElseIf j = ary.Length - 1 Then
                                strSQL = strSQL & ary(j) & ")"
                            Else
                                strSQL = strSQL & ary(j) & ","
                            End If
                        Next
                    Else
                        Return Nothing
                    End If
                End If

                ' The heading is set as soon as the template loads; the working date is joined
                ' with the default Date to String conversion, while FromDate and ToDate are
                ' formatted as dd/MM/yyyy.
                CType(crd.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text21"), Global.CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Last Inspection Register " & FromACNo & " To " & ToACNo & " From Date " & FromDate.ToString("dd/MM/yyyy") & " To " & ToDate.ToString("dd/MM/yyyy") & " As on " & mworkingdate

            Else
                blnData = False
                Return Nothing
            End If

            ' The SQL is logged under the shorter name GetLastInspectionReg, not this method's
            ' full name.
            AddToLog("GetLastInspectionReg", strSQL)

            RsCol = OpenDataTable(strSQL, "", True)

            ' With no matching rows, no report is returned and blnData is set False, so the caller
            ' can tell an empty result apart from a built report.
            If RsCol.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' The DataTable becomes the data source of the report's first table, so the column
            ' aliases in the SELECT are what the report receives.
            crd.m_Report.Database.Tables(0).SetDataSource(RsCol)
            ' The bank header text goes in section 1, while the system date and user lines go in
            ' the page header area.
            CType(crd.m_Report.ReportDefinition.Sections(1).ReportObjects("text20"), Global.CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            ' The stamp is taken when the report is built, not from mworkingdate, so the heading
            ' can show both dates.
            CType(crd.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text22"), Global.CrystalDecisions.CrystalReports.Engine.TextObject).Text = "system date : " & Now.ToString("dd/MM/yyyy") & "  " & TimeOfDay.ToString("HH:mm")
            CType(crd.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text23"), Global.CrystalDecisions.CrystalReports.Engine.TextObject).Text = "user id     : " & userid & " / " & terminalid
            ' blnData is set True only here, after the data and every header text object are in
            ' place.
            blnData = True
            Return crd.m_Report

        Catch ex As Exception
            ' Every failure is wrapped by LANVOVEXError with this method's name and rethrown, so
            ' callers never receive a partly built report.
            Throw LANVOVEXError(ex, "GetLastInspectionRegLocationWise", g_modName, True)
        End Try
    End Function


End Class
