' Builds the large-transaction report for a date, account and amount range, and returns its rows
' joined to account and customer details. For report 1, and for report 2 when BankNature is or
' becomes 14, sql is composed and run to create and fill a temporary table. It is built either
' from grouped voucher selects over the FDate month table and DailyTransactions, or from per-day
' sums on the nature-14 path. sql0 then joins that table to Accounts, Customer and Accounttype,
' and adds inward SWIFT remittances unless BankNature is 14. Any other call reads outward
' remittances through sql0 alone. The fill runs before sql0, and the Finally block drops any temp
' table that was named.
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions
Imports System.Configuration

Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' Builds and runs the large-transaction report query, and returns the joined account and
    ''' customer rows. With report 1, or report 2 at a nature-14 bank, qualifying vouchers are first
    ''' collected into a temp table, then joined. Any other rptsel reads outward remittances
    ''' directly.
    ''' </summary>
    Public Function GetLCTRRepData(ByRef blndata As Boolean, _
        ByVal rptsel As Integer, _
       ByVal FDate As Date, _
       ByVal TDate As Date, _
       ByVal STAmt As Double, _
       ByVal EndAmt As Double, _
       ByVal FAcNo As Double, _
       ByVal TAcNo As Double, _
       ByVal CRDR As Integer, _
       ByVal TrnType As Integer, _
       ByVal Curr As String, _
       ByVal mWorkingDate As Object, _
       ByVal mBranchCode As Long, _
       ByVal workingdate As Date, _
       ByVal pblBankName As String, _
       ByVal pblBranchName As String, _
       ByVal pblCityName As String, _
       ByVal userid As String, _
       ByVal terminalid As Integer, _
       ByVal dtpprepdate As Date, _
       ByVal dtptransdate As Date, _
       ByVal pCustType As Integer, _
        Optional ByVal BankNature As Long = 0) As DataTable

        ' sql is the statement that creates and fills the temp table. It is assigned only inside
        ' the branches guarded by rptsel 1, or rptsel 2 with BankNature 14. On the
        ' outward-remittance route it stays Nothing, so the optional query log writes only a line
        ' break where it would appear. The per-voucher and nature-14 blocks never both run, and
        ' each begins with a fresh assignment, so text from one path never carries into the other.
        Dim sql As String
        Dim rsData As DataTable
        Dim strColumns As String
        ' DbPrefix goes only before the forex tables FSwiftremittance and Foutremittance. The
        ' voucher tables, the temp table and the account and customer tables are named without a
        ' prefix, so they are read from the current database.
        Dim DbPrefix As String
        Dim blnnotbycash As Boolean
        Dim objCommon As DataCommon

        ' TempTable starts empty so the Finally block can tell whether a table was named and needs
        ' dropping.
        Dim TempTable As String = ""
        ' sql0 is the final select whose rows the method returns. On the temp-table route it joins
        ' the temp table to account and customer data, and may append inward SWIFT rows. Otherwise
        ' it selects outward remittances on its own. It is also the text passed to AddToLog.
        Dim sql0 As String
        ' These start empty so that, on each database, the syntax that does not apply adds nothing
        ' to the statement.
        Dim sqlTmp As String = ""
        Dim sqlinto As String = ""
        ' sqlCurr collects, in this order, the optional currency test, the account-type and
        ' voucher-type exclusions, the nature-12 and teller-account exclusions, and any CRDR
        ' narrowing. Because every select takes the whole string, one condition added to it
        ' changes both halves of every rep at once.
        Dim sqlCurr As String = ""
        ' dep and wdr are the fixed CrDr select items of the nature-14 summary selects, and sqlsub
        ' and sqlsubWdr are their row filters for deposits and withdrawals. They get values only
        ' on that path, and only when TrnType is 1, 2, 3 or 4.
        Dim dep As String
        Dim wdr As String
        Dim sqlsub As String
        Dim sqlsubWdr As String
        ' mstrDep and mstrWdr are the fixed Particulars items of the same summary selects. Each is
        ' a plain string literal on SQL Server and a cast literal on Oracle, so every summary row
        ' in one direction carries one shared label and not the vouchers' own Particulars.
        Dim mstrDep As String
        Dim mstrWdr As String
        ' blnGetForex becomes True only where BankNature is raised to 14 below. It then sends the
        ' build to the nature-14 summary selects instead of the per-voucher Union All statements.
        ' The two guards test it with opposite values, so exactly one of the two blocks can run.
        Dim blnGetForex As Boolean = False
        blnnotbycash = False

        ' Both strings carry the same source-401 test in two shapes, one for use after a finished
        ' condition and one for use straight after where. They are always assigned as a pair, so
        ' whichever shape a select uses, it applies the same rule.
        Dim lexcvoucher As String
        Dim lnotexcvoucher As String

        ' lexcvoucher follows a finished condition, so it begins with "and". lnotexcvoucher is
        ' placed straight after "where", so it ends with "and". Any replacement value must keep
        ' its leading or trailing "and", or be blank, as set below.
        lexcvoucher = " and M.Vouchertakenfrom <> 401 "
        lnotexcvoucher = " M.Vouchertakenfrom <> 401 and "

        ' Any failure while building or running the statements goes to the Catch, which rethrows
        ' it through LANVOVEXError. The Finally block still drops a named temp table, so a failed
        ' fill or a failed final select does not leave the table behind.
        Try

            ' TrnType picks the voucher kind used throughout the method: 1 for cash, 2 for
            ' clearing, 3 for transfer, and 4 for all three together. Only 1, 2 and 3 give
            ' strColumns a value here; TrnType 4 leaves it unset.
            If TrnType = 1 Then 'For Cash Vouchers Only
                strColumns = " and m.type=1 "
            ElseIf TrnType = 2 Then 'For Clearing Vouchers Only
                strColumns = " and m.type=2 "
            ElseIf TrnType = 3 Then 'For Transfer Vouchers Only
                strColumns = " and m.type=3 "
            End If

            ' The forex database prefix is used only by the remittance queries. Oracle addresses
            ' another schema as name., and SQL Server addresses another database as name.dbo.
            DbPrefix = GetForexDB
            ' Example: if GetForexDB returns FX, the remittance queries read FX.FSwiftremittance
            ' on Oracle and FX.dbo.FSwiftremittance on SQL Server. The prefix is built on every
            ' route. On the temp-table route, only the rep 9 union can use it.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                DbPrefix = DbPrefix & "."
            Else
                DbPrefix = DbPrefix & ".dbo."
            End If

            ' A temp table is named only for report 1, or report 2 at a nature-14 bank. For every
            ' other rptsel, TempTable stays empty, sql is not built, and the outward remittance
            ' query below runs alone.
            If rptsel = 1 Or (rptsel = 2 And getBankNature() = 14) Then
                ' Both databases share the name format. What differs is how the name enters the
                ' statement: as a Create Table prefix on Oracle, or as an Into clause placed
                ' inside the first select on SQL Server.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The name joins the 12-hour time, a number from 0 to 999 and the terminal id.
                    ' For example, 14:05:09, Rnd 0.4567 and terminal 12 give tmptrans02050945612.
                    ' Because the random part has no fixed width, the name length varies.
                    TempTable = "tmptrans" & Now.ToString("hhmmss") & CStr(Int(Rnd() * 1000)) & terminalid
                    ' Example on Oracle: with the name tmptrans02050945612, sql begins Create
                    ' Table tmptrans02050945612 AS Select 1 as rep, and so on. The whole Union All
                    ' after the prefix then defines both the columns and the rows of the new
                    ' table.
                    sqlTmp = " Create Table " & TempTable & " AS "
                    ' Oracle's CREATE TABLE AS fails if the table already exists, so any table
                    ' left with the same name is dropped first.
                    DropTableExist(TempTable, True)
                Else
                    ' On SQL Server the same name goes into sqlinto instead. The first select then
                    ' reads max(m.Supervisor) as Supervisor Into tmptrans02050945612 from, and so
                    ' on, with the INTO clause between the select list and the from clause.
                    TempTable = "tmptrans" & Now.ToString("hhmmss") & CStr(Int(Rnd() * 1000)) & terminalid
                    ' SQL Server writes the whole Union All into the table when INTO sits in the
                    ' first Select, so sqlinto appears only in the first branch of each statement.
                    ' On Oracle sqlinto stays empty, and on SQL Server sqlTmp stays empty. This
                    ' lets one string serve both databases.
                    sqlinto = " Into " & TempTable & " "
                End If
            End If

            ' Curr must not be Nothing. Calling ToUpper on Nothing throws, and the Catch then
            ' rethrows that failure through LANVOVEXError before any report query has run.
            If Curr.ToUpper <> "ALL" Then
                ' The comparison ignores case, and "ALL" in any case turns the currency filter
                ' off. Single quotes are doubled so the value stays inside one SQL string literal.
                sqlCurr = " and UPPER(M.Currencycode) = '" & Curr.ToUpper.Replace("'", "''") & "' "
            End If

            ' Account types 1 and 2 and voucher type 1038 are left out of every branch, because
            ' sqlCurr is appended to each part of each statement.
            sqlCurr = sqlCurr & " and m.actype <> 1 and m.actype <> 2 and M.vouchertype <> " & 1038 & " "

            ' Bank nature 12 also drops vouchers from source 171, plus any account listed in
            ' LCTRExcludeAcNo.
            If getBankNature() = 12 Then
                ' getBankNature() reads the bank's own nature and does not depend on the
                ' BankNature argument. The source-171 and LCTRExcludeAcNo exclusions therefore
                ' follow the bank even when the caller passes some other BankNature.
                sqlCurr = sqlCurr & " and m.vouchertakenfrom <> " & 171 & " "
                ' The "is not null" guard matters. A NOT IN list that contains a NULL matches no
                ' rows at all, so a single null AcNo in LCTRExcludeAcNo would empty the whole
                ' report.
                sqlCurr = sqlCurr & " and m.AcNo not in (select AcNo from LCTRExcludeAcNo where AcNo is not null) "
            End If

            ' The same null guard applies here: one teller GL account with a null tellerglacno
            ' would make NOT IN exclude every voucher. This exclusion applies to every bank
            ' nature.
            sqlCurr = sqlCurr & " and m.AcNo not in (select tellerglacno from CashierAccounts where tellerglacno  is not null) "


            ' Values 4, 5 and 6 are narrowed forms of the three basic choices. They add a
            ' condition to sqlCurr and then fold CRDR back to 1 or 2, because the query branches
            ' below test only 1, 2 and 3. 4 means cheque withdrawals (ChequeNumber > 0). 5 means
            ' withdrawals of voucher type 31. 6 means deposits of voucher type 32. CRDR is ByVal,
            ' so the caller's value does not change.
            Select Case CRDR
                ' Each narrowing condition joins sqlCurr, so it reaches every select built below.
                ' This holds on the per-voucher and nature-14 summary paths alike, and in both the
                ' month-table and DailyTransactions halves. CRDR must be 1 to 6 on entry, because
                ' after folding the branches below handle only 1, 2 and 3.
                Case 4
                    ' Example: CRDR 4 with TrnType 1 becomes CRDR 2 and builds the rep 4 cash
                    ' withdrawal selects with this condition added. A withdrawal whose
                    ' ChequeNumber is 0 or null fails ChequeNumber > 0 and is left out, because a
                    ' comparison with null is never true.
                    sqlCurr = sqlCurr & " and m.ChequeNumber > 0"
                    CRDR = 2
                Case 5
                    ' Type 31 already passes the earlier VoucherType <> 1038 test, so the two
                    ' conditions together leave only withdrawals of type 31.
                    sqlCurr = sqlCurr & " and m.VoucherType = " & 31
                    CRDR = 2
                Case 6
                    ' CRDR 6 becomes 1, so only the deposit reps are built, each limited to
                    ' vouchers of type 32.
                    sqlCurr = sqlCurr & " and m.VoucherType = " & 32
                    CRDR = 1
            End Select

            ' BankNature is decided here only when the caller passes 0 and the bank's nature is
            ' 14. An explicit nonzero BankNature never switches on the forex summary path and
            ' keeps the default 401 exclusion. BankNature is ByVal and is set locally, so the
            ' checks further down see 14 from this point.
            If BankNature = 0 AndAlso getBankNature() = 14 Then
                ' Raising BankNature here also changes two later tests. The final join treats
                ' rptsel 2 as a temp-table run, and the BankNature <> 14 test leaves the inward
                ' SWIFT union out of sql0.
                BankNature = 14
                blnGetForex = True
                ' For report 2, only vouchers with VoucherTakenFrom 401 are kept, which reverses
                ' the default exclusion. For report 1, the blank strings drop the 401 filter
                ' entirely. lnotexcvoucher is blanked to a space and not to an empty string, so
                ' "where  and" never forms.
                If rptsel = 2 Then
                    ' Example: report 2 on this path puts where M.Vouchertakenfrom = 401 and
                    ' m.acno between, and so on, into each summary select. Only vouchers from
                    ' source 401 enter the day sums.
                    lexcvoucher = " and M.Vouchertakenfrom = 401 "
                    lnotexcvoucher = " M.Vouchertakenfrom = 401 and "
                Else
                    ' With both strings blank, each summary select reads where followed directly
                    ' by m.acno between. Vouchers from every source, 401 included, then enter the
                    ' day sums.
                    lexcvoucher = " "
                    lnotexcvoucher = " "
                End If
            End If

            ' The per-voucher Union All statements are built here when a temp table is wanted and
            ' the nature-14 summary was not chosen. rptsel 2 reaches this branch only when the
            ' caller passed BankNature 14, because the automatic switch to 14 above always sets
            ' blnGetForex as well.
            If (rptsel = 1 Or (rptsel = 2 And BankNature = 14)) And (blnGetForex = False) Then
                ' On this path, lexcvoucher and lnotexcvoucher always keep their defaults, since
                ' they change only together with blnGetForex, so every select here leaves out
                ' source 401. After the Select Case, CRDR holds 1, 2 or 3 for any input from 1 to
                ' 6. 1 builds deposit reps, 2 builds withdrawal reps, and 3 builds both directions
                ' for the chosen TrnType.
                If CRDR = 1 Then
                    ' Rep 1 is cash deposits. A crdr 3 row counts as cash only when
                    ' VoucherTakenFrom is 13 and TransactionCode differs from BranchCode. Rep 3
                    ' takes crdr 3 rows with any other VoucherTakenFrom. As a result, a crdr 3 row
                    ' from VoucherTakenFrom 13 posted in its own branch falls in neither rep.
                    If TrnType = 1 Then
                        ' These banks test the range against n.Amount, the day total per account,
                        ' date and CrDr, not against each voucher. Example: cash deposits of
                        ' 600,000 and 500,000 on one day, range 1,000,000 to 99,999,999. The day
                        ' total is 1,100,000, so both vouchers pass. If their Particulars match,
                        ' they come out as one row with Deposit 1,100,000. Note that n sums every
                        ' row in the table for that key before the status, authorisation, currency
                        ' and voucher filters are applied. The grouped Deposit only sums the rows
                        ' that survive those filters, so Deposit can be lower than the n.Amount
                        ' that passed the range.
                        If BankNature = 12 OrElse BankNature = 15 OrElse BankNature = 14 Then
                            ' Whether the range applies to day totals or to single vouchers
                            ' depends on the BankNature argument, not on getBankNature(). The
                            ' argument is raised only to 14 above. A nature-12 bank whose caller
                            ' passes 0 therefore gets the per-voucher test of the Else branch,
                            ' while still receiving the nature-12 exclusions that sqlCurr holds.
                            sql = "" _
                                & "" & sqlTmp & ""
                            ' Every per-voucher statement joins the closed month table with
                            ' DailyTransactions through Union All, so the range can cover days not
                            ' yet moved to the month table. The month table is chosen from FDate
                            ' alone; TDate never selects a table. Both ends of each between are
                            ' inclusive.
                            sql = sql & " Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & " and M.Status = 0 and M.Authorised = 1 AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "  and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode)) and M.type = 1 " _
                                & lexcvoucher & " " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & "  and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "  " & lexcvoucher _
                                & "  and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode)) and M.type = 1 " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        Else
                            ' Other bank natures have no day-total table. Each voucher's own
                            ' Amount must fall in the range, so several small vouchers on one day
                            ' never add up into the report.
                            sql = "" _
                               & "" & sqlTmp & ""
                            ' Example of the per-voucher test: range 1,000,000 to 99,999,999, and
                            ' on one day for one account, cash deposits of 1,200,000, 1,500,000
                            ' and 300,000 with the same Particulars. The 300,000 voucher fails the
                            ' range by itself and is removed before grouping. The row therefore
                            ' shows Deposit 2,700,000 from the other two.
                            sql = sql & " Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m " _
                                & " where  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & " and M.Status = 0 and M.Authorised = 1 AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "  and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode)) " _
                                & lexcvoucher _
                                & " AND M.Amount between " & STAmt & " and " & EndAmt _
                                & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m " _
                                & " where  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & "  and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "  " & lexcvoucher _
                                & "  and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode)) " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        End If
                    ElseIf TrnType = 2 Then
                        ' Rep 2 is clearing deposits, crdr 2.
                        If BankNature = 12 OrElse BankNature = 15 OrElse BankNature = 14 Then
                            ' Each half joins m to an n built from the same table. Month-table
                            ' vouchers are ranged against month-table day totals, and
                            ' DailyTransactions vouchers against DailyTransactions day totals. A
                            ' day whose vouchers sit partly in each table is never added up across
                            ' the two.
                            sql = "" _
                    & "" & sqlTmp & ""
                            ' max(m.operator) and max(m.Supervisor) choose one code for a merged
                            ' row. Example: two clearing deposits entered by operators 5 and 12
                            ' that group together give operator 12. The final join then looks up
                            ' code 12 in users and shows its Alphacode as Opr.
                            sql = sql & "  Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "  and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & " " & lexcvoucher _
                                & "  and  m.crdr = 2 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & " and M.Status = 0  and M.Authorised = 1   AND  n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 2  and M.type = 2  " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        Else
                            ' Per-voucher clearing deposits: with range 500,000 to 999,999,
                            ' vouchers of 400,000 and 700,000 on one day give a row of 700,000.
                            ' The 400,000 voucher is removed before the sum.
                            sql = "" _
                   & "" & sqlTmp & ""
                            ' Particulars is part of the Group By, so same-day vouchers with
                            ' different Particulars stay separate rows, each with its own sum.
                            ' Only vouchers with identical Particulars merge into one row.
                            sql = sql & "  Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m " _
                                & " where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "  and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & " " & lexcvoucher _
                                & "  and  m.crdr = 2 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m " _
                                & " where  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & " and M.Status = 0  and M.Authorised = 1   AND  M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 2  " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        End If
                    ElseIf TrnType = 3 Then
                        ' Rep 3 is transfer deposits: crdr 3 with VoucherTakenFrom other than 13,
                        ' which keeps rows already counted as cash out of this rep.
                        If BankNature = 12 OrElse BankNature = 15 OrElse BankNature = 14 Then
                            ' n totals each account, date and CrDr with no source test. The crdr 3
                            ' day total therefore includes source-13 vouchers, even though the
                            ' condition below keeps them out of rep 3. Example: on one day, a
                            ' source-13 transfer of 800,000 and another transfer of 300,000 give
                            ' n.Amount 1,100,000. With a range from 1,000,000, the 300,000 voucher
                            ' appears in rep 3 as Deposit 300,000.
                            sql = "" _
                    & "" & sqlTmp & ""
                            ' With FAcNo 1001, TAcNo 1999, STAmt 1000000 and EndAmt 5000000, the
                            ' month half reads in part m.acno between 1001 and 1999 and M.Status =
                            ' 0 and M.Authorised = 1 AND n.Amount between 1000000 and 5000000. The
                            ' source test, the crdr 3 condition, the dates and sqlCurr follow.
                            sql = sql & "  Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m " _
                                & " ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "'  " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        Else
                            ' Here each transfer voucher is ranged on its own Amount. Source-13
                            ' transfers play no part in whether another transfer qualifies, unlike
                            ' the day-total variant above.
                            sql = "" _
                  & "" & sqlTmp & ""
                            ' In the DailyTransactions half the date range appears twice. All
                            ' conditions are joined by and, so the repetition and the order of
                            ' conditions do not change which rows pass.
                            sql = sql & "  Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m " _
                                & " where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "'  " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m " _
                                & " where  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "'  " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        End If
                    ElseIf TrnType = 4 Then
                        ' Choice 4 puts all three deposit kinds, reps 1, 2 and 3, into one
                        ' statement, each rep built from a month-table half and a
                        ' DailyTransactions half.
                        If BankNature = 12 OrElse BankNature = 15 OrElse BankNature = 14 Then
                            ' Choice 4 unites the rep 1, 2 and 3 conditions, and they do not
                            ' overlap. crdr 1 and qualifying cross-branch source-13 crdr 3 go to
                            ' rep 1, crdr 2 goes to rep 2, and crdr 3 from other sources goes to
                            ' rep 3. Each deposit voucher therefore lands in at most one rep.
                            sql = "" _
                   & "" & sqlTmp & ""
                            ' The first select places the 401 test straight after where through
                            ' lnotexcvoucher, while the later selects append lexcvoucher. The two
                            ' strings are set as a pair, so every select applies the same source
                            ' test.
                            sql = sql & "  Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                               & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  " & lnotexcvoucher & " m.acno between " & FAcNo & " and " & TAcNo _
                               & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                               & "  and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                               & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                               & " Union All "
                            ' The statement is built in two assignments. The first part ends with
                            ' "Union All", so this part must begin with a Select.
                            sql = sql & " Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m " _
                                & " ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & "  and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "  " & lexcvoucher _
                                & "  and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode)) " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all  Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m ," _
                                & "(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "  and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & " " & lexcvoucher _
                                & "  and  m.crdr = 2 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars" _
                                & " Union All  Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & " and M.Status = 0  and M.Authorised = 1   AND  n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 2 " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m ," _
                                & "(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m " _
                                & " ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        Else
                            ' This variant builds the same three deposit reps without the n join.
                            ' Every Deposit sum therefore comes only from vouchers that are
                            ' individually inside the range.
                            sql = "" _
                   & "" & sqlTmp & ""
                            ' With the default strings and accounts 1001 to 1999, this where
                            ' clause reads where M.Vouchertakenfrom <> 401 and m.acno between 1001
                            ' and 1999, and so on. It is the only select in this statement that
                            ' opens with the source test.
                            sql = sql & "  Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m  " _
                               & "  where  " & lnotexcvoucher & " m.acno between " & FAcNo & " and " & TAcNo _
                               & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                               & "  and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                               & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                               & " Union All "
                            sql = sql & " Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  where  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & "  and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "  " & lexcvoucher _
                                & "  and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode)) " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all  Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m " _
                                & " where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "  and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & " " & lexcvoucher _
                                & "  and  m.crdr = 2 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars" _
                                & " Union All  Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m " _
                                & " where  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & " and M.Status = 0  and M.Authorised = 1   AND  M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 2 " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m " _
                                & " where  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        End If
                    End If
                ElseIf CRDR = 2 Then ' Payment Vouchers (Withdrawal)
                    ' Withdrawals mirror the deposit codes. crdr 4 is cash, 5 is clearing and 6 is
                    ' transfer. Cross-branch crdr 6 rows from VoucherTakenFrom 13 count as cash,
                    ' as rep 4.
                    If TrnType = 1 Then
                        ' n is keyed by CrDr, so a cross-branch source-13 crdr 6 voucher that is
                        ' reported as cash is ranged against the day's crdr 6 total, not the crdr
                        ' 4 total. Example: with a range from 1,000,000 and no other withdrawals
                        ' that day, a crdr 4 withdrawal of 700,000 and such a crdr 6 withdrawal of
                        ' 600,000 give totals of 700,000 and 600,000. Neither is reported,
                        ' although together they make 1,300,000.
                        If BankNature = 12 OrElse BankNature = 15 OrElse BankNature = 14 Then
                            sql = "" _
                    & "" & sqlTmp & ""
                            ' This first select names the temp table's columns for the whole
                            ' statement. Withdrawal sums still come out as Deposit, so every rep
                            ' shares one column list. sql0 reads the columns as b.rep, b.acno,
                            ' b.Deposit and so on, so an alias changed in a first select must also
                            ' change there.
                            sql = sql & "  Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all " _
                                & " Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        Else
                            ' Example of the per-voucher test for cash withdrawals: a range from
                            ' 1,000,000 and, on one day, withdrawals of 1,500,000 and 200,000 with
                            ' the same Particulars. Only the 1,500,000 voucher passes, so the row
                            ' shows Deposit 1,500,000.
                            sql = "" _
                   & "" & sqlTmp & ""
                            ' With FAcNo 1001, TAcNo 1999, STAmt 1000000 and EndAmt 99999999, this
                            ' where clause reads in part m.acno between 1001 and 1999 and M.Status
                            ' = 0 and M.Authorised = 1 AND M.Amount between 1000000 and 99999999.
                            ' The numbers are written straight into the text.
                            sql = sql & "  Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m  " _
                                & "  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all " _
                                & " Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        End If
                    ElseIf TrnType = 2 Then
                        ' Rep 5 is clearing withdrawals, crdr 5.
                        If BankNature = 12 OrElse BankNature = 15 OrElse BankNature = 14 Then
                            ' Clearing withdrawals are picked by crdr 5 alone, with no source or
                            ' branch condition. Any authorised crdr 5 voucher that passes sqlCurr,
                            ' the 401 test and the day-total range can appear.
                            sql = "" _
                             & "" & sqlTmp & ""
                            ' Rep 5 rows keep m.CRDR, which is 5, in the CRDR column. A reader can
                            ' therefore tell withdrawals from deposits by either rep or CRDR.
                            sql = sql & "  Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 5 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all " _
                                & " Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 5 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        Else
                            ' The per-voucher clearing withdrawal selects keep the same crdr 5
                            ' condition and test M.Amount instead of a day total.
                            sql = "" _
                            & "" & sqlTmp & ""
                            ' Union All keeps the rows of both halves as they are. An account and
                            ' day with vouchers in both the month table and DailyTransactions
                            ' gives two rep 5 rows, one from each table, and they are not summed
                            ' together.
                            sql = sql & "  Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m " _
                                & " where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 5 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all " _
                                & " Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m " _
                                & " where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 5 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        End If
                    ElseIf TrnType = 3 Then
                        ' Rep 6 is transfer withdrawals: crdr 6 with VoucherTakenFrom other than
                        ' 13. The unqualified vouchertakenFrom resolves to m, because the n table
                        ' only has AcNo, TrnDate, CRDR and Amount.
                        If BankNature = 12 OrElse BankNature = 15 OrElse BankNature = 14 Then
                            ' As with rep 3, the crdr 6 day total in n also counts source-13 crdr
                            ' 6 vouchers. Example: a source-13 crdr 6 of 900,000 and a transfer
                            ' withdrawal of 200,000 on one day give n.Amount 1,100,000. With a
                            ' range from 1,000,000, the 200,000 voucher is reported in rep 6.
                            sql = "" _
                            & "" & sqlTmp & ""
                            ' The n subquery totals every row of the month table, including dates
                            ' outside FDate to TDate. The join on TrnDate, together with m's date
                            ' range, limits which totals matter.
                            sql = sql & "  Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m ," _
                                & "(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 6 and vouchertakenFrom <> 13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union all " _
                                & " Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 6  and vouchertakenFrom <> 13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        Else
                            ' Per-voucher transfer withdrawals: only crdr 6 vouchers from sources
                            ' other than 13, each inside the range on its own Amount.
                            sql = "" _
                  & "" & sqlTmp & ""
                            ' The month half and the DailyTransactions half differ only in the
                            ' table they read. Their conditions otherwise match, so a condition
                            ' changed in one half must be copied to the other to keep both tables
                            ' treated alike.
                            sql = sql & "  Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m " _
                               & "   where  m.acno between " & FAcNo & " and " & TAcNo _
                               & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                               & "   " & lexcvoucher _
                               & "  and  (m.crdr = 6 and vouchertakenFrom <> 13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                               & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union all " _
                                & " Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 6  and vouchertakenFrom <> 13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        End If
                    ElseIf TrnType = 4 Then
                        ' Choice 4 puts all three withdrawal kinds, reps 4, 5 and 6, into one
                        ' statement.
                        If BankNature = 12 OrElse BankNature = 15 OrElse BankNature = 14 Then

                            ' Reps 4, 5 and 6 split withdrawals the same way the deposit reps
                            ' split deposits. A crdr 6 voucher from source 13 posted in its own
                            ' branch matches neither rep 4, which needs a different branch, nor
                            ' rep 6, which needs another source.
                            sql = "" _
                              & "" & sqlTmp & ""
                            sql = sql _
                               & "  Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m   ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                               & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                               & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                               & "   " & lexcvoucher _
                               & "  and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                               & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars union all " _
                               & " Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m   ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 5 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                               & " union all  Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 5 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & "  union all  Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 6 and vouchertakenFrom <> 13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars" _
                                & " Union all " _
                                & " Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 6  and vouchertakenFrom <> 13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        Else
                            ' Every select here appends lexcvoucher, so the 401 test applies to
                            ' each one, and each one tests its own voucher Amount against the
                            ' range.
                            sql = "" _
                           & "" & sqlTmp & ""
                            sql = sql _
                                & "  Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m   " _
                                & " where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                               & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars union all " _
                                & " Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                               & "  and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                               & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                               & " Union All  Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 5 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                               & " union all  Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 5 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars   union all " _
                               & " Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 6 and vouchertakenFrom <> 13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars Union all " _
                                & " Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 6  and vouchertakenFrom <> 13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        End If
                    End If

                ElseIf CRDR = 3 Then ' Deposits and withdrawals together
                    ' Choice 3 reports both directions for the chosen kind. Each statement pairs
                    ' the deposit rep with its withdrawal rep: 1 with 4, 2 with 5, 3 with 6.
                    If TrnType = 1 Then
                        ' Cash in both directions with day totals: the rep 1 halves and the rep 4
                        ' halves use separate n totals keyed by CrDr. Example: with a range from
                        ' 1,000,000, deposits of 600,000 and withdrawals of 600,000 on one day
                        ' each stay below 1,000,000, so nothing is reported. Deposits and
                        ' withdrawals are never added together or netted.
                        If BankNature = 12 OrElse BankNature = 15 OrElse BankNature = 14 Then
                            ' sql is assigned here in one step starting from sqlTmp, which gives
                            ' the same text as the two-step form used in the deposit-only
                            ' branches.
                            sql = sqlTmp _
                                & "  Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m    ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  " & lnotexcvoucher & " m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "  and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' and M.type = 1 " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & "  and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "  " & lexcvoucher _
                                & "  and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode)) and M.type = 1 " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & "  union all  Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & " and M.Status = 0  and M.Authorised = 1 AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode)) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all  Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        Else
                            ' This is the per-voucher form of the same pairing: each cash deposit
                            ' or withdrawal voucher must fall in the range by itself.
                            sql = sqlTmp _
                                & "  Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m    where  " & lnotexcvoucher & " m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "  and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' and M.type = 1 " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  where  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & "  and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "  " & lexcvoucher _
                                & "  and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode)) and M.type = 1 " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & "  union all  Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & " and M.Status = 0  and M.Authorised = 1 AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode)) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all  Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  where  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        End If
                    ElseIf TrnType = 2 Then
                        ' Clearing in both directions: rep 2 for crdr 2 and rep 5 for crdr 5.
                        If BankNature = 12 OrElse BankNature = 15 OrElse BankNature = 14 Then
                            ' Example: two clearing deposits of 550,000 on one day with equal
                            ' Particulars, and a range of 1,000,000 to 5,000,000, give n.Amount
                            ' 1,100,000. Both vouchers pass and form one rep 2 row with Deposit
                            ' 1,100,000. The same day's clearing withdrawals are ranged against
                            ' their own crdr 5 total.
                            sql = sqlTmp _
                                & "  Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m    ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "  and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & " " & lexcvoucher _
                                & "  and  m.crdr = 2 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' and M.type = 2 " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & " and M.Status = 0  and M.Authorised = 1   AND  n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 2  and M.type = 2  " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all  Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m    ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & " " & lexcvoucher _
                                & "  and  m.crdr = 5 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all  Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1 AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 5 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        Else
                            ' Example: a clearing deposit and a clearing withdrawal of 1,200,000
                            ' each, on one day, give two rows, rep 2 and rep 5, each with Deposit
                            ' 1,200,000. The two directions stay separate and are not netted.
                            sql = sqlTmp _
                                & "  Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "  and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & " " & lexcvoucher _
                                & "  and  m.crdr = 2 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' and M.type = 2 " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  where  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & " and M.Status = 0  and M.Authorised = 1   AND  M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 2  and M.type = 2  " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all  Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & " " & lexcvoucher _
                                & "  and  m.crdr = 5 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all  Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1 AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 5 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        End If
                    ElseIf TrnType = 3 Then
                        ' Transfers in both directions: rep 3 for crdr 3 and rep 6 for crdr 6,
                        ' both excluding VoucherTakenFrom 13.
                        If BankNature = 12 OrElse BankNature = 15 OrElse BankNature = 14 Then
                            ' All rep 3 and rep 6 halves leave out source 13. Cross-branch
                            ' source-13 transfers are reported only under the cash kind, through
                            ' TrnType 1 or 4.
                            sql = sqlTmp _
                                & "  Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m    ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' and M.type = 3 " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' and M.type = 3 " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all  Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 6 and vouchertakenFrom <> 13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union all  Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & " and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 6  and vouchertakenFrom <> 13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        Else
                            ' Per-voucher transfers in both directions: rep 3 for crdr 3 and rep 6
                            ' for crdr 6, each voucher tested on its own Amount.
                            sql = sqlTmp _
                                & "  Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m    where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' and M.type = 3 " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' and M.type = 3 " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all  Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 6 and vouchertakenFrom <> 13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union all  Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & " and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 6  and vouchertakenFrom <> 13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        End If
                    ElseIf TrnType = 4 Then
                        ' All six reps, deposits and withdrawals of every kind, go into one
                        ' statement.
                        If BankNature = 12 OrElse BankNature = 15 OrElse BankNature = 14 Then
                            ' The unqualified Type in the rep 1 selects resolves to m, because n
                            ' has no Type column. The statement is built in four assignments, and
                            ' each break falls after a complete Group By. At each break, either
                            ' the earlier part ends with union all or the next part opens with
                            ' Union All, never both.
                            sql = sqlTmp _
                                & "  Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m    ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  " & lnotexcvoucher & " m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "  and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "'   and  Type = 1 " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  union all "
                            sql = sql & " Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode)) and  Type = 1 " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all  Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m   ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 2 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all  Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 2 " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m   ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                            ' This continues the Union All started above. The previous part ends
                            ' without "Union All", so this part supplies it.
                            sql = sql & " Union All  Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & " and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union all  Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m   ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all  Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1 AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 5 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all  Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 5 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                            ' The last two parts add rep 6. The temp table therefore holds rows of
                            ' all six reps in a single fill.
                            sql = sql & " Union All  Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m   ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from " & GetTrnMonthTableName(FDate, True) & " group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 6 and vouchertakenFrom <> 13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union all  Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m ,(Select AcNo,TrnDate,CRDR ,Sum(Amount) as Amount from DailyTransactions group by AcNo,TrnDate,CRDR ) n " _
                                & " where m.AcNo = n.AcNo and m.TrnDate = n.TrnDate and m.CrDr = n.CrDr and  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND n.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 6  and vouchertakenFrom <> 13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        Else
                            ' This is the same six-rep statement as above, but each voucher's own
                            ' Amount is tested against the range.
                            sql = sqlTmp _
                                & "  Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                                & sqlinto _
                                & " from " & GetTrnMonthTableName(FDate, True) & " m    where   " & lnotexcvoucher & " m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "  and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "'   and  Type = 1 " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars  union all "
                            ' The second assignment opens with a bare Select because the first
                            ' ended with union all. The third and fourth assignments supply their
                            ' own leading Union All.
                            sql = sql & " Select 1 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  where  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode)) and  Type = 1 " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all  Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 2 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all  Select 2 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  where  m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                                & " and m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 2 " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                            ' This third part begins with Union All because the second part ended
                            ' after a Group By. Dropping that keyword would join two selects with
                            ' no operator between them.
                            sql = sql & " Union All  Select 3 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & " and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 3 and m.vouchertakenfrom<>13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union all  Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all  Select 4 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1 AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and m.transactioncode<>m.branchcode))  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union All  Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 5 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " union all  Select 5 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  m.crdr = 5 and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                            sql = sql & " Union All  Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from  " & GetTrnMonthTableName(FDate, True) & " m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 6 and vouchertakenFrom <> 13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By  m.acno ,m.TrnDate ,m.CRDR ,m.Particulars " _
                                & " Union all  Select 6 as rep, m.acno ,m.trndate ,m.CRDR,m.Particulars, Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                                & " from DailyTransactions m  where  m.acno between " & FAcNo & " and " & TAcNo _
                                & "   and M.Status = 0  and M.Authorised = 1   AND M.Amount between " & STAmt & " and " & EndAmt _
                                & "   " & lexcvoucher _
                                & "  and  (m.crdr = 6  and vouchertakenFrom <> 13) and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " & sqlCurr _
                                & " Group By m.acno ,m.TrnDate ,m.CRDR ,m.Particulars "
                        End If
                    End If
                End If
            End If

            ' This is the nature-14 summary path. It produces one rep 7 row per account and day,
            ' with CrDr and Particulars replaced by the fixed values set below. Unlike the
            ' per-voucher path, it reads only the month table and not DailyTransactions, and it
            ' keeps only M.Type below 26.
            If (rptsel = 1 Or (rptsel = 2 And BankNature = 14)) And (blnGetForex = True) Then
                ' Each TrnType sets the six parts used by the summary selects. The summary groups
                ' by account and date only. Every voucher of one direction that passes the filters
                ' on a given day goes into a single row, whatever its Particulars or CrDr.
                If TrnType = 1 Then
                    dep = "1 as CrDr"
                    ' CrDr in a summary row is a label: 1 for cash deposits and 4 for cash
                    ' withdrawals, even when the summed vouchers include crdr 3 or crdr 6 rows.
                    wdr = "4 as CrDr"
                    ' Cross-branch crdr 3 and 6 rows from VoucherTakenFrom 13 count as cash here.
                    ' On this path, rows where Amount differs from CurrencyAmount also count as
                    ' cash, even within the same branch.
                    sqlsub = " and ( m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom  = 13 and (m.transactioncode<>m.branchcode or m.amount<>m.currencyamount)))   "
                    ' Example: a same-branch source-13 crdr 6 voucher with Amount 1,000,000 and
                    ' CurrencyAmount 8,000 counts as a cash withdrawal on this path. One with the
                    ' two values equal does not.
                    sqlsubWdr = " and ( m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom  = 13 and (m.transactioncode<>m.branchcode or m.amount<>m.currencyamount)))   "

                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' On Oracle, the literal is cast so that the Particulars column created by
                        ' CREATE TABLE AS gets a declared nvarchar2 type. Without the cast, Oracle
                        ' would take the type and length from the literal itself.
                        mstrDep = "cast('Cash Deposits' as nvarchar2(2000)) as Particulars"
                        ' The withdrawal label is cast the same way, so both halves of the CRDR 3
                        ' Union declare the same Particulars type.
                        mstrWdr = "cast('Cash Withdrawals' as nvarchar2(2000)) as Particulars"
                    Else
                        mstrDep = "'Cash Deposits' as Particulars"
                        mstrWdr = "'Cash Withdrawals' as Particulars"
                    End If
                ElseIf TrnType = 2 Then
                    ' Clearing takes only the CrDr code on this path, with no source or branch
                    ' condition.
                    dep = "2 as CrDr"
                    wdr = "5 as CrDr"
                    sqlsub = " and m.crdr = 2 "
                    sqlsubWdr = " and m.crdr = 5 "
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        mstrDep = "cast('Clearing Deposits' as nvarchar2(2000)) as Particulars"
                        mstrWdr = "cast('Clearing Withdrawals' as nvarchar2(2000)) as Particulars"
                    Else
                        mstrDep = "'Clearing Deposits' as Particulars"
                        mstrWdr = "'Clearing Withdrawals' as Particulars"
                    End If
                ElseIf TrnType = 3 Then
                    ' The unqualified vouchertakenFrom refers to m, the only table in the from
                    ' clause of the summary selects.
                    dep = "3 as CrDr"
                    wdr = "6 as CrDr"
                    sqlsub = " and  (m.crdr = 3 and vouchertakenFrom <> 13) "
                    sqlsubWdr = " and  (m.crdr = 6 and vouchertakenFrom <> 13) "
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        mstrDep = "cast('Transfer Deposits' as nvarchar2(2000)) as Particulars"
                        mstrWdr = "cast('Transfer Withdrawals' as nvarchar2(2000)) as Particulars"
                    Else
                        mstrDep = "'Transfer Deposits' as Particulars"
                        mstrWdr = "'Transfer Withdrawals' as Particulars"
                    End If
                ElseIf TrnType = 4 Then
                    ' Example: on one day, a clearing deposit of 400,000 and a transfer deposit of
                    ' 700,000 for one account form one row with CrDr 1, All Deposits and Deposit
                    ' 1,100,000. The summary groups by account and date, not by CrDr.
                    dep = "1 as CrDr"
                    wdr = "4 as CrDr"
                    ' Choice 4 splits on the CrDr code alone. Codes 1 to 3 are deposits and 4 to 6
                    ' are withdrawals, whatever the voucher kind.
                    sqlsub = " and  m.crdr < 4 "
                    sqlsubWdr = " and  m.crdr > 3 "
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        mstrDep = "cast('All Deposits' as nvarchar2(2000)) as Particulars"
                        mstrWdr = "cast('All Withdrawals' as nvarchar2(2000)) as Particulars"
                    Else
                        mstrDep = "'All Deposits' as Particulars"
                        mstrWdr = "'All Withdrawals' as Particulars"
                    End If
                End If

                ' Example: range 1,000,000 to 99,999,999, and on one day for one account, deposits
                ' of 300,000 and 900,000. The sum is 1,200,000, so one rep 7 row appears with
                ' Deposit 1,200,000. A day with only the 300,000 deposit gives no row.
                If CRDR = 1 Then
                    ' HAVING tests the sum after every where condition has been applied, unlike
                    ' the n join of the per-voucher path. Only vouchers that pass the status,
                    ' type, currency and source filters count toward the range.
                    sql = "" & sqlTmp _
                            & "  Select 7 as rep, m.acno ,m.trndate ," & (dep) & "," & (mstrDep) & ", Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                            & sqlinto _
                            & " from " & GetTrnMonthTableName(FDate, True) & " m   " _
                            & " where   " & lnotexcvoucher & " m.acno between " & FAcNo & " and " & TAcNo _
                        & "   and M.Status = 0  and M.Authorised = 1 and M.Type<26  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                            & sqlCurr _
                        & sqlsub _
                            & " Group By  m.acno ,m.TrnDate having  Sum(m.Amount) between " & STAmt & " and " & EndAmt
                ElseIf CRDR = 2 Then
                    ' For withdrawals, sqlsubWdr picks the withdrawal codes and wdr labels the
                    ' row. Example: two cash withdrawals of 500,000 on one day, with a range from
                    ' 1,000,000, give a single row with CrDr 4 and Deposit 1,000,000, because
                    ' between includes its lower end.
                    sql = "" & sqlTmp _
                            & " Select 7 as rep, m.acno ,m.trndate ," & (wdr) & "," & (mstrWdr) & ", Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                            & sqlinto _
                            & " from " & GetTrnMonthTableName(FDate, True) & " m   " _
                            & " where   " & lnotexcvoucher & " m.acno between " & FAcNo & " and " & TAcNo _
                        & "   and M.Status = 0  and M.Authorised = 1 and M.Type<26  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                            & sqlCurr _
                            & sqlsubWdr _
                            & " Group By  m.acno ,m.TrnDate having  Sum(m.Amount) between " & STAmt & " and " & EndAmt
                Else
                    ' CRDR 3 joins deposits and withdrawals with Union, which drops duplicate
                    ' rows. A deposit row and a withdrawal row always differ in CrDr, and Group By
                    ' already makes each half distinct by account and date, so no row is lost.
                    ' sqlinto sits only in the first select.
                    sql = "" & sqlTmp _
                            & " Select 7 as rep, m.acno ,m.trndate ," & (dep) & "," & (mstrDep) & ", Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor " _
                            & sqlinto _
                            & " from " & GetTrnMonthTableName(FDate, True) & " m   " _
                            & " where   " & lnotexcvoucher & " m.acno between " & FAcNo & " and " & TAcNo _
                            & "   and M.Status = 0  and M.Authorised = 1 and M.Type<26  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                            & sqlCurr _
                            & sqlsub _
                            & " Group By  m.acno ,m.TrnDate having  Sum(m.Amount) between " & STAmt & " and " & EndAmt _
                        & " Union  Select 7 as rep, m.acno ,m.trndate ," & (wdr) & "," & (mstrWdr) & ", Sum(m.Amount) as Deposit,max(m.operator) as operator,max(m.Supervisor) as Supervisor" _
                        & " from " & GetTrnMonthTableName(FDate, True) & " m   " _
                        & " where   " & lnotexcvoucher & " m.acno between " & FAcNo & " and " & TAcNo _
                        & "   and M.Status = 0  and M.Authorised = 1 and M.Type<26  and m.Trndate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                            & sqlCurr _
                        & sqlsubWdr _
                            & " Group By  m.acno ,m.TrnDate having  Sum(m.Amount) between " & STAmt & " and " & EndAmt
                End If
            End If

            ' Temp rows reach the result only when their account, its customer and its account
            ' type all exist, because those joins sit in the where clause as inner joins. An
            ' account with no Customer row drops out here. The users joins are outer, so an
            ' unknown operator or supervisor code keeps the row with Opr or Spr null. The CustType
            ' subquery must find at most one Customertypecontrol row, or the select fails.
            If rptsel = 1 Or (rptsel = 2 And BankNature = 14) Then
                ' The temp table filled by sql must provide rep, acno, trndate, CRDR, Particulars,
                ' Deposit, operator and Supervisor, because every branch above selects exactly
                ' these. Deposit holds the summed amount for withdrawal rows as well, and it is
                ' read here as amount. Each left outer join's ON clause refers only to the table
                ' just before it in the same comma-separated item: b for users, c for
                ' CustAdditionalInfo. SQL Server rejects an ON clause that reaches a table in
                ' another comma item, so keep these joins attached to b and c.
                sql0 = " Select b.rep,a.Name, b.acno ,b.Deposit as amount ,b.crdr,b.TrnDate as trandate, C.Pan as PAN, " _
                    & " C.ResAddress1,C.ResAddress2,C.ResAddress3, " _
                    & " (Select Description from Customertypecontrol where basetype = c.basetype and Customertype = c.customertype) as CustType, " _
                    & " c.BirthDate  , c.PassportNumber ,c.ResPhone1 ,C.ResPhone2 , a.CurrencyCode , " _
                    & " 'TT' as Remitinformation,'TR1' as expcode,'TR4' expname, " _
                    & " B.Particulars,at.AccountName ,c.IdentityNo,c.basetype as custbasetype,c.OffPhone1,c.offPhone2,c.cellphone,c.rescity, " _
                    & " c.officeaddress1, c.officeaddress2, c.officeaddress3, c.offcity, at.basetype as acbasetype, c.fathername as fathername, c.citizenid, cai.PanNoChangeTinNo " _
                    & " ,a.Currencycode,u1.Alphacode Opr,u2.AlphaCode Spr " _
                    & " from Accounts a , " & (TempTable) & " b left outer join users U1 on b.operator = U1.Code left outer join users U2 on b.Supervisor = U2.Code , Customer c left outer join CustAdditionalInfo cai on c.Code=cai.Code , Accounttype at " _
                    & " where a.acno = b.acno " _
                    & " and c.code = a.CustomerNumber " _
                    & " and a.Actype = at.Code and a.currencycode = at.currencycode" _
                    & " and a.acno between " & (FAcNo) & " and " & (TAcNo) & ""

                ' The currency is filtered again on the account itself, using the same
                ' case-insensitive comparison and quote doubling as sqlCurr.
                If Curr.ToUpper <> "ALL" Then
                    ' Example: Curr usd adds and UPPER(a.CurrencyCode) = 'USD'. The temp rows were
                    ' already limited by M.Currencycode; this also tests the account's own
                    ' currency.
                    sql0 = sql0 & " and UPPER(a.CurrencyCode) = '" & Curr.ToUpper.Replace("'", "''") & "' "
                End If

                ' Choice 1 keeps customer base types 1, 2 and 5, and choice 2 keeps base type 3.
                ' Both drop account types with subtypeind 2. A null subtypeind is read as 0, so
                ' those accounts stay in. Any other pCustType adds no customer filter.
                If pCustType = 1 Then 'Non Depositor
                    ' These conditions follow the first select's where clause and limit only the
                    ' temp-table rows. The rep 9 select below repeats them for c1 separately.
                    sql0 = sql0 & " and c.basetype in (1,2,5) and " & GetIsNullForSQL() & "(at.subtypeind,0) <> 2 "
                ElseIf pCustType = 2 Then 'Depositor
                    sql0 = sql0 & " and c.basetype=3 and " & GetIsNullForSQL() & "(at.subtypeind,0) <> 2 "
                End If

                ' Nature 14 banks skip this branch. For other banks, inward SWIFT remittances are
                ' appended as rep 9 with crdr 0. The settlement currency must match the account
                ' currency, compared case-insensitively. Union All matches columns by position, so
                ' this select must keep the same column count and order as the first one. The
                ' column names come from the first select.
                If BankNature <> 14 Then
                    ' crdr is fixed at 0 for rep 9, outside the 1 to 6 codes of the temp-table
                    ' rows. The range applies to each remittance's interbnksettldamt32a alone,
                    ' with no day total. Opr, Spr and the second Currencycode come back as empty
                    ' strings. On Oracle the PR literal is cast to nvarchar2(2).
                    sql0 = sql0 _
                    & " Union All " _
                    & " Select 9 as rep, A.Name, a.acno ,f.interbnksettldamt32a as Amount ,0 as crdr,f.TranDate , " _
                    & " C1.Pan, C1.ResAddress1, C1.ResAddress2, C1.ResAddress3, " _
                    & " (Select Description from Customertypecontrol Where Basetype = c1.basetype and Customertype = c1.customertype) as CustType , " _
                    & " c1.BirthDate  , c1.PassportNumber ,c1.ResPhone1 ,C1.ResPhone2 , a.CurrencyCode, " _
                    & " 'TT' as Remitinformation ,'TT1' as expcode, 'SR' as expname , " & (IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, "cast('PR' as nvarchar2(2))", "'PR'")) & " as Particulars," _
                    & "at.AccountName,c1.IdentityNo,c1.basetype as custbasetype, " _
                    & " c1.OffPhone1,c1.offPhone2,c1.cellphone,c1.rescity, " _
                    & " c1.officeaddress1, c1.officeaddress2, c1.officeaddress3, c1.offcity, at.basetype as acbasetype, c1.fathername as fathername, c1.citizenid, cai.PanNoChangeTinNo   " _
                    & " ,'' Currencycode,'' Opr,'' Spr " _
                    & " From " & (DbPrefix) & "FSwiftremittance F , Accounts A , Customer C1 left outer join CustAdditionalInfo cai on C1.Code=cai.Code , accounttype at " _
                    & " Where F.cbsaccno = A.acno and A.customernumber = C1.code" _
                    & " And F.interbnksettldamt32a between  " & (STAmt) & " and " & (EndAmt) & " " _
                    & " and A.actype = at.code and a.currencycode = at.currencycode" _
                    & " And UPPER(F.Settcurrency32A) = UPPER(a.CurrencyCode) and F.Trandate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                    & " And F.Cbsaccno between " & (FAcNo) & " and " & (TAcNo) & " "

                    ' The customer filter is added again for c1, because conditions in one select
                    ' of a Union All do not reach the other select.
                    If pCustType = 1 Then 'Non Depositor
                        sql0 = sql0 & " and c1.basetype in (1,2,5) and " & GetIsNullForSQL() & "(at.subtypeind,0) <> 2 "
                    ElseIf pCustType = 2 Then 'Depositor
                        sql0 = sql0 & " and c1.basetype=3 and " & GetIsNullForSQL() & "(at.subtypeind,0) <> 2 "
                    End If

                    ' The currency filter is repeated for rep 9 on the account currency, which the
                    ' settlement currency already has to equal.
                    If Curr.ToUpper <> "ALL" Then
                        sql0 = sql0 & "and UPPER(a.CurrencyCode) = '" & Curr.ToUpper.Replace("'", "''") & "' "
                    End If
                End If
            Else
                ' Outward remittances are rep 8. crdr is derived from transfer mode and branch
                ' code. 'CRED' at branch 9999 gives 1, and 'CRED' elsewhere gives 3. Any other
                ' mode, including null, gives 4 at branch 9999 and 6 elsewhere. Customer is left
                ' joined, so an account with no customer record still appears, with null customer
                ' fields.
                sql0 = " Select  8 as rep, A.Name, a.acno ,f.Amount ," _
                    & "case transfermode when 'CRED' then case when f.branchcode=9999 then 1 else 3 end  " _
                    & "else case when f.branchcode=9999 then 4 else 6 end end as crdr,f.TranDate , " _
                    & " C1.Pan, C1.ResAddress1, C1.ResAddress2,C1.ResAddress3, " _
                    & " (Select Description from Customertypecontrol Where Basetype = c1.basetype and Customertype = c1.customertype) as CustType, " _
                    & " c1.BirthDate  , c1.PassportNumber ,c1.ResPhone1 ,C1.ResPhone2 , a.CurrencyCode , " _
                    & " F.Remitinformation as Paticulars ," _
                    & "F.expcode as BanefiAcno ,f.expname as BenefiName , " _
                    & " F.expAdd1 As Address1, F.expAdd2 As Address2,F.expAdd3 As Address3,at.AccountName ,c1.IdentityNo,c1.basetype as custbasetype, " _
                    & " c1.OffPhone1,c1.offPhone2,c1.cellphone,c1.rescity, " _
                    & " c1.officeaddress1, c1.officeaddress2, c1.officeaddress3, c1.offcity, at.basetype as acbasetype, c1.fathername as fathername, c1.citizenid, cai.PanNoChangeTinNo" _
                    & ",a.Currencycode,'' as Opr,'' as Spr " _
                    & " From " & (DbPrefix) & "Foutremittance F,accounttype at, Accounts A Left Outer Join Customer C1 on " _
                    & " A.customernumber = C1.code left outer join CustAdditionalInfo cai on C1.Code=cai.Code " _
                    & " Where F.cbsaccno = A.acno And F.Amount between  " & (STAmt) & " and " & (EndAmt) & "  " _
                    & " and A.actype = at.code and UPPER(A.CurrencyCode)=UPPER(at.CurrencyCode)" _
                    & " And UPPER(F.Currencycode) = UPPER(A.CurrencyCode) and F.Trandate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(TDate, False) & "' " _
                    & " And F.Cbsaccno between " & (FAcNo) & " and " & (TAcNo) & ""

                ' C1 is left joined, so for an account with no Customer row c1.basetype is null.
                ' With pCustType 1 or 2, the in or = test is not true for null, and that
                ' remittance drops out. With any other pCustType it stays, with null customer
                ' fields.
                If pCustType = 1 Then 'Non Depositor
                    sql0 = sql0 & " and c1.basetype in (1,2,5) and " & GetIsNullForSQL() & "(at.subtypeind,0) <> 2 "
                ElseIf pCustType = 2 Then 'Depositor
                    sql0 = sql0 & " and c1.basetype=3 and " & GetIsNullForSQL() & "(at.subtypeind,0) <> 2 "
                End If

                If Curr.ToUpper <> "ALL" Then
                    ' This filter reads at.CurrencyCode. The where clause already ties it to
                    ' A.CurrencyCode and F.Currencycode case-insensitively, so all three must
                    ' equal Curr for a row to stay.
                    sql0 = sql0 & "and UPPER(at.CurrencyCode) = '" & Curr.ToUpper.Replace("'", "''") & "' "
                End If
            End If

            ' A missing setting reads as an empty string and Val gives 0, so logging stays off
            ' unless LCTRQUERY is exactly 1. Each run appends to LCTRQuery.txt in the
            ' application's base directory. sql is empty when only the remittance query is built.
            If Val(ConfigurationManager.AppSettings("LCTRQUERY") & "") = 1 Then
                ' AppendAllText creates LCTRQuery.txt when it does not exist, and otherwise adds
                ' to its end. Each run writes the start marker, sql, sql0 and the end marker as
                ' four separate appends.
                IO.File.AppendAllText(AppDomain.CurrentDomain.BaseDirectory & "LCTRQuery.txt", vbCrLf & "----Start")
                IO.File.AppendAllText(AppDomain.CurrentDomain.BaseDirectory & "LCTRQuery.txt", vbCrLf & sql)
                IO.File.AppendAllText(AppDomain.CurrentDomain.BaseDirectory & "LCTRQuery.txt", vbCrLf & "----" & vbCrLf & sql0)
                IO.File.AppendAllText(AppDomain.CurrentDomain.BaseDirectory & "LCTRQuery.txt", vbCrLf & "----End")
            End If

            ' Only the final select is logged here; the temp table fill appears only in the
            ' optional file above.
            AddToLog("GetLCTRRep", sql0)

            ' The temp table must be filled before sql0 runs, because sql0 selects from it. For
            ' other report choices, sql0 stands alone and nothing is executed here.
            If rptsel = 1 Or (rptsel = 2 And BankNature = 14) Then
                ' On Oracle, sql is a CREATE TABLE AS statement; on SQL Server it is a SELECT
                ' INTO. Either one creates the table named in TempTable and fills it in a single
                ' execution, and sql0 then reads that table.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(sql, True, 180)
                Else
                    ExecuteQuery(sql, False, 180)
                End If
            End If


            ' This is the only result returned. The temp table content reaches the caller only
            ' through this select.
            rsData = OpenDataTable(sql0, "", True)

            ' The returned columns depend on the route. On the outward-remittance route,
            ' remittance details arrive as Paticulars, BanefiAcno, BenefiName and Address1 to
            ' Address3. On the temp-table route, the same positions hold Remitinformation,
            ' expcode, expname and Particulars. Code that reads the result by position therefore
            ' sees different columns on each route.
            Return rsData
        Catch ex As Exception
            ' basGen.LANVOVEXError receives ex, the method name and g_modName, and its result is
            ' thrown. Callers catch that object rather than ex itself, and the Finally block runs
            ' before the exception leaves the method.
            Throw basGen.LANVOVEXError(ex, "GetLCTRRepData", g_modName, True)
        Finally
            ' The table is dropped on success and on failure alike. The rows have already been
            ' read into rsData, so dropping after Return does not affect the returned table.
            If TempTable.Trim <> "" Then DropTableExist(TempTable, True)
            objCommon = Nothing
        End Try


    End Function

End Class
