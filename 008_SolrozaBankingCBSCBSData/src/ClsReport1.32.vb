' Builds the fixed-deposit balance book as a Crystal report from per-deposit balances assembled in
' work tables with dynamic SQL. RDBMSType 1 uses SQL Server syntax (IsNull, SELECT INTO, TOP 1)
' and RDBMSType 2 uses Oracle syntax (nvl, Decode, CREATE TABLE AS, ROWNUM). When the balance date
' equals the working date, figures come straight from depositMaster and the GL balance tables.
' Otherwise, as-of figures are first rebuilt from fdbalances and balances into an OpenBal table,
' and that table then feeds the BalBook table. BalBook is then read back either grouped per
' account or row per deposit, bound to report template 129, and given its headings, formulas and
' section visibility; the Finally block drops both work tables and closes the connection.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions
Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' Returns the loaded report document, or Nothing with blndata False when the final query
    ''' yields no rows. Codes used below: intBalBook 1 shows individual deposits and 2 shows totals;
    ''' intbal 1 means overdue only, 2 not overdue and 3 all; intRepOrder 1 is account-wise, 2
    ''' ledger-wise and 3 deposit-wise. mBranchCode 9999 switches GL figures to glpl and drops the
    ''' branch filter. StrCurrancySelection is pasted verbatim inside IN (...), so it must already
    ''' be a valid SQL value list. An omitted varBalDt keeps Date's default value, which differs
    ''' from any real working date and so takes the historical path.
    ''' </summary>
    Public Function GetFDBalanceBook(ByRef blndata As Boolean, ByVal intBalBook As Integer, ByVal intbal As Integer, ByVal intRepOrder As Integer, ByVal dblStAcNo As Double, ByVal dblEnAcNo As Double, ByVal lngStLedgerNo As Long, ByVal lngEnLedgerNo As Long, ByVal intpgbreak As Integer, ByVal intslabbalsumm As Integer, ByVal mWorkingDate As Date, ByVal mBranchCode As Long, ByVal terminalid As Integer, ByVal userid As String, ByVal BankName As String, ByVal BranchName As String, ByVal BranchCity As String, ByVal BranchState As String, Optional ByVal varBalDt As Date = Nothing, Optional ByVal CurSlab1 As Decimal = 0, Optional ByVal CurSlab2 As Decimal = 0, Optional ByVal CurSlab3 As Decimal = 0, Optional ByVal CurSlab4 As Decimal = 0, Optional ByVal CurSlab5 As Decimal = 0, Optional ByVal CurSlab6 As Decimal = 0, Optional ByVal CurSlab7 As Decimal = 0, Optional ByVal CurSlab8 As Decimal = 0, Optional ByVal CurSlab9 As Decimal = 0, Optional ByVal CurSlab10 As Decimal = 0, Optional ByVal CurSlab11 As Decimal = 0, Optional ByVal CurSlab12 As Decimal = 0, Optional ByVal mExpType As Integer = 0, Optional ByVal showsecondDate As Boolean = False, Optional ByVal StrCurrancySelection As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSql As String
        Dim Subtitle As String
        Dim strsl As String
        ' Receives the result of the statement that builds the BalBook table; the rows the report
        ' shows are read into tDt instead.
        Dim dtFDBalance As New DataTable
        ' Wraps the Crystal ReportDocument (m_Report) that GetReport loads and that this method
        ' configures and returns.
        Dim rptFDBalanceBook As New clsCallReport
        Dim tDt As DataTable
        Dim tDt1 As DataTable
        ' Name of the per-terminal BalBook work table. Every path fills it, and the final report
        ' query reads from it.
        Dim tDtOverDue As String = ""
        ' Name of the OpenBal work table. It stays empty unless the historical path runs, and the
        ' Finally block uses that to decide whether to drop it.
        Dim tDtOpenBal As String = ""
        ' Running maximum of the slab limits. It starts at 0 and carries from one slab to the next
        ' so the slab thresholds handed to the subreport never decrease.
        Dim maxSb As Decimal
        Dim curbanknatureenum As Enums.EnumClass.BankNatureEnum

        tDt1 = New DataTable
        tDt = New DataTable

        Try
            ' On SQL Server a leading '#' makes BalBook a session-local temporary table; other
            ' databases get a plain table of the same base name. For terminalid 5, Str(5) gives "
            ' 5" and Trim removes the space, so the name is "#BalBook5".
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                tDtOverDue = "#BalBook" & Trim(Str(terminalid))
            Else
                tDtOverDue = "BalBook" & Trim(Str(terminalid))
            End If
            ' The bank nature decides whether the not-overdue choice also keeps overdue deposits
            ' whose paid interest exceeds the due interest.
            curbanknatureenum = getBankNature()

            Dim subQueryAccountStatus As String
            Dim strlang As String = ""
            Dim langCode As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            ' The current UI culture name selects the language variant of the account-status
            ' lookup that is joined as ast.
            strlang = langCode.TextInfo.CultureName
            langCode = Nothing
            subQueryAccountStatus = GetSubQueryForLang("accountstatus", strlang)
            ' Removes the last 13 characters of the returned text before it is embedded as the ast
            ' derived table. Any change to GetSubQueryForLang output has to keep that tail length.
            ' Text shorter than 13 characters gives Left a negative length, which throws
            ' ArgumentException.
            subQueryAccountStatus = Left(subQueryAccountStatus, subQueryAccountStatus.Length - 13)

            ' Clears any BalBook table left under this name before SELECT INTO or CREATE TABLE
            ' recreates it; both statements fail on an existing table.
            DeleteDummyTable(tDtOverDue)
            ' Subtitle is assembled from the three choices. For example intBalBook 1, intbal 3 and
            ' intRepOrder 2 give "Individual With All With Ledger wise ". Its first letter ('I' or
            ' 'T') becomes the orders column, and the full text prefixes the report title.
            If intBalBook = 1 Then
                Subtitle = "Individual With "
            End If
            If intBalBook = 2 Then
                Subtitle = "Total Amount With "
            End If
            If intbal = 1 Then
                Subtitle = Subtitle & "Only Over Due With "
            End If
            If intbal = 2 Then
                Subtitle = Subtitle & "Not Over due With "
            End If
            If intbal = 3 Then
                Subtitle = Subtitle & "All With "
            End If
            If intRepOrder = 1 Then
                Subtitle = Subtitle & "Account wise "
            End If
            If intRepOrder = 2 Then
                Subtitle = Subtitle & "Ledger wise "
            End If
            If intRepOrder = 3 Then
                Subtitle = Subtitle & "Deposit wise "
            End If
            ' Everything that builds data and configures the report runs only when template 129
            ' loads as a Crystal report.
            If rptFDBalanceBook.GetReport(129, EnumClass.RptFileTypeEnum.rptTypeCrystal, True) Then


                ' A balance date equal to the working date reads the live balances; any other date
                ' rebuilds balances as of that date from history.
                If varBalDt = mWorkingDate Then
                    If SqP.RDBMSType = 1 Then
                        ' SQL Server live query. NetBalance = (deposit - part withdrawal) +
                        ' (interest due - part-withdrawal due) - (interest paid - part-withdrawal
                        ' paid) - (tax - part-withdrawal tax) + excess interest. Example:
                        ' 10000-2000 + 800-100 - (300-50) - (40-5) + 10 = 8425. odue repeats
                        ' NetBalance only when OverdueDate is set, and odueint carries the excess
                        ' interest under the same condition.
                        strSql = " select at.CurrencyCode,am.acno,a.Name,  " _
                              & "(IsNull(am.depositamount,0)-IsNull(am.PartWithdrawal,0))+(IsNull(am.InterestAmount,0)-IsNull(am.PartwithdrawalDue,0))-(IsNull(am.Interestpaid,0)-IsNull(am.PartwithdrawalPaid,0))-(IsNull(am.CummulativeTax,0)-IsNull(am.PartwithdrawalTax,0))+IsNull(am.ExcessInterest,0) as NetBalance,  " _
                              & "IsNull(am.depositamount,0) -IsNull(am.PartWithdrawal,0) as NetDeposit,  " _
                              & "(IsNull(am.InterestAmount,0)-IsNull(am.PartwithdrawalDue,0))-(IsNull(am.Interestpaid,0)-IsNull(am.PartwithdrawalPaid,0)) as NetInterest,  " _
                              & "IsNull(am.InterestAmount,0) as dueinterest,IsNull(am.interestpaid,0) as paidinterest,  " _
                              & "(IsNull(am.CummulativeTax,0)-IsNull(am.PartwithdrawalTax,0)) as NetTax,  " _
                              & "case when am.OverdueDate is not null then (isnull(am.depositamount,0)-isnull(am.PartWithdrawal,0))+(isnull(am.InterestAmount,0)-isnull(am.PartwithdrawalDue,0))-(isnull(am.Interestpaid,0)-isnull(am.PartwithdrawalPaid,0))-(isnull(am.CummulativeTax,0)-isnull(am.PartwithdrawalTax,0))+isnull(am.ExcessInterest,0) else 0 end as odue,  " _
                              & "case when OverdueDate is not null then isnull(am.ExcessInterest,0) else 0 end as odueint,  " _
                              & "at.AccountName,at.AlphaCode,am.Scheme,am.depositnumber,'" & Left(Trim(Subtitle), 1) & "' as orders, "
                        ' For a single branch, the GL control balances come from branchglpl
                        ' closing balances of the deposit's branch. MasterInt and MasterOdInt
                        ' require the secondary account to differ from the primary one. When they
                        ' are equal, the subquery returns no row and the column is NULL rather
                        ' than repeating the primary balance.
                        If mBranchCode <> 9999 Then
                            strSql = strSql & " (select IsNull(x.closingbalance,0) from branchglpl x where x.branchcode =am.branchcode and x.acno = (at.GLAccountNumber)) as MasterBal,  " _
                                  & "(select IsNull(x.closingbalance,0) from branchglpl x where x.branchcode =am.branchcode and at.GLAccountNumber<>at.interestpayableAccount and x.acno = (at.interestpayableAccount)) as MasterInt,  " _
                                  & "(select IsNull(x.closingbalance, 0) from branchglpl x where x.branchcode =am.branchcode and x.acno = (at.tdspayableGlAccount)) as MasterTax,  " _
                                  & "(select IsNull(x.closingbalance, 0) from branchglpl x where x.branchcode =am.branchcode and x.acno = (at.OverdueGLAccount)) as MasterOdue,  " _
                                  & "(select IsNull(x.closingbalance, 0) from branchglpl x where x.branchcode =am.branchcode and at.OverdueGLAccount<>at.OverdueIntGLAccount and x.acno = (at.OverdueIntGLAccount)) as MasterOdInt, "
                        Else
                            ' Branch 9999 reads the consolidated clear balances from glpl with no
                            ' branch condition, applying the same rule for equal secondary
                            ' accounts.
                            strSql = strSql & " (select IsNull(x.clearbalance,0) from glpl x where  x.acno = (at.GLAccountNumber)) as MasterBal,  " _
                                  & "(select IsNull(x.clearbalance,0) from glpl x where at.GLAccountNumber<>at.interestpayableAccount and x.acno = (at.interestpayableAccount)) as MasterInt,  " _
                              & "(select IsNull(x.CLearBalance, 0) from glpl x where x.acno = (at.tdspayableGlAccount)) as MasterTax,  " _
                              & "(select IsNull(x.CLearBalance, 0) from glpl x where x.acno = (at.OverdueGLAccount)) as MasterOdue,  " _
                              & "(select IsNull(x.CLearBalance, 0) from glpl x where at.OverdueGLAccount<>at.OverdueIntGLAccount and x.acno = (at.OverdueIntGLAccount)) as MasterOdInt, "
                        End If

                        ' The left outer join keeps deposits whose status has no description row.
                        ' Accounts and deposits with status 9 and scheme 0 are excluded, and the
                        ' account range is inclusive at both ends.
                        strSql = strSql & " ast.Descr , a.Ledger, at.BaseType, am.ReceiptNumber,am.overduedate,at.code into " & tDtOverDue _
                                 & " from depositMaster am left outer join " & subQueryAccountStatus & " ast  on am.status=ast.code, accounttype at, accounts a " _
                             & " where am.acno = a.acno And a.AcType = at.Code" _
                             & " And a.CurrencyCode = at.CurrencyCode  and at.CurrencyCode = a.CurrencyCode " _
                             & " and IsNull(a.status,0)<>9 and IsNull(am.status,0) <>9" _
                             & " and am.scheme <>0" _
                             & " and am.acno between " & dblStAcNo & " and " & dblEnAcNo & ""
                    ElseIf SqP.RDBMSType = 2 Then
                        ' Oracle live query, built as CREATE TABLE AS with the same formulas. In
                        ' Oracle an empty string is NULL, so Decode(OverdueDate,'',0,...) yields 0
                        ' for deposits without an overdue date.
                        strSql = "create table " & tDtOverDue & " as " _
                            & "select at.currencycode, am.acno,a.Name,  " _
                            & "(nvl(am.depositamount,0)-nvl(am.PartWithdrawal,0))+(nvl(am.InterestAmount,0)-nvl(am.PartwithdrawalDue,0))-(nvl(am.Interestpaid,0)-nvl(am.PartwithdrawalPaid,0))-(nvl(am.CummulativeTax,0)-nvl(am.PartwithdrawalTax,0))+nvl(am.ExcessInterest,0) as NetBalance,  " _
                            & "nvl(am.depositamount,0)-nvl(am.PartWithdrawal,0) as NetDeposit,  " _
                            & "(nvl(am.InterestAmount,0)-nvl(am.PartwithdrawalDue,0))-(nvl(am.Interestpaid,0)-nvl(am.PartwithdrawalPaid,0)) as NetInterest,  " _
                            & "nvl(am.InterestAmount,0) as dueinterest,nvl(am.interestpaid,0) as paidinterest,  " _
                            & "(nvl(am.CummulativeTax,0)-nvl(am.PartwithdrawalTax,0)) as NetTax,  " _
                            & "Decode(am.OverdueDate,'',0,(nvl(am.depositamount,0)-nvl(am.PartWithdrawal,0))+(nvl(am.InterestAmount,0)-nvl(am.PartwithdrawalDue,0))-(nvl(am.Interestpaid,0)-nvl(am.PartwithdrawalPaid,0))-(nvl(am.CummulativeTax,0)-nvl(am.PartwithdrawalTax,0))+nvl(am.ExcessInterest,0))as odue,  " _
                            & "Decode(am.OverdueDate,'',0,nvl(am.ExcessInterest,0)) as odueint,  " _
                            & "at.AccountName,at.AlphaCode,am.Scheme,am.depositnumber,'" & Left(Trim(Subtitle), 1) & "' as orders, "
                        ' Same GL control-balance columns as the SQL Server branch, written with
                        ' nvl.
                        If mBranchCode <> 9999 Then
                            strSql = strSql & " (select nvl(x.closingbalance,0) from branchglpl x where x.branchcode =am.branchcode and x.acno = (at.GLAccountNumber)) as MasterBal,  " _
                                  & "(select nvl(x.closingbalance,0) from branchglpl x where x.branchcode =am.branchcode and at.GLAccountNumber<>at.interestpayableAccount and x.acno = (at.interestpayableAccount)) as MasterInt,  " _
                                  & "(select nvl(x.closingbalance, 0) from branchglpl x where x.branchcode =am.branchcode and x.acno = (at.tdspayableGlAccount)) as MasterTax,  " _
                                  & "(select nvl(x.closingbalance, 0) from branchglpl x where x.branchcode =am.branchcode and x.acno = (at.OverdueGLAccount)) as MasterOdue,  " _
                                  & "(select nvl(x.closingbalance, 0) from branchglpl x where x.branchcode =am.branchcode and at.OverdueGLAccount<>at.OverdueIntGLAccount and x.acno = (at.OverdueIntGLAccount)) as MasterOdInt, "
                        Else
                            strSql = strSql & " (select nvl(x.clearbalance,0) from glpl x where  x.acno = (at.GLAccountNumber)) as MasterBal,  " _
                                & "(select nvl(x.clearbalance,0) from glpl x where at.GLAccountNumber<>at.interestpayableAccount and x.acno = (at.interestpayableAccount)) as MasterInt,  " _
                            & "(select nvl(x.CLearBalance, 0) from glpl x where x.acno = (at.tdspayableGlAccount)) as MasterTax,  " _
                            & "(select nvl(x.CLearBalance, 0) from glpl x where x.acno = (at.OverdueGLAccount)) as MasterOdue,  " _
                            & "(select nvl(x.CLearBalance, 0) from glpl x where at.OverdueGLAccount<>at.OverdueIntGLAccount and x.acno = (at.OverdueIntGLAccount)) as MasterOdInt, "
                        End If

                        ' Here the status subquery is joined with an equality condition, so only
                        ' deposits with a matching status row are kept. This branch adds no
                        ' accounts.status condition.
                        strSql = strSql & " ast.Descr , a.Ledger, at.BaseType, am.ReceiptNumber,am.overduedate  " _
                          & "From DepositMaster am, accounttype at, " & subQueryAccountStatus & " ast, accounts a " _
                          & " Where am.acno = a.acno And a.AcType = at.Code And a.CurrencyCode =  at.CurrencyCode And am.status = ast.Code " _
                          & " and nvl(am.status,0) <>9 and am.scheme <>0 and am.acno between " & dblStAcNo & " and " & dblEnAcNo & ""
                    End If

                    ' These filters come after the dialect-specific WHERE text, so both dialects
                    ' share them.
                    If mBranchCode <> 9999 Then
                        strSql = strSql & " and am.branchcode = " & mBranchCode
                    End If
                    ' The ledger range applies only when the start ledger is non-zero. For example
                    ' start 0 and end 50 add no ledger condition.
                    If Val(lngStLedgerNo) <> 0 Then
                        strSql = strSql & " and a.Ledger between " & lngStLedgerNo & " and " & lngEnLedgerNo
                    End If
                    ' intbal 1 keeps deposits with an overdue date, intbal 2 keeps those without
                    ' one, and intbal 3 adds no condition.
                    If intbal = 1 Then
                        strSql = strSql & " and am.OverdueDate is not null "
                    ElseIf intbal = 2 Then
                        ' For NoFRILending banks, not-overdue also keeps overdue deposits with
                        ' negative net interest. For example due 500 and paid 600 give -100 < 0,
                        ' so the deposit stays.
                        If curbanknatureenum = EnumClass.BankNatureEnum.NoFRILending Then
                            strSql = strSql & " and (am.OverdueDate is null or (am.overduedate is not null and " & GetIsNullForSQL() & "(am.interestamount,0) - " & GetIsNullForSQL() & "(am.interestpaid,0) < 0 ))"
                        Else
                            strSql = strSql & " and am.OverdueDate is null "
                        End If
                    End If
                    strSql = strSql & " and a.CurrencyCode in (" & StrCurrancySelection & ") "
                Else
                    ' Historical path. Each deposit's balances as of varBalDt go into OpenBal
                    ' first, then BalBook is built by joining OpenBal back to the master tables.
                    If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                        tDtOpenBal = "#OpenBal" & Trim(Str(terminalid))
                    Else
                        tDtOpenBal = "OpenBal" & Trim(Str(terminalid))
                    End If
                    DeleteDummyTable(tDtOpenBal)
                    If SqP.RDBMSType = 1 Then
                        ' For each figure, the query takes the fdbalances row dated exactly
                        ' varBalDt. Failing that, it takes the latest row before that date (TOP 1
                        ' ordered by trndate DESC), and failing that, the current depositMaster
                        ' value. Example: history on the 1st and 10th with a balance date of the
                        ' 15th uses the 10th; no history uses master. A deposit is kept if it was
                        ' opened by the date and either closed after it with status 9 or is still
                        ' open.
                        strSql = "select am.acno as acno,am.depositnumber," _
                            & "depositamount=isnull((select f.depositamount-isnull(f.PartWithdrawal,0) from fdbalances f" _
                            & " where f.acno=am.acno and f.depositnumber=am.depositnumber and trndate='" & GetDateStringForSQL(varBalDt, False) & "')," _
                            & "isnull((select top 1 f.depositamount -isnull(f.PartWithdrawal,0) from fdbalances f" _
                            & " where f.acno=am.acno and f.depositnumber=am.depositnumber" _
                            & " and trndate<'" & GetDateStringForSQL(varBalDt, False) & "'" _
                            & " order by trndate DESC),(am.depositamount-isnull(am.PartWithdrawal,0))))," _
                            & "openingbalance=isnull((select f.closingbalance from fdbalances f" _
                            & " where f.acno=am.acno and f.depositnumber=am.depositnumber and trndate='" & GetDateStringForSQL(varBalDt, False) & "')," _
                            & "isnull((select top 1 f.closingbalance from fdbalances f" _
                            & " where f.acno=am.acno and f.depositnumber=am.depositnumber" _
                            & " and trndate<'" & GetDateStringForSQL(varBalDt, False) & "'" _
                            & " order by trndate DESC),(isnull(depositamount,0)-isnull(partwithdrawal,0))+(isnull(interestamount,0)-isnull(PartwithdrawalDue,0))-(isnull(interestpaid,0)-isnull(partwithdrawalpaid,0))-(isnull(CummulativeTax,0)-isnull(PartwithdrawalTax,0))+isnull(Excessinterest,0)))," _
                            & "NetInterest=isnull((select f.netinterest from fdbalances f" _
                            & " where f.acno=am.acno and f.depositnumber=am.depositnumber and trndate='" & GetDateStringForSQL(varBalDt, False) & "')," _
                            & "isnull((select top 1 f.netinterest from fdbalances f" _
                            & " where f.acno=am.acno and f.depositnumber=am.depositnumber" _
                            & " and trndate<'" & GetDateStringForSQL(varBalDt, False) & "'" _
                            & " order by trndate DESC),(IsNull(am.InterestAmount,0)-IsNull(am.PartwithdrawalDue,0))-(IsNull(am.Interestpaid,0)-IsNull(am.PartwithdrawalPaid,0)))),DueInterest=isnull((select f.interestamount from fdbalances f" _
                            & " where f.acno=am.acno and f.depositnumber=am.depositnumber and trndate='" & GetDateStringForSQL(varBalDt, False) & "')," _
                            & "isnull((select top 1 f.interestamount from fdbalances f" _
                            & " where f.acno=am.acno and f.depositnumber=am.depositnumber" _
                            & " and trndate<'" & GetDateStringForSQL(varBalDt, False) & "'" _
                            & " order by trndate DESC),isnull(interestamount,0)))," _
                            & "PaidInterest=isnull((select f.interestpaid from fdbalances f" _
                            & " where f.acno=am.acno and f.depositnumber=am.depositnumber and trndate='" & GetDateStringForSQL(varBalDt, False) & "')," _
                            & "isnull((select top 1 f.interestpaid from fdbalances f" _
                            & " where f.acno=am.acno and f.depositnumber=am.depositnumber" _
                            & " and trndate<'" & GetDateStringForSQL(varBalDt, False) & "'" _
                            & " order by trndate DESC),isnull(interestpaid,0)))," _
                            & "NetTax=isnull((select f.nettax from fdbalances f" _
                            & " where f.acno=am.acno and f.depositnumber=am.depositnumber and trndate='" & GetDateStringForSQL(varBalDt, False) & "')," _
                            & "isnull((select top 1 f.nettax from fdbalances f" _
                            & " where f.acno=am.acno and f.depositnumber=am.depositnumber" _
                            & " and trndate<'" & GetDateStringForSQL(varBalDt, False) & "'" _
                            & " order by trndate DESC),(IsNull(CummulativeTax,0)-IsNull(PartwithdrawalTax,0)))),am.overduedate into " & tDtOpenBal _
                            & " from depositMaster am, accounts a" _
                            & " Where am.acno = a.acno and am.depositdate<='" & GetDateStringForSQL(varBalDt, False) & "' and ((IsNull(am.Status,0)=9 and (am.closingdate>'" & GetDateStringForSQL(varBalDt, False) & "')) or (am.closingdate is null and IsNull(am.status,0)<>9)) and IsNull(a.status,0)<>9 " _
                            & "and am.acno between " & dblStAcNo & " and " & dblEnAcNo & ""
                    ElseIf SqP.RDBMSType = 2 Then
                        ' Oracle version of the same lookup. The exact-date row is tried first,
                        ' then the first row ROWNUM returns from a CTE that lists pre-date history
                        ' in descending trndate order, then the master value. Here the master
                        ' deposit fallback does not subtract the part withdrawal.
                        strSql = "create table " & tDtOpenBal & " as " _
                        & "With fdDepositAmt  as (SELECT depositamount,acno,depositnumber FROM fdbalances WHERE trndate<'" & GetDateStringForSQL(varBalDt, False) & "' ORDER BY trndate DESC) " _
                        & " ,fdOpeningBal as (SELECT  f.closingbalance, acno,depositnumber FROM fdbalances f WHERE trndate<'" & GetDateStringForSQL(varBalDt, False) & "' ORDER BY trndate DESC) " _
                        & " ,fdNetInterest as (SELECT netinterest,acno,depositnumber FROM fdbalances WHERE trndate<'" & GetDateStringForSQL(varBalDt, False) & "' ORDER BY trndate DESC) " _
                        & " ,fdDueInterest as (SELECT interestamount,acno,depositnumber FROM fdbalances WHERE trndate<'" & GetDateStringForSQL(varBalDt, False) & "' ORDER BY trndate DESC) " _
                        & " ,fdInterestPaid as (SELECT interestpaid ,acno,depositnumber FROM fdbalances  WHERE trndate<'" & GetDateStringForSQL(varBalDt, False) & "' ORDER BY trndate DESC) " _
                        & " ,fdNetTax as (SELECT f.nettax,acno,depositnumber FROM fdbalances f WHERE trndate<'" & GetDateStringForSQL(varBalDt, False) & "' ORDER BY trndate DESC) " _
                        & " SELECT am.acno AS acno,am.depositnumber," _
                        & "NVL((SELECT f.depositamount FROM fdbalances f WHERE f.acno=am.acno AND f.depositnumber=am.depositnumber AND trndate='" & GetDateStringForSQL(varBalDt, False) & "') , " _
                        & " NVL((SELECT f.depositamount FROM fdDepositAmt f WHERE f.acno=am.acno AND f.depositnumber=am.depositnumber and ROWNUM < 2),am.depositamount)) depositamount, " _
                        & " NVL((SELECT f.closingbalance FROM fdbalances f WHERE f.acno=am.acno AND f.depositnumber=am.depositnumber AND trndate='" & GetDateStringForSQL(varBalDt, False) & "')," _
                        & "NVL((SELECT  f.closingbalance  FROM fdOpeningBal f WHERE f.acno=am.acno AND f.depositnumber=am.depositnumber and ROWNUM < 2 ), " _
                        & "(NVL(depositamount,0)-NVL(partwithdrawal,0))+ (NVL(interestamount,0)-NVL(partwithdrawaldue,0))-(NVL(interestpaid,0)-NVL(partwithdrawalpaid,0))- (NVL(cummulativetax,0)-NVL(partwithdrawaltax,0))+NVL(excessinterest,0))) openingbalance, " _
                        & " NVL((SELECT f.netinterest FROM fdbalances f WHERE f.acno=am.acno AND f.depositnumber=am.depositnumber AND trndate='" & GetDateStringForSQL(varBalDt, False) & "')," _
                        & "NVL((SELECT f.netinterest FROM fdNetInterest f WHERE f.acno=am.acno AND f.depositnumber=am.depositnumber AND ROWNUM < 2), " _
                        & " (NVL(am.interestamount,0)-NVL(am.partwithdrawaldue,0))-(NVL(am.interestpaid,0)-NVL(am.partwithdrawalpaid,0)))) netinterest, " _
                        & " NVL((SELECT f.interestamount FROM fdbalances f WHERE f.acno=am.acno AND f.depositnumber=am.depositnumber  AND trndate='" & GetDateStringForSQL(varBalDt, False) & "')," _
                        & "NVL((SELECT f.interestamount FROM fdDueInterest f WHERE f.acno=am.acno  AND f.depositnumber=am.depositnumber AND ROWNUM<2), " _
                        & "NVL(interestamount,0))) dueinterest, " _
                        & " NVL((SELECT f.interestpaid FROM fdbalances f WHERE f.acno=am.acno AND f.depositnumber=am.depositnumber AND trndate='" & GetDateStringForSQL(varBalDt, False) & "')," _
                        & "NVL((SELECT f.interestpaid FROM fdInterestPaid f WHERE f.acno=am.acno AND f.depositnumber=am.depositnumber AND  ROWNUM < 2) ," _
                        & "NVL(interestpaid,0))) paidinterest, " _
                        & " NVL((SELECT f.nettax FROM fdbalances f WHERE f.acno=am.acno AND f.depositnumber=am.depositnumber AND trndate='" & GetDateStringForSQL(varBalDt, False) & "'), " _
                        & "NVL((SELECT f.nettax FROM fdNetTax f WHERE f.acno=am.acno AND f.depositnumber=am.depositnumber AND  ROWNUM < 2), " _
                        & "(NVL(cummulativetax,0)-NVL(partwithdrawaltax,0)))) nettax,am.overduedate " _
                        & " FROM depositmaster am, accounts a" _
                        & " Where am.acno = a.acno and am.depositdate<='" & GetDateStringForSQL(varBalDt, False) & "' and ((nvl(am.Status,0)=9 and ( am.closingdate>'" & GetDateStringForSQL(varBalDt, False) & "')) or (am.closingdate is null and nvl(am.status,0)<>9)) " _
                        & "and am.acno between " & dblStAcNo & " and " & dblEnAcNo & ""
                    End If
                    ' The ledger and branch filters attach to the OpenBal build statement before
                    ' it runs.
                    If Val(lngStLedgerNo) <> 0 Then
                        strSql = strSql & " and a.Ledger between " & lngStLedgerNo & " and " & lngEnLedgerNo
                    End If

                    If mBranchCode <> 9999 Then
                        strSql = strSql & " and am.branchcode = " & mBranchCode
                    End If
                    ' This build must run before the GL rows below are inserted, because it is
                    ' what creates the OpenBal table.
                    If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                        ExecuteQuery(strSql, False, 180)
                    Else
                        ExecuteQuery(strSql, True, 180)
                    End If
                    If SqP.RDBMSType = 1 Then
                        ' Adds one row per GL account used by account types with basetype 6
                        ' (principal, interest payable, TDS payable, overdue and overdue interest
                        ' accounts). Each row has depositnumber 0 and zero interest figures. Its
                        ' opening balance is the latest balances row on or before varBalDt, else
                        ' branchglpl's opening balance. These rows are what the Master* lookups
                        ' read later.
                        strSql = "Insert into " & tDtOpenBal _
                            & " select acno,0 as depositnumber,0 as depositamount, " _
                            & " isnull((select Top 1 closingbalance from balances b where b.acno = am.acno and b.branchcode = am.branchcode and b.trndate <= '" & GetDateStringForSQL(varBalDt, False) & "' order by trndate desc), " _
                            & "isnull(am.Openingbalance,0)) as openingbalance, " _
                            & " 0 as netinterest,0 as dueinterest,0 as paidinterest,0 as nettax, " _
                            & " '' as overduedate from branchglpl am " _
                            & " Where am.branchcode=" & mBranchCode & " and (am.acno in (select GLAccountNumber from accounttype where basetype=6) " _
                            & " or am.acno in (select interestpayableAccount from accounttype where basetype=6) " _
                            & " or am.acno in (select tdspayableGlAccount from accounttype where basetype=6) " _
                            & " or am.acno in (select overdueGlAccount from accounttype where basetype=6) " _
                            & " or am.acno in (select overdueIntGlAccount from accounttype where basetype=6)) "
                    ElseIf SqP.RDBMSType = 2 Then
                        ' Oracle finds the latest balances row with a max(trndate) subquery
                        ' instead of TOP 1; otherwise it matches the SQL Server insert.
                        strSql = "Insert into " & tDtOpenBal _
                            & " select acno,0 as depositnumber,0 as depositamount, " _
                            & " nvl((select closingbalance from balances b where b.acno = am.acno and b.branchcode = am.branchcode and b.trndate = (select max(b2.trndate) from balances b2 where b2.acno = b.acno and b2.branchcode = b.branchcode and b2.trndate <= '" & GetDateStringForSQL(varBalDt, False) & "')), " _
                            & "nvl(am.openingbalance,0)) as openingbalance, " _
                            & " 0 as netinterest,0 as dueinterest,0 as paidinterest,0 as nettax, " _
                            & " '' as overduedate from branchglpl am " _
                            & " Where am.branchcode=" & mBranchCode & " and (am.acno in (select GLAccountNumber from accounttype where basetype=6) " _
                            & " or am.acno in (select interestpayableAccount from accounttype where basetype=6) " _
                            & " or am.acno in (select tdspayableGlAccount from accounttype where basetype=6) " _
                            & " or am.acno in (select overdueGlAccount from accounttype where basetype=6) " _
                            & " or am.acno in (select overdueIntGlAccount from accounttype where basetype=6)) "
                    End If
                    If mBranchCode <> 9999 Then
                        strSql = strSql & " and am.branchcode = " & mBranchCode
                    End If
                    strSql = strSql & " order by acno "
                    ' Logs the insert statement before it runs so it can be traced.
                    AddToLog("GetFDBalanceBook", strSql)
                    If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                        ExecuteQuery(strSql, False, 180)
                    Else
                        ExecuteQuery(strSql, True, 180)
                    End If
                    ' Makes each (acno, depositnumber) pair unique and keyed for the correlated
                    ' lookups that follow. Duplicate pairs make this statement throw, which the
                    ' outer Catch rethrows. The Oracle constraint is named pk_ followed by the
                    ' table name.
                    If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                        strSql = "alter table " & tDtOpenBal & " add  primary key (acno,depositnumber)"
                        ExecuteQuery(strSql, False, 180)
                    Else
                        strSql = "alter table " & tDtOpenBal & " add constraint pk_" & tDtOpenBal & " primary key (acno,depositnumber)"
                        ExecuteQuery(strSql, True, 180)
                    End If
                    If SqP.RDBMSType = 1 Then
                        ' SQL Server build of BalBook from OpenBal. netbalance is the rebuilt
                        ' opening balance, and odue equals it only when the overdue date is on or
                        ' before varBalDt. Master* columns read the GL rows in OpenBal by account
                        ' number. The filters keep deposits whose scheme matches the account type,
                        ' that were deposited and renewed (or never renewed) by the date, and that
                        ' were not yet closed at that date.
                        strSql = " select am.acno,a.Name, op.openingbalance as netbalance,op.depositamount as NetDeposit,  " _
                        & " NetInterest, dueinterest,paidinterest, NetTax,  " _
                        & "case when op.OverdueDate is not null and op.OverdueDate  <='" & GetDateStringForSQL(varBalDt, False) & "' then op.openingbalance else 0 end as odue, " _
                        & " 0 as odueint,at.AccountName,at.AlphaCode,am.Scheme,am.depositnumber,'" & Left(Trim(Subtitle), 1) & "' as orders, " _
                        & " isnull((select op.openingbalance from " & tDtOpenBal & " op where op.acno=(at.GLAccountNumber)),0) as MasterBal,  " _
                        & "isnull((select op.openingbalance from " & tDtOpenBal & " op where at.GLAccountNumber<>at.interestpayableAccount and op.acno = (at.interestpayableAccount)),0) as MasterInt,  " _
                        & "isnull((select op.openingbalance from " & tDtOpenBal & " op where op.acno = (at.tdspayableGlAccount)),0) as MasterTax,  " _
                        & "isnull((select op.openingbalance from " & tDtOpenBal & " op where op.acno = (at.OverdueGLAccount)),0) as MasterOdue,  " _
                        & "isnull((select op.openingbalance from " & tDtOpenBal & " op where at.OverdueGLAccount<>at.OverdueIntGLAccount and op.acno = (at.OverdueIntGLAccount)),0) as MasterOdInt, " _
                        & " ast.Descr , a.Ledger, at.BaseType, am.ReceiptNumber,am.overduedate,at.CurrencyCode  into " & tDtOverDue _
                        & " From " & tDtOpenBal & " op, accounts a, accounttype at,DepositMaster am left outer join " & subQueryAccountStatus & " ast on am.status = ast.code " _
                        & " Where am.acno = op.acno And am.DepositNumber = op.depositNumber " _
                        & " and a.BranchCode = " & mBranchCode & " and am.acno = a.acno and a.actype= at.code and am.scheme = a.actype and am.scheme = at.code And a.CurrencyCode = at. CurrencyCode " _
                        & " and am.dateofdeposit<='" & GetDateStringForSQL(varBalDt, False) & "' and (am.Renewaldate<='" & GetDateStringForSQL(varBalDt, False) & "' " _
                        & " or am.renewaldate is null )  and isnull(a.Status,0) <> 9 " _
                        & " and ((IsNull(am.Status,0)=9 and am.closingdate>'" & GetDateStringForSQL(varBalDt, False) & "') or  (am.closingdate is null )) and am.scheme<>0 " _
                        & "and  am.acno between " & dblStAcNo & " and " & dblEnAcNo & ""
                    ElseIf SqP.RDBMSType = 2 Then
                        ' Oracle build of BalBook. odue has no else branch, so it is NULL rather
                        ' than 0 when not overdue. A renewal date counts only when the deposit
                        ' status is 3, and status is joined with an equality condition.
                        strSql = "create table " & tDtOverDue & " as " _
                        & " select am.acno,a.Name, op.openingbalance as netbalance,op.DepositAmount as NetDeposit, " _
                        & " NetInterest,dueinterest,paidinterest,NetTax,  " _
                        & "case when op.OverdueDate is not null and op.OverdueDate  <='" & GetDateStringForSQL(varBalDt, False) & "' then op.openingbalance end as odue, " _
                        & " 0 as odueint,at.AccountName,at.AlphaCode,am.Scheme,am.depositnumber,'" & Left(Trim(Subtitle), 1) & "' as orders, " _
                        & " nvl((select op.openingbalance from " & tDtOpenBal & " op where op.acno=(at.GLAccountNumber)),0) as MasterBal,  " _
                        & "nvl((select op.openingbalance from " & tDtOpenBal & " op where at.GLAccountNumber<>at.interestpayableAccount and op.acno = (at.interestpayableAccount)),0) as MasterInt,  " _
                        & "nvl((select op.openingbalance from " & tDtOpenBal & " op where op.acno = (at.tdspayableGlAccount)),0) as MasterTax,  " _
                        & "nvl((select op.openingbalance from " & tDtOpenBal & " op where op.acno = (at.OverdueGLAccount)),0) as MasterOdue,  " _
                        & "nvl((select op.openingbalance from " & tDtOpenBal & " op where at.OverdueGLAccount<>at.OverdueIntGLAccount and op.acno = (at.OverdueIntGLAccount)),0) as MasterOdInt, " _
                        & " ast.Descr , a.Ledger, at.BaseType, am.ReceiptNumber,am.overduedate,at.CurrencyCode  " _
                        & " From DepositMaster am," & tDtOpenBal & " op, accounts a, accounttype at, " & subQueryAccountStatus & " ast " _
                        & " Where am.acno = op.acno And am.DepositNumber = op.depositNumber " _
                        & " and a.BranchCode = " & mBranchCode & " and am.acno = a.acno and a.actype= at.code And a.CurrencyCode = at.CurrencyCode and am.status = ast.code " _
                        & " and am.dateofdeposit<='" & GetDateStringForSQL(varBalDt, False) & "' and ((am.Renewaldate<='" & GetDateStringForSQL(varBalDt, False) & "' and am.status = 3) " _
                        & " or am.renewaldate is null )  and ((nvl(am.Status,0)=9 and am.closingdate>'" & GetDateStringForSQL(varBalDt, False) & "') or  (am.closingdate is null )) and am.scheme<>0 " _
                        & "and  am.acno between " & dblStAcNo & " and " & dblEnAcNo & ""
                    End If
                    If Val(lngStLedgerNo) <> 0 Then
                        strSql = strSql & " and a.Ledger between " & lngStLedgerNo & " and " & lngEnLedgerNo
                    End If
                    ' Both historical dialects end with the same ledger and currency filters.
                    strSql = strSql & " and a.CurrencyCode in (" & StrCurrancySelection & ") "

                End If
                AddToLog("GetFDBalanceBook", strSql)
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' Running this statement is what creates and fills the BalBook table that the
                    ' report queries below read.
                    dtFDBalance = OpenDataTable(strSql, "", False)
                Else
                    dtFDBalance = OpenDataTable(strSql, dtFDBalance, "", True)
                End If
                ' Account-wise view. Subquery a1 sums each account's deposits (serialnumber is the
                ' deposit count) and is joined back to the deposit rows in a. DISTINCT then
                ' collapses rows whose selected columns match; accounts whose deposits carry
                ' different selected overdue dates can still give more than one row.
                If intRepOrder = 1 Then
                    ' This form serves overdue-only, and not-overdue for banks other than
                    ' NoFRILending. Here odue counts only when the overdue date is on or before
                    ' varBalDt. Example: overdue on the 20th with a balance date of the 15th gives
                    ' odue 0.
                    If intbal = 1 Or (intbal = 2 And curbanknatureenum <> EnumClass.BankNatureEnum.NoFRILending) Then
                        strSql = "select distinct a1.acno,a.name,a1.netbalance,a1.netdeposit,a1.netinterest," _
                                & "a1.dueinterest,a1.paidinterest,a1.nettax,(case when overduedate <= '" & GetDateStringForSQL(varBalDt, False) & "'" _
                                & " then a1.odue else 0 end ) as odue,a1.odueint," _
                                & "a.accountname,a.alphacode,a.scheme,a1.serialnumber,a.orders,a.masterbal," _
                                & "a.masterint , a.mastertax, a.masterodue, a.masterodint," _
                                & "0 as Ledger,0 as ReceiptNumber, " & IIf(intbal = 1, " (Case When OverDueDate <= '" & GetDateStringForSQL(varBalDt, False) & "' then OverDueDate Else NULL end) ", " NULL ") & " as overduedate,a.CurrencyCode" & " , " & intbal & " as BalType " _
                                & " from " & tDtOverDue & " a," _
                                & " (Select acno,name,sum(netbalance) as netbalance,sum(netdeposit) as netdeposit," _
                                & " sum(netinterest) as netinterest,sum(dueinterest) as dueinterest," _
                                & " sum(paidinterest) as paidinterest,sum(nettax) as nettax,sum(odue) as odue,sum(odueint)" _
                                & " as odueint,accountname,alphacode,scheme,count(acno) as serialnumber " _
                                & " from " & tDtOverDue & " group by scheme,acno,name,alphacode,accountname)a1" _
                                & " where a.acno=a1.acno "
                        ' Overdue-only keeps rows already overdue by the balance date. This
                        ' matters on the live path, where any overdue date was enough to enter
                        ' BalBook.
                        If intbal = 1 Then
                            strSql = strSql + " and (OverdueDate is not null and OverDueDate <= '" & GetDateStringForSQL(varBalDt, False) & "')"
                        ElseIf intbal = 2 Then
                            If curbanknatureenum = EnumClass.BankNatureEnum.NoFRILending Then
                                strSql = strSql & " and (OverdueDate is null or overduedate > '" & GetDateStringForSQL(varBalDt, False) & "'  or (overduedate is not null and " & GetIsNullForSQL() & "(a1.dueinterest,0) - " & GetIsNullForSQL() & "(a1.paidinterest,0) < 0 ))"
                            Else
                                strSql = strSql & " and (OverdueDate is null or overduedate > '" & GetDateStringForSQL(varBalDt, False) & "')"
                            End If
                        End If
                    Else
                        If intbal = 2 Then
                            ' Not-overdue for NoFRILending banks. When an account is overdue with
                            ' negative net interest, netbalance shows only that difference and
                            ' netdeposit is 0. Example: due 500 and paid 600 give netbalance -100.
                            ' odue is always 0 in this form.
                            strSql = "select distinct a1.acno,a.name,case when (overduedate is not null and isnull(a1.dueinterest,0) - isnull(a1.paidinterest,0) < 0 ) then isnull(a1.dueinterest,0) - isnull(a1.paidinterest,0) else a1.netbalance end as netbalance,case when (overduedate is not null and isnull(a1.dueinterest,0) - isnull(a1.paidinterest,0) < 0 ) then 0 else a1.netdeposit end netdeposit,a1.netinterest,a1.dueinterest,a1.paidinterest,a1.nettax,0 as odue,a1.odueint,a.accountname,a.alphacode,a.scheme,a1.serialnumber,a.orders,a.masterbal,a.masterint , a.mastertax, a.masterodue, a.masterodint,0 as Ledger,0 as ReceiptNumber, " & IIf(intbal = 1, " (Case When OverDueDate <= '" & GetDateStringForSQL(varBalDt, False) & "' then OverDueDate Else NULL end) ", " NULL ") & " as overduedate,a.CurrencyCode" & " , " & intbal & " as BalType " _
                                & " from " & tDtOverDue & " a," _
                                & " (Select acno,name,sum(netbalance) as netbalance,sum(netdeposit) as netdeposit," _
                                & " sum(netinterest) as netinterest,sum(dueinterest) as dueinterest," _
                                & " sum(paidinterest) as paidinterest,sum(nettax) as nettax,sum(odue) as odue,sum(odueint)" _
                                & " as odueint,accountname,alphacode,scheme,count(acno) as serialnumber " _
                                & " from " & tDtOverDue & " group by scheme,acno,name,alphacode,accountname)a1" _
                                & " where a.acno=a1.acno "
                            If curbanknatureenum = EnumClass.BankNatureEnum.NoFRILending Then
                                strSql = strSql & " and (OverdueDate is null or overduedate > '" & GetDateStringForSQL(varBalDt, False) & "'  or (overduedate is not null and " & GetIsNullForSQL() & "(a1.dueinterest,0) - " & GetIsNullForSQL() & "(a1.paidinterest,0) < 0 ))"
                            Else
                                strSql = strSql & " and (OverdueDate is null or overduedate > '" & GetDateStringForSQL(varBalDt, False) & "')"
                            End If
                        Else
                            ' All balances (intbal 3). NoFRILending banks show overduedate only
                            ' when it falls on or before varBalDt, while other banks always show
                            ' NULL.
                            If curbanknatureenum = EnumClass.BankNatureEnum.NoFRILending Then
                                strSql = "select distinct a1.acno,a.name,a1.netbalance,a1.netdeposit,a1.netinterest," _
                                    & "a1.dueinterest,a1.paidinterest,a1.nettax,a1.odue,a1.odueint," _
                                    & "a.accountname,a.alphacode,a.scheme,a1.serialnumber,a.orders,a.masterbal," _
                                    & "a.masterint , a.mastertax, a.masterodue, a.masterodint," _
                                    & "0 as Ledger,0 as ReceiptNumber, " _
                                    & "(Case When OverDueDate <= '" & GetDateStringForSQL(varBalDt, False) & "' then OverDueDate Else NULL end) as overduedate,a.CurrencyCode , " _
                                    & intbal & " as BalType " _
                                    & " from " & tDtOverDue & " a," _
                                    & " (Select acno,name,sum(netbalance) as netbalance,sum(netdeposit) as netdeposit," _
                                    & " sum(netinterest) as netinterest,sum(dueinterest) as dueinterest," _
                                    & " sum(paidinterest) as paidinterest,sum(nettax) as nettax,sum(odue) as odue,sum(odueint) as odueint,accountname,alphacode,scheme,count(acno) as serialnumber " _
                                    & "from " & tDtOverDue & " group by scheme,acno,name,alphacode,accountname)a1" _
                                    & " where a.acno=a1.acno "
                            Else
                                strSql = "select distinct a1.acno,a.name,a1.netbalance,a1.netdeposit,a1.netinterest," _
                                & "a1.dueinterest,a1.paidinterest,a1.nettax,a1.odue,a1.odueint," _
                                & "a.accountname,a.alphacode,a.scheme,a1.serialnumber,a.orders,a.masterbal," _
                                & "a.masterint , a.mastertax, a.masterodue, a.masterodint," _
                                & "0 as Ledger,0 as ReceiptNumber, " _
                                & "Null as overduedate,a.CurrencyCode , " _
                                & intbal & " as BalType " _
                                & " from " & tDtOverDue & " a," _
                                & " (Select acno,name,sum(netbalance) as netbalance,sum(netdeposit) as netdeposit," _
                                & " sum(netinterest) as netinterest,sum(dueinterest) as dueinterest," _
                                & " sum(paidinterest) as paidinterest,sum(nettax) as nettax,sum(odue) as odue,sum(odueint) as odueint,accountname,alphacode,scheme,count(acno) as serialnumber " _
                                & "from " & tDtOverDue & " group by scheme,acno,name,alphacode,accountname)a1" _
                                & " where a.acno=a1.acno "
                            End If

                        End If
                    End If
                    ' Every account-wise variant is sorted by account alpha code and then account
                    ' number.
                    strSql = strSql & " order by a.AlphaCode,a1.acno"
                ElseIf intRepOrder = 2 Then
                    ' Ledger-wise lists one row per deposit, with the deposit number as
                    ' serialnumber, ordered by scheme, ledger, account and deposit.
                    strSql = "Select acno,name,netbalance,netdeposit,netinterest,dueinterest,paidinterest,nettax," _
                            & "odue,odueint,accountname,alphacode,scheme, depositnumber as serialnumber,orders," _
                            & "masterbal,masterint,mastertax,masterodue,masterodint,ledger,receiptnumber, " _
                            & " overduedate, " & intbal & " as BalType " _
                            & " from " & tDtOverDue & " order by scheme,Ledger,acno,depositnumber "
                ElseIf intRepOrder = 3 Then
                    ' Deposit-wise also lists one row per deposit, adds the currency code, and
                    ' orders by scheme, account and deposit.
                    strSql = "Select acno,name,netbalance,netdeposit,netinterest,dueinterest,paidinterest,nettax," _
                            & "odue, odueint,accountname,alphacode,scheme,depositnumber as serialnumber,orders," _
                            & "masterbal,masterint,mastertax,masterodue,masterodint,ledger,receiptnumber, " _
                            & " overduedate,currencyCode, " & intbal & " as BalType " _
                            & " from " & tDtOverDue _
                            & " order by scheme,acno,depositnumber"
                End If
                AddToLog("GetFDBalanceBook", strSql)
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ' tDt holds the rows the main report and the slab subreport both display.
                    tDt = OpenDataTable(strSql, "", False)
                Else
                    tDt = OpenDataTable(strSql, tDt, "", True)
                End If

                ' No rows means no report. The loaded document is closed and disposed, and the
                ' caller gets Nothing with blndata False. The Finally block still drops the work
                ' tables.
                If tDt.Rows.Count <= 0 Then
                    blndata = False
                    rptFDBalanceBook.m_Report.Close()
                    rptFDBalanceBook.m_Report.Dispose()
                    GetFDBalanceBook = Nothing
                    Exit Function
                End If

                With rptFDBalanceBook
                    ' Binds the final rows to the first table of the main report.
                    .m_Report.Database.Tables(0).SetDataSource(tDt)
                    ' Errors while setting headings and formulas are swallowed, so a missing
                    ' object or formula skips the rest of this block but still returns the report.
                    Try
                        If intbal = 1 Then
                            ' Overdue-only reports hide the Text29 object.
                            .m_Report.ReportDefinition.ReportObjects.Item("Text29").ObjectFormat.EnableSuppress = True
                        End If

                        If intRepOrder = 1 Then
                            Try
                                ' BalanceOverDue receives the balance choice only for account-wise
                                ' reports. A template without that formula is ignored.
                                .m_Report.DataDefinition.FormulaFields("BalanceOverDue").Text = intbal
                            Catch ex2 As Exception
                            End Try
                        End If
                        CType(.m_Report.ReportDefinition.ReportObjects.Item("Text10"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(.m_Report.ReportDefinition.ReportObjects.Item("Text11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & CStr(mWorkingDate)
                        ' The user line reads, for example, "User : admin/5" for user admin on
                        ' terminal 5.
                        CType(.m_Report.ReportDefinition.ReportObjects.Item("Text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User : " & Trim(userid) & "/" & Trim(Str(terminalid))

                        Dim strShowSecondDate As String
                        strShowSecondDate = ""
                        ' The region date is appended only when it is requested, the report type
                        ' is not 2, and GetRegionDateString returns text.
                        If showsecondDate = True Then
                            If rptFDBalanceBook.mByteReportType <> 2 Then
                                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                                    strShowSecondDate = GetRegionDateString(mWorkingDate, True, 1, "", False)
                                Else
                                    strShowSecondDate = GetRegionDateString(mWorkingDate, True, 1, "", True)
                                End If
                                If strShowSecondDate <> "" Then
                                    strShowSecondDate = " Region Date ( " + strShowSecondDate + " ) "
                                End If
                            End If
                        End If

                        ' The title joins the subtitle with whichever date the data describes, for
                        ' example "Individual With All With Account wise Balance Book for the date
                        ' " followed by the date.
                        If varBalDt = mWorkingDate Then
                            CType(.m_Report.ReportDefinition.ReportObjects.Item("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Subtitle & "Balance Book for the date " & CStr(mWorkingDate) & strShowSecondDate
                        Else
                            CType(.m_Report.ReportDefinition.ReportObjects.Item("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Subtitle & "Balance Book for the date " & CStr(varBalDt) & strShowSecondDate
                        End If

                        ' The range line mentions accounts when either account bound is positive
                        ' and ledgers when either ledger bound is positive. With only ledgers
                        ' given, the text starts with " and From Ledger No.".
                        If dblStAcNo > 0 Or dblEnAcNo > 0 Then
                            strsl = "From A/c No " & dblStAcNo & " To " & dblEnAcNo
                        End If
                        If lngStLedgerNo > 0 Or lngEnLedgerNo > 0 Then
                            strsl = strsl & " and From Ledger No. " & lngStLedgerNo & " To " & lngEnLedgerNo
                        End If
                        CType(.m_Report.ReportDefinition.ReportObjects.Item("text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strsl
                        ' The OrderBy formula lets the template follow the chosen order.
                        .m_Report.DataDefinition.FormulaFields("OrderBy").Text = intRepOrder
                        ' The first section of area 2 is shown only for ledger-wise reports, while
                        ' the first section of area 6 is shown for all three orders.
                        Select Case intRepOrder
                            Case 2
                                .m_Report.ReportDefinition.Areas.Item(2).Sections.Item(0).SectionFormat.EnableSuppress = False
                                .m_Report.ReportDefinition.Areas.Item(6).Sections.Item(0).SectionFormat.EnableSuppress = False
                            Case 1, 3
                                .m_Report.ReportDefinition.Areas.Item(2).Sections.Item(0).SectionFormat.EnableSuppress = True
                                .m_Report.ReportDefinition.Areas.Item(6).Sections.Item(0).SectionFormat.EnableSuppress = False
                        End Select

                        ' With page break 1, account-wise and deposit-wise reports suppress area
                        ' 2's first section, which the Select Case has already done for those
                        ' orders.
                        If intpgbreak = 1 Then
                            If intRepOrder = 1 Or intRepOrder = 3 Then
                                .m_Report.ReportDefinition.Areas.Item(2).Sections.Item(0).SectionFormat.EnableSuppress = True
                            End If
                        End If
                    Catch ex As Exception
                    End Try


                    Dim Sectioncount As Integer

                    '********slab balance calculation*******
                    If intslabbalsumm = 1 Then
                        Try
                            With .m_Report.Subreports("rptFDBalanceBookSlab")
                                ' The slab subreport reads the same rows as the main report.
                                .Database.Tables(0).SetDataSource(tDt)

                                ' Each slab formula gets the largest limit seen so far. Example:
                                ' slabs 1000, 5000, then 0 for the rest give S1 = 1000 and S2
                                ' through S12 = 5000. A zero or omitted later slab therefore
                                ' repeats the previous threshold, and negative limits become 0.
                                If CurSlab1 > maxSb Then
                                    maxSb = CurSlab1
                                End If
                                .DataDefinition.FormulaFields("S1").Text = maxSb
                                If CurSlab2 > maxSb Then
                                    maxSb = CurSlab2
                                End If
                                .DataDefinition.FormulaFields("S2").Text = maxSb
                                If CurSlab3 > maxSb Then
                                    maxSb = CurSlab3
                                End If
                                .DataDefinition.FormulaFields("S3").Text = maxSb
                                If CurSlab4 > maxSb Then
                                    maxSb = CurSlab4
                                End If
                                .DataDefinition.FormulaFields("S4").Text = maxSb
                                If CurSlab5 > maxSb Then
                                    maxSb = CurSlab5
                                End If
                                .DataDefinition.FormulaFields("S5").Text = maxSb
                                If CurSlab6 > maxSb Then
                                    maxSb = CurSlab6
                                End If
                                .DataDefinition.FormulaFields("S6").Text = maxSb
                                If CurSlab7 > maxSb Then
                                    maxSb = CurSlab7
                                End If
                                .DataDefinition.FormulaFields("S7").Text = maxSb
                                If CurSlab8 > maxSb Then
                                    maxSb = CurSlab8
                                End If
                                .DataDefinition.FormulaFields("S8").Text = maxSb
                                If CurSlab9 > maxSb Then
                                    maxSb = CurSlab9
                                End If
                                .DataDefinition.FormulaFields("S9").Text = maxSb
                                If CurSlab10 > maxSb Then
                                    maxSb = CurSlab10
                                End If
                                .DataDefinition.FormulaFields("S10").Text = maxSb
                                If CurSlab11 > maxSb Then
                                    maxSb = CurSlab11
                                End If
                                .DataDefinition.FormulaFields("S11").Text = maxSb
                                If CurSlab12 > maxSb Then
                                    maxSb = CurSlab12
                                End If
                                .DataDefinition.FormulaFields("S12").Text = maxSb
                            End With

                            ' Detail sections are shown for individual books and hidden for total
                            ' books. Sections whose first object is a subreport other than
                            ' banklogo are shown only with the slab summary. The loop after this
                            ' block applies the same settings again on every call.
                            For Sectioncount = 0 To .m_Report.ReportDefinition.Sections.Count - 1
                                If .m_Report.ReportDefinition.Sections(Sectioncount).Kind = CrystalDecisions.Shared.AreaSectionKind.Detail Then
                                    If intBalBook = 1 Then
                                        .m_Report.ReportDefinition.Sections(Sectioncount).SectionFormat.EnableSuppress = False
                                    ElseIf intBalBook = 2 Then
                                        .m_Report.ReportDefinition.Sections(Sectioncount).SectionFormat.EnableSuppress = True
                                    End If
                                End If
                                If .m_Report.ReportDefinition.Sections(Sectioncount).ReportObjects.Count > 0 Then
                                    If .m_Report.ReportDefinition.Sections(Sectioncount).ReportObjects(0).Kind = CrystalDecisions.Shared.ReportObjectKind.SubreportObject Then
                                        If .m_Report.ReportDefinition.Sections(Sectioncount).ReportObjects(0).Name.ToLower <> "banklogo" Then
                                            If intslabbalsumm = 1 Then
                                                .m_Report.ReportDefinition.Sections(Sectioncount).SectionFormat.EnableSuppress = False
                                            Else
                                                .m_Report.ReportDefinition.Sections(Sectioncount).SectionFormat.EnableSuppress = True
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Catch ex As Exception

                        End Try
                    End If

                    ' Final visibility pass, which runs whether or not the slab summary is on.
                    ' Detail sections are hidden only for intBalBook 2 and shown for every other
                    ' value. Non-logo subreport sections are shown only when intslabbalsumm is 1,
                    ' for example hidden when it is 0. Errors here reach the outer Catch.
                    For Sectioncount = 0 To .m_Report.ReportDefinition.Sections.Count - 1
                        If .m_Report.ReportDefinition.Sections(Sectioncount).Kind = CrystalDecisions.Shared.AreaSectionKind.Detail Then
                            If intBalBook = 2 Then
                                .m_Report.ReportDefinition.Sections(Sectioncount).SectionFormat.EnableSuppress = True
                            Else
                                .m_Report.ReportDefinition.Sections(Sectioncount).SectionFormat.EnableSuppress = False
                            End If
                        End If
                        If .m_Report.ReportDefinition.Sections(Sectioncount).ReportObjects.Count > 0 Then
                            If .m_Report.ReportDefinition.Sections(Sectioncount).ReportObjects(0).Kind = CrystalDecisions.Shared.ReportObjectKind.SubreportObject Then
                                If .m_Report.ReportDefinition.Sections(Sectioncount).ReportObjects(0).Name.ToLower <> "banklogo" Then
                                    If intslabbalsumm = 1 Then
                                        .m_Report.ReportDefinition.Sections(Sectioncount).SectionFormat.EnableSuppress = False
                                    Else
                                        .m_Report.ReportDefinition.Sections(Sectioncount).SectionFormat.EnableSuppress = True
                                    End If
                                End If
                            End If

                        End If
                    Next
                End With
            End If
            ' This point is also reached when GetReport returns False, in which case m_Report is
            ' returned without data and blndata is True.
            blndata = True
            GetFDBalanceBook = rptFDBalanceBook.m_Report
            Exit Function
        Catch ex As Exception
            ' Any failure is rethrown as the exception basGen.LANVOVEXError builds from it, with
            ' the method name and g_modName.
            Throw basGen.LANVOVEXError(ex, "GetFDBalanceBook", g_modName, True)
        Finally
            ' Runs on every exit, including Exit Function and the empty-result return: it closes
            ' the connection, drops whichever work tables were named, and clears and disposes the
            ' DataTables.
            cnClose()
            ' The BalBook name is empty only if an exception occurred before it was assigned, and
            ' OpenBal is named only on the historical path.
            If tDtOverDue.Trim <> "" Then
                DropTableExist(tDtOverDue, True)
            End If
            If tDtOpenBal.Trim <> "" Then
                DropTableExist(tDtOpenBal, True)
            End If

            If Not IsNothing(tDt) Then
                tDt.Clear()
                tDt.Dispose()
                tDt = Nothing
            End If
            If Not IsNothing(tDt1) Then
                tDt1.Clear()
                tDt1.Dispose()
                tDt1 = Nothing
            End If
            If Not IsNothing(dtFDBalance) Then
                dtFDBalance.Clear()
                dtFDBalance.Dispose()
                dtFDBalance = Nothing
            End If
        End Try

    End Function

End Class
