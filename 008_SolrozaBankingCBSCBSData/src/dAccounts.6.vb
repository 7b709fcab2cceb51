' Builds the head-office account statement list report as a Crystal Reports document, with each
' account's net balance and a flag showing whether it has qualifying transactions on the chosen
' date. It stages rows in two temporary tables (one for customer accounts and one for GL accounts
' of basetype 1), using SQL Server or Oracle syntax depending on DBType. If the date is earlier
' than the working date, it reads balances and transactions from the month transaction table
' instead of DailyTransactions. The two staged sets are combined and bound to report 9004. The
' temporary tables are cleaned up in the Finally block.
Option Strict Off
Option Explicit On

Imports System.Text
Imports Solroza.Banking.CBS.Enums
Partial Public Class dAccounts
    Inherits DataCommon

    ''' <summary>
    ''' Returns Nothing with blndata False when there are no rows to print. pOrderSel is matched
    ''' against the transaction's branchcode, so only transactions posted under that branch count
    ''' toward TodayInd. The currency parameter is used only for the report title; pCurrencyCode is
    ''' the one that filters rows. pTrnDate must be a date, because it is formatted into every
    ''' opening-date and closing-date condition.
    ''' </summary>
    Public Function GetHOAcStmtListViewByCurrencyCode(ByRef blndata As Boolean, ByVal currency As String, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal userid As String, ByVal terminalid As Integer, ByVal pFromAcType As Integer, ByVal pToAcType As Integer, ByVal pFromBrCode As Long, ByVal pToBrCode As Long, ByVal pOrderSel As Integer, ByVal pCurrencyCode As String, ByVal pTrnDate As Object, ByVal pWorkingDate As Object, Optional ByVal pFromDataCtr As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim lSql As New StringBuilder
        Dim lAcTypeSelStr As String
        Dim lbrSelStr, lCurrencySelStr As String
        Dim lrsdata As DataTable
        Dim lClsprint As New clsCallReport
        Dim lTrnDateSelstr As String
        Dim lViewName As String
        Dim lTblnametodayview, lTblnametodayview1, ltblbackdated As String
        lTblnametodayview = ""
        lTblnametodayview1 = ""
        ltblbackdated = ""
        Try
            lCurrencySelStr = ""
            lAcTypeSelStr = ""
            lViewName = "DailyTransactions"
            lTrnDateSelstr = ""
            ' lbloutwithtxn is the netbal expression for customer accounts. ladd_cond is the
            ' netbal expression for GL accounts, where ab is BranchGLPL. Both default to current
            ' balances: cleared balance plus pending clearing for customers, and closing balance
            ' for GL accounts.
            Dim lbloutwithtxn, ladd_cond As String
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                lbloutwithtxn = "nvl(ab.ClearBalance, 0) + nvl(ab.PendingClg, 0) netbal "
                ladd_cond = "nvl(ab.closingbalance,0) netbal "
            Else
                lbloutwithtxn = "netbal = IsNull(ab.ClearBalance, 0) + IsNull(ab.PendingClg, 0)"
                ladd_cond = "netbal=isnull(ab.closingbalance,0)"
            End If
            ' Only a strictly earlier date switches to historical data. When both dates are equal,
            ' or either is not a date, the query uses DailyTransactions with no date filter and
            ' current balances.
            If IsDate(pTrnDate) And IsDate(pWorkingDate) Then
                If CDate(pTrnDate) < CDate(pWorkingDate) Then
                    ' GetTrnMonthTableName picks the month transaction table for the date. A blank
                    ' result falls back to MonthlyTransactions, so lViewName no longer equals
                    ' DAILYTRANSACTIONS and the later steps take the staged-list path.
                    lViewName = GetTrnMonthTableName(pTrnDate, True)
                    If Trim(lViewName) = "" Then lViewName = "MonthlyTransactions"
                    lTrnDateSelstr = " and d.trndate='" & GetDateStringForSQL(pTrnDate, False) & "'"
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' Historical netbal is resolved in three steps: the balances row on the
                        ' date itself, then the opening balance of the earliest later balances
                        ' row, then the account's own opening balance. For example, with no row on
                        ' the date and a next row whose opening balance is 500, netbal is 500.
                        lbloutwithtxn = "nvl((select b.closingbalance from balances b where b.trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and b.acno=a.acno and rownum < 2)" & ", nvl((select * from (select b.openingbalance from balances b where b.trndate>'" & GetDateStringForSQL(pTrnDate, False) & "' and b.acno=a.acno order by b.trndate) where rownum < 2),nvl(a.openingbalance,0))) netbal "
                        ladd_cond = "nvl((select b.closingbalance from balances b where b.trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and b.acno=ab.acno and ab.branchcode=b.branchcode and rownum < 2)" & ", nvl((select * from (select b.openingbalance from balances b where b.trndate>'" & GetDateStringForSQL(pTrnDate, False) & "' and b.acno=ab.acno and ab.branchcode=b.branchcode order by b.trndate)where rownum < 2),nvl(a.openingbalance,0))) netbal"
                    Else
                        ' This is the SQL Server form of the same three-step fallback; TOP 1 takes
                        ' the place of ROWNUM < 2. The GL form below also matches balances on the
                        ' branch code.
                        lbloutwithtxn = "netbal=isnull((select top 1 b.closingbalance from balances b where b.trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and b.acno=a.acno)" & ", isnull((select top 1 b.openingbalance from balances b where b.trndate>'" & GetDateStringForSQL(pTrnDate, False) & "' and b.acno=a.acno order by b.trndate),isnull(a.openingbalance,0)))"
                        ladd_cond = "netbal=isnull((select top 1 b.closingbalance from balances b where b.trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and b.acno=ab.acno and ab.branchcode=b.branchcode)" & ", isnull((select top 1 b.openingbalance from balances b where b.trndate>'" & GetDateStringForSQL(pTrnDate, False) & "' and b.acno=ab.acno and ab.branchcode=b.branchcode order by b.trndate),isnull(a.openingbalance,0)))"
                    End If
                End If
            End If
            ' The branch range is always applied. The account-type range applies only when both
            ' bounds are above zero, so 0 for either bound means all types.
            lbrSelStr = " and b.code between " & pFromBrCode & " and " & pToBrCode
            If pFromAcType > 0 And pToAcType > 0 Then lAcTypeSelStr = " and at.code between " & pFromAcType & " and " & pToAcType
            ' A currency code of ALL or an empty string adds no filter. Otherwise the code is
            ' upper-cased and single quotes are doubled, so usd becomes the condition
            ' UPPER(at.currencycode)='USD'.
            If UCase(pCurrencyCode) <> "ALL" And UCase(pCurrencyCode) <> "" Then
                lCurrencySelStr = " and UPPER(at.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
            End If
            ' Names are made unique with the time and a random number from 0 to 999; for example,
            ' 14:30:05 and 417 give #tmpAcView143005417. On SQL Server the # prefix makes these
            ' session-local temporary tables. On other databases they are ordinary tables, which
            ' the Finally block drops.
            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                lTblnametodayview = "#tmpAcView" & Format(Now, "hhmmss") & Int(Rnd() * 1000)
                lTblnametodayview1 = "#tmpGLView" & Format(Now, "hhmmss") & Int(Rnd() * 1000)
                ltblbackdated = "#tmpBackDated" & Format(Now, "hhmmss") & Int(Rnd() * 1000)
            Else
                lTblnametodayview = "tmpAcView" & Format(Now, "hhmmss") & Int(Rnd() * 1000)
                lTblnametodayview1 = "tmpGLView" & Format(Now, "hhmmss") & Int(Rnd() * 1000)
                ltblbackdated = "tmpBackDated" & Format(Now, "hhmmss") & Int(Rnd() * 1000)
            End If
            ' On the daily path, TodayInd is a correlated count of authorised, status-0
            ' transactions with type below 27 or null. Customer accounts (basetype not 1 or 12)
            ' are included if they are not already in accountstmtview, were opened by the date,
            ' and are open or were closed on or after the date. Rows are ordered by branch, then
            ' by the last six characters of the account number.
            If UCase(lViewName) = "DAILYTRANSACTIONS" Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    lSql.Append("create table " & lTblnametodayview & " as select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & lbloutwithtxn & ",a.currencycode, nvl((select count(*) from " & lViewName & " d where d.acno=a.acno " & lTrnDateSelstr & " and d.branchcode=" & pOrderSel & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) TodayInd " & " from accounttype at,accounts a,BranchMaster b,AccountMaster ab where at.basetype not in (1,12) and a.acno=ab.acno and b.code=a.branchcode and at.code=a.actype " & lbrSelStr & lAcTypeSelStr & " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) and (a.status<>9 or (a.status=9 and a.closingdate>='" & GetDateStringForSQL(pTrnDate, False) & "')) " & lCurrencySelStr & " and a.openingdate<='" & GetDateStringForSQL(pTrnDate, False) & "' and a.acno not in (select acno from accountstmtview) order by bcode,substr(cast(ab.acno as varchar(13)),-6)")
                Else
                    lSql.Append("select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & lbloutwithtxn & ",a.currencycode, TodayInd = isnull((select count(*) from " & lViewName & " d where d.acno=a.acno " & lTrnDateSelstr & " and d.branchcode=" & pOrderSel & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) into " & lTblnametodayview & " from accounttype at,accounts a,BranchMaster b,AccountMaster ab where at.basetype not in (1,12) and a.acno=ab.acno and b.code=a.branchcode and at.code=a.actype " & lbrSelStr & lAcTypeSelStr & " and at.currencycode=a.currencycode and (a.authorised=0 or a.authorised is null) and (a.status<>9 or (a.status=9 and a.closingdate>='" & GetDateStringForSQL(pTrnDate, False) & "')) " & lCurrencySelStr & " and a.openingdate<='" & GetDateStringForSQL(pTrnDate, False) & "' and a.acno not in (select acno from accountstmtview) order by b.code,right(cast(ab.acno as varchar(13)),6)")
                End If
            Else
                ' On the historical path, the distinct account numbers that have qualifying
                ' transactions are first collected into ltblbackdated. A left join against that
                ' list then sets TodayInd to 1 or 0, instead of counting per row against the month
                ' table.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    lSql.Append("select distinct d.acno into " & ltblbackdated & " from " & lViewName & " d,accounts a where d.acno=a.acno " & lTrnDateSelstr & " and d.branchcode=" & pOrderSel & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null) and a.basetype not in (1,12) and a.openingdate<='" & GetDateStringForSQL(pTrnDate, False) & "'")
                Else
                    lSql.Append("select distinct d.acno into " & ltblbackdated & " from " & lViewName & " d,accounts a where d.acno=a.acno " & lTrnDateSelstr & " and d.branchcode=" & pOrderSel & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null) and a.basetype not in (1,12) and a.openingdate<='" & GetDateStringForSQL(pTrnDate, False) & "'")
                End If
                If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                    ' SQL Server passes False as the second argument and the other databases pass
                    ' True. That split is kept for every statement this method runs.
                    ExecuteQuery(lSql.ToString, False, 180)
                Else
                    ExecuteQuery(lSql.ToString, True, 180)
                End If
                ' Setting Length to 0 empties the builder so that the next statement starts clean.
                ' Without this, the statements would be concatenated into one invalid command.
                lSql.Length = 0
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    lSql.Append("create table " & lTblnametodayview & " as select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & lbloutwithtxn & ",a.currencycode, case when ac.acno is not null then 1 else 0 end TodayInd " & " from accounttype at,accounts a left outer join " & ltblbackdated & " ac on  a.acno=ac.acno,BranchMaster b,AccountMaster ab " & " where at.basetype not in (1,12) " & " and a.acno=ab.acno and b.code=a.branchcode and at.code=a.actype " & lbrSelStr & lAcTypeSelStr & " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) and (a.status<>9 or (a.status=9 and a.closingdate>='" & GetDateStringForSQL(pTrnDate, False) & "')) " & lCurrencySelStr & " and a.openingdate<='" & GetDateStringForSQL(pTrnDate, False) & "' and a.acno not in (select acno from accountstmtview) order by bcode,substr(cast(ab.acno as varchar(13)),-6)")
                Else
                    lSql.Append("select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & lbloutwithtxn & ",a.currencycode, TodayInd = case when ac.acno is not null then 1 else 0 end " & " into " & lTblnametodayview & " from accounttype at,accounts a left outer join " & ltblbackdated & " ac on  a.acno=ac.acno,BranchMaster b,AccountMaster ab " & " where at.basetype not in (1,12) " & " and a.acno=ab.acno and b.code=a.branchcode and at.code=a.actype " & lbrSelStr & lAcTypeSelStr & " and at.currencycode=a.currencycode and (a.authorised=0 or a.authorised is null) and (a.status<>9 or (a.status=9 and a.closingdate>='" & GetDateStringForSQL(pTrnDate, False) & "')) " & lCurrencySelStr & " and a.openingdate<='" & GetDateStringForSQL(pTrnDate, False) & "' and a.acno not in (select acno from accountstmtview) order by b.code,right(cast(ab.acno as varchar(13)),6)")
                End If
            End If
            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                ExecuteQuery(lSql.ToString, False, 180)
            Else
                ExecuteQuery(lSql.ToString, True, 180)
            End If
            lSql.Length = 0
            ' GL accounts (basetype 1) are joined to BranchGLPL rather than AccountMaster, so the
            ' row's branch comes from BranchGLPL and netbal uses ladd_cond. Closed GL accounts
            ' (status 9) are excluded outright, and there is no opening-date check.
            If UCase(lViewName) = "DAILYTRANSACTIONS" Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    lSql.Append(" create table " & lTblnametodayview1 & " as select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & ladd_cond & ",a.currencycode, nvl((select count(*) from " & lViewName & " d where d.branchcode=" & pOrderSel & lTrnDateSelstr & " and d.acno=a.acno and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) TodayInd " & " from accounttype at,accounts a,BranchMaster b,BranchGLPL ab where at.basetype=1 and a.acno=ab.acno and b.code=ab.branchcode and at.code=a.actype " & lbrSelStr & lAcTypeSelStr & " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) and a.status<>9" & lCurrencySelStr & " and a.acno not in (select acno from accountstmtview) order by bcode,at.code,a.acno")
                Else
                    lSql.Append("select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & ladd_cond & ",a.currencycode, TodayInd = isnull((select count(*) from " & lViewName & " d where d.branchcode=" & pOrderSel & lTrnDateSelstr & " and d.acno=a.acno and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null)),0) into " & lTblnametodayview1 & "  from accounttype at,accounts a,BranchMaster b,BranchGLPL ab where at.basetype=1 and a.acno=ab.acno and b.code=ab.branchcode and at.code=a.actype " & lbrSelStr & lAcTypeSelStr & " and at.currencycode=a.currencycode and (a.authorised=0 or a.authorised is null) and a.status<>9" & lCurrencySelStr & " and a.acno not in (select acno from accountstmtview) order by b.code,at.code,a.acno")
                End If
            Else
                ' The customer-account list is removed first, so that the GL flag is built only
                ' from GL account numbers posted under branch pOrderSel.
                DropTableExist(ltblbackdated, False)
                'backdated vouchers exists
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    lSql.Append("create table " & ltblbackdated & " as select distinct d.acno from " & lViewName & " d,accounts a,branchglpl b where d.acno=a.acno " & lTrnDateSelstr & " and d.branchcode=" & pOrderSel & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null) and a.basetype=1 and b.acno=a.acno and d.acno=b.acno and b.branchcode=" & pOrderSel)
                Else
                    lSql.Append("insert  into " & ltblbackdated & " select distinct d.acno from " & lViewName & " d,accounts a,branchglpl b where d.acno=a.acno " & lTrnDateSelstr & " and d.branchcode=" & pOrderSel & " and d.authorised=1 and d.status=0 and (d.type<27 or d.type is null) and a.basetype=1 and b.acno=a.acno and d.acno=b.acno and b.branchcode=" & pOrderSel)
                End If
                If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                    ExecuteQuery(lSql.ToString, False, 180)
                Else
                    ExecuteQuery(lSql.ToString, True, 180)
                End If
                lSql.Length = 0
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    lSql.Append(" create table " & lTblnametodayview1 & " as select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & ladd_cond & ",a.currencycode, case when ac.acno is not null then 1 else 0 end TodayInd " & " from accounttype at,accounts a left outer join " & ltblbackdated & " ac on a.acno=ac.acno " & ",BranchMaster b,BranchGLPL ab  where at.basetype=1 and a.acno=ab.acno and b.code=ab.branchcode and at.code=a.actype " & lbrSelStr & lAcTypeSelStr & " and UPPER(at.currencycode)=UPPER(a.currencycode) and (a.authorised=0 or a.authorised is null) and a.status<>9" & lCurrencySelStr & " and a.acno not in (select acno from accountstmtview) order by bcode,at.code,a.acno")
                Else
                    lSql.Append("select b.code as bcode,b.name as bname,at.code,at.alphacode,a.acno,a.name," & ladd_cond & ",a.currencycode, TodayInd = case when ac.acno is not null then 1 else 0 end " & " into " & lTblnametodayview1 & "  from accounttype at,accounts a left outer join " & ltblbackdated & " ac on a.acno=ac.acno " & ",BranchMaster b,BranchGLPL ab  where at.basetype=1 and a.acno=ab.acno and b.code=ab.branchcode and at.code=a.actype " & lbrSelStr & lAcTypeSelStr & " and at.currencycode=a.currencycode and (a.authorised=0 or a.authorised is null) and a.status<>9" & lCurrencySelStr & " and a.acno not in (select acno from accountstmtview) order by b.code,at.code,a.acno")
                End If
            End If
            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                ExecuteQuery(lSql.ToString, False, 180)
            Else
                ExecuteQuery(lSql.ToString, True, 180)
            End If
            lSql.Length = 0
            ' GL rows are kept only if they have a balance, or a zero balance with transactions on
            ' the date. Customer rows are all kept. UNION ALL places the GL rows ahead of the
            ' customer rows without removing duplicates.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                lSql.Append("select * from " & lTblnametodayview1 & " where netbal<>0 or (netbal=0 and todayind>0) UNION ALL " & "select * from " & lTblnametodayview)
            Else
                lSql.Append("select * from " & lTblnametodayview1 & " where netbal<>0 or (netbal=0 and todayind>0) UNION ALL " & "select * from " & lTblnametodayview)
            End If
            lrsdata = New DataTable
            lrsdata = OpenDataTable(lSql.ToString, "", True)
            ' When called with pFromDataCtr, the result is treated as empty unless at least one
            ' row has a non-null, non-zero netbal. Rows with only a TodayInd count do not keep the
            ' report alive in that case.
            If lrsdata.Rows.Count > 0 And pFromDataCtr Then
                Dim loDv As DataView
                loDv = lrsdata.DefaultView
                loDv.RowFilter = "netbal is not null and netbal<>0"
                If loDv.Count <= 0 Then
                    blndata = False
                    Return Nothing
                End If
            End If
            If lrsdata.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            ' Report 9004 is bound to the combined table. Group level 3 is hidden and group level
            ' 1 is shown. If GetReport returns False, m_Report is still returned and blndata is
            ' not set here.
            If lClsprint.GetReport(9004, EnumClass.RptFileTypeEnum.Dat1, True) = True Then
                lClsprint.m_Report.Database.Tables(0).SetDataSource(lrsdata)
                blndata = True
                With lClsprint.m_Report.ReportDefinition
                    .Areas("GroupHeaderArea3").Sections(0).SectionFormat.EnableSuppress = True
                    .Areas("GroupFooterArea3").Sections(0).SectionFormat.EnableSuppress = True
                    .Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                    .Areas("GroupFooterArea1").Sections(0).SectionFormat.EnableSuppress = False

                    DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("BankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblBankName & " " & pblBranchName & "  " & pblCityName
                    DirectCast(.Areas("PageFooterArea1").Sections(0).ReportObjects("SysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Now.Date
                    DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("UserID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & CStr(terminalid)
                    ' The ALL title shows the working date, while the per-currency title shows
                    ' pTrnDate. This comparison is case-sensitive and uses the currency parameter,
                    ' not pCurrencyCode.
                    If currency = "ALL" Then
                        DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Account Statement View For All Accounts As On " & pWorkingDate
                    Else
                        DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Account Statement View For " & currency & " Accounts As On " & pTrnDate
                    End If
                End With
            End If
            Return lClsprint.m_Report
        Catch ex As Exception
            ' Any failure is rethrown as the exception built by LANVOVEXError with gModuleName.
            ' The Finally block still runs, so the temporary tables are cleaned up even on error.
            Throw LANVOVEXError(ex, "GetAcStmtListViewByCurrencyCode", gModuleName, True)
        Finally
            If lSql IsNot Nothing Then
                lSql.Length = 0
                lSql = Nothing
            End If
            ' On SQL Server the connection is closed and the # tables are left to expire with
            ' their session. On other databases the three staging tables are dropped by name,
            ' because they were created as ordinary tables.
            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                cnClose()
            Else
                DropTableExist(lTblnametodayview, True)
                DropTableExist(lTblnametodayview1, True)
                DropTableExist(ltblbackdated, True)
            End If
        End Try
    End Function

End Class
