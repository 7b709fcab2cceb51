' Builds a Crystal summary report of balances for one report date, totalled by branch, account
' type and currency, on either Oracle or SQL Server. It first picks the balance expression and the
' transaction table from how the report date compares with the working date. It then fills two
' scratch tables: one of ordinary account balances with activity counts, and one of branch GL
' balances read through BranchGLPL. A final UNION ALL totals both tables and binds the result to
' report 9065, whose sections are shown or hidden by pAcStatus. The scratch tables must exist
' before the final select, and the Finally block removes them on Oracle or closes the connection
' on SQL Server.
Imports System.Math
Imports System.Data.OleDb
Imports System.Web
Imports Solroza.Banking.CBS.Common
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dAccounts
    Inherits DataCommon

#Region "GetAcStmtListViewByCurrencyCodeSummary"
    ''' <summary>
    ''' Returns the report and sets blndata to True once data is bound, or returns Nothing with
    ''' blndata False when the summary query yields no rows; pTrnDate is the report date,
    ''' pWorkingDate decides whether it is back-dated, and pAcStatus 1 selects the account-type
    ''' layout while any other value selects the branch layout.
    ''' </summary>
    Public Function GetAcStmtListViewByCurrencyCodeSummary(ByRef blndata As Boolean, _
                        ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, _
                        ByVal userid As String, ByVal terminalid As Integer, _
                        ByVal pTrnDate As Object, ByVal pWorkingDate As Object, ByVal pAcStatus As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rptSource As New clsCallReport, strBuilder As New System.Text.StringBuilder
        Dim strDate, strCondition, strNetBalQry, strNetBalQrygl As String
        Dim strAcTransTable, strTodayTransView, strPrevTransView, tmpBckDated As String
        ' The three scratch-table names start empty so the Oracle cleanup in Finally can tell
        ' whether a name was ever assigned, even when an error occurs before that.
        strTodayTransView = "" : strPrevTransView = "" : tmpBckDated = ""
        Try
            Dim strNetBalQryCondn As String
            ' DailyTransactions stays the source unless both dates are valid and the report date
            ' is earlier than the working date.
            strDate = "" : strNetBalQryCondn = "" : strAcTransTable = "DailyTransactions"

            Dim strTrnAcCondn, strOpBalTrnAcCondn, strOpBalTrnTable As String
            strTrnAcCondn = "" : strOpBalTrnAcCondn = ""
            ' The netbal fragments are spliced into select lists, so each dialect needs its own
            ' alias form: Oracle puts the alias after the expression, SQL Server uses alias =
            ' expression. Example: ClearBalance 500 and PendingClg -50 give netbal 450, and a null
            ' in either counts as 0.
            If DBType = DataBaseTypeEnum.ORACLE Then
                strNetBalQry = "nvl(ab.ClearBalance, 0) + nvl(ab.PendingClg, 0) netbal "
                strNetBalQrygl = "nvl(ab.closingbalance,0) netbal "
            Else
                strNetBalQry = "netbal = IsNull(ab.ClearBalance, 0) + IsNull(ab.PendingClg, 0)"
                strNetBalQrygl = "netbal=isnull(ab.closingbalance,0)"
            End If

            ' A report date earlier than the working date is treated as back-dated; an equal or
            ' later date keeps the live balances and DailyTransactions.
            If IsDate(pTrnDate) And IsDate(pWorkingDate) Then
                If CDate(pTrnDate) < CDate(pWorkingDate) Then
                    ' The period table is the name GetTrnMonthTableName returns for the report
                    ' date; a blank name falls back to MonthlyTransactions.
                    strAcTransTable = GetTrnMonthTableName(CDate(pTrnDate), True)
                    If Trim(strAcTransTable) = "" Then strAcTransTable = "MonthlyTransactions"
                    ' Restricts counted transactions to the report date itself, because a period
                    ' table holds many days; the opening condition below does the same for the day
                    ' before.
                    strTrnAcCondn = " and d.trndate='" + GetDateStringForSQL(pTrnDate, False) + "'"
                    strOpBalTrnAcCondn = " and d.trndate='" & GetDateStringForSQL(CDate(pTrnDate).AddDays(-1), False) & "'"
                    strOpBalTrnTable = GetTrnMonthTableName(CDate(pTrnDate).AddDays(-1), True)
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        ' A back-dated balance is the balances row's closingbalance on the report
                        ' date; failing that, the openingbalance of the earliest later row;
                        ' failing that, the account's own openingbalance. Example: with no row on
                        ' the date and a next row opening at 1200, netbal is 1200.
                        strNetBalQry = "nvl((select b.closingbalance from balances b where b.trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and b.acno=a.acno), " _
                                & "nvl((select * from (select b.openingbalance from balances b where b.trndate>'" _
                                & GetDateStringForSQL(pTrnDate, False) & "' and b.acno=a.acno order by b.trndate) where rownum < 2),nvl(a.openingbalance,0))) netbal"

                        ' The GL form matches balances on both account number and branch code,
                        ' since the same GL account number can appear under several branches in
                        ' BranchGLPL.
                        strNetBalQrygl = "nvl((select b.closingbalance from balances b where b.trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and b.acno=ab.acno and ab.branchcode=b.branchcode), " _
                                & "nvl((select * from (select b.openingbalance from balances b where b.trndate>'" _
                                & GetDateStringForSQL(pTrnDate, False) & "' and b.acno=ab.acno and ab.branchcode=b.branchcode order by b.trndate) where rownum < 2),nvl(a.openingbalance,0))) netbal"
                    Else
                        strNetBalQry = "netbal=isnull((select b.closingbalance from balances b where b.trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and b.acno=a.acno), " _
                                & "isnull((select top 1 b.openingbalance from balances b where b.trndate>'" _
                                & GetDateStringForSQL(pTrnDate, False) & "' and b.acno=a.acno order by b.trndate),isnull(a.openingbalance,0)))"

                        strNetBalQrygl = "netbal=isnull((select b.closingbalance from balances b where b.trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and b.acno=ab.acno and ab.branchcode=b.branchcode), " _
                                & "isnull((select top 1 b.openingbalance from balances b where b.trndate>'" _
                                & GetDateStringForSQL(pTrnDate, False) & "' and b.acno=ab.acno and ab.branchcode=b.branchcode order by b.trndate),isnull(a.openingbalance,0)))"
                    End If

                End If
            End If

            ' Names are made unique per call from the time and a random number, e.g. 10:05:09 with
            ' Rnd 0.4567 gives #tmpAcView100509456. The # prefix makes SQL Server tables
            ' session-local temporary tables, while Oracle gets ordinary tables that must be
            ' dropped explicitly.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                strTodayTransView = "#tmpAcView" & Format(Now(), "hhmmss") & Int(Rnd() * 1000)
                strPrevTransView = "#tmpGLView" & Format(Now(), "hhmmss") & Int(Rnd() * 1000)
                tmpBckDated = "#tmpBackDated" & Format(Now(), "hhmmss") & Int(Rnd() * 1000)
            Else
                strTodayTransView = "tmpAcView" & Format(Now(), "hhmmss") & Int(Rnd() * 1000)
                strPrevTransView = "tmpGLView" & Format(Now(), "hhmmss") & Int(Rnd() * 1000)
                tmpBckDated = "tmpBackDated" & Format(Now(), "hhmmss") & Int(Rnd() * 1000)
            End If
            ' Current-date path: counts come straight from subqueries, with no intermediate table
            ' of accounts that have transactions.
            If UCase(strAcTransTable) = "DAILYTRANSACTIONS" Then
                ' PreviousInd reads the period table for the day before the report date.
                strOpBalTrnTable = GetTrnMonthTableName(CDate(pTrnDate).AddDays(-1), True)
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' Ordinary accounts exclude basetypes 1 and 12; accounts with status 9 are
                    ' kept only when their closingdate is on or after the report date, and any
                    ' account listed in accountstmtview is left out. Rows are ordered by branch
                    ' and the last six digits of the account number, e.g. 1234567890123 sorts as
                    ' 890123.
                    strBuilder.Append("create table " & strTodayTransView & " as select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," _
                       & strNetBalQry & ",a.currencycode, " _
                       & "nvl((select count(*) from " & strAcTransTable & " d where d.acno=a.acno " & strTrnAcCondn & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) TodayInd, " _
                       & " nvl((select count(*) from " & strOpBalTrnTable & " d where d.acno=a.acno " & strOpBalTrnAcCondn & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) PreviousInd " _
                       & " from accounttype at,accounts a,BranchMaster b,AccountMaster ab where at.basetype not in (1,12) and a.acno=ab.acno and b.code=a.branchcode and at.code=a.actype " _
                       & strCondition + strNetBalQryCondn _
                       & " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) and (a.status<>9 or (a.status=9 and a.closingdate>='" _
                       & GetDateStringForSQL(pTrnDate, False) & "')) " _
                       & strDate + " and a.openingdate<='" _
                       & GetDateStringForSQL(pTrnDate, False) & "' and a.acno not in (select acno from accountstmtview) order by bcode,substr(cast(ab.acno as varchar(13)),-6)")
                Else
                    ' The SQL Server form creates the table through select into, so the same
                    ' statement defines the columns and fills them.
                    strBuilder.Append("select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & strNetBalQry & ",a.currencycode, " _
                       & "TodayInd = isnull((select count(*) from " & strAcTransTable & " d where d.acno=a.acno " & strTrnAcCondn & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0), " _
                       & "PreviousInd = isnull((select count(*) from " & strOpBalTrnTable & " d where d.acno=a.acno " & strOpBalTrnAcCondn & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) into " & strTodayTransView _
                       & " from accounttype at,accounts a,BranchMaster b,AccountMaster ab where at.basetype not in (1,12) and a.acno=ab.acno and b.code=a.branchcode and at.code=a.actype " _
                       & strCondition + strNetBalQryCondn _
                       & " and at.currencycode=a.currencycode and (a.authorised=0 or a.authorised is null) and (a.status<>9 or (a.status=9 and a.closingdate>='" _
                       & GetDateStringForSQL(pTrnDate, False) & "')) " _
                       & strDate + " and a.openingdate<='" _
                       & GetDateStringForSQL(pTrnDate, False) & "' and a.acno not in (select acno from accountstmtview) order by b.code,right(cast(ab.acno as varchar(13)),6)")
                End If
            Else
                ' Back-dated path: first collect the distinct accounts with qualifying
                ' transactions on the report date, then outer-join that list so TodayInd becomes 1
                ' or 0 instead of being counted per row.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    strBuilder.Append("create table " & tmpBckDated & " as select distinct d.acno  from " & strAcTransTable _
                          & " d,accounts a where d.acno=a.acno " & strTrnAcCondn _
                          & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null) and a.basetype not in (1,12) and a.openingdate<='" _
                          & GetDateStringForSQL(pTrnDate, False) & "'")
                Else
                    strBuilder.Append("select distinct d.acno into " & tmpBckDated & " from " & strAcTransTable _
                          & " d,accounts a where d.acno=a.acno " & strTrnAcCondn _
                          & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null) and a.basetype not in (1,12) and a.openingdate<='" _
                          & GetDateStringForSQL(pTrnDate, False) & "'")
                End If

                ' This runs at once because the next statement joins to the table it creates.
                If DBType = DataBaseTypeEnum.SQLSERVER Then
                    ExecuteQuery(strBuilder.ToString, False, 180)
                Else
                    ExecuteQuery(strBuilder.ToString, True, 180)
                End If
                ' Clearing the builder keeps each statement separate, since the same StringBuilder
                ' is reused for every query.
                strBuilder.Length = 0

                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' The outer join keeps every eligible account; accounts absent from the
                    ' back-dated list get TodayInd 0.
                    strBuilder.Append("create table " & strTodayTransView _
                       & " as select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," _
                       & strNetBalQry & ",a.currencycode, case when ac.acno is not null then 1 else 0 end TodayInd " _
                       & " from accounttype at,accounts a,BranchMaster b,AccountMaster ab," & tmpBckDated & " ac " _
                       & " where at.basetype not in (1,12) and a.acno=ac.acno(+) and a.acno=ab.acno and b.code=a.branchcode and at.code=a.actype " _
                       & strCondition + strNetBalQryCondn _
                       & " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) and (a.status<>9 or (a.status=9 and a.closingdate>='" _
                       & GetDateStringForSQL(pTrnDate, False) & "')) " _
                       & strDate + " and a.openingdate<='" _
                       & GetDateStringForSQL(pTrnDate, False) & "' and a.acno not in (select acno from accountstmtview) order by bcode,substr(cast(ab.acno as varchar(13)),-6)")
                Else
                    strBuilder.Append("select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & strNetBalQry & ",a.currencycode, " _
                       & "TodayInd = case when ac.acno is not null then 1 else 0 end  " _
                       & "into " & strTodayTransView _
                       & " from accounttype at,accounts a,BranchMaster b,AccountMaster ab," & tmpBckDated & " ac " _
                       & " where at.basetype not in (1,12) and a.acno*=ac.acno and a.acno=ab.acno and b.code=a.branchcode and at.code=a.actype " _
                       & strCondition + strNetBalQryCondn _
                       & " and at.currencycode=a.currencycode and (a.authorised=0 or a.authorised is null) and (a.status<>9 or (a.status=9 and a.closingdate>='" _
                       & GetDateStringForSQL(pTrnDate, False) & "')) " _
                       & strDate + " and a.openingdate<='" _
                       & GetDateStringForSQL(pTrnDate, False) & "' and a.acno not in (select acno from accountstmtview) order by b.code,right(cast(ab.acno as varchar(13)),6)")
                End If
            End If
            ' Executes whichever ordinary-account statement was built above, creating
            ' strTodayTransView.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                ExecuteQuery(strBuilder.ToString, False, 180)
            Else
                ExecuteQuery(strBuilder.ToString, True, 180)
            End If
            strBuilder.Length = 0

            ' Second table: GL accounts of basetype 1 whose branch comes from BranchGLPL. It has
            ' no opening or closing date test, and status 9 is always excluded.
            If UCase(strAcTransTable) = "DAILYTRANSACTIONS" Then
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' With the live balances, netbal is the BranchGLPL closing balance, and
                    ' TodayInd counts that account's qualifying rows in DailyTransactions.
                    strBuilder.Append("create table " & strPrevTransView & " as select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," _
                        & strNetBalQrygl & ",a.currencycode, " _
                        & "nvl((select count(*) from " & strAcTransTable & " d where 1=1 " & strTrnAcCondn & " and d.acno=a.acno and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) TodayInd" _
                        & " from accounttype at,accounts a,BranchMaster b,BranchGLPL ab where at.basetype=1 and a.acno=ab.acno and b.code=ab.branchcode and at.code=a.actype " _
                        & strCondition + strNetBalQryCondn _
                        & " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) and a.status<>9" _
                        & strDate _
                        & " and a.acno not in (select acno from accountstmtview) order by bcode,at.code,a.acno")
                Else
                    strBuilder.Append("select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," + strNetBalQrygl + ",a.currencycode, " _
                        & "TodayInd = isnull((select count(*) from " & strAcTransTable & " d where 1=1 " & strTrnAcCondn _
                        & " and d.acno=a.acno and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) into " + strPrevTransView _
                        & "  from accounttype at,accounts a,BranchMaster b,BranchGLPL ab where at.basetype=1 and a.acno=ab.acno and b.code=ab.branchcode and at.code=a.actype " _
                        & strCondition + strNetBalQryCondn _
                        & " and at.currencycode=a.currencycode and (a.authorised=0 or a.authorised is null) and a.status<>9" _
                        & strDate _
                        & " and a.acno not in (select acno from accountstmtview) order by b.code,at.code,a.acno")

                End If
            Else
                ' The back-dated account list used the same name, so it is dropped before the GL
                ' list is created under it; otherwise the create or select into would fail because
                ' the table already exists.
                DropTableExist(tmpBckDated, False)
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' Same idea as the ordinary account list, but limited to basetype 1 accounts
                    ' that appear in branchglpl.
                    strBuilder.Append("create table " & tmpBckDated & " as select distinct d.acno from " & strAcTransTable _
                        & " d,accounts a,branchglpl b where d.acno=a.acno " & strTrnAcCondn _
                        & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null) and a.basetype=1" _
                        & " and b.acno=a.acno and d.acno=b.acno ")
                Else
                    strBuilder.Append("select distinct d.acno into " & tmpBckDated & " from " & strAcTransTable _
                        & " d,accounts a,branchglpl b where d.acno=a.acno " & strTrnAcCondn _
                        & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null) and a.basetype=1" _
                        & " and b.acno=a.acno and d.acno=b.acno ")
                End If

                If DBType = DataBaseTypeEnum.SQLSERVER Then
                    ExecuteQuery(strBuilder.ToString, False, 180)
                Else
                    ExecuteQuery(strBuilder.ToString, True, 180)
                End If
                strBuilder.Length = 0
                ' GL rows get TodayInd 1 when the account appears in the back-dated GL list,
                ' otherwise 0.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    strBuilder.Append("create table " & strPrevTransView & " as select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," _
                        & strNetBalQrygl & ",a.currencycode, case when ac.acno is not null then 1 else 0 end TodayInd " _
                        & " from accounttype at,accounts a,BranchMaster b,BranchGLPL ab," & tmpBckDated & " ac where at.basetype=1 and a.acno=ac.acno(+) and a.acno=ab.acno and b.code=ab.branchcode and at.code=a.actype " _
                        & strCondition + strNetBalQryCondn _
                        & " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) and a.status<>9" _
                        & strDate _
                        & " and a.acno not in (select acno from accountstmtview) order by bcode,at.code,a.acno")

                Else
                    strBuilder.Append("select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," + strNetBalQrygl + ",a.currencycode, " _
                        & "TodayInd = case when ac.acno is not null then 1 else 0 end  into " + strPrevTransView _
                         & "  from accounttype at,accounts a,BranchMaster b,BranchGLPL ab," & tmpBckDated & " ac where at.basetype=1 and a.acno*=ac.acno and a.acno=ab.acno and b.code=ab.branchcode and at.code=a.actype " _
                         & strCondition + strNetBalQryCondn _
                         & " and at.currencycode=a.currencycode and (a.authorised=0 or a.authorised is null) and a.status<>9" _
                         & strDate _
                         & " and a.acno not in (select acno from accountstmtview) order by b.code,at.code,a.acno")

                End If
            End If
            ' Creates strPrevTransView; both scratch tables must exist before the summary query
            ' below runs.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                ExecuteQuery(strBuilder.ToString, False, 180)
            Else
                ExecuteQuery(strBuilder.ToString, True, 180)
            End If
            strBuilder.Length = 0
            ' GL totals drop groups of rows whose netbal is zero with no transactions, e.g. a GL
            ' account at 0 with two transactions is kept and one at 0 with none is dropped.
            ' Ordinary account totals are not filtered. The SQL text is the same for both
            ' databases.
            If DBType = DataBaseTypeEnum.ORACLE Then
                strBuilder.Append("select bcode,bname,code,alphacode,sum(netbal) as netbal,currencycode from " + strPrevTransView _
                 & " where netbal<>0 or (netbal=0 and todayind>0) group by bcode,bname,code,alphacode,currencycode" _
                 & " UNION ALL select bcode,bname,code,alphacode,sum(netbal) as netbal,currencycode from " + strTodayTransView _
                 & " group by bcode,bname,code,alphacode,currencycode" _
                 & " order by bcode,code,currencycode")
            Else
                strBuilder.Append("select bcode,bname,code,alphacode,sum(netbal) as netbal,currencycode from " + strPrevTransView _
                 & " where netbal<>0 or (netbal=0 and todayind>0) group by bcode,bname,code,alphacode,currencycode" _
                 & " UNION ALL select bcode,bname,code,alphacode,sum(netbal) as netbal,currencycode from " + strTodayTransView _
                 & " group by bcode,bname,code,alphacode,currencycode" _
                 & " order by bcode,code,currencycode")

            End If
            Dim objDataTable As New DataTable
            ' Fills the table with the summary rows; its row count decides whether a report is
            ' produced at all.
            objDataTable = OpenDataTable(strBuilder.ToString, objDataTable, "", True)

            ' With no rows the method returns Nothing, and the Finally block still removes the
            ' scratch tables.
            If objDataTable.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            ' blndata is set True only after the data is bound to the first table of report 9065.
            If rptSource.GetReport(9065, RptFileTypeEnum.ReportDocument, True) Then
                rptSource.m_Report.Database.Tables(0).SetDataSource(objDataTable)
                blndata = True
                With rptSource.m_Report.ReportDefinition
                    ' Layout 1 hides the first group header and second group footer; any other
                    ' value hides the detail, the second group header and footer, and the second
                    ' page-header section. The title text follows the chosen layout.
                    If pAcStatus = 1 Then
                        CType(.Areas("GroupHeaderArea1").Sections(0), CrystalDecisions.CrystalReports.Engine.Section).SectionFormat.EnableSuppress = True
                        CType(.Areas("GroupFooterArea2").Sections(0), CrystalDecisions.CrystalReports.Engine.Section).SectionFormat.EnableSuppress = True
                        CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Account Type wise Summary Of Account Statement As On '" & GetDateStringForSQL(pTrnDate, False) & "' "
                    Else
                        CType(.Areas("PageHeaderArea1").Sections(1), CrystalDecisions.CrystalReports.Engine.Section).SectionFormat.EnableSuppress = True
                        CType(.Areas("GroupHeaderArea2").Sections(0), CrystalDecisions.CrystalReports.Engine.Section).SectionFormat.EnableSuppress = True
                        CType(.Areas("DetailArea1").Sections(0), CrystalDecisions.CrystalReports.Engine.Section).SectionFormat.EnableSuppress = True
                        CType(.Areas("GroupFooterArea2").Sections(0), CrystalDecisions.CrystalReports.Engine.Section).SectionFormat.EnableSuppress = True
                        CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Branch Wise Summary Of Account Statement As On '" & GetDateStringForSQL(pTrnDate, False) & "'"
                    End If
                    ' Header and footer text are filled in for both layouts: bank, branch and
                    ' city; the current system date; and the user with the terminal number.
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("BankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblBankName & " " & pblBranchName & "  " & pblCityName
                    CType(.Areas("PageFooterArea1").Sections(0).ReportObjects("SysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Now.Date
                    CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("UserID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                End With

            End If
            ' The summary query is run once more through the OpenDataTable overload that takes no
            ' target table before the report is returned.
            OpenDataTable(strBuilder.ToString, "", True)
            Return rptSource.m_Report

        Catch ex As Exception
            ' Any error is rethrown as the result of LANVOVEXError, tagged with the method name
            ' and gModuleName; the Finally block still runs.
            Throw LANVOVEXError(ex, "GetAcStmtListViewByCurrencyCodeSummary", gModuleName, True)
        Finally
            If strBuilder IsNot Nothing Then
                strBuilder.Length = 0
                strBuilder = Nothing
            End If
            ' On SQL Server the # tables belong to the connection's session, so closing the
            ' connection is their cleanup; on Oracle each assigned table name is dropped
            ' explicitly.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                cnClose()
            Else
                If strTodayTransView.Trim <> "" Then
                    DropTableExist(strTodayTransView, True)
                End If
                If strPrevTransView.Trim <> "" Then
                    DropTableExist(strPrevTransView, True)
                End If
                If tmpBckDated.Trim <> "" Then
                    DropTableExist(tmpBckDated, True)
                End If
            End If
        End Try
    End Function
#End Region

End Class
