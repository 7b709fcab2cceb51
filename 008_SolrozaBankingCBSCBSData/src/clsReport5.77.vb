' Builds four Crystal Reports documents for money-exchange activity over a date range. Each method
' loads a layout by numeric id through clsCallReport, builds one SQL string from fixed joins plus
' optional branch and currency filters, and fills a DataTable through OpenDataTable. It then logs
' the SQL, binds the table to the layout's first table and writes the header text objects. Outside
' the head office, pBranchid limits rows to that one branch, and each range filter that is applied
' also adds a segment to the title. Three reports group non-cancelled receipt/payment detail rows
' per branch, currency date and currency, while the excess/short report reads pool-account
' balances. Callers get the document with blndata True, or Nothing with blndata False when the
' query finds no rows.
Imports System.Data
Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions
Imports LanvovexCKBarcode128
Imports System.Drawing

Partial Public Class clsReport5
    Inherits clsCommon

#Region "Report_Header_Connection"
#End Region

    ''' <summary>
    ''' Builds the pool-account excess/short report over the date range, one row per account per
    ''' balance date, ordered by date then account.
    ''' </summary>
    Public Function GetMoneyExchangeExcessShort(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, ByVal pFromBranchCode As Integer, ByVal pToBranchCode As Integer, ByVal pFromCurrencyCode As String, _
                                     ByVal pToCurrencyCode As String, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, ByVal pBranchid As Integer) As ReportDocument
        Dim SQLSelect As String = ""
        Dim SqlOrderby As String = ""
        Dim dtReport As New DataTable
        Dim GetReport As New clsCallReport
        ' str collects one title segment for each range filter that is applied. With no branch or
        ' currency range it stays empty, so the title shows only the date range.
        Dim str As String = ""

        Try
            ' The layout is loaded by id. The query runs only when the load succeeds.
            If GetReport.GetReport(13617, RptFileTypeEnum.CrystalReports, True) Then
                ' A pool account is listed for a date when its closing balance, ignoring sign, is
                ' below the minimum or above the maximum. A missing limit counts as 0, so with no
                ' maximum any nonzero balance is an excess. For example, minbalance -1000 and
                ' closingbalance 500 gives 500 < 1000, so the row is shown.
                SQLSelect = "select  b.trndate, a.Acno, b.branchcode, bm.name, b.closingbalance, A.CurrencyCode, g.minbalance, g.maxbalance " & _
                               " from Accounts a, glpl  g, balances b, Branchmaster bm " & _
                               " where a.acno in (Select moneyexchangepoolacno from currency) and a.acno = g.acno and a.acno = b.acno  and b.branchcode = bm.code and (abs(b.closingbalance) < abs(" & _
                               GetIsNullForSQL() & "(g.minbalance,0)) " & _
                               " or abs(b.closingbalance) > abs(" & _
                               GetIsNullForSQL() & "(g.maxbalance,0)))" & _
                               " and bm.code <> " & _
                               CStr(HOBRANCHCODE) & _
                               IIf(pBranchid <> HOBRANCHCODE, " And bm.code = " & pBranchid, "") & _
                               " And b.trndate between '" & Stdate.ToString(SQLDATEFORMAT) & "' and '" & EnDate.ToString(SQLDATEFORMAT) & "'"


                ' The branch range applies only when both codes are positive and To >= From.
                ' Otherwise it is dropped without notice and left out of the title, so From 5 To 3
                ' lists every branch. It is ANDed with the pBranchid restriction, never a
                ' replacement for it.
                If pFromBranchCode > 0 And pToBranchCode > 0 Then
                    If pToBranchCode >= pFromBranchCode Then
                        ' The codes are integers, so they go into the SQL unquoted. BETWEEN is
                        ' inclusive, so From 3 To 5 keeps branches 3, 4 and 5.
                        SQLSelect = SQLSelect & " and b.BranchCode between " & pFromBranchCode & " and " & pToBranchCode & ""
                        ' Each segment starts with " |", which separates it from the date range
                        ' and from the next segment in the title.
                        str &= " |From Branch : " & pFromBranchCode.ToString & " To Branch : " & pToBranchCode.ToString
                    End If

                End If


                ' Both currency codes must be non-blank. They are trimmed, upper-cased and have
                ' quotes doubled before the inclusive string BETWEEN. The title shows them as
                ' typed.
                If pFromCurrencyCode.Trim <> "" AndAlso pToCurrencyCode.Trim <> "" Then
                    ' Unlike the branch range, no order check is made here. For example, " usd "
                    ' and "eur" become 'USD' and 'EUR', and BETWEEN 'USD' AND 'EUR' matches no row
                    ' because its low bound sorts after its high bound.
                    SQLSelect = SQLSelect & " and a.CurrencyCode between '" & pFromCurrencyCode.Trim().ToUpper.Replace("'", "''") & "' and '" & pToCurrencyCode.Trim().ToUpper.Replace("'", "''") & "'"
                    str &= " |From Currency : " & pFromCurrencyCode & " To Currency : " & pToCurrencyCode
                End If


                ' Only this report adds an ORDER BY. The three grouped reports leave row order to
                ' the database.
                SQLSelect = SQLSelect & " order by b.trndate, a.acno"
                ' The query is logged only after it runs, so a query that fails is not logged
                ' here.
                dtReport = OpenDataTable(SQLSelect, "", True)
                AddToLog("GetMoneyExchangeExcessShort", SQLSelect)

                ' With no rows the caller gets Nothing and blndata False. Callers must test
                ' blndata before printing.
                If dtReport.Rows.Count = 0 Then
                    blndata = False
                    ' The loaded layout is closed and disposed before Nothing is returned, because
                    ' the caller never receives a reference to it.
                    GetReport.m_Report.Close()
                    GetReport.m_Report.Dispose()
                    Return Nothing
                End If
            End If

            ' The DataTable is bound to the first table of the layout, so the layout's fields are
            ' matched against the selected column names. Renaming a column in the SELECT would
            ' leave that field empty.
            GetReport.m_Report.Database.Tables(0).SetDataSource(dtReport)

            ' Header fields are filled in order, and any error here is swallowed. A missing text
            ' object stops the later fields but the report is still returned.
            Try
                CType(GetReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader


                ' The title holds the date range plus any " |From ..." segments collected in str,
                ' in branch-then-currency order.
                CType(GetReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Cash Long and Cash Short Report From Date " & Stdate.ToString("dd/MM/yyyy") & " To " & EnDate.ToString("dd/MM/yyyy") & str
                ' User and terminal are joined with " / ", so user U and terminal 3 print as "User
                ' Id : U / 3".
                CType(GetReport.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                ' The stamp comes from the machine clock when the report is built, not from
                ' WorkingDate. HH:mm is 24-hour, so a quarter past two in the afternoon shows as
                ' 14:15.
                CType(GetReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " System Date :" & Today.ToString("dd/MM/yyyy") & " Time :" & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception

            End Try

            ' blndata is set True only after binding has succeeded. A failure while filling the
            ' header still reaches this line.
            blndata = True
            ' From here the caller holds the only reference to the document, so closing and
            ' disposing it falls to the caller.
            Return GetReport.m_Report


        Catch ex As Exception
            ' Errors are rethrown wrapped with the method and module name.
            Throw LANVOVEXError(ex, "GetMoneyExchangeExcessShort", g_modName, True)
        Finally
            ' Only the local references are cleared. The returned report document stays alive
            ' through the caller's reference.
            dtReport = Nothing
            GetReport = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the average buying and selling rate per branch, currency date and currency, from
    ''' non-cancelled receipt/payment rows.
    ''' </summary>
    Public Function GetMoneyExchangeAvgRate(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, ByVal pFromBranchCode As Integer, ByVal pToBranchCode As Integer, ByVal pFromCurrencyCode As String, _
                                     ByVal pToCurrencyCode As String, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, ByVal pBranchid As Integer) As ReportDocument
        Dim SQLSelect As String = ""
        Dim SqlOrderby As String = ""
        Dim dtReport As New DataTable
        Dim GetReport As New clsCallReport
        Dim str As String = ""

        Try
            ' Layout 13618 is the average-rate layout. The query below runs only when this load
            ' succeeds.
            If GetReport.GetReport(13618, RptFileTypeEnum.CrystalReports, True) Then
                ' Each CASE yields NULL for rows of the other type, and AVG skips NULLs. For
                ' example, buys at 3.0 and 3.2 and one sale at 3.5 give AvgBuy 3.1 and AvgSell
                ' 3.5, and a group with only buys gets AvgSell NULL. Rows with status 9 are left
                ' out, while a NULL status counts as 0 and is kept. A detail row matches its
                ' header on both currencydate and refno.
                SQLSelect = "select f.branchcode, br.name, f1.currencydate, f1.CurrencyCode, " & _
                               " avg(case when f1.rptype = 0 then f1.BuyingRate end)  as AvgBuy, " & _
                               " avg(case when f1.rptype = 1 then f1.SellingRate end) as AvgSell " & _
                               " from freceiptpaymentdet f1, BranchMaster br, freceiptpayment f  " & _
                               " left outer join users a on f.operator = a.code " & _
                               " left outer join users b on f.Supervisor = b.code " & _
                               " where  " & _
                                GetIsNullForSQL() & "(f.status,0) <> 9 and f.currencydate = f1.currencydate and f.refno = f1.refno and f.branchcode = br.code " & _
                               IIf(pBranchid <> HOBRANCHCODE, " And br.code = " & pBranchid, "") & _
                               " And f1.currencydate between '" & Stdate.ToString(SQLDATEFORMAT) & "' and '" & EnDate.ToString(SQLDATEFORMAT) & "'"


                ' The branch range follows the same rule as the excess/short report. Here it
                ' filters on the header's branch, f.BranchCode.
                If pFromBranchCode > 0 And pToBranchCode > 0 Then
                    If pToBranchCode >= pFromBranchCode Then
                        SQLSelect = SQLSelect & " and f.BranchCode between " & pFromBranchCode & " and " & pToBranchCode & ""
                        str &= " |From Branch : " & pFromBranchCode.ToString & " To Branch : " & pToBranchCode.ToString
                    End If

                End If


                ' The currency range filters on each detail line's currency code, so a single
                ' receipt can add lines to several currency groups.
                If pFromCurrencyCode.Trim <> "" AndAlso pToCurrencyCode.Trim <> "" Then
                    SQLSelect = SQLSelect & " and f1.CurrencyCode between '" & pFromCurrencyCode.Trim().ToUpper.Replace("'", "''") & "' and '" & pToCurrencyCode.Trim().ToUpper.Replace("'", "''") & "'"
                    str &= " |From Currency : " & pFromCurrencyCode & " To Currency : " & pToCurrencyCode
                End If


                ' Every selected non-aggregate column must be listed here, or the query fails.
                SQLSelect = SQLSelect & " group by f.branchcode, br.name, f1.currencydate, f1.CurrencyCode"
                dtReport = OpenDataTable(SQLSelect, "", True)
                ' As in the other reports, the SQL is logged only after OpenDataTable returns.
                AddToLog("GetMoneyExchangeAvgRate", SQLSelect)

                If dtReport.Rows.Count = 0 Then
                    ' With no rows the caller gets Nothing and blndata False, so the caller must
                    ' test blndata before using the result.
                    blndata = False
                    Return Nothing
                End If
            End If

            ' The grouped columns branchcode, name, currencydate and CurrencyCode, plus AvgBuy and
            ' AvgSell, are what the layout's fields bind to.
            GetReport.m_Report.Database.Tables(0).SetDataSource(dtReport)

            Try
                CType(GetReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader


                ' For example, 01/01 to 31/01 with branches 2 to 4 gives "Average Rate Report From
                ' Date 01/01/yyyy To 31/01/yyyy |From Branch : 2 To Branch : 4".
                CType(GetReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Average Rate Report From Date " & Stdate.ToString("dd/MM/yyyy") & " To " & EnDate.ToString("dd/MM/yyyy") & str
                CType(GetReport.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                CType(GetReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " System Date :" & Today.ToString("dd/MM/yyyy") & " Time :" & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception

            End Try

            blndata = True
            Return GetReport.m_Report


        Catch ex As Exception
            ' Errors are rethrown wrapped with this method's name and the module name.
            Throw LANVOVEXError(ex, "GetMoneyExchangeAvgRate", g_modName, True)
        Finally
            dtReport = Nothing
            GetReport = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the total commission per branch, currency date and currency, using the same filters
    ''' as the average-rate report.
    ''' </summary>
    Public Function GetMoneyExchangeCommission(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, ByVal pFromBranchCode As Integer, ByVal pToBranchCode As Integer, ByVal pFromCurrencyCode As String, _
                                     ByVal pToCurrencyCode As String, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, ByVal pBranchid As Integer) As ReportDocument
        Dim SQLSelect As String = ""
        Dim SqlOrderby As String = ""
        Dim dtReport As New DataTable
        Dim GetReport As New clsCallReport
        Dim str As String = ""

        Try
            ' Layout 13620 is the commission layout. Its filters and joins match the average-rate
            ' report, so the same rows are counted there and here.
            If GetReport.GetReport(13620, RptFileTypeEnum.CrystalReports, True) Then
                ' SUM skips NULL commissions, so values 10, 15 and NULL give 25. A group whose
                ' commissions are all NULL gets NULL rather than 0.
                SQLSelect = "select f.branchcode, br.name, f1.currencydate, f1.CurrencyCode, " & _
                               " sum(f1.Commission)  as Commission " & _
                               " from freceiptpaymentdet f1, BranchMaster br, freceiptpayment f  " & _
                               " left outer join users a on f.operator = a.code " & _
                               " left outer join users b on f.Supervisor = b.code " & _
                               " where " & _
                                GetIsNullForSQL() & "(f.status,0) <> 9 and f.currencydate = f1.currencydate and f.refno = f1.refno and f.branchcode = br.code " & _
                               IIf(pBranchid <> HOBRANCHCODE, " And br.code = " & pBranchid, "") & _
                               " And f1.currencydate between '" & Stdate.ToString(SQLDATEFORMAT) & "' and '" & EnDate.ToString(SQLDATEFORMAT) & "'"


                If pFromBranchCode > 0 And pToBranchCode > 0 Then
                    If pToBranchCode >= pFromBranchCode Then
                        ' The branch filter is on the header's branch code, the same column that
                        ' is grouped on.
                        SQLSelect = SQLSelect & " and f.BranchCode between " & pFromBranchCode & " and " & pToBranchCode & ""
                        str &= " |From Branch : " & pFromBranchCode.ToString & " To Branch : " & pToBranchCode.ToString
                    End If

                End If


                If pFromCurrencyCode.Trim <> "" AndAlso pToCurrencyCode.Trim <> "" Then
                    ' Codes are trimmed and upper-cased for the filter, but the title below keeps
                    ' them as the user typed them.
                    SQLSelect = SQLSelect & " and f1.CurrencyCode between '" & pFromCurrencyCode.Trim().ToUpper.Replace("'", "''") & "' and '" & pToCurrencyCode.Trim().ToUpper.Replace("'", "''") & "'"
                    str &= " |From Currency : " & pFromCurrencyCode & " To Currency : " & pToCurrencyCode
                End If


                ' The grouping matches the average-rate report, so the two reports have the same
                ' row keys.
                SQLSelect = SQLSelect & " group by f.branchcode, br.name, f1.currencydate, f1.CurrencyCode"
                dtReport = OpenDataTable(SQLSelect, "", True)
                AddToLog("GetMoneyExchangeCommission", SQLSelect)

                If dtReport.Rows.Count = 0 Then
                    blndata = False
                    ' The caller gets Nothing with blndata False when no row matches.
                    Return Nothing
                End If
            End If

            ' The table columns Commission, branchcode, name, currencydate and CurrencyCode feed
            ' the layout's fields.
            GetReport.m_Report.Database.Tables(0).SetDataSource(dtReport)

            Try
                CType(GetReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader


                ' The title starts with "Commission Report", followed by the date range and then
                ' any branch and currency segments, in that order.
                CType(GetReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Commission Report From Date " & Stdate.ToString("dd/MM/yyyy") & " To " & EnDate.ToString("dd/MM/yyyy") & str
                CType(GetReport.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                CType(GetReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " System Date :" & Today.ToString("dd/MM/yyyy") & " Time :" & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception

            End Try

            blndata = True
            Return GetReport.m_Report


        Catch ex As Exception
            ' Errors are rethrown wrapped with this method's name and the module name.
            Throw LANVOVEXError(ex, "GetMoneyExchangeCommission", g_modName, True)
        Finally
            dtReport = Nothing
            GetReport = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the total amount bought (rptype 0) and sold (rptype 1) per branch, currency date and
    ''' currency.
    ''' </summary>
    Public Function GetMoneyExchangeTotalBuySell(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, ByVal pFromBranchCode As Integer, ByVal pToBranchCode As Integer, ByVal pFromCurrencyCode As String, _
                                     ByVal pToCurrencyCode As String, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, ByVal pBranchid As Integer) As ReportDocument
        Dim SQLSelect As String = ""
        Dim SqlOrderby As String = ""
        Dim dtReport As New DataTable
        Dim GetReport As New clsCallReport
        Dim str As String = ""

        Try
            ' Layout 13621 is the buy/sell totals layout, and its title calls it the currency
            ' performance report.
            If GetReport.GetReport(13621, RptFileTypeEnum.CrystalReports, True) Then
                ' rptype is unqualified here, so it resolves to whichever joined table has that
                ' column. Adding an rptype column to another table in the FROM list would make the
                ' name ambiguous and the query would fail. For example, buys of 100 and 50 and a
                ' sale of 30 give Buy 150 and Sell 30. A group with no sales gets Sell NULL, and
                ' rows with any other rptype count in neither column.
                SQLSelect = "select f.branchcode, br.name, f1.currencydate, f1.CurrencyCode, " & _
                               " Sum( case when rptype = 0 then f1.Amount end)  as Buy , Sum( case when rptype = 1 then f1.Amount end)  as Sell " & _
                               " from freceiptpaymentdet f1, BranchMaster br, freceiptpayment f  " & _
                               " left outer join users a on f.operator = a.code " & _
                               " left outer join users b on f.Supervisor = b.code " & _
                               " where " & _
                                GetIsNullForSQL() & "(f.status,0) <> 9 and f.currencydate = f1.currencydate and f.refno = f1.refno and f.branchcode = br.code " & _
                               IIf(pBranchid <> HOBRANCHCODE, " And br.code = " & pBranchid, "") & _
                               " And f1.currencydate between '" & Stdate.ToString(SQLDATEFORMAT) & "' and '" & EnDate.ToString(SQLDATEFORMAT) & "'"


                If pFromBranchCode > 0 And pToBranchCode > 0 Then
                    If pToBranchCode >= pFromBranchCode Then
                        ' The branch range is applied to the header table's branch code, under the
                        ' same positive and ordered rule as the other reports.
                        SQLSelect = SQLSelect & " and f.BranchCode between " & pFromBranchCode & " and " & pToBranchCode & ""
                        str &= " |From Branch : " & pFromBranchCode.ToString & " To Branch : " & pToBranchCode.ToString
                    End If

                End If


                If pFromCurrencyCode.Trim <> "" AndAlso pToCurrencyCode.Trim <> "" Then
                    ' The currency range filters on the detail line's currency, the same column
                    ' that is grouped on.
                    SQLSelect = SQLSelect & " and f1.CurrencyCode between '" & pFromCurrencyCode.Trim().ToUpper.Replace("'", "''") & "' and '" & pToCurrencyCode.Trim().ToUpper.Replace("'", "''") & "'"
                    str &= " |From Currency : " & pFromCurrencyCode & " To Currency : " & pToCurrencyCode
                End If


                ' Every selected non-aggregate column must appear in this GROUP BY, or the
                ' database rejects the query.
                SQLSelect = SQLSelect & " group by f.branchcode, br.name, f1.currencydate, f1.CurrencyCode"
                dtReport = OpenDataTable(SQLSelect, "", True)
                ' The SQL is logged after it runs, so a query that fails is not logged here.
                AddToLog("GetMoneyExchangeTotalBuySell", SQLSelect)

                If dtReport.Rows.Count = 0 Then
                    blndata = False
                    ' Nothing is returned with blndata False when there are no rows.
                    Return Nothing
                End If
            End If

            ' Buy and Sell, together with the grouping columns, are the column names the layout's
            ' fields bind to.
            GetReport.m_Report.Database.Tables(0).SetDataSource(dtReport)

            Try
                CType(GetReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader


                ' The title starts with "Currency Performance Report", followed by the date range
                ' and then any branch and currency segments.
                CType(GetReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Currency Performance Report From Date " & Stdate.ToString("dd/MM/yyyy") & " To " & EnDate.ToString("dd/MM/yyyy") & str
                CType(GetReport.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                CType(GetReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " System Date :" & Today.ToString("dd/MM/yyyy") & " Time :" & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception

            End Try

            ' blndata becomes True even if filling the header failed above, because that error is
            ' swallowed.
            blndata = True
            Return GetReport.m_Report


        Catch ex As Exception
            ' Errors are rethrown wrapped with this method's name and the module name.
            Throw LANVOVEXError(ex, "GetMoneyExchangeTotalBuySell", g_modName, True)
        Finally
            dtReport = Nothing
            GetReport = Nothing
        End Try
    End Function


End Class
