' Builds and runs end-of-day cash queries and one Crystal report for branches, with separate
' Oracle-style (DBType 2) and other-dialect SQL for each query. GetCashPositionOfBranches returns
' per-branch cash position rows and fills a per-currency summary through its ByRef table.
' CheckTellerGLAcClosingBalance lists teller GL accounts whose balance is not zero. GetDABReport
' uses GetClosingBalBrWise to feed the branch-wise closing cash subreport, alongside a daily
' deposit summary in the main report. Every method wraps failures with LANVOVEXError and rethrows.
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class dBranchDayEnd
    Inherits DataCommon

    ''' <summary>
    ''' Returns one row per branch and currency, built from branchmaster left-joined to
    ''' dailytransactions. A branch with no transactions still gives a row with a null CurrencyCode,
    ''' so its opcash lookup finds nothing while its nvl/isnull-wrapped sums come back as 0.
    ''' </summary>
    Public Function GetCashPositionOfBranches(ByVal pFBrCode As Integer, ByVal pTBrCode As Integer, ByVal pTrnDate As Object, Optional ByRef dtChild As DataTable = Nothing, Optional ByVal mFromBranch As Integer = 0, Optional ByVal mToBranch As Integer = 0) As DataTable
        Try
            Dim mBranchCond As String = ""

            ' A range is used only when both bounds are non-zero, so 101 and 105 give " bm.Code
            ' Between 101 and 105". Any zero bound falls back to all branches except code 9999.
            If (mFromBranch <> 0) And (mToBranch <> 0) Then
                mBranchCond = " bm.Code Between " & mFromBranch & " and " & mToBranch & ""
            Else
                mBranchCond = " bm.code<>9999 "

            End If

            Dim sql2 As String
            If DBType = 2 Then
                ' opcash is the branch's branchglpl opening balance with its sign flipped, taken
                ' for the GL account of accounttype code 1 in the row's currency. totreceipt sums
                ' authorised, non-zero rows with crdr 1 and totpayment those with crdr 4. Both
                ' sums skip vouchertype 1038 and keep only Type 1 to 25.
                sql2 = "select bm.code,bm.name,dt.CurrencyCode,(select nvl(bg.openingbalance,0)*-1 from branchglpl bg where bg.branchcode=bm.code and bg.acno = (select glaccountnumber from accounttype where code=1 and UPPER(CurrencyCode) = UPPER(dt.CurrencyCode))) opcash, bm.code,bm.name as brname,(select nvl(sum(d.CurrencyAmount),0) as totalreceipt from dailytransactions d where d.crdr=1 and nvl(d.status,0)=0 and d.Type > 0 And d.Type < 26 and d.vouchertype<>1038 and  d.branchcode=bm.code and d.authorised=1 and d.Currencyamount<>0 and UPPER(d.CurrencyCode) = UPPER(dt.CurrencyCode)) as totreceipt, (select nvl(sum(d.CurrencyAmount),0) as totalpayment from dailytransactions d where d.crdr=4 and nvl(d.status,0)=0 and d.Type > 0 And d.Type < 26 and d.vouchertype<>1038 and d.branchcode=bm.code and d.authorised=1 and d.Currencyamount<>0 and UPPER(d.CurrencyCode) = UPPER(dt.CurrencyCode)) as totpayment " & _
                  " from branchmaster bm left outer join dailytransactions dt on bm.code=dt.branchcode " & _
                  " where " & mBranchCond & " group by bm.code,bm.name, dt.CurrencyCode order by bm.code"
            Else
                ' Same columns as the DBType 2 branch, using isnull and alias= syntax and
                ' comparing currency codes directly instead of through UPPER.
                sql2 = "select bm.code,bm.name,dt.CurrencyCode, opcash=(select isnull(bg.openingbalance,0)*-1 from branchglpl bg where bg.branchcode=bm.code and bg.acno = (select glaccountnumber from accounttype where code=1 and CurrencyCode = dt.CurrencyCode)), bm.code,bm.name as brname,(select isnull(sum(d.CurrencyAmount),0) as totalreceipt from dailytransactions d where d.crdr=1 and IsNull(d.status,0)=0 and d.Type > 0 And d.Type < 26 and d.vouchertype<>1038 and  d.branchcode=bm.code and d.authorised=1 and d.Currencyamount<>0 and d.CurrencyCode = dt.CurrencyCode)as totreceipt, (select isnull(sum(d.CurrencyAmount),0) as totalpayment from dailytransactions d where d.crdr=4 and IsNull(d.status,0)=0 and d.Type > 0 And d.Type < 26 and d.vouchertype<>1038 and d.branchcode=bm.code and d.authorised=1 and d.Currencyamount<>0 and d.CurrencyCode = dt.CurrencyCode) as totpayment" & _
                   " from branchmaster bm left outer join dailytransactions dt on bm.code=dt.branchcode " & _
                   " where " & mBranchCond & " group by bm.code,bm.name, dt.CurrencyCode order by bm.code"
            End If



            ' The condition is rebuilt against Dt.BranchCode because the child query reads only
            ' dailytransactions and has no bm alias.
            If (mFromBranch <> 0) And (mToBranch <> 0) Then
                mBranchCond = " Dt.BranchCode Between " & mFromBranch & " and " & mToBranch & ""
            Else
                mBranchCond = " Dt.BranchCode <> 9999 "

            End If


            Dim childSql As String
            If DBType = 2 Then
                ' Groups by currency only. The branch condition limits only the outer rows, which
                ' decide which currencies appear. The opcash and total subqueries sum across all
                ' branches with no branch filter.
                childSql = "select dt.CurrencyCode,  (select nvl(Sum(bg.openingbalance),0)*-1 from branchglpl bg where bg.acno = (select glaccountnumber from accounttype where code=1 and UPPER(CurrencyCode) = UPPER(dt.CurrencyCode))) opcash, (select nvl(sum(d.CurrencyAmount),0) as totalreceipt from dailytransactions d where d.crdr=1 and nvl(d.status,0)=0 and d.Type > 0 And d.Type < 26 and d.vouchertype<>1038 and d.authorised=1 and d.Currencyamount<>0 and UPPER(d.CurrencyCode) = UPPER(dt.CurrencyCode)) as totreceipt, (select nvl(sum(d.CurrencyAmount),0) as totalpayment from dailytransactions d where d.crdr=4 and nvl(d.status,0)=0 and d.Type > 0 And d.Type < 26 and d.vouchertype<>1038 and d.authorised=1 and d.Currencyamount<>0 and UPPER(d.CurrencyCode) = UPPER(dt.CurrencyCode)) as totpayment from dailytransactions dt Where " & mBranchCond & " group by dt.CurrencyCode order by dt.CurrencyCode"
            Else
                childSql = " select dt.CurrencyCode,  opcash=(select isnull(Sum(bg.openingbalance),0)*-1 from branchglpl bg where bg.acno = (select glaccountnumber from accounttype where code=1 and CurrencyCode = dt.CurrencyCode)), (select isnull(sum(d.CurrencyAmount),0) as totalreceipt from dailytransactions d where d.crdr=1 and IsNull(d.status,0)=0 and d.Type > 0 And d.Type < 26 and d.vouchertype<>1038 and d.authorised=1 and d.Currencyamount<>0 and d.CurrencyCode = dt.CurrencyCode) as totreceipt, (select isnull(sum(d.CurrencyAmount),0) as totalpayment from dailytransactions d where d.crdr=4 and IsNull(d.status,0)=0 and d.Type > 0 And d.Type < 26 and d.vouchertype<>1038 and d.authorised=1 and d.Currencyamount<>0 and d.CurrencyCode = dt.CurrencyCode) as totpayment from dailytransactions dt Where " & mBranchCond & " group by  dt.CurrencyCode order by dt.CurrencyCode"
            End If


            ' The child table is filled before the main query runs, so if the main query throws,
            ' the caller's dtChild has already been replaced.
            dtChild = OpenDataTable(childSql, TableName, True)


            GetCashPositionOfBranches = OpenDataTable(sql2, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashPositionOfBranches", gModuleName, True)
        End Try
    End Function

#Region "Check GLAcs CLosing Balance At Teller Level"
    ''' <summary>
    ''' Joins each cashier in the branch to its teller GL account through CashierAccounts. An empty
    ''' result means no teller account in the branch carries a non-zero clear balance.
    ''' </summary>
    Public Function CheckTellerGLAcClosingBalance(ByVal pBranchCode As Integer) As DataTable
        Dim strSql As String
        Try
            ' GetIsNullForSQL() supplies the dialect's null-replacement function that is applied
            ' to clearbalance, so a null balance counts as zero and is excluded.
            strSql = "select a.acno,a.name,a.currencycode,g.clearbalance,u.alphacode,u.name as username from users u,accounts a,glpl g,CashierAccounts ca Where ca.CashierId=u.Code and ca.tellerglacno = a.Acno And a.Acno = g.Acno and " & GetIsNullForSQL() & "(g.clearbalance,0)<>0 and u.branchcode=" & pBranchCode
            strSql = strSql & " union all "
            ' The second half reads balances from accountmaster instead of glpl and drops any
            ' teller account listed in atmdetails. UNION ALL keeps duplicates if an account
            ' matches both halves.
            strSql = strSql & "select a.acno,a.name,a.currencycode,g.clearbalance,u.alphacode,u.name as username from users u,accounts a,accountmaster g,CashierAccounts ca Where ca.CashierId=u.Code and ca.tellerglacno = a.Acno And a.Acno = g.Acno and " & GetIsNullForSQL() & "(g.clearbalance,0)<>0 and u.branchcode=" & pBranchCode & " and ca.tellerglacno not in(select glacno from atmdetails)"
            CheckTellerGLAcClosingBalance = OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckTellerGLAcClosingBalance", gModuleName, True)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' blndata tells the caller whether a report came back. It is False both when the date range
    ''' has no balances and when GetReport fails, and in both cases the method returns Nothing.
    ''' </summary>
    Public Function GetDABReport(ByRef blndata As Boolean, ByVal frmdate As Date, ByVal todate As Date, ByVal userid As String, ByVal terminalid As Integer, ByVal workingdate As Date, ByVal pblBankName As String, ByVal BranchName As String, ByVal BranchCity As String, ByVal prsBrCL As System.Data.DataTable) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Try


            Dim clsReport As New clsCallReport

            Dim dt As DataTable
            ' Passing 9999 with both range bounds at zero leaves GetClosingBalBrWise with no
            ' branch filter, so every branch's AFA cash balances are loaded.
            dt = GetClosingBalBrWise(frmdate, todate, "AFA", 9999, 0, 0)
            ' prsBrCL is ByVal, so this assignment replaces the table supplied by the caller only
            ' inside this method.
            prsBrCL = dt

            Dim sql As String

            If DBType = 2 Then
                ' Each distinct trndate in the range gets three totals. USDDep and AFADep sum
                ' closing balances of GL accounts for basetypes 2, 3 and 6 in that currency.
                ' DABBal is the closing balance of the single fixed account.
                sql = "select distinct trndate ,(select sum(closingbalance) from balances b where b.trndate=b1.trndate"
                sql = sql + " and acno in (select glaccountnumber from accounttype where basetype in (2,3,6) and UPPER(currencycode)='USD')) USDDep,"
                sql = sql + " (select sum(closingbalance) from balances b where b.trndate=b1.trndate"
                sql = sql + " and acno in (select glaccountnumber from accounttype where basetype in (2,3,6) and UPPER(currencycode)='AFA')) AFADep,"
                sql = sql + "  (select sum(closingbalance) from balances b where b.trndate=b1.trndate"
                sql = sql + "  and acno = 9999001061001) DABBal "
                ' Dates are formatted with SQLDATEFORMAT and usCulture so the literal does not
                ' depend on the machine's regional settings.
                sql = sql + "  from balances b1 where trndate between '" & frmdate.ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & todate.ToString(SQLDATEFORMAT(False), usCulture) & "'"
                sql = sql + "  order by trndate"
            Else
                sql = "select distinct trndate ,USDDep=(select sum(closingbalance) from balances b where b.trndate=b1.trndate"
                sql = sql + " and acno in (select glaccountnumber from accounttype where basetype in (2,3,6) and currencycode='USD')),"
                sql = sql + " AFADep=(select sum(closingbalance) from balances b where b.trndate=b1.trndate"
                sql = sql + " and acno in (select glaccountnumber from accounttype where basetype in (2,3,6) and currencycode='AFA')),"
                sql = sql + "  DABBal=(select sum(closingbalance) from balances b where b.trndate=b1.trndate"
                sql = sql + "  and acno = 9999001061001)"
                sql = sql + "  from balances b1 where trndate between '" & frmdate.ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & todate.ToString(SQLDATEFORMAT(False), usCulture) & "'"
                sql = sql + "  order by trndate"
            End If
            dt = OpenDataTable(sql, "", True)


            ' Stops before loading any report when the range has no balance rows.
            If dt.Rows.Count <= 0 Then
                blndata = False
                Return Nothing

            End If
            If clsReport.GetReport(10049, RptFileTypeEnum.Crystal, True) Then

                ' The main report gets the per-date totals and the named subreport gets the
                ' branch-wise closing balances. The subreport names and header object names must
                ' match the report definition, or an exception is wrapped and rethrown.
                clsReport.m_Report.Database.Tables(0).SetDataSource(dt)
                With clsReport.m_Report
                    .Subreports("ClosingBalBrWiseA4.rpt").Database.Tables(0).SetDataSource(prsBrCL)
                    .OpenSubreport("ClosingBalBrWiseA4.rpt")
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblBankName & " " & BranchName & " " & BranchCity
                    ' frmdate and todate are concatenated with default Date-to-string conversion,
                    ' so the title uses the current culture's format.
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Branch Wise Closing Cash For The Date Between " & frmdate & " And " & todate
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & "/" & terminalid
                End With


            Else
                blndata = False
                Return Nothing
            End If
            blndata = True
            Return clsReport.m_Report

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetDABReport", gModuleName, True)

        End Try

    End Function

    ''' <summary>
    ''' Returns one row per branch, account and date for accounttype code 1 GL accounts, together
    ''' with the branch's cash limits in the account's currency. Branches with no Branchcashlimit
    ''' row for that currency are left out by the inner join.
    ''' </summary>
    Public Function GetClosingBalBrWise(ByVal pFromDate As Object, ByVal pToDate As Object, _
                                                ByVal pCurrencyCode As String, ByVal pBrCode As Integer, Optional ByVal mFromBranch As Integer = 0, Optional ByVal mToBranch As Integer = 0) As DataTable
        Try
            Dim sql As String
            Dim BrCond As String
            Dim strtransacMode As String
            ' Any code other than 9999 picks one branch. 9999 with both bounds non-zero picks a
            ' range. 9999 with a zero bound leaves BrCond unset, so no branch filter is appended.
            If pBrCode <> 9999 Then
                BrCond = " and b.BranchCode = " & pBrCode & ""
            ElseIf (mFromBranch <> 0) And (mToBranch <> 0) Then
                BrCond = " and b.BranchCode BetWeen " & mFromBranch & " and " & mToBranch & ""
            End If
            ' The code is upper-cased and quotes are doubled before embedding, so "afa" becomes "
            ' and UPPER(currencycode)='AFA' ". An empty code appends nothing and includes all
            ' currencies.
            If pCurrencyCode <> "" Then strtransacMode = " and UPPER(currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "' "
            ' CDate converts the Object dates before formatting, so a value that is not a date
            ' throws here and is wrapped below.
            sql = " select b.branchCode, bm.name,a.acno,trndate,b.closingbalance as Balances,a.currencycode , bl.MinCashLimit, Bl.MaxCashLimit  " & _
                 "   from balances b,accounts a ,BranchMaster bm  ,Branchcashlimit BL  where b.acno=a.acno and b.trndate between '" & CDate(pFromDate).ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & CDate(pToDate).ToString(SQLDATEFORMAT(False), usCulture) & "' " & _
                 " and b.acno in (select glaccountnumber from accounttype where Code = 1 " & strtransacMode & " ) " & _
                 " and bm.Code = b.BranchCOde and Bl.BranchCode = Bm.code and bl.CurrencyCode = a.CurrencyCode " & BrCond & " " & _
                 " order by b.BranchCOde "

            GetClosingBalBrWise = OpenDataTable(sql, "", True)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClosingBalBrWise", gModuleName, True)
        End Try
    End Function

End Class
