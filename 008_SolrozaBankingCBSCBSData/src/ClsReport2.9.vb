' Builds a Crystal summary register of draft (DD), mail transfer (MT) or telegraphic transfer (TT)
' issues for a list of accounts on one date, with per-account counts and amounts of issued, paid
' and cancelled instruments plus opening and closing balances. GetDDIssueSummery chooses the
' transaction table from the report date and database type, composes one SQL statement of
' correlated subqueries, runs it through OpenDataTable and binds the rows to the report loaded by
' clsCallReport. It then stamps the title, header, system time and user fields. The caller gets
' the report, or Nothing with blnData set to False when no rows come back.
Imports Solroza.Banking.CBS.Enums

Partial Public Class ClsReport2
    Inherits clsCommon

#Region "DD Issue Summery"
    Public Function GetDDIssueSummery(ByRef blnData As Boolean, ByVal intBrSel As Short, ByVal intDDSummOpt As Short, ByVal dblDDSummTypeAcNo As Long, ByVal dblDDSummAcNo As Long, ByVal varDDSummDate As Object, ByVal mBranchCode As Integer, ByVal mWorkingDate As Object, ByVal UserId As String, ByVal TerminalId As Integer, ByVal AccountCodeList As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSqlCmd As String = ""
        Dim CrPt As clsCallReport = New clsCallReport
        Dim dt As DataTable = New DataTable
        Dim Ds As DataTable = New DataTable
        Dim strCondition As String = ""
        Dim strBase As String = ""
        Dim strVouConstitution As String = ""
        Dim objsql As New clsSqlServer
        Try
            ' Set before any early exit, so every path that leaves without reaching the final
            ' assignment returns Nothing.
            GetDDIssueSummery = Nothing
            ' Picks the table for the non-current-date query: the date matching the working date
            ' maps to DailyTransactions, Oracle to MonthlyTransactions, and RDBMSType 2 to a
            ' per-month table named "trn" plus the abbreviated month and four-digit year,
            ' formatted by the current culture. strBase is only read in the Else branch below,
            ' because the current-date query names dailytransactions directly.
            If CDate(varDDSummDate) = mWorkingDate Then
                strBase = "DailyTransactions"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strBase = "MonthlyTransactions"
            ElseIf SqP.RDBMSType = 2 Then
                strBase = "trn" & CStr(CDate(varDDSummDate).ToString("MMMyyyy"))
            End If

            ' Builds the filter shared by every subquery: option 1 keeps sub-code DD with voucher
            ' type 2, option 2 MT with 4, and option 3 TT with 20. Any other value leaves the
            ' filter empty, so the subqueries do not narrow by sub-code. For example, option 2
            ' gives " and UPPER(subtrcode) ='MT' and vouchertype =4".
            Select Case intDDSummOpt
                Case 1
                    strVouConstitution = strVouConstitution & " and UPPER(subtrcode) ='DD' and vouchertype =" & 2
                Case 2
                    strVouConstitution = strVouConstitution & " and UPPER(subtrcode) ='MT' and vouchertype =" & 4
                Case 3
                    strVouConstitution = strVouConstitution & " and UPPER(subtrcode) ='TT' and vouchertype =" & 20
            End Select


            ' The report template must load before any SQL runs. If GetReport returns False, the
            ' function leaves through the Else branch, blnData is not touched, and the result is
            ' Nothing.
            If CrPt.GetReport(52, EnumClass.RptFileTypeEnum.RPT, True) Then
                ' intBrSel 1 keeps remittance rows whose isforconstituentbank is null, and any
                ' other value keeps rows where it is set. The clause is appended to every subquery
                ' together with strVouConstitution.
                If intBrSel = 1 Then
                    strCondition = " and y.isforconstituentbank is null "
                Else
                    strCondition = " and y.isforconstituentbank is not null "
                End If
                ' Report date equal to the working date: every figure comes from
                ' dailytransactions, and balances come from the live accounts and glpl rows.
                ' Otherwise the figures come from the strBase table and from the balances history.
                If CDate(varDDSummDate) = CDate(mWorkingDate) Then
                    ' Each subquery is correlated to the outer row by account, branch and date. cr
                    ' counts credit-side rows (crdr up to 3) that are not cancelled (status null
                    ' or 0) and are not duplicate instruments. dr counts debit-side rows (crdr 4
                    ' to 6) whose instrument alpha, compared without case, and number match a
                    ' ddpaid row paid on that date. cn counts instruments with status 2 whose
                    ' cancellation is authorised in remittransaction on that date. GetIsNullForSQL
                    ' supplies the null-replacement function, so an empty match yields 0 rather
                    ' than null.
                    strSqlCmd = " select distinct(a.acno), " & _
                        " (select " & GetIsNullForSQL() & "(count(*),0) from dailytransactions z, trnremitdetails y " & _
                        " Where z.BranchCode = y.BranchCode And z.TrnDate = y.TrnDate And z.Auto = y.Auto " & _
                        " and z.acno = y.acno and " & GetIsNullForSQL() & "(z.status,0)=0 and z.TrnDate =a.trndate and z.acno = a.acno " & _
                        " and (y.dupinstrumentstatus<>1 or y.dupinstrumentstatus is null) " & _
                        " and z.crdr<=3 " & _
                        " and z.branchcode = a.branchcode " & strVouConstitution & strCondition
                    ' The printstatus = 1 condition applies only to drafts, and only to the credit
                    ' count and the credit amount. Debit and cancel figures are not narrowed by
                    ' print status.
                    If intDDSummOpt = 1 Then
                        strSqlCmd = strSqlCmd & " and printstatus =1 "
                    End If
                    strSqlCmd = strSqlCmd & " ) as cr, " & _
                        " (select " & GetIsNullForSQL() & "(count(*),0) from dailytransactions z, trnremitdetails y,ddpaid x " & _
                        " Where z.Auto = y.Auto And z.TrnDate = y.TrnDate And z.BranchCode = y.BranchCode " & _
                        " and x.branchcode = y.branchcode and y.acno= x.acno " & _
                        " and UPPER(y.instrumentalpha) = UPPER(x.alphacode) " & _
                        " and y.instrumentnumber =x.instrumentnumber " & _
                        " and x.paidDate = a.trndate " & _
                        " and " & GetIsNullForSQL() & "(z.status,0)=0 " & _
                        " and z.acno =a.acno and z.branchcode = a.branchcode " & strVouConstitution & " and z.crdr >=4 and z.crdr <=6 " & strCondition & ") as dr, " & _
                        " (select " & GetIsNullForSQL() & "(count(*),0) from dailytransactions z, trnremitdetails y,remittransaction x " & _
                        " Where z.Auto = y.Auto And z.BranchCode = y.BranchCode And z.acno = y.acno " & _
                        " and y.branchcode = x.branchcode and UPPER(y.instrumentalpha) = UPPER(x.instrumentalpha) " & _
                        " and y.instrumentnumber = x.instrumentnumber and y.trndate = x.instrumentdate " & _
                        " and y.subtrcode = x.ddbc and " & GetIsNullForSQL() & "(z.status,0)=0 and x.iscancelauthorised =1 " & _
                        " and x.TrnDate = a.trndate and z.acno = a.acno and y.Instrumentstatus= 2 " & _
                        " and z.branchcode = a.branchcode " & strVouConstitution & strCondition & " ) as cn, "
                    ' creditamt, debitamt and cancel repeat the cr, dr and cn joins with
                    ' sum(z.amount) in place of count(*). The two sets of figures stay consistent
                    ' only if each pair of subqueries is edited together.
                    strSqlCmd = strSqlCmd & " (select " & GetIsNullForSQL() & "(sum(z.amount),0.00) from dailytransactions z, trnremitdetails y " & _
                        " Where z.BranchCode = y.BranchCode And z.TrnDate = y.TrnDate And z.Auto = y.Auto " & _
                        " and z.acno = y.acno and " & GetIsNullForSQL() & "(z.status,0)=0 and z.TrnDate =a.trndate and z.acno = a.acno " & _
                        " and (y.dupinstrumentstatus<>1 or y.dupinstrumentstatus is null) " & _
                        " and z.crdr<=3 " & _
                        " and z.branchcode = a.branchcode " & strVouConstitution & strCondition
                    If intDDSummOpt = 1 Then
                        strSqlCmd = strSqlCmd & " and printstatus =1 "
                    End If
                    ' For the current date, the opening balance comes from accounts, and the
                    ' closing balance is pendingclg plus draftclg plus clearbalance from glpl,
                    ' each null treated as 0. For example, 100 pending, null draft and 900 clear
                    ' give 1000.
                    strSqlCmd = strSqlCmd & " ) as creditamt, " & _
                        " (select " & GetIsNullForSQL() & "(sum(z.amount),0.00) from dailytransactions z, trnremitdetails y,ddpaid x " & _
                        " Where z.Auto = y.Auto And z.TrnDate = y.TrnDate And z.BranchCode = y.BranchCode " & _
                        " and x.branchcode = y.branchcode and y.acno= x.acno " & _
                        " and UPPER(y.instrumentalpha) = UPPER(x.alphacode) " & _
                        " and y.instrumentnumber =x.instrumentnumber " & _
                        " and x.paidDate = a.trndate and " & GetIsNullForSQL() & "(z.status,0)=0 " & _
                        " and z.acno =a.acno and z.branchcode = a.branchcode " & strVouConstitution & " and z.crdr >=4 and z.crdr <=6 " & strCondition & " ) as debitamt, " & _
                        " b.openingbalance as opbal, " & _
                        " (" & GetIsNullForSQL() & "(c.pendingclg,0) + " & GetIsNullForSQL() & "(c.draftclg,0) + " & GetIsNullForSQL() & "(c.clearbalance,0)) as clbal, " & _
                        " (select " & GetIsNullForSQL() & "(sum(z.amount),0.00) from dailytransactions z, trnremitdetails y,remittransaction x " & _
                        " Where z.Auto = y.Auto And z.BranchCode = y.BranchCode And z.acno = y.acno " & _
                        " and y.branchcode = x.branchcode and UPPER(y.instrumentalpha) = UPPER(x.instrumentalpha) " & _
                        " and y.instrumentnumber = x.instrumentnumber and y.trndate = x.instrumentdate " & _
                        " and y.subtrcode = x.ddbc  and " & GetIsNullForSQL() & "(z.status,0)=0 and x.iscancelauthorised =1 " & _
                        " and x.TrnDate = a.trndate and z.acno = a.acno and y.Instrumentstatus= 2 " & _
                        " and z.branchcode = a.branchcode " & strVouConstitution & strCondition & " ) as cancel " & _
                        " from dailytransactions a,accounts b, glpl c " & _
                        " Where a.acno = b.acno And a.acno = b.acno And a.acno = c.acno "

                Else
                    ' Same column list as the current-date query, but the counts and sums read
                    ' from the table chosen in strBase. The select list, aliases and order must
                    ' match what the report's table 0 expects.
                    strSqlCmd = " select distinct(a.acno), " & _
                        " (select " & GetIsNullForSQL() & "(count(*),0) from " & strBase & " z, trnremitdetails y " & _
                        " Where z.BranchCode = y.BranchCode And z.TrnDate = y.TrnDate And z.Auto = y.Auto " & _
                        " and z.acno = y.acno and " & GetIsNullForSQL() & "(z.status,0)=0 and z.TrnDate =a.trndate and z.acno = a.acno " & _
                        " and (y.dupinstrumentstatus<>1 or y.dupinstrumentstatus is null) " & _
                        " and z.crdr<=3 " & _
                        " and z.branchcode = a.branchcode " & strVouConstitution & strCondition
                    ' As in the current-date query, print status narrows only the draft credit
                    ' count.
                    If intDDSummOpt = 1 Then
                        strSqlCmd = strSqlCmd & " and printstatus =1 "
                    End If
                    strSqlCmd = strSqlCmd & " ) as cr, " & _
                        " (select " & GetIsNullForSQL() & "(count(*),0) from " & strBase & " z, trnremitdetails y,ddpaid x " & _
                        " Where z.Auto = y.Auto And z.TrnDate = y.TrnDate And z.BranchCode = y.BranchCode " & _
                        " and x.branchcode = y.branchcode and y.acno= x.acno " & _
                        " and UPPER(y.instrumentalpha) = UPPER(x.alphacode) " & _
                        " and y.instrumentnumber =x.instrumentnumber " & _
                        " and x.paidDate = a.trndate " & _
                        " and " & GetIsNullForSQL() & "(z.status,0)=0 " & _
                        " and z.acno =a.acno and z.branchcode = a.branchcode " & strVouConstitution & " and z.crdr >=4 and z.crdr <=6 " & strCondition & ") as dr, " & _
                        " (select " & GetIsNullForSQL() & "(count(*),0) from " & strBase & " z, trnremitdetails y,remittransaction x " & _
                        " Where z.Auto = y.Auto And z.BranchCode = y.BranchCode And z.acno = y.acno " & _
                        " and y.branchcode = x.branchcode and UPPER(y.instrumentalpha) = UPPER(x.instrumentalpha) " & _
                        " and y.instrumentnumber = x.instrumentnumber and y.trndate = x.instrumentdate " & _
                        " and y.subtrcode = x.ddbc and " & GetIsNullForSQL() & "(z.status,0)=0 and x.iscancelauthorised =1 " & _
                        " and x.TrnDate = a.trndate and z.acno = a.acno and y.Instrumentstatus= 2 " & _
                        " and z.branchcode = a.branchcode " & strVouConstitution & strCondition & " ) as cn, "
                    ' Amount columns mirror cr, dr and cn with sum(z.amount), defaulting to 0.00
                    ' when nothing matches.
                    strSqlCmd = strSqlCmd & " (select " & GetIsNullForSQL() & "(sum(z.amount),0.00) from " & strBase & " z, trnremitdetails y " & _
                        " Where z.BranchCode = y.BranchCode And z.TrnDate = y.TrnDate And z.Auto = y.Auto " & _
                        " and z.acno = y.acno and " & GetIsNullForSQL() & "(z.status,0)=0 and z.TrnDate =a.trndate and z.acno = a.acno " & _
                        " and (y.dupinstrumentstatus<>1 or y.dupinstrumentstatus is null) " & _
                        " and z.crdr<=3 " & _
                        " and z.branchcode = a.branchcode " & strVouConstitution & strCondition
                    If intDDSummOpt = 1 Then
                        strSqlCmd = strSqlCmd & " and printstatus =1 "
                    End If
                    ' For a past date, the balances come from derived table c. For each listed
                    ' account it takes the balances row with the latest trndate on or before the
                    ' report date. If an account has rows on the 3rd and the 10th and the report
                    ' is for the 8th, the row for the 3rd supplies both the opening and the
                    ' closing balance.
                    strSqlCmd = strSqlCmd & " ) as creditamt, " & _
                        " (select " & GetIsNullForSQL() & "(sum(z.amount),0.00) from " & strBase & " z, trnremitdetails y,ddpaid x " & _
                        " Where z.Auto = y.Auto And z.TrnDate = y.TrnDate And z.BranchCode = y.BranchCode " & _
                        " and x.branchcode = y.branchcode and y.acno= x.acno " & _
                        " and UPPER(y.instrumentalpha) = UPPER(x.alphacode) " & _
                        " and y.instrumentnumber =x.instrumentnumber " & _
                        " and x.paidDate = a.trndate " & _
                        " and " & GetIsNullForSQL() & "(z.status,0)=0 " & _
                        " and z.acno =a.acno and z.branchcode = a.branchcode " & strVouConstitution & " and z.crdr >=4 and z.crdr <=6 " & strCondition & " ) as debitamt, " & _
                        " c.openingbalance as opbal,c.closingbalance as clbal, " & _
                        " (select " & GetIsNullForSQL() & "(sum(z.amount),0.00) from " & strBase & " z, trnremitdetails y,remittransaction x " & _
                        " Where z.Auto = y.Auto And z.BranchCode = y.BranchCode And z.acno = y.acno " & _
                        " and y.branchcode = x.branchcode and UPPER(y.instrumentalpha) = UPPER(x.instrumentalpha) " & _
                        " and y.instrumentnumber = x.instrumentnumber and y.trndate = x.instrumentdate " & _
                        " and y.subtrcode = x.ddbc and " & GetIsNullForSQL() & "(z.status,0)=0 and x.iscancelauthorised =1 " & _
                        " and x.TrnDate = a.trndate and z.acno = a.acno and y.Instrumentstatus= 2 " & _
                        " and z.branchcode = a.branchcode " & strVouConstitution & strCondition & " ) as cancel " & _
                        " from " & strBase & " a,accounts b, " & _
                        " (select e.openingbalance,e.closingbalance,e.acno,e.trndate from balances e where e.acno in (" & AccountCodeList & " ) and e.trndate = (select max(f.trndate) from balances f where f.acno = e.acno and f.trndate <='" & GetDateStringForSQL(CDate(varDDSummDate), False) & "')) c " & _
                        " Where a.acno = b.acno And a.acno = b.acno And a.acno = c.acno "
                End If
                ' Limits the outer rows to the supplied accounts and the report date.
                ' AccountCodeList is placed into the SQL text as given, so it must already be a
                ' comma-separated list that the IN clause accepts.
                strSqlCmd = strSqlCmd & " and a.acno in (" & AccountCodeList & ") and a.trndate= '" & GetDateStringForSQL(CDate(varDDSummDate), False) & "' "
                ' Any branch other than HOBRANCHCODE sees only its own rows. HOBRANCHCODE leaves
                ' the outer query unrestricted by branch.
                If mBranchCode <> HOBRANCHCODE Then
                    strSqlCmd = strSqlCmd & " and a.branchcode = " & mBranchCode
                End If
                ' Writes the final SQL text to the log under this method's name before it runs.
                AddToLog("GetDDIssueSummery", strSqlCmd)
                dt = OpenDataTable(strSqlCmd, "", True)
                ' No rows means there is nothing to print. blnData tells the caller why Nothing
                ' came back, as distinct from a report that failed to load, where blnData stays as
                ' it was.
                If dt.Rows.Count <= 0 Then
                    blnData = False
                    GetDDIssueSummery = Nothing
                    Exit Function
                End If
                ' The DataTable columns are bound to the first table of the report by their
                ' aliases, such as acno, cr, dr, cn, creditamt, debitamt, opbal, clbal and cancel.
                CrPt.m_Report.Database.Tables(0).SetDataSource(dt)
                ' Failures while setting the text objects are swallowed, so a template that lacks
                ' Text11 to Text15 still returns a report with its data bound.
                Try
                    ' The title matches the option chosen earlier, with the report date in
                    ' day/month/year form. Other option values leave Text12 as the template has
                    ' it.
                    If intDDSummOpt = 1 Then
                        DirectCast(CrPt.m_Report.ReportDefinition.Sections(1).ReportObjects("Text12"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Draft Summary Register As On Date " & CDate(varDDSummDate).ToString("dd/MM/yyyy")
                    ElseIf intDDSummOpt = 2 Then
                        DirectCast(CrPt.m_Report.ReportDefinition.Sections(1).ReportObjects("Text12"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Mail Transfer Summary Register As On Date " & CDate(varDDSummDate).ToString("dd/MM/yyyy")
                    ElseIf intDDSummOpt = 3 Then
                        DirectCast(CrPt.m_Report.ReportDefinition.Sections(1).ReportObjects("Text12"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Telegrafic Transfer Summary Register As On Date " & CDate(varDDSummDate).ToString("dd/MM/yyyy")
                    End If
                    DirectCast(CrPt.m_Report.ReportDefinition.Sections(1).ReportObjects("Text11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' Shows the machine's current date and the 24-hour time at which the report
                    ' was built, not the report date.
                    DirectCast(CrPt.m_Report.ReportDefinition.Sections(1).ReportObjects("Text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(CrPt.m_Report.ReportDefinition.Sections(1).ReportObjects("Text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID     : " & UserId & " / " & TerminalId
                Catch Exp As Exception
                End Try

                ' Success is reported only here, after the data has been bound.
                blnData = True
                GetDDIssueSummery = CrPt.m_Report
            Else
                Exit Function
            End If
        Catch Ex As Exception
            ' Any failure in query building, execution or report loading is passed to
            ' LANVOVEXError with the method name and g_modName, and the exception it returns is
            ' thrown to the caller.
            Throw LANVOVEXError(Ex, "GetDDIssueSummery", g_modName, True)
        End Try
    End Function
#End Region

End Class
