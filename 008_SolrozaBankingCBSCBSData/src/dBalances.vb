' Reads and writes the daily balance history kept in the Balances table, plus the per-deposit
' FDBalances snapshot and the quarter-end Interest7Balances snapshot. BalTransferFromAccounts
' writes the day's rows from the account master tables, and the Get methods read those rows back.
' Every query is built as a SQL string, and where the syntax differs it is branched on DBType: nvl
' and rownum for Oracle, isnull and top 1 otherwise. Most balance lookups use the same three-step
' fallback: the row for the exact date, else the earliest later row's opening balance, else a
' value from a master table. Dates are embedded as text through SQLDATEFORMAT(False) or
' GetDateStringForSQL, and results come back through OpenDataTable or ExecuteScalar.
Imports Solroza.Banking.CBS.Enums
''' <summary>
''' Data access for the Balances history table and the related balance snapshots. Every public
''' method rethrows errors through LANVOVEXError, tagged with its own name and gModuleName.
''' </summary>
Public Class dBalances
    Inherits DataCommon
    ''' <summary>
    ''' Used as the name of the DataTable that OpenDataTable returns in most read methods here.
    ''' </summary>
    Private Const TableName As String = "Balances"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBalances"
    ''' <summary>
    ''' Returns the balance at the end of pDate for one account and branch by running one scalar
    ''' query that tries three sources in turn. First is the Balances closing balance on pDate. Next
    ''' is the opening balance of the earliest Balances row after pDate. Last is the live balance
    ''' from a master table. For example, with no row on the 10th and a row on the 12th opening at
    ''' 500, the result is 500.
    ''' </summary>
    Public Function GetClosingBalForTheGivenDate(ByVal pAcno As Double, ByVal pDate As Date, ByVal pBranchCode As Integer) As Decimal
        Dim tblM As New DataTable
        Try
            Dim mSQLQuery As String
            Dim mObj As Object

            Dim sTblName As String = "accountmaster"
            Dim sFieldName As String = "clearbalance"

            ' Chooses the master table for the last fallback step. If CStr of the account number
            ' begins with 9999 and the branch is not 9999, closingbalance is read from branchglpl.
            ' If the branch is 9999, clearbalance is read from glpl. All other accounts use
            ' accountmaster.clearbalance.
            If Val(Left(CStr(pAcno), 4)) = 9999 Then
                If pBranchCode <> 9999 Then
                    sTblName = "branchglpl"
                    sFieldName = "closingbalance"
                Else
                    sFieldName = "clearbalance"
                    sTblName = "glpl"
                End If
            End If

            ' Oracle has no top 1, so the earliest later row is taken by ordering in a subquery
            ' and keeping rownum < 2, selected from dual.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                mSQLQuery = "select nvl((select closingbalance from balances where acno=" & pAcno & " and branchcode=" & pBranchCode & " and trndate='" & pDate.ToString(SQLDATEFORMAT(False)) & "'), nvl((select * from (select openingbalance from balances where acno=" & pAcno & " and branchcode=" & pBranchCode & " and trndate>'" & pDate.ToString(SQLDATEFORMAT(False)) & "' order by trndate)where rownum < 2),(select " & sFieldName & " from " & sTblName & " where acno=" & pAcno & " and branchcode=" & pBranchCode & "))) clbal from dual"
            Else
                mSQLQuery = "select clbal=isnull((select closingbalance from balances where acno=" & pAcno & " and branchcode=" & pBranchCode & " and trndate='" & pDate.ToString(SQLDATEFORMAT(False)) & "'), " & _
                 "isnull((select top 1 openingbalance from balances where acno=" & pAcno & " and branchcode=" & pBranchCode & " and trndate>'" & pDate.ToString(SQLDATEFORMAT(False)) & "' order by trndate)," & _
                 "(select " & sFieldName & " from " & sTblName & " where acno=" & pAcno & " and branchcode=" & pBranchCode & ")))"
            End If
            mObj = ExecuteScalar(mSQLQuery, True)
            ' If all three sources are empty, the nested nvl/isnull yields NULL, and the method
            ' returns 0 rather than failing the Decimal conversion.
            If IsNothing(mObj) OrElse IsDBNull(mObj) Then
                Return 0
            End If
            Return mObj
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClosingBalForTheGivenDate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists the stored closing balances of one account and branch for each date in the inclusive
    ''' range that has a Balances row, ordered by date, with the account name joined in from
    ''' accounts. Dates with no row are simply absent.
    ''' </summary>
    Public Function GetClosingBalanceForDates(ByVal pAcno As Double, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pBranchCode As Integer) As DataTable
        Try
            Dim mSqlQuery As String
            mSqlQuery = "select a.acno,name,b.trndate,b.closingbalance from accounts a,balances b where b.acno=" & pAcno & " and b.branchcode=" & pBranchCode & " and a.acno=b.acno and trndate between '" & pFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & pToDate.ToString(SQLDATEFORMAT(False)) & "' order by trndate"
            GetClosingBalanceForDates = OpenDataTable(mSqlQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClosingBalanceForDates", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' When sQuery is blank, the lookup query is built and written back into sQuery because it is
    ''' ByRef, so the caller can see or reuse it. When sQuery is not blank, it is run as given, and
    ''' dblAcNo and vTrnDate play no part in the result.
    ''' </summary>
    Public Function GetRecord(ByVal dblAcNo As Double, ByVal vTrnDate As Date, Optional ByRef sQuery As String = "") As DataTable
        Try
            Dim str As String = ""
            ' Both bounds are exclusive: 9999001000000 itself gets no branch filter, while
            ' 9999001000001 is limited to branch 9999.
            If dblAcNo > 9999001000000 And dblAcNo < 9999002999999.0# Then  'Branch glpl
                str = " and branchcode = 9999 "
            End If

            If sQuery.Trim = "" Then sQuery = dbHelper.GetSelectQuery("balances") & " where acno = " & dblAcNo & " and trndate = '" & vTrnDate.ToString(SQLDATEFORMAT(False)) & "'" & str

            GetRecord = OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Saves the caller's edited table through UpdateDataTable and returns its result, so False
    ''' means the base helper reported the update as unsuccessful. An exception is rethrown, not
    ''' turned into False.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            If UpdateDataTable(dt, True) Then
                InsertUpdateRecord = True
            Else
                InsertUpdateRecord = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns a one-column table named openingbalance for the account as of vSTrnDate. On SQL
    ''' Server it uses the three-step fallback: the row on the date, else the earliest later row,
    ''' else the master opening balance chosen by strqry. The Oracle form only takes the earliest
    ''' row on or after vSTrnDate, so it can return no rows when nothing is recorded from that date
    ''' on.
    ''' </summary>
    Public Function GetOpeningBalForSpecificDates(ByVal dblAcNo As Double, ByVal vSTrnDate As Date, ByVal vETrnDate As Date, Optional ByVal iBranchCode As Object = Nothing) As DataTable

        Try
            Dim strbrcode As String = ""
            ' The default fallback is accounts.openingbalance. It is switched to branchglpl only
            ' for account numbers in the ranged group when a branch code is supplied.
            Dim strqry As String = " select openingbalance from accounts where acno=" & dblAcNo
            If dblAcNo > 9999001000000 And dblAcNo < 9999002999999.0# Then  'Branch glpl
                ' Only a missing argument counts as Nothing. Passing 0 gives the filter
                ' "branchcode = 0", not the 9999 default.
                If IsNothing(iBranchCode) Then
                    strbrcode = " and branchcode = 9999 "
                Else
                    strbrcode = " and branchcode = " & iBranchCode
                    strqry = " select openingbalance from branchglpl where branchcode=" & iBranchCode & " and acno=" & dblAcNo
                End If
            End If

            Dim ssql As String
            If IsNothing(vETrnDate) OrElse vETrnDate = Date.MinValue Then vETrnDate = vSTrnDate
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ssql = "select * from (select openingbalance from balances " & _
                 " Where AcNo = " & dblAcNo & strbrcode
                ssql = ssql & " and trndate >= '" & vSTrnDate.ToString(SQLDATEFORMAT(False)) & "'"
                ssql = ssql & " order by trndate ) "
                ssql = ssql & " where rownum<2"

            Else
                ssql = "select openingbalance= isnull((select isnull(openingbalance,0) from balances where acno=" & dblAcNo & strbrcode & " and trndate='" & vSTrnDate.ToString(SQLDATEFORMAT(False)) & "'),  " & _
                         "isnull((select top 1 openingbalance from balances where acno=" & dblAcNo & strbrcode & " and trndate>'" & vSTrnDate.ToString(SQLDATEFORMAT(False)) & "' order by trndate),  (" & strqry & " )))"
            End If
            Return OpenDataTable(ssql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOpeningBalForSpecificDates", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Day-end copy of balances into the history tables. Each step is a separate ExecuteQuery
    ''' call, and an exception stops the remaining steps and is rethrown through LANVOVEXError.
    ''' Returns True only after every step has run.
    ''' </summary>
    Public Function BalTransferFromAccounts(ByRef pTrnDate As Date) As Boolean
        Try
            Dim SqlStr As String
            ' Clears the date's Balances rows first, so a rerun does not leave duplicates. The
            ' inserts below take their date from BranchMaster.workingdate,
            ' DailyTransactions.trndate or bankparameters, not from pTrnDate. The delete therefore
            ' matches the new rows only when those dates equal pTrnDate.
            SqlStr = "Delete Balances Where TrnDate = '" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "'"
            ExecuteQuery(SqlStr, True, 300)

            ' The Oracle path runs its full sequence of steps and leaves at Exit Function. The
            ' statements after its End If form the sequence for other database types.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Adds one row per GLPL account, always under branch 9999, dated with its branch's
                ' workingdate. The closing balance is clearbalance plus pendingclg; for example,
                ' 1000 cleared plus 200 pending gives 1200.
                SqlStr = "Insert into Balances " & _
                 "(Acno, trndate, openingbalance, closingbalance, branchcode) " & _
                 "select distinct a.acno, b.workingdate as TrnDate, nvl(a.openingbalance, 0) as OpeningBalance, " & _
                 "(nvl(m.clearbalance, 0) + nvl(m.pendingclg, 0)) as ClosingBalance, 9999 as BranchCode " & _
                 " from Accounts a, GLPL M, BranchMaster B " & _
                 "Where a.Acno = m.Acno And a.BranchCode = b.Code order by a.acno"
                ExecuteQuery(SqlStr, True, 180)
                ' Adds a row for every account that has a DailyTransactions row. distinct folds
                ' several transactions for one account into one row when the selected values
                ' match. The closing balance here also adds accumulatedint; for example, 5000 + 0
                ' + 300 gives 5300.
                SqlStr = "Insert into Balances " & _
                  "(Acno, trndate, openingbalance, closingbalance, branchcode) " & _
                  "select distinct d.acno, d.trndate, nvl(a.openingbalance,0) as OpeningBalance, " & _
                  "(nvl(m.clearbalance,0) + nvl(m.pendingclg,0)+nvl(m.accumulatedint,0)) as ClosingBalance, a.branchcode as BranchCode " & _
                  " from DailyTransactions D, Accounts a, AccountMaster M  Where d.Acno = a.Acno And d.Acno = m.Acno and a.acno=m.acno order by d.acno"
                ExecuteQuery(SqlStr, True, 180)
                ' Under bank nature 15, the rows just written for basetype 5 accounts with
                ' InterestIndDr 2 and an NPACode above 0 are deleted and written again. The
                ' closing balance this time is clearbalance alone, so the earlier 5300 becomes
                ' 5000. This step must come after the general insert, which it overrides.
                If getBankNature() = 15 Then
                    SqlStr = "Delete Balances Where TrnDate = '" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "' and acno in(select A.acno from accounts a,accountmaster am " & _
                         "where a.acno =am.acno and a.basetype =5 and nvl(am.InterestIndDr,0)=2 and nvl(am.NPACode,0) > 0)"
                    ExecuteQuery(SqlStr, True, 180)
                    SqlStr = "Insert  into Balances (Acno, trndate, openingbalance, closingbalance, " & _
                        "branchcode) select distinct d.acno, d.trndate, " & _
                        "nvl(a.openingbalance,0) as OpeningBalance,(nvl(m.clearbalance,0)) as ClosingBalance, " & _
                        "a.branchcode as BranchCode from DailyTransactions D, Accounts a, AccountMaster M " & _
                        "Where d.Acno = a.Acno And d.Acno = m.Acno and a.acno=m.acno and a.basetype=5 and nvl(m.InterestIndDr,0)=2 and nvl(m.NPACode,0) > 0 order by d.acno"
                    ExecuteQuery(SqlStr, True, 180)
                End If

                ' For accounts whose type has basetype 6 and that have a transaction with status
                ' 0, authorised 1 and type 0 through 26, the closing balance is summed across all
                ' of the account's depositmaster rows. For example, deposit 10000, interest 500,
                ' interest paid 200 and tax 50 give 10000 + 500 - 200 - 50 = 10250. The date comes
                ' from the first bankparameters row.
                SqlStr = "Insert into Balances " & _
                    "(Acno, trndate, openingbalance, closingbalance, branchcode) " & _
                    "select a.acno,(select workingdate from bankparameters where rownum < 2), " & _
                    " nvl(a.openingbalance,0),   " & _
                    " (select nvl(sum(depositamount),0) - nvl(sum(PartWithdrawal),0) " & _
                    "  + nvl(sum(InterestAmount),0) - nvl(sum(PartwithdrawalDue),0)  " & _
                    "  - (nvl(sum(InterestPaid),0) - nvl(sum(PartwithdrawalPaid),0)) " & _
                    "  - (nvl(sum(CummulativeTax),0) - nvl(sum(PartwithdrawalTax),0)) " & _
                    "  + nvl(sum(ExcessInterest),0) as closingbalance   " & _
                    " from depositmaster where depositmaster.acno = a.acno), a.branchcode as BranchCode " & _
                    " from accounts a ,accounttype t where a.actype = t.code and UPPER(a.currencycode)=UPPER(t.currencycode) and t.basetype = 6 " & _
                    "and a.acno in (select distinct acno from dailytransactions  where status = 0 and authorised = 1 and type between 0 and 26) "
                ExecuteQuery(SqlStr, True, 180)

                ' FDBalances holds one row per deposit. It is cleared for pTrnDate and refilled
                ' with pTrnDate written in as a literal.
                SqlStr = "delete from fdbalances where trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "'"
                ExecuteQuery(SqlStr, True, 180)
                ' A deposit is copied only if a qualifying transaction exists for its own acno and
                ' depositnumber. NetInterest is (interest - part-withdrawal due) - (interest paid
                ' - part-withdrawal paid); for example, (500 - 50) - (200 - 20) = 270. NetTax is
                ' cumulative tax minus part-withdrawal tax. The closing balance subtracts every
                ' withdrawal, paid and tax column and adds excess interest.
                SqlStr = "insert into FDBalances(acno,depositnumber,trndate,branchcode,depositamount,interestamount,interestpaid,closingbalance,netinterest,nettax,PartWithdrawal,PartWithdrawalDue,PartWithdrawalPaid,PartWithdrawalTax,CummulativeTax) " & _
                            "select d.acno,d.depositnumber, '" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "', d.branchcode,d.depositamount,nvl(d.interestamount,0),nvl(d.interestpaid,0), " & _
                            "(nvl(d.depositamount,0)-nvl(d.partwithdrawal,0)+nvl(d.interestamount,0)-nvl(d.partwithdrawaldue,0)-nvl(d.interestpaid,0) " & _
                            "-nvl(d.partwithdrawalpaid,0)-nvl(d.cummulativetax,0)-nvl(d.partwithdrawaltax,0)+nvl(d.excessinterest,0)) as closingbalance, " & _
                            "(nvl(d.InterestAmount,0)-nvl(d.PartwithdrawalDue,0))-(nvl(d.Interestpaid,0)-nvl(d.PartwithdrawalPaid,0)) NetInterest, " & _
                            "(nvl(d.CummulativeTax,0)-nvl(d.PartwithdrawalTax,0)) NetTax, " & _
                            " nvl(d.PartWithdrawal,0),nvl(d.PartWithdrawalDue,0),nvl(d.PartWithdrawalPaid,0),nvl(d.PartWithdrawalTax,0),nvl(d.CummulativeTax,0) " & _
                            "from depositmaster d where d.acno in (select distinct d1.acno from dailytransactions d1 " & _
                            "where d1.acno=d.acno and d1.depositnumber=d.depositnumber and nvl(d1.status,0)=0 and d1.authorised=1 and d1.type between 0 and 26)"
                ExecuteQuery(SqlStr, True, 180)

                ' Only under bank nature 11 and on a date IsQuarterEndDate accepts, the date's
                ' Interest7Balances rows are replaced. The rows cover every basetype 4 or 5
                ' account whose status is not 9. The insert has no column list, so the selected
                ' values must stay in the table's column order. GetQuarterEndInterestInd7Bal reads
                ' these rows back.
                If getBankNature() = 11 Then
                    If IsQuarterEndDate(pTrnDate) Then
                        SqlStr = "delete from Interest7Balances where trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "'"
                        ExecuteQuery(SqlStr, True, 180)
                        SqlStr = "Insert into Interest7Balances select am.acno,'" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "',nvl(am.interestind7,0),nvl(am.penalinterestind7,0),0,nvl(UnrecoverCharg,0) as pendingcharges,nvl(Insurancechg,0) as Insurancechg,nvl(NPAInterest,0) as NPAInterest " & _
                                " from  AccountMaster  am,accounts a  Where am.Acno = a.Acno and a.basetype in(4,5) and a.status <> 9 " & _
                                "order by am.acno"
                        ExecuteQuery(SqlStr, True, 180)
                    End If
                End If
                BalTransferFromAccounts = True
                Exit Function
            End If
            SqlStr = "Insert into Balances " & _
             "(Acno, trndate, openingbalance, closingbalance, branchcode) " & _
             "select distinct a.acno, b.workingdate as TrnDate, isnull(a.openingbalance, 0) as OpeningBalance, " & _
             "(isnull(m.clearbalance, 0) + isnull(m.pendingclg, 0)) as ClosingBalance, 9999 as BranchCode " & _
             " from Accounts a, GLPL M, BranchMaster B " & _
             "Where a.Acno = m.Acno And a.BranchCode = b.Code order by a.acno"
            ExecuteQuery(SqlStr, True, 300)
            ' A missing ACCUMSTAFFIINT key becomes an empty string through the & "", and it
            ' selects the Else form, which adds accumulatedint. Only the value "1" leaves
            ' accumulatedint out of the closing balance.
            If (CStr(System.Configuration.ConfigurationManager.AppSettings("ACCUMSTAFFIINT") & "").ToUpper = "1") Then
                SqlStr = "Insert into Balances " & _
                  "(Acno, trndate, openingbalance, closingbalance, branchcode) " & _
                  "select distinct d.acno, d.trndate, isnull(a.openingbalance,0) as OpeningBalance, " & _
                  "(isnull(m.clearbalance,0) + isnull(m.pendingclg,0)) as ClosingBalance, a.branchcode as BranchCode " & _
                  " from DailyTransactions D, Accounts a, AccountMaster M  Where d.Acno = a.Acno And d.Acno = m.Acno and a.acno=m.acno order by d.acno "
            Else
                SqlStr = "Insert into Balances " & _
                  "(Acno, trndate, openingbalance, closingbalance, branchcode) " & _
                  "select distinct d.acno, d.trndate, isnull(a.openingbalance,0) as OpeningBalance, " & _
                  "(isnull(m.clearbalance,0) + isnull(m.pendingclg,0)+isnull(m.accumulatedint,0)) as ClosingBalance, a.branchcode as BranchCode " & _
                  " from DailyTransactions D, Accounts a, AccountMaster M  Where d.Acno = a.Acno And d.Acno = m.Acno and a.acno=m.acno order by d.acno"
            End If
            ExecuteQuery(SqlStr, True, 300)
            ' Same override as the Oracle path: these accounts are rewritten with clearbalance
            ' alone, after the general insert.
            If getBankNature() = 15 Then
                SqlStr = "Delete Balances Where TrnDate = '" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "' and acno in(select A.acno from accounts a,accountmaster am " & _
                     "where a.acno =am.acno and a.basetype =5 and isnull(am.InterestIndDr,0)=2 and isnull(am.NPACode,0) > 0)"
                ExecuteQuery(SqlStr, True, 180)
                SqlStr = "Insert  into Balances (Acno, trndate, openingbalance, closingbalance, " & _
                    "branchcode) select distinct d.acno, d.trndate, " & _
                    "isnull(a.openingbalance,0) as OpeningBalance,(isnull(m.clearbalance,0)) as ClosingBalance, " & _
                    "a.branchcode as BranchCode from DailyTransactions D, Accounts a, AccountMaster M " & _
                    "Where d.Acno = a.Acno And d.Acno = m.Acno and a.acno=m.acno and a.basetype=5 and isnull(m.InterestIndDr,0)=2 and isnull(m.NPACode,0) > 0 order by d.acno"
                ExecuteQuery(SqlStr, True, 180)
            End If

            ' Same deposit-account summation as the Oracle path, with the first bankparameters row
            ' supplying the date and an inner join to accounttype on type and currency.
            SqlStr = "Insert into Balances " & _
                 "(Acno, trndate, openingbalance, closingbalance, branchcode) " & _
                 "select a.acno,(select top 1 workingdate from bankparameters), " & _
                 " isnull(a.openingbalance,0),   " & _
                 " (select isnull(sum(depositamount),0) - isnull(sum(PartWithdrawal),0) " & _
                 "  + isnull(sum(InterestAmount),0) - isnull(sum(PartwithdrawalDue),0)  " & _
                 "  - (isnull(sum(InterestPaid),0) - isnull(sum(PartwithdrawalPaid),0)) " & _
                 "  - (isnull(sum(CummulativeTax),0) - isnull(sum(PartwithdrawalTax),0)) " & _
                 "  + isnull(sum(ExcessInterest),0) as closingbalance   " & _
                 " from depositmaster where depositmaster.acno = a.acno), a.branchcode as BranchCode " & _
                 " from accounts a inner join accounttype t on a.actype = t.code and a.currencycode=t.currencycode where t.basetype = 6 " & _
                 "and a.acno in (select distinct acno from dailytransactions  where status = 0 and authorised = 1 and type between 0 and 26) "
            ExecuteQuery(SqlStr, True, 300)
            ' Per-deposit snapshot for this date, replaced as a whole, with the same formulas as
            ' the Oracle path.
            SqlStr = "delete from fdbalances where trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "'"
            ExecuteQuery(SqlStr, True, 300)
            SqlStr = "insert into FDBalances(acno,depositnumber,trndate,branchcode,depositamount,interestamount,interestpaid,closingbalance,netinterest,nettax,PartWithdrawal,PartWithdrawalDue,PartWithdrawalPaid,PartWithdrawalTax,CummulativeTax) " & _
                        "select d.acno,d.depositnumber, '" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "', d.branchcode,d.depositamount,isnull(d.interestamount,0),isnull(d.interestpaid,0), " & _
                        "(isnull(d.depositamount,0)-isnull(d.partwithdrawal,0)+isnull(d.interestamount,0)-isnull(d.partwithdrawaldue,0)-isnull(d.interestpaid,0) " & _
                        "-isnull(d.partwithdrawalpaid,0)-isnull(d.cummulativetax,0)-isnull(d.partwithdrawaltax,0)+isnull(d.excessinterest,0)) as closingbalance, " & _
                        "NetInterest=(IsNull(d.InterestAmount,0)-IsNull(d.PartwithdrawalDue,0))-(IsNull(d.Interestpaid,0)-IsNull(d.PartwithdrawalPaid,0)), " & _
                        "NetTax=(IsNull(d.CummulativeTax,0)-IsNull(d.PartwithdrawalTax,0))," & _
                        " isnull(PartWithdrawal,0),isnull(PartWithdrawalDue,0),isnull(PartWithdrawalPaid,0),isnull(PartWithdrawalTax,0),isnull(CummulativeTax,0) " & _
                        " from depositmaster d where d.acno in (select distinct d1.acno from dailytransactions d1 " & _
                        "where d1.acno=d.acno and d1.depositnumber=d.depositnumber and IsNull(d1.status,0)=0 and d1.authorised=1 and d1.type between 0 and 26)"
            ExecuteQuery(SqlStr, True, 300)

            ' Quarter-end Interest7Balances snapshot for bank nature 11, in the same positional
            ' column order as the Oracle path.
            If getBankNature() = 11 Then
                If IsQuarterEndDate(pTrnDate) Then
                    SqlStr = "delete from Interest7Balances where trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "'"
                    ExecuteQuery(SqlStr, True, 180)
                    SqlStr = "Insert into Interest7Balances select am.acno,'" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "',isnull(am.interestind7,0),isnull(am.penalinterestind7,0),0,isnull(UnrecoverCharg,0) as pendingcharges,isnull(Insurancechg,0) as Insurancechg,isnull(NPAInterest,0) as NPAInterest " & _
                            " from  AccountMaster  am,accounts a  Where am.Acno = a.Acno and a.basetype in(4,5) and a.status <> 9 " & _
                            "order by am.acno"
                    ExecuteQuery(SqlStr, True, 180)
                End If
            End If

            BalTransferFromAccounts = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "BalTransferFromAccounts", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the opening balance as of pAsOn. It tries the Balances row on pAsOn, then the
    ''' earliest later row, then accounts.openingbalance. The last step is used only if the
    ''' account's opening date is not pAsOn. An account opened on pAsOn with no Balances rows
    ''' therefore yields NULL, which Val turns into 0.
    ''' </summary>
    Public Function GetOpBalOnDate(ByVal pAcno As Double, ByVal pAsOn As Date, Optional ByVal pBrCode As Integer = 0) As Decimal
        Dim tblM As New DataTable
        Try
            Dim mSQLQuery As String
            Dim mObj As Object
            Dim str As String = ""
            If pAcno > 9999001000000 And pAcno < 9999002999999.0# Then  'Branch glpl
                str = " and branchcode = 9999 "
            End If
            ' A non-zero pBrCode replaces the 9999 filter set just above rather than adding to it.
            If pBrCode <> 0 Then
                str = " and BranchCode = " & pBrCode
            End If
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                mSQLQuery = "select nvl((select nvl(openingbalance,0) from balances where acno=" & pAcno & str & " and trndate='" & pAsOn.ToString(SQLDATEFORMAT(False)) & "'),  nvl((select * from (select openingbalance from balances where acno=" & pAcno & str & " and trndate>'" & pAsOn.ToString(SQLDATEFORMAT(False)) & "' order by trndate)where rownum < 2), " & _
                        " (select openingbalance from accounts a where a.acno=" & pAcno & " and a.openingdate<>'" & pAsOn.ToString(SQLDATEFORMAT(False)) & "' ))) closingbalance from dual"
            Else
                mSQLQuery = "select closingbalance= isnull((select isnull(openingbalance,0) from balances where acno=" & pAcno & str & " and trndate='" & pAsOn.ToString(SQLDATEFORMAT(False)) & "'), " & _
                " isnull((select top 1 openingbalance from balances where acno=" & pAcno & str & " and trndate>'" & pAsOn.ToString(SQLDATEFORMAT(False)) & "' order by trndate), " & _
                " (select openingbalance from accounts a where a.acno=" & pAcno & " and a.openingdate<>'" & pAsOn.ToString(SQLDATEFORMAT(False)) & "' )))"
            End If
            tblM = OpenDataTable(mSQLQuery, TableName, True)
            ' Rows.Count is used as a Boolean, so any non-zero count is true. If no row comes
            ' back, the function returns its default of 0.
            If tblM.Rows.Count Then
                GetOpBalOnDate = Val(tblM.Rows(0).Item("closingbalance").ToString)
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOpBalOnDate", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns every Balances column for the account over the inclusive date range. Ranged account
    ''' numbers are limited to branch 9999. No order is requested, so callers should not rely on row
    ''' order.
    ''' </summary>
    Public Function GetRecordsForAcNoPeriod(ByVal pAcno As Double, ByVal pStartDate As Date, ByVal pEndDate As Date) As DataTable
        Dim mBrCode As String = ""
        Dim mSQLQuery As String
        Try
            If pAcno > 9999001000000 And pAcno < 9999002999999.0# Then  'Branch glpl
                mBrCode = " and branchcode = 9999 "
            End If
            mSQLQuery = dbHelper.GetSelectQuery("balances") & " where acno = " & pAcno & mBrCode & " and (trndate between '" & pStartDate.ToString(SQLDATEFORMAT(False)) & "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "') "
            GetRecordsForAcNoPeriod = OpenDataTable(mSQLQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForAcNoPeriod", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Loads the account's rows in the inclusive range, with no branch filter, and takes the
    ''' smallest closing or opening balance with DataTable.Compute. For example, closings of 100, 80
    ''' and 120 give 80. Only dates that have rows are considered, and an empty range returns 0.
    ''' </summary>
    Public Function GetMinBalForAcNoPeriod(ByVal pAcno As Double, ByVal pStartDate As Date, ByVal pEndDate As Date, Optional ByVal mIsForOpeningBalance As Boolean = False) As Decimal
        Dim tblM As New DataTable
        Dim mSQLQuery As String
        Try
            mSQLQuery = dbHelper.GetSelectQuery("balances") & " where acno = " & pAcno & " and (trndate between '" & pStartDate.ToString(SQLDATEFORMAT(False)) & "'  and '" & pEndDate.ToString(SQLDATEFORMAT(False)) & "') "
            tblM = OpenDataTable(mSQLQuery, TableName, True)

            If tblM.Rows.Count Then
                If mIsForOpeningBalance Then
                    GetMinBalForAcNoPeriod = Val(tblM.Compute("Min(OpeningBalance)", "").ToString)
                Else
                    GetMinBalForAcNoPeriod = Val(tblM.Compute("Min(ClosingBalance)", "").ToString)
                End If
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMinBalForAcNoPeriod", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Picks accounts in the number range whose status is not 9, that are unauthorised or have a
    ''' null flag, and that were opened in the given window. Accounts already in lotterygeneration
    ''' for the same from/to dates are skipped. For each account, clbal is worked out from Balances
    ''' over the period, and the number of units is counted from clbal.
    ''' </summary>
    Public Function GetRsForLottery(ByVal pFromAcNo As Double, ByVal pToAcNo As Double, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pAcOpenFromDate As Date, ByVal pAcOpenToDate As Date) As DataTable
        Dim mSqlStr As String

        Try
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' clbal is the minimum closing balance if the earliest row falls on pFromDate;
                ' otherwise it is the lesser of the minimum opening and minimum closing balances.
                ' With no rows, both minimums are NULL, the comparison fails, and nvl falls back
                ' to accounts.openingbalance. Units are floor((clbal × account currency notrate) /
                ' (amountperunit × unit currency notrate)); for example, floor(10500 × 1 / (1000 ×
                ' 1)) = 10.
                mSqlStr = "select b1.acno,b1.name,b1.clbal,Floor((b1.clbal*b1.notrate)/(b1.amountperunit*c.notrate)) as noofunits, b1.notrate as acnonotrate,c.notrate as unitccynotrate,b1.amountperunit,b1.currencyforamtperunit " & _
                "From ( " & _
                "select a.acno,a.name, nvl(case when min(b.trndate)='" & pFromDate.ToString(SQLDATEFORMAT(False)) & "' then min(b.closingbalance) else " & _
                "case when min(b.openingbalance)<min(b.closingbalance) then min(b.openingbalance) else min(b.closingbalance) end end,min(a.openingbalance)) clbal, " & _
                "c.notrate , a1.amountperunit, a1.currencyforamtperunit from accounts a LEFT OUTER JOIN balances b ON a.acno=b.acno and b.trndate between '" & pFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & pToDate.ToString(SQLDATEFORMAT(False)) & "',currency c,accounttype a1 where a.acno between " & pFromAcNo & " and " & pToAcNo & " and nvl(a.status,0)<>9 and " & _
                "(a.authorised=0 or a.authorised is null) and UPPER(a.currencycode)=UPPER(c.code) and UPPER(a.currencycode)=UPPER(a1.currencycode) and " & _
                "a.actype=a1.code and a.openingdate between '" & pAcOpenFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & pAcOpenToDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                "group by b.acno,a.acno,a.name,c.NotRate,a1.amountperunit,a1.currencyforamtperunit )b1,currency c " & _
                "Where b1.currencyforamtperunit = c.Code and b1.acno not in (select acno from lotterygeneration where fromdate='" & pFromDate.ToString(SQLDATEFORMAT(False)) & "' and todate='" & pToDate.ToString(SQLDATEFORMAT(False)) & "') order by b1.acno"
            Else
                mSqlStr = "select b1.acno,b1.name,b1.clbal,Floor((b1.clbal*b1.notrate)/(b1.amountperunit*c.notrate)) as noofunits, b1.notrate as acnonotrate,c.notrate as unitccynotrate,b1.amountperunit,b1.currencyforamtperunit " & _
                "From ( " & _
                "select a.acno,a.name, clbal=isnull(case when min(b.trndate)='" & pFromDate.ToString(SQLDATEFORMAT(False)) & "' then min(b.closingbalance) else " & _
                "case when min(b.openingbalance)<min(b.closingbalance) then min(b.openingbalance) else min(b.closingbalance) end end,min(a.openingbalance)), " & _
                "c.notrate , a1.amountperunit, a1.currencyforamtperunit from accounts a LEFT OUTER JOIN balances b ON a.acno=b.acno and b.trndate between '" & pFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & pToDate.ToString(SQLDATEFORMAT(False)) & "',currency c,accounttype a1 where a.acno between " & pFromAcNo & " and " & pToAcNo & " and IsNull(a.status,0)<>9 and " & _
                "(a.authorised=0 or a.authorised is null) and a.currencycode=c.code and a.currencycode=a1.currencycode and " & _
                "a.actype=a1.code and a.openingdate between '" & pAcOpenFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & pAcOpenToDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                "group by b.acno,a.acno,a.name,c.NotRate,a1.amountperunit,a1.currencyforamtperunit )b1,currency c " & _
                "Where b1.currencyforamtperunit = c.Code and b1.acno not in (select acno from lotterygeneration where fromdate='" & pFromDate.ToString(SQLDATEFORMAT(False)) & "' and todate='" & pToDate.ToString(SQLDATEFORMAT(False)) & "') order by b1.acno"
            End If
            ' An empty table name is passed, since this result set is not the Balances layout.
            GetRsForLottery = OpenDataTable(mSqlStr, "", True)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForLottery", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Rows are ordered by ascending trndate, so the single row taken is the oldest Balances row
    ''' before pStartDate, not the latest. There is no branch filter. A NULL value or no row gives
    ''' 0.
    ''' </summary>
    Public Function GetOpBalAsDate(ByVal pAcno As Double, ByVal pStartDate As Date) As Decimal
        Dim mDTable As DataTable
        Try
            Dim mSelectString As String
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                mSelectString = " SElect * From (select  OpeningBalance from Balances  Where Acno = " & pAcno & _
                    " and  TrnDate < '" & pStartDate.ToString(SQLDATEFORMAT(False)) & "' Order by  TrnDate) Where RowNum < 2  "
            Else
                mSelectString = " select Top 1   OpeningBalance from Balances  Where Acno = " & pAcno & _
                  " and  TrnDate < '" & pStartDate.ToString(SQLDATEFORMAT(False)) & "' Order by  TrnDate "
            End If

            mDTable = OpenDataTable(mSelectString, TableName, True)
            If Not mDTable Is Nothing Then
                If mDTable.Rows.Count > 0 Then
                    GetOpBalAsDate = IIf(IsDBNull(mDTable.Rows(0)(0)), 0, mDTable.Rows(0)(0))
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOpBalAsDate", gModuleName, True)
        Finally
            ' The table is cleared and disposed whether the lookup succeeded or threw.
            If Not mDTable Is Nothing Then
                mDTable.Clear()
                mDTable.Dispose() : mDTable = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sums the amounts of type 21 or 26 monthlytransactions dated strictly before pAsOn, with
    ''' status 0 or null and authorised 1. Setting pBrCode limits the sum to one branch. When
    ''' nothing matches, SUM is NULL and Val of its empty text gives 0.
    ''' </summary>
    Public Function GetRDInterestAsOnDate(ByVal pAcno As Double, ByVal pAsOn As Date, Optional ByVal pBrCode As Integer = 0) As Decimal
        Dim tblM As New DataTable
        Dim str As String
        Try
            With Me
                Dim mSQLQuery As String
                str = ""
                If pBrCode <> 0 Then
                    str = " and BranchCode = " & pBrCode
                End If
                mSQLQuery = "select sum(amount) InterestAmount from monthlytransactions where acno=" & pAcno & str & " and trndate<'" & .GetDateStringForSQL(pAsOn, False) & "' and (type=21 or type=26) and " & .GetIsNullForSQL & "(status,0) = 0 and authorised = 1 "
                tblM = OpenDataTable(mSQLQuery, TableName, True)
                If tblM.Rows.Count Then
                    GetRDInterestAsOnDate = Val(tblM.Rows(0)("InterestAmount").ToString)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRDInterestAsOnDate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Adds the five Interest7Balances amounts for the account on dtTrnDate; for example, 100 + 20
    ''' + 5 + 0 + 10 = 135. Each amount is null-guarded through GetIsNullForSQL. When there is no
    ''' row, ExecuteScalar returns Nothing and 0 is returned.
    ''' </summary>
    Public Function GetQuarterEndInterestInd7Bal(ByVal dblAcno As Double, ByVal dtTrnDate As Date) As Decimal
        Dim mObj As Object
        Try
            Dim sSql As String
            sSql = "select " & GetIsNullForSQL() & "(interestind7,0) + " & GetIsNullForSQL() & "(interestind7penal,0)  + " & GetIsNullForSQL() & "(PendingCharges,0) + " & GetIsNullForSQL() & "(Insurance,0) + " & GetIsNullForSQL() & "(NPAInt,0) as Int7Bal from Interest7Balances " & _
                   " where acno=" & dblAcno & " and trndate ='" & dtTrnDate.ToString(SQLDATEFORMAT(False)) & "'"
            mObj = ExecuteScalar(sSql, True)
            If IsNothing(mObj) Then
                Return 0
            Else
                Return mObj
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetQuarterEndInterestInd7Bal", gModuleName, True)
        Finally : mObj = Nothing : End Try
    End Function

    ''' <summary>
    ''' Sums type 26 amounts with CrDr above 3 from MonthlyTrnView before dtrnDate. Because the SUM
    ''' is wrapped in isnull/nvl, it returns 0 instead of NULL when nothing matches. For the default
    ''' base type 5, the query also applies a fixed lower bound on trndate.
    ''' </summary>
    Public Function GetTrnForBalforBMA(ByVal dblacno As Double, ByVal dtrnDate As Date, Optional ByVal mBaseType As Integer = 5) As Decimal
        Dim mObj As Object
        Dim mSqlStr As String
        Try
            If mBaseType = 5 Then
                mSqlStr = "select  " & GetIsNullForSQL() & "(SUM(amount),0) From MonthlyTrnView where trndate<'" & GetDateStringForSQL(dtrnDate, False) & "' and acno=" & dblacno & " and type=26 and CrDr >3 and trndate >='23/oct/2010'"
            Else
                mSqlStr = "select  " & GetIsNullForSQL() & "(SUM(amount),0) From MonthlyTrnView where trndate<'" & GetDateStringForSQL(dtrnDate, False) & "' and acno=" & dblacno & " and type=26 and CrDr >3"
            End If
            mObj = ExecuteScalar(mSqlStr, True)
            Return mObj
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTrnForBalforBMA", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same fallback as GetOpBalOnDate, and the branch filter works the same way. The
    ''' one difference is that on SQL Server the first step reads ClosingBalance on pAsOn, while the
    ''' Oracle form still reads openingbalance there. The later steps still fall back to opening
    ''' balances.
    ''' </summary>
    Public Function GetOpBalOnDateForMinBal(ByVal pAcno As Double, ByVal pAsOn As Date, Optional ByVal pBrCode As Integer = 0) As Decimal
        Dim tblM As New DataTable
        Try
            Dim mSQLQuery As String
            Dim mObj As Object
            Dim str As String = ""
            If pAcno > 9999001000000 And pAcno < 9999002999999.0# Then  'Branch glpl
                str = " and branchcode = 9999 "
            End If
            If pBrCode <> 0 Then
                str = " and BranchCode = " & pBrCode
            End If
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                mSQLQuery = "select nvl((select nvl(openingbalance,0) from balances where acno=" & pAcno & str & " and trndate='" & pAsOn.ToString(SQLDATEFORMAT(False)) & "'),  nvl((select * from (select openingbalance from balances where acno=" & pAcno & str & " and trndate>'" & pAsOn.ToString(SQLDATEFORMAT(False)) & "' order by trndate)where rownum < 2), " & _
                        " (select openingbalance from accounts a where a.acno=" & pAcno & " and a.openingdate<>'" & pAsOn.ToString(SQLDATEFORMAT(False)) & "' ))) closingbalance from dual"
            Else
                mSQLQuery = "select closingbalance= isnull((select isnull(ClosingBalance,0) from balances where acno=" & pAcno & str & " and trndate='" & pAsOn.ToString(SQLDATEFORMAT(False)) & "'), " & _
                " isnull((select top 1 openingbalance from balances where acno=" & pAcno & str & " and trndate>'" & pAsOn.ToString(SQLDATEFORMAT(False)) & "' order by trndate), " & _
                " (select openingbalance from accounts a where a.acno=" & pAcno & " and a.openingdate<>'" & pAsOn.ToString(SQLDATEFORMAT(False)) & "' )))"
            End If
            tblM = OpenDataTable(mSQLQuery, TableName, True)
            If tblM.Rows.Count Then
                GetOpBalOnDateForMinBal = Val(tblM.Rows(0).Item("closingbalance").ToString)
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOpBalOnDateForMinBal", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns the raw scalar without conversion. It is Nothing when no deposit matches and DBNull
    ''' when the overdue date is empty, so the caller must handle both.
    ''' </summary>
    Public Function GetOverDueDate(ByVal dblacno As Double, ByVal pDepNo As Integer) As Object
        Try
            Dim mobj As Object
            Dim sSql As String
            sSql = "select Overduedate from depositmaster where acno = " & dblacno & " and depositnumber = " & pDepNo
            mobj = ExecuteScalar(sSql, True)
            GetOverDueDate = mobj
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOverDueDate", gModuleName, True)
        End Try
    End Function

End Class
