' Builds Crystal Reports documents for loan and advance accounts from SQL run against the account,
' balance and transaction tables. Each function builds a SQL string and loads it with
' OpenDataTable. When no rows come back, it sets blnData to False and returns Nothing; otherwise
' it loads a numbered template through clsCallReport, binds the table, fills the header text
' objects, sets blnData to True and returns the report. LoanInformation first fills the working
' tables tmpa1 and tmpa2, which its main query joins, so those statements must run first. Errors
' are rethrown through LANVOVEXError, and the finally blocks clear and dispose the DataTable.
Option Strict Off
Option Explicit On
Partial Public Class clsReport3
	Inherits clsCommon
	
    ''' <summary>
    ''' Lists accounts of base types 4 and 5 within the account-number range that are not status 9
    ''' and carry a nonzero clear balance, grouped by base type and account type.
    ''' </summary>
    Public Function GetAssetClassificationStat(ByRef blnData As Boolean, ByVal pBrCode As Integer, ByVal pFromAcno As Double, ByVal pToAcno As Double, ByVal pWorkingDate As Object, ByVal pUserID As String, ByVal pTerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mdtData As New DataTable
        Dim clsCR As New clsCallReport

        Try
            Dim lstrSQL As String
            ' The npadate column is a day count from NPADate, or from LastOperationDate when
            ' NPADate is null, up to bankparameters.WorkingDate, with 0 when both are null; an
            ' NPADate 30 days before WorkingDate gives 30. The branch filter is added only when
            ' pBrCode differs from HOBRANCHCODE, so the head-office code covers every branch.
            lstrSQL = "select  a.BaseType , a.Code, a.AccountName, b.Acno, b.Name, c.ClearBalance,  " & GetIsNullForSQL() & "(datediff(day, isnull(c.NPADate, c.LastOperationDate),WorkingDate),0) as npadate " & _
                    " from Accounttype a, Accounts b, AccountMaster c, bankparameters " & _
                    " where a.Code = b.Actype And b.Acno = c.Acno and a.BaseType in (4,5) and b.Status <> 9 " & " and " & _
                    GetIsNullForSQL() & "(c.ClearBalance,0) <> 0 " & _
                    IIf(pBrCode <> HOBRANCHCODE, " And b.BranchCode = " & pBrCode, "") & " and b.acno between " & pFromAcno & " and " & pToAcno & " order by a.BaseType, a.Code, b.Acno"

            mdtData = OpenDataTable(lstrSQL, "", True)
            ' An empty result ends the call before any template is loaded, and the caller reads
            ' blnData to tell "no data" apart from a report.
            If mdtData.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            ' If template 13501 cannot be loaded, the function returns Nothing and leaves blnData
            ' as the caller passed it.
            If clsCR.GetReport(13501, Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.CrystalReport, True) = False Then Exit Function

            clsCR.m_Report.Database.Tables(0).SetDataSource(mdtData)
            CType(clsCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(clsCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "ASSET CLASSIFICATION  STATEMENT AS ON " & CDate(pWorkingDate).ToString("dd/MM/yyyy")
            ' The summary subreport is bound to the same rows as the main report, so its totals
            ' come from exactly the listed accounts.
            clsCR.m_Report.Subreports("rptAssetClassificationSumm").Database.Tables(0).SetDataSource(mdtData)

            blnData = True
            Return clsCR.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAssetClassificationStat", g_modName, True)
        Finally
            ' This runs after the Return as well, so the local table is released whether the call
            ' succeeds, finds no data or throws.
            If mdtData IsNot Nothing Then
                mdtData.Clear()
                mdtData.Dispose()
                mdtData = Nothing
            End If
            clsCR = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the return-of-advances report for accounts in the range as they stood on pToDate,
    ''' combining limits, securities, stock, insurance and the period's interest and credits.
    ''' </summary>
    Public Function LoanInformation(ByRef blnData As Boolean, ByVal pFromDate As Object, ByVal pToDate As Object, ByVal pFromAcno As Double, ByVal pToAcno As Double, ByVal pWorkingDate As Object, ByVal pUserID As String, ByVal pTerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mdtData As New DataTable
        Dim clsCR As New clsCallReport
        Dim lstrSQL As String

        Try
            ' SELECT INTO creates its target table, so any copies left by an earlier run must be
            ' dropped first or the next two statements fail.
            DropTableExist("tmpa1", True)
            DropTableExist("tmpa2", True)

            ' Per account over the period, DEBITINT sums CRDR 6 rows of TYPE 21, CREDIT sums CRDR
            ' 3-or-below rows other than TYPE 26, and LASTCRDATE is the latest date among those
            ' credits. Only authorised rows with STATUS 0 are counted.
            ExecuteQuery("SELECT A.ACNO, SUM(CASE WHEN CRDR = 6 AND TYPE = 21 THEN AMOUNT ELSE 0 END) AS DEBITINT, " & _
                    "SUM(CASE WHEN CRDR <= 3 AND TYPE <> 26 THEN AMOUNT ELSE 0 END) CREDIT, MAX(CASE WHEN CRDR <= 3 AND TYPE <> 26 THEN TRNDATE END) AS LASTCRDATE into tmpa1 " & _
                    "FROM MONTHLYTRANSACTIONS A WHERE A.TRNDATE BETWEEN '" & CDate(pFromDate).ToString(SQLDATEFORMAT(False)) & "' AND '" & CDate(pToDate).ToString(SQLDATEFORMAT(False)) & "' " & _
                    "AND A.ACNO BETWEEN " & pFromAcno & " AND " & pToAcno & " AND A.STATUS = 0 AND A.AUTHORISED = 1 " & _
                    "GROUP BY A.ACNO", True, 180)

            ' Balance is taken from the last BALANCES row dated on or before pToDate; where that
            ' row has no closing balance, the account's opening balance is used instead.
            ExecuteQuery("SELECT A.ACNO, " & GetIsNullForSQL() & "(A.CLOSINGBALANCE, B.OPENINGBALANCE) AS BALANCE into tmpa2 FROM ACCOUNTS B, BALANCES A " & _
                        "WHERE B.ACNO = A.ACNO AND A.ACNO BETWEEN " & pFromAcno & " AND " & pToAcno & "" & _
                        "AND A.TRNDATE = (SELECT MAX(TRNDATE) FROM BALANCES C WHERE C.ACNO = B.ACNO AND C.TRNDATE <= '" & CDate(pToDate).ToString(SQLDATEFORMAT(False)) & "')", True, 180)

            ' Limits are summed per account over rows sanctioned by pToDate and not status 9, with
            ' the earliest sanction and latest renewal dates kept. For SecurityData rows with
            ' FieldNumber 99, SecurityType 1 values go to collsec and all others to primarysec. An
            ' account closed after pToDate still appears; one opened later does not. Because the
            ' where clause matches b.Acno to am.acno, accounts without an AccountMaster row drop
            ' out despite the outer join.
            lstrSQL = "select a.BaseType, a.Code as actype, a.AccountName ,  b.Acno, b.OpeningDate, " & _
                    "b.Name, c1.descr as  Constitution, lm.SanctionDate, lm.limitRenewalDate, " & GetIsNullForSQL() & "(lm.limitamount,0) as limitamount, " & _
                    "am.NPADate, am.NPACode, lm.inspdate, l.InstalmentAmount, l.FirstInstDate, l.InstFrequency, SCC.descr as scc, " & _
                    "SSI.descr as ssi, " & GetIsNullForSQL() & "(lm.DrawingPower,0) as DrawingPower, " & _
                    GetIsNullForSQL() & "(sec.primarysec,0) as primarysec, " & GetIsNullForSQL() & "(sec.collsec,0) as collsec, " & _
                    "stk.stockrecdate, lm.StockEffectiveDate, lm.InspRenewalDate, ins.RenewalDate, " & _
                    GetIsNullForSQL() & "(a1.DebitInt,0) as DebitInt, " & GetIsNullForSQL() & "(a1.Credit,0) as Credit, a1.lastcrdate , " & GetIsNullForSQL() & "(a2.balance, b.OpeningBalance) as balance  " & _
                    "from Accounttype a, Accounts b left outer join (select l.Acno, SUM(l.DrawingPower) as DrawingPower, max(l.InspRenewalDate) as InspRenewalDate, " & _
                    "MIN(l.SanctionDate) as SanctionDate, max(l.StockEffectiveDate) as StockEffectiveDate, MAX(l.RenewalDate) as limitRenewalDate, " & _
                    "sum(l.Amount) as limitamount, MAX(l.InspDate) as inspdate From LimitAccount l " & _
                    "where " & GetIsNullForSQL() & "(l.Status,0) <> 9 and l.sanctiondate < ='" & CDate(pToDate).ToString(SQLDATEFORMAT(False)) & "' " & _
                    "Group by l.acno" & vbTab & ") lm on lm.AcNo = b.Acno left outer join loandetails l on l.acno = b.Acno left outer join AccountMaster am " & _
                    "on am.acno = b.Acno left outer join (select Acno, sum(case when SecurityType <> 1 then ValueN else 0 end) as primarysec,  " & _
                    "sum(case when SecurityType = 1 then ValueN else 0 end) as collsec from SecurityData where FieldNumber = 99 group by acno) sec " & _
                    "on sec.Acno = b.Acno left outer join (select Acno, max(trndate) as stockrecdate from StockTransaction group by acno) stk " & _
                    "on stk.Acno = b.Acno left outer join (select Acno, MAX(RenewalDate) as RenewalDate from InsuranceDetails group by Acno) ins " & _
                    "on ins.Acno = b.Acno left outer join AccountCodes ac on ac.acno = b.Acno left outer join SCC on scc.code = ac.SCC left outer join SSI on SSI.code = ac.SSI " & _
                    "left outer join tmpa1 a1 on a1.acno = b.Acno left outer join tmpa2 a2 on a2.acno = b.Acno , " & _
                    " Customer c  left outer join Constitution c1 on c1.code = c.Constitution " & _
                    "  where a.code = b.Actype and b.acno between " & pFromAcno & " and " & pToAcno & " " & _
                    "and (b.Status <> 9 or (b.Status = 9 and b.ClosingDate >'" & CDate(pToDate).ToString(SQLDATEFORMAT(False)) & "')) and b.OpeningDate <= '" & CDate(pToDate).ToString(SQLDATEFORMAT(False)) & "' " & _
                    "and b.CustomerNumber = c.Code and b.Acno = am.acno "

            mdtData = OpenDataTable(lstrSQL, "", True)
            ' No matching accounts returns Nothing with blnData False, and the working tables stay
            ' in place until the next run drops them.
            If mdtData.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            If clsCR.GetReport(13502, Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.CrystalReport, True) = False Then Exit Function

            clsCR.m_Report.Database.Tables(0).SetDataSource(mdtData)
            CType(clsCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            ' The title date comes from pToDate, not pWorkingDate, so it matches the cut-off used
            ' for balances and limits.
            CType(clsCR.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "RETURN OF ADVANCES REPORT AS ON " & CDate(pToDate).ToString("dd/MM/yyyy")

            blnData = True
            Return clsCR.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "LoanInformation", g_modName, True)
        Finally
            If mdtData IsNot Nothing Then
                mdtData.Clear()
                mdtData.Dispose()
                mdtData = Nothing
            End If
            clsCR = Nothing
        End Try
    End Function

End Class
