' Builds two Crystal Reports documents from SQL, and both methods follow the same pattern. Each
' picks a report layout through clsCallReport.GetReport, builds the SQL in an Oracle form and an
' isnull/TOP form, and stages per-account balances in a scratch table where needed. It then loads
' the final rows into a DataTable, binds it to the report and writes header text objects.
' GetAccountOpen counts accounts and sums balances per branch and account type for saving, current
' or fixed deposit products as on a date; GetMonitoringResearchcode reports balances by research
' code and currency, using live balances on the working date and the Balances history otherwise.
' Both set the ByRef blnData flag to False and return Nothing when the final query finds no rows,
' and both drop their scratch table in a Finally block, so it is removed on success, on an empty
' result and on error.
#Region "Imports"

Imports System.Data
Imports System.Data.OracleClient
Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

#End Region

Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Returns the account-open report for pBaseType 2, 3 or 6. Balances are cut off at pDate,
    ''' while the printed title carries mworkingdate.
    ''' </summary>
    Public Function GetAccountOpen(ByRef blnData As Boolean, ByVal pDate As Object, ByVal pBaseType As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strReportName As String
        Dim strQuery As String
        Dim clsRep As clsCallReport
        Dim dtReport As New DataTable
        Dim strTempTable As String
        Dim BranchCondition As String
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' The scratch table name joins hhmmss (12-hour clock), a random 0 to 999 value and
                ' terminalid so that concurrent runs do not collide. For example, at 03:25:07 with
                ' Rnd returning 0.4213 on terminal 5 the name is tmpsbcabal0325074215. On Oracle
                ' it is a real table, so any leftover with the same name is dropped first.
                strTempTable = "tmpsbcabal" + VB.Now.ToString("hhmmss") + CStr(Int(VB.Rnd() * 1000)) & terminalid
                Call DropTableExist(strTempTable, True)
            Else
                ' The # prefix makes this a session-local temporary table, so it is not dropped
                ' beforehand.
                strTempTable = "#tmpsbcabal" + VB.Now.ToString("hhmmss") + CStr(Int(VB.Rnd() * 1000)) & terminalid
            End If


            ' Only branches other than HOBRANCHCODE get a filter. For the head office
            ' BranchCondition stays unassigned and concatenates as an empty string, so every
            ' branch appears in the result.
            If mbranchcode <> HOBRANCHCODE Then
                BranchCondition = " and a.BranchCode = " + CStr(mbranchcode) + " "
            End If

            clsRep = New clsCallReport
            ' All query and binding work happens only when GetReport succeeds; m_Report is the
            ' document that receives the data below.
            If clsRep.GetReport(9155, RptFileTypeEnum.RepUserId, True) Then

                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Stages one row per qualifying account with its balance as on pDate. It uses
                    ' the branch's closing balance on that exact date, else the opening balance of
                    ' the earliest later Balances row, else the account's own opening balance,
                    ' else 0. For example, with no row on the 31st and a row on the 2nd opening at
                    ' 500, the balance is 500. Accounts must be below 9999000000000, opened on or
                    ' before pDate and not of a type whose subtypeind is set; status 9 accounts
                    ' stay only when closingdate is on or after pDate.
                    strQuery = "Create Table " & strTempTable & " AS " & _
                     "select a.acno," & _
                     "nvl((select closingbalance from balances b where b.acno=a.acno and b.trndate='" & Me.GetDateStringForSQL(pDate, False) & "' and b.branchcode=am.branchcode and rownum < 2), " & _
                     "nvl((select * from (select openingbalance from balances b where b.trndate>'" & Me.GetDateStringForSQL(pDate, False) & "' and b.branchcode=am.branchcode  and b.acno = a.acno order by b.trndate) where rownum < 2),  " & _
                     "nvl(a.openingbalance,0))) as Balance " & _
                     " from accounts a, accountmaster am " & _
                     " where a.acno=am.acno and a.acno < 9999000000000 " & _
                     " and a.openingdate <= '" & Me.GetDateStringForSQL(pDate, False) & "' " & _
                     " and (nvl(a.status,0)<>9 or (nvl(a.status,0) = 9 and a.closingdate>='" & Me.GetDateStringForSQL(pDate, False) & "')) " & _
                     "  and a.actype not in (select code from accounttype where subtypeind is not null) "
                Else
                    ' Same staging logic in the other dialect. SELECT ... INTO creates the # table
                    ' directly, TOP 1 with ORDER BY trndate picks the earliest later row, and
                    ' isnull stands in for nvl.
                    strQuery = "select a.acno," & _
                     "isnull((select top 1 closingbalance from balances b where b.acno=a.acno and b.trndate='" & Me.GetDateStringForSQL(pDate, False) & "' and b.branchcode=am.branchcode), " & _
                     "isnull((select top 1 openingbalance from balances b where b.trndate>'" & Me.GetDateStringForSQL(pDate, False) & "' and b.branchcode=am.branchcode  and b.acno = a.acno order by b.trndate),  " & _
                     "isnull(a.openingbalance,0))) as Balance " & _
                     " into " & strTempTable & "  from accounts a, accountmaster am " & _
                     " where a.acno=am.acno and a.acno < 9999000000000 " & _
                     " and a.openingdate <= '" & Me.GetDateStringForSQL(pDate, False) & "' " & _
                     " and (IsNull(a.status,0)<>9 or (IsNull(a.status,0) = 9 and a.closingdate>='" & Me.GetDateStringForSQL(pDate, False) & "')) " & _
                     "  and a.actype not in (select code from accounttype where subtypeind is not null) "

                End If

                ' The staging statement must finish before the report query, because that query
                ' reads strTempTable; the second argument differs by database type.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    Call ExecuteQuery(strQuery, True, 180)
                Else
                    Call ExecuteQuery(strQuery, False, 180)
                End If

                ' Saving variant. Rep 1 holds account types other than 111 and 112, and Rep 2
                ' holds only those two. UNION ALL keeps both groups, and the Rep column tells the
                ' layout which group a row belongs to. Each group counts accounts and rounds its
                ' summed balance up, so 1234.10 becomes 1235.
                If pBaseType = 2 Then
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        strQuery = " select 1 as Rep, b.Name ,a.branchcode,at.code, at.alphacode, at.currencycode, count(*) as noofac, ceil(sum(t.balance)) as totalbalance " & _
                        " from " & strTempTable & " t, accounts a, accounttype at,BranchMaster b " & _
                        " where t.acno = a.acno and a.actype = at.code  and a.basetype = 2 and at.code not in (111,112) " & _
                        " and b.code = a.BranchCode " & BranchCondition & _
                        "   group by b.Name,a.branchcode,at.code, at.alphacode, at.currencycode " & _
                        " Union all " & _
                        " select 2 as Rep,b.Name ,a.branchcode,at.code, at.alphacode, at.currencycode, count(*) as noofac, ceil(sum(t.balance)) as totalbalance " & _
                        " from " & strTempTable & " t, accounts a, accounttype at,BranchMaster b " & _
                        " where t.acno = a.acno and a.actype = at.code  and a.basetype = 2 and at.code in (111,112) " & _
                        " and b.code = a.BranchCode " & BranchCondition & _
                        "  group by b.Name,a.branchcode,at.code, at.alphacode, at.currencycode " & _
                        " order by branchcode,code "
                    Else
                        ' The same two groups, using ceiling instead of ceil; rows still sort by
                        ' branch, then account type.
                        strQuery = " select 1 as Rep, b.Name ,a.branchcode,at.code, at.alphacode, at.currencycode, count(*) as noofac, ceiling(sum(t.balance)) as totalbalance " & _
                        " from " & strTempTable & " t, accounts a, accounttype at,BranchMaster b " & _
                        " where t.acno = a.acno and a.actype = at.code  and a.basetype = 2 and at.code not in (111,112) " & _
                        " and b.code = a.BranchCode " & BranchCondition & _
                        "   group by b.Name,a.branchcode,at.code, at.alphacode, at.currencycode " & _
                        " Union all " & _
                        " select 2 as Rep,b.Name ,a.branchcode,at.code, at.alphacode, at.currencycode, count(*) as noofac, ceiling(sum(t.balance)) as totalbalance " & _
                        " from " & strTempTable & " t, accounts a, accounttype at,BranchMaster b " & _
                        " where t.acno = a.acno and a.actype = at.code  and a.basetype = 2 and at.code in (111,112) " & _
                        " and b.code = a.BranchCode " & BranchCondition & _
                        "  group by b.Name,a.branchcode,at.code, at.alphacode, at.currencycode " & _
                        " order by a.branchcode,at.code "
                    End If

                    ' The title text gets mworkingdate appended when it is written into Text14
                    ' below.
                    strReportName = "Account Open For Saving As On"
                ElseIf pBaseType = 3 Then
                    ' Current variant. It splits on the customer's basetype instead of the account
                    ' type: Rep 1 holds customers with basetype 1 and Rep 2 holds basetype 3.
                    ' Accounts whose customer has any other basetype appear in neither group.
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        strQuery = " select 1 as Rep ,b.Name ,a.branchcode,at.code," & _
                        " at.alphacode, at.currencycode, count(*) as noofac, ceil(sum(t.balance)) as totalbalance " & _
                        " from " & strTempTable & " t, accounts a, accounttype at, customer c,BranchMaster b " & _
                        " where t.acno = a.acno and a.actype = at.code and a.customernumber = c.code " & _
                        " and a.basetype = 3 and c.basetype = 1  and b.code = a.BranchCode " & BranchCondition & _
                        "  group by b.Name, a.branchcode,at.code, at.alphacode, at.currencycode " & _
                        " Union All " & _
                        " select 2 as Rep,b.Name,a.branchcode,at.code, at.alphacode, at.currencycode, count(*) as noofac, ceil(sum(t.balance)) as totalbalance " & _
                        " from " & strTempTable & " t, accounts a, accounttype at, customer c,BranchMaster b " & _
                        " where t.acno = a.acno and a.actype = at.code and a.customernumber = c.code " & _
                        " and a.basetype = 3 and c.basetype = 3  and b.code = a.BranchCode " & BranchCondition & _
                        "  group by b.Name ,a.branchcode,at.code, at.alphacode, at.currencycode " & _
                        " order by branchcode,code "
                    Else
                        ' Same customer-based split in the ceiling/isnull form, ordered by branch
                        ' then account type.
                        strQuery = " select 1 as Rep ,b.Name ,a.branchcode,at.code," & _
                        " at.alphacode, at.currencycode, count(*) as noofac, ceiling(sum(t.balance)) as totalbalance " & _
                        " from " & strTempTable & " t, accounts a, accounttype at, customer c,BranchMaster b " & _
                        " where t.acno = a.acno and a.actype = at.code and a.customernumber = c.code " & _
                        " and a.basetype = 3 and c.basetype = 1  and b.code = a.BranchCode " & BranchCondition & _
                        "  group by b.Name, a.branchcode,at.code, at.alphacode, at.currencycode " & _
                        " Union All " & _
                        " select 2 as Rep,b.Name,a.branchcode,at.code, at.alphacode, at.currencycode, count(*) as noofac, ceiling(sum(t.balance)) as totalbalance " & _
                        " from " & strTempTable & " t, accounts a, accounttype at, customer c,BranchMaster b " & _
                        " where t.acno = a.acno and a.actype = at.code and a.customernumber = c.code " & _
                        " and a.basetype = 3 and c.basetype = 3  and b.code = a.BranchCode " & BranchCondition & _
                        "  group by b.Name ,a.branchcode,at.code, at.alphacode, at.currencycode " & _
                        " order by a.branchcode,at.code "
                    End If

                    strReportName = "Account Open For Current As On"
                ElseIf pBaseType = 6 Then
                    ' Fixed deposit variant, reading depositmaster directly instead of the staged
                    ' table. Each deposit's balance is depositamount plus interestamount minus
                    ' interestpaid minus partwithdrawal, with nulls counted as 0. For example,
                    ' 10000 + 800 - 300 - 0 gives 10500.
                    If DBType = 2 Then
                        ' Deposits count only when dated strictly before pDate, and status 9
                        ' deposits only when closingdate is on or after pDate. All rows carry Rep
                        ' 0, giving a single group per branch and account type.
                        strQuery = " select 0 as Rep,b.Name, a.branchcode, at.code, at.alphacode, at.currencycode," & _
                               " count(*) as noofac, ceil(sum(t.balance)) as totalbalance " & _
                               " from (select d.acno, nvl(d.depositamount,0) + nvl(d.interestamount,0) - nvl(d.interestpaid,0) - nvl(d.partwithdrawal,0) as balance " & _
                               " from depositmaster d, accounts a where d.acno = a.acno " & _
                               " and (d.status <> 9 or (d.status = 9 and d.closingdate >= '" & Me.GetDateStringForSQL(pDate, False) & "')) " & _
                               " and d.depositdate < '" & Me.GetDateStringForSQL(pDate, False) & "') t, accounts a, accounttype at,BranchMaster b " & _
                               " where t.acno = a.acno and a.actype = at.code  " & _
                               " and b.code = a.BranchCode " & BranchCondition & _
                               "  group by b.Name,a.branchcode,at.code, at.alphacode, at.currencycode " & _
                               " order by branchcode,code "
                    Else
                        ' Same deposit balance formula using isnull and ceiling.
                        strQuery = " select 0 as Rep,b.Name, a.branchcode, at.code, at.alphacode, at.currencycode," & _
                                " count(*) as noofac, ceiling(sum(t.balance)) as totalbalance " & _
                                " from (select d.acno, isnull(d.depositamount,0) + isnull(d.interestamount,0) - isnull(d.interestpaid,0) - isnull(d.partwithdrawal,0) as balance " & _
                                " from depositmaster d, accounts a where d.acno = a.acno " & _
                                " and (d.status <> 9 or (d.status = 9 and d.closingdate >= '" & Me.GetDateStringForSQL(pDate, False) & "')) " & _
                                " and d.depositdate < '" & Me.GetDateStringForSQL(pDate, False) & "') t, accounts a, accounttype at,BranchMaster b " & _
                                " where t.acno = a.acno and a.actype = at.code  " & _
                                " and b.code = a.BranchCode " & BranchCondition & _
                                "  group by b.Name,a.branchcode,at.code, at.alphacode, at.currencycode " & _
                                " order by a.branchcode,at.code "
                    End If
                    strReportName = "Account Open For Fixed Deposit As On"
                End If
                ' The final query text is logged before it runs, so the exact SQL for a given date
                ' and branch can be traced.
                Call AddToLog("GetAccountOpen", strQuery)
                dtReport = Me.OpenDataTable(strQuery, "", True)

                ' With no rows, blnData becomes False and Nothing is returned; the Finally block
                ' still drops the scratch table after this Return.
                If dtReport.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If

                ' The first table of the report receives all rows; the header text objects are
                ' then set by name in the first section of PageHeaderArea1.
                clsRep.m_Report.Database.Tables(0).SetDataSource(dtReport)
                ' Text14 shows the title followed by mworkingdate in its default string form, not
                ' pDate.
                CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strReportName & mworkingdate
                CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' text16 shows the user and terminal, e.g. "ADMIN / 5".
                CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid + " / " + CStr(terminalid)
            End If

            blnData = True
            Return clsRep.m_Report
        Catch ex As Exception
            ' Any failure, whether in SQL execution or report binding, is rethrown as the
            ' exception LANVOVEXError builds from ex, the method name and g_modName.
            Throw LANVOVEXError(ex, "GetAccountOpen", g_modName, True)
        Finally
            ' Runs after every Return and after a throw, so the scratch table named at the start
            ' is always dropped.
            If strTempTable.Trim <> "" Then
                Call DropTableExist(strTempTable, True)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the research-code balance report. pType 1 selects the detailed layout with a
    ''' subreport, and any other value selects the summary layout. dtDate chooses between live and
    ''' historical balances, and a PCurr of "ALL" turns off the currency filter.
    ''' </summary>
    Public Function GetMonitoringResearchcode(ByRef blnData As Boolean, ByVal pType As Integer, ByVal dtDate As Object, ByVal PCurr As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strReportName As String = ""
        Dim StrQuerry As String = ""
        Dim strCurrency As String
        Dim subStrQuery As String
        Dim StrQuerryTemp As String = ""
        Dim strTempTable As String
        Dim dtReport As New DataTable
        Dim DtGlpl As New DataTable
        Dim clsRep As New clsCallReport
        Try
            If PCurr <> "ALL" Then
                ' Any other value becomes an upper-cased equality filter with single quotes
                ' doubled; for example, "usd" yields and UPPER(c.Code) = 'USD'. The filter is
                ' appended to every query below, and each of them aliases its currency table as c.
                strCurrency = " and UPPER(c.Code) = '" + PCurr.ToUpper.Replace("'", "''") + "' "
            End If
            If pType = 1 Then
                ' The numeric report id is held in a String and converted back to a number when
                ' passed to GetReport.
                strReportName = 9170
            Else
                strReportName = 9171
            End If
            If clsRep.GetReport(strReportName, RptFileTypeEnum.RepUserId, True) = True Then

                If pType = 1 Then

                    ' When dtDate equals the working date, balances come straight from
                    ' AccountMaster and glpl; otherwise they are rebuilt from the Balances
                    ' history.
                    If dtDate = mworkingdate Then
                        ' Detail rows, one per mapped account, take ClearBalance from
                        ' AccountMaster in the first half and from glpl in the second. AfgBal is
                        ' the balance times NotRate, so 1000 at 2.5 gives 2500. UNION drops rows
                        ' that match in every column.
                        StrQuerryTemp = " select   m.Code,m.AlphaCode,m.Description,a.acno,a.Name,a.CurrencyCode,am.ClearBalance as ClearBalance,C.NotRate ,(am.ClearBalance * C.NotRate ) as AfgBal  from MonitoringResearchCodeMst m,ReseachCodeAcMapping r ,Accounts a,AccountMaster am,Currency c  where m.Code = r.ResearchCOde and a.acno = r.acno and a.acno = am.acno   and UPPER(c.Code) = UPPER(a.CurrencyCode)  " + strCurrency + " "
                        StrQuerryTemp = StrQuerryTemp & " Union " & _
                                        " select   m.Code,m.AlphaCode,m.Description,a.acno,a.Name,a.CurrencyCode,g.ClearBalance as ClearBalance,C.NotRate ,(g.ClearBalance * C.NotRate ) as AfgBal " & _
                                        " from MonitoringResearchCodeMst m,ReseachCodeAcMapping r ,Accounts a,glpl g,Currency c " & _
                                        " where m.Code = r.ResearchCOde and a.acno = r.acno and a.acno = g.acno   and UPPER(c.Code) = UPPER(a.CurrencyCode)  " + strCurrency + " "
                        ' Subreport source: the same two balance sources, summed per research code
                        ' and currency.
                        subStrQuery = " select   m.Code,m.AlphaCode,m.Description,a.CurrencyCode,Sum(am.ClearBalance) as ClearBalance,C.NotRate ,(Sum(am.ClearBalance) *C.NotRate ) as AfgBal  " & _
                                      " from MonitoringResearchCodeMst m,ReseachCodeAcMapping r ,Accounts a,AccountMaster am,Currency c  " & _
                                      " where m.Code = r.ResearchCOde and a.acno = r.acno and a.acno = am.acno     and UPPER(c.Code) = UPPER(a.CurrencyCode)   " + strCurrency + " " & _
                                       " Group By m.Code,a.CurrencyCode,m.AlphaCode,m.Description,C.NotRate "

                        ' The glpl half mirrors the AccountMaster half, so one research code can
                        ' yield a row from each source.
                        subStrQuery = subStrQuery & " Union " & _
                                      " select   m.Code,m.AlphaCode,m.Description,a.CurrencyCode,Sum(g.ClearBalance) as ClearBalance,C.NotRate ,(Sum(g.ClearBalance) *C.NotRate ) as AfgBal  " & _
                                      " from MonitoringResearchCodeMst m,ReseachCodeAcMapping r ,Accounts a,glpl g,Currency c  " & _
                                      " where m.Code = r.ResearchCOde and a.acno = r.acno and a.acno = g.acno     and UPPER(c.Code) = UPPER(a.CurrencyCode)   " + strCurrency + " " & _
                                       " Group By m.Code,a.CurrencyCode,m.AlphaCode,m.Description,C.NotRate "

                    Else
                        If DBType = DataBaseTypeEnum.Oracle Then
                            ' Same naming scheme as in GetAccountOpen: on Oracle a real table that
                            ' is dropped beforehand, otherwise a session-local # table.
                            strTempTable = "tempMonitaryBalance" & VB.Now.ToString("hhmmss") + CStr(Int(VB.Rnd() * 1000)) & terminalid
                            Call DropTableExist(strTempTable, True)
                        Else
                            strTempTable = "#tempMonitaryBalance" & VB.Now.ToString("hhmmss") + CStr(Int(VB.Rnd() * 1000)) & terminalid
                        End If
                        If DBType = DataBaseTypeEnum.Oracle Then
                            ' Stages one row per account as on dtDate. It uses the closing balance
                            ' from Balances on that date, else an opening balance from a Balances
                            ' row dated after it, else the account's opening balance. The GROUP BY
                            ' merges several branch rows for one account only when their closing
                            ' balances are equal.
                            StrQuerry = " Create Table " & strTempTable & " as " & _
                                        "select b.acno,nvl(b.ClosingBalance,nvl((select  OpeningBalance from Balances  " & _
                                         " where acno = b.acno and trnDate >'" & Me.GetDateStringForSQL(dtDate, False) & "' and rownum < 2 ),a.OpeningBalance))  as clearbalance  " & _
                                         " from Balances b,Accounts a where TrnDate = '" & Me.GetDateStringForSQL(dtDate, False) & "' and b.acno = a.acno group by b.acno,b.closingbalance,a.openingbalance "


                            Call ExecuteQuery(StrQuerry, True, 180)
                        Else
                            ' In this dialect TOP 1 with ORDER BY TrnDate takes the earliest later
                            ' row, and SELECT INTO creates the # table.
                            StrQuerry = " select b.acno,Isnull(b.ClosingBalance,IsNull((select Top 1 OpeningBalance from Balances  " & _
                                         " where acno = b.acno and trnDate >'" & Me.GetDateStringForSQL(dtDate, False) & "' order by TrnDate),a.OpeningBalance))  as clearbalance " & _
                                         " into  " & strTempTable & " from Balances b,Accounts a where TrnDate = '" & Me.GetDateStringForSQL(dtDate, False) & "' and b.acno = a.acno group by b.acno,b.closingbalance,a.openingbalance "

                            Call ExecuteQuery(StrQuerry, False, 180)
                        End If

                        ' Historical detail. Accounts join their staged balance, limited to
                        ' Balances rows on dtDate with branchcode 9999. The rate comes from
                        ' CurrencyHistory rows whose ApplCableRateDate equals that date, so an
                        ' account without a rate row for the day drops out. Unlike the live
                        ' detail, no AfgBal column is produced.
                        StrQuerryTemp = "  select a.acno,a.Name, m.Code,m.AlphaCode,m.Description,a.CurrencyCode, " & _
                                        " t.ClearBalance as ClearBalance,C.NotRate  " & _
                                        " from MonitoringResearchCodeMst m,ReseachCodeAcMapping r ,Accounts a,Balances b,CurrencyHistory c , " & strTempTable & "  t " & _
                                        " where m.Code = r.ResearchCOde and a.acno = r.acno and a.acno = b.acno   " & _
                                        " and c.Code = a.CurrencyCode and b.TrnDate = '" & Me.GetDateStringForSQL(dtDate, False) & "' and b.branchcode=9999  " + strCurrency + " " & _
                                        "  and c.ApplCableRateDate = b.trnDate and t.acno=r.acno "

                        ' Subreport source for historical detail: staged balances summed per
                        ' account and ordered by research code, then currency.
                        subStrQuery = "  select a.acno,a.Name, m.Code,m.AlphaCode,m.Description,a.CurrencyCode,  " & _
                                      " Sum(t.ClearBalance) as ClearBalance,C.NotRate  " & _
                                      " from MonitoringResearchCodeMst m,ReseachCodeAcMapping r ,Accounts a,Balances b,CurrencyHistory c, " & strTempTable & " t  " & _
                                       " where m.Code = r.ResearchCOde and a.acno = r.acno and a.acno = b.acno   " & _
                                       " and c.Code = a.CurrencyCode and b.TrnDate = '" & Me.GetDateStringForSQL(dtDate, False) & "'  " + strCurrency + " " & _
                                       "  and c.ApplCableRateDate = b.trnDate and b.branchcode=9999 and t.acno=r.acno " & _
                                       "  Group By a.acno,a.Name, m.Code,a.CurrencyCode,m.AlphaCode,m.Description,C.NotRate   Order By m.Code ,a.CurrencyCode "

                    End If

                Else

                    If dtDate = mworkingdate Then
                        ' Working-date summary: sums per research code and currency from
                        ' AccountMaster and from glpl, with AfgBal as the summed balance times
                        ' NotRate. No subreport query is built for this layout.
                        StrQuerryTemp = " select   m.Code,m.AlphaCode,m.Description,a.CurrencyCode,Sum(am.ClearBalance) as ClearBalance,C.NotRate ,(Sum(am.ClearBalance) *C.NotRate ) as AfgBal  " & _
                                      " from MonitoringResearchCodeMst m,ReseachCodeAcMapping r ,Accounts a,AccountMaster am,Currency c  " & _
                                      " where m.Code = r.ResearchCOde and a.acno = r.acno and a.acno = am.acno     and UPPER(c.Code) = UPPER(a.CurrencyCode)   " + strCurrency + " " & _
                                       " Group By m.Code,a.CurrencyCode,m.AlphaCode,m.Description,C.NotRate "

                        ' UNION merges the AccountMaster and glpl groups and removes any row
                        ' repeated exactly in both.
                        StrQuerryTemp = StrQuerryTemp & " Union " & _
                                       " select   m.Code,m.AlphaCode,m.Description,a.CurrencyCode,Sum(g.ClearBalance) as ClearBalance,C.NotRate ,(Sum(g.ClearBalance) *C.NotRate ) as AfgBal  " & _
                                       " from MonitoringResearchCodeMst m,ReseachCodeAcMapping r ,Accounts a,glpl g,Currency c  " & _
                                       " where m.Code = r.ResearchCOde and a.acno = r.acno and a.acno = g.acno     and UPPER(c.Code) = UPPER(a.CurrencyCode)   " + strCurrency + " " & _
                                        " Group By m.Code,a.CurrencyCode,m.AlphaCode,m.Description,C.NotRate "


                    Else
                        If DBType = DataBaseTypeEnum.Oracle Then
                            strTempTable = "tempMonitaryBalance" & VB.Now.ToString("hhmmss") + CStr(Int(VB.Rnd() * 1000)) & terminalid
                            ' On Oracle, any existing table with the generated name is dropped
                            ' before the CREATE TABLE below.
                            Call DropTableExist(strTempTable, True)
                        Else
                            strTempTable = "#tempMonitaryBalance" & VB.Now.ToString("hhmmss") + CStr(Int(VB.Rnd() * 1000)) & terminalid
                        End If

                        If DBType = DataBaseTypeEnum.Oracle Then

                            ' Same per-account staging as the detailed branch: closing balance on
                            ' dtDate, else a later opening balance, else the account opening
                            ' balance.
                            StrQuerry = " Create Table " & strTempTable & " AS " & _
                            " select b.acno,nvl(b.ClosingBalance,nvl((select  OpeningBalance from Balances  " & _
                            " where acno = b.acno and trnDate >'" & Me.GetDateStringForSQL(dtDate, False) & "' and RowNum < 2),a.OpeningBalance))  as clearbalance  " & _
                            " from Balances b,Accounts a where TrnDate = '" & Me.GetDateStringForSQL(dtDate, False) & "' and b.acno = a.acno group by b.acno,b.closingbalance,a.openingbalance "

                            Call ExecuteQuery(StrQuerry, True, 180)
                        Else
                            ' Same staging, taking the earliest later row by TrnDate and creating
                            ' the # table through SELECT INTO.
                            StrQuerry = " select b.acno,Isnull(b.ClosingBalance,IsNull((select Top 1 OpeningBalance from Balances  " & _
                                         " where acno = b.acno and trnDate >'" & Me.GetDateStringForSQL(dtDate, False) & "' order by TrnDate),a.OpeningBalance))  as clearbalance " & _
                                         " into  " & strTempTable & " from Balances b,Accounts a where TrnDate = '" & Me.GetDateStringForSQL(dtDate, False) & "' and b.acno = a.acno group by b.acno,b.closingbalance,a.openingbalance "

                            Call ExecuteQuery(StrQuerry, False, 180)
                        End If

                        ' The historical summary has no branchcode filter on Balances. An account
                        ' counts when it has any Balances row on dtDate, and its temp row is
                        ' summed once.
                        StrQuerryTemp = "  select m.Code,m.AlphaCode,m.Description,a.CurrencyCode,  " & _
                                       " Sum(t.ClearBalance) as ClearBalance,C.NotRate,(Sum(t.ClearBalance) *C.NotRate ) as AfgBal  " & _
                                       " from MonitoringResearchCodeMst m,ReseachCodeAcMapping r ,Accounts a,CurrencyHistory c," & strTempTable & " t  " & _
                                       " where m.Code = r.ResearchCOde and a.acno = r.acno and exists (select 1 from Balances b where a.acno = b.acno   " & _
                                        " and b.TrnDate = '" & Me.GetDateStringForSQL(dtDate, False) & "')  and c.Code = a.CurrencyCode " & _
                                        " and c.ApplCableRateDate = '" & Me.GetDateStringForSQL(dtDate, False) & "'  and t.acno=r.acno  " + strCurrency + " " & _
                                        "  Group By  m.Code,a.CurrencyCode,m.AlphaCode,m.Description,C.NotRate   Order By m.Code ,a.CurrencyCode "

                    End If

                End If

                ' The logged text is the main query only; the subreport query is not logged.
                Call AddToLog("GetMonitoringResearchcode", StrQuerryTemp)
                ' DBType 2 passes True as the third argument and other types pass False, whereas
                ' GetAccountOpen always passes True.
                If DBType = 2 Then
                    dtReport = Me.OpenDataTable(StrQuerryTemp, "", True)
                Else
                    dtReport = Me.OpenDataTable(StrQuerryTemp, "", False)
                End If

                ' With no main rows, blnData becomes False and Nothing is returned before the
                ' subreport query runs; the Finally block still removes any scratch table.
                If dtReport.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                Else
                    If pType = 1 Then
                        ' Only pType 1 builds subStrQuery, so the subreport named
                        ' rptMonitoringResearchcodeSub is filled only in that case; its rows are
                        ' opened with True whatever the database type.
                        DtGlpl = Me.OpenDataTable(subStrQuery, "", True)
                        clsRep.m_Report.Subreports.Item("rptMonitoringResearchcodeSub").Database.Tables(0).SetDataSource(DtGlpl)
                    End If
                    ' The title shows dtDate, the balance date, whereas GetAccountOpen shows the
                    ' working date.
                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "  Research Code Balance  As on date " & dtDate
                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid + " / " + CStr(terminalid)

                End If

                ' The main detail or summary rows go into the first table of the main report.
                clsRep.m_Report.Database.Tables(0).SetDataSource(dtReport)
            End If
            ' blnData True tells the caller that rows were bound to the returned document.
            blnData = True
            Return clsRep.m_Report
        Catch ex As Exception
            ' Errors are wrapped the same way as in GetAccountOpen, tagged with this method's
            ' name.
            Throw LANVOVEXError(ex, "GetMonitoringResearchcode", g_modName, True)
        Finally
            ' Only the historical branches assign strTempTable. On a working-date run it stays
            ' unassigned, which compares equal to "" in Visual Basic, so no drop is attempted.
            If strTempTable <> "" Then
                Call DropTableExist(strTempTable, True)
            End If
        End Try
    End Function


End Class
