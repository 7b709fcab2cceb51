' Builds two deposit reports as Crystal Reports documents from temporary SQL work tables. Each
' public method loads a template through clsCallReport.GetReport and fills one or more work tables
' with SELECT ... INTO statements run by ExecuteQuery. It then reads the final rows with
' OpenDataTable, binds them to the report's first table and writes header and footer text objects.
' When no rows come back, the ByRef blndata is set False and Nothing is returned; when a report is
' returned, blndata is True. If the template fails to load, Nothing is returned and blndata is
' left unchanged. Errors are rethrown through LANVOVEXError.
Imports System.Collections.Generic
Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Lists deposits with their account, branch and customer-type names, and adds the interest
    ''' booked on each deposit within the period; misForSummary picks both the template and the
    ''' title wording.
    ''' </summary>
    Public Function GetFDBankCategoryWiseRep(ByRef blndata As Boolean, ByVal mdblStAcNo As Double, ByVal mdblEnAcNo As Double,
                                             ByVal mvarStDate As Date, ByVal mvarEnDate As Date, ByVal mBranchCode As Integer,
                                             ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer,
                                             Optional ByVal misForSummary As Short = 0, Optional ByVal toBranchCode As Integer = 0,
                                             Optional ByVal customerType As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim oRsRep As New DataTable
        Dim strSql As String
        Dim strTitleAdd As String
        Dim strRepHead As String
        Dim strSchemeList As String
        Dim objCall As New clsCallReport

        strSchemeList = ""
        strTitleAdd = ""
        strRepHead = ""
        Dim tableName As String
        Try
            ' Zero loads template 13587 and any other value loads 13588, but the title below says
            ' Summary only for exactly 1.
            If misForSummary = 0 Then
                If objCall.GetReport(13587, RptFileTypeEnum.CrystalReportFile, True) = False Then
                    Return Nothing
                End If
            Else
                If objCall.GetReport(13588, RptFileTypeEnum.CrystalReportFile, True) = False Then
                    Return Nothing
                End If
            End If

            ' The # prefix makes this a SQL Server local temporary table, and the
            ' seconds-resolution timestamp keeps names from runs in different seconds apart.
            tableName = "#tmpCatgDeposit" & Now.ToString("ddMMyyyyHHmmss")
            ' SELECT INTO creates the work table from depositmaster columns plus the joined names.
            ' A deposit with status 9 is kept only when its closing date falls inside the period,
            ' and any other deposit is kept if it was opened by the end date. The customer-type
            ' clause is added only for a non-empty filter and ends in "and" so the next condition
            ' joins correctly.
            strSql = " select d.*,a.name,b.Name as branchname,c.customertype,ctc.Description customerTypeDescr into " & tableName &
                    " from customer c ,accounts a ,depositmaster d,branchmaster b,customertypecontrol ctc" &
                    " where a.acno=d.acno and a.customernumber = c.code and c.customertype= ctc.customertype and c.basetype = ctc.basetype and" &
                    If(String.IsNullOrEmpty(customerType), "", " c.customertype in (" & BuildSqlInList(customerType) & ") and") &
                    " d.branchcode =b.code and (d.status <> 9 or (d.status = 9 and d.closingdate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "')) " &
                    " and depositdate<='" & GetDateStringForSQL(mvarEnDate, False) & "' "

            ' Equal bounds, or a to-branch of 0, select one branch, and otherwise the inclusive range is used.
            If mBranchCode = toBranchCode OrElse toBranchCode = 0 Then
                strSql = strSql & " and d.branchcode = " & mBranchCode
            Else
                strSql = strSql & " and d.branchcode between " & mBranchCode & " and  " & toBranchCode
            End If

            Call ExecuteQuery(strSql, False, 180)

            ' The index covers (acno, depositnumber), the keys the interest UPDATE below joins on.
            strSql = "create  index ix_" & tableName & " on " & tableName & "(acno,depositnumber)"
            ExecuteQuery(strSql, False, 180)

            ' These columns are added after creation because SELECT INTO carries only source
            ' columns; deposits with no matching transaction keep NULL in both, since the UPDATE
            ' touches only matched rows.
            strSql = "alter table " & tableName & "  add IntAmt money,IntPaidDate datetime "
            ExecuteQuery(strSql, False, 180)

            ' For each deposit, this sums amount and takes the latest trndate over monthlytrnview
            ' rows with status 0, type 21 or 26, crdr below 4 and trndate in the period. For
            ' example, rows of 100 and 250 on two days give IntAmt 350 and IntPaidDate on the
            ' later day.
            strSql = "UPDATE t set intamt = a.intamt,intpaiddate = a.intpaiddate" &
                        " from " & tableName & " t,(select e.acno,e.depositnumber,sum(amount) as IntAmt, max(trndate) as intpaiddate from " & tableName & " e  " &
                        ",monthlytrnview m  where m.status =0 and m.type in(21,26) and m.crdr <4  and " &
                        " e.acno=m.acno and e.depositnumber =m.depositnumber " &
                        " and m.trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "' group by e.acno,e.depositnumber) a" &
                        " where t.acno=a.acno and t.depositnumber = a.depositnumber "
            ExecuteQuery(strSql, False, 180)

            strSql = "select * from " & tableName & " order by Branchcode,Acno "
            If misForSummary = 1 Then
                strRepHead = "Summary of Interest Paid on Bank (Catagory) Deposit  "
            Else
                strRepHead = "Deatils  of Interest Paid on Bank (Catagory) Deposit  "
            End If

            ' The period uses dd/MM/yyyy; the working date is appended to the title when the text
            ' objects are set.
            strRepHead = strRepHead & " For Period : " & mvarStDate.ToString("dd/MM/yyyy") & " To " & mvarEnDate.ToString("dd/MM/yyyy")
            AddToLog("GetFDBankCategoryWiseRep", strSql)
            oRsRep = OpenDataTable(strSql, "", True)
            If oRsRep.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            Else
                objCall.m_Report.Database.Tables.Item(0).SetDataSource(oRsRep)
                ' Failures while setting text objects are ignored, so a template missing one of
                ' these named objects still returns with its data bound, though the assignments
                ' after the missing one are skipped.
                Try
                    CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
                    CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strRepHead & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                    CType(objCall.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
                Catch ex As Exception
                End Try

                blndata = True
                Return objCall.m_Report
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Turns a comma-separated filter into the body of an SQL IN list. Each trimmed item that
    ''' parses as a signed decimal, using the invariant culture, passes through bare. Other items
    ''' are quoted with inner quotes doubled, and an item already wrapped in quotes is unwrapped
    ''' first so it is not quoted twice. For example, 1, 'A', O'B gives 1,'A','O''B', and 1,,2 gives
    ''' 1,'',2.
    ''' </summary>
    Private Shared Function BuildSqlInList(ByVal values As String) As String
        If String.IsNullOrEmpty(values) Then
            Return values
        End If
        Dim items As New List(Of String)
        For Each part As String In values.Split(","c)
            Dim item As String = part.Trim()
            Dim number As Decimal
            If Decimal.TryParse(item, System.Globalization.NumberStyles.AllowLeadingSign Or System.Globalization.NumberStyles.AllowDecimalPoint,
                                System.Globalization.CultureInfo.InvariantCulture, number) Then
                items.Add(item)
            Else
                If item.Length >= 2 AndAlso item.StartsWith("'") AndAlso item.EndsWith("'") Then
                    item = item.Substring(1, item.Length - 2).Replace("''", "'")
                End If
                items.Add("'" & item.Replace("'", "''") & "'")
            End If
        Next
        Return String.Join(",", items)
    End Function

    ''' <summary>
    ''' Lists daily deposit collections per account and day, and compares each day's total with the
    ''' deposit's installment amount and with that account's monthly average. pAccessInd picks which
    ''' comparison keeps a row.
    ''' </summary>
    Public Function GetTDAccessCashRegOnAvgBal(ByRef blndata As Boolean, ByVal varAsOnDate As Date, ByVal mBranchCode As Integer,
                                               ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer,
                                               Optional ByVal dblStAcNo As Double = 0, Optional ByVal dblEnAcNo As Double = 0,
                                               Optional ByVal varToDate As Date = Nothing, Optional ByVal pAccessInd As Short = 0,
                                               Optional ByVal pFromAgentCode As Integer = 0, Optional ByVal pToAgentCode As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim oRsRep As New DataTable
        Dim strSql As String
        Dim strTitleAdd As String
        Dim strRepHead As String
        Dim objCall As New clsCallReport
        Dim ReportNo As ReportId
        Dim sbSql As New StringBuilder
        Dim str1 As String = Nothing
        Dim str2 As String = Nothing

        strTitleAdd = ""
        strRepHead = ""

        Try
            ' When IsDateNull treats the end date as empty, the range collapses to the single
            ' as-on date.
            If IsDateNull(varToDate) Then
                varToDate = varAsOnDate
            End If
            ' Only a branch other than the head office is limited to its own collections; the head
            ' office sees every branch.
            If mBranchCode <> HOBRANCHCODE Then
                strTitleAdd = " and DT.branchcode =" & mBranchCode
            End If

            ' Mode 4 uses template 13439 and every other mode uses 10174. The titles set here
            ' survive only for values outside 0 to 4, because the Select Case below overwrites
            ' them.
            If pAccessInd = 4 Then
                ReportNo = 13439
                strRepHead = "Abnormal Collection Report "
            Else
                ReportNo = 10174
                strRepHead = "Daily Deposit Excess Cash Register "
            End If

            Select Case pAccessInd
                Case 0
                    strRepHead = "Excess Collection Register "
                Case 1
                    strRepHead = "Short Collection Register "
                Case 2
                    strRepHead = "Exact Collection Register "
                Case 3
                    strRepHead = "All Collection Register "
                Case 4
                    strRepHead = "Abnormal Collection Register "
            End Select

            If objCall.GetReport(ReportNo, RptFileTypeEnum.CrystalReportFile, True) = False Then
                Return Nothing
            End If

            If varToDate = varAsOnDate Then
                ' The EN-US culture keeps month abbreviations in English whatever the thread
                ' culture is.
                strRepHead = strRepHead & " Entries On Date : " & varAsOnDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            Else
                strRepHead = strRepHead & " Entries For Date : " & varAsOnDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & varToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            End If

            ' SQL Server gets # temporary tables, while other database types get ordinary tables
            ' that the Finally block drops. The DropTableExist calls clear any leftover table with
            ' the same name before it is created.
            If DBType = DataBaseTypeEnum.SqlServer Then
                str1 = "#tmpexcesscash" & Now.ToString("ddMMhhMMss")
                str2 = "#tmpexcesscashNew" & Now.ToString("ddMMhhMMss")
            Else
                str1 = "tmpexcesscash" & Now.ToString("ddMMHHmmss")
                str2 = "tmpexcesscashNew" & Now.ToString("ddMMHHmmss")
            End If

            DropTableExist(str1, True)
            DropTableExist(str2, True)

            ' The first work table holds the total per account per day of authorised collections
            ' with status 2 or 3, plus month and year columns used to join to the monthly
            ' averages. With both account bounds left at 0, only account number 0 matches.
            strSql = "select Dt.Acno,Sum(TransactionAmount) as RecAmount,AC.Name,Dt.TransactionDate,month(Dt.TransactionDate) trnMonth1,year(Dt.TransactionDate) trnYear1 " &
                        " into " & str1 & " from DailyDepositTransaction DT,Accounts AC  where Dt.Acno = AC.Acno and " &
                        " DT.Status in (2,3) And DT.Authorised = 1 " & strTitleAdd &
                        " and DT.acno between " & dblStAcNo & " and " & dblEnAcNo & " and TransactionDate between '" &
                        GetDateStringForSQL(varAsOnDate, False) & "' and '" & GetDateStringForSQL(varToDate, False) & "'  Group by DT.AcNo,AC.Name,Dt.TransactionDate "
            ExecuteQuery(strSql, False, 180)

            ' The second work table averages individual transaction amounts per account per
            ' calendar month, not daily totals; transactions of 100, 100 and 400 in one month give
            ' RecAvgBal 200.
            strSql = "select Dt.Acno,month(Dt.TransactionDate) as TrnMonth,YEAR(Dt.TransactionDate) AS TrnYear,AVG(TransactionAmount) as RecAvgBal " &
                        " into " & str2 & " from DailyDepositTransaction DT  where DT.Status in (2,3) And DT.Authorised = 1 " & strTitleAdd &
                        " and DT.acno between " & dblStAcNo & " and " & dblEnAcNo & " and TransactionDate between '" &
                        GetDateStringForSQL(varAsOnDate, False) & "' and '" & GetDateStringForSQL(varToDate, False) & "'  Group by Dt.Acno,month(Dt.TransactionDate),YEAR(Dt.TransactionDate)  "
            ExecuteQuery(strSql, False, 180)

            ' AccessCash is the day's total minus the installment. It goes to LienAmount when Lien
            ' is 1, or to OtherAmount when Lien is 0 or NULL. For example, 500 received against an
            ' installment of 200 gives 300 in one of them. Frequencies other than 2 to 5 give a
            ' NULL CollectionMode. The agent is matched on both code and branch.
            sbSql.Append("select DT.AcNo," & GetIsNullForSQL() & "(DT.RecAmount,0) as RecAmount,DT.Name ,DT.TransactionDate," &
                " DM.Agent," & GetIsNullForSQL() & "(DM.InstallmentAmount,0) as InstallAmount,(" & GetIsNullForSQL() & "(DT.RecAmount,0)-" & GetIsNullForSQL() & "(DM.InstallmentAmount,0)) as AccessCash, " &
                " DA.AgentName, " &
                " Case " & GetIsNullForSQL() & "(Lien,0) When 1 Then (" & GetIsNullForSQL() & "(DT.RecAmount,0)-" & GetIsNullForSQL() & "(DM.InstallmentAmount,0)) Else 0" &
                " End LienAmount, " &
                " Case " & GetIsNullForSQL() & "(Lien,0) When 0 Then (" & GetIsNullForSQL() & "(DT.RecAmount,0)-" & GetIsNullForSQL() & "(DM.InstallmentAmount,0)) Else 0" &
                " End OtherAmount, " &
                " Case " & GetIsNullForSQL() & "(InstallmentFrequency,0) When 2 Then 'Non Monthly' When 3 Then 'Daily' When 4 Then 'Weekly' When 5 Then 'FortNightly' End CollectionMode " &
                " from DepositMaster DM,DailyAgent DA, " &
                " " & str1 & " DT, " &
                " " & str2 & " MA " &
                " where DM.AcNO = DT.AcNo and ma.acno=dt.acno and ma.acno=dm.acno and dt.trnmonth1 = ma.TrnMonth " &
                " and dt.trnyear1=ma.TrnYear " &
                " and DM.Agent = DA.Code and DM.BranchCode = DA.BranchCode  ")

            ' Mode 0 needs a nonzero installment below the day's total. The day's total must also
            ' exceed the month's average more than 4 times for frequency 2 or 3, or more than 2
            ' times for frequency 4. With an average of 200, a total of 900 (ratio 4.5) passes for
            ' daily, and 700 (ratio 3.5) passes only for weekly. Frequency 5 never passes in this
            ' mode.
            If pAccessInd = 0 Then
                sbSql.Append(" and (" & GetIsNullForSQL() & "(DM.InstallmentAmount,0) < " & GetIsNullForSQL() & "(DT.RecAmount,0)) ")
                sbSql.Append(" and " & GetIsNullForSQL() & "(DM.InstallmentAmount,0) <> 0  ")
                sbSql.Append(" and " & " ((dm.installmentfrequency in(2,3) and (" & GetIsNullForSQL() & "(DT.RecAmount,0) / " & GetIsNullForSQL() & "(MA.RecAvgBal,0)) > 4) or" &
                             " (installmentfrequency =4 and (" & GetIsNullForSQL() & "(DT.RecAmount,0) / " & GetIsNullForSQL() & "(MA.RecAvgBal,0)) > 2) )")
            ElseIf pAccessInd = 1 Then
                sbSql.Append(" and (" & GetIsNullForSQL() & "(DM.InstallmentAmount,0) > " & GetIsNullForSQL() & "(DT.RecAmount,0)) ")
            ElseIf pAccessInd = 2 Then
                sbSql.Append(" and (" & GetIsNullForSQL() & "(DM.InstallmentAmount,0) = " & GetIsNullForSQL() & "(DT.RecAmount,0)) ")
            ElseIf pAccessInd = 3 Then
                sbSql.Append(" ")
            End If

            ' The agent range applies only when both bounds are nonzero; one bound alone is
            ' ignored.
            If (pFromAgentCode <> 0 And pToAgentCode <> 0) Then
                sbSql.Append(" And DM.Agent between " & pFromAgentCode & " and " & pToAgentCode)
            End If

            ' Mode 4 keeps any day whose total differs from the installment, above or below.
            If pAccessInd = 4 Then
                sbSql.Append(" And " & GetIsNullForSQL() & "(DT.RecAmount,0) <> " & GetIsNullForSQL() & "(DM.InstallmentAmount,0) ")
            End If

            sbSql.Append(" order by DM.Agent,DT.TransactionDate,DT.AcNo ")

            AddToLog("GetTDAccessCashReg", sbSql.ToString())
            oRsRep = OpenDataTable(sbSql.ToString(), "", True)

            If oRsRep.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            Else
                objCall.m_Report.Database.Tables.Item(0).SetDataSource(oRsRep)
                ' The mode 4 template is not given subreport data; the other template's subreport
                ' is bound to the same rows as the main report.
                If pAccessInd <> 4 Then
                    objCall.m_Report.Subreports("DailyDepExcessCashRegSub").Database.Tables.Item(0).SetDataSource(oRsRep)
                End If
                Try
                    CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
                    CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strRepHead
                    ' This footer shows the working date, not the machine date the deposit
                    ' category report uses.
                    CType(objCall.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
                Catch ex As Exception
                End Try

                blndata = True
                Return objCall.m_Report
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTDAccessCashReg", g_modName, True)
        Finally
            ' This runs on success, on an empty result and on error, so ordinary work tables on
            ' other database types never outlive the call.
            If DBType <> DataBaseTypeEnum.SqlServer Then
                DropTableExist(str1, True)
                DropTableExist(str2, True)
            End If
        End Try
    End Function

End Class
