' Builds the balance book report. It assembles one SQL query for the chosen account range, branch,
' currency, ledger range and balance sign, loads the rows into a DataTable and binds them to a
' Crystal Reports document and its slab subreport. When the report date equals the working date,
' balances come straight from the current master rows. For any other date, the code first copies
' balance history into temporary tables, derives each account's and GL account's balance as of
' that date, and then queries from those tables. Captions, slab formula fields and section
' visibility are set after binding, and the temporary tables are dropped in the Finally block
' whether or not the query succeeds.
Imports System.Configuration
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Functions.modGeneral
Imports CrystalDecisions.Shared

Partial Public Class ClsReport2
    Inherits clsCommon

#Region " Banking Reports "

#Region "Balance Book"
    ''' <summary>
    ''' Returns the filled report, or Nothing with blndata set to False when the query finds no
    ''' rows. mintBalance picks the sign filter: 1 keeps positive totals (zero as well when zerobal
    ''' is set), 2 negative, 3 non-zero (no filter when zerobal is set), 4 exactly zero; any other
    ''' value adds no filter. When pIsDirectReport is True the caller must pass mReport and
    ''' mByteReportType, since no report is loaded here.
    ''' </summary>
    Public Function GetBalanceBookPrn(ByRef blndata As Boolean, _
                ByVal zerobal As Boolean, _
                ByVal mvrReposrtAsOn As Date, _
                ByVal mintBalanceBooktype As Integer, _
                ByVal mintBalance As Integer, ByVal mintReportOrder As Integer, _
                ByVal mdblStAcNo As Double, ByVal mdblEndAcNo As Double, _
                ByVal mlngStLedger As Long, _
                ByVal mlngEndLedger As Long, _
                ByVal mintPageBreake As Integer, _
                ByVal intslabbalsumm As Integer, _
                ByVal mBranchCode As Long, _
                ByVal userid As String, _
                ByVal terminalid As Integer, _
                Optional ByVal mcurSlab1 As Decimal = 0, Optional ByVal mcurSlab2 As Decimal = 0, Optional ByVal mcurSlab3 As Decimal = 0, Optional ByVal mcurSlab4 As Decimal = 0, _
                Optional ByVal mcurSlab5 As Decimal = 0, Optional ByVal mcurSlab6 As Decimal = 0, Optional ByVal mcurSlab7 As Decimal = 0, Optional ByVal mcurSlab8 As Decimal = 0, _
                Optional ByVal mcurSlab9 As Decimal = 0, Optional ByVal mcurSlab10 As Decimal = 0, Optional ByVal mcurSlab11 As Decimal = 0, Optional ByVal mcurSlab12 As Decimal = 0, _
                Optional ByVal mvrWorkingDate As Date = #12:00:00 AM#, _
                Optional ByVal mExpType As Integer = 0, Optional ByVal flgGlPl As Boolean = False, Optional ByVal SHowSecondDate As Boolean = False, _
                Optional ByVal pCurreancy As String = "", Optional ByVal pBaseType As Integer = 0, Optional ByVal OnlyBalance As Boolean = False, _
                Optional ByVal pIsDirectReport As Boolean = False, Optional ByVal mReport As ReportDocument = Nothing, _
                Optional ByVal mByteReportType As Byte = 0) As ReportDocument
        ' Running maximum copied into the twelve slab formula fields S1 to S12; it starts at 0.
        Dim dSlab As Decimal
        Dim rs As DataTable
        Dim crLedgerTable As String
        Dim objrep As clsCallReport
        Dim strSQL As String = String.Empty
        Dim strTitle As String = String.Empty
        Dim crWhere As String = String.Empty
        Dim crMasterTablename As String = String.Empty
        Dim objSqlServer As New clsSqlServer
        Dim blnCreateCurTable(13), blnCreateLedgerTable(13) As String
        Dim strOpeCurrName As String = String.Empty
        Dim crCurrencyTable As String = String.Empty
        Dim strOpeLedger As String = String.Empty
        Dim tmpODueHistory As String = String.Empty
        Dim lngRepId As Long = 0
        ' Database-specific null-replacement function name, spliced in wherever a null balance or
        ' status must count as 0.
        Dim strIsNull As String = GetIsNullForSQL()
        ' Report date rendered as SQL date text; every query below places it inside single quotes.
        Dim strReportOnDate As String = GetDateStringForSQL(mvrReposrtAsOn, False)
        Try
            Dim cultureName As String = ""
            Dim mCulture As System.Globalization.CultureInfo
            ' The UI culture name selects the language variant of the account status descriptions
            ' through GetSubQueryForLang.
            mCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
            cultureName = mCulture.TextInfo.CultureName
            GetBalanceBookPrn = Nothing
            ' crWhere starts with "and", so it can be appended straight after the other WHERE
            ' conditions; a pBaseType of 0 adds no account type filter.
            If pBaseType <> 0 Then
                crWhere = "and at.basetype = " & pBaseType & " "
            End If
            ' For base type 5, mExpType narrows accounts by joining LoanDetails: 1 keeps
            ' installmenttype 1, and 2 keeps rows whose installmenttype is null or 0. With any
            ' other combination crLedgerTable stays Nothing, which string concatenation treats as
            ' empty, so no join is added.
            If pBaseType = 5 And mExpType = 1 Then
                crLedgerTable = " Inner Join LoanDetails L on a.acno = L.acno and L.installmenttype=1 "
            ElseIf pBaseType = 5 And mExpType = 2 Then
                crLedgerTable = " Inner Join LoanDetails L on a.acno = L.acno and (L.installmenttype is null or L.installmenttype=0) "
            End If
            Dim blnReportOpened As Boolean
            objrep = New clsCallReport

            ' OnlyBalance picks the shorter report layout; it also skips the slab subreport and
            ' the section settings further down.
            If OnlyBalance Then
                lngRepId = ReportId.rptBalBook3
            Else
                lngRepId = ReportId.rptBalanceBook
            End If
            ' A direct report skips loading: the caller's mReport and mByteReportType are used as
            ' passed, and blnReportOpened is forced to True.
            If pIsDirectReport Then
                blnReportOpened = True
            Else
                ' Loads the chosen report in portrait layout; the document and its type byte are
                ' taken from clsCallReport for use below.
                blnReportOpened = objrep.GetReport(lngRepId, RptFileTypeEnum.Portrait, True)
                mReport = objrep.m_Report
                mByteReportType = objrep.mByteReportType
            End If

            ' DateTime.Compare is exact to the tick, so the live-balance path runs only when both
            ' values are equal, time included; any other report date goes through the historical
            ' path. If mvrWorkingDate is not passed, it is midnight of the minimum date.
            If DateTime.Compare(mvrReposrtAsOn, mvrWorkingDate) = 0 Then
                If blnReportOpened = True Then
                    If Not flgGlPl Then
                        crMasterTablename = " accountmaster "
                    Else
                        ' With flgGlPl the source is branchglpl, projected to the same column
                        ' names as accountmaster with zero pending clearing and interest, so the
                        ' rest of the query does not change.
                        crMasterTablename = " ( select Acno,closingBalance as clearbalance,0 as pendingclg,0 as accumulatedint,branchcode from  branchglpl) "
                    End If

                    ' Live query: joins the balance source to accounts and accounttype on matching
                    ' currency, leaves out status 9 accounts, and returns the GL account's branch
                    ' closing balance as masterbal on each row. backdatedreport and IntAmt are
                    ' fixed at 0 in this path.
                    strSQL = " select  am.acno as acn,am.acno,a.name,accountstatus.descr,am.clearbalance,  am.pendingclg,am.accumulatedint,at.accountname,at.alphacode,a.ledger,  at.basetype, a.actype, " & _
                            "(select x.closingbalance as clearbalance from branchglpl x where x.acno =  at.glaccountnumber and x.branchcode=" & mBranchCode & ") as masterbal," & _
                            "at.CurrencyCode,at.GLaccountnumber,0 backdatedreport,0.00 IntAmt,glac.name glacname  from " & crMasterTablename & " am , accounttype at " & _
                            " left outer join accounts glac on at.GLaccountnumber = glac.acno , accounts a " & crLedgerTable & " left outer join " & GetSubQueryForLang("accountstatus ", cultureName) & _
                            " on a.Status = accountstatus.Code  Where am.Acno = a.Acno And at.Code = " & _
                            " a.AcType and " & strIsNull & "(a.status,0)<>9  and UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) " & _
                            " and am.acno between " & mdblStAcNo & " and " & mdblEndAcNo & crWhere & " "

                    ' The currency filter is skipped for "ALL" in any letter case; otherwise both
                    ' sides are compared upper-cased, with single quotes doubled inside the
                    ' literal.
                    If Not pCurreancy.ToUpper = "ALL" Then
                        strSQL = strSQL & " and UPPER(at.CurrencyCode) = '" & pCurreancy.ToUpper.Replace("'", "''") & "' "
                    End If

                    ' The ledger range applies only when the start ledger is non-zero; the end
                    ' ledger is used as given.
                    If Val(mlngStLedger) <> 0 Then
                        strSQL = strSQL & " and a.ledger between " & mlngStLedger & " and " & mlngEndLedger & " "
                    End If

                    ' Branch code 9999 leaves out the branch condition, so rows of every branch
                    ' are included.
                    If mBranchCode <> 9999 Then
                        strSQL = strSQL & " and am.branchcode = " & mBranchCode
                    End If
                    ' The sign filter tests the sum of clear balance, pending clearing and
                    ' accumulated interest, each null counted as 0. Example: clear 100, pending
                    ' -150 and interest null give -50, which mintBalance 2 keeps and 1 drops.
                    If mintBalance = 2 Then
                        strSQL = strSQL & " and (" & strIsNull & "(am.clearbalance, 0) + " & strIsNull & "(am.pendingclg, 0) + " & strIsNull & "(am.accumulatedint, 0)) < 0 "
                    ElseIf mintBalance = 1 Then
                        If zerobal Then
                            strSQL = strSQL & " and (" & strIsNull & "(am.clearbalance, 0) + " & strIsNull & "(am.pendingclg, 0) + " & strIsNull & "(am.accumulatedint, 0)) >= 0 "
                        Else
                            strSQL = strSQL & " and (" & strIsNull & "(am.clearbalance, 0) + " & strIsNull & "(am.pendingclg, 0) + " & strIsNull & "(am.accumulatedint, 0)) > 0 "
                        End If
                    ElseIf mintBalance = 3 Then
                        If Not zerobal Then
                            strSQL = strSQL & " and (" & strIsNull & "(am.clearbalance, 0) + " & strIsNull & "(am.pendingclg, 0) + " & strIsNull & "(am.accumulatedint, 0)) <> 0 "
                        End If
                    ElseIf mintBalance = 4 Then
                        strSQL = strSQL & " and (" & strIsNull & "(am.clearbalance, 0) + " & strIsNull & "(am.pendingclg, 0) + " & strIsNull & "(am.accumulatedint, 0)) = 0 "
                    End If
                    strSQL = strSQL & " order by a.acno"
                End If
            Else
                Dim bankNature As BankNatureEnum
                ' The bank nature later decides how the as-of-date balance expression is built.
                bankNature = getBankNature()
                If blnReportOpened Then
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' Temporary table names are made from the time as hhmmss, a random number
                        ' from 0 to 999 and the terminal id. For example, 10:30:45 with random 427
                        ' and terminal 12 gives OpenBal10304542712. On Oracle these are created as
                        ' ordinary tables, so any existing tables with the same names are dropped
                        ' first.
                        strOpeLedger = "OpenBal" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                        strOpeCurrName = "TempBal" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                        tmpODueHistory = "tmpOduehist" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                        DropTableExist(strOpeLedger, True)
                        DropTableExist(strOpeCurrName, True)
                        DropTableExist(tmpODueHistory, True)
                    Else
                        ' On SQL Server the # prefix makes these session-local temporary tables,
                        ' which the server removes when the connection ends; the Finally block
                        ' drops them as well.
                        strOpeLedger = "#OpenBal" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                        strOpeCurrName = "#TempBal" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                        tmpODueHistory = "#tmpOduehist" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                    End If
                    If flgGlPl Then
                        crMasterTablename = " ( select Acno,closingBalance as clearbalance,0 as pendingclg,0 as accumulatedint,branchcode from  branchglpl) "
                        crCurrencyTable = " am.clearbalance "
                    Else
                        crMasterTablename = " accountmaster "
                        crCurrencyTable = " am.clearbalance "
                    End If

                    ' Copies the balances rows of this branch and account range dated on or after
                    ' the report date into strOpeCurrName, since only these rows are needed to
                    ' find each account's balance as of that date. The primary key added next, on
                    ' BranchCode, TrnDate and Acno, serves the later lookups by account and date.
                    If DBaseName() = clsSqlParser.RDBMSTypeEnum.Oracle Then
                        strSQL = " create table " & strOpeCurrName & " as select " & dbHelper.GetFieldNames("balances") & " from balances " & _
                            "where trndate>='" & strReportOnDate & "' and BranchCode = " & mBranchCode & " and acno between " & mdblStAcNo & " and " & mdblEndAcNo & " "
                        '--********************************** Create Table Execution *************************************--
                        ExecuteQuery(strSQL, True, 180)

                        strSQL = "ALTER TABLE " & strOpeCurrName & " ADD CONSTRAINT PK_" & strOpeCurrName & " PRIMARY KEY  (BranchCode,TrnDate,Acno)"
                    Else
                        strSQL = " select " & dbHelper.GetFieldNames("balances") & " into " & strOpeCurrName & " from balances " & _
                            "where trndate>='" & strReportOnDate & "' and BranchCOde = " & mBranchCode & " and acno between " & mdblStAcNo & " and " & mdblEndAcNo & " "
                        '--********************************** Create Table Execution *************************************--
                        ExecuteQuery(strSQL, False, 180)

                        ' WITH NOCHECK adds the key without validating the rows already copied.
                        strSQL = "ALTER TABLE [" & strOpeCurrName & "] WITH NOCHECK ADD CONSTRAINT [PK_" & strOpeCurrName & "] PRIMARY KEY CLUSTERED  ([BranchCode],[TrnDate],[Acno])"
                    End If
                    If DBaseName() = clsSqlParser.RDBMSTypeEnum.Oracle Then
                        ExecuteQuery(strSQL, True, 180)
                    Else
                        ExecuteQuery(strSQL, False, 180)
                    End If
                    ' Builds strOpeLedger with one row per account open on the report date.
                    ' openingbalance is the closing balance on the report date if such a row
                    ' exists, else the opening balance of a later row, else the account's own
                    ' openingbalance, else 0. Example: with no row on the report date and a row
                    ' two days later opening at 500, the value is 500. Status 9 accounts are kept
                    ' only if closed after the report date.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strSQL = "create table " & strOpeLedger & "  as  " _
                            & "with inline1 as (select acno,ClosingBalance from  " & strOpeCurrName & "  where trndate ='" & strReportOnDate & "' and branchcode=" & mBranchCode & "  order by trndate),  " _
                            & "inline2 as (select acno,Openingbalance from " & strOpeCurrName & "    where trndate >'" & strReportOnDate & "' and branchcode=" & mBranchCode & " order by trndate)  " _
                            & "select nvl((select closingbalance  from inline1 where inline1.acno = a.acno and rownum<2), " _
                            & "nvl((select Openingbalance from inline2 where inline2.acno=a.acno and rownum< 2),nvl(a.openingbalance,0)))as openingbalance  ,a.acno," _
                            & "at.glaccountnumber, am.clearbalance  as masterbal,accumulatedint   from accounts a " & crLedgerTable & "," & crMasterTablename & "  am,accounttype at  where(a.actype = at.code And UPPER(a.currencycode) = UPPER(at.currencycode))  and a.acno=am.acno and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo & " and UPPER(a.CurrencyCode) = UPPER(at.CurrencyCode)   and a.openingdate<='" & strReportOnDate & "' and (nvl(a.status,0)<>9 or (nvl(a.status,0) = 9  and a.closingdate>'" & strReportOnDate & "')) " & crWhere & ""
                    Else
                        ' Same derivation for SQL Server; the later-row lookup orders by trndate,
                        ' so the first row after the report date is the one used.
                        strSQL = "select a.acno, isnull((select top 1 closingbalance from " & strOpeCurrName & " b where b.acno=a.acno and b.trndate='" & strReportOnDate & "' and b.branchcode=" & mBranchCode & "), isnull((select top 1 openingbalance from " & strOpeCurrName & " b where b.trndate>'" & strReportOnDate & "' and b.branchcode=" & mBranchCode & " and b.acno = a.acno order by b.trndate),isnull(a.openingbalance,0))) as openingbalance," _
                            & "at.glaccountnumber," & crCurrencyTable & " as masterbal ,accumulatedint   into " & strOpeLedger & " from accounts a " & crLedgerTable & "," & crMasterTablename & " am,accounttype at " _
                            & "where a.actype=at.code and a.currencycode=at.currencycode and a.acno=am.acno and a.acno between " _
                            & mdblStAcNo & " and " & mdblEndAcNo & " and a.CurrencyCode = at.CurrencyCode and a.openingdate<='" & strReportOnDate & "' and (IsNull(a.status,0)<>9 or (IsNull(a.status,0) = 9 and a.closingdate>'" & strReportOnDate & "')) " & crWhere & ""
                    End If

                    If Not pCurreancy.ToUpper = "ALL" Then
                        strSQL = strSQL & " and UPPER(at.CurrencyCode) = '" & pCurreancy.ToUpper.Replace("'", "''") & "' "
                    End If

                    If Val(mlngStLedger) = 0 Then
                    Else
                    End If
                    ' With flgGlPl the branch condition applies to the branchglpl rows; otherwise
                    ' it applies to the account's own branch.
                    If mBranchCode <> 9999 Then
                        If flgGlPl Then
                            strSQL = strSQL & " and am.branchcode = " & mBranchCode
                        Else
                            strSQL = strSQL & " and a.branchcode = " & mBranchCode
                        End If
                    End If
                    If flgGlPl Then
                    End If

                    strSQL = strSQL & " order by am.acno "

                    If DBaseName() = clsSqlParser.RDBMSTypeEnum.Oracle Then
                        ExecuteQuery(strSQL, True, 180)
                    Else
                        ExecuteQuery(strSQL, False, 180)
                    End If
                    ' Indexes on Acno and glaccountnumber back the join in the final query and the
                    ' masterbal update below.
                    strSQL = "CREATE  INDEX IDX_Acno_" & strOpeLedger & " ON " & strOpeLedger & "(Acno)"
                    If DBaseName() = clsSqlParser.RDBMSTypeEnum.Oracle Then
                        ExecuteQuery(strSQL, True, 180)
                    Else
                        ExecuteQuery(strSQL, False, 180)
                    End If
                    If DBaseName() = clsSqlParser.RDBMSTypeEnum.Oracle Then
                        strSQL = "CREATE  INDEX IDX_open_" & strOpeLedger & " ON " & strOpeLedger & "(glaccountnumber)"
                        ExecuteQuery(strSQL, True, 180)
                    Else
                        strSQL = "CREATE  INDEX IDX_openingdate_" & strOpeLedger & " ON " & strOpeLedger & "(glaccountnumber)"
                        ExecuteQuery(strSQL, False, 180)
                    End If

                    ' Replaces masterbal with the GL account's balance as of the report date. It
                    ' uses the same fallback order on the real balances table, with the branch's
                    ' branchglpl openingbalance as the last step before 0. Every account that
                    ' shares a GL account gets the same value.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strSQL = "update " & strOpeLedger & " set masterbal = " _
                             & "( with Bal1 as (select acno,ClosingBalance from  balances where trndate ='" & strReportOnDate & "' and branchcode=" & mBranchCode & "  order by trndate), " _
                             & "Bal2 as (select acno,Openingbalance from balances  where trndate >'" & strReportOnDate & "' and branchcode=" & mBranchCode & " order by trndate), " _
                             & "Bal3 as (select Acno,openingbalance from branchglpl where branchcode=" & mBranchCode & ") select " _
                             & "nvl((select closingbalance  from Bal1 where Bal1.acno = " & strOpeLedger & ".glaccountnumber and rownum<2), " _
                             & "nvl((select Openingbalance from Bal2 where Bal2.acno= " & strOpeLedger & ".glaccountnumber and rownum< 2), " _
                             & "nvl((select nvl(openingbalance,0) from Bal3 where Bal3.acno= " & strOpeLedger & ".glaccountnumber),0))) as openingbalance " _
                             & "from dual ) where glaccountnumber in (select distinct(glaccountnumber) from " & strOpeLedger & " )"
                    Else
                        strSQL = "update " & strOpeLedger & " set masterbal=" _
                            & "isnull((select isnull(b.closingbalance,0) " _
                            & "from balances b where b.acno = t.glaccountnumber and b.trndate='" & strReportOnDate & "' and b.branchcode=" & mBranchCode & " ), " _
                            & "isnull((select top 1 b.openingbalance from balances b where b.acno = t.glaccountnumber and b.trndate>'" & strReportOnDate & "' and b.branchcode=" & mBranchCode & " order by b.trndate), " _
                            & "isnull((select x.openingbalance from branchglpl x where x.acno=t.glaccountnumber and x.branchcode=" & mBranchCode & "),0))) from " _
                            & "" & strOpeLedger & " t where t.glaccountnumber in (select distinct(glaccountnumber) from " & strOpeLedger & " )"
                    End If

                    If DBaseName() = clsSqlParser.RDBMSTypeEnum.Oracle Then
                        ExecuteQuery(strSQL, True, 180)
                    Else
                        ExecuteQuery(strSQL, False, 180)
                    End If

                    ' The final query reads accounts under the alias am and takes the derived
                    ' balances from strOpeLedger as op.
                    strSQL = "select am.acno as acn,am.acno,am.Name,accountstatus.descr, "
                    Dim strCheck As String = ""
                    Dim strTmpSQL As String
                    ' For this bank nature, an account whose most recent overdue history entry on
                    ' or before the report date has npacode above 1 shows a balance of 0. Other
                    ' accounts show the derived balance, or the account's own openingbalance when
                    ' strOpeLedger has no row for it.
                    If bankNature = BankNatureEnum.RisingTide Then
                        ' Copies, for each account in strOpeLedger, the overduehistory rows at its
                        ' latest trndate not after the report date, then indexes them by acno for
                        ' the per-account lookup.
                        strTmpSQL = "select a.* into " & tmpODueHistory & " from overduehistory a," & _
                                "(select Acno,max(trndate) as trndate from overduehistory where acno in(select acno from " & strOpeLedger & ") and trndate <='" & strReportOnDate & "' group by acno) b where a.acno =b.acno and a.trndate = b.trndate "
                        ExecuteQuery(strTmpSQL, False, 180)

                        strTmpSQL = "create index ix_" & tmpODueHistory & "_acno on " & tmpODueHistory & "(acno)"
                        ExecuteQuery(strTmpSQL, False, 180)

                        strCheck = " case when " & strIsNull & "((select " & strIsNull & "(npacode,0) from " & tmpODueHistory & " where acno = am.acno and am.acno > 0 ),0) > 1 then 0  " & _
                               " else  " & strIsNull & "(op.openingbalance,  am.openingbalance) end  "
                    Else
                        ' Otherwise the balance is the derived opening balance, or 0 when the
                        ' account has no row in strOpeLedger.
                        strCheck = "" & strIsNull & "(op.openingbalance, 0) "
                    End If
                    ' strCheck is reused word for word in the sign filter below, so the filter
                    ' tests the same value the report shows.
                    strSQL = strSQL & strCheck
                    ' When the BankShortName app setting matches the value checked here
                    ' (case-insensitive; a missing setting becomes empty), accumulated interest
                    ' comes from strOpeLedger and the row is flagged back-dated. Intamt then sums
                    ' the interestmaster amounts effective after both the report date and a fixed
                    ' cutoff date. Otherwise accumulated interest is 0, and no backdatedreport or
                    ' Intamt columns are returned.
                    If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "MIDATO" Then
                        strSQL = strSQL & " as clearbalance , 0 as pendingclg,op.accumulatedint as accumulatedint,1 backdatedreport,"
                        strSQL = strSQL & " isnull((Select Sum(I.amount) from interestmaster I where I.acno = am.acno and Effdate >'" & strReportOnDate & "' and effdate > '01-jan-2013' group by aCno),0) Intamt, "
                    Else
                        strSQL = strSQL & " as clearbalance , 0 as pendingclg,0 as accumulatedint,"
                    End If
                    ' crLedgerTable refers to the alias a, so its account column is rewritten to
                    ' am to fit this query.
                    strSQL = strSQL & " at.AccountName,at.AlphaCode,am.ledger,at.basetype,am.actype,op.MasterBal,at.CurrencyCode,at.GLaccountnumber,glac.name glacname " _
                    & " from accounts am " & Replace(crLedgerTable, " a.acno", " am.acno")
                    ' For positive or negative filters, an inner join drops accounts missing from
                    ' strOpeLedger. For other filters, a left join keeps them, and strCheck turns
                    ' their null balance into 0 or the account's openingbalance.
                    If mintBalance = 1 Or mintBalance = 2 Then
                        strSQL = strSQL & " INNER JOIN " & strOpeLedger & " op  ON am.acno=op.acno "
                    Else
                        strSQL = strSQL & " LEFT OUTER JOIN " & strOpeLedger & " op ON am.acno=op.acno "
                    End If
                    strSQL = strSQL & " left outer join " & GetSubQueryForLang("accountstatus ", cultureName) & " on am.Status = accountstatus.Code " & _
                                    ",accounttype at left outer join accounts glac on at.GLaccountnumber = glac.acno where at.code=am.actype and UPPER(am.CurrencyCode) = UPPER(at.CurrencyCode) and at.code >0 "

                    If Not pCurreancy.ToUpper = "ALL" Then
                        strSQL = strSQL & " and UPPER(at.CurrencyCode) = '" & pCurreancy.ToUpper.Replace("'", "''") & "' "
                    End If
                    ' An account counts if it was opened on or before the report date and is
                    ' either still open (status other than 9 and no closing date) or has status 9
                    ' with a closing date after the report date.
                    strSQL = strSQL & " and am.openingdate<='" & strReportOnDate & "'  and ((" & strIsNull & "(am.Status,0)=9 and am.closingdate>'" & strReportOnDate & "') or (am.closingdate is null and " & strIsNull & "(am.status,0)<>9))  and am.acno between " & mdblStAcNo & " and " & mdblEndAcNo & " " & crWhere & " "
                    If Val(mlngStLedger) <> 0 Then
                        strSQL = strSQL & " and am.ledger between " & mlngStLedger & " and " & mlngEndLedger & " "
                    End If
                    ' Same sign rules as the live path, but applied to the derived balance alone;
                    ' pending clearing and interest are not added here.
                    If mintBalance = 1 Then
                        If zerobal Then
                            strSQL = strSQL & " and " & strCheck & " >=0 "
                        Else
                            strSQL = strSQL & " and " & strCheck & " > 0 "
                        End If
                    ElseIf mintBalance = 2 Then
                        strSQL = strSQL & " and " & strCheck & " <0 "
                    ElseIf mintBalance = 3 Then
                        If Not zerobal Then
                            strSQL = strSQL & " and " & strCheck & " <> 0 "
                        End If
                    ElseIf mintBalance = 4 Then
                        strSQL = strSQL & " and " & strCheck & " = 0 "
                    End If
                    strSQL = strSQL & " order by am.acno "
                End If
            End If
            ' The single query built on either path is logged and then run here.
            AddToLog("GetBalanceBookPrn", strSQL)
            rs = OpenDataTable(strSQL, "", True)
            ' With no rows, blndata is cleared and Nothing is returned; the Finally block still
            ' drops the temporary tables.
            If rs.Rows.Count <= 0 Then
                blndata = False
                GetBalanceBookPrn = Nothing
                Exit Function
            End If
            '------------Slab Wise Code ----------------------------
            If Not OnlyBalance Then
                ' The slab subreport gets the same DataTable. Each S field receives the running
                ' maximum of the slabs so far, so the boundaries never decrease. For example,
                ' slabs 1000, 500 and 5000 with the rest at 0 give S1 1000, S2 1000, and S3 to S12
                ' 5000.
                With mReport.Subreports("rptBalanceBookSlab")

                    .Database.Tables(0).SetDataSource(rs)
                    ' Slab 1 is compared by its absolute value against the starting 0, but it is
                    ' assigned as given.
                    If Math.Abs(mcurSlab1) > dSlab Then
                        dSlab = mcurSlab1
                    End If
                    .DataDefinition.FormulaFields("S1").Text = CStr(dSlab)
                    If mcurSlab2 > dSlab Then
                        dSlab = mcurSlab2
                    End If
                    .DataDefinition.FormulaFields("S2").Text = CStr(dSlab)
                    If mcurSlab3 > dSlab Then
                        dSlab = mcurSlab3
                    End If
                    .DataDefinition.FormulaFields("S3").Text = CStr(dSlab)
                    If mcurSlab4 > dSlab Then
                        dSlab = mcurSlab4
                    End If
                    .DataDefinition.FormulaFields("S4").Text = CStr(dSlab)
                    If mcurSlab5 > dSlab Then
                        dSlab = mcurSlab5
                    End If
                    .DataDefinition.FormulaFields("S5").Text = CStr(dSlab)
                    If mcurSlab6 > dSlab Then
                        dSlab = mcurSlab6
                    End If
                    .DataDefinition.FormulaFields("S6").Text = CStr(dSlab)
                    If mcurSlab7 > dSlab Then
                        dSlab = mcurSlab7
                    End If
                    .DataDefinition.FormulaFields("S7").Text = CStr(dSlab)
                    If mcurSlab8 > dSlab Then
                        dSlab = mcurSlab8
                    End If
                    .DataDefinition.FormulaFields("S8").Text = CStr(dSlab)
                    If mcurSlab9 > dSlab Then
                        dSlab = mcurSlab9
                    End If
                    .DataDefinition.FormulaFields("S9").Text = CStr(dSlab)
                    If mcurSlab10 > dSlab Then
                        dSlab = mcurSlab10
                    End If
                    .DataDefinition.FormulaFields("S10").Text = CStr(dSlab)
                    If mcurSlab11 > dSlab Then
                        dSlab = mcurSlab11
                    End If
                    .DataDefinition.FormulaFields("S11").Text = CStr(dSlab)
                    If mcurSlab12 > dSlab Then
                        dSlab = mcurSlab12
                    End If
                    .DataDefinition.FormulaFields("S12").Text = CStr(dSlab)
                End With
            End If

            ' The main report is bound to the same rows as the subreport.
            mReport.Database.Tables(0).SetDataSource(rs)
            ' Errors in this caption and layout block are caught and ignored, so the report is
            ' still returned with its data bound.
            Try
                Dim strCurrentdate As String = ""
                Dim strCurrentRunOn As String = ""

                ' The region date strings are appended after the dates in the heading caption
                ' below.
                strCurrentdate = GetRegionDateString(mvrReposrtAsOn, SHowSecondDate, mByteReportType, "Region Date-", True)
                strCurrentRunOn = GetRegionDateString(mvrWorkingDate, SHowSecondDate, mByteReportType, "", True)

                CType(mReport.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                ' Shows the user and terminal, e.g. "User Id : abc/12" for userid " abc " and
                ' terminal 12; Str adds a leading space for positive numbers, which Trim removes.
                CType(mReport.ReportDefinition.ReportObjects("txtuser"), TextObject).Text = "User Id : " & Trim(userid) & "/" & Trim(Str(terminalid))

                ' A live report's caption names only the working date; a back-dated one names the
                ' report date and the date it was printed on.
                If DateTime.Compare(mvrReposrtAsOn, mvrWorkingDate) = 0 Then
                    If Not OnlyBalance Then
                        CType(mReport.ReportDefinition.ReportObjects("Text16"), TextObject).Text = "Balance Book As On " & mvrWorkingDate & strCurrentdate
                    Else
                        CType(mReport.ReportDefinition.ReportObjects("Text16"), TextObject).Text = "Balance As On " & mvrWorkingDate & strCurrentdate
                    End If
                Else
                    If Not OnlyBalance Then
                        CType(mReport.ReportDefinition.ReportObjects("Text16"), TextObject).Text = "Balance Book As On " & mvrReposrtAsOn & strCurrentdate & " printed on " & mvrWorkingDate & strCurrentRunOn
                    Else
                        CType(mReport.ReportDefinition.ReportObjects("Text16"), TextObject).Text = "Balance As On " & mvrReposrtAsOn & strCurrentdate & " printed on " & mvrWorkingDate & strCurrentRunOn
                    End If

                End If


                strTitle = "From " & mdblStAcNo & " To " & mdblEndAcNo
                ' The ledger range appears in the title only when both ends are above 0.
                If Val(mlngStLedger) > 0 And Val(mlngEndLedger) > 0 Then
                    strTitle = strTitle & " and From Ledger No. " & mlngStLedger & " To " & mlngEndLedger
                End If
                CType(mReport.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = strTitle

                If Not OnlyBalance Then
                    For intCnt As Integer = 0 To mReport.ReportDefinition.Sections.Count - 1
                        If mReport.ReportDefinition.Sections(intCnt).Kind = AreaSectionKind.Detail Then
                            ' mintBalanceBooktype 1 shows the detail rows and 2 hides them; any
                            ' other value leaves the layout's own setting.
                            If mintBalanceBooktype = 1 Then
                                mReport.ReportDefinition.Sections(intCnt).SectionFormat.EnableSuppress = False
                            ElseIf mintBalanceBooktype = 2 Then
                                mReport.ReportDefinition.Sections(intCnt).SectionFormat.EnableSuppress = True
                            End If
                        End If
                        ' A section whose first object is a subreport other than banklogo is shown
                        ' only when intslabbalsumm is 1.
                        If mReport.ReportDefinition.Sections(intCnt).ReportObjects.Count > 0 Then  'BankLogo
                            If mReport.ReportDefinition.Sections(intCnt).ReportObjects(0).Kind = ReportObjectKind.SubreportObject Then
                                If mReport.ReportDefinition.Sections(intCnt).ReportObjects(0).Name.ToLower <> "banklogo" Then
                                    If intslabbalsumm = 1 Then
                                        mReport.ReportDefinition.Sections(intCnt).SectionFormat.EnableSuppress = False
                                    Else
                                        mReport.ReportDefinition.Sections(intCnt).SectionFormat.EnableSuppress = True
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' A page break after section index 3 is set only when mintPageBreake and
                    ' mintReportOrder are both 1; this relies on the layout having at least four
                    ' sections.
                    If mintPageBreake = 1 Then
                        If mintReportOrder = 1 Then
                            mReport.ReportDefinition.Sections(3).SectionFormat.EnableNewPageAfter = True
                        End If
                    ElseIf mintReportOrder = 1 Then
                    End If
                End If

            Catch ex As Exception
            End Try
            ' blndata tells the caller that rows were found and bound.
            blndata = True
            GetBalanceBookPrn = mReport

        Catch ex As Exception
            ' Any failure is wrapped with the function and module name and rethrown; the Finally
            ' block still runs.
            Throw LANVOVEXError(ex, "GetBalanceBookPrn", g_modName, True)
        Finally
            ' Each temporary table is dropped only if its name was set, which happens only once
            ' the historical path has begun.
            If Not strOpeLedger = "" Then
                DropTableExist(strOpeLedger, True)
            End If
            If Not strOpeCurrName = "" Then
                DropTableExist(strOpeCurrName, True)
            End If
            If Not tmpODueHistory = "" Then
                DropTableExist(tmpODueHistory, True)
            End If
            objrep = Nothing
            ' rs is Nothing when the failure came before the query ran.
            If Not IsNothing(rs) Then
                rs.Clear()
                rs.Dispose()
                rs = Nothing
            End If
        End Try
    End Function
#End Region

#End Region

End Class
