' Builds a transaction report that picks out accounts, or single transactions, whose credit or
' debit amounts fall in an amount range over a date range. It returns the result as a Crystal
' report, or on request as a bare DataTable. GetAboveTenLack first gathers the month tables of the
' range, plus the daily table when the range ends on the working date, into the view Above1Lack,
' and writes two numbered staging tables from the same sources. intOptCon, intCredit and intTrn
' then choose one query over that view, and many of those queries fill the temporary table
' pTempTable before selecting from it. Finally drops pTempTable, the HO account table and
' DepositDataGeneration.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport5
    Inherits clsCommon

#Region "Method GetAboveTenLack1"

#Region "GetAboveTenLack For 1 lack report"
    ''' <summary>
    ''' Builds the transaction report for a date range (both ends inclusive) and an amount range
    ''' (both ends inclusive).
    ''' </summary>
    Public Function GetAboveTenLack(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, _
        ByVal StCurrentAmount As Decimal, ByVal EnCurrentAmount As Decimal, _
        ByVal intCredit As Integer, ByVal intTrn As Integer, ByVal intOptCon As Integer, ByVal intOptInd As Integer, _
        ByVal stAcno As Double, ByVal EnAcno As Double, _
        ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, _
        Optional ByVal mCurrencyCode As String = "", Optional ByVal stAcType As Integer = 0, Optional ByVal enAcType As Integer = 0, Optional ByVal pPO_DD_All As Int16 = 0, Optional ByVal pBaseType As Int16 = 0, _
        Optional ByRef pGetDataTableOnly As Boolean = False, Optional ByRef pRefDt As DataTable = Nothing, _
        Optional ByVal intOptDaily As Integer = 0, Optional ByVal pIsForZALDEVIA As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' A Byte local starts at 0. That is what sends the first source written, daily or monthly,
        ' down the SELECT INTO branch rather than INSERT. Nothing in the method resets it, so one
        ' count runs across the daily block and every month pass.
        Dim inI As Byte
        ' stAcc plays several roles in turn. It is the daily table name that the month loop
        ' compares against, then the finished Above1Lack view text, and in the individual credit
        ' All report first each TRN month table name and then the DepositDataGeneration view text.
        Dim stAcc As String
        ' Both flags start False. boolQbr is recomputed on every month pass from the table name.
        ' blnNodata only ever turns True, and it stays True once the first MonthlyTrn table has
        ' joined the union.
        Dim boolQbr As Boolean, blnNodata As Boolean
        ' mSql holds whatever statement is being built at the moment. In many report branches it
        ' first carries the statement that fills a temporary table, is executed and emptied with
        ' Length = 0, and is then rebuilt as the final SELECT that OpenDataTable reads near the
        ' end.
        Dim mSql As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim mDt As DataTable = New DataTable()
        ' mCallRpt loads report 9018 further down. Its m_Report is what the method returns, with
        ' or without data, unless the DataTable-only path exits first.
        Dim mCallRpt As New clsCallReport()
        Dim pTableName As String
        Dim pRepTitle As String
        ' pStrAccType starts empty. When neither a type range nor a currency is given, appending
        ' it to each report query therefore adds nothing.
        Dim pStrAccType As String = String.Empty
        Dim pStrCon1 As String = String.Empty
        Dim pTaboutdef As String = String.Empty
        Dim pTrnTableName As String
        Dim pstrcode As String = String.Empty
        ' pstrcode1 and pstrcode2 have no initial value. Both arms of the pBaseType test assign
        ' them before any query text uses them.
        Dim pstrcode1 As String
        Dim pstrcode2 As String
        ' One name per call, chosen below. The staging tables use it with a suffix of 1 or 2,
        ' while the report branches create and read the bare name, which is also the one Finally
        ' drops.
        Dim pTempTable As String
        Dim pStrQuery As String
        ' Stays empty, and so adds no voucher-type condition, unless pBaseType and pPO_DD_All
        ' below together choose a remittance voucher type.
        Dim vBaseQuery As String = String.Empty
        ' Holds the text of the Name column, which is pasted unchanged into the report selects.
        ' Every arm of the pBaseType test sets it before it is used.
        Dim vPayTo As String = String.Empty
        ' Starts empty so that the length test in Finally sees a blank name, and drops nothing,
        ' when control leaves before the HO account table has been named.
        Dim pTableNameHOAcc As String = String.Empty

        Try
            ' (mCurrencyCode & "") turns Nothing into "", so Trim and ToUpper cannot fail. From
            ' here on "all" in any letter case counts as ALL for every currency filter.
            mCurrencyCode = (mCurrencyCode & "").Trim.ToUpper
            ' Oracle has no '#' temporary tables, so it gets a plain table name. On SQL Server the
            ' '#' prefix makes SELECT INTO create a local temporary table that only the creating
            ' session can see.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Now.ToString("hhmmss") uses the 12-hour clock, so 2:05:09 in the morning and in
                ' the afternoon both give 020509. Int(Rnd() * 1000) adds a whole number from 0 to
                ' 999 with no zero padding. A Rnd value of 0.0123 gives 12, and the name becomes
                ' tmpAbTenLac02050912.
                pTempTable = "tmpAbTenLac" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
            Else
                ' Same time stamp and random suffix, with only the prefix changed. A call at
                ' 2:05:09 with suffix 12 would use #tmpAboveTenLac02050912.
                pTempTable = "#tmpAboveTenLac" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
            End If

            ' Declared without a value and assigned only on the ZALDEVIA path. Every later read of
            ' it sits behind the same pIsForZALDEVIA test, so it is never read unassigned.
            Dim pZALDEVIAAcno As String
            If pIsForZALDEVIA = True Then
                ' The account list is fetched with the caller's own start date and lower amount,
                ' before both are widened below. It is pasted as raw text into every IN (...)
                ' clause that follows, so it must be blank or valid inside IN (...).
                pZALDEVIAAcno = GetAboveTenLackNewBCCB(True, Stdate, EnDate, StCurrentAmount, EnCurrentAmount, intCredit, intTrn, intOptCon, intOptInd, stAcno, EnAcno, mBranchCode, mWorkingDate, UserId, TerminalId, mCurrencyCode, stAcType, enAcType, pPO_DD_All, pBaseType, pGetDataTableOnly, intOptDaily)
                If pZALDEVIAAcno.Trim <> "" Then mSql.Append(" and acno in (" & pZALDEVIAAcno.ToString & ")")
                ' The ZALDEVIA run moves the start back to 1 April of the April-to-March year that
                ' contains it. A start in April to December of year Y becomes 1 April of Y. A
                ' start in January to March of Y becomes 1 April of Y-1. So a February start goes
                ' back ten months, and a June start goes back two. The end date is not changed.
                If Stdate.Month > 3 Then
                    Stdate = DateSerial(Stdate.Year, 4, 1)
                Else
                    Stdate = DateSerial(Stdate.Year - 1, 4, 1)
                End If
                ' With a lower bound of zero, every non-negative total up to EnCurrentAmount
                ' passes the amount tests. The selection then rests on the account list fetched
                ' above.
                StCurrentAmount = 0
            End If

            ' While stAcc is blank it names no table, so the name comparison in the month loop
            ' only starts excluding a table after the daily block stores DailyTransactions here.
            stAcc = ""

            Dim dtmTempLoop As Date
            ' Example: with Stdate on the 20th of January and EnDate on the 5th of March, the loop
            ' visits the 1st of January, February and March, and stops at the 1st of April because
            ' that is past EnDate. Starting from the 20th would reach the 20th of March, which is
            ' past EnDate, and March would be skipped.
            dtmTempLoop = DateSerial(Stdate.Year, Stdate.Month, 1)

            ' strTransSQL collects the Above1Lack view text, one SELECT per source joined by union
            ' All. It is cleared after the view is created and reused for the
            ' DepositDataGeneration view.
            Dim strTransSQL As New System.Text.StringBuilder
            ' Holds the source SELECT for staging table 1 (pTempTable & "1"). It receives the
            ' type, currency and account filters, and in the month loop the credit-cash narrowing.
            Dim strTransSQL_D_Temp As New System.Text.StringBuilder
            ' Holds the source SELECT for staging table 2. It receives only the account filter,
            ' widened to HO accounts, and never the type or currency filter.
            Dim strTransSQL_D_D As New System.Text.StringBuilder
            ' Above1Lack has one fixed name for every call, and Finally does not drop it. A view
            ' left by an earlier call is removed here, because CREATE VIEW fails when the name
            ' exists.
            DropView("Above1Lack", False)

            ''== Eliminate HO Account==
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The HO account set is the union of five account-number columns of
                ' branchhoaccounts, with zero and negative values excluded. UNION removes numbers
                ' that appear in more than one column. The set is read only by the second staging
                ' query, to let these accounts in even outside the account range.
                pTableNameHOAcc = "tmpHOAc" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
                ' CREATE TABLE ... AS builds the table and its single AcNo column from the result
                ' of the union in one statement, so the code keeps no separate column definition.
                ExecuteQuery("Create Table " & pTableNameHOAcc & " as " & _
                                     "select hoaccountnumber AcNo from branchhoaccounts where hoaccountnumber>0 " & _
                                     "union select BrHOAcno AcNo from branchhoaccounts where BrHOAcno>0 " & _
                                     "union select hoacforinterbranch AcNo from branchhoaccounts where hoacforinterbranch>0 " & _
                                     "union select BranchGLAcNo AcNo from branchhoaccounts where BranchGLAcNo>0 " & _
                                     "union select ImprestGLAc AcNo from branchhoaccounts where ImprestGLAc>0", False, 180)
            Else
                ' SQL Server variant. The '#' prefix keeps the HO account table local to this
                ' session, and the name follows the same stamp-and-suffix pattern as pTempTable.
                pTableNameHOAcc = "#tmpHOAc" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
                ' SELECT INTO creates the table from the derived table, which SQL Server only
                ' accepts with an alias (ab). AcNo becomes the table's only column.
                ExecuteQuery("Select  AcNo into " & pTableNameHOAcc & " from (" & _
                                        "select hoaccountnumber AcNo from branchhoaccounts where hoaccountnumber>0 " & _
                                        "union select BrHOAcno AcNo from branchhoaccounts where BrHOAcno>0 " & _
                                        "union select hoacforinterbranch AcNo from branchhoaccounts where hoacforinterbranch>0 " & _
                                        "union select BranchGLAcNo AcNo from branchhoaccounts where BranchGLAcNo>0 " & _
                                        "union select ImprestGLAc AcNo from branchhoaccounts where ImprestGLAc>0) ab", False, 180)
                ' SQL Server only: the index on acno serves the IN (select acno ...) lookups
                ' against this table.
                ExecuteQuery("create index ix_" & pTableNameHOAcc & "_acno on " & pTableNameHOAcc & "(acno)", False, 180)
            End If

            ''== Eliminate HO Account end==

            If (EnDate = mWorkingDate) Then
                ' This block runs only when EnDate equals the working date exactly. Date equality
                ' in Visual Basic also compares the time of day, so both values must carry the
                ' same time for the daily table to be read.
                stAcc = "DailyTransactions"
                ' The view's columns include Auto and type, which the staging selects leave out.
                ' The report queries need both: the payee subquery in vPayTo correlates on m.auto,
                ' and several queries test m.type below 21.
                strTransSQL.Append(" select BranchCode, TransactionCode, TrnDate, TDBatchNumber, CurrencyCode, Acno, Amount, CrDr, AcType, Operator, Supervisor,vouchertype,VoucherTakenFrom, status, authorised, Auto, type from ")
                strTransSQL.Append(stAcc)
                ' Every source applies the same base filter: status 0, authorised 1, type below
                ' 26, and positive branchcode and auto. The report queries below rely on it, and
                ' some repeat the status and authorised checks.
                strTransSQL.Append(" where status = 0 and authorised=1 and type <26 and branchcode >0 and auto>0 ")
                ' The full Stdate–EnDate range is applied to every source table, not just the
                ' month that table is picked for.
                strTransSQL.Append(" and TrnDate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  ")

                ' The staging select lists 15 columns, without Auto or type. Every later INSERT
                ' ... SELECT * into the same table must produce these columns in this order, since
                ' an INSERT without a column list matches them by position.
                strTransSQL_D_Temp.Append(" select BranchCode, TransactionCode, TrnDate, TDBatchNumber, CurrencyCode, Acno, Amount, CrDr, AcType, Operator, Supervisor,vouchertype,VoucherTakenFrom, status, authorised from ")
                strTransSQL_D_Temp.Append(stAcc)
                strTransSQL_D_Temp.Append(" where status = 0 and authorised=1 and type <26 and branchcode >0 and auto>0 ")
                strTransSQL_D_Temp.Append(" and TrnDate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  ")

                ' Same 15 columns as staging table 1. The two staging tables differ only in the
                ' filters appended to their source text.
                strTransSQL_D_D.Append(" select BranchCode, TransactionCode, TrnDate, TDBatchNumber, CurrencyCode, Acno, Amount, CrDr, AcType, Operator, Supervisor,vouchertype,VoucherTakenFrom, status, authorised from ")
                strTransSQL_D_D.Append(stAcc)
                strTransSQL_D_D.Append(" where status = 0 and authorised=1 and type <26  and branchcode >0 and auto>0 ")
                strTransSQL_D_D.Append(" and TrnDate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  ")

                ' The type range applies only when both bounds are positive. A zero on either side
                ' keeps all types.
                If stAcType > 0 And enAcType > 0 Then
                    strTransSQL_D_Temp.Append(" and actype between " & stAcType & " and " & enAcType)
                End If

                ' The account range applies only when both bounds are positive. A zero on either
                ' side keeps all accounts in the staging tables.
                If stAcno > 0 And EnAcno > 0 Then
                    strTransSQL_D_Temp.Append(" and acno between " & stAcno & " and " & EnAcno)

                    ' The second staging table keeps accounts in the range plus every HO account,
                    ' whatever its number. The OR is wrapped in its own parentheses, so it does
                    ' not loosen the filters written before it.
                    strTransSQL_D_D.Append(" and (( acno between " & stAcno & " and " & EnAcno & ")")
                    strTransSQL_D_D.Append("or acno in(select acno from " & pTableNameHOAcc & "))")
                End If

                ' The currency was trimmed and upper-cased at the start, so "" or "ALL" skips
                ' the filter here. Quotes are doubled so the code stays a single SQL literal.
                If Not mCurrencyCode = "" And Not mCurrencyCode = "ALL" Then
                    ' The currency filter is added to the view text and to staging table 1 only.
                    ' Staging table 2 keeps every currency.
                    strTransSQL.Append(" and currencycode = '" & mCurrencyCode.Replace("'", "''") & "' ")
                    strTransSQL_D_Temp.Append(" and currencycode = '" & mCurrencyCode.Replace("'", "''") & "' ")
                End If

                ' inI counts the sources written so far. The first source creates the two numbered
                ' staging tables with SELECT INTO, and every later one appends with INSERT. inI is
                ' a Byte, so a 256th increment overflows.
                If inI = 0 Then
                    ' vbTab is only whitespace. The derived table must carry an alias (ab) for
                    ' SELECT INTO to accept it, and the new table takes its columns from the
                    ' strTransSQL_D_Temp select list.
                    ExecuteQuery(" select * into " & pTempTable & "1 from " & vbTab & "( " & strTransSQL_D_Temp.ToString & ") ab", False, 180)
                    ' Staging table 2 is created by its own statement in the same pass, so both
                    ' tables are built from the same set of sources.
                    ExecuteQuery(" select * into " & pTempTable & "2 from " & vbTab & "( " & strTransSQL_D_D.ToString & ") ab", False, 180)
                Else
                    ' Later sources are appended with INSERT ... SELECT * into the tables created
                    ' above, so their select lists must keep the same columns in the same order.
                    ExecuteQuery("insert into  " & pTempTable & "1 select * from ( " & strTransSQL_D_Temp.ToString & ") ab", False, 180)
                    ExecuteQuery("insert into  " & pTempTable & "2 select * from ( " & strTransSQL_D_D.ToString & ") ab", False, 180)
                End If

                ' The staging builders hold one source at a time and are emptied after each write.
                ' strTransSQL is not emptied, because it accumulates the whole view.
                strTransSQL_D_Temp.Length = 0
                strTransSQL_D_D.Length = 0

                ' The credit/debit split reaches only the view text, after the staging tables have
                ' been written. crdr 1–3 are the credit codes and 4–6 the debit codes used
                ' throughout. intCredit 3 adds no split.
                If intCredit = 1 Then
                    strTransSQL.Append(" and crdr < 4 ")
                ElseIf intCredit = 2 Then
                    strTransSQL.Append(" and crdr > 3 ")
                End If

                strTransSQL.Append(" union All ")
                inI = inI + 1

            End If

            ' One pass per month: dtmTempLoop starts on day 1 of Stdate's month, picks the table
            ' name and moves on a month at a time.
            Do While dtmTempLoop <= EnDate
                ' The table name depends only on the first day of the month in hand, which is the
                ' value dtmTempLoop always holds.
                pTrnTableName = GetTrnMonthTableName(dtmTempLoop, False)
                ' Both sides are upper-cased, so the MonthlyTrn match ignores case.
                If InStr(pTrnTableName.ToUpper().ToUpper, "MonthlyTrn".ToUpper) > 0 Then
                    boolQbr = True
                Else
                    boolQbr = False
                End If

                ' A table whose name contains MonthlyTrn is added only while blnNodata is still
                ' False. Only an added MonthlyTrn source sets blnNodata, so such a table enters the
                ' union at most once. Other month
                ' tables are added on every pass. The daily-table block above leaves blnNodata
                ' alone, but sets stAcc to DailyTransactions, so a working date on the 1st, which
                ' maps to that table here as well, does not add it a second time.
                If (boolQbr = False OrElse blnNodata = False) AndAlso pTrnTableName <> stAcc Then

                    If boolQbr Then blnNodata = True

                    ' Month sources repeat the daily block's text with pTrnTableName as the table.
                    ' This keeps every part of the UNION ALL on the same 17 columns in the same
                    ' order, so a change to this column list must also be made in the daily block.
                    strTransSQL.Append(" select BranchCode, TransactionCode, TrnDate, TDBatchNumber, CurrencyCode, Acno, Amount, CrDr, AcType, Operator, Supervisor,vouchertype,VoucherTakenFrom, status, authorised, Auto, type from ")
                    strTransSQL.Append(pTrnTableName)
                    strTransSQL.Append(" where status = 0 and authorised=1 and type <26 and branchcode >0 and auto>0 ")
                    strTransSQL.Append(" and TrnDate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  ")

                    ' Staging table 1 gets this month table with the same base filter and the full
                    ' date range, as the daily block does.
                    strTransSQL_D_Temp.Append(" select BranchCode, TransactionCode, TrnDate, TDBatchNumber, CurrencyCode, Acno, Amount, CrDr, AcType, Operator, Supervisor,vouchertype,VoucherTakenFrom, status, authorised from ")
                    strTransSQL_D_Temp.Append(pTrnTableName)
                    strTransSQL_D_Temp.Append(" where status = 0 and authorised=1 and type <26 and branchcode >0 and auto>0 ")
                    strTransSQL_D_Temp.Append(" and TrnDate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  ")

                    strTransSQL_D_D.Append(" select BranchCode, TransactionCode, TrnDate, TDBatchNumber, CurrencyCode, Acno, Amount, CrDr, AcType, Operator, Supervisor,vouchertype,VoucherTakenFrom, status, authorised from ")
                    strTransSQL_D_D.Append(pTrnTableName)
                    strTransSQL_D_D.Append(" where status = 0 and authorised=1 and type <26 and branchcode >0 and auto>0 ")
                    strTransSQL_D_D.Append(" and TrnDate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  ")

                    ' The type, currency and account filters below mirror the daily block. The
                    ' staging tables are therefore filtered the same way whichever source a row
                    ' came from, apart from the credit-cash narrowing further down.
                    If stAcType > 0 And enAcType > 0 Then
                        strTransSQL_D_Temp.Append(" and actype between " & stAcType & " and " & enAcType)
                    End If

                    If Not mCurrencyCode = "" And Not mCurrencyCode = "ALL" Then
                        strTransSQL_D_Temp.Append(" and currencycode = '" & mCurrencyCode.Replace("'", "''") & "' ")
                    End If

                    If stAcno > 0 And EnAcno > 0 Then
                        strTransSQL_D_Temp.Append(" and acno between " & stAcno & " and " & EnAcno)

                        strTransSQL_D_D.Append(" and (( acno between " & stAcno & " and " & EnAcno & ")")
                        strTransSQL_D_D.Append("or acno in(select acno from " & pTableNameHOAcc & "))")
                    End If

                    ' For credit cash, the staging tables are narrowed further. The first keeps
                    ' only crdr 1. The second keeps only crdr 3 rows whose branchcode differs from
                    ' transactioncode. The daily-table block above does not narrow them this way.
                    If intCredit = 1 AndAlso intTrn = 1 Then
                        strTransSQL_D_Temp.Append(" and crdr = 1 ")
                        strTransSQL_D_D.Append(" and crdr = 3 and branchcode <> transactioncode")
                    End If

                    ' This follows the same create-then-append rule. inI carries over from the
                    ' daily block, so when the daily table was read, the month tables append to
                    ' it.
                    If inI = 0 Then
                        ExecuteQuery(" select * into " & pTempTable & "1 from " & vbTab & "( " & strTransSQL_D_Temp.ToString & ") ab", False, 180)
                        ExecuteQuery(" select * into " & pTempTable & "2 from " & vbTab & "( " & strTransSQL_D_D.ToString & ") ab", False, 180)
                    Else
                        ExecuteQuery("insert into  " & pTempTable & "1 select * from ( " & strTransSQL_D_Temp.ToString & ") ab", False, 180)
                        ExecuteQuery("insert into  " & pTempTable & "2 select * from ( " & strTransSQL_D_D.ToString & ") ab", False, 180)
                    End If
                    strTransSQL_D_Temp.Length = 0
                    strTransSQL_D_D.Length = 0

                    If intCredit = 1 Then
                        strTransSQL.Append(" and crdr < 4 ")
                    ElseIf intCredit = 2 Then
                        strTransSQL.Append(" and crdr > 3 ")
                    End If

                    strTransSQL.Append(" union All ")
                    inI = inI + 1
                End If
                ' Because dtmTempLoop always sits on day 1, adding a month never clips. Starting
                ' from the 31st of January, DateAdd would give the last day of February and then
                ' the 28th or 29th of March, drifting away from month ends.
                dtmTempLoop = DateAdd(DateInterval.Month, 1, dtmTempLoop)
            Loop

            ' Each source ends with the 11-character separator " union All ". Dropping the last 10
            ' characters removes "union All " and leaves only a harmless space. If the separator
            ' text changes, this count must change with it. If no source was added (for example
            ' Stdate after EnDate and EnDate not the working date), the length goes negative and
            ' Substring throws.
            stAcc = strTransSQL.ToString.Substring(0, strTransSQL.ToString.Length - 10)

            ' Every report query below except the individual credit "All" one reads this view.
            ExecuteQuery("Create View Above1Lack as " & stAcc, False, 180)
            ' Clearing this builder is required. The individual credit "All" report appends its
            ' own month selects to the same builder to build DepositDataGeneration, and any text
            ' left here would end up at the front of that view.
            strTransSQL.Length = 0


            ' pBaseType 1 or 2 takes the address from the account's branch instead of the
            ' customer. pPO_DD_All 1 or 2 then picks voucher type 3 or 2 and takes the name from
            ' trnremitdetails.favouring. vBaseQuery is appended only in the individual reports, so
            ' the voucher-type limit does not reach the consolidated ones.
            If pBaseType = 1 Or pBaseType = 2 Then
                ' Both remittance choices read the payee from trnremitdetails through the row's
                ' auto, branchcode and trndate. That correlation is why Above1Lack keeps the Auto
                ' column. Only the voucher type differs between the two.
                If pPO_DD_All = 1 Then
                    ' For example, pBaseType 1 with pPO_DD_All 1 makes each individual report add
                    ' " and m.vouchertype = 3 " after its other conditions.
                    vBaseQuery = " and m.vouchertype = " & 3 & " "
                    ' The payee name is a scalar subquery correlated on auto, branchcode and
                    ' trndate. It yields NULL when nothing matches, and the database raises an
                    ' error if it finds more than one row for a transaction.
                    vPayTo = " (Select R.favouring from trnremitdetails R where R.Auto = m.auto and r.branchcode=m.branchcode and r.trndate=m.trndate) "
                ElseIf pPO_DD_All = 2 Then
                    vBaseQuery = " and m.vouchertype = " & 2 & " "
                    vPayTo = " (Select R.favouring from trnremitdetails R where R.Auto = m.auto and r.branchcode=m.branchcode and r.trndate=m.trndate) "
                Else
                    ' Any other pPO_DD_All value, including the default 0, keeps the branch
                    ' address but adds no voucher limit and shows the account's own name.
                    vBaseQuery = ""
                    vPayTo = " a.Name "
                End If

                ' pstrcode ends with a comma because it is always inserted ahead of further
                ' columns in the select list.
                pstrcode = " ( Select b.Address1 from branchmaster b where b.code = a.branchcode )as ResAddress1 , " & _
                            " ( Select b.Address2 from branchmaster b where b.code = a.branchcode ) as ResAddress2 , " & _
                            " ( Select b.Address3 from branchmaster b where b.code = a.branchcode ) as ResAddress3 , " & _
                            " ( Select b.City from branchmaster b where b.code = a.branchcode ) as ResCity , " & _
                            " ( Select b.Pin from branchmaster b where b.code = a.branchcode ) as ResPin , "

                ' pstrcode1 goes into the select list and pstrcode2 into the GROUP BY. They must
                ' name the same columns, since every non-aggregated column of a consolidated
                ' select has to appear in its GROUP BY.
                pstrcode1 = ",ResCity,ResPin "

                ' The extra grouped columns have the same text in both pBaseType arms, because
                ' both address variants expose ResCity and ResPin under those names.
                pstrcode2 = ",ResCity,ResPin "
            Else
                ' Like the branch variant, every subquery here refers to alias a, so any query
                ' that pastes pstrcode must name Accounts as a. A customer number with no Customer
                ' row gives NULL in all five columns and does not drop the transaction.
                pstrcode = " ( Select c.ResAddress1 from Customer c  where c.code = a.Customernumber ) as ResAddress1 , " & _
                            " ( Select c.ResAddress2 from Customer c  where c.code = a.Customernumber ) as ResAddress2 , " & _
                            " ( Select c.ResAddress3 from Customer c  where c.code = a.Customernumber ) as ResAddress3 , " & _
                            " ( Select c.ResCity from Customer c  where c.code = a.Customernumber ) as ResCity , " & _
                            " ( Select c.ResPin from Customer c  where c.code = a.Customernumber ) as ResPin , "

                ' Outside the branch-based path the name is always the account's own Name column,
                ' whatever pPO_DD_All holds, and vBaseQuery stays empty.
                vPayTo = " a.Name "

                pstrcode1 = ",ResCity,ResPin "

                pstrcode2 = ",ResCity,ResPin "

            End If

            If stAcType > 0 And enAcType > 0 Then
                pStrCon1 = " and m.actype between " & stAcType & " and " & enAcType & " "
                ' pStrAccType uses alias a, so it filters the Accounts row rather than the
                ' transaction. It is appended to each report query that joins Accounts, after the
                ' join conditions.
                pStrAccType = " and a.actype between " & stAcType & " and " & enAcType & " "
            End If

            If Not mCurrencyCode = "" And Not mCurrencyCode = "ALL" Then
                ' Example: stAcType 10, enAcType 20 and currency INR give " and a.actype between
                ' 10 and 20  and a.currencycode = 'INR' ". With a currency but no type range, only
                ' the currency condition is present.
                pStrAccType = pStrAccType & " and a.currencycode = '" & mCurrencyCode.Replace("'", "''") & "' "
            End If
            ' The result stays Nothing unless one of the report paths below assigns m_Report to
            ' it.
            GetAboveTenLack = Nothing
            If Stdate = mWorkingDate Then
                pTableName = "DailyTransactions"
            Else
                pTableName = "MonthlyTransactions"
            End If

            ' intOptCon 1 gives one row per account. Amounts are summed, trndate shows the latest
            ' date, and operator and supervisor are fixed at 0. Any other value gives one row per
            ' transaction, with operator and supervisor codes.
            If intOptCon = 1 Then

                Select Case intCredit
                    ' In the consolidated credit reports, intTrn picks the credit codes as the
                    ' queries below use them: crdr 1 for cash, 2 for clearing, 3 for transfer, and
                    ' all three for "All".
                    Case 1 'Credit

                        Select Case intTrn
                            Case 1  'Cash
                                pRepTitle = "Consolidated Credit Cash"
                                mSql.Length = 0

                                Dim pTempTabledep As String
                                Dim pTempTablebatch As String
                                Dim pTempTransTable As String

                                ' On SQL Server, the view rows for the account and date range are
                                ' first copied into an indexed temp table, so both selects below
                                ' read that copy rather than the month-table union behind the
                                ' view. Oracle runs the same two selects as one UNION ALL over the
                                ' view.
                                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                                    ' In this format MM is the month. The name therefore carries
                                    ' hour, month, second, day, month and year, and no minutes.
                                    pTempTabledep = "#tmpAbove10lakh" & Now().ToString("hhMMssddMMyyyy")
                                    ' Only rows in the account range and date range are copied,
                                    ' with every crdr value. Both selects below need crdr 1 and
                                    ' crdr 3 rows from this copy.
                                    pStrQuery = " select * into " & pTempTabledep & " from Above1Lack where acno between " & stAcno & " and " & EnAcno & _
                                                "  and Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' "
                                    ExecuteQuery(pStrQuery, False, 360)
                                    ' The index keys follow the filters used below: crdr first,
                                    ' then trndate, acno and actype. The other selected columns
                                    ' are included.
                                    pStrQuery = "CREATE NONCLUSTERED INDEX ix_" & pTempTabledep & "_above ON " & pTempTabledep & " (CrDr,TrnDate,Acno,AcType) INCLUDE (BranchCode,TransactionCode,TDBatchNumber,CurrencyCode,Amount)  "
                                    ExecuteQuery(pStrQuery, False, 180)

                                    ' Holds the direct cash credits (crdr 1) of the selected
                                    ' accounts. Batch-linked transfers are added to it next.
                                    pTempTransTable = "#tmpAbovelakhtrn" & Now().ToString("hhMMssddMMyyyy")
                                    ' These three temporary tables use the same stamp format,
                                    ' which has no random part, unlike pTempTable. Within this
                                    ' branch they differ only by prefix.
                                    pStrQuery = ""
                                    ' Accounts with status 9 (a NULL status counts as 0) are kept
                                    ' only if their closingdate is on or after EnDate. The same
                                    ' account test is repeated in every report query.
                                    pStrQuery = "select  m.currencycode, m.trndate as TrnDate , m.acno , 0 as crdr,  " & vPayTo & _
                                           " as Name,c1.pan,c1.ResAddress1,c1.ResAddress2 ,c1.ResAddress3,c1.rescity,c1.respin," & _
                                           "  0 as WithDrawn ,m.Amount as Deposit, a.openingdate  into " & pTempTransTable & _
                                           " from " & pTempTabledep & " m, Accounts a,customer c1   where c1.code=a.customernumber and m.acno between " & stAcno & " and " & EnAcno & _
                                           "  and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                           " and m.crdr = 1 " & _
                                           " and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.acno = a.acno " & _
                                           " and m.actype = a.actype " & pTaboutdef & pStrAccType
                                    ' This statement must run first. Its SELECT INTO creates
                                    ' pTempTransTable, which the INSERT below then adds to.
                                    ExecuteQuery(pStrQuery, False, 360)

                                    ' Batch keys (trndate, tdbatchnumber) are taken from every
                                    ' cash credit in the date range across all accounts, not only
                                    ' those in the account range.
                                    pTempTablebatch = "#tmpAbove10Batch" & Now().ToString("hhMMssddMMyyyy")
                                    ' It reads the view, not the indexed copy, because the copy
                                    ' holds only the account range. Reading the copy would lose
                                    ' batches whose cash credit sits on an account outside the
                                    ' range.
                                    pStrQuery = "select distinct trndate, tdbatchnumber  into " & pTempTablebatch & " from Above1Lack m1 where m1.CrDr = 1 and m1.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' "
                                    ExecuteQuery(pStrQuery, False, 360)
                                    pStrQuery = ""
                                    ' Transfer credits (crdr 3) posted by another branch
                                    ' (TransactionCode differs from branchcode) in a batch that
                                    ' also holds a cash credit are counted as cash deposits. The
                                    ' batch keys are DISTINCT, so each transfer joins once,
                                    ' however many cash rows share its batch.
                                    pStrQuery = "  insert into " & pTempTransTable & " select  m.currencycode, m.trndate as TrnDate , m.acno , 0 as crdr,  " & vPayTo & _
                                         " as Name,c1.pan,c1.ResAddress1,c1.ResAddress2 ,c1.ResAddress3,c1.rescity,c1.respin, " & _
                                         "  0 as WithDrawn ,m.Amount as Deposit,a.openingdate  " & _
                                         "from " & pTempTabledep & " m, customer c1, (select distinct trndate, tdbatchnumber  from " & pTempTablebatch & " m1) m2, Accounts a " & _
                                         " where c1.code =a.customernumber and m.acno between " & stAcno & " and " & EnAcno & "  and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                         " and m.crdr = 3 and m.TransactionCode <> m.branchcode and m.TrnDate = m2.TrnDate and m.TDBatchNumber = m2.TDBatchNumber  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.acno = a.acno  and m.actype = a.actype " & pTaboutdef & pStrAccType
                                    ' The INSERT lists the same columns in the same order as the
                                    ' select that created pTempTransTable, with WithDrawn before
                                    ' Deposit in both, because the insert matches columns by
                                    ' position.
                                    ExecuteQuery(pStrQuery, False, 360)

                                    ' Rows are grouped per currency, account, name, pan and
                                    ' address. If an account's name or address differs between its
                                    ' rows, as payee names from trnremitdetails can, the account
                                    ' splits into several groups. Each group is then tested
                                    ' against the amount range on its own.
                                    mSql.Append("Select currencycode,max(trndate) as trndate,acno,crdr,pan,name,sum(withdrawn) as withdrawn,sum(deposit) as deposit,ResAddress1,ResAddress2,ResAddress3 " & pstrcode1)
                                    mSql.Append(",0 as operator,0 Supervisor, openingdate ")

                                    mSql.Append("from (")
                                    ' The derived table is just pTempTransTable here, so the
                                    ' grouping below sees direct cash credits and batch-linked
                                    ' transfers together.
                                    mSql.Append(" select * from  " & pTempTransTable)
                                Else
                                    mSql.Append("Select currencycode,max(trndate) as trndate,acno,crdr,pan,name,sum(withdrawn) as withdrawn,sum(deposit) as deposit,ResAddress1,ResAddress2,ResAddress3 " & pstrcode1)
                                    mSql.Append(",0 as operator,0 Supervisor, openingdate ")
                                    mSql.Append("from (")

                                    ' The first Oracle part takes direct cash credits straight
                                    ' from the view, with the same joins and account tests as the
                                    ' SQL Server staging select.
                                    mSql.Append("select  m.currencycode, m.trndate as TrnDate , m.acno , 0 as crdr,  " & vPayTo & _
                                                " as Name,c1.pan,c1.ResAddress1,c1.ResAddress2 ,c1.ResAddress3,c1.rescity,c1.respin," & _
                                                "  0 as WithDrawn ,m.Amount as Deposit, a.openingdate  from Above1Lack  m, Accounts a,customer c1   where c1.code=a.customernumber and " & _
                                                "m.acno between " & stAcno & " and " & EnAcno & _
                                                "  and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                                " and m.crdr = 1 " & _
                                                " and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.acno = a.acno " & _
                                                " and m.actype = a.actype " & pTaboutdef & pStrAccType)

                                    ' The second part repeats the batch rule inline. The DISTINCT
                                    ' subquery over Above1Lack takes the place of the SQL Server
                                    ' batch table.
                                    mSql.Append("  union all select  m.currencycode, m.trndate as TrnDate , m.acno , 0 as crdr,  " & vPayTo & _
                                       " as Name,c1.pan,c1.ResAddress1,c1.ResAddress2 ,c1.ResAddress3,c1.rescity,c1.respin, " & _
                                       "  0 as WithDrawn ,m.Amount as Deposit,a.openingdate  from Above1Lack m, customer c1, (select distinct trndate, tdbatchnumber  from Above1Lack m1 where m1.CrDr = 1 and m1.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                       " ) m2, Accounts a " & _
                                       " where c1.code =a.customernumber and m.acno between " & stAcno & " and " & EnAcno & "  and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                       " and m.crdr = 3 and m.TransactionCode <> m.branchcode and m.TrnDate = m2.TrnDate and m.TDBatchNumber = m2.TDBatchNumber  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.acno = a.acno  and m.actype = a.actype " & pTaboutdef & pStrAccType)
                                End If
                                ' The derived table needs an alias. The optional acno filter and
                                ' the GROUP BY that follow refer to its columns without a prefix.
                                mSql.Append(") ab")
                                ' The account list is applied outside the derived table but before
                                ' GROUP BY, so only listed accounts are summed.
                                If pIsForZALDEVIA = True Then
                                    If pZALDEVIAAcno.Trim <> "" Then mSql.Append(" where acno in (" & pZALDEVIAAcno.ToString & ")")
                                End If
                                ' Every non-aggregated, non-constant column of the select list
                                ' appears here. A column added to the select list must be added to
                                ' this list as well, or the database rejects the query.
                                mSql.Append(" " & " group by currencycode,acno,name,crdr,pan,ResAddress1,ResAddress2,ResAddress3 " & pstrcode2 & ",openingdate ")
                                ' An account is kept only when its summed deposits lie between the
                                ' two amounts, both included.
                                mSql.Append(" having sum(Deposit) Between " & StCurrentAmount & " And " & EnCurrentAmount)


                            Case 2 'Clearing
                                pRepTitle = "Consolidated Credit Claering"
                                mSql.Length = 0
                                ' Unlike consolidated cash, clearing takes pan from a correlated
                                ' Customer subquery and the address from pstrcode. pBaseType
                                ' therefore decides whether the address is the branch's or the
                                ' customer's, while pan is always filled from Customer.
                                mSql.Append("Select currencycode,max(trndate) as trndate,acno,crdr,pan,name,sum(withdrawn) as withdrawn,sum(deposit) as deposit,ResAddress1,ResAddress2,ResAddress3 " & pstrcode1)
                                mSql.Append(",0 as operator,0 Supervisor, openingdate ")

                                mSql.Append("from (")
                                ' Clearing credits are crdr 2. The address columns come from
                                ' pstrcode, customer or branch according to pBaseType.
                                mSql.Append(" select  m.currencycode,m.trndate as TrnDate , m.acno , 0 as crdr,  ( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan,  " & _
                                            vPayTo & " as Name, " & pstrcode & _
                                            " 0 as WithDrawn ,m.Amount as Deposit, a.openingdate  " & _
                                            " from Above1Lack m, Accounts a " & _
                                            " where m.acno between " & stAcno & " and " & EnAcno & _
                                            "  and m.authorised = 1 and m.status = 0 and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                            " and m.crdr = 2 " & _
                                            " and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.acno = a.acno " & _
                                            " and m.actype = a.actype " & pTaboutdef & pStrAccType)

                                mSql.Append(") ab")

                                If pIsForZALDEVIA = True Then
                                    If pZALDEVIAAcno.Trim <> "" Then mSql.Append(" where acno in (" & pZALDEVIAAcno.ToString & ")")
                                End If
                                mSql.Append(" " & " group by currencycode,acno,name,crdr,pan,ResAddress1,ResAddress2,ResAddress3 " & pstrcode2 & ", openingdate ")
                                ' Example: with StCurrentAmount 1000000 and EnCurrentAmount
                                ' 99999999, an account with clearing credits of 600000 and 500000
                                ' has a total of 1100000 and is kept, though neither credit would
                                ' pass alone.
                                mSql.Append(" having sum(Deposit)  Between " & StCurrentAmount & " And " & EnCurrentAmount)


                            Case 3 'Transfer
                                pRepTitle = "Consolidated Credit Transfer"
                                mSql.Length = 0
                                mSql.Append("Select currencycode,max(trndate) as trndate,acno,crdr,pan,name,sum(withdrawn) as withdrawn,sum(deposit) as deposit,ResAddress1,ResAddress2,ResAddress3 " & pstrcode1)
                                mSql.Append(",0 as operator,0 Supervisor,openingdate ")

                                mSql.Append("from (")
                                ' Transfer credits leave out VoucherTakenFrom 13. The Oracle
                                ' credit/debit cash report counts exactly those VoucherTakenFrom
                                ' 13 transfers as cash, so on Oracle the two reports never both
                                ' count the same transfer.
                                mSql.Append(" select  m.currencycode, m.trndate as TrnDate , m.acno , 0 as crdr,  ( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan ,  " & _
                                             vPayTo & " as Name ," & pstrcode & _
                                             " 0 as WithDrawn ,m.Amount as Deposit, a.openingdate  " & _
                                             "from Above1Lack m, Accounts a " & _
                                             " where m.acno between " & stAcno & " and " & EnAcno & _
                                             "  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                             " and m.crdr = 3 and m.vouchertakenFrom <> 13 " & _
                                             " and m.acno = a.acno " & _
                                             " and m.actype = a.actype " & pTaboutdef & pStrAccType)


                                mSql.Append(") ab ")

                                If pIsForZALDEVIA = True Then
                                    If pZALDEVIAAcno.Trim <> "" Then mSql.Append(" where acno in (" & pZALDEVIAAcno.ToString & ")")
                                End If
                                mSql.Append(" " & " group by currencycode,acno,name,crdr,pan,ResAddress1,ResAddress2,ResAddress3 " & pstrcode2 & ", openingdate ")
                                mSql.Append(" having sum(Deposit)  Between " & StCurrentAmount & " And " & EnCurrentAmount)


                            Case 4 'All(Cash/clearing/transfer)
                                pRepTitle = "Consolidated Credit All(Cash/clearing/transfer)"
                                mSql.Length = 0
                                ' Example: an account with cash 400000, clearing 300000 and
                                ' transfer 350000 in the period sums to 1050000. It passes a range
                                ' of 1000000 to 99999999 even though no single kind reaches it.
                                mSql.Append("Select currencycode,max(trndate) as trndate,acno,crdr,pan,name,sum(withdrawn) as withdrawn,sum(deposit) as deposit,ResAddress1,ResAddress2,ResAddress3 " & pstrcode1)
                                mSql.Append(",0 as operator,0 Supervisor,openingdate ")

                                mSql.Append("from (")

                                ' "All" sums crdr 1–3 as they stand. It applies neither the
                                ' VoucherTakenFrom 13 exclusion of the transfer report nor the
                                ' batch rule of the cash report.
                                mSql.Append(" select  m.currencycode, m.trndate as TrnDate , m.acno , 0 as crdr,  ( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan ,  " & _
                                       vPayTo & " as Name, " & pstrcode & _
                                       " 0 as WithDrawn , m.Amount as Deposit, a.openingdate  " & _
                                       " from Above1Lack m, Accounts a " & _
                                       " where m.acno between " & stAcno & " and " & EnAcno & _
                                       "  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                       " and m.crdr in (1,2,3) " & _
                                       " and m.acno = a.acno " & _
                                       " and m.actype = a.actype " & pTaboutdef & pStrAccType)

                                mSql.Append(") ab")
                                If pIsForZALDEVIA = True Then
                                    If pZALDEVIAAcno.Trim <> "" Then mSql.Append(" where acno in (" & pZALDEVIAAcno.ToString & ")")
                                End If
                                mSql.Append(" " & " group by currencycode,acno,name,crdr,pan,ResAddress1,ResAddress2,ResAddress3 " & pstrcode2 & ", openingdate ")
                                mSql.Append(" having sum(Deposit)  Between " & StCurrentAmount & " And " & EnCurrentAmount)


                            Case Else

                        End Select

                    Case 2 'Debit
                        ' The consolidated debit reports use crdr 4 for cash, 5 for clearing and 6
                        ' for transfer, and test summed withdrawals against the amount range.
                        Select Case intTrn
                            Case 1 'Cash

                                pRepTitle = "Consolidated Debit Cash"
                                mSql.Length = 0
                                ' Direct cash withdrawals (crdr 4) are staged first. Batch-linked
                                ' transfer debits are appended next, and the two are then grouped
                                ' together.
                                Dim pTempTransTable As String
                                ' Same prefix and stamp format as the credit-cash transaction
                                ' table. The two never meet in one call, since intCredit sends a
                                ' call down only one branch.
                                pTempTransTable = "#tmpAbovelakhtrn" & Now().ToString("hhMMssddMMyyyy")
                                pStrQuery = ""
                                ' Here Deposit comes before WithDrawn. The outer select names its
                                ' columns, so the order does not matter there, but the INSERT
                                ' below must keep this same order.
                                pStrQuery = " select  m.currencycode,m.trndate as TrnDate , m.acno , 0 as crdr,  " & vPayTo & _
                                      " as Name,c1.pan,c1.ResAddress1,c1.ResAddress2 ,c1.ResAddress3,c1.rescity,c1.respin," & _
                                     "  0 as Deposit ,m.Amount as WithDrawn, a.openingdate  " & _
                                     "into " & pTempTransTable & _
                                     " from Above1Lack m, Accounts a,customer c1  " & _
                                     "  where c1.code=a.customernumber and " & _
                                     " m.acno between " & stAcno & " and " & EnAcno & _
                                     "  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                     " and m.crdr = 4  " & _
                                     " and m.acno = a.acno " & _
                                     " and m.actype = a.actype " & pTaboutdef & pStrAccType
                                ' This statement must run before the INSERT, because its SELECT
                                ' INTO creates pTempTransTable.
                                ExecuteQuery(pStrQuery, False, 180)
                                ' Transfer debits (crdr 6) from another branch, in a batch that
                                ' also holds a cash withdrawal, are counted as cash withdrawals.
                                ' The batch list is built inline and covers all accounts.
                                pStrQuery = " insert into " & pTempTransTable & " select  m.currencycode,m.trndate as TrnDate , m.acno , 0 as crdr,  " & vPayTo & _
                                     " as Name,c1.pan,c1.ResAddress1,c1.ResAddress2 ,c1.ResAddress3,c1.rescity,c1.respin,  0 as Deposit ,m.Amount as WithDrawn, a.openingdate  from Above1Lack m, customer c1, (select distinct trndate, tdbatchnumber  from Above1Lack m1 where m1.CrDr = 4 and m1.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                     " ) m2, Accounts a " & _
                                     " where c1.code =a.customernumber and  m.acno between " & stAcno & " and " & EnAcno & _
                                     "  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                     " and m.crdr = 6 and m.TransactionCode <> m.branchcode and m.TrnDate = m2.TrnDate and m.TDBatchNumber = m2.TDBatchNumber " & _
                                     " and m.acno = a.acno " & _
                                     " and m.actype = a.actype " & pTaboutdef & pStrAccType
                                ExecuteQuery(pStrQuery, False, 180)
                                mSql.Append("Select currencycode,max(trndate) as trndate,acno,crdr,pan,name,sum(withdrawn) as withdrawn,sum(deposit) as deposit,ResAddress1,ResAddress2,ResAddress3 " & pstrcode1)
                                mSql.Append(",0 as operator,0 Supervisor,openingdate ")
                                mSql.Append("from (")
                                ' The outer query groups the staged rows. The alias ab lets the
                                ' optional acno filter and the GROUP BY name columns without a
                                ' prefix.
                                mSql.Append(" select * from " & pTempTransTable & " ) ab ")

                                If pIsForZALDEVIA = True Then
                                    If pZALDEVIAAcno.Trim <> "" Then mSql.Append(" where acno in (" & pZALDEVIAAcno.ToString & ")")
                                End If
                                mSql.Append(" " & " group by currencycode,acno,name,crdr,pan,ResAddress1,ResAddress2,ResAddress3 " & pstrcode2 & ", openingdate ")
                                ' Debit reports test the summed withdrawals against the amount
                                ' range.
                                mSql.Append(" having sum(WithDrawn)  Between " & StCurrentAmount & " And " & EnCurrentAmount)

                            Case 2 'Clearing
                                pRepTitle = "Consolidated Debit clearing"
                                mSql.Length = 0
                                mSql.Append("Select currencycode,max(trndate) as trndate,acno,crdr,pan,name,sum(withdrawn) as withdrawn,sum(deposit) as deposit,ResAddress1,ResAddress2,ResAddress3 " & pstrcode1)
                                mSql.Append(",0 as operator,0 Supervisor,openingdate ")

                                mSql.Append("from (")
                                ' Debit clearing reads crdr 5 rows straight from the view in one
                                ' derived table. There is no second part to combine, and no
                                ' temporary table is created.
                                mSql.Append(" select m.currencycode, m.trndate as TrnDate , m.acno , 0 as crdr,  ( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan ,  " & _
                                     vPayTo & " as Name ," & pstrcode & _
                                     " 0 as Deposit , m.Amount as WithDrawn, a.openingdate  " & _
                                     "from Above1Lack m, Accounts a " & _
                                     " where m.acno between " & stAcno & " and " & EnAcno & _
                                     "  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                     " and m.crdr = 5 " & _
                                     "and m.acno = a.acno " & _
                                     " and m.actype = a.actype " & pTaboutdef & pStrAccType)

                                mSql.Append(") ab ")

                                If pIsForZALDEVIA = True Then
                                    If pZALDEVIAAcno.Trim <> "" Then mSql.Append(" where acno in (" & pZALDEVIAAcno.ToString & ")")
                                End If
                                mSql.Append(" " & " group by currencycode,acno,name,crdr,pan,ResAddress1,ResAddress2,ResAddress3 " & pstrcode2 & " , openingdate ")
                                ' Example: with a range of 1000000 to 5000000, clearing
                                ' withdrawals of 700000 and 400000 total 1100000 and qualify.
                                ' Deposit is 0 on every row of this report.
                                mSql.Append(" having sum(WithDrawn)  Between " & StCurrentAmount & " And " & EnCurrentAmount)


                            ' Transfer debits are crdr 6, leaving out VoucherTakenFrom 13.
                            Case 3 'Transfer

                                pRepTitle = "Consolidated Debit Transfer"
                                mSql.Length = 0
                                mSql.Append("Select currencycode,max(trndate) as trndate,acno,crdr,pan,name,sum(withdrawn) as withdrawn,sum(deposit) as deposit ,ResAddress1,ResAddress2,ResAddress3 " & pstrcode1)
                                mSql.Append(",0 as operator,0 Supervisor,openingdate ")

                                mSql.Append("from (")
                                ' Unlike debit cash, no batch rule applies. Every crdr 6 row not
                                ' taken from VoucherTakenFrom 13 counts, whichever branch posted
                                ' it.
                                mSql.Append(" select m.currencycode, m.trndate as TrnDate , m.acno , 0 as crdr,  ( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan ,  " & _
                                            vPayTo & " as Name ," & pstrcode & _
                                            " 0 as Deposit ,m.Amount as WithDrawn, a.openingdate  " & _
                                            "from Above1Lack m, Accounts a " & _
                                            " where m.acno between " & stAcno & " and " & EnAcno & _
                                            "  and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                            " and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 and m.crdr = 6 and m.VoucherTakenFrom <> 13 " & _
                                            " and m.acno = a.acno " & _
                                            " and m.actype = a.actype " & pTaboutdef & pStrAccType)

                                mSql.Append(") ab ")

                                If pIsForZALDEVIA = True Then
                                    If pZALDEVIAAcno.Trim <> "" Then mSql.Append(" where acno in (" & pZALDEVIAAcno.ToString & ")")
                                End If
                                mSql.Append(" " & " group by currencycode,acno,name,crdr,pan,ResAddress1,ResAddress2,ResAddress3 " & pstrcode2 & ", openingdate ")
                                mSql.Append(" having sum(WithDrawn)  Between " & StCurrentAmount & " And " & EnCurrentAmount)

                            Case 4 'All(Cash/Clearing/Transfer)
                                pRepTitle = "Consolidated Debit All(Cash/Clearing/Transfer)"
                                mSql.Length = 0

                                mSql.Append("Select currencycode,max(trndate) as trndate,acno,crdr,pan,name,sum(withdrawn) as withdrawn,sum(deposit) as deposit ,ResAddress1,ResAddress2,ResAddress3 " & pstrcode1)
                                mSql.Append(",0 as operator,0 Supervisor,openingdate ")

                                mSql.Append("from (")
                                ' All three debit codes are summed together, with neither the
                                ' batch rule of debit cash nor the VoucherTakenFrom exclusion of
                                ' debit transfer.
                                mSql.Append(" select  m.currencycode, m.trndate as TrnDate , m.acno , 0 as crdr,  ( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan,  " & _
                                            vPayTo & " as Name ," & pstrcode & _
                                            " 0 as Deposit , m.Amount as WithDrawn, a.openingdate  " & _
                                            "from Above1Lack m, Accounts a " & _
                                            " where m.acno between " & stAcno & " and " & EnAcno & _
                                            "  and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                            " and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 and m.crdr in (4,5,6) " & _
                                            " and m.acno = a.acno " & _
                                            " and m.actype = a.actype " & pTaboutdef & pStrAccType)

                                mSql.Append(") ab ")

                                If pIsForZALDEVIA = True Then
                                    If pZALDEVIAAcno.Trim <> "" Then mSql.Append(" where acno in (" & pZALDEVIAAcno.ToString & ")")
                                End If
                                mSql.Append(" " & " group by currencycode,acno,name,crdr,pan,ResAddress1,ResAddress2,ResAddress3 " & pstrcode2 & " , openingdate")
                                mSql.Append(" having sum(WithDrawn)  Between " & StCurrentAmount & " And " & EnCurrentAmount)


                            Case Else

                        End Select

                    Case 3 'Credit/Debit
                        Select Case intTrn
                            Case 1 'Cash

                                pRepTitle = "Consolidated Credit/Debit Cash"
                                mSql.Length = 0

                                ' The two database paths count transfer rows as cash in different
                                ' ways. Oracle takes crdr 3 or 6 with VoucherTakenFrom 13. SQL
                                ' Server takes crdr 3 or 6 posted by another branch in a batch
                                ' that also holds a cash row.
                                Select Case DBType

                                    Case EnumClass.DataBaseTypeEnum.Oracle

                                        ' Oracle creates pTempTable directly with CREATE TABLE ...
                                        ' AS over this query. The table's column names come from
                                        ' the select list and its aliases.
                                        mSql.Append(" create table " & pTempTable & " as select  m.currencycode, m.trndate as TrnDate , m.acno , 0 as crdr, ")
                                        ' pan is blank when the address comes from branchmaster
                                        ' (pBaseType 1 or 2). Otherwise it is read from the joined
                                        ' customer row.
                                        mSql.Append(IIf(pBaseType = 1 Or pBaseType = 2, " '' Pan", " pan") & " ,   a.Name  ,ResAddress1,ResAddress2,ResAddress3" & pstrcode1 & ",")
                                        ' Example: a crdr 3 row with VoucherTakenFrom 13 and
                                        ' amount 250000 lands as Deposit 250000 and WithDrawn 0.
                                        ' The same row with any other VoucherTakenFrom is removed
                                        ' by the WHERE clause below.
                                        mSql.Append(" (case when (m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom = 13)) then m.Amount else 0 end) as Deposit,")
                                        mSql.Append(" (case when (m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom = 13)) then m.Amount else 0 end ) as WithDrawn , a.openingdate ")
                                        mSql.Append("  from Above1Lack m, Accounts a ")

                                        If pBaseType = 1 Or pBaseType = 2 Then
                                            ' The explicit join binds to Accounts a, the table
                                            ' just before it, so the ON clause can use a's
                                            ' columns. The comma join with m is settled in the
                                            ' WHERE clause.
                                            mSql.Append(" inner join  branchmaster c on c.code = a.branchcode ")
                                        Else
                                            mSql.Append(" inner join  customer C on c.code = a.Customernumber ")
                                        End If

                                        mSql.Append(" where m.acno between " & stAcno & " and " & EnAcno & " ")
                                        mSql.Append(" and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                                        ' The WHERE clause keeps exactly the rows that one of the
                                        ' two CASE columns counts, so every kept row puts its
                                        ' amount in either Deposit or WithDrawn.
                                        mSql.Append(" and (m.crdr in (1,4) or (m.crdr in (3,6) and m.VoucherTakenFrom = 13)) ")
                                        mSql.Append(" and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 and m.acno = a.acno  and m.actype = a.actype  ")
                                        mSql.Append(pTaboutdef & pStrAccType)
                                    Case Else

                                        ' The first SQL Server part takes direct cash rows, crdr 1
                                        ' and 4. Transfer rows are added by the second part under
                                        ' the batch rule.
                                        mSql.Append(" select  m.currencycode, m.trndate as TrnDate , m.acno , 0 as crdr, ")
                                        mSql.Append(IIf(pBaseType = 1 Or pBaseType = 2, " '' Pan", " pan") & " ,   a.Name  ,ResAddress1,ResAddress2,ResAddress3" & pstrcode1 & ",")
                                        mSql.Append(" (case when m.crdr = 1 then m.Amount else 0 end) as Deposit,")
                                        mSql.Append(" (case when m.crdr = 4 then m.Amount else 0 end ) as WithDrawn , a.openingdate ")
                                        ' The INTO sits in the first SELECT of the union, where
                                        ' SQL Server requires it. The table is created from the
                                        ' combined result, so the later SELECT must not repeat
                                        ' INTO.
                                        mSql.Append(" into " & pTempTable & " from Above1Lack m, Accounts a ")

                                        If pBaseType = 1 Or pBaseType = 2 Then
                                            mSql.Append(" inner join  branchmaster c on c.code = a.branchcode ")
                                        Else
                                            mSql.Append(" inner join  customer C on c.code = a.Customernumber ")
                                        End If

                                        mSql.Append(" where m.acno between " & stAcno & " and " & EnAcno & " ")
                                        mSql.Append(" and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                                        mSql.Append(" and m.crdr in (1,4) ")
                                        mSql.Append(" and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.acno = a.acno  and m.actype = a.actype ")
                                        mSql.Append(pTaboutdef & pStrAccType)
                                        ' The second SELECT of the union carries no INTO and must
                                        ' list the same columns in the same order as the first,
                                        ' since UNION ALL matches columns by position.
                                        mSql.Append(" union all select  m.currencycode, m.trndate as TrnDate , m.acno , 0 as crdr, ")
                                        mSql.Append(IIf(pBaseType = 1 Or pBaseType = 2, " '' Pan", " pan") & " ,   a.Name  ,ResAddress1,ResAddress2,ResAddress3" & pstrcode1 & ",")
                                        ' Only crdr 3 and 6 rows reach this branch. <= 3 therefore
                                        ' puts transfer credits in Deposit, and >= 4 puts transfer
                                        ' debits in WithDrawn.
                                        mSql.Append(" (case when m.crdr <= 3 then m.Amount else 0 end) as Deposit,")
                                        mSql.Append(" (case when m.crdr >= 4 then m.Amount else 0 end ) as WithDrawn, a.openingdate ")
                                        ' These are batches holding any cash credit or cash
                                        ' withdrawal (crdr 1 or 4) in the date range, across all
                                        ' accounts.
                                        mSql.Append(" from Above1Lack m, (select distinct trndate, tdbatchnumber  from Above1Lack m1 where m1.CrDr in (1,4) and m1.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                                    " ) m2, Accounts a ")
                                        If pBaseType = 1 Or pBaseType = 2 Then
                                            mSql.Append(" inner join  branchmaster c on c.code = a.branchcode ")
                                        Else
                                            mSql.Append(" inner join  customer C on c.code = a.Customernumber ")
                                        End If

                                        mSql.Append(" where m.acno between " & stAcno & " and " & EnAcno & " ")
                                        mSql.Append(" and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                                        ' Only transfers posted by another branch (TransactionCode
                                        ' differs from branchcode) that share a trndate and
                                        ' tdbatchnumber with a cash row are taken.
                                        mSql.Append(" and m.crdr in (3,6) and m.TransactionCode <> m.branchcode and m.TrnDate = m2.TrnDate and m.TDBatchNumber = m2.TDBatchNumber")
                                        mSql.Append(" and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.acno = a.acno  and m.actype = a.actype ")
                                        mSql.Append(pTaboutdef & pStrAccType)
                                End Select

                                ' One statement creates and fills pTempTable on either database.
                                ' The grouped select built next reads that table, so this must run
                                ' first.
                                ExecuteQuery(mSql.ToString, False, 180)

                                mSql.Length = 0

                                mSql.Append("Select currencycode,max(trndate) as trndate,acno,crdr,pan,name,sum(withdrawn) as withdrawn,sum(deposit) as deposit,ResAddress1,ResAddress2,ResAddress3 " & pstrcode1)
                                mSql.Append(",0 as operator,0 Supervisor, openingdate ")
                                ' The grouped select reads pTempTable directly, with no derived
                                ' table, so the acno filter and GROUP BY refer to its columns.
                                mSql.Append("from " & pTempTable)
                                If pIsForZALDEVIA = True Then
                                    If pZALDEVIAAcno.Trim <> "" Then mSql.Append(" where acno in (" & pZALDEVIAAcno.ToString & ")")
                                End If
                                ' Example: with a range of 100000 to 200000, an account whose
                                ' deposits total 150000 and whose withdrawals total 20000 is kept
                                ' because of its deposits, and both sums are shown.
                                mSql.Append(" group by currencycode,acno,name,crdr,pan,ResAddress1,ResAddress2,ResAddress3 " & pstrcode2 & " , openingdate")
                                ' An account qualifies when either its total deposits or its total
                                ' withdrawals fall in the range.
                                mSql.Append(" having sum(Deposit)  Between " & StCurrentAmount & " And " & EnCurrentAmount & " Or sum(WithDrawn)  Between " & StCurrentAmount & " And " & EnCurrentAmount)

                            Case 2 'Clearing
                                ' Clearing has the same rule on both databases: crdr 2 and 5, with
                                ' no batch rule and no VoucherTakenFrom test.
                                pRepTitle = "Consolidated Credit/Debit Clearing"
                                mSql.Length = 0

                                Select Case DBType

                                    Case EnumClass.DataBaseTypeEnum.Oracle

                                        mSql.Append(" create table " & pTempTable & " as select  m.currencycode, m.trndate as TrnDate , m.acno , 0 as crdr, ")
                                        mSql.Append(IIf(pBaseType = 1 Or pBaseType = 2, " '' Pan", " pan") & " ,  a.Name  ,ResAddress1,ResAddress2,ResAddress3" & pstrcode1 & ",")
                                        ' Clearing: crdr 2 goes to Deposit and crdr 5 to
                                        ' WithDrawn.
                                        mSql.Append(" (case when m.crdr = 2 then m.Amount else 0 end) as Deposit,")
                                        mSql.Append(" (case when m.crdr = 5 then m.Amount else 0 end) as WithDrawn, a.openingdate ")
                                        mSql.Append(" from Above1Lack m, Accounts a ")
                                        If pBaseType = 1 Or pBaseType = 2 Then
                                            mSql.Append(" inner join  branchmaster c on c.code = a.branchcode ")
                                        Else
                                            mSql.Append(" inner join  customer C on c.code = a.Customernumber ")
                                        End If

                                        mSql.Append(" where m.acno between " & stAcno & " and " & EnAcno & " ")
                                        mSql.Append(" and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                                        mSql.Append(" and m.crdr in (2,5) ")
                                        mSql.Append(" and m.acno = a.acno  and m.actype = a.actype ")
                                        mSql.Append(pTaboutdef & pStrAccType)

                                    Case Else

                                        mSql.Append(" select  m.currencycode, m.trndate as TrnDate , m.acno , 0 as crdr, ")
                                        mSql.Append(IIf(pBaseType = 1 Or pBaseType = 2, " '' Pan", " pan") & " ,  a.Name  ,ResAddress1,ResAddress2,ResAddress3" & pstrcode1 & ",")
                                        mSql.Append(" (case when m.crdr = 2 then m.Amount else 0 end) as Deposit,")
                                        mSql.Append(" (case when m.crdr = 5 then m.Amount else 0 end) as WithDrawn, a.openingdate ")
                                        ' The SQL Server text differs from the Oracle one only in
                                        ' how the table is created: INTO after the select list
                                        ' instead of CREATE TABLE ... AS in front.
                                        mSql.Append(" into " & pTempTable & " from Above1Lack m, Accounts a ")
                                        If pBaseType = 1 Or pBaseType = 2 Then
                                            mSql.Append(" inner join  branchmaster c on c.code = a.branchcode ")
                                        Else
                                            mSql.Append(" inner join  customer C on c.code = a.Customernumber ")
                                        End If


                                        mSql.Append(" where m.acno between " & stAcno & " and " & EnAcno & " ")
                                        mSql.Append(" and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                                        mSql.Append(" and m.crdr in (2,5) ")
                                        mSql.Append(" and m.acno = a.acno  and m.actype = a.actype ")
                                        mSql.Append(pTaboutdef & pStrAccType)

                                End Select

                                ExecuteQuery(mSql.ToString, False, 180)

                                mSql.Length = 0

                                mSql.Append("Select currencycode,max(trndate) as trndate,acno,crdr,pan,name,sum(withdrawn) as withdrawn,sum(deposit) as deposit,ResAddress1,ResAddress2,ResAddress3 " & pstrcode1)
                                mSql.Append(",0 as operator,0 Supervisor, openingdate ")
                                mSql.Append("from " & pTempTable)
                                If pIsForZALDEVIA = True Then
                                    If pZALDEVIAAcno.Trim <> "" Then mSql.Append(" where acno in (" & pZALDEVIAAcno.ToString & ")")
                                End If
                                mSql.Append(" group by currencycode,acno,name,crdr,pan,ResAddress1,ResAddress2,ResAddress3 " & pstrcode2 & ", openingdate")
                                mSql.Append(" having sum(Deposit)  Between " & StCurrentAmount & " And " & EnCurrentAmount & " Or sum(WithDrawn)  Between " & StCurrentAmount & " And " & EnCurrentAmount)

                            Case 3 'Transfer
                                ' The Oracle and SQL Server texts differ only in how the table is
                                ' created. Both leave out VoucherTakenFrom 13.
                                pRepTitle = "Consolidated Credit/Debit Transfer"
                                mSql.Length = 0
                                Select Case DBType
                                    Case EnumClass.DataBaseTypeEnum.Oracle
                                        mSql.Append(" create table " & pTempTable & " as select  m.currencycode, m.trndate as TrnDate , m.acno , 0 as crdr, ")
                                        mSql.Append(IIf(pBaseType = 1 Or pBaseType = 2, " '' Pan", " pan") & " ,   a.Name  ,ResAddress1,ResAddress2,ResAddress3" & pstrcode1 & ",")
                                        ' Transfer: crdr 3 and 6 go to Deposit and WithDrawn,
                                        ' leaving out VoucherTakenFrom 13.
                                        mSql.Append(" (case when m.crdr = 3 and m.VoucherTakenFrom  <> 13 then m.amount else 0 end) as Deposit, ")
                                        mSql.Append(" (case when m.crdr = 6 and m.VoucherTakenFrom  <> 13 then m.amount else 0 end) as WithDrawn, a.openingdate ")
                                        mSql.Append(" from Above1Lack m, Accounts a ")
                                        If pBaseType = 1 Or pBaseType = 2 Then
                                            mSql.Append(" inner join  branchmaster c on c.code = a.branchcode ")
                                        Else
                                            mSql.Append(" inner join  customer C on c.code = a.Customernumber ")
                                        End If

                                        mSql.Append(" where m.acno between " & stAcno & " and " & EnAcno & " ")
                                        mSql.Append(" and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                                        ' The WHERE clause repeats the CASE conditions, so each
                                        ' kept row lands in exactly one of Deposit or WithDrawn.
                                        mSql.Append(" and m.crdr in (3,6) and m.VoucherTakenFrom <> 13 ")
                                        mSql.Append(" and m.acno = a.acno  and m.actype = a.actype ")
                                        mSql.Append(pTaboutdef & pStrAccType)
                                    Case Else
                                        mSql.Append(" select  m.currencycode, m.trndate as TrnDate , m.acno , 0 as crdr, ")
                                        mSql.Append(IIf(pBaseType = 1 Or pBaseType = 2, " '' Pan", " pan") & " ,  a.Name  ,ResAddress1,ResAddress2,ResAddress3" & pstrcode1 & ",")
                                        mSql.Append(" (case when m.crdr = 3 and m.VoucherTakenFrom  <> 13 then m.amount else 0 end) as Deposit, ")
                                        mSql.Append(" (case when m.crdr = 6 and m.VoucherTakenFrom  <> 13 then m.amount else 0 end) as WithDrawn, a.openingdate ")
                                        mSql.Append(" into " & pTempTable & " from Above1Lack m, Accounts a ")
                                        If pBaseType = 1 Or pBaseType = 2 Then
                                            mSql.Append(" inner join  branchmaster c on c.code = a.branchcode ")
                                        Else
                                            mSql.Append(" inner join  customer C on c.code = a.Customernumber ")
                                        End If

                                        mSql.Append(" where m.acno between " & stAcno & " and " & EnAcno & " ")
                                        mSql.Append(" and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                                        mSql.Append(" and m.crdr in (3,6) and m.VoucherTakenFrom <> 13 ")
                                        mSql.Append(" and m.acno = a.acno  and m.actype = a.actype  ")
                                        mSql.Append(pTaboutdef & pStrAccType)
                                End Select
                                ExecuteQuery(mSql.ToString, False, 180)

                                mSql.Length = 0
                                mSql.Append("Select currencycode,max(trndate) as  trndate,acno,crdr,pan,name,sum(withdrawn) as withdrawn,sum(deposit) as deposit ,ResAddress1,ResAddress2,ResAddress3 " & pstrcode1)
                                mSql.Append(",0 as operator,0 Supervisor, openingdate ")
                                mSql.Append("from " & pTempTable)
                                If pIsForZALDEVIA = True Then
                                    If pZALDEVIAAcno.Trim <> "" Then mSql.Append(" where acno in (" & pZALDEVIAAcno.ToString & ")")
                                End If
                                mSql.Append(" group by currencycode,acno,name,crdr,pan,ResAddress1,ResAddress2,ResAddress3 " & pstrcode2 & ", openingdate ")
                                mSql.Append(" having sum(Deposit)  Between " & StCurrentAmount & " And " & EnCurrentAmount & " Or sum(WithDrawn)  Between " & StCurrentAmount & " And " & EnCurrentAmount)

                            Case 4 'All(Cash/Clearing/Transfer)
                                ' Example: against a range of 1000000 to 5000000, an account whose
                                ' deposits total 900000 and whose withdrawals total 1200000 is
                                ' kept on its withdrawals alone.
                                pRepTitle = "Consolidated Credit/Debit All(Cash/Clearing/Transfer)"
                                mSql.Length = 0
                                Select Case DBType
                                    Case EnumClass.DataBaseTypeEnum.Oracle
                                        mSql.Append(" create table " & pTempTable & " as select  m.currencycode, m.trndate as TrnDate , m.acno , 0 as crdr, ")
                                        mSql.Append(IIf(pBaseType = 1 Or pBaseType = 2, " '' Pan", " pan") & " ,  a.Name  ,ResAddress1,ResAddress2,ResAddress3" & pstrcode1 & ",")
                                        ' All: crdr 1–3 go to Deposit and 4–6 to WithDrawn, with
                                        ' no VoucherTakenFrom or batch rule.
                                        mSql.Append(" (case when m.crdr in(1,2,3) then m.amount else 0 end) as Deposit, ")
                                        mSql.Append(" (case when m.crdr in(4,5,6) then m.amount else 0 end) as WithDrawn, a.openingdate ")
                                        mSql.Append(" from Above1Lack m, Accounts a ")
                                        If pBaseType = 1 Or pBaseType = 2 Then
                                            mSql.Append(" inner join  branchmaster c on c.code = a.branchcode ")
                                        Else
                                            mSql.Append(" inner join  customer C on c.code = a.Customernumber ")
                                        End If

                                        mSql.Append(" where m.acno between " & stAcno & " and " & EnAcno & " ")
                                        mSql.Append(" and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0  and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                                        mSql.Append(" and m.crdr in (1,2,3,4,5,6)   ")
                                        mSql.Append(" and m.acno = a.acno  and m.actype = a.actype ")
                                        mSql.Append(pTaboutdef & pStrAccType)
                                    Case Else

                                        mSql.Append(" select  m.currencycode, m.trndate as TrnDate , m.acno , 0 as crdr, ")
                                        mSql.Append(IIf(pBaseType = 1 Or pBaseType = 2, " '' Pan", " pan") & " ,   a.Name  ,ResAddress1,ResAddress2,ResAddress3" & pstrcode1 & ",")
                                        mSql.Append(" (case when m.crdr in(1,2,3) then m.amount else 0 end) as Deposit, ")
                                        mSql.Append(" (case when m.crdr in(4,5,6) then m.amount else 0 end) as WithDrawn, a.openingdate ")
                                        mSql.Append(" into " & pTempTable & " from Above1Lack m, Accounts a ")
                                        If pBaseType = 1 Or pBaseType = 2 Then
                                            mSql.Append(" inner join  branchmaster c on c.code = a.branchcode ")
                                        Else
                                            mSql.Append(" inner join  customer C on c.code = a.Customernumber ")
                                        End If

                                        mSql.Append(" where m.acno between " & stAcno & " and " & EnAcno & " ")
                                        mSql.Append(" and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0  and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                                        mSql.Append(" and m.crdr in (1,2,3,4,5,6)   ")
                                        mSql.Append(" and m.acno = a.acno  and m.actype = a.actype ")
                                        mSql.Append(pTaboutdef & pStrAccType)
                                End Select

                                ExecuteQuery(mSql.ToString, False, 180)

                                mSql.Length = 0
                                mSql.Append("Select currencycode,max(trndate) as trndate,acno,crdr,pan,name,sum(withdrawn) as withdrawn,sum(deposit) as deposit ,ResAddress1,ResAddress2,ResAddress3 " & pstrcode1)
                                mSql.Append(",0 as operator,0 Supervisor,openingdate ")
                                mSql.Append("from " & pTempTable)
                                If pIsForZALDEVIA = True Then
                                    If pZALDEVIAAcno.Trim <> "" Then mSql.Append(" where acno in (" & pZALDEVIAAcno.ToString & ")")
                                End If
                                mSql.Append(" group by currencycode,acno,name,crdr,pan,ResAddress1,ResAddress2,ResAddress3 " & pstrcode2 & " ,openingdate")
                                mSql.Append(" having sum(Deposit)  Between " & StCurrentAmount & " And " & EnCurrentAmount & " Or sum(WithDrawn)  Between " & StCurrentAmount & " And " & EnCurrentAmount)
                        End Select

                End Select
            Else

                ' Lets Check for Individual Credit

                Select Case intCredit
                    Case 1 'Credit

                        Select Case intTrn
                            Case 1  'Cash
                                ' Individual reports keep one row per transaction, with its
                                ' operator and supervisor codes. The Opr and Spr names are joined
                                ' from Users in the final select.
                                pRepTitle = "Individual credit Cash"

                                ' Oracle gets CREATE TABLE ... AS in front of the select, while
                                ' SQL Server gets INTO after the select list. Either way the rows
                                ' land in pTempTable. Only the first SELECT of the union may carry
                                ' INTO, and that one statement creates the table from the whole
                                ' union.
                                mSql.Length = 0
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append("Create Table " & pTempTable & " as ")
                                End If

                                ' pan comes from a Customer subquery, the address from pstrcode
                                ' and the name from vPayTo, so pBaseType and pPO_DD_All shape
                                ' these columns as in the consolidated branch queries.
                                mSql.Append(" select  m.currencycode, m.TrnDate , m.acno , 0 as crdr,  " & _
                                            "( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan,  " & _
                                            vPayTo & " as Name," & pstrcode)
                                mSql.Append(" m.operator,m.Supervisor, ")

                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append(" m.Amount As Deposit , 0 as WithDrawn, a.openingdate ")
                                Else
                                    ' On SQL Server INTO must follow the last column of the select
                                    ' list, which is why the Deposit line carries it.
                                    mSql.Append(" m.Amount As Deposit , 0 as WithDrawn, a.openingdate into " & pTempTable & " ")
                                End If

                                ' vBaseQuery is appended last, so a remittance voucher limit
                                ' narrows this part. The second part below appends it as well.
                                mSql.Append(" from Above1Lack m, Accounts a " & _
                                             " where m.acno between " & stAcno & " and " & EnAcno & _
                                             "  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                             " and m.crdr = 1 " & _
                                             " and m.acno = a.acno " & _
                                             " and m.actype = a.actype " & pTaboutdef & pStrAccType & vBaseQuery)

                                ' The second part adds transfer credits from another branch that
                                ' share a batch with a cash credit, the same rule as the
                                ' consolidated cash report.
                                mSql.Append(" Union all select  m.currencycode, m.TrnDate , m.acno , 0 as crdr,  " & _
                                            "( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan,  " & _
                                            vPayTo & " as Name," & pstrcode)
                                ' This second part lists the same columns in the same order as the
                                ' first, with no INTO, because UNION ALL matches columns by
                                ' position.
                                mSql.Append(" m.operator,m.Supervisor, m.Amount As Deposit , 0 as WithDrawn, a.openingdate ")
                                mSql.Append(" from Above1Lack m, (select distinct trndate, tdbatchnumber  from Above1Lack m1 where m1.CrDr = 1 and m1.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                             " ) m2, Accounts a " & _
                                             " where m.acno between " & stAcno & " and " & EnAcno & _
                                             "  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                             " and m.crdr = 3 and m.TransactionCode <> m.branchcode and m.TrnDate = m2.TrnDate and m.TDBatchNumber = m2.TDBatchNumber  " & _
                                             "and m.acno = a.acno  and m.actype = a.actype " & pTaboutdef & pStrAccType & vBaseQuery)

                                ' This single statement creates and fills pTempTable. The select
                                ' built next reads it.
                                ExecuteQuery(mSql.ToString, False, 180)
                                mSql.Length = 0

                                ' intOptDaily 1 keeps every row of an account on each day where
                                ' that account's deposits total within the range. Otherwise each
                                ' cash deposit row is tested on its own amount.
                                If intOptDaily = 1 Then
                                    ' Example: with a range from 100000 up, an account with cash
                                    ' deposits of 60000 and 50000 on one day totals 110000 for
                                    ' that day, so both rows are listed. Without the daily option
                                    ' each row is tested alone, and neither would pass.
                                    mSql.Append("Select A.*,u1.AlphaCode as Opr, u2.AlphaCode as Spr From " & pTempTable & " A inner join " & _
                                                "(Select acno,trndate from " & pTempTable & " group by acno, TrnDate " & _
                                                " having sum(Deposit) BetWeen " & StCurrentAmount & " and " & EnCurrentAmount & _
                                                ") b on a.acno = b.acno and a.trndate = b.trndate " & _
                                                " Left Outer Join Users U1 on A.operator=U1.Code" & _
                                                " Left Outer Join Users U2 on A.Supervisor=U2.Code " & _
                                                " where a.acno = b.acno and a.trndate = b.trndate Order By A.Acno,A.TrnDate ")
                                Else
                                    ' The left joins keep rows whose operator or supervisor has no
                                    ' Users entry. Opr or Spr is then NULL.
                                    mSql.Append("Select A.*,u1.AlphaCode as Opr, u2.AlphaCode as Spr From " & pTempTable & " A " & _
                                              " Left Outer Join Users U1 on A.operator=U1.Code" & _
                                              " Left Outer Join Users U2 on A.Supervisor=U2.Code " & _
                                              " where A.Deposit BetWeen " & StCurrentAmount & " and " & EnCurrentAmount)
                                End If


                            ' Individual credit clearing takes crdr 2 rows only. No batch rule
                            ' applies.
                            Case 2  'Clearing
                                pRepTitle = "Individual credit Clearing"

                                mSql.Length = 0
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append("Create Table " & pTempTable & " as ")
                                End If

                                mSql.Append(" select  m.currencycode, m.TrnDate , m.acno , 0 as crdr,  " & _
                                            "( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan ,  " & _
                                            vPayTo & " as Name ," & pstrcode)
                                mSql.Append(" m.operator,m.Supervisor, ")

                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append(" m.Amount As Deposit , 0 as WithDrawn, a.openingdate ")
                                Else
                                    mSql.Append(" m.Amount As Deposit , 0 as WithDrawn, a.openingdate into " & pTempTable & "  ")
                                End If

                                mSql.Append(" from Above1Lack m, Accounts a " & _
                                             " where m.acno between " & stAcno & " and " & EnAcno & _
                                             "  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                             " and m.crdr = 2   " & _
                                             " and m.acno = a.acno " & _
                                             " and m.actype = a.actype " & pTaboutdef & pStrAccType & vBaseQuery)

                                ExecuteQuery(mSql.ToString, False, 180)
                                mSql.Length = 0

                                If intOptDaily = 1 Then
                                    mSql.Append("Select A.*,u1.AlphaCode as Opr, u2.AlphaCode as Spr From " & pTempTable & " A inner join " & _
                                              "(Select acno,trndate from " & pTempTable & " group by acno, TrnDate having sum(Deposit) BetWeen " & StCurrentAmount & " and " & EnCurrentAmount & _
                                              ") b on a.acno = b.acno and a.trndate = b.trndate " & _
                                              " Left Outer Join Users U1 on A.operator=U1.Code" & _
                                              " Left Outer Join Users U2 on A.Supervisor=U2.Code " & _
                                              " where a.acno = b.acno and a.trndate = b.trndate Order By A.Acno,A.TrnDate ")
                                Else
                                    ' The non-daily test uses the account's total deposits over
                                    ' the whole period. All of the account's rows are listed when
                                    ' that total qualifies.
                                    mSql.Append("Select A.*,u1.AlphaCode as Opr, u2.AlphaCode as Spr From " & pTempTable & " A " & _
                                              " Left Outer Join Users U1 on A.operator=U1.Code" & _
                                              " Left Outer Join Users U2 on A.Supervisor=U2.Code " & _
                                              " where A.Acno in (Select acno from " & pTempTable & _
                                              " group by acno having sum(Deposit) BetWeen " & StCurrentAmount & " and " & EnCurrentAmount & ")")
                                End If


                            Case 3 'Transfer
                                pRepTitle = "Individual credit Transfer"

                                mSql.Length = 0
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append("Create Table " & pTempTable & " as ")
                                End If

                                mSql.Append(" select  m.currencycode, m.TrnDate , m.acno , 0 as crdr,  " & _
                                            "( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan ,  " & _
                                            vPayTo & " as Name , " & pstrcode)
                                mSql.Append(" m.operator,m.Supervisor, ")

                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append(" m.Amount As Deposit, 0 as WithDrawn, a.openingdate ")
                                Else
                                    mSql.Append(" m.Amount As Deposit, 0 as WithDrawn, a.openingdate into " & pTempTable & "  ")
                                End If

                                ' When getBankNature returns 10, types 21 to 25 are dropped as
                                ' well. The sources already keep only types below 26.
                                If getBankNature() = 10 Then

                                    ' The two FROM texts differ only in the extra "m.type <21".
                                    ' Both keep the VoucherTakenFrom 13 exclusion and end with
                                    ' vBaseQuery.
                                    mSql.Append(" from Above1Lack m, Accounts a " & _
                                                 " where m.acno between " & stAcno & " and " & EnAcno & _
                                                 "  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0  and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                                 " and m.crdr = 3 and m.vouchertakenFrom <> 13 " & _
                                                 " and m.acno = a.acno " & _
                                                 " and m.actype = a.actype" & " and m.type <21 " & pTaboutdef & pStrAccType & vBaseQuery)

                                Else

                                    mSql.Append(" from Above1Lack m, Accounts a " & _
                                                 " where m.acno between " & stAcno & " and " & EnAcno & _
                                                 "  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0  and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                                 " and m.crdr = 3 and m.vouchertakenFrom <> 13 " & _
                                                 " and m.acno = a.acno " & _
                                                 " and m.actype = a.actype  " & pTaboutdef & pStrAccType & vBaseQuery)
                                End If

                                ExecuteQuery(mSql.ToString, False, 180)
                                mSql.Length = 0
                                If intOptDaily = 1 Then
                                    mSql.Append("Select A.*,u1.AlphaCode as Opr, u2.AlphaCode as Spr From " & pTempTable & " A inner join " & _
                                                "(Select acno,trndate from " & pTempTable & " group by acno, TrnDate having sum(Deposit) BetWeen " & StCurrentAmount & " and " & EnCurrentAmount & ") b on a.acno = b.acno and a.trndate = b.trndate " & _
                                              " Left Outer Join Users U1 on A.operator=U1.Code" & _
                                              " Left Outer Join Users U2 on A.Supervisor=U2.Code " & _
                                              " where a.acno = b.acno and a.trndate = b.trndate Order By A.Acno,A.TrnDate ")
                                Else
                                    mSql.Append("Select A.*,u1.AlphaCode as Opr, u2.AlphaCode as Spr From " & pTempTable & " A " & _
                                              " Left Outer Join Users U1 on A.operator=U1.Code" & _
                                              " Left Outer Join Users U2 on A.Supervisor=U2.Code " & _
                                              " where A.Acno in (Select acno from " & pTempTable & _
                                              " group by acno having sum(Deposit) BetWeen " & StCurrentAmount & " and " & EnCurrentAmount & ")")
                                End If


                            ' This report reads the TRN month tables through a view of its own
                            ' instead of Above1Lack. Its rows are matched to DepositMaster rather
                            ' than limited by a trndate range.
                            Case 4  'All(Cash/clearing/transfer)

                                ' The loop starts at day 1 of the start month, so every month up
                                ' to EnDate's is visited.
                                dtmTempLoop = DateSerial(Stdate.Year, Stdate.Month, 1)
                                ' There is no daily-table step here, so the view holds only the
                                ' month tables from Stdate's month to EnDate's month.
                                Do While dtmTempLoop <= EnDate
                                    ' The table name is "TRN" plus the abbreviated month name plus
                                    ' the four-digit year, for example "TRNJan" followed by the
                                    ' year. MonthName follows the current culture, so the names
                                    ' depend on the culture's month abbreviations.
                                    stAcc = "TRN" & MonthName(dtmTempLoop.Month, True) & dtmTempLoop.Year & " "

                                    ' This view has its own column list, including Auto,
                                    ' Particulars and DepositNumber, so the query below can match
                                    ' rows to DepositMaster by DepositNumber.
                                    strTransSQL.Append(" select acno,branchcode,Auto,trnDate,crdr,Amount,CurrencyCode,Particulars,tdbatchnumber,authorised,fundstrf,transactioncode,type,status,DepositNumber,AcType,Operator,Supervisor from ")
                                    ' The table name carries a trailing space, which keeps it
                                    ' apart from the WHERE text that follows.
                                    strTransSQL.Append(stAcc)
                                    ' Same base filter as Above1Lack, but with no trndate range.
                                    ' The dates are limited later through
                                    ' DepositMaster.DepositDate.
                                    strTransSQL.Append(" where status = 0 and authorised=1 and type <26 and branchcode >0 and auto>0 ")
                                    strTransSQL.Append(" union ")

                                    ' Adding one month to day 1 stays on day 1, as in the first
                                    ' month loop.
                                    dtmTempLoop = DateAdd(DateInterval.Month, 1, dtmTempLoop)
                                Loop

                                ' Each month adds the 7-character separator " union ". Removing
                                ' the last 6 characters strips "union " and keeps a trailing
                                ' space. Plain UNION, unlike the UNION ALL behind Above1Lack,
                                ' drops rows that are identical in every selected column.
                                stAcc = strTransSQL.ToString.Substring(0, strTransSQL.ToString.Length - 6)

                                ' DepositDataGeneration also has a fixed name. It is dropped in
                                ' Finally on every exit.
                                ExecuteQuery("Create View DepositDataGeneration as " & stAcc, True, 180)
                                pRepTitle = "Individual credit All(Cash/Clearing/Transfer)"

                                mSql.Length = 0
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append("Create Table " & pTempTable & " as ")
                                End If

                                mSql.Append(" select  m.currencycode, m.TrnDate , m.acno , 0 as crdr,  " & _
                                           "( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan ,  " & _
                                           vPayTo & " as Name," & pstrcode)
                                mSql.Append(" m.operator,m.Supervisor, ")

                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    ' DepositDate is carried into pTempTable so that the daily
                                    ' option below can group on it.
                                    mSql.Append(" m.Amount As Deposit , 0 as WithDrawn, DM.DepositDate, a.openingdate  ")
                                Else
                                    mSql.Append(" m.Amount As Deposit , 0 as WithDrawn, DM.DepositDate, a.openingdate into " & pTempTable & " ")
                                End If

                                ' There is no trndate range here. A row counts when its trndate
                                ' equals the deposit's RenewalDate, DateOfDeposit or DepositDate,
                                ' and that DepositDate lies in the range. Only type below 21 is
                                ' taken. Deposits with status 9 count only when closed after
                                ' Stdate.
                                mSql.Append(" from DepositDataGeneration m, Accounts a, DepositMaster DM " & _
                                            " where m.acno between " & stAcno & " and " & EnAcno & _
                                            "  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 " & _
                                            " and m.crdr in (1,2,3) " & _
                                            " and m.acno = a.acno " & _
                                            " and m.actype = a.actype " & _
                                            "  And ( M.TrnDate = DM.RenewalDate Or M.TrnDate = DM.DateOfDeposit Or M.TrnDate = DM.DepositDate) " & _
                                            " And M.AcNo = DM.AcNo And M.DepositNumber = DM.DepositNumber " & _
                                            " And (" & GetIsNullForSQL() & "(DM.Status,0) <> 9  Or (" & GetIsNullForSQL() & "(DM.Status,0) = 9 And DM.ClosingDate > '" & GetDateStringForSQL(Stdate, False) & "')) " & _
                                            " And M.Type < 21  And DM.DepositDate Between '" & GetDateStringForSQL(Stdate, False) & "' And '" & GetDateStringForSQL(EnDate, False) & "'" & _
                                            pTaboutdef & pStrAccType & vBaseQuery)

                                ExecuteQuery(mSql.ToString, False, 180)
                                mSql.Length = 0
                                ' Daily grouping here is by account and DepositDate, not by
                                ' trndate.
                                If intOptDaily = 1 Then
                                    mSql.Append("Select A.*,u1.AlphaCode as Opr, u2.AlphaCode as Spr From " & pTempTable & " A inner join " & _
                                                "(Select acno, DepositDate from " & pTempTable & " group by acno, DepositDate having sum(Deposit) BetWeen " & _
                                                StCurrentAmount & " and " & EnCurrentAmount & ") b on a.acno = b.acno and a.DepositDate = b.DepositDate " & _
                                              " Left Outer Join Users U1 on A.operator=U1.Code" & _
                                              " Left Outer Join Users U2 on A.Supervisor=U2.Code " & _
                                              " where a.acno = b.acno and a.DepositDate = b.DepositDate Order By A.Acno, A.DepositDate ")
                                Else
                                    mSql.Append("Select A.*,u1.AlphaCode as Opr, u2.AlphaCode as Spr From " & pTempTable & " A " & _
                                              " Left Outer Join Users U1 on A.operator=U1.Code" & _
                                              " Left Outer Join Users U2 on A.Supervisor=U2.Code " & _
                                              " where A.Acno in (Select acno from " & pTempTable & _
                                              " group by acno having sum(Deposit) BetWeen " & StCurrentAmount & " and " & EnCurrentAmount & ")")
                                End If

                        End Select


                    ' Lets Check for Individual Debit

                    Case 2 'Debit

                        Select Case intTrn
                            Case 1  'Cash
                                ' Individual debit cash mirrors individual credit cash, with crdr
                                ' 4 and batch-linked crdr 6 rows putting their amount in
                                ' WithDrawn.
                                pRepTitle = "Individual Debit Cash"

                                mSql.Length = 0
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append("Create Table " & pTempTable & " as ")
                                End If

                                mSql.Append(" select  m.currencycode, m.TrnDate , m.acno , 0 as crdr,  " & _
                                            "( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan ,  " & _
                                            vPayTo & " as Name," & pstrcode)
                                mSql.Append(" m.operator,m.Supervisor, ")
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    ' WithDrawn comes before Deposit in this select list. The
                                    ' second part keeps the same order, since UNION ALL matches
                                    ' columns by position.
                                    mSql.Append(" m.Amount As WithDrawn , 0 as Deposit, a.openingdate ")
                                Else
                                    mSql.Append(" m.Amount As WithDrawn , 0 as Deposit, a.openingdate   into " & pTempTable & " ")
                                End If

                                mSql.Append(" from Above1Lack m, Accounts a " & _
                                             " where m.acno between " & stAcno & " and " & EnAcno & _
                                             "  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                             " and m.crdr=4 " & _
                                             " and m.acno = a.acno " & _
                                             " and m.actype = a.actype " & pTaboutdef & pStrAccType & vBaseQuery)

                                mSql.Append(" union all select  m.currencycode, m.TrnDate , m.acno , 0 as crdr,  " & _
                                            "( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan ,  " & _
                                            vPayTo & " as Name," & pstrcode)
                                mSql.Append(" m.operator,m.Supervisor, ")
                                ' Both database paths append the same text here. This is the
                                ' second SELECT of the union, which must carry neither INTO nor
                                ' CREATE TABLE.
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append(" m.Amount As WithDrawn , 0 as Deposit, a.openingdate ")
                                Else
                                    mSql.Append(" m.Amount As WithDrawn , 0 as Deposit, a.openingdate ")
                                End If

                                mSql.Append(" from Above1Lack m, (select distinct trndate, tdbatchnumber  from Above1Lack m1 where m1.CrDr = 4 and m1.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                             " ) m2, Accounts a " & _
                                             " where m.acno between " & stAcno & " and " & EnAcno & _
                                             "  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                             " and m.crdr=6 and m.TransactionCode <> m.branchcode and m.TrnDate = m2.TrnDate and m.TDBatchNumber = m2.TDBatchNumber    " & _
                                             "and m.acno = a.acno " & _
                                             " and m.actype = a.actype " & pTaboutdef & pStrAccType & vBaseQuery)

                                ExecuteQuery(mSql.ToString, False, 180)

                                mSql.Length = 0
                                ' Debit cash tests each withdrawal row on its own amount, not on a
                                ' total.
                                mSql.Append("Select A.*,u1.AlphaCode as Opr, u2.AlphaCode as Spr From " & pTempTable & " A " & _
                                          " Left Outer Join Users U1 on A.operator=U1.Code" & _
                                          " Left Outer Join Users U2 on A.Supervisor=U2.Code " & _
                                          " where A.WithDrawn BetWeen " & StCurrentAmount & " and " & EnCurrentAmount)

                            Case 2  'Clearing
                                ' Debit clearing takes crdr 5 rows only, with no batch rule. The
                                ' final select tests each account's total rather than single rows.
                                pRepTitle = "Individual Debit Clearing"

                                mSql.Length = 0
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append("Create Table " & pTempTable & " as ")
                                End If

                                mSql.Append(" select  m.currencycode,m.TrnDate , m.acno , 0 as crdr,  " & _
                                            "( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan ,  " & _
                                            vPayTo & " as Name," & pstrcode)
                                mSql.Append(" m.operator,m.Supervisor, ")
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append(" m.Amount As WithDrawn , 0 as Deposit, a.openingdate  ")
                                Else
                                    mSql.Append(" m.Amount As WithDrawn , 0 as Deposit, a.openingdate  into " & pTempTable & " ")
                                End If

                                mSql.Append(" from Above1Lack m, Accounts a " & _
                                             " where m.acno between " & stAcno & " and " & EnAcno & _
                                             "  and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                             " and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 " & _
                                             " and m.crdr = 5   " & _
                                             " and m.acno = a.acno " & _
                                             " and m.actype = a.actype " & pTaboutdef & pStrAccType & vBaseQuery)

                                ExecuteQuery(mSql.ToString, False, 180)

                                mSql.Length = 0
                                ' Debit clearing lists every row of an account whose total
                                ' withdrawals fall in the range.
                                mSql.Append("Select A.*,u1.AlphaCode as Opr, u2.AlphaCode as Spr From " & pTempTable & " A " & _
                                              " Left Outer Join Users U1 on A.operator=U1.Code" & _
                                              " Left Outer Join Users U2 on A.Supervisor=U2.Code " & _
                                              " where A.Acno in (Select acno from " & pTempTable & _
                                              " group by acno having sum(WithDrawn) BetWeen " & StCurrentAmount & " and " & EnCurrentAmount & ")")


                            Case 3 'Transfer
                                ' Debit transfer takes crdr 6 rows, leaving out VoucherTakenFrom
                                ' 13, and lists every row of an account whose total withdrawals
                                ' fall in the range.
                                pRepTitle = "Individual Debit Transfer"

                                mSql.Length = 0
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append("Create Table " & pTempTable & " as ")
                                End If

                                mSql.Append(" select  m.currencycode, m.TrnDate , m.acno , 0 as crdr,  " & _
                                            "( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan ,  " & _
                                            vPayTo & " as Name ," & pstrcode)
                                mSql.Append(" m.operator,m.Supervisor, ")
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append(" m.Amount As WithDrawn , 0 as Deposit, a.openingdate ")
                                Else
                                    mSql.Append(" m.Amount As WithDrawn , 0 as Deposit, a.openingdate into " & pTempTable & " ")
                                End If

                                mSql.Append(" from Above1Lack m, Accounts a " & _
                                             " where m.acno between " & stAcno & " and " & EnAcno & _
                                             "  and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                             " and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 and m.crdr = 6 and m.vouchertakenFrom <> 13 " & _
                                             " and m.acno = a.acno " & _
                                             " and m.actype = a.actype " & pTaboutdef & pStrAccType & vBaseQuery)
                                ExecuteQuery(mSql.ToString, False, 180)

                                mSql.Length = 0

                                ' Example: with a range from 500000 up, an account with transfer
                                ' debits of 300000 and 250000 totals 550000, so both rows are
                                ' listed.
                                mSql.Append("Select A.*,u1.AlphaCode as Opr, u2.AlphaCode as Spr From " & pTempTable & " A " & _
                                            " Left Outer Join Users U1 on A.operator=U1.Code" & _
                                            " Left Outer Join Users U2 on A.Supervisor=U2.Code " & _
                                            " where A.Acno in (Select acno from " & pTempTable & _
                                            " group by acno having sum(WithDrawn) BetWeen " & StCurrentAmount & " and " & EnCurrentAmount & ")")


                            Case 4  'All(Cash/clearing/transfer)
                                ' All debit codes, 4 to 6, are taken together, with neither the
                                ' batch rule nor the VoucherTakenFrom exclusion.
                                pRepTitle = "Individual Debit All(Cash/Clearing/Transfer)"

                                mSql.Length = 0
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append("Create Table " & pTempTable & " as ")
                                End If

                                mSql.Append(" select  m.currencycode, m.TrnDate , m.acno , 0 as crdr,  " & _
                                            "( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan ,  " & _
                                            vPayTo & " as Name ," & pstrcode)
                                mSql.Append(" m.operator,m.Supervisor, ")
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append(" m.Amount As WithDrawn , 0 as Deposit, a.openingdate ")
                                Else
                                    mSql.Append(" m.Amount As WithDrawn , 0 as Deposit, a.openingdate into " & pTempTable & " ")
                                End If

                                mSql.Append(" from Above1Lack m, Accounts a " & _
                                             " where m.acno between " & stAcno & " and " & EnAcno & _
                                             "  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                             " and m.crdr in (4,5,6) " & _
                                             " and m.acno = a.acno " & _
                                             " and m.actype = a.actype " & pTaboutdef & pStrAccType & vBaseQuery)

                                ExecuteQuery(mSql.ToString, False, 180)

                                mSql.Length = 0
                                ' Example: with a range from 1000000 up, cash 400000, clearing
                                ' 350000 and transfer 300000 total 1050000, so all three rows of
                                ' that account are listed.
                                mSql.Append("Select A.*,u1.AlphaCode as Opr, u2.AlphaCode as Spr From " & pTempTable & " A " & _
                                              " Left Outer Join Users U1 on A.operator=U1.Code" & _
                                              " Left Outer Join Users U2 on A.Supervisor=U2.Code " & _
                                              " where A.Acno in (Select acno from " & pTempTable & _
                                              " group by acno having sum(WithDrawn) BetWeen " & StCurrentAmount & " and " & EnCurrentAmount & ")")

                        End Select

                    ' Lets Check for Individual Credit/Debit

                    Case 3 'Credit/Debit
                        Select Case intTrn
                            Case 1  'Cash

                                ' Both parts of this union split each row by crdr through the CASE
                                ' expressions, so one table holds deposits and withdrawals side by
                                ' side.
                                pRepTitle = "Individual Credit/Debit Cash"
                                mSql.Length = 0
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append("Create Table " & pTempTable & " as ")
                                End If

                                mSql.Append(" select  m.currencycode, m.TrnDate , m.acno , 0 as crdr,  " & _
                                            "( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan ,  " & _
                                            vPayTo & " as Name ," & pstrcode)
                                mSql.Append(" m.operator,m.Supervisor, ")

                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    ' crdr below 4 is a deposit and 4 or above is a withdrawal.
                                    mSql.Append(" (case when m.crdr < 4 then m.Amount else 0 end) as Deposit , (case when m.crdr >= 4 then m.Amount else 0 end) as WithDrawn, a.openingdate ")
                                Else
                                    ' "alias = expression" is SQL Server syntax only, hence the
                                    ' separate Oracle text using AS.
                                    mSql.Append(" Deposit = (case when m.crdr < 4 then m.Amount else 0 end), WithDrawn = (case when m.crdr >= 4 then " & _
                                                "m.Amount else 0 end), a.openingdate  into " & pTempTable & " ")
                                End If
                                ' The first part takes direct cash credits and withdrawals, crdr 1
                                ' and 4.
                                mSql.Append(" from Above1Lack m, Accounts a " & _
                                             " where m.acno between " & stAcno & " and " & EnAcno & _
                                             "  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                             " and m.crdr in (1,4) " & _
                                             " and m.acno = a.acno " & _
                                             " and m.actype = a.actype  " & pTaboutdef & pStrAccType & vBaseQuery)
                                mSql.Append(" union all select  m.currencycode, m.TrnDate , m.acno , 0 as crdr,  " & _
                                            "( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan ,  " & _
                                            vPayTo & " as Name ," & pstrcode)
                                mSql.Append(" m.operator,m.Supervisor, ")

                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append(" (case when m.crdr < 4 then m.Amount else 0 end) as Deposit , (case when m.crdr >= 4 then m.Amount else 0 end) as WithDrawn, a.openingdate ")
                                Else
                                    mSql.Append(" Deposit = (case when m.crdr < 4 then m.Amount else 0 end), WithDrawn = (case when m.crdr >= 4 then " & _
                                                "m.Amount else 0 end), a.openingdate ")
                                End If
                                ' Batch keys come from any cash credit or withdrawal. The
                                ' transfer's own crdr then decides its column, so a crdr 6 row in
                                ' a batch opened by a cash credit still counts as a withdrawal.
                                mSql.Append(" from Above1Lack m, (select distinct trndate, tdbatchnumber  from above1lack m1 where m1.CrDr in (1,4) and m1.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                             " ) m2, Accounts a " & _
                                             " where m.acno between " & stAcno & " and " & EnAcno & _
                                             "  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                             " and m.crdr in (3,6) and m.TransactionCode <> m.branchcode and m.TrnDate = m2.TrnDate and m.TDBatchNumber = m2.TDBatchNumber  " & _
                                             " and m.acno = a.acno " & _
                                             " and m.actype = a.actype  " & pTaboutdef & pStrAccType & vBaseQuery)
                                ExecuteQuery(mSql.ToString, False, 180)

                                ' Example: with a range of 100000 to 200000, an account with
                                ' deposits of 50000 and withdrawals of 180000 is listed, all its
                                ' rows included, on the strength of its withdrawals.
                                mSql.Length = 0
                                ' An account's rows are listed when either its total withdrawals
                                ' or its total deposits fall in the range.
                                mSql.Append("Select A.*,u1.AlphaCode as Opr, u2.AlphaCode as Spr From " & pTempTable & " A " & _
                                              " Left Outer Join Users U1 on A.operator=U1.Code" & _
                                              " Left Outer Join Users U2 on A.Supervisor=U2.Code " & _
                                              " where A.Acno in (Select acno from " & pTempTable & _
                                              " group by acno having sum(WithDrawn) BetWeen " & StCurrentAmount & " and " & EnCurrentAmount & _
                                              " Or Sum(Deposit) Between " & StCurrentAmount & " And " & EnCurrentAmount & ")")
                            Case 2  'Clearing

                                ' Clearing credits and debits, crdr 2 and 5, share one table.
                                ' Below 4 goes to Deposit and 4 or above to WithDrawn.
                                pRepTitle = "Individual Credit/Debit Clearing"
                                mSql.Length = 0
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append("Create Table " & pTempTable & " as ")
                                End If

                                mSql.Append(" select  m.currencycode, m.TrnDate , m.acno , 0 as crdr,  " & _
                                            "( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan ,  " & _
                                            vPayTo & " as Name ," & pstrcode)
                                mSql.Append(" m.operator,m.Supervisor, ")

                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append(" (case when m.crdr < 4 then m.Amount else 0 end) as Deposit , (case when m.crdr >= 4 then m.Amount else 0 end)  as WithDrawn, a.openingdate ")
                                Else
                                    mSql.Append(" Deposit = (case when m.crdr < 4 then m.Amount else 0 end), WithDrawn = (case when m.crdr >= 4 then " & _
                                                "m.Amount else 0 end), a.openingdate  into " & pTempTable & " ")
                                End If

                                mSql.Append(" from Above1Lack m, Accounts a " & _
                                             " where m.acno between " & stAcno & " and " & EnAcno & _
                                             "  and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                             " and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 and m.crdr in (2,5 )   " & _
                                             " and m.acno = a.acno " & _
                                             " and m.actype = a.actype " & pTaboutdef & pStrAccType & vBaseQuery)

                                ExecuteQuery(mSql.ToString, False, 180)

                                mSql.Length = 0
                                mSql.Append("Select A.*,u1.AlphaCode as Opr, u2.AlphaCode as Spr From " & pTempTable & " A " & _
                                              " Left Outer Join Users U1 on A.operator=U1.Code" & _
                                              " Left Outer Join Users U2 on A.Supervisor=U2.Code " & _
                                              " where A.Acno in (Select acno from " & pTempTable & _
                                              " group by acno having sum(WithDrawn) BetWeen " & StCurrentAmount & " and " & EnCurrentAmount & _
                                              " Or Sum(Deposit) Between " & StCurrentAmount & " And " & EnCurrentAmount & ")")

                            Case 3 'Transfer

                                ' Transfer credits and debits, crdr 3 and 6, leave out
                                ' VoucherTakenFrom 13, the same exclusion as the single-direction
                                ' transfer reports.
                                pRepTitle = "Individual Credit/Debit Transfer"
                                mSql.Length = 0
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append("Create Table " & pTempTable & " as ")
                                End If

                                mSql.Append(" select  m.currencycode, m.TrnDate , m.acno , 0 as crdr,  " & _
                                            "( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan,  " & _
                                            vPayTo & " as Name ," & pstrcode)
                                mSql.Append(" m.operator,m.Supervisor, ")
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append(" (case when m.crdr < 4 then m.Amount else 0 end) as Deposit, (case when m.crdr >= 4 then m.Amount else 0 end) as WithDrawn, a.openingdate ")
                                Else
                                    mSql.Append(" Deposit = (case when m.crdr < 4 then m.Amount else 0 end), WithDrawn = (case when m.crdr >= 4 then " & _
                                                "m.Amount else 0 end), a.openingdate  into " & pTempTable & " ")
                                End If

                                mSql.Append(" from Above1Lack m, Accounts a " & _
                                             " where m.acno between " & stAcno & " and " & EnAcno & _
                                             "  and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                             " and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 and m.crdr in (3,6 ) and m.vouchertakenFrom <> 13 " & _
                                             " and m.acno = a.acno " & _
                                             " and m.actype = a.actype " & pTaboutdef & pStrAccType & vBaseQuery)


                                ExecuteQuery(mSql.ToString, False, 180)
                                mSql.Length = 0
                                mSql.Append("Select A.*,u1.AlphaCode as Opr, u2.AlphaCode as Spr From " & pTempTable & " A " & _
                                              " Left Outer Join Users U1 on A.operator=U1.Code" & _
                                              " Left Outer Join Users U2 on A.Supervisor=U2.Code " & _
                                              " where A.Acno in (Select acno from " & pTempTable & _
                                              " group by acno having sum(WithDrawn) BetWeen " & StCurrentAmount & " and " & EnCurrentAmount & _
                                              " Or Sum(Deposit) Between " & StCurrentAmount & " And " & EnCurrentAmount & ")")

                            Case 4  'All(Cash/clearing/transfer)

                                ' Every code from 1 to 6 is taken, with no batch or
                                ' VoucherTakenFrom rule. An account is listed when either of its
                                ' totals fits the range.
                                pRepTitle = "Individual Credit/Debit All(Cash/Clearing/Transfer)"

                                mSql.Length = 0
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append("Create Table " & pTempTable & " as ")
                                End If

                                mSql.Append(" select  m.currencycode, m.TrnDate , m.acno , 0 as crdr,  " & _
                                            "( Select  c.Pan from Customer c  where c.code = a.Customernumber ) as pan ,  " & _
                                            vPayTo & " as Name ," & pstrcode)
                                mSql.Append(" m.operator,m.Supervisor, ")

                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    mSql.Append(" (case when m.crdr < 4 then m.Amount else 0 end) as Deposit, (case when m.crdr >= 4 " & _
                                                "then m.Amount else 0 end) as WithDrawn, a.openingdate ")
                                Else
                                    mSql.Append(" Deposit = (case when m.crdr < 4 then m.Amount else 0 end), WithDrawn = (case when " & _
                                                "m.crdr >= 4 then m.Amount else 0 end), a.openingdate into " & pTempTable & " ")
                                End If

                                mSql.Append(" from Above1Lack m, Accounts a " & _
                                             " where m.acno between " & stAcno & " and " & EnAcno & _
                                             "  and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                                             " and m.crdr in (1,2,3,4,5,6 ) " & _
                                             " and m.acno = a.acno " & _
                                             " and m.actype = a.actype " & pTaboutdef & pStrAccType & vBaseQuery)
                                ExecuteQuery(mSql.ToString, False, 180)

                                mSql.Length = 0
                                mSql.Append("Select A.*,u1.AlphaCode as Opr, u2.AlphaCode as Spr From " & pTempTable & " A " & _
                                              " Left Outer Join Users U1 on A.operator=U1.Code" & _
                                              " Left Outer Join Users U2 on A.Supervisor=U2.Code " & _
                                              " where A.Acno in (Select acno from " & pTempTable & _
                                              " group by acno having sum(WithDrawn) BetWeen " & StCurrentAmount & " and " & EnCurrentAmount & _
                                              " Or Sum(Deposit) Between " & StCurrentAmount & " And " & EnCurrentAmount & ")")

                        End Select

                End Select

                ' The account list is put after the final filter and before ORDER BY. Alias a
                ' matches A, since unquoted identifiers ignore case. Only the daily credit queries
                ' end with an Order By of their own; the others get one here.
                Dim vOrderAt As Integer = mSql.ToString.LastIndexOf(" Order By ")
                ' LastIndexOf with a string argument is case-sensitive, so it finds only the exact
                ' " Order By " spelling the daily queries use. The " order by " added below is
                ' appended after the search and is not found.
                If vOrderAt < 0 Then
                    vOrderAt = mSql.Length
                    ' The default sort is by account and trndate. vOrderAt was taken before this
                    ' append, so the account list is inserted ahead of it.
                    mSql.Append(" order by a.acno,trndate ")
                End If
                If pIsForZALDEVIA = True Then
                    ' Example: "...where A.WithDrawn BetWeen 0 and 500000 order by a.acno,trndate
                    ' " becomes "...BetWeen 0 and 500000 and a.acno in (list) order by
                    ' a.acno,trndate ", and the new condition joins the existing WHERE.
                    If pZALDEVIAAcno.Trim <> "" Then mSql.Insert(vOrderAt, " and a.acno in (" & pZALDEVIAAcno.ToString & ")")
                End If
            End If

            ' The log entry carries the report title and the final SQL text.
            AddToLog("GetAboveTenLack-" & pRepTitle & " ", mSql.ToString)

            ' OpenDataTable runs the final SQL and returns its rows. The DataTable-only path and
            ' the report path both use this one table.
            mDt = OpenDataTable(mSql.ToString, "", True)

            ' This path returns the rows without loading the report. pRefDt gets the table, the
            ' function returns Nothing, and blndata keeps the value the caller passed in. The rows
            ' already sit in the DataTable, so the Finally block can drop the temporary tables
            ' afterwards.
            If pGetDataTableOnly Then
                pRefDt = mDt
                GetAboveTenLack = Nothing
                Exit Function
            End If

            ' If the report cannot be loaded, whatever m_Report holds is returned without data,
            ' and blndata keeps its incoming value.
            If mCallRpt.GetReport(9018, EnumClass.RptFileTypeEnum.Crystal, True) Then

                ' The report's first table takes mDt as its data, so the column names of the
                ' chosen query are the fields the report layout can read.
                mCallRpt.m_Report.Database.Tables(0).SetDataSource(mDt)
                ' A failure while setting header texts is swallowed, so the report is still
                ' returned. Objects after the failing one keep their design-time text.
                Try
                    ' The bank name text object gets gStrRepHeader. The title and user lines below
                    ' follow in the same page header section.
                    CType(mCallRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' Amounts are printed with two decimals and dates as dd/MM/yyyy. These are the
                    ' dates actually used, so a ZALDEVIA run shows the widened start date.
                    CType(mCallRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Transaction Report( " & pRepTitle & " ) For Amount Between " & StCurrentAmount.ToString("0.00") & " and " & EnCurrentAmount.ToString("0.00") & " and Account Number between " & stAcno & " and " & EnAcno & " between date " & Stdate.ToString("dd/MM/yyyy") & " and " & EnDate.ToString("dd/MM/yyyy") & " Printed on " & mWorkingDate.ToString("dd/MM/yyyy")
                    ' Example: UserId " U01 " and TerminalId 3 print as "User Id : U01 / 3".
                    CType(mCallRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId.Trim & " / " & TerminalId.ToString.Trim
                Catch ex As Exception
                End Try
            Else
                GetAboveTenLack = mCallRpt.m_Report
                Exit Function
            End If

            ' blndata becomes True only here, once the report has been loaded and given the rows.
            ' It does not mean any row was found.
            blndata = True
            ' The report object is already the return value, so clearing mDt and mCallRpt
            ' afterwards only drops these locals' references.
            GetAboveTenLack = mCallRpt.m_Report
            mDt = Nothing
            mCallRpt = Nothing
            Exit Function
        Catch ex As Exception
            ' Errors leave through LANVOVEXError, tagged with this function's name. The Finally
            ' block still runs.
            Throw LANVOVEXError(ex, "GetAboveTenLack", g_modName, True)
        Finally
            ' This block runs on every exit, including both Exit Function paths and the rethrow.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then cnClose()
            If pTempTable.Trim.Length <> 0 Then
                DropTableExist(pTempTable, True)
            End If

            ' The HO account table is dropped here. Above1Lack is left in place and removed at the
            ' start of the next call.
            If pTableNameHOAcc.Trim.Length <> 0 Then DropTableExist(pTableNameHOAcc, True)
            ' The view is dropped even when no report created it.
            DropView("DepositDataGeneration", True)
        End Try

    End Function

#End Region

#End Region
End Class
