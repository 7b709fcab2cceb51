' Builds Crystal Reports documents for loan collection follow-up: appointment lists for callers,
' field officers and collectors, a count and balance summary of accounts grouped by their latest
' action code, and a per-loan information listing. Each method assembles SQL text, loads rows
' through OpenDataTable and binds them to the report held by a clsCallReport instance, then fills
' named header and footer text objects. The ByRef flag reports whether rows were found, and an
' empty result returns Nothing. Outer failures are rethrown through LANVOVEXError, while failures
' setting text objects are swallowed so a layout without one of them is still returned.
Imports System.Data.OracleClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class clsReport3
    Inherits clsCommon

    ''' <summary>
    ''' Builds the appointment report for one caller. The main table gets that caller's status-2
    ''' assignments joined to account name and customer phones, and the CallerWorkDet.rpt subreport
    ''' gets the caller's work history. When GetReport returns False no Return runs, so the function
    ''' yields Nothing by default and blndata is left as passed in.
    ''' </summary>
    Public Function GetCallerAppointment(ByRef blndata As Boolean, ByVal WorkingDate As Date, _
                                             ByVal StDate As Date, ByVal Enddate As Date, ByVal mCaller As Long, _
                                             ByVal mbranchcode As Integer, ByVal userid As String, _
                                             ByVal terminalid As Integer) As ReportDocument

        Dim dtAdt As New DataTable
        Dim cr As New clsCallReport
        Dim dt As New DataTable
        Dim mSQLString As String

        Try
            ' Both queries run only after report 13538 has loaded, because the rows are bound
            ' straight into cr.m_Report.
            If cr.GetReport(13538, RptFileTypeEnum.CrystalReport, True) = True Then
                ' WorkingDate goes into the SQL as a quoted literal column, so every row carries
                ' the same date for the report to print. mCaller is appended as a number to filter
                ' on assignto.
                mSQLString = "select ac.*,a.name,cellphone,ResPhone1,ResPhone2,OffPhone1,Offphone2," & _
                             "'" & GetDateStringForSQL(WorkingDate, False) & "' as WorkingDate " & _
                             "from AssignmentListCaller ac,Accounts a,customer c where a.acno =ac.acno " & _
                             "and a.customernumber = c.code  and ac.status = 2 " & _
                             " and assignto = " & mCaller

                dtAdt = OpenDataTable(mSQLString, "", True)
                AddToLog("GetCallerAppointment", mSQLString)

                ' An empty assignment list stops before any binding or subreport query. Callers
                ' must test blndata rather than expect an empty report.
                If dtAdt.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                End If

                ' The assignments feed the first table of the main report, and the work detail
                ' below feeds the subreport's first table.
                cr.m_Report.Database.Tables(0).SetDataSource(dtAdt)

                ' Work detail covers every row for the same caller (opr = mCaller) except status
                ' 9, newest calltime first. StDate and Enddate do not limit it.
                mSQLString = "select Acno,CallDate,PhoneNo,CallTo,Calltime,Promise1,date1,Promiseamt1," & _
                             "Promise2,date2,promiseamt2,promise3,date3,promiseamt3,nextcontactdate,remarks,status," & _
                             "opr,callid,batchid,ispromise,notcontacted from CallerWorkDetail " & _
                             "where status <> 9 and opr = " & mCaller & " order by calltime desc "

                dt = OpenDataTable(mSQLString, "", True)
                ' The subreport is looked up by its file name. If no subreport of that name
                ' exists, the exception reaches the outer Catch and the whole call fails.
                cr.m_Report.Subreports("CallerWorkDet.rpt").Database.Tables(0).SetDataSource(dt)

                ' The area, section and object names must match the report layout. Any failed
                ' lookup or cast here is ignored, leaving that object's design-time text.
                Try
                    ' The footer stamp uses the machine clock in 12-hour form with a short month
                    ' name, not WorkingDate.
                    DirectCast(cr.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = Now.ToString("dd/MMM/yyyy hh:mm tt")
                    DirectCast(cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = userid & "/" & terminalid
                    DirectCast(cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text15"), TextObject).Text = gStrRepHeader
                    ' The title combines the caller number and WorkingDate in dd/MM/yyyy form. For
                    ' caller 17 it reads "Collection List Appointment To Caller 17 as on date "
                    ' followed by the date.
                    DirectCast(cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text16"), TextObject).Text = "Collection List Appointment To Caller " & mCaller & " as on date " & WorkingDate.ToString("dd/MM/yyyy")

                Catch ex As Exception

                End Try

                blndata = True
                Return cr.m_Report
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCallerAppointment", g_modName, True)
        End Try

    End Function
    ''' <summary>
    ''' Lists status-2 appointments for one class of staff, filtered by due date and sorted as
    ''' requested. The heading text is built in step with the SQL, so each choice adds its own
    ''' phrase to the title.
    ''' </summary>
    Public Function GetAppointmentList(ByRef blndata As Boolean, ByVal WorkingDate As Date, _
                                             ByVal pCallerType As Short, ByVal pTypeOfCall As Short, _
                                             ByVal pReportOrder As Short, ByVal StDate As Date, _
                                             ByVal Enddate As Date, ByVal mbranchcode As Integer, _
                                             ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        Dim dtAdt As New DataTable
        Dim cr As New clsCallReport
        Dim dt As New DataTable
        Dim mSQLString As String
        Dim mAddSQL As String
        Dim mHeadingStr As String
        Try
            ' pCallerType picks the assignment table and the users.loancollecttype it must match.
            ' 0 gives AssignmentListCaller with type 1, 1 gives AssignmentListFieldOfficer with
            ' type 2, and 2 gives AssignmentListCollector with type 3. Each branch returns the
            ' same columns, so one report layout serves all three.
            If pCallerType = 0 Then
                mSQLString = "select ac.*,a.name,cellphone,ResPhone1,ResPhone2,OffPhone1,Offphone2," & _
                            "'" & GetDateStringForSQL(WorkingDate, False) & "' as WorkingDate,u.code,u.alphacode," & _
                            "u.Name as UserName,u.loancollecttype from AssignmentListCaller ac,Accounts a,customer c,users u where a.acno =ac.acno " & _
                            "and a.customernumber = c.code  and ac.assignto = u.code and ac.status = 2 " & _
                            " and u.Loancollecttype = 1 "

                mHeadingStr = "Appointment List For Caller "
            ElseIf pCallerType = 1 Then
                mSQLString = "select ac.*,a.name,cellphone,ResPhone1,ResPhone2,OffPhone1,Offphone2," & _
                            "'" & GetDateStringForSQL(WorkingDate, False) & "' as WorkingDate,u.code,u.alphacode," & _
                            "u.Name as UserName,u.loancollecttype from AssignmentListFieldOfficer ac,Accounts a,customer c,users u where a.acno =ac.acno " & _
                            "and a.customernumber = c.code  and ac.assignto = u.code and ac.status = 2 " & _
                            " and u.Loancollecttype = 2  "

                mHeadingStr = "Appointment List For Field Officer "
            ElseIf pCallerType = 2 Then
                mSQLString = "select ac.*,a.name,cellphone,ResPhone1,ResPhone2,OffPhone1,Offphone2," & _
                            "'" & GetDateStringForSQL(WorkingDate, False) & "' as WorkingDate,u.code,u.alphacode," & _
                            "u.Name as UserName,u.loancollecttype from AssignmentListCollector ac,Accounts a,customer c," & _
                            "users u where a.acno =ac.acno " & _
                            "and a.customernumber = c.code  and ac.assignto = u.code and ac.status = 2  " & _
                            "  and u.Loancollecttype = 3 "

                mHeadingStr = "Appointment List For Collector "

            End If

            ' The due-date filter and ordering are added only once report 13541 loads. Otherwise
            ' the method returns Nothing without setting blndata.
            If cr.GetReport(13541, RptFileTypeEnum.CrystalReport, True) = True Then
                ' Today's_Call keeps rows due exactly on WorkingDate, and Old_Call keeps rows due
                ' strictly before it. Both_Call leaves mAddSQL unassigned, and a Nothing string
                ' concatenates as empty in VB, so no date filter is added.
                If pTypeOfCall = TypeOfAppCall.Today_s_Call Then
                    mAddSQL = " and ac.NextDueDate='" & GetDateStringForSQL(WorkingDate, False) & "'"
                    mHeadingStr = mHeadingStr & " For Today's Due "
                ElseIf pTypeOfCall = TypeOfAppCall.Old_Call Then
                    mAddSQL = " and ac.NextDueDate < '" & GetDateStringForSQL(WorkingDate, False) & "'"
                    mHeadingStr = mHeadingStr & " For Old Due "
                ElseIf pTypeOfCall = TypeOfAppCall.Both_Call Then
                End If
                ' The date filter must be appended before the ORDER BY added below, since it
                ' extends the WHERE clause.
                mSQLString = mSQLString & " " & mAddSQL
                ' Each order choice prefixes its own phrase to the heading. For example,
                ' collector, Old_Call and order 3 give "Staff Wise Aging Wise Appointment List For
                ' Collector  For Old Due ". Any value outside 0 to 5 adds no ORDER BY and no
                ' prefix.
                Select Case pReportOrder
                    Case 0
                        mSQLString = mSQLString & " Order by ac.jobpriority,u.alphacode"
                        mHeadingStr = "Priority Wise Staff wise  " & mHeadingStr
                    Case 1
                        mSQLString = mSQLString & " Order by u.Alphacode,ac.jobpriority"
                        mHeadingStr = "Staff wise Priority Wise " & mHeadingStr
                    Case 2
                        mSQLString = mSQLString & " Order by ac.NextDueDate,u.alphacode"
                        mHeadingStr = "Aging Wise Staff Wise " & mHeadingStr
                    Case 3
                        mSQLString = mSQLString & " Order by u.alphacode,ac.NextDueDate"
                        mHeadingStr = "Staff Wise Aging Wise " & mHeadingStr
                    Case 4
                        mSQLString = mSQLString & " Order by ac.overdueamount,u.alphacode"
                        mHeadingStr = "Amount Wise Staff Wise " & mHeadingStr
                    Case 5
                        mSQLString = mSQLString & " Order by u.alphacode,ac.overdueamount"
                        mHeadingStr = "Staff Wise Amount Wise " & mHeadingStr
                End Select
            Else
                Return Nothing
            End If

            dtAdt = OpenDataTable(mSQLString, "", True)
            AddToLog("GetCallerAppointment", mSQLString)

            ' As in the single-caller report, no rows means blndata False and Nothing.
            If dtAdt.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            cr.m_Report.Database.Tables(0).SetDataSource(dtAdt)

            Try
                DirectCast(cr.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = Now.ToString("dd/MMM/yyyy hh:mm tt")
                DirectCast(cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = userid & "/" & terminalid
                DirectCast(cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text15"), TextObject).Text = gStrRepHeader
                ' The title is the heading built above plus WorkingDate, so it always describes
                ' the filter and order actually applied.
                DirectCast(cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text16"), TextObject).Text = mHeadingStr & " as on date " & WorkingDate.ToString("dd/MM/yyyy")

            Catch ex As Exception

            End Try

            blndata = True
            Return cr.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCallerAppointment", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Counts live accounts with npacode above 1 and sums their clearbalance, grouped by each
    ''' account's latest action code from trndirectchargesentry. The source of that latest code is
    ''' built differently per DBType before the shared summary query runs.
    ''' </summary>
    Public Function ActionTakenWiseRep(ByRef blnData As Boolean, ByVal baseType As Short, ByVal pFromActionCode As Short, _
                                       ByVal pToActionCode As Short, ByVal fromDate As Object, ByVal toDate As Object, _
                                       ByVal mBranchCode As Integer, ByVal pWorkingDate As Object, _
                                       ByVal pUserID As String, ByVal pTerminalId As Integer) As ReportDocument
        Dim sql As New StringBuilder
        Dim cr As New clsCallReport
        Dim dt As New DataTable
        Dim tmpDirectChg As String = ""
        Try
            If cr.GetReport(13626, RptFileTypeEnum.CrystalReport, True) = True Then
                Select Case DBType
                    Case DataBaseTypeEnum.SQLSERVER
                        ' The temp table name takes time digits and a random 0 to 999 suffix so
                        ' that concurrent calls get distinct names. The # prefix makes it a SQL
                        ' Server local temporary table.
                        tmpDirectChg = "#tmpDirectChgEntry" & Now.ToString("hhmmssff") & Int(Rnd() * 1000)
                        ' Only accounts with an entry inside fromDate..toDate are picked. Their
                        ' action code, however, comes from the latest entry of all dates, because
                        ' the TOP 1 subquery has no date limit.
                        sql.Append("select distinct acno,(select top 1 actioncode from trndirectchargesentry where acno=a.acno order by trndate desc) actioncode into " & tmpDirectChg & " from trndirectchargesentry a where trndate between '" & GetDateStringForSQL(CDate(fromDate), False) & "' and '" & GetDateStringForSQL(CDate(toDate), False) & "'")
                        ' The temp table must exist before the summary query below joins to it by
                        ' name.
                        ExecuteQuery(sql.ToString, False, 180)
                    Case DataBaseTypeEnum.Oracle
                        ' On Oracle the join source is an inline view of each account's
                        ' latest action code by trndate, with no date range.
                        tmpDirectChg = "(select acno,actioncode from (select acno,actioncode,row_number() over (partition by acno order by trndate desc) rn from trndirectchargesentry) where rn = 1)"
                End Select
                ' The builder is emptied so the summary query starts fresh and does not carry the
                ' temp-table statement.
                sql.Length = 0
                sql.Append(" select count(am.acno) actionaccount,sum(am.clearbalance) clearbalance,dce.actioncode,ac.descr actiondescr  ")
                sql.Append(" from accounts a inner join accountmaster am on a.acno = am.acno and a.status <> 9 and am.npacode > 1 ")
                ' A baseType of 4 or 5 narrows the accounts. Any other value leaves every base
                ' type in.
                Select Case baseType
                    Case 4
                        sql.Append(" and a.basetype=4 ")
                    Case 5
                        sql.Append(" and a.basetype=5 ")
                End Select
                ' The head office branch code sees all branches, while any other branch sees only
                ' its own accounts.
                If mBranchCode <> HOBRANCHCODE Then
                    sql.Append(" and a.branchcode=" & mBranchCode)
                End If
                ' The action-code range sits in the LEFT JOIN's ON clause, not a WHERE, so
                ' accounts outside the range are still counted in a group with a null actioncode.
                ' With range 3..5, an account whose latest code is 7 lands in that null group.
                sql.Append(" left outer join " & tmpDirectChg & " dce on am.acno = dce.acno ")
                sql.Append(" and dce.actioncode between " & pFromActionCode & " and " & pToActionCode)
                sql.Append(" left outer join actioncode ac on dce.actioncode = ac.code ")
                ' Grouping by code and description gives one row per action code. Where the null
                ' group sorts follows the database's own null ordering.
                sql.Append(" group by dce.actioncode,ac.descr ")
                sql.Append(" order by dce.actioncode ")

                ' A grouped query returns no rows only when no account passes the account filters,
                ' which is the empty case tested next.
                dt = OpenDataTable(sql.ToString, "", True)

                If dt.Rows.Count <= 0 Then
                    blnData = False
                    Return Nothing
                End If
                cr.m_Report.Database.Tables(0).SetDataSource(dt)

                Try
                    ' These objects are found through the report-wide ReportObjects collection
                    ' rather than a specific area and section.
                    DirectCast(cr.m_Report.ReportDefinition.ReportObjects("txtBankName"),
                        TextObject).Text = Me.gStrRepHeader
                    DirectCast(cr.m_Report.ReportDefinition.ReportObjects("txtRepTitle"),
                        TextObject).Text = "ACTION TAKEN WISE REPORT AS ON " & CDate(pWorkingDate).ToString("dd/MM/yyyy")
                    DirectCast(cr.m_Report.ReportDefinition.ReportObjects("txtUserId"),
                        TextObject).Text = "UserId/TerminalId : " & pUserID & "/" & pTerminalId
                    ' The date shown is the working date, but the time is the current clock time
                    ' from TimeOfDay.
                    DirectCast(cr.m_Report.ReportDefinition.ReportObjects("txtSysdate"),
                        TextObject).Text = "Date : " & CDate(pWorkingDate).ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                Catch ex As Exception
                End Try
                blnData = True
                Return cr.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ActionTakenWiseRep", g_modName, True)
        Finally
            ' Runs on every exit, including the early Nothing return and after dt has been bound
            ' to the report.
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            cr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Produces one row per loan of base types 4 and 5 with approval, disbursement, outstanding and
    ''' overdue figures. The SQL uses SQL Server syntax (isnull, DATEDIFF, TOP) whatever the DBType.
    ''' With pReport the rows are bound to report 13629; otherwise they are handed back through
    ''' objData.
    ''' </summary>
    Public Function GBLoanInformation(ByRef blnData As Boolean, ByVal pStAcNo As Double, ByVal pEndAcno As Double, _
                                      ByVal pbaseType As String, ByVal pWorkingDate As Object, _
                                      ByVal pUserID As String, ByVal pTerminalId As Integer, _
                                      ByVal pReport As Boolean, ByRef objData As DataTable) As ReportDocument
        Dim cr As New clsCallReport
        Dim dt As New DataTable

        Dim sql As String
        Try
            ' Base type 5 takes figures from LoanDetails and DisbursementSchedule, and other types
            ' from LimitAccount and interestmaster. For type 5, Term is NumberOfInst times
            ' InstFrequency over 30, so 12 instalments every 30 days give 12. Other types sum
            ' interestmaster AmountRec minus Amount from the month's first day to the working
            ' date: IntNature 1 for interest, 2 plus UnrecoverCharg for penalties. The unfiltered
            ' sum is taken from the signed balance for principal. Overdue days for those types
            ' count past RenewalDate only when ClearBalance is negative, so a debit balance 10
            ' days after renewal gives 10. Reschedule, write-off and recovery columns are empty
            ' strings.
            sql = "select  distinct am.lognumber,a.acno as Loan_Number ,c.Code as Customer_Number," & _
                  "am.ApplicationNumber as Application_Number,a.Name as Name_of_Borrower,c.Sex as Gender, " & _
                  " LA.SanctionDate as Date_of_Approval,at.Code as Product_Code, " & _
                  " case a.basetype when 5 then (l.NumberOfInst * l.InstFrequency/30) else " & _
                  "DATEDIFF(MONTH, la.Effectivedate , la.renewaldate) end as Term,  " & _
                  " l.InstFrequency as Frequency_of_payments,a.CurrencyCode as Currency_Approval, " & _
                  " case a.basetype when 5 then d.DisbAmount else la.amount end " & _
                  " as Amount_Approved,ir.Rate1 as Effective_Interest_Rate, " & _
                  "    case a.basetype when 5 then d.DisbDate else la.SanctionDate end as Date_of_disbursement," & _
                  "a.CurrencyCode as Currency_Disbursement, " & _
                  " case a.basetype when 5 then d.DisbAmount else la.amount end  " & _
                  " as Amount_Disbursed, a.CurrencyCode as Currency_outstanding ," & _
                  " case a.basetype when 5 then l.Principle else la.drawingpower end as amountofLimit," & _
                  "  case a.basetype when 5 then isnull(l.RecPrinciple,0)-isnull(l.Principle,0) else " & _
                  "                    case when isnull(am.ClearBalance,0) < 0 " & _
                  " then -1 " & _
                  " else 1 end  * abs(isnull(am.ClearBalance,0))-(select isnull(sum(AmountRec),0)" & _
                  "                     -isnull(sum(Amount),0)as PendingInt from interestmaster " & _
                  "where Acno =a.acno and intapplydate between '" & _
                  GetDateStringForSQL(DateSerial(CDate(pWorkingDate).Year, CDate(pWorkingDate).Month, 1), False) & _
                  "' and '" & GetDateStringForSQL(CDate(pWorkingDate), False) & "' ) " & _
                  "                   end as Amount_outstanding_Principal, " & _
                  "case a.basetype when 5 then isnull(l.recinterest,0) - isnull(l.DueInterest,0) else" & _
                  " (select isnull(sum(AmountRec),0)-isnull(sum(Amount),0) " & _
                  "                   as PendingInt from interestmaster where Acno =a.acno and intapplydate" & _
                  " between '" & GetDateStringForSQL(DateSerial(CDate(pWorkingDate).Year, CDate(pWorkingDate).Month, 1), False) & _
                  "' and '" & GetDateStringForSQL(CDate(pWorkingDate), False) & _
                  "' and IntNature=1) " & _
                  "                   end as Amount_outstanding_interest," & _
                  " case a.basetype when 5 then (isnull(l.RecPenal,0)+isnull(l.RecCharges,0)) - " & _
                  "(isnull(l.DuePenal,0)+isnull(l.DueCharges,0)) " & _
                  "                    else " & _
                  " (select isnull(sum(AmountRec),0)-isnull(sum(Amount),0)" & _
                  " as PendingInt from interestmaster " & _
                  "                    where Acno =a.acno and intapplydate between '" & _
                  GetDateStringForSQL(DateSerial(CDate(pWorkingDate).Year, CDate(pWorkingDate).Month, 1), False) & _
                  "' and '" & GetDateStringForSQL(CDate(pWorkingDate), False) & _
                  "' and IntNature=2) + isnull(am.UnrecoverCharg,0) " & _
                  "                   end as Amount_outstanding_Penalties, " & _
                  " case a.basetype when 5 " & _
                  "then (select top 1 datediff(d,instalmentdate,'" & GetDateStringForSQL(CDate(pWorkingDate), False) & _
                  "') as DueDays from LoanRepaymentsSchedule " & _
                  "where acno =a.acno and paymentdate is null and instalmentdate < '" & _
                  GetDateStringForSQL(CDate(pWorkingDate), False) & "') " & _
                  "else case " & _
                  " when " & _
                  " datediff(d,la.RenewalDate,'" & GetDateStringForSQL(CDate(pWorkingDate), False) & _
                  "') <0 then 0 when am.ClearBalance <0 then datediff(d,la.RenewalDate,'" & _
                  GetDateStringForSQL(CDate(pWorkingDate), False) & "') else 0 " & _
                  " end " & _
                  " end as days_overdue, " & _
                  "''as DateofReschedule,'' as ProductCode_Resc,'' as Term_Resc,''as TypeOfLoan_Resc,'' " & _
                  "as FrequencyOfPayment_Resc,''as Currency_Resc, " & _
                  " '' as Amount_Rescheduled, '' as DateOFWrite_Off,'' as Currency_Write_off," & _
                  "'' as AmountOFWritten_OFf,  " & _
                  " '' as DateOfRecovery,a.CurrencyCode as Currency_Recoveries,'' as Amount_Recovered " & _
                  "  from Customer c,AccountType at,accountmaster am,Accounts a " & _
                  " left outer join IntRateMaster ir on ir.Acno=a.acno and ir.RateType=2 " & _
                  " and '" & GetDateStringForSQL(CDate(pWorkingDate), False) & _
                  "' between startingdate and endingdate " & _
                  " left outer join DisbursementSchedule d on a.Acno=d.acno " & _
                  " left outer join LoanDetails L on a.Acno=l.acno " & _
                  " Left outer join LimitAccount LA on a.Acno=LA.AcNo and la.Status<>9 " & _
                  " where(c.Code = a.CustomerNumber And a.actype = at.code And a.acno = am.acno) " & _
                  " and ( a.Status<>9 or a.ClosingDate between '" & GetDateStringForSQL(DateSerial(CDate(pWorkingDate).Year, CDate(pWorkingDate).Month, 1), False) & _
                  "' and '" & GetDateStringForSQL(CDate(pWorkingDate), False) & _
                  "' ) and a.BaseType in(4,5) "
            ' pbaseType is spliced into an IN list, so only digits, commas, whitespace and hyphens
            ' pass. Anything else raises ArgumentException, which the outer Catch wraps; an empty
            ' string matches the pattern.
            If Not System.Text.RegularExpressions.Regex.IsMatch(pbaseType, "^[0-9,\s\-]*$") Then
                Throw New ArgumentException("Invalid base type list.", "pbaseType")
            End If
            ' A value of 14 adds no extra filter, leaving the fixed basetype in(4,5).
            If pbaseType <> 14 Then
                sql = sql & " and a.basetype in(" & pbaseType & ")"
            End If
            ' The account range is inclusive at both ends. Accounts closed during the working
            ' month are included alongside open ones, as set in the base WHERE clause.
            sql = sql & " and a.acno between  " & pStAcNo & " and  " & pEndAcno & " order by a.acno"

            dt = OpenDataTable(sql, "", True)

            ' With no rows, objData is left untouched and Nothing is returned with blnData False.
            If dt.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            If pReport Then
                If cr.GetReport(13629, RptFileTypeEnum.CrystalReport, True) = True Then
                    cr.m_Report.Database.Tables(0).SetDataSource(dt)

                    ' Unlike the other reports, these text settings sit outside an inner Try, so a
                    ' missing object fails the whole call.
                    DirectCast(cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"),
                               TextObject).Text = Me.gStrRepHeader
                    DirectCast(cr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"),
                               TextObject).Text = "Loan Information Report as on " & CDate(pWorkingDate).ToString("dd/MM/yyyy")
                    blnData = True
                    Return cr.m_Report
                End If
            Else
                ' The raw table is passed out through objData and Nothing is returned with blnData
                ' True. Callers must use pReport and the flag together to tell this apart from the
                ' empty case.
                objData = dt
                blnData = True
                Return Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "LoanInformation", g_modName, True)
        Finally
            ' Only the report helper is released. dt is not disposed here, so a table handed out
            ' through objData stays usable.
            cr = Nothing

        End Try
    End Function
End Class
