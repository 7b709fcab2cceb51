' Runs the foreign-currency revaluation and forex profit/loss queries for the ledger, building SQL
' for SQL Server or Oracle according to DBType. GetRevaluationDate reads the latest stored
' GLRevaluation period and derives the next one. Its three output dates match the date inputs of
' GLRevaluation, which inserts per-account revaluation rows for that period and returns branch and
' currency totals. The other members return report and worklist tables, fetch an FX rate from a
' stored procedure, refresh nostro GL closing balances from the day's transactions, and reset one
' account charge. Each method wraps any exception through the shared error helper with a method
' name and gModuleName, and rethrows it.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.DBEngine
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions

Partial Public Class dFriTrans
    Inherits DataCommon


    ''' <summary>
    ''' Derives the next revaluation period from the GLRevaluation row with the greatest EndDate,
    ''' returning the dates through the ByRef arguments. It returns False with all three set to
    ''' Nothing when no row exists, so the first period cannot come from here. pPreviousStartDate
    ''' receives the last period's StartDate, which GLRevaluation uses as the start of the
    ''' opening-rate window.
    ''' </summary>
    Public Function GetRevaluationDate(ByRef pPreviousStartDate As Object, ByRef pStartDate As Object, ByRef pEndDate As Object) As Boolean
        Dim lSql As String
        Dim lrs As DataTable
        ' Holds BankParameters.ShowSecondDate, which chooses between a calendar month end and a
        ' month end taken from RegionDateMst.
        Dim IS_REGION_DATE_FLAA As Boolean = False
        Dim lStartDate As String = ""
        Dim lRegionDate As String
        Try
            ' Both dialects select only the one row with the latest EndDate.
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                lSql = "select top 1 * from GLRevaluation order by enddate desc"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                lSql = "select * from (select * from GLRevaluation order by enddate desc)tab where rownum = 1"
            End If
            lrs = OpenDataTable(lSql, "", True)
            If Not lrs Is Nothing AndAlso lrs.Rows.Count > 0 Then
                ' A null ShowSecondDate is read as 0, so it takes the calendar-month path.
                lSql = "SELECT " & GetIsNullForSQL() & "(ShowSecondDate,0) as RegionDate FROM BankParameters"
                IS_REGION_DATE_FLAA = CType(ExecuteScalar(lSql, True), Boolean)

                If IS_REGION_DATE_FLAA = False Then
                    ' The new period starts the day after the stored EndDate and ends on the last
                    ' day of that calendar month. For example, a stored EndDate on January 31
                    ' gives StartDate February 1 and EndDate February 28 or 29, as DaysInMonth
                    ' returns.
                    pPreviousStartDate = CDate(lrs.Rows(0)("StartDate"))
                    pStartDate = CDate(lrs.Rows(0)("EndDate")).AddDays(1)
                    pEndDate = DateSerial(CDate(pStartDate).Year, CDate(pStartDate).Month, System.DateTime.DaysInMonth(CDate(pStartDate).Year, CDate(pStartDate).Month))
                ElseIf IS_REGION_DATE_FLAA = True Then
                    pPreviousStartDate = CDate(lrs.Rows(0)("StartDate"))
                    pStartDate = CDate(lrs.Rows(0)("EndDate")).AddDays(1)
                    ' The new StartDate is converted to a region-date string, and the period ends
                    ' on the latest EnglishDate whose region date shares its first two
                    ' slash-separated parts.
                    lRegionDate = GetRegionDateString(pStartDate)
                    ' For a region string "P1/P2/P3" this builds the prefix "P1/P2/", which the
                    ' LIKE below extends with "%".
                    lStartDate = lRegionDate.Split("/"c)(0) + "/" + lRegionDate.Split("/"c)(1) + "/"
                    lSql = "select max(EnglishDate) from RegionDateMst where regiondate like '" + lStartDate + "%'"
                    ' A null result from MAX, when no region date matches, fails in the Date
                    ' conversion and goes to the Catch.
                    pEndDate = CType(ExecuteScalar(lSql, True), Date)
                End If
                Return True
            Else
                pPreviousStartDate = Nothing
                pStartDate = Nothing
                pEndDate = Nothing
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRevaluationDate", gModuleName, True)
        Finally
            ' Runs after both Return paths, so the table is emptied and disposed only after the
            ' dates have been copied out of it.
            If Not lrs Is Nothing Then
                lrs.Rows.Clear()
                lrs.Dispose()
                lrs = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' When FxPolicyParameter allows revaluation, inserts one GLRevaluation row per eligible
    ''' account for the period and returns a table of ProfitLoss summed by branch and currency.
    ''' Otherwise it sets pErrorMessage and returns Nothing. The dates are normally the three
    ''' outputs of GetRevaluationDate.
    ''' </summary>
    Public Function GLRevaluation(ByVal pPreviousdate As Object, ByVal pStartDate As Object, ByVal pEndDate As Object, ByRef pErrorMessage As String) As DataTable
        Dim lRs As DataTable
        Dim lPreviousEndDate As Date
        Dim lToEndDate As Date
        Dim lSql As String
        Try
            ' The numbered SaveErrorLog entries trace how far the process got: 1 at entry, 2 with
            ' either the insert SQL or the refusal, and 3 with the summary row count.
            SaveErrorLog("1 >>   GL Revaluation Process")
            lSql = "SELECT " & GetIsNullForSQL() & "(GLRevaluationApplicable,0) FROM FxPolicyParameter"
            ' Revaluation proceeds only when the flag is exactly 1, and a null flag counts as 0.
            If ExecuteScalar(lSql, True) = 1 Then
                ' Opening balances come from the latest balances date before StartDate, which need
                ' not be the day right before it.
                lSql = "select MAX(TRNDATE) from balances where trndate < '" & GetDateStringForSQL(pStartDate, False) & "' "
                lPreviousEndDate = ExecuteScalar(lSql, True)
                ' Closing balances come from the latest balances date on or before EndDate.
                lSql = "select MAX(TRNDATE) from balances where trndate <= '" & GetDateStringForSQL(pEndDate, False) & "'"
                lToEndDate = ExecuteScalar(lSql, True)
                If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                    ' Each row takes the account's absolute balances on those two dates and the
                    ' average rate of its non-base currency in two windows. ProfitLoss is the
                    ' smaller absolute balance times the rise in rate. For example, balances of
                    ' 1000 and 1500 with rates of 80 then 82 give 1000 * 2 = 2000. Only non-base
                    ' currency accounts count, and only when revaluation applies, the status is
                    ' not 9, one balance is nonzero, and the rate rose.
                    lSql = "insert into glrevaluation " & _
                            " select * from ( " & _
                            " SELECT cast('" & GetDateStringForSQL(pPreviousdate, False) & "' as Datetime) as PreviousStartDate, " & _
                            " cast('" & GetDateStringForSQL(pStartDate, False) & "' as Datetime) as StartDate, " & _
                            " cast('" & GetDateStringForSQL(pEndDate, False) & "' as Datetime) as EndDate, b.BranchCode,b.AcNo, " & _
                            " abs(isnull(bl.ClosingBalance,0)) as OpeningBalance, " & _
                            " abs(isnull(cbl.ClosingBalance,0)) as ClosingBalance, " & _
                            " a.currencycode,isnull(OpnRate.OpeningRate,0) as OpeningRate, " & _
                            " isnull(CloRate.ClosingRate,0) as ClosingRate, " & _
                            " case when abs(isnull(bl.ClosingBalance,0)) < abs(isnull(cbl.ClosingBalance,0)) " & _
                            " then abs(isnull(bl.ClosingBalance,0)) else abs(isnull(cbl.ClosingBalance,0)) end " & _
                            " * (ClosingRate - OpeningRate) as profitloss " & _
                            " FROM branchglpl b " & _
                            " inner join glpl g on b.acno  = g.acno " & _
                            " inner join Accounts a on a.Acno  = g.Acno " & _
                            " left join balances bl on  bl.TrnDate = '" & GetDateStringForSQL(lPreviousEndDate, False) & "' " & _
                            " and bl.acno = b.acno and bl.branchcode = b.branchcode " & _
                            " left join balances cbl on  cbl.TrnDate = '" & GetDateStringForSQL(lToEndDate, False) & "' " & _
                            " and cbl.acno = b.acno and cbl.branchcode = b.branchcode " & _
                            " left outer join (select * from ( " & _
                            " SELECT Code as CurrencyCode,sum(CableRate)/count(CableRate) as OpeningRate " & _
                            " from ( " & _
                            " select Distinct Code ,CableRate,ApplCableRateDate FROM CurrencyHistory " & _
                            " where ApplCableRateDate between '" & GetDateStringForSQL(pPreviousdate, False) & "' and '" & GetDateStringForSQL(CDate(pStartDate).AddDays(-1), False) & "' " & _
                            " and code in (SELECT Code FROM Currency where IsBaseCurrency  = 0)) c " & _
                            " group by Code) OpRate) OpnRate  " & _
                            " on opnrate.CurrencyCode = a.currencycode " & _
                            " left outer join (select * from ( " & _
                            " SELECT Code as CurrencyCode,sum(CableRate)/count(CableRate) as ClosingRate " & _
                            " from ( select Distinct Code ,CableRate,ApplCableRateDate FROM CurrencyHistory " & _
                            " where ApplCableRateDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pEndDate, False) & "' " & _
                            " and code in (SELECT Code FROM Currency where IsBaseCurrency  = 0)) c " & _
                            " group by Code) ClRate)  as CloRate " & _
                            " on CloRate.CurrencyCode = a.currencycode " & _
                            " where a.CurrencyCode in (SELECT Code FROM Currency where IsBaseCurrency  = 0) " & _
                            " and g.ReValuationApplicable = 1 and a.status <> 9  " & _
                            " and (abs(isnull(bl.ClosingBalance,0)) >0 or " & _
                            " abs(isnull(cbl.ClosingBalance,0)) > 0) " & _
                            " and (ClosingRate - OpeningRate) > 0) glrevaluation where profitloss <> 0 " & _
                            " order by BranchCode,CurrencyCode"
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Same query as the SQL Server branch, using NVL and DATE casts for Oracle and
                    ' no AS keyword before the CloRate alias.
                    lSql = "insert into glrevaluation "
                    lSql = lSql + "  select * from (  "
                    lSql = lSql + " SELECT cast('" & GetDateStringForSQL(pPreviousdate, False) & "' as DATE) as PreviousStartDate,  "
                    lSql = lSql + " cast('" & GetDateStringForSQL(pStartDate, False) & "' as DATE) as StartDate,  "
                    lSql = lSql + " cast('" & GetDateStringForSQL(pEndDate, False) & "' as DATE) as EndDate, b.BranchCode,b.AcNo,  "
                    lSql = lSql + " abs(NVL(bl.ClosingBalance,0)) as OpeningBalance,  "
                    lSql = lSql + " abs(NVL(cbl.ClosingBalance,0)) as ClosingBalance,  "
                    lSql = lSql + " a.currencycode,NVL(OpnRate.OpeningRate,0) as OpeningRate,  "
                    lSql = lSql + " NVL(CloRate.ClosingRate,0) as ClosingRate,  "
                    lSql = lSql + " case when abs(NVL(bl.ClosingBalance,0)) < abs(NVL(cbl.ClosingBalance,0))  "
                    lSql = lSql + " then abs(NVL(bl.ClosingBalance,0)) else abs(NVL(cbl.ClosingBalance,0)) end  "
                    lSql = lSql + " * (ClosingRate - OpeningRate) as profitloss  "
                    lSql = lSql + " FROM branchglpl b  "
                    lSql = lSql + " inner join glpl g on b.acno  = g.acno  "
                    lSql = lSql + " inner join Accounts a on a.Acno  = g.Acno  "
                    lSql = lSql + " left join balances bl on  bl.TrnDate = '" & GetDateStringForSQL(lPreviousEndDate, False) & "'  "
                    lSql = lSql + " and bl.acno = b.acno and bl.branchcode = b.branchcode  "
                    lSql = lSql + " left join balances cbl on  cbl.TrnDate = '" & GetDateStringForSQL(lToEndDate, False) & "'  "
                    lSql = lSql + " and cbl.acno = b.acno and cbl.branchcode = b.branchcode  "
                    lSql = lSql + " left outer join (select * from (  "
                    ' Each rate is the mean of the distinct (Code, CableRate, ApplCableRateDate)
                    ' rows in its window, so two dates at 80 and 82 give 81. A repeated identical
                    ' entry is counted once.
                    lSql = lSql + " SELECT Code as CurrencyCode,sum(CableRate)/count(CableRate) as OpeningRate  "
                    lSql = lSql + " from (  "
                    lSql = lSql + " select Distinct Code ,CableRate,ApplCableRateDate FROM CurrencyHistory  "
                    ' The opening-rate window runs from the previous period's start to the day
                    ' before StartDate, which covers the last period.
                    lSql = lSql + " where ApplCableRateDate between '" & GetDateStringForSQL(pPreviousdate, False) & "' and '" & GetDateStringForSQL(CDate(pStartDate).AddDays(-1), False) & "'  "
                    lSql = lSql + " and code in (SELECT Code FROM Currency where IsBaseCurrency  = 0)) c  "
                    lSql = lSql + " group by Code) OpRate) OpnRate   "
                    lSql = lSql + " on opnrate.CurrencyCode = a.currencycode  "
                    lSql = lSql + " left outer join (select ClRate.* from (  "
                    lSql = lSql + " SELECT Code as CurrencyCode,sum(CableRate)/count(CableRate) as ClosingRate  "
                    lSql = lSql + " from ( select Distinct Code ,CableRate,ApplCableRateDate FROM CurrencyHistory  "
                    ' The closing-rate window is the period itself, from StartDate through
                    ' EndDate.
                    lSql = lSql + " where ApplCableRateDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pEndDate, False) & "'  "
                    lSql = lSql + " and code in (SELECT Code FROM Currency where IsBaseCurrency  = 0)) c  "
                    lSql = lSql + " group by Code) ClRate)   CloRate  "
                    lSql = lSql + " on CloRate.CurrencyCode = a.currencycode  "
                    lSql = lSql + " where a.CurrencyCode in (SELECT Code FROM Currency where IsBaseCurrency  = 0)  "
                    lSql = lSql + " and g.ReValuationApplicable = 1 and a.status <> 9   "
                    lSql = lSql + " and (abs(NVL(bl.ClosingBalance,0)) >0 or  "
                    lSql = lSql + " abs(NVL(cbl.ClosingBalance,0)) > 0)  "
                    ' Rows whose rate fell or stayed the same are excluded here, and the outer
                    ' filter also drops rows whose product is zero.
                    lSql = lSql + " and (ClosingRate - OpeningRate) > 0) glrevaluation where profitloss <> 0  "
                    lSql = lSql + " order by BranchCode,CurrencyCode "
                End If
                SaveErrorLog("2 >> " & lSql)
                ' The insert is sent through ExecuteScalar, and its return value is not used.
                ExecuteScalar(lSql, True)
                ' The totals cover every stored row with exactly this StartDate and EndDate,
                ' grouped by branch and currency, and keep only groups whose sum is nonzero.
                lSql = "SELECT branchcode,CurrencyCode,sum(ProfitLoss) as ProfitLoss  " & _
                        " FROM glrevaluation " & _
                        " where startdate = '" & GetDateStringForSQL(pStartDate, False) & "' and enddate = '" & GetDateStringForSQL(pEndDate, False) & "' " & _
                        " group by branchcode,CurrencyCode having(sum(ProfitLoss) <> 0)"
                lRs = OpenDataTable(lSql, "glrevaluation", True)
                SaveErrorLog("3 >> " & lRs.Rows.Count.ToString())
                Return lRs
            Else
                ' The caller gets Nothing here, so it must check the return value before reading
                ' rows.
                pErrorMessage = "GL/PL Revaluation Is Not Allowed."
                SaveErrorLog("2 >> " & pErrorMessage)
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GLRevaluation", gModuleName, True)
        Finally
            lSql = ""
        End Try
    End Function

    ''' <summary>
    ''' Returns FX purchase/sale detail rows with cost and profit, optionally limited to a currency
    ''' range, a date range and a branch range.
    ''' </summary>
    Public Function GenerateFXRWAFaltFile(ByVal FromDate As Object, ByVal ToDate As Object, ByVal FromCurrency As String, ByVal ToCurrency As String, ByVal FromBranch As Integer, ByVal ToBranch As Integer) As DataTable
        Dim lSql As String = ""
        Try
            ' Purchases and sales are paired through CurrencyPurSaleMapping. Each sale is then
            ' joined by ScrollId and TrnDate to transactions from TrnCrossCurrency and
            ' TrnCurrencyConversion. Conversions are fixed as CRDR 3 and take their account from
            ' daily transactions first, then monthly. Profitloss is sale amount times sales rate
            ' minus purchase amount times purchase rate, so 100 bought at 80 and sold at 82 gives
            ' 8200 - 8000 = 200. Rows with no matching transaction drop out through b.acno =
            ' g.acno.
            lSql = " select Distinct G.Branchcode,B.CurrencyCode As AcCurrency,G.Acno,B.Name, " & _
                    " G.CurrencyCode As FromCurrrency,A.CurrencyCode As ToCurrency, " & _
                    " Case G.CRDR When 1 Then 'Credit Cash' When 4 Then 'Debit Cash' When 3 Then 'Credit Transfer' When 6 Then 'Debit Transfer' end As TrnType, " & _
                    " G.Trndate,G.Amount,G.Buyingrate,G.Sellingrate,G.Currencyamount,G.Particulars," & _
                    "P.Purauto,P.Salauto,S.Amount,P.Puramount,P.Salamount,P.Purchaserate, " & _
                    " P.Salesrate,P.Puramount*P.Purchaserate as PurCost,P.salamount*salesrate as SalCost,P.salamount*salesrate-P.puramount*P.purchaserate as Profitloss  " & _
                    " From CurrencyPurSaleMapping P,currencypurchase A ,accounts b,currencysales s " & _
                    " left outer Join (" & _
                    "SELECT BranchCode,AcNo,CurrencyCode,CRDR, " & _
                    " TrnDate,Amount,BuyingRate,SellingRate,CurrencyAmount,Particulars,ScrollId  " & _
                    " FROM TrnCrossCurrency  " & _
                    "union " & _
                    " select c.BranchCode," & GetIsNullForSQL() & "(d.Acno,m.Acno) as AcNo,c.CurrencyCode,3 as CRDR, " & _
                    " c.TrnDate,c.Amount,c.CurrencyRate as BuyingRate,c.ToCurrencyRate as SellingRate, " & _
                    " c.CurrencyAmount, c.Particulars, c.ScrollId from TrnCurrencyConversion c " & _
                    " left outer join  dailytransactions d  on c.receiptcashierauto = d.cashierauto " & _
                    " and c.trndate = d.trndate and c.scrollid = d.scrollid " & _
                    " left outer join  MonthlyTransactions m  on c.receiptcashierauto = m.cashierauto " & _
                    " and c.trndate = m.trndate and c.scrollid = m.scrollid" & _
                    ") g  on g.scrollid=s.scrollid and g.trndate=s.trndate " & _
                    " where " & _
                    " P.PURAUTO=A.AUTO AND s.auto=p.salauto " & _
                    " and b.acno=g.acno "
            ' The currency filter applies only when both bounds are non-blank. Both are
            ' upper-cased to match upper(A.Currencycode), and their quotes are doubled.
            If FromCurrency.Trim <> "" AndAlso ToCurrency.Trim <> "" Then
                lSql = lSql + " and upper(A.Currencycode) between '" + FromCurrency.Trim.ToUpper.Replace("'", "''") + "' and '" + ToCurrency.Trim.ToUpper.Replace("'", "''") + "'  "
            End If

            ' The date filter applies only when both values pass IsDate.
            If IsDate(FromDate) AndAlso IsDate(ToDate) Then
                lSql = lSql + " and g.TrnDate between '" + GetDateStringForSQL(FromDate, False) + "'  and '" + GetDateStringForSQL(ToDate, False) + "'"
            End If
            ' The branch filter applies only when both bounds are positive, so 0 disables it.
            If FromBranch > 0 AndAlso ToBranch > 0 Then
                lSql = lSql + " and G.Branchcode between " + CStr(FromBranch) + " and " + CStr(ToBranch) + ""
            End If
            lSql = lSql + " order by a.currencycode,g.trndate"
            Return OpenDataTable(lSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GLRevaluation", gModuleName, True)
        Finally
            lSql = ""
        End Try
    End Function


    ''' <summary>
    ''' Lists each branch's nonzero closing balance on GL/PL accounts held in a non-base currency
    ''' with a BasePLAccount set. Each row also carries the currency's NotRate, nostro GL account
    ''' and round-off, with a null round-off read as 0.
    ''' </summary>
    Public Function GetListToTransferFXPLBalanceToLocalCurrency() As DataTable
        Dim lSql As String
        Try
            If getBankNature() = EnumClass.BankNatureEnum.Bhutan Then
                ' For the Bhutan bank nature the nostro account is always NostroGLAcno, with null
                ' read as 0.
                lSql = "select   bg.branchcode ,g.acno,a.CurrencyCode,bg.closingbalance,g.BasePLAccount," & _
                                "c.NotRate, " & GetIsNullForSQL() & " (c.NostroGLAcno,0) as NostroGLAcno ," & GetIsNullForSQL() & "(c.ROUNDOFF,0) as ROUNDOFF " & _
                                "from glpl  g inner join accounts a on g.acno =a.acno  " & _
                                " inner join  Currency  c on a.CurrencyCode=c.Code and  c.IsBaseCurrency <> 1  and BasePLAccount > 0 " & _
                                " inner join branchglpl bg on g.Acno =bg.acno and a.Acno =bg.acno  and bg.closingbalance <> 0 "
            Else
                ' For other bank natures, a nonzero NONMONETARYNOSTROGLAC replaces NostroGLAcno.
                lSql = "select   bg.branchcode ,g.acno,a.CurrencyCode,bg.closingbalance,g.BasePLAccount," & _
                                "c.NotRate, " & _
                                " case when " & GetIsNullForSQL() & "(c.NONMONETARYNOSTROGLAC,0) = 0 then c.NostroGLAcno else c.NONMONETARYNOSTROGLAC end as NostroGLAcno," & GetIsNullForSQL() & "(c.ROUNDOFF,0) as ROUNDOFF " & _
                                "from glpl  g inner join accounts a on g.acno =a.acno  " & _
                                " inner join  Currency  c on a.CurrencyCode=c.Code and  c.IsBaseCurrency <> 1  and BasePLAccount > 0 " & _
                                " inner join branchglpl bg on g.Acno =bg.acno and a.Acno =bg.acno  and bg.closingbalance <> 0 "
            End If
            Return OpenDataTable(lSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToTransferFXPLBalanceToLocalCurrency", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Recomputes closingbalance as openingbalance plus credits minus debits for every branchglpl
    ''' row whose account is some currency's nostro GL account. The totals come from
    ''' dailytransactions rows with status 0, authorised 1 and type below 26. For example, an
    ''' opening balance of 500 with credits of 200 and debits of 50 gives 650. An account with no
    ''' such transactions gets closing equal to opening.
    ''' </summary>
    Public Sub UpdateUnrealizedForexPLBalance()
        Dim lSql As String
        Try
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                ' CRDR values below 4 are summed as credits and values above 3 as debits. This
                ' matches the CASE in GenerateFXRWAFaltFile, which labels 1 and 3 as credit and 4
                ' and 6 as debit.
                lSql = "update branchglpl set closingbalance = b.openingbalance + t.credits - t.debits " & _
                        "from branchglpl b inner join ( " & _
                        "select b.branchcode, b.acno, openingbalance, closingbalance, " & GetIsNullForSQL() & "(t.credits,0) as credits," & GetIsNullForSQL() & "(t.debits,0) as debits " & _
                        "from branchglpl b inner join currency c on b.acno = c.nostroglacno " & _
                        "left outer join (" & _
                        "select a.branchcode, a.acno, " & GetIsNullForSQL() & "(sum(credits),0) as credits, " & GetIsNullForSQL() & "(sum(debits),0) as debits " & _
                        " from (" & _
                        "select branchcode, acno, " & GetIsNullForSQL() & "(sum(amount),0) as credits, cast(0 as money) as debits from dailytransactions " & _
                        "where status = 0 and authorised = 1 and type < 26 and crdr < 4 and acno in (select nostroglacno from currency) group by branchcode, acno " & _
                        "union all " & _
                        "select branchcode, acno, cast(0 as money) as credits, " & GetIsNullForSQL() & "(sum(amount),0) as debits from dailytransactions " & _
                        "where status = 0 and authorised = 1 and type < 26 and crdr > 3 and acno in (select nostroglacno from currency) group by branchcode, acno" & _
                        ") a group by a.branchcode, a.acno" & _
                        ") t on b.branchcode = t.branchcode and b.acno = t.acno " & _
                        ") t on b.branchcode = t.branchcode and b.acno = t.acno "
                ExecuteQuery(lSql, True, 180)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle stages the per-account net movement in a work table named with the
                ' current day, month and time to the second, then updates from it.
                Dim TmpTableName As String = "tmpFXCurr" + Now.ToString("ddMMHHmmss")
                ' Any leftover table with the same name is dropped first, so the CREATE TABLE does
                ' not fail.
                DropTableExist(TmpTableName, True)
                lSql = "create table " & TmpTableName & " as " & _
                " select b.branchcode, b.acno, openingbalance, closingbalance, nvl(t.credits,0) - nvl(t.debits,0) as bal " & _
                " from branchglpl b inner join currency c on b.acno = c.nostroglacno  " & _
                " left outer join (" & _
                " select a.branchcode, a.acno, nvl(sum(credits),0) as credits, nvl(sum(debits),0) as debits  " & _
                " from (select branchcode, acno, nvl(sum(amount),0) as credits, cast(0 as number(18,2)) as debits from dailytransactions " & _
                " where status = 0 and authorised = 1 and type < 26 and crdr < 4 and acno in (select nostroglacno from currency) " & _
                " group by branchcode, acno" & _
                " union all" & _
                " select branchcode, acno, cast(0 as number(18,2)) as credits, nvl(sum(amount),0) as debits from dailytransactions " & _
                " where status = 0 and authorised = 1 and type < 26 and crdr > 3 and acno in (select nostroglacno from currency) " & _
                " group by branchcode, acno" & _
                ") a  group by a.branchcode, a.acno) t on b.branchcode = t.branchcode and b.acno = t.acno "
                ExecuteQuery(lSql, True, 180)

                ' The correlated subquery supplies each row's net bal. The WHERE clause limits the
                ' update to rows present in the work table, so other branchglpl rows keep their
                ' closing balance.
                lSql = " update branchglpl bl set closingbalance = openingbalance + " & _
                " (select bal from " & TmpTableName & "  t where t.acno =bl.acno and t.branchcode =bl.branchcode) " & _
                " where  bl.acno =(select acno from  " & TmpTableName & "  where acno =bl.acno and branchcode =bl.branchcode) "
                ExecuteQuery(lSql, True, 180)
                ' The work table is removed once the update succeeds.
                DropTableExist(TmpTableName, True)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateUnrealizedForexPLBalance", gModuleName, True)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Calls stored procedure SP_FxPolicy with the amount, branch, currency and date. It returns
    ''' the result set as a DataTable and writes the rate the procedure sets back into
    ''' pCurrencyRate.
    ''' </summary>
    Public Function GetFxSalesRate(ByVal pBrancCode As Integer, ByVal pCurrencyCode As String, ByVal pCurrencyAmount As Double, ByVal pTrnDate As Object, ByRef pCurrencyRate As Double) As DataTable
        Try
            Dim lRs As New DataTable
            Dim lCn As DbConnection = cnOpenSP()
            Dim lCmd As DbCommand
            lCmd = lCn.CreateCommand
            lCmd.CommandTimeout = 180
            lCmd.CommandType = CommandType.StoredProcedure
            lCmd.CommandText = "SP_FxPolicy"

            lCmd.Parameters.Add(GetDBParameter(lCmd, "@PAmount", System.Data.DbType.Double, pCurrencyAmount, ParameterDirection.Input))
            ' The branch code is sent as Int16, so it must fit in that range or parameter
            ' conversion fails.
            lCmd.Parameters.Add(GetDBParameter(lCmd, "@PBranchCode", System.Data.DbType.Int16, pBrancCode, ParameterDirection.Input))
            lCmd.Parameters.Add(GetDBParameter(lCmd, "@PCurrencyCode", System.Data.DbType.String, pCurrencyCode, ParameterDirection.Input))
            lCmd.Parameters.Add(GetDBParameter(lCmd, "@PTrnDate", System.Data.DbType.DateTime, pTrnDate, ParameterDirection.Input))
            ' The caller's current rate goes in as input, and the same parameter carries the
            ' procedure's rate back out.
            lCmd.Parameters.Add(GetDBParameter(lCmd, "@PRate", System.Data.DbType.Double, pCurrencyRate, ParameterDirection.InputOutput))

            ' Fill runs the stored procedure, and the output value is read only after it has run.
            Dim leDA As DbDataAdapter = GetDataAdapter(lCmd)
            leDA.Fill(lRs)
            ' A DBNull rate fails this conversion and is rethrown through the Catch.
            pCurrencyRate = CType(lCmd.Parameters("@PRate").Value, Double)
            Return lRs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFxSalesRate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Wraps the command in the data adapter for the provider that DBType selects. The command must
    ''' belong to that provider, or the cast throws.
    ''' </summary>
    Private Function GetDataAdapter(ByVal cmd As DbCommand) As DbDataAdapter
        Dim lDa As DbDataAdapter
        Try
            lDa = New SqlDataAdapter
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                lDa = New SqlDataAdapter(CType(cmd, SqlCommand))
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                lDa = New OracleDataAdapter(CType(cmd, OracleCommand))
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Odbc Then
                lDa = New System.Data.Odbc.OdbcDataAdapter(CType(cmd, System.Data.Odbc.OdbcCommand))
            ElseIf DBType = EnumClass.DataBaseTypeEnum.OleDB Then
                lDa = New System.Data.OleDb.OleDbDataAdapter(CType(cmd, System.Data.OleDb.OleDbCommand))
            End If
            Return lDa
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataAdapter", gModuleName, True)
        Finally
            ' Clearing the local in Finally does not affect the caller, because the Return value
            ' is already taken.
            lDa = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the distinct AcType and TransactionCode pairs of the day's authorised transfer
    ''' entries (CRDR 3 or 6) whose TransactionCode differs from the posting branch. Accounts whose
    ''' first four characters are 9999 are excluded, and only rows with fritransindicator below 2
    ''' are kept, with null read as 0.
    ''' </summary>
    Public Function GetRsForInterbranchTrn() As DataTable
        Try
            ' The expression takes the first four characters of the account number, using LEFT on
            ' SQL Server and SUBSTR on Oracle.
            Dim lLeftAcNo As String = "Left(d.AcNo, 4)"
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                lLeftAcNo = "substr(d.AcNo, 1, 4)"
            End If
            Dim lSql As String = "select distinct d.AcType,d.TransactionCode from dailytransactions d " & _
                                 "Where  d.TransactionCode <> d.branchcode" & _
                                 " And " & lLeftAcNo & " <> 9999  and d.crdr in (3,6) and d.status = 0 and d.authorised = 1 and d.type < 26 and  " & GetIsNullForSQL() & "(d.fritransindicator,0) < 2  "
            Return OpenDataTable(lSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForInterbranchTrn", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Zeroes DDIssueCharges on the given account in accountmaster, but only when getBankNature
    ''' returns the NBE value.
    ''' </summary>
    Public Function ResetRebateAmount(ByVal pAcno As Double) As Boolean
        Dim lSql As String
        Try
            If getBankNature() = EnumClass.BankNatureEnum.NBE Then
                lSql = "update accountmaster set DDIssueCharges = 0 where acno =" & pAcno
                ExecuteQuery(lSql, True, 180)
            End If
            ' Returns True whether or not an update ran, so the result does not show that anything
            ' changed.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ResetRebateAmount", gModuleName, True)
        End Try
    End Function

End Class
