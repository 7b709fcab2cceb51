' Builds two Crystal Reports for a bank branch by assembling SQL text, loading the rows into a
' DataTable and binding it to a report obtained through clsCallReport. GetCurrencyConversion picks
' which transaction table or view to read by comparing the requested dates with the working date.
' For some ranges it first copies monthly rows into a temporary table, then unions them with the
' daily table, and its Finally block drops that temporary table. getPointerRep reads
' pointertransactions either row by row (intPrnChk = 1) or grouped per day and status, and shows
' or hides the aging column to match. Both methods log the SQL they ran and wrap any error through
' LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data
Imports System
Imports System.Text
Partial Public Class clsReport5
    Inherits clsCommon
    '*************************************************************
    '   Procedure           : RepCurrencyConversion
    '   Procedure Type      : Function
    '   Input               : Start Date,End Date,Branch code and iowing if any
    '   Output              : Report
    '   Function            : Report on Currency Conversion

    '   Create Date         : 14 January 2009
    '*************************************************************
    Private Const POINTERREP As Integer = 9014
    ''' <summary>
    ''' POINTERREPSUM is the report id passed to GetReport for the grouped summary form of
    ''' getPointerRep; POINTERREP above is the id used for its detail form.
    ''' </summary>
    Private Const POINTERREPSUM As Integer = 9016

    ''' <summary>
    ''' Returns the bound currency conversion report for one branch and date range, or Nothing with
    ''' blndata set False when no row matches. The source of the matching transaction rows is chosen
    ''' first, and then one of two query shapes is built.
    ''' </summary>
    Public Function GetCurrencyConversion(ByRef blndata As Boolean, ByVal Stdate As Date, _
    ByVal EnDate As Date, _
     ByVal mBranchCode As Long, ByVal mWorkingDate As Date, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strSql As New System.Text.StringBuilder
        Dim objCallReport As New clsCallReport
        Dim DBReturnTable As DataTable
        Dim intQueryType As Integer
        ' Table or view that the conversions are joined against; it is chosen by how Stdate and
        ' EnDate relate to mWorkingDate.
        Dim strMonthlyTrnv As String
        ' Temporary table name, set only for query type 2; the Finally block reads it to decide
        ' whether anything must be dropped.
        Dim strTempMonthlyTrans As String
        Try
            ' Every combination is covered, so intQueryType always ends as 1 or 2. For example,
            ' with working date 15 Mar, Stdate 1 Mar and EnDate 15 Mar, the first two tests fail
            ' and the Else sets type 2 on MonthlyTrnView.
            If Stdate = mWorkingDate And EnDate = mWorkingDate Then
                strMonthlyTrnv = "DailyTransactions"
                intQueryType = 1
            ElseIf Stdate.Month = EnDate.Month And Stdate.Year = EnDate.Year And Not EnDate = mWorkingDate Then
                ' A range inside one calendar month that does not end on the working date reads
                ' the table named by GetTrnMonthTableName for Stdate's month. This holds even when
                ' Stdate is the working date.
                strMonthlyTrnv = GetTrnMonthTableName(Stdate, True)
                intQueryType = 1
            Else
                ' Ranges that span months and touch the working date at one end need type 2, which
                ' also unions in DailyTransactions.
                If Not Stdate = mWorkingDate And EnDate = mWorkingDate Then
                    strMonthlyTrnv = "MonthlyTrnView"
                    intQueryType = 2
                End If
                If Stdate = mWorkingDate And Not EnDate = mWorkingDate Then
                    strMonthlyTrnv = "MonthlyTrnView"
                    intQueryType = 2
                End If
                ' A multi-month range that touches the working date at neither end needs only
                ' MonthlyTrnView, so the single-join form is enough.
                If Not Stdate = mWorkingDate And Not EnDate = mWorkingDate Then
                    strMonthlyTrnv = "MonthlyTrnView"
                    intQueryType = 1
                End If
            End If

            ' Query type 1 is a single statement. Conversions with PaymentDone=1 are filtered
            ' first by date and branch in a derived table, and then joined to the chosen
            ' transaction source.
            If intQueryType = 1 Then
                strSql.Append(" select d.Auto, t.TrnDate, t.Particulars ,t.CurrencyAmount ,t.CurrencyCode , t.CurrencyRate ,   ")
                strSql.Append(" t.ConvertRate ,   t.ConvertAmount , t.DecimalAmount ,t.toCurrencyCode ,t.ToCurrencyRate   ")
                strSql.Append(" from ( select t.BranchCOde,t.ScrollID,t.TrnDate, t.Particulars ,t.CurrencyAmount ,t.CurrencyCode , t.CurrencyRate ,t.ConvertRate ,   t.ConvertAmount , t.DecimalAmount ,t.toCurrencyCode ,t.ToCurrencyRate  ")
                strSql.Append(" from TrnCurrencyConversion t where t.Trndate between  '" + GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' and t.BranchCode = " & mBranchCode & " and t.PaymentDone=1 ) t ")
                ' The join needs currency, branch, scroll id and date to all agree, so one
                ' conversion pairs only with transaction rows from the same scroll on the same
                ' day.
                strSql.Append(" inner join " & strMonthlyTrnv & " d on t.currencyCode = d.CurrencyCode and t.BranchCOde = d.branchCOde and d.ScrollID = t.ScrollID and t.trnDate = d.trnDate  ")
                ' The date and branch filters are repeated on the transaction side, so the source
                ' is narrowed before it is joined.
                strSql.Append(" and d.Trndate between  '" + GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' and d.BranchCode = " & mBranchCode & " and d.VoucherType <> 1038 and d.type <> 51 ")
                ' The null-function name from GetIsNullForSQL goes in front of (d.status,0), so a
                ' null status counts as 0 and the row is kept. Only rows with CrDr = 1 are taken,
                ' and results are sorted by currency amount.
                strSql.Append(" and " & GetIsNullForSQL() & "(d.status,0)<>1 and d.CrDr= 1 order by t.CurrencyAmount ")
            End If

            If intQueryType = 2 Then
                Dim strTemp As String
                If DBType = 2 Then '-- ORACLE
                    ' The name is built from the 12-hour time, a random 0–999 and the terminal id.
                    ' At 02:05:09, with Rnd giving 0.4321 on terminal 7, it is
                    ' TmpMonTrans0205094327.
                    strTempMonthlyTrans = "TmpMonTrans" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId 'To Avoid table crash by multiple user in different terminal
                Else
                    ' On SQL Server the leading # makes this a session-local temporary table, so
                    ' other connections cannot see it.
                    strTempMonthlyTrans = "#TempMonthlyTransactions" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId 'To Avoid table crash by multiple user in different terminal
                End If

                ' Oracle builds the copy with CREATE TABLE ... AS SELECT, while the other branch
                ' uses SELECT ... INTO. Both copy every branch's rows for the date range, and the
                ' branch filter is applied later in the join.
                If DBType = 2 Then
                    strSql.Append("Create table " & strTempMonthlyTrans & " as select Auto,TrnDate,BranchCode,Acno,DepositNumber,Status,Type,crdr,Amount,ScrollID,CurrencyCode,Authorised, ")
                    strSql.Append(" TransactionCode,VoucherType ")
                    strSql.Append("  from  " & strMonthlyTrnv & "  Where Trndate between  '" + GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                Else
                    strSql.Append(" select Auto,TrnDate,BranchCode,Acno,DepositNumber,Status,Type,crdr,Amount,ScrollID,CurrencyCode,Authorised, ")
                    strSql.Append(" TransactionCode,VoucherType into " & strTempMonthlyTrans & " ")
                    strSql.Append("  from  " & strMonthlyTrnv & "  Where Trndate between  '" + GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                End If

                ' The copy must run as its own statement before the union is built, because the
                ' select below reads the table this creates.
                ExecuteQuery(strSql.ToString, False, 180)

                ' The builder is emptied here, so the create statement is not sent again with the
                ' select.
                strSql.Length = 0

                ' The first half of the union matches conversions against the monthly rows copied
                ' into the temporary table. It uses the same join keys and filters as query type
                ' 1.
                strSql.Append(" select d.Auto, t.TrnDate, t.Particulars ,t.CurrencyAmount ,t.CurrencyCode , t.CurrencyRate ,   ")
                strSql.Append(" t.ConvertRate ,   t.ConvertAmount , t.DecimalAmount ,t.toCurrencyCode ,t.ToCurrencyRate   ")
                strSql.Append(" from TrnCurrencyConversion t ," & strTempMonthlyTrans & " d ")
                strSql.Append(" where t.Trndate between  '" + GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  ")
                strSql.Append(" and t.BranchCode = " & mBranchCode & " and d.VoucherType <> 1038 and d.type <> 51 ")
                strSql.Append(" and d.ScrollID = t.ScrollID and t.trnDate = d.trnDate  and t.BranchCOde = d.branchCOde ")
                strSql.Append(" and t.currencyCode = d.CurrencyCode and " & GetIsNullForSQL() & "(d.status,0)<>1 and d.CrDr= 1 and t.PaymentDone=1")

                ' UNION rather than UNION ALL removes any row that both the monthly copy and
                ' DailyTransactions return. Unlike type 1, no ORDER BY is added.
                strSql.Append(" Union ")
                strSql.Append(" select d.Auto, t.TrnDate, t.Particulars ,t.CurrencyAmount ,t.CurrencyCode , t.CurrencyRate ,   ")
                strSql.Append(" t.ConvertRate ,   t.ConvertAmount , t.DecimalAmount ,t.toCurrencyCode ,t.ToCurrencyRate   ")
                ' The second half matches the same conversions against DailyTransactions, which
                ' covers the working date's own transactions.
                strSql.Append(" from TrnCurrencyConversion t ,DailyTransactions d ")
                strSql.Append(" Where t.Trndate between  '" + GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  ")
                strSql.Append(" and t.BranchCode = " & mBranchCode & " and d.VoucherType <> 1038 and d.type <> 51 ")
                strSql.Append(" and d.ScrollID = t.ScrollID and t.trnDate = d.trnDate  and t.BranchCOde = d.branchCOde ")
                strSql.Append(" and t.currencyCode = d.CurrencyCode and " & GetIsNullForSQL() & "(d.status,0)<>1 and d.CrDr= 1 and t.PaymentDone=1")

            End If

            ' Both query types reach this point with strSql holding only the final select.
            DBReturnTable = OpenDataTable(strSql.ToString, "", True)

            ' The SQL is logged only after OpenDataTable returns without an error.
            AddToLog("GetCurrencyConversion", strSql.ToString)

            ' With no rows, the report is not loaded at all. The Finally block still runs and
            ' drops any temporary table.
            If DBReturnTable.Rows.Count <= 0 Then
                blndata = False
                Return Nothing

            End If

            ' Report 9034 is loaded, and the DataTable becomes the source for its first database
            ' table.
            If objCallReport.GetReport(9034, RptFileTypeEnum.CrystalReport, True) Then
                With objCallReport.m_Report
                    .Database.Tables(0).SetDataSource(DBReturnTable)
                    ' Failures while setting header text are swallowed, so a missing or renamed
                    ' text object does not stop the report from being returned.
                    Try
                        CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                        ' The range dates are written as dd/MM/yyyy inside quotes, while
                        ' mWorkingDate is joined with the default Date-to-string conversion.
                        CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Currency  Conversion Report For Date Between '" & Stdate.ToString("dd/MM/yyyy") & "' and '" & EnDate.ToString("dd/MM/yyyy") & "' Printed On " & mWorkingDate

                        CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & Userid & " / " & TerminalId
                    Catch ex As Exception
                    End Try
                End With
            End If
            ' blndata becomes True, and m_Report is returned whether or not GetReport returned
            ' True.
            blndata = True

            Return objCallReport.m_Report
        Catch ex As Exception
            ' The exception is wrapped together with the method and class names and rethrown. The
            ' Finally block runs before it propagates.
            Throw LANVOVEXError(ex, "GetCurrencyConversion", "ClsReport5", True)
        Finally
            ' Only query type 2 sets strTempMonthlyTrans. The drop therefore happens just when a
            ' copy may have been made, including after an early return or an exception.
            If Not Microsoft.VisualBasic.IsNothing(strTempMonthlyTrans) AndAlso strTempMonthlyTrans.Trim.Length <> 0 Then
                DropTableExist(strTempMonthlyTrans, True)
            End If
            strSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the pointer transaction report for one account. intPrnChk = 1 gives detail rows
    ''' filtered by intRepType, and any other value gives a count and total per day, status and
    ''' cancel date.
    ''' </summary>
    Public Function getPointerRep(ByRef blndata As Boolean, ByVal intAcName As String, ByVal intAcNameCode As Double, ByVal intPrnChk As Integer, ByVal Stdate As Date, ByVal EnDate As Date, ByVal PtDate As Date, ByVal PEndate As Date, ByVal intRepType As Integer, ByVal mBranchCode As Long, ByVal mWorkingDate As Date, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objCallReport As New clsCallReport
        Dim DBReturnTable As DataTable
        Dim strSql As String
        Dim strBetDate As String = ""
        Dim strReportTitle As String = ""
        Try
            ' The title word is used only in the report header. A type outside 1–4 leaves it
            ' empty.
            If Val(intRepType) = 1 Then
                strReportTitle = "Entry"
            ElseIf Val(intRepType) = 2 Then
                strReportTitle = "Cancle"
            ElseIf Val(intRepType) = 3 Then
                strReportTitle = "Paid"
            ElseIf Val(intRepType) = 4 Then
                strReportTitle = "Both"
            End If

            ' In the detail path each intRepType selects status and date conditions, and the
            ' shared tail below adds the branch and account filters.
            If intPrnChk = 1 Then
                Select Case intRepType
                    Case 1
                        If Not PtDate = #12:00:00 AM# Then
                            strBetDate = " and "
                        Else
                            strBetDate = " And "
                        End If
                        If DBType = 2 Then
                            ' Oracle subtracts TrnDate from the working date. SQL Server counts
                            ' days from TrnDate to the working date, so an entry ten days before
                            ' the working date gives 10 there.
                            strSql = "select RemBrCode , BranchCode ,CancelRefDAte,TrnDate, BeneficiaryName , ReferenceNumber ,Amount ,Status ,RemitterName , (to_date('" & GetDateStringForSQL(mWorkingDate, False) & "') - Trndate) as AgingDays,Commission  from pointertransactions where  NVL(status,0)= 0 and CancelRefDAte is Null and   Trndate between '" & GetDateStringForSQL(Stdate, False) & "'  and '" & GetDateStringForSQL(EnDate, False) & "'  " & strBetDate & ""
                        Else
                            strSql = "select RemBrCode , BranchCode ,CancelRefDAte,TrnDate, BeneficiaryName , ReferenceNumber ,Amount ,Status ,RemitterName , AgingDays = DATEDIFF ( day,   Trndate , '" & GetDateStringForSQL(mWorkingDate, False) & "'),Commission  from pointertransactions where  IsNull(status,0)= 0 and CancelRefDAte is Null and   Trndate between '" & GetDateStringForSQL(Stdate, False) & "'  and '" & GetDateStringForSQL(EnDate, False) & "'  " & strBetDate & ""
                        End If

                    Case 2
                        ' Each case ends with an open "and" or "And", which the filters
                        ' added below close. Cancelled rows (status 1) are also limited to a
                        ' cancel date between PtDate and PEndate.
                        strSql = "select RemBrCode , BranchCode ,CancelRefDAte,TrnDate, BeneficiaryName , ReferenceNumber ,Amount ,Status,RemitterName ,0 as AgingDays ,Commission  from pointertransactions where " & GetIsNullForSQL() & "(status,0)= 1 and  CancelRefDAte  between '" & GetDateStringForSQL(PtDate, False) & "'  and '" & GetDateStringForSQL(PEndate, False) & "' and Trndate between '" & GetDateStringForSQL(Stdate, False) & "'  and '" & GetDateStringForSQL(EnDate, False) & "' and "
                    ' Type 3 takes status 1 rows with no cancel date whose refDailyDate and
                    ' TrnDate both fall in Stdate..EnDate. It returns no Commission column.
                    Case 3
                        strSql = "select RemBrCode , BranchCode ,CancelRefDAte,TrnDate, BeneficiaryName , ReferenceNumber ,Amount ,Status ,RemitterName ,0 as AgingDays  from pointertransactions where  " & GetIsNullForSQL() & "(status,0)= 1 and CancelRefDAte is Null and   refDailyDate between '" & GetDateStringForSQL(Stdate, False) & "'  and '" & GetDateStringForSQL(EnDate, False) & "' and    Trndate between '" & GetDateStringForSQL(Stdate, False) & "'  and '" & GetDateStringForSQL(EnDate, False) & "' And "
                    ' Type 4 combines the row sets of types 1–3. Its first two parts carry their
                    ' own branch and account filters, and only the last part is closed by the
                    ' shared tail.
                    Case 4
                        If Not PtDate = #12:00:00 AM# Then
                            strBetDate = " and "
                        Else
                            strBetDate = "  "
                        End If
                        ' The tail's ORDER BY TrnDate sorts the whole union. UNION ALL keeps both
                        ' of the first two sets, and the final UNION drops duplicates across the
                        ' combined result.
                        strSql = "select RemBrCode , BranchCode ,CancelRefDAte ,TrnDate , BeneficiaryName , ReferenceNumber ,Amount ,Status ,RemitterName ,0 as AgingDays  from pointertransactions where  " & GetIsNullForSQL() & "(status,0)= 0 and CancelRefDAte is Null and   Trndate between '" & GetDateStringForSQL(Stdate, False) & "'  and '" & GetDateStringForSQL(EnDate, False) & "'  and  branchcode =" & mBranchCode & " and Acno =  " & intAcNameCode & "  union all select RemBrCode , BranchCode ,CancelRefDAte ,TrnDate , BeneficiaryName , ReferenceNumber ,Amount ,Status ,RemitterName  ,0 as AgingDays  from pointertransactions where  " & GetIsNullForSQL() & "(status,0)= 1 and  CancelRefDAte  between '" & GetDateStringForSQL(PtDate, False) & "'  and '" & GetDateStringForSQL(PEndate, False) & "' and Trndate between '" & GetDateStringForSQL(Stdate, False) & "'  and '" & GetDateStringForSQL(EnDate, False) & "'   and  branchcode =" & mBranchCode & " and Acno =  " & intAcNameCode & "  Union select RemBrCode , BranchCode ,CancelRefDAte ,TrnDate , BeneficiaryName , ReferenceNumber ,Amount ,Status ,RemitterName ,0 as AgingDays  from pointertransactions where  " & GetIsNullForSQL() & "(status,0)= 1 and CancelRefDAte is Null and   refDailyDate between '" & GetDateStringForSQL(Stdate, False) & "'  and '" & GetDateStringForSQL(EnDate, False) & "' and    Trndate between '" & GetDateStringForSQL(Stdate, False) & "'  and '" & GetDateStringForSQL(EnDate, False) & "' And "
                End Select

                ' A branch code of 9999 leaves out the branch condition, so the account is
                ' reported across all branches.
                If Not mBranchCode = 9999 Then
                    strSql = strSql & " branchcode =" & mBranchCode & " and "
                End If

                ' The account condition closes the open "and" every case leaves behind, and the
                ' rows are sorted by transaction date.
                strSql = strSql & " Acno =  " & intAcNameCode & " order by  TrnDate "
                DBReturnTable = OpenDataTable(strSql, "", True)

                AddToLog("getPointerRep-" & intRepType, strSql)

                ' With no rows this returns Nothing before blndata is assigned, so the caller's
                ' variable keeps whatever value it already had.
                If DBReturnTable.Rows.Count <= 0 Then
                    Return Nothing
                End If

                ' The detail layout gets its header title, the bank header, the working date in
                ' the footer and "user / terminal". Errors while setting these text objects are
                ' swallowed.
                If objCallReport.GetReport(POINTERREP, RptFileTypeEnum.CrystalReport, True) Then
                    With objCallReport.m_Report
                        .Database.Tables(0).SetDataSource(DBReturnTable)
                        Try
                            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text14"), TextObject).Text = "Pointer Transaction Report As On  " + strReportTitle + "  Date " & mWorkingDate
                            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text13"), TextObject).Text = gStrRepHeader
                            CType(objCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("Text15"), TextObject).Text = mWorkingDate
                            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text16"), TextObject).Text = Userid & " / " & TerminalId
                        Catch ex As Exception
                        End Try
                    End With
                End If

            Else
                If Not Microsoft.VisualBasic.IsDBNull(PtDate) Then

                    strBetDate = " and "

                Else
                    strBetDate = "  "
                End If

                ' The row count is returned under the BeneficiaryName alias, so the summary layout
                ' shows the count in that column, next to the summed amount.
                strSql = "  select count(*) as BeneficiaryName,sum(amount)as Amount ,Status,Trndate ,cancelrefdate   from pointertransactions where  TrnDate Between '" & GetDateStringForSQL(Stdate, False) & "'  and '" & GetDateStringForSQL(EnDate, False) & "' and  "

                If intPrnChk = 1 Then
                    Select Case intRepType
                        Case 1
                            If Not mBranchCode = 9999 Then
                                strSql = strSql + " branchcode =" & mBranchCode & " and Acno =  " & intAcNameCode
                            End If
                        Case 2
                            If Not mBranchCode = 9999 Then
                                strSql = strSql + " branchcode =" & mBranchCode & " and Acno =  " & intAcNameCode
                            End If
                        Case 3
                            If Not mBranchCode = 9999 Then
                                strSql = strSql + " branchcode =" & mBranchCode & " and Acno =  " & intAcNameCode
                            End If
                        Case 4
                            If Not mBranchCode = 9999 Then
                                strSql = strSql + " branchcode =" & mBranchCode & " and Acno =  " & intAcNameCode
                            End If
                    End Select
                Else
                    ' In the summary path the branch rule is the same as in the detail path.
                    ' Grouping by date, status and cancel date turns, for example, three status-0
                    ' rows on one day of 100, 200 and 50 into one row with count 3 and amount 350.
                    If Not mBranchCode = 9999 Then
                        strSql = strSql + " branchcode =" & mBranchCode & " and "
                    End If
                    strSql = strSql & " Acno =  " & intAcNameCode & " group by trndate,status,cancelrefdate "
                End If

                DBReturnTable = OpenDataTable(strSql, "", True)

                AddToLog("getPointerRep-" & intRepType, strSql)

                ' An empty summary also returns Nothing and leaves blndata unchanged.
                If DBReturnTable.Rows.Count <= 0 Then
                    Return Nothing
                End If

                ' The summary uses the POINTERREPSUM layout, with the same four header and footer
                ' texts as the detail report.
                If objCallReport.GetReport(POINTERREPSUM, RptFileTypeEnum.CrystalReport, True) Then
                    With objCallReport.m_Report
                        .Database.Tables(0).SetDataSource(DBReturnTable)
                        Try
                            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text14"), TextObject).Text = "Pointer Transaction Report As On  " + strReportTitle + "  Date " & mWorkingDate
                            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text13"), TextObject).Text = gStrRepHeader
                            CType(objCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("Text15"), TextObject).Text = mWorkingDate
                            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text16"), TextObject).Text = Userid & " / " & TerminalId
                        Catch ex As Exception
                        End Try
                    End With
                End If


            End If
            ' This runs after either path, but it acts only on detail reports. It shows or hides
            ' the aging heading and field according to the type.
            If intPrnChk = 1 Then
                Try
                    Select Case intRepType
                        Case 1
                            ' The aging heading and value stay visible only for type 1, the only
                            ' query that computes real aging days.
                            objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text11").ObjectFormat.EnableSuppress = 0
                            objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("AgingDays1").ObjectFormat.EnableSuppress = 0
                        Case 2
                            ' Types 2–4 select 0 as AgingDays, so the column and its heading are
                            ' suppressed. Any error here is ignored, and the report is still
                            ' returned.
                            objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text11").ObjectFormat.EnableSuppress = 1
                            objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("AgingDays1").ObjectFormat.EnableSuppress = 1
                        Case 3
                            objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text11").ObjectFormat.EnableSuppress = 1
                            objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("AgingDays1").ObjectFormat.EnableSuppress = 1
                        Case 4
                            objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text11").ObjectFormat.EnableSuppress = 1
                            objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("AgingDays1").ObjectFormat.EnableSuppress = 1
                    End Select

                Catch ex As Exception
                End Try
            End If

            ' blndata is set True only on the paths that reach here, meaning a query returned
            ' rows.
            blndata = True
            Return objCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getPointerRep", "clsReport5", True)
        End Try
    End Function

End Class
