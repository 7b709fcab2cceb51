' Turns pending cross-currency transactions and paid cash currency conversions into new rows for
' the CurrencyPurchase and CurrencySales tables, then flags the source rows so they are not picked
' up again. When CurrencySales is empty, it snapshots authorised MonthlyTransactions rows into
' tmpmonthly from the earliest pending trade date and joins against that snapshot. Otherwise it
' joins directly against Dailytransactions. Each fetched row is either queued to be flagged 9 or
' routed through AddRow into the purchase table, the sales table or both. Under FX policy type 2
' each non-base currency first needs a rate. No purchase, sales or flag write happens until every
' row has been routed.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports Solroza.CBS.Utilities
Imports Solroza.Banking.CBS.Enums
Imports System.Text
Imports Solroza.Banking.CBS.DataModels

Partial Public Class dFriTrans
    Inherits DataCommon

    ''' <summary>
    ''' Returns True when the run finishes or finds nothing to do, and False only when a rate is
    ''' missing. objErrorMessage comes back empty on success, holds a "no record" text when nothing
    ''' was fetched, or names the currency and trade date whose rate was missing. The early return
    ''' taken when no pending date exists leaves objErrorMessage as the caller passed it. Any
    ''' exception is logged and rethrown.
    ''' </summary>
    Function GetPurcahseSalesQueue(ByVal pWorkingDate As Object, ByRef objErrorMessage As String) As Boolean
        Dim drCurrency() As DataRow
        Dim rsCurrencyHistory As DataTable
        Dim rstCurrencyPurchase As New DataTable
        Dim rstCurrencySales As New DataTable
        Dim rstTrncrosscurrency As New DataTable
        Dim strBaseCurrency As String
        Dim strQuery As String

        ' Holds the CurrencySales row count. Zero selects the first-time path everywhere below:
        ' tmpmonthly, dated rate history, and rate lookups bounded by trade date.
        Dim dblTotDailyThere As Double = 0

        Dim iCnt As Integer
        ' Counts the rows queued for the skip flag, and UpdatedDailyAuto collects their DailyAuto
        ' values separated by commas.
        Dim lngTotalIndCash As Integer = 0
        Dim UpdatedDailyAuto As String = ""
        ' These two dates are paired with dblSalesAmount and dblPurchaseFCPaid. Each is set
        ' together with its rate and passed into AddRow alongside it.
        Dim objPrevApplCableRateDate As Object
        Dim objApplCableRateDate As Object
        ' Both rates keep their value from one row to the next. A row whose currency needs no
        ' lookup therefore reuses the rate set by the last row that did one, or 0 if none has.
        Dim dblPurchaseFCPaid As Double
        Dim dblSalesAmount As Double
        ' Defaults to 1 and is replaced by the FxPolicyParameter value. Only the value 2 turns on
        ' the rate lookups.
        Dim intFxPolicyType As Integer = 1

        ' The builder gathers one UPDATE statement per skipped row, separated by "^". The array
        ' receives them when the text is split after the purchase and sales writes.
        Dim arrSqlTrnCrossCurrencyUpdate() As String
        Dim sbSqlTrnCrossCurrencyUpdate As New System.Text.StringBuilder

        iCnt = 0

        dblPurchaseFCPaid = 0
        dblSalesAmount = 0

        Try

            strQuery = "Select count(*) from CurrencySales"
            ' A non-numeric result from the count counts as 0, so such a result also sends the run
            ' down the first-time path.
            dblTotDailyThere = IIf(IsNumeric(ExecuteScalar(strQuery, True)), ExecuteScalar(strQuery, True), 0)
            Call SaveErrorLog("1 >>   Start Process")

            If dblTotDailyThere = 0 Then

                ' A failed drop is ignored, so a missing tmpmonthly does not stop the snapshot
                ' below from being built again.
                Try
                    strQuery = "Drop table tmpmonthly"
                    ExecuteQuery(strQuery, True, 180)
                Catch exDrop As Exception
                End Try

                ' Finds the earliest trade date still unexported in either source table, treating
                ' a NULL export flag as 0. GetIsNullForSQL supplies the database-specific
                ' null-replacement function used throughout.
                strQuery = "SELECT min(TrnDate) from (  SELECT trndate FROM TrnCrossCurrency  where(" & GetIsNullForSQL() & "(ExportedInCurrPurSales, 0) = 0)  union  SELECT trndate FROM trncurrencyconversion  where " & GetIsNullForSQL() & "(ExportedInCurrPurSales,0) = 0) tab"
                Dim objMinTrnDate As Object = ExecuteScalar(strQuery, True)

                ' MIN over no rows gives NULL, which is not a date. In that case there is nothing
                ' pending, and the function reports success without building the snapshot.
                If IsDate(objMinTrnDate) = False Then
                    GetPurcahseSalesQueue = True
                    Exit Function
                End If

                ' SQL Server and Oracle need different syntax to create a table from a query. Both
                ' forms produce the same seven columns, and the WHERE clause below is appended to
                ' whichever form was chosen.
                If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                    strQuery = "select trndate,branchcode,auto,acno,scrollid,tdbatchnumber,CashierAuto  into tmpmonthly from MonthlyTransactions "
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    strQuery = "create table tmpmonthly as select trndate,branchcode,auto,acno,scrollid,tdbatchnumber,CashierAuto  from MonthlyTransactions "
                End If

                ' Limits the snapshot to rows on or after the earliest pending date whose Status
                ' is 0, Authorised is 1 and Type is below 26. The daily query applies the same
                ' three filters to Dailytransactions inline.
                strQuery = strQuery & " where TrnDate >= '" & GetDateStringForSQL(objMinTrnDate, False) & "' " & _
                                      " and " & GetIsNullForSQL() & "(Status,0) = 0 " & _
                                      " and " & GetIsNullForSQL() & "(Authorised,0) = 1 " & _
                                      " and " & GetIsNullForSQL() & "(Type,0) < 26"

                ExecuteQuery(strQuery, True, 180)

                If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                    ' The index covers the columns that the conversion join and the correlated
                    ' count below filter on. It is built on SQL Server only.
                    strQuery = "create nonclustered index ix_tmpmonthly on tmpmonthly(branchcode, trndate, scrollid, tdbatchnumber, cashierauto)"
                    ExecuteQuery(strQuery, True, 180)
                End If


                ' The first branch (SrNo 0) takes unexported cross-currency rows. It adds
                ' FxPolicyApplicable and AcNo from glpl, which become 0 when no glpl row matches.
                ' ToAcNo is the number of snapshot rows in the same batch and date with Acno below
                ' 9999000000000. The second branch (SrNo 1) takes unexported, paid conversions
                ' joined to the snapshot by cashier auto, batch and date. These rows get CrDr 3,
                ' FxPolicyApplicable 1, and BranchCode in the TransactionCode slot. The sort order
                ' places, within each date, all cross-currency rows before the conversions.
                strQuery = "select * from (  SELECT distinct " & GetIsNullForSQL() & "(g.FxPolicyApplicable,0) as FxPolicyApplicable,  0 as SrNo," & GetIsNullForSQL() & _
                           "(g.acno,0) as AcNo,t.DailyAuto,t.TrnDate,t.BranchCode,t.TransactionCode,t.TDBatchNumber, " & _
                           " t.ScrollID,t.CrDr,t.CurrencyCode,t.AcNoCurrencyCode,t.Amount,t.BuyingRate,t.SellingRate,t.CurrencyAmount, " & _
                           " " & GetIsNullForSQL() & "((select count(*) from tmpmonthly m  where m.TDBatchNumber = t.TDBatchNumber " & _
                           " and m.TrnDate = t.TrnDate and m.Acno < 9999000000000),0) as ToAcNo,t.DailyAuto as SrAuto " & _
                           " from trncrosscurrency t  left outer join glpl g on t.Acno = g.Acno  where " & GetIsNullForSQL() & "(t.ExportedInCurrPurSales,0) = 0 " & _
                           " and " & GetIsNullForSQL() & "(t.Status,0) <> 9  union All  SELECT distinct 1 as FxPolicyApplicable,1 as SrNo,d.Acno," & GetIsNullForSQL() & "(" & _
                           GetIsNullForSQL() & "(d.Auto,c.ReceiptCashierAuto),0) as DailyAuto, " & _
                           " c.TrnDate,c.BranchCode,c.BranchCode as TransactionCode, " & _
                           " c.TDBatchNumber,c.ScrollID,3 as CrDr,c.CurrencyCode,c.ToCurrencyCode as AcNoCurrencyCode, " & _
                           " c.ConvertAmount as Amount,c.CurrencyRate as BuyingRate,c.ToCurrencyRate  as SellingRate, " & _
                           " c.Amount as CurrencyAmount,0 as ToAcNo,c.Auto as SrAuto " & _
                           " from trncurrencyconversion c " & _
                           " inner join tmpmonthly d on d.CashierAuto = c.ReceiptCashierAuto " & _
                           " and d.TDBatchNumber = c.TDBatchNumber and d.TrnDate = c.TrnDate " & _
                           " where " & GetIsNullForSQL() & "(c.ExportedInCurrPurSales, 0) = 0 " & _
                           " and " & GetIsNullForSQL() & "(c.Status,0) <> 9 " & _
                           " and " & GetIsNullForSQL() & "(c.Paymentdone,0) = 1) tab " & _
                           " order by trndate,SrNo,SrAuto"

                Call SaveErrorLog("1.1 >>   First Time Process")
                Call SaveErrorLog(strQuery)

            Else
                ' Has the same column layout as the first-time query, so the routing loop handles
                ' both alike. Because no snapshot exists here, the Status, Authorised and Type
                ' filters are repeated on Dailytransactions in both the correlated count and the
                ' conversion join.
                strQuery = "select * from (  SELECT distinct " & GetIsNullForSQL() & "(g.FxPolicyApplicable,0) as FxPolicyApplicable,  0 as SrNo," & GetIsNullForSQL() & _
                            "(g.acno,0) as AcNo,t.DailyAuto,t.TrnDate,t.BranchCode,t.TransactionCode,t.TDBatchNumber, " & _
                            " t.ScrollID,t.CrDr,t.CurrencyCode,t.AcNoCurrencyCode,t.Amount,t.BuyingRate,t.SellingRate,t.CurrencyAmount, " & _
                            " " & GetIsNullForSQL() & "((select count(*) from Dailytransactions m  where m.TDBatchNumber = t.TDBatchNumber " & _
                            " and " & GetIsNullForSQL() & "(m.Status,0) = 0 " & _
                            " and " & GetIsNullForSQL() & "(m.Authorised,0) = 1 " & _
                            " and " & GetIsNullForSQL() & "(m.Type,0) < 26 " & _
                            " and m.TrnDate = t.TrnDate and m.Acno < 9999000000000),0) as ToAcNo,t.DailyAuto as SrAuto " & _
                            " from trncrosscurrency t  left outer join glpl g on t.Acno = g.Acno  where " & GetIsNullForSQL() & "(t.ExportedInCurrPurSales,0) = 0 " & _
                            " and " & GetIsNullForSQL() & "(t.Status,0) <> 9  union All  SELECT distinct 1 as FxPolicyApplicable,1 as SrNo,d.Acno," & GetIsNullForSQL() & "(" & _
                                  GetIsNullForSQL() & "(d.Auto,c.ReceiptCashierAuto),0) as DailyAuto, " & _
                            " c.TrnDate,c.BranchCode,c.BranchCode as TransactionCode, " & _
                            " c.TDBatchNumber,c.ScrollID,3 as CrDr,c.CurrencyCode,c.ToCurrencyCode as AcNoCurrencyCode, " & _
                            " c.ConvertAmount as Amount,c.CurrencyRate as BuyingRate,c.ToCurrencyRate  as SellingRate, " & _
                            " c.Amount as CurrencyAmount,0 as ToAcNo,c.Auto as SrAuto " & _
                            " from trncurrencyconversion c " & _
                            " Inner join Dailytransactions d on d.CashierAuto = c.ReceiptCashierAuto " & _
                            " and d.TDBatchNumber = c.TDBatchNumber and d.TrnDate = c.TrnDate " & _
                            " where " & GetIsNullForSQL() & "(c.ExportedInCurrPurSales, 0) = 0 " & _
                            " and " & GetIsNullForSQL() & "(c.Status,0) <> 9 " & _
                            " and " & GetIsNullForSQL() & "(d.Status,0) = 0 " & _
                            " and " & GetIsNullForSQL() & "(d.Authorised,0) = 1 " & _
                            " and " & GetIsNullForSQL() & "(d.Type,0) < 26 and " & _
                            GetIsNullForSQL() & "(c.Paymentdone,0) = 1) tab " & _
                            " order by trndate,SrNo,SrAuto "

                Call SaveErrorLog("1.1 >>   Daily Process")
                Call SaveErrorLog(strQuery)

            End If

            ' Every row fetched here is either queued for the skip flag or routed into at least
            ' one purchase or sales row by the loop below.
            rstTrncrosscurrency = OpenDataTable(strQuery, "TrnCrossCurrency", True)

            Call SaveErrorLog("2 >>   Open TrnCrossCurrney Table")
            Call SaveErrorLog("3 >>   Total Records : " & rstTrncrosscurrency.Rows.Count.ToString)

            If (rstTrncrosscurrency IsNot Nothing) AndAlso (rstTrncrosscurrency.Rows.Count > 0) Then

                Call SaveErrorLog("4 >>   Check Base Currency")
                strQuery = "Select Code from Currency where " & _
                           GetIsNullForSQL() & "(IsBaseCurrency,0) = 1"
                ' The base currency code is upper-cased once. The routing test further down
                ' upper-cases the row codes before comparing them with it.
                strBaseCurrency = ExecuteScalar(strQuery, True).ToString.ToUpper
                Call SaveErrorLog("4 >>   Base Currency : " & strBaseCurrency)

                Call SaveErrorLog("5 >>   Open Currency Purchase")
                ' The always-false condition returns no rows but carries the table's columns, so
                ' AddRow can build rows with the right schema for UpdateDataTable to write.
                strQuery = "Select * from currencypurchase where 1 = 2"
                rstCurrencyPurchase = OpenDataTable(strQuery, "currencypurchase", True)
                Call SaveErrorLog("6 >>   Currency Purchase")

                Call SaveErrorLog("7 >>   Open Currency Sales")
                strQuery = "Select * from CurrencySales where 1 = 2"
                rstCurrencySales = OpenDataTable(strQuery, "CurrencySales", True)
                Call SaveErrorLog("8 >>   Currency Sales")

                strQuery = "SELECT " & GetIsNullForSQL() & "(FxPolicyType,0) FROM FxPolicyParameter"
                ' A NULL policy type becomes 0 through the null function, which like 1 skips all
                ' rate lookups.
                intFxPolicyType = ExecuteScalar(strQuery, True)

                If intFxPolicyType = 2 Then
                    If dblTotDailyThere = 0 Then

                        ' On the first run, historical and current rates for every non-base
                        ' currency are combined. This lets each row pick the rate that was in
                        ' force on its own trade date.
                        strQuery = "select * from " & _
                                    "(" & _
                                    "SELECT Code,NotRate,ApplCableRateDate FROM CurrencyHistory " & _
                                    " where Code  <> '" & strBaseCurrency & "' "
                        strQuery = strQuery & " union all " & _
                                    " SELECT Code,NotRate,ApplCableRateDate FROM Currency " & _
                                    " where Code  <> '" & strBaseCurrency & "') tab " & _
                                    " order by Code,ApplCableRateDate"
                    Else
                        ' On daily runs only the current Currency rates are loaded, and the
                        ' per-row lookups ignore the trade date.
                        strQuery = "SELECT Code,NotRate,ApplCableRateDate FROM Currency " & _
                                    " where Code  <> '" & strBaseCurrency & "'  order by Code,ApplCableRateDate"
                    End If
                    rsCurrencyHistory = OpenDataTable(strQuery, "CurrencyHistory", True)
                End If

                For iCnt = 0 To rstTrncrosscurrency.Rows.Count - 1

                    ' A row is skipped only when it is a cross-currency row (SrNo 0) with AcNo
                    ' above 9999000000000, FxPolicyApplicable 0 and ToAcNo 0. For example, AcNo
                    ' 9999000000005 with ToAcNo 0 is queued, but the same row with ToAcNo 2 is
                    ' routed. A row with no glpl match has AcNo 0 and is never skipped.
                    If IIf(IsNumeric(rstTrncrosscurrency.Rows(iCnt).Item("AcNo")), rstTrncrosscurrency.Rows(iCnt).Item("AcNo"), 0) > 9999000000000 AndAlso _
                        IIf(IsNumeric(rstTrncrosscurrency.Rows(iCnt).Item("FxPolicyApplicable")), rstTrncrosscurrency.Rows(iCnt).Item("FxPolicyApplicable"), 0) = 0 AndAlso _
                        IIf(IsNumeric(rstTrncrosscurrency.Rows(iCnt).Item("ToAcNo")), rstTrncrosscurrency.Rows(iCnt).Item("ToAcNo"), 0) = 0 AndAlso _
                        IIf(IsNumeric(rstTrncrosscurrency.Rows(iCnt).Item("SrNo")), rstTrncrosscurrency.Rows(iCnt).Item("SrNo"), 0) = 0 Then
                        ' Update Condition

                        sbSqlTrnCrossCurrencyUpdate.Append("Update TrnCrossCurrency set ExportedInCurrPurSales = 9 " & _
                                                            " where DailyAuto = " & _
                                                            IIf(IsNumeric(rstTrncrosscurrency.Rows(iCnt).Item("DailyAuto")), rstTrncrosscurrency.Rows(iCnt).Item("DailyAuto"), 0) & " " & _
                                                            " and TrnDate = '" & GetDateStringForSQL(rstTrncrosscurrency.Rows(iCnt).Item("TrnDate"), False) & "'")
                        ' This statement has no ExportedInCurrPurSales filter. Because it runs
                        ' after the bulk update below, the row still ends up flagged 9 rather than
                        ' 1.
                        sbSqlTrnCrossCurrencyUpdate.Append("^")
                        lngTotalIndCash = lngTotalIndCash + 1
                        UpdatedDailyAuto = UpdatedDailyAuto & IIf(IsNumeric(rstTrncrosscurrency.Rows(iCnt).Item("DailyAuto")), rstTrncrosscurrency.Rows(iCnt).Item("DailyAuto"), 0) & ","

                    Else

                        ' Rates are looked up only for a side whose currency is not the base.
                        ' CurrencyCode fills dblPurchaseFCPaid, and AcNoCurrencyCode fills
                        ' dblSalesAmount.
                        If intFxPolicyType = 2 Then

                            If rstTrncrosscurrency.Rows(iCnt).Item("CurrencyCode") <> strBaseCurrency Then
                                If dblTotDailyThere = 0 Then
                                    ' Keeps only rates dated on or before the trade date, newest
                                    ' first, so element 0 is the rate in force that day. Example:
                                    ' with rates dated day 1 and day 10 and a trade on day 5, only
                                    ' the day 1 rate qualifies.
                                    drCurrency = rsCurrencyHistory.Select("Code = '" & rstTrncrosscurrency.Rows(iCnt).Item("CurrencyCode") & "' and ApplCableRateDate <= '" & CDate(rstTrncrosscurrency.Rows(iCnt).Item("TrnDate")) & "'", "ApplCableRateDate desc")
                                Else
                                    drCurrency = rsCurrencyHistory.Select("Code = '" & rstTrncrosscurrency.Rows(iCnt).Item("CurrencyCode") & "'")
                                End If

                                ' Stopping here needs no rollback for this run. Purchase, sales
                                ' and flag writes all come after the loop, so only tmpmonthly has
                                ' changed.
                                If drCurrency.Length = 0 Then
                                    objErrorMessage = "Rate Not Found For Currency : " & rstTrncrosscurrency.Rows(iCnt).Item("CurrencyCode") & " | Tran. Date : " & CStr(Format(CDate(rstTrncrosscurrency.Rows(iCnt).Item("TrnDate")), "dd/MM/yyyy"))
                                    GetPurcahseSalesQueue = False
                                    Exit Function
                                End If
                                ' A non-numeric NotRate becomes 0, and a zero rate is reported
                                ' exactly like a missing one.
                                dblPurchaseFCPaid = IIf(IsNumeric(drCurrency(0).Item("NotRate")), drCurrency(0).Item("NotRate"), 0)
                                If dblPurchaseFCPaid = 0 Then
                                    objErrorMessage = "Rate Not Found For Currency : " & rstTrncrosscurrency.Rows(iCnt).Item("CurrencyCode") & " | Tran. Date : " & CStr(Format(CDate(rstTrncrosscurrency.Rows(iCnt).Item("TrnDate")), "dd/MM/yyyy"))
                                    GetPurcahseSalesQueue = False
                                    Exit Function
                                End If
                                objApplCableRateDate = drCurrency(0).Item("ApplCableRateDate")
                            End If

                            ' This mirrors the CurrencyCode lookup for the account's currency. The
                            ' result goes into the sales rate and its date, which the sales-side
                            ' AddRow calls receive.
                            If rstTrncrosscurrency.Rows(iCnt).Item("AcNoCurrencyCode") <> strBaseCurrency Then

                                If dblTotDailyThere = 0 Then
                                    drCurrency = rsCurrencyHistory.Select("Code = '" & rstTrncrosscurrency.Rows(iCnt).Item("AcNoCurrencyCode") & "' and ApplCableRateDate <= '" & CDate(rstTrncrosscurrency.Rows(iCnt).Item("TrnDate")) & "'", "ApplCableRateDate desc")
                                Else
                                    drCurrency = rsCurrencyHistory.Select("Code = '" & rstTrncrosscurrency.Rows(iCnt).Item("AcNoCurrencyCode") & "'")
                                End If

                                If drCurrency.Length = 0 Then
                                    objErrorMessage = "Rate Not Found For Currency : " & rstTrncrosscurrency.Rows(iCnt).Item("AcNoCurrencyCode") & " | Tran. Date : " & CStr(Format(CDate(rstTrncrosscurrency.Rows(iCnt).Item("TrnDate")), "dd/MM/yyyy"))
                                    GetPurcahseSalesQueue = False
                                    Exit Function
                                End If
                                dblSalesAmount = IIf(IsNumeric(drCurrency(0).Item("NotRate")), drCurrency(0).Item("NotRate"), 0)
                                If dblSalesAmount = 0 Then
                                    objErrorMessage = "Rate Not Found For Currency : " & rstTrncrosscurrency.Rows(iCnt).Item("AcNoCurrencyCode") & " | Tran. Date : " & CStr(Format(CDate(rstTrncrosscurrency.Rows(iCnt).Item("TrnDate")), "dd/MM/yyyy"))
                                    GetPurcahseSalesQueue = False
                                    Exit Function
                                End If
                                objPrevApplCableRateDate = drCurrency(0).Item("ApplCableRateDate")
                            End If


                        End If

                        ' With one side in base currency, one row is written. When CurrencyCode is
                        ' the base, CrDr below 4 gives a sale of AcNoCurrencyCode, otherwise a
                        ' purchase. When AcNoCurrencyCode is the base, CrDr below 4 gives a
                        ' purchase of CurrencyCode, otherwise a sale. Conversions always have CrDr
                        ' 3, so they always take the first choice of each pair. The SrNo argument
                        ' becomes True only for conversion rows.
                        If rstTrncrosscurrency.Rows(iCnt).Item("CurrencyCode").ToString.ToUpper = strBaseCurrency Or rstTrncrosscurrency.Rows(iCnt).Item("AcNoCurrencyCode").ToString.ToUpper = strBaseCurrency Then
                            If rstTrncrosscurrency.Rows(iCnt).Item("CurrencyCode").ToString.ToUpper = strBaseCurrency Then
                                'Sales
                                If rstTrncrosscurrency.Rows(iCnt).Item("CrDr") < 4 Then
                                    ' Every AddRow call passes the foreign currency, its amount
                                    ' and a rate first, then the other currency, its rate and its
                                    ' amount. Sales calls put SellingRate first and purchase calls
                                    ' put BuyingRate first.
                                    AddRow(rstCurrencySales, rstTrncrosscurrency.Rows(iCnt).Item("DailyAuto"), rstTrncrosscurrency.Rows(iCnt).Item("TrnDate"), rstTrncrosscurrency.Rows(iCnt).Item("BranchCode"), rstTrncrosscurrency.Rows(iCnt).Item("TransactionCode"), rstTrncrosscurrency.Rows(iCnt).Item("TDBatchNumber"), rstTrncrosscurrency.Rows(iCnt).Item("ScrollID"), rstTrncrosscurrency.Rows(iCnt).Item("CrDr"), rstTrncrosscurrency.Rows(iCnt).Item("AcNoCurrencyCode"), rstTrncrosscurrency.Rows(iCnt).Item("Amount"), rstTrncrosscurrency.Rows(iCnt).Item("SellingRate"), rstTrncrosscurrency.Rows(iCnt).Item("CurrencyCode"), rstTrncrosscurrency.Rows(iCnt).Item("BuyingRate"), rstTrncrosscurrency.Rows(iCnt).Item("CurrencyAmount"), IIf(rstTrncrosscurrency.Rows(iCnt).Item("SrNo") = 1, True, False), intFxPolicyType, dblSalesAmount, objPrevApplCableRateDate, strBaseCurrency)
                                Else
                                    'Purchase
                                    AddRow(rstCurrencyPurchase, rstTrncrosscurrency.Rows(iCnt).Item("DailyAuto"), rstTrncrosscurrency.Rows(iCnt).Item("TrnDate"), rstTrncrosscurrency.Rows(iCnt).Item("BranchCode"), rstTrncrosscurrency.Rows(iCnt).Item("TransactionCode"), rstTrncrosscurrency.Rows(iCnt).Item("TDBatchNumber"), rstTrncrosscurrency.Rows(iCnt).Item("ScrollID"), rstTrncrosscurrency.Rows(iCnt).Item("CrDr"), rstTrncrosscurrency.Rows(iCnt).Item("AcNoCurrencyCode"), rstTrncrosscurrency.Rows(iCnt).Item("Amount"), rstTrncrosscurrency.Rows(iCnt).Item("BuyingRate"), rstTrncrosscurrency.Rows(iCnt).Item("CurrencyCode"), rstTrncrosscurrency.Rows(iCnt).Item("SellingRate"), rstTrncrosscurrency.Rows(iCnt).Item("CurrencyAmount"), IIf(rstTrncrosscurrency.Rows(iCnt).Item("SrNo") = 1, True, False), intFxPolicyType, dblSalesAmount, objPrevApplCableRateDate, strBaseCurrency)

                                End If

                            ElseIf rstTrncrosscurrency.Rows(iCnt).Item("AcNoCurrencyCode").ToString.ToUpper = strBaseCurrency Then
                                If rstTrncrosscurrency.Rows(iCnt).Item("CrDr") < 4 Then
                                    ' The foreign side here is CurrencyCode, so CurrencyAmount and
                                    ' the CurrencyCode rate pair (dblPurchaseFCPaid with
                                    ' objApplCableRateDate) are passed.
                                    AddRow(rstCurrencyPurchase, rstTrncrosscurrency.Rows(iCnt).Item("DailyAuto"), rstTrncrosscurrency.Rows(iCnt).Item("TrnDate"), rstTrncrosscurrency.Rows(iCnt).Item("BranchCode"), rstTrncrosscurrency.Rows(iCnt).Item("TransactionCode"), rstTrncrosscurrency.Rows(iCnt).Item("TDBatchNumber"), rstTrncrosscurrency.Rows(iCnt).Item("ScrollID"), rstTrncrosscurrency.Rows(iCnt).Item("CrDr"), rstTrncrosscurrency.Rows(iCnt).Item("CurrencyCode"), rstTrncrosscurrency.Rows(iCnt).Item("CurrencyAmount"), rstTrncrosscurrency.Rows(iCnt).Item("BuyingRate"), rstTrncrosscurrency.Rows(iCnt).Item("AcNoCurrencyCode"), rstTrncrosscurrency.Rows(iCnt).Item("SellingRate"), rstTrncrosscurrency.Rows(iCnt).Item("Amount"), IIf(rstTrncrosscurrency.Rows(iCnt).Item("SrNo") = 1, True, False), intFxPolicyType, dblPurchaseFCPaid, objApplCableRateDate, strBaseCurrency)
                                Else
                                    AddRow(rstCurrencySales, rstTrncrosscurrency.Rows(iCnt).Item("DailyAuto"), rstTrncrosscurrency.Rows(iCnt).Item("TrnDate"), rstTrncrosscurrency.Rows(iCnt).Item("BranchCode"), rstTrncrosscurrency.Rows(iCnt).Item("TransactionCode"), rstTrncrosscurrency.Rows(iCnt).Item("TDBatchNumber"), rstTrncrosscurrency.Rows(iCnt).Item("ScrollID"), rstTrncrosscurrency.Rows(iCnt).Item("CrDr"), rstTrncrosscurrency.Rows(iCnt).Item("CurrencyCode"), rstTrncrosscurrency.Rows(iCnt).Item("CurrencyAmount"), rstTrncrosscurrency.Rows(iCnt).Item("SellingRate"), rstTrncrosscurrency.Rows(iCnt).Item("AcNoCurrencyCode"), rstTrncrosscurrency.Rows(iCnt).Item("BuyingRate"), rstTrncrosscurrency.Rows(iCnt).Item("Amount"), IIf(rstTrncrosscurrency.Rows(iCnt).Item("SrNo") = 1, True, False), intFxPolicyType, dblPurchaseFCPaid, objApplCableRateDate, strBaseCurrency)

                                End If

                            End If
                        Else
                            ' base currency is neither the debit nor the credit currency
                            If rstTrncrosscurrency.Rows(iCnt).Item("CrDr") < 4 Then

                                ' With neither side in base currency, one source row yields two
                                ' rows: a purchase of one currency and a sale of the other. CrDr
                                ' decides which currency is bought.
                                If rstTrncrosscurrency.Rows(iCnt).Item("CurrencyCode") <> strBaseCurrency Then

                                    AddRow(rstCurrencyPurchase, rstTrncrosscurrency.Rows(iCnt).Item("DailyAuto"), rstTrncrosscurrency.Rows(iCnt).Item("TrnDate"), rstTrncrosscurrency.Rows(iCnt).Item("BranchCode"), rstTrncrosscurrency.Rows(iCnt).Item("TransactionCode"), rstTrncrosscurrency.Rows(iCnt).Item("TDBatchNumber"), rstTrncrosscurrency.Rows(iCnt).Item("ScrollID"), rstTrncrosscurrency.Rows(iCnt).Item("CrDr"), rstTrncrosscurrency.Rows(iCnt).Item("CurrencyCode"), rstTrncrosscurrency.Rows(iCnt).Item("CurrencyAmount"), rstTrncrosscurrency.Rows(iCnt).Item("BuyingRate"), rstTrncrosscurrency.Rows(iCnt).Item("AcNoCurrencyCode"), rstTrncrosscurrency.Rows(iCnt).Item("SellingRate"), rstTrncrosscurrency.Rows(iCnt).Item("Amount"), IIf(rstTrncrosscurrency.Rows(iCnt).Item("SrNo") = 1, True, False), intFxPolicyType, dblPurchaseFCPaid, objApplCableRateDate, strBaseCurrency)

                                End If
                                If rstTrncrosscurrency.Rows(iCnt).Item("AcNoCurrencyCode") <> strBaseCurrency Then

                                    AddRow(rstCurrencySales, rstTrncrosscurrency.Rows(iCnt).Item("DailyAuto"), rstTrncrosscurrency.Rows(iCnt).Item("TrnDate"), rstTrncrosscurrency.Rows(iCnt).Item("BranchCode"), rstTrncrosscurrency.Rows(iCnt).Item("TransactionCode"), rstTrncrosscurrency.Rows(iCnt).Item("TDBatchNumber"), rstTrncrosscurrency.Rows(iCnt).Item("ScrollID"), rstTrncrosscurrency.Rows(iCnt).Item("CrDr"), rstTrncrosscurrency.Rows(iCnt).Item("AcNoCurrencyCode"), rstTrncrosscurrency.Rows(iCnt).Item("Amount"), rstTrncrosscurrency.Rows(iCnt).Item("SellingRate"), rstTrncrosscurrency.Rows(iCnt).Item("CurrencyCode"), rstTrncrosscurrency.Rows(iCnt).Item("BuyingRate"), rstTrncrosscurrency.Rows(iCnt).Item("CurrencyAmount"), IIf(rstTrncrosscurrency.Rows(iCnt).Item("SrNo") = 1, True, False), intFxPolicyType, dblSalesAmount, objPrevApplCableRateDate, strBaseCurrency)
                                End If
                            Else


                                ' For CrDr 4 and above the roles swap. AcNoCurrencyCode is
                                ' purchased with the sales rate pair, and CurrencyCode is sold
                                ' with the purchase rate pair.
                                If rstTrncrosscurrency.Rows(iCnt).Item("AcNoCurrencyCode") <> strBaseCurrency Then

                                    AddRow(rstCurrencyPurchase, rstTrncrosscurrency.Rows(iCnt).Item("DailyAuto"), rstTrncrosscurrency.Rows(iCnt).Item("TrnDate"), rstTrncrosscurrency.Rows(iCnt).Item("BranchCode"), rstTrncrosscurrency.Rows(iCnt).Item("TransactionCode"), rstTrncrosscurrency.Rows(iCnt).Item("TDBatchNumber"), rstTrncrosscurrency.Rows(iCnt).Item("ScrollID"), rstTrncrosscurrency.Rows(iCnt).Item("CrDr"), rstTrncrosscurrency.Rows(iCnt).Item("AcNoCurrencyCode"), rstTrncrosscurrency.Rows(iCnt).Item("Amount"), rstTrncrosscurrency.Rows(iCnt).Item("BuyingRate"), rstTrncrosscurrency.Rows(iCnt).Item("CurrencyCode"), rstTrncrosscurrency.Rows(iCnt).Item("SellingRate"), rstTrncrosscurrency.Rows(iCnt).Item("CurrencyAmount"), IIf(rstTrncrosscurrency.Rows(iCnt).Item("SrNo") = 1, True, False), intFxPolicyType, dblSalesAmount, objPrevApplCableRateDate, strBaseCurrency)
                                End If
                                If rstTrncrosscurrency.Rows(iCnt).Item("CurrencyCode") <> strBaseCurrency Then

                                    AddRow(rstCurrencySales, rstTrncrosscurrency.Rows(iCnt).Item("DailyAuto"), rstTrncrosscurrency.Rows(iCnt).Item("TrnDate"), rstTrncrosscurrency.Rows(iCnt).Item("BranchCode"), rstTrncrosscurrency.Rows(iCnt).Item("TransactionCode"), rstTrncrosscurrency.Rows(iCnt).Item("TDBatchNumber"), rstTrncrosscurrency.Rows(iCnt).Item("ScrollID"), rstTrncrosscurrency.Rows(iCnt).Item("CrDr"), rstTrncrosscurrency.Rows(iCnt).Item("CurrencyCode"), rstTrncrosscurrency.Rows(iCnt).Item("CurrencyAmount"), rstTrncrosscurrency.Rows(iCnt).Item("SellingRate"), rstTrncrosscurrency.Rows(iCnt).Item("AcNoCurrencyCode"), rstTrncrosscurrency.Rows(iCnt).Item("BuyingRate"), rstTrncrosscurrency.Rows(iCnt).Item("Amount"), IIf(rstTrncrosscurrency.Rows(iCnt).Item("SrNo") = 1, True, False), intFxPolicyType, dblPurchaseFCPaid, objApplCableRateDate, strBaseCurrency)
                                End If
                            End If
                        End If
                    End If
                Next

                Call SaveErrorLog("9 >>   Complete Purchase & Sales Table Generation")
                Call SaveErrorLog("10 >>  Start Updating Currency Purchase Table")
                Call SaveErrorLog("11 >>  Total Purchase Records : " & rstCurrencyPurchase.Rows.Count.ToString)
                ' Each table is renamed to its target before UpdateDataTable runs. Purchases are
                ' written before sales, and both are written before any source row is flagged.
                rstCurrencyPurchase.TableName = "currencypurchase"
                UpdateDataTable(rstCurrencyPurchase)
                Call SaveErrorLog("12 >>  Complete Updating Currency Purchase Table")

                Call SaveErrorLog("13 >>  Start Updating Currency Sales Table")
                Call SaveErrorLog("14 >>  Total Sales Records : " & rstCurrencySales.Rows.Count.ToString)
                rstCurrencySales.TableName = "CurrencySales"
                UpdateDataTable(rstCurrencySales)
                Call SaveErrorLog("15 >>  Complete Updating Currency Sales Table")

                Call SaveErrorLog("16 >>  Start Updating TrnCrossCurrency Table")
                Call SaveErrorLog("17 >>  Total TrnCrossCurrency Records : " & rstCurrencyPurchase.Rows.Count.ToString)

                ' Marks every pending cross-currency row whose Status is not 9, including the rows
                ' just routed and the rows skipped above.
                strQuery = "Update trncrosscurrency set ExportedInCurrPurSales = 1 " & _
                            " where " & GetIsNullForSQL() & "(ExportedInCurrPurSales,0) = 0 " & _
                            " and " & GetIsNullForSQL() & "(Status,0) <> 9 "
                ' Marks every pending cross-currency row whose Status is not 9 as 1.
                ExecuteQuery(strQuery, True, 180)


                ' The trailing "^" leaves an empty final element, which the blank-text test below
                ' skips.
                arrSqlTrnCrossCurrencyUpdate = (sbSqlTrnCrossCurrencyUpdate.ToString).Split("^")

                For iCnt = 0 To arrSqlTrnCrossCurrencyUpdate.Length - 1
                    If arrSqlTrnCrossCurrencyUpdate(iCnt) Is Nothing Then
                        Exit For
                    ElseIf arrSqlTrnCrossCurrencyUpdate(iCnt).ToString.Trim <> "" Then
                        ' Each queued statement runs separately with the same 180 timeout used for
                        ' the other statements.
                        ExecuteQuery(arrSqlTrnCrossCurrencyUpdate(iCnt).ToString, True, 180)
                    End If
                Next


                ' Only the cash conversions selected above (SrNo 1) are marked, matched by Auto,
                ' BranchCode and TrnDate.
                For iCnt = 0 To rstTrncrosscurrency.Rows.Count - 1
                    If IIf(IsNumeric(rstTrncrosscurrency.Rows(iCnt).Item("SrNo")), rstTrncrosscurrency.Rows(iCnt).Item("SrNo"), 0) = 1 Then
                        ' The ExportedInCurrPurSales = 0 filter means a conversion that appears
                        ' more than once in the result is flagged only on its first match. Later
                        ' updates for it change nothing.
                        strQuery = "Update trncurrencyconversion set ExportedInCurrPurSales = 1 " & _
                                    " where " & GetIsNullForSQL() & "(ExportedInCurrPurSales,0) = 0 " & _
                                    " and Auto = " & IIf(IsNumeric(rstTrncrosscurrency.Rows(iCnt).Item("SrAuto")), rstTrncrosscurrency.Rows(iCnt).Item("SrAuto"), 0) & " " & _
                                    " and BranchCode = " & IIf(IsNumeric(rstTrncrosscurrency.Rows(iCnt).Item("BranchCode")), rstTrncrosscurrency.Rows(iCnt).Item("BranchCode"), 0) & " " & _
                                    " and TrnDate = '" & GetDateStringForSQL(rstTrncrosscurrency.Rows(iCnt).Item("TrnDate"), False) & "'"
                        ExecuteQuery(strQuery, True, 180)
                    End If
                Next

                Call SaveErrorLog("18 >>  Complete Updating TrnCrossCurrency Table")

                objErrorMessage = ""
            Else
                ' The function still returns True here, so a caller can tell this case apart from
                ' a finished run only by the message.
                objErrorMessage = "There is no Record to Process"
            End If
            GetPurcahseSalesQueue = True

        Catch ex As Exception
            ' The message is written to the log before the exception is passed to LANVOVEXError
            ' with the method and module names, and whatever that call returns is thrown.
            Call SaveErrorLog("99 >>   " & ex.Message.ToString)
            Throw LANVOVEXError(ex, "GetPurcahseSalesQueue", gModuleName, True)
        Finally
            rstCurrencyPurchase = Nothing
            rstCurrencySales = Nothing
            rstTrncrosscurrency = Nothing
            sbSqlTrnCrossCurrencyUpdate = Nothing
            arrSqlTrnCrossCurrencyUpdate = Nothing
            ' CurrencyHistory is loaded only under policy type 2, so it is cleared and disposed
            ' only when it was actually created.
            If rsCurrencyHistory IsNot Nothing Then
                rsCurrencyHistory.Rows.Clear()
                rsCurrencyHistory.Dispose()
                rsCurrencyHistory = Nothing
            End If
        End Try

    End Function

End Class
