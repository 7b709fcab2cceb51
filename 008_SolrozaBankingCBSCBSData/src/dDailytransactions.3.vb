' Builds one account's statement rows for a period and works out its opening balance. The caller's
' option sets the period from one of these: the branch working date, the account's statement or
' opening date, the last transaction date, or dates the caller supplies. Rows dated before the
' working date are first copied from the monthly table, or from its view, into a scratch table
' with a unique name. Current rows come from dailytransactions. Each source is queried twice,
' split on whether the value date differs from the transaction date, and the parts are joined with
' UNION ALL in the dialect of the configured database. The opening balance comes from dBalances,
' or from the account record if that gives nothing; the resolved dates are written back to the
' caller, and Finally drops the scratch table.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class dDailytransactions
    Inherits DataCommon

    ''' <summary>
    ''' Returns the statement rows and sets crRetOpeningBal. OptionId picks the period: 1 is the
    ''' working date only; 2 runs from the statement or opening date to the working date; 3 from the
    ''' first of a month to the working date; 4 uses the caller's FromDate and ToDate; 5 runs from
    ''' the opening date to the working date; 6 is the last transaction date. FromDate and ToDate
    ''' are read only for option 4, but every path that reaches GetTheAmount overwrites them with
    ''' the range it used.
    ''' </summary>
    Public Function GetListForPartyStatement(ByVal iBranchId As Integer, ByVal dblAcNo As Long, ByVal OptionId As Short, ByRef crRetOpeningBal As Decimal, Optional ByRef FromDate As Object = Nothing, Optional ByRef ToDate As Object = Nothing, Optional ByVal PWantTrnTypr As Integer = 0, Optional mShowSecondDate As Boolean = False, Optional ByVal mBankNature As Boolean = False, Optional ByVal pNotDispIntProVch As Integer = 0, Optional ByVal TerminalId As Integer = 0) As DataTable
        Dim objBranchMaster As dBranchMaster
        Dim objAccounts As dAccounts
        Dim objBalances As dBalances
        Dim dtAccounts As DataTable
        Dim dtBranchMaster As DataTable
        Dim dtBalances As DataTable
        Dim objBankParameters As dBankParameters
        Dim eBankNature As Short
        Dim dtWorkingDate As Date
        Dim dtLastTrnDate As Date
        Dim dtFromDate As Date
        Dim dtToDate As Date
        Dim strMonthlyFilter As String
        Dim strMonthlyValueDateFilter As String
        Dim strTodayFilter As String
        Dim strTodayValueDateFilter As String
        Dim strTodaysql As String
        Dim strMonthlysql As String
        Dim sql1_ValueDate As String
        Dim sql2_ValueDate As String
        Dim sql3 As String
        Dim sql4 As String
        ' Stays Nothing until the database type has been checked; the Finally block relies on this
        ' to decide whether a drop is needed.
        Dim strScrollTableName As String
        Dim sql5 As String
        ' These start empty, so an empty string later means no scratch-table query was built. That
        ' is the case whenever the period starts on or after the working date.
        Dim ScrollTodaysql As String = ""
        Dim ScrollMonthlysql As String = ""
        Dim blnReportingServerEnable As Boolean
        Dim ScrollMonthlysqlRS As String
        Dim strReportingServersql As String
        Dim dtMTrn As DataTable
        Dim dtDTrn As DataTable
        Dim strtodayfilter_otherbankparty As String = String.Empty
        Dim strDailyFilter_OtherBankParty As String = String.Empty
        ' Holds the rows this method returns. It is assigned by whichever query branch runs, or
        ' set to an empty table by the option 6 early exit.
        Dim dtMonthlyTrn As DataTable = Nothing
        Dim dtDailyTrn As DataTable = Nothing
        ' The default source for past rows. It is replaced by MonthlyTrnView when the database has
        ' a view with that name.
        Dim sMonthlyTrnTableName As String = "monthlytransactions"
        Dim Col1 As String

        dtMTrn = New DataTable
        dtDTrn = New DataTable
        Col1 = ""
        Try
            objBranchMaster = New dBranchMaster
            ' The branch row supplies the working date and the last transaction date. If no row
            ' comes back, both stay at the default Date.
            dtBranchMaster = objBranchMaster.GetRecord(iBranchId, Nothing)
            objAccounts = New dAccounts
            ' Supplies BaseType, OpeningDate, StatementDate and OpeningBalance. Several later
            ' steps read Rows(0) directly, so the account must exist.
            dtAccounts = objAccounts.GetRecord(dblAcNo, "")
            ' The bank nature decides which filters apply, which databases add the AuthoTime
            ' column, and whether results are also sorted by it.
            eBankNature = getBankNature()

            If dtBranchMaster.Rows.Count <> 0 Then
                ' The working date anchors options 1, 2, 3 and 5. It also decides whether a
                ' scratch-table query is needed at all.
                dtWorkingDate = dtBranchMaster.Rows(0)("WorkingDate")
                dtLastTrnDate = GetDateFromDB(dtBranchMaster.Rows(0)("LastTrnDate"))
            End If
            If OptionId = 4 Then
                ' Option 4 takes the caller's range as given; late binding converts the Object
                ' arguments to Date.
                dtFromDate = FromDate
                dtToDate = ToDate
            End If

            If OptionId = 6 Then
                ' For option 6 the branch's last transaction date is used first. If that is empty,
                ' the method falls back to the largest trndate in monthlytransactions.
                If IsDBNull(dtLastTrnDate) OrElse IsDateNull(dtLastTrnDate) Then
                    dtLastTrnDate = ExecuteScalar("Select Max(trndate) from monthlytransactions", True)
                End If
                ' If there is still no date, the range collapses to the working date and the
                ' result is an empty table. All query building is skipped, but the opening balance
                ' is still worked out at GetTheAmount.
                If IsDBNull(dtLastTrnDate) OrElse IsDateNull(dtLastTrnDate) Then
                    dtFromDate = dtWorkingDate
                    dtToDate = dtWorkingDate
                    dtMonthlyTrn = New DataTable
                    GoTo GetTheAmount
                Else
                    dtFromDate = dtLastTrnDate
                    dtToDate = dtLastTrnDate
                End If
            End If

            ' Applies only to BaseType 4 or 5 accounts when pNotDispIntProVch is 1, and treats a
            ' null BaseType as 0. The m-alias filter is appended to the scratch queries and the
            ' d-alias filter to the daily queries.
            If pNotDispIntProVch = 1 Then
                If (IIf(IsDBNull(dtAccounts.Rows(0)("BaseType")), 0, dtAccounts.Rows(0)("BaseType")) = 4 OrElse IIf(IsDBNull(dtAccounts.Rows(0)("BaseType")), 0, dtAccounts.Rows(0)("BaseType")) = 5) Then
                    If (eBankNature = EnumClass.BankNatureEnum.SGB) Then
                        ' For SGB the filter keeps these rows: null types, types below 26, and
                        ' type 26 with CrDr above 3. Type 21 is kept only with voucher type 36 or
                        ' before the fixed cutoff trndate.
                        strtodayfilter_otherbankparty = " and (m.type is null or m.Type < 26  or  (m.Type=26 and  m.CrDr >3))  and (m.type<> 21 or (m.type=21 and m.vouchertype=36) or (m.type=21 and m.Trndate < '23/oct/2010')) "
                        strDailyFilter_OtherBankParty = " and (d.type is null or d.Type < 26 or  (d.Type=26 and  d.CrDr >3))   and (d.type<> 21 or (d.type=21 and d.vouchertype=36) or (d.type=21 and d.Trndate < '23/oct/2010')) "
                    Else
                        ' Other banks drop only type 26. The null-replacement turns a null type
                        ' into 0, so rows with no type are kept.
                        strtodayfilter_otherbankparty = " and " + GetIsNullForSQL() + "(m.Type,0) <> 26 "
                        strDailyFilter_OtherBankParty = " and " + GetIsNullForSQL() + "(d.Type,0) <> 26 "
                    End If
                End If
            End If

            ' tdate and vldate become RegionDateMst values through correlated subqueries only when
            ' both flags are set. The raw dates are always selected as well, as Temtdate and
            ' TemValueDate.
            If mShowSecondDate Then
                If mBankNature Then
                    sql1_ValueDate = "  (Select RegionDate from RegionDateMst where Englishdate = m.valuedate) as vldate "
                    sql2_ValueDate = "  (Select RegionDate from RegionDateMst where Englishdate = d.valuedate) as vldate "
                    sql3 = " (Select RegionDate from RegionDateMst where Englishdate = m.trndate) as tdate "
                    sql4 = " (Select RegionDate from RegionDateMst where Englishdate = d.trndate) as tdate "
                Else
                    sql1_ValueDate = "  m.valuedate as vldate  "
                    sql2_ValueDate = "  d.valuedate as vldate  "
                    sql3 = " m.trndate as tdate "
                    sql4 = " d.trndate as tdate "
                End If
            Else
                sql1_ValueDate = "  m.valuedate as vldate  "
                sql2_ValueDate = "  d.valuedate as vldate  "
                sql3 = " m.trndate as tdate "
                sql4 = " d.trndate as tdate "
            End If

            ' Option 2 start date. For Maharashtra with BaseType 1, or SGB with BaseType 4 or 5,
            ' the start is OpeningDate and StatementDate is ignored. All other accounts try
            ' StatementDate, then OpeningDate, then the working date.
            If OptionId = 2 AndAlso dtAccounts.Rows.Count <> 0 Then
                ' The empty Then branches let these two cases fall through to the OpeningDate
                ' assignment below; every other account jumps to SET_OPENINGDATE. Val of an empty
                ' BaseType gives 0, so a null BaseType takes the jump.
                If eBankNature = EnumClass.BankNatureEnum.Maharashtra AndAlso Val(dtAccounts.Rows(0)("BaseType").ToString) = 1 Then
                Else
                    If (eBankNature = EnumClass.BankNatureEnum.SGB) AndAlso (Val(dtAccounts.Rows(0)("BaseType").ToString) = 5 OrElse Val(dtAccounts.Rows(0)("BaseType").ToString) = 4) Then
                    Else
                        GoTo SET_OPENINGDATE
                    End If
                End If
                ' IIf turns DBNull into Nothing, so IsNothing is true only when a date is stored.
                If Not IsNothing(IIf(IsDBNull(dtAccounts.Rows(0)("OpeningDate")), Nothing, dtAccounts.Rows(0)("OpeningDate"))) Then
                    dtFromDate = dtAccounts.Rows(0)("OpeningDate")
                Else
                    dtFromDate = dtWorkingDate
                End If
                ' Skips the statement-date block, so the OpeningDate chosen above is kept.
                GoTo SET_TODATE
SET_OPENINGDATE:
                If Not IsNothing(IIf(IsDBNull(dtAccounts.Rows(0)("StatementDate")), Nothing, dtAccounts.Rows(0)("StatementDate"))) Then
                    dtFromDate = dtAccounts.Rows(0)("StatementDate")
                Else
                    If Not IsNothing(IIf(IsDBNull(dtAccounts.Rows(0)("OpeningDate")), Nothing, dtAccounts.Rows(0)("OpeningDate"))) Then
                        dtFromDate = dtAccounts.Rows(0)("OpeningDate")
                    Else
                        dtFromDate = dtWorkingDate
                    End If
                End If
' Every option 2 path meets here and ends the period at the working date.
SET_TODATE:
                dtToDate = dtWorkingDate
            End If

            ' Option 5 applies the opening-date rule to every account, with no bank-nature
            ' exceptions.
            If OptionId = 5 AndAlso dtAccounts.Rows.Count <> 0 Then
                If Not IsNothing(IIf(IsDBNull(dtAccounts.Rows(0)("OpeningDate")), Nothing, dtAccounts.Rows(0)("OpeningDate"))) Then
                    dtFromDate = dtAccounts.Rows(0)("OpeningDate")
                Else
                    dtFromDate = dtWorkingDate
                End If
                dtToDate = dtWorkingDate
            End If

            ' Option 3 example: if the working date falls mid-month, a non-Kerala bank starts on
            ' the 1st of the previous month and Kerala starts on the 1st of the current month.
            ' Both end on the working date.
            If OptionId = 3 Then
                Dim CntMonth As Int16
                CntMonth = Month(DateAdd(DateInterval.Month, 0, dtWorkingDate))
                If getBankNature() = EnumClass.BankNatureEnum.Kerala Then
                    dtFromDate = dtWorkingDate
                Else
                    dtFromDate = dtWorkingDate.AddMonths(-1)
                End If
                ' AddMonths runs before the day is reset to 1, so a January working date gives
                ' December 1 of the previous year.
                dtFromDate = New Date(dtFromDate.Year, dtFromDate.Month, 1)
                dtToDate = dtWorkingDate
            End If

            ' The two scratch filters split rows on value date. The first takes rows with no value
            ' date or one equal to trndate; the second takes rows with a different value date. The
            ' sets do not overlap and together cover every row in the range, so a UNION ALL of
            ' both returns each row exactly once.
            strMonthlyFilter = " and m.trndate between '" & GetDateStringForSQL(dtFromDate, False) & "' and '" & GetDateStringForSQL(dtToDate, False) & "' and (m.valuedate is null or m.valuedate=m.trndate)"
            strMonthlyValueDateFilter = " and m.trndate between '" & GetDateStringForSQL(dtFromDate, False) & "' and '" & GetDateStringForSQL(dtToDate, False) & "' and (m.valuedate is not null and m.valuedate<>m.trndate)"

            '***********Monthly transaction with value date***********
            If OptionId = 1 Then
                ' Option 1 sets its dates after the scratch filters are built. Because its start
                ' equals the working date, no scratch query is composed, and the final Else reads
                ' daily rows only.
                dtFromDate = dtWorkingDate
                dtToDate = dtWorkingDate
            End If
            ' These bound the rows copied into the scratch table; for every option they equal
            ' dtFromDate and dtToDate.
            Dim mdtFromDate As Date = dtFromDate
            Dim mdtToDate As Date = dtToDate
            If OptionId = 6 Then
                mdtFromDate = dtFromDate
                mdtToDate = dtToDate
            End If

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' The suffix is the time as hhmmss, then Int(Rnd()*1000), then TerminalId. For
                ' example, 02:05:09 with Rnd 0.4567 and terminal 12 gives
                ' TmpMonthlyTrn02050945612. It is a real table on Oracle, so any table left with
                ' the same name is dropped first.
                strScrollTableName = "TmpMonthlyTrn" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                DropTableExist(strScrollTableName, True)
            Else
                ' The # prefix makes this a SQL Server session-local temporary table. It gets the
                ' same suffix as the Oracle name.
                strScrollTableName = "#TempMonthlyTransactions" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
            End If

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle stores unquoted names in upper case, hence UCase. Appending an empty
                ' string turns a null count into text, so Val returns 0 and the default table is
                ' kept.
                If Val(ExecuteScalar(" select count(*) from tab where Tname = '" & UCase("MonthlyTrnView") & "' and TabType = 'VIEW'", True) & "") = 1 Then
                    sMonthlyTrnTableName = "MonthlyTrnView"
                End If
                ' Copies only the columns the later queries read, limited to the period and the
                ' account. The authorised, status and type filters are applied later, when the
                ' scratch table is read.
                ScrollMonthlysqlRS = "Create Table " & strScrollTableName & " AS select auto,TrnDate,BranchCode,Acno,Status,Type,crdr,Amount,ScrollID,CurrencyCode,Authorised, TransactionCode,VoucherType,vouchertakenfrom,entrynode,Operator,tdbatchnumber,particulars,ChequeNumber,DepositNumber,valuedate,authorisationtime,entrytime  from  " & sMonthlyTrnTableName & "   Where Trndate between '" & GetDateStringForSQL(mdtFromDate, False) & "' and '" & GetDateStringForSQL(mdtToDate, False) & "'  and acno=" & dblAcNo & " "
                ' The branch restriction applies only when the account number is above this
                ' constant and iBranchId is not 9999. The same test is repeated for the scratch
                ' and daily queries, so every source agrees.
                If (dblAcNo > 9.999001E+12 AndAlso iBranchId <> 9999) Then
                    ScrollMonthlysqlRS = ScrollMonthlysqlRS & " and branchcode = " & iBranchId
                End If
                ExecuteQuery(ScrollMonthlysqlRS, True, 180)
            Else
                If Val(ExecuteScalar("select count(*) from sysobjects where name = 'MonthlyTrnView' and xtype='v'", True) & "") = 1 Then
                    sMonthlyTrnTableName = "MonthlyTrnView"
                End If
                ' SELECT INTO creates and fills the # table in one statement.
                ScrollMonthlysqlRS = "select auto,TrnDate,BranchCode,Acno,Status,Type,crdr,Amount,ScrollID,CurrencyCode,Authorised, TransactionCode,VoucherType,vouchertakenfrom,entrynode,Operator,tdbatchnumber,particulars,ChequeNumber,DepositNumber,valuedate ,authorisationtime,entrytime into " & strScrollTableName & "  from  " & sMonthlyTrnTableName & "   Where Trndate between '" & GetDateStringForSQL(mdtFromDate, False) & "' and '" & GetDateStringForSQL(mdtToDate, False) & "'  and acno=" & dblAcNo & " "
                If (dblAcNo > 9.999001E+12 AndAlso iBranchId <> 9999) Then
                    ScrollMonthlysqlRS = ScrollMonthlysqlRS & " and branchcode = " & iBranchId
                End If
                ExecuteQuery(ScrollMonthlysqlRS, False, 180)
            End If
            ' Only the statement text is cleared; strScrollTableName keeps its value so Finally
            ' can drop the table.
            ScrollMonthlysqlRS = String.Empty


            'TO BRING TODAY'S TRANSACTION OF GIVEN PERIOD INTO MONTHLY TEMP TABLE STARTS HERE
            If dtFromDate < dtWorkingDate Then
                ' Oracle joins transactiontype with (+), so rows whose type has no name still
                ' appear, with a null trntype. Both dialects keep only authorised rows with status
                ' null or 0 and type below 30, null, or 45.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ScrollTodaysql = "select " & sql3 & ",tp.name as trntype,m.particulars, m.chequenumber,m.depositnumber,m.crdr,m.amount,m.auto as recno,m.branchcode,m.type as ttype,a.basetype," & sql1_ValueDate & ",m.valuedate as TemValueDate, m.trndate as Temtdate, m.scrollid,m.tdbatchnumber,m.Operator,m.entrynode,m.vouchertype,m.vouchertakenfrom,m.currencycode,m.amount as runtimebalance,m.TransactionCode  "
                    If eBankNature = EnumClass.BankNatureEnum.SGB Then
                        ' AuthoTime falls back from authorisationtime to entrytime to trndate, so
                        ' the sort key is never null. On Oracle it is added only for SGB, the same
                        ' condition that later puts AuthoTime in the ORDER BY.
                        ScrollTodaysql = ScrollTodaysql & ", nvl(m.authorisationtime,nvl(m.entrytime,m.trndate)) as AuthoTime "
                    End If
                    ScrollTodaysql = ScrollTodaysql & "  from " & strScrollTableName & " m,accounts a,transactiontype tp where m.type = tp.code(+) and m.authorised=1 and nvl(m.status,0)=0 and m.acno=a.acno  and (m.type<30 or m.type is null or m.type=45) and m.acno=" & dblAcNo & " " & strtodayfilter_otherbankparty & ""
                    ScrollMonthlysql = "select " & sql3 & ",tp.name as trntype,m.particulars, m.chequenumber,m.depositnumber,m.crdr,m.amount,m.auto as recno,m.branchcode,m.type as ttype,a.basetype," & sql1_ValueDate & ", m.valuedate as TemValueDate, m.trndate as Temtdate , m.scrollid,m.tdbatchnumber,m.Operator,m.entrynode,m.vouchertype,m.vouchertakenfrom,m.currencycode,m.amount as runtimebalance,m.TransactionCode "
                    If eBankNature = EnumClass.BankNatureEnum.SGB Then
                        ScrollMonthlysql = ScrollMonthlysql & ", nvl(m.authorisationtime,nvl(m.entrytime,m.trndate)) as AuthoTime "
                    End If
                    ScrollMonthlysql = ScrollMonthlysql & "   from " & strScrollTableName & " m,accounts a,transactiontype tp where m.type = tp.code(+) and m.authorised=1 and nvl(m.status,0)=0 and m.acno=a.acno  and (m.type<30 or m.type is null or m.type=45) and m.acno=" & dblAcNo & " " & strtodayfilter_otherbankparty & ""
                Else
                    ' SQL Server looks up the type name with a correlated subquery and uses an
                    ' empty string when there is no match.
                    ScrollTodaysql = "select " & sql3 & ",trntype=isnull((select name from transactiontype where code=m.type),''),m.particulars, m.chequenumber,m.depositnumber,m.crdr,m.amount,m.auto as recno,m.branchcode,m.type as ttype,a.basetype," & sql1_ValueDate & " , m.valuedate as TemValueDate,m.trndate as Temtdate, m.scrollid,m.tdbatchnumber,m.Operator,m.entrynode,m.vouchertype,m.vouchertakenfrom,m.currencycode,m.amount as runtimebalance,m.TransactionCode "
                    ' On SQL Server, AuthoTime is added for Kerala and J_K, the same banks that
                    ' nSGBCBS marks for sorting on it.
                    If eBankNature = EnumClass.BankNatureEnum.Kerala OrElse eBankNature = EnumClass.BankNatureEnum.J_K Then
                        ScrollTodaysql = ScrollTodaysql & ", isnull(m.authorisationtime,isnull(m.entrytime,m.trndate)) as AuthoTime "
                    End If
                    ScrollTodaysql = ScrollTodaysql & " from " & strScrollTableName & " m,accounts a  where m.authorised=1 and IsNull(m.status,0)=0  and m.acno=a.acno  and (m.type<30 or m.type is null or m.type=45) and m.acno=" & dblAcNo & " " & strtodayfilter_otherbankparty & ""
                    ScrollMonthlysql = "select " & sql3 & ",trntype=isnull((select name from transactiontype where code=m.type),''),m.particulars, m.chequenumber,m.depositnumber,m.crdr,m.amount,m.auto as recno,m.branchcode,m.type as ttype,a.basetype," & sql1_ValueDate & ", m.valuedate as TemValueDate, m.trndate as Temtdate,  m.scrollid,m.tdbatchnumber,m.Operator,m.entrynode,m.vouchertype,m.vouchertakenfrom,m.currencycode,m.amount as runtimebalance,m.TransactionCode "
                    If eBankNature = EnumClass.BankNatureEnum.Kerala OrElse eBankNature = EnumClass.BankNatureEnum.J_K Then
                        ScrollMonthlysql = ScrollMonthlysql & ", isnull(m.authorisationtime,isnull(m.entrytime,m.trndate)) as AuthoTime "
                    End If
                    ScrollMonthlysql = ScrollMonthlysql & " from " & strScrollTableName & " m,accounts a where m.authorised=1 and IsNull(m.status,0)=0 and m.acno=a.acno  and (m.type<30 or m.type is null or m.type=45) and m.acno=" & dblAcNo & " " & strtodayfilter_otherbankparty & ""
                End If

                If dblAcNo > 9.999001E+12 AndAlso iBranchId <> 9999 Then
                    ScrollTodaysql = ScrollTodaysql & " and m.branchcode = " & iBranchId
                    ScrollMonthlysql = ScrollMonthlysql & " and m.branchcode=" & iBranchId
                End If
                ' The two queries now differ only in the value-date half of the split.
                ScrollTodaysql = ScrollTodaysql & strMonthlyFilter
                ScrollMonthlysql = ScrollMonthlysql & strMonthlyValueDateFilter
                ScrollMonthlysql = ScrollMonthlysql & " and m.trndate between '" & GetDateStringForSQL(mdtFromDate, False) & "' and '" & GetDateStringForSQL(mdtToDate, False) & "'"
            End If
            'TO BRING TODAY'S TRANSACTION OF GIVEN PERIOD INTO MONTHLY TEMP TABLE ENDS HERE

            strTodayFilter = " and d.trndate between '" & GetDateStringForSQL(dtFromDate, False) & "' and '" & GetDateStringForSQL(dtToDate, False) & "' and (d.valuedate is null or d.valuedate=d.trndate)"
            ' The daily filters mirror the scratch filters on alias d, so rows split the same way
            ' in both sources.
            strTodayValueDateFilter = " and d.trndate between '" & GetDateStringForSQL(dtFromDate, False) & "' and '" & GetDateStringForSQL(dtToDate, False) & "' and (d.valuedate is not null and d.valuedate<>d.trndate)"
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' The column list and its order match the scratch queries, which UNION ALL
                ' requires. The runtimebalance column carries the row's amount, and nothing in
                ' this method changes it.
                strTodaysql = "select " & sql4 & ",tp.name as trntype,d.particulars, d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode,d.type as ttype,a.basetype," & sql2_ValueDate & ", d.valuedate as TemValueDate,  d.trndate as Temtdate , d.scrollid,d.tdbatchnumber,d.Operator,d.entrynode,d.vouchertype,d.vouchertakenfrom,d.currencycode,d.amount as runtimebalance,d.TransactionCode  "
                If eBankNature = EnumClass.BankNatureEnum.SGB Then
                    strTodaysql = strTodaysql & ",nvl(d.authorisationtime,nvl(d.entrytime,d.trndate)) as AuthoTime "
                End If
                strTodaysql = strTodaysql & " from dailytransactions d,accounts a,transactiontype tp where d.type=tp.code(+) and d.authorised=1 and NVL(d.status,0)=0 and d.acno=a.acno and (d.type<30 or d.type is null or d.type=45) and d.acno=" & dblAcNo & " " & strDailyFilter_OtherBankParty & ""
                sql5 = "select " & sql4 & ",tp.name as trntype,d.particulars, d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode,d.type as ttype,a.basetype," & sql2_ValueDate & ", d.valuedate as TemValueDate, d.trndate as Temtdate , d.scrollid,d.tdbatchnumber,d.Operator,d.entrynode,d.vouchertype,d.vouchertakenfrom,d.currencycode,d.amount as runtimebalance,d.TransactionCode "
                If eBankNature = EnumClass.BankNatureEnum.SGB Then
                    sql5 = sql5 & " ,nvl(d.authorisationtime,nvl(d.entrytime,d.trndate)) as AuthoTime "
                End If
                sql5 = sql5 & " from dailytransactions d,accounts a,transactiontype tp where d.type=tp.code(+) and d.authorised=1 and NVL(d.status,0)=0 and d.acno=a.acno and (d.type<30 or d.type is null or d.type=45) and d.acno=" & dblAcNo & " " & strDailyFilter_OtherBankParty & ""
                strTodaysql = strTodaysql & strTodayFilter
                sql5 = sql5 & strTodayValueDateFilter
            Else
                ' SQL Server joins transactiontype with LEFT OUTER JOIN and uses isnull to turn a
                ' missing name into an empty string.
                strTodaysql = "select " & sql4 & ",isnull(tp.name,'') as trntype,d.particulars, d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode,d.type as ttype,a.basetype," & sql2_ValueDate & ", d.valuedate as TemValueDate, d.trndate as Temtdate , d.scrollid,d.tdbatchnumber,d.Operator,d.entrynode,d.vouchertype,d.vouchertakenfrom,d.currencycode,d.amount as runtimebalance,d.TransactionCode  "
                If eBankNature = EnumClass.BankNatureEnum.Kerala OrElse eBankNature = EnumClass.BankNatureEnum.J_K Then
                    strTodaysql = strTodaysql & ",isnull(d.authorisationtime,isnull(d.entrytime,d.trndate)) as AuthoTime "
                End If
                strTodaysql = strTodaysql & " from dailytransactions d left outer join transactiontype tp on d.type = tp.code,accounts a where d.authorised=1 and IsNull(d.status,0)=0 and d.acno=a.acno and (d.type<30 or d.type is null or d.type=45) and d.acno=" & dblAcNo & " " & strDailyFilter_OtherBankParty & ""
                ' This trntype expression has no alias, but a UNION takes its column names from
                ' the first select. sql5 always follows strTodaysql, so the result column is still
                ' trntype.
                sql5 = "select " & sql4 & ",isnull(tp.name,''),d.particulars, d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode,d.type as ttype,a.basetype," & sql2_ValueDate & ", d.valuedate as TemValueDate, d.trndate as Temtdate , d.scrollid,d.tdbatchnumber,d.Operator,d.entrynode,d.vouchertype,d.vouchertakenfrom,d.currencycode,d.amount as runtimebalance,d.TransactionCode "
                If eBankNature = EnumClass.BankNatureEnum.Kerala OrElse eBankNature = EnumClass.BankNatureEnum.J_K Then
                    sql5 = sql5 & " ,isnull(d.authorisationtime,isnull(d.entrytime,d.trndate)) as AuthoTime "
                End If
                sql5 = sql5 & " from dailytransactions d left outer join transactiontype tp on d.type = tp.code,accounts a where d.authorised=1 and IsNull(d.status,0)=0 and  d.acno=a.acno and (d.type<30 or d.type is null or d.type=45) and d.acno=" & dblAcNo & " " & strDailyFilter_OtherBankParty & ""
                strTodaysql = strTodaysql & strTodayFilter
                sql5 = sql5 & strTodayValueDateFilter
            End If

            ' The branch restriction, under the same test as for the scratch table.
            If dblAcNo > 9.999001E+12 AndAlso iBranchId <> 9999 Then
                strTodaysql = strTodaysql & " and d.branchcode = " & iBranchId
                sql5 = sql5 & " and d.branchcode=" & iBranchId
            End If
            ' Option 6 reads only the scratch table, because its single date is the last
            ' transaction date. Oracle sorts by the alias tdate, SQL Server by m.trndate.
            ' AuthoTime sits between the date and recno for the listed banks, except for BaseType
            ' 6.
            If OptionId = 6 Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    If eBankNature = EnumClass.BankNatureEnum.SGB And IIf(IsDBNull(dtAccounts.Rows(0)("BaseType")), 0, dtAccounts.Rows(0)("BaseType")) <> 6 Then
                        strMonthlysql = ScrollTodaysql & " UNION ALL " & ScrollMonthlysql & " Order by tdate,AuthoTime,recno"
                    Else
                        strMonthlysql = ScrollTodaysql & " UNION ALL " & ScrollMonthlysql & " Order by tdate,recno"
                    End If
                ElseIf DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                    ' nSGBCBS is 1 only for Kerala and J_K, the banks whose SQL Server queries
                    ' carry AuthoTime.
                    Dim nSGBCBS As Integer
                    Select Case eBankNature
                        Case EnumClass.BankNatureEnum.Kerala, EnumClass.BankNatureEnum.J_K
                            nSGBCBS = 1
                        Case Else
                            nSGBCBS = 0
                    End Select
                    If nSGBCBS <> 0 And IIf(IsDBNull(dtAccounts.Rows(0)("BaseType")), 0, dtAccounts.Rows(0)("BaseType")) <> 6 Then
                        strMonthlysql = ScrollTodaysql & " UNION ALL " & ScrollMonthlysql & " Order by m.trndate,AuthoTime,recno"
                    Else
                        strMonthlysql = ScrollTodaysql & " UNION ALL " & ScrollMonthlysql & " Order by m.trndate,recno"
                    End If
                End If
                dtMonthlyTrn = OpenDataTable(strMonthlysql, TableName, True)

            ElseIf OptionId = 3 Or OptionId = 2 Or OptionId = 4 Or OptionId = 5 Then
                ' If an option 4 range ends before the working date, the daily queries are cleared
                ' and only the scratch table is read.
                If OptionId = 4 AndAlso dtFromDate < dtWorkingDate And dtToDate < dtWorkingDate Then
                    strTodaysql = ""
                    sql5 = ""
                End If
                ' A period that starts on the working date needs no scratch rows. Clearing these
                ' queries sends control to the daily-only query below.
                If dtFromDate = dtWorkingDate Then
                    ScrollTodaysql = ""
                    ScrollMonthlysql = ""
                End If

                objBankParameters = New dBankParameters
                ' When the reporting server is enabled, the scratch and daily sources are read by
                ' separate queries and merged in memory; otherwise one combined query is used.
                blnReportingServerEnable = objBankParameters.IsReportingServerEnable()

                ' A non-empty scratch query means the period starts before the working date.
                If ScrollTodaysql <> "" Then
                    If blnReportingServerEnable = True Then

                        If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                            If eBankNature = EnumClass.BankNatureEnum.SGB And IIf(IsDBNull(dtAccounts.Rows(0)("BaseType")), 0, dtAccounts.Rows(0)("BaseType")) <> 6 Then
                                strReportingServersql = ScrollTodaysql & " UNION ALL " & ScrollMonthlysql & " Order by tdate,AuthoTime,recno"
                            Else
                                strReportingServersql = ScrollTodaysql & " UNION ALL " & ScrollMonthlysql & " Order by tdate,recno"
                            End If
                        ElseIf DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                            Dim nSGBCBS As Integer
                            Select Case eBankNature
                                Case EnumClass.BankNatureEnum.Kerala, EnumClass.BankNatureEnum.J_K
                                    nSGBCBS = 1
                                Case Else
                                    nSGBCBS = 0
                            End Select
                            If nSGBCBS <> 0 And IIf(IsDBNull(dtAccounts.Rows(0)("BaseType")), 0, dtAccounts.Rows(0)("BaseType")) <> 6 Then
                                strReportingServersql = ScrollTodaysql & " UNION ALL " & ScrollMonthlysql & " Order by m.trndate,AuthoTime,recno"
                            Else
                                strReportingServersql = ScrollTodaysql & " UNION ALL " & ScrollMonthlysql & " Order by m.trndate,recno"
                            End If
                        End If
                        ' This first query covers only the rows copied into the scratch table.
                        dtMonthlyTrn = OpenDataTable(strReportingServersql, TableName, True)

                        ' The daily pair is read only if the option 4 test above did not clear it.
                        If strTodaysql <> "" Then
                            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                                If eBankNature = EnumClass.BankNatureEnum.SGB And IIf(IsDBNull(dtAccounts.Rows(0)("BaseType")), 0, dtAccounts.Rows(0)("BaseType")) <> 6 Then
                                    strTodaysql = strTodaysql & " UNION ALL " & sql5 & " Order by tdate,AuthoTime,recno "
                                Else
                                    strTodaysql = strTodaysql & " UNION ALL " & sql5 & " Order by tdate,recno "
                                End If
                            ElseIf DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                                Dim nSGBCBS As Integer
                                Select Case eBankNature
                                    Case EnumClass.BankNatureEnum.Kerala, EnumClass.BankNatureEnum.J_K
                                        nSGBCBS = 1
                                    Case Else
                                        nSGBCBS = 0
                                End Select
                                If nSGBCBS <> 0 And IIf(IsDBNull(dtAccounts.Rows(0)("BaseType")), 0, dtAccounts.Rows(0)("BaseType")) <> 6 Then
                                    strTodaysql = strTodaysql & " UNION ALL " & sql5 & " Order by d.trndate,AuthoTime,recno "
                                Else
                                    strTodaysql = strTodaysql & " UNION ALL " & sql5 & " Order by d.trndate,recno "
                                End If
                            End If

                            dtDailyTrn = OpenDataTable(strTodaysql, TableName, True)
                        End If

                        ' The reporting-server path reads the scratch table and the daily table
                        ' through separate queries. When both return rows, Merge puts the
                        ' daily rows after the monthly ones, so the result is two sorted runs
                        ' rather than one ordered list.
                        If IsNothing(dtMonthlyTrn) Then
                            ' If there is no table from the scratch query, the daily table becomes
                            ' the result, which may itself be Nothing.
                            dtMonthlyTrn = dtDailyTrn
                        Else
                            If dtDailyTrn IsNot Nothing Then
                                dtMonthlyTrn.Merge(dtDailyTrn)
                                ' AcceptChanges marks every row, including the merged ones, as
                                ' Unchanged.
                                dtMonthlyTrn.AcceptChanges()
                            End If
                        End If

                    Else
                        ' All four selects are joined: daily same-date, daily differing value
                        ' date, scratch same-date, scratch differing value date. One ORDER BY
                        ' sorts the whole union, so past and current rows interleave by date and
                        ' then recno.
                        If strTodaysql <> "" Then
                            strTodaysql = strTodaysql & " UNION ALL " & sql5 & " UNION ALL "
                            strTodaysql = strTodaysql & ScrollTodaysql & " UNION ALL " & ScrollMonthlysql
                            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                                If eBankNature = EnumClass.BankNatureEnum.SGB And IIf(IsDBNull(dtAccounts.Rows(0)("BaseType")), 0, dtAccounts.Rows(0)("BaseType")) <> 6 Then
                                    strTodaysql = strTodaysql & " Order by tdate,AuthoTime,recno"
                                Else
                                    strTodaysql = strTodaysql & " Order by tdate,recno"
                                End If
                            ElseIf DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                                Dim nSGBCBS As Integer
                                Select Case eBankNature
                                    Case EnumClass.BankNatureEnum.Kerala, EnumClass.BankNatureEnum.J_K
                                        nSGBCBS = 1
                                    Case Else
                                        nSGBCBS = 0
                                End Select
                                If nSGBCBS <> 0 And IIf(IsDBNull(dtAccounts.Rows(0)("BaseType")), 0, dtAccounts.Rows(0)("BaseType")) <> 6 Then
                                    strTodaysql = strTodaysql & " Order by d.trndate,AuthoTime,recno"
                                Else
                                    strTodaysql = strTodaysql & " Order by d.trndate,recno"
                                End If
                            End If
                        Else
                            ' The daily queries were cleared by the option 4 test, so only the
                            ' scratch pair is unioned and sorted.
                            strTodaysql = ScrollTodaysql & " UNION ALL " & ScrollMonthlysql
                            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                                If eBankNature = EnumClass.BankNatureEnum.SGB And IIf(IsDBNull(dtAccounts.Rows(0)("BaseType")), 0, dtAccounts.Rows(0)("BaseType")) <> 6 Then
                                    strTodaysql = strTodaysql & " Order by tdate,AuthoTime,recno"
                                Else
                                    strTodaysql = strTodaysql & " Order by tdate,recno"
                                End If
                            ElseIf DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                                Dim nSGBCBS As Integer
                                Select Case eBankNature
                                    Case EnumClass.BankNatureEnum.Kerala, EnumClass.BankNatureEnum.J_K
                                        nSGBCBS = 1
                                    Case Else
                                        nSGBCBS = 0
                                End Select
                                If nSGBCBS <> 0 And IIf(IsDBNull(dtAccounts.Rows(0)("BaseType")), 0, dtAccounts.Rows(0)("BaseType")) <> 6 Then
                                    strTodaysql = strTodaysql & " Order by m.trndate,AuthoTime,recno"
                                Else
                                    strTodaysql = strTodaysql & " Order by m.trndate,recno"
                                End If
                            End If

                        End If

                        dtMonthlyTrn = OpenDataTable(strTodaysql, TableName, True)

                    End If

                Else
                    ' There is no scratch query, so only the daily pair over dtFromDate to
                    ' dtToDate is read.
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        If eBankNature = EnumClass.BankNatureEnum.SGB And IIf(IsDBNull(dtAccounts.Rows(0)("BaseType")), 0, dtAccounts.Rows(0)("BaseType")) <> 6 Then
                            strTodaysql = strTodaysql & " UNION ALL " & sql5 & " Order by tdate,AuthoTime ,recno "
                        Else
                            strTodaysql = strTodaysql & " UNION ALL " & sql5 & " Order by tdate,recno "
                        End If
                    ElseIf DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                        Dim nSGBCBS As Integer
                        Select Case eBankNature
                            Case EnumClass.BankNatureEnum.Kerala, EnumClass.BankNatureEnum.J_K
                                nSGBCBS = 1
                            Case Else
                                nSGBCBS = 0
                        End Select
                        If nSGBCBS <> 0 And IIf(IsDBNull(dtAccounts.Rows(0)("BaseType")), 0, dtAccounts.Rows(0)("BaseType")) <> 6 Then
                            strTodaysql = strTodaysql & " UNION ALL " & sql5 & " Order by d.trndate,AuthoTime ,recno "
                        Else
                            strTodaysql = strTodaysql & " UNION ALL " & sql5 & " Order by d.trndate,recno "
                        End If
                    End If
                    dtMonthlyTrn = OpenDataTable(strTodaysql, TableName, True)
                End If
            Else
                ' Option 1 and any option value not handled above read only the daily pair.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    If eBankNature = EnumClass.BankNatureEnum.SGB And IIf(IsDBNull(dtAccounts.Rows(0)("BaseType")), 0, dtAccounts.Rows(0)("BaseType")) <> 6 Then
                        strTodaysql = strTodaysql & " UNION ALL " & sql5 & " Order by tdate,AuthoTime ,recno "
                    Else
                        strTodaysql = strTodaysql & " UNION ALL " & sql5 & " Order by tdate,recno "
                    End If
                ElseIf DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                    Dim nSGBCBS As Integer
                    Select Case eBankNature
                        Case EnumClass.BankNatureEnum.Kerala, EnumClass.BankNatureEnum.J_K
                            nSGBCBS = 1
                        Case Else
                            nSGBCBS = 0
                    End Select
                    If nSGBCBS <> 0 And IIf(IsDBNull(dtAccounts.Rows(0)("BaseType")), 0, dtAccounts.Rows(0)("BaseType")) <> 6 Then
                        strTodaysql = strTodaysql & " UNION ALL " & sql5 & " Order by d.trndate,AuthoTime ,recno "
                    Else
                        strTodaysql = strTodaysql & " UNION ALL " & sql5 & " Order by d.trndate,recno "
                    End If
                End If
                dtMonthlyTrn = OpenDataTable(strTodaysql, TableName, True)
            End If
' Reached after the rows are loaded, and directly by the option 6 exit when no last transaction
' date exists.
GetTheAmount:

            objBalances = New dBalances
            ' The opening balance for the resolved period, taken from dBalances.
            dtBalances = objBalances.GetOpeningBalForSpecificDates(dblAcNo, dtFromDate, dtToDate, iBranchId)
            ' If there is no balance row, the account's OpeningBalance is used, with null read as
            ' 0. If the account row is also missing, crRetOpeningBal keeps the value the caller
            ' passed in.
            If dtBalances.Rows.Count = 0 Then
                If dtAccounts.Rows.Count <> 0 Then
                    crRetOpeningBal = IIf(IsDBNull(dtAccounts.Rows(0)("OpeningBalance")), 0, dtAccounts.Rows(0)("OpeningBalance"))
                End If
            Else
                ' The first column of the first balance row, with null read as 0.
                crRetOpeningBal = IIf(IsDBNull(dtBalances.Rows(0)(0)), 0, dtBalances.Rows(0)(0))
            End If

            ' Callers get back the range actually used. For example, option 3 returns the
            ' first-of-month start it calculated.
            FromDate = dtFromDate
            ToDate = dtToDate

            ' For SGB accounts with BaseType 5 or 4, the amount returned by GetTrnForBalforBMA for
            ' that base type is taken off the opening balance. For example, 10,000 less 1,500
            ' gives 8,500.
            If IIf(IsDBNull(dtAccounts.Rows(0)("BaseType")), 0, dtAccounts.Rows(0)("BaseType")) = 5 And eBankNature = EnumClass.BankNatureEnum.SGB Then
                crRetOpeningBal = crRetOpeningBal - objBalances.GetTrnForBalforBMA(dblAcNo, dtFromDate, 5)
            ElseIf IIf(IsDBNull(dtAccounts.Rows(0)("BaseType")), 0, dtAccounts.Rows(0)("BaseType")) = 4 And eBankNature = EnumClass.BankNatureEnum.SGB Then
                crRetOpeningBal = crRetOpeningBal - objBalances.GetTrnForBalforBMA(dblAcNo, dtFromDate, 4)
            End If

            ' For the option 6 early exit this is a new DataTable with no columns and no rows.
            GetListForPartyStatement = dtMonthlyTrn
        Catch ex As Exception
            ' LANVOVEXError wraps and rethrows the exception, and Finally still drops the scratch
            ' table.
            Throw LANVOVEXError(ex, "GetListForPartyStatement", g_modName, True)
        Finally
            ' VB's Trim returns an empty string for Nothing. So when the scratch table was never
            ' named, as in the option 6 early exit or an error before naming, no drop is
            ' attempted.
            If Trim(strScrollTableName) <> "" Then
                DropTableExist(strScrollTableName, True)
            End If
            objBankParameters = Nothing
            dtBranchMaster = Nothing
            dtBalances = Nothing
            objAccounts = Nothing
            objBranchMaster = Nothing
            objBalances = Nothing
        End Try
    End Function

End Class
