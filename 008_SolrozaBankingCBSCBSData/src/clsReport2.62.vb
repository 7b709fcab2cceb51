' Produces three Crystal Reports documents for the bank system: branch loan balances at each
' month-end of a quarter, a branch summary of deposit statuses over a date range, and a register
' of NPA accounts. Each function loads a report template by numeric id through
' clsCallReport.GetReport, builds SQL from its arguments with the Me.GetIsNullForSQL and
' Me.GetDateStringForSQL helpers, and runs it with OpenDataTable. It then binds the resulting
' DataTable to the report's first table and fills the page-header text objects. The ByRef flag
' tells the caller whether a report came back: it is False with Nothing when the template does not
' load or the query returns no rows, and True with the report otherwise. Any other exception is
' wrapped by LANVOVEXError and rethrown.
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Text

Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Returns per-branch totals of the accounts in the AcType range StAcType..EndAcType with the
    ''' given BaseType, giving one row per branch for each month-end of the chosen quarter.
    ''' </summary>
    Public Function GetLoanProgressReport(ByRef blndata As Boolean, ByVal StAcType As Long, ByVal EndAcType As Long, ByVal BaseType As Long, ByVal Quarter As Long, ByVal WorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal RepTitle As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Try
            Dim dtbRep As New DataTable
            Dim objCallRep As New clsCallReport
            Dim strSQL As String
            Dim dtFirstmonth As DateTime
            Dim dtSecmonth As DateTime
            Dim dtThrmonth As DateTime
            Dim lintCount As Long
            Dim mdtWorkingDate As DateTime
            mdtWorkingDate = WorkingDate
            lintCount = 0
            ' Quarters follow an April-to-March year, so the year of the month-end dates depends
            ' on where WorkingDate falls. For example, WorkingDate 15 Feb 2024 with Quarter 2
            ' gives 31 Jul, 31 Aug and 30 Sep 2023. If Quarter is outside 1–4, no date is set and
            ' all three keep DateTime's default value.
            If mdtWorkingDate.Month < 4 Then
                If Quarter = 1 Then
                    dtFirstmonth = DateSerial(mdtWorkingDate.Year - 1, 4, 30)
                    dtSecmonth = DateSerial(mdtWorkingDate.Year - 1, 5, 31)
                    dtThrmonth = DateSerial(mdtWorkingDate.Year - 1, 6, 30)
                ElseIf Quarter = 2 Then
                    dtFirstmonth = DateSerial(mdtWorkingDate.Year - 1, 7, 31)
                    dtSecmonth = DateSerial(mdtWorkingDate.Year - 1, 8, 31)
                    dtThrmonth = DateSerial(mdtWorkingDate.Year - 1, 9, 30)
                ElseIf Quarter = 3 Then
                    dtFirstmonth = DateSerial(mdtWorkingDate.Year - 1, 10, 31)
                    dtSecmonth = DateSerial(mdtWorkingDate.Year - 1, 11, 30)
                    dtThrmonth = DateSerial(mdtWorkingDate.Year - 1, 12, 31)
                ElseIf Quarter = 4 Then
                    dtFirstmonth = DateSerial(mdtWorkingDate.Year, 1, 31)
                    ' February's last day comes from DaysInMonth, so a leap year gives the 29th:
                    ' WorkingDate 10 Mar 2024 with Quarter 4 yields 29 Feb 2024.
                    dtSecmonth = DateSerial(mdtWorkingDate.Year, 2, DateTime.DaysInMonth(mdtWorkingDate.Year, 2))
                    dtThrmonth = DateSerial(mdtWorkingDate.Year, 3, 31)
                End If
            Else
                If Quarter = 1 Then
                    dtFirstmonth = DateSerial(mdtWorkingDate.Year, 4, 30)
                    dtSecmonth = DateSerial(mdtWorkingDate.Year, 5, 31)
                    dtThrmonth = DateSerial(mdtWorkingDate.Year, 6, 30)
                ElseIf Quarter = 2 Then
                    dtFirstmonth = DateSerial(mdtWorkingDate.Year, 7, 31)
                    dtSecmonth = DateSerial(mdtWorkingDate.Year, 8, 31)
                    dtThrmonth = DateSerial(mdtWorkingDate.Year, 9, 30)
                ElseIf Quarter = 3 Then
                    dtFirstmonth = DateSerial(mdtWorkingDate.Year, 10, 31)
                    dtSecmonth = DateSerial(mdtWorkingDate.Year, 11, 30)
                    dtThrmonth = DateSerial(mdtWorkingDate.Year, 12, 31)
                ElseIf Quarter = 4 Then
                    dtFirstmonth = DateSerial(mdtWorkingDate.Year + 1, 1, 31)
                    ' Quarter 4 of a year that started in April ends in the next calendar year:
                    ' WorkingDate 10 May 2023 gives 31 Jan, 29 Feb and 31 Mar 2024.
                    dtSecmonth = DateSerial(mdtWorkingDate.Year + 1, 2, DateTime.DaysInMonth(mdtWorkingDate.Year + 1, 2))
                    dtThrmonth = DateSerial(mdtWorkingDate.Year + 1, 3, 31)
                End If
            End If
            ' If the template does not load, no query runs and dtbRep stays empty, so the row
            ' check below returns Nothing with blndata False.
            If objCallRep.GetReport(13351, Enums.EnumClass.RptFileTypeEnum.CR, True) Then
                If Me.DBType = Enums.EnumClass.DataBaseTypeEnum.SqlServer Then
                    ' Each of the three UNION ALL blocks sums the Amount of every matching account
                    ' per branch, labelled by descr1 with that month's date. Amount is the latest
                    ' Balances closing balance on or before the month-end. When there is none, it
                    ' is clearbalance if the account was open by then, and 0 otherwise. That value
                    ' is multiplied by the currency's NotRate, or by 0 when NotRate is null. For
                    ' example, a closing balance of 1000 at a NotRate of 2 gives 2000.
                    strSQL = "Select q.BranchCode,q.BranchName,q.descr1,sum(Amount) as Amount from( " & _
                                " Select l.AcNo,M.Code as BranchCode,m.name as BranchName,'Frist Month - " & dtFirstmonth.ToString("dd/MM/yyyy") & "' " & " as descr1, " & _
                                " (" & Me.GetIsNullForSQL & " (( " & _
                                " SElect top 1 p.ClosingBalance from Balances p where p.TrnDate <= '" & Me.GetDateStringForSQL(dtFirstmonth, False) & "' " & _
                                "  and p.Acno =  l.Acno  order by p.TrnDate desc ), " & _
                                " case when l.OpeningDate <= '" & Me.GetDateStringForSQL(dtFirstmonth, False) & "' then n.clearbalance " & _
                                " else  0  End  )) * " & Me.GetIsNullForSQL & "(cn.NotRate,0)  as Amount  " & _
                                " from Accounts l,BranchMaster m  ,accountmaster n , Currency cn " & _
                                " where(l.BranchCode = m.Code And l.Acno = n.acNo) " & _
                                " and l.BaseType = " & BaseType & " and l.actype >= " & StAcType & " " & _
                                " and l.actype <= " & EndAcType & " and l.currencyCode = cn.Code " & _
                                "  ) q  " & _
                                " group by q.BranchCode,q.BranchName,q.descr1 " & _
                                " Union all " & _
                                " Select q.BranchCode,q.BranchName,q.descr1,sum(Amount) as Amount from( " & _
                                " Select l.AcNo,M.Code as BranchCode,m.name as BranchName,'Secound Month - " & dtSecmonth.ToString("dd/MM/yyyy") & "' " & " as descr1, " & _
                                " (" & Me.GetIsNullForSQL & "(( " & _
                                " SElect top 1 p.ClosingBalance from Balances p where p.TrnDate <= '" & Me.GetDateStringForSQL(dtSecmonth, False) & "' " & _
                                " and p.Acno =  l.Acno  order by p.TrnDate desc ), " & _
                                " case when l.OpeningDate <= '" & Me.GetDateStringForSQL(dtSecmonth, False) & "' then n.clearbalance " & _
                                " else  0   End  )) * " & Me.GetIsNullForSQL & "(cn.NotRate,0)  as Amount " & _
                                " from Accounts l,BranchMaster m ,accountmaster n  , Currency cn " & _
                                " where(l.BranchCode = m.Code) " & _
                                " and l.BaseType = " & BaseType & " and l.Acno = n.acNo and l.actype >= " & StAcType & " " & _
                                " and l.actype <= " & EndAcType & " and l.currencyCode = cn.Code " & _
                                " ) q " & _
                                " group by q.BranchCode,q.BranchName,q.descr1 " & _
                                " Union all " & _
                                " Select q.BranchCode,q.BranchName,q.descr1,sum(Amount) as Amount from( " & _
                                " Select l.AcNo,M.Code as BranchCode,m.name as BranchName,'Thired Month - " & dtThrmonth.ToString("dd/MM/yyyy") & "' " & " as descr1, " & _
                                " (" & Me.GetIsNullForSQL & "(( " & _
                                " SElect top 1 p.ClosingBalance from Balances p where p.TrnDate <= '" & Me.GetDateStringForSQL(dtThrmonth, False) & "' " & _
                                " and p.Acno =  l.Acno  order by p.TrnDate desc ), " & _
                                " case when l.OpeningDate <= '" & Me.GetDateStringForSQL(dtThrmonth, False) & "' then n.clearbalance " & _
                                " else  0   End  )) * " & Me.GetIsNullForSQL & "(cn.NotRate,0)  as Amount " & _
                                " from Accounts l,BranchMaster m ,accountmaster n , Currency cn " & _
                                " where(l.BranchCode = m.Code) " & _
                                " and l.BaseType = " & BaseType & " and l.Acno = n.acNo and l.actype >= " & StAcType & " " & _
                                " and l.actype <= " & EndAcType & " and l.currencyCode = cn.Code " & _
                                " ) q group by q.BranchCode,q.BranchName,q.descr1 "
                Else
                    ' For databases other than SQL Server, three CTEs hold the Balances rows up to
                    ' each month-end date. Each month's block below reads its closing balance from
                    ' the matching CTE with a Rownum = 1 filter instead of TOP 1. The outer
                    ' grouping and the fallback to clearbalance are the same as in the SQL Server
                    ' query.
                    strSQL = " WITH TEST AS (Select p.ClosingBalance,p.AcNo  From Balances p where p.TrnDate <= '" & GetDateStringForSQL(dtFirstmonth, False) & "' " & _
                             " order by p.TrnDate desc ),TEST1 AS (Select p.ClosingBalance , p.AcNo From Balances p where p.TrnDate <= '" & GetDateStringForSQL(dtSecmonth, False) & "'  " & _
                                 " order by p.TrnDate desc ),TEST2 AS (Select p.ClosingBalance , p.AcNo From Balances p where p.TrnDate <=  '" & GetDateStringForSQL(dtThrmonth, False) & "'  " & _
                             " order by p.TrnDate desc )  "

                    strSQL = strSQL + "  Select q.BranchCode,q.BranchName,q.descr1,sum(Amount) as Amount from( " & _
                                " Select l.AcNo,M.Code as BranchCode,m.name as BranchName,'Frist Month - " & dtFirstmonth.ToString("dd/MM/yyyy") & "' " & " as descr1, " & _
                                " (" & GetIsNullForSQL() & " (( " & _
                                " Select TEST.ClosingBalance From TEST where TEST.Acno = l.acno and Rownum =1 ), " & _
                                " case when l.OpeningDate <= '" & Me.GetDateStringForSQL(dtFirstmonth, False) & "' then n.clearbalance " & _
                                " else  0  End  )) * " & Me.GetIsNullForSQL & "(cn.NotRate,0)  as Amount  " & _
                                " from Accounts l,BranchMaster m  ,accountmaster n , Currency cn " & _
                                " where(l.BranchCode = m.Code And l.Acno = n.acNo) " & _
                                " and l.BaseType = " & BaseType & " and l.actype >= " & StAcType & " " & _
                                " and l.actype <= " & EndAcType & " and l.currencyCode = cn.Code " & _
                                "  ) q  " & _
                                " group by q.BranchCode,q.BranchName,q.descr1 " & _
                                " Union all " & _
                                " Select q.BranchCode,q.BranchName,q.descr1,sum(Amount) as Amount from( " & _
                                " Select l.AcNo,M.Code as BranchCode,m.name as BranchName,'Secound Month - " & dtSecmonth.ToString("dd/MM/yyyy") & "' " & " as descr1, " & _
                                " (" & Me.GetIsNullForSQL & "(( " & _
                                " Select TEST1.ClosingBalance From TEST1 where TEST1.Acno = l.acno and Rownum =1 ), " & _
                                " case when l.OpeningDate <= '" & Me.GetDateStringForSQL(dtSecmonth, False) & "' then n.clearbalance " & _
                                " else  0   End  )) * " & Me.GetIsNullForSQL & "(cn.NotRate,0)  as Amount " & _
                                " from Accounts l,BranchMaster m ,accountmaster n  , Currency cn " & _
                                " where(l.BranchCode = m.Code) " & _
                                " and l.BaseType = " & BaseType & " and l.Acno = n.acNo and l.actype >= " & StAcType & " " & _
                                " and l.actype <= " & EndAcType & " and l.currencyCode = cn.Code " & _
                                " ) q " & _
                                " group by q.BranchCode,q.BranchName,q.descr1 " & _
                                " Union all " & _
                                " Select q.BranchCode,q.BranchName,q.descr1,sum(Amount) as Amount from( " & _
                                " Select l.AcNo,M.Code as BranchCode,m.name as BranchName,'Thired Month - " & dtThrmonth.ToString("dd/MM/yyyy") & "' " & " as descr1, " & _
                                " (" & Me.GetIsNullForSQL & "(( " & _
                                " Select TEST2.ClosingBalance From TEST2 where TEST2.Acno = l.acno and Rownum =1 ), " & _
                                " case when l.OpeningDate <= '" & Me.GetDateStringForSQL(dtThrmonth, False) & "' then n.clearbalance " & _
                                " else  0   End  )) * " & Me.GetIsNullForSQL & "(cn.NotRate,0)  as Amount " & _
                                " from Accounts l,BranchMaster m ,accountmaster n , Currency cn " & _
                                " where(l.BranchCode = m.Code) " & _
                                " and l.BaseType = " & BaseType & " and l.Acno = n.acNo and l.actype >= " & StAcType & " " & _
                                " and l.actype <= " & EndAcType & " and l.currencyCode = cn.Code " & _
                                " ) q group by q.BranchCode,q.BranchName,q.descr1 "
                End If
                ' This runs only when the template loaded. The query text is then written to the
                ' log under the method's name.
                dtbRep = OpenDataTable(strSQL, "", True)
                AddToLog("GetLoanProgressReport", strSQL)
            End If

            ' A query with no rows and a template that did not load both end here, so the caller
            ' can tell "no data" apart from an exception.
            If dtbRep.Rows.Count = 0 Then
                blndata = False
                Return Nothing
            End If
            ' The header objects must exist in the PageHeaderArea1 layout; a missing txtBnkName or
            ' txtUseID throws and is rethrown through the outer Catch.
            CType(objCallRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), TextObject).Text = gStrRepHeader
            CType(objCallRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), TextObject).Text = userid & " / " & terminalid
            ' RepTitle is set inside its own Try, so a template without that object still renders,
            ' just without the optional title.
            Try
                CType(objCallRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), TextObject).Text = RepTitle
            Catch exp1 As Exception

            End Try
            ' The DataTable is bound only after the header texts are set. blndata becomes True
            ' only once binding succeeds.
            objCallRep.m_Report.Database.Tables(0).SetDataSource(dtbRep)
            blndata = True
            Return objCallRep.m_Report
        Catch exp As Exception
            ' Every failure, including a bad header object, surfaces to the caller as the wrapped
            ' exception, and blndata is not changed.
            Throw LANVOVEXError(exp, "GetLoanProgressReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' For deposits whose Depositdate falls within pFromDate..pToDate, returns per-branch counts
    ''' and amounts grouped by status; mworkingdate is not read.
    ''' </summary>
    Public Function GetBrWiseTDSummaryReport(ByRef blnData As Boolean, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal userid As String, ByVal terminalid As Integer, ByVal mworkingdate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dtbRep As New DataTable
        Dim objCallRep As New clsCallReport
        Dim strSQL As String

        Try
            ' When the template fails to load, the Else branch returns Nothing with blnData False
            ' and no query runs.
            If objCallRep.GetReport(13369, Enums.EnumClass.RptFileTypeEnum.CR, True) Then
                ' Each amount column sums depositamount + interestamount − Interestpaid, so 10000
                ' + 500 − 200 counts as 10300, and each matching "No" column adds 1 per row.
                ' Status 9 rows are split by closingdate before or on maturitydate. Status 3 rows
                ' count only if renewaldate is also within the range, and status 1 rows count
                ' unconditionally. Branches with no deposits dated in the range produce no row.
                strSQL = "Select Branchcode, b.Name," & _
                    " sum(case when closingdate < maturitydate  and status = 9 then depositamount+interestamount-Interestpaid else 0 end) as BeforeMature, " & _
                    " sum(case when closingdate < maturitydate  and status = 9 then 1 else 0 end) as NoOfBeforeMature , " & _
                    " sum(case when closingdate = maturitydate  and status = 9 then depositamount+interestamount-Interestpaid else 0 end) as OnDueDate, " & _
                    " sum(case when closingdate = maturitydate  and status = 9 then 1 else 0 end) as NoofOnDueDate , " & _
                    " sum(case when renewaldate between '" & GetDateStringForSQL(pFromDate, False) & "' " & _
                    " and '" & GetDateStringForSQL(pToDate, False) & "' And status = 3 then depositamount+interestamount-Interestpaid else 0 end) " & _
                    " as Renewal, " & _
                    " sum(case when renewaldate between '" & GetDateStringForSQL(pFromDate, False) & "' " & _
                    " and '" & GetDateStringForSQL(pToDate, False) & "' And status = 3 then 1 else 0 end) as noofRenewal ," & _
                    " sum(case when status = 1 then depositamount+interestamount-Interestpaid else 0 end ) as Fresh, " & _
                    " sum(case when status = 1 then 1 else 0 end) as nooffresh  " & _
                    " From Depositmaster  a, Branchmaster b " & _
                    " where a.BranchCode = b.Code and Depositdate between '" & GetDateStringForSQL(pFromDate, False) & "' " & _
                    " and '" & GetDateStringForSQL(pToDate, False) & "' " & _
                    " group by a.Branchcode, b.Name"
                dtbRep = OpenDataTable(strSQL, "", True)
                ' Returning before binding leaves the loaded template unused when no branch has
                ' qualifying deposits.
                If dtbRep.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If
                objCallRep.m_Report.Database.Tables(0).SetDataSource(dtbRep)
                ' Header errors are swallowed here, so a template lacking one of these objects
                ' still returns with data, and blnData is True.
                Try
                    CType(objCallRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    ' The title repeats both range dates in dd/MM/yyyy, matching the BETWEEN
                    ' bounds used in the query, which are inclusive.
                    CType(objCallRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Branch Wise Deposit Status Report From : " & CType(pFromDate, Date).ToString("dd/MM/yyyy") & " To " & CType(pToDate, Date).ToString("dd/MM/yyyy")
                    CType(objCallRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = userid & " / " & terminalid
                Catch ex As Exception
                End Try
            Else
                blnData = False
                Return Nothing
            End If
            blnData = True
            Return objCallRep.m_Report
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetBrWiseTDSummaryReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists NPA-status accounts whose account number lies between StAcNo and EndAcNo inclusive,
    ''' with their NPA classification and activity code, ordered by account number; WorkingDate
    ''' appears only in the title.
    ''' </summary>
    Public Function GetSuitfileRegister(ByRef blnData As Boolean, ByVal StAcNo As Double, ByVal EndAcNo As Double, ByVal BranchID As Double, ByVal userid As String, ByVal terminalid As Integer, ByVal WorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSQL As New StringBuilder
        Dim dtbRep As New DataTable
        Dim objCallRep As New clsCallReport

        Try
            ' This template is loaded as the CRSubReport file type because it carries the
            ' SuiteFileSummary subreport filled below.
            If objCallRep.GetReport(10342, Enums.EnumClass.RptFileTypeEnum.CRSubReport, True) Then
                strSQL.Append("Select at.code, at.alphacode , at.accountname, a.acno, a.name, am.clearbalance, i.classification, ")
                ' The activity code falls back to 0 when an account has no accountcodes or
                ' activitycode match, so every NPA account still appears.
                strSQL.Append(" a.BranchCode,acc.Descr," + GetIsNullForSQL() + "(acc.code,0) activitycode,am.npacode From Accounts a, Accounttype at , inpaparameter i , Accountmaster am ")
                ' The outer joins hang off Accountmaster, so missing codes keep the row. Only
                ' activitycode rows with langid en-GB can match, which keeps Descr to one
                ' language.
                strSQL.Append(" left outer join accountcodes ac on am.acno = ac.acno left outer join activitycode acc on ac.activitycode = acc.code and acc.langid='en-GB' ")
                strSQL.Append(" where a.status = " & Enums.EnumClass.AccountStatusEnum.NPA & " And a.actype = at.code ")
                ' Accountmaster links each account to its npacode, and the inner join to
                ' inpaparameter on that code drops accounts whose npacode has no parameter row.
                strSQL.Append(" And am.acno = a.acno And am.npacode = i.code and a.acno between " & StAcNo & " and " & EndAcNo)
                strSQL.Append(" order by a.acno")
                dtbRep = OpenDataTable(strSQL.ToString, "", True)
                ' An empty result means no NPA account in the range, reported as blnData False
                ' rather than as an exception.
                If dtbRep.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If
                objCallRep.m_Report.Database.Tables(0).SetDataSource(dtbRep)
                Try
                    CType(objCallRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    ' The numeric bounds are written into the title as given, followed by
                    ' WorkingDate in dd/MM/yyyy.
                    CType(objCallRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Suit File Register From A/c No " & StAcNo & " To " & EndAcNo & " As On " & CType(WorkingDate, Date).ToString("dd/MM/yyyy")
                    CType(objCallRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = userid & " / " & terminalid
                    ' The subreport is bound to the same DataTable as the main report. Because
                    ' this sits inside the swallowing Try, a missing subreport or header object
                    ' leaves the report partly filled but still returned with blnData True.
                    objCallRep.m_Report.Subreports.Item("SuiteFileSummary").Database.Tables(0).SetDataSource(dtbRep)
                Catch ex As Exception
                End Try
            Else
                blnData = False
                Return Nothing
            End If
            blnData = True
            Return objCallRep.m_Report
        Catch exp As Exception
            ' Template, query and binding failures outside the inner Try are all wrapped with this
            ' method's name and rethrown.
            Throw LANVOVEXError(exp, "GetSuitfileRegister", g_modName, True)
        End Try

    End Function
End Class
