' Builds three Crystal Reports scrolls from banking data: credit clearing transactions ordered by
' clearing type, the same kind of transactions ordered by bank, and the change history of customer
' or account records. Every public function here follows the same path. It turns branch, date,
' account and amount ranges into SQL predicate text, then loads a report definition through
' clsCallReport.GetReport and writes header and footer text objects. Next it runs the query with
' OpenDataTable, logs the SQL with AddToLog, and binds the DataTable as the report's first table.
' The ByRef blndata flag is set False with a Nothing return when the query finds no rows. Nothing
' is also returned, with blndata left unchanged, when the report definition cannot be loaded.
#Region "Imports"

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data
Imports System.Data.SqlClient
Imports System
Imports System.Data.OleDb
Imports System.Web
Imports Functions
Imports System.Text
Imports System.Data.OracleClient
#End Region

Partial Public Class clsReport5
    Inherits clsCommon

#Region " Class Specific Declarations"
    '-------------------------------------------------------------------
    '   Declarations which are applicable only for this class instance
    '-------------------------------------------------------------------

    '   Buffer for storing the Report Header Print Text

#End Region

#Region "Credit Clearing Scroll"
    ''' <summary>
    ''' Returns the loaded credit clearing scroll report bound to matching rows, or Nothing. Branch
    ''' rights come from comparing lngLoginBranchCode with HOBRANCHCODE. varStrDate and varEndDate
    ''' must be convertible by CDate, because they are formatted for the title and passed to
    ''' GetDateStringForSQL.
    ''' </summary>
    Public Function GetCrClearingScroll(ByRef blndata As Boolean, _
                        ByVal mbranchcode As String, _
                         ByVal intRepNo As Short, _
                         ByVal lngStrBranchCode As Integer, _
                         ByVal lngEndBranchCode As Integer, _
                         ByVal varStrDate As Object, _
                         ByVal varEndDate As Object, _
                         ByVal dblStrAcNo As Double, _
                         ByVal dblEndAcNo As Double, _
                         ByVal curStrAmt As Decimal, _
                         ByVal curEndAmt As Decimal, _
                         ByVal VarWorkingDate As Date, _
                         ByVal lngLoginBranchCode As Integer, _
                         ByVal Userid As String, _
                         ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mSql As String
        Dim SubSql As String   'To Store Partial SQL
        Dim Str As String
        Dim dtrep As New DataTable
        Dim dtRepo As New DataTable
        Dim cReport As New clsCallReport
        Dim SqlDesc As String
        Dim strDesc As String
        Dim strBrname As String = ""
        Dim Sb As New Text.StringBuilder
        Dim strTable As String
        Dim strRange As String = ""
        Dim WClause As String
        Dim strCondition As String
        Dim objSqlServer As clsSqlServer
        WClause = ""
        objSqlServer = New clsSqlServer
        Try
            If CDate(varStrDate) = VarWorkingDate Then
                strTable = "DailyTransactions "
            Else
                strTable = "MonthlyTransactions "
            End If
            ' The title uses dd/MM/yyyy for both period ends. The account and amount parts below
            ' are appended to it only when those filters are active.
            strDesc = "Credit Clearing Scroll Between period : " & CDate(varStrDate).ToString("dd/MM/yyyy") & " To " & CDate(varEndDate).ToString("dd/MM/yyyy")
            ' A login branch other than HOBRANCHCODE can only see its own branch, and the caller's
            ' branch range is ignored. At HOBRANCHCODE, the inclusive range lngStrBranchCode to
            ' lngEndBranchCode applies instead.
            If lngLoginBranchCode <> HOBRANCHCODE Then  ' Other than HO
                SubSql = " and a.branchcode = " & lngLoginBranchCode
            Else    'Selected Branches
                SubSql = " and a.branchCode between " & lngStrBranchCode & " and " & lngEndBranchCode
            End If
            ' The account filter is applied when either bound is positive. For example, 0 and 500
            ' gives "between 0 and 500". Because SQL BETWEEN needs the lower bound first, a start
            ' greater than the end matches no rows.
            If dblStrAcNo > 0 Or dblEndAcNo > 0 Then
                Str = " and a.acno between " & dblStrAcNo & " and " & dblEndAcNo
                strDesc = strDesc & "A/c No Between " & dblStrAcNo & " To " & dblEndAcNo
            Else
                Str = ""
            End If
            ' The amount filter follows the same rule. For example, bounds 0 and 10000 give
            ' "a.amount between 0 and 10000", and when both bounds are zero the filter is left out
            ' entirely.
            If curStrAmt > 0 Or curEndAmt > 0 Then
                strCondition = " and a.amount between " & curStrAmt & " and " & curEndAmt
                strDesc = strDesc & " Amount Between " & curStrAmt & " To " & curEndAmt
            Else
                strCondition = ""
            End If
            ' Keeps rows whose status is null, 0 or 2 and whose trndate falls inside the inclusive
            ' period. GetIsNullForSQL() supplies the function name written directly before
            ' (a.status,0). Every fragment starts with " and " so it can follow the fixed WHERE
            ' text of the main query.
            WClause = WClause & " and (" & GetIsNullForSQL() & "(a.status,0) =0 or a.status =2) and a.trndate between '" & GetDateStringForSQL(varStrDate) & "' and  '" & GetDateStringForSQL(varEndDate) & "' "
            ' Restricts the scroll to entries whose authorised flag is 1.
            WClause = WClause & " and a.authorised in(1) "

            ' Report definition 46 must load before any SQL is built. If it does not load, the
            ' function returns Nothing at the Else branch without touching blndata.
            If cReport.GetReport(46, RptFileTypeEnum.RPT_REP) Then
                ' Clears the builder so the query text starts empty.
                Sb.Length = 0
                ' Correlated subqueries resolve the clearing bank and branch names through
                ' branchmaster.citycode, so names come from the city of the branch that posted the
                ' entry. The LEFT OUTER JOIN keeps entries that have no trnclgmultiplecredit row,
                ' leaving the h columns null. Account types above 2 join on code alone, while
                ' types 2 and below must also match currencycode. Only rows with type 1 to 30 and
                ' crdr = 2 are selected.
                Sb.Append(" select a.branchcode,p.basetype,a.acno as macno, a.actype as atype,p.alphacode as mactype, s.name, " & _
                        " t.name as tname,a.trndate,a.clgtype as type,a.bankcode, " & _
                        " (select ltrim(rtrim(z.name)) from clearingbanks z, branchmaster y where z.citycode = y.citycode and " & _
                        " z.code = a.bankcode and y.code = a.branchcode) as cname, " & _
                        " (select ltrim(rtrim(z.name)) from clearingbranches z, branchmaster y where z.citycode =y.citycode and" & _
                        " z.code=a.clgbranch and z.bankcode=a.bankcode and y.code = a.branchcode) as bname, " & _
                        " a.clgbranch as branch,a.auto as autono,a.particulars,a.chequenumber," & _
                        "a.chequedate,(a.Currencyamount) as Amount, " & _
                        " h.creditsingleslip , h.creditvoucherrefer,a.entrynode as node,a.creditmultiindicator,h.amount as MultiCrAmt, " & _
                        " (select alphacode from users where code = a.operator) as opr, " & _
                        " (select alphacode from users where code = a.supervisor) as spr,a.currencyCode " & _
                        " from clearingtransactions a " & _
                        " LEFT OUTER JOIN trnclgmultiplecredit h ON a.auto=h.auto AND a.trndate=h.trndate AND a.branchcode=h.branchcode, " & _
                        " accounts s, accounttype p,transactiontype t" & _
                        " where a.acno = s.acno and ((a.actype=P.code and a.actype>2) or (a.actype=P.code and a.actype<=2 and a.currencycode=P.currencycode)) AND  p.code = s.actype and p.currencycode = s.currencycode and t.code = a.type " & _
                        " and a.type<=30  and a.type>0 and a.crdr=2 ")
                ' The predicates are appended after the fixed WHERE text. The ordering sorts rows
                ' by currency, then clearing type, then account, which is the order the report
                ' lists them in.
                Sb.Append(WClause & SubSql & Str & strCondition & " order by a.CurrencyCode,a.clgtype,a.acno ")

                ' Report sections are addressed by index: section 1 holds the header objects and
                ' section 5 the footer objects. A wrong object name throws here, and the outer
                ' Catch then reports the error.
                CType(cReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                CType(cReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = strDesc & ", As On Date " & VarWorkingDate.ToString("dd/MM/yyyy")
                ' The print time comes from the server clock (Today and TimeOfDay), not from
                ' VarWorkingDate.
                CType(cReport.m_Report.ReportDefinition.Sections(5).ReportObjects("txtSystemDate"), TextObject).Text = " System Date :" & Today.ToString("dd/MM/yyyy") & " Time :" & TimeOfDay.ToString("HH:mm")
                ' Shows the user and terminal as "User ID : user/terminal".
                CType(cReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuser"), TextObject).Text = "User ID : " & Userid & "/" & TerminalId

                ' The four summary objects in section 5 are hidden, and the whole section is then
                ' suppressed as well.
                cReport.m_Report.ReportDefinition.Sections(5).ReportObjects("lblAcWiseSummary").ObjectFormat.EnableSuppress = True
                cReport.m_Report.ReportDefinition.Sections(5).ReportObjects("txtSummary").ObjectFormat.EnableSuppress = True
                cReport.m_Report.ReportDefinition.Sections(5).ReportObjects("lblTrnTypeWiseSumm").ObjectFormat.EnableSuppress = True
                cReport.m_Report.ReportDefinition.Sections(5).ReportObjects("txtTrnSummary").ObjectFormat.EnableSuppress = True

                cReport.m_Report.ReportDefinition.Sections(5).SectionFormat.EnableSuppress = True
                cReport.m_Report.ReportDefinition.Sections(5).SectionFormat.EnableSuppress = True

                ' The SQL is executed before it is logged, so a query that fails is not recorded
                ' by AddToLog.
                dtrep = OpenDataTable(Sb.ToString)
                AddToLog("GetCrClearingScroll", Sb.ToString())

                ' An empty result is signalled through blndata = False with a Nothing return, so
                ' callers can tell "no data" apart from a report.
                If dtrep.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                Else
                    ' Binds the rows to the report's first table. The column aliases in the
                    ' SELECT, such as macno, mactype and Amount, are the names this binding
                    ' provides to the report.
                    cReport.m_Report.Database.Tables(0).SetDataSource(dtrep)
                    blndata = True
                    Return cReport.m_Report
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' Any failure in this function is rethrown as the result of LANVOVEXError, tagged with
            ' the function name and g_modName.
            Throw LANVOVEXError(ex, "GetCrClearingScroll", g_modName)
        End Try
    End Function
#End Region
#Region "Bank Wise Scroll"
    ''' <summary>
    ''' Same inputs and rules as GetCrClearingScroll, but it uses report definition 77, builds its
    ''' SQL per database type, and orders rows by bank code.
    ''' </summary>
    Public Function GetBankWiseScroll(ByRef blndata As Boolean, _
                        ByVal mbranchcode As String, _
                         ByVal intRepNo As Short, _
                        ByVal lngStrBranchCode As Integer, _
                        ByVal lngEndBranchCode As Integer, _
                        ByVal varStrDate As Object, _
                        ByVal varEndDate As Object, _
                        ByVal dblStrAcNo As Double, _
                        ByVal dblEndAcNo As Double, _
                        ByVal curStrAmt As Decimal, _
                        ByVal curEndAmt As Decimal, _
                        ByVal VarWorkingDate As Date, _
                         ByVal lngLoginBranchCode As Integer, _
                        ByVal Userid As String, _
                                ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mSql As String
        Dim SubSql As String   'To Store Partial SQL
        Dim Str As String
        Dim dtrep As New DataTable
        Dim dtRepo As New DataTable
        Dim cReport As New clsCallReport
        Dim SqlDesc As String
        Dim strDesc As String
        Dim strBrname As String
        Dim Sb As New Text.StringBuilder
        Dim WClause As String
        Dim strTable As String
        Dim strRange As String
        Dim strCondition As String
        Dim WhereClause As String
        WhereClause = ""
        Try
            If CDate(varStrDate) = VarWorkingDate Then
                strTable = "DailyTransactions "
            Else
                strTable = "MonthlyTransactions "
            End If
            ' The account and amount parts added below are appended to this title in the same way
            ' as in the credit clearing scroll.
            strDesc = "Credit Clearing Bank Wise Scroll Between period : " & CDate(varStrDate).ToString("dd/MM/yyyy") & " To " & CDate(varEndDate).ToString("dd/MM/yyyy")
            If lngLoginBranchCode <> HOBRANCHCODE Then  ' Other than HO
                SubSql = " and a.branchcode = " & lngLoginBranchCode
            Else    'Selected Branches
                SubSql = " and a.branchCode between " & lngStrBranchCode & " and " & lngEndBranchCode
            End If
            If dblStrAcNo > 0 Or dblEndAcNo > 0 Then
                Str = " and a.acno between " & dblStrAcNo & " and " & dblEndAcNo
                strDesc = strDesc & "A/c No Between " & dblStrAcNo & " To " & dblEndAcNo
            Else
                Str = ""
            End If
            If curStrAmt > 0 Or curEndAmt > 0 Then
                strCondition = " and a.amount between " & curStrAmt & " and " & curEndAmt
                strDesc = strDesc & " Amount Between " & curStrAmt & " To " & curEndAmt
            Else
                strCondition = ""
            End If
            ' Keeps status null, 0 or 3 within the inclusive date range. The fixed query text
            ' tests the same status values again, and both tests must hold.
            WhereClause = WhereClause & " and (" & GetIsNullForSQL() & "(a.status,0) =0 or a.status =3) and a.trndate between '" & GetDateStringForSQL(varStrDate) & "' and  '" & GetDateStringForSQL(varEndDate) & "' "
            WhereClause = WhereClause & " and a.authorised in(1) "

            ' If definition 77 fails to load, Nothing is returned and blndata is left unchanged.
            If cReport.GetReport(77, RptFileTypeEnum.RPT_REP) Then
                ' The two query variants differ only in dialect. SQL Server uses '+', cast to
                ' varchar and IsNull, while Oracle uses '||', cast to varchar2(10) and nvl. If
                ' DBType is neither of these, the builder stays empty.
                If DBType = DataBaseTypeEnum.SQLServer Then
                    Sb.Length = 0
                    ' Bank and branch names are returned as "name (code)", resolved through the
                    ' posting branch's city as in the credit clearing scroll. Account type matches
                    ' on code plus currency.
                    Sb.Append(" select a.acno as macno,a.branchcode,p.alphacode as mactype,t.name as tname,a.trndate, " & _
                           " a.clgtype, s.name, (select ltrim(rtrim(z.name)) + ' (' + cast(z.code as varchar) + ')' from clearingbanks z, branchmaster y where z.citycode = y.citycode and " & _
                           " z.code=a.bankcode and y.code = a.branchcode) as cbname, " & _
                           " a.clgbranch, " & _
                           " (select ltrim(rtrim(z.name)) + ' (' + cast(z.code as varchar) + ')' from clearingbranches z, branchmaster y where z.citycode = y.citycode and " & _
                           " z.code=a.clgbranch and z.bankcode=a.bankcode and y.code = a.branchcode) as cbrname, " & _
                           " a.bankcode,a.auto,a.particulars,a.chequenumber,a.chequedate,(a.Currencyamount)as Amount,a.entrynode, " & _
                           " (select alphacode from users where code = a.operator) as opr, " & _
                           " (select alphacode from users where code = a.supervisor) as spr,a.currencyCode " & _
                           " from clearingtransactions a,accounts s,accounttype p,transactiontype t " & _
                           " Where a.acno = s.acno And s.CurrencyCode = p.CurrencyCode " & _
                           " AND a.AcType = p.Code And t.Code = a.Type And a.Type <= 30 " & _
                           " and A.Type>0 And A.Crdr=2 " & _
                           " and (IsNull(a.status,0)=0 or IsNull(a.status,0)=3) ")
                    ' The sort groups rows by currency, then bank code, then account.
                    Sb.Append(WhereClause & SubSql & Str & strCondition & " order by a.CurrencyCode,a.bankcode,macno ")
                ElseIf DBType = DataBaseTypeEnum.Oracle Then
                    Sb.Length = 0
                    Sb.Append(" select a.acno as macno,a.branchcode,p.alphacode as mactype,t.name as tname,a.trndate, " & _
                           " a.clgtype, s.name, (select ltrim(rtrim(z.name)) || ' (' || cast(z.code as varchar2(10)) || ')' from clearingbanks z, branchmaster y where z.citycode = y.citycode and " & _
                           " z.code=a.bankcode and y.code = a.branchcode) as cbname, " & _
                           " a.clgbranch, " & _
                           " (select ltrim(rtrim(z.name)) || ' (' || cast(z.code as varchar2(10)) || ')' from clearingbranches z, branchmaster y where z.citycode = y.citycode and " & _
                           " z.code=a.clgbranch and z.bankcode=a.bankcode and y.code = a.branchcode) as cbrname, " & _
                           " a.bankcode,a.auto,a.particulars,a.chequenumber,a.chequedate,(a.Currencyamount)as Amount,a.entrynode, " & _
                           " (select alphacode from users where code = a.operator) as opr, " & _
                           " (select alphacode from users where code = a.supervisor) as spr,a.currencyCode " & _
                           " from clearingtransactions a,accounts s,accounttype p,transactiontype t " & _
                           " Where a.acno = s.acno And Upper(s.CurrencyCode) = Upper(p.CurrencyCode) " & _
                           " AND a.AcType = p.Code And t.Code = a.Type And a.Type <= 30 " & _
                           " and A.Type>0 And A.Crdr=2 " & _
                           " and (nvl(a.status,0)=0 or nvl(a.status,0)=3) ")
                    Sb.Append(WhereClause & SubSql & Str & strCondition & " order by a.CurrencyCode,a.bankcode,macno ")
                End If

                ' Layout settings sit in their own Try, so a missing object name in the report
                ' file is ignored and the data is still loaded and bound.
                Try
                    CType(cReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbk"), TextObject).Text = gStrRepHeader
                    CType(cReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = strDesc & ", As On " & VarWorkingDate.ToString("dd/MM/yyyy")
                    CType(cReport.m_Report.ReportDefinition.Sections(5).ReportObjects("Text15"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(cReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuser"), TextObject).Text = "User Id : " & Userid & "\" & TerminalId
                    ' When mByteReportType is 1, sections 8 and 9 are suppressed. Any other value
                    ' leaves them as the report file defines them.
                    If cReport.mByteReportType = 1 Then
                        cReport.m_Report.ReportDefinition.Sections(8).SectionFormat.EnableSuppress = True
                        cReport.m_Report.ReportDefinition.Sections(9).SectionFormat.EnableSuppress = True
                    End If
                Catch ex As Exception
                End Try
                ' Runs the query built above and records its text with AddToLog.
                dtrep = OpenDataTable(Sb.ToString)
                AddToLog("GetBankWiseScroll", Sb.ToString())

                ' As before, no rows gives blndata = False and a Nothing return, while rows are
                ' bound to table 0.
                If dtrep.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                Else
                    cReport.m_Report.Database.Tables(0).SetDataSource(dtrep)
                    blndata = True
                    Return cReport.m_Report
                End If

            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBankWiseScroll", g_modName)
        End Try
    End Function
#End Region
#Region " Account Correction Scrolls"
    ''' <summary>
    ''' Returns a change-history scroll chosen by intRepNo: 6 selects customer corrections and 9
    ''' selects account master corrections, both using report definition 177. TableNo limits rows to
    ''' one tableandfieldnames.tablenumber. Only these two intRepNo values build a query.
    ''' </summary>
    Public Function GetAcCorrScrolls(ByRef blndata As Boolean, _
                        ByVal mbranchcode As String, _
                          ByVal intRepNo As Short, _
                        ByVal lngStrBranchCode As Integer, _
                        ByVal lngEndBranchCode As Integer, _
                        ByVal varStrDate As Object, _
                        ByVal varEndDate As Object, _
                        ByVal dblStrAcNo As Double, _
                        ByVal dblEndAcNo As Double, _
                        ByVal curStrAmt As Decimal, _
                        ByVal curEndAmt As Decimal, _
                        ByVal TableNo As Int16, _
                        ByVal VarWorkingDate As Date, _
                         ByVal lngLoginBranchCode As Integer, _
                        ByVal userid As String, _
                        ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dtRep As New DataTable
        Dim cReport As New clsCallReport
        Dim rptDescription As String
        Dim strBrDescription As String
        Dim mSql As String = ""
        Dim WhereClause As String = ""
        Dim varBookType As Object

        Try
            'Report Description
            rptDescription = "between period : " & CDate(varStrDate).ToString("dd/MM/yyyy") & " To " & CDate(varEndDate).ToString("dd/MM/yyyy")
            'Branch Description
            If lngLoginBranchCode <> HOBRANCHCODE Then  'If Not Head Office
                ' Branch scoping here filters b.branchcode of changehistory. The HOBRANCHCODE rule
                ' is the same as in the scroll functions.
                WhereClause = WhereClause & " and b.branchcode = " & lngLoginBranchCode
            Else    'All or Selected Branches
                WhereClause = WhereClause & " and b.branchcode between " & lngStrBranchCode & " and " & lngEndBranchCode
            End If

            Select Case intRepNo
                ' The customer case has no account filter. The date range applies to b.corrdate,
                ' and the customer number is taken from c.code.
                Case 6
                    WhereClause = WhereClause & " and b.corrdate between '" & GetDateStringForSQL(varStrDate) & "' and '" & GetDateStringForSQL(varEndDate) & "'"
                    ' The report must be loaded before the layout is changed. If it cannot be
                    ' loaded, the function returns Nothing with blndata unchanged.
                    If Not cReport.GetReport(177, RptFileTypeEnum.RPT_REP) Then Return Nothing
                    WhereClause = WhereClause & " and a.tablenumber=" & CStr(TableNo)

                    rptDescription = "Customer Correction Scroll " & rptDescription
                    ' Shows the customer group header and lblCustomerNo, and hides the account
                    ' group header and text2. The account case below reverses these four settings.
                    Try
                        cReport.m_Report.ReportDefinition.Areas.Item("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                        cReport.m_Report.ReportDefinition.Areas.Item("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = True
                        cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("lblCustomerNo").ObjectFormat.EnableSuppress = False
                        cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text2").ObjectFormat.EnableSuppress = True
                        ' When mByteReportType is 2, text15 is also hidden for customer
                        ' corrections only.
                        If cReport.mByteReportType = 2 Then
                            cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text15").ObjectFormat.EnableSuppress = True
                        End If
                    Catch ex As Exception
                    End Try
                    ' b.acno is joined to customer.code, so acno holds a customer code in this
                    ' case. Customers with status 9 are left out. The empty alphacode and
                    ' currencyCode columns keep the same column set as the account case, so the
                    ' same report can bind either result.
                    mSql = " select a.tablename, a.fieldname, b.branchcode, c.code as customernumber, " &
                           " b.acno, b.depositnumber, " &
                           " b.OldDesc as OldValue, b.NewDesc as NewValue, opr.alphacode opr, spr.alphacode spr,b.corrdate,c.name as partyname,'' as alphacode,'' as currencyCode " &
                           "   from tableandfieldnames a, changehistory b, customer c,users opr, users spr " &
                           " Where a.tablenumber = b.tablecode and a.fieldnumber = b.fieldcode " &
                           " and b.acno = c.code and b.operator = opr.code " &
                           " and b.supervisor = spr.code and   " & GetIsNullForSQL() & "(c.status,0)<>9 " & WhereClause & " order by corrdate "

                Case 9
                    ' The account range is applied only here, using the same rule as the scrolls:
                    ' it takes effect when either bound is positive.
                    If dblStrAcNo > 0 Or dblEndAcNo > 0 Then
                        WhereClause = WhereClause & " and b.acno between " & dblStrAcNo & " and " & dblEndAcNo
                        rptDescription = rptDescription & " A/c No Between " & dblStrAcNo & " To " & dblEndAcNo
                    End If
                    WhereClause = WhereClause & " and b.corrdate between '" & GetDateStringForSQL(varStrDate) & "' and '" & GetDateStringForSQL(varEndDate) & "'"
                    ' Report 177 is loaded in the same way as the customer case, so both cases
                    ' share one layout and differ only in their suppress settings.
                    If Not cReport.GetReport(177, RptFileTypeEnum.RPT_REP) Then Return Nothing
                    WhereClause = WhereClause & " and a.tablenumber=" & CStr(TableNo)
                    rptDescription = "Account Master Correction Scroll " & rptDescription
                    ' Hides the customer group header and lblCustomerNo, and shows the account
                    ' group header and text2.
                    Try
                        cReport.m_Report.ReportDefinition.Areas.Item("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                        cReport.m_Report.ReportDefinition.Areas.Item("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = False
                        cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("lblCustomerNo").ObjectFormat.EnableSuppress = True
                        cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text2").ObjectFormat.EnableSuppress = False
                    Catch ex As Exception
                    End Try
                    ' Changes are joined to accountMaster and Accounts on acno. Account type
                    ' matches on code and case-insensitive currency, and accounts with status 9
                    ' are excluded. Rows come back in correction-date order.
                    mSql = " select a.tablename, a.fieldname, b.branchcode, d.customernumber, " &
                           " b.acno, b.depositnumber, " &
                           " b.OldDesc as OldValue, b.NewDesc as NewValue, opr.alphacode opr, spr.alphacode spr,b.corrdate,d.name as partyname,at.alphacode,at.currencyCode " &
                           "   from tableandfieldnames a, changehistory b, accountMaster c,Accounts d, users opr, users spr,accounttype at " &
                           "   Where at.code=d.actype and  Upper(at.currencycode) = Upper(d.currencycode) and a.tablenumber = b.tablecode and a.fieldnumber = b.fieldcode " &
                           " and b.acno = c.acno and c.acno=d.acno and b.operator = opr.code " &
                           " and b.supervisor = spr.code and  " & GetIsNullForSQL() & "(d.status,0)<>9 " &
                           " and b.acno = d.ACNO " & WhereClause & " order by corrdate "

            End Select

            ' Both cases share this execution and logging step, as well as the empty check below.
            dtRep = OpenDataTable(mSql)
            AddToLog("GetAcCorrScrolls", mSql)

            ' With no rows, blndata becomes False and Nothing is returned, before any header text
            ' is written.
            If dtRep.Rows.Count <= 0 Then
                blndata = False
                Return Nothing

            End If
            ' Here the data is bound before the header text is set, unlike the scroll functions,
            ' which set the text first.
            cReport.m_Report.Database.Tables(0).SetDataSource(dtRep)
            ' Header and footer objects are found by area name instead of section index. Any
            ' failure while setting them is ignored, and the bound report is still returned.
            Try
                CType(cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtbrname"), TextObject).Text = gStrRepHeader
                CType(cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = rptDescription & ", As On " & VarWorkingDate.ToString("dd/MM/yyyy")
                CType(cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuser"), TextObject).Text = "User Id : " & userid & "\" & terminalid
                CType(cReport.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects.Item("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")

            Catch ex As Exception
            End Try
            ' Reaching this point means rows were found, so the caller receives the report with
            ' blndata = True.
            blndata = True
            Return cReport.m_Report

        Catch ex As Exception
            ' Failures outside the inner Try blocks are rethrown through LANVOVEXError with the
            ' function name and g_modName.
            Throw LANVOVEXError(ex, "GetAcCorrScrolls", g_modName)
        End Try

    End Function
#End Region

End Class
