' Produces a quarterly-style statement of overdue loans, aged into four month bands, as a Crystal
' report. The single method first builds a temporary table with one row per active loan account,
' holding the overdue amount and the date of the next unpaid instalment. It then selects from that
' table, sorts each overdue amount into a band by month distance, and scales every amount by a
' chosen unit factor. The result is bound to report layout 10113, whose sections and labels are
' set from the summary/detail choice and the three month thresholds. The temporary table is
' dropped in the Finally block on every exit path.
Option Strict Off
Option Explicit On
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport4
    Inherits clsCommon

#Region "Loan Related Reports"

    ''' <summary>
    ''' blnData is set to True only when a report is returned, and to False when the query finds no
    ''' rows. RepType 1 gives the summary layout and any other value the detailed one. Type chooses
    ''' the amount unit. Month1 to Month3 are the ascending upper bounds of the first three age
    ''' bands. The account range pStAcNo to pEndAcNo is inclusive at both ends.
    ''' </summary>
    Public Function getOverDueLoanStatement(ByRef blnData As Boolean, ByVal RepType As Byte, ByVal Type As Integer, ByVal mgetDate As Date, ByVal pStAcNo As Double, ByVal pEndAcNo As Double, ByVal Month1 As Double, ByVal Month2 As Double, ByVal Month3 As Double, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalID As Integer) As ReportDocument

        Dim lngFactor As Integer
        Dim mTempTable As String
        Dim mTempInsertQuery As String = ""
        Dim mTempQuery As String = ""
        Dim mReport As New clsCallReport
        Dim dt As New DataTable
        Dim oDs As New clsSqlServer
        ' The factor divides every amount column, so with Type 2 a loan of 250000 is shown as 250,
        ' and with Type 3 it is shown as 2.5.
        If Type = 1 Then
            lngFactor = 1
        ElseIf Type = 2 Then
            lngFactor = 1000
        ElseIf Type = 3 Then
            lngFactor = 100000
        End If


        Dim pLang As String = ""
        ' The culture name of the UI thread is passed to GetSubQueryForLang1, so the Purpose code
        ' table is joined in the caller's language.
        Dim ci As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
        pLang = (ci.TextInfo.CultureName)
        ci = Nothing

        Try

            If DBType = DataBaseTypeEnum.Oracle Then
                ' On Oracle the temporary table is an ordinary table, so its name mixes the time,
                ' a random number and the terminal to avoid clashes between users. Any leftover
                ' table with that name is dropped before it is created.
                mTempTable = "TmpOverDueReport" & Now.ToString("hhmmss") & VB.Int(VB.Rnd() * 1000) & TerminalID
                DropTableExist(mTempTable, True)
            Else
                ' On SQL Server the '#' prefix makes this a temporary table local to the session,
                ' so no drop is needed before it is created.
                mTempTable = "#TmpOverDueReport" & Now.ToString("hhmmss") & VB.Int(VB.Rnd() * 1000) & TerminalID
            End If

            
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Only rows with Basetype 5 and Status other than 9 are kept. DueFrom is the date
                ' of the schedule row numbered paidinstalment+1, which is the first instalment not
                ' yet paid. OverDue is total due minus total received across principal, interest,
                ' charges and penal. For example, due 1000+200 and received 700 gives 500.
                mTempInsertQuery = "Create Table " & mTempTable & " as " & _
                    " Select M.Acno, M.Name, Ld.Principle as LoanAmount," & _
                    "Purpose.DisplayCode Sector,(SELECT nvl(InstalmentDate,NextInstDate) from loanrepaymentsschedule " & _
                    "rp where rp.acno=m.acno and rp.serialno=ld.paidinstalment+1 And Rownum <=1) " & _
                    "as DueFrom, (nvl(LD.DuePrinciple,0) + nvl(LD.DueInterest,0) + nvl(LD.DueCharges,0) + " & _
                    "nvl(Ld.DuePenal,0)) - (nvl(Ld.RecPrinciple,0) + nvl(LD.RecInterest,0) + nvl(LD.RecCharges,0) + " & _
                    "nvl(LD.RecPenal,0)) as OverDue,LD.LoanMaturityDate From Accounts M " & _
                    "Left Outer Join AccountCodes acs on acs.acno = M.Acno " & _
                    "Left Outer Join  " & GetSubQueryForLang1("Purpose", pLang) & " on Purpose.code=  acs.Purpose, " & _
                    "LoanDetails LD Where M.Acno = LD.Acno and M.Basetype = 5 And M.Status <> 9"
            Else
                ' This is the SQL Server form of the same row set, built with SELECT INTO instead
                ' of CREATE TABLE AS. TOP 1 plays the part of the Oracle Rownum check.
                mTempInsertQuery = "Select M.Acno, M.Name, Ld.Principle as LoanAmount," & _
                    "Purpose.DisplayCode Sector,(SELECT TOP 1 ISNULL(InstalmentDate,NextInstDate) from loanrepaymentsschedule rp where rp.acno=m.acno and rp.serialno=ld.paidinstalment+1) as DueFrom, " & _
                    " (isnull(LD.DuePrinciple,0) + isnull(LD.DueInterest,0) + isnull(LD.DueCharges,0) + " & _
                    "isnull(Ld.DuePenal,0)) - (isnull(Ld.RecPrinciple,0) + isnull(LD.RecInterest,0) + isnull(LD.RecCharges,0) + " & _
                    "isnull(LD.RecPenal,0)) as OverDue,LD.LoanMaturityDate into " & mTempTable & " From Accounts M Left Outer Join AccountCodes acs on acs.acno = M.Acno " & _
                    "Left Outer Join  " & GetSubQueryForLang1("Purpose", pLang) & " on Purpose.code=  acs.Purpose, " & _
                    "LoanDetails LD Where M.Acno = LD.Acno and M.Basetype = 5 And M.Status <> 9"
            End If

            ' The head-office branch code sees every branch. Any other branch code limits the rows
            ' to that branch.
            If mBranchCode <> HOBRANCHCODE Then
                mTempInsertQuery = mTempInsertQuery & " and M.branchcode = " & mBranchCode
            End If

            ' The first half measures age from DueFrom to the report date, for loans maturing
            ' after it. The second half measures age up to LoanMaturityDate instead, for the
            ' others (matured by then, or with no maturity date). Both keep only OverDue > 0 and
            ' the inclusive account range.
            If DBType = DataBaseTypeEnum.Oracle Then
                ' With thresholds 3, 6 and 12, a DueFrom five months before the measuring date
                ' falls in OverDueUpTo6, and one 14 months before falls in OverDueUpTo12. A row
                ' with no DueFrom puts its whole LoanAmount in NotOverDue and zero in every band.
                ' The column names stay fixed whatever thresholds are passed; only the report
                ' labels change.
                mTempQuery = "Select Acno, Name , LoanAmount/" & lngFactor & " as LoanAmount , Sector," & _
                    "(Case when DueFrom is Null then LoanAmount Else 0 end)/" & lngFactor & " as NotOverDue," & _
                    "(Case when Vstl_MonthsBetween(DueFrom, '" & GetDateStringForSQL(mgetDate, False) & _
                    "') <= " & Month1 & " and DueFrom is Not Null then OverDue Else 0 end)/" & lngFactor & " as OverDueUpTo3, " & _
                    " (Case when Vstl_MonthsBetween(DueFrom, '" & GetDateStringForSQL(mgetDate, False) & _
                    "') > " & Month1 & " and Vstl_MonthsBetween(DueFrom, '" & GetDateStringForSQL(mgetDate, False) & _
                    "') <= " & Month2 & " and DueFrom is Not Null then OverDue Else 0 end) /" & lngFactor & " as OverDueUpTo6, " & _
                    "(Case when Vstl_MonthsBetween(DueFrom, '" & GetDateStringForSQL(mgetDate, False) & _
                    "') > " & Month2 & " and Vstl_MonthsBetween(DueFrom, '" & GetDateStringForSQL(mgetDate, False) & _
                    "') <= " & Month3 & " and DueFrom is Not Null then OverDue Else 0 end) /" & lngFactor & " as OverDueUpTo1, " & _
                    "(Case when Vstl_MonthsBetween(DueFrom, '" & GetDateStringForSQL(mgetDate, False) & _
                    "') >  " & Month3 & "  and DueFrom is Not Null then OverDue Else 0 end) /" & lngFactor & " as OverDueUpTo12" & _
                    " from " & mTempTable & " where overdue > 0 and " & _
                    " LoanMaturityDate > '" & GetDateStringForSQL(mgetDate, False) & "'  and ( Acno >= " & pStAcNo & _
                    " and Acno <= " & pEndAcNo & "  )" & _
                    "Union All  " & _
                    " Select Acno, Name , LoanAmount/" & lngFactor & " as LoanAmount , Sector," & _
                    "(Case when DueFrom is Null then LoanAmount Else 0 end)/" & lngFactor & " as NotOverDue," & _
                    "(Case when Vstl_MonthsBetween(DueFrom, LoanMaturityDate) <= " & Month1 & _
                    " and DueFrom is Not Null then OverDue Else 0 end)/" & lngFactor & " as OverDueUpTo3, " & _
                    " (Case when Vstl_MonthsBetween(DueFrom, LoanMaturityDate) > " & Month1 & _
                    " and Vstl_MonthsBetween(DueFrom, LoanMaturityDate) <= " & Month2 & _
                    " and DueFrom is Not Null then OverDue Else 0 end) /" & lngFactor & " as OverDueUpTo6, " & _
                    "(Case when Vstl_MonthsBetween(DueFrom, LoanMaturityDate) > " & _
                    Month2 & " and Vstl_MonthsBetween(DueFrom, LoanMaturityDate) <= " & Month3 & " and DueFrom is Not Null then OverDue Else 0 end) /" & lngFactor & " as OverDueUpTo1, " & _
                    "(Case when Vstl_MonthsBetween(DueFrom, LoanMaturityDate) >  " & Month3 & "  and DueFrom is Not Null then OverDue Else 0 end) /" & lngFactor & " as OverDueUpTo12 from " & mTempTable & " where overdue > 0  and (LoanMaturityDate <= '" & GetDateStringForSQL(mgetDate, False) & "' or LoanMaturityDate is null) and " & _
                    "( Acno >= " & pStAcNo & " and Acno <= " & _
                     pEndAcNo & "  )order by Acno"

            Else
                ' DATEDIFF(Month, ...) counts month boundaries crossed, not full months. So a
                ' DueFrom of the 31st counts as one month old by the 1st of the following month,
                ' and the band can differ from the Oracle branch.
                mTempQuery = "Select Acno, Name , LoanAmount/" & lngFactor & " as LoanAmount , Sector," & _
                    "(Case when DueFrom is Null then LoanAmount Else 0 end)/" & lngFactor & " as NotOverDue," & _
                    "(Case when Datediff(Month,DueFrom, '" & GetDateStringForSQL(mgetDate, False) & _
                    "') <= " & Month1 & " and DueFrom is Not Null then OverDue Else 0 end)/" & lngFactor & " as OverDueUpTo3, " & _
                    " (Case when Datediff(Month,DueFrom, '" & GetDateStringForSQL(mgetDate, False) & _
                    "') > " & Month1 & " and Datediff(Month,DueFrom, '" & GetDateStringForSQL(mgetDate, False) & _
                    "') <= " & Month2 & " and DueFrom is Not Null then OverDue Else 0 end) /" & lngFactor & " as OverDueUpTo6, " & _
                    "(Case when Datediff(Month,DueFrom, '" & GetDateStringForSQL(mgetDate, False) & _
                    "') > " & Month2 & " and Datediff(Month,DueFrom, '" & GetDateStringForSQL(mgetDate, False) & _
                    "') <= " & Month3 & " and DueFrom is Not Null then OverDue Else 0 end) /" & lngFactor & " as OverDueUpTo1, " & _
                    "(Case when Datediff(Month,DueFrom, '" & GetDateStringForSQL(mgetDate, False) & _
                    "') >  " & Month3 & "  and DueFrom is Not Null then OverDue Else 0 end) /" & lngFactor & " as OverDueUpTo12" & _
                    " from " & mTempTable & " where overdue > 0 and " & _
                    " LoanMaturityDate > '" & GetDateStringForSQL(mgetDate, False) & "'  and ( Acno >= " & pStAcNo & _
                    " and Acno <= " & pEndAcNo & "  )" & _
                    "Union All  " & _
                    " Select Acno, Name , LoanAmount/" & lngFactor & " as LoanAmount , Sector," & _
                    "(Case when DueFrom is Null then LoanAmount Else 0 end)/" & lngFactor & " as NotOverDue," & _
                    "(Case when Datediff(Month,DueFrom, LoanMaturityDate) <= " & Month1 & _
                    " and DueFrom is Not Null then OverDue Else 0 end)/" & lngFactor & " as OverDueUpTo3, " & _
                    " (Case when Datediff(Month,DueFrom, LoanMaturityDate) > " & Month1 & _
                    " and Datediff(Month,DueFrom, LoanMaturityDate) <= " & Month2 & _
                    " and DueFrom is Not Null then OverDue Else 0 end) /" & lngFactor & " as OverDueUpTo6, " & _
                    "(Case when Datediff(Month,DueFrom, LoanMaturityDate) > " & _
                    Month2 & " and Datediff(Month,DueFrom, LoanMaturityDate) <= " & Month3 & " and DueFrom is Not Null then OverDue Else 0 end) /" & lngFactor & " as OverDueUpTo1, " & _
                    "(Case when Datediff(Month,DueFrom, LoanMaturityDate) >  " & Month3 & "  and DueFrom is Not Null then OverDue Else 0 end) /" & lngFactor & " as OverDueUpTo12 from " & mTempTable & " where overdue > 0  and (LoanMaturityDate <= '" & GetDateStringForSQL(mgetDate, False) & "' or LoanMaturityDate is null) and " & _
                    "( Acno >= " & pStAcNo & " and Acno <= " & _
                     pEndAcNo & "  )order by Acno"
            End If

            ' The band query is written to the log before anything runs, so the exact SQL can be
            ' checked when a report looks wrong.
            AddToLog("getTDSRegister", mTempQuery)

            ' The temporary table must exist before the band query reads from it, so this insert
            ' always runs first.
            If DBType = DataBaseTypeEnum.Oracle Then
                ExecuteQuery(mTempInsertQuery, True, 180)
            Else
                ExecuteQuery(mTempInsertQuery, False, 180)
            End If

            dt = OpenDataTable(mTempQuery, "", True)

            ' With no qualifying rows the function returns Nothing without loading the report. The
            ' Finally block still drops the temporary table.
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If


          
            ' If layout 10113 cannot be loaded, Nothing is returned and blnData is left as the
            ' caller passed it.
            If mReport.GetReport(10113, RptFileTypeEnum.Financial, True) Then
                Try

                    With mReport.m_Report

                        ' The whole result set is bound to the first table of the report, so the
                        ' columns selected above must match the fields that table expects.
                        .Database.Tables(0).SetDataSource(dt)

                        ' The summary layout hides the detail lines and the group header and shows
                        ' only the group footer totals. The detailed layout shows the detail lines
                        ' and the header and leaves the footer as the layout defines it.
                        If RepType = 1 Then
                            'Summery
                            mReport.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                            mReport.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                            mReport.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = False
                        Else
                            'Detailed
                            mReport.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                            mReport.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                        End If

                        ' All header texts are in the first section of the second area, found by
                        ' object name. A renamed object makes the cast fail, and that error is
                        ' swallowed by the inner Catch.
                        CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                        CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtuserid"), TextObject).Text = "User : " & UserID & "/" & TerminalID
                        CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "STATEMENT OF OVERDUE LOANS & ADVANCES PERIOD WISE (QUARTERLY) For Date :" & mgetDate.ToString("dd/MM/yyyy") & ""

                        ' Thresholds of 12 months or more are also shown in years to two decimals.
                        ' For example, Month1 = 18 gives "OverDue Upto 1.50 Year(18 Month)".
                        If Month1 >= 12 Then
                            CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtMonth1"), TextObject).Text = "OverDue Upto " & FormatNumber((Month1 / 12), 2) & " Year(" & Month1 & " Month)"
                        Else
                            CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtMonth1"), TextObject).Text = "OverDue Upto " & Month1 & " Month"
                        End If

                        ' Each middle-band label starts at the previous threshold, matching the
                        ' exclusive lower bound used in the query.
                        If Month2 >= 12 Then
                            CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtMonth2"), TextObject).Text = "OverDue Upto " & Month1 & "  Month To " & FormatNumber((Month2 / 12), 2) & " Year(" & Month2 & " Month)"
                        Else
                            CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtMonth2"), TextObject).Text = "OverDue Upto " & Month1 & " Month To " & Month2 & " Month"
                        End If

                        If Month3 >= 12 Then
                            CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtMonth3"), TextObject).Text = "OverDue Upto " & Month2 & " Month To " & FormatNumber((Month3 / 12), 2) & " Year(" & Month3 & " Month)"
                        Else
                            CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtMonth3"), TextObject).Text = "OverDue Upto " & Month2 & " Month To " & Month3 & " Month"
                        End If

                        ' The last label describes the open-ended band past Month3, which the
                        ' query places in OverDueUpTo12.
                        If Month3 >= 12 Then
                            CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtMonth4"), TextObject).Text = "OverDue More Then " & FormatNumber((Month3 / 12), 2) & " Year(" & Month3 & " Month)"
                        Else
                            CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtMonth4"), TextObject).Text = "OverDue More Then " & Month3 & "Month"
                        End If

                    End With

                Catch ex As Exception

                End Try

            Else
                getOverDueLoanStatement = Nothing
                Exit Function
            End If

            ' The report is returned even if setting labels or sections failed inside the inner
            ' Try.
            blnData = True
            getOverDueLoanStatement = mReport.m_Report

        Catch ex As Exception

            ' Any failure in building, running or loading is wrapped and rethrown to the caller,
            ' after the Finally block has run.
            Throw LANVOVEXError(ex, "getInterestRegister", g_modName, True)

        Finally

            ' The table is dropped on every exit path, including the early returns above, so
            ' repeated runs do not leave tables behind. On SQL Server this also releases the
            ' temporary table before the session ends.
            If mTempTable.Trim <> "" Then
                DropTableExist(mTempTable, True)
            End If
            mReport = Nothing


        End Try

    End Function

#End Region

End Class
