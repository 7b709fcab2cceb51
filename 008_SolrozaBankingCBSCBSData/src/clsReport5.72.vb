' Builds Crystal Reports documents for four banking reports: interest accrued per account,
' insurance premium receivable or payable in detail or summary form, inter-bank borrowing
' balances, and ratio analysis. Each method loads its template through clsCallReport.GetReport and
' gets rows, from SQL built out of the parameters or, for ratio analysis, from
' dRatioAnalysisAccounts. It binds the resulting DataTable to the report's first database table
' and then writes header text objects and formula fields. The ByRef Boolean flag tells the caller
' whether rows were found, and an empty result returns Nothing with the flag False. Exceptions
' caught by each outer Try are rethrown wrapped by LANVOVEXError with the method name and
' g_modName.
Imports System.Text
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns per-account accrued debit or credit interest over a date range, filtered by base
    ''' type, account type range, account number range and optionally currency. The report shows
    ''' account type name, account number and name, plus the rate, product and interest summed from
    ''' daily product rows.
    ''' </summary>
    Public Function GetInterestAccuredRep(ByRef blndata As Boolean, ByVal pCurrency As String, ByVal pBaseType As Integer, ByVal pFromAcType As Integer, ByVal pToAcType As Integer, ByVal stAcNo As Long, ByVal EnAcNo As Long, ByVal mfromDate As Date, ByVal mtoDate As Date, ByVal summDetail As Short, ByVal mBranchCode As Long, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        Dim strSQL As New System.Text.StringBuilder
        Dim tmptable As New DataTable
        Dim clsReportObj As New clsCallReport
        Try
            ' When the template fails to load, Exit Function returns Nothing and leaves blndata as
            ' the caller passed it.
            If clsReportObj.GetReport(ReportId.INTERESTACCCRUEDREPORT, RptFileTypeEnum.CR_RPT, True) = True Then
                strSQL.Append(" select a.actype,at.accountname,a.acno,a.name, ")
                ' The column choice and the basetype filter further down both use pBaseType - 1.
                ' For pBaseType 3 the offset is 2, so the credit columns are selected but aliased
                ' to the dr names, and the template reads the same field names either way.
                Select Case pBaseType - 1
                    Case 2
                        strSQL.Append(" adp.crintrate drintrate,adp.crproduct drproduct,adp.crinterest drinterest ")
                    Case Else
                        strSQL.Append(" adp.drintrate,adp.drproduct,adp.drinterest ")
                End Select
                strSQL.Append(" from accounts a inner join  ")
                ' The subquery collapses daily product rows to one row per account. It takes the
                ' highest rate seen and sums product and interest over the inclusive BETWEEN date
                ' range.
                strSQL.Append(" (select acno,max(drintrate) drintrate,sum(debitproduct)drproduct,sum(debitinterest) drinterest  ")
                strSQL.Append("  ,max(crintrate) crintrate,sum(creditproduct) crproduct,sum(creditinterest) crinterest")
                strSQL.Append(" from accountdailyproduct where productdate between '" & GetDateStringForSQL(mfromDate, False) & "' and '" & GetDateStringForSQL(mtoDate, False) & "' ")
                strSQL.Append(" and acno between " & stAcNo & " and " & EnAcNo)
                ' The account number range is applied both inside the subquery and on the outer
                ' join, so only accounts in the range come back even if the accounts table holds
                ' more.
                strSQL.Append(" group by acno ) adp on a.acno = adp.acno  and a.basetype=" & pBaseType - 1 & " and a.acno between " & stAcNo & " and " & EnAcNo)
                strSQL.Append(" and a.actype between " & pFromAcType & " and " & pToAcType)
                ' The account type name is matched on code, base type and currency together, so an
                ' account whose currency has no accounttype row with the same code drops out of
                ' the report.
                strSQL.Append(" inner join accounttype at on a.actype = at.code and a.basetype = at.basetype and a.currencycode = at.currencycode ")
                ' The currency filter is skipped for a blank value or "ALL" in any case. Otherwise
                ' both sides are uppercased and embedded quotes are doubled before the value is
                ' placed in the literal.
                If pCurrency.Trim <> "" And pCurrency.Trim.ToUpper <> "ALL" Then
                    strSQL.Append(" and UPPER(a.CurrencyCode)='" & pCurrency.Trim.ToUpper.Replace("'", "''") & "' ")
                End If
                strSQL.Append(" order by acno ")
            Else
                Exit Function
            End If


            ' The SQL is written to the log only after OpenDataTable returns.
            tmptable = OpenDataTable(strSQL.ToString, "", True)
            AddToLog("GetInterestAccuredRep", strSQL.ToString)
            If tmptable.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' The template is expected to have its data table first, and the whole result set is
            ' bound to it.
            clsReportObj.m_Report.Database.Tables(0).SetDataSource(tmptable)
            ' This inner Try swallows any failure while setting header objects, so a template
            ' lacking one of them still returns with data. Assignments after the failing one are
            ' skipped.
            Try
                CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Interest Accrued Report From Date " & mfromDate.ToString("dd/MM/yyyy") & " To " & mtoDate.ToString("dd/MM/yyyy")
                CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & " / " & terminalid
                CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " System Date :" & Today.ToString("dd/MM/yyyy") & " Time :" & TimeOfDay.ToString("HH:mm")
                ' summDetail is converted implicitly to text for the formula field, so passing 1
                ' puts "1" in SummDetail for the template to test.
                clsReportObj.m_Report.DataDefinition.FormulaFields.Item("SummDetail").Text = summDetail

            Catch ex As Exception
            End Try
            blndata = True
            Return clsReportObj.m_Report
        Catch errobj As Exception
            Throw LANVOVEXError(errobj, "GetInterestAccuredRep", g_modName, True)
        Finally
            ' The report object to return is already evaluated before Finally runs, so clearing
            ' the local references here does not affect what the caller receives.
            tmptable = Nothing
            clsReportObj = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Produces insurance premium reports. detailSummary 1 lists individual rows and 2 builds a
    ''' computed summary table. recPayable 1 selects receivables (modeofpayment other than 12), and
    ''' 2 selects payables (modeofpayment 12 plus claim requests). reportOption chooses the detail
    ''' filter.
    ''' </summary>
    Public Function GetReceivablePayableReport(ByRef blnData As Boolean, ByVal detailSummary As Short, ByVal reportOption As Short, ByVal recPayable As Short, ByVal iWorkingDate As Date, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal iReportTitle As String, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim iRpttype As Integer
        Dim clsobj As New clsCallReport
        Dim iTable As New DataTable
        Dim strSQL As String
        Dim RowCol(), NewRow() As DataRow

        Try
            ' Any detailSummary other than 1 or 2 leaves iRpttype at 0, and none of the inner
            ' branches below run.
            Select Case detailSummary
                Case 1
                    iRpttype = ReportId.InsurancePremiumDetailReport
                Case 2
                    iRpttype = ReportId.InsurancePremiumSummaryReport
            End Select

            If clsobj.GetReport(iRpttype, RptFileTypeEnum.CR_RPT, True) Then
                Select Case detailSummary
                    Case 1
                        ' The WHERE clause is completed by the recPayable condition that follows.
                        ' Every later condition is prefixed with "and".
                        strSQL = " select modeofpayment,PolicyNumber,debitaccountno,a.name,i.premiumamount,i.duedate,i.validupto,i.remarks,i.processdate,i.recamount  from InsurancePremiumRequest  i  left outer join accounts a on i.debitaccountno = a.acno where "
                        Select Case recPayable
                            Case 1
                                strSQL = strSQL & " modeofpayment <> 12 "
                                iReportTitle = "Receivable"
                            Case 2
                                strSQL = strSQL & " modeofpayment = 12 "

                                iReportTitle = "Payable"
                        End Select

                        ' Option 1 lists unprocessed rows due on pFromDate alone and ignores
                        ' pToDate. Option 2 lists rows due within the range. Option 3 lists
                        ' processed rows by process date. The title is built up piece by piece, so
                        ' recPayable 2 with option 3 gives "Payable Payment Made Report for <from>
                        ' and <to>".
                        Select Case reportOption
                            Case 1
                                strSQL = strSQL & " and isnull(isprocess,0)=0  and duedate = '" & GetDateStringForSQL(pFromDate, False) & "'"
                                iReportTitle = iReportTitle & " Outstanding Report for " & pFromDate.ToString("dd/MM/yyyy")

                            Case 2
                                strSQL = strSQL & " and i.duedate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "'"
                                iReportTitle = iReportTitle & " New Record Report for " & pFromDate.ToString("dd/MM/yyyy") & " and " & pToDate.ToString("dd/MM/yyyy")
                            Case 3
                                strSQL = strSQL & " and isnull(isprocess,0)=1 "
                                strSQL = strSQL & " and processdate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "'"
                                iReportTitle = iReportTitle & " Payment Made Report for " & pFromDate.ToString("dd/MM/yyyy") & " and " & pToDate.ToString("dd/MM/yyyy")
                        End Select
                        If recPayable = 2 Then
                            ' Claim requests are appended under a fixed modeofpayment of 20, with
                            ' columns mapped by position. PolicyNumber fills debitaccountno,
                            ' amount fills both premiumamount and recamount, and claimdate fills
                            ' both duedate and validupto. UNION rather than UNION ALL removes rows
                            ' that are identical in every column.
                            strSQL = strSQL & " union select 20 modeofpayment,PolicyNumber,PolicyNumber debitaccountno, a.name,amount premiumamount,claimdate duedate,claimdate validupto,'' remarks,i.processdate,amount recamount  from claimrequest  i  left outer join accounts a on i.PolicyNumber = a.acno where "
                            Select Case reportOption
                                Case 1
                                    strSQL = strSQL & "  isnull(isprocess,0)=0  and claimdate = '" & GetDateStringForSQL(pFromDate, False) & "'"
                                Case 2
                                    strSQL = strSQL & "  i.claimdate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "'"
                                Case 3
                                    strSQL = strSQL & " isnull(isprocess,0)=1 "
                                    strSQL = strSQL & " and processdate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "'"
                            End Select
                        End If

                        ' The ORDER BY applies to the whole union and uses the output column
                        ' names, which both halves share.
                        Select Case reportOption
                            Case 1
                                strSQL = strSQL & " order by duedate"
                            Case 2
                                strSQL = strSQL & " order by duedate"
                            Case 3
                                strSQL = strSQL & " order by processdate"
                        End Select

                        ' In this method the SQL is logged before it runs, so a failing query is
                        ' still recorded.
                        AddToLog("GetReceivablePayableReport", strSQL)
                        iTable = OpenDataTable(strSQL, "", True)
                        If iTable.Rows.Count = 0 Then
                            blnData = False
                            Return Nothing
                        End If
                        clsobj.m_Report.Database.Tables(0).SetDataSource(iTable)
                        Try
                            ' The bank name and title objects are looked up inside the first
                            ' section of PageHeaderArea1, while the user and date objects are
                            ' looked up at report level.
                            CType(clsobj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(clsobj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = iReportTitle
                            CType(clsobj.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & " / " & terminalid
                            CType(clsobj.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Date :" & iWorkingDate.ToString("dd/MM/yyyy")
                            ' REPORTOPTION passes the chosen filter to the template as text.
                            clsobj.m_Report.DataDefinition.FormulaFields.Item("REPORTOPTION").Text = reportOption
                        Catch ex As Exception
                        End Try
                    Case 2
                        ' isprocess is added to the select list here because the summary filters
                        ' below read it from the in-memory table.
                        strSQL = " select modeofpayment,PolicyNumber,debitaccountno,a.name,i.premiumamount,i.duedate,i.validupto,i.remarks,i.processdate,i.recamount,i.isprocess  from InsurancePremiumRequest  i  left outer join accounts a on i.debitaccountno = a.acno where "
                        Select Case recPayable
                            Case 1
                                strSQL = strSQL & " modeofpayment <> 12 "
                                iReportTitle = "Receivable"
                            Case 2
                                strSQL = strSQL & " modeofpayment = 12 "
                                iReportTitle = "Payable"
                        End Select

                        ' Rows count if they were due in the range or processed in the range. The
                        ' parentheses keep the OR from escaping the modeofpayment condition.
                        strSQL = strSQL & " and (i.duedate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "'"
                        strSQL = strSQL & " or processdate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' )"
                        If recPayable = 2 Then
                            strSQL = strSQL & " union select 20 modeofpayment,PolicyNumber,PolicyNumber debitaccountno, a.name,amount premiumamount,claimdate duedate,claimdate validupto,'' remarks,i.processdate,amount recamount,i.isprocess   from claimrequest  i  left outer join accounts a on i.PolicyNumber = a.acno where "
                            strSQL = strSQL & " (i.claimdate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "'"
                            strSQL = strSQL & " or processdate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' )"
                        End If
                        ' Sorting by modeofpayment puts equal modes next to each other, which the
                        ' head-wise loop below relies on to emit one row per mode.
                        strSQL = strSQL & " order by modeofpayment "

                        AddToLog("GetReceivablePayableReport", strSQL)
                        iTable = OpenDataTable(strSQL, "", True)
                        If iTable.Rows.Count = 0 Then
                            blnData = False
                            Return Nothing
                        End If

                        ' Each summary row carries a serial number, a sub-serial used only for
                        ' head-wise rows, a label, a row count and a premium total. The template
                        ' receives this table instead of the raw rows.
                        Dim summaryTable As New DataTable
                        summaryTable.Columns.Add("SrNo", GetType(Integer))
                        summaryTable.Columns.Add("SubSrNo", GetType(Integer))
                        summaryTable.Columns.Add("Description", GetType(String))
                        summaryTable.Columns.Add("entryCount", GetType(Integer))
                        summaryTable.Columns.Add("Amount", GetType(Decimal))

                        ' Rows whose isprocess is DBNull match neither "isprocess=0" nor
                        ' "isprocess=1", so they are left out of both Outstanding and Received.
                        RowCol = iTable.Select("isprocess=0")
                        Dim NewdocRow As DataRow
                        If RowCol.Length > 0 Then
                            NewdocRow = summaryTable.NewRow
                            NewdocRow.Item("SrNo") = 1
                            NewdocRow.Item("Description") = "Total Outstanding"
                            NewdocRow.Item("entryCount") = RowCol.Length
                            ' Compute sums premiumamount over the same filter used for the count,
                            ' so the count and the amount describe the same rows.
                            NewdocRow.Item("Amount") = iTable.Compute("sum(premiumamount)", "isprocess=0")
                            summaryTable.Rows.Add(NewdocRow)
                        Else
                            NewdocRow = summaryTable.NewRow
                            NewdocRow.Item("SrNo") = 1
                            NewdocRow.Item("Description") = "Total Outstanding"
                            NewdocRow.Item("entryCount") = 0
                            NewdocRow.Item("Amount") = 0
                            summaryTable.Rows.Add(NewdocRow)
                        End If
                        ' This is a DataTable filter, not SQL, so the dates are wrapped in #
                        ' delimiters. Both bounds are inclusive, and processed rows due in the
                        ' range count as new as well.
                        RowCol = iTable.Select("duedate >= #" & GetDateStringForSQL(pFromDate, False) & "# and duedate <= #" & GetDateStringForSQL(pToDate, False) & "#")
                        If RowCol.Length > 0 Then
                            NewdocRow = summaryTable.NewRow
                            NewdocRow.Item("SrNo") = 2
                            NewdocRow.Item("Description") = "New Added"
                            NewdocRow.Item("entryCount") = RowCol.Length
                            NewdocRow.Item("Amount") = iTable.Compute("sum(premiumamount)", "duedate >= #" & GetDateStringForSQL(pFromDate, False) & "# and duedate <= #" & GetDateStringForSQL(pToDate, False) & "#")
                            summaryTable.Rows.Add(NewdocRow)
                        Else
                            NewdocRow = summaryTable.NewRow
                            NewdocRow.Item("SrNo") = 2
                            NewdocRow.Item("Description") = "New Added"
                            NewdocRow.Item("entryCount") = 0
                            NewdocRow.Item("Amount") = 0
                            summaryTable.Rows.Add(NewdocRow)
                        End If

                        ' Each of the first three rows is added even when nothing matches, with
                        ' count and amount set to 0, so SrNo 1 to 3 are present on every summary.
                        RowCol = iTable.Select("isprocess=1")
                        If RowCol.Length > 0 Then
                            NewdocRow = summaryTable.NewRow
                            NewdocRow.Item("SrNo") = 3
                            NewdocRow.Item("Description") = "Total Received"
                            NewdocRow.Item("entryCount") = RowCol.Length
                            NewdocRow.Item("Amount") = iTable.Compute("sum(premiumamount)", "isprocess=1")
                            summaryTable.Rows.Add(NewdocRow)
                        Else
                            NewdocRow = summaryTable.NewRow
                            NewdocRow.Item("SrNo") = 3
                            NewdocRow.Item("Description") = "Total Received"
                            NewdocRow.Item("entryCount") = 0
                            NewdocRow.Item("Amount") = 0
                            summaryTable.Rows.Add(NewdocRow)
                        End If

                        ' Row 4 is a heading with zero values. Head-wise rows start at SrNo 5 and
                        ' SubSrNo 1, and previousOption starts at 0, so a row whose mode is 0 can
                        ' never open a group.
                        Dim previousOption As Integer = 0
                        NewdocRow = summaryTable.NewRow
                        NewdocRow.Item("SrNo") = 4
                        NewdocRow.Item("Description") = "Head Wise Total"
                        NewdocRow.Item("entryCount") = 0
                        NewdocRow.Item("Amount") = 0
                        summaryTable.Rows.Add(NewdocRow)
                        Dim tsrno As Integer = 5
                        Dim subsrno As Integer = 1
                        Dim ecount As Integer, amount As Decimal
                        ' A row is emitted each time modeofpayment changes. With sorted modes 1,
                        ' 1, 12, 20 this gives Cash (SrNo 5, SubSrNo 1), Application Fees (6, 2)
                        ' and Claim Payable (7, 3), followed by the total at SrNo 8.
                        For Each mitem As DataRow In iTable.Rows
                            If previousOption <> mitem("modeofpayment") Then
                                NewRow = Nothing
                                NewRow = iTable.Select("modeofpayment=" & mitem("modeofpayment"))
                                NewdocRow = summaryTable.NewRow
                                NewdocRow.Item("SrNo") = tsrno
                                NewdocRow.Item("SubSrNo") = subsrno
                                ' Codes not listed here leave Description unset, so the row
                                ' reaches the report with a null label.
                                Select Case mitem("modeofpayment")
                                    Case 1
                                        NewdocRow.Item("Description") = "Cash"
                                    Case 2
                                        NewdocRow.Item("Description") = "Direct Debit"
                                    Case 3
                                        NewdocRow.Item("Description") = "ECS"
                                    Case 6
                                        NewdocRow.Item("Description") = "Direct Cash"
                                    Case 12
                                        NewdocRow.Item("Description") = "Application Fees"
                                    Case 13
                                        NewdocRow.Item("Description") = "Handling Fees"
                                    Case 14
                                        NewdocRow.Item("Description") = "Deed Fees"
                                    Case 15
                                        NewdocRow.Item("Description") = "Fixed Charges"
                                    Case 16
                                        NewdocRow.Item("Description") = "Disbursement From Payable"
                                    Case 17
                                        NewdocRow.Item("Description") = "Loan Disbursement Debit Interest "
                                    Case 18
                                        NewdocRow.Item("Description") = "Insurance"
                                    Case 20
                                        NewdocRow.Item("Description") = "Claim Payable"
                                End Select
                                ' Count and sum cover every row of this mode in the table, not
                                ' just the current row. Val on the value concatenated with ""
                                ' turns a null result into 0.
                                NewdocRow.Item("entryCount") = Val(iTable.Compute("count(modeofpayment)", "modeofpayment=" & mitem("modeofpayment")) & "")
                                NewdocRow.Item("Amount") = Val(iTable.Compute("sum(premiumamount)", "modeofpayment=" & mitem("modeofpayment")) & "")
                                ' The running totals add only the head-wise rows, so the grand
                                ' total is independent of the Outstanding, New Added and Received
                                ' rows above.
                                ecount += NewdocRow.Item("entryCount")
                                amount += NewdocRow.Item("Amount")
                                summaryTable.Rows.Add(NewdocRow)
                                previousOption = mitem("modeofpayment")
                                tsrno = tsrno + 1
                                subsrno = subsrno + 1
                            End If

                        Next
                        ' The total row takes the next serial after the last head and leaves
                        ' SubSrNo null.
                        NewdocRow = summaryTable.NewRow
                        NewdocRow.Item("SrNo") = tsrno
                        NewdocRow.Item("Description") = "Grand Toial"
                        NewdocRow.Item("entryCount") = ecount
                        NewdocRow.Item("Amount") = amount
                        summaryTable.Rows.Add(NewdocRow)

                        clsobj.m_Report.Database.Tables(0).SetDataSource(summaryTable)
                        Try
                            CType(clsobj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            ' The summary title adds the date range after the Receivable or
                            ' Payable label set by the recPayable switch.
                            CType(clsobj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = iReportTitle & " Summary Report for " & pFromDate.ToString("dd/MM/yyyy") & " and " & pToDate.ToString("dd/MM/yyyy")
                            CType(clsobj.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & " / " & terminalid
                            CType(clsobj.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Date :" & iWorkingDate.ToString("dd/MM/yyyy")
                            clsobj.m_Report.DataDefinition.FormulaFields.Item("REPORTOPTION").Text = reportOption
                        Catch ex As Exception
                        End Try
                End Select
            Else
                ' In this method a template that fails to load sets the flag False explicitly
                ' before returning Nothing.
                blnData = False
                Return Nothing
            End If
            ' Both the detail and summary branches fall through to here after binding their table.
            blnData = True
            Return clsobj.m_Report
        Catch EX As Exception
            Throw LANVOVEXError(EX, "GetReceivablePayableReport", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists the GL accounts configured in InterBankBorrowing for borrowing, tier 1 capital and
    ''' tier 2 capital. Each union branch puts clearbalance into its own column and zeros the other
    ''' two, so the template can total each kind separately. The literal code 1 to 3 fixes the row
    ''' order.
    ''' </summary>
    Public Function GetInterbankBorrowing(ByRef blnData As Boolean, ByVal mBranchCode As Integer, ByVal mworkingdate As Date, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim clsReportObj As New clsCallReport
        Dim ctable As New DataTable
        Dim strSql As String
        Dim wDate As String = GetDateStringForSQL(mworkingdate, False)
        Try
            strSql = " SELECT 1 code,'Borrowing GL Ac No' Descr,A.NAME, B.ACNO, B.BRANCHCODE, B.clearbalance CLOSINGBALANCE, B.clearbalance BorrowingBalance,0 Tier1Balance,0 tier2Balance FROM ACCOUNTS A, GLPL B, InterBankBorrowing C  " & _
                    " WHERE BASETYPE = 1 And A.ACNO = B.ACNO" & _
                    " And B.ACNO = C.BorrowingGLAcNo " & _
                    " Union SELECT  2 code,'Tier1 Capital  GL Ac No' Descr,A.NAME, B.ACNO, B.BRANCHCODE, B.clearbalance CLOSINGBALANCE, 0 BorrowingBalance,B.clearbalance Tier1Balance,0 tier2Balance " & _
                    " FROM ACCOUNTS A, GLPL B, InterBankBorrowing C" & _
                    " WHERE BASETYPE = 1 AND A.ACNO = B.ACNO AND B.ACNO = C.Tier1CapitalGLAcNo" & _
                    " union SELECT  3 code,'Tier2 Capital GL Ac No' Descr,A.NAME, B.ACNO, B.BRANCHCODE, B.clearbalance CLOSINGBALANCE, 0 BorrowingBalance,0 Tier1Balance,B.clearbalance tier2Balance FROM ACCOUNTS A, GLPL B, InterBankBorrowing C  " & _
                   " WHERE BASETYPE = 1 And A.ACNO = B.ACNO And B.ACNO = C.Tier2CapitalGLAcNo "

            strSql = strSql & " ORDER BY code "

            ' When the template fails to load, control leaves the Try without a Return, so the
            ' function yields Nothing and blnData keeps the caller's value.
            If clsReportObj.GetReport(ReportId.InterBankBorrowingReport, RptFileTypeEnum.CR_RPT, True) = True Then
                ' This OpenDataTable overload is also given the existing table, and its return
                ' value replaces ctable.
                ctable = OpenDataTable(strSql, ctable, "", True)
                If ctable Is Nothing OrElse ctable.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                Else
                    clsReportObj.m_Report.Database.Tables(0).SetDataSource(ctable)
                    ' These header assignments are outside any inner Try, so a missing text object
                    ' goes through LANVOVEXError and no report is returned.
                    CType(clsReportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("tBoxBankTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(clsReportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("tBoxReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Inter Bank Borrowing Report As On " & mworkingdate.ToString("dd/MM/yyyy")
                    CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & " / " & terminalid
                End If
                ' blnData is set True only after the data source and header objects have been set.
                blnData = True
                Return clsReportObj.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterbankBorrowing", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Binds the table returned by dRatioAnalysisAccounts.GetRatioAnalysis to the ratio analysis
    ''' template and labels it with the working date. No SQL is built here.
    ''' </summary>
    Public Function GetRatioAnalysis(ByRef blnData As Boolean, ByVal mBranchCode As Integer, ByVal mworkingdate As Date, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim clsReportObj As New clsCallReport
        Dim ctable As New DataTable
        Dim ObjAccount As New dRatioAnalysisAccounts
        Try
            ' A failed template load exits with Nothing before the data is fetched, leaving
            ' blnData unchanged.
            If clsReportObj.GetReport(ReportId.RatioAnalysisReport, RptFileTypeEnum.CR_RPT, True) = False Then Exit Function
            ctable = ObjAccount.GetRatioAnalysis
            If ctable Is Nothing OrElse ctable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                clsReportObj.m_Report.Database.Tables(0).SetDataSource(ctable)
                ' These header assignments have no inner Try either, so a template lacking one of
                ' these objects raises through LANVOVEXError.
                CType(clsReportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("tBoxBankTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(clsReportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("tBoxReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Ratio Analysis As On " & mworkingdate.ToString("dd/MM/yyyy")
                CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & " / " & terminalid
            End If
            blnData = True
            Return clsReportObj.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRatioAnalysis", g_modName, True)
        End Try
    End Function

End Class
