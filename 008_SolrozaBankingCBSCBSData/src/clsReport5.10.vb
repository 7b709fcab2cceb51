' Builds the cashier-wise summary scroll report as a Crystal Reports document. It writes one SQL
' statement that returns a row per cashier in the chosen branch or branches, with each cashier's
' denomination fields and per-denomination totals of authorised cashier transactions. The rows are
' bound to a report template loaded through clsCallReport, and header text objects are filled in.
' The ByRef flag tells the caller whether rows were found.
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.Shared
Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns the loaded report with data bound, or Nothing. blndata becomes False when the query
    ''' returns no rows and True on success; if the template fails to load it is left as the caller
    ''' passed it. The account-number, amount and report-number parameters are not read in this
    ''' method.
    ''' </summary>
    Public Function GetCashierSummaryScroll(ByRef blndata As Boolean, ByVal intRepNo As Short, ByVal lngStrBranchCode As Integer, ByVal lngEndBranchCode As Integer, ByVal varStrDate As Date, ByVal varEndDate As Date, ByVal dblStrAcNo As Double, ByVal dblEndAcNo As Double, ByVal curStrAmt As Decimal, ByVal curEndAmt As Decimal, ByVal VarWorkingDate As Date, ByVal lngLoginBranchCode As Integer, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rsReport As DataTable = New DataTable
        Dim RPTObj As New clsCallReport
        Dim varPeriod As String
        Dim varWhere As String
        Dim strQry As String = ""
        Dim Fin As String = ""
        Dim strSQL As New System.Text.StringBuilder
        ' Nothing in this method assigns DateCriteria, so it adds nothing when appended to the
        ' query.
        Dim DateCriteria As String = ""
        Dim BranchCriteria As String = ""
        Try
            ' The dates go into the title text only, in dd/MM/yyyy form. The query itself does not
            ' use them.
            varPeriod = "between period : " & varStrDate.ToString("dd/MM/yyyy") & " To " & varEndDate.ToString("dd/MM/yyyy")
            ' A login from any branch other than HOBRANCHCODE is limited to its own branch and the
            ' start and end branch codes are ignored. For example, login branch 12 gives " and
            ' b.branchcode = 12". A head-office login with range 1 to 50 gives " and b.branchcode
            ' between 1 and 50".
            If lngLoginBranchCode <> HOBRANCHCODE Then
                BranchCriteria = BranchCriteria & " and b.branchcode = " & lngLoginBranchCode
            Else
                ' Both bounds are inclusive through BETWEEN. If the start code is greater than the
                ' end code, no cashier rows match and the method returns Nothing with blndata
                ' False.
                BranchCriteria = BranchCriteria & " and b.branchcode between " & lngStrBranchCode & " and " & lngEndBranchCode
            End If
            ' The final title reads "Cashierwise Summary Scroll between period : <start> To <end>"
            ' and goes into the txtRepTitle header object.
            varPeriod = "Cashierwise Summary Scroll " & varPeriod
            ' The template must load before any SQL runs. On failure the method exits early,
            ' without querying and without setting blndata.
            If Not RPTObj.GetReport(ReportId.CashierwiseSummaryScroll, RptFileTypeEnum.Rpt, True) Then Return Nothing
            ' Each Cashier row contributes its own p-columns and CurrencyCode. Correlated
            ' subqueries sum one denomination column of cashierTransactions for the same cashier
            ' code and branch. Every subquery keeps only authorised=1 rows whose status, with null
            ' treated as 0, is 0 or 5; GetIsNullForSQL supplies the null-replacement function name
            ' for the database in use. Option 6 feeds the *Tak columns, options 1, 9 and 5 feed
            ' cr*, and options 2, 10 and 8 feed dr*. A subquery with no matching rows yields NULL,
            ' not 0. The aliases are the field names the template reads, so renaming one breaks
            ' that report field.
            strSQL.Append(" select B.BRANCHCODE, b.code as cashiernumber,b.p1000,b.p500,b.p100,b.p50,b.p20,b.p10,b.p5,b.p2,b.p1,b.pcoins,b.p10000,b.p5000,b.p2000,b.p200,b.p25, " & _
            " (Select sum(d.c1000) from cashierTransactions D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr1000Tak, " & _
            " (Select sum(d.c500) from cashierTransactions D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr500Tak, " & _
            " (Select sum(d.c100) from cashierTransactions D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr100Tak, " & _
            " (Select sum(d.c50) from cashierTransactions D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr50Tak, " & _
            " (Select sum(d.c20) from cashierTransactions D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr20Tak, " & _
            " (Select sum(d.c10) from cashierTransactions D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr10Tak, " & _
            " (Select sum(d.c5) from cashierTransactions D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr5Tak, " & _
            " (Select sum(d.c2) from cashierTransactions D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr2Tak, " & _
            " (Select sum(d.c1) from cashierTransactions D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr1Tak, " & _
            " (Select sum(d.coins) from cashierTransactions D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as crCoinsTak, " & _
            " (Select Sum(D.c1000) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =1 or d.optionid =9 or d.optionid =5) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr1000, " & _
            " (Select Sum(D.c500) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =1 or d.optionid =9 or d.optionid =5) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr500, " & _
            " (Select Sum(D.c100) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =1 or d.optionid =9 or d.optionid =5) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr100, " & _
            " (Select Sum(D.c50) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =1 or d.optionid =9 or d.optionid =5) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr50, " & _
            " (Select Sum(D.c20) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =1 or d.optionid =9 or d.optionid =5) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr20, " & _
            " (Select Sum(D.c10) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =1 or d.optionid =9 or d.optionid =5) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr10, " & _
            " (Select Sum(D.c5) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =1 or d.optionid =9 or d.optionid =5) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr5, " & _
            " (Select Sum(D.c2) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =1 or d.optionid =9 or d.optionid =5) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr2, " & _
            " (Select Sum(D.c1) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =1 or d.optionid =9 or d.optionid =5) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr1, " & _
            " (Select Sum(D.coins) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =1 or d.optionid =9 or d.optionid =5) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0  or " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as crcoins, " & _
            " (Select Sum(D.c1000) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0  or " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as dr1000, " & _
            " (Select Sum(D.c500) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0  or " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as dr500, " & _
            " (Select Sum(D.c100) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0  or " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as dr100, " & _
            " (Select Sum(D.c50) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0  or " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as dr50, ")
            ' Continues the column list from the first Append, which ends in "as dr50, ", so this
            ' part must start with a column and not a comma. It completes the dr group down to
            ' coins, inserts CurrencyCode, and then adds the 10000, 5000, 2000, 200 and 25 columns
            ' in the same three option groups. The last alias, dr25, has no trailing comma because
            ' FROM follows directly.
            strSQL.Append(" (Select Sum(D.c20) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as dr20," & _
           " (Select Sum(D.c10) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as dr10, " & _
           " (Select Sum(D.c5) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as dr5, " & _
           " (Select Sum(D.c2) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as dr2, " & _
           " (Select Sum(D.c1) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as dr1, " & _
           " (Select Sum(D.coins) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as drcoins,B.CurrencyCode, " & _
           " (Select sum(d.c10000) from cashierTransactions D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr10000Tak, " & _
            " (Select sum(d.c5000) from cashierTransactions D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr5000Tak, " & _
            " (Select sum(d.c2000) from cashierTransactions D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr2000Tak, " & _
            " (Select sum(d.c200) from cashierTransactions D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr200Tak, " & _
              " (Select sum(d.c25) from cashierTransactions D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr25Tak, " & _
             " (Select Sum(D.c10000) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =1 or d.optionid =9 or d.optionid =5) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr10000, " & _
            " (Select Sum(D.c5000) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =1 or d.optionid =9 or d.optionid =5) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr5000, " & _
            " (Select Sum(D.c2000) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =1 or d.optionid =9 or d.optionid =5) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr2000, " & _
            " (Select Sum(D.c200) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =1 or d.optionid =9 or d.optionid =5) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr200, " & _
            " (Select Sum(D.c25) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =1 or d.optionid =9 or d.optionid =5) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as cr25, " & _
            " (Select Sum(D.c10000) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as dr10000, " & _
            " (Select Sum(D.c5000) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as dr5000, " & _
            " (Select Sum(D.c2000) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as dr2000, " & _
            " (Select Sum(D.c200) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as dr200, " & _
            " (Select Sum(D.c25) from cashiertransactions D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8) and d.authorised=1 and (" & GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5) and d.branchcode =b.branchcode) as dr25 ")
            ' B is the alias used by every outer column and by every correlated subquery's
            ' CashierNumber and branchcode match.
            Fin = " from Cashier B "
            ' Only cashier codes 1 to 9999 inclusive are reported. This WHERE must come before
            ' BranchCriteria, because that text starts with " and" and would be invalid SQL on its
            ' own.
            varWhere = " where b.code between 1 And 9999 "
            ' The pieces join in this order: column list, FROM, WHERE, branch filter, then
            ' DateCriteria. Each piece carries its own leading space so the keywords stay
            ' separated.
            strQry = strSQL.ToString & Fin & varWhere & BranchCriteria & DateCriteria
            rsReport = OpenDataTable(strQry, "", True)
            ' The exact SQL text is logged under the method name after the query has run. If
            ' OpenDataTable throws, the outer Catch is reached and this line is skipped.
            AddToLog("GetCashierSummaryScroll", strQry)
            ' An empty result returns Nothing with blndata False, so callers can tell "no data"
            ' apart from a report object.
            If rsReport.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            Else
                ' The whole result set is bound to the template's first table. The template's
                ' field definitions must match the aliases produced by the query.
                RPTObj.m_Report.Database.Tables(0).SetDataSource(rsReport)
                ' Header filling has its own Try so that a missing or renamed text object in the
                ' template does not prevent the report from being returned. Such errors are
                ' swallowed silently, and the affected header text stays as the template defines
                ' it.
                Try
                    ' Areas(1).Sections(0) is the section expected to hold the named text objects.
                    ' The CType to TextObject fails if an object with that name is of another
                    ' kind, and that failure is also caught by the inner Catch.
                    CType(RPTObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(RPTObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = varPeriod
                    ' Shows the user id and terminal separated by a backslash. For example, user
                    ' "U01" on terminal 7 gives "U01\7".
                    CType(RPTObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtuser"), TextObject).Text = Userid & "\" & TerminalId
                    ' Oper Dt is the working date passed in, and Sys Dt is the machine's current
                    ' date. Both use dd/MM/yyyy, so the two can differ when the working date has
                    ' not been advanced.
                    CType(RPTObj.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Oper Dt:" & VarWorkingDate.ToString("dd/MM/yyyy") & " Sys Dt:" & Today.ToString("dd/MM/yyyy")
                 Catch excfrm As Exception
                End Try
                ' The flag is set only here, after binding succeeded, just before the populated
                ' report is returned.
                blndata = True
                Return RPTObj.m_Report
            End If
        Catch ex As Exception
            ' Any failure in building, querying or binding is passed to LANVOVEXError with the
            ' method name and g_modName, and the exception it returns is thrown to the caller. No
            ' report is returned in that case, and blndata keeps whatever value it had when the
            ' failure happened.
            Throw LANVOVEXError(ex, "GetCashierSummaryScroll", g_modName, True)
        End Try
    End Function


End Class
