' Builds two Crystal Reports documents for loan accounts: a loan disbursement report with a slab
' summary subreport, and a register of limit accounts selected by inspection renewal date. Each
' function loads a report template through clsCallReport.GetReport and composes SQL text from its
' filters with the shared helpers GetDateStringForSQL and GetIsNullForSQL. It then fills a
' DataTable with OpenDataTable, binds it to the report and writes the header text objects. The
' ByRef blnData flag tells the caller whether rows were found; when none are, the function returns
' Nothing instead of a document. Exceptions are rethrown after wrapping by LANVOVEXError.
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports System.Globalization
Imports System.Threading

Partial Public Class clsReport4
    Inherits clsCommon

#Region "Functions for Reports"
    ''' <summary>
    ''' Returns the disbursement report for one branch and currency. The main table gets one row per
    ''' authorised, status-0 disbursement schedule entry within the account and actual-date ranges.
    ''' The subreport gets the same entries plus balance and overdue amounts as at ToDate, and nine
    ''' slab limits as formula fields. Slabsummary is repeated into every main row as the slabsumm
    ''' column so that the template can read it.
    ''' </summary>
    Public Function GetLoandisbursementReportNew(ByRef blnData As Boolean, ByVal FSecNature As Integer, ByVal TsecNature As Integer, _
                                                 ByVal FsecName As String, ByVal TsecName As String, ByVal Currencycode As String, _
                                                 ByVal FromACNo As Double, ByVal ToACNo As Double, ByVal FromDate As Date, ByVal ToDate As Date, ByVal Slabsummary As Integer, _
                                                 ByVal Amt1 As Double, ByVal Amt2 As Double, ByVal Amt3 As Double, ByVal Amt4 As Double, _
                                                 ByVal Amt5 As Double, ByVal Amt6 As Double, ByVal Amt7 As Double, ByVal Amt8 As Double, _
                                                 ByVal Amt9 As Double, ByVal mworkingdate As Date, ByVal mbranchcode As Int16, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim dtrep As New DataTable
        Dim DTSUB As DataTable
        Dim DTMain As New DataTable

        Dim strsql As String
        Dim c As New clsCallReport
        Dim g_ReportName As String = ""
        Dim DTRetAll As New DataTable

        ' The current UI culture name is passed to GetSubQueryForLang to pick the language of the
        ' security nature descriptions, so g_ReportName holds a culture name here, not a report
        ' name.
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentUICulture
        g_ReportName = culture.TextInfo.CultureName
        Dim strSubsql As String

        Try
            ' Template 13405 in its detail variant. Both SQL strings and the filter header are
            ' built only when this template loads.
            If c.GetReport(13405, EnumClass.RptFileTypeEnum.Detail, True) Then

                ' The currency is compared in upper case, with single quotes doubled so a quote
                ' cannot end the literal. DisFlag is 1 when the account was opened inside the
                ' period. The security nature range test runs on a left-joined table, so an entry
                ' with no security nature gives NULL and is dropped. A closed account (status 9)
                ' stays only if it closed after ToDate: with ToDate 31/03, closing on 01/04 is
                ' kept and closing on 31/03 is dropped.
                strsql = " SELECT " & Slabsummary & " as slabsumm,DISC.Acno, DISC.DisbNo, DISC.DisbDate, DISC.DisbAmount, DISC.ActualDate, DISC.ActualAmount, " & _
                         "DISC.Operator, DISC.Supervisor, DISC.Authorised, " & _
                         " DISC.BranchCode," & _
                         "Disc.UsedAmount, " & _
                         "AC.Name, U.AlphaCode AS OPR, U1.AlphaCode AS SPR,la.SecurityCode,SecurityNature.Descr AS SecNature, " & _
                         " Case When AC.OpeningDate Between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' Then 1 Else 0 End DisFlag, " & _
                         " Ac.AcType, AT.AccountName As AccountTypeName " & _
                         " FROM DisbursementSchedule DISC " & _
                         " INNER JOIN Accounts AC ON DISC.Acno = AC.Acno " & _
                         " INNER JOIN AccountType AT ON AC.AcType = AT.Code " & _
                         " INNER JOIN Users U ON DISC.Operator = U.Code " & _
                         " LEFT OUTER JOIN Users U1 ON DISC.Supervisor = U1.Code " & _
                         " left outer join limitaccount la on la.acno=disc.acno " & _
                         " left outer join " & GetSubQueryForLang("SecurityNature", g_ReportName) & " on LA.securitycode = SecurityNature.code   " & _
                         " where DISC.status = 0 And DISC.authorised = 1 and DISC.Acno between " & FromACNo & " and " & ToACNo & " and UPPER(AC.currencycode)='" & Currencycode.ToUpper.Replace("'", "''") & "'" & _
                         " and DISC.ActualDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' " & _
                         " and DISC.BranchCode=" & CInt(mbranchcode) & "  " & _
                         " and SecurityNature.code between " & FSecNature & " and " & TsecNature & _
                          "  and (" & GetIsNullForSQL() & "(ac.status,0) <> 9 " & _
                         " or (" & GetIsNullForSQL() & "(ac.status,0) = 9 and ac.closingdate > '" & GetDateStringForSQL(ToDate, False) & "')) "

                ' Balance as at ToDate falls back in three steps: the closing balance of the
                ' balances row dated exactly ToDate, else the opening balance of the earliest row
                ' dated after ToDate, else the account's own opening balance. Oracle has no TOP,
                ' so the earliest later row is found with a correlated MIN(TrnDate) matched on
                ' account and branch.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    strSubsql = " SELECT DISC.Acno, DISC.DisbNo, DISC.DisbDate, DISC.DisbAmount, DISC.ActualDate, DISC.ActualAmount, DISC.Operator, DISC.Supervisor, DISC.Authorised, " & _
                              " DISC.BranchCode, DISC.UsedAmount, AC.Name, U.AlphaCode AS OPR, U1.AlphaCode AS SPR, la.SecurityCode, SecurityNature.Descr AS SecNature, " & _
                              GetIsNullForSQL() & " ((select closingbalance from balances where  trndate ='" & GetDateStringForSQL(ToDate, False) & "' and acno = disc.acno), " & _
                              GetIsNullForSQL() & " ((Select openingbalance from balances b1 where trndate = (Select min(TrnDate) From balances b2 where b1.acno = b2.acno and b1.branchcode = b2.BranchCode and Trndate >'" & GetDateStringForSQL(ToDate, False) & "') and acno =disc.acno),ac.openingbalance)) as balance,"
                Else
                    ' Same three-step fallback; here TOP 1 with ORDER BY trndate picks the
                    ' earliest row dated after ToDate.
                    strSubsql = " SELECT DISC.Acno, DISC.DisbNo, DISC.DisbDate, DISC.DisbAmount, DISC.ActualDate, DISC.ActualAmount, DISC.Operator, DISC.Supervisor, DISC.Authorised, " & _
                             " DISC.BranchCode, DISC.UsedAmount, AC.Name, U.AlphaCode AS OPR, U1.AlphaCode AS SPR, la.SecurityCode, SecurityNature.Descr AS SecNature, " & _
                             GetIsNullForSQL() & " ((select closingbalance from balances where  trndate ='" & GetDateStringForSQL(ToDate, False) & "' and acno = disc.acno), " & _
                             GetIsNullForSQL() & " ((select top 1 openingbalance from balances where trndate >'" & GetDateStringForSQL(ToDate, False) & "' and acno =disc.acno order by trndate),ac.openingbalance)) as balance,"
                End If


                ' For a report ending on the working date, overdue comes from the live loandetails
                ' row; for earlier dates it comes from the overduehistory snapshot for ToDate.
                ' Overdue is the four dues (principle, interest, charges, penal) minus the four
                ' receipts, with NULL parts read as 0. For example, dues 1000+200+0+50 and
                ' receipts 800+200+0+0 give 250.
                If ToDate = mworkingdate Then
                    strSubsql = strSubsql & GetIsNullForSQL() & " ((select (" & GetIsNullForSQL() & "(DuePrinciple,0) + " & GetIsNullForSQL() & "(DueInterest,0) + " & GetIsNullForSQL() & "(DueCharges,0) + " & GetIsNullForSQL() & "(DuePenal,0) )-(" & GetIsNullForSQL() & "(RecPrinciple,0) + " & GetIsNullForSQL() & "(RecInterest,0) + " & GetIsNullForSQL() & "(RecCharges,0) + " & GetIsNullForSQL() & "(RecPenal,0)) as overdueamt from loandetails where  " & _
                    " acno = disc.acno),0) as overdueamt"
                Else
                    ' If no overduehistory row exists for exactly ToDate, the outer null check
                    ' turns the missing value into 0.
                    strSubsql = strSubsql & GetIsNullForSQL() & " ((select (" & GetIsNullForSQL() & "(DuePrinciple,0) + " & GetIsNullForSQL() & "(DueInterest,0) + " & GetIsNullForSQL() & "(DueCharges,0) + " & GetIsNullForSQL() & "(DuePenal,0) )-(" & GetIsNullForSQL() & "(RecPrinciple,0) + " & GetIsNullForSQL() & "(RecInterest,0) + " & GetIsNullForSQL() & "(RecCharges,0) + " & GetIsNullForSQL() & "(RecPenal,0)) as overdueamt from overduehistory where  overduehistory.trndate ='" & GetDateStringForSQL(ToDate, False) & "' and acno = disc.acno),0) as overdueamt"
                End If


                ' DisFlag uses the same rule as the main query, so the detail and summary data
                ' agree on which accounts count as newly opened.
                strSubsql = strSubsql & ", Case When AC.OpeningDate Between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' Then 1 Else 0 End DisFlag," & _
                                      " Ac.AcType, AT.AccountName As AccountTypeName "
                ' These filters repeat the main query's filters, plus la.Status <> 9. Because NULL
                ' <> 9 is not true, that extra test also drops disbursements with no limit account
                ' row, so the summary can hold fewer rows than the detail.
                strSubsql = strSubsql & " FROM  DisbursementSchedule DISC " & _
                               " INNER JOIN Accounts AC ON DISC.Acno = AC.Acno " & _
                               " INNER JOIN AccountType AT ON AC.AcType = AT.Code " & _
                               " INNER JOIN Users U ON DISC.Operator = U.Code " & _
                               " LEFT OUTER JOIN Users U1 ON DISC.Supervisor = U1.Code  " & _
                               " left outer join limitaccount la on la.acno=disc.acno " & _
                               " left outer join " & GetSubQueryForLang("SecurityNature", g_ReportName) & " on LA.securitycode = SecurityNature.code  " & _
                               " WHERE     (DISC.Status = 0) AND (DISC.Authorised = 1) AND (DISC.Acno BETWEEN " & FromACNo & " and " & ToACNo & ")" & _
                               " AND (UPPER(AC.CurrencyCode) = '" & Currencycode.ToUpper.Replace("'", "''") & "') " & _
                               "  AND (DISC.ActualDate BETWEEN '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "')" & _
                               " AND (la.Status <> 9) AND (DISC.BranchCode = " & CInt(mbranchcode) & ")" & _
                                " AND  (SecurityNature.Code BETWEEN " & FSecNature & " and " & TsecNature & ")" & _
                               " and (" & GetIsNullForSQL() & "(ac.status,0) <> 9 " & _
                               " or (" & GetIsNullForSQL() & "(ac.status,0) = 9 and ac.closingdate > '" & GetDateStringForSQL(ToDate, False) & "')) "

                ' The filter header goes into Text14 of the page header. The two range dates are
                ' written as dd/MM/yyyy, and the working date uses the default Date-to-string
                ' conversion.
                CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Loan Disbursement Report " & "From AC No " & FromACNo & " To " & ToACNo & " For Currencycode " & Currencycode & " From Date " & FromDate.ToString("dd/MM/yyyy") & " To " & ToDate.ToString("dd/MM/yyyy") & " From Security Nature " & FsecName & " To " & TsecName & " As on " & mworkingdate
            End If

            ' The main query is logged before it runs.
            AddToLog("GetLoandisbursementReport", strsql)
            dtrep = OpenDataTable(strsql, "", True)

            ' With no main rows, no document is returned and the subreport query never runs.
            If dtrep.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' The main data binds to table 0 of the report. The subreport binds separately by its
            ' name, which must exist in template 13405.
            c.m_Report.Database.Tables(0).SetDataSource(dtrep)
            DTSUB = OpenDataTable(strSubsql, "", True)



            c.m_Report.Subreports("LoanDisbursementSummaryNewA4").Database.Tables(0).SetDataSource(DTSUB)

            ' Running maximum of the slab amounts. Because it starts at 0, p9 can never be below
            ' zero.
            Dim Maxslab As Double = 0.0

            ' p1..p8 pass through unsorted in the caller's order. Each value becomes text through
            ' ToString under the invariant culture.
            c.m_Report.OpenSubreport("LoanDisbursementSummaryNewA4").DataDefinition.FormulaFields("p1").Text = Amt1.ToString(CultureInfo.InvariantCulture)

            ' Each slab amount updates the running maximum right after it is written to its own
            ' formula field.
            If Maxslab < Amt1 Then

                Maxslab = Amt1
            End If

            c.m_Report.OpenSubreport("LoanDisbursementSummaryNewA4").DataDefinition.FormulaFields("p2").Text = Amt2.ToString(CultureInfo.InvariantCulture)
            If Maxslab < Amt2 Then

                Maxslab = Amt2
            End If

            c.m_Report.OpenSubreport("LoanDisbursementSummaryNewA4").DataDefinition.FormulaFields("p3").Text = Amt3.ToString(CultureInfo.InvariantCulture)
            If Maxslab < Amt3 Then

                Maxslab = Amt3
            End If

            c.m_Report.OpenSubreport("LoanDisbursementSummaryNewA4").DataDefinition.FormulaFields("p4").Text = Amt4.ToString(CultureInfo.InvariantCulture)
            If Maxslab < Amt4 Then

                Maxslab = Amt4
            End If

            c.m_Report.OpenSubreport("LoanDisbursementSummaryNewA4").DataDefinition.FormulaFields("p5").Text = Amt5.ToString(CultureInfo.InvariantCulture)
            If Maxslab < Amt5 Then

                Maxslab = Amt5
            End If

            c.m_Report.OpenSubreport("LoanDisbursementSummaryNewA4").DataDefinition.FormulaFields("p6").Text = Amt6.ToString(CultureInfo.InvariantCulture)
            If Maxslab < Amt6 Then

                Maxslab = Amt6
            End If

            c.m_Report.OpenSubreport("LoanDisbursementSummaryNewA4").DataDefinition.FormulaFields("p7").Text = Amt7.ToString(CultureInfo.InvariantCulture)
            If Maxslab < Amt7 Then

                Maxslab = Amt7
            End If

            c.m_Report.OpenSubreport("LoanDisbursementSummaryNewA4").DataDefinition.FormulaFields("p8").Text = Amt8.ToString(CultureInfo.InvariantCulture)
            If Maxslab < Amt8 Then

                Maxslab = Amt8
            End If

            ' p9 takes the largest of Amt1..Amt9 and 0, not Amt9 alone. With Amt1..Amt3 = 1000,
            ' 5000, 2000 and the rest 0, p9 = 5000; if every amount is negative, p9 = 0. CDbl
            ' converts the Object returned by IIf back to Double before invariant formatting.
            c.m_Report.OpenSubreport("LoanDisbursementSummaryNewA4").DataDefinition.FormulaFields("p9").Text = CDbl(IIf(Maxslab < Amt9, Amt9, Maxslab)).ToString(CultureInfo.InvariantCulture)


            ' text13 gets the shared header gStrRepHeader, text22 the generation date and time,
            ' and text23 the user and terminal ids.
            CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text22"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "system date : " & Now.ToString("dd/MM/yyyy") & "  " & TimeOfDay.ToString("HH:mm")

            CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text23"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "user id     : " & userid & " / " & terminalid


            ' blnData is set True only here, after both data sources and all fields are set.
            blnData = True
            Return c.m_Report

        Catch ex As Exception
            ' Any failure, including a missing report object or formula field name, is wrapped and
            ' rethrown instead of returning a partial report.
            Throw LANVOVEXError(ex, "GetLoandisbursementReport", g_modName, True)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the register of limit accounts whose inspection renewal date falls between FromDate
    ''' and ToDate inclusive. When Type is not 0, only renewals already before the working date are
    ''' listed. Each row carries customer address, balance, overdrawn and overdue figures. blnData
    ''' is False when the template fails to load or no rows match.
    ''' </summary>
    Public Function GetLastInspectionReg(ByRef blnData As Boolean, ByVal FromACNo As Double, ByVal ToACNo As Double, ByVal FromDate As Date, ByVal ToDate As Date, _
                                         ByVal mworkingdate As Date, ByVal Type As Integer, ByVal mbranchcode As Int16, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dtrep As New DataTable
        Dim strsql As String
        Dim c As New clsCallReport

        Try
            ' Template 9176 in its summary variant. If it does not load, the function returns
            ' Nothing at once with blnData False.
            If c.GetReport(9176, EnumClass.RptFileTypeEnum.Summary, True) Then
                ' Type 0 lists every renewal date in range; any other value keeps only those that
                ' are also before mworkingdate.
                If Type = 0 Then
                    ' The RIGHT OUTER JOIN keeps each LimitAccount row in range even without a
                    ' matching customer, account and type chain, and ISNULL(AC.status,0) lets such
                    ' rows pass the status test. The account-to-type join also requires matching
                    ' currency codes. OverDue5 from loandetails becomes OverDueAmount, 0 when no
                    ' loan row exists. Remark1 is an empty column supplied for the template. A
                    ' limit must have todatint 0, and NULL counts as 0.
                    strsql = " SELECT Ac.BaseType, " & GetIsNullForSQL() & "(ACM.currentBd,0) as OverDrawn , " & GetIsNullForSQL() & "(p.OverDue5,0) as OverDueAmount,    " & _
                    "LA.Branchcode, LA.AcNo, LA.Amount, LA.SanctionDate, LA.RenewalDate, AC.Name, Customer.Name AS CustName, Customer.ShortName, LA.InspDate as InspectionDate  ,LA.InspBy,'' as Remark1, LA.InspRenewalDate, " & GetIsNullForSQL() & "(ACM.ClearBalance, 0) AS ClearBalance,AC.actype, ACType.AlphaCode,actype.accountname as ACTypename ,Customer.code as CustCode,Customer.ResAddress1,Customer.ResAddress2,Customer.ResAddress3,Customer.ResCity,Customer.ResPin " & _
                    " FROM         Customer INNER JOIN " & _
                    " Accounts AC ON Customer.BranchCode = AC.BranchCode AND Customer.Code = AC.CustomerNumber INNER JOIN " & _
                    " AccountMaster ACM ON AC.Acno = ACM.Acno AND AC.BranchCode = ACM.BranchCode INNER JOIN " & _
                    " accounttype ACType ON AC.BaseType = ACType.BaseType AND AC.Actype = ACType.Code RIGHT OUTER JOIN " & _
                    " LimitAccount LA ON AC.BranchCode = LA.Branchcode AND AC.Acno = LA.AcNo and UPPER(ac.currencycode)=UPPER(actype.currencycode) Left Outer Join loandetails P ON (LA.acno = p.acno)  where LA.Acno between " & FromACNo & " and " & ToACNo & _
                    " and " & GetIsNullForSQL() & "(AC.status,0)<>9 and " & GetIsNullForSQL() & "(LA.Status ,0) <> 9 and " & GetIsNullForSQL() & "(LA.todatint,0) = 0 and LA.InspRenewalDate >= '" & GetDateStringForSQL(FromDate, False) & "' and LA.InspRenewalDate <= '" & GetDateStringForSQL(ToDate, False) & "' "

                Else
                    ' The extra condition is a strict less-than against the working date: with
                    ' working date 15/06, a renewal on 14/06 is listed and one on 15/06 is not.
                    strsql = " SELECT Ac.BaseType,  " & GetIsNullForSQL() & "(ACM.currentBd,0) as OverDrawn , " & GetIsNullForSQL() & "(p.OverDue5,0) as OverDueAmount,   " & _
                    "LA.Branchcode, LA.AcNo, LA.Amount, LA.SanctionDate, LA.RenewalDate, AC.Name, Customer.Name AS CustName, Customer.ShortName, LA.InspDate as InspectionDate, " & _
                    " LA.InspBy,'' as Remark1, LA.InspRenewalDate, " & GetIsNullForSQL() & "(ACM.ClearBalance, 0) AS ClearBalance,AC.actype, ACType.AlphaCode,actype.accountname as ACTypename  ,Customer.code as CustCode,Customer.ResAddress1,Customer.ResAddress2,Customer.ResAddress3,Customer.ResCity,Customer.ResPin " & _
                    " FROM         Customer INNER JOIN " & _
                    " Accounts AC ON Customer.BranchCode = AC.BranchCode AND Customer.Code = AC.CustomerNumber INNER JOIN " & _
                    " AccountMaster ACM ON AC.Acno = ACM.Acno AND AC.BranchCode = ACM.BranchCode INNER JOIN " & _
                    " accounttype ACType ON AC.BaseType = ACType.BaseType AND AC.Actype = ACType.Code RIGHT OUTER JOIN " & _
                    " LimitAccount LA ON AC.BranchCode = LA.Branchcode AND AC.Acno = LA.AcNo and UPPER(ac.currencycode)=UPPER(actype.currencycode) Left Outer Join loandetails P ON (LA.acno = p.acno)   where LA.Acno between " & FromACNo & " and " & ToACNo & _
                    " and LA.InspRenewalDate >= '" & FromDate.ToString(SQLDATEFORMAT(False)) & "' and LA.InspRenewalDate <= '" & GetDateStringForSQL(ToDate, False) & "' and LA.InspRenewalDate < '" & GetDateStringForSQL(mworkingdate, False) & "' and " & GetIsNullForSQL() & "(AC.status,0)<>9 and " & GetIsNullForSQL() & "(LA.Status ,0) <> 9 and " & GetIsNullForSQL() & "(LA.todatint,0) = 0 "
                End If

                ' The account and date filters are echoed into text21 of the page header.
                CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text21"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Last Inspection Register " & FromACNo & " To " & ToACNo & " From Date " & FromDate.ToString("dd/MM/yyyy") & " To " & ToDate.ToString("dd/MM/yyyy") & " As on " & mworkingdate

            Else
                blnData = False
                Return Nothing
            End If

            AddToLog("GetLastInspectionReg", strsql)
            dtrep = OpenDataTable(strsql, "", True)
            ' No matching limit accounts: the caller gets Nothing and blnData False.
            If dtrep.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            c.m_Report.Database.Tables(0).SetDataSource(dtrep)
            ' This header object is looked up by section index 1, not by the page header area name
            ' used for the other objects, so a change to the template's section order moves it.
            CType(c.m_Report.ReportDefinition.Sections(1).ReportObjects("text20"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text22"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "system date : " & Now.ToString("dd/MM/yyyy") & "  " & TimeOfDay.ToString("HH:mm")
            CType(c.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text23"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "user id     : " & userid & " / " & terminalid


            blnData = True
            Return c.m_Report

        Catch ex As Exception
            ' Errors are wrapped with the method name and module name before rethrow.
            Throw LANVOVEXError(ex, "GetLastInspectionReg", g_modName, True)
        Finally

        End Try
    End Function

#End Region


End Class
