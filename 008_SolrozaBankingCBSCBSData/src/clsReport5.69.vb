' Builds two Crystal Reports documents from SQL assembled at runtime. The alert delivery report
' joins three row sources with UNION ALL: SMS alerts, email alerts and e-statement history. All
' three share one fixed column layout. On SQL Server each source is first copied into a session
' temp table, while on Oracle the base tables are read directly. The agent report stages deposit
' transactions in temp tables, then fills opening balance, receipts, payments and premature
' payments per account, and shows them per agent or per deposit. Both functions bind the result to
' the template's first table, set header text objects, signal through the ByRef flag whether rows
' were found, and wrap errors through LANVOVEXError.
Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData.basGen

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns Nothing with blndata False when the query finds no rows, and also returns Nothing,
    ''' without touching blndata, when template 13517 fails to load. The iStatus values 1 to 4
    ''' select successful, failed, not yet sent or all rows. The alertType filter applies only when
    ''' it is above zero.
    ''' </summary>
    Public Function getSMSEmailDetailReport(ByRef blndata As Boolean, ByVal sBranch As Integer, ByVal eBranch As Integer, ByVal SDate As Date, ByVal EDate As Date, ByVal mlngStCustNo As Integer, ByVal mlngEnCustNo As Integer, ByVal mWorkingDate As Date, ByVal sAcType As Integer, ByVal eAcType As Integer, ByVal sAcNo As Long, ByVal eAcNo As Long, ByVal iStatus As Short, ByVal UserId As String, ByVal TerminalId As Integer, ByVal bankNature As Short, ByVal alertType As Short) As ReportDocument

        Dim mDt, mDt2 As New DataTable
        Dim objReport As New clsCallReport
        Dim stb As System.Text.StringBuilder
        ' Holds the SELECT INTO staging statements for SQL Server, kept apart from stb, which
        ' builds up the final union query across all branches.
        Dim str2 As New System.Text.StringBuilder
        Dim mStr As New System.Text.StringBuilder

        ' These names go into each branch's FROM clause: a temp table name on SQL Server, the base
        ' table name on Oracle.
        Dim strDbNameMOBILE As String = ""
        Dim strDbNameEMAIL As String = ""
        Dim mRptHead As String = ""
        Dim strDbNameFOR_STAT As String = ""
        Dim strDbNameEOD As String = ""
        Dim bankNatureCodeVELLEVEX As Byte

        ' Spliced in front of "(column, default)" in WHERE fragments that both database branches
        ' share, so one fragment serves either engine.
        Dim ISNULL_FUNC As String = GetIsNullForSQL()

        stb = New System.Text.StringBuilder

        Try
            ' Compared with 19 only for the SQL Server email staging below. The statement branch
            ' checks the separate bankNature parameter instead.
            bankNatureCodeVELLEVEX = CType(getBankNature(), Byte)

            ' The template must load before any SQL runs. On failure nothing is staged and the
            ' caller gets Nothing.
            If objReport.GetReport(13517, RptFileTypeEnum.frptr, True) = False Then Return Nothing


            ' An iStatus outside 1 to 4 leaves the heading word empty and adds no status filter
            ' anywhere, so every row in range is listed.
            Select Case iStatus
                Case 1
                    mRptHead = " Successfull "
                Case 2
                    mRptHead = " Failed "
                Case 3
                    mRptHead = " Not Yet Send "
                Case 4
                    mRptHead = " ALL "
            End Select

            ' The status word appears twice. For example, iStatus 2 gives " Failed
            ' SMS/Email/E-Statement Alert Delivery Report ( Failed )".
            mRptHead = mRptHead & " SMS/Email/E-Statement Alert Delivery Report (" & mRptHead & ")"

            Select Case DBType

                Case DataBaseTypeEnum.SQLSERVER

                    ' The name joins time to hundredths, a random 0 to 999 and the terminal id, so
                    ' repeated calls on one connection do not try to create a temp table that
                    ' already exists.
                    strDbNameMOBILE = "#SMS" & Now.ToString("hhmmssff") & Int(Rnd() * 1000) & TerminalId
                    ' Pre-filters Alerts by mobile flag, entry day, customer range and optional
                    ' alert type. dateadd/datediff strips the time, so an entry at 14:30 on
                    ' EDate's day still falls inside the range.
                    stb.Append("select a.* into " & strDbNameMOBILE & " from Alerts a where ")
                    stb.Append("isnull(a.MobileAlert,0) = 1 ")
                    stb.Append(" And dateadd(dd,datediff(dd,0,A.Entrydate),0) " & "Between '" & GetDateStringForSQL(SDate, False) & "' And '" & GetDateStringForSQL(EDate, False) & "'")
                    stb.Append(" and A.CustomerNumber between " & mlngStCustNo & " and " & mlngEnCustNo)
                    If alertType > 0 Then
                        stb.Append(" and A.Alerttype=" & alertType)
                    End If

                    ' Runs at once with a 180 second timeout. stb is then cleared so it can hold
                    ' the final union query.
                    ExecuteQuery(stb.ToString, False, 180)
                    stb.Length = 0

                    ' Each union branch must give the same columns in the same order. This branch
                    ' sets MobileAlert to 'Y' and leaves the email and e-statement columns blank.
                    ' A null SentStatus becomes 2 and is shown as "Not Yet Send".
                    stb.Append(" Select distinct isnull(A.SMSSentDate,a.entrydate) As TrnDate,BM.Code BrCode, BM.Name As BranchName, AT.AlphaCode As AccountType,  ")
                    stb.Append(" A.CustomerNumber,A.Acno,AP.Descr AlertType,'Y' MobileAlert,'N' EmailAlert,'N' EStateAlert, ")
                    stb.Append(" A.MobileNumber,A.Message MMessage,Case isnull(A.SentStatus,2) When 1 Then 'Successfull' when 0 then 'Failed' when 2 then 'Not Yet Send' End MStatus, ")
                    stb.Append(" '' EmailAddress,NULL EmailSentDate,'' ESentStatus ,'' SentRemarks ,NULL EStatementDate,NULL EStatementSendDate,'' EStatementStatus ")

                Case DataBaseTypeEnum.Oracle

                    ' No staging on Oracle. The mobile flag, customer and date limits come only
                    ' from the shared WHERE clause below.
                    strDbNameMOBILE = "Alerts"
                    stb.Length = 0

                    stb.Append(" Select distinct nvl(A.SMSSentDate,a.entrydate) As TrnDate,BM.Code BrCode, BM.Name As BranchName, AT.AlphaCode As AccountType,  ")
                    stb.Append(" A.CustomerNumber,A.Acno,AP.Descr AlertType,'Y' MobileAlert,'N' EmailAlert,'N' EStateAlert, ")
                    stb.Append(" A.MobileNumber,A.Message MMessage,Case nvl(A.SentStatus,2) When 1 Then 'Successfull' when 0 then 'Failed' when 2 then 'Not Yet Send' End MStatus, ")
                    ' NULL placeholders (typed as DATE for date columns) let the Oracle union take
                    ' each column's type from the other branches.
                    stb.Append(" NULL EmailAddress,CAST(NULL AS DATE) EmailSentDate,NULL ESentStatus ,NULL SentRemarks ,CAST(NULL AS DATE) EStatementDate,CAST(NULL AS DATE) EStatementSendDate,NULL EStatementStatus ")

            End Select

            ' Accounts links each alert to its branch and account type. AccountType must match on
            ' code, base type and currency together.
            stb.Append(" From " & strDbNameMOBILE & " A, BranchMaster BM, AccountType AT, Accounts AM,AlertParametersNew AP  ")
            stb.Append(" Where AM.CustomerNumber = A.CustomerNumber and AM.acno = A.acno And AM.AcType = AT.Code" &
                       " and AM.Basetype = AT.BaseType" &
                       " and AM.currencyCode = AT.CurrencyCode" &
                       " and AT.Code between " & sAcType & " and " & eAcType)
            stb.Append(" and A.CustomerNumber between " & mlngStCustNo & " and " & mlngEnCustNo)

            stb.Append(" And AM.BranchCode = BM.Code and A.AlertType= AP.AlertType And BM.Code Between " & sBranch & " And " & eBranch)
            stb.Append(" And " & ISNULL_FUNC & "(MobileAlert,0) = 1 ")

            ' The account number range is applied only when both bounds are positive. A zero in
            ' either bound turns it off.
            If sAcNo > 0 AndAlso eAcNo > 0 Then
                stb.Append(" And AM.ACNo between " & sAcNo & " and " & eAcNo)
            End If

            If alertType > 0 Then
                stb.Append(" and A.Alerttype=" & alertType)
            End If

            'Show Successfull / Failed / Not Send
            Select Case iStatus
                ' ISNULL treats a null SentStatus as 0 here, so unsent rows are left out of
                ' "successful". Case 3 picks exactly the null rows, and Case 4 adds no condition.
                Case 1
                    stb.Append(" And " & ISNULL_FUNC & "(A.SentStatus,0) = 1")
                Case 2
                    stb.Append(" And A.SentStatus = 0")
                Case 3
                    stb.Append(" And A.SentStatus is null")
                Case 4

            End Select

            Select Case DBType
                Case DataBaseTypeEnum.SQLSERVER
                    ' For not-yet-sent rows the sent-date test is skipped, and those rows rely on
                    ' the entry-day filter already applied when staging.
                    If iStatus <> 3 Then
                        stb.Append(" And dateadd(dd,datediff(dd,0,isnull(A.SMSSentDate,A.Entrydate)),0) " & "Between '" & GetDateStringForSQL(SDate, False) & "' And '" & GetDateStringForSQL(EDate, False) & "'")
                    End If
                Case DataBaseTypeEnum.Oracle
                    ' Oracle applies this on every status. For unsent rows SMSSentDate is null, so
                    ' nvl falls back to the entry date. trunc removes the time so the end day
                    ' counts in full.
                    stb.Append(" And trunc(nvl(A.SMSSentDate,A.Entrydate)) " & "Between '" & GetDateStringForSQL(SDate, False) & "' And '" & GetDateStringForSQL(EDate, False) & "'")
            End Select

            ' UNION ALL keeps rows that repeat across branches. DISTINCT removes duplicates only
            ' within each branch.
            stb.Append(" Union All ")

            Select Case DBType

                Case DataBaseTypeEnum.SQLSERVER

                    strDbNameEMAIL = "#EMAIL" & Now.ToString("hhmmssff") & Int(Rnd() * 1000) & TerminalId


                    ' With bank nature 19 the condition 1=2 creates an empty temp table with
                    ' Alerts' columns, so the email branch still runs but returns no rows.
                    If bankNatureCodeVELLEVEX = 19 Then
                        str2.Append("select a.* into " & strDbNameEMAIL & " from Alerts a where  1=2 ")

                    Else

                        str2.Append("select a.* into " & strDbNameEMAIL & " from Alerts a where ")
                        str2.Append("isnull(A.EmailAlert,0) = 1 ")
                        ' Compares EntryDate with its time part, unlike the SMS staging, which
                        ' compares whole days.
                        str2.Append(" And A.EntryDate Between '" & GetDateStringForSQL(SDate, False) & "' And '" & GetDateStringForSQL(EDate, False) & "'")
                        str2.Append(" and A.CustomerNumber between " & mlngStCustNo & " and " & mlngEnCustNo)
                        If alertType > 0 Then
                            str2.Append(" and A.Alerttype=" & alertType)
                        End If
                    End If
                    ExecuteQuery(str2.ToString, False, 180)
                    str2.Length = 0

                    stb.Append("  Select distinct  A.EntryDate As TrnDate,BM.Code BrCode, BM.Name As BranchName, AT.AlphaCode As AccountType, ")
                    stb.Append(" A.CustomerNumber,A.Acno,AP.Descr AlertType,'N' MobileAlert,'Y' EmailAlert,'N' EStateAlert, ")
                    ' isnull turns a missing EmailSentDate into 0, and that case is labeled "Not
                    ' Yet Send". Any real sent date counts as successful. MStatus is blank for
                    ' email rows.
                    stb.Append(" A.MobileNumber,A.Message MMessage,'' MStatus,A.email EmailAddress,A.EmailSentDate EmailSentDate,Case isnull(A.EmailSentDate,0) When 0 Then 'Not Yet Send' Else 'Successfull' End ESentStatus ,EmailSubject SentRemarks ,")
                    stb.Append(" NULL EStatementDate,NULL EStatementSendDate,'' EStatementStatus ")

                Case DataBaseTypeEnum.Oracle

                    strDbNameEMAIL = "Alerts"
                    str2.Length = 0

                    stb.Append("  Select distinct  A.EntryDate As TrnDate,BM.Code BrCode, BM.Name As BranchName, AT.AlphaCode As AccountType, ")
                    stb.Append(" A.CustomerNumber,A.Acno,AP.Descr AlertType,'N' MobileAlert,'Y' EmailAlert,'N' EStateAlert, ")
                    ' Oracle tests for null directly instead of comparing with 0.
                    stb.Append(" A.MobileNumber,A.Message MMessage,NULL MStatus,A.email EmailAddress,A.EmailSentDate EmailSentDate,Case When A.EmailSentDate is null Then 'Not Yet Send' Else 'Successfull' End ESentStatus ,EmailSubject SentRemarks ,")
                    stb.Append(" CAST(NULL AS DATE) EStatementDate,CAST(NULL AS DATE) EStatementSendDate,NULL EStatementStatus ")

            End Select

            ' Uses the same five-table join as the SMS branch, with the email source in place of
            ' the mobile one.
            stb.Append(" From " & strDbNameEMAIL & " A, BranchMaster BM, AccountType AT, Accounts AM,AlertParametersNew AP ")
            stb.Append(" Where AM.CustomerNumber = A.CustomerNumber and AM.acno = A.acno " & " And AM.AcType = AT.Code" &
                       " and AM.Basetype = AT.BaseType" &
                       " and AM.currencyCode = AT.CurrencyCode" &
                       " and AT.Code between " & sAcType & " and " & eAcType)

            stb.Append(" And AM.BranchCode = BM.Code And BM.Code Between " & sBranch & " And " & eBranch)
            stb.Append(" and A.CustomerNumber between " & mlngStCustNo & " and " & mlngEnCustNo)
            stb.Append(" and A.AlertType= AP.AlertType ")
            stb.Append(" And " & ISNULL_FUNC & "(A.EmailAlert,0) = 1  ")


            If sAcNo > 0 AndAlso eAcNo > 0 Then
                stb.Append(" And AM.ACNo between " & sAcNo & " and " & eAcNo)
            End If


            If alertType > 0 Then
                stb.Append(" and A.Alerttype=" & alertType)
            End If


            ' For email, Case 1 keeps rows with a sent date and Case 3 keeps rows without one.
            ' Cases 2 and 4 add no condition, so every email row in range is kept.
            Select Case iStatus
                Case 1
                    stb.Append(" And A.EmailSentDate Is Not Null ")
                Case 2

                Case 3

                    stb.Append(" And A.EmailSentDate Is Null ")

                Case 4

            End Select
            ' This raw EntryDate range applies on both engines, on top of any staging filter.
            stb.Append(" And A.EntryDate Between '" & GetDateStringForSQL(SDate, False) & "' And '" & GetDateStringForSQL(EDate, False) & "'")



            ' The statement branch is controlled by the bankNature parameter, not by the
            ' getBankNature value used for email staging.
            If bankNature <> 19 Then


                stb.Append(" Union All ")

                Select Case DBType
                    Case DataBaseTypeEnum.SQLSERVER

                        ' Stages statement history by statement date only. The account, branch and
                        ' customer limits come from the WHERE clause below.
                        strDbNameFOR_STAT = "#STATEMENT" & Now.ToString("hhmmssff") & Int(Rnd() * 1000) & TerminalId
                        str2.Append("select * into " & strDbNameFOR_STAT & " from StatementByEmailHistory " & " where ")
                        str2.Append(" StatementDate " & "Between '" & GetDateStringForSQL(SDate, False) & "' And '" & GetDateStringForSQL(EDate, False) & "'")
                        ExecuteQuery(str2.ToString, False, 180)
                        str2.Length = 0

                        ' In a union the column names come from the first branch, so the alias
                        ' BanchName here does not rename the BranchName column.
                        stb.Append(" Select SH.StatementDate As TrnDate,BM.Code BrCode, BM.Name As BanchName, AT.AlphaCode As AccountType, ")
                        stb.Append(" AM.CustomerNumber,AM.Acno,'' AlertType,'N' MobileAlert,'N' EmailAlert,'Y' EStateAlert, ")
                        stb.Append(" '' MobileNumber,'' MMessage,'' MStatus, '' EmailAddress,NULL EmailSentDate,'' ESentStatus ,'' SentRemarks,")
                        ' Status 0 means success, and a null status is treated as 1, which is
                        ' shown as "Failed". A missing send date falls back to the statement date.
                        stb.Append(" SH.StatementDate EStatementDate,isnull(SH.EmailSenddate,SH.StatementDate) EStatementSendDate,Case isnull(SH.Status,1) When 0 Then 'Successfull' Else 'Failed' End EStatementStatus ")

                    Case DataBaseTypeEnum.Oracle
                        strDbNameFOR_STAT = "StatementByEmailHistory"
                        str2.Length = 0

                        stb.Append(" Select SH.StatementDate As TrnDate,BM.Code BrCode, BM.Name As BanchName, AT.AlphaCode As AccountType, ")
                        stb.Append(" AM.CustomerNumber,AM.Acno,NULL AlertType,'N' MobileAlert,'N' EmailAlert,'Y' EStateAlert, ")
                        stb.Append(" NULL MobileNumber,NULL MMessage,NULL MStatus, NULL EmailAddress,CAST(NULL AS DATE) EmailSentDate,NULL ESentStatus ,NULL SentRemarks,")
                        stb.Append(" SH.StatementDate EStatementDate,nvl(SH.EmailSenddate,SH.StatementDate) EStatementSendDate,Case nvl(SH.Status,1) When 0 Then 'Successfull' Else 'Failed' End EStatementStatus ")
                End Select

                stb.Append(" From " & strDbNameFOR_STAT & "  SH, BranchMaster BM, AccountType AT, Accounts AM ")
                ' Statement rows join on account number alone, with no AlertParametersNew join.
                ' The alertType filter is therefore never applied to them, and the customer range
                ' is checked against Accounts.
                stb.Append(" Where SH.AcNo = AM.Acno And AM.AcType = AT.Code And AM.BranchCode = BM.Code  and AM.Basetype = AT.BaseType and AM.currencyCode = AT.CurrencyCode and AT.Code between " & sAcType & " and " & eAcType)
                stb.Append(" and AM.CustomerNumber between " & mlngStCustNo & " and " & mlngEnCustNo)

                stb.Append(" And AM.BranchCode = BM.Code And BM.Code Between " & sBranch & " And " & eBranch)
                stb.Append(" And SH.StatementDate Between '" & GetDateStringForSQL(SDate, False) & "' And '" & GetDateStringForSQL(EDate, False) & "'")

                If sAcNo > 0 AndAlso eAcNo > 0 Then
                    stb.Append(" And AM.ACNo between " & sAcNo & " and " & eAcNo)
                End If

                'Show Successfull / Failed
                Select Case iStatus
                    ' Cases 3 and 4 add nothing, so "not yet sent" lists every statement row in
                    ' range. Case 2 counts any status other than 0, including null, as failed.
                    Case 3
                    Case 4
                    Case 1
                        stb.Append("  And " & ISNULL_FUNC & "(SH.Status,1) = 0 ")
                    Case 2
                        stb.Append(" And " & ISNULL_FUNC & "(SH.Status,1) <> 0 ")
                End Select

            End If


            ' Sorts the whole union by the first branch's TrnDate alias, which mixes SMS, email
            ' and statement rows by date.
            stb.Append(" Order by TrnDate")

            ' Writes the full SQL text to the log before it runs.
            AddToLog("getSMSEmailDetailReport", stb.ToString)
            mDt = OpenDataTable(stb.ToString, "", True)
            ' No rows: the caller gets Nothing with blndata False. The Finally block still runs.
            If mDt.Rows.Count <= 0 Then

                blndata = False

                getSMSEmailDetailReport = Nothing

                Exit Function

            End If

            ' The union's columns must match the fields of the template's first table.
            objReport.m_Report.Database.Tables(0).SetDataSource(mDt)

            ' A text object missing from the template is ignored here, so the report is still
            ' returned without that heading.
            Try
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = mRptHead
                ' The date comes from the working date passed in, while the time comes from the
                ' system clock.
                CType(objReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserId & " / " & TerminalId
            Catch ex As Exception
            End Try
            blndata = True

            getSMSEmailDetailReport = objReport.m_Report


        Catch ex As Exception

            ' Every failure, including staging query errors, is rethrown wrapped with this
            ' method's name.
            Throw LANVOVEXError(ex, "getSMSEmailDetailReport", g_modName, True)

        Finally

            stb = Nothing

            ' Clears the table's rows on every exit path. The report already returned is
            ' unaffected, because it was given the data source before this runs.
            If Not IsNothing(mDt) Then
                mDt.Rows.Clear()
                mDt = Nothing
            End If

        End Try
    End Function


    ''' <summary>
    ''' Lists deposit receipts and payments per agent for a date range. mShowDepwise switches from
    ''' the per-agent template 13523 to the per-deposit template 13679. When mZeroTrn is False,
    ''' agents with no movement are hidden.
    ''' </summary>
    Public Function GetDailyAgentRecPayRep(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mBranchCode As Integer, ByVal mworkingdate As Date, ByVal userid As String, ByVal terminalid As Integer, ByVal mZeroTrn As Boolean, ByVal strTitle As String, Optional ByVal mShowDepwise As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim Qry, where As String
        Dim mDt As New DataTable
        Dim objReport As New clsCallReport
        Try

            ' For the head office branch, where stays Nothing. VB concatenation treats Nothing as
            ' an empty string, so no branch filter is added.
            If Not (mBranchCode = HOBRANCHCODE) Then
                where = " and a.branchcode=" & mBranchCode
            End If
            ' #tmp holds authorised transactions with status 0 on deposit schemes (SchemeNature
            ' 'D'), where type is below 26 or null. Each is joined to its deposit for agent and
            ' maturity date.
            Qry = "select m.branchcode,m.acno,m.amount,m.crdr,m.trndate,d.agent," &
                  "d.MaturityDate,m.VoucherType into #tmp " &
                  " from dailytransactions m,Accounts a,AccountType at, DepositMaster d " &
                  " where m.Acno=a.Acno and a.Acno=d.Acno and m.trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'" &
                  " and m.depositnumber=d.DepositNumber and a.Actype=at.Code and a.CurrencyCode=at.CurrencyCode " &
                  " and at.SchemeNature='D'  and m.authorised=1 and m.status=0 and (m.type<26 or m.type is null) " &
                  " and m.branchcode=a.BranchCode " & where
            ExecuteQuery(Qry, False, 180)


            ' The monthly transactions table is added only when the range starts before the
            ' working date.
            If mFromDate < mworkingdate Then
                Qry = "Insert into #tmp select m.branchcode,m.acno,m.amount,m.crdr,m.trndate,d.agent," &
                  "d.MaturityDate,m.VoucherType " &
                  " from monthlytransactions m,Accounts a,AccountType at, DepositMaster d " &
                  " where m.Acno=a.Acno and a.Acno=d.Acno and m.trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'" &
                  " and m.depositnumber=d.DepositNumber and a.Actype=at.Code and a.CurrencyCode=at.CurrencyCode " &
                  " and at.SchemeNature='D'  and m.authorised=1 and m.status=0 and (m.type<26 or m.type is null) " &
                  " and m.branchcode=a.BranchCode " & where
                ExecuteQuery(Qry, False, 180)
            End If

            ' Withdrawals with voucher type 95 made before maturity are flagged 1. Other rows stay
            ' null, which is why the Payment sum accepts null or 0.
            ExecuteQuery("alter table  #tmp add ispremature tinyint", False, 180)
            ExecuteQuery("Update #tmp set ispremature=1 where VoucherType=95 and TrnDate<MaturityDate", False, 180)

            ' One row per branch, account and agent. The zero money defaults are replaced by the
            ' sum subqueries below, which give null when no transactions match.
            Qry = "select agent,branchcode,acno, cast(null as money) as opbal,cast(0 as money) as Received," &
                "cast(0 as money) as Payment,cast(0 as money) as prmPayment,cast(null as money) as closebal " &
                " into #tmp2 from #tmp group by branchcode,acno,agent"
            ExecuteQuery(Qry, False, 180)

            ' Adds every deposit of agents missing from #tmp2, so agents with no activity still
            ' appear. Accounts without activity that belong to agents already present are not
            ' added.
            Qry = "insert into #tmp2 (agent,branchcode,acno) select d.agent,d.branchcode,d.acno from DepositMaster d" &
                " where d.Agent not in (select agent from #tmp2)"
            If Not (mBranchCode = HOBRANCHCODE) Then
                Qry = Qry & " and d.branchcode=" & mBranchCode
            End If
            ExecuteQuery(Qry, False, 180)

            ' Supports the correlated updates on account and branch that follow.
            ExecuteQuery("Create index ix_tmp2 on #tmp2 (acno,branchcode)", False, 180)

            ' First choice for opening balance: the openingbalance of the earliest balance row on
            ' or after mFromDate. With balance rows on days 3 and 10 and a from-day of 5, day 10's
            ' opening balance is used.
            Qry = " Update #tmp2 set opbal=(select b.openingbalance from balances b where b.acno=#tmp2.acno and" &
                " b.branchcode=#tmp2.branchcode and b.trndate=(select MIN(trndate) from balances b1 where b1.acno=b.Acno" &
                " and b1.BranchCode=b.Branchcode and b1.TrnDate>='" & GetDateStringForSQL(mFromDate, False) & "')) where opbal is null "
            ExecuteQuery(Qry, False, 180)

            ' Second choice, only for rows still null: the closingbalance of the latest balance
            ' row before mFromDate.
            Qry = " Update #tmp2 set opbal=(select b.closingbalance from balances b where b.acno=#tmp2.acno and" &
                " b.branchcode=#tmp2.branchcode and b.trndate=(select MAX(trndate) from balances b1 where b1.acno=b.Acno" &
                " and b1.BranchCode=b.Branchcode and b1.TrnDate<'" & GetDateStringForSQL(mFromDate, False) & "')) where opbal is null "
            ExecuteQuery(Qry, False, 180)

            ' Last fallback for accounts with no balance rows: the opening balance stored on
            ' Accounts.
            Qry = " Update #tmp2 set opbal=(select b.openingbalance from accounts b where b.acno=#tmp2.acno) where opbal is null "
            ExecuteQuery(Qry, False, 180)

            ' crdr values below 4 count as receipts, and values above 3 count as payments. The
            ' sums match on account number only, not on branch.
            Qry = " Update #tmp2 set Received=(select sum(t.Amount) from #tmp t where t.acno=#tmp2.acno and t.crdr<4 ) "
            ExecuteQuery(Qry, False, 180)

            Qry = " Update #tmp2 set Payment=(select sum(t.Amount) from #tmp t where t.acno=#tmp2.acno and t.crdr>3" &
                  " and (t.ispremature is null or t.ispremature=0) ) "
            ExecuteQuery(Qry, False, 180)

            Qry = " Update #tmp2 set prmPayment=(select sum(t.Amount) from #tmp t where t.acno=#tmp2.acno and" &
                  " t.crdr>3 and t.ispremature=1) "
            ExecuteQuery(Qry, False, 180)

            ' ISNULL treats missing parts as zero. For example, opbal 1000, Received 200, Payment
            ' null and prmPayment 50 give 1150.
            Qry = " Update #tmp2 set closebal=ISNULL(opbal,0) + ISNULL(Received,0) - ISNULL(Payment,0) " &
                 " - ISNULL(prmPayment,0) "
            ExecuteQuery(Qry, False, 180)

            If mShowDepwise Then
                ' Per-deposit rows: each #tmp2 account is joined to its agent and to its account
                ' name.
                Qry = " select g.code,g.AgentName Name,t.opbal,t.Received,t.Payment,t.prmpayment,t.closebal,t.acno,a.Name as AcName " &
                   " from dailyagent g inner join #tmp2 t on g.Code=t.Agent"
                ' In an inner join this ON condition acts as a filter. A row is dropped only when
                ' all three movement sums are null.
                If Not mZeroTrn Then
                    Qry = Qry & " and (t.Received is not null or t.Payment is not null or t.prmpayment is not null)"
                End If
                Qry = Qry & " inner join Accounts a on t.acno=a.acno "
                Qry = Qry & " order by g.code,a.acno"
                mDt = OpenDataTable(Qry, "", True)
                If objReport.GetReport(13679, RptFileTypeEnum.frptr, True) = False Then Return Nothing
            Else
                ' Per-agent totals. SUM skips nulls and gives null when an agent has no movement
                ' at all, so the zero-transaction filter still works after grouping.
                Qry = " select g.code,g.AgentName Name,t.opbal,t.Received,t.Payment,t.prmpayment,t.closebal" &
                   " from dailyagent g inner join " &
                   " (select agent,SUM(opbal) as opbal, SUM(Received) as Received, SUM(Payment) Payment," &
                   " SUM(prmpayment) as prmpayment, SUM(closebal) as closebal from  #tmp2 " &
                   " group by agent) t on g.Code=t.Agent "
                If Not mZeroTrn Then
                    Qry = Qry & " and (t.Received is not null or t.Payment is not null or t.prmpayment is not null)"
                End If
                Qry = Qry & " order by g.code"
                mDt = OpenDataTable(Qry, "", True)

                If objReport.GetReport(13523, RptFileTypeEnum.frptr, True) = False Then Return Nothing
            End If

            ' The template is already loaded here. With no rows the caller gets Nothing and
            ' blnData False.
            If mDt Is Nothing OrElse mDt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' Unlike the alert report, these text objects are set without an inner Try. A missing
            ' object therefore raises an error through LANVOVEXError.
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), TextObject).Text = strTitle
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), TextObject).Text = userid & " / " & terminalid

            ' Binds the data only after the text objects are set. Any error before this point
            ' leaves blnData unchanged.
            objReport.m_Report.Database.Tables(0).SetDataSource(mDt)
            blnData = True

            Return objReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDailyAgentRecPayRep", g_modName, True)
        Finally
            ' cnClose runs on every exit, including the early Return Nothing paths and rethrown
            ' errors.
            cnClose()
        End Try
    End Function

End Class
