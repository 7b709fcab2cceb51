' Builds and fills one of nine daily-deposit Crystal Reports for a range of collection agents,
' dates and account numbers, and returns the loaded ReportDocument. The one method first looks up
' the names of the two boundary agents for the title. A Select Case on the report number then
' loads the matching layout through clsCallReport and assembles the SQL text in a StringBuilder,
' with a second summary query for some reports. The main query's rows become the report's first
' table, summary rows feed a named subreport, and header and footer text objects are set last.
' Report 5 instead stages its rows in a temporary table through a fixed sequence of ExecuteQuery
' calls before its final select.
Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data

Partial Public Class clsReport4
    Inherits clsCommon

#Region "DailyDeposit"

    ''' <summary>
    ''' Returns the filled report, or Nothing. blndata is set True on success and False when the
    ''' main query returns no rows; it is left untouched when a layout fails to load. intRepNo picks
    ''' the report from 1 to 9. varEnDate is read only by reports 1, 2, 3 and 6, and the others work
    ''' from varStDate alone. mWorkingDate chooses the balance source in reports 7 and 9 and is
    ''' printed in the footer. sBrCode and eBrCode are read only by reports 5 and 6, and only when
    ''' mBranchCode is the head-office code.
    ''' </summary>
    Public Function getDailyDepReport(ByRef blndata As Boolean, ByVal intRepNo As Int16, ByVal lngStAgent As Integer, ByVal lngEnAgent As Integer, ByVal varStDate As Date, ByVal varEnDate As Date, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, _
                                      ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal dblStAcNo As Double = 0, Optional ByVal dblEnAcNo As Double = 0, Optional ByVal sBrCode As Integer = 0, Optional ByVal eBrCode As Integer = 0) _
                                      As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' Owns the report layout: each case calls GetReport on it, and the loaded document is then
        ' reached through rptObj.m_Report for data binding, subreports and text objects.
        Dim rptObj As New Solroza.Banking.CBS.CBSData.clsCallReport
        ' Holds the rows of the main query that become the report's first table; the Finally block
        ' clears it on every exit path.
        Dim dtDailyDep As New Data.DataTable
        ' Receives only the boundary agent rows used to build the title text.
        Dim dt As Data.DataTable
        ' Holds the per-agent summary rows for the subreport, filled only for reports 3
        ' (co-operative), 7 and 8.
        Dim dtSub As New Data.DataTable
        ' Despite its name, strsql carries the report title shown in txtRepTitle, not query text;
        ' each case prefixes or replaces it.
        Dim strAgent1 As String, strAgent2 As String, strsql As String
        ' Reused for two queries in turn: first the agent-name lookup, then, after being emptied,
        ' the main report query.
        Dim SBAgent As StringBuilder = New StringBuilder
        ' Collects the summary query for the subreports; it stays empty for every other report and
        ' is then never executed.
        Dim sumLienAsOnBal As StringBuilder = New StringBuilder
        ' A SQL fragment of extra WHERE conditions appended to several queries; it starts empty
        ' and grows in two steps.
        Dim Brsql As String

        ' Starting empty means a head-office user gets no branch restriction in the agent lookup
        ' or in reports 1, 2, 4 and the non-co-operative report 3.
        Brsql = ""
        strsql = ""

        Try
            ' Only a branch user is limited to their own branch here; the alias a must be
            ' DailyAgent in every query that later appends Brsql.
            If mBranchCode <> HOBRANCHCODE Then
                Brsql = " and a.branchcode =" & mBranchCode
            End If

            ' Both names default to empty so the title still builds when fewer than two agents are
            ' found.
            strAgent1 = "" : strAgent2 = ""

            ' Uses IN rather than BETWEEN, so only the two boundary agents are read: with agents 3
            ' to 9 requested, rows for codes 3 and 9 come back, lowest branch and code first.
            SBAgent.Append(" select a.* from dailyagent a where code in (" & lngStAgent & "," & lngEnAgent & ")" & Brsql & " order by a.branchcode,a.code")
            dt = OpenDataTable(SBAgent.ToString, "", True)

            ' Setting Length to 0 empties the builder so the main query starts from a blank
            ' string.
            SBAgent.Length = 0
            If dt.Rows.Count > 0 Then
                ' The first row names the start of the title range and the second the end; any
                ' further rows, such as the same code in another branch at head office, are
                ' ignored.
                For i As Integer = 0 To dt.Rows.Count - 1
                    If i = 0 Then strAgent1 = dt.Rows(i)("agentname")
                    If i = 1 Then strAgent2 = dt.Rows(i)("agentname")
                Next
                ' Set only when at least one agent row exists; otherwise strsql stays empty and
                ' the titles below carry no agent phrase. With one row the text reads "From : name
                ' To " with an empty end.
                strsql = " For The Agent From : " & strAgent1 & " To " & strAgent2
            End If


            ' From here Brsql also limits agent codes to the inclusive range, for example codes 3
            ' through 9, and this combined fragment is what reports 1, 2, 3 (non-co-operative) and
            ' 4 append.
            Brsql = Brsql & " and a.code between " & lngStAgent & " and  " & lngEnAgent
            ' No Case Else exists, so a number outside 1 to 9 leaves SBAgent empty and no layout
            ' loaded.
            Select Case intRepNo
                Case 1 'Daily deposit Screen Report
                    ' When the layout cannot be loaded the method returns Nothing without touching
                    ' blndata, which lets a caller tell this apart from an empty result, where
                    ' blndata becomes False.
                    If rptObj.GetReport(ERP.DailyDepositCheckList, RptFileTypeEnum.Pdf, True) = False Then Return Nothing
                    strsql = "Daily deposit Check List " & strsql
                    ' The EN-US culture fixes English month abbreviations in the title whatever
                    ' the machine's culture is.
                    strsql = strsql & " And For the Date : " & varStDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                    SBAgent.Append(" select b.ImportDate as TrnDate, a.code as AgentCode,a.AgentName as agentname,b.TransactionAmount, b.Acno,at.AlphaCode,at.CurrencyCode ")
                    SBAgent.Append(" from dailyAgent a,dailydepositTransaction b,Accounts ac,AccountType at ")
                    ' Accounts are matched to their account type on both type code and a
                    ' case-insensitive currency code, so an account whose currency differs from
                    ' every row of its type is dropped.
                    SBAgent.Append(" Where ac.acno = b.acno  and ac.Actype =at.Code and UPPER(ac.CurrencyCode) = UPPER(at.CurrencyCode) and a.Code = b.AgentCode and a.branchcode = b.branchcode " & Brsql)
                    ' Both date bounds are inclusive and compared against the import date, yet the
                    ' title shows only the start date.
                    SBAgent.Append(" and b.Importdate >= '" & GetDateStringForSQL(varStDate, False) & "' and b.ImportDate <='" & GetDateStringForSQL(varEnDate, False) & "'")
                    ' Account numbers are always filtered here, so callers pass a real range; with
                    ' the optional defaults of 0 and 0 only account number 0 qualifies.
                    SBAgent.Append(" And b.AcNo Between " & dblStAcNo & " And " & dblEnAcNo)
                    ' Sorting by account type code first groups the check list by product before
                    ' agent and account.
                    SBAgent.Append(" order by at.AlphaCode,agentcode,agentName, b.Acno ")
                Case 2 'transaction date wise summary report
                    'does not show data for premature account. so changed below query to fetch earlier sqry.
                    If rptObj.GetReport(ERP.DailyDepositGrScrolls, RptFileTypeEnum.Pdf, True) = False Then Return Nothing
                    strsql = "Daily deposit Agent / Date Wise Report  " & strsql
                    strsql = strsql & " And For the Date From : " & varStDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & varEnDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                    ' The outer query sums amounts per agent, agent account, import date, type
                    ' code and currency. Name and acno come back as empty literals so the column
                    ' set matches the non-co-operative report 3 rows, which share the
                    ' DailyDepositGrScrolls layout. Example: two imports of 100 and 50 by agent 7
                    ' on one date for one account type collapse to a single row of 150, whatever
                    ' the accounts.
                    SBAgent.Append("Select AgentCode, AgentName, AccountCode, sum(transactionAmount) as transactionAmount, TransactionDate, Alphacode, CurrencyCode, '' as name, '' as acno from (select a.code as AgentCode,a.AgentName as agentname,a.Accountcode, ")
                    SBAgent.Append(" b.TransactionAmount , b.ImportDate  as TransactionDate, c.Name, b.acno,at.AlphaCode,at.CurrencyCode ")
                    SBAgent.Append(" from dailyAgent a,dailydepositTransaction b,Accounts c,AccountType at ")
                    SBAgent.Append(" Where at.Code= c.Actype and UPPER(at.CurrencyCode) = UPPER(c.CurrencyCode) and a.Code = b.AgentCode And b.acno = c.acno and a.branchcode = b.branchcode " & Brsql & " ")
                    SBAgent.Append(" And b.AcNo Between " & dblStAcNo & " And " & dblEnAcNo)
                    ' The derived table must carry every grouped column, and the outer GROUP BY
                    ' lists them all, because any non-aggregated column in the outer select has to
                    ' be grouped.
                    SBAgent.Append(" and b.Importdate between '" & GetDateStringForSQL(varStDate, False) & "' and '" & GetDateStringForSQL(varEnDate, False) & "') x group by x.agentcode, x.agentname, x.accountcode, x.transactiondate, Alphacode, CurrencyCode order by x.AlphaCode,agentcode,agentName ")
                Case 3 'Result Wise Detail
                    ' The bank nature chooses both the layout and the query shape; the same test
                    ' is repeated after the Select Case to decide whether a summary subreport is
                    ' bound.
                    If getBankNature() = BankNatureEnum.CoOperativeBank Then
                        If rptObj.GetReport(ERP.DailyDepositColIndFullRegister, RptFileTypeEnum.Pdf, True) = False Then Return Nothing
                        ' This branch replaces the title outright, so the agent-name phrase built
                        ' earlier does not appear.
                        strsql = "Full Register "
                        strsql = strsql & " For the Date From " & varStDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & varEnDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " "

                        SBAgent.Append(" Select A.AcNo, A.Name, DDT.ImportDate as TransactionDate, ")
                        ' Each transaction amount goes into exactly one of two columns by the
                        ' deposit's lien flag, with a null flag counted as 0. A lien deposit's 250
                        ' shows as LienAmount 250 and OtherAmount 0.
                        SBAgent.Append(" Case " & GetIsNullForSQL() & "(DM.Lien,0) When 1 Then " & GetIsNullForSQL() & "(DDT.TransactionAmount,0) Else 0 End LienAmount, ")
                        SBAgent.Append(" Case " & GetIsNullForSQL() & "(DM.Lien,0) When 0 Then " & GetIsNullForSQL() & "(DDT.TransactionAmount,0) Else 0 End OtherAmount, ")
                        SBAgent.Append(" DA.Code As AgentCode, DA.AgentName, ")
                        ' The as-on balance falls back in order: Balances' closing balance on the
                        ' import date, else an opening balance from a Balances row with a later
                        ' date, else the account's own OpeningBalance.
                        SBAgent.Append(" " & GetIsNullForSQL() & "((Select ClosingBalance From Balances Where TrnDate = DDT.ImportDate And AcNo = A.AcNo), " & GetIsNullForSQL() & "((Select top 1 OpeningBalance From Balances where TrnDate>DDT.ImportDate And AcNo =A.AcNo),A.OpeningBalance)) As AsOnBalance ")
                        SBAgent.Append(" From DailyAgent DA, DepositMaster DM, Accounts A, DailyDepositTransaction DDT ")
                        ' Transactions are tied to a specific deposit by account, deposit number
                        ' against SerialNumber, and branch, so one account with several deposits
                        ' does not mix their amounts.
                        SBAgent.Append(" Where DA.Code = DM.Agent And DA.Code = DDT.AgentCode And DA.BranchCode = DM.BranchCode ")
                        SBAgent.Append(" And DM.AcNo = A.AcNo And DM.BranchCode = A.BranchCode And DM.AcNo = DDT.AcNo And DM.DepositNumber = DDT.SerialNumber And DM.BranchCode = DDT.BranchCode ")
                        ' Deposits whose status is 9 are left out, with a null status treated as 0
                        ' and kept.
                        SBAgent.Append(" And A.AcNo Between " & dblStAcNo & " And " & dblEnAcNo & " And " & GetIsNullForSQL() & "(DM.Status,0) <> 9 ")
                        ' The branch test uses mBranchCode directly with no head-office exception,
                        ' so head office sees only its own agents here; both import-date bounds
                        ' are inclusive.
                        SBAgent.Append(" And DA.BranchCode = " & mBranchCode & " And DDT.ImportDate between '" & GetDateStringForSQL(varStDate, False) & "' and '" & GetDateStringForSQL(varEnDate, False) & "'")
                        ' The agent range is applied through the deposit's agent rather than
                        ' through Brsql, which this query does not use.
                        SBAgent.Append(" And DM.Agent between  " & lngStAgent & " and  " & lngEnAgent)
                        SBAgent.Append(" Order By DM.agent, DM.AcNo, DDT.ImportDate ")

                        'Code for summary
                        sumLienAsOnBal.Append(" Select DM.BranchCode, DA.Code, DA.AgentName, ")
                        ' Summary per branch and agent for the DailyDepositTransactionScrollSumm
                        ' subreport, using the same filters as the detail query so the totals
                        ' agree with it.
                        sumLienAsOnBal.Append(" Sum(Case " & GetIsNullForSQL() & "(DM.Lien,0) When 1 Then IsNull(DDT.TransactionAmount,0) Else 0 End) LienAmount, ")
                        sumLienAsOnBal.Append(" Sum(Case " & GetIsNullForSQL() & "(DM.Lien,0) When 0 Then IsNull(DDT.TransactionAmount,0) Else 0 End) OtherAmount, ")
                        ' The counts add one per transaction row, not per distinct account: a
                        ' deposit with three transactions in the period adds 3 to its column.
                        sumLienAsOnBal.Append(" Sum(Case " & GetIsNullForSQL() & "(DM.Lien,0) When 1 Then 1 Else 0 End) LienAcCount, ")
                        sumLienAsOnBal.Append(" Sum(Case " & GetIsNullForSQL() & "(DM.Lien,0) When 0 Then 1 Else 0 End) OtherAcCount ")
                        sumLienAsOnBal.Append(" From DailyAgent DA, DepositMaster DM, DailyDepositTransaction DDT ")
                        sumLienAsOnBal.Append(" Where DA.Code = DM.Agent And DA.BranchCode = DM.BranchCode ")
                        sumLienAsOnBal.Append(" And DM.AcNo = DDT.AcNo And DM.DepositNumber = DDT.SerialNumber And DM.BranchCode = DDT.BranchCode ")
                        sumLienAsOnBal.Append(" And DM.AcNo Between " & dblStAcNo & " And " & dblEnAcNo & " And " & GetIsNullForSQL() & "(DM.Status,0) <> 9 ")
                        sumLienAsOnBal.Append(" And DA.BranchCode = " & mBranchCode & " And DDT.ImportDate between '" & GetDateStringForSQL(varStDate, False) & "' and '" & GetDateStringForSQL(varEnDate, False) & "'")
                        sumLienAsOnBal.Append(" And DM.Agent between  " & lngStAgent & " and  " & lngEnAgent)
                        ' Grouping by agent name along with code is needed because the name is
                        ' selected without aggregation.
                        sumLienAsOnBal.Append(" Group By DM.BranchCode, DA.Code, DA.AgentName ")
                        sumLienAsOnBal.Append(" Order By DM.BranchCode, DA.Code ")
                    Else

                        ' Same layout as report 2, but here each transaction stays a separate row
                        ' with the account name and number filled in.
                        If rptObj.GetReport(ERP.DailyDepositGrScrolls, RptFileTypeEnum.Pdf, True) = False Then Return Nothing
                        strsql = "Daily Deposit Detail Report  " & strsql
                        strsql = strsql & " And For the Date From : " & varStDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & varEnDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                        ' Account numbers are written as Double, so their text uses the default
                        ' numeric formatting.
                        strsql = strsql & " and For A/c No From : " & dblStAcNo & " To " & dblEnAcNo
                        'Displaying Summary Wise Collection Report
                        SBAgent.Append(" select a.code as AgentCode,a.AgentName as agentname,a.Accountcode, b.TransactionAmount , b.ImportDate  as TransactionDate, c.Name, b.acno,at.AlphaCode,at.CurrencyCode ")
                        SBAgent.Append(" from dailyAgent a,dailydepositTransaction b,Accounts c,AccountType at ")
                        SBAgent.Append(" Where  at.Code = c.Actype and UPPER(at.CurrencyCode) = UPPER(c.CurrencyCode) and a.Code = b.AgentCode And b.acno = c.acno and a.branchcode = b.branchcode ")
                        ' Brsql already carries the branch and agent-range conditions on alias a,
                        ' and it is appended before the account and date filters.
                        SBAgent.Append(Brsql & " and b.acno between " & dblStAcNo & " and " & dblEnAcNo & " and b.Importdate between '")
                        SBAgent.Append(GetDateStringForSQL(varStDate, False) & "' and '" & GetDateStringForSQL(varEnDate, False) & "' order by at.AlphaCode,agentcode,agentName ")

                        'To display header part of agent
                        rptObj.m_Report.ReportDefinition.Areas("GroupHeaderArea2").AreaFormat.EnableSuppress = False
                        ' Together with the line above, this un-suppresses the second group header
                        ' and footer so agent headings appear in this detail variant; report 2
                        ' leaves these areas as the layout file sets them.
                        rptObj.m_Report.ReportDefinition.Areas("GroupFooterArea2").AreaFormat.EnableSuppress = False
                    End If
                Case 4 'Daily deposit Screen Report
                    ' Lists imported deposit lines not yet posted, meaning lines whose transaction
                    ' date is still null.
                    If rptObj.GetReport(ERP.DailyDepositActuals, RptFileTypeEnum.Pdf, True) = False Then Return Nothing
                    strsql = "Daily deposit Report Before Entry Generation " & strsql
                    strsql = strsql & " And Entries Till Date : " & varStDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                    SBAgent.Append(" select a.code as AgentCode,a.AgentName as agentname,a.Accountcode, ")
                    SBAgent.Append(" b.TransactionAmount , b.ImportDate as TransactionDate, c.Name, b.acno,at.AlphaCode,At.CurrencyCode ")
                    SBAgent.Append(" from dailyAgent a,dailydepositTransaction b,Accounts c,AccountType at ")
                    ' The null transaction date is the only test of pending status; accounts are
                    ' matched on type code and currency as in reports 1 and 2, and the account
                    ' join condition appears twice with no effect on the result.
                    SBAgent.Append(" Where b.transactiondate is null and c.acno = b.acno  and  at.Code = c.Actype and UPPER(at.CurrencyCode) = UPPER(c.CurrencyCode) and a.Code = b.AgentCode And b.acno = c.acno and a.branchcode = b.branchcode ")
                    ' Every pending import up to and including the start date is included, with no
                    ' lower bound, no end date and no account-number range.
                    SBAgent.Append(Brsql & " and b.Importdate <= '" & GetDateStringForSQL(varStDate, False) & "' order by at.AlphaCode,agentcode,agentName ")
                Case 5
                    ' The # prefix makes this a SQL Server local temporary table. The timestamp
                    ' suffix (day, month, two-digit year, hour, minute, second, hundredths) gives
                    ' each run its own name, and every later statement in this case reuses it.
                    Dim TmpTable As String = "#tmpDep" & Now.ToString("ddMMyyHHmmssff")
                    If rptObj.GetReport(ERP.DailyDepositDefaulters, RptFileTypeEnum.Pdf, True) = False Then Return Nothing

                    strsql = "List of Accounts Who Have Defaulted in Depositing Money " & strsql

                    ' Both variants build the same base table. The co-operative one measures the
                    ' gap since the last authorised transaction against per-scheme allowances,
                    ' while the other compares instalments due since opening with instalments
                    ' covered by payments.
                    If getBankNature() = BankNatureEnum.CoOperativeBank Then
                        SBAgent.Append(" select dm.DepositDate,la.lienforaccount,dm.acno,a.name,installmentfrequency," & GetIsNullForSQL() & "(dueinstallament,0) dueInst," & GetIsNullForSQL() & "(paidinstallment,0) paidInst, ")
                        SBAgent.Append(" la.lienname,la.lienalphacode,agent,da.agentname, ")
                        ' Frequency codes 2 to 5 get the labels shown; any other code yields a
                        ' null label and is never matched by the final filter. The two allowance
                        ' columns come from the scheme's control row, with null read as 0.
                        SBAgent.Append(" case installmentfrequency when 2 then 'Non Monthly' when 3 then 'Days' when 4 then 'Weeks' when 5 then 'Fortnight' end frequency, dm.InstallmentAmount,isnull(ddc.excessfordailyfreq,0) excessfordailyfreq,isnull(ddc.excessforweeklyfreq,0) excessforweeklyfreq ")

                        ' SELECT INTO creates the temporary table from this select list, so the
                        ' table holds only these columns until the ALTER below adds more.
                        SBAgent.Append(" into " & TmpTable)
                        ' Deposits and accounts are kept when their status is null or not 9, or
                        ' when it is 9 with a closing date after varStDate, so something closed
                        ' after the report date still appears.
                        SBAgent.Append(" from depositmaster dm inner join accounts a on dm.acno = a.acno and (dm.status is null or dm.status <> 9 or (dm.status=9 and dm.closingdate>'" & GetDateStringForSQL(varStDate, False) & "' )) and (a.status is null or a.status <> 9 or (a.status=9 and a.closingdate>'" & GetDateStringForSQL(varStDate, False) & "' ))  ")
                        ' An inner join, so deposits whose scheme has no DailyDepositControl row
                        ' drop out of this variant entirely.
                        SBAgent.Append(" inner join dailydepositcontrol ddc on dm.scheme = ddc.actype ")
                        SBAgent.Append(" inner join dailyagent da on dm.agent = da.code and dm.branchcode = da.branchcode and da.code between " & lngStAgent & " and  " & lngEnAgent)
                        ' The lien lookup is an outer join, so deposits without a lien keep their
                        ' row with null lien fields; a deposit with two lien rows yields two rows.
                        SBAgent.Append(" left outer join (select l.lienforaccount,l.acno,la.name lienName,ac.alphacode lienAlphacode ")
                        SBAgent.Append(" from lien l inner join accounts la on l.lienforaccount = la.acno ")
                        SBAgent.Append(" inner join accounttype AC on la.actype = ac.code) la on dm.acno = la.acno ")
                        ' Only deposits with a positive instalment amount take part; the account
                        ' range is applied to the deposit's account number.
                        SBAgent.Append(" where dm.InstallmentAmount is not null and dm.InstallmentAmount>0 and dm.acno between " & dblStAcNo & " and " & dblEnAcNo)

                        ' Here a head-office user selects a branch range through sBrCode and
                        ' eBrCode instead of seeing every branch.
                        If mBranchCode <> HOBRANCHCODE Then
                            SBAgent.Append(" and dm.branchcode =" & mBranchCode)
                        Else
                            SBAgent.Append(" and dm.branchcode between " & sBrCode & " and " & eBrCode)
                        End If

                        SBAgent.Append(" order by dm.agent,dm.acno ")
                        ' The statements must run in this order: create the table, add columns,
                        ' index, fill the new columns, recompute dues, then select. Any failing
                        ' step throws into the outer Catch.
                        ExecuteQuery(SBAgent.ToString, False, 180)
                        ' These two columns do not exist after SELECT INTO and must be added
                        ' before the updates below can fill them.
                        ExecuteQuery("Alter table " & TmpTable & " add DepositAmtNew money,maxtrndate datetime", False, 180)
                        ' The AcNo index serves the correlated updates that look up each row's
                        ' transactions, and the frequency index serves the updates and filter that
                        ' split rows by frequency.
                        ExecuteQuery("Create Index IX1_" & TmpTable & " on " & TmpTable & " (AcNo) ", False, 180)
                        ExecuteQuery("Create Index IX2_" & TmpTable & " on " & TmpTable & " (installmentfrequency) ", False, 180)
                        ' Sums only authorised transactions imported up to varStDate; a deposit
                        ' with none gets null.
                        ExecuteQuery("Update " & TmpTable & " set DepositAmtNew = (select sum(Transactionamount) from DailyDepositTransaction where acno=" & TmpTable & ".Acno and authorised=1 and ImportDate <='" & GetDateStringForSQL(varStDate, False) & "')", False, 180)
                        ' The latest authorised transaction date becomes the starting point for
                        ' the gap counted in the next three updates.
                        ExecuteQuery("Update " & TmpTable & " set maxtrndate = (select max(transactiondate) from DailyDepositTransaction where acno=" & TmpTable & ".Acno and authorised=1 and ImportDate <='" & GetDateStringForSQL(varStDate, False) & "')", False, 180)
                        ' For frequencies 2 and 3 the due value becomes the days since the last
                        ' transaction, and no transactions gives 0. Example: last transaction six
                        ' days before varStDate gives 6, which is listed when the daily allowance
                        ' is 5.
                        ExecuteQuery("Update " & TmpTable & " set dueInst = isnull(DATEDIFF(day,maxtrndate,'" & GetDateStringForSQL(varStDate, False) & "'),0) where installmentfrequency in (2,3)", False, 180)
                        ' Weekly deposits count week boundaries crossed since the last
                        ' transaction, because DATEDIFF counts boundaries rather than whole
                        ' elapsed weeks.
                        ExecuteQuery("Update " & TmpTable & " set dueInst = isnull(DATEDIFF(week,maxtrndate,'" & GetDateStringForSQL(varStDate, False) & "'),0) where installmentfrequency = 4", False, 180)
                        ' DATEDIFF returns an integer, so dividing by 2 truncates: five month
                        ' boundaries give 2, which is listed because 2 > 1, while three give 1,
                        ' which is not.
                        ExecuteQuery("Update " & TmpTable & " set dueInst = isnull(DATEDIFF(month,maxtrndate,'" & GetDateStringForSQL(varStDate, False) & "') / 2,0) where installmentfrequency = 5", False, 180)

                        ' Clears the creation query so the builder now holds only the final
                        ' select, which is what gets logged and executed.
                        SBAgent.Length = 0
                        ' DISTINCT drops rows identical in every column; rows with a frequency
                        ' outside 2 to 5 are never returned.
                        SBAgent.Append("Select distinct * From " & TmpTable & " where ((installmentfrequency in (2,3) and dueInst > excessfordailyfreq)  " & _
                                       "or (installmentfrequency=4 and dueInst > excessforweeklyfreq)  or (installmentfrequency=5 and dueInst > 1))")
                    Else
                        ' Same base table as the co-operative variant but without the scheme
                        ' allowances, and with the labels Daily, Weekly and Fortnightly.
                        SBAgent.Append(" select dm.DepositDate,la.lienforaccount,dm.acno,a.name,installmentfrequency," & GetIsNullForSQL() & "(dueinstallament,0) dueInst," & GetIsNullForSQL() & "(paidinstallment,0) paidInst, ")
                        SBAgent.Append(" la.lienname,la.lienalphacode,agent,da.agentname, ")
                        SBAgent.Append(" case installmentfrequency when 2 then 'Non Monthly' when 3 then 'Daily' when 4 then 'Weekly' when 5 then 'Fortnightly' end frequency, dm.InstallmentAmount ")

                        SBAgent.Append(" into " & TmpTable)
                        ' The same rule as the co-operative variant keeps deposits open on
                        ' varStDate or closed after it.
                        SBAgent.Append(" from depositmaster dm inner join accounts a on dm.acno = a.acno and (dm.status is null or dm.status <> 9 or (dm.status=9 and dm.closingdate>'" & GetDateStringForSQL(varStDate, False) & "' )) and (a.status is null or a.status <> 9 or (a.status=9 and a.closingdate>'" & GetDateStringForSQL(varStDate, False) & "' ))  ")
                        SBAgent.Append(" inner join dailyagent da on dm.agent = da.code and dm.branchcode = da.branchcode and da.code between " & lngStAgent & " and  " & lngEnAgent)
                        SBAgent.Append(" left outer join (select l.lienforaccount,l.acno,la.name lienName,ac.alphacode lienAlphacode ")
                        SBAgent.Append(" from lien l inner join accounts la on l.lienforaccount = la.acno ")
                        SBAgent.Append(" inner join accounttype AC on la.actype = ac.code) la on dm.acno = la.acno ")
                        SBAgent.Append(" where dm.InstallmentAmount is not null and dm.InstallmentAmount>0 and dm.acno between " & dblStAcNo & " and " & dblEnAcNo)

                        If mBranchCode <> HOBRANCHCODE Then
                            SBAgent.Append(" and dm.branchcode =" & mBranchCode)
                        Else
                            SBAgent.Append(" and dm.branchcode between " & sBrCode & " and " & eBrCode)
                        End If

                        SBAgent.Append(" order by dm.agent,dm.acno ")
                        ' Runs the same ordered sequence of statements, adding only DepositAmtNew
                        ' because this variant measures from the deposit date instead of a last
                        ' transaction date.
                        ExecuteQuery(SBAgent.ToString, False, 180)
                        ExecuteQuery("Alter table " & TmpTable & " add DepositAmtNew money", False, 180)
                        ExecuteQuery("Create Index IX1_" & TmpTable & " on " & TmpTable & " (AcNo) ", False, 180)
                        ExecuteQuery("Create Index IX2_" & TmpTable & " on " & TmpTable & " (installmentfrequency) ", False, 180)
                        ExecuteQuery("Update " & TmpTable & " set DepositAmtNew = (select sum(Transactionamount) from DailyDepositTransaction where acno=" & TmpTable & ".Acno and authorised=1 and ImportDate <='" & GetDateStringForSQL(varStDate, False) & "')", False, 180)
                        ' Days elapsed since the deposit was opened stand as the number of
                        ' instalments due for frequencies 2 and 3; there is no null guard, so a
                        ' null deposit date leaves dueInst null and the row fails the final
                        ' filter.
                        ExecuteQuery("Update " & TmpTable & " set dueInst = DATEDIFF(day,DepositDate,'" & GetDateStringForSQL(varStDate, False) & "') where installmentfrequency in (2,3)", False, 180)
                        ExecuteQuery("Update " & TmpTable & " set dueInst = DATEDIFF(week,DepositDate,'" & GetDateStringForSQL(varStDate, False) & "') where installmentfrequency = 4", False, 180)
                        ' Months since opening divided by 2 with integer truncation, as in the
                        ' co-operative variant.
                        ExecuteQuery("Update " & TmpTable & " set dueInst = DATEDIFF(month,DepositDate,'" & GetDateStringForSQL(varStDate, False) & "') / 2 where installmentfrequency = 5", False, 180)
                        ' Instalments covered equals total authorised deposits over the instalment
                        ' amount; the earlier filter keeps InstallmentAmount above 0, so this
                        ' cannot divide by zero, and no deposits give 0.
                        ExecuteQuery("Update " & TmpTable & " set paidInst =" & GetIsNullForSQL() & "((DepositAmtNew / InstallmentAmount),0)", False, 180)

                        SBAgent.Length = 0
                        ' Lists an account when its shortfall exceeds 4 daily, 2 weekly or 1
                        ' fortnightly instalments. Example: a daily deposit opened 30 days before
                        ' with instalment 100 and 2,500 paid gives 30 - 25 = 5, which is listed;
                        ' 2,600 paid gives 4, which is not.
                        SBAgent.Append("Select * From " & TmpTable & " where ((installmentfrequency in (2,3) and dueInst-paidInst > 4)  " & _
                                       "or (installmentfrequency=4 and dueInst-paidInst > 2)  or (installmentfrequency=5 and dueInst-paidInst > 1))")
                    End If
                Case 6 'Daily Collection Registor
                    ' Builds one row per agent with receipts, maturity payments, premature
                    ' closures, new-account collections and new-account count for the period.
                    If rptObj.GetReport(ERP.AgentWiseCollection, RptFileTypeEnum.Pdf, True) = False Then Return Nothing
                    Dim stDate As String, enDate As String
                    ' Both bounds are converted once and reused by all five derived tables.
                    stDate = GetDateStringForSQL(varStDate, False) : enDate = GetDateStringForSQL(varEnDate, False)


                    ' Brsql is rebuilt from scratch with the ddt alias, because the earlier
                    ' fragment refers to DailyAgent as a; head office uses the branch range.
                    If mBranchCode <> HOBRANCHCODE Then
                        Brsql = " and ddt.branchcode =" & mBranchCode
                    Else
                        Brsql = " and ddt.branchcode between " & sBrCode & " and " & eBrCode
                    End If

                    ' The agent range is tested on the transaction's agent code, so it applies
                    ' inside each derived table that reads transactions.
                    Brsql = Brsql & " and ddt.agentCode between " & lngStAgent & " and  " & lngEnAgent

                    strsql = " Agent Wise Summary "
                    strsql = strsql & " For the Date From " & varStDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & varEnDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " "

                    ' Every amount comes from an outer-joined derived table keyed on agent code
                    ' and branch, so an agent with no matching rows shows null in that column
                    ' rather than losing the row.
                    SBAgent.Append(" select DA.Code,DA.AgentName,DAReceipt.TotReceipt, DAPayment.TotPayment,DAPremature.TotPremature,DATotNewAc.TotNewAcc,DACounrNewAc.CountNewAcc ")
                    SBAgent.Append(" from DailyAgent DA ")
                    ' Receipts are authorised transactions dated inside the period, filtered by
                    ' branch, agent and account range.
                    SBAgent.Append(" Left outer join (select agentCode,branchcode,Sum(TransactionAmount) TotReceipt from dailydepositTransaction ddt where authorised=1 ")
                    SBAgent.Append(" and transactiondate between '" & stDate & "' and '" & enDate & "' " & Brsql)
                    SBAgent.Append(" And ddt.AcNo Between " & dblStAcNo & " And " & dblEnAcNo)
                    SBAgent.Append(" group by agentCode,branchcode) DAReceipt on DA.Code = DAReceipt.agentCode and DA.BranchCode = DAReceipt.BranchCode ")
                    SBAgent.Append(" Left outer join (select ddt.agentCode,ddt.branchcode,Sum(ddt.TransactionAmount) TotPayment  ")
                    ' Payment totals sum every authorised transaction of a status-9 deposit whose
                    ' closing date falls in the period and is on or after its maturity date.
                    ' Deposits are matched to transactions by account and agent only.
                    SBAgent.Append(" from Depositmaster dm inner join  dailydepositTransaction ddt on dm.acno=ddt.acno and dm.agent = ddt.agentCode where ddt.authorised=1 ")
                    SBAgent.Append(" and dm.Closingdate between '" & stDate & "' and '" & enDate & "' and dm.ClosingDate >= MaturityDate and dm.Status=9 " & Brsql)
                    SBAgent.Append(" And dm.AcNo Between " & dblStAcNo & " And " & dblEnAcNo)
                    SBAgent.Append(" group by ddt.agentCode,ddt.branchcode) DAPayment on DA.Code = DAPayment.agentCode and DA.BranchCode = DAPayment.BranchCode ")

                    ' Uses the same sum as the payment block, but for closing dates before
                    ' maturity, so each such deposit lands in exactly one of the two columns.
                    SBAgent.Append(" Left outer join (select ddt.agentCode,ddt.branchcode,Sum(ddt.TransactionAmount) TotPremature  ")
                    SBAgent.Append(" from Depositmaster dm inner join  dailydepositTransaction ddt on dm.acno=ddt.acno and dm.agent = ddt.agentCode where ddt.authorised=1 ")
                    SBAgent.Append(" and dm.Closingdate between '" & stDate & "' and '" & enDate & "' and dm.ClosingDate < MaturityDate and dm.Status=9 " & Brsql)
                    SBAgent.Append(" And dm.AcNo Between " & dblStAcNo & " And " & dblEnAcNo)
                    SBAgent.Append(" group by ddt.agentCode,ddt.branchcode) DAPremature on DA.Code = DAPremature.AgentCode and DA.BranchCode = DAPremature.BranchCode ")

                    ' New-account collections sum authorised transactions of deposits opened in
                    ' the period whose status is not 9.
                    SBAgent.Append(" Left outer join (select ddt.agentCode,ddt.branchcode,Sum(ddt.TransactionAmount) TotNewAcc ")
                    SBAgent.Append(" from Depositmaster dm inner join  dailydepositTransaction ddt on dm.acno=ddt.acno and dm.agent = ddt.agentCode where ddt.authorised=1 ")
                    SBAgent.Append(" and dm.Depositdate between '" & stDate & "' and '" & enDate & "' and dm.Status <> 9 " & Brsql)
                    SBAgent.Append(" And dm.AcNo Between " & dblStAcNo & " And " & dblEnAcNo)
                    SBAgent.Append(" group by ddt.agentCode,ddt.branchcode) DATotNewAc on DA.Code = DATotNewAc.AgentCode and DA.BranchCode = DATotNewAc.BranchCode ")

                    ' This count reads DepositMaster alone, so Brsql (written against ddt) cannot
                    ' be appended; its branch and agent conditions are spelled out on dm instead.
                    SBAgent.Append(" Left outer join (select dm.agent,dm.branchcode,count(dm.acno) CountNewAcc from Depositmaster dm  ")
                    ' Deposits with a null or 0 agent are not counted.
                    SBAgent.Append(" where dm.Depositdate between '" & stDate & "' and '" & enDate & "' and dm.Status <> 9 and " & GetIsNullForSQL() & "(dm.agent,0) <> 0 and dm.agent between " & lngStAgent & " and  " & lngEnAgent)
                    SBAgent.Append(" And dm.AcNo Between " & dblStAcNo & " And " & dblEnAcNo)
                    ' The count's branch filter and the outer WHERE on DailyAgent follow the same
                    ' single-branch or branch-range rule as Brsql.
                    If mBranchCode <> HOBRANCHCODE Then
                        SBAgent.Append(" and dm.BranchCode=" & mBranchCode & " group by dm.agent,dm.branchcode) DACounrNewAc on DA.Code = DACounrNewAc.Agent and DA.BranchCode = DACounrNewAc.BranchCode ")
                        SBAgent.Append(" where DA.BranchCode=" & mBranchCode & " order by DA.Code ")
                    Else
                        SBAgent.Append(" and dm.BranchCode between " & sBrCode & " and " & eBrCode & " group by dm.agent,dm.branchcode) DACounrNewAc on DA.Code = DACounrNewAc.Agent and DA.BranchCode = DACounrNewAc.BranchCode ")
                        SBAgent.Append(" where DA.BranchCode between " & sBrCode & " and " & eBrCode & " order by DA.Code ")
                    End If
                Case 7 'Daily Deposit Balance Book
                    ' Balance book per deposit, split into lien and other amounts, with an agent
                    ' summary bound to the DailyDepositBalanceBookSumm subreport.
                    If rptObj.GetReport(ERP.DailyDepositBalanceBook, RptFileTypeEnum.Pdf, True) = False Then Return Nothing
                    ' Appending the Date directly uses the default culture's date text, unlike the
                    ' fixed dd-MMM-yyyy titles of reports 1 to 6.
                    strsql = "Balance Book As On " & varStDate
                    ' On the working date the balance comes from the deposit's current running
                    ' totals; for any other date it is read from fdbalances history with those
                    ' totals only as a fallback.
                    If varStDate = mWorkingDate Then

                        SBAgent.Append(" Select A.AcNo, A.Name, ")
                        ' Balance = (deposit - part withdrawal) + (interest - part-withdrawal due)
                        ' - (interest paid - part-withdrawal paid) - (tax - part-withdrawal tax) +
                        ' excess interest. Example: 10000, 2000, 500, 100, 200, 50, 30, 10, 5 give
                        ' 8000 + 400 - 150 - 20 + 5 = 8235.
                        SBAgent.Append(" Case " & GetIsNullForSQL() & "(DM.Lien,0) When 1 Then (" & GetIsNullForSQL() & "(dm.depositamount,0)- " & GetIsNullForSQL() & "(dm.partwithdrawal,0)) + (" & GetIsNullForSQL() & "(dm.interestamount,0) - " & GetIsNullForSQL() & "(PartwithdrawalDue,0))-(" & GetIsNullForSQL() & "(interestpaid,0) - " & GetIsNullForSQL() & "(dm.partwithdrawalpaid,0)) - (" & GetIsNullForSQL() & "(dm.CummulativeTax,0) - " & GetIsNullForSQL() & "(dm.PartwithdrawalTax,0)) + " & GetIsNullForSQL() & "(dm.Excessinterest,0) Else 0 End LienAmount, ")
                        SBAgent.Append(" Case " & GetIsNullForSQL() & "(DM.Lien,0) When 0 Then (" & GetIsNullForSQL() & "(dm.depositamount,0)- " & GetIsNullForSQL() & "(dm.partwithdrawal,0)) + (" & GetIsNullForSQL() & "(dm.interestamount,0) - " & GetIsNullForSQL() & "(PartwithdrawalDue,0))-(" & GetIsNullForSQL() & "(interestpaid,0) - " & GetIsNullForSQL() & "(dm.partwithdrawalpaid,0)) - (" & GetIsNullForSQL() & "(dm.CummulativeTax,0) - " & GetIsNullForSQL() & "(dm.PartwithdrawalTax,0)) + " & GetIsNullForSQL() & "(dm.Excessinterest,0) Else 0 End OtherAmount, ")
                        SBAgent.Append(" DA.Code As AgentCode, DA.AgentName ")
                        SBAgent.Append(" From DailyAgent DA, DepositMaster DM, Accounts A ")
                        SBAgent.Append(" Where DA.Code = DM.Agent And DM.AcNo = A.AcNo And DM.BranchCode = A.BranchCode And DA.BranchCode = DM.BranchCode ")
                        ' Only deposits with a status other than 9 are listed for the working
                        ' date.
                        SBAgent.Append(" And A.AcNo Between " & dblStAcNo & " And " & dblEnAcNo & " And " & GetIsNullForSQL() & "(DM.Status,0) <> 9 ")
                        ' The branch is always mBranchCode here; sBrCode and eBrCode are not used
                        ' by this report.
                        SBAgent.Append(" And DA.BranchCode = " & mBranchCode)
                        SBAgent.Append(" And DM.Agent between  " & lngStAgent & " and  " & lngEnAgent)
                        SBAgent.Append(" Order By DM.agent, DM.AcNo ")

                        'Code for summary
                        sumLienAsOnBal.Append(" Select DM.BranchCode, DA.Code, DA.AgentName, ")
                        ' The summary repeats the same balance formula inside SUM, so each agent's
                        ' total equals the sum of the detail rows.
                        sumLienAsOnBal.Append(" Sum(Case " & GetIsNullForSQL() & "(DM.Lien,0) When 1 Then (" & GetIsNullForSQL() & "(dm.depositamount,0)- " & GetIsNullForSQL() & "(dm.partwithdrawal,0)) + (" & GetIsNullForSQL() & "(dm.interestamount,0) - " & GetIsNullForSQL() & "(PartwithdrawalDue,0))-(" & GetIsNullForSQL() & "(interestpaid,0) - " & GetIsNullForSQL() & "(dm.partwithdrawalpaid,0)) - (" & GetIsNullForSQL() & "(dm.CummulativeTax,0) - " & GetIsNullForSQL() & "(dm.PartwithdrawalTax,0)) + " & GetIsNullForSQL() & "(dm.Excessinterest,0) Else 0 End) LienAmount, ")
                        sumLienAsOnBal.Append(" Sum(Case " & GetIsNullForSQL() & "(DM.Lien,0) When 0 Then (" & GetIsNullForSQL() & "(dm.depositamount,0)- " & GetIsNullForSQL() & "(dm.partwithdrawal,0)) + (" & GetIsNullForSQL() & "(dm.interestamount,0) - " & GetIsNullForSQL() & "(PartwithdrawalDue,0))-(" & GetIsNullForSQL() & "(interestpaid,0) - " & GetIsNullForSQL() & "(dm.partwithdrawalpaid,0)) - (" & GetIsNullForSQL() & "(dm.CummulativeTax,0) - " & GetIsNullForSQL() & "(dm.PartwithdrawalTax,0)) + " & GetIsNullForSQL() & "(dm.Excessinterest,0) Else 0 End) OtherAmount, ")
                        ' Here each deposit appears once, so these counts are numbers of deposits
                        ' per agent and lien flag.
                        sumLienAsOnBal.Append(" sum(Case " & GetIsNullForSQL() & "(DM.Lien,0) When 1 Then 1 Else 0 End) LienAcCount, ")
                        sumLienAsOnBal.Append(" sum(Case " & GetIsNullForSQL() & "(DM.Lien,0) When 0 Then 1 Else 0 End) OtherAcCount ")
                        sumLienAsOnBal.Append(" From DailyAgent DA, DepositMaster DM, Accounts A ")
                        sumLienAsOnBal.Append(" Where DA.Code = DM.Agent And DM.AcNo = A.AcNo And DM.BranchCode = A.BranchCode And DA.BranchCode = DM.BranchCode ")
                        sumLienAsOnBal.Append(" And A.AcNo Between " & dblStAcNo & " And " & dblEnAcNo & " And " & GetIsNullForSQL() & "(DM.Status,0) <> 9 ")
                        sumLienAsOnBal.Append(" And DA.BranchCode = " & mBranchCode)
                        sumLienAsOnBal.Append(" And DM.Agent between  " & lngStAgent & " and  " & lngEnAgent)
                        sumLienAsOnBal.Append(" Group By DM.BranchCode, DA.Code, DA.AgentName ")
                        sumLienAsOnBal.Append(" Order By DM.BranchCode, DA.Code ")
                    Else
                        'To include closingbalance on closing date
                        SBAgent.Append(" Select A.AcNo, A.Name, ")
                        ' Balance source order: the fdbalances closing balance on exactly
                        ' varStDate, else the earliest later closing balance for that deposit,
                        ' else the running-total formula.
                        SBAgent.Append(" Case " & GetIsNullForSQL() & "(DM.Lien,0) When 1 Then ")
                        SBAgent.Append("" & GetIsNullForSQL() & "((select top 1 f.closingbalance from fdbalances f where f.acno = DM.acno and f.depositnumber = DM.depositnumber and trndate= '" & GetDateStringForSQL(varStDate, False) & "' And DM.BranchCode = f.BranchCode order by f.trndate desc)," & _
                                       "" & GetIsNullForSQL() & "((select top 1 f.closingbalance from fdbalances f where f.acno = DM.acno and f.depositnumber = DM.depositnumber and trndate>'" & GetDateStringForSQL(varStDate, False) & "' And DM.BranchCode = f.BranchCode order by trndate ), ")
                        SBAgent.Append("(" & GetIsNullForSQL() & "(dm.depositamount,0)- " & GetIsNullForSQL() & "(dm.partwithdrawal,0)) + (" & GetIsNullForSQL() & "(dm.interestamount,0) - " & GetIsNullForSQL() & "(PartwithdrawalDue,0))-(" & GetIsNullForSQL() & "(interestpaid,0) - " & GetIsNullForSQL() & "(dm.partwithdrawalpaid,0)) - (" & GetIsNullForSQL() & "(dm.CummulativeTax,0) - " & GetIsNullForSQL() & "(dm.PartwithdrawalTax,0)) + " & GetIsNullForSQL() & "(dm.Excessinterest,0))) Else 0 End LienAmount, ")
                        SBAgent.Append(" Case " & GetIsNullForSQL() & "(DM.Lien,0) When 0 Then ")
                        SBAgent.Append("" & GetIsNullForSQL() & "((select top 1 f.closingbalance from fdbalances f where f.acno = DM.acno and f.depositnumber = DM.depositnumber and trndate= '" & GetDateStringForSQL(varStDate, False) & "' And DM.BranchCode = f.BranchCode order by f.trndate desc)," & _
                                       "" & GetIsNullForSQL() & "((select top 1 f.closingbalance from fdbalances f where f.acno = DM.acno and f.depositnumber = DM.depositnumber and trndate>'" & GetDateStringForSQL(varStDate, False) & "' And DM.BranchCode = f.BranchCode order by trndate ), ")
                        SBAgent.Append("(" & GetIsNullForSQL() & "(dm.depositamount,0)- " & GetIsNullForSQL() & "(dm.partwithdrawal,0)) + (" & GetIsNullForSQL() & "(dm.interestamount,0) - " & GetIsNullForSQL() & "(PartwithdrawalDue,0))-(" & GetIsNullForSQL() & "(interestpaid,0) - " & GetIsNullForSQL() & "(dm.partwithdrawalpaid,0)) - (" & GetIsNullForSQL() & "(dm.CummulativeTax,0) - " & GetIsNullForSQL() & "(dm.PartwithdrawalTax,0)) + " & GetIsNullForSQL() & "(dm.Excessinterest,0))) Else 0 End OtherAmount, ")

                        SBAgent.Append(" DA.Code As AgentCode, DA.AgentName ")
                        SBAgent.Append(" From DailyAgent DA, DepositMaster DM, Accounts A ")
                        SBAgent.Append(" Where DA.Code = DM.Agent And DM.AcNo = A.AcNo And DM.BranchCode = A.BranchCode And DA.BranchCode = DM.BranchCode ")
                        ' Status-9 deposits are kept when their closing date is after varStDate,
                        ' so a deposit closed later still shows its balance for the earlier date.
                        SBAgent.Append(" And A.AcNo Between " & dblStAcNo & " And " & dblEnAcNo & " And (" & GetIsNullForSQL() & "(DM.Status,0) <> 9 Or (" & GetIsNullForSQL() & "(DM.Status,0) = 9 And DM.ClosingDate > '" & GetDateStringForSQL(varStDate, False) & "'))")
                        SBAgent.Append(" And DA.BranchCode = " & mBranchCode)
                        ' Deposits opened after varStDate are excluded because they did not exist
                        ' on the report date.
                        SBAgent.Append(" And DM.DepositDate <= '" & GetDateStringForSQL(varStDate, False) & "' ")
                        SBAgent.Append(" And DM.Agent between  " & lngStAgent & " and  " & lngEnAgent)
                        SBAgent.Append(" Order By DM.agent, DM.AcNo ")

                        'Code for summary
                        sumLienAsOnBal.Append(" Select A.BranchCode, A.Code, A.AgentName, Sum(A.LienAmount) LienAmount, Sum(A.OtherAmount) OtherAmount, Sum(A.LienAcCount) LienAcCount, Sum(A.OtherAcCount) OtherAcCount From ")
                        ' The inner select computes one row per deposit with its balance and flag
                        ' counts, and the outer query sums them per branch and agent, because a
                        ' SUM cannot wrap the scalar subqueries directly.
                        sumLienAsOnBal.Append(" (Select DM.BranchCode, DA.Code, DA.AgentName, ")
                        sumLienAsOnBal.Append(" Case " & GetIsNullForSQL() & "(DM.Lien,0) When 1 Then " & GetIsNullForSQL() & "((select top 1 f.closingbalance from fdbalances f where f.acno = DM.acno and f.depositnumber = DM.depositnumber and trndate= '" & GetDateStringForSQL(varStDate, False) & "' And DM.BranchCode = f.BranchCode order by f.trndate desc)," & _
                                               "" & GetIsNullForSQL() & "((select top 1 f.closingbalance from fdbalances f where f.acno = DM.acno and f.depositnumber = DM.depositnumber and trndate>'" & GetDateStringForSQL(varStDate, False) & "' And DM.BranchCode = f.BranchCode order by trndate ), ")
                        sumLienAsOnBal.Append("(" & GetIsNullForSQL() & "(dm.depositamount,0)- " & GetIsNullForSQL() & "(dm.partwithdrawal,0)) + (" & GetIsNullForSQL() & "(dm.interestamount,0) - " & GetIsNullForSQL() & "(PartwithdrawalDue,0))-(" & GetIsNullForSQL() & "(interestpaid,0) - " & GetIsNullForSQL() & "(dm.partwithdrawalpaid,0)) - (" & GetIsNullForSQL() & "(dm.CummulativeTax,0) - " & GetIsNullForSQL() & "(dm.PartwithdrawalTax,0)) + " & GetIsNullForSQL() & "(dm.Excessinterest,0))) Else 0 End LienAmount, ")
                        sumLienAsOnBal.Append(" Case " & GetIsNullForSQL() & "(DM.Lien,0) When 0 Then ")
                        sumLienAsOnBal.Append("" & GetIsNullForSQL() & "((select top 1 f.closingbalance from fdbalances f where f.acno = DM.acno and f.depositnumber = DM.depositnumber and trndate= '" & GetDateStringForSQL(varStDate, False) & "' And DM.BranchCode = f.BranchCode order by f.trndate desc)," & _
                                       "" & GetIsNullForSQL() & "((select top 1 f.closingbalance from fdbalances f where f.acno = DM.acno and f.depositnumber = DM.depositnumber and trndate>'" & GetDateStringForSQL(varStDate, False) & "' And DM.BranchCode = f.BranchCode order by trndate ), ")
                        sumLienAsOnBal.Append("(" & GetIsNullForSQL() & "(dm.depositamount,0)- " & GetIsNullForSQL() & "(dm.partwithdrawal,0)) + (" & GetIsNullForSQL() & "(dm.interestamount,0) - " & GetIsNullForSQL() & "(PartwithdrawalDue,0))-(" & GetIsNullForSQL() & "(interestpaid,0) - " & GetIsNullForSQL() & "(dm.partwithdrawalpaid,0)) - (" & GetIsNullForSQL() & "(dm.CummulativeTax,0) - " & GetIsNullForSQL() & "(dm.PartwithdrawalTax,0)) + " & GetIsNullForSQL() & "(dm.Excessinterest,0))) Else 0 End OtherAmount, ")

                        ' Without aggregation inside the derived table, each deposit contributes
                        ' exactly 1 to one of the two counts.
                        sumLienAsOnBal.Append(" Case " & GetIsNullForSQL() & "(DM.Lien,0) When 1 Then 1 Else 0 End LienAcCount, ")
                        sumLienAsOnBal.Append(" Case " & GetIsNullForSQL() & "(DM.Lien,0) When 0 Then 1 Else 0 End OtherAcCount ")
                        sumLienAsOnBal.Append(" From DailyAgent DA, DepositMaster DM, Accounts A ")
                        sumLienAsOnBal.Append(" Where DA.Code = DM.Agent And DM.AcNo = A.AcNo And DM.BranchCode = A.BranchCode And DA.BranchCode = DM.BranchCode ")
                        sumLienAsOnBal.Append(" And A.AcNo Between " & dblStAcNo & " And " & dblEnAcNo & " And (" & GetIsNullForSQL() & "(DM.Status,0) <> 9 Or (" & GetIsNullForSQL() & "(DM.Status,0) = 9 And DM.ClosingDate > '" & GetDateStringForSQL(varStDate, False) & "'))")
                        sumLienAsOnBal.Append(" And DM.Agent between  " & lngStAgent & " and  " & lngEnAgent)
                        sumLienAsOnBal.Append(" And DA.BranchCode = " & mBranchCode & " And DM.DepositDate <= '" & GetDateStringForSQL(varStDate, False) & "'  ) A ")
                        sumLienAsOnBal.Append(" Group By A.BranchCode, A.Code, A.AgentName ")
                        sumLienAsOnBal.Append(" Order By A.BranchCode, A.Code ")
                    End If
                Case 8 'Daily Deposit Scroll [Col Ind]
                    ' Scroll of one day's posted transactions; both variants filter on
                    ' TransactionDate equal to varStDate but display ImportDate under the
                    ' TransactionDate alias.
                    If getBankNature() = BankNatureEnum.CoOperativeBank Then
                        If rptObj.GetReport(ERP.DailyDepositGrScrollsCollind, RptFileTypeEnum.Pdf, True) = False Then Return Nothing
                        ' The title takes the default culture's date text, as in reports 7 and 9.
                        strsql = "Daily Deposit Transaction Scroll As On " & varStDate

                        SBAgent.Append(" Select A.AcNo, A.Name, DDT.ImportDate as TransactionDate, ")
                        ' Lien deposits put their amount in LienAmount, while the two slab columns
                        ' below are filled only for deposits without a lien.
                        SBAgent.Append(" " & GetIsNullForSQL() & "(Case " & GetIsNullForSQL() & "(DM.Lien,0) When 1 Then " & GetIsNullForSQL() & "(DDT.TransactionAmount,0) Else 0 End,0) LienAmount, ")
                        ' The scalar subquery returns this transaction's amount only when the
                        ' instalment is at or below the scheme's slab1. Example: slab1 500 and
                        ' instalment 300 show the amount under UpToSlab; instalment 800 moves it
                        ' to AboveSlab.
                        SBAgent.Append(" " & GetIsNullForSQL() & "((select transactionamount from dailydeposittransaction where acno =ddt.acno and serialnumber =dm.depositnumber  and transactiondate=ddt.transactiondate and auto = ddt.auto and dm.InstallmentAmount < = " & GetIsNullForSQL() & "(c.slab1,0) and " & GetIsNullForSQL() & "(dm.Lien,0) =  0),0) as UpToSlab, ")
                        SBAgent.Append(" " & GetIsNullForSQL() & "((select transactionamount from dailydeposittransaction where acno =ddt.acno and serialnumber =dm.depositnumber and transactiondate=ddt.transactiondate and auto = ddt.auto and dm.InstallmentAmount >" & GetIsNullForSQL() & "(c.slab1,0) and " & GetIsNullForSQL() & "(dm.Lien,0) =  0),0) as AboveSlab,slab1,dm.installmentamount, ")

                        SBAgent.Append(" DA.Code As AgentCode, DA.AgentName, ")
                        ' Balance falls back from the closing balance on varStDate to the opening
                        ' balance on the next later Balances date for the account and branch, then
                        ' to the deposit's running-total formula.
                        SBAgent.Append(" " & GetIsNullForSQL() & "((Select ClosingBalance From Balances Where TrnDate = '" & GetDateStringForSQL(varStDate, False) & "' And AcNo = A.AcNo), " & GetIsNullForSQL() & "((Select OpeningBalance From Balances b1 Where TrnDate = (Select Min(TrnDate) From Balances b2 Where b1.AcNo = b2.AcNo and b1.BranchCode = b2.BranchCode And TrnDate >'" & GetDateStringForSQL(varStDate, False) & "') And AcNo =A.AcNo),(" & GetIsNullForSQL() & "(dm.depositamount,0)- " & GetIsNullForSQL() & "(dm.partwithdrawal,0)) + (" & GetIsNullForSQL() & "(dm.interestamount,0) - " & GetIsNullForSQL() & "(PartwithdrawalDue,0))-(" & GetIsNullForSQL() & "(interestpaid,0) - " & GetIsNullForSQL() & "(dm.partwithdrawalpaid,0)) - (" & GetIsNullForSQL() & "(dm.CummulativeTax,0) - " & GetIsNullForSQL() & "(dm.PartwithdrawalTax,0)) + " & GetIsNullForSQL() & "(dm.Excessinterest,0))) As AsOnBalance ")
                        SBAgent.Append(" From DailyAgent DA, DepositMaster DM, Accounts A, DailyDepositTransaction DDT ,DailyDepositControl c ")
                        SBAgent.Append(" Where DA.Code = DM.Agent And DA.Code = DDT.AgentCode And DA.BranchCode = DM.BranchCode  and dm.Scheme =c.AcType ")
                        SBAgent.Append(" And DM.AcNo = A.AcNo And DM.BranchCode = A.BranchCode And DM.AcNo = DDT.AcNo And DM.DepositNumber = DDT.SerialNumber And DM.BranchCode = DDT.BranchCode ")
                        SBAgent.Append(" And A.AcNo Between " & dblStAcNo & " And " & dblEnAcNo & " And " & GetIsNullForSQL() & "(DM.Status,0) <> 9 ")
                        ' Unlike report 3, a single posting date is used instead of an import-date
                        ' range, and status-9 deposits are excluded.
                        SBAgent.Append(" And DA.BranchCode = " & mBranchCode & " And DDT.TransactionDate = '" & GetDateStringForSQL(varStDate, False) & "'")
                        SBAgent.Append(" And DM.Agent between  " & lngStAgent & " and  " & lngEnAgent)
                        SBAgent.Append(" Order By DM.agent, DM.AcNo, DDT.TransactionDate ")

                        'Code for summary
                        sumLienAsOnBal.Append(" Select DM.BranchCode, DA.Code, DA.AgentName, ")
                        ' Summary per branch, agent and slab1 for
                        ' DailyDepositTransactionScrollSumm.
                        sumLienAsOnBal.Append(" " & GetIsNullForSQL() & "(Sum(Case " & GetIsNullForSQL() & "(DM.Lien,0) When 1 Then " & GetIsNullForSQL() & "(DDT.TransactionAmount,0) Else 0 End),0) LienAmount, ")

                        'count and amount
                        sumLienAsOnBal.Append(" " & GetIsNullForSQL() & "(sum(z.transactionamount),0) as UpToAmount," & GetIsNullForSQL() & "(sum(z.TotalAc),0) as UpToRec," & GetIsNullForSQL() & "(sum(x.transactionamount),0) as AboveAmount," & GetIsNullForSQL() & "(sum(x.TotalAc),0) as AboveRec, ")

                        sumLienAsOnBal.Append(" Sum(Case " & GetIsNullForSQL() & "(DM.Lien,0) When 1 Then 1 Else 0 End) LienAcCount, ")
                        ' slab1 is selected unaggregated, so it is also grouped and an agent whose
                        ' deposits span schemes with different slab1 values gets one row per
                        ' value.
                        sumLienAsOnBal.Append(" Sum(Case " & GetIsNullForSQL() & "(DM.Lien,0) When 0 Then 1 Else 0 End) OtherAcCount,slab1 ")

                        ' DepositMaster is listed last because the LEFT JOINs that follow attach
                        ' only to the table just before them, and their ON clauses refer to dm.
                        sumLienAsOnBal.Append(" From DailyAgent DA,  DailyDepositTransaction DDT ,DailyDepositControl c,DepositMaster DM ")
                        ' z pre-aggregates, per account and deposit number, the day's amount and
                        ' transaction count for non-lien deposits at or below slab1; x does the
                        ' same above slab1.
                        sumLienAsOnBal.Append(" left outer join(select t.acno,t.serialnumber, sum(transactionamount) as transactionamount,count(t.Acno) as Totalac from dailydeposittransaction t,DailyDepositControl c,DepositMaster d where t.acno=d.acno and d.DepositNumber=t.SerialNumber and d.scheme=c.actype and d.status <> 9 and D.AcNo Between " & dblStAcNo & " And " & dblEnAcNo & " and  TransactionDate = '" & GetDateStringForSQL(varStDate, False) & "' and d.BranchCode = " & mBranchCode & " and d.InstallmentAmount <=" & GetIsNullForSQL() & "(c.Slab1,0) And D.Agent between  " & lngStAgent & " and  " & lngEnAgent & " and  " & GetIsNullForSQL() & "(d.lien,0) = 0 group by t.acno,serialnumber) z on z.acno=dm.acno and z.serialnumber = dm.depositnumber ")
                        sumLienAsOnBal.Append(" left outer join(select t.acno,t.serialnumber, sum(transactionamount) as transactionamount,count(t.Acno) as Totalac from dailydeposittransaction t,DailyDepositControl c,DepositMaster d where t.acno=d.acno and d.DepositNumber=t.SerialNumber and d.scheme=c.actype and d.status <> 9 and D.AcNo Between " & dblStAcNo & " And " & dblEnAcNo & " and  TransactionDate = '" & GetDateStringForSQL(varStDate, False) & "' and d.BranchCode = " & mBranchCode & " and d.InstallmentAmount > " & GetIsNullForSQL() & "(c.Slab1,0) and D.Agent between  " & lngStAgent & " and  " & lngEnAgent & " and  " & GetIsNullForSQL() & "(d.lien,0)=  0  group by t.acno,serialnumber) x on x.acno=dm.acno and x.serialnumber = dm.depositnumber ")

                        sumLienAsOnBal.Append(" Where DA.Code = DM.Agent And DA.BranchCode = DM.BranchCode and dm.Scheme =c.AcType ")
                        sumLienAsOnBal.Append(" And DM.AcNo = DDT.AcNo And DM.DepositNumber = DDT.SerialNumber And DM.BranchCode = DDT.BranchCode ")
                        sumLienAsOnBal.Append(" And DM.AcNo Between " & dblStAcNo & " And " & dblEnAcNo & " And " & GetIsNullForSQL() & "(DM.Status,0) <> 9 ")
                        sumLienAsOnBal.Append(" And DA.BranchCode = " & mBranchCode & " And DDT.TransactionDate = '" & GetDateStringForSQL(varStDate, False) & "'")
                        sumLienAsOnBal.Append(" And DM.Agent between  " & lngStAgent & " and  " & lngEnAgent)
                        'code for summary
                        sumLienAsOnBal.Append(" Group By DM.BranchCode, DA.Code, DA.AgentName,slab1 ")
                        ' Sorting matches the main query's agent order within each branch.
                        sumLienAsOnBal.Append(" Order By DM.BranchCode, DA.Code ")
                    Else
                        ' Non-co-operative banks reuse the full-register layout of co-operative
                        ' report 3 with a single-day filter.
                        If rptObj.GetReport(ERP.DailyDepositColIndFullRegister, RptFileTypeEnum.Pdf, True) = False Then Return Nothing
                        strsql = "Daily Deposit Transaction Scroll As On " & varStDate

                        SBAgent.Append(" Select A.AcNo, A.Name, DDT.ImportDate as TransactionDate, ")
                        SBAgent.Append(" Case " & GetIsNullForSQL() & "(DM.Lien,0) When 1 Then " & GetIsNullForSQL() & "(DDT.TransactionAmount,0) Else 0 End LienAmount, ")
                        SBAgent.Append(" Case " & GetIsNullForSQL() & "(DM.Lien,0) When 0 Then " & GetIsNullForSQL() & "(DDT.TransactionAmount,0) Else 0 End OtherAmount, ")
                        SBAgent.Append(" DA.Code As AgentCode, DA.AgentName, ")
                        ' Uses the same three-step balance fallback as the co-operative scroll.
                        SBAgent.Append(" " & GetIsNullForSQL() & "((Select ClosingBalance From Balances Where TrnDate = '" & GetDateStringForSQL(varStDate, False) & "' And AcNo = A.AcNo), " & GetIsNullForSQL() & "((Select OpeningBalance From Balances b1 Where TrnDate = (Select Min(TrnDate) From Balances b2 Where b1.AcNo = b2.AcNo and b1.BranchCode = b2.BranchCode And TrnDate >'" & GetDateStringForSQL(varStDate, False) & "') And AcNo =A.AcNo),(" & GetIsNullForSQL() & "(dm.depositamount,0)- " & GetIsNullForSQL() & "(dm.partwithdrawal,0)) + (" & GetIsNullForSQL() & "(dm.interestamount,0) - " & GetIsNullForSQL() & "(PartwithdrawalDue,0))-(" & GetIsNullForSQL() & "(interestpaid,0) - " & GetIsNullForSQL() & "(dm.partwithdrawalpaid,0)) - (" & GetIsNullForSQL() & "(dm.CummulativeTax,0) - " & GetIsNullForSQL() & "(dm.PartwithdrawalTax,0)) + " & GetIsNullForSQL() & "(dm.Excessinterest,0))) As AsOnBalance ")
                        SBAgent.Append(" From DailyAgent DA, DepositMaster DM, Accounts A, DailyDepositTransaction DDT ")
                        SBAgent.Append(" Where DA.Code = DM.Agent And DA.Code = DDT.AgentCode And DA.BranchCode = DM.BranchCode ")
                        SBAgent.Append(" And DM.AcNo = A.AcNo And DM.BranchCode = A.BranchCode And DM.AcNo = DDT.AcNo And DM.DepositNumber = DDT.SerialNumber And DM.BranchCode = DDT.BranchCode ")
                        SBAgent.Append(" And A.AcNo Between " & dblStAcNo & " And " & dblEnAcNo & " And " & GetIsNullForSQL() & "(DM.Status,0) <> 9 ")
                        ' Filtered on posting date and mBranchCode only, with no head-office
                        ' exception.
                        SBAgent.Append(" And DA.BranchCode = " & mBranchCode & " And DDT.TransactionDate = '" & GetDateStringForSQL(varStDate, False) & "'")
                        SBAgent.Append(" And DM.Agent between  " & lngStAgent & " and  " & lngEnAgent)
                        SBAgent.Append(" Order By DM.agent, DM.AcNo, DDT.TransactionDate ")

                        'Code for summary
                        sumLienAsOnBal.Append(" Select DM.BranchCode, DA.Code, DA.AgentName, ")
                        ' Same summary shape as co-operative report 3, restricted to the one
                        ' posting date.
                        sumLienAsOnBal.Append(" Sum(Case " & GetIsNullForSQL() & "(DM.Lien,0) When 1 Then IsNull(DDT.TransactionAmount,0) Else 0 End) LienAmount, ")
                        sumLienAsOnBal.Append(" Sum(Case " & GetIsNullForSQL() & "(DM.Lien,0) When 0 Then IsNull(DDT.TransactionAmount,0) Else 0 End) OtherAmount, ")
                        sumLienAsOnBal.Append(" Sum(Case " & GetIsNullForSQL() & "(DM.Lien,0) When 1 Then 1 Else 0 End) LienAcCount, ")
                        sumLienAsOnBal.Append(" Sum(Case " & GetIsNullForSQL() & "(DM.Lien,0) When 0 Then 1 Else 0 End) OtherAcCount ")
                        sumLienAsOnBal.Append(" From DailyAgent DA, DepositMaster DM, DailyDepositTransaction DDT ")
                        sumLienAsOnBal.Append(" Where DA.Code = DM.Agent And DA.BranchCode = DM.BranchCode ")
                        sumLienAsOnBal.Append(" And DM.AcNo = DDT.AcNo And DM.DepositNumber = DDT.SerialNumber And DM.BranchCode = DDT.BranchCode ")
                        sumLienAsOnBal.Append(" And DM.AcNo Between " & dblStAcNo & " And " & dblEnAcNo & " And " & GetIsNullForSQL() & "(DM.Status,0) <> 9 ")
                        sumLienAsOnBal.Append(" And DA.BranchCode = " & mBranchCode & " And DDT.TransactionDate = '" & GetDateStringForSQL(varStDate, False) & "'")
                        sumLienAsOnBal.Append(" And DM.Agent between  " & lngStAgent & " and  " & lngEnAgent)
                        sumLienAsOnBal.Append(" Group By DM.BranchCode, DA.Code, DA.AgentName ")
                        sumLienAsOnBal.Append(" Order By DM.BranchCode, DA.Code ")
                    End If
                Case 9
                    ' Balance confirmation uses the same deposit selection and balance logic as
                    ' report 7 but binds no summary subreport.
                    If rptObj.GetReport(ERP.BalanceConfirmation, RptFileTypeEnum.Pdf, True) = False Then Return Nothing
                    strsql = "Balance Confirmation as on " & varStDate
                    ' The working date reads the current running totals; other dates use
                    ' fdbalances history.
                    If varStDate = mWorkingDate Then
                        SBAgent.Append(" Select A.AcNo, A.Name, ")
                        SBAgent.Append(" Case " & GetIsNullForSQL() & "(DM.Lien,0) When 1 Then (" & GetIsNullForSQL() & "(dm.depositamount,0)- " & GetIsNullForSQL() & "(dm.partwithdrawal,0)) + (" & GetIsNullForSQL() & "(dm.interestamount,0) - " & GetIsNullForSQL() & "(PartwithdrawalDue,0))-(" & GetIsNullForSQL() & "(interestpaid,0) - " & GetIsNullForSQL() & "(dm.partwithdrawalpaid,0)) - (" & GetIsNullForSQL() & "(dm.CummulativeTax,0) - " & GetIsNullForSQL() & "(dm.PartwithdrawalTax,0)) + " & GetIsNullForSQL() & "(dm.Excessinterest,0) Else 0 End LienAmount, ")
                        SBAgent.Append(" Case " & GetIsNullForSQL() & "(DM.Lien,0) When 0 Then (" & GetIsNullForSQL() & "(dm.depositamount,0)- " & GetIsNullForSQL() & "(dm.partwithdrawal,0)) + (" & GetIsNullForSQL() & "(dm.interestamount,0) - " & GetIsNullForSQL() & "(PartwithdrawalDue,0))-(" & GetIsNullForSQL() & "(interestpaid,0) - " & GetIsNullForSQL() & "(dm.partwithdrawalpaid,0)) - (" & GetIsNullForSQL() & "(dm.CummulativeTax,0) - " & GetIsNullForSQL() & "(dm.PartwithdrawalTax,0)) + " & GetIsNullForSQL() & "(dm.Excessinterest,0) Else 0 End OtherAmount, ")
                        SBAgent.Append(" DA.Code As AgentCode, DA.AgentName ")
                        SBAgent.Append(" From DailyAgent DA, DepositMaster DM, Accounts A ")
                        SBAgent.Append(" Where DA.Code = DM.Agent And DM.AcNo = A.AcNo And DM.BranchCode = A.BranchCode And DA.BranchCode = DM.BranchCode ")
                        SBAgent.Append(" And A.AcNo Between " & dblStAcNo & " And " & dblEnAcNo & " And " & GetIsNullForSQL() & "(DM.Status,0) <> 9 ")
                        SBAgent.Append(" And DA.BranchCode = " & mBranchCode)
                        SBAgent.Append(" And DM.Agent between  " & lngStAgent & " and  " & lngEnAgent)
                        SBAgent.Append(" Order By DM.agent, DM.AcNo ")
                    Else
                        'To include Closingbalance
                        SBAgent.Append(" Select A.AcNo, A.Name, ")
                        SBAgent.Append(" Case " & GetIsNullForSQL() & "(DM.Lien,0) When 1 Then ")
                        ' Takes the same-day closing balance first, then the earliest later one,
                        ' then the running-total formula, as in report 7.
                        SBAgent.Append("" & GetIsNullForSQL() & "((select top 1 f.closingbalance from fdbalances f where f.acno = DM.acno and f.depositnumber = DM.depositnumber and trndate= '" & GetDateStringForSQL(varStDate, False) & "' And DM.BranchCode = f.BranchCode order by f.trndate desc)," & _
                                       "" & GetIsNullForSQL() & "((select top 1 f.closingbalance from fdbalances f where f.acno = DM.acno and f.depositnumber = DM.depositnumber and trndate>'" & GetDateStringForSQL(varStDate, False) & "' And DM.BranchCode = f.BranchCode order by trndate ), ")
                        SBAgent.Append("(" & GetIsNullForSQL() & "(dm.depositamount,0)- " & GetIsNullForSQL() & "(dm.partwithdrawal,0)) + (" & GetIsNullForSQL() & "(dm.interestamount,0) - " & GetIsNullForSQL() & "(PartwithdrawalDue,0))-(" & GetIsNullForSQL() & "(interestpaid,0) - " & GetIsNullForSQL() & "(dm.partwithdrawalpaid,0)) - (" & GetIsNullForSQL() & "(dm.CummulativeTax,0) - " & GetIsNullForSQL() & "(dm.PartwithdrawalTax,0)) + " & GetIsNullForSQL() & "(dm.Excessinterest,0))) Else 0 End LienAmount, ")

                        SBAgent.Append(" Case " & GetIsNullForSQL() & "(DM.Lien,0) When 0 Then ")
                        SBAgent.Append("" & GetIsNullForSQL() & "((select top 1 f.closingbalance from fdbalances f where f.acno = DM.acno and f.depositnumber = DM.depositnumber and trndate= '" & GetDateStringForSQL(varStDate, False) & "' And DM.BranchCode = f.BranchCode order by f.trndate desc)," & _
                                       "" & GetIsNullForSQL() & "((select top 1 f.closingbalance from fdbalances f where f.acno = DM.acno and f.depositnumber = DM.depositnumber and trndate>'" & GetDateStringForSQL(varStDate, False) & "' And DM.BranchCode = f.BranchCode order by trndate ), ")
                        SBAgent.Append("(" & GetIsNullForSQL() & "(dm.depositamount,0)- " & GetIsNullForSQL() & "(dm.partwithdrawal,0)) + (" & GetIsNullForSQL() & "(dm.interestamount,0) - " & GetIsNullForSQL() & "(PartwithdrawalDue,0))-(" & GetIsNullForSQL() & "(interestpaid,0) - " & GetIsNullForSQL() & "(dm.partwithdrawalpaid,0)) - (" & GetIsNullForSQL() & "(dm.CummulativeTax,0) - " & GetIsNullForSQL() & "(dm.PartwithdrawalTax,0)) + " & GetIsNullForSQL() & "(dm.Excessinterest,0))) Else 0 End OtherAmount, ")
                        SBAgent.Append(" DA.Code As AgentCode, DA.AgentName ")
                        SBAgent.Append(" From DailyAgent DA, DepositMaster DM, Accounts A ")
                        SBAgent.Append(" Where DA.Code = DM.Agent And DM.AcNo = A.AcNo And DM.BranchCode = A.BranchCode And DA.BranchCode = DM.BranchCode ")
                        ' Status-9 deposits closed after varStDate remain, matching the historical
                        ' balance book.
                        SBAgent.Append(" And A.AcNo Between " & dblStAcNo & " And " & dblEnAcNo & " And (" & GetIsNullForSQL() & "(DM.Status,0) <> 9 Or (" & GetIsNullForSQL() & "(DM.Status,0) = 9 And DM.ClosingDate > '" & GetDateStringForSQL(varStDate, False) & "'))")
                        SBAgent.Append(" And DA.BranchCode = " & mBranchCode)
                        'to fetch closingbalance of closingdate
                        SBAgent.Append(" And DM.DepositDate <= '" & GetDateStringForSQL(varStDate, False) & "' ")
                        SBAgent.Append(" And DM.Agent between  " & lngStAgent & " and  " & lngEnAgent)
                        SBAgent.Append(" Order By DM.agent, DM.AcNo ")

                    End If
            End Select

            ' The final main query text is logged before it runs; for report 5 this is the select
            ' from the temporary table.
            AddToLog("getDailyDepReport", SBAgent.ToString)
            ' A single execution serves every report; the query's column aliases must keep the
            ' names the layout's fields use.
            dtDailyDep = OpenDataTable(SBAgent.ToString, "", True)
            ' An empty result is reported through blndata = False with a Nothing return, and
            ' neither subreport query is run.
            If dtDailyDep.Rows.Count <= 0 Then blndata = False : Return Nothing

            ' The main rows are bound to the layout's first table.
            rptObj.m_Report.Database.Tables(0).SetDataSource(dtDailyDep)
            ' Only report 7 has a summary for the balance-book subreport; both of its date
            ' branches fill sumLienAsOnBal.
            If intRepNo = 7 Then
                dtSub = OpenDataTable(sumLienAsOnBal.ToString, "", True)
                rptObj.m_Report.Subreports("DailyDepositBalanceBookSumm").Database.Tables(0).SetDataSource(dtSub)
            End If

            ' This condition has to match where the scroll summary was built: report 8 in both
            ' variants, and report 3 only for co-operative banks.
            If intRepNo = 8 OrElse (intRepNo = 3 AndAlso getBankNature() = BankNatureEnum.CoOperativeBank) Then
                dtSub = OpenDataTable(sumLienAsOnBal.ToString, "", True)
                rptObj.m_Report.Subreports("DailyDepositTransactionScrollSumm").Database.Tables(0).SetDataSource(dtSub)
            End If
            ' Header and footer text errors are swallowed so that a layout lacking one of these
            ' text objects still returns a usable report.
            Try
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strsql
                ' The footer date is the working date passed in, while the time is the machine's
                ' current time of day.
                CType(rptObj.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            Catch ex As Exception
            End Try

            ' Success is signalled only after data binding and header text are done.
            blndata = True
            Return rptObj.m_Report
        Catch ex As Exception
            ' Any failure, including a failed temp-table step in report 5, is rethrown through
            ' LANVOVEXError, and blndata keeps its incoming value.
            Throw LANVOVEXError(ex, "getDailyDepReport", g_modName, True)
        Finally
            ' The Finally block runs on every exit, including the early Return Nothing paths.
            SBAgent = Nothing
            ' Rows of the main table are cleared only when it exists.
            If Not IsNothing(dtDailyDep) Then dtDailyDep.Rows.Clear() : dtDailyDep = Nothing
        End Try
    End Function

#End Region

End Class
