' Builds Crystal Reports documents for two security reports, an advance stock/book-debts
' inspection report and a security due register, and returns a lookup list of security natures.
' Each report method loads its template through clsCallReport.GetReport, writes SQL text that
' differs for Oracle and for other databases, runs it with OpenDataTable, binds the rows to the
' report's first table and fills page-header text objects. blnData comes back True with the
' report, or False with Nothing when the template does not load or the main query finds no rows.
' Language-dependent descriptions come from GetSubQueryForLang, which builds a derived table
' aliased with the table's own name. The due register first creates a temporary table and then
' selects from it, so the two statements must run in that order.
#Region "Imports"

Imports System.Data.OleDb
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports VstlCKBarcode128

#End Region

Partial Public Class clsReport4
    Inherits clsCommon

#Region "Security Report"

#Region "Inspection Advance Report"


    ''' <summary>
    ''' Filters are inclusive BETWEEN ranges on account number, account type and security nature
    ''' code, plus the window InspDate to InspToDate on LA.InspDate, all within one branch and one
    ''' currency. Limit rows with Status 9 are excluded. The main rows feed the report's first
    ''' table, and two unfiltered side queries feed the subreports InspectionAdvSub1 and
    ''' InspectionAdvSub2.
    ''' </summary>
    Public Function GetAdvanceInspectionReport(ByRef blnData As Boolean,
                                 ByVal FSecNature As Integer,
                                 ByVal TsecNature As Integer,
                                 ByVal FsecName As String,
                                 ByVal TsecName As String,
                                 ByVal CurrencyCode As String,
                                 ByVal dblstacno As Double,
                                 ByVal dblenacno As Double,
                                 ByVal FACtype As Integer,
                                 ByVal TACtype As Integer,
                                 ByVal Basetype As Integer,
                                 ByVal InspDate As Date,
                                 ByVal InspToDate As Date,
                                 ByVal mworkingdate As Date,
                                 ByVal mbranchcode As Short,
                                 ByVal userid As String,
                                 ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument


        Dim dt As New DataTable
        Dim rList As New clsCallReport
        Dim dtsec As New DataTable
        Dim dtsec1 As New DataTable
        Dim StrSQL, StrSQL1, StrSQL2, StrSQL3 As String
        Dim tempStock1, MonthName As String
        Dim tempstockName2 As String = ""
        Dim LangCode As String = ""
        tempstockName2 = "TempStock" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
        Dim mCultureInfo As System.Globalization.CultureInfo
        ' LangCode is the UI culture name, such as "hi-IN". GetSubQueryForLang upper-cases it to
        ' match the LangID column.
        mCultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
        LangCode = mCultureInfo.TextInfo.CultureName


        Try

            ' GetReport loads the AdvanceInspectionSecDueList template into rList.m_Report. When
            ' it returns False, the Else branch exits before any SQL is built.
            If rList.GetReport(ReportId.AdvanceInspectionSecDueList, RptFileTypeEnum.Crystal, True) = True Then

                If DBType = DataBaseTypeEnum.Oracle Then
                    ' The Oracle form uses a derived table to find each account's latest
                    ' StockTransaction with non-null bookdebts (the row whose trndate equals that
                    ' account's maximum). The left outer join keeps accounts that have no such
                    ' row, leaving trndate, stockvalue, stockdate and bookdebts null. On both
                    ' sides the currency is upper-cased, and quotes are doubled so the code stays
                    ' a literal.
                    StrSQL = " SELECT     A.BranchCode, A.Acno, A.Actype, A.BaseType, A.CustomerNumber, A.Name, A.OpeningDate, Cust.Name AS CustomerName, Cust.ShortName, " & _
                                " NVL(LA.Amount, 0) AS Amount, LA.SanctionDate, LA.DrawingPower, LA.InspDate, SecurityNature.Descr AS SecNature, Cust.Office, Cust.Resaddress1 as Officeaddress1, " & _
                                " Cust.Resaddress2 as Officeaddress2, Cust.Resaddress3 as Officeaddress3,Cust.ResPin as offpin, Cust.Rescity as offcity, Cust.ResPhone1 as offphone1, Cust.Resphone2 as " & _
                                " offphone2, Cust.OffFax, LA.RenewalDate AS DueDate, " & _
                                " LimitNature.descr AS LimitNature, AT.AlphaCode AS ACTypeName,AT.AccountName  " & _
                                " , am.clearbalance" & _
                                " , sec.trndate " & _
                                " ,  sec.stockvalue" & _
                                " ,  sec.stockdate " & _
                                " ,  sec.bookdebts " & _
                                " FROM         Accounts A left outer join (Select * From StockTransaction a1 where bookdebts is not null and trndate = (Select max(trndate) from StockTransaction a2 where a1.acno = a2.acno and bookdebts is not null)) sec on sec.acno = a.acno, " & _
                                " Customer Cust, accountmaster am,  LimitAccount LA left outer join  " & GetSubQueryForLang("SecurityNature", LangCode) & " on LA.securitycode = SecurityNature.code Left Outer Join  " & GetSubQueryForLang("LimitNature", LangCode) & " on LA.LimitNature = LimitNature.code , " & _
                                " AccountType AT " & _
                                " where A.BranchCode = Cust.BranchCode AND A.CustomerNumber = Cust.Code and a.acno=am.acno and a.branchcode=am.branchcode and A.BranchCode = LA.Branchcode AND A.Acno = LA.AcNo and A.Actype = AT.Code" & _
                                " AND A.BaseType = AT.BaseType  and a.acno between " & dblstacno & " and " & dblenacno & " and a.branchcode=" & mbranchcode & "  and UPPER(a.CurrencyCode)='" & CurrencyCode.ToUpper.Replace("'", "''") & "' and a.actype between " & FACtype & " and " & TACtype & " and LA.InspDate >='" & GetDateStringForSQL(InspDate, False) & "' and LA.InspDate <='" & GetDateStringForSQL(InspToDate, False) & "' " & _
                                "  and SecurityNature.code between " & FSecNature & " and " & TsecNature & " and LA.Status<>9 "
                Else
                    ' The non-Oracle form gets the same four stock columns from four separate TOP
                    ' 1 ... ORDER BY TrnDate DESC subqueries, so each column is taken from the
                    ' latest book-debt row. Inner joins here drop accounts whose limit nature or
                    ' security nature has no English row.
                    StrSQL = " SELECT     A.BranchCode, A.Acno, A.Actype, A.BaseType, A.CustomerNumber, A.Name, A.OpeningDate, Cust.Name AS CustomerName, Cust.ShortName, " & _
                                    " ISNULL(LA.Amount, 0) AS Amount, LA.SanctionDate, LA.DrawingPower, LA.InspDate, SecurityNature.Descr AS SecNature, Cust.Office, Cust.Resaddress1 as Officeaddress1, " & _
                                    " Cust.Resaddress2 as Officeaddress2, Cust.Resaddress3 as Officeaddress3,Cust.ResPin as offpin, Cust.Rescity as offcity, Cust.ResPhone1 as offphone1, Cust.Resphone2 as " & _
                                    " offphone2, Cust.OffFax, LA.RenewalDate AS DueDate, " & _
                                    " LimitNature.descr AS LimitNature, AT.AlphaCode AS ACTypeName,AT.AccountName  " & _
                                    " , am.clearbalance " & _
                                    " , trndate = (select top 1 trndate from StockTransaction where bookdebts is not null " & _
                                    " and acno =a.acno order by TrnDate desc ) " & _
                                    " , stockvalue = (select top 1 stockvalue from StockTransaction where bookdebts is not null " & _
                                    " and acno =a.acno order by TrnDate desc )  " & _
                                    " , stockdate= (select top 1 stockdate from StockTransaction where bookdebts is not null " & _
                                    " and acno =a.acno order by TrnDate desc ) " & _
                                    " ,bookdebts = (select top 1 bookdebts from StockTransaction where bookdebts is not null " & _
                                    " and acno =a.acno order by TrnDate desc ) " & _
                                    " FROM         Accounts A" & _
                                    " INNER JOIN  Customer Cust ON A.BranchCode = Cust.BranchCode AND A.CustomerNumber = Cust.Code inner join accountmaster am on " & _
                                    " a.acno=am.acno and a.branchcode=am.branchcode" & _
                                    " INNER JOIN  LimitAccount LA ON A.BranchCode = LA.Branchcode AND A.Acno = LA.AcNo" & _
                                    " INNER   JOIN " & GetSubQueryForLang("SecurityNature", LangCode) & " on LA.securitycode = SecurityNature.code " & _
                                    " Inner   JOIN " & GetSubQueryForLang("LimitNature", LangCode) & " on LA.LimitNature = LimitNature.code " & _
                                    " Inner Join  AccountType AT ON A.Actype = AT.Code AND A.BaseType = AT.BaseType  where a.acno between " & dblstacno & " and " & dblenacno & " and a.branchcode=" & mbranchcode & "  and UPPER(a.CurrencyCode)='" & CurrencyCode.ToUpper.Replace("'", "''") & "' and a.actype between " & FACtype & " and " & TACtype & " and LA.InspDate >='" & GetDateStringForSQL(InspDate, False) & "' and LA.InspDate <='" & GetDateStringForSQL(InspToDate, False) & "' " & _
                                    "  and SecurityNature.code between " & FSecNature & " and " & TsecNature & "  and LA.Status<>9 "

                End If
                ' The month and year in the heading come from InspDate alone, so a range ending in
                ' a later month is still titled by the starting month. For example, InspDate in
                ' March yields "...for the Month of  March Year" followed by its year.
                MonthName = DateAndTime.MonthName(Month(InspDate), False)

                Dim strHead As String = "Advance Stock/Book Debts Inspection Report for the Month of  " & MonthName & " Year " & Year(InspDate)
                ' The "As on" working date is formatted with a fixed EN-US culture, so its month
                ' abbreviation stays English whatever the UI culture is. The header is set before
                ' the query runs and is discarded if no rows come back.
                CType(rList.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = strHead & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))

            Else
                blnData = False
                Return Nothing
            End If
            ' The SQL is logged before it executes, so a failing statement is still recorded.
            AddToLog("GetAdvanceInspectionReport", StrSQL)
            dt = OpenDataTable(StrSQL, "", True)

            ' When no rows match, the caller gets Nothing and must check blnData rather than rely
            ' on an exception.
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            rList.m_Report.Database.Tables(0).SetDataSource(dt)

            ' Insurance policies renewing on or after InspDate, with no branch or account filter
            ' in this query. The inner join drops policies whose company code has no English
            ' master row.
            StrSQL1 = " SELECT ID.BranchCode, ID.Acno, ID.LimitNumber, ID.SecurityCode, ID.SecuritySrNo, ID.PolicyNo, ID.InsCompCode, ID.AgentCode, ID.InsuranceDate, " & _
                                " ID.RenewalDate, ID.InsuranceAmount, InsuranceCompanyMaster.Descr AS InsuranceCompanyName  FROM         InsuranceDetails ID INNER   JOIN " & GetSubQueryForLang("InsuranceCompanyMaster", LangCode) & " on ID.InsCompCode = InsuranceCompanyMaster.Code " & _
                                " where ID.RenewalDate >= '" & GetDateStringForSQL(InspDate, False) & "'"
            dtsec = OpenDataTable(StrSQL1, "", True)
            rList.m_Report.Database.Tables(0).SetDataSource(dt)

            ' Stock statements still outstanding (TrnDate null) whose DueDate falls on or before
            ' InspDate, again across all accounts and branches.
            StrSQL3 = " SELECT     Auto, Acno, BranchCode, LimitNo, SecurityCode, StockMth, StockYr, CustNo, CustSecLineNo, DueDate, StockValue, StockDate, DPEffectiveDate, " & _
                           " Remarks, Margin, DrawingPower, Operator, TrnDate, Supervisor  FROM         StockTransaction where TrnDate is  null And DueDate <= '" & GetDateStringForSQL(InspDate, False) & "'"


            dtsec1 = OpenDataTable(StrSQL3, "", True)

            ' Subreports are found by their .rpt names, which must match the names embedded in the
            ' template.
            rList.m_Report.Subreports.Item("InspectionAdvSub1.rpt").Database.Tables(0).SetDataSource(dtsec)
            rList.m_Report.Subreports.Item("InspectionAdvSub2.rpt").Database.Tables(0).SetDataSource(dtsec1)

            ' text13 carries the global report header and text16 carries "user / terminal", for
            ' example "admin / 4".
            CType(rList.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(rList.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid

            blnData = True
            Return rList.m_Report

        Catch ex As Exception
            ' Any failure, including missing template objects or SQL errors, is wrapped by
            ' LANVOVEXError and rethrown. The no-data paths return without raising.
            Throw LANVOVEXError(ex, "GetInspectionReport", g_modName, True)
        End Try

    End Function


#End Region
    ''' <summary>
    ''' Codes with English descriptions only, whatever the UI culture is. Rows with a null Descr are
    ''' left out, and Descr is renamed Name for binding.
    ''' </summary>
    Public Function GetSecurityNature() As DataTable
        Dim strSql As String
        Dim dtSec As DataTable
        Try
            strSql = "select code,Descr as Name from SecurityNature where UPPER(langid)='EN-US' and descr is not null"
            dtSec = OpenDataTable(strSql, "SecurityNature", True)
            Return dtSec
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityNature", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Works in two steps. First, distinct Securitydata rows for nature SNCode, with ValueD in
    ''' FromDate..ToDate, are stored in a uniquely named temporary table. Then that table is joined
    ''' to Accounts, AccountType and the nature's detail table. The detail table's MaturityDate, or
    ''' PermissionDueDate for nature 25, must also fall in FromDate..ToDate. A securityType of 2
    ''' means no SecurityType filter, and any other value adds an equality test.
    ''' </summary>
    Public Function GetSecurityDueRegister(ByRef blnData As Boolean, _
                                            ByVal FromACType As Integer, _
                                            ByVal ToAcType As Integer, _
                                            ByVal FromAcTypeNM As String, _
                                            ByVal ToACTypeNM As String, _
                                            ByVal fromACNo As Double, _
                                            ByVal ToAcNo As Double, _
                                            ByVal SNCode As Integer, _
                                            ByVal SNName As String, _
                                            ByVal FromDate As Date, _
                                            ByVal ToDate As Date, _
                                            ByVal mworkingdate As Date, _
                                            ByVal mbranchcode As Short, _
                                            ByVal userid As String, _
                                            ByVal terminalid As Integer, Optional ByVal securityType As Short = 2) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strSQL, tmpsecurity, JoinQuery, strSQL1, gSecurityTable As String
        Dim dt As New DataTable
        Dim rList As New clsCallReport
        Dim LangCode As String = ""
        Dim mCultureInfo As System.Globalization.CultureInfo
        mCultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
        LangCode = mCultureInfo.TextInfo.CultureName
        Dim securiytstrcondn As String = ""

        Try
            If rList.GetReport(ReportId.SecurityDueRegister, RptFileTypeEnum.Crystal, True) = True Then

                If securityType <> 2 Then
                    ' For example, securityType = 1 appends " and securityType=1" to the
                    ' temp-table statement.
                    securiytstrcondn = " and securityType=" & securityType
                End If

                If DBType = DataBaseTypeEnum.Oracle Then
                    ' The Oracle table name combines the time (hhmmss), a random 0–999 value and
                    ' the terminal id, so concurrent runs do not share a table. Any same-named
                    ' table is dropped first, and CREATE TABLE AS SELECT then builds it.
                    gSecurityTable = "tempSecData" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                    DropTableExist(gSecurityTable, True)
                    strSQL = " create table " & gSecurityTable & " as Select distinct Acno,FieldNumber,Securitybasecode,Securitycode,SecurityType from Securitydata where Securitybasecode = " & SNCode & " and ValueD between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' and BranchCode=" & mbranchcode & " and " & GetIsNullForSQL() & "(Status,0) <> 9 and acno between " & fromACNo & " and " & ToAcNo & "  " & securiytstrcondn
                Else
                    ' Elsewhere the '#' prefix makes SELECT INTO create a local temporary table.
                    ' The report select can see it only when it runs in the same database session.
                    gSecurityTable = "#tempSecData" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                    strSQL = " Select distinct Acno,FieldNumber,Securitybasecode,Securitycode,SecurityType into " & gSecurityTable & " from Securitydata where Securitybasecode = " & SNCode & " and ValueD between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' and BranchCode=" & mbranchcode & " and " & GetIsNullForSQL() & "(Status,0) <> 9 and acno between " & fromACNo & " and " & ToAcNo & "  " & securiytstrcondn
                End If

                ' Each handled nature code adds its FieldNumber filter to the temp-table statement
                ' before it runs. It also picks the detail table (tmpsecurity) and a select-list
                ' fragment (JoinQuery) that always yields SecurityNature, FrmNo, CToNo, RegNo and
                ' Amount, so every nature gives the report the same columns. For example, SNCode 6
                ' gives FieldNumber=6, TermDepositSecurity, FrmNo = AccountNo and RegNo =
                ' ReceiptNumber.
                If SNCode = 3 Then
                    strSQL = strSQL & " and FieldNumber=7"
                    tmpsecurity = "GovtCertSecurity"
                    JoinQuery = ",'NSC KVP' AS SecurityNature,g.CertiFrom as FrmNo ,g.CertiTo as CToNo,g.RegistrationNo as RegNo,g.SecurityValue as Amount"
                End If

                If SNCode = 5 Then
                    strSQL = strSQL & " and FieldNumber=16"
                    Exit Function
                End If

                If SNCode = 6 Then
                    strSQL = strSQL & " and FieldNumber=6"
                    tmpsecurity = "TermDepositSecurity"
                    JoinQuery = ",SecurityNature.Descr AS SecurityNature,g.AccountNo as FrmNo,0 as CToNo,g.ReceiptNumber as RegNo,g.SecurityValue as Amount"
                End If

                If SNCode = 11 Then
                    strSQL = strSQL & " and FieldNumber=10"
                    tmpsecurity = "LICSecurity"
                    JoinQuery = ",SecurityNature.Descr AS SecurityNature,0 as FrmNo,0 as CToNo,g.Policynumber as RegNo,g.SecurityValue as Amount"
                End If

                If SNCode = 25 Then 'GIDC Site
                    strSQL = strSQL & " and FieldNumber=28"
                    tmpsecurity = "GIDCSecurity"
                    JoinQuery = ",'GIDC Property' AS SecurityNature,0 as FrmNo,0 as CToNo,'' as RegNo,g.SecurityValue as Amount"
                End If


                ' Only natures 6 and 11 read SecurityNature.Descr in JoinQuery, so only they get
                ' this localized join. It matches on basecode rather than code, and it sits right
                ' after alias m because its ON clause refers to m.
                If SNCode = 6 Or SNCode = 11 Then
                    strSQL1 = " left outer join" & _
                                " (SELECT a.BaseCode as Basecode," & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr" & _
                                " FROM SecurityNature a LEFT OUTER JOIN SecurityNature b " & _
                                " ON a.Code=b.Code AND UPPER(b.LangID)='" & LangCode.ToUpper & "' " & _
                                " WHERE UPPER(a.LangID)='EN-US' )SecurityNature " & _
                                " on m.Securitybasecode = SecurityNature.basecode "
                Else
                    strSQL1 = ""
                End If

                ' The temporary table must exist before the report select below runs. Both calls
                ' pass 180 as the last argument.
                If DBType = DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(strSQL, True, 180)
                Else
                    ExecuteQuery(strSQL, False, 180)
                End If

                ' strSQL is reused, and from here on it holds the report select that is logged and
                ' opened.
                strSQL = String.Empty

                ' Nature 25 reports and filters on g.PermissionDueDate with a constant 0
                ' MaturityAmount. The other natures use g.MaturityDate and g.MaturityAmount. In
                ' both forms, detail and account rows whose Status is 9 are excluded, and a null
                ' Status counts as 0.
                If SNCode = 25 Then
                    strSQL = "SELECT Ac.Branchcode,Ac.Acno,m.FieldNumber,m.Securitybasecode as SDSecurityBaseCode," & _
                            "m.Securitycode,  AC.Name,  AC.Actype, AT.AlphaCode AS AccountType,g.PermissionDueDate as ValueD,m.SecurityType , 0 as MaturityAmount  " & JoinQuery & _
                                "  FROM   Accounts AC  ,  " & gSecurityTable & "  m  " & strSQL1 & "  ,AccountType AT ," & tmpsecurity & " g " & _
                                " WHERE m.acno =ac.acno and AC.ACtype between " & FromACType & " and " & ToAcType & " and AT.Code = AC.Actype" & _
                                " and m.Acno = g.Acno and " & GetIsNullForSQL() & "(g.Status,0) <> 9 and " & GetIsNullForSQL() & "(ac.status,0)<>9 " & _
                                "  and g.PermissionDueDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' "
                Else
                    strSQL = "SELECT Ac.Branchcode,Ac.Acno,m.FieldNumber,m.Securitybasecode as SDSecurityBaseCode," & _
                            "m.Securitycode,  AC.Name,  AC.Actype, AT.AlphaCode AS AccountType,g.MaturityDate as ValueD,m.SecurityType , g.MaturityAmount  " & JoinQuery & _
                                "  FROM   Accounts AC  ,  " & gSecurityTable & "  m  " & strSQL1 & "  ,AccountType AT ," & tmpsecurity & " g " & _
                                " WHERE m.acno =ac.acno and AC.ACtype between " & FromACType & " and " & ToAcType & " and AT.Code = AC.Actype" & _
                                " and m.Acno = g.Acno and " & GetIsNullForSQL() & "(g.Status,0) <> 9 and " & GetIsNullForSQL() & "(ac.status,0)<>9 " & _
                                "  and g.MaturityDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' "
                End If

            Else
                blnData = False
                Return Nothing
            End If
            AddToLog("GetSecurityDueRegister", strSQL)
            dt = OpenDataTable(strSQL, "", True)

            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            rList.m_Report.Database.Tables(0).SetDataSource(dt)

            ' The heading repeats every filter: type range names, account range, nature code and
            ' name, and the period. The dates use EN-US formatting, as in the inspection report.
            CType(rList.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Security Due Register From A/C type " & FromAcTypeNM & " " & ToACTypeNM & " From A/C No " & fromACNo & " To " & ToAcNo & " For Security Nature " & SNCode & " " & SNName & " For The Period Of  " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            CType(rList.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(rList.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid

            blnData = True
            Return rList.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGoldStockGainLoss", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns a derived-table expression with one row per code taken from the EN-US rows. Descr
    ''' comes from GetIsNullForSQL() applied to the translated b.Descr and the English a.Descr. The
    ''' expression is aliased with TableName, so callers refer to TableName.Code and
    ''' TableName.Descr. For example, ("LimitNature", "hi-IN") yields "(SELECT a.Code as
    ''' Code,…(b.Descr,a.Descr) AS Descr FROM LimitNature a LEFT OUTER JOIN LimitNature b ON
    ''' a.Code=b.Code AND UPPER(b.LangID)='HI-IN' WHERE UPPER(a.LangID)='EN-US') LimitNature". If a
    ''' code has several rows for that language, it appears more than once.
    ''' </summary>
    Private Function GetSubQueryForLang(ByVal TableName As String, ByVal LangCode As String) As String
        ' An empty or null table name gives an empty string, so the caller's SQL would then lack
        ' the joined table.
        If String.IsNullOrEmpty(TableName) Then
            Return ""
        Else
            TableName = TableName.Trim
        End If
        ' A null, empty or all-blank language code falls back to EN-US, so the join compares
        ' English with English.
        If String.IsNullOrEmpty(LangCode) Then LangCode = "EN-US"
        If LangCode.Trim = "" Then LangCode = "EN-US"
        LangCode = LangCode.Trim

        Return "(SELECT a.Code as Code," & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr" & _
                " FROM " & TableName & " a LEFT OUTER JOIN " & TableName & " b" & _
                " ON a.Code=b.Code AND UPPER(b.LangID)='" & LangCode.ToUpper & "'" & _
                " WHERE UPPER(a.LangID)='EN-US') " & TableName

    End Function
    ''' <summary>
    ''' The same pattern as GetSubQueryForLang, but it also carries DisplayCode and RegDispCode from
    ''' the English row. RegDescr gets the same translated-or-English treatment as Descr.
    ''' </summary>
    Private Function GetSubQueryForLang1(ByVal TableName As String, ByVal LangCode As String) As String
        If String.IsNullOrEmpty(TableName) Then
            Return ""
        Else
            TableName = TableName.Trim
        End If
        If String.IsNullOrEmpty(LangCode) Then LangCode = "EN-US"
        If LangCode.Trim = "" Then LangCode = "EN-US"
        LangCode = LangCode.Trim

        Return "(SELECT a.DisplayCode, a.Code as Code,a.RegDispCode," & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr," & GetIsNullForSQL() & "(b.RegDescr,a.RegDescr) AS RegDescr" & _
                " FROM " & TableName & " a LEFT OUTER JOIN " & TableName & " b" & _
                " ON a.Code=b.Code AND UPPER(b.LangID)='" & LangCode.ToUpper & "'" & _
                " WHERE UPPER(a.LangID)='EN-US') " & TableName

    End Function

#End Region


End Class
