' Builds a deposit summary grouped by interest rate and returns it as a filled Crystal Reports
' document. GetFdRateWiseDeposit first asks clsCallReport to load a report template, using key
' 13646 for the scheme-wise layout and 10142 otherwise. Only when that load succeeds does it build
' a SQL statement for the chosen mode: current date or as of a date, with or without interest,
' recurring deposits, or overdue filtering. It then runs the statement through OpenDataTable. A
' non-empty result is bound to the loaded report and its header text is set; an empty one comes
' back as Nothing, with blnData cleared.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Partial Public Class clsReport4
    Inherits clsCommon

#Region " Deposit "
    ''' <summary>
    ''' blnData is an output flag: True when a report with rows is returned, False when Nothing is
    ''' returned. mAllSelectedAc is pasted as-is into every "in (...)" clause, so it must already be
    ''' a list the database accepts there. crtDate is the as-of date, and mworkingdate decides
    ''' whether the as-of filters apply at all.
    ''' </summary>
    Public Function GetFdRateWiseDeposit(ByRef blnData As Boolean, ByVal StrTItle As String, ByVal mworkingdate As Date, ByVal crtDate As Date, ByVal mbranchcode As Int16, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mAllSelectedAc As String = "", Optional ByVal mIsIncludeIntVch As Boolean = False, Optional ByVal mIsRD As Boolean = False, Optional ByVal isForOverDue As Boolean = False, Optional ByVal pIsForSchemeWise As Boolean = False) As ReportDocument
        ' The statement is built piece by piece in a StringBuilder. The same text is executed and
        ' then logged, so the log shows exactly what ran.
        Dim mSQL As New System.Text.StringBuilder()
        ' Starts as an empty table. If GetReport fails no query runs, Rows.Count stays 0, and the
        ' method returns Nothing with blnData False instead of failing.
        Dim mDt As New DataTable
        ' The report template is loaded into this object's m_Report by GetReport. The same
        ' instance must be used later for the text objects and SetDataSource.
        Dim cCallReport As New clsCallReport()
        Try

            ' The scheme-wise layout adds d.scheme, a.alphacode and a.accountname to every select
            ' and group by, joining accounttype on d.scheme = a.code. Each interest rate therefore
            ' yields one row per scheme rather than a single row.
            If pIsForSchemeWise Then
                ' The remaining branches run only when the template loads. Otherwise mSQL stays
                ' empty and the empty-table path below returns Nothing.
                If cCallReport.GetReport(13646, EnumClass.RptFileTypeEnum.Keys, True) Then
                    ' When the as-of date equals the working date, the query reads the deposits'
                    ' present state. No deposit, renewal or overdue date limits apply; the only
                    ' date test is that rows with status 9 are kept when closingdate is after
                    ' crtDate.
                    If mworkingdate = crtDate Then
                        ' With interest included, each group's Amount is principal plus interest
                        ' minus interest paid, TDS and part withdrawals, with nulls counted as 0.
                        ' For example, 10000 + 500 − (200 + 20 + 0) gives 10280.
                        If mIsIncludeIntVch Then
                            mSQL.Append(" select d.scheme,a.alphacode,a.accountname ,d.interestrate,((sum(" + GetIsNullForSQL() + "(d.DepositAmount,0)) + sum (" + GetIsNullForSQL() + "(d.InterestAmount,0))) - (sum(" + GetIsNullForSQL() + "(d.InterestPaid,0)) + sum(" + GetIsNullForSQL() + "(TDS,0)) + sum (" + GetIsNullForSQL() + "(PartWithdrawalPaid,0)))) as Amount , ")
                            ' TTotalAcno is a correlated subquery matched only on interestrate. It
                            ' counts distinct acno across all selected schemes at that rate. In
                            ' the scheme-wise layout, every scheme row for the same rate therefore
                            ' shows the same count.
                            mSQL.Append(" count(d.depositnumber) as TotalDeposit ,(select count(distinct acno) from depositmaster where " + GetIsNullForSQL() + "(status,0)<>9 and interestrate >0 and scheme in (" & mAllSelectedAc & ") and interestrate= d.InterestRate) as TTotalAcno ")
                            mSQL.Append(" from depositmaster d,accounttype a  ")
                            mSQL.Append(" where d.scheme = a.code and  (" + GetIsNullForSQL() + "(d.status,0)<>9 or (" + GetIsNullForSQL() + "(d.status,0) = 9 and d.closingdate >'" + GetDateStringForSQL(crtDate, False) + "')) and d.interestrate > 0 and d.scheme in(" & mAllSelectedAc & ")  ")
                            ' In the current-date branches, the overdue option removes every
                            ' deposit that has any overduedate. The as-of branches below instead
                            ' keep those whose overduedate falls after crtDate.
                            If isForOverDue Then
                                mSQL.Append(" and d.overduedate is null group by d.interestrate,d.scheme,a.alphacode,a.accountname   order by d.interestrate ")
                            Else

                                mSQL.Append(" group by d.interestrate,d.scheme,a.alphacode,a.accountname  order by d.interestrate  ")
                            End If


                        Else
                            ' Without interest, Amount is simply the sum of DepositAmount, with
                            ' nulls counted as 0.
                            mSQL.Append(" select d.scheme,a.alphacode,a.accountname ,d.interestrate,(sum(" + GetIsNullForSQL() + "(d.DepositAmount,0))) as Amount , ")
                            mSQL.Append(" count(d.depositnumber) as TotalDeposit ,(select count(distinct acno) from depositmaster where " + GetIsNullForSQL() + "(status,0)<>9 and interestrate >0 and scheme in (" & mAllSelectedAc & ") and interestrate= d.InterestRate) as TTotalAcno ")
                            mSQL.Append(" from depositmaster d ,accounttype a  ")
                            mSQL.Append(" where d.scheme = a.code and   (" + GetIsNullForSQL() + "(d.status,0)<>9  or (" + GetIsNullForSQL() + "(d.status,0) = 9 and d.closingdate >'" + GetDateStringForSQL(crtDate, False) + "')) and d.interestrate > 0 and d.scheme in(" & mAllSelectedAc & ")  ")
                            If isForOverDue Then
                                mSQL.Append(" and d.overduedate is null  group by d.interestrate,d.scheme,a.alphacode,a.accountname  order by d.interestrate ")
                            Else

                                mSQL.Append(" group by d.interestrate,d.scheme,a.alphacode,a.accountname  order by d.interestrate   ")
                            End If

                        End If

                    Else
                        ' For an earlier date, rows are filtered as of crtDate. Deposits with
                        ' status other than 3 must have depositdate on or before crtDate, and
                        ' those with status 3 must have Renewaldate on or before it. dateofdeposit
                        ' must also be on or before crtDate. Rows with status 9 are kept only if
                        ' closingdate is after crtDate.
                        If mIsIncludeIntVch Then
                            mSQL.Append("select d.interestrate,d.scheme,a.alphacode,a.accountname,((sum(" + GetIsNullForSQL() + "(d.DepositAmount,0)) + sum (" + GetIsNullForSQL() + "(d.InterestAmount,0))) - (sum(" + GetIsNullForSQL() + "(d.InterestPaid,0)) + sum(" + GetIsNullForSQL() + "(TDS,0)) + sum (" + GetIsNullForSQL() + "(PartWithdrawalPaid,0)))) as Amount , ")
                            mSQL.Append("count(d.depositnumber) as TotalDeposit , ")
                            ' The count subquery repeats the same as-of filters as the outer
                            ' query. This keeps TTotalAcno consistent with the deposits that are
                            ' actually summed.
                            mSQL.Append("(select count(distinct acno) from depositmaster where  ")
                            mSQL.Append(" ((depositdate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) <> 3 ) or (Renewaldate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) = 3)) and dateofdeposit <= '" & GetDateStringForSQL(crtDate, False) & "'")
                            mSQL.Append(" and (" + GetIsNullForSQL() + "(status,0) <> 9 or (" + GetIsNullForSQL() + "(status,0) = 9 and closingdate > '" & GetDateStringForSQL(crtDate, False) & "')) ")
                            mSQL.Append("and interestrate >0  ")
                            mSQL.Append("and scheme in (" & mAllSelectedAc & ") and interestrate= d.InterestRate) as TTotalAcno  ")
                            mSQL.Append("from depositmaster d ,accounttype a ")
                            mSQL.Append("where d.scheme =a.code and  ")
                            mSQL.Append(" ((depositdate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) <> 3 ) or (Renewaldate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) = 3)) and dateofdeposit <= '" & GetDateStringForSQL(crtDate, False) & "'")
                            mSQL.Append(" and (" + GetIsNullForSQL() + "(status,0) <> 9 or (" + GetIsNullForSQL() + "(status,0) = 9 and closingdate > '" & GetDateStringForSQL(crtDate, False) & "')) ")
                            mSQL.Append("and d.interestrate > 0 and scheme in(" & mAllSelectedAc & ")  ")
                            If isForOverDue Then
                                ' This is the as-of overdue rule: a deposit stays when it has no
                                ' overduedate or the overduedate comes after crtDate. A deposit
                                ' that fell overdue on or before crtDate is left out.
                                mSQL.Append(" and (d.overduedate is null or d.overduedate > '" & GetDateStringForSQL(crtDate, False) & "')")
                            End If

                            ' Grouping runs by rate first and then by the scheme columns, and
                            ' output is ordered by interest rate.
                            mSQL.Append("group by d.interestrate,d.scheme,a.alphacode,a.accountname  order by d.interestrate  ")

                        ElseIf mIsRD Then
                            ' Amount rebuilds each group's balance as of crtDate. It takes the
                            ' summed depositamount and subtracts the authorised transactions (crdr
                            ' < 4, type < 26, status 0) that fall after crtDate. For example,
                            ' deposits of 12000 with later entries of 1000 and 500 give 10500.
                            mSQL.Append("select d.interestrate,d.scheme,a.alphacode,a.accountname,count(*) TotalDeposit,sum(depositamount) - " + GetIsNullForSQL() + "(sum(l.TrnAmt),0) Amount , ")
                            mSQL.Append(" (select count(distinct acno) ")
                            mSQL.Append(" from depositmaster where " + GetIsNullForSQL() + "(status,0)<>9 and interestrate >0 ")
                            mSQL.Append(" and scheme in (" & mAllSelectedAc & ") and interestrate= d.InterestRate) as TTotalAcno ")
                            mSQL.Append(" from accounttype a,depositmaster d ")
                            ' A left outer join keeps deposits with no later transactions. Their
                            ' TrnAmt is null, and the outer null replacement turns a group with no
                            ' matches into 0 rather than a null Amount.
                            mSQL.Append(" left outer join ")
                            ' The inner union adds together monthlytransactions entries dated
                            ' after crtDate and every matching dailytransactions entry. The outer
                            ' group by then reduces them to one row per Acno and DepositNumber.
                            ' Because each deposit matches at most one l row, its depositamount is
                            ' never counted twice.
                            mSQL.Append(" (select Acno,DepositNumber,sum(TrnAmt) as TrnAmt from (select Acno,DepositNumber," + GetIsNullForSQL() + "(sum(Amount),0) as TrnAmt ")
                            mSQL.Append(" from monthlytransactions ")
                            mSQL.Append(" where crdr <4 and trndate >'" & GetDateStringForSQL(crtDate, False) & "'")
                            mSQL.Append(" and actype in (" & mAllSelectedAc & ") and status = 0 and type <26 and authorised = 1  group by acno,DepositNumber  ")
                            mSQL.Append(" union all select Acno,DepositNumber," + GetIsNullForSQL() + "(sum(Amount),0) as TrnAmt from dailytransactions  where(crdr < 4)")
                            mSQL.Append(" and actype in (" & mAllSelectedAc & ") and status = 0 and type <26 and authorised = 1 group by acno,DepositNumber ) u group by Acno,DepositNumber )  l ")
                            mSQL.Append(" on d.acno =l.acno and d.depositnumber =l.depositnumber ")
                            ' The RD filter has no dateofdeposit test. It uses depositdate for all
                            ' rows and additionally requires renewaldate on or before crtDate for
                            ' status 3. It also skips deposits whose depositamount is not
                            ' positive.
                            mSQL.Append(" where d.scheme =a.code and scheme in (" & mAllSelectedAc & " )  and (" + GetIsNullForSQL() + "(status,0) <> 9  or (" + GetIsNullForSQL() + "(Status,0)=9 and (closingdate>'" & GetDateStringForSQL(crtDate, False) & "')) ) ")
                            mSQL.Append(" and depositamount > 0  and depositdate <='" & GetDateStringForSQL(crtDate, False) & "' ")
                            mSQL.Append(" and (" + GetIsNullForSQL() + "(status,0) <> 3  or (" + GetIsNullForSQL() + "(status,0)=3 and renewaldate <='" & GetDateStringForSQL(crtDate, False) & "')) ")
                            ' This group by has no order by, so the scheme-wise RD rows are not
                            ' explicitly sorted by rate.
                            mSQL.Append(" group by d.interestrate,d.scheme,a.alphacode,a.accountname ")

                        Else
                            ' The as-of branch without interest or RD uses the same date filters
                            ' as the interest branch, but Amount is principal only.
                            mSQL.Append("select d.interestrate,d.scheme,a.alphacode,a.accountname,(sum(" + GetIsNullForSQL() + "(d.DepositAmount,0))) as Amount , ")
                            mSQL.Append("count(d.depositnumber) as TotalDeposit , ")
                            mSQL.Append("(select count(distinct acno) from depositmaster where  ")
                            mSQL.Append(" ((depositdate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) <> 3 ) or (Renewaldate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) = 3)) and dateofdeposit <= '" & GetDateStringForSQL(crtDate, False) & "'")
                            mSQL.Append(" and (" + GetIsNullForSQL() + "(status,0) <> 9 or (" + GetIsNullForSQL() + "(status,0) = 9 and closingdate > '" & GetDateStringForSQL(crtDate, False) & "')) ")
                            mSQL.Append("and interestrate >0  ")
                            mSQL.Append("and scheme in (" & mAllSelectedAc & ") and interestrate= d.InterestRate) as TTotalAcno  ")
                            mSQL.Append("from depositmaster d ,accounttype a ")
                            mSQL.Append("where d.scheme =a.code and  ")
                            mSQL.Append(" ((depositdate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) <> 3 ) or (Renewaldate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) = 3)) and dateofdeposit <= '" & GetDateStringForSQL(crtDate, False) & "'")
                            mSQL.Append(" and (" + GetIsNullForSQL() + "(status,0) <> 9 or (" + GetIsNullForSQL() + "(status,0) = 9 and closingdate > '" & GetDateStringForSQL(crtDate, False) & "')) ")
                            mSQL.Append(" and d.interestrate > 0 and scheme in(" & mAllSelectedAc & ")  ")
                            If isForOverDue Then
                                mSQL.Append(" and (d.overduedate is null or d.overduedate > '" & GetDateStringForSQL(crtDate, False) & "')")
                            End If

                            mSQL.Append("group by d.interestrate,d.scheme,a.alphacode,a.accountname  order by d.interestrate  ")
                        End If
                    End If

                    ' OpenDataTable runs the assembled text. This line is reached only when the
                    ' template loaded, so mSQL is never empty here.
                    mDt = OpenDataTable(mSQL.ToString, "", True)
                End If
            Else
                ' The plain layout groups by interestrate alone, with no join to accounttype. Its
                ' SQL otherwise follows the scheme-wise branches clause for clause.
                If cCallReport.GetReport(10142, EnumClass.RptFileTypeEnum.Keys, True) Then
                    If mworkingdate = crtDate Then
                        ' Current-date, interest-inclusive totals per rate use the same Amount
                        ' arithmetic as the scheme-wise version, summed over all selected schemes
                        ' together.
                        If mIsIncludeIntVch Then
                            mSQL.Append(" select d.interestrate,((sum(" + GetIsNullForSQL() + "(d.DepositAmount,0)) + sum (" + GetIsNullForSQL() + "(d.InterestAmount,0))) - (sum(" + GetIsNullForSQL() + "(d.InterestPaid,0)) + sum(" + GetIsNullForSQL() + "(TDS,0)) + sum (" + GetIsNullForSQL() + "(PartWithdrawalPaid,0)))) as Amount , ")
                            mSQL.Append(" count(d.depositnumber) as TotalDeposit ,(select count(distinct acno) from depositmaster where " + GetIsNullForSQL() + "(status,0)<>9 and interestrate >0 and scheme in (" & mAllSelectedAc & ") and interestrate= d.InterestRate) as TTotalAcno ")
                            mSQL.Append(" from depositmaster d ")
                            mSQL.Append(" where (" + GetIsNullForSQL() + "(d.status,0)<>9 or (" + GetIsNullForSQL() + "(d.status,0) = 9 and d.closingdate >'" + GetDateStringForSQL(crtDate, False) + "')) and d.interestrate > 0 and d.scheme in(" & mAllSelectedAc & ")  ")
                            If isForOverDue Then
                                ' The overdue filter, group by and order by are appended as one
                                ' piece. Any other text added before this point lands inside the
                                ' where clause.
                                mSQL.Append(" and d.overduedate is null group by d.interestrate order by d.interestrate  ")
                            Else

                                mSQL.Append(" group by d.interestrate order by d.interestrate  ")
                            End If
                        Else
                            mSQL.Append(" select d.interestrate,(sum(" + GetIsNullForSQL() + "(d.DepositAmount,0))) as Amount , ")
                            mSQL.Append(" count(d.depositnumber) as TotalDeposit ,(select count(distinct acno) from depositmaster where " + GetIsNullForSQL() + "(status,0)<>9 and interestrate >0 and scheme in (" & mAllSelectedAc & ") and interestrate= d.InterestRate) as TTotalAcno ")
                            mSQL.Append(" from depositmaster d ")
                            mSQL.Append(" where (" + GetIsNullForSQL() + "(d.status,0)<>9  or (" + GetIsNullForSQL() + "(d.status,0) = 9 and d.closingdate >'" + GetDateStringForSQL(crtDate, False) + "')) and d.interestrate > 0 and d.scheme in(" & mAllSelectedAc & ")  ")
                            If isForOverDue Then
                                mSQL.Append(" and d.overduedate is null  group by d.interestrate order by d.interestrate  ")
                            Else

                                mSQL.Append(" group by d.interestrate order by d.interestrate  ")
                            End If

                        End If
                    Else
                        ' As-of, interest-inclusive totals per rate use the deposit and renewal
                        ' date rules described for the scheme-wise branch.
                        If mIsIncludeIntVch Then
                            mSQL.Append("select d.interestrate,((sum(" + GetIsNullForSQL() + "(d.DepositAmount,0)) + sum (" + GetIsNullForSQL() + "(d.InterestAmount,0))) - (sum(" + GetIsNullForSQL() + "(d.InterestPaid,0)) + sum(" + GetIsNullForSQL() + "(TDS,0)) + sum (" + GetIsNullForSQL() + "(PartWithdrawalPaid,0)))) as Amount , ")
                            mSQL.Append("count(d.depositnumber) as TotalDeposit , ")
                            mSQL.Append("(select count(distinct acno) from depositmaster where  ")
                            mSQL.Append(" ((depositdate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) <> 3 ) or (Renewaldate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) = 3)) and dateofdeposit <= '" & GetDateStringForSQL(crtDate, False) & "'")
                            mSQL.Append(" and (" + GetIsNullForSQL() + "(status,0) <> 9 or (" + GetIsNullForSQL() + "(status,0) = 9 and closingdate > '" & GetDateStringForSQL(crtDate, False) & "')) ")
                            mSQL.Append("and interestrate >0  ")
                            mSQL.Append("and scheme in (" & mAllSelectedAc & ") and interestrate= d.InterestRate) as TTotalAcno  ")
                            mSQL.Append("from depositmaster d ")
                            mSQL.Append("where ")
                            mSQL.Append(" ((depositdate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) <> 3 ) or (Renewaldate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) = 3)) and dateofdeposit <= '" & GetDateStringForSQL(crtDate, False) & "'")
                            mSQL.Append(" and (" + GetIsNullForSQL() + "(status,0) <> 9 or (" + GetIsNullForSQL() + "(status,0) = 9 and closingdate > '" & GetDateStringForSQL(crtDate, False) & "')) ")
                            mSQL.Append("and d.interestrate > 0 and scheme in(" & mAllSelectedAc & ")  ")
                            ' The overdue condition goes before the group by appended below.
                            ' Moving it after would break the statement.
                            If isForOverDue Then
                                mSQL.Append(" and (d.overduedate is null or d.overduedate > '" & GetDateStringForSQL(crtDate, False) & "')")
                            End If

                            mSQL.Append("group by d.interestrate order by d.interestrate  ")

                        ElseIf mIsRD Then
                            ' This is the RD balance per rate: count(*) counts deposits, and later
                            ' transactions from both transaction tables are subtracted from the
                            ' summed deposit amount.
                            mSQL.Append("select d.interestrate,count(*) TotalDeposit,sum(depositamount) - " + GetIsNullForSQL() + "(sum(l.TrnAmt),0) Amount , ")
                            mSQL.Append(" (select count(distinct acno) ")
                            mSQL.Append(" from depositmaster where " + GetIsNullForSQL() + "(status,0)<>9 and interestrate >0 ")
                            mSQL.Append(" and scheme in (" & mAllSelectedAc & ") and interestrate= d.InterestRate) as TTotalAcno ")
                            mSQL.Append(" from depositmaster d ")
                            mSQL.Append(" left outer join ")
                            mSQL.Append(" (select Acno,DepositNumber,sum(TrnAmt) as TrnAmt from (select Acno,DepositNumber," + GetIsNullForSQL() + "(sum(Amount),0) as TrnAmt ")
                            mSQL.Append(" from monthlytransactions ")
                            mSQL.Append(" where crdr <4 and trndate >'" & GetDateStringForSQL(crtDate, False) & "'")
                            mSQL.Append(" and actype in (" & mAllSelectedAc & ") and status = 0 and type <26 and authorised = 1  group by acno,DepositNumber  ")
                            mSQL.Append(" union all select Acno,DepositNumber," + GetIsNullForSQL() + "(sum(Amount),0) as TrnAmt from dailytransactions  where(crdr < 4)")
                            mSQL.Append(" and actype in (" & mAllSelectedAc & ") and status = 0 and type <26 and authorised = 1 group by acno,DepositNumber ) u group by Acno,DepositNumber )  l ")
                            mSQL.Append(" on d.acno =l.acno and d.depositnumber =l.depositnumber ")
                            ' The where columns here are unqualified because only depositmaster
                            ' and the derived table l are in scope. l exposes just Acno,
                            ' DepositNumber and TrnAmt, so status, scheme and the dates resolve to
                            ' depositmaster.
                            mSQL.Append(" where scheme in (" & mAllSelectedAc & " )  and (" + GetIsNullForSQL() + "(status,0) <> 9  or (" + GetIsNullForSQL() + "(Status,0)=9 and (closingdate>'" & GetDateStringForSQL(crtDate, False) & "')) ) ")
                            mSQL.Append(" and depositamount > 0  and depositdate <='" & GetDateStringForSQL(crtDate, False) & "' ")
                            mSQL.Append(" and (" + GetIsNullForSQL() + "(status,0) <> 3  or (" + GetIsNullForSQL() + "(status,0)=3 and renewaldate <='" & GetDateStringForSQL(crtDate, False) & "')) ")
                            ' The group by has no table prefix and no order by. The name resolves
                            ' only to depositmaster's interestrate.
                            mSQL.Append(" group by interestrate")

                        Else
                            ' The as-of, principal-only totals per rate are the simplest variant:
                            ' summed DepositAmount with the same date and closing filters.
                            mSQL.Append("select d.interestrate,(sum(" + GetIsNullForSQL() + "(d.DepositAmount,0))) as Amount , ")
                            mSQL.Append("count(d.depositnumber) as TotalDeposit , ")
                            mSQL.Append("(select count(distinct acno) from depositmaster where  ")
                            mSQL.Append(" ((depositdate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) <> 3 ) or (Renewaldate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) = 3)) and dateofdeposit <= '" & GetDateStringForSQL(crtDate, False) & "'")
                            mSQL.Append(" and (" + GetIsNullForSQL() + "(status,0) <> 9 or (" + GetIsNullForSQL() + "(status,0) = 9 and closingdate > '" & GetDateStringForSQL(crtDate, False) & "')) ")
                            mSQL.Append("and interestrate >0  ")
                            mSQL.Append("and scheme in (" & mAllSelectedAc & ") and interestrate= d.InterestRate) as TTotalAcno  ")
                            mSQL.Append("from depositmaster d ")
                            mSQL.Append("where ")
                            mSQL.Append(" ((depositdate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) <> 3 ) or (Renewaldate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) = 3)) and dateofdeposit <= '" & GetDateStringForSQL(crtDate, False) & "'")
                            mSQL.Append(" and (" + GetIsNullForSQL() + "(status,0) <> 9 or (" + GetIsNullForSQL() + "(status,0) = 9 and closingdate > '" & GetDateStringForSQL(crtDate, False) & "')) ")
                            mSQL.Append(" and d.interestrate > 0 and scheme in(" & mAllSelectedAc & ")  ")
                            ' The optional overdue filter keeps deposits not yet overdue at
                            ' crtDate, as in the other as-of branches.
                            If isForOverDue Then
                                mSQL.Append(" and (d.overduedate is null or d.overduedate > '" & GetDateStringForSQL(crtDate, False) & "')")
                            End If

                            mSQL.Append("group by d.interestrate order by d.interestrate  ")
                        End If
                    End If

                    ' The query runs only inside the successful-template branch. A failed load
                    ' leaves mDt as the empty table created at the start.
                    mDt = OpenDataTable(mSQL.ToString, "", True)
                End If
            End If

            ' The logged text is empty when the template failed to load, because no SQL was built
            ' in that case.
            AddToLog("GetFdRateWiseDeposit", mSQL.ToString)
            ' An empty result covers both no matching deposits and a failed template load. Either
            ' way, callers must check blnData or test for Nothing before showing anything.
            If mDt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                ' The header text objects are located by name in the first section of
                ' PageHeaderArea1. A template lacking any of these names makes the lookup throw,
                ' and the Catch below reports it.
                CType(cCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = StrTItle
                CType(cCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                ' The operator line joins the user id and terminal number with a slash, for
                ' example "u1 / 3".
                CType(cCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
                ' The result table is bound to the report's first table. Its column names must
                ' match the fields the selected template expects, which differ between the
                ' scheme-wise and plain layouts.
                cCallReport.m_Report.Database.Tables(0).SetDataSource(mDt)
                blnData = True
                ' The returned document is the instance GetReport loaded, now holding the data and
                ' header text.
                Return cCallReport.m_Report
            End If
        Catch ex As Exception
            ' Any failure in loading, querying or filling the report is rethrown as the exception
            ' LANVOVEXError returns, tagged with the method name and g_modName. Callers never
            ' receive a partly filled report.
            Throw LANVOVEXError(ex, "GetFdRateWiseDeposit", g_modName, True)
        End Try
    End Function


#End Region

End Class
