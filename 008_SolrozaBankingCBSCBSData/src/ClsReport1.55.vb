' Builds SQL for banking reports, runs it through OpenDataTable and, for the public methods, binds
' the rows to a Crystal Reports document loaded by clsCallReport.GetReport. ShowMonthlyTurnoverGB
' fills a caller's DataTable with accounts whose period credits or debits, scaled by the currency
' rate, exceed the customer's declared annual income or turnover. The report methods set text
' objects on m_Report and its first table's data source, and report through the ByRef flag whether
' rows were found. A branch code equal to HOBRANCHCODE lifts the single-branch restriction. Errors
' are wrapped by LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On

Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.DBConnection
Imports Solroza.Banking.CBS.Utility

Partial Public Class ClsReport1
    Inherits clsCommon


#Region "Error Handling Property"


#End Region


    ''' <summary>
    ''' Returns True only when the query yields at least one row, and dtTurn is replaced by the
    ''' fetched table. pCrdr 0 tests credits, 1 tests debits, and any other value flags an account
    ''' if either side exceeds its threshold.
    ''' </summary>
    Private Function ShowMonthlyTurnoverGB(ByRef dtTurn As DataTable, ByVal currencyCode As String, ByVal mStartAcType As Integer, ByRef mEndAcType As Integer, ByVal mStartDate As Date, ByVal mEndDate As Date, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, Optional ByVal pCrdr As Int16 = 0) As Boolean
        Dim pStr As New System.Text.StringBuilder
        Dim strDate As String
        Dim strEndDate As String
        Dim isnullok As String
        Dim trntable As String
        Dim acfilter As String
        Dim brFilter As New Text.StringBuilder
        strDate = ""
        strEndDate = ""
        isnullok = ""
        trntable = ""
        acfilter = ""
        Try
            ShowMonthlyTurnoverGB = False
            ' Both date strings feed the transaction-table filters and the closed-account test
            ' below. The end date is formatted again inside the balance subqueries.
            strDate = GetDateStringForSQL(mStartDate, False)
            strEndDate = GetDateStringForSQL(mEndDate, False)
            ' isnullok holds the database-specific null-replacement function name, written
            ' directly before "(column,0)" in the SQL.
            isnullok = GetIsNullForSQL()
            'generate branch filter
            If mBranchCode <> HOBRANCHCODE Then
                ' Each fragment starts with " and" because brFilter is appended right after a
                ' join's ON condition. The same text is reused in every transaction subquery and
                ' in the main accounts join, so all of them must alias accounts as "a".
                brFilter.Append(" and a.branchcode=" & mBranchCode)
            End If
            'Generating Currency Filter
            If currencyCode.Trim.ToUpper <> "ALL" Then
                ' Single quotes are doubled so the currency code stays a valid SQL literal.
                brFilter.Append(" and a.currencycode='" & currencyCode.Trim.ToUpper.Replace("'", "''") & "'")
            End If
            'Generate Account Type Filter
            brFilter.Append(" and a.actype between " & mStartAcType & " and " & mEndAcType)
            'Generate Transaction Table for period
            If mStartDate = mEndDate AndAlso mStartDate = mWorkingDate Then
                'Take Daily Transactions
                trntable = " (select m.acno,m.actype,m.crdr,m.amount,m.status,m.authorised,m.trndate from DailyTransactions  m inner join accounts a on m.acno=a.acno " & brFilter.ToString & " and m.status=0 and m.authorised=1 and m.trndate between '" & strDate & "' and '" & strEndDate & "')"
            ElseIf mStartDate <> mWorkingDate AndAlso mEndDate = mWorkingDate AndAlso mStartDate.Month = mEndDate.Month AndAlso mStartDate.Year = mEndDate.Year Then
                'take monthly & daily transactions
                trntable = " (select m.acno,m.actype,m.crdr,m.amount,m.status,m.authorised,m.trndate from " & GetTrnMonthTableName(mStartDate, True) & " m inner join accounts a on m.acno=a.acno " & brFilter.ToString & " and m.status=0 and m.authorised=1 and m.trndate between '" & strDate & "' and '" & strEndDate & "' " & _
                           " union all select m.acno,m.actype,m.crdr,m.amount,m.status,m.authorised,m.trndate from DailyTransactions  m inner join accounts a on m.acno=a.acno " & brFilter.ToString & " and m.status=0 and m.authorised=1 and m.trndate between '" & strDate & "' and '" & strEndDate & "' )"
            ElseIf mStartDate <> mWorkingDate AndAlso mEndDate <> mWorkingDate AndAlso mStartDate.Month = mEndDate.Month AndAlso mStartDate.Year = mEndDate.Year Then
                'Take Monthly Transactions
                trntable = " (select m.acno,m.actype,m.crdr,m.amount,m.status,m.authorised,m.trndate from " & GetTrnMonthTableName(mStartDate, True) & "  m inner join accounts a on m.acno=a.acno " & brFilter.ToString & " and m.status=0 and m.authorised=1 and m.trndate between '" & strDate & "' and '" & strEndDate & "')"
            ElseIf (mStartDate.Month <> mEndDate.Month OrElse mStartDate.Year <> mEndDate.Year) AndAlso mEndDate = mWorkingDate Then
                ' A period that spans months and ends on the working date reads the consolidated
                ' MonthlyTransactions plus DailyTransactions. Both halves use the same date range.
                trntable = " (select m.acno,m.actype,m.crdr,m.amount,m.status,m.authorised,m.trndate from MonthlyTransactions  m inner join accounts a on m.acno=a.acno " & brFilter.ToString & " and m.status=0 and m.authorised=1 and m.trndate between '" & strDate & "' and '" & strEndDate & "' " & _
                           " union all select m.acno,m.actype,m.crdr,m.amount,m.status,m.authorised,m.trndate from DailyTransactions  m inner join accounts a on m.acno=a.acno " & brFilter.ToString & " and m.status=0 and m.authorised=1 and m.trndate between '" & strDate & "' and '" & strEndDate & "' )"
            Else
                ' The fallback reads MonthlyTransactions alone. For example, 10 Mar to 5 Apr with
                ' working date 20 Apr lands here. So does a range that starts on the working date
                ' but ends on a different day.
                trntable = " (select m.acno,m.actype,m.crdr,m.amount,m.status,m.authorised,m.trndate from MonthlyTransactions  m inner join accounts a on m.acno=a.acno " & brFilter.ToString & " and m.status=0 and m.authorised=1 and m.trndate between '" & strDate & "' and '" & strEndDate & "')"
            End If
            'Generating Query
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle only: inline1 holds the balances row dated exactly on the end date, and
                ' inline2 holds later rows ordered by date. The clgBalance expression below draws
                ' on both.
                pStr.Append(" with inline1 as (SELECT acno,branchcode,closingBalance FROM balances Where trndate='" & GetDateStringForSQL(mEndDate, False) & "'),   ")
                pStr.Append(" inline2 as (SELECT acno,branchcode,openingbalance FROM balances Where trndate > '" & GetDateStringForSQL(mEndDate, False) & "' order by trndate)  ")
            End If
            ' Customers of basetype 1, 2 or 5 are measured against annualincome and its currency,
            ' and the rest against turnover. Both choices come back under the annualincome column
            ' names.
            pStr.Append(" select a.branchcode,bm.name brName,a.acno,a.name,a.actype,ac.AlphaCode,A.Currencycode,crAmount,drAmount,case when c.basetype in (1,2,5) then c.annualincome else c.turnover end annualincome,turnoverFreq,case when c.basetype in (1,2,5) then c.AnnualIncomeCurrency else c.turnovercurrency end AnnualIncomeCurrency,  ")
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle fallback order for the balance: the closing balance on the end date, else
                ' the first opening balance after it (rownum<2 keeps one row), else
                ' accountmaster.clearbalance, else 0.
                pStr.Append(" nvl((select nvl((select closingBalance from inline1 where inline1.acno=a.acno and inline1.branchcode=a.branchcode), nvl((select openingbalance from inline2 where inline2.acno=a.acno and inline2.branchcode=a.branchcode and rownum<2),(select clearbalance from accountmaster where acno=a.acno))) from dual),0) clgBalance ")
            Else
                ' Non-Oracle order: the earliest opening balance after the end date, else the
                ' latest closing balance on or before it, else accountmaster.clearbalance, else 0.
                pStr.Append(" isnull((select isnull((select top 1 openingbalance from balances where acno=a.acno and trndate>'" & GetDateStringForSQL(mEndDate, False) & "' order by trndate), isnull((select top 1 closingbalance from balances where acno=a.acno and trndate<='" & GetDateStringForSQL(mEndDate, False) & "' order by trndate desc),(select clearbalance from accountmaster where acno=a.acno)))),0) clgBalance ")
            End If
            ' Account type is matched on both code and currency, because the same type code can
            ' exist once per currency.
            pStr.Append(" from accounts a inner join accounttype ac on a.actype = ac.code and a.CurrencyCode = ac.CurrencyCode " & brFilter.ToString)
            ' Closed accounts (status 9) stay in only if they closed on or after the period start,
            ' so they still show activity from before closing.
            pStr.Append(" and (" & isnullok & "(a.status,0)<>9 OR (" & isnullok & "(a.status,0)=9 and a.ClosingDate>='" & strDate & "')) ")
            pStr.Append(" inner join branchMaster BM on a.branchcode = BM.Code ")
            ' Only customers with a positive threshold in the field that matches their basetype
            ' are kept. This keeps the later comparisons away from zero or null limits.
            pStr.Append(" inner join customer c on a.customernumber = c.code and ((c.basetype in (1,2,5) and " & isnullok & "(c.annualincome,0) > 0) or (c.basetype in (3,4,6) and " & isnullok & "(c.turnover,0) > 0)) ")
            pStr.Append(" inner join Currency c1 on a.currencycode = c1.code ")
            ' The derived table trn gives one row per account, with the period's total credits and
            ' total debits.
            pStr.Append(" inner join ( select acno,sum(cramount) cramount,sum(drAmount) drAmount from ")
            ' Rows with crdr below 4 count as credits, and rows with crdr above 3 as debits. Each
            ' branch fills its own column and puts 0 in the other.
            pStr.Append(" (select acno,sum(amount) cramount,0 drAmount from " & trntable & " temp1 where crdr < 4 group by acno ")
            ' After the union an account can have both a credit row and a debit row. The outer
            ' group by sums them into one row per acno.
            pStr.Append(" union select acno,0 crAmount,sum(amount) dramount from " & trntable & " temp2 where crdr > 3 group by acno) trnTrmp group by acno ")
            If pCrdr = 0 Then
                ' Credits are converted through c1.notrate before the comparison. With credits of
                ' 500000, notrate 1.0 and annual income 400000, 500000 > 400000, so the account is
                ' listed.
                pStr.Append(" ) trn on a.acno = trn.acno and " & _
                " ( " & _
                " (c.basetype in (1,2,5) and trn.crAmount*c1.notrate > c.annualincome) " & _
                " or (c.basetype in (3,4,6) and trn.crAmount*c1.notrate > c.turnover) " & _
                " ) ")
            ElseIf pCrdr = 1 Then
                ' The same test as above, applied to debits instead of credits.
                pStr.Append(" ) trn on a.acno = trn.acno and " & _
               " ( " & _
               " (c.basetype in (1,2,5) and trn.drAmount*c1.notrate > c.annualincome) " & _
               " or (c.basetype in (3,4,6) and trn.drAmount*c1.notrate > c.turnover) " & _
               " ) ")
            Else
                ' An account qualifies if either its credits or its debits, after conversion,
                ' exceed its threshold.
                pStr.Append(" ) trn on a.acno = trn.acno and " & _
                " ( " & _
                " (c.basetype in (1,2,5) and trn.crAmount*c1.notrate > c.annualincome) " & _
                " or (c.basetype in (3,4,6) and trn.crAmount*c1.notrate > c.turnover) " & _
                " or (c.basetype in (1,2,5) and trn.drAmount*c1.notrate > c.annualincome) " & _
                " or (c.basetype in (3,4,6) and trn.drAmount*c1.notrate > c.turnover) " & _
                " ) ")
            End If
            pStr.Append(" order by a.acno  ")
            ' The full SQL is logged before execution, so a failing query can be read back from
            ' the log.
            AddToLog("ShowMonthlyTurnoverGB", pStr.ToString)
            ' If OpenDataTable returns Nothing, the result stays False as set at the top of the
            ' Try.
            dtTurn = OpenDataTable(pStr.ToString, "", True)
            If Not IsNothing(dtTurn) Then
                If dtTurn.Rows.Count > 0 Then
                    ShowMonthlyTurnoverGB = True
                Else
                    ShowMonthlyTurnoverGB = False
                End If
            End If
        Catch ex As Exception
            ' The wrapped exception replaces the original, so callers see the failure rather than
            ' a False result.
            Throw LANVOVEXError(ex, "ShowMonthlyTurnOVerGB", g_modName, True)
        Finally
            pStr = Nothing : brFilter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads report 13473 and binds all vendors whose status is not 9. Returns Nothing with blnData
    ''' False when nothing is found.
    ''' </summary>
    Public Function GetVendorMasterReport(ByRef blnData As Boolean, ByVal mworkingdate As Date, ByVal mbranchcode As Integer, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim pStr As New StringBuilder
        Dim dtCurRep As New DataTable
        Dim objCallReport As New clsCallReport
        Try
            If objCallReport.GetReport(13473, EnumClass.RptFileTypeEnum.RPT, True) Then
                ' The distinct subquery reduces OthPayTaxPattern to one row per pattern number and
                ' description. The left join keeps vendors that have no default tax pattern.
                pStr.Append(" select " & dbHelper.GetFieldNames("VendorMaster", "v") & _
                            ",p.PatternDesc " & _
                            " from VendorMaster v left outer join " & _
                            "     (select distinct patternno,patterndesc from OthPayTaxPattern ) p " & _
                            " on v.DefaultTaxPattern = p.PatternNo where " & GetIsNullForSQL() & "(v.status,0) <> 9 ")
                dtCurRep = OpenDataTable(pStr.ToString, "", True)
            End If

            ' Logging runs even when GetReport failed and pStr is still empty.
            AddToLog("GetVendorMasterReport", pStr.ToString)
            ' If GetReport failed, dtCurRep is still the empty table created above, so this check
            ' also handles a missing template.
            If dtCurRep.Rows.Count = 0 Then
                blnData = False : Return Nothing
            End If

            'Fill Main Report

            CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Vendor Master Register As On Date " & mworkingdate.ToString("dd/MM/yyyy")
            ' The report header text comes from gStrRepHeader.
            CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = userid & " / " & terminalid
            ' The time stamp comes from the local clock, not from the banking working date.
            CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")

            ' Only the first table of the report receives data, so the template must expect the
            ' query's column set.
            objCallReport.m_Report.Database.Tables(0).SetDataSource(dtCurRep)
            blnData = True : Return objCallReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetVendorMasterReport", g_modName, True)
        Finally
            ' pStr is cleared on every exit, including the early Return Nothing and the error
            ' path.
            If pStr IsNot Nothing Then
                pStr.Length = 0 : pStr = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reports the time between a cash-deposit scroll entry and its posted transaction, filtered by
    ''' date, branch and cashier ranges.
    ''' </summary>
    Public Function GetCashDepositTellerService(ByRef blnData As Boolean, ByVal fromDate As Date, _
                                                    ByVal toDate As Date, ByVal fromBranchID As Long, ByVal toBranchId As Long, ByVal fromUser As Long, ByVal toUser As Long, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim pStr As New StringBuilder
        Dim dtCurRep As New DataTable
        Dim objCallReport As New clsCallReport
        Dim reportid As Integer
        Dim strDailytrn As String = ""
        Try
            ' Head office uses the summary layout 13547, and a branch uses 13545 restricted to its
            ' own code.
            If mbranchcode = HOBRANCHCODE Then
                reportid = 13547
            Else
                reportid = 13545
            End If

            ' A past period inside a single month reads that month's table from
            ' GetTrnMonthTableName. Any other past period reads MonthlyTransactions. A period
            ' starting on the working date also falls to MonthlyTransactions here, with today's
            ' rows added later through the union.
            If fromDate <> mworkingdate And fromDate.Month = toDate.Month And fromDate.Year = toDate.Year Then
                strDailytrn = GetTrnMonthTableName(fromDate, True)
            Else
                strDailytrn = "MonthlyTransactions"
            End If

            If objCallReport.GetReport(reportid, EnumClass.RptFileTypeEnum.RPT, True) Then
                ' A single day that is the working date needs only DailyTransactions.
                If fromDate = toDate And fromDate = mworkingdate Then
                    pStr.Append(" select c.branchcode,b.Name as branchname,c.ScrollNo,c.TrnDate,C.Acno,a.Name,C.EntryTime as ScrollDatetime,m.EntryTime, ")
                    ' TimeTaken is the transaction entry time minus the scroll entry time,
                    ' formatted as hh:mm:ss by convert style 108.
                    pStr.Append(" convert(char(8),(m.EntryTime -c.EntryTime),108) TimeTaken,u.code,u.Name as UserName,u.Alphacode,m.Amount from CashDepoScrollMst c ,Dailytransactions m  ,Accounts a,cashiertransactions t,users u,Branchmaster b ")
                    ' The scroll is tied to its cashier transaction through cashierauto and to its
                    ' posting through Dailyauto, trndate and amount. All three must match for a
                    ' row to appear. Cancelled scrolls (status 9) are dropped.
                    pStr.Append(" where a.acno=c.acno and c.cashierauto = t.auto and m.trndate = t.trndate and c.acno=t.acno and c.Dailyauto = m.Auto and c.trndate =m.trndate and c.amount = m.amount  and u.code = t.cashierid and c.branchcode = b.code and c.status <> 9 ")
                    pStr.Append(" and c.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'")
                    If mbranchcode <> HOBRANCHCODE Then
                        ' A branch user sees only their own branch, whatever the from/to branch
                        ' arguments say.
                        pStr.Append(" and c.branchcode = " & CType(mbranchcode, String))
                    Else
                        pStr.Append(" and c.branchcode between " & fromBranchID & " and  " & toBranchId & "")
                    End If
                    ' The cashier range applies to the cashier who handled the transaction
                    ' (t.cashierid), not to the report user.
                    pStr.Append(" and u.code between " & fromUser & " and " & toUser)
                Else

                    pStr.Append(" select c.branchcode,b.Name as branchname,c.ScrollNo,c.TrnDate,C.Acno,a.Name,C.EntryTime as ScrollDatetime,m.EntryTime, ")
                    ' The history table picked above is joined here in place of DailyTransactions.
                    pStr.Append(" convert(char(8),(m.EntryTime -c.EntryTime),108) TimeTaken,u.code,u.Name as UserName,u.Alphacode,m.Amount from CashDepoScrollMst c , " & strDailytrn & " m  ,Accounts a,cashiertransactions t,users u ,Branchmaster b")
                    pStr.Append(" where a.acno=c.acno and c.cashierauto = t.auto and m.trndate = t.trndate and c.acno=t.acno and c.Dailyauto = m.Auto and c.trndate =m.trndate and c.amount = m.amount  and u.code = t.cashierid and c.branchcode = b.code and c.status <> 9 ")
                    pStr.Append(" and c.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'")
                    If mbranchcode <> HOBRANCHCODE Then
                        pStr.Append(" and c.branchcode = " & CType(mbranchcode, String))
                    Else
                        pStr.Append(" and c.branchcode between " & fromBranchID & " and  " & toBranchId & "")
                    End If
                    pStr.Append(" and u.code between " & fromUser & " and " & toUser)

                    ' When the period ends on the working date, today's unposted rows are added
                    ' from DailyTransactions. UNION also removes identical rows that appear in
                    ' both sources.
                    If toDate = mworkingdate Then
                        pStr.Append(" union select c.branchcode,b.Name as branchname,c.ScrollNo,c.TrnDate,C.Acno,a.Name,C.EntryTime as ScrollDatetime,m.EntryTime, ")
                        pStr.Append(" convert(char(8),(m.EntryTime -c.EntryTime),108) TimeTaken,u.code,u.Name as UserName,u.Alphacode,m.Amount from CashDepoScrollMst c ,Dailytransactions m  ,Accounts a,cashiertransactions t,users u,Branchmaster b ")
                        pStr.Append(" where a.acno=c.acno and c.cashierauto = t.auto and m.trndate = t.trndate and c.acno=t.acno and c.Dailyauto = m.Auto and c.trndate =m.trndate and c.amount = m.amount  and u.code = t.cashierid and c.branchcode = b.code and c.status <> 9 ")
                        pStr.Append(" and c.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'")
                        If mbranchcode <> HOBRANCHCODE Then
                            pStr.Append(" and c.branchcode = " & CType(mbranchcode, String))
                        Else
                            pStr.Append(" and c.branchcode between " & fromBranchID & " and  " & toBranchId & "")
                        End If
                        pStr.Append(" and u.code between " & fromUser & " and " & toUser)
                    End If
                End If

                ' The order by comes after the optional union, so it sorts the combined result.
                pStr.Append(" order by  c.trndate,c.scrollno ")

                dtCurRep = OpenDataTable(pStr.ToString, "", True)
            End If

            ' The log label differs from the method name, so search the log for
            ' GetCashDepositScrollReg.
            AddToLog("GetCashDepositScrollReg", pStr.ToString)
            ' An empty table here also covers a failed GetReport, because no query was run.
            If dtCurRep.Rows.Count = 0 Then
                blnData = False : Return Nothing
            End If

            'Fill Main Report
            If mbranchcode = HOBRANCHCODE Then
                ' The head-office title leaves out the branch, since the head office can span a
                ' range of branches.
                CType(objCallReport.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Summary Of Customer Service Time For Cash Deposit As On Date " & mworkingdate.ToString("dd/MM/yyyy") & " For Date " & fromDate.ToString("dd/MM/yyyy") & " and " & toDate.ToString("dd/MM/yyyy")
            Else
                CType(objCallReport.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Customer Service Time For Cash Deposit As On Date " & mworkingdate.ToString("dd/MM/yyyy") & " For Date " & fromDate.ToString("dd/MM/yyyy") & " and " & toDate.ToString("dd/MM/yyyy") & " For Branch " & CType(mbranchcode, String)
            End If
            CType(objCallReport.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(objCallReport.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = userid & " / " & terminalid

            ' Rows bind to the first report table, after the header labels are set.
            objCallReport.m_Report.Database.Tables(0).SetDataSource(dtCurRep)
            blnData = True : Return objCallReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashDepositTellerService", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists scheduled fixed-deposit interest payments due in a period for an account range,
    ''' optionally filtered by currency and payment mode.
    ''' </summary>
    Public Function GetFDInterertPayableNonCummulative(ByRef blndata As Boolean, _
                                                    ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, _
                                                    ByVal mStartDate As Date, ByVal mEndDate As Date, ByVal mWorkingDate As Date, _
                                                    ByVal mBranchCode As Integer, ByVal UserID As String, _
                                                    ByVal TerminalId As Integer, Optional ByVal mCurrencyCode As String = "", Optional ByVal mPayMode As String = "") As ReportDocument

        Dim objCallReport As New clsCallReport

        Dim objDs As DataView
        Dim dtCurrentDetail As New DataTable
        Dim RowFilterStr As String = ""
        Dim mstrsql As String
        Dim mRepTitle As String
        Dim objbankparam As New dBankParameters

        Try
            ' A reversed account range returns Nothing before any query runs and leaves blndata
            ' unchanged.
            If mStartAcNo > mEndAcNo Then Return Nothing

            ' Each row is one FDIntPaySchedule entry with a positive amount dated inside the
            ' period, for schemes of nature 'F' that are not status 9. PayByTransfer counts
            ' interest-payment instructions (IntMat=0) that pay to a different account.
            mstrsql = " select a.alphacode as alpha,d.acno as acn,a.accountname as aname, " & _
                                " ac.name,d.depositnumber, d.receiptnumber, d.depositamount, d.depositdate, " & _
                                " d.maturityamount,d.DepositAmount, d.maturitydate,a.CurrencyCode,d.InterestAmount,d.InterestPaid,i.InterestAmount as FutureInt,d.IntFrequency," & _
                                "i.IntPaymentDate, " & _
                                " d.IntThroughECS,(select count(*) from interestpaymentdetail where acno=d.Acno " & _
                                " and PayToAcNo <> d.Acno and IntMat=0) PayByTransfer " & _
                                " from depositmaster d,accounts ac, accounttype a, FDIntPaySchedule i " & _
                                " where a.code =ac.actype and a.CurrencyCode =ac.CurrencyCode and " & _
                                " d.scheme=a.code  and ac.acno=d.acno and d.acno between " & mStartAcNo & " and " & mEndAcNo & _
                                " " & _
                                " and d.acno=i.acno and d.depositnumber=i.depositnumber and i.InterestAmount>0 " & _
                                " and i.IntPaymentDate between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "' " & _
                                " and a.schemenature='F' and " & GetIsNullForSQL() & "(d.status,0)<>9 "

            ' Head office sees every branch, and other branches are limited to their own deposits.
            If mBranchCode <> HOBRANCHCODE Then
                mstrsql = mstrsql & _
                        " and d.branchcode =" & mBranchCode
            End If

            ' An empty currency code means no currency filter. Quotes are doubled before the value
            ' is embedded.
            If mCurrencyCode <> "" Then
                mstrsql = mstrsql & _
                        " and a.currencycode ='" & mCurrencyCode.Replace("'", "''") & "' "
            End If
            mstrsql = mstrsql & _
                    " order by a.alphaCode,a.CurrencyCode,a.code,ac.acno,i.IntPaymentDate"

            ' The dates in the title use the default Date-to-string conversion, not the dd/MM/yyyy
            ' format used elsewhere.
            mRepTitle = "FD Interert Payable - Non Cummulative For A/c Between " & mStartAcNo & " And " & mEndAcNo
            mRepTitle = mRepTitle & " During Period " & mStartDate & " And " & mEndDate

            AddToLog("GetFDInterertPayableNonCummulative", mstrsql)
            dtCurrentDetail = OpenDataTable(mstrsql, "", True)

            ' The query runs before the report template is loaded, so an empty result returns
            ' early without calling GetReport.
            If dtCurrentDetail.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' Filtering uses the table's DefaultView, so the rows are filtered in memory without
            ' another query.
            objDs = dtCurrentDetail.DefaultView

            ' mPayMode is read as a set of digits: 1 is plain payment (no ECS and no transfer), 2
            ' is transfer, 3 is ECS. Selected modes are joined with Or. For example, "13" gives
            ' "(IntThroughECS=0 and PayByTransfer=0)Or IntThroughECS=1".
            If mPayMode.ToString.Contains("1") Then
                RowFilterStr = "(IntThroughECS=0 and PayByTransfer=0)"
            End If

            If mPayMode.ToString.Contains("2") Then
                If RowFilterStr = "" Then
                    RowFilterStr += "PayByTransfer>0 "
                Else
                    RowFilterStr += "Or PayByTransfer>0 "
                End If
            End If

            If mPayMode.ToString.Contains("3") Then
                If RowFilterStr = "" Then
                    RowFilterStr += "IntThroughECS=1 "
                Else
                    RowFilterStr += "Or IntThroughECS=1 "
                End If
            End If

            ' With no recognised digit the view stays unfiltered and every fetched row is
            ' reported.
            If RowFilterStr <> "" Then
                objDs.RowFilter = RowFilterStr
            End If

            'Generating Report
            If objCallReport.GetReport(13570, EnumClass.RptFileTypeEnum.RPT, True) = True Then
                With objCallReport.m_Report
                    ' Binding the DataView rather than the table means the report shows only rows
                    ' that pass RowFilter.
                    .Database.Tables(0).SetDataSource(objDs)
                    ' Failures while setting header labels are swallowed, so a template missing
                    ' one of these objects still produces a report.
                    Try
                        CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = mRepTitle
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtuser"), TextObject).Text = "User Id : " & UserID & " / " & TerminalId
                    Catch ex As Exception

                    End Try
                End With
            Else
                ' A failed template load returns Nothing and leaves blndata unchanged.
                Return Nothing
            End If

            blndata = True
            Return objCallReport.m_Report
        Catch ex As Exception
            ' Errors from the query or the report are wrapped and rethrown under this method's
            ' name.
            Throw LANVOVEXError(ex, "GetFDInterertPayableNonCummulative", g_modName, True)
        End Try
    End Function

End Class
