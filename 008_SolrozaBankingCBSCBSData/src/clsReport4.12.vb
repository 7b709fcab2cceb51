' Builds Crystal Reports documents for agent commission and loan repayment schedules. Each
' function composes SQL text, loads rows with OpenDataTable and binds the DataTable to the
' report's first table. It then writes the bank header, title, date/time and user texts into named
' text objects. All follow the same order: add a branch filter unless the branch is HOBRANCHCODE,
' load the layout through clsCallReport.GetReport, query, and return Nothing with the ByRef flag
' set False when the query is empty. Text objects are set inside an inner Try that swallows
' errors, while any other exception is passed through LANVOVEXError and rethrown.
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns the agent commission report for agent codes lngStAgent..lngEnAgent over
    ''' varStDate..varEnDate. Rows come from today's transaction table, the monthly history or both,
    ''' depending on where the dates fall relative to mWorkingDate. blndata is set True only when a
    ''' bound report is returned.
    ''' </summary>
    Public Function getAgentCommissionReport(ByRef blndata As Boolean, ByVal lngStAgent As Integer, ByVal lngEnAgent As Integer, _
    ByVal varStDate As Date, ByVal varEnDate As Date, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument
        Dim dTableHist As DataTable = New DataTable
        Dim mReport As clsCallReport = New clsCallReport
        Dim tblmain As DataTable
        Dim mSelectionString As String
        Dim strsql As String = "" : Dim strmode As String
        Dim strTableName As String
        Dim mBranchName As String
        Dim strAgentname As String
        mSelectionString = "" : strmode = ""

        Try
            ' The head office branch sees every branch. Any other branch gets an extra branchcode
            ' condition, which is reused by the name lookup and both data queries.
            If mBranchCode <> HOBRANCHCODE Then
                mSelectionString = " and a.branchcode =" & mBranchCode
            End If

            ' Uses IN, not BETWEEN, so only the two endpoint agents are read; their names go into
            ' the title. Rows are ordered by branchcode then code, so the first row is not
            ' necessarily the one whose code is lngStAgent.
            strsql = " select a.* from dailyagent a where code in (" & lngStAgent & "," & lngEnAgent & ")" & mSelectionString & " order by " & _
                        "a.branchcode,a.code"
            tblmain = OpenDataTable(strsql, "", True)
            Dim iCount As Integer
            strAgentname = "" : mBranchName = ""
            ' Row 0 gives the "From" name and row 1's agentname is kept in mBranchName as the "To"
            ' name. When both codes are equal, or one code has no row, only one row returns and
            ' the "To" part stays empty.
            If tblmain.Rows.Count > 0 Then
                For iCount = 0 To tblmain.Rows.Count - 1
                    If iCount = 0 Then
                        strAgentname = tblmain.Rows(iCount)!agentname
                    End If
                    If iCount = 1 Then
                        mBranchName = tblmain.Rows(iCount)!agentname
                    End If
                Next

                ' Example: agents 10 and 25 named "Ravi" and "Mena" give " For The Agent From :
                ' Ravi To Mena". With no matching rows, strmode stays empty and the title starts
                ' directly with the date part.
                strmode = " For The Agent From : " & strAgentname & " To " & mBranchName
            End If

            ' The range condition is added only after the name lookup, so the lookup saw just the
            ' endpoints while the data queries cover every code between them.
            mSelectionString = mSelectionString & " and a.code between " & lngStAgent & " and  " & lngEnAgent

            strsql = ""
            ' Report layout must load before querying; on failure Nothing is returned and blndata
            ' is left unchanged.
            If mReport.GetReport(267, RptFileTypeEnum.rptTypeText, True) = False Then
                Return Nothing
            End If


            strmode = "Agent Commission Report " & strmode

            ' Dates use an EN-US culture so month abbreviations do not depend on the machine's
            ' regional settings.
            strmode = strmode & " And For the Date From : " & varStDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & varEnDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))


            ' When the range ends on the working date, the current day's rows are read from
            ' dailytransactions. This part carries no date condition; it relies on the join
            ' between transactiondate and trndate.
            If varEnDate = mWorkingDate Then
                strsql = "select a.code as AgentCode,a.AgentName as agentname,a.AccountCode as accountcode,sum(TransactionAmount) as Amt,c.amount as Commission,at.AlphaCode,c.CurrencyCode,c.Trndate " & _
                " from dailyAgent a,dailydepositTransaction b, dailytransactions c,AccountType at,Accounts ac " & _
                 " Where b.acno = ac.acno and at.Code =ac.Actype and UPPER(at.CurrencyCode) = UPPER(ac.CurrencyCode) and " & _
                 " a.Code = b.AgentCode And a.branchcode = b.branchcode and a.accountcode = c.acno and b.branchcode = c.branchcode " & _
                 " and b.transactiondate = c.trndate and c.vouchertype = " & 96 & mSelectionString & " group by a.code,agentName,c.amount,AccountCode,at.AlphaCode,c.CurrencyCode,c.Trndate    "
            End If

            ' UNION ALL is inserted only when both the current-day part above and the history part
            ' below are built. The history part's ORDER BY then sorts the combined result.
            If varStDate < mWorkingDate And varEnDate = mWorkingDate Then
                strsql = strsql & " union all "
            End If
            ' Any start date before the working date pulls history rows bounded by
            ' varStDate..varEnDate.
            If varStDate < mWorkingDate Then

                ' A range inside one calendar month reads the table GetTrnMonthTableName returns
                ' for that month. Example: 5 Mar to 20 Mar uses the March table, while 25 Feb to 3
                ' Mar spans two months and reads monthlytransactions.
                If varStDate.Month = varEnDate.Month And varStDate.Year = varEnDate.Year Then
                    strTableName = GetTrnMonthTableName(varStDate, True)
                Else
                    strTableName = "monthlytransactions"
                End If

                strsql = strsql & " select a.code as AgentCode,a.AgentName as agentname,a.AccountCode as accountcode,sum(TransactionAmount) as Amt,c.amount as Commission,at.AlphaCode,ac.CurrencyCode,C.TrnDate " & _
                 " from dailyAgent a,dailydepositTransaction b, " & strTableName & " c,AccountType at,Accounts ac " & _
                  " Where b.Acno = ac.acno  and at.code = ac.Actype and UPPER(at.CurrencyCode) = UPPER(ac.CurrencyCode)" & _
                  " and a.Code = b.AgentCode And a.branchcode = b.branchcode and a.accountcode = c.acno and b.branchcode = c.branchcode " & _
                  " and b.transactiondate = c.trndate and c.vouchertype = " & 96 & " and b.transactiondate between '" & GetDateStringForSQL(varStDate, False) & "' and '" & GetDateStringForSQL(varEnDate, False) & "' " & _
                 mSelectionString & " group by a.code,agentName, c.amount ,AccountCode,at.AlphaCode,ac.CurrencyCode,C.TrnDate order by AlphaCode,Trndate "
            End If
            dTableHist = New DataTable
            ' The final SQL is logged before it runs, so the exact text can be read back when the
            ' query fails.
            AddToLog("getAgentCommissionReport", strsql)
            dTableHist = OpenDataTable(strsql, "", True)

            ' An empty result sets blndata False and returns Nothing, so callers must check the
            ' flag or the return value before showing anything.
            If dTableHist.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' The result set replaces the first table of the loaded layout; its column aliases
            ' must match the fields the layout expects.
            mReport.m_Report.Database.Tables(0).SetDataSource(dTableHist)

            Try
                ' This layout names the header object txtbankname, whereas the loan layouts use
                ' txtbrname.
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strmode
                ' The footer date is the working date, not the machine date, while the time is the
                ' machine's current time of day.
                CType(mReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            Catch ex As Exception
            End Try
            ' Reached only after data binding succeeded; failures in setting text objects above do
            ' not prevent it.
            blndata = True
            Return mReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getAgentCommissionReport", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns the repayment schedule for accounts dblStAcNo..dblEnAcNo from
    ''' loanrepaymentsschedule. It can be narrowed by installment type, account opening dates and
    ''' account status.
    ''' </summary>
    Public Function getLoanRePaymentSchedule(ByRef blnData As Boolean, ByVal dblStAcNo As Double, ByVal dblEnAcNo As Double, _
  ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal pIncludeClosedAc As Boolean = True, _
  Optional ByVal installmentType As System.Int16 = 0, Optional ByVal acOpenFromDate As Date = Nothing, Optional ByVal acOpenToDate As Date = Nothing _
  ) As ReportDocument

        Dim mReport As New clsCallReport
        Dim dTable As DataTable
        Dim strsql As New Text.StringBuilder : Dim mStrStAcNos As New Text.StringBuilder : Dim strRepTitle As New Text.StringBuilder

        Try
            If mBranchCode <> HOBRANCHCODE Then
                mStrStAcNos.Append(" and a.branchcode =" & mBranchCode)
            End If

            ' When closed accounts are not wanted, rows whose c.Status is 9 are dropped; the
            ' default True keeps them.
            If pIncludeClosedAc = False Then
                mStrStAcNos.Append(" and c.Status <> 9")
            End If

            If mReport.GetReport(283, RptFileTypeEnum.rptTypeClassic, True) = False Then
                Return Nothing
            End If

            strRepTitle.Append("Loan RePayment Schedule Report For A/c No From : " & dblStAcNo & _
                               " To " & dblEnAcNo)

            ' Title mapping: 3 gives "ALL", 2 "Normal-UnEven", 1 "Normal-Uniform", and any other
            ' value, including the default 0, "Equated".
            strRepTitle.Append(",Installment Type : " & IIf(installmentType = 3, "ALL", IIf(installmentType = 2, "Normal-UnEven", IIf(installmentType = 1, "Normal-Uniform", "Equated"))))

            ' The schedule rows are joined to loandetails, accounts and ACCOUNTMASTER on acno.
            ' GetIsNullForSQL supplies the database's null-replacement function, so a missing
            ' OVERDUE5 reports as 0. Branch and status conditions from mStrStAcNos follow the
            ' account range.
            strsql.Append(" select a.acno,c.name,a.branchcode,a.serialno,b.principle,a.amount as InstAmt,  a.interest," & _
                          "a.principlebreakup,a.BalancePrincipal ,b.NumberOfInst,b.FirstInstDate,b.InstFrequency,b.InstallmentType,a.InstalmentDate,a.paymentdate, AM.CLEARBALANCE, " & _
                           GetIsNullForSQL() & "(b.OVERDUE5,0) OVERDUEAMT  from loanrepaymentsschedule a,loandetails b, accounts c, ACCOUNTMASTER AM " & _
                          " Where a.acno = b.acno and a.acno =c.acno AND A.ACNO = AM.ACNO And a.acno between " & dblStAcNo & "  and " & _
                          dblEnAcNo & mStrStAcNos.ToString)

            ' Type 3 means all types, so only other values add an instalmenttype condition; the
            ' default 0 filters to type 0.
            If installmentType <> 3 Then
                strsql.Append(" and a.instalmenttype = " & installmentType)
            End If

            ' An omitted Date parameter equals Date.MinValue, so "> Nothing" holds only for a
            ' supplied date. Both bounds must be given, or neither the filter nor its title text
            ' is added.
            If acOpenFromDate > Nothing AndAlso acOpenToDate > Nothing Then
                strsql.Append(" and c.openingdate between '" & GetDateStringForSQL(acOpenFromDate, False) & "' and '" & GetDateStringForSQL(acOpenToDate, False) & "'")
                strRepTitle.Append(",A/c Opened Date From  " & acOpenFromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & _
                               " To " & acOpenToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")))
            End If

            ' ORDER BY is appended last because every optional condition above must precede it.
            strsql.Append(" order by a.acno,a.serialno ")

            dTable = New DataTable
            AddToLog("getLoanRePaymentSchedule", strsql.ToString)
            dTable = OpenDataTable(strsql.ToString, "", True)

            If dTable.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            mReport.m_Report.Database.Tables(0).SetDataSource(dTable)

            Try
                ' "As on Date" is appended after the filter texts, so it always ends the title.
                strRepTitle.Append(", As on Date : " & mWorkingDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")))
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strRepTitle.ToString
                CType(mReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            Catch ex As Exception
            End Try

            blnData = True

            Return mReport.m_Report
        Catch ex As Exception
            ' Builders are emptied and released before the wrapped exception is rethrown; the
            ' rethrow happens regardless.
            If strsql IsNot Nothing Then strsql.Length = 0 : strsql = Nothing
            If mStrStAcNos IsNot Nothing Then mStrStAcNos.Length = 0 : mStrStAcNos = Nothing
            If strRepTitle IsNot Nothing Then strRepTitle.Length = 0 : strRepTitle = Nothing
            Throw LANVOVEXError(ex, "getLoanRePaymentSchedule", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Produces the same schedule report as getLoanRePaymentSchedule, but the schedule rows come
    ''' from the table named by strTableName. There are no installment-type or opening-date filters,
    ''' and the title gets only the account range and as-on date.
    ''' </summary>
    Public Function getLoanRePaymentSchedulebyTable(ByRef blnData As Boolean, ByVal dblStAcNo As Double, ByVal dblEnAcNo As Double, _
       ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, _
       ByVal strTableName As String, Optional ByVal pIncludeClosedAc As Boolean = True _
       ) As ReportDocument

        Dim mReport As New clsCallReport
        Dim dTable As DataTable
        Dim strsql As New Text.StringBuilder : Dim mStrStAcNos As New Text.StringBuilder : Dim strRepTitle As New Text.StringBuilder

        Try
            If mBranchCode <> HOBRANCHCODE Then
                mStrStAcNos.Append(" and a.branchcode =" & mBranchCode)
            End If

            If pIncludeClosedAc = False Then
                mStrStAcNos.Append(" and c.Status <> 9")
            End If

            ' Uses the same layout number as getLoanRePaymentSchedule, so both queries must return
            ' the same column set.
            If mReport.GetReport(283, RptFileTypeEnum.rptTypeClassic, True) = False Then
                Return Nothing
            End If

            strRepTitle.Append("Loan RePayment Schedule Report For A/c No From : " & dblStAcNo & _
                               " To " & dblEnAcNo)

            strRepTitle.Append(", As on Date : " & mWorkingDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")))

            ' The table name must start with a letter or underscore, then use only letters,
            ' digits, _, $, # or dots, so "schema.table" passes. Null becomes "" and fails because
            ' at least one character is required. The ArgumentException goes through the outer
            ' Catch, so callers receive whatever LANVOVEXError wraps it in.
            If Not Text.RegularExpressions.Regex.IsMatch(If(strTableName, ""), "^[A-Za-z_][A-Za-z0-9_$#.]*$") Then
                Throw New ArgumentException("Invalid table name.", "strTableName")
            End If

            ' The validated name is placed directly into FROM with alias a, and every join and
            ' condition refers to that alias.
            strsql.Append(" select a.acno,c.name,a.branchcode,a.serialno,b.principle,a.amount as InstAmt,  a.interest," & _
                          "a.principlebreakup,a.BalancePrincipal ,b.NumberOfInst,b.FirstInstDate,b.InstFrequency,b.InstallmentType,a.InstalmentDate,a.paymentdate, AM.CLEARBALANCE, " & _
                           GetIsNullForSQL() & "(b.OVERDUE5,0) OVERDUEAMT  from " & strTableName & " a,loandetails b, accounts c, ACCOUNTMASTER AM " & _
                          " Where a.acno = b.acno and a.acno =c.acno AND A.ACNO = AM.ACNO And a.acno between " & dblStAcNo & "  and " & _
                          dblEnAcNo & mStrStAcNos.ToString & " order by a.acno,a.serialno ")
            dTable = New DataTable
            ' Logged under the tag "getLoanRePaymentSchedule", so these entries share a label with
            ' that function's log lines.
            AddToLog("getLoanRePaymentSchedule", strsql.ToString)
            dTable = OpenDataTable(strsql.ToString, "", True)

            If dTable.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            mReport.m_Report.Database.Tables(0).SetDataSource(dTable)

            Try

                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strRepTitle.ToString
                CType(mReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            Catch ex As Exception
            End Try

            blnData = True

            Return mReport.m_Report
        Catch ex As Exception
            If strsql IsNot Nothing Then strsql.Length = 0 : strsql = Nothing
            If mStrStAcNos IsNot Nothing Then mStrStAcNos.Length = 0 : mStrStAcNos = Nothing
            If strRepTitle IsNot Nothing Then strRepTitle.Length = 0 : strRepTitle = Nothing
            Throw LANVOVEXError(ex, "getLoanRePaymentSchedulebyTable", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns a single account's current schedule in the main report and its LoanRepaySchHistory
    ''' rows in a subreport. The range runs from dblStAcNo to itself.
    ''' </summary>
    Public Function getLoanRePaymentScheduleCorrHist(ByRef blnData As Boolean, ByVal dblStAcNo As Double, _
        ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, _
        Optional ByVal pIncludeClosedAc As Boolean = True _
        ) As ReportDocument

        Dim mReport As New clsCallReport
        Dim dTable, dTableHist As DataTable
        Dim strsql As New Text.StringBuilder : Dim mStrStAcNos As New Text.StringBuilder : _
        Dim strRepTitle As New Text.StringBuilder

        Try
            If mBranchCode <> HOBRANCHCODE Then
                mStrStAcNos.Append(" and a.branchcode =" & mBranchCode)
            End If

            If pIncludeClosedAc = False Then
                mStrStAcNos.Append(" and c.Status <> 9")
            End If

            ' A different layout from the plain schedule report; it must contain the subreport
            ' named below.
            If mReport.GetReport(13569, RptFileTypeEnum.rptTypeText, True) = False Then
                Return Nothing
            End If

            strRepTitle.Append("Loan RePayment Schedule Correction Report For A/c No For : " & dblStAcNo)

            strRepTitle.Append(", As on Date : " & mWorkingDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")))
            strsql.Append(" select a.acno,c.name,a.branchcode,a.serialno,b.principle,a.amount as InstAmt,  a.interest," & _
                  "a.principlebreakup,a.BalancePrincipal ,b.NumberOfInst,b.FirstInstDate,b.InstFrequency,b.InstallmentType,a.InstalmentDate,a.paymentdate, AM.CLEARBALANCE, " & _
                   GetIsNullForSQL() & "(b.OVERDUE5,0) OVERDUEAMT  from loanrepaymentsschedule a,loandetails b, accounts c, ACCOUNTMASTER AM  " & _
                            "Where a.acno = b.acno and a.acno =c.acno AND A.ACNO = AM.ACNO And a.acno between " & dblStAcNo & "  and " & _
                          dblStAcNo & mStrStAcNos.ToString & " order by a.acno,a.serialno ")

            dTable = New DataTable
            AddToLog("getLoanRePaymentScheduleCorrHist", strsql.ToString)
            dTable = OpenDataTable(strsql.ToString, "", True)

            ' With no current schedule rows the history is never queried and the function returns
            ' Nothing.
            If dTable.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            ' The builder is cleared and reused for the history query, keeping the same joins and
            ' filters against the history table.
            strsql.Clear()

            strsql.Append(" select a.acno,c.name,a.branchcode,a.serialno,b.principle,a.amount as InstAmt,  a.interest," & _
                "a.principlebreakup,a.BalancePrincipal ,b.NumberOfInst,b.FirstInstDate,b.InstFrequency,b.InstallmentType,a.InstalmentDate,a.paymentdate, AM.CLEARBALANCE, " & _
                 GetIsNullForSQL() & "(b.OVERDUE5,0) OVERDUEAMT  from LoanRepaySchHistory a,loandetails b, accounts c, ACCOUNTMASTER AM  " & _
                          "Where a.acno = b.acno and a.acno =c.acno AND A.ACNO = AM.ACNO And a.acno between " & dblStAcNo & "  and " & _
                        dblStAcNo & mStrStAcNos.ToString & " order by a.acno,a.serialno ")
            dTableHist = New DataTable
            ' The history result is not checked for rows, so the subreport can be bound to an
            ' empty table while the main report still has data.
            dTableHist = OpenDataTable(strsql.ToString, "", True)

            mReport.m_Report.Database.Tables(0).SetDataSource(dTable)
            ' The subreport name must exist in the layout. This binding sits outside the inner
            ' Try, so a missing subreport reaches the outer Catch and is rethrown through
            ' LANVOVEXError.
            mReport.m_Report.Subreports.Item("LoanRePaymentCorrectionA41").Database.Tables(0).SetDataSource(dTableHist)

            Try
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strRepTitle.ToString
                CType(mReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            Catch ex As Exception
            End Try

            blnData = True

            Return mReport.m_Report
        Catch ex As Exception
            If strsql IsNot Nothing Then strsql.Length = 0 : strsql = Nothing
            If mStrStAcNos IsNot Nothing Then mStrStAcNos.Length = 0 : mStrStAcNos = Nothing
            If strRepTitle IsNot Nothing Then strRepTitle.Length = 0 : strRepTitle = Nothing
            Throw LANVOVEXError(ex, "getLoanRePaymentScheduleCorrHist", g_modName, True)
        End Try
    End Function


End Class
