' Produces manager-level report data from a core banking database that may run on Oracle or SQL
' Server, choosing the SQL text by testing DBType at each step. ProductWiseAcList and the two
' balance-tally methods stage figures in work tables named per user or terminal: they create each
' table, fill it with one or more statements, read it back, and drop it in Finally whether or not
' an error occurred. The tally methods loop over GL accounts, then over the account types posted
' to each, run one summary query per type and add one row per type. They then write those rows
' back and stamp each GL account's name and ledger balance through GetAccountBalance and
' GetAccountName. The close-connection flag on each data call fixes the order of work: on SQL
' Server the # tables live on one connection, so calls pass False until that work ends.
' AcIsSubsidiary and GetDCBLoanView are single lookups that return a flag with a text summary, or
' a DataTable.
Option Explicit On
Option Strict Off

Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient

''' <summary>
''' Each method catches any exception and passes it, with its own name and gModuleName, to
''' LANVOVEXError. It then throws whatever that call returns. Any Finally block still runs before
''' the error reaches the caller, so work-table cleanup happens on failure as well as on success.
''' </summary>
Public Class dManagerView : Inherits DataCommon
    ''' <summary>
    ''' Module identifier handed to LANVOVEXError in every Catch in this class. Together with the
    ''' method name passed beside it, it lets a wrapped error name both this class and the method
    ''' that failed.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dManagerView"
    ''' <summary>
    ''' Name passed to most OpenDataTable calls here, and the name carried by the table
    ''' ProductWiseAcList returns. Several calls pass "" instead, so a caller should not depend on a
    ''' returned table's name except where TableName is passed.
    ''' </summary>
    Protected Const TableName As String = "ManagerView"


    ''' <summary>
    ''' Builds per-product account counts, balances, limits and drawing power through three work
    ''' tables and returns their union in rtnRsProdLst. The function value is always Nothing, and
    ''' errors are rethrown through LANVOVEXError.
    ''' </summary>
    Public Function ProductWiseAcList(ByVal pWorkingDate As Object, _
        ByVal pUserID As Int32, ByVal pTerminalId As Int32, _
        ByVal pFromBrCode As Integer, ByVal pToBrCode As Integer, _
        ByRef rtnRsProdLst As DataTable) As Object

        Dim RowsAffected As Int32
        ' Filled by the final UNION ALL read. It is the only table that leaves the method, and it
        ' leaves only through rtnRsProdLst.
        Dim rsProdList As New DataTable
        ' One builder serves all four statements. Setting Length to 0 between them empties it;
        ' without that, each statement would be appended to the SQL text of the one before.
        Dim strSQLBuilder As New System.Text.StringBuilder
        ' All three names start empty and are set only in the Oracle or SQL Server branch. The
        ' Finally block tests each name for empty before dropping it.
        Dim stD1 As String = ""
        Dim stD2 As String = ""
        Dim stD4 As String = ""
        Try

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' On Oracle these are ordinary tables, so the name carries user and terminal to
                ' keep concurrent runs apart. For example, user 12 on terminal 7 gives
                ' TempTab1127. Any copy left by an earlier failed run is dropped before CREATE
                ' TABLE AS.
                stD1 = "TempTab1" & pUserID & pTerminalId
                stD2 = "TempTab2" & pUserID & pTerminalId
                stD4 = "TempTab4" & pUserID & pTerminalId
                ' The drops come before any CREATE because Oracle rejects CREATE TABLE for a name
                ' that already exists. Doing all three first means none of the later CREATE TABLE
                ' AS statements can meet a leftover table.
                DropTableExist(stD1, True)
                DropTableExist(stD2, True)
                DropTableExist(stD4, True)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' The # prefix makes these SQL Server local temp tables tied to the connection.
                ' They are not dropped first; the Finally block closes the connection instead.
                stD1 = "#TempTab1" & pUserID & pTerminalId
                stD2 = "#TempTab2" & pUserID & pTerminalId
                stD4 = "#TempTab4" & pUserID & pTerminalId
            End If

            ' stDepWithDate starts empty, so with drawing-power checking off, appending it to the
            ' limit query adds nothing. Every limit renewing after the working date then counts,
            ' with no grace-period test.
            Dim stDepWith, stLimitWith, stDepWithDate As String

            ' bDpWith and bLmtWith are tested only after GetDPChekingDetails receives them. As
            ' Boolean locals they begin False, so no date filter is added unless that call sets
            ' them.
            Dim bDpWith, bLmtWith As Boolean, iGrace As Integer

            stLimitWith = "" : stDepWith = "" : stDepWithDate = ""
            ' A new dBankParameters object is created on every call. The checking flags are
            ' therefore fetched fresh for each run and are not kept between calls.
            Dim objBkParam As New dBankParameters()
            objBkParam.GetDPChekingDetails(bDpWith, bLmtWith, iGrace)
            ' With drawing-power checking on, a limit is kept only while RenewalDate plus the
            ' type's limitgraceperiod (NULL as 0) is after the working date. For example, day 10
            ' plus 5 days gives day 15, which is after working day 14, so it is kept.
            If bDpWith = True Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' GetDateStringForSQL gives the working date as text, which is quoted into the
                    ' SQL. Oracle adds a number of days to a DATE directly, so RenewalDate plus
                    ' the NVL'd grace period is compared with that text.
                    stDepWithDate = " And RenewalDate + nvl(t.limitgraceperiod,0) > '" & GetDateStringForSQL(pWorkingDate, False) & "' "
                Else
                    ' SQL Server needs DATEADD to add days and uses isnull for NULL handling. The
                    ' comparison stays strictly greater-than, so a renewal on day 10 with grace 4
                    ' ends on day 14 and is dropped when the working day is 14.
                    stDepWithDate = " And DATEADD(day,isnull(t.limitgraceperiod,0),RenewalDate) >'" & GetDateStringForSQL(pWorkingDate, False) & "' "
                End If

            End If
            If bLmtWith = True Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    stLimitWith = stLimitWith & " AND (stockrenewaldate IS NULL or ((stockrenewaldate + nvl(t.limitgraceperiod,0)) >='" & GetDateStringForSQL(pWorkingDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
                Else
                    stLimitWith = stLimitWith & " AND (stockrenewaldate IS NULL or (DATEADD(DAY,isnull(t.limitgraceperiod,0),stockrenewaldate)>='" & GetDateStringForSQL(pWorkingDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
                End If
            End If

            ' Per account type and currency, counts accounts and sums opening and clear balances.
            ' Status 9 and BaseType 1 or below are excluded, and a NULL Status counts as 0 and is
            ' kept. The GL number is in the GROUP BY, so a type posted to two GL accounts gives
            ' two rows.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' CREATE TABLE AS creates and fills the table in one statement. The aliases
                ' TotOpAcs, OpeningBal and ClosingBal become column names that the final UNION
                ' reads through t1, so renaming them here alone would break that read. The inner
                ' join to AccountMaster on Acno means an account with no AccountMaster row is not
                ' counted.
                strSQLBuilder.Append("Create Table " & stD1 & " AS Select m.actype,m.currencycode, t.AlphaCode , " _
                    & "count(*) as TotOpAcs , sum(OpeningBalance) as OpeningBal ," _
                    & "sum(ClearBalance) as ClosingBal " _
                    & "from Accounts M,AccountMaster AM, AccountType T " _
                    & "Where M.AcType = T.Code And UPPER(M.CurrencyCode)=UPPER(T.CurrencyCode) " & "And NVL(Status,0) <> 9 And M.BaseType > 1 " _
                    & "And M.Acno=AM.Acno")


                ' A branch range applies only when both ends are above 0. Otherwise every branch
                ' is read and the branch equality between Accounts and AccountMaster is not added.
                If (pFromBrCode > 0 And pToBrCode > 0) Then
                    strSQLBuilder.Append(" And M.BranchCode Between " & pFromBrCode & " And " & _
                                         pToBrCode & " And m.BranchCode=AM.BranchCode")
                End If

                strSQLBuilder.Append(" group by T.glaccountnumber, m.actype,m.currencycode, t.AlphaCode order by T.GlAccountNumber")

                ' True lets the connection close after the statement, because an Oracle table
                ' outlives its connection. The later Oracle statements pass True for the same
                ' reason.
                RowsAffected = ExecuteQuery(strSQLBuilder.ToString, True, 180)
            Else
                ' SELECT ... INTO creates the # table from the query result. It uses the same
                ' column names as the Oracle CREATE TABLE AS, so the final UNION text works on
                ' either provider.
                strSQLBuilder.Append("Select m.actype,m.currencycode, t.AlphaCode , " _
                    & "count(*) as TotOpAcs , sum(OpeningBalance) as OpeningBal ," _
                    & "sum(ClearBalance) as ClosingBal  into " & stD1 & " " _
                    & "from Accounts M,AccountMaster AM, AccountType T " _
                    & "Where M.AcType = T.Code And UPPER(M.CurrencyCode)=UPPER(T.CurrencyCode) " & "And IsNull(Status,0) <> 9 And M.BaseType > 1 " _
                    & "And M.Acno=AM.Acno")
                If (pFromBrCode > 0 And pToBrCode > 0) Then
                    strSQLBuilder.Append(" And M.BranchCode Between " & pFromBrCode & " And " & pToBrCode & " And m.BranchCode=AM.BranchCode")
                End If
                strSQLBuilder.Append(" group by T.glaccountnumber, m.actype,m.currencycode, t.AlphaCode order by T.GlAccountNumber")
                ' False leaves the connection open so the # table just created is still there for
                ' the later statements. On Oracle, True is passed because the tables persist
                ' across connections.
                RowsAffected = ExecuteQuery(strSQLBuilder.ToString, False, 180)
            End If

            RowsAffected = 0
            ' Emptying the builder here keeps the first statement's text out of the limit query
            ' that follows.
            strSQLBuilder.Length = 0

            ' A limit counts only while RenewalDate is strictly after the working date; a limit
            ' renewing on the working date itself is left out. stDepWithDate adds the grace-period
            ' test when drawing-power checking is on.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Per account type, sums Amount as Limit and DrawingPower as DP over LimitAccount
                ' rows joined to Accounts on Acno. For example, two live limits of 50000 and 30000
                ' with drawing power 40000 and 25000 under one type give Limit 80000 and DP 65000.
                strSQLBuilder.Append("Create Table " & stD2 & " AS Select A.Actype as actype , " _
                    & "sum(Amount) as Limit , sum(DrawingPower) As DP  from LimitAccount L,Accounts A " _
                    & " where " & " RenewalDate >'" & GetDateStringForSQL(pWorkingDate, False) & "' and " _
                    & " A.Acno=L.Acno " & stDepWithDate)

                If (pFromBrCode > 0 And pToBrCode > 0) Then
                    ' Besides limiting the range, this ties each limit row to the account's own
                    ' branch, so a limit recorded under another branch code is not summed.
                    strSQLBuilder.Append(" And A.BranchCode Between " & pFromBrCode & " And " & pToBrCode & " And A.BranchCode=L.BranchCode")
                End If
                ' Limits are grouped by Actype alone. The final query joins them to T1 on Actype
                ' only, so each currency row of one account type shows the same Limit and DP.
                strSQLBuilder.Append(" group by Actype order by actype")
                RowsAffected = ExecuteQuery(strSQLBuilder.ToString, True, 180)
            Else
                ' This form also joins AccountType as T. That gives the t.limitgraceperiod test in
                ' stDepWithDate a table to refer to when drawing-power checking is on.
                strSQLBuilder.Append("Select A.Actype as actype , " _
                    & "sum(Amount) as Limit , sum(DrawingPower) As DP into " & stD2 _
                    & " from LimitAccount L,Accounts A, AccountType T " _
                  & " where " & " RenewalDate >'" & GetDateStringForSQL(pWorkingDate, False) & "' and " _
                  & " A.Acno=L.Acno and A.AcType = T.Code " & stDepWithDate)


                If (pFromBrCode > 0 And pToBrCode > 0) Then
                    strSQLBuilder.Append(" And A.BranchCode Between " & pFromBrCode & " And " & pToBrCode & " And A.BranchCode=L.BranchCode")
                End If

                strSQLBuilder.Append(" group by Actype order by actype")

                ' False keeps open the connection that owns the first # table. This table is then
                ' created on the same connection, so the final read can see both.
                RowsAffected = ExecuteQuery(strSQLBuilder.ToString, False, 180)
            End If

            strSQLBuilder.Length = 0

            ' Deposit balance is deposit minus part withdrawal plus interest minus interest paid
            ' minus cumulative tax, NULLs as 0. For example, 10000 - 2000 + 600 - 100 - 50 = 8450.
            ' Limit and DP are fixed at 0 so this table has the same columns as the first half of
            ' the UNION ALL below.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Deposit figures come from DepositMaster for accounts of base type 6, grouped by
                ' scheme, alpha code and currency. The Scheme column is what the final query joins
                ' to AccountType. Deposits with status 9 are left out, and a NULL status is kept.
                strSQLBuilder.Append("Create Table " & stD4 & " AS Select m.Scheme, t.AlphaCode,a.currencycode , " _
                    & "count(*) as TotOpAcs , sum(OpeningBalance) as OpeningBal , " _
                    & "sum(NVL(depositamount,0) - NVL(partwithdrawal,0) + NVL(interestamount,0) - " _
                    & "NVL(interestpaid,0) - NVL(cummulativetax,0)) as ClosingBal, " _
                    & "0 as Limit, 0 as DP  " _
                    & "from Accounts A,DepositMaster M,AccountType T " _
                    & "Where m.Scheme = t.Code And NVL(m.Status,0) <> 9 " _
                    & "And A.Acno=M.Acno And A.Basetype=6 And A.Actype=T.Code " _
                    & "And UPPER(A.CurrencyCode)=UPPER(T.CurrencyCode) ")

                ' Besides the range, this requires each deposit row and its account to share a
                ' branch code.
                If (pFromBrCode > 0 And pToBrCode > 0) Then
                    strSQLBuilder.Append(" And A.BranchCode Between " & pFromBrCode & " And " & pToBrCode & " And A.BranchCode=M.BranchCode")
                End If

                ' order by 1 sorts on the first select column, Scheme. The final read applies its
                ' own ordering, so this order does not reach the caller.
                strSQLBuilder.Append(" group by m.Scheme, t.AlphaCode,a.currencycode order by 1")

                RowsAffected = 0
                RowsAffected = ExecuteQuery(strSQLBuilder.ToString, True, 180)
            Else
                ' SQL Server first sums DepositMaster per Acno, so an account with several deposit
                ' rows counts once in TotOpAcs. The Oracle query joins deposit rows directly and
                ' counts each one. Here A.Actype is returned under the name Scheme.
                strSQLBuilder.Append("Select A.Actype as Scheme, t.AlphaCode,a.currencycode , " _
                    & "count(*) as TotOpAcs , sum(OpeningBalance) as OpeningBal , " _
                    & "sum(isnull(depositamount,0) - isnull(partwithdrawal,0) + isnull(interestamount,0) - " _
                    & "isnull(interestpaid,0) - isnull(cummulativetax,0)) as ClosingBal, " _
                    & "0 as Limit, 0 as DP " _
                    & "into " & stD4 _
                    & " from Accounts A,(select acno, SUM(depositamount) as depositamount, SUM(partwithdrawal) as partwithdrawal, " _
                    & "SUM(interestamount) as interestamount, SUM(interestpaid) as interestpaid,  SUM(cummulativetax) as cummulativetax " _
                    & "from DepositMaster where IsNull(Status,0) <> 9  group by Acno) M,AccountType T  " _
                    & "Where A.Acno=M.Acno And A.Basetype=6 And A.Actype=T.Code " _
                    & "And UPPER(A.CurrencyCode)=UPPER(T.CurrencyCode) ")

                ' The derived deposit table has no branch column, so only the account side is
                ' filtered by branch.
                If (pFromBrCode > 0 And pToBrCode > 0) Then
                    strSQLBuilder.Append(" And A.BranchCode Between " & pFromBrCode & " And " & pToBrCode)
                End If

                ' Grouped by A.Actype, which is the value returned under the name Scheme, so each
                ' type and currency pair gives one row.
                strSQLBuilder.Append(" group by A.Actype, t.AlphaCode,a.currencycode order by 1")
                RowsAffected = 0

                ' False keeps the connection open for the final UNION, which still needs all three
                ' # tables created on it.
                RowsAffected = ExecuteQuery(strSQLBuilder.ToString, False, 180)

            End If

            strSQLBuilder.Length = 0
            ' Both halves of the UNION ALL must return the same eleven columns in the same order.
            ' Limit and DP are NULL for types with no limit row, and deposit rows carry 0.
            ' AccountType is left-joined, so a type missing there still appears with NULL name and
            ' GL number.
            strSQLBuilder.Append("Select t.BaseType, T1.actype,t1.AlphaCode,t1.TotOpAcs,t1.OpeningBal,t1.ClosingBal, " _
                & "T2.Limit, T2.DP, t.AccountName, T.GLACCOUNTNUMBER,T.CurrencyCode from " _
                & stD1 & " T1 left outer join " & stD2 & " T2 on T1.Actype = T2.Actype " _
                & "left outer join AccountType T on T.code = T1.Actype And UPPER(T.CurrencyCode)=UPPER(T1.CurrencyCode) " _
                & "Union All " _
                & "Select t.BaseType,T1.Scheme,t1.AlphaCode,t1.TotOpAcs,t1.OpeningBal,t1.ClosingBal,t1.Limit,t1.dp,t.AccountName, " _
                & "T.GLACCOUNTNUMBER,T.CurrencyCode from " _
                & stD4 & " T1 left outer join AccountType T on T.code = T1.Scheme And UPPER(T1.CurrencyCode)=UPPER(T.CurrencyCode) order by basetype")

            ' Last statement of the run, so the connection may close. On SQL Server the # tables
            ' are no longer needed.
            rsProdList = OpenDataTable(strSQLBuilder.ToString, TableName, True)

            ' The caller's variable is pointed at this new table. Any DataTable the caller passed
            ' in is neither filled nor changed.
            rtnRsProdLst = rsProdList
            ' Result goes back only through rtnRsProdLst.
            Return Nothing
        Catch Exp As Exception
            ' If any statement fails, rtnRsProdLst keeps the caller's value, because it is
            ' assigned only after the final read succeeds. The Finally below still drops the
            ' tables or closes the connection before the error leaves.
            Throw LANVOVEXError(Exp, "ProductWiseAcList", gModuleName, True)
        Finally
            ' Runs on success and on error. Oracle work tables are real tables and must be dropped
            ' so the next run by the same user and terminal can recreate them. On SQL Server
            ' closing the connection removes the # tables.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Dropping here as well as at the start means a successful run leaves no work
                ' tables behind for this user and terminal.
                If stD1 <> "" Then DropTableExist(stD1, True)
                If stD2 <> "" Then DropTableExist(stD2, True)
                If stD4 <> "" Then DropTableExist(stD4, True)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                cnClose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns True when at least one account type is posted to the GL number built from pAcno.
    ''' pRtnAcAlphaCodes receives those types' alpha codes followed by the count of live accounts or
    ''' deposits in brackets.
    ''' </summary>
    Public Function AcIsSubsidiary(ByVal pAcno As Integer, ByRef pRtnAcAlphaCodes As String) As Boolean
        ' Holds the built GL number. It is appended to each query below as digits with no quotes
        ' around it.
        Dim dblGLAc As Double
        ' rstGlAcno is reused for all three reads. stSql carries either the type lookup or the
        ' count query into the second read.
        Dim rstGlAcno As New DataTable, stRowSts As String, stSql As String, drow As DataRow
        Try
            ' Option Strict Off lets the concatenated text convert to Double. For example, pAcno
            ' 42 gives "9999001" & "000042", then 9999001000042. A pAcno over six digits is not
            ' cut, so 1234567 gives 99990011234567.
            dblGLAc = "9999001" & pAcno.ToString("000000")
            ' Lookup of every account type posted to that GL number. Its first row decides which
            ' table is counted.
            stSql = "select basetype,code from accounttype where glaccountnumber = " & dblGLAc
            ' Cleared before any query so the caller gets "" when no type is found or a query
            ' fails.
            pRtnAcAlphaCodes = ""

            ' True closes the connection after each read; nothing in this method needs a
            ' connection to stay open between reads.
            rstGlAcno = OpenDataTable(stSql, TableName, True)
            '--chk base type 
            With rstGlAcno
                ' With no account type for this GL number stSql is left as the lookup, so it is
                ' rerun below, again returns no rows, and the count part becomes "()".
                If .Rows.Count > 0 Then
                    ' Base type is taken from the first matching type only. All types on this GL
                    ' number are then counted in the table that base type selects.
                    If .Rows(0)("BaseType") = EnumClass.BaseTypeEnum.Deposit Then
                        ' count(acno) counts DepositMaster rows whose acno is not NULL, so an
                        ' account with several deposit rows is counted once per row. The subquery
                        ' takes every scheme on this GL number, including schemes of another base
                        ' type.
                        stSql = "Select count(acno) as sumacno from DepositMaster " _
                            & "Where scheme in (select code from accounttype where glaccountnumber = " & dblGLAc & " ) " _
                            & "and " & GetIsNullForSQL() & "(status,0) <> 9"
                    Else
                        ' Counts Accounts rows of every type on this GL number. A NULL status
                        ' reads as 0, which is not 9, so it counts as live.
                        stSql = "Select count(acno) as sumacno from Accounts " _
                               & "Where actype in (select code from accounttype where glaccountnumber = " & dblGLAc & " ) " _
                               & "and " & GetIsNullForSQL() & "(status,0) <> 9"
                    End If
                End If
            End With
            ' Runs the count query, or runs the lookup again when no type matched.
            rstGlAcno = OpenDataTable(stSql, TableName, True)
            With rstGlAcno
                ' A count with no GROUP BY returns one row even when nothing matches, which gives
                ' "(0)". The Else is reached only when the rerun lookup has no rows.
                If .Rows.Count > 0 Then
                    ' For example, a count of 12 gives "(12)".
                    stRowSts = "(" & .Rows(0)("sumacno") & ")"
                Else
                    stRowSts = "()"
                End If
            End With

            ' The third read lists code and alpha code for every type on the GL number, again with
            ' no status test, so a type with no live accounts still appears in the text.
            rstGlAcno = OpenDataTable("Select Code,AlphaCode from AccountType Where GLAccountNumber = " & dblGLAc, "", True)
            With rstGlAcno
                If .Rows.Count > 0 Then
                    ' The result is set by assigning to the function name. This branch is the only
                    ' place that sets True; an empty lookup leaves the result False.
                    AcIsSubsidiary = True
                    For Each drow In .Rows
                        pRtnAcAlphaCodes = pRtnAcAlphaCodes + Trim(drow("AlphaCode")) & ", "
                    Next
                    ' Trim drops the trailing space and Left drops the final comma. For example,
                    ' codes "SB" and "CA" with count 12 give "SB, CA, ", then "SB, CA,", then "SB,
                    ' CA (12)".
                    pRtnAcAlphaCodes = Left(Trim(pRtnAcAlphaCodes), Len(Trim(pRtnAcAlphaCodes)) - 1) & " " & stRowSts
                Else
                    ' pRtnAcAlphaCodes stays "" from the reset made before the first query.
                    AcIsSubsidiary = False
                End If
            End With
            rstGlAcno = Nothing


        Catch Exp As Exception
            ' On failure the caller's string may already have been reset to "" before the error is
            ' thrown.
            Throw LANVOVEXError(Exp, "AcIsSubsidiary", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Loan accounts (base type 5, Status not 9) in one currency, grouped by account type, with due
    ''' and recovered amounts summed with NULLs as 0. The currency is compared in upper case with
    ''' quotes doubled. Branch 9999 or 0 reads every branch.
    ''' </summary>
    Public Function GetDCBLoanView(ByVal pBranchCode As Int32, ByVal Currency As String) As DataTable
        Dim rstDCBView As DataTable, stSQL As System.Text.StringBuilder
        Try
            stSQL = New System.Text.StringBuilder
            ' RBal is the absolute value of the summed AccountMaster clear balances, so balances
            ' of -50000 and -20000 give 70000. Principle is summed with no NULL default, so rows
            ' with NULL principle add nothing, while each due and recovered column replaces NULL
            ' with 0 first. AccountType is joined on an exact currency match, but the currency
            ' filter compares in upper case.
            stSQL.Append("select m.actype, t.AlphaCode, t.AccountName, count(*) as Acs ," _
                & " abs(sum(a.clearbalance)) as RBal,  sum(l.Principle) as Principle," _
                & " sum(" & GetIsNullForSQL() & "(l.DuePrinciple,0)) as DuePrinciple, sum(" & GetIsNullForSQL() & "(l.DueInterest,0)) as DueInterest," _
                & " sum(" & GetIsNullForSQL() & "(l.DueCharges,0)) as DueCharges, sum(" & GetIsNullForSQL() & "(l.DuePenal,0)) as DuePenal," _
                & " sum(" & GetIsNullForSQL() & "(l.RecPrinciple,0)) as RecPrinciple, sum(" & GetIsNullForSQL() & "(l.RecInterest,0)) as RecInterest, " _
                & " sum(" & GetIsNullForSQL() & "(l.RecCharges,0)) as RecCharges, sum(" & GetIsNullForSQL() & "(l.RecPenal,0)) as RecPenal" _
                & " from Accounts M Left outer join LoanDetails L" _
                & " on M.acno = l.acno left outer join AccountType T" _
                & " on M.AcType = T.code And T.CurrencyCode=M.CurrencyCode" _
                & " left outer join accountmaster a " _
                & " on m.acno=a.acno" _
                & " and l.acno=a.acno" _
                & " Where m.basetype = 5 And " & GetIsNullForSQL() & "(m.Status,0) <> 9  and UPPER(m.currencycode) = '" & Currency.ToUpper.ToUpper.Replace("'", "''") & "'")

            ' Negative codes, like 0 and 9999, fail this test as well and read every branch.
            If (pBranchCode > 0 And pBranchCode <> 9999) Then
                ' These equalities sit in WHERE, so with a branch given, accounts with no
                ' LoanDetails or AccountMaster row are dropped, although the left joins keep them
                ' when no branch is given.
                stSQL.Append(" And M.BranchCode=" & pBranchCode & " And M.BranchCode=A.BranchCode And M.BranchCode=L.BranchCode")
            End If
            ' An account whose type has no AccountType row in its currency still appears, grouped
            ' under a NULL alpha code and name.
            stSQL.Append(" group by m.actype,t.alphacode, t.AccountName order by m.actype")
            ' True closes the connection once the result has been read.
            rstDCBView = OpenDataTable(stSQL.ToString, TableName, True)

            Return rstDCBView
        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetDCBLoanView", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Fills a per-terminal work table with one row per account type under each GL account, stamps
    ''' each GL account's name and ledger balance, and binds it to the balance tally report. blndata
    ''' is False and Nothing is returned when no rows result. The work table is dropped in Finally
    ''' in every case.
    ''' </summary>
    Public Function GetMasterVsBalanceTallyReportRs(ByRef blndata As Boolean, ByVal pBranchCode As Int32, ByVal pUserID As Int32, _
     ByVal pTerminalId As Int32, ByVal pWorkingDate As Date, _
     ByVal pblBankName As String, _
       ByVal pblBranchName As String, _
       ByVal pblCityName As String, _
         Optional ByVal showsecondDate As Boolean = False, _
        Optional ByVal pISForDiffAmtOnly As Byte = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' Starts empty so the Finally drop is skipped if the name was never built.
        Dim stTableName As String = ""
        '==============================
        Dim rsGLAcs As New DataTable
        Dim rsAcType As New DataTable
        Dim rsSubRptOD As New DataTable
        ' In-memory copy of the work table. Rows are added to it per account type and written back
        ' with UpdateDataTable once per GL account.
        Dim rsBalTally As New DataTable
        Dim rsRemit As New DataTable
        ' clsCallReport loads the Crystal report through GetReport and exposes it as m_Report. The
        ' object is created before the Try, whether or not any data results.
        Dim objReport As New clsCallReport
        Dim rsPayOrder As New DataTable
        ' Not created here. The Finally block tests it for Nothing before releasing it, which
        ' covers a failure before the final read.
        Dim rsSubReport As DataTable
        '==============================
        Dim stSQL As String, stSQL1 As String, stRemit As String, stPayOrder As String, stODDtm As String
        ' Collects each type's first figure inside the loop. It is then set to the GL account's
        ' ledger balance before the UPDATE that stores GLAcTotal.
        Dim GlTot As Decimal
        ' True when a deposit type's interest payable account differs from its own GL, which gives
        ' the row separate payable figures. Every non-deposit type sets it False.
        Dim NoTotInt As Boolean

        Try

            ' Branch fragments are reassigned for each type and embedded under different table
            ' aliases, so one variable holds different text from one type to the next.
            Dim stBrWhere As String, stBrWhere_IntPay As String
            Dim stBrWhere_IntPayT2 As String, stBrWhere_IntPayT4 As String
            Dim stBrWhere_Dt As String

            ' Names the balance table the GL-type queries read: GLPL for all branches, or
            ' BranchGLPL when a single branch is given.
            Dim stGLAcs As String
            ' Holds the comma-separated list of pay-order accounts used in every IN clause of the
            ' pay-order query.
            Dim stGLPLAc_Yearly As String
            Dim drBalTally As DataRow
            ' Written into every row of the final read as the Type column.
            Dim issueW As Integer

            stSQL1 = ""

            ' Gl ac    Gl Total Sub ac          Sub ac name            Col1   Col2  Col3  Col4
            ' Oprative Ac  Test        Prin Out ------------
            ' Loan Ac  test      Interest O/S ------- ----- Prn O/S Lmt name ---- Drawing power
            ' Deposit Ac  test    Prn Out ---- -----
            stTableName = "BalanceTally" & Trim(Str(pTerminalId))
            ' Column names must match the row assignments below and the report fields. On Oracle
            ' the Print flags default to 0. On SQL Server only PrintIntPayable is always set
            ' below, so the other Print flags stay NULL unless the receivable block runs.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                stSQL = "CREATE TABLE " & stTableName & " " _
                        & "(GLAcNo Numeric(15,0) NULL ," _
                        & "GLAcName varchar2 (100) NULL , " _
                        & "GLAcTotal Numeric(19,4) NULL , " _
                        & "SubAcNo Numeric(15,0) NULL ," _
                        & "SubAcName varchar2 (100) NULL , " _
                        & "Col1 Numeric(19,4) NULL, " _
                        & "Col2 Numeric(19,4) Null, " _
                        & "Col3 Numeric(19,4) Null, " _
                        & "Col4 Numeric(19,4) Null, " _
                        & "Col5 Numeric(19,4) Null, " _
                        & "IntPayableGLNo Numeric(15,0) Null, " _
                        & "TotIntPayable Numeric(19,4) Null,IntPayableGLBalance Numeric(19,4) Null,PrintIntPayable Numeric(1) Default 0, " _
                        & "ODGLNo Numeric(15,0) Null, " _
                        & "TotalOD Numeric(19,4) Null,ODGLBalance Numeric(19,4) Null,BaseType Numeric(7,2) Null, " _
                        & "CurrencyCode varchar2 (5) NULL,ODINTGLBalance Numeric(19,4) Null," _
                        & "ODIntGLNo Numeric(15,0) Null,Col6 Numeric(19,4) NULL, Col7 Numeric(15,0) Null,Col8 Numeric (15,0) Null, " _
                        & "PenalIntReceivableGLAcno Numeric(15,0) Null, TotPenalIntReceivable Numeric(19,4) Null,PenalIntReceivableGLBalance Numeric(19,4) Null,PrintPenalIntReceivable Numeric(1) Default 0, " _
                        & "ChargesReceivableGLAcno Numeric(15,0) Null, TotChargesReceivable Numeric(19,4) Null,ChargesReceivableGLBalance Numeric(19,4) Null,PrintChargesReceivable Numeric(1) Default 0, " _
                        & "NPAReceivableGLAcno Numeric(15,0) Null, TotNPAReceivable Numeric(19,4) Null,NPAReceivableGLBalance Numeric(19,4) Null,PrintNPAReceivable Numeric(1) Default 0, " _
                        & "InsuranceChgReceivableGLAcno Numeric(15,0) Null, TotInsuranceChgReceivable Numeric(19,4) Null,InsChgReceivableGLBal Numeric(19,4) Null,PrintInsuranceChgReceivable Numeric(1) Default 0) "
            Else
                ' With no # prefix, on SQL Server this is an ordinary table visible to every
                ' connection. Each statement below can therefore close its connection without
                ' losing the table.
                stSQL = "CREATE TABLE [" & stTableName & "] (" _
                        & "[GLAcNo] [Numeric](15,0) NULL ," _
                        & "[GLAcName] [varchar] (100) NULL , " _
                        & "[GLAcTotal] [money] NULL , " _
                        & "[SubAcNo] [Numeric](15,0) NULL ," _
                        & "[SubAcName] [varchar] (100) NULL , " _
                        & "[Col1] [money] NULL, [Col2] [money] Null, [Col3] [money] Null, [Col4] [money] Null, [Col5] [money] Null, " _
                        & "[IntPayableGLNo][Numeric](15,0) Null, [TotIntPayable][money] Null,[IntPayableGLBalance][money] Null,[PrintIntPayable] [Numeric](15,0) ,  " _
                        & "[ODGLNo][Numeric](15,0) Null, [TotalOD][money] Null,[ODGLBalance][money] Null,[BaseType][SmallInt] Null," _
                        & "[CurrencyCode] [varchar] (5) NULL,[ODINTGLBalance][money] Null,[ODIntGLNo][Numeric](15,0) Null," _
                        & "[Col6] [money] NULL ,[Col7][Numeric](15,0) Null,[Col8][Numeric](15,0) Null, " _
                        & "PenalIntReceivableGLAcno Numeric(15,0) Null, TotPenalIntReceivable Numeric(19,4) Null,PenalIntReceivableGLBalance Numeric(19,4) Null, PrintPenalIntReceivable Numeric(3) Null, " _
                        & "ChargesReceivableGLAcno Numeric(15,0) Null, TotChargesReceivable Numeric(19,4) Null,ChargesReceivableGLBalance Numeric(19,4) Null, PrintChargesReceivable Numeric(3) Null, " _
                        & "NPAReceivableGLAcno Numeric(15,0) Null, TotNPAReceivable Numeric(19,4) Null,NPAReceivableGLBalance Numeric(19,4) Null, PrintNPAReceivable Numeric(3) Null, " _
                        & "InsuranceChgReceivableGLAcno Numeric(15,0) Null, TotInsuranceChgReceivable Numeric(19,4) Null,InsChgReceivableGLBal Numeric(19,4) Null, PrintInsuranceChgReceivable Numeric(3) Null) "
            End If
            ' The name is fixed per terminal, so any table left by an earlier run is dropped
            ' before CREATE.
            DropTableExist(stTableName, True)
            ' True closes the connection after the CREATE; the table persists on both providers.
            ExecuteQuery(stSQL, True, 180)

            ' Reads the empty table only to get a DataTable with its schema. The name is set so
            ' the rows added later can be handed to UpdateDataTable for this table.
            rsBalTally = OpenDataTable("Select * from " & stTableName, "", True)
            rsBalTally.TableName = stTableName

            ' GL accounts that exist as accounts and have at least one account type of base type 1
            ' to 10 (or code 2) posted to them. Each gives one group of rows in the report.
            stSQL = "select distinct GLaccountnumber from AccountType A,Accounts B " _
            & "where GLaccountnumber > 0 and (A.basetype between 1 and 10 or A.code = 2) And A.GLAccountNumber=B.Acno"

            ' Sorted by GL number, so the work rows are written GL by GL in that order.
            stSQL = stSQL + " order by GLaccountnumber"
            rsGLAcs = OpenDataTable(stSQL, TableName, True)
            ' Pay-order accounts come from remit parameters of type 5. With none, no pay-order
            ' query runs and the subreport gets an empty table.
            stRemit = "select AccountCode as Glaccountnumber from remitparameters  where  type = 5  order by GLaccountnumber"

            ' Read with TableName. This list drives only the pay-order figures, not the GL loop
            ' below.
            rsRemit = OpenDataTable(stRemit, TableName, True)
            If rsRemit.Rows.Count > 0 Then
                For Each drRemit As DataRow In rsRemit.Rows
                    ' Builds the IN list. For example, 301 and 302 give "301 ,302".
                    If stGLPLAc_Yearly = "" Then
                        ' stGLPLAc_Yearly has no initial value. VB treats a Nothing string as
                        ' equal to "", so the first account starts the list without a leading
                        ' comma.
                        stGLPLAc_Yearly = drRemit("Glaccountnumber")
                    Else
                        stGLPLAc_Yearly = stGLPLAc_Yearly & " ," & drRemit("Glaccountnumber")
                    End If
                Next
                ' Here stBrWhere is a prefix ending in "and", put straight after WHERE. The loop
                ' below reassigns it in other shapes.
                If (pBranchCode <> 9999 And pBranchCode > 0) Then
                    ' When all branches are read, stBrWhere is still Nothing, which concatenates
                    ' as nothing, so each WHERE starts directly with the status test.
                    stBrWhere = "  BranchCode = " & pBranchCode & " and "
                End If
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Opening and CrBalance are status-0 pay orders before the working date. issue
                    ' and Balance are those dated on it, Paid and PaidBalance are status 2 on it,
                    ' and TotalNo and TotalBalance run up to and including it. Each scalar
                    ' subquery is wrapped in max() so every select item is an aggregate.
                    stPayOrder = " select count(*) as Opening,sum(Amount)as CrBalance , " _
                        & " max((select count(*) from PayOrderTransactions where  " _
                        & stBrWhere & " NVL(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ") and TrnDate = '" & GetDateStringForSQL(pWorkingDate, False) & "')) issue, " _
                        & " max((select sum(Amount) from PayOrderTransactions where " & stBrWhere & " NVL(Status,0) = 0   and acno in(" & stGLPLAc_Yearly & ") and TrnDate = '" _
                        & GetDateStringForSQL(pWorkingDate, False) & "')) Balance, " _
                        & " max((select count(*) from PayOrderTransactions where " & stBrWhere & " NVL(Status,0) = 2  and acno in(" & stGLPLAc_Yearly _
                        & ") and TrnDate = '" & GetDateStringForSQL(pWorkingDate, False) & "')) Paid," _
                        & " max((select NVL(sum(Amount),0) from PayOrderTransactions where " & stBrWhere & " NVL(Status,0) =  2  and acno in(" & stGLPLAc_Yearly _
                        & ") and TrnDate = '" & GetDateStringForSQL(pWorkingDate, False) & "')) PaidBalance," _
                        & " max((select count(*) from PayOrderTransactions where " & stBrWhere & " NVL(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ")" _
                        & " and TrnDate <= '" & GetDateStringForSQL(pWorkingDate, False) & "')) TotalNo," _
                        & " max((select sum(Amount) from PayOrderTransactions where " & stBrWhere & " NVL(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ")" _
                        & " and TrnDate <= '" & GetDateStringForSQL(pWorkingDate, False) & "')) TotalBalance," _
                        & " max((select * from (select Acno from PayOrderTransactions where " & stBrWhere & " NVL(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ")" _
                        & " and TrnDate <= '" & GetDateStringForSQL(pWorkingDate, False) _
                        & "') where rownum<2)) Acno" _
                        & " from PayOrderTransactions where " & stBrWhere & " NVL(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ")" _
                        & " and TrnDate < '" & GetDateStringForSQL(pWorkingDate, False) & "'"
                Else
                    ' SQL Server allows the scalar subqueries beside count and sum without max(),
                    ' using alias = syntax.
                    stPayOrder = " select count(*) as Opening,sum(Amount)as CrBalance , " _
                    & " issue = (select count(*) from PayOrderTransactions where  " _
                    & stBrWhere & " isnull(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ") and TrnDate = '" & GetDateStringForSQL(pWorkingDate, False) & "'), " _
                    & " Balance = (select sum(Amount) from PayOrderTransactions where " & stBrWhere & " isnull(Status,0) = 0   and acno in(" & stGLPLAc_Yearly & ")" _
                    & " and TrnDate = '" & GetDateStringForSQL(pWorkingDate, False) & "'), " _
                    & " Paid = (select count(*) from PayOrderTransactions where " & stBrWhere & " isnull(Status,0) = 2  and acno in(" & stGLPLAc_Yearly & ")" _
                    & " and TrnDate = '" & GetDateStringForSQL(pWorkingDate, False) & "' )," _
                    & " PaidBalance = (select isnull(sum(Amount),0) from PayOrderTransactions where " & stBrWhere & " isnull(Status,0) =  2  and acno in(" & stGLPLAc_Yearly & ")" _
                    & " and TrnDate = '" & GetDateStringForSQL(pWorkingDate, False) & "')," _
                    & " TotalNo = (select count(*) from PayOrderTransactions where " & stBrWhere & " isnull(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ")" _
                    & " and TrnDate <= '" & GetDateStringForSQL(pWorkingDate, False) & "')," _
                    & " TotalBalance = (select sum(Amount) from PayOrderTransactions where " & stBrWhere & " isnull(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ")" _
                    & " and TrnDate <= '" & GetDateStringForSQL(pWorkingDate, False) & "')," _
                    & " Acno = (select top 1 Acno from PayOrderTransactions where " & stBrWhere & " isnull(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ")" _
                    & " and TrnDate <= '" & GetDateStringForSQL(pWorkingDate, False) _
                    & "') from PayOrderTransactions where " & stBrWhere & " isnull(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ")" _
                    & " and TrnDate < '" & GetDateStringForSQL(pWorkingDate, False) & "'"
                End If
                ' Passed "" as the table name. This table is bound only to the pay-order subreport
                ' of the full report.
                rsPayOrder = OpenDataTable(stPayOrder, "", True)
            End If


            If rsGLAcs.Rows.Count < 0 Then
                Return Nothing
            Else

                ' One pass per GL account: its types are summarised, the rows are written back,
                ' and then the GL name and balance are stamped, all before the next GL account
                ' starts.
                For Each drGLAcs As DataRow In rsGLAcs.Rows
                    ' Uses the same base-type filter as the GL list, so every GL account in the
                    ' loop has at least one type row. SELECT * supplies the GL, overdue, payable
                    ' and receivable account columns read further down.
                    rsAcType = OpenDataTable("Select * from AccountType where GLAccountNumber = " _
                        & drGLAcs("GLAccountNumber") & " and (basetype between 1 and 10 or code = 2)", "", True)
                    ' Reset so each GL account's running sum starts at 0.
                    GlTot = 0
                    ' select all subsidiary accounts
                    ' problem only if InterestReceivable=InterestPayable

                    For Each drAcType As DataRow In rsAcType.Rows

                        ' Deposit types are read from DepositMaster by scheme. Each subquery has
                        ' its own alias, hence one branch fragment per alias.
                        If drAcType("BaseType") = EnumClass.BaseTypeEnum.Deposit Then
                            ' -Total of all OD accounts, with / without Interest -check cond. written.
                            ' also be depicted in Subsidiary Accounts with appropriate print

                            stBrWhere = ""
                            ' The aliases map as x for current principal, v for accrued interest
                            ' on current deposits, w for interest provision, y for both overdue
                            ' sums, and dd for the three counts. Each fragment must use its own
                            ' subquery's alias or the SQL will not parse.
                            If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                stBrWhere = " And x.BranchCode = " & pBranchCode
                            End If
                            stBrWhere_IntPay = ""
                            If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                stBrWhere_IntPay = " And v.BranchCode = " & pBranchCode
                            End If
                            stBrWhere_IntPayT2 = ""
                            If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                stBrWhere_IntPayT2 = " And w.BranchCode = " & pBranchCode
                            End If
                            stBrWhere_IntPayT4 = ""
                            If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                stBrWhere_IntPayT4 = " And y.BranchCode = " & pBranchCode
                            End If
                            stBrWhere_Dt = ""
                            If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                stBrWhere_Dt = " And dd.BranchCode = " & pBranchCode
                            End If

                            ' Outer row exists only while the scheme has a live deposit, and
                            ' Rownum < 2 keeps one row. All figures come from subqueries
                            ' correlated on d.scheme, so their order fixes the ordinals read
                            ' below.
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                ' DepAmtWOD sums deposit minus part withdrawal over rows with no
                                ' OverDueDate: 50000 - 0 and 30000 - 5000 give 75000. AccumInt is
                                ' interest less paid and tax on those rows, and IntProv is their
                                ' provision. ODAmt and ODIntAmt repeat the sums for rows that have
                                ' an OverDueDate. count(*) counts deposit rows and count(distinct
                                ' acno) counts accounts, so two deposits on one account give 2 and
                                ' 1.
                                stSQL1 = "select (select NVL(sum(NVL(x.DepositAmount,0)-NVL(x.Partwithdrawal,0)),0) from DepositMaster x where x.OverDueDate is null and NVL(x.status,0)<>9 and x.scheme=d.scheme" & stBrWhere _
                                    & ") AS DepAmtWOD,(select NVL(sum(NVL(v.InterestAmount,0)-(NVL(v.InterestPaid,0)+NVL(v.CummulativeTax,0))),0) as AccumInt from depositmaster v" _
                                    & " where v.OverDueDate is null and NVL(v.status,0)<>9 and v.scheme=d.scheme " & stBrWhere_IntPay & ")," _
                                    & " (select NVL(sum(NVL(w.InterestProvision,0)),0) as IntProv from depositmaster w" _
                                    & " where w.OverDueDate is null and NVL(w.status,0)<>9 and w.scheme=d.scheme " & stBrWhere_IntPayT2 & ")," _
                                    & " (select NVL(sum(NVL(y.DepositAmount,0)-NVL(y.Partwithdrawal,0)),0) from DepositMaster y where y.OverDueDate " _
                                    & " is not null and NVL(y.status,0)<>9 and y.scheme=d.scheme " & stBrWhere_IntPayT4 & ") AS ODAmt," _
                                    & " (select count(*) as TotalAc from DepositMaster dd where NVL(dd.status,0)<>9 and dd.Scheme=d.scheme " & stBrWhere_Dt & ")," _
                                    & " (select NVL(sum(NVL(y.InterestAmount,0)-NVL(y.InterestPaid,0)-NVL(y.CummulativeTax,0)),0) from DepositMaster y where y.OverDueDate " _
                                    & " is not null and NVL(y.status,0)<>9 and y.scheme=d.scheme  " & stBrWhere_IntPayT4 & ") AS ODIntAmt " _
                                    & ", (select count(distinct acno) as TotalAc from DepositMaster dd where NVL(dd.status,0)<>9 and dd.Scheme=d.scheme " & stBrWhere_Dt & ")" _
                                    & ", (select count(distinct acno) as TotalAc from DepositMaster dd where NVL(dd.status,0)" _
                                    & " <>9 and dd.OverDueDate is not null and dd.Scheme=d.scheme " & stBrWhere_Dt & ") AS OverAcTo " _
                                    & " from DepositMaster D where NVL(d.status,0)<>9 and Scheme=" & drAcType("Code") & " And Rownum < 2"
                            ElseIf getBankNature() = EnumClass.BankNatureEnum.RenroRenNidhiLtd Then
                                ' For this bank nature, AccumInt also takes overdue rows whose
                                ' InterestPaid exceeds InterestAmount, while ODIntAmt below takes
                                ' only overdue rows with InterestAmount >= InterestPaid. Each
                                ' overdue row's interest therefore lands in exactly one of the two
                                ' columns.
                                stSQL1 = "select top 1 DepAmtWOD=(select isnull(sum(isnull(x.DepositAmount,0)-isnull(x.Partwithdrawal,0)),0) from DepositMaster x where x.OverDueDate is null and IsNull(x.status,0)<>9 and x.scheme=d.scheme" & stBrWhere _
                                    & "),(select isnull(sum(isnull(v.InterestAmount,0)-(isnull(v.InterestPaid,0)+isnull(v.CummulativeTax,0))),0) as AccumInt from depositmaster v" _
                                    & " where (v.OverDueDate is null or (v.OverDueDate is not null and isnull(v.InterestAmount,0)<(isnull(v.InterestPaid,0) ))) and IsNull(v.status,0)<>9 and v.scheme=d.scheme " & stBrWhere_IntPay & ")," _
                                    & " (select isnull(sum(isnull(w.InterestProvision,0)),0) as IntProv from depositmaster w" _
                                    & " where w.OverDueDate is null and IsNull(w.status,0)<>9 and w.scheme=d.scheme " & stBrWhere_IntPayT2 & ")," _
                                    & " ODAmt=(select isnull(sum(isnull(y.DepositAmount,0)-isnull(y.Partwithdrawal,0)),0) from DepositMaster y where y.OverDueDate " _
                                    & " is not null and IsNull(y.status,0)<>9 and y.scheme=d.scheme " & stBrWhere_IntPayT4 & ")," _
                                    & " (select count(*) as TotalAc from DepositMaster dd where IsNull(dd.status,0)<>9 and dd.Scheme=d.scheme " & stBrWhere_Dt & ")," _
                                    & " ODIntAmt=(select isnull(sum(isnull(y.InterestAmount,0)-isnull(y.InterestPaid,0)-isnull(y.CummulativeTax,0)),0) from DepositMaster y where y.OverDueDate " _
                                    & " is not null and IsNull(y.status,0)<>9 and y.scheme=d.scheme and isnull(y.InterestAmount,0) >= isnull(y.interestpaid,0)  " & stBrWhere_IntPayT4 & ") " _
                                    & ", (select count(distinct acno) as TotalAc from DepositMaster dd where IsNull(dd.status,0)<>9 and dd.Scheme=d.scheme " & stBrWhere_Dt & ")" _
                                    & ", OverAcTo = (select count(distinct acno) as TotalAc from DepositMaster dd where IsNull(dd.status,0)" _
                                    & " <>9 and dd.OverDueDate is not null and dd.Scheme=d.scheme " & stBrWhere_Dt & ") " _
                                    & " from DepositMaster D where IsNull(d.status,0)<>9 and Scheme=" & drAcType("Code")
                            Else
                                ' The SQL Server form uses top 1 in place of Rownum and names some
                                ' columns with alias = syntax. The unnamed columns are read only
                                ' by ordinal, so the column order must match the Oracle form
                                ' exactly.
                                stSQL1 = "select top 1 DepAmtWOD=(select isnull(sum(isnull(x.DepositAmount,0)-isnull(x.Partwithdrawal,0)),0) from DepositMaster x where x.OverDueDate is null and IsNull(x.status,0)<>9 and x.scheme=d.scheme" & stBrWhere _
                                    & "),(select isnull(sum(isnull(v.InterestAmount,0)-(isnull(v.InterestPaid,0)+isnull(v.CummulativeTax,0))),0) as AccumInt from depositmaster v" _
                                    & " where v.OverDueDate is null and IsNull(v.status,0)<>9 and v.scheme=d.scheme " & stBrWhere_IntPay & ")," _
                                    & " (select isnull(sum(isnull(w.InterestProvision,0)),0) as IntProv from depositmaster w" _
                                    & " where w.OverDueDate is null and IsNull(w.status,0)<>9 and w.scheme=d.scheme " & stBrWhere_IntPayT2 & ")," _
                                    & " ODAmt=(select isnull(sum(isnull(y.DepositAmount,0)-isnull(y.Partwithdrawal,0)),0) from DepositMaster y where y.OverDueDate " _
                                    & " is not null and IsNull(y.status,0)<>9 and y.scheme=d.scheme " & stBrWhere_IntPayT4 & ")," _
                                    & " (select count(*) as TotalAc from DepositMaster dd where IsNull(dd.status,0)<>9 and dd.Scheme=d.scheme " & stBrWhere_Dt & ")," _
                                    & " ODIntAmt=(select isnull(sum(isnull(y.InterestAmount,0)-isnull(y.InterestPaid,0)-isnull(y.CummulativeTax,0)),0) from DepositMaster y where y.OverDueDate " _
                                    & " is not null and IsNull(y.status,0)<>9 and y.scheme=d.scheme  " & stBrWhere_IntPayT4 & ") " _
                                    & ", (select count(distinct acno) as TotalAc from DepositMaster dd where IsNull(dd.status,0)<>9 and dd.Scheme=d.scheme " & stBrWhere_Dt & ")" _
                                    & ", OverAcTo = (select count(distinct acno) as TotalAc from DepositMaster dd where IsNull(dd.status,0)" _
                                    & " <>9 and dd.OverDueDate is not null and dd.Scheme=d.scheme " & stBrWhere_Dt & ") " _
                                    & " from DepositMaster D where IsNull(d.status,0)<>9 and Scheme=" & drAcType("Code")
                            End If
                            ' Also limits the outer row to the branch, so a scheme with no live
                            ' deposit there yields no row and no report line.
                            If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                stSQL1 = stSQL1 & " and D.BranchCode=" & pBranchCode
                            End If
                            ' True closes the connection after the read; each deposit type needs
                            ' only this one query.
                            rsSubRptOD = OpenDataTable(stSQL1, TableName, True)
                            ' -----------------------
                            ' Interest Payable details ----------should be covered if interest rec is not defined ----take alt calcution
                            ' interest receivable ac defined ...
                            If drAcType("GLAccountNumber") = IIf(IsDBNull(drAcType("InterestPayableAccount")), 0, drAcType("InterestPayableAccount")) Then
                                ' When the type's GL number equals its interest payable account
                                ' (NULL read as 0), NoTotInt is False, and for base types above 5
                                ' accrued interest and provision are folded into Col1. When the
                                ' two differ, the payable figures get their own columns further
                                ' down.
                                NoTotInt = False
                            Else
                                NoTotInt = True
                            End If
                        Else
                            ' GL types read GLPL clear plus pending balance when pBranchCode is
                            ' 9999, and BranchGLPL closing balance for one branch otherwise.
                            If drAcType("BaseType") = EnumClass.BaseTypeEnum.GeneralLedgerAccount Then
                                If pBranchCode = 9999 Then
                                    stBrWhere = ""
                                    stGLAcs = "GLPL"

                                    If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                        stBrWhere = "  and x1.BranchCode=" & pBranchCode
                                    End If

                                    stBrWhere_IntPay = ""
                                    If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                        stBrWhere_IntPay = "  and y1.BranchCode=" & pBranchCode
                                    End If

                                    stBrWhere_IntPayT2 = ""
                                    If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                        stBrWhere_IntPayT2 = "  and z.BranchCode=" & pBranchCode
                                    End If

                                    If stBrWhere <> "" Then
                                        stGLAcs = "BranchGLPL"
                                    End If

                                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                        ' CrBalance sums accounts at or above zero, DrBalance
                                        ' those below, and Diff nets both. For example, 500 and
                                        ' -200 give 500, -200 and 300. The literal 0 fills ordinal
                                        ' 3, so col4 is 0 and TotalAc lands in col5.
                                        stSQL1 = "select (select NVL(sum(NVL(x.clearbalance,0)+NVL(x.pendingclg,0)),0) from Accounts x1," _
                                            & stGLAcs & " x where x1.CurrencyCode='" & drAcType("CurrencyCode") & "' and x1.acno=x.acno and" _
                                            & " NVL(x1.Status,0)<>9 and (NVL(x.clearbalance,0)+NVL(x.pendingclg,0))>=0 and" _
                                            & " x1.actype=A.AcType " & stBrWhere & ") CrBalance, " _
                                            & " (select NVL(sum(NVL(y.clearbalance,0)+NVL(y.pendingclg,0)),0)" _
                                            & " from Accounts y1," & stGLAcs & " y where y1.CurrencyCode='" & drAcType("CurrencyCode") & "' and y.acno=y1.acno and NVL(y1.Status,0)<>9 and" _
                                            & " (NVL(y.clearbalance,0)+NVL(y.pendingclg,0))<0 and" _
                                            & " y1.actype=A.AcType " & stBrWhere_IntPay & ") DrBalance," _
                                            & " (select NVL(sum(NVL(x.clearbalance,0)+NVL(x.pendingclg,0)),0) from" _
                                            & " Accounts x1," & stGLAcs & " x where x.acno=x1.acno and" _
                                            & " NVL(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ")Diff,0," _
                                            & " (select count(*) from Accounts z1," & stGLAcs & " Z where z1.CurrencyCode='" & drAcType("CurrencyCode") & "' and z1.acno=z.acno and Z1.AcType=A.AcType" _
                                            & " and NVL(Z1.Status,0) <>9 " & stBrWhere_IntPayT2 & ") TotalAc,0 as NoofAc,0 as OverAcTo " _
                                            & " from Accounts A Where a.acType = " & drAcType("Code") & " And Rownum < 2"
                                    Else
                                        ' The SQL Server form also limits Diff to the type's
                                        ' currency, while the Oracle Diff sums every currency of
                                        ' the type. CrBalance, DrBalance and TotalAc carry the
                                        ' currency test in both forms.
                                        stSQL1 = "select  top 1 CrBalance=(select isnull(sum(isnull(x.clearbalance,0)+isnull(x.pendingclg,0)),0) from Accounts x1," _
                                            & stGLAcs & " x where x1.CurrencyCode='" & drAcType("CurrencyCode") & "' and x1.acno=x.acno and" _
                                            & " IsNull(x1.Status,0)<>9 and (isnull(x.clearbalance,0)+isnull(x.pendingclg,0))>=0 and" _
                                            & " x1.actype=A.AcType " & stBrWhere & ")," _
                                            & " DrBalance=(select isnull(sum(isnull(y.clearbalance,0)+isnull(y.pendingclg,0)),0)" _
                                            & " from Accounts y1," & stGLAcs & " y where y1.CurrencyCode='" & drAcType("CurrencyCode") & "' and y.acno=y1.acno and IsNull(y1.Status,0)<>9 and" _
                                            & " (isnull(y.clearbalance,0)+isnull(y.pendingclg,0))<0 and" _
                                            & " y1.actype=A.AcType " & stBrWhere_IntPay & ")," _
                                            & " Diff=(select isnull(sum(isnull(x.clearbalance,0)+isnull(x.pendingclg,0)),0) from" _
                                            & " Accounts x1," & stGLAcs & " x where x1.CurrencyCode='" & drAcType("CurrencyCode") & "' and x.acno=x1.acno and" _
                                            & " IsNull(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & "),0," _
                                            & " TotalAc=(select count(*) from Accounts z1," & stGLAcs & " Z where z1.CurrencyCode='" & drAcType("CurrencyCode") & "' and z1.acno=z.acno and Z1.AcType=A.AcType" _
                                            & " and IsNull(Z1.Status,0) <>9 " & stBrWhere_IntPayT2 & "),0 as NoofAc,0 as OverAcTo " _
                                            & " from Accounts A Where a.acType = " & drAcType("Code")
                                    End If
                                    ' Restricts the outer row to the type's currency. Without a
                                    ' match no row is returned and the type is skipped.
                                    stSQL1 = stSQL1 & " and UPPER(A.CurrencyCode)=UPPER('" & drAcType("CurrencyCode") & "')"
                                ElseIf pBranchCode > 0 Then
                                    ' With a branch given, stBrWhere is set below, so stGLAcs
                                    ' switches to BranchGLPL and every subquery reads that
                                    ' branch's closing balances.
                                    stBrWhere = ""
                                    stGLAcs = "GLPL"
                                    If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                        stBrWhere = "  and x.BranchCode=" & pBranchCode
                                    End If

                                    stBrWhere_IntPay = ""
                                    If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                        stBrWhere_IntPay = "  and y.BranchCode=" & pBranchCode
                                    End If

                                    stBrWhere_IntPayT2 = ""
                                    If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                        stBrWhere_IntPayT2 = "  and z.BranchCode=" & pBranchCode
                                    End If

                                    If stBrWhere <> "" Then
                                        stGLAcs = "BranchGLPL"
                                    End If

                                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                        ' One branch reads closingbalance from BranchGLPL filtered
                                        ' on that branch.
                                        stSQL1 = "select (select NVL(sum(NVL(x.closingbalance,0)),0) from Accounts x1," _
                                            & stGLAcs & " x where x1.CurrencyCode='" & drAcType("CurrencyCode") & "' and x1.acno=x.acno and" _
                                            & " NVL(x1.Status,0)<>9 and (NVL(x.closingbalance,0))>=0 and" _
                                            & " x1.actype=A.AcType " & stBrWhere & ") CrBalance," _
                                            & " (select NVL(sum(NVL(y.closingbalance,0)),0)" _
                                            & " from Accounts y1," & stGLAcs & " y where y1.CurrencyCode='" & drAcType("CurrencyCode") & "' and y.acno=y1.acno and NVL(y1.Status,0)<>9 and" _
                                            & " (NVL(y.closingbalance,0))<0 and" _
                                            & " y1.actype=A.AcType " & stBrWhere_IntPay & ") DrBalance," _
                                            & " (select NVL(sum(NVL(x.closingbalance,0)),0) from" _
                                            & " Accounts x1," & stGLAcs & " x    where x.acno=x1.acno and" _
                                            & " NVL(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ") Diff,0," _
                                            & " (select count(z1.AcNo) from Accounts z1," & stGLAcs & " Z where z1.CurrencyCode='" & drAcType("CurrencyCode") & "' and z1.acno=z.acno and Z1.AcType=A.AcType" _
                                            & " and NVL(Z1.Status,0) <>9 " & stBrWhere_IntPayT2 & ") TotalAc,0 as NoofAc,0 as OverAcTo " _
                                            & " from Accounts A Where a.acType = " & drAcType("Code") & " And Rownum < 2"
                                    Else
                                        ' top 1 and alias = syntax stand in for Rownum and
                                        ' trailing aliases. The ordinals match the Oracle form,
                                        ' which the copy by ordinal below depends on.
                                        stSQL1 = "select  top 1 CrBalance=(select isnull(sum(isnull(x.closingbalance,0)),0) from Accounts x1," _
                                            & stGLAcs & " x where x1.CurrencyCode='" & drAcType("CurrencyCode") & "' and x1.acno=x.acno and" _
                                            & " IsNull(x1.Status,0)<>9 and (isnull(x.closingbalance,0))>=0 and" _
                                            & " x1.actype=A.AcType " & stBrWhere & ")," _
                                            & " DrBalance=(select isnull(sum(isnull(y.closingbalance,0)),0)" _
                                            & " from Accounts y1," & stGLAcs & " y where y1.CurrencyCode='" & drAcType("CurrencyCode") & "' and y.acno=y1.acno and IsNull(y1.Status,0)<>9 and" _
                                            & " (isnull(y.closingbalance,0))<0 and" _
                                            & " y1.actype=A.AcType " & stBrWhere_IntPay & ")," _
                                            & " Diff=(select isnull(sum(isnull(x.closingbalance,0)),0) from" _
                                            & " Accounts x1," & stGLAcs & " x    where x1.CurrencyCode='" & drAcType("CurrencyCode") & "' and x.acno=x1.acno and" _
                                            & " IsNull(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & "),0," _
                                            & " TotalAc=(select count(*) from Accounts z1," & stGLAcs & " Z where z1.CurrencyCode='" & drAcType("CurrencyCode") & "' and z1.acno=z.acno and Z1.AcType=A.AcType" _
                                            & " and IsNull(Z1.Status,0) <>9 " & stBrWhere_IntPayT2 & "),0 as NoofAc,0 as OverAcTo " _
                                            & " from Accounts A Where a.acType = " & drAcType("Code")
                                    End If
                                End If

                            Else
                                ' Other types use clear + pending + accumulated + penal
                                ' accumulated interest from AccountMaster. For example, 1000 + 0 +
                                ' 50 + 10 = 1060. The extra named totals are read by name in the
                                ' receivable block.
                                stBrWhere = ""
                                stGLAcs = "GLPL"
                                If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                    ' With a branch, Accounts and AccountMaster rows must also
                                    ' share that branch.
                                    stBrWhere = " And x1.BranchCode=x.BranchCode and x1.BranchCode=" & pBranchCode
                                End If

                                stBrWhere_IntPay = ""
                                If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                    stBrWhere_IntPay = " And y1.BranchCode=y.BranchCode and y.BranchCode=" & pBranchCode
                                End If

                                stBrWhere_IntPayT2 = ""
                                If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                    stBrWhere_IntPayT2 = " And z1.BranchCode=z.BranchCode and z.BranchCode=" & pBranchCode
                                End If

                                If stBrWhere <> "" Then
                                    stGLAcs = "BranchGLPL"
                                End If
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    ' Ordinals 0 to 6 follow the same layout as the GL-type form,
                                    ' and the five named totals come after them. For example,
                                    ' TotIntInd7 sums InterestInd7 over the type's live accounts
                                    ' with NULL as 0, so 120 and NULL give 120.
                                    stSQL1 = "select (select NVL(sum(NVL(x.clearbalance,0)+NVL(x.pendingclg,0)+NVL(x.accumulatedint,0)+NVL(x.penalaccumulatedint,0)),0) from Accounts x1" _
                                    & ",AccountMaster x where x1.acno=x.acno and NVL(x1.Status,0)<>9 and (NVL(x.clearbalance,0)+NVL(x.pendingclg,0)+NVL(x.accumulatedint,0)+NVL(x.penalaccumulatedint,0))>=0 and x1.actype=A.AcType " _
                                            & stBrWhere & ") CrBalance," _
                                            & " (select NVL(sum(NVL(y.clearbalance,0)+NVL(y.pendingclg,0)+NVL(y.accumulatedint,0)+NVL(y.penalaccumulatedint,0)),0)" _
                                            & " from Accounts y1,AccountMaster y where y.acno=y1.acno and NVL(y1.Status,0)<>9 and" _
                                            & " (NVL(y.clearbalance,0)+NVL(y.pendingclg,0)+NVL(y.accumulatedint,0)+NVL(y.penalaccumulatedint,0))<0 and" _
                                            & " y1.actype=A.AcType " & stBrWhere_IntPay & ") DrBalance," _
                                            & " (select NVL(sum(NVL(x.clearbalance,0)+NVL(x.pendingclg,0)+NVL(x.accumulatedint,0)+NVL(x.penalaccumulatedint,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " NVL(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ") Diff, 0," _
                                            & " (select count(*) from Accounts z1,AccountMaster Z where z1.acno=z.acno and Z1.AcType=A.AcType" _
                                            & " and NVL(Z1.Status,0) <>9 " & stBrWhere_IntPayT2 & ") TotalAc,0 as NoofAc,0 as OverAcTo " _
                                             & " ,(select nvl(sum(nvl(x.InterestInd7,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " nvl(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ") TotIntInd7 " _
                                             & " ,(select nvl(sum(nvl(x.PenalInterestInd7,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " nvl(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ") TotPenalInterestInd7 " _
                                             & " ,(select nvl(sum(nvl(x.NPAInterest,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " nvl(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ") TotNPAInterest " _
                                             & " ,(select nvl(sum(nvl(x.UnrecoverCharg,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " nvl(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ") TotUnrecoverCharg " _
                                             & " ,(select nvl(sum(nvl(x.InsuranceChg,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " nvl(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ") TotInsuranceChg " _
                                            & " from Accounts A Where a.acType = " & drAcType("Code") & " And Rownum < 2"
                                Else
                                    ' Names the totals with alias = syntax, so the result columns
                                    ' carry the same names as the Oracle form for the lookups by
                                    ' name.
                                    stSQL1 = "select  top 1 CrBalance=(select isnull(sum(isnull(x.clearbalance,0)+isnull(x.pendingclg,0)+isnull(x.accumulatedint,0)+isnull(x.penalaccumulatedint,0)),0) from Accounts x1" _
                                    & ",AccountMaster x where x1.acno=x.acno and IsNull(x1.Status,0)<>9 and (isnull(x.clearbalance,0)+isnull(x.pendingclg,0)+isnull(x.accumulatedint,0)+isnull(x.penalaccumulatedint,0))>=0 and x1.actype=A.AcType " _
                                            & stBrWhere & "),DrBalance=(select isnull(sum(isnull(y.clearbalance,0)+isnull(y.pendingclg,0)+isnull(y.accumulatedint,0)+isnull(y.penalaccumulatedint,0)),0)" _
                                            & " from Accounts y1,AccountMaster y where y.acno=y1.acno and IsNull(y1.Status,0)<>9 and" _
                                            & " (isnull(y.clearbalance,0)+isnull(y.pendingclg,0)+isnull(y.accumulatedint,0)+isnull(y.penalaccumulatedint,0))<0 and" _
                                            & " y1.actype=A.AcType " & stBrWhere_IntPay & ")," _
                                            & " Diff=(select isnull(sum(isnull(x.clearbalance,0)+isnull(x.pendingclg,0)+isnull(x.accumulatedint,0)+isnull(x.penalaccumulatedint,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " IsNull(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & "),0,TotalAc=(select count(*)" _
                                            & " from Accounts z1,AccountMaster Z where z1.acno=z.acno and Z1.AcType=A.AcType" _
                                            & " and IsNull(Z1.Status,0) <>9 " & stBrWhere_IntPayT2 & "),0 as NoofAc,0 as OverAcTo " _
                                            & " ,TotIntInd7=(select isnull(sum(isnull(x.InterestInd7,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " IsNull(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ")" _
                                            & " ,TotPenalInterestInd7=(select isnull(sum(isnull(x.PenalInterestInd7,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " IsNull(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ")" _
                                            & " ,TotNPAInterest=(select isnull(sum(isnull(x.NPAInterest,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " IsNull(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ")" _
                                            & " ,TotUnrecoverCharg=(select isnull(sum(isnull(x.UnrecoverCharg,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " IsNull(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ")" _
                                            & " ,TotInsuranceChg=(select isnull(sum(isnull(x.InsuranceChg,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " IsNull(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ")" _
                                            & " from Accounts A Where a.acType = " & drAcType("Code")
                                End If
                            End If

                            ' A single read serves both non-deposit forms; True closes the
                            ' connection after it.
                            rsSubRptOD = OpenDataTable(stSQL1, TableName, True)
                            ' Non-deposit types never get a separate interest-payable line.
                            NoTotInt = False
                        End If

                        ' Types whose query returns no row, because there are no live accounts or
                        ' no currency match, get no line.
                        If rsSubRptOD.Rows.Count > 0 Then
                            With rsBalTally
                                drBalTally = rsBalTally.NewRow
                                ' Currency comes from the type row, not from the accounts that
                                ' were summed.
                                drBalTally("CurrencyCode") = drAcType("CurrencyCode")
                                ' GlAcNo is the key that the UPDATE after the type loop matches
                                ' when it stamps the GL name and total.
                                drBalTally("GlAcNo") = drGLAcs("GLAccountNumber")
                                ' rsAcType was selected by this GL number, so SubAcNo starts equal
                                ' to GlAcNo. It is cleared to 0 below for rows whose figures are
                                ' merged into Col1.
                                drBalTally("SubAcNo") = drAcType("GLAccountNumber")
                                drBalTally("SubAcName") = drAcType("AccountName")
                                ' Values are copied by ordinal, so the select-list order of each
                                ' query above is a contract. For deposits the order is 0
                                ' DepAmtWOD, 1 AccumInt, 2 IntProv, 3 ODAmt, 4 row count, 5
                                ' ODIntAmt, 6 distinct account count, 7 OverAcTo. For the other
                                ' types it is 0 CrBalance, 1 DrBalance, 2 Diff, 3 literal 0, 4
                                ' TotalAc, 5 NoofAc, with OverAcTo next.
                                drBalTally("COL1") = rsSubRptOD.Rows(0)(0)
                                drBalTally("COL2") = rsSubRptOD.Rows(0)(1)
                                drBalTally("COL3") = rsSubRptOD.Rows(0)(2)
                                drBalTally("col4") = rsSubRptOD.Rows(0)(3)
                                drBalTally("col5") = rsSubRptOD.Rows(0)(4)
                                drBalTally("col6") = rsSubRptOD.Rows(0)(5)

                                ' Ordinals 6 and 7 are copied only for BaseType 6. The GL-type
                                ' query ends at ordinal 6, so reading ordinal 7 there would fail.
                                If drAcType("BaseType") = 6 Then
                                    ' For deposits, col7 takes the distinct account count and col8
                                    ' takes OverAcTo, the number of accounts that have an overdue
                                    ' deposit.
                                    drBalTally("col7") = rsSubRptOD.Rows(0)(6)
                                    drBalTally("col8") = rsSubRptOD.Rows(0)(7)
                                End If

                                ' With NoTotInt False and BaseType above 5, principal, interest
                                ' and provision are shown as one figure in Col1, and Col2 and
                                ' SubAcNo are cleared. For example, 100000 + 4000 + 500 gives Col1
                                ' 104500. Non-deposit types always have NoTotInt False, so for
                                ' them above 5 the first three ordinals (credit, debit, net) are
                                ' summed the same way.
                                If Not NoTotInt And drAcType("BaseType") > 5 Then
                                    drBalTally("COL1") = rsSubRptOD.Rows(0)(0) + rsSubRptOD.Rows(0)(1) + rsSubRptOD.Rows(0)(2)
                                    drBalTally("COL2") = 0
                                    drBalTally("SubAcNo") = 0
                                End If

                                ' A NULL GL number is stored as 0.
                                drBalTally("ODGLNo") = IIf(IsDBNull(drAcType("OverdueGLAccount")), 0, drAcType("OverdueGLAccount"))
                                drBalTally("ODIntGLNo") = IIf(IsDBNull(drAcType("OverdueIntGLAccount")), 0, drAcType("OverdueIntGLAccount"))
                                ' Stored so the final read can order rows by base type.
                                drBalTally("BaseType") = drAcType("BaseType")
                                ' TotalOD takes ordinal 3, which is ODAmt for deposits and the
                                ' literal 0 for every other type.
                                drBalTally("TotalOD") = rsSubRptOD.Rows(0)(3)
                                ' Without an overdue-interest GL, ODGLBalance and ODINTGLBalance
                                ' stay NULL.
                                If Not IsDBNull(drAcType("OverdueIntGLAccount")) Then

                                    ' When the overdue-interest GL is 0, the same as the overdue
                                    ' GL, or the same as the interest payable GL, it has no ledger
                                    ' of its own. In that case overdue interest (col6) is folded
                                    ' into the overdue amount (col4) and col6 is zeroed. For
                                    ' example, ODAmt 20000 and ODIntAmt 1500 give col4 21500 and
                                    ' col6 0, with ODIntGLNo reset to 0 so the report shows one
                                    ' overdue line.
                                    If IIf(IsDBNull(drAcType("OverdueIntGLAccount")), 0, drAcType("OverdueIntGLAccount")) = 0 Or IIf(IsDBNull(drAcType("OverdueIntGLAccount")), 0, drAcType("OverdueIntGLAccount")) = IIf(IsDBNull(drAcType("OverdueGLAccount")), 0, drAcType("OverdueGLAccount")) Or IIf(IsDBNull(drAcType("OverdueIntGLAccount")), 0, drAcType("OverdueIntGLAccount")) = IIf(IsDBNull(drAcType("InterestPayableAccount")), 0, drAcType("InterestPayableAccount")) Then
                                        ' In this case the overdue GL balance is still looked up;
                                        ' only the interest side is zeroed and merged into it.
                                        drBalTally("ODGLBalance") = GetAccountBalance(drAcType("OverdueGLAccount"), pBranchCode, True)

                                        drBalTally("ODINTGLBalance") = "0.00"
                                        drBalTally("col4") = drBalTally("col4") + drBalTally("col6")
                                        drBalTally("col6") = 0
                                        drBalTally("ODIntGLNo") = 0
                                    Else
                                        ' When the overdue-interest GL is an account of its own,
                                        ' both balances are read separately. A NULL GL number
                                        ' becomes 0, and GetAccountBalance returns 0 for it
                                        ' without a query.
                                        drBalTally("ODGLBalance") = GetAccountBalance(IIf(IsDBNull(drAcType("OverdueGLAccount")), 0, drAcType("OverdueGLAccount")), pBranchCode, True)
                                        drBalTally("ODINTGLBalance") = GetAccountBalance(IIf(IsDBNull(drAcType("OverdueIntGLAccount")), 0, drAcType("OverdueIntGLAccount")), pBranchCode, True)
                                    End If

                                End If
                                ' Set to 0 before the NoTotInt test, so every row carries an
                                ' explicit 0 or 1.
                                drBalTally("PrintIntPayable") = 0
                                If NoTotInt Then
                                    ' Takes the raw payable account, which at this point differs
                                    ' from the type's own GL, since NoTotInt is True only in that
                                    ' case.
                                    drBalTally("IntPayableGLNo") = drAcType("InterestPayableAccount")
                                    ' TotIntPayable is accrued interest (COL2) plus provision
                                    ' (ordinal 2, NULL taken as 0). For example, 4000 + 500 gives
                                    ' 4500, which is set beside the payable GL balance with
                                    ' PrintIntPayable 1.
                                    drBalTally("TotIntPayable") = drBalTally("COL2") + IIf(IsDBNull(rsSubRptOD.Rows(0)(2)), 0, rsSubRptOD.Rows(0)(2))
                                    ' The payable GL balance follows the same branch rule as every
                                    ' other GetAccountBalance call: GLPL for 9999, BranchGLPL for
                                    ' a single branch.
                                    drBalTally("IntPayableGLBalance") = GetAccountBalance(IIf(IsDBNull(drAcType("InterestPayableAccount")), 0, drAcType("InterestPayableAccount")), pBranchCode, True)
                                    drBalTally("PrintIntPayable") = 1
                                End If
                                ' Interest Receivable AC 
                                ' we are trying to get the amount that is not provided for ..in the last cond.../int rec.;..IntInd and FDInd...
                                Try
                                    ' getBankNature is called again for each row in this method.
                                    ' Each receivable total is negated, with NULL taken as 0, so a
                                    ' TotIntInd7 of 250 gives -250 beside the receivable GL's
                                    ' balance. If the row's query lacks one of these named
                                    ' columns, the read throws, the empty Catch leaves the later
                                    ' receivable columns unset, and the row is still added.
                                    If getBankNature() = EnumClass.BankNatureEnum.RenroRenNidhiLtd Then
                                        If drAcType("BaseType") = EnumClass.BaseTypeEnum.Recurring OrElse drAcType("BaseType") = EnumClass.BaseTypeEnum.LoanAccounts Then
                                            ' IntPayableGLNo and TotIntPayable are reused for the
                                            ' interest receivable GL, replacing any payable values
                                            ' set above.
                                            drBalTally("IntPayableGLNo") = drAcType("InterestReceivableGLAcno")
                                            drBalTally("TotIntPayable") = IIf(IsDBNull(rsSubRptOD.Rows(0)("TotIntInd7")), 0, -rsSubRptOD.Rows(0)("TotIntInd7"))
                                            drBalTally("IntPayableGLBalance") = GetAccountBalance(IIf(IsDBNull(drAcType("InterestReceivableGLAcno")), 0, drAcType("InterestReceivableGLAcno")), pBranchCode, True)
                                            drBalTally("PenalIntReceivableGLAcno") = drAcType("PenalIntReceivableGLAcno")
                                            drBalTally("TotPenalIntReceivable") = IIf(IsDBNull(rsSubRptOD.Rows(0)("TotPenalInterestInd7")), 0, -rsSubRptOD.Rows(0)("TotPenalInterestInd7"))
                                            drBalTally("PenalIntReceivableGLBalance") = GetAccountBalance(IIf(IsDBNull(drAcType("PenalIntReceivableGLAcno")), 0, drAcType("PenalIntReceivableGLAcno")), pBranchCode, True)
                                            drBalTally("PrintPenalIntReceivable") = 1
                                            drBalTally("ChargesReceivableGLAcno") = drAcType("ChargesReceivableAcno")
                                            drBalTally("TotChargesReceivable") = IIf(IsDBNull(rsSubRptOD.Rows(0)("TotUnrecoverCharg")), 0, -rsSubRptOD.Rows(0)("TotUnrecoverCharg"))
                                            drBalTally("ChargesReceivableGLBalance") = GetAccountBalance(IIf(IsDBNull(drAcType("ChargesReceivableAcno")), 0, drAcType("ChargesReceivableAcno")), pBranchCode, True)
                                            drBalTally("PrintChargesReceivable") = 1
                                            drBalTally("NPAReceivableGLAcno") = drAcType("NPAReceivable")
                                            drBalTally("TotNPAReceivable") = IIf(IsDBNull(rsSubRptOD.Rows(0)("TotNPAInterest")), 0, -rsSubRptOD.Rows(0)("TotNPAInterest"))
                                            drBalTally("NPAReceivableGLBalance") = GetAccountBalance(IIf(IsDBNull(drAcType("NPAReceivable")), 0, drAcType("NPAReceivable")), pBranchCode, True)
                                            drBalTally("PrintNPAReceivable") = 1
                                            drBalTally("InsuranceChgReceivableGLAcno") = drAcType("InsuranceChgReceivableAcno")
                                            drBalTally("TotInsuranceChgReceivable") = IIf(IsDBNull(rsSubRptOD.Rows(0)("TotInsuranceChg")), 0, -rsSubRptOD.Rows(0)("TotInsuranceChg"))
                                            drBalTally("InsChgReceivableGLBal") = GetAccountBalance(IIf(IsDBNull(drAcType("InsuranceChgReceivableAcno")), 0, drAcType("InsuranceChgReceivableAcno")), pBranchCode, True)
                                            drBalTally("PrintInsuranceChgReceivable") = 1
                                        End If
                                    End If
                                Catch ex As Exception
                                End Try

                                ' Added in memory only; written out once per GL account by
                                ' UpdateDataTable below.
                                rsBalTally.Rows.Add(drBalTally)
                            End With
                            GlTot = GlTot + rsSubRptOD.Rows(0)(0)
                        End If
                        'end of checking the interestpayable/receivable
                    Next drAcType

                    ' Rows must reach the work table before the UPDATE below. That UPDATE stamps
                    ' GLAcName and GLAcTotal on every row with this GLAcNo, and it would find
                    ' nothing while they are still only in memory.
                    UpdateDataTable(rsBalTally)

                    ' GLAcTotal is the ledger balance of the GL account itself. The report
                    ' therefore sets it against subsidiary figures taken from the account masters.
                    GlTot = GetAccountBalance(drGLAcs("GLAccountNumber"), pBranchCode, True)
                    ' Quotes in the account name are doubled so the UPDATE text stays valid.
                    stODDtm = "update " & stTableName & " set GLAcName = '" & _
                    GetAccountName(drGLAcs("GLAccountNumber"), True).Replace("'", "''") & "', GLAcTotal = " & GlTot & " where GLAcNo = " & drGLAcs("GLAccountNumber")

                    ' True closes the connection after the UPDATE; the work table persists for the
                    ' next GL account.
                    ExecuteQuery(stODDtm, True, 180)

                Next drGLAcs
            End If

            ' The Type column carries the database kind into the report data: 2 on Oracle, 1 on
            ' SQL Server.
            issueW = 1
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                issueW = 2
            Else
                issueW = 1
            End If


            ' Reads back every stored row with two extra leading columns: Type, and a second copy
            ' of PrintIntPayable named OraclePrintIntPayable. Rows sort by BaseType, so all types
            ' of one base type print together whatever GL account they fall under.
            rsSubReport = OpenDataTable("Select " & issueW & "  as Type, a.PrintIntPayable as OraclePrintIntPayable,  a.* from " & stTableName & " a order by a.BaseType", "", True)
            ' An empty result still reaches Finally, which drops the work table.
            If rsSubReport.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' 1 selects the difference report; any other value selects the full report with the
            ' pay-order subreport.
            If pISForDiffAmtOnly = 1 Then
                ' Only a True result from GetReport binds data and sets blndata. On False, blndata
                ' keeps the caller's value and an unbound m_Report is returned.
                If objReport.GetReport(EnumClass.ReportId.BalanceTallyDiffAmt, EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                    blndata = True
                    ' Binds the work-table rows to the report's first table. The difference report
                    ' gets no pay-order subreport.
                    objReport.m_Report.Database.Tables(0).SetDataSource(rsSubReport)

                    ' Header errors are swallowed so the report is still returned with its data
                    ' bound.
                    Try
                        Dim mstDate, mStbrDate As String, mdateObj As Object
                        ' When skipped, mStbrDate stays Nothing, which concatenates as an empty
                        ' string.
                        If showsecondDate And objReport.mByteReportType <> EnumClass.ReportTypeEnum.NormalBS Then
                            ' Looks up the region date stored in RegionDateMst for the working
                            ' date.
                            mstDate = "select  regionDate from RegionDateMst where englishdate = '" & GetDateStringForSQL(pWorkingDate, False) & "'"
                            mdateObj = ExecuteScalar(mstDate, True)
                            ' Both a missing row and a NULL value give an empty suffix.
                            If IsNothing(mdateObj) OrElse IsDBNull(mdateObj) Then
                                mStbrDate = ""
                            Else
                                mStbrDate = " Region Date ( " & mdateObj & " ) "
                            End If
                        End If
                        ' Text objects are looked up by name in the first section of Area1. A
                        ' missing name throws, and the empty Catch then leaves that heading and
                        ' every later one as they are in the report layout.
                        With objReport.m_Report.ReportDefinition
                            Dim txtAcName As CrystalDecisions.CrystalReports.Engine.TextObject
                            ' Text19, Text20 and Text22 must exist in the first section of Area1
                            ' of the report layout.
                            txtAcName = CType(.Areas("Area1").Sections(0).ReportObjects("Text19"), CrystalDecisions.CrystalReports.Engine.TextObject)
                            ' Bank, branch and city names are joined with one space and then two.
                            txtAcName.Text = pblBankName & " " & pblBranchName & "  " & pblCityName

                            ' Only exactly 9999 gives the all-branch title. Any other code, 0
                            ' included, is printed after "Branch : ".
                            If pBranchCode = 9999 Then
                                CType(.Areas("Area1").Sections(0).ReportObjects("Text20"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Master VS GL Balance Tally with Difference report As On date " & pWorkingDate & mStbrDate
                            Else
                                CType(.Areas("Area1").Sections(0).ReportObjects("Text20"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Branch : " & pBranchCode & " Master VS GL Balance Tally with Difference report As On date " & pWorkingDate & mStbrDate
                            End If

                            ' For example, user 12 on terminal 7 gives "User : 12/7".
                            CType(.Areas("Area1").Sections(0).ReportObjects("Text22"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User : " & Trim(pUserID) & "/" & Trim(Str(pTerminalId))
                        End With


                    Catch Exp As Exception

                        ' it blocked at open crystal.
                    End Try
                End If
            Else
                ' The full report is chosen for every value of pISForDiffAmtOnly other than 1.
                If (objReport.GetReport(EnumClass.ReportId.BalanceTally, EnumClass.RptFileTypeEnum.CrystalReport, True)) Then
                    blndata = True
                    ' Same binding as in the difference report; the pay-order table is then bound
                    ' to the subreport.
                    objReport.m_Report.Database.Tables(0).SetDataSource(rsSubReport)
                    Try
                        ' Own Try, so a report without this subreport still gets its headings.
                        objReport.m_Report.Subreports("rptBalanceTally").Database.Tables(0).SetDataSource(rsPayOrder)
                    Catch Exp As Exception
                    End Try
                    Try
                        Dim mstDate, mStbrDate As String, mdateObj As Object
                        If showsecondDate And objReport.mByteReportType <> EnumClass.ReportTypeEnum.NormalBS Then
                            mstDate = "select  regionDate from RegionDateMst where englishdate = '" & GetDateStringForSQL(pWorkingDate, False) & "'"
                            mdateObj = ExecuteScalar(mstDate, True)
                            If IsNothing(mdateObj) OrElse IsDBNull(mdateObj) Then
                                mStbrDate = ""
                            Else
                                mStbrDate = " Region Date ( " & mdateObj & " ) "
                            End If
                        End If
                        With objReport.m_Report.ReportDefinition
                            Dim txtAcName As CrystalDecisions.CrystalReports.Engine.TextObject
                            txtAcName = CType(.Areas("Area1").Sections(0).ReportObjects("Text19"), CrystalDecisions.CrystalReports.Engine.TextObject)
                            txtAcName.Text = pblBankName & " " & pblBranchName & "  " & pblCityName

                            If pBranchCode = 9999 Then
                                CType(.Areas("Area1").Sections(0).ReportObjects("Text20"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Master VS GL Balance Tally report As On date " & pWorkingDate & mStbrDate
                            Else
                                CType(.Areas("Area1").Sections(0).ReportObjects("Text20"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Branch : " & pBranchCode & " Master VS GL Balance Tally report As On date " & pWorkingDate & mStbrDate
                            End If

                            CType(.Areas("Area1").Sections(0).ReportObjects("Text22"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User : " & Trim(pUserID) & "/" & Trim(Str(pTerminalId))
                        End With


                    Catch Exp As Exception

                        ' it blocked at open crystal.
                    End Try

                End If
            End If
            ' m_Report is returned whether or not GetReport succeeded. blndata is True only after
            ' data was bound.
            Return objReport.m_Report

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetMasterVsBalanceTallyReportRs", gModuleName, True)
        Finally
            ' Drops the per-terminal table even when an exception is rethrown.
            If stTableName <> "" Then DropTableExist(stTableName, True)
            ' rsSubReport is Nothing if the method failed before the final read, hence the test.
            If Not IsNothing(rsSubReport) Then
                rsSubReport.Clear()
                rsSubReport.Dispose()
                rsSubReport = Nothing
            End If
            If Not IsNothing(rsPayOrder) Then
                rsPayOrder.Clear()
                rsPayOrder.Dispose()
                rsPayOrder = Nothing
            End If
            If Not IsNothing(rsGLAcs) Then
                rsGLAcs.Clear()
                rsGLAcs.Dispose()
                rsGLAcs = Nothing
            End If
            If Not IsNothing(rsAcType) Then
                rsAcType.Clear()
                rsAcType.Dispose()
                rsAcType = Nothing
            End If
            If Not IsNothing(rsSubRptOD) Then
                rsSubRptOD.Clear()
                rsSubRptOD.Dispose()
                rsSubRptOD = Nothing
            End If
            If Not IsNothing(rsBalTally) Then
                rsBalTally.Clear()
                rsBalTally.Dispose()
                rsBalTally = Nothing
            End If
            If Not IsNothing(rsRemit) Then
                rsRemit.Clear()
                rsRemit.Dispose()
                rsRemit = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same tally as GetMasterVsBalanceTallyReportRs. On SQL Server the work table is a # temp
    ''' table and deposits are read from an indexed snapshot, all on one open connection. A caller
    ''' may pass an already loaded report with pIsDirectReport True and mReport set.
    ''' </summary>
    Public Function GetMasterVsBalanceTallyReportRsDataCenter(ByRef blndata As Boolean, ByVal pBranchCode As Int32, ByVal pUserID As Int32, _
             ByVal pTerminalId As Int32, ByVal pWorkingDate As Date, _
             ByVal pblBankName As String, _
               ByVal pblBranchName As String, _
               ByVal pblCityName As String, _
               Optional ByVal showsecondDate As Boolean = False, _
               Optional ByVal pIsDirectReport As Boolean = False, Optional ByVal mReport As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing, Optional ByVal mByteReportType As Byte = 0, _
               Optional ByVal pISForDiffAmtOnly As Byte = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        '==============================
        Dim rsGLAcs As New DataTable
        Dim rsAcType As New DataTable
        Dim rsSubRptOD As New DataTable
        ' Plays the part rsBalTally plays in the other tally method: an in-memory copy of the work
        ' table, named after it, that gathers one row per type.
        Dim OtBlRs As New DataTable
        Dim rsRemit As New DataTable
        ' dDataCenterReport supplies GetReport, m_Report and mByteReportType here. Its GetReport
        ' call takes an extra empty-string argument.
        Dim objReport As New dDataCenterReport
        Dim rsPayOrder As New DataTable
        Dim rsSubReport As DataTable
        '==============================

        Dim GlTot As Decimal
        ' Same meaning as in the other tally method: True gives a deposit type separate
        ' interest-payable figures.
        Dim NoTotInt As Boolean
        Dim drBalTally As DataRow

        ' stBrWhere_IntPayT3 is the extra fragment this method adds, so each of the five deposit
        ' aliases has a variable of its own.
        Dim stBrWhere, stBrWhere_IntPay, stBrWhere_IntPayT2, stBrWhere_IntPayT3, stBrWhere_IntPayT4, stBrWhere_Dt, stGLAcs As String
        Dim stODDtm, stGLPLAc_Yearly, stRemit As String

        ' Empty until a provider matches, so the Finally drop is skipped otherwise.
        Dim GLHeadtable As String = ""
        Dim stsql As String
        ' Read once before the loops, whereas the other tally method calls getBankNature per type
        ' and per row.
        Dim bankNat As Solroza.Banking.CBS.Enums.EnumClass.BankNatureEnum
        ' Set only on SQL Server, where they name the two snapshot tables.
        Dim tmpName1, tmpName2 As String

        Try

            ' stGLPLAc_Yearly is reset so the first remit account starts the list.
            stGLPLAc_Yearly = "" : GLHeadtable = ""
            bankNat = getBankNature

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' Name depends on terminal only. Str's leading space is trimmed, so terminal 7
                ' gives BalanceTally7.
                GLHeadtable = "BalanceTally" & Trim(Str(pTerminalId))
                ' Same columns as the other tally method's Oracle table, except BaseType is
                ' Numeric(7) here instead of Numeric(7,2).
                stsql = "CREATE TABLE " & GLHeadtable & "   (GLAcNo Numeric(15,0) NULL ,GLAcName varchar2 (100) NULL ," _
                                   & " GLAcTotal Numeric(19,4) NULL ,  SubAcNo Numeric(15,0) NULL ,SubAcName varchar2 (100) NULL ," _
                                   & " Col1 Numeric(19,4) NULL, Col2 Numeric(19,4) Null, Col3 Numeric(19,4) Null, Col4 Numeric(19,4) Null," _
                                   & " Col5 Numeric(19,4) Null, IntPayableGLNo Numeric (15,0) Null," _
                                   & " TotIntPayable Numeric(19,4) Null, IntPayableGLBalance Numeric(19,4) Null,PrintIntPayable Numeric(1) Default 0,ODGLNo Numeric(15,0) Null," _
                                   & " TotalOD Numeric(19,4) Null,ODGLBalance Numeric(19,4) Null,BaseType Numeric(7) Null,CurrencyCode varchar2 (5) NULL,ODINTGLBalance Numeric(19,4) Null," _
                                   & " ODIntGLNo Numeric(15,0) Null,Col6 Numeric(19,4) NULL ,Col7 Numeric(15,0) Null,Col8 Numeric(15,0) Null ," _
                                   & " PenalIntReceivableGLAcno Numeric(15,0) Null, TotPenalIntReceivable Numeric(19,4) Null, PenalIntReceivableGLBalance Numeric(19,4) Null, PrintPenalIntReceivable Numeric(1) Default 0," _
                                   & " ChargesReceivableGLAcno Numeric(15,0) Null, TotChargesReceivable Numeric(19,4) Null, ChargesReceivableGLBalance Numeric(19,4) Null,  PrintChargesReceivable Numeric(1) Default 0," _
                                   & " NPAReceivableGLAcno Numeric(15,0) Null, TotNPAReceivable Numeric(19,4) Null, NPAReceivableGLBalance Numeric(19,4) Null,  PrintNPAReceivable Numeric(1) Default 0," _
                                   & " InsuranceChgReceivableGLAcno Numeric(15,0) Null, TotInsuranceChgReceivable Numeric(19,4) Null, InsChgReceivableGLBal Numeric(19,4) Null,  PrintInsuranceChgReceivable Numeric(1) Default 0) "

            ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' The leading # makes this a connection-local temp table. Every statement that
                ' touches it below passes False to keep the same connection open until the Finally
                ' block.
                GLHeadtable = "#BalanceTally" & Trim(Str(pTerminalId))
                stsql = "CREATE TABLE [" & GLHeadtable & "] ([GLAcNo] [Numeric](15,0) NULL ,[GLAcName] [varchar] (100) NULL , [GLAcTotal] [money] NULL , " _
                      & " [SubAcNo] [Numeric](15,0) NULL ,[SubAcName] [varchar] (100) NULL ,  " _
                      & "[Col1] [money] NULL, [Col2] [money] Null, [Col3] [money] Null, [Col4] [money] Null, [Col5] [money] Null,  " _
                      & "[IntPayableGLNo][Numeric](15,0) Null, [TotIntPayable][money] Null,[IntPayableGLBalance][money] Null,[PrintIntPayable] Numeric(1) Default 0,  " _
                      & "[ODGLNo][Numeric](15,0) Null, [TotalOD][money] Null,[ODGLBalance][money] Null,[BaseType][SmallInt] Null," _
                      & "[CurrencyCode] [varchar] (5) NULL,[ODINTGLBalance][money] Null,[ODIntGLNo][Numeric](15,0) Null," _
                      & "[Col6] [money] NULL ,[Col7][Numeric](15,0) Null,[Col8][Numeric](15,0) Null ," _
                      & " PenalIntReceivableGLAcno Numeric(15,0) Null, TotPenalIntReceivable Numeric(19,4) Null,PenalIntReceivableGLBalance Numeric(19,4) Null, PrintPenalIntReceivable Numeric(3) Null," _
                      & " ChargesReceivableGLAcno Numeric(15,0) Null, TotChargesReceivable Numeric(19,4) Null,ChargesReceivableGLBalance Numeric(19,4) Null, PrintChargesReceivable Numeric(3) Null," _
                      & " NPAReceivableGLAcno Numeric(15,0) Null, TotNPAReceivable Numeric(19,4) Null,NPAReceivableGLBalance Numeric(19,4) Null, PrintNPAReceivable Numeric(3) Null," _
                      & " InsuranceChgReceivableGLAcno Numeric(15,0) Null, TotInsuranceChgReceivable Numeric(19,4) Null,InsChgReceivableGLBal Numeric(19,4) Null, PrintInsuranceChgReceivable Numeric(3) Null) "
            End If
            ' Dropped before CREATE on both providers, so a table left by an earlier run on this
            ' terminal does not block the CREATE.
            DropTableExist(GLHeadtable, True)


            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' False keeps the connection that owns the # table. Closing it here would discard
                ' the table before rows are written.
                ExecuteQuery(stsql, False, 180)

                ' Read with False, so the connection that owns the new # table stays open. The
                ' table was just created, so this read returns only its schema.
                OtBlRs = OpenDataTable("Select * from " & GLHeadtable, "", False)

                'Following line of code for Performance Improvement
                tmpName2 = Guid.NewGuid().ToString().Replace("-", "").Substring(0, 8)

                ' Eight hex digits of a fresh GUID are appended, so a GUID beginning 3f2a9c1b
                ' gives #tmpBalTally3f2a9c1b. Each call therefore gets snapshot names of its own.
                tmpName1 = "#tmpBalTally" & tmpName2

                If pBranchCode <> 9999 Then
                    ' Branch 9999 snapshots every branch; any other value, 0 included, filters on
                    ' that code. Amounts have NULL replaced by 0.
                    stsql = " select y1.Actype,y1.branchcode,y1.CurrencyCode, (isnull(y.clearbalance,0)) as clearbalance, (isnull(y.pendingclg,0)) as pendingclg, (isnull(y.accumulatedint,0)) as accumulatedint, (isnull(y.penalaccumulatedint,0)) as penalaccumulatedint, isnull(y.InterestInd7,0) as interestind7, isnull(y.PenalInterestInd7,0) as PenalInterestInd7, isnull(y.NPAInterest,0) as NPAInterest, isnull(y.UnrecoverCharg,0) as UnrecoverCharg, isnull(y.InsuranceChg,0) as InsuranceChg  into " & tmpName1 & " from Accounts y1,AccountMaster y where y.acno=y1.acno and IsNull(y1.Status,0)<>9  and y1.branchcode = " & pBranchCode & " and y.BranchCode=y1.BranchCode "
                Else
                    ' Without a branch filter, the live accounts of every branch are copied.
                    stsql = " select y1.Actype,y1.branchcode,y1.CurrencyCode, (isnull(y.clearbalance,0)) as clearbalance, (isnull(y.pendingclg,0)) as pendingclg, (isnull(y.accumulatedint,0)) as accumulatedint, (isnull(y.penalaccumulatedint,0)) as penalaccumulatedint, isnull(y.InterestInd7,0) as interestind7, isnull(y.PenalInterestInd7,0) as PenalInterestInd7, isnull(y.NPAInterest,0) as NPAInterest, isnull(y.UnrecoverCharg,0) as UnrecoverCharg, isnull(y.InsuranceChg,0) as InsuranceChg   into " & tmpName1 & " from Accounts y1,AccountMaster y where y.acno=y1.acno and IsNull(y1.Status,0)<>9  and y.BranchCode=y1.BranchCode "
                End If

                ' SELECT INTO creates the account snapshot on the open connection. Its rows are
                ' live accounts joined to AccountMaster on the same branch, with NULL amounts
                ' replaced by 0.
                ExecuteQuery(stsql, False, 180)

                ' Keyed on type, branch and currency, with the balance columns included.
                stsql = "create index ix_" & tmpName1 & "_AcBalance on " & tmpName1 & "(actype,branchcode,currencycode) include (clearbalance,pendingclg,accumulatedint,penalaccumulatedint, interestind7, PenalInterestInd7, NPAInterest, UnrecoverCharg, InsuranceChg)"

                ' Index creation also passes False, because the snapshot exists only on this
                ' connection.
                ExecuteQuery(stsql, False, 180)

                ' The same eight characters are reused with a different prefix, so the deposit
                ' snapshot is #tmpBalTallyDep followed by them.
                tmpName2 = "#tmpBalTallyDep" & tmpName2

                ' Status 9 rows are removed once here, so the status tests repeated in the queries
                ' below always pass on this snapshot. Amounts have NULL replaced by 0. OverDueDate
                ' is copied unchanged because its NULL-ness separates current from overdue
                ' deposits.
                stsql = " select acno,scheme,BranchCode,isnull(DepositAmount,0) as DepositAmount,isnull(Partwithdrawal,0) as Partwithdrawal,OverDueDate,status, " _
                        & " isnull(InterestAmount,0) as InterestAmount,isnull(InterestPaid,0) as InterestPaid,isnull(CummulativeTax,0) as CummulativeTax,isnull(InterestProvision,0) as  InterestProvision  into " & tmpName2 & " from DepositMaster where IsNull(status,0)<>9 "

                ' Only 9999 copies every branch. Any other value, 0 included, filters on that
                ' branch code.
                If pBranchCode <> 9999 Then stsql = stsql & " And BranchCode = " & pBranchCode
                ' Creates the deposit snapshot on the same connection. The SQL Server deposit
                ' queries below read it instead of DepositMaster.
                ExecuteQuery(stsql, False, 180)

                ' Index keys follow the filters used by every deposit subquery (scheme, branch,
                ' overdue date, status).
                stsql = "CREATE NONCLUSTERED INDEX ix_" & tmpName2 & "_DepBal ON " & tmpName2 & " (scheme,BranchCode,OverDueDate,status) INCLUDE (acno) "
                ' Built before any deposit query runs, so every per-scheme subquery can use it.
                ExecuteQuery(stsql, False, 180)
            Else
                ' On Oracle the CREATE runs and the connection may close, since the table
                ' persists.
                ExecuteQuery(stsql, True, 180)
                ' On Oracle the schema read may close the connection, since the table outlives it.
                OtBlRs = OpenDataTable("Select * from " & GLHeadtable, "", True)
            End If

            ' The work-table name goes with the DataTable so UpdateDataTable writes the rows back
            ' to it.
            OtBlRs.TableName = GLHeadtable

            ' Same GL list as the other tally method: GL accounts that exist as accounts and have
            ' at least one type of base type 1 to 10, or code 2.
            stsql = "select distinct GLaccountnumber from AccountType A,Accounts B " _
            & "where GLaccountnumber > 0 and (A.basetype between 1 and 10 or A.code = 2) And A.GLAccountNumber=B.Acno"

            stsql = stsql + " order by GLaccountnumber"
            ' Both lookups pass False on SQL Server to keep the connection, and with it the #
            ' tables, alive.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                rsGLAcs = OpenDataTable(stsql, TableName, False)
                stRemit = "select AccountCode as Glaccountnumber from remitparameters  where  type = 5  order by GLaccountnumber"
                rsRemit = OpenDataTable(stRemit, TableName, False)
            Else
                rsGLAcs = OpenDataTable(stsql, TableName, True)
                stRemit = "select AccountCode as Glaccountnumber from remitparameters  where  type = 5  order by GLaccountnumber"
                rsRemit = OpenDataTable(stRemit, TableName, True)
            End If

            ' With no remit accounts of type 5, rsPayOrder stays the empty table created above,
            ' and the subreport is bound to that.
            If rsRemit.Rows.Count > 0 Then
                For Each drRemit As DataRow In rsRemit.Rows
                    ' Starts the list on the first non-blank value. For example, 301 and 302 give
                    ' "301 ,302".
                    If (String.IsNullOrEmpty(stGLPLAc_Yearly) OrElse stGLPLAc_Yearly.Trim.Length = 0) Then
                        ' Unlike the other tally method, the first-value test here also treats a
                        ' blank or whitespace-only string as empty.
                        stGLPLAc_Yearly = drRemit("Glaccountnumber")
                    Else
                        stGLPLAc_Yearly = stGLPLAc_Yearly & " ," & drRemit("Glaccountnumber")
                    End If
                Next
                If (pBranchCode <> 9999 And pBranchCode > 0) Then
                    ' As in the other tally method, the fragment ends in "and" and goes straight
                    ' after WHERE. When all branches are read it stays Nothing and adds nothing.
                    stBrWhere = "  BranchCode = " & pBranchCode & " and "
                End If
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The account list is read into the expression before the variable is
                    ' overwritten with the query text.
                    stGLPLAc_Yearly = " select count(*) as Opening,sum(Amount)as CrBalance , " _
                        & " max((select count(*) from PayOrderTransactions where  " _
                        & stBrWhere & " NVL(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ") and TrnDate = '" & GetDateStringForSQL(pWorkingDate, False) & "')) issue, " _
                        & " max((select sum(Amount) from PayOrderTransactions where " & stBrWhere & " NVL(Status,0) = 0   and acno in(" & stGLPLAc_Yearly & ") and TrnDate = '" _
                        & GetDateStringForSQL(pWorkingDate, False) & "')) Balance, " _
                        & " max((select count(*) from PayOrderTransactions where " & stBrWhere & " NVL(Status,0) = 2  and acno in(" & stGLPLAc_Yearly _
                        & ") and TrnDate = '" & GetDateStringForSQL(pWorkingDate, False) & "')) Paid," _
                        & " max((select NVL(sum(Amount),0) from PayOrderTransactions where " & stBrWhere & " NVL(Status,0) =  2  and acno in(" & stGLPLAc_Yearly _
                        & ") and TrnDate = '" & GetDateStringForSQL(pWorkingDate, False) & "')) PaidBalance," _
                        & " max((select count(*) from PayOrderTransactions where " & stBrWhere & " NVL(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ")" _
                        & " and TrnDate <= '" & GetDateStringForSQL(pWorkingDate, False) & "')) TotalNo," _
                        & " max((select sum(Amount) from PayOrderTransactions where " & stBrWhere & " NVL(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ")" _
                        & " and TrnDate <= '" & GetDateStringForSQL(pWorkingDate, False) & "')) TotalBalance, " _
                        & " max((select * from (select Acno from PayOrderTransactions where " & stBrWhere & " NVL(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ")" _
                        & " and TrnDate <= '" & GetDateStringForSQL(pWorkingDate, False) _
                        & "') where rownum<2)) Acno " _
                        & " from PayOrderTransactions where " & stBrWhere & " NVL(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ")" _
                        & " and TrnDate < '" & GetDateStringForSQL(pWorkingDate, False) & "'"
                Else
                    ' SQL Server form with alias = syntax. Once this runs, the variable holds the
                    ' query text, not the account list.
                    stGLPLAc_Yearly = " select count(*) as Opening,sum(Amount)as CrBalance , " _
                    & " issue = (select count(*) from PayOrderTransactions where  " _
                    & stBrWhere & " isnull(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ") and TrnDate = '" & GetDateStringForSQL(pWorkingDate, False) & "')," _
                    & " Balance = (select sum(Amount) from PayOrderTransactions where " & stBrWhere & " isnull(Status,0) = 0   and acno in(" & stGLPLAc_Yearly & ")" _
                    & " and TrnDate = '" & GetDateStringForSQL(pWorkingDate, False) & "')," _
                    & " Paid = (select count(*) from PayOrderTransactions where " & stBrWhere & " isnull(Status,0) = 2  and acno in(" & stGLPLAc_Yearly & ")" _
                    & " and TrnDate = '" & GetDateStringForSQL(pWorkingDate, False) & "' )," _
                    & " PaidBalance = (select isnull(sum(Amount),0) from PayOrderTransactions where " & stBrWhere & " isnull(Status,0) =  2  and acno in(" & stGLPLAc_Yearly & ")" _
                    & " and TrnDate = '" & GetDateStringForSQL(pWorkingDate, False) & "')," _
                    & " TotalNo = (select count(*) from PayOrderTransactions where " & stBrWhere & " isnull(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ")" _
                    & " and TrnDate <= '" & GetDateStringForSQL(pWorkingDate, False) & "')," _
                    & " TotalBalance = (select sum(Amount) from PayOrderTransactions where " & stBrWhere & " isnull(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ")" _
                    & " and TrnDate <= '" & GetDateStringForSQL(pWorkingDate, False) & "')," _
                    & " Acno = (select top 1 Acno from PayOrderTransactions where " & stBrWhere & " isnull(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ")" _
                    & " and TrnDate <= '" & GetDateStringForSQL(pWorkingDate, False) _
                    & "') from PayOrderTransactions where " & stBrWhere & " isnull(Status,0) = 0  and acno in(" & stGLPLAc_Yearly & ")" _
                    & " and TrnDate < '" & GetDateStringForSQL(pWorkingDate, False) & "'"
                End If

                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' False on SQL Server keeps the # tables alive. The pay-order data is bound
                    ' only to the subreport of the full report.
                    rsPayOrder = OpenDataTable(stGLPLAc_Yearly, "", False)
                Else
                    rsPayOrder = OpenDataTable(stGLPLAc_Yearly, "", True)
                End If
            End If

            If rsGLAcs.Rows.Count < 0 Then
                Return Nothing
            Else

                ' For each GL account, every type is summarised, the rows are written back, and
                ' the name and ledger balance are stamped before the next GL account.
                For Each drGLAcs As DataRow In rsGLAcs.Rows
                    If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                        rsAcType = OpenDataTable("Select * from AccountType where GLAccountNumber = " & drGLAcs("GLAccountNumber") & " and (basetype between 1 and 10 or code = 2)", "", False)
                    Else
                        rsAcType = OpenDataTable("Select * from AccountType where GLAccountNumber = " & drGLAcs("GLAccountNumber") & " and (basetype between 1 and 10 or code = 2)", "", True)
                    End If
                    GlTot = 0

                    ' select all subsidiary accounts
                    ' problem only if InterestReceivable=InterestPayable

                    For Each drAcType As DataRow In rsAcType.Rows
                        If drAcType("BaseType") = EnumClass.BaseTypeEnum.Deposit Then

                            ' All five fragments are cleared for every deposit type. In this
                            ' method x takes stBrWhere_IntPay, v T2, w T3, y T4 and dd Dt.
                            stBrWhere_IntPay = "" : stBrWhere_IntPayT3 = "" : stBrWhere_IntPayT4 = "" : stBrWhere_Dt = "" : stBrWhere_IntPayT2 = ""

                            ' The aliases map as x for current principal, v for accrued interest,
                            ' w for provision, y for both overdue sums, and dd for the counts.
                            ' Each fragment must match its alias.
                            If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                stBrWhere_IntPay = " And x.BranchCode = " & pBranchCode
                            End If

                            If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                stBrWhere_IntPayT2 = " And v.BranchCode = " & pBranchCode
                            End If

                            If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                stBrWhere_IntPayT3 = " And w.BranchCode = " & pBranchCode
                            End If

                            If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                stBrWhere_IntPayT4 = " And y.BranchCode = " & pBranchCode
                            End If

                            If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                stBrWhere_Dt = " And dd.BranchCode = " & pBranchCode
                            End If


                            ' Oracle still reads DepositMaster directly, since the snapshot exists
                            ' only on SQL Server.
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                stsql = "select (select NVL(sum(NVL(x.DepositAmount,0)-NVL(x.Partwithdrawal,0)),0) from DepositMaster x where x.OverDueDate is null and NVL(x.status,0)<>9 and x.scheme=d.scheme" & stBrWhere_IntPay _
                                & ") DepAmtWOD," _
                                & "(select NVL(sum(NVL(v.InterestAmount,0)-(NVL(v.InterestPaid,0)+NVL(v.CummulativeTax,0))),0) as AccumInt from depositmaster v" _
                                & " where v.OverDueDate is null and NVL(v.status,0)<>9 and v.scheme=d.scheme " & stBrWhere_IntPayT2 & ")," _
                                & " (select NVL(sum(NVL(w.InterestProvision,0)),0) as IntProv from depositmaster w" _
                                & " where w.OverDueDate is null and NVL(w.status,0)<>9 and w.scheme=d.scheme " & stBrWhere_IntPayT3 & ")," _
                                & " (select NVL(sum(NVL(y.DepositAmount,0)-NVL(y.Partwithdrawal,0)),0) from DepositMaster y where y.OverDueDate " _
                                & " is not null and NVL(y.status,0)<>9 and y.scheme=d.scheme " & stBrWhere_IntPayT4 & ") ODAmt," _
                                & " (select count(*) as TotalAc from DepositMaster dd where NVL(dd.status,0)<>9 and dd.Scheme=d.scheme " & stBrWhere_Dt & ")," _
                                & " (select NVL(sum(NVL(y.InterestAmount,0)-NVL(y.InterestPaid,0)-NVL(y.CummulativeTax,0)),0) from DepositMaster y where y.OverDueDate " _
                                & " is not null and NVL(y.status,0)<>9 and y.scheme=d.scheme  " & stBrWhere_IntPayT4 & ") ODIntAmt " _
                                & ", (select count(distinct acno) as TotalAc from DepositMaster dd where NVL(dd.status,0)<>9 and dd.Scheme=d.scheme " & stBrWhere_Dt & ")" _
                                & ", (select count(distinct acno) as TotalAc from DepositMaster dd where NVL(dd.status,0)<>9 and dd.OverDueDate is not null and dd.Scheme=d.scheme " & stBrWhere_Dt & ") OverAcTo " _
                                & " from DepositMaster D where NVL(d.status,0)<>9 and Scheme=" & drAcType("Code") & " And Rownum < 2"
                            ElseIf bankNat = EnumClass.BankNatureEnum.RenroRenNidhiLtd Then
                                ' Checking taken since IsDBnull(ac!InterestPayableAccount) was not working for these conditions-GetInterestReceivableAccount-ManagerBalTally
                                stsql = "select top 1 DepAmtWOD=(select isnull(sum(isnull(x.DepositAmount,0)-isnull(x.Partwithdrawal,0)),0) from " & tmpName2 _
                                & " x where x.OverDueDate is null and IsNull(x.status,0)<>9 and" _
                                & " x.scheme=d.scheme" & stBrWhere_IntPay & ")," _
                                & " (select isnull(sum(isnull(v.InterestAmount,0)-(isnull(v.InterestPaid,0)+isnull(v.CummulativeTax,0))),0) as AccumInt from " & tmpName2 & " v" _
                                & " where (v.OverDueDate is null or (v.OverDueDate is not null and isnull(v.InterestAmount,0)<(isnull(v.InterestPaid,0) ))) and IsNull(v.status,0)<>9 and v.scheme=d.scheme " & stBrWhere_IntPayT2 & ")," _
                                & " (select isnull(sum(isnull(w.InterestProvision,0)),0) as IntProv from " & tmpName2 & " w" _
                                & " where w.OverDueDate is null and IsNull(w.status,0)<>9 and w.scheme=d.scheme " & stBrWhere_IntPayT3 & ")," _
                                & " ODAmt=(select isnull(sum(isnull(y.DepositAmount,0)-isnull(y.Partwithdrawal,0)),0) from " & tmpName2 & " y where y.OverDueDate " _
                                & " is not null and IsNull(y.status,0)<>9 and y.scheme=d.scheme " & stBrWhere_IntPayT4 & ")," _
                                & " (select count(*) as TotalAc from " & tmpName2 & " dd where IsNull(dd.status,0)<>9 and dd.Scheme=d.scheme " & stBrWhere_Dt & ")," _
                                & " ODIntAmt=(select isnull(sum(isnull(y.InterestAmount,0)-isnull(y.InterestPaid,0)-isnull(y.CummulativeTax,0)),0) from " & tmpName2 & " y where y.OverDueDate " _
                                & " is not null and IsNull(y.status,0)<>9 and y.scheme=d.scheme and isnull(y.InterestAmount,0) >= isnull(y.interestpaid,0)  " & stBrWhere_IntPayT4 & ") " _
                                & ", (select count(distinct acno) as TotalAc from " & tmpName2 & " dd where IsNull(dd.status,0)<>9 and dd.Scheme=d.scheme " & stBrWhere_Dt & ")" _
                                & ", OverAcTo = (select count(distinct acno) as TotalAc from " & tmpName2 & " dd where IsNull(dd.status,0)<>9 and dd.OverDueDate is not null and dd.Scheme=d.scheme " & stBrWhere_Dt & ") " _
                                & " from " & tmpName2 & " D where IsNull(d.status,0)<>9 and Scheme=" & drAcType("Code")
                            Else
                                ' Same select list and ordinals as the DepositMaster form in
                                ' GetMasterVsBalanceTallyReportRs; only the table read differs. A
                                ' change to one list must be made to the other, or the copy by
                                ' ordinal will mix up columns.
                                stsql = "select top 1 DepAmtWOD=(select isnull(sum(isnull(x.DepositAmount,0)-isnull(x.Partwithdrawal,0)),0) from " & tmpName2 _
                                & " x where x.OverDueDate is null and IsNull(x.status,0)<>9 and" _
                                & " x.scheme=d.scheme" & stBrWhere_IntPay & ")," _
                                & " (select isnull(sum(isnull(v.InterestAmount,0)-(isnull(v.InterestPaid,0)+isnull(v.CummulativeTax,0))),0) as AccumInt from " & tmpName2 & " v" _
                                & " where v.OverDueDate is null and IsNull(v.status,0)<>9 and v.scheme=d.scheme " & stBrWhere_IntPayT2 & ")," _
                                & " (select isnull(sum(isnull(w.InterestProvision,0)),0) as IntProv from " & tmpName2 & " w" _
                                & " where w.OverDueDate is null and IsNull(w.status,0)<>9 and w.scheme=d.scheme " & stBrWhere_IntPayT3 & ")," _
                                & " ODAmt=(select isnull(sum(isnull(y.DepositAmount,0)-isnull(y.Partwithdrawal,0)),0) from " & tmpName2 & " y where y.OverDueDate " _
                                & " is not null and IsNull(y.status,0)<>9 and y.scheme=d.scheme " & stBrWhere_IntPayT4 & ")," _
                                & " (select count(*) as TotalAc from " & tmpName2 & " dd where IsNull(dd.status,0)<>9 and dd.Scheme=d.scheme " & stBrWhere_Dt & ")," _
                                & " ODIntAmt=(select isnull(sum(isnull(y.InterestAmount,0)-isnull(y.InterestPaid,0)-isnull(y.CummulativeTax,0)),0) from " & tmpName2 & " y where y.OverDueDate " _
                                & " is not null and IsNull(y.status,0)<>9 and y.scheme=d.scheme  " & stBrWhere_IntPayT4 & ") " _
                                & ", (select count(distinct acno) as TotalAc from " & tmpName2 & " dd where IsNull(dd.status,0)<>9 and dd.Scheme=d.scheme " & stBrWhere_Dt & ")" _
                                & ", OverAcTo = (select count(distinct acno) as TotalAc from " & tmpName2 & " dd where IsNull(dd.status,0)<>9 and dd.OverDueDate is not null and dd.Scheme=d.scheme " & stBrWhere_Dt & ") " _
                                & " from " & tmpName2 & " D where IsNull(d.status,0)<>9 and Scheme=" & drAcType("Code")
                            End If
                            If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                ' Without this, a scheme with deposits only in other branches
                                ' would still give a row whose subquery totals are all zero.
                                stsql = stsql & " and D.BranchCode=" & pBranchCode
                            End If
                            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                                rsSubRptOD = OpenDataTable(stsql, TableName, False)
                            Else
                                rsSubRptOD = OpenDataTable(stsql, TableName, True)
                            End If
                            ' -----------------------
                            ' Interest Payable details ----------should be covered if interest rec is not defined ----take alt calcution
                            ' interest receivable ac defined ...
                            If drAcType("GLAccountNumber") = IIf(IsDBNull(drAcType("InterestPayableAccount")), 0, drAcType("InterestPayableAccount")) Then
                                ' When the GL and payable account are equal, NoTotInt stays False,
                                ' so for base types above 5 interest is folded into Col1.
                                NoTotInt = False
                            Else
                                NoTotInt = True
                            End If
                        Else
                            If drAcType("BaseType") = EnumClass.BaseTypeEnum.GeneralLedgerAccount Then
                                ' Exactly 9999 reads every branch from GLPL and sums clear balance
                                ' plus pending clearing.
                                If pBranchCode = 9999 Then
                                    stBrWhere = ""
                                    stGLAcs = "GLPL"
                                    If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                        stBrWhere = "  and x1.BranchCode=" & pBranchCode
                                    End If

                                    If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                        stBrWhere_IntPay = "  and y1.BranchCode=" & pBranchCode
                                    End If

                                    If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                        stBrWhere_IntPayT2 = "  and z.BranchCode=" & pBranchCode
                                    End If

                                    If stBrWhere <> "" Then
                                        stGLAcs = "BranchGLPL"
                                    End If

                                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                        stsql = "select (select NVL(sum(NVL(x.clearbalance,0)+NVL(x.pendingclg,0)),0) from Accounts x1," _
                                        & stGLAcs & " x where x1.acno=x.acno and" _
                                        & " NVL(x1.Status,0)<>9 and (NVL(x.clearbalance,0)+NVL(x.pendingclg,0))>=0 and" _
                                        & " x1.actype=A.AcType " & stBrWhere & ") CrBalance," _
                                        & " (select NVL(sum(NVL(y.clearbalance,0)+NVL(y.pendingclg,0)),0)" _
                                        & " from Accounts y1," & stGLAcs & " y where y.acno=y1.acno and NVL(y1.Status,0)<>9 and" _
                                        & " (NVL(y.clearbalance,0)+NVL(y.pendingclg,0))<0 and" _
                                        & " y1.actype=A.AcType " & stBrWhere_IntPay & ") DrBalance," _
                                        & " (select NVL(sum(NVL(x.clearbalance,0)+NVL(x.pendingclg,0)),0) from" _
                                        & " Accounts x1," & stGLAcs & " x where x.acno=x1.acno and" _
                                        & " NVL(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ")Diff,0," _
                                        & " (select count(*) from Accounts z1," & stGLAcs & " Z where z1.acno=z.acno and Z1.AcType=A.AcType" _
                                        & " and NVL(Z1.Status,0) <>9 " & stBrWhere_IntPayT2 & ") TotalAc,0 as NoofAc,0 as OverAcTo " _
                                        & " from Accounts A Where a.acType = " & drAcType("Code") & " And Rownum < 2"
                                    Else

                                        ' CrBalance and DrBalance split accounts by the sign of
                                        ' clear plus pending, and Diff nets all of them. For
                                        ' example, 700 and -300 give 700, -300 and 400.
                                        stsql = "select  top 1 CrBalance=(select isnull(sum(isnull(x.clearbalance,0)+isnull(x.pendingclg,0)),0) from Accounts x1," _
                                        & stGLAcs & " x where x1.acno=x.acno and" _
                                        & " isNull(x1.Status,0)<>9 and (isnull(x.clearbalance,0)+isnull(x.pendingclg,0))>=0 and" _
                                        & " x1.actype=A.AcType " & stBrWhere & "),DrBalance=(select isnull(sum(isnull(y.clearbalance,0)+isnull(y.pendingclg,0)),0)" _
                                        & " from Accounts y1," & stGLAcs & " y where y.acno=y1.acno and isNull(y1.Status,0)<>9 and" _
                                        & " (isnull(y.clearbalance,0)+isnull(y.pendingclg,0))<0 and" _
                                        & " y1.actype=A.AcType " & stBrWhere_IntPay & ")," _
                                        & " Diff=(select isnull(sum(isnull(x.clearbalance,0)+isnull(x.pendingclg,0)),0) from" _
                                        & " Accounts x1," & stGLAcs & " x where x.acno=x1.acno and" _
                                        & " IsNull(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & "),0,TotalAc=(select count(*)" _
                                        & " from Accounts z1," & stGLAcs & " Z where z1.acno=z.acno and Z1.AcType=A.AcType" _
                                        & " and IsNull(Z1.Status,0) <>9 " & stBrWhere_IntPayT2 & "),0 as NoofAc,0 as OverAcTo " _
                                        & " from Accounts A Where a.acType = " & drAcType("Code")
                                    End If
                                    ' Here only the outer row is tied to the type's currency. The
                                    ' subquery sums carry no currency test, unlike the same query
                                    ' in GetMasterVsBalanceTallyReportRs.
                                    stsql = stsql & " and UPPER(A.CurrencyCode)=UPPER('" & drAcType("CurrencyCode") & "')"
                                ElseIf pBranchCode > 0 Then
                                    ' With a single branch, stGLAcs becomes BranchGLPL and closing
                                    ' balances are read instead of clear plus pending.
                                    stBrWhere = ""
                                    stGLAcs = "GLPL"

                                    If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                        stBrWhere = "  and x.BranchCode=" & pBranchCode
                                    End If

                                    If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                        stBrWhere_IntPay = "  and y.BranchCode=" & pBranchCode
                                    End If

                                    If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                        stBrWhere_IntPayT2 = "  and z.BranchCode=" & pBranchCode
                                    End If

                                    If stBrWhere <> "" Then
                                        stGLAcs = "BranchGLPL"
                                    End If

                                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                        stsql = "select (select NVL(sum(NVL(x.closingbalance,0)),0) from Accounts x1," _
                                        & stGLAcs & " x where x1.acno=x.acno and" _
                                        & " NVL(x1.Status,0)<>9 and (NVL(x.closingbalance,0))>=0 and" _
                                        & " x1.actype=A.AcType " & stBrWhere & ") CrBalance," _
                                        & " (select NVL(sum(NVL(y.closingbalance,0)),0)" _
                                        & " from Accounts y1," & stGLAcs & " y where y.acno=y1.acno and NVL(y1.Status,0)<>9 and" _
                                        & " (NVL(y.closingbalance,0))<0 and" _
                                        & " y1.actype=A.AcType " & stBrWhere_IntPay & ") DrBalance," _
                                        & " (select NVL(sum(NVL(x.closingbalance,0)),0) from" _
                                        & " Accounts x1," & stGLAcs & " x    where x.acno=x1.acno and" _
                                        & " NVL(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ")Diff,0," _
                                        & " (select count(*) from Accounts z1," & stGLAcs & " Z where z1.acno=z.acno and Z1.AcType=A.AcType" _
                                        & " and NVL(Z1.Status,0) <>9 " & stBrWhere_IntPayT2 & ") TotalAc,0 as NoofAc,0 as OverAcTo " _
                                        & " from Accounts A Where a.acType = " & drAcType("Code") & " And Rownum < 2"
                                    Else

                                        ' No subquery here tests currency, so every currency of
                                        ' the type is summed into this row.
                                        stsql = "select  top 1 CrBalance=(select isnull(sum(isnull(x.closingbalance,0)),0) from Accounts x1," _
                                        & stGLAcs & " x where x1.acno=x.acno and" _
                                        & " IsNull(x1.Status,0)<>9 and (isnull(x.closingbalance,0))>=0 and" _
                                        & " x1.actype=A.AcType " & stBrWhere & ")," _
                                        & " DrBalance=(select isnull(sum(isnull(y.closingbalance,0)),0)" _
                                        & " from Accounts y1," & stGLAcs & " y where y.acno=y1.acno and isNull(y1.Status,0)<>9 and" _
                                        & " (isnull(y.closingbalance,0))<0 and" _
                                        & " y1.actype=A.AcType " & stBrWhere_IntPay & ")," _
                                        & " Diff=(select isnull(sum(isnull(x.closingbalance,0)),0) from" _
                                        & " Accounts x1," & stGLAcs & " x    where x.acno=x1.acno and" _
                                        & " IsNull(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & "),0," _
                                        & " TotalAc=(select count(*) from Accounts z1," & stGLAcs & " Z where z1.acno=z.acno and Z1.AcType=A.AcType" _
                                        & " and IsNull(Z1.Status,0) <>9 " & stBrWhere_IntPayT2 & "),0 as NoofAc,0 as OverAcTo " _
                                        & " from Accounts A Where a.acType = " & drAcType("Code")
                                    End If
                                End If

                            Else
                                ' Other types sum AccountMaster clear and pending balances
                                ' together with both accumulated interest columns.
                                stBrWhere = ""
                                stGLAcs = "GLPL"
                                If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                    stBrWhere = " And x1.BranchCode=x.BranchCode and x1.BranchCode=" & pBranchCode
                                End If

                                If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                    stBrWhere_IntPay = " And y1.BranchCode=y.BranchCode and y.BranchCode=" & pBranchCode
                                End If

                                If (pBranchCode <> 9999 And pBranchCode > 0) Then
                                    stBrWhere_IntPayT2 = " And z1.BranchCode=z.BranchCode and z.BranchCode=" & pBranchCode
                                End If

                                If stBrWhere <> "" Then
                                    stGLAcs = "BranchGLPL"
                                End If
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                    stsql = "select (select NVL(sum(NVL(x.clearbalance,0)+NVL(x.pendingclg,0)+NVL(x.accumulatedint,0)+NVL(x.penalaccumulatedint,0)),0) from Accounts x1" _
                                    & ",AccountMaster x where x1.acno=x.acno and NVL(x1.Status,0)<>9 and (NVL(x.clearbalance,0)+NVL(x.pendingclg,0)+NVL(x.accumulatedint,0)+NVL(x.penalaccumulatedint,0))>=0 and x1.actype=A.AcType " & stBrWhere _
                                            & ") CrBalance," _
                                            & " (select NVL(sum(NVL(y.clearbalance,0)+NVL(y.pendingclg,0)+NVL(y.accumulatedint,0)+NVL(y.penalaccumulatedint,0)),0)" _
                                            & " from Accounts y1,AccountMaster y where y.acno=y1.acno and NVL(y1.Status,0)<>9 and" _
                                            & " (NVL(y.clearbalance,0)+NVL(y.pendingclg,0)+NVL(y.accumulatedint,0)+NVL(y.penalaccumulatedint,0))<0 and" _
                                            & " y1.actype=A.AcType " & stBrWhere_IntPay & ") DrBalance," _
                                            & " (select NVL(sum(NVL(x.clearbalance,0)+NVL(x.pendingclg,0)+NVL(x.accumulatedint,0)+NVL(x.penalaccumulatedint,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " NVL(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ") Diff,0," _
                                            & " (select count(*) from Accounts z1,AccountMaster Z where z1.acno=z.acno and Z1.AcType=A.AcType" _
                                            & " and NVL(Z1.Status,0) <>9 " & stBrWhere_IntPayT2 & ") TotalAc,0 as NoofAc,0 as OverAcTo " _
                                            & " ,(select nvl(sum(nvl(x.InterestInd7,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " nvl(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ") TotIntInd7 " _
                                            & " ,(select nvl(sum(nvl(x.PenalInterestInd7,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " nvl(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ") TotPenalInterestInd7 " _
                                            & " ,(select nvl(sum(nvl(x.NPAInterest,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " nvl(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ") TotNPAInterest " _
                                            & " ,(select nvl(sum(nvl(x.UnrecoverCharg,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " nvl(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ") TotUnrecoverCharg " _
                                            & " ,(select nvl(sum(nvl(x.InsuranceChg,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " nvl(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ") TotInsuranceChg " _
                                            & " from Accounts A Where a.acType = " & drAcType("Code") & " And Rownum < 2"
                                Else
                                    stsql = "select  top 1 CrBalance=(select isnull(sum(isnull(x.clearbalance,0)+isnull(x.pendingclg,0)+isnull(x.accumulatedint,0)+isnull(x.penalaccumulatedint,0)),0) from Accounts x1" _
                                    & ",AccountMaster x where x1.acno=x.acno and IsNull(x1.Status,0)<>9 and (isnull(x.clearbalance,0)+isnull(x.pendingclg,0)+isnull(x.accumulatedint,0)+isnull(x.penalaccumulatedint,0))>=0 and x1.actype=A.AcType " & stBrWhere _
                                            & "),DrBalance=(select isnull(sum(isnull(y.clearbalance,0)+isnull(y.pendingclg,0)+isnull(y.accumulatedint,0)+isnull(y.penalaccumulatedint,0)),0)" _
                                            & " from Accounts y1,AccountMaster y where y.acno=y1.acno and IsNull(y1.Status,0)<>9 and" _
                                            & " (isnull(y.clearbalance,0)+isnull(y.pendingclg,0)+isnull(y.accumulatedint,0)+isnull(y.penalaccumulatedint,0))<0 and" _
                                            & " y1.actype=A.AcType " & stBrWhere_IntPay & ")," _
                                            & " Diff=(select isnull(sum(isnull(x.clearbalance,0)+isnull(x.pendingclg,0)+isnull(x.accumulatedint,0)+isnull(x.penalaccumulatedint,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " IsNull(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & "),0,TotalAc=(select count(*)" _
                                            & " from Accounts z1,AccountMaster Z where z1.acno=z.acno and Z1.AcType=A.AcType" _
                                            & " and IsNull(Z1.Status,0) <>9 " & stBrWhere_IntPayT2 & "),0 as NoofAc,0 as OverAcTo " _
                                            & " ,TotIntInd7=(select isnull(sum(isnull(x.InterestInd7,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " IsNull(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ")" _
                                            & " ,TotPenalInterestInd7=(select isnull(sum(isnull(x.PenalInterestInd7,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " IsNull(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ")" _
                                            & " ,TotNPAInterest=(select isnull(sum(isnull(x.NPAInterest,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " IsNull(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ")" _
                                            & " ,TotUnrecoverCharg=(select isnull(sum(isnull(x.UnrecoverCharg,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " IsNull(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ")" _
                                            & " ,TotInsuranceChg=(select isnull(sum(isnull(x.InsuranceChg,0)),0) from" _
                                            & " Accounts x1,AccountMaster x where x.acno=x1.acno and" _
                                            & " IsNull(x1.Status,0)<>9 and x1.actype=A.AcType " & stBrWhere & ")" _
                                            & " from Accounts A Where a.acType = " & drAcType("Code")
                                End If
                            End If

                            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                                rsSubRptOD = OpenDataTable(stsql, TableName, False)
                            Else
                                rsSubRptOD = OpenDataTable(stsql, TableName, True)
                            End If
                            NoTotInt = False
                        End If

                        If rsSubRptOD.Rows.Count > 0 Then
                            With OtBlRs
                                drBalTally = OtBlRs.NewRow
                                ' Row fields follow the same layout as in
                                ' GetMasterVsBalanceTallyReportRs, so either work table suits the
                                ' same report layout.
                                drBalTally("CurrencyCode") = (drAcType("CurrencyCode"))
                                drBalTally("GlAcNo") = drGLAcs("GLAccountNumber")
                                drBalTally("SubAcNo") = drAcType("GLAccountNumber")
                                drBalTally("SubAcName") = drAcType("AccountName")
                                ' Copied by ordinal, so every query above must keep its
                                ' select-list order. Adding a column in front of these shifts
                                ' every Col value.
                                drBalTally("COL1") = rsSubRptOD.Rows(0)(0)
                                drBalTally("COL2") = rsSubRptOD.Rows(0)(1)
                                drBalTally("COL3") = rsSubRptOD.Rows(0)(2)
                                drBalTally("col4") = rsSubRptOD.Rows(0)(3)
                                drBalTally("col5") = rsSubRptOD.Rows(0)(4)
                                drBalTally("col6") = rsSubRptOD.Rows(0)(5)

                                ' Only base type 6 reads ordinals 6 and 7, the distinct account
                                ' count and OverAcTo.
                                If drAcType("BaseType") = 6 Then
                                    drBalTally("col7") = rsSubRptOD.Rows(0)(6)
                                    drBalTally("col8") = rsSubRptOD.Rows(0)(7)
                                End If

                                ' With NoTotInt False and BaseType above 5, Col1 becomes ordinals
                                ' 0 + 1 + 2 and Col2 and SubAcNo are cleared. For example, 100000
                                ' + 4000 + 500 = 104500. Non-deposit types always reach here with
                                ' NoTotInt False.
                                If Not NoTotInt And drAcType("BaseType") > 5 Then
                                    drBalTally("COL1") = rsSubRptOD.Rows(0)(0) + rsSubRptOD.Rows(0)(1) + rsSubRptOD.Rows(0)(2)
                                    drBalTally("COL2") = 0
                                    drBalTally("SubAcNo") = 0
                                End If

                                drBalTally("ODGLNo") = IIf(IsDBNull(drAcType("OverdueGLAccount")), 0, drAcType("OverdueGLAccount"))
                                drBalTally("ODIntGLNo") = IIf(IsDBNull(drAcType("OverdueIntGLAccount")), 0, drAcType("OverdueIntGLAccount"))
                                drBalTally("BaseType") = drAcType("BaseType")
                                ' TotalOD takes ordinal 3: ODAmt for deposits and the literal 0
                                ' for every other type.
                                drBalTally("TotalOD") = rsSubRptOD.Rows(0)(3)
                                If Not IsDBNull(drAcType("OverdueIntGLAccount")) Then

                                    ' When the overdue-interest GL is 0, equals the overdue GL, or
                                    ' equals the interest payable GL, overdue interest is merged
                                    ' into col4 and col6 and ODIntGLNo are zeroed. For example,
                                    ' 20000 plus 1500 gives col4 21500.
                                    If IIf(IsDBNull(drAcType("OverdueIntGLAccount")), 0, drAcType("OverdueIntGLAccount")) = 0 Or IIf(IsDBNull(drAcType("OverdueIntGLAccount")), 0, drAcType("OverdueIntGLAccount")) = IIf(IsDBNull(drAcType("OverdueGLAccount")), 0, drAcType("OverdueGLAccount")) Or IIf(IsDBNull(drAcType("OverdueIntGLAccount")), 0, drAcType("OverdueIntGLAccount")) = IIf(IsDBNull(drAcType("InterestPayableAccount")), 0, drAcType("InterestPayableAccount")) Then
                                        ' Passes False so the balance lookup reuses the open
                                        ' connection that holds the # tables.
                                        drBalTally("ODGLBalance") = GetAccountBalance(drAcType("OverdueGLAccount"), pBranchCode, False)
                                        drBalTally("ODINTGLBalance") = "0.00"
                                        drBalTally("col4") = drBalTally("col4") + drBalTally("col6")
                                        drBalTally("col6") = 0
                                        drBalTally("ODIntGLNo") = 0
                                    Else
                                        drBalTally("ODGLBalance") = GetAccountBalance(IIf(IsDBNull(drAcType("OverdueGLAccount")), 0, drAcType("OverdueGLAccount")), pBranchCode, False)
                                        drBalTally("ODINTGLBalance") = GetAccountBalance(IIf(IsDBNull(drAcType("OverdueIntGLAccount")), 0, drAcType("OverdueIntGLAccount")), pBranchCode, False)
                                    End If

                                End If
                                drBalTally("PrintIntPayable") = 0
                                If NoTotInt Then
                                    drBalTally("IntPayableGLNo") = drAcType("InterestPayableAccount")
                                    ' Accrued interest plus provision, NULL provision taken as 0.
                                    ' For example, 4000 + 500 = 4500.
                                    drBalTally("TotIntPayable") = drBalTally("COL2") + IIf(IsDBNull(rsSubRptOD.Rows(0)(2)), 0, rsSubRptOD.Rows(0)(2))
                                    drBalTally("IntPayableGLBalance") = GetAccountBalance(IIf(IsDBNull(drAcType("InterestPayableAccount")), 0, drAcType("InterestPayableAccount")), pBranchCode, False)
                                    drBalTally("PrintIntPayable") = 1
                                End If
                                ' Interest Receivable AC 
                                ' we are trying to get the amount that is not provided for ..in the last cond.../int rec.;..IntInd and FDInd...
                                Try
                                    ' Receivable lines are filled only for this bank nature and
                                    ' only for Recurring or Loans types, with master totals
                                    ' negated (250 becomes -250). Exceptions are swallowed and the
                                    ' row is still added.
                                    If bankNat = EnumClass.BankNatureEnum.RenroRenNidhiLtd Then
                                        If drAcType("BaseType") = EnumClass.BaseTypeEnum.Recurring OrElse drAcType("BaseType") = EnumClass.BaseTypeEnum.LoanAccounts Then
                                            drBalTally("IntPayableGLNo") = drAcType("InterestReceivableGLAcno")
                                            drBalTally("TotIntPayable") = IIf(IsDBNull(rsSubRptOD.Rows(0)("TotIntInd7")), 0, -rsSubRptOD.Rows(0)("TotIntInd7"))
                                            drBalTally("IntPayableGLBalance") = GetAccountBalance(IIf(IsDBNull(drAcType("InterestReceivableGLAcno")), 0, drAcType("InterestReceivableGLAcno")), pBranchCode, False)
                                            drBalTally("PenalIntReceivableGLAcno") = drAcType("PenalIntReceivableGLAcno")
                                            drBalTally("TotPenalIntReceivable") = IIf(IsDBNull(rsSubRptOD.Rows(0)("TotPenalInterestInd7")), 0, -rsSubRptOD.Rows(0)("TotPenalInterestInd7"))
                                            drBalTally("PenalIntReceivableGLBalance") = GetAccountBalance(IIf(IsDBNull(drAcType("PenalIntReceivableGLAcno")), 0, drAcType("PenalIntReceivableGLAcno")), pBranchCode, False)
                                            drBalTally("PrintPenalIntReceivable") = 1
                                            drBalTally("ChargesReceivableGLAcno") = drAcType("ChargesReceivableAcno")
                                            drBalTally("TotChargesReceivable") = IIf(IsDBNull(rsSubRptOD.Rows(0)("TotUnrecoverCharg")), 0, -rsSubRptOD.Rows(0)("TotUnrecoverCharg"))
                                            drBalTally("ChargesReceivableGLBalance") = GetAccountBalance(IIf(IsDBNull(drAcType("ChargesReceivableAcno")), 0, drAcType("ChargesReceivableAcno")), pBranchCode, False)
                                            drBalTally("PrintChargesReceivable") = 1
                                            drBalTally("NPAReceivableGLAcno") = drAcType("NPAReceivable")
                                            drBalTally("TotNPAReceivable") = IIf(IsDBNull(rsSubRptOD.Rows(0)("TotNPAInterest")), 0, -rsSubRptOD.Rows(0)("TotNPAInterest"))
                                            drBalTally("NPAReceivableGLBalance") = GetAccountBalance(IIf(IsDBNull(drAcType("NPAReceivable")), 0, drAcType("NPAReceivable")), pBranchCode, False)
                                            drBalTally("PrintNPAReceivable") = 1
                                            drBalTally("InsuranceChgReceivableGLAcno") = drAcType("InsuranceChgReceivableAcno")
                                            drBalTally("TotInsuranceChgReceivable") = IIf(IsDBNull(rsSubRptOD.Rows(0)("TotInsuranceChg")), 0, -rsSubRptOD.Rows(0)("TotInsuranceChg"))
                                            drBalTally("InsChgReceivableGLBal") = GetAccountBalance(IIf(IsDBNull(drAcType("InsuranceChgReceivableAcno")), 0, drAcType("InsuranceChgReceivableAcno")), pBranchCode, False)
                                            drBalTally("PrintInsuranceChgReceivable") = 1
                                        End If
                                    End If
                                Catch Ex As Exception
                                End Try

                                ' Added in memory only; the rows are written out once the type
                                ' loop ends.
                                OtBlRs.Rows.Add(drBalTally)
                            End With
                            GlTot = GlTot + rsSubRptOD.Rows(0)(0)
                        End If
                        'end of checking the interestpayable/receivable
                    Next drAcType

                    ' On SQL Server the write-back and both lookups keep the connection open. The
                    ' # work table and snapshots live only on that connection and are still needed
                    ' by the next GL account.
                    If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                        ' UpdateDataTableOpenConn writes the new rows without closing the
                        ' connection, so the # table and both snapshots remain for the next GL
                        ' account.
                        UpdateDataTableOpenConn(OtBlRs)
                        ' GL side of the tally comes from the ledger, not from the subsidiary rows
                        ' above.
                        GlTot = GetAccountBalance(drGLAcs("GLAccountNumber"), pBranchCode, False)
                        ' Stamps the name and ledger balance on every row of this GL account,
                        ' including rows written for its earlier types.
                        stODDtm = "update " & GLHeadtable & " set GLAcName = '" & _
                        GetAccountName(drGLAcs("GLAccountNumber"), False).Replace("'", "''") & "', GLAcTotal = " & GlTot & " where GLAcNo = " & drGLAcs("GLAccountNumber")
                        ExecuteQuery(stODDtm, False, 180)
                    Else
                        ' On Oracle the work table is an ordinary table, so the writes and lookups
                        ' may close their connection.
                        UpdateDataTable(OtBlRs)
                        GlTot = GetAccountBalance(drGLAcs("GLAccountNumber"), pBranchCode, True)
                        stODDtm = "update " & GLHeadtable & " set GLAcName = '" & _
                        GetAccountName(drGLAcs("GLAccountNumber"), True).Replace("'", "''") & "', GLAcTotal = " & GlTot & " where GLAcNo = " & drGLAcs("GLAccountNumber")
                        ExecuteQuery(stODDtm, True, 180)
                    End If

                Next drGLAcs

            End If

            Dim issueW As Integer = 1
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                issueW = 2
            Else
                issueW = 1
            End If

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The Oracle read passes False, while the SQL Server read leaves the name and
                ' close flag to OpenDataTable's defaults.
                rsSubReport = OpenDataTable("Select " & issueW.ToString & "  as Type, a.PrintIntPayable as OraclePrintIntPayable,  a.* from " & GLHeadtable & " a order by a.BaseType", , False)
            Else
                rsSubReport = OpenDataTable("Select " & issueW.ToString & "  as Type, a.PrintIntPayable as OraclePrintIntPayable,  a.* from " & GLHeadtable & " a order by a.BaseType")
            End If

            ' An empty table returns Nothing with blndata False; Finally still drops the work
            ' tables.
            If rsSubReport.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            Else
                blndata = True
            End If

            ' A caller-supplied report is used as given. Otherwise GetReport's result is stored
            ' back in pIsDirectReport, and on failure nothing is bound but mReport is still
            ' returned.
            If Not pIsDirectReport Then
                If pISForDiffAmtOnly = 1 Then
                    ' pIsDirectReport is passed ByVal, so storing GetReport's result here does not
                    ' reach the caller.
                    pIsDirectReport = objReport.GetReport(EnumClass.ReportId.BalanceTallyDiffAmt, EnumClass.RptFileTypeEnum.CrystalReport, "", True)
                Else
                    pIsDirectReport = objReport.GetReport(EnumClass.ReportId.BalanceTally, EnumClass.RptFileTypeEnum.CrystalReport, "", True)
                End If

                ' mReport takes m_Report whatever GetReport returned.
                mReport = objReport.m_Report
            End If

            ' Only a loaded report is bound. When GetReport failed, mReport is returned unbound.
            If pIsDirectReport Then
                blndata = True

                mReport.Database.Tables(0).SetDataSource(rsSubReport)

                ' Bound only for the full report. There is no Try here, so a failure goes to
                ' LANVOVEXError.
                If pISForDiffAmtOnly = 0 Then
                    mReport.Subreports("rptBalanceTally").Database.Tables(0).SetDataSource(rsPayOrder)
                End If

                Try
                    Dim mstDate, mStbrDate As String, mdateObj As Object
                    If showsecondDate Then
                        If objReport.mByteReportType <> EnumClass.ReportTypeEnum.NormalBS Then
                            mstDate = "select  regionDate from RegionDateMst where englishdate = '" & GetDateStringForSQL(pWorkingDate, False) & "'"
                            mdateObj = ExecuteScalar(mstDate, True)
                            If IsNothing(mdateObj) OrElse IsDBNull(mdateObj) Then
                                mStbrDate = ""
                            Else
                                mStbrDate = " Region Date ( " & mdateObj & " ) "
                            End If
                        End If
                    End If
                    With mReport.ReportDefinition
                        Dim txtAcName As CrystalDecisions.CrystalReports.Engine.TextObject
                        txtAcName = CType(.Areas("Area1").Sections(0).ReportObjects("Text19"), CrystalDecisions.CrystalReports.Engine.TextObject)
                        txtAcName.Text = pblBankName & " " & pblBranchName & "  " & pblCityName

                        ' The title wording follows the chosen report, with or without "With
                        ' Difference", and the same 9999 rule for the branch prefix.
                        If pISForDiffAmtOnly = 1 Then
                            If pBranchCode = 9999 Then
                                CType(.Areas("Area1").Sections(0).ReportObjects("Text20"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Master VS GL Balance Tally With Difference report As On date " & pWorkingDate & mStbrDate
                            Else
                                CType(.Areas("Area1").Sections(0).ReportObjects("Text20"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Branch : " & pBranchCode & " Master VS GL Balance Tally With Difference report As On date " & pWorkingDate & mStbrDate
                            End If
                        Else
                            If pBranchCode = 9999 Then
                                CType(.Areas("Area1").Sections(0).ReportObjects("Text20"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Master VS GL Balance Tally report As On date " & pWorkingDate & mStbrDate
                            Else
                                CType(.Areas("Area1").Sections(0).ReportObjects("Text20"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Branch : " & pBranchCode & " Master VS GL Balance Tally report As On date " & pWorkingDate & mStbrDate
                            End If
                        End If

                        CType(.Areas("Area1").Sections(0).ReportObjects("Text22"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User : " & Trim(pUserID) & "/" & Trim(Str(pTerminalId))
                    End With


                Catch Exp As Exception

                    ' it blocked at open crystal.
                End Try
            End If
            ' Returns the caller's own report when pIsDirectReport was True on entry.
            Return mReport
        Catch Exp As Exception

            Throw LANVOVEXError(Exp, "GetMasterVsBalanceTallyReportRsDataCenter", gModuleName, True)
        Finally
            ' Oracle never assigns tmpName1 or tmpName2. A Nothing string compares equal to "" in
            ' VB, so those drops are skipped there.
            If GLHeadtable <> "" Then DropTableExist(GLHeadtable, True)
            If tmpName1 <> "" Then DropTableExist(tmpName1, True)
            If tmpName2 <> "" Then DropTableExist(tmpName2, True)

            ' References are dropped without Clear or Dispose, unlike the Finally in the other
            ' tally method.
            rsSubRptOD = Nothing
            rsAcType = Nothing
            rsGLAcs = Nothing
            OtBlRs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Account 0 returns 0 without a query. Branch 9999 or 0 and below reads GLPL clear balance;
    ''' any other branch reads BranchGLPL closing balance for that branch. No row gives 0.
    ''' </summary>
    Private Function GetAccountBalance(ByVal dblAcNo As Double, ByVal pBranchCode As Int32, Optional ByVal pCloseConn As Boolean = True) As Decimal
        Dim stSQL As String, rtnRs As DataTable
        Try
            ' Account 0 short-circuits, which is why callers map NULL GL numbers to 0 before
            ' calling.
            If dblAcNo = 0 Then Return 0
            ' The provider's null function comes from GetIsNullForSQL, so a NULL balance reads as
            ' 0.
            stSQL = "select " & GetIsNullForSQL() & "(clearbalance,0) from glpl where acno=" & dblAcNo

            If (pBranchCode <> 9999 And pBranchCode > 0) Then
                ' For example, account 1200 with branch 5 reads closingbalance from the BranchGLPL
                ' row for account 1200 and branch 5.
                stSQL = "select " & GetIsNullForSQL() & "(closingbalance,0) from branchglpl where acno=" & dblAcNo & " and branchcode=" & pBranchCode
            End If

            rtnRs = New DataTable

            ' pCloseConn is passed through, so the data-center method can pass False and keep its
            ' # tables alive.
            rtnRs = OpenDataTable(stSQL, TableName, pCloseConn)
            ' Only the first row is read, and CDec converts its Object value to Decimal.
            If rtnRs.Rows.Count > 0 Then GetAccountBalance = CDec(rtnRs.Rows(0)(0)) : Exit Function
            ' No row, for example a GL account with no BranchGLPL entry for the branch, gives 0.
            GetAccountBalance = 0

        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetAccountBalance", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Account 0 returns "" without a query. Appending "" turns a NULL name into an empty string.
    ''' </summary>
    Private Function GetAccountName(ByVal dblAcNo As Double, Optional ByVal pCloseConn As Boolean = True) As String
        Dim stSQL As String, rtnRs As DataTable
        Try
            If dblAcNo = 0 Then Return ""
            ' Reads the name column of the Accounts row for that account number.
            stSQL = "select name from accounts where acno=" & dblAcNo

            rtnRs = New DataTable
            ' pCloseConn is passed through, as in GetAccountBalance.
            rtnRs = OpenDataTable(stSQL, TableName, pCloseConn)
            If rtnRs.Rows.Count > 0 Then GetAccountName = rtnRs.Rows(0)(0) & "" : Exit Function
            ' No matching account gives "".
            GetAccountName = ""
        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetAccountName", gModuleName, True)
        End Try
    End Function
End Class
