' Builds three Crystal report documents: an account-type position per branch, a security valuation
' due register and an employee retire register. Each public function assembles a SQL string and
' loads it through OpenDataTable. When no rows come back, it sets the ByRef flag to False and
' returns Nothing. Otherwise it loads a numbered layout through clsCallReport, binds the table to
' the layout's first database table and fills the header text objects. Caption errors are
' swallowed by inner Try blocks, and any other error is rethrown through LANVOVEXError with the
' function name. SqlValueList turns the comma-separated branch and base-type inputs into SQL
' literals for the first report.
Imports System.Text
Imports System.Data
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Microsoft.VisualBasic
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport5
    Inherits clsCommon
 
#Region " Report 9129 :"

    ''' <summary>
    ''' Returns one row per branch and account type, with Balance computed as opening balance plus
    ''' credits minus debits for a single day. When varDate is the working date, it reads the live
    ''' BranchGLPL and dailytransactions tables. For any other date, it reads the Balances snapshot
    ''' for that day and the monthly transaction table.
    ''' </summary>
    Public Function GetBaseTypeWisePosition(ByRef blndata As Boolean, ByVal pCurrencyCode As String, ByVal mFrombranchcode As String, _
    ByVal mTobranchcode As String, ByVal varDate As Date, _
    ByVal strBaseTypes As String, ByVal varWorkingDate As Date, _
    ByVal Userid As String, ByVal TerminalId As Integer) As ReportDocument
        Dim sTrnTable As String
        Dim StrReptitle As String
        Dim StrSqlstring As String
        Dim TrnTable As New DataTable
        Dim dtBalance As New DataTable
        Dim objCall As New clsCallReport
        Dim strSql As New StringBuilder
        sTrnTable = ""
        Dim strCon As String
        Dim sFromBranch As String
        Dim sToBranch As String

        Try
            ' Every item must be a quoted literal or a number; anything else makes Decimal.Parse
            ' throw, which the outer Catch rethrows. The rewritten strBaseTypes is reused in the
            ' subqueries and in the final filter.
            sFromBranch = SqlValueList(mFrombranchcode)
            sToBranch = SqlValueList(mTobranchcode)
            strBaseTypes = SqlValueList(strBaseTypes)

            ' This is a full Date comparison, so a varDate that differs from varWorkingDate only
            ' in its time part takes the historical branch.
            If varDate = varWorkingDate Then
                strSql.AppendLine("select  att.currencycode,att.basetype,att.Code,att.AlphaCode,att.AccountName,g.BranchCode,g.Openingbalance,a.credit,b.debit,(g.Openingbalance + " & GetIsNullForSQL() & "(a.credit,0)  - " & _
                GetIsNullForSQL() & "(b.debit,0)) as Balance,br.Name as BranchName ")
                strSql.AppendLine("from  Accounttype att Inner join Accounts ac on att.GLAccountNumber=ac.acno  ")
                ' A blank currency or "ALL" adds no filter. Otherwise the condition sits in the
                ' inner join's ON clause, which removes other currencies just as a WHERE would,
                ' and single quotes are doubled before being embedded.
                If pCurrencyCode.Trim <> "" And pCurrencyCode.Trim.ToUpper <> "ALL" Then
                    strSql.AppendLine(" and UPPER(att.CurrencyCode) = '" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "' ")
                End If
                strSql.AppendLine("inner join BranchGLPL g on ac.acno=g.acno inner join BranchMaster br on g.branchcode=br.code ")
                ' The branch range is attached to the BranchMaster join, so only GL rows of
                ' branches inside the inclusive range survive.
                strSql.AppendLine(" and g.branchcode Between " & sFromBranch & " and " & sToBranch)
                strSql.AppendLine("left outer join  ")
                strSql.AppendLine("(select d.currencycode,d.branchcode,at.code as actype, ")
                strSql.AppendLine("    " & GetIsNullForSQL() & "(sum(d.Amount),0) as Credit from dailytransactions d, accounttype at ")
                strSql.AppendLine("    where d.Actype=at.code and at.basetype in (" & strBaseTypes & ") ")
                ' crdr values below 4 count as credits and values above 3 as debits, so each
                ' integer crdr lands on exactly one side. Only rows with status 0, type below 26
                ' and authorised set to 1 are summed.
                strSql.AppendLine("    and d.crdr < 4 and d.status = 0 and d.type <26 and d.authorised = 1  ")
                ' The totals are grouped by branch, account type and currency, so the join needs
                ' all three to match. A type with no movement gets NULL, which the ISNULL wrappers
                ' treat as 0.
                strSql.AppendLine("    group by d.branchcode,at.code,d.currencycode) a on  g.branchcode=a.branchcode and a.actype=att.code and a.currencycode=att.CurrencyCode ")
                strSql.AppendLine("Left Outer Join ")
                strSql.AppendLine("(select d.currencycode,d.branchcode,at.code as actype, ")
                strSql.AppendLine("    " & GetIsNullForSQL() & "(sum(Amount),0) as Debit from dailytransactions d, accounttype at ")
                strSql.AppendLine("    where d.Actype=at.code and at.basetype in (" & strBaseTypes & ") ")
                strSql.AppendLine("    and d.crdr > 3 and d.status = 0 and d.type <26 and d.authorised = 1   ")
                strSql.AppendLine("    group by d.branchcode,at.code,d.currencycode) b on  g.branchcode=b.branchcode and b.actype=att.code and b.currencycode=att.CurrencyCode ")
                ' Accounts with neither credit nor debit on the day are dropped, even when their
                ' opening balance is non-zero.
                strSql.AppendLine("where (" & GetIsNullForSQL() & "(credit,0) <> 0 or " & GetIsNullForSQL() & "(debit,0) <> 0) and att.BaseType in (" & strBaseTypes & ") ")
                strSql.AppendLine("order by   g.branchcode,att.CurrencyCode,att.BaseType,att.code")
            Else
                ' The table name is "trn" plus the three-letter month and four-digit year of
                ' varDate. Formatting with usCulture keeps the month abbreviation independent of
                ' the machine's culture.
                sTrnTable = "trn" & varDate.ToString("MMMyyyy", usCulture)
                strSql.AppendLine(" select att.currencycode,att.basetype,att.Code,att.AlphaCode,att.AccountName,g.BranchCode,g.Openingbalance,a.credit,b.debit,(g.Openingbalance + " & GetIsNullForSQL() & "(a.credit,0)  - " & _
                GetIsNullForSQL() & "(b.debit,0)) as Balance,br.Name as BranchName ")
                strSql.AppendLine("from  Accounttype att Inner join Accounts ac on att.GLAccountNumber=ac.acno  ")
                If pCurrencyCode.Trim <> "" And pCurrencyCode.Trim.ToUpper <> "ALL" Then
                    strSql.AppendLine(" and UPPER(att.CurrencyCode) = '" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "' ")
                End If
                ' The opening balance comes from the Balances row for exactly varDate. Because
                ' this is an inner join, an account without a balance row for that day is left out
                ' of the report.
                strSql.AppendLine("inner join Balances g on ac.acno=g.acno and g.trndate='" & GetDateStringForSQL(varDate, False) & "' inner join BranchMaster br on g.branchcode=br.code ")
                strSql.AppendLine(" and g.branchcode Between " & sFromBranch & " and " & sToBranch)
                strSql.AppendLine("left outer join  ")
                strSql.AppendLine("(select d.currencycode,d.branchcode,at.code as actype, ")
                strSql.AppendLine("    " & GetIsNullForSQL() & "(sum(d.Amount),0) as Credit from " & sTrnTable & " d, accounttype at ")
                strSql.AppendLine("    where d.Actype=at.code and at.basetype in (" & strBaseTypes & ") ")
                ' The monthly table holds the whole month, so the trndate condition narrows both
                ' subqueries to the single requested day.
                strSql.AppendLine("    and d.crdr < 4 and d.status = 0 and d.type <26 and d.authorised = 1 and d.trndate='" & GetDateStringForSQL(varDate, False) & "' ")
                strSql.AppendLine("    group by d.branchcode,at.code,d.currencycode) a on  g.branchcode=a.branchcode and a.actype=att.code and a.currencycode=att.CurrencyCode ")
                strSql.AppendLine("Left Outer Join ")
                strSql.AppendLine("(select d.currencycode,d.branchcode,at.code as actype, ")
                strSql.AppendLine("    " & GetIsNullForSQL() & "(sum(Amount),0) as Debit from " & sTrnTable & " d, accounttype at ")
                strSql.AppendLine("    where d.Actype=at.code and at.basetype in (" & strBaseTypes & ") ")
                strSql.AppendLine("    and d.crdr > 3 and d.status = 0 and d.type <26 and d.authorised = 1  and d.trndate='" & GetDateStringForSQL(varDate, False) & "' ")
                strSql.AppendLine("    group by d.branchcode,at.code,d.currencycode) b on  g.branchcode=b.branchcode and b.actype=att.code and b.currencycode=att.CurrencyCode ")
                strSql.AppendLine("where (" & GetIsNullForSQL() & "(credit,0) <> 0 or " & GetIsNullForSQL() & "(debit,0) <> 0) and att.BaseType in (" & strBaseTypes & ") ")
                strSql.AppendLine("order by  g.branchcode,att.CurrencyCode,att.BaseType,att.code")
            End If
            ' Any non-blank currency, including "ALL", is appended to the title. Single-branch and
            ' ranged requests are worded differently.
            StrReptitle = "Account Type wise position for Date : " & varDate.ToString("dd/MM/yyyy")
            If pCurrencyCode.Trim <> "" Then
                StrReptitle = StrReptitle & " Currency " & pCurrencyCode
            End If

            If mFrombranchcode <> mTobranchcode Then
                StrReptitle = StrReptitle & " Branch Code " & mFrombranchcode & " to " & mTobranchcode
            Else
                StrReptitle = StrReptitle & " Branch Code " & mFrombranchcode
            End If

            ' Line breaks are collapsed to spaces before execution, while the log keeps the
            ' original text. The query is logged only after OpenDataTable succeeds, because a
            ' failing query jumps straight to the Catch.
            TrnTable = OpenDataTable(strSql.ToString.Replace(vbCrLf, " "), "", True)
            AddToLog("GetBaseTypeWisePosition", strSql.ToString)
            If TrnTable.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' Layout 10332 is loaded; when it cannot be found, the function returns Nothing.
            If objCall.GetReport(10332, RptFileTypeEnum.CrystalReport_rpt, True) = True Then
                ' A text object missing from the layout raises an exception here that is ignored.
                ' The remaining captions are then skipped, but the report is still bound and
                ' returned.
                Try

                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtbk"), TextObject).Text = gStrRepHeader
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = StrReptitle & ", As On " & varWorkingDate.ToString("dd/MM/yyyy")
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("Text15"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtuser"), TextObject).Text = "User Id : " & Userid & "\" & TerminalId

                Catch ex As Exception
                End Try

                ' The whole result table becomes the source of the layout's first table, so the
                ' layout's field names must match the selected column aliases.
                objCall.m_Report.Database.Tables(0).SetDataSource(CType(TrnTable, DataTable))

                blndata = True
                Return objCall.m_Report
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseTypeWisePosition", g_modName, True)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' mFromDate and mToDate go through CDate. A value that cannot convert raises an exception,
    ''' which is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetSecurityDueRegister(ByRef blnData As Boolean, _
            ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mFromDate As Object, ByVal mToDate As Object, ByVal varWorkingDate As Date, _
          ByVal Userid As String, ByVal TerminalId As Integer) As ReportDocument
        Dim objCall As clsCallReport
        Dim dtable As DataTable
        Dim strCmd As String

        Try
            ' Rows with fieldnumber 97 anchor the register, and their valued date is the one
            ' filtered by the inclusive date range. fieldnumber 99 supplies SecurityValue and
            ' fieldnumber 96 supplies SecurityDate through scalar subqueries on the same account,
            ' limit and serial number, skipping rows whose status is 9. Each subquery must match
            ' at most one row. Security base codes outside the CASE list get an empty description.
            strCmd = "Select case when  securitybasecode =2 then 'Gold Details(Incl.Silver Details)' when  securitybasecode =3 then 'Government Securities(NSC/KVP/IVP)' " _
                   & " when  securitybasecode =4 then 'Premises Details' when  securitybasecode =5 then 'Shares & Stocks(Incl.Debentures/Relief Bonds)'" _
                   & " when   securitybasecode =6 then 'Term Deposit Receipts Details' when  securitybasecode =7 then 'Pledge/Hypothecation Details' when  securitybasecode =8 " _
                   & " then 'Higher Purchase Details'  when  securitybasecode =9 then 'Ware House Receipts' when  securitybasecode =10 then 'Surety Loan' " _
                   & " when   securitybasecode =11 then 'LIC Policies' when  securitybasecode =12 then 'Documentary Bills Purchase(Incl.Clean)' " _
                   & " when  securitybasecode =13  then 'Foreign Bills Purchase' when  securitybasecode =14 then 'Agro Crops/Grass Fodder/Milk & Cattle' " _
                   & " when  securitybasecode =15 then  'Furniture & Fixtures/Computer etc.' when  securitybasecode =16 then 'UTI Capital Gains' " _
                   & " when  securitybasecode =17 then 'Raw Material stock in Details' " _
                   & " when  securitybasecode =18 then 'Plant & Machinery' when  securitybasecode =19 then 'Vehicle Loan' when  securitybasecode =20 then 'Agr. Farm Machinary Security' " _
                   & " when  securitybasecode =21 then 'Agr. Fisheries Security' when  securitybasecode =22 then 'Agr. Land Security' when  securitybasecode =23 then 'Agr. Live Stock Security' " _
                   & " when  securitybasecode =24 then 'Book Debt Security' when  securitybasecode =27 then 'Income Details' else '' end as descr, " _
                   & " b.acno, b.limitnumber, b.valued , a.name, (Select valuen From Securitydata " _
                   & " where fieldnumber = 99 and acno = b.acno and limitnumber = b.limitnumber and serialnumber = b.serialnumber and " & GetIsNullForSQL() & "(Status,0) <> 9 ) as SecurityValue ," _
                   & " (Select valued From Securitydata where fieldnumber = 96 and acno = b.acno and limitnumber = b.limitnumber and serialnumber = b.serialnumber and " & GetIsNullForSQL() & "(Status,0) <> 9 ) as SecurityDate " _
                   & " from securitydata b , Accounts a " _
                   & " where b.fieldnumber = 97 and a.acno = b.acno and a.acno Between " & mFromAcno & " and " & mToAcno & " and valued  between '" & GetDateStringForSQL(CDate(mFromDate), False) & "' and '" & GetDateStringForSQL(CDate(mToDate), False) & "' order by b.acno, b.limitnumber"

            ' The account range is embedded from Double values. The rows come back ordered by
            ' account and limit number for the layout's grouping.
            dtable = OpenDataTable(strCmd, "", True)

            If dtable.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            objCall = New clsCallReport

            ' Layout 10334 is loaded. Unlike the position report, the data source is bound before
            ' the captions are set.
            If objCall.GetReport(10334, RptFileTypeEnum.CrystalReport_rpt, True) = True Then
                objCall.m_Report.Database.Tables(0).SetDataSource(CType(dtable, DataTable))

                Try
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    ' The CDate conversions already succeeded while the query was built, so they
                    ' cannot fail here for a new reason.
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Security Valuation Due Date Register : From " & CDate(mFromDate).ToString("dd/MM/yyyy") & " To " & CDate(mToDate).ToString("dd/MM/yyyy") & " As On " & varWorkingDate.ToString("dd/MM/yyyy")
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtuser"), TextObject).Text = "User Id : " & Userid & "\" & TerminalId

                Catch ex As Exception

                End Try

                blnData = True
                Return objCall.m_Report
            Else
                ' When the layout is missing, the flag is cleared even though rows were found, so
                ' callers cannot tell this case apart from an empty result.
                blnData = False
                Return Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDueRegister", g_modName, True)
        End Try
    End Function

    Public Function GetEmployeeRetireRegister(ByRef blnData As Boolean, ByVal mFromDate As Object, ByVal mToDate As Object, ByVal varWorkingDate As Date, _
          ByVal Userid As String, ByVal TerminalId As Integer) As ReportDocument
        Dim objCall As clsCallReport
        Dim dtable As DataTable
        Dim strCmd As String

        Try
            ' Joins the retirement history to Customer on the customer number and keeps
            ' WorkingDate inside the inclusive range. The rows are sorted by date and then
            ' employee id, and an empty alphacode column is returned alongside them.
            strCmd = "Select a.Custno, b.Name, a.EmpId, WorkingDate, a.Node, '' as alphacode from employeeretirehistory a, Customer b where a.custno = b.Code" _
                   & " and Workingdate between '" & GetDateStringForSQL(CDate(mFromDate), False) & "' and '" & GetDateStringForSQL(CDate(mToDate), False) & "' order by WorkingDate, a.EmpId"

            dtable = OpenDataTable(strCmd, "", True)

            If dtable.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            objCall = New clsCallReport

            ' Layout 10335 is loaded. Binding, captions and flag handling follow the same order as
            ' the security register.
            If objCall.GetReport(10335, RptFileTypeEnum.CrystalReport_rpt, True) Then

                objCall.m_Report.Database.Tables(0).SetDataSource(CType(dtable, DataTable))

                Try
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Employee Retire Register : From " & CDate(mFromDate).ToString("dd/MM/yyyy") & " To " & CDate(mToDate).ToString("dd/MM/yyyy") & " As On " & varWorkingDate.ToString("dd/MM/yyyy")
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(objCall.m_Report.ReportDefinition.ReportObjects("txtuser"), TextObject).Text = "User Id : " & Userid & "\" & TerminalId

                Catch ex As Exception

                End Try
                blnData = True

                Return objCall.m_Report
            Else
                blnData = False
                Return Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEmployeeRetireRegister", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Splits the input on commas and trims each item. A quoted item has its outer quotes removed,
    ''' doubled quotes collapsed and then every quote doubled again, so 'O''B' and 'O'B' both become
    ''' 'O''B'. Any other item is parsed as an invariant Decimal and written back invariantly: "005"
    ''' becomes 5 and "1e3" becomes 1000.
    ''' </summary>
    Private Function SqlValueList(ByVal values As String) As String
        Dim items As New System.Collections.Generic.List(Of String)
        For Each item As String In values.Split(","c)
            Dim v As String = item.Trim()
            ' The length check stops a lone quote from being treated as quoted. That item falls
            ' through to Decimal.Parse and throws, as does an empty item or an empty input.
            If v.Length >= 2 AndAlso v.StartsWith("'") AndAlso v.EndsWith("'") Then
                items.Add("'" & v.Substring(1, v.Length - 2).Replace("''", "'").Replace("'", "''") & "'")
            Else
                items.Add(Decimal.Parse(v, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture))
            End If
        Next
        ' The items are joined with bare commas, ready for an IN list or a single Between operand.
        Return String.Join(",", items.ToArray())
    End Function
End Class
