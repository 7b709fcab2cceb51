' Builds a Crystal Reports daily position report for fixed-deposit and call-money schemes of a
' single branch. The function loads report template 10134, then runs two queries: a summary of
' opening balance, debits, credits and transaction count grouped by branch and scheme nature, and
' a detail list of deposits opened or closed on the report date. The summary feeds the main report
' and the detail list feeds its first subreport. Header text objects are then filled in, and
' ReportType decides which subreport sections are hidden.
Option Strict Off
Option Explicit On


Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data

Partial Public Class ClsReport2

    Inherits clsCommon

    ''' <summary>
    ''' Returns the filled report with blndata set True, or Nothing with blndata False when the
    ''' summary has no rows. mvrReportFor drives every date filter, while mvrWorkingDate only
    ''' appears in the title. mBranchCode is used as both bounds of each BETWEEN, so exactly one
    ''' branch is reported.
    ''' </summary>
    Public Function GetDailyFdCallMoneyReport(ByRef blndata As Boolean, ByVal ReportType As Integer, ByVal mvrReportFor As Date, ByVal mBranchCode As Integer, ByVal mvrWorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim tb As New DataTable
        Dim tb1 As New DataTable
        Dim mSQLString As String
        Dim object1 As New clsCallReport
        Dim mBankHeader As String = ""
        Dim mHobbliHeader As String = ""

        Try
            ' The return value starts as Nothing, so any early exit hands back Nothing.
            GetDailyFdCallMoneyReport = Nothing
3:          If object1.GetReport(10134, Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.Crystal, True) = True Then
                ' The inner query groups by branch, nature and scheme code, and the outer query
                ' rolls that up to branch and nature. The opening balance counts deposits placed
                ' before the report date that are either still open or closed on the report date
                ' itself, so a deposit closed today still counts in the opening figure. Amounts
                ' are divided by 10,000,000, so 25,000,000 becomes 2.5. Debits take crdr above 3
                ' and credits take crdr below 4. All three transaction subqueries keep only
                ' authorised rows with type below 26 and a null or zero status. Only live schemes
                ' of base type 6 and nature F or M are included.
                mSQLString = " Select BranchCode,SchemeNature,Sum(OpBalance) as OpBalance ,sum(Debit) as Debit ,sum(Credit) as Credit ,sum(CountRecord) as CountRecord " &
                " From (select at.BranchCode,t.SchemeNature ,t.Code, " _
                & " (" & GetIsNullForSQL() & "(sum(f.ClosingBalance),0)/10000000) as OpBalance," _
                & " (" & GetIsNullForSQL() & "((select  sum(amount)" & _
                "    from dailytransactions" & _
                " where   type<26 and authorised =1 and " & GetIsNullForSQL() & "(status,0) =0 and dailytransactions.AcType = t.Code and dailytransactions.BranchCode = at.BranchCode " _
                & " and crdr > 3  ),0)/10000000)  as Debit," _
                & " (" & GetIsNullForSQL() & "((select  sum(amount)" & _
                "   from dailytransactions" _
                & " where type<26 and authorised =1   and  " & GetIsNullForSQL() & "(status,0) =0 and dailytransactions.AcType = t.Code and dailytransactions.BranchCode = at.BranchCode" & _
                " and crdr < 4  ),0)/10000000) as Credit ,  " _
                & " " & GetIsNullForSQL() & "((select  Count(amount)" & _
                " from dailytransactions" & _
                " where  type<26 and authorised =1 and  dailytransactions.AcType = t.Code and dailytransactions.BranchCode = at.BranchCode and " & GetIsNullForSQL() & "(status,0) =0 ),0)  as CountRecord from " _
                & " AccountTypeBranchParameters at, accounttype t" &
                " left outer join " _
                & " (Select scheme, sum(Depositamount) as ClosingBalance from depositmaster where (" & GetIsNullForSQL() & "(status,0) <> 9  or (" & GetIsNullForSQL() & "(status,0) = 9 and closingdate = '" & GetDateStringForSQL(mvrReportFor, False) & "')) " _
                & " and depositDate < '" & GetDateStringForSQL(mvrReportFor, False) & "' and BranchCode = " & mBranchCode & " group by scheme) f" _
                & " on  f.scheme = t.code  where(t.basetype = 6) and at.Code=t.Code and at.BranchCode between  " & mBranchCode & " and  " & mBranchCode & " and at.Live=1 and  t.SchemeNature in ('F','M') group by at.BranchCode,t.SchemeNature,t.Code) tab Group BY BranchCode,SchemeNature"

                ' Becomes the data source of the main report.
                tb = OpenDataTable(mSQLString, "", True)

                ' Four blocks are unioned and tagged by type. Type 1 is F deposits closed on the
                ' report date (status 9), type 2 is F deposits opened that day and not closed, and
                ' types 3 and 4 are the same pair for M. DepositAmountInLak divides by 100,000, so
                ' 250,000 becomes 2.5.
                mSQLString = "select 1 as type,Act.SchemeNature ,Act.AlphaCode as AccountTypeCode,Act.AccountName as AccountTypeName, Depo.BranchCode,Ac.AcNo,Ac.Name,Depo.InterestRate, Depo.DepositAmount,(Depo.DepositAmount/100000) as DepositAmountInLak " & _
                " from depositmaster Depo,Accounts Ac,AccountType Act" & _
                " where Depo.closingdate = '" & GetDateStringForSQL(mvrReportFor, False) & "' and Depo.status = 9 and Depo.AcNo = Ac.AcNo and Ac.actype = Act.Code and  Act.SchemeNature in ('F') and Depo.BranchCode between  " & mBranchCode & " and  " & mBranchCode & " " & _
                " Union all " & _
                " select 2 as type,Act.SchemeNature ,Act.AlphaCode as AccountTypeCode,Act.AccountName as AccountTypeName, Depo.BranchCode,Ac.AcNo,Ac.Name,Depo.InterestRate, " & _
                " Depo.DepositAmount,(Depo.DepositAmount/100000) as DepositAmountInLak " & _
                " from depositmaster Depo,Accounts Ac,AccountType Act " & _
                " where Depo.depositdate = '" & GetDateStringForSQL(mvrReportFor, False) & "' and Depo.status <> 9  and Depo.AcNo = Ac.AcNo and Ac.actype = Act.Code  " & _
                " and  Act.SchemeNature in ('F') and Depo.BranchCode between  " & mBranchCode & " and  " & mBranchCode & " " & _
                " union all " & _
                " select 3 as type,Act.SchemeNature ,Act.AlphaCode as AccountTypeCode,Act.AccountName as AccountTypeName, Depo.BranchCode,Ac.AcNo,Ac.Name,Depo.InterestRate, " & _
                " Depo.DepositAmount,(Depo.DepositAmount/100000) as DepositAmountInLak " & _
                " from depositmaster Depo,Accounts Ac,AccountType Act " & _
                " where Depo.closingdate = '" & GetDateStringForSQL(mvrReportFor, False) & "' and Depo.status = 9  and Depo.AcNo = Ac.AcNo and Ac.actype = Act.Code and  Act.SchemeNature in ('M') and Depo.BranchCode between  " & mBranchCode & " and  " & mBranchCode & " " & _
                " Union all " & _
                " select 4 as type,Act.SchemeNature ,Act.AlphaCode as AccountTypeCode,Act.AccountName as AccountTypeName, Depo.BranchCode,Ac.AcNo,Ac.Name,Depo.InterestRate, " & _
                " Depo.DepositAmount,(Depo.DepositAmount/100000) as DepositAmountInLak " & _
                " from depositmaster Depo,Accounts Ac,AccountType Act " & _
                " where Depo.depositdate = '" & GetDateStringForSQL(mvrReportFor, False) & "' and Depo.status <> 9  and Depo.AcNo = Ac.AcNo and Ac.actype = Act.Code  " & _
                " and  Act.SchemeNature in ('M') and Depo.BranchCode between  " & mBranchCode & " and  " & mBranchCode & " "

                ' Becomes the data source of the first subreport.
                tb1 = OpenDataTable(mSQLString, "", True)
            End If
            ' This runs even when the template fails to load; in that case tb stays an empty new
            ' DataTable, so the check below returns Nothing.
            AddToLog("GetTDExceptionalReport", mSQLString)

            ' Only an empty summary stops the report; an empty detail table still produces output.
            If tb.Rows.Count = 0 Then
                blndata = False
                GetDailyFdCallMoneyReport = Nothing
                Exit Function
            End If

            ' The title shows the working date in day, three-letter month and four-digit year
            ' form, not the date the queries used.
            CType(object1.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtRptTitle"), TextObject).Text = "DAILY POSITION REPORT FOR THE DATE OF  : " & mvrWorkingDate.ToString("dd/MMM/yyyy")
            CType(object1.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader

            ' Shown as the user id, a slash, then the terminal number.
            CType(object1.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtUserId"), TextObject).Text = UserId & " / " & TerminalId

18:         object1.m_Report.Database.Tables(0).SetDataSource(tb)
19:         object1.m_Report.Subreports.Item(0).Database.Tables(0).SetDataSource(tb1)

            ' When ReportType is 1, the subreport's header, detail and group-header sections and
            ' the first sections of areas 4 and 5 are hidden, and the second section of area 4 is
            ' shown. Any other value flips every one of these flags.
            If ReportType = 1 Then
                object1.m_Report.Subreports.Item(0).ReportDefinition.Sections("ReportHeaderSection4").SectionFormat.EnableSuppress = True
                object1.m_Report.Subreports.Item(0).ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                object1.m_Report.Subreports.Item(0).ReportDefinition.Sections("GroupHeaderSection2").SectionFormat.EnableSuppress = True
                object1.m_Report.Subreports.Item(0).ReportDefinition.Areas(4).Sections(0).SectionFormat.EnableSuppress = True
                object1.m_Report.Subreports.Item(0).ReportDefinition.Areas(4).Sections(1).SectionFormat.EnableSuppress = False
                object1.m_Report.Subreports.Item(0).ReportDefinition.Areas(5).Sections(0).SectionFormat.EnableSuppress = True
            Else
                object1.m_Report.Subreports.Item(0).ReportDefinition.Sections("ReportHeaderSection4").SectionFormat.EnableSuppress = False
                object1.m_Report.Subreports.Item(0).ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                object1.m_Report.Subreports.Item(0).ReportDefinition.Sections("GroupHeaderSection2").SectionFormat.EnableSuppress = False
                object1.m_Report.Subreports.Item(0).ReportDefinition.Areas(4).Sections(0).SectionFormat.EnableSuppress = False
                object1.m_Report.Subreports.Item(0).ReportDefinition.Areas(4).Sections(1).SectionFormat.EnableSuppress = True
                object1.m_Report.Subreports.Item(0).ReportDefinition.Areas(5).Sections(0).SectionFormat.EnableSuppress = False
            End If

            ' This is reached only after both data sources are bound and the sections are set.
            blndata = True
            GetDailyFdCallMoneyReport = object1.m_Report
            ' Only the local references are cleared; the report document is still returned through
            ' the function value.
            tb = Nothing
            tb1 = Nothing

            object1 = Nothing
        Catch ex As Exception
            ' Any failure is wrapped with the tag shown and the module name and then rethrown, so
            ' callers get an exception rather than Nothing.
            Throw LANVOVEXError(ex, "GetTdExceptionalReport", g_modName, True)
        End Try

    End Function

End Class
