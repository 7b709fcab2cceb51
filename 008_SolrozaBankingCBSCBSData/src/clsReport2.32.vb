' Builds deposit scroll reports as Crystal Reports documents for a range of account numbers,
' deposit dates and maturity dates, picking the query and the layout by a mode number. Every mode
' except 12 follows the same path: load a numbered layout through clsCallReport.GetReport, build
' one SQL string from shared helpers (GetIsNullForSQL, GetDateStringForSQL, DBType, HOBRANCHCODE),
' log it with AddToLog, read it with OpenDataTable, bind the rows to the layout's first table,
' then fill named header text objects from gStrRepHeader and the parameters. Mode 2, for past
' dates, and modes 10 and 11 first copy transactions into a work table that the main query then
' joins, and the Finally block drops the modes 10 and 11 table. Option Strict Off is what allows
' the implicit Date-to-String conversions and the late-bound indexing of Split results used below.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class ClsReport2
    Inherits clsCommon
    ''' <summary>
    ''' Builds the scroll report chosen by mintExceptionRep, which supports modes 1–13 and 17; any
    ''' other value returns Nothing. The result comes back with its data source and header texts
    ''' set. blndata is set to True only when a report is returned through the common exit.
    ''' </summary>
    Public Function GetScrollReport(ByRef blndata As Boolean, ByVal mintExceptionRep As Short, ByVal mdblStAcNo As Long, ByVal mdblEndAcNo As Long, ByVal mvrstDepostiDate As Date, ByVal mvrEndDepositDate As Date, ByVal mvrStMatureDate As Date, ByVal mvrEndMatureDate As Date, ByVal mintCloseAccount As Short, ByVal mIntTableCode As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mCurrencyCode As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        '''<Summary>
        '''This Function is for Generating scroll reports as per parameters being passed
        '''</Summary>
        '''<Param Name="blndata"></Param>type boolean
        '''<Param Name="mintExceptionRep"></Param>type short
        '''<Param Name="mdblStAcNo"></Param>type long
        '''<Param Name="mdblEndAcNo"></Param>type long
        '''<Param Name="mvrstDepostiDate"></Param>type date
        '''<Param Name="mvrEndDepositDate"></Param>type date
        '''<Param Name="mvrStMatureDate"></Param>type date
        '''<Param Name="mvrEndMatureDate"></Param>type date
        '''<Param Name="mintCloseAccount"></Param>type short
        '''<Param Name="mIntTableCode"></Param>type short
        Dim rsReport As New DataTable
        ' rsReport1 is used only by mode 7, as the raw query result before it is reshaped into
        ' rsReport.
        Dim rsReport1 As New DataTable
        ' The report loader shared by every mode except 12. Each mode calls GetReport with its own
        ' layout number, and only when that call returns True are obj.m_Report's tables and header
        ' objects touched. That order gives the query result a loaded layout to bind to.
        Dim obj As New clsCallReport
        ' Fetched for every mode but read only in mode 2. There a value of 11 drops the
        ' VoucherType <> 1 test, both from the join on the transaction table and from the same-day
        ' WHERE clause.
        Dim mBankNature As Short
        ' strBankNature is a status suffix that modes 1 and 5 each shape differently.
        ' mstrCustomCondition carries the final SQL in modes 1, 2, 10 and 11; the other query
        ' modes build their SQL in bankCondition instead.
        Dim strBankNature, mstrCustomCondition As String
        ' Starts empty because modes 10 and 11 splice it into the work-table query whether or not
        ' a branch filter was set, and an empty string adds nothing there. Every other mode
        ' overwrites it with a whole SELECT statement.
        Dim bankCondition As String = ""
        ' Starts empty so that head office runs, which never set a branch test, append nothing
        ' when it is concatenated onto the end of a WHERE clause.
        Dim branch_code As String = ""
        ' Stays empty unless a mode fills it from the maturity range. Modes 2, 4, 10, 11, 13 and
        ' 17 never do, so mode 2's Text19 header begins directly with ", Taken As On".
        Dim mcriteria As String = ""
        Dim mTempTbl As String
        ' Used only in mode 2, to name the transaction source for the historical half of the
        ' query. When the start date is the working date that half is never built, so the
        ' Dailytransactions value assigned in that case is not read.
        Dim mTrnTbl As String
        ' StrOldDesc and StrNewdesc are declared as Object to hold the array returned by Split,
        ' indexed late-bound in mode 7.
        Dim StrOldDesc As Object
        Dim StrNewdesc As Object
        ' One Try covers every mode. An exception from building the SQL, running the query,
        ' copying rows in mode 7 or driving the report engine reaches the single Catch. The
        ' Finally drop runs on success, on any Exit Function and on error alike.
        Try
            ' Setting Nothing first means every early Exit Function returns Nothing, not a partly
            ' built report.
            GetScrollReport = Nothing
            ' Called before any mode is checked, so its lookup runs even for modes that ignore the
            ' result, including an unsupported mode number.
            mBankNature = getBankNature()
            ' Both values end with ")". That closes the bracket opened in the mode 1 condition, so
            ' the two strings must change together.
            If mintCloseAccount = 1 Then
                ' GetIsNullForSQL is placed straight before an argument list, so it supplies the
                ' null-replacement function name for the current database. With it a null status
                ' counts as 0 and matches neither the =1 nor the =9 test.
                strBankNature = " or " & GetIsNullForSQL() & "(a.status,0)=9)"
            Else
                ' A lone ")" keeps the bracket balanced when closed accounts are not wanted. Mode
                ' 5 overwrites both forms before using them, and no mode other than 1 and 5 reads
                ' this value.
                strBankNature = ")"
            End If
            ' Mode 1 lists deposits opened in the deposit-date range whose own status is 1, each
            ' joined to its account, its scheme and the account's operator and supervisor users.
            If mintExceptionRep = 1 Then
                ' Layout 21. If it fails to load, control skips this whole block and reaches the
                ' common exit without running any query.
                If obj.GetReport(21, RptFileTypeEnum.File, True) = True Then
                    If mBranchCode <> HOBRANCHCODE Then
                        ' The test goes into branch_code, which is pasted after the deposit-date
                        ' test at the very end of the SELECT, so it must begin with " and ". Any
                        ' branch other than the head office code limits the rows to that branch;
                        ' head office sees every branch.
                        branch_code = " and a.branchcode = " & mBranchCode
                    End If
                    ' Trim turns the Date into its text form, which is never empty. So the
                    ' maturity range is always added here, and a caller wanting no maturity limit
                    ' has to pass a range wide enough to cover every deposit.
                    If Not (Trim(mvrStMatureDate) = "") And Not (Trim(mvrEndMatureDate) = "") Then
                        ' branch_code carries every extra filter for the query, not just the
                        ' branch: here the maturity range is appended to it.
                        branch_code = branch_code & " and A.MaturityDate" & " between '" & GetDateStringForSQL(mvrStMatureDate, False) & "' and '" & GetDateStringForSQL(mvrEndMatureDate, False) & "'"
                        ' Mode 1 builds this criteria text with GetDateStringForSQL, so the title
                        ' shows the SQL date text. Modes 3, 6 and 7 format the maturity dates
                        ' differently.
                        mcriteria = " Deposit matured between date " & GetDateStringForSQL(mvrStMatureDate, False) & " And " & GetDateStringForSQL(mvrEndMatureDate, False)
                    End If
                    ' The users joins are inner joins on the account's operator and supervisor
                    ' codes, so an account whose codes have no users row drops out of the report.
                    ' Account and date bounds use BETWEEN, which includes both ends: accounts 100
                    ' to 200 take 100 and 200 themselves. The scheme must match on the accounttype
                    ' code and on the currency, compared case-insensitively.
                    bankCondition = " select a.acno as macno, a.branchcode,b.alphacode as mactype, " &
                                        "c.customernumber,c.name, a.periodmonth, a.perioddays, " &
                                        " a.depositamount, a.interestrate,a.maturityamount, a.maturitydate, " &
                                        "a.receiptnumber, a.DepositNumber ,  u1.alphacode as Operator, u2.alphacode as Supervisor, " &
                                        "c.OpeningDate, a.DepositDate, c.Ledger,b.COde, " &
                                        " b.CurrencyCode ,a.InterestAmount ,a.InterestPaid " &
                                        " from depositmaster a,accounttype b , accounts c, users u1, users u2 where " &
                                        "(a.acno = c.acno  And c.actype = b.code And b.Code = a.scheme) " &
                                        "and c.operator = u1.code and c.supervisor = u2.code " &
                                        " And a.Acno between " & mdblStAcNo & " and " &
                                        mdblEndAcNo & " and UPPER(b.CurrencyCOde) = UPPER(c.CurrencyCOde) " &
                                        " And a.DepositDate Between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " & branch_code
                    ' The default empty code means no currency filter. Any other value limits the
                    ' rows to that one currency.
                    If mCurrencyCode <> "" Then
                        ' Both sides are upper-cased for a case-insensitive currency match. Quotes
                        ' are doubled so the value stays a single SQL string literal.
                        bankCondition = bankCondition & " and UPPER(b.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                    End If
                    ' This opens a parenthesis that strBankNature closes. With mintCloseAccount =
                    ' 1 the condition reads a.Status = 1 and (c.status = 1 or a.status = 9).
                    ' Otherwise it reads a.Status = 1 and (c.status = 1).
                    mstrCustomCondition = bankCondition & " and " & GetIsNullForSQL() & "(a.Status,0) =1  and (" &
                                GetIsNullForSQL() & "(c.status,0)=1" & strBankNature & " "
                    ' Oracle sorts by the select aliases and SQL Server by the underlying columns,
                    ' giving the same order. Any other database type gets no ORDER BY.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' Oracle sorts by scheme alpha code, then deposit date, then account
                        ' number, referring to the select aliases mactype and macno.
                        mstrCustomCondition = mstrCustomCondition & " order by mactype,DepositDate,macno "
                    ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                        mstrCustomCondition = mstrCustomCondition & " order by b.AlphaCode,a.DepositDate,a.acno "
                    End If

                    ' The statement is logged before it runs, tagged with the mode number. The
                    ' exact SQL is therefore on record even when OpenDataTable then throws.
                    AddToLog("GetScrollReport-" & mintExceptionRep, mstrCustomCondition)
                    ' Every mode opens its statement with the same empty second argument and True
                    ' flag.
                    rsReport = OpenDataTable(mstrCustomCondition, "", True)
                    ' If no rows come back, the function returns Nothing and leaves blndata as the
                    ' caller passed it.
                    If rsReport.Rows.Count <= 0 Then
                        ' The Finally block still runs on this Exit Function.
                        Exit Function
                    End If

                    ' The DataTable's column names must match the fields the layout's first table
                    ' expects. The header objects are filled only after the data is bound.
                    obj.m_Report.Database.Tables(0).SetDataSource(rsReport)
                    ' Each header object name must exist in the loaded layout. The first missing
                    ' name throws, the empty Catch swallows it, and any header fields after it in
                    ' the same block are left with their default text.
                    Try
                        ' The object that takes each header text differs from layout to layout, so
                        ' these names are tied to the specific report file.
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' The title reads as the deposit-date range, then the maturity text from
                        ' mcriteria, then "Taken As On" with the working date. Only the first and
                        ' last parts use the fixed dd/MMM/yyyy pattern.
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "New deposit opened from the date : " & mvrstDepostiDate.ToString("dd/MMM/yyyy") & " up to " & mvrEndDepositDate.ToString("dd/MMM/yyyy") & mcriteria & ", Taken As On " & mWorkingDate.ToString("dd/MMM/yyyy")
                        ' System date and time come from the machine clock, not from mWorkingDate,
                        ' so a run for an earlier working date shows both dates. "HH" gives a
                        ' 24-hour time such as 14:05.
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        ' Shows the caller's user id and terminal number joined by a slash, for
                        ' example "User Id : abc/12".
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                    Catch ex As Exception

                    End Try


                    ' The GoTo sends modes 1 to 3 to the common exit. Later modes reach SUBEXIT by
                    ' falling through their End If.
                    GoTo SUBEXIT
                End If
            ElseIf mintExceptionRep = 2 Then
                ' Deposits closed on the working date are only in Dailytransactions. Earlier
                ' closures are read from monthlytrnview rows copied into a temporary table.
                If mvrstDepostiDate = mWorkingDate Then
                    ' Same-day closures are read straight from Dailytransactions. The spaces
                    ' around the name let it be concatenated without extra separators.
                    mTrnTbl = " Dailytransactions "
                Else
                    ' The name combines the time as hhmmss, a random 0–999 and the terminal id, so
                    ' concurrent runs get different tables. For example, 09:30:15, 427 and
                    ' terminal 12 give "#tmpCloseDepReg09301542712". The "#" prefix makes it a SQL
                    ' Server local temporary table.
                    mTrnTbl = "#tmpCloseDepReg" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                    ' The copy keeps rows with crdr above 3 and type below 25 in the account and
                    ' date range, and it drops voucher type 1 outright. So in the historical half
                    ' the mBankNature = 11 exception has no rows to add back. A "#" table is
                    ' visible only inside the SQL Server session that created it, so the join
                    ' further down must run in that same session.
                    ExecuteQuery(" select * into " & mTrnTbl & " from monthlytrnview where crdr > 3 and vouchertype <> 1 and  acno between " & mdblStAcNo & " and " & mdblEndAcNo & " and trndate between  '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "'  and type<25  ", False, 180)
                End If
                ' In the historical half this branch filter sits in the join condition; in the
                ' same-day half it sits in the WHERE clause.
                If mBranchCode <> HOBRANCHCODE Then
                    ' Mode 2's branch test is on the deposit master.
                    branch_code = " and a.branchcode = " & mBranchCode
                End If
                ' Layout 47. Everything from here down to the GoTo runs only when it loads.
                If obj.GetReport(47, RptFileTypeEnum.File, True) = True Then
                    ' The historical half is built whenever the range does not start on the
                    ' working date.
                    If mvrstDepostiDate <> mWorkingDate Then
                        ' The historical query hard-codes ISNULL and reads a "#" table, both SQL
                        ' Server syntax. The net figures work like this: deposit 10000 less part
                        ' withdrawal 2000 shows 8000, and interest paid 500 less tax 50 shows 450.
                        mstrCustomCondition = " select a.acno as macno,b.alphacode as mactype,c.name,periodmonth,a.branchcode,c.customernumber,   perioddays,(ISNULL(depositamount, 0)  -ISNULL(partwithdrawal,0)) as depositamount,interestrate,  maturityamount,  maturitydate,  (select alphacode from users where code = mt.operator) as operator,   (select alphacode from users where code =mt.supervisor) as supervisor, " _
                        & " c.openingdate,depositdate,c.status, a.closingdate as closingdate,  penalamount,  ISNULL(interestpaid, 0)-ISNULL(cummulativetax, 0) as interestpaid,interestamount,c.ledger, " _
                        & " a.DepositNumber , a.ReceiptNumber,  a.closingamount,b.Code,mt.CurrencyCode from depositmaster a  inner join accounts c on a.acno =c.acno and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo & "  and a.status =9 and a.closingdate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " & branch_code & "   inner join accounttype b   on c.actype=b.code and c.currencycode =b.currencycode and b.basetype=6 "
                        ' Here the currency test lands inside the ON clause of the accounttype
                        ' inner join. For an inner join this filters the same rows that a WHERE
                        ' test would.
                        If mCurrencyCode <> "" Then
                            mstrCustomCondition = mstrCustomCondition & " and UPPER(b.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                        End If
                        ' Each closed deposit is paired with its transactions by account and
                        ' deposit number, with no DISTINCT. One deposit with two matching
                        ' transaction rows in the range therefore yields two report rows.
                        mstrCustomCondition = mstrCustomCondition & " inner join  " & mTrnTbl & " mt  on  a.acno =mt.acno and a.depositnumber =mt.depositnumber " _
                        & " and mt.crdr>3 and mt.type<25  and trndate between  '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " _
                        & IIf(mBankNature = 11, "", " and  mt.VoucherType <>1 ")
                    End If
                    ' When the range starts before the working date and ends on it, the historical
                    ' and same-day halves are both built and joined with UNION ALL. If the range
                    ' starts on the working date, only the same-day half runs. If it neither
                    ' starts nor ends on it, only the historical half runs.
                    If mvrstDepostiDate <> mWorkingDate And mvrEndDepositDate = mWorkingDate Then
                        ' UNION ALL keeps every row of both halves and removes no duplicates
                        ' between them.
                        mstrCustomCondition = mstrCustomCondition & " Union all "
                    End If
                    ' Example with a working date on the 15th. A range of the 1st to the 15th
                    ' builds both halves. The 15th to the 15th builds only this same-day half. The
                    ' 1st to the 14th builds only the historical half above.
                    If mvrstDepostiDate = mWorkingDate Or mvrEndDepositDate = mWorkingDate Then
                        ' The same-day half joins Dailytransactions directly and puts the
                        ' closing-date range, status 9 and the optional voucher and branch tests
                        ' in its WHERE clause. Its select list keeps the same columns in the same
                        ' order as the historical half, so the UNION lines up.
                        mstrCustomCondition = mstrCustomCondition & "select a.acno as macno,b.alphacode as mactype,c.name,periodmonth,a.branchcode,c.customernumber,  perioddays,(" & GetIsNullForSQL() & "(depositamount, 0) - " & GetIsNullForSQL() & "(partwithdrawal, 0))  as depositamount,interestrate, " _
                        & " maturityamount,  maturitydate, (select alphacode from users where code = mt.operator) as operator, (select alphacode from users where code =mt.supervisor) as supervisor, " _
                        & " c.openingdate,depositdate,c.status,a.closingdate as closingdate,  penalamount, (" & GetIsNullForSQL() & "(interestpaid, 0) - " & GetIsNullForSQL() & "(cummulativetax, 0)) as interestpaid,interestamount,c.ledger, " _
                        & " a.DepositNumber , a.ReceiptNumber, a.closingamount,b.Code,mt.CurrencyCode " _
                        & " from depositmaster a , accounttype b ,dailytransactions mt ,accounts c where " & IIf(mBankNature = 11, "", " mt.VoucherType <>1 and ") & " b.code = c.Actype and UPPER(b.CurrencyCode) = UPPER(c.CurrencyCode) and a.Scheme = b.Code And mt.acno = a.acno And a.acno = c.acno " _
                        & " and mt.depositnumber=a.depositnumber  and mt.crdr>3 and mt.type<25 and trndate between  '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " _
                        & " and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo & " and a.closingdate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' And " & GetIsNullForSQL() & "(a.status,0)=9 " & branch_code
                        ' The currency test is added separately here, because the historical
                        ' half's currency test is already part of its accounttype join.
                        If mCurrencyCode <> "" Then
                            mstrCustomCondition = mstrCustomCondition & " and UPPER(b.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                        End If
                    End If

                    ' In the union case this ORDER BY applies to the whole combined result, not
                    ' only the second SELECT.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' CurrencyCode and closingdate refer to the select-list names, which both
                        ' halves share.
                        mstrCustomCondition = mstrCustomCondition & " order by mactype,macno,CurrencyCode,closingdate"
                    ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                        ' SQL Server sorts by scheme alpha code, account, the transaction's
                        ' currency and the closing date.
                        mstrCustomCondition = mstrCustomCondition & " order by b.AlphaCode,macno,mt.CurrencyCode,closingdate"
                    End If
                    AddToLog("GetScrollReport-" & mintExceptionRep, mstrCustomCondition)

                    rsReport = OpenDataTable(mstrCustomCondition, "", True)
                    If rsReport.Rows.Count <= 0 Then
                        Exit Function
                    End If

                    obj.m_Report.Database.Tables(0).SetDataSource(rsReport)
                    Try
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' Mode 2's title names only the closing-date range. The working date goes
                        ' into the separate Text19 object below.
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit closed from date " & mvrstDepostiDate.ToString("dd/MMM/yyyy") & " up to " & mvrEndDepositDate.ToString("dd/MMM/yyyy")
                        ' mcriteria is never set in mode 2, so this text is ", Taken As On"
                        ' followed by the working date.
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text19"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mcriteria & ", Taken As On " & mWorkingDate.ToString("dd/MMM/yyyy")
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                    Catch ex As Exception

                    End Try

                    GoTo SUBEXIT
                End If
            ElseIf mintExceptionRep = 3 Then
                ' Holds the transaction table name for the first half of the renewal query.
                Dim mMonthlyview As String

                ' Layout 48.
                If obj.GetReport(48, RptFileTypeEnum.File, True) = True Then

                    ' If the range starts on the working date, same-day transactions are read.
                    ' Otherwise the monthly table is used, and the same-day rows are added by the
                    ' union further down.
                    If mvrstDepostiDate = mWorkingDate Then
                        mMonthlyview = "dailytransactions"
                    Else
                        mMonthlyview = "MONTHLYtransactions"
                    End If

                    If mBranchCode <> HOBRANCHCODE Then
                        ' The branch is taken from the new deposit nd, not from the old one.
                        branch_code = " and nd.branchcode = " & mBranchCode
                    End If

                    If Not (Trim(mvrStMatureDate) = "") And Not (Trim(mvrEndMatureDate) = "") Then
                        ' The maturity range is also tested on the new deposit, so renewals are
                        ' filtered by when the renewed deposit matures.
                        branch_code = branch_code & " and nd.maturitydate" & " between '" & GetDateStringForSQL(mvrStMatureDate, False) & "' and '" & GetDateStringForSQL(mvrEndMatureDate, False) & "' "
                        mcriteria = " Deposit matured between date " & mvrStMatureDate.ToString("dd/MMM/yyyy") & " And " & mvrEndMatureDate.ToString("dd/MMM/yyyy") & ""
                    End If
                    ' A renewal is matched as follows: the new deposit nd on the same account
                    ' points to the old deposit od through OldDepositNumber, and nd.renewaldate
                    ' equals od.closingdate. The old deposit must have a debit transaction with
                    ' voucher type 81 in the range. DISTINCT removes repeats when several
                    ' transactions match one pair.
                    bankCondition = " select distinct nd.acno as nacno,b.alphacode as nactype,c.status," _
                                    & " c.name,nd.periodmonth,nd.perioddays,nd.depositamount as newdepositamount," _
                                    & " nd.interestrate as newinterestrate,nd.maturityamount,nd.maturitydate, " _
                                    & " nd.receiptnumber as newreceiptnumber,nd.depositnumber as newdepositnumber,c.operator, c.supervisor,nd.depositdate as newdepositdate, " _
                                    & " c.ledger,od.acno AS oacno,b.alphacode AS oactype,od.depositnumber,od.receiptnumber, " _
                                    & " od.depositamount,od.depositdate,od.interestrate,nd.acno,od.acno as OldAcno,op.alphacode as opr, " _
                                    & " sp.alphacode as sup ,c.CurrencyCode,mt.BranchCode  from depositmaster nd,depositmaster od,accounttype b," & mMonthlyview & " mt ,accounts c,users op,users sp" _
                                    & " Where UPPER(b.CurrencyCode) = UPPER(c.CurrencyCode) and  nd.scheme = b.Code And nd.acno = mt.acno  and nd.acno =c.acno and mt.operator=op.code and mt.supervisor=sp.code " _
                                    & " and od.scheme= b.code and od.acno = mt.acno and od.acno =c.acno and  " _
                                    & "((nd.renewaldate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' " _
                                    & " and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' and  " & GetIsNullForSQL() & "(nd.status,0) in (2,3) and mt.acno=nd.acno) or (od.acno=mt.acno and od.closingdate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' " _
                                    & " and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' and " & GetIsNullForSQL() & "(od.status,0)=9)) " _
                                    & " and nd.renewaldate=od.closingdate and nd.OldDepositNumber=od.DepositNumber and (od.scheme = b.Code or nd.scheme=b.code)  and " & GetIsNullForSQL() & "(mt.status,0)=0 and mt.trndate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " _
                                    & " and (  (od.acno=mt.acno and od.depositnumber=mt.depositnumber and crdr>3 and mt.VoucherType=81)) and od.acno=nd.acno " _
                                    & " and nd.acno between " & mdblStAcNo & " and " & mdblEndAcNo & branch_code
                    ' The currency test is on b. Both deposits join to this single scheme row,
                    ' through nd.scheme = b.Code and od.scheme = b.code, so the old and new
                    ' deposits must share one scheme.
                    If mCurrencyCode <> "" Then
                        bankCondition = bankCondition & " and UPPER(b.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                    End If


                    ' Same union rule as mode 2: the same-day half is added only when the range
                    ' starts before the working date and ends on it.
                    If mvrstDepostiDate <> mWorkingDate And mvrEndDepositDate = mWorkingDate Then
                        ' The same-day half repeats the first half's conditions against
                        ' dailytransactions. Its own DISTINCT does not remove rows that also
                        ' appear in the first half, because UNION ALL keeps both.
                        bankCondition = bankCondition & " union all "
                        ' Apart from the transaction table, this SELECT must keep the same columns
                        ' in the same order as the first half.
                        bankCondition = bankCondition & " select distinct nd.acno as nacno,b.alphacode as nactype," _
                                        & "c.status," _
                                        & "  c.name,nd.periodmonth,nd.perioddays,nd.depositamount as newdepositamount," _
                                        & "nd.interestrate as newinterestrate,nd.maturityamount,nd.maturitydate, " _
                                        & " nd.receiptnumber as newreceiptnumber,nd.depositnumber as newdepositnumber,c.operator,c.supervisor,nd.depositdate as newdepositdate, " _
                                        & " c.ledger,od.acno AS oacno,b.alphacode AS oactype,od.depositnumber,od.receiptnumber, " _
                                        & " od.depositamount,od.depositdate,od.interestrate,nd.acno,od.acno as OldAcno,op.alphacode as opr,sp.alphacode as sup ,c.CurrencyCode,mt.BranchCode  from depositmaster nd,depositmaster od,accounttype b,dailytransactions mt ,accounts c,users op,users sp " _
                                        & " Where nd.scheme = b.Code And nd.acno = mt.acno and UPPER(b.CurrencyCode) = UPPER(c.CurrencyCode) " _
                                        & " and nd.acno =c.acno and mt.operator=op.code and mt.supervisor=sp.code " _
                                        & " and od.scheme= b.code and od.acno = mt.acno " _
                                        & " and od.acno =c.acno and ((nd.renewaldate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' " _
                                        & " and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' and " & GetIsNullForSQL() & "(nd.status,0) in (2,3) and mt.acno=nd.acno) or (od.acno=mt.acno and od.closingdate between '" & GetDateStringForSQL(mvrstDepostiDate, False) _
                                        & "'  and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' and " & GetIsNullForSQL() & "(od.status,0)=9))  and nd.renewaldate=od.closingdate and nd.OldDepositNumber=od.DepositNumber and (od.scheme = b.Code or nd.scheme=b.code) and " & GetIsNullForSQL() & "(mt.status,0)=0 and mt.trndate between '" & GetDateStringForSQL(mvrstDepostiDate, False) _
                                        & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "'  and ((od.acno=mt.acno and od.depositnumber=mt.depositnumber and crdr>3 and mt.VoucherType=81)) and od.acno=nd.acno " _
                                        & " and nd.acno between " & mdblStAcNo & " and " & mdblEndAcNo & branch_code
                        If mCurrencyCode <> "" Then
                            bankCondition = bankCondition & " and UPPER(b.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                        End If
                    End If
                    ' The renewal query has no ORDER BY, so the database returns its rows in no
                    ' guaranteed order.
                    AddToLog("GetScrollReport-" & mintExceptionRep, bankCondition)
                    rsReport = OpenDataTable(bankCondition, "", True)
                    If rsReport.Rows.Count <= 0 Then
                        Exit Function
                    End If

                    obj.m_Report.Database.Tables(0).SetDataSource(rsReport)
                    Try
                        ' In this layout the bank header goes into the object named txtRepTitle,
                        ' and the report title goes into Text28.
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text28"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit renewal between the date " & mvrstDepostiDate.ToString("dd/MMM/yyyy") & " And " & mvrEndDepositDate.ToString("dd/MMM/yyyy") & mcriteria & ", Taken As On " & mWorkingDate.ToString("dd/MMM/yyyy")
                        ' The system-date text sits in the page footer area here, while modes 1
                        ' and 2 put it in the page header.
                        CType(obj.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("text6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                    Catch ex As Exception

                    End Try

                    GoTo SUBEXIT
                End If
            ElseIf mintExceptionRep = 4 Then
                ' Mode 4 lists conversions: new deposits that are not closed, created from an old
                ' deposit whose deposit date and account number fall in the given ranges. Layout
                ' 212.
                If obj.GetReport(212, RptFileTypeEnum.File, True) = True Then
                    If mBranchCode <> HOBRANCHCODE Then
                        ' The branch test is on the old deposit a.
                        branch_code = " and a.branchcode = " & mBranchCode
                    End If
                    ' The new deposit b links to the old deposit a through OldAcNo and
                    ' olddepositnumber, with extconvrenind = 4. Both scheme rows c and d must
                    ' equal the account's Actype. Rows are picked by the old deposit's deposit
                    ' date.
                    bankCondition = " select b.depositdate as trndate,b.branchcode," _
                                        & "e.customernumber,  a.acno as OldAcNo,b.acno as newAcNo, a.receiptnumber as OldReceiptNumber,b.receiptnumber as NewReceiptNumber,  " _
                                        & "e.name,c.AccountName as OldScheme,d.AccountName as NewScheme, " _
                                        & "b.maturityamount as convMaturityAmount, " _
                                        & " f.alphacode as Opr, g.alphacode as Spr, a.depositamount as OldDepAmt, b.depositamount as newDepAmt, " _
                                        & " a.depositnumber as OldDepNo,b.depositnumber as NewDepNo,c.AlphaCode as AlphaCodeOld,d.AlphaCode as AlphaCodeNew,c.CurrencyCode as  CurrencyCodeOld,d.CurrencyCode as CurrencyCodeNew " _
                                        & "from depositmaster a," _
                                        & " depositmaster b,Accounttype c,Accounttype d, accounts e, users f, users g" _
                                        & " Where c.Code = e.Actype and d.Code = e.Actype and UPPER(c.CurrencyCode) = UPPER(e.CurrencyCode) and UPPER(d.CurrencyCode) = UPPER(e.CurrencyCode)" _
                                        & " and a.acno = b.OldAcNo And a.DepositNumber = b.olddepositnumber " _
                                        & " and a.scheme =c.code and b.scheme =d.code and b.acno = e.acno and e.operator =f.code and e.supervisor =g.code and " _
                                        & " b.extconvrenind =" & 4 & " and " & GetIsNullForSQL & "(b.status,0) <>9 and a.depositdate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " _
                                        & " and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo & branch_code
                    ' The currency test is on c, the old deposit's scheme. c.Code and d.Code must
                    ' both equal the account's Actype, and the two deposits' schemes must equal c
                    ' and d. A row therefore appears only when both deposits carry the account's
                    ' own scheme code.
                    If mCurrencyCode <> "" Then
                        bankCondition = bankCondition & " and UPPER(c.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                    End If
                    ' branch_code already carries the same a.branchcode test. ANDing it again does
                    ' not change the result.
                    If mBranchCode <> HOBRANCHCODE Then
                        bankCondition = bankCondition & " and a.branchcode = " & mBranchCode
                    End If
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' Oracle sorts by the new scheme's alpha code, the old scheme's currency
                        ' and the old account number, using select aliases. SQL Server's list uses
                        ' the new scheme's currency, d.CurrencyCode, instead.
                        bankCondition = bankCondition & " order by AlphaCodeNew,CurrencyCodeOld,OldAcNo "
                    ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                        bankCondition = bankCondition & " order by d.AlphaCode,d.CurrencyCode,a.acno "
                    End If
                    AddToLog("GetScrollReport-" & mintExceptionRep, bankCondition)
                    rsReport = OpenDataTable(bankCondition, "", True)
                    If rsReport.Rows.Count <= 0 Then
                        Exit Function
                    End If
                    obj.m_Report.Database.Tables(0).SetDataSource(rsReport)

                    Try
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' Mode 4's title names the account-number range as well as the
                        ' deposit-date range. The numbers print as plain Long values, for example
                        ' "For A/c No 100 To 200".
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit Converted  For A/c No " & mdblStAcNo & " To " & mdblEndAcNo & " Dep Date " & mvrstDepostiDate.ToString("dd/MMM/yyyy") & " To " & mvrEndDepositDate.ToString("dd/MMM/yyyy") & ", Taken As On " & mWorkingDate.ToString("dd/MMM/yyyy")
                        ' In this layout the system date sits in the page footer.
                        CType(obj.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                    Catch ex As Exception

                    End Try
                Else
                    ' Only mode 4 returns Nothing when the report file cannot be loaded. The other
                    ' modes continue to the common exit.
                    Exit Function
                End If
            ElseIf mintExceptionRep = 5 Then
                ' Mode 5 lists deposits whose overdue date falls in the deposit-date range. Layout
                ' 54.
                If obj.GetReport(54, RptFileTypeEnum.File, True) = True Then

                    If mBranchCode <> HOBRANCHCODE Then
                        branch_code = " and a.branchcode = " & mBranchCode
                    End If
                    ' As in mode 1, the maturity filter is always appended. It narrows both halves
                    ' of the union, because branch_code is concatenated into each one.
                    If Not (Trim(mvrStMatureDate) = "") And Not (Trim(mvrEndMatureDate) = "") Then
                        branch_code = branch_code & " and a.maturitydate" & " between '" & GetDateStringForSQL(mvrStMatureDate, False) & "' and '" & GetDateStringForSQL(mvrEndMatureDate, False) & "' "
                        mcriteria = " Deposit matured between date " & GetDateStringForSQL(mvrStMatureDate, False) & " And " & GetDateStringForSQL(mvrEndMatureDate, False)
                    End If
                    ' Mode 5 replaces strBankNature with a plain AND clause with no bracket,
                    ' because its query does not open one.
                    If mintCloseAccount = 1 Then
                        ' When closed accounts are requested, the deposit's own status must be 9.
                        strBankNature = " and " & GetIsNullForSQL() & "(a.status,0)=9"
                    Else
                        ' Otherwise nothing is added to either half.
                        strBankNature = ""
                    End If
                    ' The first half lists overdue deposits from the master alone. It supplies 0
                    ' as acno and blank operator and supervisor codes so its columns line up with
                    ' the transaction half of the union.
                    bankCondition = "select b.alphacode as mactype,a.acno as macno, a.depositnumber, " _
                                    & " a.receiptnumber, d.name, c.resaddress1, c.resaddress2, c.resaddress3," _
                                    & " c.rescity, c.respin, a.depositamount, " _
                                    & " a.depositdate, a.interestamount, a.interestpaid," _
                                    & " a.maturitydate, a.maturityamount, 0 AS acno, " _
                                    & " a.interestrate,d.ledger, a.overduedate, '' as opr , '' as spr,b.Code,d.CurrencyCode  as CurrencyCode ,d.BranchCOde " _
                                    & " from depositmaster a, accounttype b, customer c, accounts d " _
                                    & " Where " & GetIsNullForSQL() & "(a.status,0) <> 9 and  UPPER(b.CurrencyCode) = UPPER(d.CurrencyCode) and b.Code = d.actype " _
                                    & "and a.acno = d.acno  And  a.scheme = b.code and d.customernumber =c.code  " _
                                    & " and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo & "  and a.overduedate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " & branch_code & strBankNature
                    ' This currency filter applies to the half that reads only the master tables.
                    If mCurrencyCode <> "" Then
                        bankCondition = bankCondition & " and UPPER(b.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                    End If
                    ' The same-day half adds deposits that have a same-day transaction. It fills
                    ' acno, the user codes, currency and branch from that transaction.
                    If mvrstDepostiDate <> mWorkingDate And mvrEndDepositDate = mWorkingDate Then
                        bankCondition = bankCondition & " union all "
                        ' This half keeps only deposits with a dailytransactions row for the same
                        ' deposit number that has crdr above 3, type below 25, status 0 and a date
                        ' in the range. A deposit with two such rows appears twice.
                        bankCondition = bankCondition & " select b.alphacode as mactype,a.acno as macno, a.depositnumber, " _
                                         & " a.receiptnumber, d.name, c.resaddress1, c.resaddress2, c.resaddress3, " _
                                         & " c.rescity, c.respin, a.depositamount, a.depositdate, a.interestamount, " _
                                         & "a.interestpaid, a.maturitydate, a.maturityamount, mt.acno, " _
                                         & " a.interestrate,d.ledger, a.overduedate, u.alphacode as opr , u1.alphacode as spr, b.Code,mt.CurrencyCode as CurrencyCode ,mt.BranchCode" _
                                         & " from depositmaster a, dailytransactions mt,accounttype b, customer c, " _
                                         & " accounts d, users u, users u1 Where UPPER(b.CurrencyCode) = UPPER(d.CurrencyCode) and b.Code =  d.Actype" _
                                         & " and a.acno = d.acno And a.DepositNumber = mt.DepositNumber And a.acno = mt.acno  and a.scheme = b.code and d.customernumber =c.code and mt.operator = u.code and mt.supervisor = u1.code " _
                                         & " and mt.crdr >3 and mt.type <25 and " & GetIsNullForSQL() & "(mt.status,0)=0  and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo & " and mt.trndate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " _
                                         & " and a.overduedate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " & branch_code & strBankNature
                        If mCurrencyCode <> "" Then
                            bankCondition = bankCondition & " and UPPER(b.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                        End If
                    End If
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' Both databases sort by scheme code first, then alpha code, currency and
                        ' account. Oracle uses the aliases mactype and macno.
                        bankCondition = bankCondition & " order by Code,mactype,CurrencyCode,macno "
                    ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                        bankCondition = bankCondition & " order by b.Code,b.AlphaCode,CurrencyCode,a.acno "
                    End If
                    AddToLog("GetScrollReport-" & mintExceptionRep, bankCondition)
                    rsReport = OpenDataTable(bankCondition, "", True)
                    If rsReport.Rows.Count <= 0 Then
                        Exit Function
                    End If
                    obj.m_Report.Database.Tables(0).SetDataSource(rsReport)

                    Try
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit transfer to over due between date " & mvrstDepostiDate.ToString("dd/MMM/yyyy") & " And " & mvrEndDepositDate.ToString("dd/MMM/yyyy") & mcriteria & ", Taken As On " & mWorkingDate.ToString("dd/MMM/yyyy")
                        ' This footer formats the system date as dd/MM/yyyy, while modes 1 to 4
                        ' use dd/MMM/yyyy.
                        CType(obj.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text8"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                    Catch ex As Exception

                    End Try

                End If
            ElseIf mintExceptionRep = 6 Then
                ' Mode 6 lists deposits that are not closed and were opened in the deposit-date
                ' range, with a computed net amount for each. Layout 144.
                If obj.GetReport(144, RptFileTypeEnum.File, True) = True Then


                    If mBranchCode <> HOBRANCHCODE Then
                        branch_code = " and a.branchcode = " & mBranchCode
                    End If
                    If Not (Trim(mvrStMatureDate) = "") And Not (Trim(mvrEndMatureDate) = "") Then
                        ' The maturity range is tested on the deposit, as in mode 1.
                        branch_code = branch_code & " and a.maturityDate" & " between '" & GetDateStringForSQL(mvrStMatureDate, False) & "' and '" & GetDateStringForSQL(mvrEndMatureDate, False) & "' "
                        ' This criteria text leads the title instead of following the date range,
                        ' and it uses dd/MM/yyyy.
                        mcriteria = "Deposit to be Matured  Between " & mvrStMatureDate.ToString("dd/MM/yyyy") & " To " & mvrEndMatureDate.ToString("dd/MM/yyyy")
                    End If

                    ' NetAmt is maturity amount plus interest amount less interest paid, with
                    ' nulls taken as 0. For example, 10000 + 800 − 300 = 10500.
                    bankCondition = " select a.branchcode,b.customerNumber,a.acno,a.depositnumber,a.receiptnumber,b.name as Dname, " _
                                & " a.maturitydate,a.interestrate,a.depositamount,a.depositdate,a.periodmonth,a.perioddays, " _
                                & " a.maturityAmount,a.InterestAmount,a.InterestPaid, " _
                                & " ((" & GetIsNullForSQL() & "(a.maturityAmount, 0) + " & GetIsNullForSQL() & "(a.InterestAmount, 0))- " & GetIsNullForSQL() & "(a.InterestPaid, 0)) as NetAmt, " _
                                & " op.Alphacode as Opr,Sp.Alphacode as SPR,at.AlphaCode,at.CurrencyCode " _
                                & " from depositmaster a,accounts b,users Op,users Sp,AccountType at " _
                                & " Where a.scheme = at.code and at.Code = b.Actype and UPPER(at.CurrencyCode) = UPPER(b.CurrencyCode) and a.acno = b.acno " _
                                & " And b.Operator = op.Code And b.Supervisor = Sp.Code " _
                                & " and " & GetIsNullForSQL() & "(a.status,0)<>9 and a.acno" & " between " & mdblStAcNo & " and " & mdblEndAcNo & " and a.depositdate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " & branch_code
                    ' In this query b is the accounts table, so the test is on the account's
                    ' currency. The join already ties that currency case-insensitively to the
                    ' scheme's currency.
                    If mCurrencyCode <> "" Then
                        bankCondition = bankCondition & " and UPPER(b.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                    End If
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' Oracle sorts by branch, scheme alpha code, currency, customer number and
                        ' account, using unqualified names.
                        bankCondition = bankCondition & " order by branchcode,AlphaCode,CurrencyCode,customerNumber,acno "
                    ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                        bankCondition = bankCondition & " order by a.branchcode,at.AlphaCode,at.CurrencyCode,b.customernumber,a.acno "
                    End If
                    AddToLog("GetScrollReport-" & mintExceptionRep, bankCondition)
                    rsReport = OpenDataTable(bankCondition, "", True)
                    If rsReport.Rows.Count <= 0 Then
                        Exit Function
                    End If
                    obj.m_Report.Database.Tables(0).SetDataSource(rsReport)

                    Try
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mcriteria & " Deposit period between date " & mvrstDepostiDate.ToString("dd/MMM/yyyy") & " To " & mvrEndDepositDate.ToString("dd/MMM/yyyy") & ", Taken As On " & mWorkingDate.ToString("dd/MMM/yyyy")
                        ' Now and Today read the same machine clock. Now is used here only for its
                        ' time part.
                        CType(obj.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                    Catch ex As Exception

                    End Try

                End If
            ElseIf mintExceptionRep = 7 Then
                ' Mode 7 lists deposit extensions recorded in the change history within the range.
                ' Layout 145.
                If obj.GetReport(145, RptFileTypeEnum.File, True) = True Then


                    If mBranchCode <> HOBRANCHCODE Then
                        branch_code = " and a.branchcode = " & mBranchCode
                    End If
                    If Not (Trim(mvrStMatureDate) = "") And Not (Trim(mvrEndMatureDate) = "") Then
                        branch_code = branch_code & " and a.maturityDate" & " between '" & GetDateStringForSQL(mvrStMatureDate, False) & "' and '" & GetDateStringForSQL(mvrEndMatureDate, False) & "' "
                        mcriteria = " Deposit to be Matured  Between " & GetDateStringForSQL(mvrStMatureDate, False) & " To " & GetDateStringForSQL(mvrEndMatureDate, False)
                    End If
                    ' Extensions are read from change history rows with firstcode 3 and the
                    ' caller's table code. The extension date is the correction date.
                    bankCondition = "select a.branchcode,b.customerNumber,a.acno,a.depositnumber,a.receiptnumber,b.name, " _
                                    & " a.depositdate, c.corrdate as extdate,a.depositamount, op.Alphacode as Opr,Sp.Alphacode as SPR, " _
                                    & "c.olddesc,c.newdesc,At.Code,At.AlphaCode,AT.CurrencyCode " _
                                    & " from depositmaster a,accounts b,changehistory c,users Op,users Sp,AccountType At " _
                                    & " Where At.Code = b.Actype and UPPER(b.CurrencyCode) = UPPER(At.CurrencyCode) and a.acno = b.acno And a.acno = c.acno " _
                                    & " And a.DepositNumber = c.DepositNumber And c.Operator = op.Code And c.Supervisor = Sp.Code " _
                                    & " and " & GetIsNullForSQL() & "(a.status,0)<>9 and c.firstcode =" & 3 & " and c.tablecode = " & mIntTableCode & " and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo & " and  c.Corrdate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " & branch_code
                    ' As in mode 6, b is the accounts table here.
                    If mCurrencyCode <> "" Then
                        bankCondition = bankCondition & " and UPPER(b.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                    End If
                    ' There is one ORDER BY for both databases because it uses only
                    ' table-qualified column names.
                    bankCondition = bankCondition & " order by a.branchcode,AT.AlphaCode,At.CurrencyCode,b.customernumber,a.acno "
                    AddToLog("GetScrollReport-" & mintExceptionRep, bankCondition)
                    ' The raw rows land in rsReport1. rsReport stays empty until the loop below
                    ' fills it.
                    rsReport1 = OpenDataTable(bankCondition, "", True)

                    If rsReport1.Rows.Count <= 0 Then
                        ' With no extensions, the reshaped table is never built and Nothing is
                        ' returned.
                        Exit Function
                    End If
                    ' The report layout expects old and new period, maturity and rate values as
                    ' separate columns. The table is therefore built by hand rather than taken
                    ' straight from the query.
                    rsReport.Columns.Add("BranchCode", GetType(Integer))
                    ' acno is stored as Double, while the other numeric keys are Integer. A source
                    ' value outside the Integer range makes the assignment to that column throw.
                    rsReport.Columns.Add("acno", GetType(System.Double))
                    rsReport.Columns.Add("CustomerNumber", GetType(Integer))
                    rsReport.Columns.Add("depositnumber", GetType(Integer))
                    rsReport.Columns.Add("receiptnumber", GetType(String))
                    rsReport.Columns.Add("name", GetType(String))
                    rsReport.Columns.Add("depositdate", GetType(Date))
                    rsReport.Columns.Add("ExtDate", GetType(Date))
                    ' Amounts and rates use Decimal columns, so values copied from the query keep
                    ' their decimal places.
                    rsReport.Columns.Add("DepositAmount", GetType(Decimal))
                    ' Period, maturity and rate columns come in old and new pairs, one pair for
                    ' each field of the caret-delimited text.
                    rsReport.Columns.Add("oldperioddays", GetType(Integer))
                    rsReport.Columns.Add("newperioddays", GetType(Integer))
                    rsReport.Columns.Add("oldperiodmonth", GetType(Integer))
                    rsReport.Columns.Add("newperiodmonth", GetType(Integer))
                    rsReport.Columns.Add("oldmaturityamount", GetType(Decimal))
                    rsReport.Columns.Add("newmaturityamount", GetType(Decimal))
                    rsReport.Columns.Add("oldmaturitydate", GetType(Date))
                    rsReport.Columns.Add("newmaturitydate", GetType(Date))
                    rsReport.Columns.Add("oldintrate", GetType(Decimal))
                    rsReport.Columns.Add("newintrate", GetType(Decimal))
                    rsReport.Columns.Add("OPR", GetType(String))
                    rsReport.Columns.Add("SPR", GetType(String))
                    rsReport.Columns.Add("Code", GetType(Integer))
                    rsReport.Columns.Add("AlphaCode", GetType(String))
                    rsReport.Columns.Add("CurrencyCode", GetType(String))
                    ' datarow walks the query result, and datarow2 is a fresh row of the reshaped
                    ' table for each one. The output therefore has exactly as many rows as the
                    ' query returned.
                    Dim datarow As DataRow
                    Dim datarow2 As DataRow
                    For Each datarow In rsReport1.Rows
                        ' NewRow gives a row with rsReport's columns. It is not part of the table
                        ' until Rows.Add is called.
                        datarow2 = rsReport.NewRow
                        ' DataRow lookups by column name ignore case, so "DepositNumber" finds the
                        ' column added as "depositnumber".
                        datarow2("BranchCode") = datarow("BranchCode")
                        ' These copies rely on the DataTable converting from the query's column
                        ' types. A null source value is stored as DBNull.
                        datarow2("acno") = datarow("acno")
                        datarow2("CustomerNumber") = datarow("CustomerNumber")
                        datarow2("DepositNumber") = datarow("DepositNumber")
                        datarow2("ReceiptNumber") = datarow("ReceiptNumber")
                        datarow2("Name") = datarow("Name")
                        datarow2("depositdate") = datarow("depositdate")
                        datarow2("extdate") = datarow("extdate")
                        datarow2("DepositAmount") = datarow("DepositAmount")
                        ' Olddesc and Newdesc are caret-delimited. By position: 0 is period days,
                        ' 1 is period months, 2 is maturity date, 3 is interest rate and 4 is
                        ' maturity amount. For example, "30^6^d^7.5^10450" gives 30 days, 6
                        ' months, maturity date d, rate 7.5 and amount 10450. A value with fewer
                        ' than five fields raises an index error, which the outer handler wraps. A
                        ' null value fails the conversion to String.
                        StrOldDesc = Split(datarow("Olddesc"), "^")
                        StrNewdesc = Split(datarow("Newdesc"), "^")
                        ' Split always returns strings, so the IsDBNull tests never pick the
                        ' fallback. Val reads the leading number and gives 0 for text that does
                        ' not start with a digit.
                        datarow2("oldperioddays") = Val(IIf(IsDBNull(StrOldDesc(0)) = True, 0, StrOldDesc(0)))
                        ' Val returns a Double, which is converted for the Integer column. So "30"
                        ' becomes 30, and an empty field becomes 0.
                        datarow2("newperioddays") = Val(IIf(IsDBNull(StrNewdesc(0)) = True, 0, StrNewdesc(0)))
                        datarow2("oldperiodmonth") = Val(IIf(IsDBNull(StrOldDesc(1)) = True, 0, StrOldDesc(1)))
                        datarow2("newperiodmonth") = Val(IIf(IsDBNull(StrNewdesc(1)) = True, 0, StrNewdesc(1)))
                        ' Val stops at the first character it cannot read, so "10450" gives 10450
                        ' but "10,450" gives 10.
                        datarow2("oldmaturityamount") = Val(IIf(IsDBNull(StrOldDesc(4)) = True, 0, StrOldDesc(4)))
                        datarow2("newmaturityamount") = Val(IIf(IsDBNull(StrNewdesc(4)) = True, 0, StrNewdesc(4)))
                        ' The maturity date and interest rate are assigned as text. The DataTable
                        ' converts them to Date and Decimal on assignment, so they must parse in
                        ' the current culture or the assignment throws.
                        datarow2("oldmaturitydate") = IIf(IsDBNull(StrOldDesc(2)) = True, "", StrOldDesc(2))
                        ' An empty maturity-date field, as in "30^6^^7.5^10450", cannot convert to
                        ' Date, so the assignment throws.
                        datarow2("newmaturitydate") = IIf(IsDBNull(StrNewdesc(2)) = True, "", StrNewdesc(2))
                        ' A rate such as "7.5" becomes 7.5 in the Decimal column. Text that is not
                        ' a number throws.
                        datarow2("oldintrate") = IIf(IsDBNull(StrOldDesc(3)) = True, "", StrOldDesc(3))
                        datarow2("newintrate") = IIf(IsDBNull(StrNewdesc(3)) = True, "", StrNewdesc(3))
                        ' A null operator or supervisor alpha code is stored as an empty string
                        ' instead of DBNull.
                        datarow2("opr") = IIf(IsDBNull(datarow("opr")) = True, "", datarow("opr"))
                        datarow2("spr") = IIf(IsDBNull(datarow("spr")) = True, "", datarow("spr"))
                        datarow2("Code") = datarow("Code")
                        datarow2("AlphaCode") = datarow("AlphaCode")
                        datarow2("currencycode") = datarow("currencycode")
                        rsReport.Rows.Add(datarow2)
                    Next
                    ' The layout is bound to the reshaped table, not to the raw query result.
                    obj.m_Report.Database.Tables(0).SetDataSource(rsReport)

                    Try
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit Extended  Report Deposit period between date " & mvrstDepostiDate.ToString("dd/MMM/yyyy") & " To " & mvrEndDepositDate.ToString("dd/MMM/yyyy") & mcriteria & ", Taken As On " & mWorkingDate.ToString("dd/MMM/yyyy")
                        CType(obj.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                    Catch ex As Exception

                    End Try

                End If
            ElseIf mintExceptionRep = 8 Then
                ' Mode 8 lists liens on deposits noted or cancelled in the range. Layout 23.
                If obj.GetReport(23, RptFileTypeEnum.File, True) = True Then


                    If mBranchCode <> HOBRANCHCODE Then
                        ' Mode 8 filters branch on the lien row, but filters the maturity range on
                        ' the deposit row.
                        branch_code = " and l.branchcode = " & mBranchCode
                    End If
                    If Not (Trim(mvrStMatureDate) = "") And Not (Trim(mvrEndMatureDate) = "") Then
                        branch_code = branch_code & " and nd.maturityDate" & " between '" & GetDateStringForSQL(mvrStMatureDate, False) & "' and '" & GetDateStringForSQL(mvrEndMatureDate, False) & "' "
                        mcriteria = " Deposit matured between date " & GetDateStringForSQL(mvrStMatureDate, False) & " And " & GetDateStringForSQL(mvrEndMatureDate, False)
                    End If

                    ' The left outer joins keep a lien row even when an operator or supervisor
                    ' code has no user. A lien is listed when either its noting date or its cancel
                    ' date falls in the range.
                    bankCondition = "select l.BranchCode, l.acno,l.depositnumber,l.notingdate,l.amount," _
                                    & " l.remark,l.lienforaccount, " _
                                    & " u1.alphacode as notingopr,u2.alphacode as notingspr,l.canceldate," _
                                    & "l.cancelremark,  can1.alphacode as cancelopr," _
                                    & "can2.alphacode as cancelspr,b.alphacode as mactype,c.name " _
                                    & " ,(select receiptnumber from depositmaster d where d.depositnumber =l.depositnumber" _
                                    & " and l.acno = d.acno) as receiptnumber  , ' ' as lientyp,b.CurrencyCode " _
                                    & " from lien l " _
                                    & " LEFT OUTER JOIN users u1 ON l.notingopr = u1.code " _
                                    & " LEFT OUTER JOIN users u2 ON l.notingspr = u2.code " _
                                    & " LEFT OUTER JOIN users can1 ON l.cancelopr = can1.code " _
                                    & " LEFT OUTER JOIN users can2 ON l.cancelspr = can2.code " _
                                    & " ,accounts c, accounttype b, depositmaster nd " _
                                    & " Where UPPER(b.CurrencyCode) = UPPER(c.CurrencyCode) and b.Code = c.Actype and l.acno = c.acno And c.actype =" _
                                    & " b.code and  l.acno = nd.acno and l.depositnumber = nd.depositnumber and b.basetype = 6 " _
                                    & " and l.acno between " & mdblStAcNo & " and " & mdblEndAcNo & " and (l.notingdate between " _
                                    & "'" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " _
                                    & " or l.canceldate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "')" & branch_code
                    ' The currency test is on the deposit's scheme b.
                    If mCurrencyCode <> "" Then
                        bankCondition = bankCondition & " and UPPER(b.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                    End If
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' Oracle's CurrencyCode and acno refer to select-list names here.
                        bankCondition = bankCondition & " order by mactype,CurrencyCode,acno"
                    ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                        bankCondition = bankCondition & " order by b.AlphaCode,b.CurrencyCode,l.acno"
                    End If

                    AddToLog("GetScrollReport-" & mintExceptionRep, bankCondition)
                    rsReport = OpenDataTable(bankCondition, "", True)

                    ' A lien whose deposit is missing from depositmaster never reaches this check,
                    ' because the join to nd is an inner join.
                    If rsReport.Rows.Count <= 0 Then
                        Exit Function
                    End If
                    obj.m_Report.Database.Tables(0).SetDataSource(rsReport)

                    Try
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text20"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Lien noted/cancell during the period from date " & mvrstDepostiDate.ToString("dd/MMM/yyyy") & " To " & mvrEndDepositDate.ToString("dd/MMM/yyyy") & mcriteria & ", Taken As On " & mWorkingDate.ToString("dd/MMM/yyyy")
                        CType(obj.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("Text7"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text12"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                    Catch ex As Exception

                    End Try
                End If
            ElseIf mintExceptionRep = 9 Then
                ' Mode 9, layout 63. It has no closed-account option: the deposit must have status
                ' 1 and the account any status other than 9.
                If obj.GetReport(63, RptFileTypeEnum.File, True) = True Then

                    If mBranchCode <> HOBRANCHCODE Then
                        ' The branch comes from the deposit row d.
                        branch_code = " and d.branchcode = " & mBranchCode
                    End If
                    If Not (Trim(mvrStMatureDate) = "") And Not (Trim(mvrEndMatureDate) = "") Then
                        branch_code = branch_code & " and d.maturityDate" & " between '" & GetDateStringForSQL(mvrStMatureDate, False) & "' and '" & GetDateStringForSQL(mvrEndMatureDate, False) & "' "
                        mcriteria = " Deposit matured between date " & GetDateStringForSQL(mvrStMatureDate, False) & " To " & GetDateStringForSQL(mvrEndMatureDate, False)
                    End If
                    ' Only deposits with positive interest and a provision date are listed, and
                    ' only where both the deposit and the account are active.
                    bankCondition = "select d.branchcode,d.acno, d.depositnumber, d.scheme, d.receiptnumber, d.depositamount, d.depositdate, d.depositsource," _
                                & " d.periodmonth, d.perioddays, d.interestrate, " _
                                & " d.interestfrequency, d.interestamount, d.interestprovision, d.interestpaid, " _
                                & " d.provisiondate, d.provisionduedate, d.interestpaiddate, d.cummulativetax, " _
                                & " c.name, c.openingdate, d.acno as macno, b.alphacode as mactype,b.CurrencyCode " _
                                & " from depositmaster d, accounttype b, accounts c " _
                                & " where d.acno between " & mdblStAcNo & " and " & mdblEndAcNo & " and  b.Code = c.Actype and " & GetIsNullForSQL() & "(d.interestamount,0) > 0 and " _
                                & " d.provisiondate is not null  and UPPER(b.CurrencyCode) = UPPER(c.CurrencyCode)" _
                                & " and  d.scheme = b.code and d.acno = c.acno  and " & GetIsNullForSQL() & "(c.status,0)<>9 and " _
                                & GetIsNullForSQL() & "(d.status,0) =1 " & branch_code
                    If mCurrencyCode <> "" Then
                        bankCondition = bankCondition & " and UPPER(b.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                    End If
                    ' The deposit-date test is appended after the currency test. All parts are
                    ' ANDed, so their order does not change the result, but this test must come
                    ' before the ORDER BY added next.
                    bankCondition = bankCondition & " and d.depositdate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "'  "
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' There is only one sort key, the scheme alpha code, so rows within a
                        ' scheme come back in no guaranteed order.
                        bankCondition = bankCondition & " ORDER BY mactype"
                    ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                        bankCondition = bankCondition & " ORDER BY b.AlphaCode"
                    End If

                    AddToLog("GetScrollReport-" & mintExceptionRep, bankCondition)
                    rsReport = OpenDataTable(bankCondition, "", True)

                    If rsReport.Rows.Count <= 0 Then
                        Exit Function
                    End If
                    obj.m_Report.Database.Tables(0).SetDataSource(rsReport)

                    Try
                        ' This layout keeps its header objects in the second section (index 1),
                        ' not the first.
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("Text23"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' This title uses dd/MM/yyyy for all three dates.
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("Text11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Interest applied/Paid on Deposit period from : " & mvrstDepostiDate.ToString("dd/MM/yyyy") & " To " & mvrEndDepositDate.ToString("dd/MM/yyyy") & mcriteria & ", Taken As On " & mWorkingDate.ToString("dd/MM/yyyy")
                        ' The footer object is also taken from section index 1 of its area.
                        CType(obj.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(1).ReportObjects("Text21"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System date: " & Today.ToString("dd/MM/yyyy") & " Time: " & TimeOfDay.ToString("HH:mm")
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("Text22"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & "/" & terminalid
                    Catch ex As Exception

                    End Try

                End If

            ElseIf mintExceptionRep = 10 Or mintExceptionRep = 11 Then
                ' Modes 10 and 11 share layout 39 and the same work-table step. They differ only
                ' in the deposit query and in the title and column headings.
                If obj.GetReport(39, RptFileTypeEnum.File, True) = True Then


                    ' bankCondition doubles here as a branch filter with no table alias. It is
                    ' used on the transaction table, while branch_code filters the deposit query.
                    If mBranchCode <> HOBRANCHCODE Then
                        branch_code = " and a.branchcode = " & mBranchCode
                        ' bankCondition is still empty at this point in modes 10 and 11, so head
                        ' office runs get no branch filter on the work table.
                        bankCondition = " and branchcode = " & mBranchCode
                    End If
                    If Not (Trim(mvrStMatureDate) = "") And Not (Trim(mvrEndMatureDate) = "") Then
                        ' No criteria text is built here. The titles below print the maturity
                        ' range directly.
                        branch_code = branch_code & " and a.maturityDate" & " between '" & GetDateStringForSQL(mvrStMatureDate, False) & "' and '" & GetDateStringForSQL(mvrEndMatureDate, False) & "' "
                    End If
                    ' On Oracle the work table is a real table, so any leftover with the same name
                    ' is dropped first. The Finally block drops it again. SQL Server uses a "#"
                    ' session table.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' The "hh" format is the 12-hour clock, so 2:05:09 in the afternoon gives
                        ' "020509". With random value 735 and terminal 12 the name becomes
                        ' "DepositPreMatu02050973512".
                        mTempTbl = "DepositPreMatu" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                        ' Dropping first means the Create Table below does not fail on a name that
                        ' is already in use.
                        DropTableExist(mTempTbl, True)
                    Else
                        mTempTbl = "#DepositPreMatu" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                    End If
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' The work table keeps unreversed, authorised debit transactions in the
                        ' range, excluding types 21 and 26. The deposit queries below join to it
                        ' to get the operator and supervisor.
                        mstrCustomCondition = " Create Table " & mTempTbl & " as select acno,Supervisor,Operator,Depositnumber,Actype,CrDr " _
                                                & " from MonthlyTransactions d where d.crdr > 3  and acno between " & mdblStAcNo & " and " & mdblEndAcNo _
                                                & " " & bankCondition & "  and TrnDate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " _
                                                & " and NVL(Status,0) = 0 and Authorised = 1 and crdr > 3 and Type not in (21,26) "
                        If mCurrencyCode <> "" Then
                            mstrCustomCondition = mstrCustomCondition & " and UPPER(currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                        End If
                    Else
                        ' SELECT INTO creates the "#" table and fills it in one statement on SQL
                        ' Server.
                        mstrCustomCondition = " select acno,Supervisor,Operator,Depositnumber,Actype,CrDr into " & mTempTbl _
                                        & "  from MonthlyTransactions d where d.crdr > 3  and acno between " & mdblStAcNo & " and " & mdblEndAcNo _
                                        & " " & bankCondition & "  and TrnDate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " _
                                        & " and " & GetIsNullForSQL() & "(Status,0) = 0 and Authorised = 1 and crdr > 3 and Type not in (21,26) "
                        If mCurrencyCode <> "" Then
                            ' This branch matches the currency exactly as given, while the Oracle
                            ' branch upper-cases both sides.
                            mstrCustomCondition = mstrCustomCondition & " and currencycode ='" & mCurrencyCode.Replace("'", "''") & "' "
                        End If
                    End If

                    ' The work table must exist before the deposit query below runs, because that
                    ' query joins to it for the operator and supervisor.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ExecuteQuery(mstrCustomCondition, True, 180)
                    Else
                        ExecuteQuery(mstrCustomCondition, False, 180)
                    End If


                    ' Both queries return the same column names, so one layout serves both modes.
                    ' Mode 10 renames closingdate and closingamount to partwithdrawaldate and
                    ' partwithdrawal. For example, a deposit maturing on the 30th and closed on
                    ' the 10th counts as pre-matured.
                    If mintExceptionRep = 10 Then
                        'Pre Matured
                        mstrCustomCondition = " select distinct a.branchcode,c.customernumber,a.acno,a.depositnumber,a.receiptnumber,c.name, " _
                            & " c.openingdate,a.depositamount,a.depositdate,a.periodmonth,a.perioddays, " _
                            & " a.closingdate as partwithdrawaldate,a.closingamount as partwithdrawal,a.interestrate,a.interestpaid, " _
                            & " a.maturityamount,a.maturitydate,u1.alphacode as Opr, u2.alphacode as Spr,b.Code,b.AlphaCode,b.CurrencyCode, a.PrematureRate,a.PrematureAmount " _
                            & " from depositmaster a,accounttype b,users u1 right outer join " & mTempTbl & " d " _
                            & " on d.operator=u1.code left outer join users u2 " _
                            & " on d.supervisor=u2.code , Accounts c Where a.acno = d.acno and c.acno = d.acno and d.Depositnumber = a.Depositnumber " _
                            & " and  b.CurrencyCode = c.CurrencyCode and b.Code = c.Actype and a.Scheme = b.Code And " _
                            & " a.acno = c.acno and a.Scheme = d.Actype   and d.crdr >3 " _
                            & " and a.closingdate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " _
                            & " and (a.closingdate is not null and a.closingdate < a.maturitydate " _
                            & " and " & GetIsNullForSQL() & "(a.status,0)=9) " _
                            & " and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo & branch_code
                        If mCurrencyCode <> "" Then
                            mstrCustomCondition = mstrCustomCondition & " and UPPER(b.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                        End If
                    ElseIf mintExceptionRep = 11 Then
                        ' Part withdrawal
                        mstrCustomCondition = " select  DISTINCT a.branchcode,c.customernumber,a.acno,a.depositnumber," _
                                & " a.receiptnumber,c.name, c.openingdate,a.depositamount,a.depositdate,a.periodmonth,a.perioddays, " _
                                & " a.partwithdrawaldate,a.partwithdrawal,a.interestrate,a.interestpaid, a.maturityamount,a.maturitydate," _
                                & " u1.alphacode as Opr, u2.alphacode as Spr,b.Code,b.AlphaCode,b.CurrencyCode , a.PrematureRate,a.PrematureAmount " _
                                & " from depositmaster a,accounttype b,accounts c, users u1 right outer join " & mTempTbl & " d " _
                                & " on D.operator=u1.code left outer join users u2 " _
                                & " on  D.supervisor=u2.code  Where UPPER(b.CurrencyCode) = UPPER(c.CurrencyCode) and" _
                                & " b.Code = c.Actype and a.Scheme = b.Code And a.acno = c.acno  and a.acno = d.acno and" _
                                & " c.acno = d.acno and d.Depositnumber = a.depositnumber  and a.scheme = d.Actype " _
                                & " and d.crdr > 3 and a.partwithdrawaldate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " _
                                & " and a.partwithdrawaldate is not null  and  " & GetIsNullForSQL() & "(a.status,0)<>9 " _
                                & " and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo & branch_code
                        If mCurrencyCode <> "" Then
                            mstrCustomCondition = mstrCustomCondition & " and UPPER(b.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                        End If
                    End If
                    ' This is appended after the mode-specific conditions and before the shared
                    ' ORDER BY, so it applies to both modes.
                    If mintCloseAccount = 1 Then
                        mstrCustomCondition = mstrCustomCondition & " and " & GetIsNullForSQL() & "(a.status,0)=9 "
                    End If
                    ' This ORDER BY is table-qualified, so one string serves both databases.
                    mstrCustomCondition = mstrCustomCondition & " order by a.branchcode,b.AlphaCode,b.CurrencyCode,a.acno"
                    AddToLog("GetScrollReport-" & mintExceptionRep, mstrCustomCondition)
                    rsReport = OpenDataTable(mstrCustomCondition, "", True)

                    If rsReport.Rows.Count <= 0 Then
                        Exit Function
                    End If
                    obj.m_Report.Database.Tables(0).SetDataSource(rsReport)

                    Try
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(obj.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                        ' The mode is tested again because both modes share this header code.
                        If mintExceptionRep = 10 Then
                            ' The mode 10 title prints the maturity range as passed in, since no
                            ' mcriteria is built for these modes.
                            CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit Pre-Matured During the period " & mvrstDepostiDate.ToString("dd/MM/yyyy") & " To " & mvrEndDepositDate.ToString("dd/MM/yyyy") & " Matured Between Period " & mvrStMatureDate.ToString("dd/MM/yyyy") & " To " & mvrEndMatureDate.ToString("dd/MM/yyyy") & ", Taken As On " & mWorkingDate.ToString("dd/MM/yyyy")
                            ' The column headings in section 1 relabel the shared date and amount
                            ' columns for pre-maturity.
                            CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Pre-Mat Dt."
                            CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("text3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Pre-Mat Amt"
                        ElseIf mintExceptionRep = 11 Then
                            CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit Part Withdrawal During the period " & mvrstDepostiDate.ToString("dd/MM/yyyy") & " To " & mvrEndDepositDate.ToString("dd/MM/yyyy") & " Matured Between Period " & mvrStMatureDate.ToString("dd/MM/yyyy") & " To " & mvrEndMatureDate.ToString("dd/MM/yyyy") & ", Taken As On " & mWorkingDate.ToString("dd/MM/yyyy")
                            ' For part withdrawals, the same two headings name the withdrawal date
                            ' and amount.
                            CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Part With Dt."
                            CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("text3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Part With Amt"
                        End If
                    Catch ex As Exception

                    End Try


                End If
            ElseIf mintExceptionRep = 12 Then
                ' The agent summary builds its own report. Exit Function skips the common exit, so
                ' blndata is left as the caller passed it.
                GetScrollReport = getAgentFDSummaryReport(mdblStAcNo, mdblEndAcNo, mvrstDepostiDate, mvrEndDepositDate, mvrStMatureDate, mvrEndMatureDate, mBranchCode, mWorkingDate, userid, terminalid, mCurrencyCode)
                Exit Function
            ElseIf mintExceptionRep = 13 Then
                ' Mode 13, layout 40, totals deposits for each scheme and currency.
                If obj.GetReport(40, RptFileTypeEnum.File, True) = True Then

                    ' count(depositamount) counts only rows with a non-null amount. Rows are
                    ' grouped per scheme, alpha code, currency and scheme name.
                    bankCondition = " select d.scheme, alphacode  as schemetype, accountname as schemename, " _
                                        & " sum(DepositAmount) As Amount, count(depositamount) as RecCount,at.AlphaCode,At.CurrencyCode From DepositMaster d,AccountType at,Accounts c "
                    ' The account range, the deposit-date range and the maturity range are all
                    ' applied. In this mode the maturity range is part of the query itself, not an
                    ' optional extra.
                    bankCondition = bankCondition & " Where D.acno between " & mdblStAcNo & " and " & mdblEndAcNo
                    bankCondition = bankCondition & " and  D.DepositDate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' "
                    bankCondition = bankCondition & " and c.Acno = d.Acno and  at.code = c.Actype and UPPER(at.CurrencyCode) = UPPER(c.CurrencyCode) and at.Code = d.Scheme and D.MaturityDate between '" & GetDateStringForSQL(mvrStMatureDate, False) & "' and '" & GetDateStringForSQL(mvrEndMatureDate, False) & "' "
                    If mCurrencyCode <> "" Then
                        bankCondition = bankCondition & " and UPPER(at.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                    End If
                    ' The branch test must be added before GROUP BY, which the next append places
                    ' last.
                    If mBranchCode <> HOBRANCHCODE Then
                        bankCondition = bankCondition & " and  d.branchcode =" & mBranchCode
                    End If
                    ' Accountname is in the GROUP BY because it appears unaggregated in the select
                    ' list.
                    bankCondition = bankCondition & " group by d.Scheme,At.AlphaCode,at.CurrencyCode, Accountname order by at.AlphaCode"
                    AddToLog("GetScrollReport-" & mintExceptionRep, bankCondition)
                    rsReport = OpenDataTable(bankCondition, "", True)

                    If rsReport.Rows.Count <= 0 Then
                        Exit Function
                    End If
                    obj.m_Report.Database.Tables(0).SetDataSource(rsReport)

                    Try
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("BankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' This title shows only the working date. The two ranges go into lbl1 and
                        ' lbl2.
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("repTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Scheme wise summary as on date " & mWorkingDate.ToString("dd/MMM/yyyy")
                        ' lbl1 shows the deposit-date range in the fixed dd/MMM/yyyy pattern.
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lbl1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mvrstDepostiDate.ToString("dd/MMM/yyyy") & " to " & mvrEndDepositDate.ToString("dd/MMM/yyyy")
                        ' The maturity dates here use the default Date-to-text conversion, so
                        ' their format follows the current culture. lbl1 uses a fixed dd/MMM/yyyy
                        ' format.
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lbl2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mvrStMatureDate & " to " & mvrEndMatureDate
                        CType(obj.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                    Catch ex As Exception

                    End Try


                End If
            ElseIf mintExceptionRep = 17 Then
                ' Only auto renewals posted on the working date itself are listed. The deposit
                ' date range is not used in this mode.
                If obj.GetReport(10149, RptFileTypeEnum.File, True) = True Then
                    ' Mode 17, layout 10149. The CASE test works like this: for a transaction with
                    ' SystemGenerated null or 0, it compares the operator's alpha code with 'sys';
                    ' for any other value it compares 'sys' with 'sys', which always holds. So a
                    ' row passes if it is system generated or its operator's alpha code is 'sys'.
                    ' The new deposit must have status 3 or the old one status 9.
                    bankCondition = " select distinct nd.acno as nacno,b.alphacode as nactype," _
                                    & "c.status, " _
                                    & "c.name,nd.periodmonth,  nd.perioddays,nd.depositamount as newdepositamount," _
                                    & "nd.interestrate as newinterestrate,nd.maturityamount,nd.maturitydate,  " _
                                    & " nd.receiptnumber as newreceiptnumber,nd.depositnumber as newdepositnumber,c.operator,c.supervisor,nd.depositdate as newdepositdate, " _
                                    & " c.ledger,  " _
                                    & " od.acno AS oacno,b.alphacode AS oactype,od.depositnumber,od.receiptnumber, " _
                                    & " od.depositamount,  " _
                                    & " od.depositdate,od.interestrate,nd.acno,od.acno as acno1,op.alphacode as opr,sp.alphacode as sup,c.CurrencyCode,nd.branchcode  " _
                                 & " from depositmaster nd,depositmaster od,accounttype b,dailytransactions mt ,accounts c,users op,users sp  " _
                                 & " Where nd.scheme = b.Code And nd.acno = mt.acno and b.CurrencyCode = c.CurrencyCode and mt.VoucherTakenFrom = 195  and mt.trnDate='" & GetDateStringForSQL(mWorkingDate, False) & "' " _
                                 & " and nd.acno =c.acno and mt.operator=op.code and mt.supervisor=sp.code  " _
                                 & " and od.scheme= b.code and od.acno = mt.acno and od.acno =c.acno  " _
                                & " and ((" & GetIsNullForSQL() & "(nd.status,0)=3 and mt.acno=nd.acno) or (od.acno=mt.acno and " & GetIsNullForSQL() & "(od.status,0)=9))   " _
                                 & " and nd.renewaldate=od.closingdate and (od.scheme = b.Code or nd.scheme=b.code)" _
                                & " and " & GetIsNullForSQL() & "(mt.status,0)=0  and " & GetIsNullForSQL() & "(mt.authorised,0)=1 " _
                                 & " and ((nd.acno=mt.acno and nd.depositnumber=mt.depositnumber and crdr<4) or (od.acno=mt.acno and od.depositnumber=mt.depositnumber and crdr>3))  " _
                                 & " and od.acno=nd.acno and od.DepositNumber = nd.OldDepositNumber and mt.Type <25 " _
                                & " and case when " & GetIsNullForSQL() & "(mt.SystemGenerated,0) = 0  then op.AlphaCode " _
                                & " else  'sys'  end = 'sys' "
                    ' The account range is applied to the transaction rows, which the query ties
                    ' to the account of both deposits.
                    bankCondition = bankCondition & " and mt.acno between " & mdblStAcNo & " and " & mdblEndAcNo
                    ' The currency is compared on the transaction row.
                    If mCurrencyCode <> "" Then
                        bankCondition = bankCondition & " and UPPER(mt.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                    End If
                    If mBranchCode <> HOBRANCHCODE Then
                        ' The branch is tested on the transaction row rather than on a deposit.
                        bankCondition = bankCondition & " and  mt.branchcode =" & mBranchCode
                    End If
                    ' Mode 17 neither logs its SQL nor adds an ORDER BY.
                    rsReport = OpenDataTable(bankCondition, "", True)

                    If rsReport.Rows.Count <= 0 Then
                        Exit Function
                    End If
                    obj.m_Report.Database.Tables(0).SetDataSource(rsReport)

                    Try
                        ' This layout is addressed through ReportDefinition.Sections rather than a
                        ' named area.
                        CType(obj.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(obj.m_Report.ReportDefinition.Sections(1).ReportObjects("Text28"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit Auto Renewal At Day Begin as on date " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(obj.m_Report.ReportDefinition.Sections(1).ReportObjects("text6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(obj.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                    Catch ex As Exception

                    End Try

                    ' blndata is also set at SUBEXIT; setting it here does not change the outcome.
                    blndata = True

                End If
            Else
                ' An unsupported mode number returns Nothing without loading any layout, and
                ' blndata keeps the caller's value.
                GetScrollReport = Nothing
                Exit Function
            End If
' This is the common exit. It flags data as present and hands back the loaded report, and only the
' report object survives the return.
SUBEXIT:
            blndata = True
            ' The returned ReportDocument is the one GetReport loaded into obj, now carrying the
            ' bound rows and header texts.
            GetScrollReport = obj.m_Report

            rsReport = Nothing
            ' Clearing obj drops only this method's reference. The return value already holds the
            ' report document.
            obj = Nothing
        Catch ex As Exception
            ' The error is wrapped with this method's name. The Finally block below still runs and
            ' drops the work table.
            Throw basGen.LANVOVEXError(ex, "GetScrollReport", g_modName, True)
        Finally

            ' mTempTbl is assigned only in modes 10 and 11. Elsewhere it stays Nothing, which VB
            ' compares equal to "", so no drop is attempted. The temporary transaction table built
            ' in mode 2 is held in mTrnTbl and is not covered by this check.
            If mTempTbl <> "" Then
                ' This runs after the query rows have been read into rsReport and bound, so the
                ' report no longer needs the work table.
                DropTableExist(mTempTbl, True)
            End If
        End Try
    End Function
End Class
