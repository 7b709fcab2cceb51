' Builds two Crystal deposit reports by composing SQL text, loading the results into DataTables
' and binding them to report templates loaded through clsCallReport. The rate-wise method first
' normalises the scheme code list through the private helper at the bottom. It then picks one of
' several query shapes, depending on whether the report date is the working date and on the
' interest, RD and overdue flags, and fills the header text objects. The agent-wise RD method
' copies one day's transactions into a uniquely named temporary table, then runs a detail query
' and a per-agent summary query against it, binding the summary to a subreport. Both methods
' report an empty result through the ByRef flag plus a Nothing return, and rewrap failures through
' LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text
Imports Functions.VBFunctions
Imports CrystalDecisions.CrystalReports.Engine


Partial Public Class clsReport4
    Inherits clsCommon
    ''' <summary>
    ''' Returns one row per interest rate with an outstanding Amount, a TotalDeposit row count and a
    ''' TTotalAcno account count for the selected schemes. When crtDate differs from mworkingdate,
    ''' date conditions rebuild the position as it stood on crtDate.
    ''' </summary>
    Public Function GetFdRateWiseDepositKUCB(ByRef blnData As Boolean, ByVal StrTItle As String, _
                                        ByVal mworkingdate As Date,
                                        ByVal crtDate As Date,
                                        ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mAllSelectedAc As String = "", Optional ByVal mIsIncludeIntVch As Boolean = False, Optional ByVal mIsRD As Boolean = False, Optional ByVal isForOverDue As Boolean = False) As ReportDocument
        Dim strSql As New StringBuilder
        Dim m_Rs As DataTable
        m_Rs = New DataTable
        Dim m_Report As New clsCallReport

        Try
            ' Normalised before any SQL uses it, so "'101', 102" becomes "101,102". A non-numeric
            ' entry throws ArgumentException, which the Catch below rewraps.
            mAllSelectedAc = ToSchemeCodeList(mAllSelectedAc)
            ' If template 10142 does not load, no query runs and m_Rs stays the empty table
            ' created above. The method then logs an empty SQL string and returns Nothing with
            ' blnData False.
            If m_Report.GetReport(10142, RptFileTypeEnum.Std, True) = True Then
                ' On the working date only status and closing date are checked. For any other
                ' date, the later branches also test deposit, renewal and overdue dates against
                ' crtDate.
                If (mworkingdate = crtDate) Then
                    If mIsIncludeIntVch Then
                        ' Amount = deposit + accrued interest − (interest paid + cumulative tax +
                        ' part withdrawal), with each null counted as 0. For example, 10000 + 800
                        ' − (300 + 50 + 0) = 10450.
                        strSql.Append(" select d.interestrate," + "((sum(" + GetIsNullForSQL() + "(d.DepositAmount,0)) + sum " + "(" + GetIsNullForSQL() + "(d.InterestAmount,0))) - " + "(sum(" + GetIsNullForSQL() + "(d.InterestPaid,0)) + sum(" + GetIsNullForSQL() + "(cummulativetax,0)) + sum " + "(" + GetIsNullForSQL() + "(partwithdrawal,0))))" + " as Amount , ")
                        ' The subquery counts distinct accounts at the same rate within the
                        ' selected schemes. It has no branch filter and excludes only status 9, so
                        ' it can differ from TotalDeposit, which counts rows after all outer
                        ' filters.
                        strSql.Append(" count(d.depositnumber) as TotalDeposit " + "," + "(select count(distinct acno) from depositmaster where " + GetIsNullForSQL() + "(status,0)<>9 and interestrate >0 and scheme in (" + mAllSelectedAc + ") and interestrate= d.InterestRate) as TTotalAcno ")
                        strSql.Append(" from depositmaster d ")
                        ' Status 9 rows stay in only when closingdate is strictly after crtDate. A
                        ' deposit closed on the 15th therefore still counts for the 14th but not
                        ' for the 15th.
                        strSql.Append(" where (" + GetIsNullForSQL() + "(d.status,0)<>9 or (" + GetIsNullForSQL() + "(d.status,0) = 9 and d.closingdate >'" & GetDateStringForSQL(crtDate, False) & "')) and d.interestrate > 0 and d.scheme in(" & mAllSelectedAc & ")  ")
                        ' HOBRANCHCODE gives a consolidated figure across branches, and any other
                        ' code restricts rows to that branch.
                        If mbranchcode <> HOBRANCHCODE Then
                            strSql.Append(" and d.branchcode = " & mbranchcode)
                        End If
                        ' In the working-date path, overdue mode keeps only rows with no overdue
                        ' date at all. The GROUP BY text is appended after the filter so the WHERE
                        ' clause stays complete.
                        If isForOverDue Then
                            strSql.Append(" and d.overduedate is null " & "group by d.interestrate order by d.interestrate  ")
                        Else
                            strSql.Append(" group by d.interestrate order by d.interestrate  ")
                        End If
                    Else
                        ' Without interest the Amount is the principal total only. Filters and
                        ' counts match the interest branch above.
                        strSql.Append(" select d.interestrate," + "(sum(" + GetIsNullForSQL() + "(d.DepositAmount,0))) as Amount , ")
                        strSql.Append(" count(d.depositnumber) as TotalDeposit " + "," + "(select count(distinct acno) from depositmaster where " + GetIsNullForSQL() + "(status,0)<>9 and interestrate >0 and scheme in (" + mAllSelectedAc + ") and interestrate= d.InterestRate) as TTotalAcno ")
                        strSql.Append(" from depositmaster d ")
                        strSql.Append(" where (" + GetIsNullForSQL() + "(d.status,0)<>9  or (" + GetIsNullForSQL() + "(d.status,0) = 9 and d.closingdate >'" & GetDateStringForSQL(crtDate, False) & "')) and d.interestrate > 0 and d.scheme in(" & mAllSelectedAc & ")  ")
                        If mbranchcode <> HOBRANCHCODE Then
                            strSql.Append(" and d.branchcode = " & mbranchcode)
                        End If
                        If isForOverDue Then
                            strSql.Append(" and d.overduedate is null  group by d.interestrate order by d.interestrate  ")
                        Else
                            strSql.Append(" group by d.interestrate order by d.interestrate  ")
                        End If
                    End If

                Else
                    ' For a past date, the subquery repeats the outer date and closure conditions,
                    ' without the branch filter, so TTotalAcno reflects accounts that existed on
                    ' crtDate.
                    If mIsIncludeIntVch Then
                        strSql.Append("select d.interestrate," + "((sum(" + GetIsNullForSQL() + "(d.DepositAmount,0)) + sum " + "(" + GetIsNullForSQL() + "(d.InterestAmount,0))) - " + "(sum(" + GetIsNullForSQL() + "(d.InterestPaid,0)) + sum(" + GetIsNullForSQL() + "(cummulativetax,0)) + sum " + "(" + GetIsNullForSQL() + "(partwithdrawal,0))))" + " as Amount , ")
                        strSql.Append("count(d.depositnumber) as TotalDeposit , ")
                        strSql.Append("(select count(distinct acno) from depositmaster where  ")
                        strSql.Append(" ((depositdate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) <> 3 ) or (Renewaldate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) = 3)) and dateofdeposit <= '" & GetDateStringForSQL(crtDate, False) & "'")
                        strSql.Append(" and (" + GetIsNullForSQL() + "(status,0) <> 9 or (" + GetIsNullForSQL() + "(status,0) = 9 and closingdate > '" & GetDateStringForSQL(crtDate, False) & "')) ")
                        strSql.Append("and interestrate >0  ")
                        strSql.Append("and scheme in (" & mAllSelectedAc & ") and interestrate= d.InterestRate) as TTotalAcno  ")
                        strSql.Append("from depositmaster d ")
                        strSql.Append("where ")
                        ' Status 3 rows are dated by Renewaldate and all others by depositdate,
                        ' and every row also needs dateofdeposit on or before crtDate. A status 3
                        ' row whose Renewaldate is after crtDate is excluded even if its
                        ' depositdate is earlier.
                        strSql.Append(" ((depositdate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) <> 3 ) or (Renewaldate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) = 3)) and dateofdeposit <= '" & GetDateStringForSQL(crtDate, False) & "'")
                        strSql.Append(" and (" + GetIsNullForSQL() + "(status,0) <> 9 or (" + GetIsNullForSQL() + "(status,0) = 9 and closingdate > '" & GetDateStringForSQL(crtDate, False) & "')) ")
                        If mbranchcode <> HOBRANCHCODE Then
                            strSql.Append(" and d.branchcode = " & mbranchcode)
                        End If
                        strSql.Append(" and d.interestrate > 0 and scheme in(" & mAllSelectedAc & ")  ")
                        If isForOverDue Then
                            ' For a past date, a deposit counts as not overdue when it has no
                            ' overdue date or that date falls after crtDate.
                            strSql.Append(" and (d.overduedate is null or d.overduedate > '" & GetDateStringForSQL(crtDate, False) & "')")
                        End If
                        strSql.Append("group by d.interestrate order by d.interestrate  ")
                    ElseIf mIsRD Then

                        ' This path is reached only for a past date without interest. Amount rolls
                        ' principal back by subtracting posted transactions: depositamount 12000
                        ' with 1000 from later monthly rows and 500 from daily rows gives 10500.
                        ' The left join keeps accounts with no postings, and the null check turns
                        ' their subtraction into 0.
                        strSql.Append("select d.interestrate,count(*) TotalDeposit,sum(depositamount) - " + GetIsNullForSQL() + "(sum(l.TrnAmt),0) Amount , ")
                        strSql.Append(" (select count(distinct acno) ")
                        strSql.Append(" from depositmaster where " + GetIsNullForSQL() + "(status,0)<>9 and interestrate >0 ")
                        strSql.Append(" and scheme in (" & mAllSelectedAc & ") and interestrate= d.InterestRate) as TTotalAcno ")
                        strSql.Append(" from depositmaster d ")
                        strSql.Append(" left outer join ")
                        strSql.Append(" (select Acno, sum(TrnAmt) as TrnAmt from (select Acno," + GetIsNullForSQL() + "(sum(Amount),0) as TrnAmt ")
                        strSql.Append(" from monthlytransactions ")
                        ' Monthly rows count only when dated after crtDate, while daily rows are
                        ' taken without a date test. Both sources keep only crdr below 4, type
                        ' below 26, status 0 and authorised 1.
                        strSql.Append(" where crdr <4 and trndate >'" & GetDateStringForSQL(crtDate, False) & "'")
                        strSql.Append(" and actype in (" & mAllSelectedAc & ") and status = 0 and type <26 and authorised = 1  group by acno  ")
                        strSql.Append(" union all select Acno," + GetIsNullForSQL() + "(sum(Amount),0) as TrnAmt from dailytransactions  where(crdr < 4)")
                        ' The union is regrouped by acno so each account contributes one total.
                        ' The join to depositmaster then stays one row per deposit and count(*) is
                        ' not inflated.
                        strSql.Append(" and actype in (" & mAllSelectedAc & ") and status = 0 and type <26 and authorised = 1 group by acno ) u group by acno )  l ")
                        strSql.Append(" on d.acno =l.acno ")
                        strSql.Append(" where scheme in (" & mAllSelectedAc & " )  and (" + GetIsNullForSQL() + "(status,0) <> 9  or (" + GetIsNullForSQL() + "(Status,0)=9 and (closingdate>'" & GetDateStringForSQL(crtDate, False) & "')) ) ")
                        strSql.Append(" and depositamount > 0  and depositdate <='" & GetDateStringForSQL(crtDate, False) & "' ")
                        If mbranchcode <> HOBRANCHCODE Then
                            strSql.Append(" and d.branchcode = " & mbranchcode)
                        End If
                        ' Closure and renewal conditions here mirror the other past-date branches,
                        ' with renewaldate on or before crtDate required for status 3 rows.
                        strSql.Append(" and (" + GetIsNullForSQL() + "(status,0) <> 3  or (" + GetIsNullForSQL() + "(status,0)=3 and renewaldate <='" & GetDateStringForSQL(crtDate, False) & "')) ")
                        strSql.Append(" group by interestrate")
                    Else

                        ' The principal-only past-date variant uses the same date, closure and
                        ' overdue filters as the interest branch above.
                        strSql.Append("select d.interestrate," + "(sum(" + GetIsNullForSQL() + "(d.DepositAmount,0))) as Amount , ")
                        strSql.Append("count(d.depositnumber) as TotalDeposit , ")
                        strSql.Append("(select count(distinct acno) from depositmaster where  ")
                        strSql.Append(" ((depositdate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) <> 3 ) or (Renewaldate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) = 3)) and dateofdeposit <= '" & GetDateStringForSQL(crtDate, False) & "'")
                        strSql.Append(" and (" + GetIsNullForSQL() + "(status,0) <> 9 or (" + GetIsNullForSQL() + "(status,0) = 9 and closingdate > '" & GetDateStringForSQL(crtDate, False) & "')) ")
                        strSql.Append("and interestrate >0  ")
                        strSql.Append("and scheme in (" & mAllSelectedAc & ") and interestrate= d.InterestRate) as TTotalAcno  ")
                        strSql.Append("from depositmaster d ")
                        strSql.Append("where ")
                        strSql.Append(" ((depositdate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) <> 3 ) or (Renewaldate <= '" & GetDateStringForSQL(crtDate, False) & "' and " + GetIsNullForSQL() + "(status,0) = 3)) and dateofdeposit <= '" & GetDateStringForSQL(crtDate, False) & "'")
                        strSql.Append(" and (" + GetIsNullForSQL() + "(status,0) <> 9 or (" + GetIsNullForSQL() + "(status,0) = 9 and closingdate > '" & GetDateStringForSQL(crtDate, False) & "')) ")
                        If mbranchcode <> HOBRANCHCODE Then
                            strSql.Append(" and d.branchcode = " & mbranchcode)
                        End If
                        strSql.Append(" and d.interestrate > 0 and scheme in(" & mAllSelectedAc & ")  ")
                        If isForOverDue Then
                            strSql.Append(" and (d.overduedate is null or d.overduedate > '" & GetDateStringForSQL(crtDate, False) & "')")
                        End If
                        strSql.Append("group by d.interestrate order by d.interestrate  ")
                    End If

                End If
                ' Runs whichever single query the branches built.
                m_Rs = OpenDataTable(strSql.ToString(), "", True)
            End If
            AddToLog("GetFdRateWiseDeposit", strSql.ToString)
            ' No rows is not an error: the caller learns of it through blnData False and a Nothing
            ' report.
            If m_Rs.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' These object names must match the report template, or the cast throws and the error
            ' is rethrown through LANVOVEXError.
            CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = StrTItle
            CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            ' The template reads its fields from the first table, so the column aliases
            ' interestrate, Amount, TotalDeposit and TTotalAcno feed it by name.
            m_Report.m_Report.Database.Tables(0).SetDataSource(m_Rs)
            blnData = True
            Return m_Report.m_Report
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetFdRateWiseDepositKUCB", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists RD transactions posted on fromDate, per agent and account, splitting amounts into lien
    ''' and non-lien, with an as-on balance for each account. A per-agent summary goes to a
    ''' subreport. Account and agent ranges are inclusive through BETWEEN.
    ''' </summary>
    Public Function GetRDAgentWiseBal(ByRef blnData As Boolean, strTitle As String, FAgent As Integer, TAgent As Integer, pFAcno As Double, pTAcno As Double, _
                                    pFAcType As Integer, pTAcType As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
                                    ByVal userid As String, ByVal terminalid As Integer, Optional ByVal reportFor As Short = 1,
                                      Optional ByVal showLien As Short = 0,
                                      Optional ByVal fromDate As Date = #12:00:00 AM#, Optional ByVal toDate As Date = #12:00:00 AM#) As ReportDocument

        Dim strSql As New StringBuilder
        Dim m_SumSql As New StringBuilder
        Dim m_SumRs As DataTable
        Dim m_Rs As DataTable
        m_Rs = New DataTable
        m_SumRs = New DataTable
        Dim m_Report As New clsCallReport
        Dim m_SumTbl As String
        Dim tblCurrentTrans As String = ""

        Try

            If m_Report.GetReport(13440, RptFileTypeEnum.Std, True) = True Then
                ' The name combines the 12-hour clock, a random 0–999 and the terminal. At
                ' 10:30:45 with 542 on terminal 7 it gives "#RDTranTbl1030455427"; the leading #
                ' makes it a SQL Server session-local temporary table.
                m_SumTbl = "#RDTranTbl" & Now.ToString("hhmmss") & Int(Rnd() * 1000S) & terminalid

                'Create Temp Table
                strSql.Append(" select * into " & m_SumTbl & " from  ")
                ' Postings for the working date are read from DailyTransactions, and earlier dates
                ' from the month table named by GetTrnMonthTableName.
                If (fromDate = mworkingdate) Then
                    tblCurrentTrans = "DailyTransactions"
                Else
                    tblCurrentTrans = GetTrnMonthTableName(fromDate, False)
                End If
                ' SELECT INTO copies only fromDate rows in the account range, and the branch when
                ' one is set, so both later queries scan a small set.
                strSql.Append(tblCurrentTrans & "  where  trnDate = '" & GetDateStringForSQL(fromDate, False) & "'")
                strSql.Append(" and acno between " & pFAcno & " and " & pTAcno)
                If mbranchcode <> HOBRANCHCODE Then
                    strSql.Append(" and branchcode = " & mbranchcode)
                End If

                ' This must run before either query below, because both select from the temporary
                ' table it creates.
                ExecuteQuery(strSql.ToString, False, 180)
                ' Clears the builder so it can be reused for the detail query.
                strSql.Length = 0

                'Summary
                strSql.Append(" Select A.AcNo, A.Name, DDT.trnDate as TransactionDate, ")
                ' A Lien flag of 1 puts the amount in LienAmount and 0 puts it in OtherAmount; any
                ' other value yields 0 in both columns.
                strSql.Append(" Case " + GetIsNullForSQL() + "(DM.Lien,0) When 1 Then " + GetIsNullForSQL() + "(DDT.Amount,0) Else 0 End LienAmount, ")
                strSql.Append(" Case " + GetIsNullForSQL() + "(DM.Lien,0) When 0 Then " + GetIsNullForSQL() + "(DDT.Amount,0) Else 0 End OtherAmount, ")
                strSql.Append(" DA.Code As AgentCode, DA.AgentName, ")
                ' AsOnBalance falls back in order. It takes the Balances closing balance on
                ' fromDate, else the opening balance on the first later Balances date, else a
                ' figure built from depositmaster: (deposit − partwithdrawal) + (interest −
                ' PartwithdrawalDue) − (interestpaid − partwithdrawalpaid) − (tax −
                ' PartwithdrawalTax) + excess interest. For example, 12000 + 500 − 200 − 20 + 0 =
                ' 12280.
                strSql.Append(" " + GetIsNullForSQL() + "((Select ClosingBalance From Balances Where TrnDate = '" + GetDateStringForSQL(fromDate, False) + "' And AcNo = A.AcNo), " + GetIsNullForSQL() + "((Select OpeningBalance From Balances b1 Where TrnDate = (Select Min(TrnDate) From Balances b2 Where b1.AcNo = b2.AcNo and b1.BranchCode = b2.BranchCode And TrnDate >'" + GetDateStringForSQL(fromDate, False) + "') And AcNo =A.AcNo),(" + GetIsNullForSQL() + "(dm.depositamount,0)- " + GetIsNullForSQL() + "(dm.partwithdrawal,0)) + (" + GetIsNullForSQL() + "(dm.interestamount,0) - " + GetIsNullForSQL() + "(PartwithdrawalDue,0))-(" + GetIsNullForSQL() + "(interestpaid,0) - " + GetIsNullForSQL() + "(dm.partwithdrawalpaid,0)) - (" + GetIsNullForSQL() + "(dm.CummulativeTax,0) - " + GetIsNullForSQL() + "(dm.PartwithdrawalTax,0)) + " + GetIsNullForSQL() + "(dm.Excessinterest,0))) As AsOnBalance ")
                ' These are comma joins with their conditions in WHERE. The accounttype join
                ' limits rows to term-deposit accounts whose scheme nature is 'R'.
                strSql.Append(" From RDAgent DA, DepositMaster DM, Accounts A,accounttype at, " & m_SumTbl & " DDT ")
                strSql.Append(" Where a.basetype = " & AccountBaseTypeEnum.Term_Deposits & " and a.actype = at.code and at.schemenature='R' ")
                strSql.Append(" and DA.Code = DM.Agent And DA.BranchCode = DM.BranchCode ")
                strSql.Append(" And DM.AcNo = A.AcNo And DM.BranchCode = A.BranchCode And DM.AcNo = DDT.AcNo ")
                ' Status 9 deposits are left out of the detail listing.
                strSql.Append(" And A.AcNo Between " & pFAcno & " And " & pTAcno & " And " & GetIsNullForSQL() + "(DM.Status,0) <> 9 ")
                If mbranchcode <> HOBRANCHCODE Then
                    strSql.Append(" and DA.branchcode = " & mbranchcode)
                End If
                strSql.Append(" And DM.Agent between  " & FAgent & " and  " & TAgent)
                strSql.Append(" Order By DM.agent, DM.AcNo, DDT.TrnDate ")

                'Crystal Sub Report
                m_SumSql.Append(" Select DM.BranchCode, DA.Code, DA.AgentName, ")
                ' Sums the same lien/other split per branch and agent for the subreport.
                m_SumSql.Append(" Sum(Case " + GetIsNullForSQL() + "(DM.Lien,0) When 1 Then IsNull(DDT.Amount,0) Else 0 End) LienAmount, ")
                m_SumSql.Append(" Sum(Case " + GetIsNullForSQL() + "(DM.Lien,0) When 0 Then IsNull(DDT.Amount,0) Else 0 End) OtherAmount, ")
                ' Each joined transaction row adds 1, so an account with two postings that day
                ' adds 2 to its count.
                m_SumSql.Append(" Sum(Case " + GetIsNullForSQL() + "(DM.Lien,0) When 1 Then 1 Else 0 End) LienAcCount, ")
                m_SumSql.Append(" Sum(Case " + GetIsNullForSQL() + "(DM.Lien,0) When 0 Then 1 Else 0 End) OtherAcCount ")
                m_SumSql.Append(" From RDAgent DA, DepositMaster DM,accounttype at, " & m_SumTbl & " DDT ")
                ' Unlike the detail query, the scheme check here uses dm.scheme directly instead
                ' of joining Accounts.
                m_SumSql.Append(" Where at.basetype = " & AccountBaseTypeEnum.Term_Deposits & " and dm.scheme = at.code and at.schemenature='R' ")
                m_SumSql.Append(" and DA.Code = DM.Agent And DA.BranchCode = DM.BranchCode ")
                m_SumSql.Append(" And DM.AcNo = DDT.AcNo ")
                m_SumSql.Append(" And DM.AcNo Between " & pFAcno & " And " & pTAcno & " And " + GetIsNullForSQL() + "(DM.Status,0) <> 9 ")
                m_SumSql.Append(" And DDT.TrnDate = '" & GetDateStringForSQL(fromDate, False) & "'")
                If mbranchcode <> HOBRANCHCODE Then
                    m_SumSql.Append(" and DA.branchcode = " & mbranchcode)
                End If
                m_SumSql.Append(" And DM.Agent between  " & FAgent & " and  " & TAgent)
                m_SumSql.Append(" Group By DM.BranchCode, DA.Code, DA.AgentName ")
                m_SumSql.Append(" Order By DM.BranchCode, DA.Code ")
                ' Only the detail query runs at this point. The summary waits until the main table
                ' is bound.
                m_Rs = OpenDataTable(strSql.ToString(), "", False)

            End If

            AddToLog("GetRDAgentWiseBal", strSql.ToString)
            ' This check also covers a template that failed to load, because m_Rs is then still
            ' the empty table.
            If m_Rs.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            m_Report.m_Report.Database.Tables(0).SetDataSource(m_Rs)
            ' Failures while setting header text or loading and binding the summary are caught and
            ' discarded. The detail report is still returned with blnData True.
            Try
                ' The title carries fromDate as dd/MM/yyyy. The footer below shows the working
                ' date together with the current clock time.
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strTitle & ", For Date " & fromDate.ToString("dd/MM/yyyy")
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
                CType(m_Report.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Date : " & mworkingdate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & userid & " / " & terminalid

                m_SumRs = OpenDataTable(m_SumSql.ToString(), "", True)
                ' The subreport is found by name in the loaded template and given its own data
                ' table.
                m_Report.m_Report.Subreports("DailyDepositTransactionScrollSumm").Database.Tables(0).SetDataSource(m_SumRs)
            Catch ex As Exception

            End Try
            blnData = True
            Return m_Report.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRDAgentWiseBal", g_modName, True)

        Finally
            ' Finally runs on both the return and the rethrow paths.
            strSql = Nothing
            m_SumSql = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Turns a comma-separated list of scheme codes, optionally quoted, into a list of plain
    ''' integers for the SQL IN clauses. It rejects any item that does not parse as an integer.
    ''' </summary>
    Private Shared Function ToSchemeCodeList(ByVal codes As String) As String
        ' Null or empty input comes back unchanged, without validation.
        If String.IsNullOrEmpty(codes) Then Return codes
        Dim parts As New System.Collections.Generic.List(Of String)
        For Each item As String In codes.Split(","c)
            Dim code As Long
            ' With AllowLeadingSign only, TryParse rejects surrounding spaces, decimals and group
            ' separators, which is why spaces and quotes are trimmed first. "' 12 '" becomes "12"
            ' and "-5" is accepted.
            If Not Long.TryParse(item.Trim().Trim("'"c).Trim(), System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, code) Then
                Throw New ArgumentException("Invalid scheme code list.", "codes")
            End If
            ' Re-formatting with the invariant culture drops leading zeros and surrounding text,
            ' so "'007'" becomes "7".
            parts.Add(code.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", parts.ToArray())
    End Function
End Class
