' Builds a Crystal Reports demand, collection and balance statement for loan accounts over a date
' range. The function selects open base-type-5 accounts within an account-type range, and only the
' user's own branch unless that is the head office. For each row it sums recoveries from monthly
' and/or daily transactions, derives overdue, current and arrear demand, and splits the recovery
' into arrear, current and remaining parts. The same table then feeds the main report and the
' rptDCBSummary subreport, after which header text and branch grouping sections are set.
Imports Microsoft.VisualBasic
Imports System.Data.OracleClient
Imports System.Data
Imports System.Math
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums

Partial Public Class ClsReport1
    Inherits clsCommon


    ''' <summary>
    ''' blndata is set to False when no accounts match and to True after the report is filled; the
    ''' caller reads it alongside the returned document.
    ''' </summary>
    Function GetDCBStatement(ByRef blndata As Boolean, ByVal varStDate As Date, ByVal varEnDate As Date, ByVal intStAcType As Short, ByVal intEnAcType As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, Optional ByVal lngStBranch As Object = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSQL As String = "", strOBSQL As String = ""
        Dim rptObj As New clsCallReport
        Dim dtblStat As New DataTable, dtblJVTOB As New DataTable
        Dim strCondition As String = ""

        Try

            ' Non-head-office users see only their own branch, so the branch filter is appended to
            ' the account query.
            If mBranchCode <> HOBRANCHCODE Then strCondition = strCondition & "  and b.branchcode = " & mBranchCode 'forbranch level
            ' The report template is loaded before any query runs, and the function returns
            ' Nothing if it cannot be loaded.
            If rptObj.GetReport(ReportId.rptDcbStatment, EnumClass.RptFileTypeEnum.PDF, True) = False Then
                Return Nothing
            End If

            ' overdue1 is selected under several aliases so that the DataTable has columns that
            ' the per-row loop overwrites; accounts with status 9 are excluded, and a null status
            ' counts as 0.
            strSQL = " select d.code as branchcode, d.name as BrName,am.acno as acno,b.name,b.actype,  " & _
            "am.clearbalance as rbal,ld.numberofinst,c.category,ld.instfrequency as instfreq,  " & _
            "ld.dueprinciple,ld.dueinterest,ld.duecharges,ld.recprinciple,  " & _
            "ld.recinterest ,ld.reccharges, ld.overdue1 as overdue, t.accountname,  " & _
            "t.alphacode,ld.overdue1 as cdemand,ld.overdue1 as ademand,ld.overdue1 as crecover,  " & _
            "ld.overdue1 as arecover, ld.overdue1 as recover,ld.overdue1 as agrecover,  " & _
            "ld.nextinstdate , ld.instalmentamount as installmentamount,t.CurrencyCode  " & _
            "from accountmaster am,accounts b,customer c,loandetails ld ,accounttype t, branchmaster d  " & _
            "Where am.acno = b.acno And b.CustomerNumber = c.Code and am.acno = ld.acno And b.AcType = t.code " & _
            "And b.CurrencyCode = t. CurrencyCode and b.branchcode = d.code " & _
            " And " & GetIsNullForSQL() & "(b.Status,0) <> 9 and b.basetype = 5 " & _
            " and b.actype between " & intStAcType & " and " & intEnAcType & strCondition

            Call AddToLog("GetDCBStatement", strSQL)
            dtblStat = OpenDataTable(strSQL, "", True)
            If dtblStat.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            ' Each account row is reset and then recomputed from its own transactions and loan
            ' figures.
            For Each dr As DataRow In dtblStat.Rows
                dr("cdemand") = 0
                dr("ademand") = 0
                dr("crecover") = 0
                dr("arecover") = 0
                dr("agrecover") = 0
                dr("recover") = 0

                strOBSQL = ""

                ' Monthly transactions cover a range starting before the working date, and daily
                ' transactions cover a range ending on it; when both apply, the two queries are
                ' joined with Union All.
                If varStDate <> mWorkingDate Then

                    strOBSQL = "select sum(amount) as recover from monthlytransactions where acno = " & dr("acno") & " and trndate between '" & GetDateStringForSQL(varStDate, False) & "' and '" & GetDateStringForSQL(varEnDate, False) & "' and crdr <4 and type < 26 "

                End If

                If varStDate <> mWorkingDate And varEnDate = mWorkingDate Then
                    strOBSQL = strOBSQL & " Union All "

                End If
                If varEnDate = mWorkingDate Then
                    strOBSQL = strOBSQL & "select sum(amount) as recover from dailytransactions " & "where acno = " & dr("acno") & " and trndate between '" & GetDateStringForSQL(varStDate, False) & "' and '" & GetDateStringForSQL(varEnDate, False) & "' and crdr <4 and type < 26 "
                End If


                dtblJVTOB = New DataTable
                Call AddToLog("GetDCBStatement", strOBSQL)
                dtblJVTOB = OpenDataTable(strOBSQL, "", True)
                ' Each row of the union adds its sum to recover; SUM yields null when no
                ' transactions match, and those rows are skipped.
                If dtblJVTOB.Rows.Count > 0 Then
                    For Each dr1 As DataRow In dtblJVTOB.Rows
                        If IsDBNull(dr1("recover")) = False Then
                            dr("recover") = dr("recover") + dr1("recover")
                        End If
                    Next
                End If

                ' Null loan figures become 0 so that the overdue arithmetic below does not fail on
                ' DBNull.
                If IsDBNull(dr("DuePrinciple")) = True Then dr("DuePrinciple") = 0
                If IsDBNull(dr("DueInterest")) = True Then dr("DueInterest") = 0
                If IsDBNull(dr("DueCharges")) = True Then dr("DueCharges") = 0
                If IsDBNull(dr("RecPrinciple")) = True Then dr("RecPrinciple") = 0
                If IsDBNull(dr("RecInterest")) = True Then dr("RecInterest") = 0
                If IsDBNull(dr("RecCharges")) = True Then dr("RecCharges") = 0

                ' Overdue is dues minus receipts, floored at 0; for example, dues of 1000+200+0
                ' and receipts of 800+100+0 give 300.
                dr("overdue") = dr("DuePrinciple") + dr("DueInterest") + dr("DueCharges")
                dr("overdue") = dr("overdue") - (dr("RecPrinciple") + dr("RecInterest") + dr("RecCharges"))

                If dr("overdue") < 0 Then dr("overdue") = 0

                ' Current demand applies only when the next instalment falls inside the range. If
                ' the day span exceeds the frequency, whole periods are counted: 90 days at
                ' frequency 30 with an instalment of 500 gives 3*500=1500. The result is capped at
                ' overdue, so with overdue at 300 it becomes 300.
                If IsDBNull(dr("NextInstDate")) = True Then
                    dr("cdemand") = 0
                ElseIf dr("NextInstDate") >= varStDate And dr("NextInstDate") <= varEnDate Then
                    If DateDiff(DateInterval.Day, varStDate, varEnDate) > dr("InstFreq") Then
                        dr("cdemand") = Int(DateDiff(DateInterval.Day, varStDate, varEnDate) / dr("InstFreq")) * dr("installmentamount")
                    Else
                        dr("cdemand") = dr("installmentamount")
                    End If
                    If dr("cdemand") > dr("overdue") Then dr("cdemand") = dr("overdue")
                Else
                    dr("cdemand") = 0
                End If

                ' Arrear demand is whatever overdue remains beyond current demand, never negative.
                dr("ademand") = IIf(dr("overdue") > dr("cdemand"), dr("overdue") - dr("cdemand"), 0)
                If dr("ademand") > 0 Then
                    ' Recovery goes to arrears first, limited to the arrear demand.
                    dr("arecover") = IIf(dr("ademand") > dr("recover"), dr("recover"), dr("ademand"))
                End If
                ' Recovery left after arrears goes to current demand up to cdemand. With ademand
                ' 500 and cdemand 500, a recovery of 800 gives arecover 500 and crecover 300,
                ' while a recovery of 1200 gives crecover 500.
                dr("crecover") = IIf(dr("recover") > dr("arecover"), IIf(dr("recover") > dr("cdemand") + dr("arecover"), dr("cdemand"), dr("recover") - dr("arecover")), 0)
                ' Any recovery beyond both parts goes to agrecover: 1200-(500+500)=200 in the
                ' example above, and 0 when the recovery is 800.
                dr("agrecover") = IIf(dr("recover") > dr("crecover") + dr("arecover"), dr("recover") - (dr("crecover") + dr("arecover")), 0)

            Next

            ' The main report and the summary subreport are bound to the same computed table, so
            ' their totals come from identical rows.
            rptObj.m_Report.Database.Tables(0).SetDataSource(dtblStat)
            rptObj.m_Report.Subreports("rptDCBSummary").Database.Tables(0).SetDataSource(dtblStat)
            ''For report header
            Try
                ' Errors while setting header text are swallowed, so a report object missing from
                ' the template does not stop the report from being returned.
                CType(rptObj.m_Report.Subreports("rptDCBSummary").ReportDefinition.Areas("ReportHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = "Demand Collection And Balance Statement For Loan : " & intStAcType & " To " & intEnAcType & ", Date : " & varStDate.ToString("dd/MM/yyyy") & " To " & varEnDate.ToString("dd/MM/yyyy")

                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Demand Collection And Balance Statement For Loan : " & intStAcType & " To " & intEnAcType & ", Date : " & varStDate.ToString("dd/MM/yyyy") & " To " & varEnDate.ToString("dd/MM/yyyy") & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                CType(rptObj.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
            Catch ex As Exception

            End Try
            Try
                ' A single-branch report suppresses the branch group header and footer in both the
                ' main report and the subreport; the head-office view shows them for per-branch
                ' grouping.
                If mBranchCode <> HOBRANCHCODE Then
                    rptObj.m_Report.ReportDefinition.Areas("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = True
                    rptObj.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = True
                    rptObj.m_Report.Subreports("rptDCBSummary").ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                    rptObj.m_Report.Subreports("rptDCBSummary").ReportDefinition.Areas("GroupFooterArea1").Sections(0).SectionFormat.EnableSuppress = True
                Else 'when head level suppression remove
                    rptObj.m_Report.ReportDefinition.Areas("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = False
                    rptObj.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = False
                    rptObj.m_Report.Subreports("rptDCBSummary").ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                    rptObj.m_Report.Subreports("rptDCBSummary").ReportDefinition.Areas("GroupFooterArea1").Sections(0).SectionFormat.EnableSuppress = False
                End If
            Catch ex As Exception

            End Try
            blndata = True
            Return rptObj.m_Report
        Catch ex As Exception
            ' Any failure outside the inner blocks is wrapped with the method and module name and
            ' rethrown.
            Throw LANVOVEXError(ex, "GetDCBStatement", g_modName, True)
        End Try
    End Function



End Class
