' Builds a Crystal Reports security register for accounts in an account-number range, limited to a
' comma-separated list of security codes. GetSecurityRegister first normalizes that list with
' ToSecurityCodeList and reads the drawing-power renewal settings. For options 1 and 2 it runs one
' aggregate query with a row per account. For other option values it runs a query with a row per
' limit and passes the rows to FillSecRegRs. A second query collects security description fields.
' The method then picks a report template from the option, summary flag and summary kind, binds
' the register table to it, fills its header text objects and feeds the description subreport when
' one exists. The result is the loaded report document, or Nothing when no template or no data
' qualifies.
Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


Partial Public Class ClsReport1
    Inherits clsCommon

#Region "Global Variables"

    'For Security Nature Wise Register
    Public Function GetSecurityRegister(ByRef blndata As Boolean, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, ByVal mSecurityNature As String, _
    ByVal mBalance As Short, ByVal mOptions As Short, ByVal mWorkingDate As Date, _
    ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, _
    Optional ByVal mchkSum As Boolean = False, Optional ByVal mSummary As Short = 0, Optional ByVal mCurrencyCode As String = "", Optional ByVal mDtpFor As Date = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        'mBalance 1 Means All
        'mBalance 2 Means Debit Balance
        'mBalance 3 Means Credit Balance

        'mOptions 1 Means Code Wise
        'mOptions 2 Means Ac Type Wise

        Dim m_Report As ReportDocument
        ' Holds the per-limit query in the branch for other option values, and later the security
        ' description query for every option.
        Dim mSql As String

        ' GetReport loads a template into objCallReport.m_Report, and that document is what the
        ' method finally returns.
        Dim objCallReport As clsCallReport = New clsCallReport
        Dim objSql As clsSqlServer = New clsSqlServer
        Dim mDataTable As DataTable = New DataTable 'To Accept Values From CBS_Values
        ' Register table bound to every template: for options 1 and 2 it is the query result
        ' itself, otherwise FillSecRegRs fills it from mDataTable.
        Dim mDtSecReg As DataTable = New DataTable 'Get values from actual source
        ' Description rows for the rptSecDesc subreport, filled whatever the option value.
        Dim mDtSecDesc As DataTable = New DataTable

        Dim mBalanceCondition As String
        Dim strHeader As String = ""
        Dim mWhereClause As String
        Dim mWhereClauseLmt As String
        Dim mReportText As String
        Dim mSummaryText As String
        ' strDP/mWhereClause (alias lt) and strDPLmt/mWhereClauseLmt (alias lmt) are pairs of
        ' opposite date predicates; they stay empty unless renewal checking is on.
        Dim strDP As String
        Dim strDPLmt As String
        Dim intDPNoOfDays As Integer

        Dim mSQLString As New StringBuilder

        Try
            If mOptions = 2 Then
                mDataTable.Columns.Add("acno", GetType(Decimal))
                mDataTable.Columns.Add("name", GetType(String))
                mDataTable.Columns.Add("securitynature", GetType(Integer))
                mDataTable.Columns.Add("descr", GetType(String))
                mDataTable.Columns.Add("rbal", GetType(Decimal))
                mDataTable.Columns.Add("alphacode", GetType(String))
                mDataTable.Columns.Add("dp", GetType(Decimal))
                mDataTable.Columns.Add("limitdate", GetType(Date))
                mDataTable.Columns.Add("limit", GetType(Decimal))
                mDataTable.Columns.Add("limitrenewaldate", GetType(Date))
                mDataTable.Columns.Add("overdrawndp", GetType(Decimal))
                mDataTable.Columns.Add("outstanding", GetType(Decimal))
                mDataTable.Columns.Add("code", GetType(Integer))
                mDataTable.Columns.Add("limitno", GetType(Integer))
                mDataTable.Columns.Add("basetype", GetType(String))
                mDataTable.Columns.Add("installmentamount", GetType(Decimal))
                mDataTable.Columns.Add("overdueinstall", GetType(Decimal))
                mDataTable.Columns.Add("secbasetype", GetType(String))
                mDataTable.Columns.Add("secbasecode", GetType(Integer))
                mDataTable.Columns.Add("currentdate", GetType(Date))
                mDataTable.Columns.Add("diffout", GetType(Decimal))
                mDataTable.Columns.Add("diffexc", GetType(Decimal))
                mDataTable.Columns.Add("countcrdr", GetType(Integer))
                mDataTable.Columns.Add("sumlimit", GetType(Decimal))
            End If

            ' A reversed range returns before any query and leaves blndata as the caller passed
            ' it.
            If mStartAcNo > mEndAcNo Then Return Nothing

            ' Each code is parsed as a Long and rewritten, so " 12 , 007" becomes "12,7". The
            ' result is pasted unquoted into every IN (...) list below.
            mSecurityNature = ToSecurityCodeList(mSecurityNature)

            ' Only used in the txtSelection caption; option 1 reads as club by account type and
            ' any other value as code wise.
            If mOptions = 1 Then
                mReportText = "A/c Type Wise (Club)"
            Else
                mReportText = "Code Wise (A/c Type)"
            End If

            strDP = ""
            mWhereClause = ""
            strDPLmt = ""
            mWhereClauseLmt = ""
            Dim mdpChkRw As Boolean
            Dim mdpChkLt As Boolean
            Dim objParam As dBankParameters
            objParam = New dBankParameters
            ' Fills the two check flags and the grace-day count by reference; only the renewal
            ' flag (mdpChkRw) changes the SQL here.
            objParam.GetDPChekingDetails(mdpChkRw, mdpChkLt, intDPNoOfDays)

            ' With 30 grace days, a limit renewed 20 days before the working date has renewal+30
            ' after that date, so its drawing power counts in outdp and not in out. A limit
            ' renewed 40 days before counts in out. The comparisons are strict, so a limit whose
            ' renewal+30 equals the working date falls in neither.
            If mdpChkRw = True Then
                ' Oracle adds days to a date with plain +, while SQL Server needs DATEADD; both
                ' spellings express the same predicates.
                If DBType = DataBaseTypeEnum.Oracle Then
                    strDP = " and (lt.renewaldate + " & intDPNoOfDays & ") >'" & GetDateStringForSQL(mWorkingDate, False) & "' "
                    mWhereClause = " and (lt.renewaldate + " & intDPNoOfDays & ") <'" & GetDateStringForSQL(mWorkingDate, False) & "' "
                    strDPLmt = " and ((lmt.renewaldate + " & intDPNoOfDays & ")  >'" & GetDateStringForSQL(mWorkingDate, False) & "') "
                    mWhereClauseLmt = " and ((lmt.renewaldate + " & intDPNoOfDays & ") <'" & GetDateStringForSQL(mWorkingDate, False) & "') "
                Else
                    strDP = " and DATEADD(day, " & intDPNoOfDays & ",lt.renewaldate) >'" & GetDateStringForSQL(mWorkingDate, False) & "' "
                    mWhereClause = " and DATEADD(day, " & intDPNoOfDays & ",lt.renewaldate) <'" & GetDateStringForSQL(mWorkingDate, False) & "' "
                    strDPLmt = " and (DATEADD(day, " & intDPNoOfDays & ",lmt.renewaldate)  >'" & GetDateStringForSQL(mWorkingDate, False) & "') "
                    mWhereClauseLmt = " and (DATEADD(day, " & intDPNoOfDays & ",lmt.renewaldate) <'" & GetDateStringForSQL(mWorkingDate, False) & "') "
                End If
            End If

            ' Both options share this aggregate query. Option 2 only adds the joined security-code
            ' filter and switches the fnCurrencyCode grouping field.
            If mOptions = 1 Or mOptions = 2 Then ' Updated Condition On 3 July 2012

                ' With no for-date, or a for-date equal to the working date, the live clear
                ' balance is used along with accumulated interest and pending clearing. The column
                ' is aliased sanctionlimit, and the templates read it under that name.
                If IsDateNull(mDtpFor) = True Then
                    strHeader = " a.clearbalance as sanctionlimit, a.accumulatedint, a.pendingclg, "
                ElseIf mDtpFor = mWorkingDate Then
                    strHeader = " a.clearbalance as sanctionlimit, a.accumulatedint, a.pendingclg, "
                Else
                    ' A past for-date takes that day's closing balance. If no balances row exists
                    ' that day, it takes the opening balance of the next later row, then the
                    ' current clear balance. Interest and clearing are reported as 0 in this case.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strHeader = " nvl((select a1.closingbalance from balances a1 where a1.acno=a.acno and a1.branchcode=a.branchcode and a1.trndate='" & GetDateStringForSQL(mDtpFor, False) & "'), nvl((select a1.openingbalance from balances a1 where a1.acno=a.acno and a1.branchcode=a.branchcode and a1.trndate = " & _
                            "(Select Min(a2.TrnDate) From Balances a2 where a2.acno = a1.acno and a2.branchcode = a1.branchCode and a2.trndate>'" & GetDateStringForSQL(mDtpFor, False) & "')),(select am.clearbalance from accountmaster am where am.acno=a.acno))) as sanctionlimit, 0 as accumulatedint, 0 as pendingclg, "
                    Else
                        strHeader = " isnull((select closingbalance from balances where acno=a.acno and branchcode=a.branchcode and trndate='" & GetDateStringForSQL(mDtpFor, False) & "'), isnull((select top 1 openingbalance from balances where acno=a.acno and branchcode=a.branchcode and trndate>'" & GetDateStringForSQL(mDtpFor, False) & "' order by trndate),(select clearbalance from AccountMaster where acno=a.acno))) as sanctionlimit, 0 as accumulatedint, 0 as pendingclg, "
                    End If
                End If

                ' The limitaccount join can return several rows per account. DISTINCT drops exact
                ' repeats, but rows that differ in securitycode or description remain.
                mSQLString.Append("select Distinct ac.Health, b.alphacode, a.acno as acn, c.name, " & strHeader & " ")
                ' Every limit subquery keeps the same three filters: status not 9, authorised = 0,
                ' and security code in the chosen list. SecValue is the summed stock value of
                ' those limits, and 0 when there are none.
                mSQLString.Append("(select " & GetIsNullForSQL() & "(sum(la.stockvalue), 0)  as dp from limitaccount La ")
                mSQLString.Append(" Where la.Acno = a.Acno and " & GetIsNullForSQL() & "(la.status,0)<>9 and la.authorised =0 and ")
                mSQLString.Append(" la.securitycode in (" & mSecurityNature & ") and c.acno = la.acno ) as SecValue, ")
                mSQLString.Append(" (select " & GetIsNullForSQL() & "(sum(lt.drawingpower), 0) ")
                mSQLString.Append(" as dp from limitaccount lt Where lt.Acno = a.Acno and " & GetIsNullForSQL() & "(lt.status,0)<>9 and lt.authorised =0 and lt.securitycode in (" & mSecurityNature & ") and c.acno = lt.acno ) as dp, ")


                ' limitdate is the earliest sanction date among the qualifying limits; it is NULL
                ' when there are none, unlike the summed columns, which fall back to 0.
                mSQLString.Append(" (select min(lt.sanctiondate)as limitdate from limitaccount lt Where lt.Acno = a.Acno and " & GetIsNullForSQL() & "(lt.status,0)<>9 and lt.authorised =0 and lt.securitycode in (" & mSecurityNature & ") and c.acno = lt.acno ) as limitdate, ")
                mSQLString.Append(" (select " & GetIsNullForSQL() & "(sum(lt.amount), 0) ")
                mSQLString.Append(" as limit from limitaccount lt Where lt.Acno = a.Acno and " & GetIsNullForSQL() & "(lt.status,0)<>9 and lt.authorised =0 and lt.securitycode in (" & mSecurityNature & ") and c.acno = lt.acno) as limit, ")
                ' FrozenLimit matches frozen amounts to their limit by limit number, account and
                ' branch. It repeats the account range and is NULL, not 0, when nothing is frozen.
                mSQLString.Append(" (select sum(x.frozenamount) from frozenlimit x, limitaccount y ")
                mSQLString.Append(" Where x.limitno = y.limitnumber And x.acno = y.acno And x.branchcode = y.branchcode ")
                mSQLString.Append(" and x.acno between " & mStartAcNo & " and " & mEndAcNo & " and " & GetIsNullForSQL() & "(x.status,0) <>9 and " & GetIsNullForSQL() & "(y.status,0)<>9 ")
                mSQLString.Append(" and y.authorised =0 and y.securitycode in (" & mSecurityNature & ") and x.acno = a.acno  and c.acno = y.acno) as FrozenLimit, ")
                mSQLString.Append(" (select min(lt.renewaldate)as limitrenedt from limitaccount lt Where lt.Acno = a.Acno and " & GetIsNullForSQL() & "(lt.status,0)<>9 and lt.authorised =0 and lt.securitycode in (" & mSecurityNature & ") and c.acno = lt.acno) as limitrdt, ")
                ' outdp and out split drawing power by the grace window built above. With checking
                ' off, both fragments are empty, so each equals the total drawing power of the
                ' chosen codes.
                mSQLString.Append(" (select sum(lt.drawingpower) from limitaccount lt Where lt.Acno = a.Acno " & strDP)
                mSQLString.Append(" and " & GetIsNullForSQL() & "(lt.status,0)<>9 and lt.authorised =0 and lt.securitycode in (" & mSecurityNature & ") and c.acno = lt.acno) as outdp, ")
                mSQLString.Append(" (select sum(lt.drawingpower) from limitaccount lt Where lt.Acno = a.Acno " & mWhereClause)
                mSQLString.Append(" and " & GetIsNullForSQL() & "(lt.status,0)<>9 and lt.authorised =0 and lt.securitycode in (" & mSecurityNature & ") and c.acno = lt.acno) as out, ")

                ' The loan columns come from a left join and are NULL for accounts without loan
                ' details.
                mSQLString.Append(" b.code as accode,b.basetype, l.dueprinciple, l.dueinterest,l.duecharges, l.recprinciple,l.recinterest,l.reccharges, ")
                mSQLString.Append(" l.DueInstalment , l.NumberOfInst, l.InstalmentAmount, l.Principle, l.acno as loanacno,b.CurrencyCode,sa.descr securityDescr,la.securitycode ")
                mSQLString.Append(" from accountmaster a ")
                mSQLString.Append(" LEFT OUTER JOIN loandetails l ON a.acno=l.acno ")
                ' On Oracle every limit row with status not 9 is joined. On SQL Server only the
                ' account's highest LimitNumber is joined, and only when that row's own status is
                ' not 9, because the inner filter refers to the outer alias la.
                If DBType = DataBaseTypeEnum.Oracle Then
                    mSQLString.Append(" LEFT outer join limitaccount la on a.acno = la.acno and " & GetIsNullForSQL() & "(la.status,0) <> 9 ")
                Else
                    mSQLString.Append(" LEFT outer join limitaccount la on a.acno = la.acno and la.LimitNumber = (select max(LimitNumber) from limitaccount where AcNo=la.AcNo and " & GetIsNullForSQL() & "(la.status,0) <> 9) ")
                End If
                mSQLString.Append(" left outer join securitynature sa on la.securitycode = sa.code ")
                ' The comma-listed tables are inner-joined through the WHERE conditions that
                ' follow.
                mSQLString.Append(" ,accounttype b, accounts c , accountcodes ac ")
                mSQLString.Append(" where a.acno = c.acno and c.actype = b.code And c.CurrencyCode = b.CurrencyCode and a.acno=ac.Acno ")
                mSQLString.Append(" and c.acno between " & mStartAcNo & " and " & mEndAcNo)

                ' Keeps authorised accounts that are open, or closed after the for-date, and that
                ' have at least one limit of the chosen codes of any status.
                mSQLString.Append("  and c.authorised =0 and ((" & GetIsNullForSQL() & "(c.Status,0) <> " & 9 & ") or c.status = 9  and c.closingdate >'" & GetDateStringForSQL(mDtpFor, False) & "' )   and a.acno in (select acno from limitaccount where securitycode in (" & mSecurityNature & "))") 'Updated Where Condition On 4 July 2012

                ' Option 2 also requires the joined security nature to be in the list. An account
                ' whose joined limit carries another code drops out, even though the IN subquery
                ' above kept it.
                If mOptions = 2 Then mSQLString.Append(" and sa.code in (" & mSecurityNature & ") ")

                ' The head-office branch code sees every branch; any other branch sees only its
                ' own accounts.
                If mBranchCode <> HOBRANCHCODE Then mSQLString.Append(" and a.branchcode =" & mBranchCode)
                ' Single quotes are doubled so the currency code stays one SQL literal.
                If mCurrencyCode <> "" Then mSQLString.Append(" and c.currencycode ='" & Replace(mCurrencyCode, "'", "''") & "' ")
                mSQLString.Append(" And c.OpeningDate <='" & GetDateStringForSQL(mDtpFor, False) & "' ")
                ' Rows come out grouped by security code for the report's grouping.
                mSQLString.Append(" Order By la.securitycode ")

                mDtSecReg = OpenDataTable(mSQLString.ToString, "", True)

                ' Logging follows execution, so a query that throws is never logged.
                AddToLog("GetSecurityRegister", mSQLString.ToString)
            Else
                ' Produces a row per limit and security detail. It covers account base types 3, 4
                ' and 5 only, excludes accounts with any status-9 accounts row, and pairs
                ' securitydetails by limit number. outdp and out here use the lmt predicates.
                mSql = "select a.acno, e.name, s.code as securitynature, b.descr, c.clearbalance, c.accumulatedint, c.pendingclg, " & _
                " d.AlphaCode, a.drawingpower as dp, a.sanctiondate, a.amount as limit, " & _
                " (select min(renewaldate) from limitaccount where acno =a.acno) as limitrenewaldate, " & _
                " d.basetype, l.dueprinciple, l.dueinterest, l.duecharges, l.recprinciple,l.recinterest,l.reccharges, " & _
                " l.dueinstalment, l.numberofinst, l.instalmentamount, l.principle, " & _
                " (select sum(lmt.drawingpower) from limitaccount lmt " & _
                " Where lmt.Acno = a.Acno and lmt.securitycode in(" & mSecurityNature & ") " & strDPLmt & ") as outdp, " & _
                " (select sum(lmt.drawingpower) from limitaccount lmt " & _
                " Where lmt.Acno = a.Acno and lmt.securitycode in (" & mSecurityNature & ") " & mWhereClauseLmt & ") as out, " & _
                " d.code, a.limitnumber, x.descr as secbasetype, x.code as secbasecode, g.WorkingDate, d.CurrencyCode  " & _
                " from limitaccount a " & _
                " LEFT OUTER JOIN loandetails l ON a.acno=l.acno " & _
                " , securitynature b LEFT OUTER JOIN securitybasetype x ON b.basecode=x.code " & _
                " ,accountmaster c, accounttype d, branchmaster g, accounts e, securitydetails s " & _
                " Where a.acno between " & mStartAcNo & " and " & mEndAcNo & " and a.acno = s.acno and  a.limitnumber = s.limitno and s.code = b.code " & _
                " and c.acno = e.acno and e.actype = d.code And e.CurrencyCode = d.CurrencyCode  and a.branchcode = g.code" & _
                " and a.Acno = c.Acno and d.basetype in(3,4,5)" & _
                " and a.acno not in (Select Acno From Accounts where Status = " & 9 & ") "

                If mBranchCode <> HOBRANCHCODE Then mSql = mSql & " and a.branchcode =" & mBranchCode
                If mCurrencyCode <> "" Then mSql = mSql & " and d.currencycode ='" & Replace(mCurrencyCode, "'", "''") & "' "

                ' Accounts opened after the for-date are excluded.
                mSql = mSql & " And e.OpeningDate <='" & GetDateStringForSQL(mDtpFor, False) & "' "

                ' The net balance is clear balance + accumulated interest + pending clearing. Mode
                ' 2 keeps net < 0 and mode 3 keeps net > 0, so an account netting exactly 0
                ' appears only under mode 1. Other values add no code, status filter or ORDER BY.
                Select Case mBalance
                    Case 1
                        mSql = mSql & " and b.code in (" & mSecurityNature & ") and " & GetIsNullForSQL() & "(a.status,0) <>9 and " & GetIsNullForSQL() & "(e.status,0) <>9 order by a.acno, x.code, a.limitnumber"
                    Case 2
                        mSql = mSql & " and b.code in (" & mSecurityNature & ") and " & GetIsNullForSQL() & "(a.status,0) <>9 and " & GetIsNullForSQL() & "(e.status,0) <>9 and (c.clearbalance + c.accumulatedint + c.pendingclg)<0 order by a.acno, x.code, b.code, a.limitnumber"
                    Case 3
                        mSql = mSql & " and b.code in (" & mSecurityNature & ") and " & GetIsNullForSQL() & "(a.status,0) <>9 and " & GetIsNullForSQL() & "(e.status,0) <>9 and (c.clearbalance + c.accumulatedint + c.pendingclg)>0 order by a.acno, x.code, b.code, a.limitnumber"
                End Select
                AddToLog("GetSecurityRegister", mSql)

                mDataTable = OpenDataTable(mSql, "", True)
                ' An empty result returns Nothing without touching blndata.
                If mDataTable.Rows.Count > 0 Then
                    FillSecRegRs(mDataTable, mDtSecReg)
                Else
                    Return Nothing
                End If
            End If
            mSql = String.Empty
            ' Takes the non-null values of caption fields 1 and 2 for each account holding a limit
            ' of the chosen codes, matched on branch.
            mSql = " Select distinct sd.Acno, s.SecurityBaseCode,s.datatype  ,sd.ValueV as Descr  " & _
                    " from LimitAccount L,Securitycaption S ,Securitydata Sd " & _
                    " Where l.SecurityBaseCode = s.SecurityBaseCode and l.SecurityCode in (" & mSecurityNature & ") " & _
                    " and s.FieldNumber in (1,2)" & _
                    " and sd.SecurityBaseCode = s.SecurityBaseCode" & _
                    " and l.AcNo = sd.Acno" & _
                    " and sd.BranchCode = l.Branchcode " & _
                    " and (sd.ValueV is not Null) " & _
                    " and sd.FieldNumber = s.FieldNumber "
            mDtSecDesc = OpenDataTable(mSql, mDtSecDesc, "", True)
            If IsNothing(mBalance) Then mBalance = 1
            ' Any mode other than 1 or 2 is labelled Credit in the captions.
            If mBalance = 1 Then
                mBalanceCondition = "All"
            ElseIf mBalance = 2 Then
                mBalanceCondition = "Debit"
            Else
                mBalanceCondition = "Credit"
            End If
            ' mSummary also chooses the template in the summary path for other option values; here
            ' it only sets the caption.
            If mSummary = 1 Then
                mSummaryText = "Security Summary (Code Wise)"
            Else
                mSummaryText = "Security Grand Summary"
            End If
            If IsNothing(mOptions) Then mOptions = 1

            ' Reached for both query shapes. An empty register tells the caller through blndata
            ' that nothing was produced.
            If mDtSecReg.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' Template choice is as follows. Options 1 and 2 use CLUB_REPORT with the summary
            ' flag, otherwise the summary template with a subreport. Other options use
            ' SecurityRegister17 when mSummary is 1, or SecurityRegister17Sum when the summary
            ' flag is set and mSummary is not 1. They use SecurityRegister5 when the summary flag
            ' is not set.
            If mOptions = 1 Or mOptions = 2 Then
                If mchkSum Then
                    ' When a template fails to load, Nothing is returned and blndata keeps its
                    ' incoming value.
                    If objCallReport.GetReport(REFERENCE_MODULE_CODE.CLUB_REPORT, RptFileTypeEnum.actReportfile, True) Then
                        'Set Balance Formula 1=All, 2=Debit, 3=Credit

                        m_Report = objCallReport.m_Report

                        ' The data source is bound before formulas and text are set. All templates
                        ' take the register from their first table.
                        m_Report.Database.Tables(0).SetDataSource(mDtSecReg)

                        ' The balance mode goes into formula field 10 by position, so reordering
                        ' that template's formulas changes which formula receives it.
                        m_Report.DataDefinition.FormulaFields(10).Text = mBalance
                        ' Group selection keeps only groups whose @Balance has the chosen sign.
                        ' Mode 1 leaves the template's own selection in place.
                        If mBalance = 2 Then
                            m_Report.DataDefinition.GroupSelectionFormula = " {@Balance}<0"
                        ElseIf mBalance = 3 Then
                            m_Report.DataDefinition.GroupSelectionFormula = " {@Balance}>0"
                        End If
                        ' A missing text object throws into the empty Catch, which also skips
                        ' every later assignment in this block, including the fnCurrencyCode
                        ' switch.
                        Try
                            CType(m_Report.ReportDefinition.ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            ' Only this caption shows both the for-date and the working date.
                            CType(m_Report.ReportDefinition.ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Security Wise " & mBalanceCondition & " Balance Report For Date : " & mDtpFor.ToString("dd/MM/yyyy") & " As On Date " & mWorkingDate.ToString("dd/MM/yyyy")
                            CType(m_Report.ReportDefinition.ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                            CType(m_Report.ReportDefinition.ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            CType(m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " A/c No : " & mStartAcNo & " To " & mEndAcNo & " , Option :- " & mReportText & " and Security Nature Selection : " & mSecurityNature & " ," & mSummaryText & " "
                            ' Points fnCurrencyCode at the account type code for option 1 and at
                            ' the security code for option 2, which changes what the report groups
                            ' on.
                            If mOptions = 1 Then
                                m_Report.DataDefinition.FormulaFields("fnCurrencyCode").Text = "{De_MisAcClib.accode}"
                            Else
                                m_Report.DataDefinition.FormulaFields("fnCurrencyCode").Text = "{De_MisAcClib.securitycode}"
                            End If
                        Catch ex As Exception
                        End Try
                    Else
                        Return Nothing
                    End If
                Else
                    If objCallReport.GetReport(REFERENCE_MODULE_CODE.SecRegPrintSecAcTypeWiseClubSumm, RptFileTypeEnum.actReportfile, True) Then
                        'Set Balance Formula 1=All, 2=Debit, 3=Credit

                        Dim rptSubRep As ReportDocument
                        ' The subreport is looked up by name and gets the balance mode in its own
                        ' formula 10, while group selection is set on the main report.
                        rptSubRep = objCallReport.m_Report.Subreports("rptSecAcTypeWiseClubSumm")


                        rptSubRep.DataDefinition.FormulaFields(10).Text = mBalance
                        If mBalance = 2 Then
                            objCallReport.m_Report.DataDefinition.GroupSelectionFormula = " {@Balance}<0"
                        ElseIf mBalance = 3 Then
                            objCallReport.m_Report.DataDefinition.GroupSelectionFormula = " {@Balance}>0"
                        End If
                        rptSubRep.Database.Tables(0).SetDataSource(mDtSecReg)

                        Try
                            ' Subreport objects are addressed through named areas and their first
                            ' section, not through the flat ReportObjects list.
                            CType(rptSubRep.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(rptSubRep.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Security Wise " & mBalanceCondition & " Report As On Date " & mWorkingDate.ToString("dd/MM/yyyy")
                            CType(rptSubRep.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                            CType(rptSubRep.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            CType(rptSubRep.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " A/c No : " & mStartAcNo & " To " & mEndAcNo & " , Option :- " & mReportText & " and Security Nature Selection : " & mSecurityNature & " ," & mSummaryText & " "
                        Catch ex As Exception
                        End Try
                        rptSubRep = Nothing

                    Else
                        Return Nothing
                    End If

                    ' The main report gets the same register table, with the balance mode in
                    ' formula 9 instead of 10.
                    m_Report = objCallReport.m_Report

                    Dim objDataDefinition As CrystalDecisions.CrystalReports.Engine.DataDefinition
                    objDataDefinition = m_Report.DataDefinition

                    objDataDefinition.FormulaFields(9).Text = mBalance
                    If mBalance = 2 Then
                        objDataDefinition.GroupSelectionFormula = " {@Balance}<0"
                    ElseIf mBalance = 3 Then
                        objDataDefinition.GroupSelectionFormula = " {@Balance}>0"
                    End If

                    m_Report.Database.Tables(0).SetDataSource(mDtSecReg)
                    Try
                        CType(m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Security Wise " & mBalanceCondition & " Balance Report As On Date " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                        CType(m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " A/c No : " & mStartAcNo & " To " & mEndAcNo & " , Option :- " & mReportText & " and Security Nature Selection : " & mSecurityNature & " ," & mSummaryText & " "
                        If mOptions = 1 Then
                            m_Report.DataDefinition.FormulaFields("fnCurrencyCode").Text = "{De_MisAcClib.accode}"
                        Else
                            m_Report.DataDefinition.FormulaFields("fnCurrencyCode").Text = "{De_MisAcClib.securitycode}"
                        End If
                    Catch ex As Exception
                    End Try
                    objDataDefinition = Nothing

                End If
            Else
                ' Option values other than 1 and 2 use the SecurityRegister templates. None of
                ' them sets balance formulas or group selection, so the mode only affects captions
                ' and the query filter.
                If mchkSum Then
                    If mSummary = 1 Then
                        If objCallReport.GetReport(REFERENCE_MODULE_CODE.SecurityRegister17, RptFileTypeEnum.actReportfile, True) Then

                            Dim rptSubRep As ReportDocument
                            Try
                                ' The same register feeds the club subreport and the main report,
                                ' and both get identical captions.
                                rptSubRep = objCallReport.m_Report.Subreports("rptSecurityRegister17club")
                                rptSubRep.Database.Tables(0).SetDataSource(mDtSecReg)

                                CType(rptSubRep.ReportDefinition.ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                                CType(rptSubRep.ReportDefinition.ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Security Wise " & mBalanceCondition & " Balance Report As On Date " & mWorkingDate.ToString("dd/MM/yyyy")
                                CType(rptSubRep.ReportDefinition.ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                                CType(rptSubRep.ReportDefinition.ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                                CType(rptSubRep.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " A/c No : " & mStartAcNo & " To " & mEndAcNo & " , Option :- " & mReportText & " and Security Nature Selection : " & mSecurityNature & " ," & mSummaryText & " "
                                rptSubRep = Nothing

                                m_Report = objCallReport.m_Report
                                m_Report.Database.Tables(0).SetDataSource(mDtSecReg)

                                CType(m_Report.ReportDefinition.ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                                CType(m_Report.ReportDefinition.ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Security Wise " & mBalanceCondition & "  Balance Report As On Date " & mWorkingDate.ToString("dd/MM/yyyy")
                                CType(m_Report.ReportDefinition.ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                                CType(m_Report.ReportDefinition.ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                                CType(m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " A/c No : " & mStartAcNo & " To " & mEndAcNo & " , Option :- " & mReportText & " and Security Nature Selection : " & mSecurityNature & " ," & mSummaryText & " "
                                ' The main report's section10 is suppressed after its data and
                                ' text are set.
                                m_Report.ReportDefinition.Sections("section10").SectionFormat.EnableSuppress = True

                                ' Clearing the local reference does not affect the returned
                                ' document, which is read from objCallReport.m_Report.
                                m_Report = Nothing

                            Catch ex As Exception
                            End Try

                        Else
                            Return Nothing
                        End If
                    Else
                        ' This template has no subreport handling; its main report alone is bound
                        ' and captioned.
                        If objCallReport.GetReport(REFERENCE_MODULE_CODE.SecurityRegister17Sum, RptFileTypeEnum.actReportfile, True) Then

                            m_Report = objCallReport.m_Report
                            m_Report.Database.Tables(0).SetDataSource(mDtSecReg)

                            Try
                                CType(m_Report.ReportDefinition.ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                                CType(m_Report.ReportDefinition.ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Security Wise " & mBalanceCondition & "  Balance Report As On Date " & mWorkingDate.ToString("dd/MM/yyyy")
                                CType(m_Report.ReportDefinition.ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                                CType(m_Report.ReportDefinition.ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                                CType(m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " A/c No : " & mStartAcNo & " To " & mEndAcNo & " , Option :- " & mReportText & " and Security Nature Selection : " & mSecurityNature & " ," & mSummaryText & " "
                            Catch ex As Exception
                            End Try
                            m_Report = Nothing

                        Else
                            Return Nothing
                        End If

                    End If
                Else
                    ' SecurityRegister5 holds two subreports, and each is bound to the same
                    ' register table as the main report.
                    If objCallReport.GetReport(REFERENCE_MODULE_CODE.SecurityRegister5, RptFileTypeEnum.actReportfile, True) Then

                        Try
                            Dim rptSubRep As ReportDocument
                            ' The opened subreport gets its own captions before the club subreport
                            ' is bound.
                            rptSubRep = objCallReport.m_Report.OpenSubreport("rptSecurityRegister17Sum")
                            rptSubRep.Database.Tables(0).SetDataSource(mDtSecReg)

                            CType(rptSubRep.ReportDefinition.ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(rptSubRep.ReportDefinition.ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Security Wise " & mBalanceCondition & "  Balance Report As On Date " & mWorkingDate.ToString("dd/MM/yyyy")
                            CType(rptSubRep.ReportDefinition.ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                            CType(rptSubRep.ReportDefinition.ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            CType(rptSubRep.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " A/c No : " & mStartAcNo & " To " & mEndAcNo & " , Option :- " & mReportText & " and Security Nature Selection : " & mSecurityNature & " ," & mSummaryText & " "

                            rptSubRep = Nothing

                            ' The club subreport is bound through the Subreports collection. The
                            ' captions in the next lines go to the main report's objects, which
                            ' are assigned again further down.
                            rptSubRep = objCallReport.m_Report.OpenSubreport("rptSecurityRegister17club")
                            objCallReport.m_Report.Subreports("rptSecurityRegister17club").Database.Tables(0).SetDataSource(mDtSecReg)
                            CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Security Wise " & mBalanceCondition & "  Balance Report As On Date " & mWorkingDate.ToString("dd/MM/yyyy")
                            CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                            CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " A/c No : " & mStartAcNo & " To " & mEndAcNo & " , Option :- " & mReportText & " and Security Nature Selection : " & mSecurityNature & " ," & mSummaryText & " "
                            rptSubRep = Nothing

                            m_Report = objCallReport.m_Report
                            m_Report.Database.Tables(0).SetDataSource(mDtSecReg)

                            CType(m_Report.ReportDefinition.ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(m_Report.ReportDefinition.ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Security Wise " & mBalanceCondition & "  Balance Report As On Date " & mWorkingDate.ToString("dd/MM/yyyy")
                            CType(m_Report.ReportDefinition.ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                            CType(m_Report.ReportDefinition.ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            CType(m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " A/c No : " & mStartAcNo & " To " & mEndAcNo & " , Option :- " & mReportText & " and Security Nature Selection : " & mSecurityNature & " ," & mSummaryText & " "
                            ' section4 and section10 are reached as report objects here, unlike
                            ' the Sections lookup used for SecurityRegister17; an exception lands
                            ' in the empty Catch.
                            m_Report.ReportDefinition.ReportObjects("section4").ObjectFormat.EnableSuppress = True
                            m_Report.ReportDefinition.ReportObjects("section10").ObjectFormat.EnableSuppress = True
                        Catch ex As Exception
                        End Try

                    Else
                        ' Only this template-load failure also reports no data through blndata.
                        blndata = False
                        Return Nothing
                    End If
                End If
            End If

            Try
                ' Templates without an rptSecDesc subreport throw here, and the empty Catch leaves
                ' the report unchanged.
                objCallReport.m_Report.Subreports("rptSecDesc").Database.Tables(0).SetDataSource(mDtSecDesc)

            Catch ex As Exception

            End Try
            blndata = True
            ' The document loaded into objCallReport is returned even in the branches where the
            ' local m_Report was set to Nothing.
            Return objCallReport.m_Report

        Catch ex As Exception
            ' All failures reach the caller wrapped by LANVOVEXError, including a bad security code
            ' list.
            Throw LANVOVEXError(ex, "", g_modName, True)
        Finally
            ' Runs on success and failure alike, after the Return value has already been taken.
            mSQLString = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Splits on commas, trims each part, parses it as an invariant-culture Long and joins the
    ''' parts back with commas. A null or empty input is returned unchanged.
    ''' </summary>
    Private Function ToSecurityCodeList(ByVal codes As String) As String
        If String.IsNullOrEmpty(codes) Then Return codes
        Dim parts() As String = codes.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            ' An empty part such as the middle of "3,,4" or a non-numeric part throws
            ' FormatException; a part outside Long range throws OverflowException; leading zeros
            ' and spaces disappear.
            parts(i) = Long.Parse(parts(i).Trim(), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", parts)
    End Function

#End Region


End Class
