' Builds and runs the SQL behind several day-end contra and balance reports: branch-wise cheque
' and bill totals, overdue loans, arbitration balances, inter-branch postings, bond amounts and
' sweep accounts. Most methods pick between an Oracle form (nvl, rownum, substr, UPPER on currency
' codes) and another dialect (isnull, top, left, alias = expression) by testing the inherited
' DBType. Each then passes the text to the inherited OpenDataTable, ExecuteQuery or
' ExecuteCommand. Every failure is wrapped by basGen.LANVOVEXError with the method name and
' gModuleName and rethrown. GetLoanOverDueTable must run before LoanOverDueBalanceTransfer with
' the same table name, because the latter reads the table the former creates.
Imports System.Transactions
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.BusinessRule
Imports Solroza.Banking.CBS.Enums

Partial Public Class dFriTrans
    Inherits DataCommon

#Region " Private Declarations "

#End Region

    ''' <summary>
    ''' Returns one row per branch found in icc, with the credit amounts issued (amtiss) and
    ''' realised (amtrel) on WorkingDate, and, outside Oracle, returned (amtret). The database type
    ''' is tested first, so on Oracle the bank-nature variants are never used, and the Oracle form
    ''' yields no amtret column.
    ''' </summary>
    Public Function IccContra(ByVal WorkingDate As Date) As DataTable
        Try
            Dim strSelect As String
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then

                ' Grouping the outer icc alias by branch lists every branch that has any icc row
                ' at all. The outer nvl turns a day with no matching rows into 0 rather than null.
                ' amtrel adds two disjoint sums: rows outside indicators 7 and 8, plus indicator
                ' 7/8 rows whose iccdate differs from realisedate. For example, items of 100
                ' (indicator 1, realised today), 50 (indicator 7, issued yesterday, realised
                ' today) and 30 (indicator 8, issued and realised today) give amtrel = 100 + 50 =
                ' 150.
                strSelect = " select branchcode, " & _
                             "nvl((select nvl(sum(creditamount), 0) from icc where i.branchcode = branchcode " & _
                                                    "and iccdate = '" + GetDateStringForSQL(WorkingDate, False) + "' and iccindicator <> 8 and iccindicator <> 7 and basetype <> 3), 0) amtiss , " & _
                             "nvl((select nvl(sum(creditamount), 0) from icc where i.branchcode = branchcode " & _
                                                    "and realisedate = '" + GetDateStringForSQL(WorkingDate, False) + "' and iccindicator <> 8 and iccindicator <> 7 and basetype <> 3) + " & _
                                                    "(select nvl(sum(creditamount), 0) from icc where i.branchcode = branchcode " & _
                                                    "and realisedate = '" + GetDateStringForSQL(WorkingDate, False) + "' and iccdate <> realisedate and (iccindicator = 8 or iccindicator = 7) and basetype <> 3), 0) amtrel " & _
                             "from icc i " & _
                             "group by i.branchcode " & _
                             "order by i.branchcode "
            ElseIf getBankNature() = 10 Then

                ' Bank nature 10 drops indicator 9 and authorised cancelled cheques from amtiss,
                ' instead of indicators 7 and 8. The second amtrel term has no iccdate <>
                ' realisedate test, so same-day indicator 7/8 realisations are counted. amtret
                ' sums indicator 11 items whose ReturnDate is WorkingDate and whose drawee is not
                ' on the own branch (draweeonownbranch null or 0).
                strSelect = " select branchcode, " & _
                             "amtiss = " & _
                             "isnull((select isnull(sum(creditamount), 0) from icc where i.branchcode = branchcode " & _
                             "and iccdate = '" + WorkingDate.ToString(SQLDATEFORMAT(False)) + "' and iccindicator <> 9 and isnull(isChqCanceledAuthorised,0) = 0 and basetype <> 3), 0), " & _
                             " amtrel = " & _
                             "isnull((select isnull(sum(creditamount), 0) from icc where i.branchcode = branchcode " & _
                             "and realisedate = '" + WorkingDate.ToString(SQLDATEFORMAT(False)) + "' and iccindicator <> 8 and iccindicator <> 7 and basetype <> 3) + " & _
                             "(select isnull(sum(creditamount), 0) from icc where i.branchcode = branchcode " & _
                             "and realisedate = '" + WorkingDate.ToString(SQLDATEFORMAT(False)) + "' and  (iccindicator = 8 or iccindicator = 7) and basetype <> 3), 0), " & _
                             " amtret = " & _
                             "isnull((select isnull(sum(creditamount), 0) from icc where i.branchcode = branchcode " & _
                                                     "and ReturnDate = '" + WorkingDate.ToString(SQLDATEFORMAT(False)) + "' and isnull(draweeonownbranch,0)=0 and iccindicator = 11 and basetype <> 3), 0) " & _
                             " from icc i " & _
                             "group by i.branchcode " & _
                             "order by i.branchcode "
            ElseIf getBankNature() = 11 Then

                ' Bank nature 11 matches nature 10, with two differences. Indicator 7/8
                ' realisations count only when realisationauthorised is 1. amtret takes indicators
                ' 10 or 11 with no own-branch filter.
                strSelect = " select branchcode, " & _
                             "amtiss = " & _
                             "isnull((select isnull(sum(creditamount), 0) from icc where i.branchcode = branchcode " & _
                             "and iccdate = '" + WorkingDate.ToString(SQLDATEFORMAT(False)) + "' and iccindicator <> 9 and isnull(isChqCanceledAuthorised,0) = 0 and basetype <> 3), 0), " & _
                             " amtrel = " & _
                             "isnull((select isnull(sum(creditamount), 0) from icc where i.branchcode = branchcode " & _
                             "and realisedate = '" + WorkingDate.ToString(SQLDATEFORMAT(False)) + "' and iccindicator <> 8 and iccindicator <> 7 and basetype <> 3) + " & _
                             "(select isnull(sum(creditamount), 0) from icc where i.branchcode = branchcode " & _
                             "and realisedate = '" + WorkingDate.ToString(SQLDATEFORMAT(False)) + "' and  (iccindicator = 8 or iccindicator = 7) and isnull(realisationauthorised ,0)=1  and basetype <> 3), 0), " & _
                             " amtret = " & _
                             "isnull((select isnull(sum(creditamount), 0) from icc where i.branchcode = branchcode " & _
                                                     "and ReturnDate = '" + WorkingDate.ToString(SQLDATEFORMAT(False)) + "' and  (iccindicator = 10 or iccindicator = 11) and basetype <> 3), 0) " & _
                             " from icc i " & _
                             "group by i.branchcode " & _
                             "order by i.branchcode "
            Else
                ' The default form repeats the Oracle logic in isnull syntax. It adds a constant 0
                ' as amtret so callers get the same three amount columns as the other non-Oracle
                ' variants.
                strSelect = " select branchcode, " & _
                             "amtiss = " & _
                             "isnull((select isnull(sum(creditamount), 0) from icc where i.branchcode = branchcode " & _
                                                     "and iccdate = '" + WorkingDate.ToString(SQLDATEFORMAT(False)) + "' and iccindicator <> 8 and iccindicator <> 7 and basetype <> 3), 0), " & _
                             "amtrel = " & _
                             "isnull((select isnull(sum(creditamount), 0) from icc where i.branchcode = branchcode " & _
                                                     "and realisedate = '" + WorkingDate.ToString(SQLDATEFORMAT(False)) + "' and iccindicator <> 8 and iccindicator <> 7 and basetype <> 3) + " & _
                                                    "(select isnull(sum(creditamount), 0) from icc where i.branchcode = branchcode " & _
                                                    "and realisedate = '" + WorkingDate.ToString(SQLDATEFORMAT(False)) + "' and iccdate <> realisedate and (iccindicator = 8 or iccindicator = 7) and basetype <> 3), 0)," & _
                             "0 as amtret " & _
                             "from icc i " & _
                             "group by i.branchcode " & _
                             "order by i.branchcode "
            End If

            Return OpenDataTable(strSelect, TableName, True)
        Catch ex As Exception
            ' The caught exception is not rethrown as is; the wrapper built from it, the method
            ' name and the module name is thrown instead.
            Throw basGen.LANVOVEXError(ex, "IccContra", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns one row per branch from ibc with bill amounts issued (amtiss), realised (amtrel) and
    ''' cancelled (amtCanc) on WorkingDate. Both dialects format the date with GetDateStringForSQL.
    ''' </summary>
    Public Function IbcContra(ByVal WorkingDate As Date) As DataTable
        Try
            Dim strSelect As String
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then

                ' amtrel uses the same two-part split as in IccContra, with Status in place of the
                ' indicator. amtCanc counts bills whose overduedate is WorkingDate and whose
                ' cancellation is both flagged and authorised.
                strSelect = " select branchcode,nvl((select nvl(sum(billamount), 0) from ibc where i.branchcode = branchcode " & _
                                                    "and ibcdate = '" + GetDateStringForSQL(WorkingDate, False) + "' and Status <> 8 and Status <> 7), 0) amtiss ," & _
                            "nvl((select nvl(sum(billamount), 0) from ibc where i.branchcode = branchcode " & _
                                                    "and realisedate = '" + GetDateStringForSQL(WorkingDate, False) + "' and Status <> 8 and Status <> 7) + " & _
                                                    "(select nvl(sum(billamount), 0) from ibc where i.branchcode = branchcode " & _
                                                    "and realisedate = '" + GetDateStringForSQL(WorkingDate, False) + "' and ibcdate <> realisedate and (Status = 8 or Status = 7)), 0) amtrel, " & _
                                 "nvl((select nvl(sum(billamount), 0) from ibc where i.branchcode = branchcode " & _
                                                    "and overduedate = '" + GetDateStringForSQL(WorkingDate, False) + "' and nvl(isChqCanceled,0) = 1 and nvl(isChqCanceledAuthorised,0) = 1  ), 0) " & _
                                                    " amtCanc " & _
                            " from ibc i " & _
                            "group by i.branchcode " & _
                            "order by i.branchcode "
            Else
                ' This form also drops status 9 rows everywhere, including the outer query, so a
                ' branch whose ibc rows are all status 9 yields no row. amtCanc here also counts
                ' Status 7 bills with a returnsupervisor greater than 0.
                strSelect = " select branchcode, " & _
                            "amtiss  = " & _
                            "isnull((select isnull(sum(billamount), 0) from ibc " & _
                                            "where i.branchcode = branchcode " & _
                            "and ibcdate = '" + GetDateStringForSQL(WorkingDate, False) + "' and Status <> 8 and Status <> 7 and isnull(ibc.status,0) <> 9 ), 0) , " & _
                            "amtrel  = " & _
                            "isnull((select isnull(sum(billamount), 0) from ibc where i.branchcode = branchcode " & _
                                                    "and realisedate = '" + GetDateStringForSQL(WorkingDate, False) + "' and Status <> 8 and Status <> 7 and isnull(ibc.status,0) <> 9), 0) " & _
                                                    " + " & _
                                                    "isnull((select isnull(sum(billamount), 0) from ibc where i.branchcode = branchcode " & _
                                                    "and realisedate = '" + GetDateStringForSQL(WorkingDate, False) + "' and ibcdate <> realisedate and isnull(ibc.status,0) <> 9 and (Status = 8 or Status = 7)), 0) , " & _
                            "amtCanc = " & _
                            "isnull((select isnull(sum(billamount), 0) from ibc where i.branchcode = branchcode " & _
                                                    "and overduedate = '" + GetDateStringForSQL(WorkingDate, False) + "' and isnull(ibc.status,0) <> 9 " & _
                                                    "and ((isnull(isChqCanceled,0) = 1 and isnull(isChqCanceledAuthorised,0) = 1) or (Status = 7 and returnsupervisor > 0)) ), 0) " & _
                            " from ibc i where isnull(i.status,0) <> 9 " & _
                            "group by i.branchcode " & _
                            "order by i.branchcode "
            End If


            Return OpenDataTable(strSelect, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "IbcContra", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists linked savings accounts that had at least one dailytransactions row, carry a non-zero
    ''' TDLinkAccount, and whose clear balance plus pending clearing plus accumulated interest is
    ''' below minbalforwithdrawal. For example, 800 + 100 + 50 = 950 against a minimum of 1000 is
    ''' listed. DISTINCT collapses the one row per transaction that the join to dailytransactions
    ''' produces.
    ''' </summary>
    Public Function SaviFixFD2SBReversal() As DataTable
        Try
            Dim strSelect As String

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then

                strSelect = " select distinct tl.acno, tl.TDLinkAccount, tl.minbalforwithdrawal " & _
                                                "from dailytransactions dt, tdlink tl, accountmaster am " & _
                                                "where dt.acno = tl.acno " & _
                                                "and nvl(TDLinkAccount, 0) <> 0 " & _
                                                "and dt.acno = am.acno " & _
                                                "and (nvl(am.clearbalance, 0) + nvl(am.pendingclg, 0) + nvl(am.accumulatedint, 0)) < nvl(tl.minbalforwithdrawal, 0) " & _
                                                "order by tl.acno "
            Else
                strSelect = " select distinct tl.acno, tl.TDLinkAccount, tl.minbalforwithdrawal " & _
                                                "from dailytransactions dt, tdlink tl, accountmaster am " & _
                                                "where dt.acno = tl.acno " & _
                                                "and IsNull(TDLinkAccount, 0) <> 0 " & _
                                                "and dt.acno = am.acno " & _
                                                "and (isnull(am.clearbalance, 0) + isnull(am.pendingclg, 0) + isnull(am.accumulatedint, 0)) < isnull(tl.minbalforwithdrawal, 0) " & _
                                                "order by tl.acno "
            End If


            Return OpenDataTable(strSelect, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "SaviFixFD2SBReversal", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the depositmaster rows of one account, excluding status 9, with the highest deposit
    ''' number first. GetSelectQuery supplies the select and column list, and GetIsNullForSQL
    ''' supplies the dialect's null function name. AcnoDep is written into the SQL through its
    ''' default string form.
    ''' </summary>
    Public Function SaviFixFD2SBDeposits(ByVal AcnoDep As Double) As DataTable
        Try
            Dim strSelect As String
            strSelect = dbHelper.GetSelectQuery("depositmaster") & _
                        " where acno = " & AcnoDep & " and " & GetIsNullForSQL() & "(status, 0) <> 9 " & _
                        "order by acno, depositnumber desc "
            Return OpenDataTable(strSelect, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "SaviFixFD2SBDeposits", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Recreates strTableName as a snapshot of base type 5 accounts that are not status 9 and whose
    ''' clear balance plus pending clearing plus accumulated interest is negative. It then returns
    ''' the table's rows ordered by code and branch. OverDue, overdueinstalment and balance all
    ''' start as the same clearbalance value.
    ''' </summary>
    Public Function GetLoanOverDueTable(ByVal sAcno As Long, ByVal eAcno As Long, ByVal strTableName As String) As DataTable
        Dim sqlStr As String = ""
        Try
            ' The table is dropped first because both CREATE TABLE AS and SELECT INTO fail when
            ' the target already exists.
            DropTableExist(strTableName, True)
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                sqlStr = " create table " & strTableName & " as " & _
                         " select at.code, at.glaccountnumber, am.branchcode, am.Acno, am.clearbalance OverDue, am.clearbalance overdueinstalment , am.clearbalance balance " & _
                         "from accountmaster am , accounts aa,accounttype at where  am.acno = aa.acno and aa.actype = at.code and UPPER(aa.currencycode)=UPPER(at.currencycode) and at.BaseType = 5 And nvl(aa.Status,0) <> 9" & _
                         " and (nvl(am.clearbalance,0) + nvl(am.pendingclg,0) + nvl(am.accumulatedint,0)) < 0"
            Else
                ' SELECT INTO creates the table under the dbo schema. The currency codes are
                ' compared by plain equality here, while the Oracle form upper-cases both sides.
                sqlStr = " select at.code, at.glaccountnumber, am.branchcode, am.Acno, am.clearbalance OverDue, am.clearbalance overdueinstalment , am.clearbalance balance " & _
                         " Into [dbo].[" & strTableName & "]" & _
                         " from accountmaster am" & _
                         " inner join accounts aa on am.acno = aa.acno" & _
                         " inner join accounttype at on aa.actype = at.code and aa.currencycode=at.currencycode" & _
                         " Where at.BaseType = 5 And IsNull(aa.Status,0) <> 9 " & _
                         " and (isnull(am.clearbalance,0) + isnull(am.pendingclg,0) + isnull(am.accumulatedint,0)) < 0"
            End If
            ' A zero sAcno means no range filter, whatever eAcno holds. Otherwise BETWEEN is
            ' inclusive, so 1001 to 1050 keeps both ends. The filter must be appended before ORDER
            ' BY, which is why the ordering clause is added last.
            If sAcno <> 0 Then
                sqlStr = sqlStr & " and am.acno between " & sAcno & " and " & eAcno
            End If

            sqlStr = sqlStr & " order by at.code, am.branchcode"
            ExecuteQuery(sqlStr, True, 180)

            ' The table is read back by name with its own ordering, because the create statement
            ' itself returns no rows.
            Return OpenDataTable("select * from " & strTableName & " order by code, branchcode", TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetLoanOverDueTable", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Totals the OverDue column of a table built by GetLoanOverDueTable per account type code, GL
    ''' account and branch, ordered by GL account. As created, OverDue holds negative balances, so
    ''' two accounts at -500 and -300 in one group give a total of -800.
    ''' </summary>
    Public Function LoanOverDueBalanceTransfer(ByVal strTableName As String) As DataTable
        Try
            Dim strSelect As String
            strSelect = " select code, glaccountnumber, branchcode, sum(OverDue) as total " & _
                        "from " & strTableName & " " & _
                        "group by code, glaccountnumber, branchcode " & _
                        "order by glaccountnumber "
            Return OpenDataTable(strSelect, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "LoanOverDueBalanceTransfer", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Writes the changes held in dt back through the inherited UpdateDataTable and returns its
    ''' result. dt is passed by reference, so the caller sees any replacement the base method makes.
    ''' </summary>
    Public Function UpdateRecordSet(ByRef dt As DataTable) As Boolean
        Try
            Return Me.UpdateDataTable(dt)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "UpdateRecordSet", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Groups accounts whose freezing indicator equals their account type's arbitration code by
    ''' branch, account type, arbitration GL and freezing indicator. For each group it gives the
    ''' account count and the summed balance: clear, pending clearing, accumulated and penal
    ''' accumulated interest. The join to glpl on the arbitration GL account supplies that GL's
    ''' contraacno.
    ''' </summary>
    Public Function ArbitrationContra() As DataTable
        Try
            Dim strSelect As String

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then

                strSelect = " select am.branchcode, count(ac.acno) totac, sum(nvl(am.clearbalance, 0) + nvl(am.pendingclg, 0) + nvl(am.AccumulatedInt, 0) + nvl(am.Penalaccumulatedint, 0)) totbal, ac.freezingind, " & _
                            "aa.actype, at.arbitrationglacno, g.contraacno " & _
                            "from accountcodes ac, accountmaster am, accounttype at, accounts aa, glpl g " & _
                            "Where ac.FreezingInd = at.ArbitrationCode " & _
                            "And am.Acno = ac.Acno " & _
                            "And aa.actype = at.Code and UPPER(aa.currencycode)=UPPER(at.currencycode) " & _
                            "And aa.Acno = am.Acno " & _
                            "And at.ArbitrationGLAcno = g.Acno " & _
                            "group by am.branchcode, aa.actype, at.arbitrationglacno, " & _
                            "ac.freezingind, g.contraacno order by am.branchcode, aa.actype "
            Else

                strSelect = " select am.branchcode, count(ac.acno) totac, sum(isnull(am.clearbalance, 0) + isnull(am.pendingclg, 0) + isnull(am.AccumulatedInt, 0) + isnull(am.Penalaccumulatedint, 0)) totbal, ac.freezingind, " & _
                            "aa.actype, at.arbitrationglacno, g.contraacno " & _
                            "from accountcodes ac, accountmaster am, accounttype at, accounts aa, glpl g" & _
                            " Where ac.FreezingInd = at.ArbitrationCode " & _
                            "And am.Acno = ac.Acno " & _
                            "And aa.actype = at.Code and aa.currencycode=at.currencycode " & _
                            "And aa.Acno = am.Acno " & _
                            "And at.ArbitrationGLAcno = g.Acno " & _
                            "group by am.branchcode, aa.actype, at.arbitrationglacno, " & _
                            "ac.freezingind, g.contraacno order by am.branchcode, aa.actype "

            End If

            Return OpenDataTable(strSelect, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "ArbitrationContra", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns authorised, status 0 dailytransactions rows with type below 26 and fritransindicator
    ''' null, 0 or 1, posted at a branch other than the one in the account number's first four
    ''' characters. Host branch 9999 is excluded. For example, account 10020000456 posted by branch
    ''' 1001 gives HostBranch 1002 and is kept; posted by branch 1002 it is skipped. Each row also
    ''' carries the head-office account of both branches and the account type's GL account in the
    ''' transaction account's currency.
    ''' </summary>
    Public Function GetInterBranchTransactionRecords() As DataTable
        Try
            Dim strSelect As String

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Oracle treats substr start 0 as 1, so substr(d.acno,0,4) equals left(d.acno,4)
                ' in the other form. Each scalar subquery must find at most one matching row per
                ' branch and currency, or the database rejects the query.
                strSelect = "select d.branchcode,(select b.hoaccountnumber from branchhoaccounts b,accounts a1 Where b.BranchCode = d.BranchCode " & _
                            "And b.hoaccountnumber = a1.AcNo and UPPER(a1.currencycode)=UPPER(a.currencycode)) as BranchHoGLAC," & _
                            "substr(d.acno,0,4) as HostBranch, " & _
                            "(select b.hoaccountnumber from branchhoaccounts b,accounts a2 Where b.BranchCode = substr(d.AcNo,0,4) " & _
                            "And b.hoaccountnumber = a2.AcNo and UPPER(a2.currencycode)=UPPER(a.currencycode)) as HostAccountBranchHoGLAC," & _
                            "d.AcNo , d.Amount, d.Type, d.CrDr, d.auto, d.TrnDate," & _
                            "(select glaccountnumber from accounttype where code=d.actype and UPPER(currencycode)=UPPER(a.currencycode)) actypeglacno, a.currencycode " & _
                            "from dailytransactions d,accounts a Where d.BranchCode <> substr(d.AcNo,0,4) And substr(d.AcNo,0,4) <> 9999 " & _
                            "and d.acno=a.acno and d.status = 0 and d.authorised = 1 and d.type < 26 and nvl(d.fritransindicator,0) < 2 order by d.branchcode"
            Else
                strSelect = "select d.branchcode,(select b.hoaccountnumber from branchhoaccounts b,accounts a1 Where b.BranchCode = d.BranchCode " & _
                            "And b.hoaccountnumber = a1.AcNo and a1.currencycode=a.currencycode) as BranchHoGLAC," & _
                            "left(d.acno,4) as HostBranch, " & _
                            "(select b.hoaccountnumber from branchhoaccounts b,accounts a2 Where b.BranchCode = left(d.AcNo, 4) " & _
                            "And b.hoaccountnumber = a2.AcNo and a2.currencycode=a.currencycode ) as HostAccountBranchHoGLAC," & _
                            "d.AcNo , d.Amount, d.Type, d.CrDr, d.auto, d.TrnDate," & _
                            "actypeglacno=(select glaccountnumber from accounttype where code=d.actype and currencycode=a.currencycode), a.currencycode " & _
                            "from dailytransactions d,accounts a Where d.BranchCode <> left(d.AcNo, 4) And left(d.AcNo, 4) <> 9999 " & _
                            "and d.acno=a.acno and d.status = 0 and d.authorised = 1 and d.type < 26 and isnull(d.fritransindicator,0) < 2 order by d.branchcode"
            End If
            Return OpenDataTable(strSelect, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetInterBranchTransactionRecords", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds the branch whose head-office account equals the accountcode of a remitparameters type
    ''' 4 row. It returns 0 when no row is found or the value is null. Neither dialect orders the
    ''' subquery, so with several type 4 rows the chosen one is whichever the database yields first.
    ''' Only the first outer row is read.
    ''' </summary>
    Public Function GetHOBranchCode() As Int32
        Dim dTblCount As New DataTable
        Try
            Dim sSQL As String
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                sSQL = "select branchcode from branchhoaccounts where hoaccountnumber = (select accountcode from remitparameters where type = 4 and rownum < 2)"
            Else
                sSQL = "select branchcode from branchhoaccounts where hoaccountnumber = (select top 1 accountcode from remitparameters where type = 4)"
            End If

            dTblCount = OpenDataTable(sSQL, TableName, True)
            If Not dTblCount Is Nothing Then
                If dTblCount.Rows.Count <> 0 Then
                    ' VB IIf evaluates both branches before choosing. The picked object is then
                    ' converted to Int32 on assignment to the function result.
                    GetHOBranchCode = VB.IIf(IsDBNull(dTblCount.Rows(0)(0)), 0, dTblCount.Rows(0)(0))
                Else
                    GetHOBranchCode = 0
                End If
            Else
                GetHOBranchCode = 0
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetHOBranchCode", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the remitparameters type 4 account whose accounts row has currency pCurrencyCode, or
    ''' 0 when none is found or the value is null. Single quotes in the code are doubled before
    ''' concatenation. The Oracle form upper-cases both sides, so "usd" matches "USD" there.
    ''' </summary>
    Public Function GetHOGLAccountForBranches(ByVal pCurrencyCode As String) As Double
        Dim dTblCount As DataTable
        Try
            Dim sSQL As String

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                sSQL = "select accountcode from remitparameters r,accounts a where r.type = 4 and r.accountcode=a.acno and UPPER(a.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "' and rownum < 2"
            Else
                sSQL = "select top 1 accountcode from remitparameters r,accounts a where r.type = 4 and r.accountcode=a.acno and a.currencycode='" & Replace(pCurrencyCode, "'", "''") & "'"
            End If

            dTblCount = OpenDataTable(sSQL, TableName, True)
            If Not dTblCount Is Nothing Then
                If dTblCount.Rows.Count <> 0 Then
                    GetHOGLAccountForBranches = VB.IIf(IsDBNull(dTblCount.Rows(0)(0)), 0, dTblCount.Rows(0)(0))
                Else
                    GetHOGLAccountForBranches = 0
                End If
            Else
                GetHOGLAccountForBranches = 0
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetHOGLAccountForBranches", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Runs the spDayEndDateCheck stored procedure with no parameters on a command from getConnObj.
    ''' It returns True whenever the call completes; any failure arrives as the wrapped exception,
    ''' never as False.
    ''' </summary>
    Public Function DayEndDateCheckProcess() As Boolean
        Try
            Dim cmdOraDayBegin As Common.DbCommand = getConnObj().CreateCommand
            cmdOraDayBegin.CommandType = CommandType.StoredProcedure
            cmdOraDayBegin.CommandText = "spDayEndDateCheck"
            ExecuteCommand(cmdOraDayBegin, False)
            Return True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "DayEndDateCheckProcess", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sums dailytransactions amounts with voucher type 81 that are authorised, status 0 and
    ''' positive type, per branch, account type code and currency. Only types with base type 6 and
    ''' scheme nature B whose bondcontrol row matches on bond code and currency and is not status 9
    ''' are included. Grouping drops types with no such rows, so isnull/nvl around the sum only
    ''' matters for null amounts.
    ''' </summary>
    Public Function GetBondPayment() As DataTable
        Try
            Dim strSelect As String
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSelect = "select d.branchcode,ac.code,ac.currencycode,nvl(sum(amount),0) as Amount " & _
                            "from dailytransactions d ,accounttype ac,accounts a,bondcontrol b   " & _
                            "where  a.acno =d.acno and a.actype=ac.code and  d.actype=ac.code and" & _
                            " a.actype=ac.code and   UPPER(a.currencycode) = UPPER(ac.currencycode)" & _
                            " and  d.vouchertype=81 and d.authorised=1 and nvl(d.status,0)=0 and " & _
                            " nvl(d.type,0) > 0  and ac.basetype =6 and UPPER(ac.schemenature) ='B' " & _
                            " and b.code=ac.bondcode and UPPER(b.currency) = UPPER(ac.currencycode) and nvl(b.status,0) <> 9 " & _
                            " group by ac.code,ac.currencycode,d.branchcode"
            Else
                strSelect = "select d.branchcode,ac.code,ac.currencycode,isnull(sum(amount),0) as Amount" & _
                            " from dailytransactions d ,accounttype ac,accounts a,bondcontrol b   " & _
                            "where  a.acno =d.acno and a.actype=ac.code and  d.actype=ac.code and" & _
                            " a.actype=ac.code and   a.currencycode =ac.currencycode and  d.vouchertype=81 and" & _
                            " d.authorised=1 and isnull(d.status,0)=0 and  isnull(d.type,0) > 0  and ac.basetype =6" & _
                            " and upper(ac.schemenature) ='B' " & _
                            " and b.code=ac.bondcode and b.currency =ac.currencycode and isnull(b.status,0) <> 9 " & _
                            " group by ac.code,ac.currencycode,d.branchcode"
            End If

            Return OpenDataTable(strSelect, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetBondPayment", gModuleName, True)
        End Try
    End Function

    Public Function GetBondIssueAmount() As DataTable
        Try
            Dim strSelect As String
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Sums depositmaster deposit amounts dated on the bank working date, excluding
                ' status 9, per branch and bond-type scheme. On Oracle rownum < 2 takes one
                ' workingdate row. The other form expects bankparameters to yield a single
                ' workingdate, because "=" against a multi-row subquery fails.
                strSelect = "select d.branchcode,nvl(sum(depositamount),0) as Amount,ac.code,ac.currencycode" & _
                            " from depositmaster d,accounttype ac ,accounts a " & _
                            " where d.scheme=ac.code  and  a.acno=d.acno and a.actype =d.scheme and " & _
                            " a.actype=ac.code and UPPER(a.currencycode)=UPPER(ac.currencycode) and " & _
                            " depositdate = (select workingdate from bankparameters where rownum < 2) and  " & _
                            " nvl(d.status,0) <> 9  and ac.basetype=6 and UPPER(ac.schemenature) ='B' " & _
                            " group by ac.code,ac.currencycode,d.branchcode "
            Else
                strSelect = "select d.branchcode,isnull(sum(depositamount),0) as Amount,ac.code,ac.currencycode" & _
                            " from depositmaster d,accounttype ac ,accounts a " & _
                            " where d.scheme=ac.code  and  a.acno=d.acno and a.actype =d.scheme and " & _
                            " a.actype=ac.code and a.currencycode=ac.currencycode and " & _
                            " depositdate = (select workingdate from bankparameters) and  " & _
                            " isnull(d.status,0) <> 9  and ac.basetype=6 and upper(ac.schemenature) ='B' " & _
                            " group by ac.code,ac.currencycode,d.branchcode "
            End If
            Return OpenDataTable(strSelect, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetBondIssueAmount", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same selection as GetBondPayment, but for voucher type 72, giving per-branch, type
    ''' and currency totals.
    ''' </summary>
    Public Function GetBondIntPaidAmount() As DataTable
        Try
            Dim strSelect As String
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSelect = "select d.branchcode,ac.code,ac.currencycode,nvl(sum(amount),0) as Amount" & _
                            " from dailytransactions d ,accounttype ac,accounts a,bondcontrol b  " & _
                            " where  a.acno =d.acno and a.actype=ac.code and  d.actype=ac.code and" & _
                            " a.actype=ac.code and   UPPER(a.currencycode) = UPPER(ac.currencycode) and" & _
                            "  d.vouchertype=72 and d.authorised=1 and nvl(d.status,0)=0 " & _
                            "and  nvl(d.type,0) > 0  and ac.basetype =6 and UPPER(ac.schemenature) ='B'  " & _
                            "and b.code=ac.bondcode and UPPER(b.currency) = UPPER(ac.currencycode) and " & _
                            "nvl(b.status,0) <> 9  group by ac.code,ac.currencycode,d.branchcode"
            Else
                strSelect = "select d.branchcode,ac.code,ac.currencycode,isnull(sum(amount),0) as Amount" & _
                            " from dailytransactions d ,accounttype ac,accounts a,bondcontrol b   " & _
                            "where  a.acno =d.acno and a.actype=ac.code and  d.actype=ac.code and" & _
                            " a.actype=ac.code and   a.currencycode =ac.currencycode and  d.vouchertype=72 and" & _
                            " d.authorised=1 and isnull(d.status,0)=0 " & _
                            "and  isnull(d.type,0) > 0  and ac.basetype =6 and upper(ac.schemenature) ='B'  " & _
                            "and b.code=ac.bondcode and b.currency =ac.currencycode and " & _
                            "isnull(b.status,0) <> 9  group by ac.code,ac.currencycode,d.branchcode"
            End If

            Return OpenDataTable(strSelect, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetBondIntPaidAmount", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists day-end sweep definitions with the from-account's current clear balance as amount,
    ''' excluding status 9, ordered by branch and from-account. An lngAuto above 0 limits the result
    ''' to that auto value; 0 or a negative value returns all rows.
    ''' </summary>
    Public Function GetDayEndSweepmanagementAccounts(Optional ByVal lngAuto As Long = 0) As DataTable
        Dim strsql As Text.StringBuilder
        Try
            strsql = New Text.StringBuilder
            strsql.Append("select d.branchcode,d.fromacno,toacno,ac.clearbalance as amount" & _
                            " from  dayendsweepmst d ,accountmaster ac" & _
                            " where d.fromacno=ac.acno" & _
                            " and " & GetIsNullForSQL() & "(status,0) <> 9 ")
            If lngAuto > 0 Then
                strsql.Append(" and d.auto =" & lngAuto)
            End If
            strsql.Append(" order by d.branchcode,d.fromacno")
            Return OpenDataTable(strsql.ToString, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetDayEndSweepmanagementAccounts", gModuleName, True)
        Finally
            ' Runs after the return expression has already been evaluated, so it has no effect on
            ' the table returned.
            strsql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The query text in both dialects is the same as in ArbitrationContra, so the result matches
    ''' it. Only the name passed to the error wrapper differs.
    ''' </summary>
    Public Function RentReceivedContra() As DataTable
        Try
            Dim strSelect As String

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then

                strSelect = " select am.branchcode, count(ac.acno) totac, sum(nvl(am.clearbalance, 0) + nvl(am.pendingclg, 0) + nvl(am.AccumulatedInt, 0) + nvl(am.Penalaccumulatedint, 0)) totbal, ac.freezingind, " & _
                            "aa.actype, at.arbitrationglacno, g.contraacno " & _
                            "from accountcodes ac, accountmaster am, accounttype at, accounts aa, glpl g " & _
                            "Where ac.FreezingInd = at.ArbitrationCode " & _
                            "And am.Acno = ac.Acno " & _
                            "And aa.actype = at.Code and UPPER(aa.currencycode)=UPPER(at.currencycode) " & _
                            "And aa.Acno = am.Acno " & _
                            "And at.ArbitrationGLAcno = g.Acno " & _
                            "group by am.branchcode, aa.actype, at.arbitrationglacno, " & _
                            "ac.freezingind, g.contraacno order by am.branchcode, aa.actype "
            Else

                strSelect = " select am.branchcode, count(ac.acno) totac, sum(isnull(am.clearbalance, 0) + isnull(am.pendingclg, 0) + isnull(am.AccumulatedInt, 0) + isnull(am.Penalaccumulatedint, 0)) totbal, ac.freezingind, " & _
                            "aa.actype, at.arbitrationglacno, g.contraacno " & _
                            "from accountcodes ac, accountmaster am, accounttype at, accounts aa, glpl g" & _
                            " Where ac.FreezingInd = at.ArbitrationCode " & _
                            "And am.Acno = ac.Acno " & _
                            "And aa.actype = at.Code and aa.currencycode=at.currencycode " & _
                            "And aa.Acno = am.Acno " & _
                            "And at.ArbitrationGLAcno = g.Acno " & _
                            "group by am.branchcode, aa.actype, at.arbitrationglacno, " & _
                            "ac.freezingind, g.contraacno order by am.branchcode, aa.actype "

            End If

            Return OpenDataTable(strSelect, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "RentReceivedContra", gModuleName, True)
        End Try
    End Function

End Class
