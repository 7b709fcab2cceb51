' Builds two Crystal inactivity reports from account and transaction data, each binding a
' DataTable to a report template and then filling header text objects with the period, branch
' header, user/terminal and system time. The period report runs in three SQL stages through
' temporary tables: charge and interest totals per account, accounts with any other transaction,
' and a final set of old accounts absent from the second table with derived opening and closing
' balances. Oracle builds these as real tables dropped in Finally, while SQL Server uses # tables
' and closes the connection instead. The since-date report is a single filtered query.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReport1
	Inherits clsCommon

	''' <summary>
	''' Returns Nothing with blndata False when no rows qualify, and Nothing with blndata left as
	''' passed when the template cannot be loaded; otherwise returns the loaded report with blndata
	''' True.
	''' </summary>
	Public Function getInOperativeAcDuringPeriod(ByRef blndata As Boolean, _
		ByVal mStartAcNo As Double, _
		ByVal mEndAcNo As Double, _
		ByVal mStartAcType As Integer, _
		ByVal mEndAcType As Integer, _
		ByVal mStartDate As Date, _
		ByVal mEndDate As Date, _
		ByVal mCurrencyCode As String, _
		ByVal pBaseType As Short, _
		ByVal mWorkingDate As Date, _
		ByVal mBranchCode As Integer, _
		ByVal UserID As String, _
		ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
		Dim objCallReports As New clsCallReport
		Dim rsReportData As New DataTable
		Dim strTmpTable As String = "", _
		strTmpAcs As String = "", _
		strTmpFinal As String = "", _
		strQuery As String, _
		strEndDate As String = "", _
		strCondition As String = "", _
		strYearStartDate As String = ""
		' The activity window starts on 1 January of the end date's year, clamped below to
		' mStartDate: a March-to-June period in one year starts at mStartDate, while
		' November-to-February starts on 1 January of the later year.
		Dim dtmYearStartDate As Date = New Date(mEndDate.Year, 1, 1)

		Try

			If dtmYearStartDate < mStartDate Then
				dtmYearStartDate = mStartDate
			End If

			' Each name appends the current time and TerminalId, so concurrent terminals or
			' repeated runs get distinct names; the Finally block needs these same strings to drop
			' the Oracle tables.
			If DBType = DataBaseTypeEnum.ORACLE Then
				strTmpTable = "tmpChgInt" & Now.ToString("hhmmssffss" & TerminalId)
				strTmpAcs = "tmpAcOth" & Now.ToString("hhmmssffss" & TerminalId)
				strTmpFinal = "tmpAcFinal" & Now.ToString("hhmmssffss" & TerminalId)
			Else
				strTmpTable = "#tmpChgInt" & Now.ToString("hhmmssffss" & TerminalId)
				strTmpAcs = "#tmpAcOth" & Now.ToString("hhmmssffss" & TerminalId)
				strTmpFinal = "#tmpAcFinal" & Now.ToString("hhmmssffss" & TerminalId)
			End If

			strYearStartDate = GetDateStringForSQL(dtmYearStartDate, False)

			strEndDate = GetDateStringForSQL(mEndDate, False)

			' strCondition is shared by all three stage queries, so these filters apply alike to
			' the charge totals, the excluded active accounts and the final selection.
			If mBranchCode <> HOBRANCHCODE Then
				strCondition = " and a.BranchCode =" & mBranchCode
			End If

			' The type range is applied only when both bounds are positive; a zero on either side
			' means all account types.
			If mStartAcType > 0 And mEndAcType > 0 Then
				strCondition = strCondition & " and a.actype between " & mStartAcType & " and " & mEndAcType
			End If

			' Status 9 accounts are excluded from every stage.
			strCondition = strCondition & " and a.status<>9 "

			' Oracle creates the table with CREATE TABLE ... AS before the SELECT, whereas SQL
			' Server needs SELECT ... INTO placed between the column list and FROM, which is why
			' the text is assembled in pieces.
			If DBType = DataBaseTypeEnum.ORACLE Then
				strQuery = "create table " & strTmpTable & " as "
			Else
				strQuery = ""
			End If

			' Stage one, per account, sums the amounts of types 15 and 21 separately over
			' authorised, status 0 rows with Auto > 0 inside the window; these become TotChg and
			' TotInt in the final output.
			strQuery = strQuery & "select a.acno, " & _
			" sum(case when m.type=15 then m.amount else 0 end) as TotChg, " & _
			" sum(case when m.type=21 then m.amount else 0 end) as TotInt  "
			If DBType = DataBaseTypeEnum.SQLSERVER Then
				strQuery = strQuery & " into " & strTmpTable
			End If
			strQuery = strQuery & " from monthlytransactions m, accounts a " & _
			" where m.trndate  between '" & strYearStartDate & "' and '" & strEndDate & "'" & _
			" and m.Status=0 and m.Authorised=1 and m.BranchCode=a.BranchCode and m.acno=a.acno and m.Auto>0 " & _
			" and m.type in (15,21) " & _
				" and a.AcNo between " & mStartAcNo & " and " & mEndAcNo & strCondition
			' An empty currency code leaves currency unfiltered; quotes are doubled so the code
			' stays inside its SQL literal.
			If mCurrencyCode <> "" Then
				strQuery = strQuery & " and a.currencycode ='" & mCurrencyCode.Replace("'", "''") & "' "
			End If

			If pBaseType > 0 Then
				strQuery = strQuery & " and a.basetype =" & pBaseType & " "
			End If

			If mBranchCode <> HOBRANCHCODE Then
				strQuery = strQuery & " and a.branchcode =" & mBranchCode
			End If

			strQuery = strQuery & " group by a.acno "
			ExecuteQuery(strQuery, False, 180)


			' Indexing acno supports the later join on this table and the NOT IN lookup on the
			' next one.
			strQuery = "create index ix_" & strTmpTable & " on " & strTmpTable & "(acno)"
			ExecuteQuery(strQuery, False, 180)

			If DBType = DataBaseTypeEnum.ORACLE Then
				strQuery = "create table " & strTmpAcs & " as "
			Else
				strQuery = ""
			End If

			' Stage two lists accounts having any qualifying Auto > 0 transaction of a type other
			' than 15 or 21 in the window; the final stage excludes them, so only charge or
			' interest postings still leave an account in the report.
			strQuery = strQuery & "select a.acno "
			If DBType = DataBaseTypeEnum.SQLSERVER Then
				strQuery = strQuery & " into " & strTmpAcs
			End If
			strQuery = strQuery & " from monthlytransactions m, accounts a " & _
				" where m.trndate  between '" & strYearStartDate & "' and '" & strEndDate & "'" & _
				" and m.Status=0 and m.Authorised=1 and m.BranchCode=a.BranchCode and m.acno=a.acno and m.Auto>0 " & _
				" and m.type not in (15,21) " & _
				" and a.AcNo between " & mStartAcNo & " and " & mEndAcNo & strCondition
			If mCurrencyCode <> "" Then
				strQuery = strQuery & " and a.currencycode ='" & mCurrencyCode.Replace("'", "''") & "' "
			End If

			If pBaseType > 0 Then
				strQuery = strQuery & " and a.basetype =" & pBaseType & " "
			End If
			If mBranchCode <> HOBRANCHCODE Then
				strQuery = strQuery & " and a.branchcode =" & mBranchCode
			End If

			strQuery = strQuery & " group by a.acno "
			ExecuteQuery(strQuery, False, 180)
			strQuery = "create index ix_" & strTmpAcs & " on " & strTmpAcs & "(acno)"
			ExecuteQuery(strQuery, False, 180)

			If DBType = DataBaseTypeEnum.ORACLE Then
				strQuery = "create table " & strTmpFinal & " as "
				' inline1 holds balance rows from the year start on and inline2 rows after the end
				' date; the first row RowNum returns per account supplies the balance.
				strQuery = strQuery & " with inline1 as (SELECT branchcode,acno,openingbalance FROM balances Where trndate >='" & strYearStartDate & "' order by trndate),   "
				strQuery = strQuery & " inline2 as (SELECT branchcode,acno,openingbalance FROM balances Where trndate > '" & strEndDate & "' order by trndate)  "
				' Opening balance comes from inline1, else accounts.openingbalance; closing
				' balance is the closing balance on exactly the end date, else the next opening
				' balance after it, else the accountmaster clear balance.
				strQuery = strQuery & "select a.acno,a.name, " & _
					 " nvl((select openingbalance from inline1 where inline1.acno=a.acno and inline1.branchcode=a.branchcode and RowNum < 2),a.openingbalance) opbal,   " & _
					 " nvl((select closingbalance from balances where balances.acno=a.acno and balances.branchcode=a.branchcode and balances.trndate='" & strEndDate & "'),nvl((select openingbalance from inline2 where inline2.acno=a.acno and inline2.branchcode=a.branchcode and RowNum < 2),b.clearbalance)) closebal, " & _
					 " c.TotChg,c.TotInt, b.clearbalance, b.lastoperationdate "
			End If


			' SQL Server's opening balance falls back from the first opening balance on or after
			' the year start to the last closing before it, then to accounts.openingbalance, then
			' 0; closing balance tries the first opening after the end date, then the last closing
			' on or before it, then the clear balance, then 0.
			If DBType = DataBaseTypeEnum.SQLSERVER Then
				strQuery = "select a.acno,a.name, " & _
					 " opbal=isnull((select isnull((select top 1 openingbalance from balances where acno=a.acno and trndate>='" & strYearStartDate & "' order by trndate), " & _
														"isnull((select top 1 closingbalance from balances where acno=a.acno and trndate<'" & strYearStartDate & "' order by trndate desc),(select openingbalance from accounts where acno=a.acno)))),0),   " & _
					 " closebal=isnull((select isnull((select top 1 openingbalance from balances where acno=a.acno and trndate>'" & strEndDate & "' order by trndate), " & _
																		 "isnull((select top 1 closingbalance from balances where acno=a.acno and trndate<='" & strEndDate & "' order by trndate desc),(select clearbalance from accountmaster where acno=a.acno)))),0), " & _
					 " c.TotChg,c.TotInt, b.clearbalance, b.lastoperationdate "
				strQuery = strQuery & " into " & strTmpFinal
			End If

			' The left join keeps accounts with no charge or interest rows, giving null TotChg and
			' TotInt; only accounts opened before mStartDate and absent from stage two are kept.
			strQuery = strQuery & " from accounts a,accountmaster b left outer join " & strTmpTable & " c on b.acno =c.acno  " & _
				" where a.acno between " & mStartAcNo & "  and  " & mEndAcNo & " and  a.acno = b.acno " & strCondition & _
				" and a.OpeningDate<'" & GetDateStringForSQL(mStartDate, False) & "' and a.Acno not in (select acno from " & strTmpAcs & ") " & _
				" order by a.acno "
			ExecuteQuery(strQuery, False, 180)

			strQuery = "create index ix_" & strTmpFinal & " on " & strTmpFinal & "(acno)"
			ExecuteQuery(strQuery, False, 180)

			' Counts accounts from the final set whose last operation falls on or after the year
			' start; a null result becomes 0 through Val of an empty string.
			Dim tmpLastOperationDate = ExecuteScalar("Select count(AcNo) from Accountmaster where LastOperationDate >= '" & strYearStartDate & "' and acno in (select acno from " & strTmpFinal & ")", False)

			' The count and the three dates are cast into constant columns so the report can show
			' them on every row; the join to accounttype on type and currency adds alphacode.
			If DBType = DataBaseTypeEnum.ORACLE Then
				strQuery = "select CAST(" & Val(tmpLastOperationDate & "") & " as int) oprativeac, " & _
					 " CAST('" & GetDateStringForSQL(mStartDate, False) & "' as date) stdate, CAST('" & strEndDate & "' as date) enddate, " & _
					 " CAST('" & strYearStartDate & "' as date) yearstdate, a.*, at.alphacode from " & strTmpFinal & " a, accounttype at, accounts ac " & _
					 " where a.acno=ac.acno and ac.actype=at.code and ac.currencycode=at.currencycode " & _
					 " order by a.acno"
			Else
				strQuery = "select CAST(" & Val(tmpLastOperationDate & "") & " as int) oprativeac, " & _
												 " CAST('" & GetDateStringForSQL(mStartDate, False) & "' as datetime) stdate, CAST('" & strEndDate & "' as datetime) enddate, " & _
												 " CAST('" & strYearStartDate & "' as datetime) yearstdate, a.*, at.alphacode from " & strTmpFinal & " a, accounttype at, accounts ac " & _
												 " where a.acno=ac.acno and ac.actype=at.code and ac.currencycode=at.currencycode " & _
												 " order by a.acno"

			End If

			rsReportData = OpenDataTable(strQuery, "", True)

			If rsReportData.Rows.Count <= 0 Then
				blndata = False
				Return Nothing
			End If

			' SetDataSource runs before the text objects are set, so the report still carries its
			' data if a named object is missing and the inner Catch swallows the failure.
			If objCallReports.GetReport(13458, RptFileTypeEnum.RPT_File_rpt, True) Then
				With objCallReports.m_Report
					.Database.Tables(0).SetDataSource(rsReportData)
					Try
						CType(.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = " Inoperative A/c. Report for the period " & mStartDate.ToString("dd/MM/yyyy") & " and " & mEndDate.ToString("dd/MM/yyyy")
						CType(.ReportDefinition.ReportObjects.Item("txtbrname"), TextObject).Text = gStrRepHeader
						CType(.ReportDefinition.ReportObjects.Item("txtuser"), TextObject).Text = "User Id : " & UserID & " / " & TerminalId
						CType(.ReportDefinition.ReportObjects.Item("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
					Catch ex As Exception
					End Try
				End With
			Else
				Return Nothing
			End If

			blndata = True
			Return objCallReports.m_Report

		Catch ex As Exception

			' Errors are wrapped and rethrown; Finally still runs, so cleanup happens on success,
			' empty results and failures alike.
			Throw LANVOVEXError(ex, "getInOperativeAcDuringPeriod", Me.g_modName, True)
		Finally

			' Oracle tables are permanent and must be dropped by name, while SQL Server # tables
			' are session-scoped, so that branch closes the connection instead.
			Select Case DBType
				Case DataBaseTypeEnum.ORACLE
					DropTableExist(strTmpTable, True)
					DropTableExist(strTmpAcs, True)
					DropTableExist(strTmpFinal, True)
				Case DataBaseTypeEnum.SQLSERVER
					cnClose()
			End Select
		End Try

    End Function
    ''' <summary>
    ''' Lists accounts that were open on pDate and have no recorded operation after it, with a null
    ''' LastOperationDate counting as never operated; same return contract as the period report.
    ''' </summary>
    Public Function getInOperativeAcSinceGivenDate(ByRef blndata As Boolean, _
        ByVal mStartAcNo As Double, _
        ByVal mEndAcNo As Double, _
        ByVal mStartAcType As Integer, _
        ByVal mEndAcType As Integer, _
        ByVal pDate As Date, _
        ByVal mCurrencyCode As String, _
        ByVal pBaseType As Short, _
        ByVal mWorkingDate As Date, _
        ByVal mBranchCode As Integer, _
        ByVal UserID As String, _
        ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim rsReportData As New DataTable
        Dim strQuery As String, strCondition As String
        Dim objCallReports As New clsCallReport
        Try

            ' The template is loaded before any query runs, so a missing template returns Nothing
            ' without touching the database.
            If objCallReports.GetReport(13579, RptFileTypeEnum.RPT_File_rpt, True) Then

                strQuery = "select a.BranchCode,a.AcNo,a.CustomerNumber,a.Name,am.ClearBalance,a.AcType,at.AlphaCode," & _
                "at.CurrencyCode,am.LastOperationDate,a.openingDate " & _
                " from Customer c,Accounts a,AccountMaster am,AccountType at " & _
                " Where at.Code = a.actype and UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) and  a.CustomerNumber=c.Code " & _
                " and am.Acno=a.Acno" & _
                " and " & GetIsNullForSQL() & "(a.status,0)<>9 " & _
                " and a.openingDate <= '" & GetDateStringForSQL(pDate, False) & "'" & _
                " and (am.LastOperationDate is null or am.LastOperationDate<='" & GetDateStringForSQL(pDate, False) & "')" & _
                " and a.acno between " & mStartAcNo & " and " & mEndAcNo


                If pBaseType > 0 Then
                    strQuery = strQuery & " and a.basetype =" & pBaseType & " "
                End If

                If mBranchCode <> HOBRANCHCODE Then
                    strQuery = strQuery & " and a.branchcode =" & mBranchCode
                End If

                ' strCondition starts as Nothing here; VB string concatenation treats it as empty,
                ' so only the type range is added.
                If mStartAcType > 0 And mEndAcType > 0 Then
                    strCondition = strCondition & " and a.actype between " & mStartAcType & " and " & mEndAcType
                    strQuery = strQuery & strCondition
                End If

                ' Both an empty code and "ALL" mean every currency.
                If mCurrencyCode <> "" And mCurrencyCode <> "ALL" Then
                    strQuery = strQuery & " and a.currencycode ='" & mCurrencyCode.Replace("'", "''") & "' "
                End If

                strQuery = strQuery & " Order By a.AcNo"
                ' The final SQL text is logged before execution, whether or not it returns rows.
                AddToLog("getInOperativeAcSinceGivenDate", strQuery)
                rsReportData = OpenDataTable(strQuery, "", True)

                If rsReportData.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                End If
                objCallReports.m_Report.Database.Tables(0).SetDataSource(rsReportData)

                Try
                    ' Here the text objects are looked up through named page header and footer
                    ' sections; the first section of each area is assumed to hold them, and a
                    ' lookup failure is ignored so the populated report is still returned.
                    CType(objCallReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(objCallReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "Accounts Not Operated since " & pDate.ToString("dd/MM/yyyy", usCulture)
                    CType(objCallReports.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects.Item("txtSysdate"), TextObject).Text = "Date : " & Now.ToString("dd/MM/yyyy", usCulture) & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(objCallReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
                Catch ex As Exception
                End Try

                blndata = True
                Return objCallReports.m_Report
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getInOperativeAcSinceGivenDate", Me.g_modName, True)
        End Try
    End Function
End Class
