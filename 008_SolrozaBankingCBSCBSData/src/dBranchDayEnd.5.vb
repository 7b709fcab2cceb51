' Builds a branch's day-end figures from the day's transactions and stores them for the branch's
' working date. GetCashOnHand and GetCrDrTotals read dailytransactions through OpenDataTable,
' using separate SQL text for Oracle and SQL Server as chosen by DBType. GetCashierTotalForBr
' passes its request through to dCashier. Add2HoTable writes opening cash and the six credit and
' debit totals into DayBookTotals; its HO pass only updates a row that the normal pass already
' saved for the same branch and date. Every method rethrows failures wrapped by LANVOVEXError with
' its own name and gModuleName.
Imports System.Transactions
Imports Solroza.Banking.CBS.Common
Partial Public Class dBranchDayEnd
    Inherits DataCommon
#Region "Module Level Variables"
    ' 1. Class Variables
#End Region

    ''' <summary>
    ''' Returns one row for each currency that has a branchcashlimit row for this branch, because
    ''' the limits are inner-joined. Each row holds opening cash, the day's cash credits and debits,
    ''' the resulting balance, and the maximum and minimum cash limits, ordered by currency.
    ''' </summary>
    Public Function GetCashOnHand(ByVal pBranchCode As Integer) As DataTable
        ' The branch code is concatenated into the text in four places: the opening-balance
        ' lookup, the credit subquery, the debit subquery and the join to branchcashlimit.
        Dim sSQL As String
        ' Assigned only inside the Try; if anything fails, the Catch throws, so the Return below
        ' is never reached with DT unset.
        Dim DT As DataTable
        Try
            ' Each database type gets its own SQL text because the null function (nvl or isnull)
            ' and the column alias syntax differ.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Cash on hand per currency is OpCash plus cash credits (CrDr 1) minus cash debits
                ' (CrDr 4), where OpCash is the branch opening balance of the account type 1 GL
                ' account for that currency times -1. For example, an opening balance of -5000
                ' gives OpCash 5000, and with 1200 credited and 700 debited CashBalance is 5500.
                sSQL = "select ab.Curr, ab.OpCash, ab.crcash, ab.drcash, " _
                    & "ab.OpCash+ab.crcash-ab.drcash as CashBalance,bl.MaxCashLimit,bl.MinCashLimit " _
                    & "from (select c.code as curr, " _
                    & "nvl((select nvl(a1.openingbalance,0) from branchglpl a1 " _
                    & vbTab & "where a1.branchcode=" & pBranchCode & " and a1.acno=(select glaccountnumber from accounttype a2 " _
                    & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "where a2.code=1 and UPPER(a2.currencycode)=UPPER(c.code))),0) * -1 opcash, " _
                    & "(select nvl(sum(d.amount),0) as amount from dailytransactions d,accounts a " _
                    & vbTab & "Where d.vouchertype<>1038" _
                    & " and d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 1 " _
                    & vbTab & "And d.Authorised = 1 And d.Status = 0 and d.branchcode=" & pBranchCode _
                    & " and d.type>0 and d.type<26 " _
                    & vbTab & "and nvl(d.fritransindicator,0)<1 and UPPER(a.currencycode)=UPPER(c.code)) crcash, " _
                    & "(select nvl(sum(d.amount),0) as amount from dailytransactions d,accounts a " _
                    & vbTab & "Where d.vouchertype<>1038" _
                    & " and d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 4 " _
                    & vbTab & "And d.Authorised = 1 And d.Status = 0 and d.branchcode=" & pBranchCode _
                    & " and d.type>0 and d.type<26 " _
                    & vbTab & "and nvl(d.fritransindicator,0)<1 and UPPER(a.currencycode)=UPPER(c.code)) drcash " _
                    & "from currency c) ab, branchcashlimit bl where ab.curr=bl.currencycode and bl.branchcode=" & pBranchCode & "Order by ab.Curr"
            Else
                ' These are the same figures as the Oracle form, but currency codes are compared
                ' as stored, without UPPER. Case matching is left to the server collation.
                sSQL = "select ab.Curr, ab.OpCash, ab.crcash, ab.drcash, " _
                    & "ab.OpCash+ab.crcash-ab.drcash as CashBalance,bl.MaxCashLimit,bl.MinCashLimit " _
                    & "from (select c.code as curr, " _
                    & "opcash=isnull((select isnull(a1.openingbalance,0) from branchglpl a1 " _
                    & vbTab & "where a1.branchcode=" & pBranchCode & " and a1.acno=(select glaccountnumber from accounttype a2 " _
                    & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "where a2.code=1 and a2.currencycode=c.code)),0) * -1, " _
                    & "crcash=(select isnull(sum(d.amount),0) as amount from dailytransactions d,accounts a " _
                    & vbTab & "Where d.vouchertype<>1038" _
                    & " and d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 1 " _
                    & vbTab & "And d.Authorised = 1 And d.Status = 0 and d.branchcode=" & pBranchCode _
                    & " and d.type>0 and d.type<26 " _
                    & vbTab & "and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code ), " _
                    & "drcash=(select isnull(sum(d.amount),0) as amount from dailytransactions d,accounts a " _
                    & vbTab & "Where d.vouchertype<>1038" _
                    & " and d.AcNo = a.AcNo And d.AcType = a.AcType And d.CrDr = 4 " _
                    & vbTab & "And d.Authorised = 1 And d.Status = 0 and d.branchcode=" & pBranchCode _
                    & " and d.type>0 and d.type<26 " _
                    & vbTab & "and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code ) " _
                    & "from currency c) ab, branchcashlimit bl where ab.curr=bl.currencycode and bl.branchcode=" & pBranchCode & "Order by ab.Curr"
            End If
            ' A branch with no branchcashlimit rows gives an empty table, not an error. A currency
            ' that has limits but no qualifying transactions still gets a row, because sum over no
            ' rows is null and the null function turns it into 0. For example, an opening balance
            ' of -300 and no transactions gives crcash 0, drcash 0 and CashBalance 300.
            DT = OpenDataTable(sSQL, "", True)
        Catch ex As Exception
            ' The wrap names GetCashOnHand as the source whether the failure came from building
            ' the text or from running the query.
            Throw LANVOVEXError(ex, "GetCashOnHand", gModuleName, True)
        End Try
        Return DT
    End Function
    ''' <summary>
    ''' Returns one row per account type and currency with the count and sum of authorised
    ''' transactions for cash, clearing and transfer on one side. intCrDr 1 selects credit codes 1
    ''' to 3, and 2 selects debit codes 4 to 6. Any other value leaves all three codes at 0.
    ''' </summary>
    Public Function GetCrDrTotals(ByVal intCrDr As Int16, Optional ByVal lgBranchId As Object = Nothing) As DataTable
        Dim sSQL As String
        Dim DT As DataTable
        ' All three start at the Int16 default of 0, and they keep it when intCrDr is neither 1
        ' nor 2, so the outer filter then reads crdr between 0 and 0.
        Dim intCash, intClrg, intTrf As Int16
        ' The three codes must stay consecutive, because the outer query picks rows with crdr
        ' between intCash and intTrf.
        If intCrDr = 1 Then
            ' For example, intCrDr 1 makes the outer filter crdr between 1 and 3, and the cash,
            ' clearing and transfer subqueries look for crdr 1, 2 and 3 in turn.
            intCash = 1
            intClrg = 2
            intTrf = 3
        End If
        If intCrDr = 2 Then
            ' With intCrDr 2 the outer filter becomes crdr between 4 and 6. The two If blocks test
            ' different values, so at most one of them runs.
            intCash = 4
            intClrg = 5
            intTrf = 6
        End If
        Try
            ' Starts empty; only the SQL Server and Oracle branches below assign it, and the
            ' choice depends on both lgBranchId and DBType.
            sSQL = ""
            ' Without a branch, the subqueries are not tied to any branch code, so each count and
            ' sum covers all branches in dailytransactions.
            If IsNothing(lgBranchId) Then
                ' The outer query groups transactions whose crdr is in the chosen range by account
                ' type, account name, GL account and account currency. A type and currency
                ' therefore appear only if at least one such transaction exists, and the
                ' subqueries then fill in the six figures. The subqueries drop zero amounts while
                ' the outer query does not. For example, three cash credits of 100, 200 and 0 give
                ' crdrcashv 2 and crdrcash 300. Only the two cash subqueries exclude vouchertype
                ' 1038.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                    ' Each subquery is correlated on the outer row's account type and account
                    ' currency. So a row's figures cover every account of that type and currency,
                    ' not just the accounts that produced the outer row.
                    sSQL = "select a.accountname, " _
                        & "(select isnull(count(d.amount),0) from dailytransactions d,accounts am " _
                        & "where d.vouchertype<>" & 1038 _
                        & " and am.currencycode=ab.currencycode " _
                        & "and d.acno=am.acno and d.crdr = " & intCash _
                        & " and dt.actype = d.actype and d.status = 0 " _
                        & "and d.type > 0 and d.type < 26 " _
                        & "and d.Amount<>0 and  d.authorised=1 ) " _
                        & " as crdrcashv, " _
                        & "(select isnull(sum(d.Amount),0) from dailytransactions d,accounts am " _
                        & "where d.vouchertype<>" & 1038 _
                        & " and am.currencycode=ab.currencycode " _
                        & "and d.acno=am.acno and d.crdr=" & intCash _
                        & " and dt.actype=d.actype and IsNull(d.status,0)=0 " _
                        & "and d.Type > 0 And d.Type < 26 " _
                        & "and d.amount<>0 and d.authorised=1 ) as crdrcash, " _
                        & "(select isnull(count(d.amount),0) from dailytransactions d,accounts am " _
                        & "where am.currencycode=ab.currencycode " _
                        & "and d.acno=am.acno and d.crdr = " & intClrg _
                        & " and dt.actype = d.actype and d.status = 0 " _
                        & "and d.type > 0 and d.type < 26 " _
                        & "and d.Amount<>0 and  d.authorised=1 ) " _
                        & "as crdrclrgv, " _
                        & "(select isnull(sum(d.Amount),0) from dailytransactions d,accounts am " _
                        & "where am.currencycode=ab.currencycode " _
                        & "and d.acno=am.acno and d.crdr=" & intClrg _
                        & " and dt.actype=d.actype and IsNull(d.status,0)=0 " _
                        & "and d.Type > 0 And d.Type < 26 and d.amount<>0 " _
                        & "and d.authorised=1 ) as crdrclrg, " _
                        & "(select isnull(count(d.amount),0) from dailytransactions d,accounts am " _
                        & "where am.currencycode=ab.currencycode " _
                        & "and d.acno=am.acno and d.crdr = " & intTrf _
                        & " and dt.actype = d.actype and d.status = 0 " _
                        & "and d.type > 0 and d.type < 26 and d.amount<>0 and " _
                        & " d.authorised=1 ) as crdrtrfrv, " _
                        & "(select isnull(sum(d.Amount),0) from dailytransactions d,accounts am " _
                        & "where am.currencycode=ab.currencycode " _
                        & "and d.acno=am.acno and d.crdr=" & intTrf _
                        & " and dt.actype=d.actype and IsNull(d.status,0)=0 " _
                        & "and d.type > 0 And d.type < 26 and d.amount<>0 " _
                        & "and d.authorised=1 ) as crdrtrfr," _
                        & " 0 as crdrtotalv,0.25 as crdrtotalamt" _
                        & " from dailytransactions dt,accounttype a," _
                        & "accounts ab where dt.acno=ab.acno and ab.actype=a.code " _
                        & "and ab.currencycode=a.currencycode and dt.status = 0 " _
                        & "and dt.type > 0 and dt.type < 26 And crdr between " _
                        & intCash & " and " & intTrf & " and " _
                        & " dt.actype = a.code And dt.authorised = 1" _
                        & " group by dt.actype,a.accountname," _
                        & " a.glaccountnumber,ab.currencycode" _
                        & " order by dt.actype,ab.currencycode"
                ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                    ' This has the same shape as the SQL Server text, with nvl in place of isnull.
                    ' Every currency comparison wraps both sides in UPPER, so codes that differ
                    ' only in letter case still match.
                    sSQL = "select a.accountname," _
                        & "(select nvl(count(d.amount),0) from dailytransactions d,accounts am " _
                        & "where d.vouchertype<>" & 1038 _
                        & " and UPPER(am.currencycode)=UPPER(ab.currencycode) " _
                        & "and d.acno=am.acno and d.crdr = " & intCash _
                        & " and dt.actype = d.actype and d.status = 0 " _
                        & "and d.type > 0 and d.type < 26 " _
                        & "and d.Amount<>0 and  d.authorised=1 ) " _
                        & "as crdrcashv," _
                        & "(select nvl(sum(d.Amount),0) from dailytransactions d,accounts am " _
                        & "where d.vouchertype<>" & 1038 _
                        & " and UPPER(am.currencycode)=UPPER(ab.currencycode) " _
                        & "and d.acno=am.acno and d.crdr=" & intCash _
                        & " and dt.actype=d.actype and NVL(d.status,0)=0 " _
                        & "and d.Type > 0 And d.Type < 26 and d.amount<>0 " _
                        & "and d.authorised=1 ) as crdrcash," _
                        & "(select nvl(count(d.amount),0) from " _
                        & "dailytransactions d,accounts am " _
                        & "where UPPER(am.currencycode)=UPPER(ab.currencycode) " _
                        & "and d.acno=am.acno and d.crdr = " & intClrg _
                        & " and dt.actype = d.actype and d.status = 0 " _
                        & "and d.type > 0 and d.type < 26 " _
                        & "and d.Amount<>0 and d.authorised=1 ) " _
                        & "as crdrclrgv," _
                        & "(select nvl(sum(d.Amount),0) from dailytransactions d,accounts am " _
                        & "where UPPER(am.currencycode)=UPPER(ab.currencycode) " _
                        & "and d.acno=am.acno and d.crdr=" & intClrg _
                        & " and dt.actype=d.actype and nvl(d.status,0)=0 " _
                        & "and d.Type > 0 And d.Type < 26 and d.amount<>0 " _
                        & "and d.authorised=1 ) as crdrclrg," _
                        & "(select nvl(count(d.amount),0) from dailytransactions d,accounts am " _
                        & "where UPPER(am.currencycode)=UPPER(ab.currencycode) " _
                        & "and d.acno=am.acno and d.crdr = " & intTrf _
                        & " and dt.actype = d.actype and d.status = 0 " _
                        & "and d.type > 0 and d.type < 26 and d.amount<>0 and " _
                        & "d.authorised=1 ) as crdrtrfrv," _
                        & "(select nvl(sum(d.Amount),0) from dailytransactions d,accounts am " _
                        & "where UPPER(am.currencycode)=UPPER(ab.currencycode) " _
                        & "and d.acno=am.acno and d.crdr=" & intTrf _
                        & " and dt.actype=d.actype and nvl(d.status,0)=0 " _
                        & "and d.type > 0 And d.type < 26 and d.amount<>0 " _
                        & "and d.authorised=1 ) as crdrtrfr," _
                        & "0 as crdrtotalv,0.25 as crdrtotalamt " _
                        & "from dailytransactions dt,accounttype a," _
                        & "accounts ab where dt.acno=ab.acno and ab.actype=a.code " _
                        & "and UPPER(ab.currencycode)=UPPER(a.currencycode) " _
                        & "and dt.status = 0 and dt.type > 0 and dt.type < 26 And crdr between " _
                        & intCash & " and " & intTrf & " and " _
                        & "dt.actype = a.code And dt.authorised = 1" _
                        & " group by dt.actype,a.accountname," _
                        & "a.glaccountnumber,ab.currencycode order by dt.actype,ab.currencycode"
                End If
            Else
                ' With a branch, each subquery also matches d.branchcode to the outer row's
                ' branch. dt.branchcode is in the group by so that the subqueries can refer to it.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                    ' Branch form for SQL Server. Besides the branch filter on dt, the outer query
                    ' here also requires fritransindicator to be 0 or null, a condition the
                    ' no-branch form lacks. For example, with lgBranchId 7 only branch 7
                    ' transactions form outer rows, and every group has dt.branchcode 7, so the
                    ' subqueries count only branch 7. CLng raises an exception for a value it
                    ' cannot convert, and the Catch wraps it.
                    sSQL = "select a.accountname, " _
                        & "(select isnull(count(d.amount),0) from dailytransactions d,accounts am " _
                        & "where d.vouchertype<>" & 1038 _
                        & " and am.currencycode=ab.currencycode " _
                        & "and d.acno=am.acno and d.crdr = " & intCash _
                        & " and dt.actype = d.actype and d.status = 0 " _
                        & "and d.type > 0 and d.type < 26 " _
                        & "and d.Amount<>0 and  d.authorised=1 " _
                        & "and d.branchcode=dt.branchcode) " _
                        & "as crdrcashv, " _
                        & "(select isnull(sum(d.Amount),0) from dailytransactions d,accounts am " _
                        & "where d.vouchertype<>" & 1038 _
                        & " and am.currencycode=ab.currencycode " _
                        & "and d.acno=am.acno and d.crdr=" & intCash _
                        & " and dt.actype=d.actype and IsNull(d.status,0)=0 " _
                        & "and d.Type > 0 And d.Type < 26 and d.amount<>0 " _
                        & "and d.authorised=1 " _
                        & "and d.branchcode=dt.branchcode) " _
                        & "as crdrcash, " _
                        & "(select isnull(count(d.amount),0) from dailytransactions d,accounts am " _
                        & "where am.currencycode=ab.currencycode " _
                        & "and d.acno=am.acno and d.crdr = " & intClrg _
                        & " and dt.actype = d.actype and IsNull(d.status,0) = 0 " _
                        & "and d.type > 0 and d.type < 26 " _
                        & "and d.Amount<>0 and  d.authorised=1 " _
                        & "and d.branchcode=dt.branchcode) " _
                        & " as crdrclrgv, " _
                        & "(select isnull(sum(d.Amount),0) from dailytransactions d,accounts am " _
                        & "where am.currencycode=ab.currencycode " _
                        & "and d.acno=am.acno and d.crdr=" & intClrg _
                        & " and dt.actype=d.actype and IsNull(d.status,0)=0 " _
                        & "and d.Type > 0 And d.Type < 26 " _
                        & "and d.amount<>0 and d.authorised=1 " _
                        & "and d.branchcode=dt.branchcode) " _
                        & "as crdrclrg, " _
                        & "(select isnull(count(d.amount),0) from dailytransactions d,accounts am " _
                        & "where am.currencycode=ab.currencycode " _
                        & "and d.acno=am.acno and d.crdr = " & intTrf _
                        & " and dt.actype = d.actype " _
                        & "and d.status = 0 " _
                        & "and d.type > 0 and d.type < 26 " _
                        & "and d.amount<>0 and " _
                        & " d.authorised=1 " _
                        & "and d.branchcode=dt.branchcode) " _
                        & "as crdrtrfrv, " _
                        & "(select isnull(sum(d.Amount),0) from dailytransactions d,accounts am " _
                        & "where am.currencycode=ab.currencycode " _
                        & "and d.acno=am.acno and d.crdr=" & intTrf _
                        & " and dt.actype=d.actype" _
                        & " and IsNull(d.status,0)=0 " _
                        & "and d.type > 0 " _
                        & "And d.type < 26 and d.amount<>0 " _
                        & "and d.authorised=1 " _
                        & "and d.branchcode=dt.branchcode) " _
                        & "as crdrtrfr," _
                        & " 0 as crdrtotalv" _
                        & ",0.25 as crdrtotalamt" _
                        & " from dailytransactions dt,accounttype a," _
                        & "accounts ab where dt.acno=ab.acno and ab.actype=a.code " _
                        & "and ab.currencycode=a.currencycode and dt.status = 0 " _
                        & "and (fritransindicator = 0 or fritransindicator is null) " _
                        & " and dt.type > 0" _
                        & " and dt.type < 26 And crdr between " _
                        & intCash & " and " & intTrf & " and " _
                        & " dt.actype = a.code And dt.authorised = 1" _
                        & " and dt.branchcode=" & CLng(lgBranchId) _
                        & " group by dt.branchcode,dt.actype,a.accountname," _
                        & " a.glaccountnumber,ab.currencycode" _
                        & " order by dt.actype,ab.currencycode"
                ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                    ' Oracle counterpart of the branch form. It uses nvl instead of isnull and
                    ' UPPER on both sides of each currency comparison, and it applies the same
                    ' fritransindicator and branch filters to the outer rows.
                    sSQL = "select a.accountname,(select nvl(count(d.amount),0) from dailytransactions d,accounts am " _
                        & "where d.vouchertype<>" & 1038 _
                        & " and UPPER(am.currencycode)=UPPER(ab.currencycode) and d.acno=am.acno and d.crdr = " _
                        & intCash & " and dt.actype = d.actype and d.status = 0 " _
                        & "and d.type > 0 and d.type < 26 " _
                        & "and d.Amount<>0 and d.authorised=1 " _
                        & "and d.branchcode=dt.branchcode) " _
                        & "as crdrcashv," _
                        & "(select nvl(sum(d.Amount),0) from dailytransactions d,accounts am " _
                        & "where d.vouchertype<>" & 1038 _
                        & " and UPPER(am.currencycode)=UPPER(ab.currencycode) " _
                        & "and d.acno=am.acno and d.crdr=" & intCash _
                        & " and dt.actype=d.actype and nvl(d.status,0)=0 " _
                        & "and d.Type > 0 And d.Type < 26 and d.amount<>0 " _
                        & "and d.authorised=1 " _
                        & "and d.branchcode=dt.branchcode) " _
                        & "as crdrcash," _
                        & "(select nvl(count(d.amount),0) from dailytransactions d,accounts am " _
                        & "where UPPER(am.currencycode)=UPPER(ab.currencycode) " _
                        & "and d.acno=am.acno and d.crdr = " & intClrg _
                        & " and dt.actype = d.actype and nvl(d.status,0) = 0 " _
                        & "and d.type > 0 and d.type < 26 " _
                        & "and d.Amount<>0 and d.authorised=1 " _
                        & "and d.branchcode=dt.branchcode) " _
                        & "as crdrclrgv," _
                        & "(select nvl(sum(d.Amount),0) from dailytransactions d,accounts am " _
                        & "where UPPER(am.currencycode)=UPPER(ab.currencycode) " _
                        & "and d.acno=am.acno and d.crdr=" & intClrg _
                        & " and dt.actype=d.actype and nvl(d.status,0)=0 " _
                        & "and d.Type > 0 And d.Type < 26 and d.amount<>0 " _
                        & "and d.authorised=1 " _
                        & "and d.branchcode=dt.branchcode) as crdrclrg," _
                        & "(select nvl(count(d.amount),0) from dailytransactions d,accounts am " _
                        & "where UPPER(am.currencycode)=UPPER(ab.currencycode) " _
                        & "and d.acno=am.acno and d.crdr = " & intTrf _
                        & " and dt.actype = d.actype and d.status = 0 " _
                        & "and d.type > 0 and d.type < 26 and d.amount<>0 and " _
                        & "d.authorised=1 " _
                        & "and d.branchcode=dt.branchcode) " _
                        & "as crdrtrfrv," _
                        & "(select nvl(sum(d.Amount),0) from dailytransactions d,accounts am " _
                        & "where UPPER(am.currencycode)=UPPER(ab.currencycode) " _
                        & "and d.acno=am.acno and d.crdr=" & intTrf _
                        & " and dt.actype=d.actype and nvl(d.status,0)=0 " _
                        & "and d.type > 0 And d.type < 26 and d.amount<>0 " _
                        & "and d.authorised=1 " _
                        & "and d.branchcode=dt.branchcode) " _
                        & "as crdrtrfr," _
                        & "0 as crdrtotalv,0.25 as crdrtotalamt" _
                        & " from dailytransactions dt,accounttype a," _
                        & "accounts ab where dt.acno=ab.acno and ab.actype=a.code " _
                        & "and UPPER(ab.currencycode)=UPPER(a.currencycode) " _
                        & "and dt.status = 0" _
                        & " and (fritransindicator = 0 or fritransindicator is null) " _
                        & "and dt.type > 0" _
                        & " and dt.type < 26 And crdr between " _
                        & intCash & " and " & intTrf & " and " _
                        & "dt.actype = a.code And dt.authorised = 1" _
                        & " and dt.branchcode=" & CLng(lgBranchId) _
                        & " group by dt.branchcode,dt.actype,a.accountname," _
                        & "a.glaccountnumber,ab.currencycode" _
                        & " order by dt.actype,ab.currencycode"
                End If
            End If
            ' crdrtotalv and crdrtotalamt come from constant literals in the select list. The
            ' query does not derive them from the six figures, so each row holds the same values
            ' in those two columns.
            DT = OpenDataTable(sSQL, TableName, True)
            Return DT
        Catch ex As Exception
            ' Failures are rethrown through LANVOVEXError with the method and module name, so
            ' callers see the wrapped exception rather than the original.
            Throw LANVOVEXError(ex, "GetCrDrTotals", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to dCashier for the branch and currency cashier total, and rethrows any failure
    ''' wrapped with this method's name.
    ''' </summary>
    Public Function GetCashierTotalForBr(ByVal lgBranchId As Int32, ByVal pCurrencyCode As String) As Decimal
        Try
            ' A new dCashier is created on every call, and this class keeps no reference to it
            ' after the call returns.
            Dim dCashier As New dCashier()
            ' The branch id and currency code are passed through unchanged, and the Decimal comes
            ' back exactly as dCashier returns it.
            Return dCashier.GetCashierTotalForBr(lgBranchId, pCurrencyCode)
        Catch ex As Exception
            ' The wrap names GetCashierTotalForBr even when the failure starts inside dCashier.
            Throw LANVOVEXError(ex, "GetCashierTotalForBr", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Saves the day's totals for a branch into DayBookTotals. myArr is two-dimensional: rows 0 to
    ''' 5 of column 1 hold credit cash, credit clearing, credit transfer, debit cash, debit clearing
    ''' and debit transfer, and element (6, 0) holds opening cash.
    ''' </summary>
    Public Function Add2HoTable(ByVal myArr As Object, Optional ByRef lgBranchId As Int32 = 0, _
        Optional ByRef FillTotals4HO As Object = Nothing) As Boolean
        ' bHO chooses between the two modes below: False writes the branch's own totals and
        ' opening cash, and True writes only the HO columns.
        Dim bHO As Boolean, DR As DataRow
        ' DTt starts as a new empty table but is replaced by an OpenDataTable result in both modes
        ' before any row is touched.
        Dim DTt As New DataTable, sSQL As String, DT As DataTable, dtDate As Date
        Try
            ' Totals are keyed by the branch's current working date from BranchMaster, not by the
            ' system date.
            sSQL = "Select WorkingDate from BranchMaster where code = " _
                & lgBranchId
            ' lgBranchId is ByRef but only read here, so the caller's variable is never changed.
            ' When it is omitted, the default of 0 makes this a lookup for code 0.
            DT = OpenDataTable(sSQL, TableName, True)
            ' Checking the row count before reading Rows(0) sends an unknown branch code to the
            ' early exit instead of an index error.
            If DT.Rows.Count <> 0 Then
                ' Only the first row is read, so if the code matches several BranchMaster rows,
                ' the first one's WorkingDate decides the date.
                dtDate = CDate(DT.Rows(0)("WorkingDate"))
            Else
                ' With no BranchMaster row for the code, the function leaves without writing
                ' anything and returns False, the Boolean default.
                Exit Function
            End If
            ' When no flag is passed, the normal branch pass runs. Otherwise CBool converts
            ' whatever was passed: True, a nonzero number or the text "True" selects the HO pass.
            ' A value CBool cannot convert raises an exception that the Catch wraps.
            If IsNothing(FillTotals4HO) Then
                bHO = False
            Else
                bHO = CBool(FillTotals4HO)
            End If
            With DTt
                ' Both modes find the row by BranchCode and a quoted date literal built from
                ' dtDate with SQLDATEFORMAT(False) and usCulture, so the text does not change with
                ' the thread's current culture settings.
                If Not bHO Then
                    ' Any existing row for this branch and working date is deleted first, so
                    ' running day end again replaces the totals instead of adding a second row.
                    sSQL = "Delete from DayBookTotals Where BranchCode = " _
                        & lgBranchId & " and TransactionDate = '" & dtDate.ToString(SQLDATEFORMAT(False), usCulture) _
                        & "'"
                    ' When no row exists yet for this branch and date, the delete simply removes
                    ' nothing and the insert proceeds.
                    ExecuteQuery(sSQL, True, 180)
                    ' The condition 1=2 returns no rows but still yields a table with the
                    ' DayBookTotals columns, so NewRow has every field to fill and UpdateDataTable
                    ' can insert it.
                    sSQL = "Select * from DayBookTotals where 1=2"
                    DTt = OpenDataTable(sSQL, TableName, True)
                    ' NewRow gives a row with every DayBookTotals column. Columns not set below,
                    ' including all the HO columns, keep the loaded schema's defaults until the HO
                    ' pass updates them.
                    DR = DTt.NewRow
                    ' BranchCode is the same lgBranchId used for the working-date lookup and the
                    ' delete, so all three refer to one branch.
                    DR("BranchCode") = lgBranchId
                    ' The Date value itself is stored here, while the delete and the HO select
                    ' compare against its formatted text.
                    DR("TransactionDate") = dtDate
                    ' Opening cash comes from column 0 of row 6, unlike the six totals, which come
                    ' from column 1.
                    DR("OpeningCash") = myArr(6, 0)
                    ' myArr is late-bound. An array with fewer than seven rows or two columns
                    ' raises an exception at these reads, which the Catch wraps. At that point the
                    ' delete has already run but nothing has been inserted.
                    DR("CreditCash") = myArr(0, 1)
                    DR("CreditClearing") = myArr(1, 1)
                    DR("CreditTransfer") = myArr(2, 1)
                    ' Each value is stored as it sits in the array, with no conversion or sign
                    ' change, so DayBookTotals receives the caller's numbers unchanged.
                    DR("DebitCash") = myArr(3, 1)
                    DR("DebitClearing") = myArr(4, 1)
                    DR("DebitTransfer") = myArr(5, 1)
                    DTt.Rows.Add(DR)
                    ' The row has to be added to DTt, as the line above does, before this call; a
                    ' row that was only created with NewRow is not part of the table handed to
                    ' UpdateDataTable.
                    UpdateDataTable(DTt)
                Else
                    sSQL = "Select * from DayBookTotals Where BranchCode = " _
                        & lgBranchId & " and TransactionDate = '" & dtDate.ToString(SQLDATEFORMAT(False), usCulture) _
                        & "'"
                    ' This reads the row that the non-HO pass saved for the same branch and
                    ' working date.
                    DTt = OpenDataTable(sSQL, TableName, True)
                    ' HO figures are written only onto a row already saved for this branch and
                    ' date. If none exists, nothing is written and the function still returns
                    ' True.
                    If DTt.Rows.Count <> 0 Then
                        ' The HO columns take column 1 of rows 0 to 5 in the same order as the
                        ' branch pass. Row 6 is not read here, so the saved opening cash is left
                        ' as it was.
                        DTt.Rows(0)("HOCreditCash") = myArr(0, 1)
                        DTt.Rows(0)("HOCreditClearing") = myArr(1, 1)
                        DTt.Rows(0)("HOCreditTransfer") = myArr(2, 1)
                        DTt.Rows(0)("HODebitCash") = myArr(3, 1)
                        DTt.Rows(0)("HODebitClearing") = myArr(4, 1)
                        DTt.Rows(0)("HODebitTransfer") = myArr(5, 1)
                        ' Only row 0 is changed, so if the select returned more than one row for
                        ' this branch and date, the others are written back as read.
                        UpdateDataTable(DTt)
                    End If
                End If
            End With
            ' A True result tells the caller that the working date was found, not that a row was
            ' inserted or updated.
            Return True
        Catch ex As Exception
            ' Any failure leaves through this wrap with Add2HoTable as the method name, including
            ' a bad myArr shape, a failed conversion of the flag or a failed update.
            Throw LANVOVEXError(ex, "Add2HoTable", gModuleName, True)
        End Try
    End Function


End Class
