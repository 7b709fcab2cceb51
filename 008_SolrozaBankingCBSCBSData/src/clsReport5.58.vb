' Builds a Crystal Reports document for one of twelve foreign-currency purchase, sale, position
' and profit/loss report variants chosen by the caller. The single method maps Type, and for some
' types pOrderBy, to a report code and loads that template through clsCallReport.GetReport. It
' then assembles SQL for that type, filtered by date, currency and branch ranges, and runs it
' through OpenDataTable. The rows are bound to the template's first table (for Type 10 also to a
' subreport), and the header text objects are filled before the ReportDocument is returned. DBType
' and the bank nature value decide how date display columns and string concatenation are written.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class clsReport5
    Inherits clsCommon

#Region "Purchase wise Reliasaction Profit Loss Report"

    ''' <summary>
    ''' Returns the loaded ReportDocument, or Nothing when the query finds no rows. blnData is set
    ''' False in that case and True otherwise, so callers should check it before showing anything.
    ''' The currency, date and branch arguments form inclusive ranges, but each Type handles the
    ''' branch range in its own way. BranchCode is read only for Types 1, 2 and 10. pOrderBy picks
    ''' between template variants for Types 3, 10, 11 and 12, and it is also written into the Type
    ''' 11/12 rows as GroupBy.
    ''' </summary>
    Public Function GetPurchaseWiseReliasactionLossGainReport(ByRef blnData As Boolean, ByVal FromDate As Date, ByVal ToDate As Date, ByVal FromCurrency As String, _
                                                ByVal ToCurrency As String, ByVal FromBranch As Integer, ByVal ToBranch As Integer, ByVal BranchCode As Integer, ByVal mworkingdate As Date, _
                                                ByVal userid As String, ByVal terminalid As Integer, ByVal ReportTitle As String, ByVal Type As Integer, Optional ByVal pOrderBy As Integer = 0, Optional ByVal pReportType As Integer = 0) As ReportDocument
        Dim mRptCode As Integer
        Dim bankNature As Short
        Dim mCondition As String
        Dim dt As New DataTable
        Dim objReport As New clsCallReport
        Dim strSql As String
        ' Set only for Types 1 and 2, and appended to the ORDER BY of their query branches.
        Dim strOrderBy As String = ""
        mCondition = ""
        ' Called outside the Try block, so an exception from getBankNature reaches the caller
        ' without being wrapped. The value is compared with 7 throughout. When it equals 7, the
        ' RegionDate column comes from a RegionDateMst join instead of being formatted from the
        ' transaction date.
        bankNature = getBankNature()
        Try
            ' Doubling each single quote keeps a code that contains an apostrophe from ending the
            ' SQL string literal it is pasted into; for example A'B becomes A''B. The Nothing
            ' checks only skip the replace.
            If FromCurrency IsNot Nothing Then
                FromCurrency = FromCurrency.Replace("'", "''")
            End If
            If ToCurrency IsNot Nothing Then
                ToCurrency = ToCurrency.Replace("'", "''")
            End If

            ' This chain only picks the template code. Types 11 and 12 also need pOrderBy 1, 2 or
            ' 3 to choose one of three templates. Any other pOrderBy for those types, or a Type
            ' outside 1 to 12, leaves mRptCode at its default of 0.
            If Type = 1 Then
                mRptCode = 10298   'Purchase Trn 
                strOrderBy = " p.Auto"
                mCondition = " and p.BranchCode = " & BranchCode & ""
            ElseIf Type = 2 Then
                mRptCode = 10299  'Sales Trn 
                strOrderBy = " m.SalAuto"
                mCondition = " and s.BranchCode = " & BranchCode & ""
            ElseIf Type = 3 Then
                If pOrderBy = 1 Then 'Date Wise 
                    mRptCode = 10300 'Position Summary
                Else    'Branch Wise
                    mRptCode = 13427 'Position Summary
                End If
            ElseIf Type = 4 Then
                mRptCode = 10301   'Purchase Position - Branchwise 
            ElseIf Type = 5 Then
                mRptCode = 10303 'Curr Purchase Summary
            ElseIf Type = 6 Then
                mRptCode = 10304 'Curr Sale Summary
            ElseIf Type = 7 Then
                mRptCode = 13353 'Forex : Used Purchase Rate
            ElseIf Type = 8 Then
                mRptCode = 13354 'Forex : Purchase - Sale Detail with MIS
            ElseIf Type = 9 Then
                mRptCode = 13355 'Forex : Pending Files
            ElseIf Type = 10 Then
                If pOrderBy = 1 Then
                    mRptCode = 13418 '(B) Forex : Realized detailed summary
                Else
                    mRptCode = 13420 '(B) Forex : Realized detailed
                End If
            ElseIf Type = 11 Then
                If pOrderBy = 1 Then
                    mRptCode = 13479
                ElseIf pOrderBy = 2 Then
                    mRptCode = 13480
                ElseIf pOrderBy = 3 Then
                    mRptCode = 13481
                End If
            ElseIf Type = 12 Then
                If pOrderBy = 1 Then
                    mRptCode = 13482
                ElseIf pOrderBy = 2 Then
                    mRptCode = 13483
                ElseIf pOrderBy = 3 Then
                    mRptCode = 13484
                End If
            End If

            ' The template loaded here must expose fields that match the column aliases the query
            ' below produces for the same Type. When GetReport returns False, no query is built or
            ' run.
            If objReport.GetReport(mRptCode, RptFileTypeEnum.CrystalReport, True) Then
                ' Types 11 and 12 share one query, and pReportType chooses which halves appear. A
                ' value of 1 gives purchase rows (Type column 2) union all sales rows (Type 3), 2
                ' gives only purchases, and 3 gives only sales. Wrapping the halves in an outer
                ' select lets a single ORDER BY sort the combined set.
                If Type = 11 Or Type = 12 Then
                    strSql = "select * from ( "
                    If pReportType = 1 Or pReportType = 2 Then

                        ' pOrderBy is emitted as a constant GroupBy column so the template can
                        ' group on it; pOrderBy 2 makes every row carry GroupBy = 2.
                        strSql = strSql & " SELECT 2 as Type," & pOrderBy & " as GroupBy, " & _
                                                           " cp.BranchCode,bm.Name as BranchName,cp.CurrencyCode, " & _
                                                           " cp.TrnDate,cp.DailyAuto,cp.Amount,cp.Rate,cp.NotRate,cp.ProfitLoss,cp.ToAmount " & _
                                                           " FROM CurrencyPurchase cp " & _
                                                           " inner join BranchMaster bm on bm.Code = cp.BranchCode " & _
                                                            " where upper(cp.Currencycode) between '" & FromCurrency.Trim.ToUpper & "' and '" & _
                                                           ToCurrency.Trim.ToUpper & "' " & _
                                                           " and cp.TrnDate between '" & GetDateStringForSQL(FromDate, False) & _
                                                          "' and '" & GetDateStringForSQL(ToDate, False) & "' "
                        ' The branch range is applied only when both ends are positive, so a 0 in
                        ' either bound means all branches.
                        If FromBranch > 0 And ToBranch > 0 Then
                            strSql = strSql & " and cp.BranchCode between " & FromBranch & " and " & ToBranch & ""
                        End If
                    End If
                    ' The union all is inserted only when both halves are emitted. It keeps
                    ' identical rows from the two tables rather than merging them.
                    If pReportType = 1 Then
                        strSql = strSql & " union all "
                    End If
                    If pReportType = 1 Or pReportType = 3 Then
                        strSql = strSql & " SELECT 3 as Type," & pOrderBy & " as GroupBy, " & _
                                                          " cp.BranchCode,bm.Name as BranchName,cp.CurrencyCode, " & _
                                                          " cp.TrnDate,cp.DailyAuto,cp.Amount,cp.Rate,cp.NotRate,cp.ProfitLoss,cp.ToAmount " & _
                                                          " FROM CurrencySales  cp " & _
                                                          " inner join BranchMaster bm on bm.Code = cp.BranchCode " & _
                                                           " where upper(cp.Currencycode) between '" & FromCurrency.Trim.ToUpper & "' and '" & _
                                                          ToCurrency.Trim.ToUpper & "' " & _
                                                          " and cp.TrnDate between '" & GetDateStringForSQL(FromDate, False) & _
                                                         "' and '" & GetDateStringForSQL(ToDate, False) & "' "
                        If FromBranch > 0 And ToBranch > 0 Then
                            strSql = strSql & " and cp.BranchCode between " & FromBranch & " and " & ToBranch & ""
                        End If
                    End If
                    ' Sorting on the constant Type column first lists all purchase rows before all
                    ' sales rows, each group then ordered by date, branch and daily auto.
                    strSql = strSql & " ) tab order by Type,TrnDate,BranchCode,DailyAuto"
                ElseIf Type = 9 Then
                        ' Type 9 gathers entries whose ExportedInCurrPurSales flag is not set.
                        ' These are cross-currency transactions (SrNo 0) and paid currency
                        ' conversions (SrNo 1), returned as one date-ordered set.
                        strSql = "select * from (  SELECT 0 as SrNo,AcNo,DailyAuto,TrnDate,BranchCode,TransactionCode,TDBatchNumber, " & _
                                 " ScrollID, CrDr, CurrencyCode, AcNoCurrencyCode, Amount, BuyingRate, SellingRate, " & _
                                                   " CurrencyAmount, "
                    ' RegionDate takes one of three forms. With bank nature 7 it is read from
                    ' RegionDateMst, joined on the English date. Otherwise it is the transaction
                    ' date rendered as dd/MM/yyyy, using SQL Server convert style 103 or Oracle
                    ' to_char. Every type that emits RegionDate repeats this pattern.
                    If bankNature = 7 Then
                        strSql = strSql & " r.RegionDate "
                    ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                        strSql = strSql & " convert(varchar,trncrosscurrency.TrnDate,103) as RegionDate "
                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        strSql = strSql & " to_char(trncrosscurrency.TrnDate,'dd/MM/yyyy') as RegionDate "
                    End If

                    strSql = strSql & " from trncrosscurrency "
                    If bankNature = 7 Then
                        ' The left outer join keeps transactions that have no RegionDateMst row;
                        ' their RegionDate is then null.
                        strSql = strSql & " left outer join RegionDateMst r on r.englishdate = trncrosscurrency.trndate "
                    End If
                    ' GetIsNullForSQL supplies the dialect's null-replacement function name, which
                    ' is applied here with parentheses. A null export flag counts as not exported.
                    ' A null Status counts as 0, so it passes the <> 9 test.
                    strSql = strSql & " where " & GetIsNullForSQL() & "(ExportedInCurrPurSales,0) = 0 " & _
                                      " and " & GetIsNullForSQL() & "(Status,0) <> 9 " & _
                                      " and upper(CurrencyCode) between '" & FromCurrency.Trim.ToUpper & "' and '" & ToCurrency.Trim.ToUpper & "' " & _
                                      " and TrnDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "'"
                    If FromBranch > 0 And ToBranch > 0 Then
                        strSql = strSql & " and BranchCode between " & FromBranch & " and " & ToBranch & ""
                    End If
                    ' The conversion half is shaped to the same column list as the first half, so
                    ' the union lines up. TransactionCode holds the branch code and CrDr is the
                    ' constant 3. ConvertAmount, CurrencyRate and ToCurrencyRate fill the Amount,
                    ' BuyingRate and SellingRate positions. DailyAuto takes d.Auto, falls back to
                    ' c.ReceiptCashierAuto when no Dailytransactions row matched, and then to 0.
                    strSql = strSql & " union All " & _
                                      " SELECT 1 as SrNo,d.AcNo," & GetIsNullForSQL() & "(" & GetIsNullForSQL() & "(d.Auto,c.ReceiptCashierAuto),0) as DailyAuto, " & _
                                      " c.TrnDate,c.BranchCode,c.BranchCode as TransactionCode, " & _
                                      " c.TDBatchNumber,c.ScrollID,3 as CrDr,c.CurrencyCode,c.ToCurrencyCode as AcNoCurrencyCode, " & _
                                      " c.ConvertAmount as Amount,c.CurrencyRate as BuyingRate,c.ToCurrencyRate " & _
                                      " as SellingRate, " & _
                                      " c.Amount as CurrencyAmount,"
                    If bankNature = 7 Then
                        strSql = strSql & " r.RegionDate "
                    ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                        strSql = strSql & " convert(varchar,c.TrnDate,103) as RegionDate "
                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        strSql = strSql & " to_char(c.TrnDate,'dd/MM/yyyy') as RegionDate "
                    End If
                    strSql = strSql & " from trncurrencyconversion c " & _
                                      " left outer join Dailytransactions d on d.CashierAuto = c.ReceiptCashierAuto "
                    If bankNature = 7 Then
                        strSql = strSql & " left outer join RegionDateMst r on r.englishdate = c.trndate "
                    End If
                    ' Besides the export and status filters, only conversions whose Paymentdone
                    ' flag is 1 are included. A null flag is treated as 0 and excluded.
                    strSql = strSql & " where(" & GetIsNullForSQL() & "(c.ExportedInCurrPurSales, 0) = 0) " & _
                                       " and " & GetIsNullForSQL() & "(c.Status,0) <> 9 and " & _
                                       GetIsNullForSQL() & "(c.Paymentdone,0) = 1 and upper(c.CurrencyCode) between '" & FromCurrency.Trim.ToUpper & "' and '" & ToCurrency.Trim.ToUpper & "' " & _
                                       " and c.TrnDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "'"
                    If FromBranch > 0 And ToBranch > 0 Then
                        strSql = strSql & " and c.BranchCode between " & FromBranch & " and " & ToBranch & ""
                    End If
                    ' Rows are sorted only by trndate, so rows from the two halves that share a
                    ' date have no fixed relative order.
                    strSql = strSql & " ) tab  order by trndate"
                ElseIf Type = 8 Then
                    strSql = "select Distinct G.Branchcode,B.CurrencyCode As AcCurrency,G.Acno,B.Name, " & _
                             " G.CurrencyCode As FromCurrrency,A.CurrencyCode As ToCurrency, " & _
                             " Case g.CRDR When 1 Then 'Credit Cash' When 4 Then 'Debit Cash' " & _
                             " When 3 Then 'Credit Transfer' When 6 Then 'Debit Transfer' end As TrnType, " & _
                             " G.Trndate,G.Buyingrate,G.Sellingrate,G.Currencyamount,G.Particulars, " & _
                             " P.Purauto,P.Salauto,S.Amount,P.Puramount,P.Salamount,P.Purchaserate, " & _
                             " P.Salesrate,P.Puramount*P.Purchaserate as PurCost,P.salamount*salesrate as SalCost, " & _
                             " P.salamount*salesrate-P.puramount*P.purchaserate as Profitloss " & _
                             " FROM CurrencyPurSaleMapping p inner join currencypurchase A " & _
                             " on P.PURAUTO=A.AUTO " & _
                             " inner join currencysales s on s.auto=p.salauto " & _
                             " left join Trncrosscurrency g on g.scrollid=s.scrollid and g.DailyAuto = s.DailyAuto and g.trndate=s.trndate " & _
                             " left outer join accounts b on b.acno=g.acno " & _
                             " where upper(A.Currencycode) between '" & FromCurrency.Trim.ToUpper & "' and '" & _
                             ToCurrency.Trim.ToUpper & "' " & _
                             " and s.TrnDate between '" & GetDateStringForSQL(FromDate, False) & _
                            "' and '" & GetDateStringForSQL(ToDate, False) & "'"
                ElseIf Type = 7 Then 'Forex : Used Purchase Rate
                    ' Type 7 full-outer-joins three per-currency totals for the period. These are
                    ' ordinary purchases, sales with their summed ProfitLoss, and the amounts
                    ' drawn from stock purchases (IsBoxBalance 1) by sales dated in the period.
                    ' Full outer joins keep a currency that appears in any one of them.
                    strSql = "select p.PurchaseAmount,p.PurchaseCurrencyAmount, "
                    ' CurrencyCode takes the first non-empty code among purchase, sales and stock,
                    ' so a currency with sales but no purchases still shows its code. The Oracle
                    ' form casts each code to varchar2(10) before testing it.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strSql = strSql & " case " & GetIsNullForSQL() & "(cast(purcurrencycode  as varchar2(10)),'') when '' then case " & GetIsNullForSQL() & "(cast(salcurrencycode as varchar2(10)),'') " & _
                                " when '' then cast(StockCurrencyCode as varchar2(10)) else cast(salcurrencycode as varchar2(10)) end " & _
                                " else cast(purcurrencycode as varchar2(10)) end as CurrencyCode,"
                    ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                        strSql = strSql & " case " & GetIsNullForSQL() & "(purcurrencycode,'') when '' then case " & GetIsNullForSQL() & "(salcurrencycode,'') " & _
                                " when '' then StockCurrencyCode else salcurrencycode end " & _
                                " else purcurrencycode end as CurrencyCode,"
                    End If

                    ' Amounts and their Amount*Rate values are summed per currency. For example,
                    ' purchases of 100 at 80 and 50 at 82 give PurchaseAmount 150 and
                    ' PurchaseCurrencyAmount 8000 + 4100 = 12100.
                    strSql = strSql & " s.SalesAmount, s.SalesCurrencyAmount, " & _
                                      " o.StockAmount,o.StockCurrencyAmount,s.ProfitLoss from ( " & _
                                      " SELECT " & GetIsNullForSQL() & "(CurrencyCode,'') as PurCurrencyCode,sum(Amount) as PurchaseAmount, " & _
                                      " Sum(Amount*Rate) as PurchaseCurrencyAmount " & _
                                      " FROM CurrencyPurchase where TrnDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' " & _
                                      " and upper(CurrencyCode) between '" & FromCurrency.Trim.ToUpper & "' and '" & ToCurrency.Trim.ToUpper & "' " & _
                                       " And " & GetIsNullForSQL() & "(IsBoxBalance, 0) = 0 group by CurrencyCode )p " & _
                                       " full outer join (SELECT " & GetIsNullForSQL() & "(CurrencyCode,'') as SalCurrencyCode, " & _
                                      " sum(Amount) as SalesAmount,Sum(Amount*Rate) as SalesCurrencyAmount, " & _
                                      " Sum(ProfitLoss) as ProfitLoss FROM CurrencySales " & _
                                      " where TrnDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' " & _
                                      " and upper(CurrencyCode) between '" & FromCurrency.Trim.ToUpper & "' and '" & ToCurrency.Trim.ToUpper & "' " & _
                                      " group by CurrencyCode ) s on s.SalCurrencyCode = p.PurCurrencyCode " & _
                                      " full outer join  (SELECT " & GetIsNullForSQL() & "(p.CurrencyCode,'') as StockCurrencyCode, " & _
                                      " sum(m.PurAmount) as StockAmount,sum(m.PurAmount*p.Rate) as StockCurrencyAmount " & _
                                      " FROM CurrencyPurSaleMapping m inner join CurrencyPurchase p " & _
                                      " on p.Auto = m.PurAuto and " & GetIsNullForSQL() & "(p.IsBoxBalance,0)  = 1 " & _
                                      " and upper(p.CurrencyCode) between '" & FromCurrency.Trim.ToUpper & "' and '" & ToCurrency.Trim.ToUpper & "' " & _
                                      " inner join currencysales s on s.Auto = m.SalAuto " & _
                                      " and s.TrnDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' " & _
                                      " and upper(s.CurrencyCode) between '" & FromCurrency.Trim.ToUpper & "' and '" & ToCurrency.Trim.ToUpper & "' " & _
                                      " group by p.CurrencyCode) o " & _
                                      " on o.StockCurrencyCode= p.PurCurrencyCode "
                ElseIf Type = 3 Then
                    ' Type 3 reads stored position balances from ForexUnRealizedDetails. Currency
                    ' codes are matched after trimming and upper-casing both sides, so padded or
                    ' lower-case codes still join to Currency.
                    strSql = " SElect a.Auto,a.TrnDate, " & _
                                 " b.Name as CurrencyName,b.Code as CurrencyCode, c.Code as BranchCode,c.Name as BranchName, a.PositionAcNo," & _
                                 " a.Balance, a.CableRate, a.BalanceInBaseCurrency ,ac.Name as AccountName,"
                    If bankNature = 7 Then
                        strSql = strSql & " r.RegionDate "
                    ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                        strSql = strSql & " convert(varchar,a.TrnDate,103) as RegionDate "
                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        strSql = strSql & " to_char(a.TrnDate,'dd/MM/yyyy') as RegionDate "
                    End If
                    strSql = strSql & " From ForexUnRealizedDetails a " & _
                             " inner join Currency b on rtrim(ltrim(upper(a.CurrencyCode))) = rtrim(ltrim(upper(b.Code))) " & _
                             " inner join BranchMaster c on a.BranchCode = c.Code " & _
                             " inner join accounts ac on a.PositionAcNo = ac.AcNo "
                    If bankNature = 7 Then
                        strSql = strSql & " left outer join RegionDateMst r on r.englishdate = a.trndate "
                    End If
                    ' Here the branch bounds are applied unconditionally with >= and <=, so 0 for
                    ' both bounds selects only branch 0 rather than all branches. Types 2, 4, 5
                    ' and 6 and the final purchase-side branch filter branches the same way.
                    strSql = strSql & " where a.TrnDate >= '" & GetDateStringForSQL(FromDate, False) & _
                     "' " & _
                     " and a.TrnDate <= '" & GetDateStringForSQL(ToDate, False) & "' " & _
                     " and upper(b.Code) >= '" & FromCurrency.Trim.ToUpper & "'" & _
                     " and upper(b.Code) <= '" & ToCurrency.Trim.ToUpper & "' " & _
                     " and c.Code >= " & FromBranch & " " & _
                     " and c.Code <= " & ToBranch & " " & _
                         "  and a.PositionAcNo = ac.AcNo " & _
                     " order by a.Auto  "
                ElseIf Type = 4 Then
                    ' Type 4 lists purchase lots per position date from currpurposition.
                    ' Base-currency values multiply the null-replaced amount and balance by the
                    ' rate: Amount 500, BalAmount 200 and Rate 80 give 40000 and 16000. A null
                    ' rate yields 0 rather than null.
                    strSql = " SELECT a.PositionDate as TransactionDate  ," & _
                                         "a.PurAuto as ID,a.TrnDate    as PurchaseDate ," & _
                                         "a.BranchCode,a.CurrencyCode,  " & _
                                         GetIsNullForSQL() & "(a.Amount,0) as CurrencyAmount,  " & _
                                         GetIsNullForSQL() & "(a.Rate, 0) as Rate  ," & _
                                         GetIsNullForSQL() & "(a.BalAmount,0) as BalanceCurrencyAmount  ,  " & _
                                         GetIsNullForSQL() & "(a.Amount,0) * " & _
                                         GetIsNullForSQL() & "(a.Rate,0) as AmountInBaseCurrency  ," & _
                                         GetIsNullForSQL() & "(a.BalAmount,0) * " & _
                                         GetIsNullForSQL() & "(a.Rate,0)  as BalanceInBaseCurrency ,b.Name as BranchName, "
                    If bankNature = 7 Then
                        ' The position date and the original purchase date each need their own
                        ' region date, so two RegionDateMst aliases are joined.
                        strSql = strSql & " r.RegionDate,r1.RegionDate as RegPurchaseDate   "
                    ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                        strSql = strSql & " convert(varchar,a.PositionDate,103) as RegionDate,convert(varchar,a.TrnDate,103) as RegPurchaseDate "
                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        strSql = strSql & " to_char(a.PositionDate,'dd/MM/yyyy') as RegionDate,to_char(a.TrnDate,'dd/MM/yyyy') as RegPurchaseDate "
                    End If
                    strSql = strSql & " FROM currpurposition a inner join BranchMaster b on a.BranchCode = b.Code "
                    If bankNature = 7 Then
                        strSql = strSql & " left outer join RegionDateMst r on r.englishdate = a.PositionDate " & _
                                          " left outer join RegionDateMst r1 on r1.englishdate = a.trndate "
                    End If
                    strSql = strSql & " where a.PositionDate >= '" & GetDateStringForSQL(FromDate, False) & _
                                  "' and a.PositionDate <= '" & GetDateStringForSQL(ToDate, False) & "'" & _
                                  " and upper(a.CurrencyCode) >= '" & FromCurrency.Trim.ToUpper & "'" & _
                                  " and upper(a.CurrencyCode) <= '" & ToCurrency.Trim.ToUpper & "'" & _
                                  " and a.BranchCode >= " & FromBranch & " and a.BranchCode <= " & ToBranch & _
                                  " Order by a.PurAuto, a.PositionDate "
                ElseIf Type = 5 Then
                    ' Types 5 and 6 build the same query, over CurrencyPurchase and CurrencySales
                    ' respectively. Only the source table and the PurchaseAuto/SaleAuto and
                    ' PurchaseRate/SaleRate aliases differ.
                    strSql = " Select a.Auto as PurchaseAuto, " & _
                            " a.TrnDate as TransactionDate,a.BranchCode, " & _
                            " b.Name as BranchName , "
                    ' Oracle concatenates with || and SQL Server with +. The null replacement
                    ' stops one missing side from nulling the whole value, so code X with no
                    ' ToCurrency gives "X - ".
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strSql = strSql & " " & GetIsNullForSQL() & "(c.Code,'') || ' - ' || " & GetIsNullForSQL() & "(a.ToCurrency,'') " & _
                                " as CurrencyCode "
                    ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                        strSql = strSql & " " & GetIsNullForSQL() & "(c.Code,'') + ' - ' + " & GetIsNullForSQL() & "(a.ToCurrency,'') " & _
                                " as CurrencyCode "
                    End If
                    ' AmountInBaseCurrency is Rate × Amount per row; 250 units at 79.5 give 19875.
                    strSql = strSql & " ,c.Name as CurrencyName ,a.Rate as PurchaseRate, " & _
                                " a.Amount as CurrencyAmount, ( a.Rate * a.Amount) as  " & _
                                " AmountInBaseCurrency, "
                    If bankNature = 7 Then
                        strSql = strSql & " r.RegionDate "
                    ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                        strSql = strSql & " convert(varchar,a.trndate,103) as RegionDate "
                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        strSql = strSql & " to_char(a.trndate,'dd/MM/yyyy') as RegionDate "
                    End If
                    ' The currency join is case-insensitive but, unlike Type 3, does not trim.
                    ' Rows whose code has no Currency master row are dropped by the inner join.
                    strSql = strSql & " from currencypurchase a inner join BranchMaster b on a.BranchCode = b.code " & _
                                " inner join currency c on upper(a.CurrencyCode) = upper(c.Code) "
                    If bankNature = 7 Then
                        strSql = strSql & " left outer join RegionDateMst r on r.englishdate = a.trndate "
                    End If

                    strSql = strSql & " where a.TrnDate >= '" & GetDateStringForSQL(FromDate, False) & _
                                  "' and a.TrnDate <= '" & GetDateStringForSQL(ToDate, False) & "'" & _
                                  " and upper(c.Code) >= '" & FromCurrency.Trim.ToUpper & "'" & _
                                  " and upper(c.Code) <= '" & ToCurrency.Trim.ToUpper & "'" & _
                                  " and a.BranchCode >= " & FromBranch & " and a.BranchCode <= " & ToBranch & _
                                  " Order by a.Auto, a.TrnDate "
                ElseIf Type = 6 Then
                    strSql = " Select a.Auto as SaleAuto, " & _
                            " a.TrnDate as TransactionDate,a.BranchCode, " & _
                            " b.Name as BranchName , "
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strSql = strSql & " " & GetIsNullForSQL() & "(c.Code,'') || ' - ' || " & GetIsNullForSQL() & "(a.ToCurrency,'') " & _
                                " as CurrencyCode "
                    ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                        strSql = strSql & " " & GetIsNullForSQL() & "(c.Code,'') + ' - ' + " & GetIsNullForSQL() & "(a.ToCurrency,'') " & _
                                " as CurrencyCode "
                    End If
                    strSql = strSql & " ,c.Name as CurrencyName ,a.Rate as SaleRate, " & _
                                " a.Amount as CurrencyAmount, ( a.Rate * a.Amount) as  " & _
                                " AmountInBaseCurrency,"
                    If bankNature = 7 Then
                        strSql = strSql & " r.RegionDate"
                    ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                        strSql = strSql & " convert(varchar,a.trndate,103) as RegionDate "
                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        strSql = strSql & " to_char(a.trndate,'dd/MM/yyyy') as RegionDate "
                    End If
                    strSql = strSql & " from CurrencySales a inner join BranchMaster b on a.BranchCode = b.code " & _
                                " inner join currency c on upper(a.CurrencyCode) = upper(c.Code) "
                    If bankNature = 7 Then
                        strSql = strSql & " left outer join RegionDateMst r on r.englishdate = a.trndate "
                    End If
                    strSql = strSql & "  where a.TrnDate >= '" & GetDateStringForSQL(FromDate, False) & _
                                  "' and a.TrnDate <= '" & GetDateStringForSQL(ToDate, False) & "'" & _
                                  " and upper(c.Code) >= '" & FromCurrency.Trim.ToUpper & "'" & _
                                  " and upper(c.Code) <= '" & ToCurrency.Trim.ToUpper & "'" & _
                                  " and a.BranchCode >= " & FromBranch & " and a.BranchCode <= " & ToBranch & _
                                  " Order by a.Auto, a.TrnDate  "
                ElseIf Type = 2 Then
                    ' Type 2 is the sale-side view of the purchase/sale mapping. The date,
                    ' currency and branch filters and the branch name all come from the sale, and
                    ' the Purdate column carries the sale date. PurRate is the purchase rate
                    ' recorded on the mapping.
                    strSql = " SELECT distinct p.Auto as PurAuto,s.TrnDate as Purdate,p.BranchCode,b.name as BranchName, p.CurrencyCode,c.name as CurrName," & _
                               "m.PurAmount as PurAmt, " & _
                               " m.PurchaseRate as PurRate,(m.PurAmount* m.PurchaseRate) as PurBaseAmount, " & _
                               " m.SalAuto,m.SalAmount,m.SalesRate,m.SalAmount*m.SalesRate as SalesBaseAmount, " & _
                               " m.SalAmount*(m.SalesRate-m.PurchaseRate) as ProfitLoss, "
                    If bankNature = 7 Then
                        strSql = strSql & " r.RegionDate"
                    ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                        strSql = strSql & " convert(varchar,s.trndate,103) as RegionDate "
                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        strSql = strSql & " to_char(s.trndate,'dd/MM/yyyy') as RegionDate "
                    End If
                    strSql = strSql & " FROM CurrencyPurSaleMapping m " & _
                               " inner join currencypurchase p  on m.PurAuto = p.Auto " & _
                               " inner join currencysales s  on m.SalAuto = s.Auto " & _
                               " inner join currency c  on upper(C.code)  = upper(p.CurrencyCode) " & _
                               " inner join branchmaster b  on b.code = s.BranchCode "
                    If bankNature = 7 Then
                        strSql = strSql & " left outer join RegionDateMst r on r.englishdate = s.TrnDate "
                    End If
                    strSql = strSql & " where s.TrnDate >= '" & GetDateStringForSQL(FromDate, False) & _
                             "' and s.TrnDate <= '" & GetDateStringForSQL(ToDate, False) & "'" & _
                             " and upper(s.CurrencyCode) >= '" & FromCurrency.Trim.ToUpper & "'" & _
                             " and upper(s.CurrencyCode) <= '" & ToCurrency.Trim.ToUpper & "'" & _
                             "  and  s.BranchCode >= " & FromBranch & " and  s.BranchCode <= " & ToBranch & _
                             "  order by " & strOrderBy & "  "
                ElseIf Type = 10 Then
                    ' Type 10 uses comma joins with the join conditions in the WHERE clause. A
                    ' mapping appears only if its sale, its purchase, the purchase's branch and
                    ' the purchase's currency all exist.
                    strSql = "Select cu.Name as CurrencyName,b.name as BranchName, " & _
                                " S.BranchCode,p.TrnDate as ""PurchaseDate/Stock"",P.CurrencyCode as FromCurrency, " & _
                                " s.ToCurrency,Case p.isboxbalance when 1 then 'Stock' when 0 then 'Purchase' end StockUsed, " & _
                                " C.PurAuto PurchaseRef,C.puramount PurchaseUnit, " & _
                                " c.PurchaseRate ,P.Amount as PurchaseAmount,s.TRNDATE AS SaleDate ,C.SalAuto SaleRef, C.salamount  SaleUnit," & _
                                "C.salesrate, S.Amount TotalSale, " & _
                                " C.salesrate -C.purchaserate as RateDifference, C.salamount*C.salesrate-C.puramount*C.purchaserate as ProfitLoss " & _
                                " from CurrencyPurSaleMapping C " & _
                                ",currencysales S ,CurrencyPurchase P,branchmaster b,Currency cu  " & _
                                " Where s.auto = c.salauto And p.auto = c.purauto  and p.BranchCode = b.Code " & _
                                " and Cu.code = P.CurrencyCode "
                    If IsDate(FromDate) And IsDate(ToDate) Then
                        strSql = strSql & " and s.Trndate between '" & GetDateStringForSQL(FromDate, False) & "'  and '" & GetDateStringForSQL(ToDate, False) & "'"
                    End If
                    ' Unlike the other types, the currency bounds are used untrimmed and in their
                    ' original case. A row matches when either its purchase currency or its sale
                    ' currency is in range, and leaving either bound blank drops the currency
                    ' filter.
                    If Not FromCurrency.Trim = "" And Not ToCurrency.Trim = "" Then
                        strSql = strSql & " and ((p.CurrencyCode between '" & FromCurrency & "' and '" & ToCurrency & _
                                "') or (s.CurrencyCode between '" & FromCurrency & "' and '" & ToCurrency & "')) "
                    End If
                    ' When BranchCode is not HOBRANCHCODE, only mappings whose purchase was made
                    ' in that branch are shown. For HOBRANCHCODE the optional range matches either
                    ' side: with FromBranch 2 and ToBranch 4, a purchase in branch 1 that was sold
                    ' in branch 3 is kept.
                    If Not BranchCode = HOBRANCHCODE Then
                        strSql = strSql & " and (p.BranchCode = " & BranchCode & ") "
                    Else
                        If FromBranch > 0 And ToBranch > 0 Then
                            strSql = strSql & " and ((p.BranchCode between " & FromBranch & " and " & ToBranch & _
                                        ") or (s.BranchCode between " & FromBranch & " and " & ToBranch & ")) "
                        End If
                    End If
                    strSql = strSql & "order by s.TrnDate,S.BranchCode,s.auto,s.CurrencyCode"
                Else
                    ' Type 1, and any Type not matched above, use the purchase-side view: the
                    ' filters and branch name come from the purchase. PurRate and PurBaseAmount
                    ' use the purchase's own Rate, while ProfitLoss uses the mapping's
                    ' PurchaseRate. So with p.Rate 80, mapping PurchaseRate 79, SalesRate 82 and
                    ' 100 units, PurBaseAmount is 8000 and ProfitLoss is 100 × 3 = 300.
                    strSql = " SELECT distinct p.Auto as PurAuto,p.TrnDate as Purdate,p.BranchCode,b.name as BranchName, p.CurrencyCode,c.name as CurrName," & _
                               "m.PurAmount as PurAmt, " & _
                               " p.Rate as PurRate,(m.PurAmount*p.Rate) as PurBaseAmount, " & _
                               " m.SalAuto,m.SalAmount,m.SalesRate,m.SalAmount*m.SalesRate as SalesBaseAmount, " & _
                               " m.SalAmount*(m.SalesRate-m.PurchaseRate) as ProfitLoss, "
                    If bankNature = 7 Then
                        strSql = strSql & " r.RegionDate"
                    ElseIf DBType = DataBaseTypeEnum.SQLServer Then
                        strSql = strSql & " convert(varchar,p.trndate,103) as RegionDate "
                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        strSql = strSql & " to_char(p.trndate,'dd/MM/yyyy') as RegionDate "
                    End If
                    strSql = strSql & " FROM CurrencyPurSaleMapping m " & _
                                " inner join currencypurchase p  on m.PurAuto = p.Auto " & _
                                " inner join currencysales s  on m.SalAuto = s.Auto " & _
                                " inner join currency c  on upper(C.code)  = upper(p.CurrencyCode) " & _
                                " inner join branchmaster b  on b.code = p.BranchCode "
                    If bankNature = 7 Then
                        strSql = strSql & " left outer join RegionDateMst r on r.englishdate = p.TrnDate "
                    End If
                    strSql = strSql & " where p.TrnDate >= '" & GetDateStringForSQL(FromDate, False) & _
                             "' and p.TrnDate <= '" & GetDateStringForSQL(ToDate, False) & "'" & _
                             " and upper(p.CurrencyCode) >= '" & FromCurrency.Trim.ToUpper & "'" & _
                             " and upper(p.CurrencyCode) <= '" & ToCurrency.Trim.ToUpper & "'" & _
                             "  and  p.BranchCode >= " & FromBranch & " and  p.BranchCode <= " & ToBranch & _
                             "  order by " & strOrderBy & "  "
                End If

                ' When the statement returns no rows, blnData becomes False and Nothing is
                ' returned instead of the loaded template; the Finally block still runs.
                dt = OpenDataTable(strSql, "", True)
                If dt.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If
                ' For Type 10 the same table also feeds the subreport that is looked up by the
                ' name FxPurSalesDetailSummary in the loaded template.
                If Type = 10 Then
                    objReport.m_Report.Subreports("FxPurSalesDetailSummary").Database.Tables(0).SetDataSource(dt)
                End If

                objReport.m_Report.Database.Tables(0).SetDataSource(dt)
                ' Each header field is found by object name and cast to TextObject. For example,
                ' userid " abc " and terminalid 5 give "User Id : abc/5", because Str(5) returns "
                ' 5" and Trim removes the leading space. The system date shown is mworkingdate,
                ' not the machine clock.
                CType(objReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                CType(objReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = ReportTitle
                CType(objReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = "User Id : " & Trim(userid) & "/" & Trim(Str(terminalid))
                CType(objReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & mworkingdate.ToString("dd/MM/yyyy")
            End If
            ' Also reached when GetReport returned False; in that case no query ran and blnData is
            ' still set True.
            blnData = True
            Return objReport.m_Report
        Catch ex As Exception
            ' Any failure is wrapped by LANVOVEXError with the method and module names and thrown on
            ' to the caller.
            Throw LANVOVEXError(ex, "GetPurchaseWiseReliasactionLossGainReport", g_modName, True)
        Finally
            ' Clearing the local reference does not affect the ReportDocument already handed back,
            ' because the Return value was evaluated before Finally ran.
            objReport = Nothing
        End Try
    End Function

#End Region

End Class
