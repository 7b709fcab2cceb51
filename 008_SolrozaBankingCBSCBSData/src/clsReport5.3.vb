' Builds two Crystal Reports scroll reports. Each method loads a report template through
' clsCallReport.GetReport, assembles SQL text from the filters it is given, runs it with
' OpenDataTable and logs it with AddToLog. It then binds the rows to the template's first table,
' writes header and footer text objects and returns m_Report. If no rows come back, blndata is set
' False and Nothing is returned. Transactions come from monthlytransactions when the start date is
' not the working date, otherwise from dailytransactions. A second daily select is joined by UNION
' ALL when the range ends on the working date.
Option Strict Off
Option Explicit On

Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Functions

Partial Public Class clsReport5
	Inherits clsCommon
	
	''' <summary>
	''' Lists transaction rows with crdr of at least 4, authorised = 1 and a status that is null or
	''' zero, for account types with basetype 2 to 4, over a branch, account, amount and date range.
	''' blndata is set True only when a report with data is returned. It is set False when the query
	''' finds no rows. It is left untouched when the template fails to load.
	''' </summary>
	Public Function GetWithLooseChq(ByRef blndata As Boolean, ByVal mbranchcode As String, ByVal intRepNo As Short, ByVal lngStrBranchCode As Integer, ByVal lngEndBranchCode As Integer, ByVal varStrDate As Date, ByVal varEndDate As Date, ByVal dblStrAcNo As Double, ByVal dblEndAcNo As Double, ByVal curStrAmt As Decimal, ByVal curEndAmt As Decimal, ByVal VarWorkingDate As Date, ByVal lngLoginBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim ObjDataTable As New DataTable
        Dim ObjReporting As New clsCallReport
        Dim strQryFields, strQrySelect, strQryCondition, strQryOrder, strRptsma, strRptCondition As String
        Dim strTableName As String
        Dim sbQuery As New StringBuilder
        Try
            ' Example: with working date 15/03 and start 01/03, monthlytransactions is read. With
            ' start 15/03, dailytransactions is read.
            If VarWorkingDate <> varStrDate Then
                strTableName = "monthlytransactions"
            Else
                strTableName = "dailytransactions"
            End If
            ' strRptCondition is only the printed title. strRptsma carries the SQL filters that
            ' are appended to every select.
            strRptCondition = "between period : " & varStrDate.ToString("dd/MM/yyyy") & " To " & varEndDate.ToString("dd/MM/yyyy")
            ' A login outside the head office branch is held to its own branch, and the given
            ' branch range is ignored. Only the head office login uses lngStrBranchCode to
            ' lngEndBranchCode.
            If lngLoginBranchCode <> HOBRANCHCODE Then
                strRptsma = " and c.branchcode = " & lngLoginBranchCode
            Else
                strRptsma = " and c.branchcode between " & lngStrBranchCode & " and " & lngEndBranchCode
            End If
            ' The filter applies when either bound is positive, and both bounds go into BETWEEN as
            ' given. So 0 to 5000 covers accounts up to 5000, while a start above the end matches
            ' no rows.
            If dblStrAcNo > 0 Or dblEndAcNo > 0 Then
                strRptsma = strRptsma & " and c.acno between " & dblStrAcNo & " and " & dblEndAcNo
                strRptCondition = strRptCondition & " A/c No Between " & dblStrAcNo & " To " & dblEndAcNo
            End If
            ' Same rule as the account range, applied to c.amount. The Decimal bounds are written
            ' straight into the SQL text.
            If curStrAmt > 0 Or curEndAmt > 0 Then
                strRptsma = strRptsma & " and c.amount between " & curStrAmt & " And " & curEndAmt
                strRptCondition = strRptCondition & " Amount Between " & curStrAmt & " To " & curEndAmt
            End If

            strRptCondition = "Withdrawal By Slip / Loose Cheque " & strRptCondition
            ' Template 159 must load before any query runs. If it does not, Nothing is returned
            ' and blndata keeps whatever the caller passed in.
            If Not ObjReporting.GetReport(159, RptFileTypeEnum.General, True) Then Return Nothing

            ' One field list is reused for both halves of a possible UNION ALL, so their column
            ' lists always match.
            strQryFields = " select c.trndate,auto,c.vouchernumber,a.acno as macno, " & _
                " e.name,c.currencyAmount as amount,c.branchcode, e.customernumber, " & _
                " c.chequenumber, " & _
                " d.name as mtype, " & _
                " op.alphacode as opr, " & _
                " sp.alphacode as sup,b.AlphaCode,c.CurrencyCode "


            ' The text starts with the alias c for the transaction table name placed just before
            ' it. This is why it must follow strTableName directly when the query is joined
            ' together.
            strQryCondition = " c ,transactiontype d,accountmaster a ,accounttype b,accounts e, " & _
                " users op,users sp "
            ' GetIsNullForSQL() supplies the database's null-replacing function name, so
            ' "(c.status,0)" becomes a call that treats a null status as 0.
            strQrySelect = " Where d.Code = c.Type And c.acno = a.acno And e.AcType = b.Code and Upper(e.currencycode) = Upper(b.currencycode) And a.acno = e.acno " & _
             " and c.operator=op.code and c.supervisor=sp.code and b.basetype>1 and b.basetype<5 " & _
                " and c.crdr>=4  and  c.authorised = 1 and  " & GetIsNullForSQL() & _
                "(c.status,0) = 0 " & _
                "  and c.authorised=1 and  ((c.actype=b.code and c.actype>2) or (c.actype=b.code and c.actype<=2 and  Upper(c.currencycode)=Upper(b.currencycode))) AND   " & _
                GetIsNullForSQL() & "(c.status,0)=0 "
            strQryOrder = " ORDER BY b.AlphaCode ,Auto "
            sbQuery.Length = 0
            ' The date range is applied to whichever table was chosen above. Dates are written as
            ' quoted strings produced by GetDateStringForSQL.
            sbQuery.Append(strQryFields & " from " & strTableName & " " & strQryCondition & strQrySelect & strRptsma & " and c.trndate between '" & GetDateStringForSQL(varStrDate, False) & "' and '" & GetDateStringForSQL(varEndDate, False) & "' ")

            ' Example: working date 15/03 and range 01/03 to 15/03 reads monthlytransactions for
            ' the whole range, plus dailytransactions rows dated 15/03. A range that ends before
            ' the working date gets no daily half.
            If varStrDate <> VarWorkingDate And (varEndDate = VarWorkingDate) Then
                sbQuery.Append(" Union All ")
                sbQuery.Append(strQryFields & " from dailytransactions " & strQryCondition & strQrySelect & strRptsma & " AND   c.TrnDate = '" & GetDateStringForSQL(varEndDate, False) & "' ")
            End If

            ' The ORDER BY is appended last, so it sorts the combined union result, by account
            ' type alpha code and then auto.
            sbQuery.Append(strQryOrder)
            ObjDataTable = OpenDataTable(sbQuery.ToString(), "", True)
            ' The query is logged only after it has run. A query that throws is reported through
            ' the outer catch instead.
            AddToLog("GetWithLooseChq", sbQuery.ToString())
            ' On an empty result the loaded template is closed and disposed here, because nothing
            ' is returned for the caller to clean up.
            If ObjDataTable.Rows.Count <= 0 Then
                blndata = False
                ObjReporting.m_Report.Close()
                ObjReporting.m_Report.Dispose()
                Return Nothing
            End If

            ' Only table 0 of the report is fed. The DataTable columns have to match the fields
            ' the template expects.
            ObjReporting.m_Report.Database.Tables(0).SetDataSource(CType(ObjDataTable, System.Data.DataTable))

            ' Failures in setting the text objects, such as a missing object name or a non-text
            ' object, are swallowed. The report is still returned with its data bound.
            Try
                ' The header objects are found by position, in the second area, first section.
                ' Moving areas in the template changes which section is searched.
                CType(ObjReporting.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                CType(ObjReporting.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects("txtRepTitle"), TextObject).Text = strRptCondition & ", As On " & VarWorkingDate.ToString("dd/MM/yyyy")
                ' Example output: user "abc" on terminal 3 prints as "User Id : abc\3".
                CType(ObjReporting.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects("txtuser"), TextObject).Text = "User Id : " & userid & "\" & terminalid
                CType(ObjReporting.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception

            End Try
            blndata = True
            Return ObjReporting.m_Report

        Catch e As Exception
            ' Any failure while building or filling the report is rethrown through LANVOVEXError,
            ' tagged with the method name and g_modName.
            If ObjReporting.m_Report IsNot Nothing Then
                ' A template already loaded when the error occurred is released before the error
                ' is rethrown.
                ObjReporting.m_Report.Close()
                ObjReporting.m_Report.Dispose()
            End If
            Throw LANVOVEXError(e, "GetWithLooseChq", g_modName, True)
        End Try

    End Function


    ''' <summary>
    ''' Selects a report by mintScrollRep: 5 gives the customer master additions scroll, 16 gives
    ''' operations in inoperative accounts and 17 gives operations in dormant accounts. Any other
    ''' value skips every case and returns m_Report without GetReport being called, leaving blndata
    ''' unchanged. Dates arrive as Object and are converted with CDate, so a value that cannot be
    ''' converted raises an error, which is rethrown.
    ''' </summary>
    Public Function GetCustomerScroll(ByRef blndata As Boolean, ByVal mbranchcode As String, ByVal mintScrollRep As Short, ByVal StlngBranchCode As Integer, ByVal EnlngBranchCode As Integer, ByVal mvarStDate As Object, ByVal mvarEnDate As Object, ByVal mdblStAcNo As Double, ByVal mdblEndAcNo As Double, ByVal mcurStAmt As Decimal, ByVal mcurEnAmt As Decimal, ByVal mWorkingDate As Date, ByVal Userid As String, ByVal TerminalId As Integer) As ReportDocument
        '*******************************************************************************
        'Purpose    : To generate Customer Master Additions Scroll
        '                       Operations In Inoperative/Dormant Accounts Scroll
        '            
        'Accepts    : Codes And Date Range
        'Returns    : Report Document
        'Date       : 25 Nov 2002
        '*******************************************************************************
        Dim mStrReportHeading As String
        Dim ObjDataTable As New DataTable
        Dim ObjReporting As New clsCallReport
        Dim strAcNoCondn, strAmountCondition, strBranchCondn As String
        Dim sbQuery As New StringBuilder
        Dim ObjSqlserver As New clsSqlServer
        Dim StrTableName As String

        Try
            Select Case mintScrollRep
                Case 5  'Customer Addition
                    If Not ObjReporting.GetReport(10, RptFileTypeEnum.General, True) Then
                        blndata = False
                        Return Nothing
                    End If
                    sbQuery.Length = 0
                    ' Left outer joins keep customers whose category, occupation, country, income
                    ' tax or classification code has no match, returning null descriptions for
                    ' them. The plain joins to users drop customers whose operator or supervisor
                    ' code is not found.
                    sbQuery.Append(" select distinct(cu.code) as alpha,cu.code as acno,cu.code as custcode, " & _
                                        " a.descr as category,b.descr as occupation,c.descr as nation,d.descr as it,e.descr as class, " & _
                                        " cu.code,cu.branchcode,cu.title,cu.name,cu.birthdate,cu.sex, cu.resaddress1,cu.resaddress2,cu.resaddress3,cu.rescity,cu.respin,cu.resphone1,cu.resphone2, " & _
                                        " cu.Officeaddress1,cu.Officeaddress2,cu.Officeaddress3,cu.offcity,cu.offpin,cu.offphone1,cu.offphone2, " & _
                                        " cu.EmailID , cu.PAN, cu.Limit, cu.Minor, " & _
                                        " cu.opendate,u1.alphacode as Opr, u2.alphacode as Spr " & _
                                        " from customer cu " & _
                                        " LEFT OUTER JOIN category a ON cu.category=a.code " & _
                                        " LEFT OUTER JOIN occupation b ON cu.occupation=b.code " & _
                                        " LEFT OUTER JOIN country c ON cu.country=c.code " & _
                                        " LEFT OUTER JOIN incometax d ON cu.itcode=d.code " & _
                                        " LEFT OUTER JOIN classification e ON cu.classification=e.code " & _
                                        " , users u1, users u2 " & _
                                        " where  cu.operator=u1.code" & _
                                        " and cu.supervisor = u2.code" & _
                                        " and cu.opendate between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and  '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' ")
                    ' With Option Strict Off, the string branch code is compared numerically. A
                    ' value of 9999 switches to the start to end branch range, and any other
                    ' number filters on that single branch.
                    If mbranchcode <> 9999.0# Then
                        ' CDbl fails on a non-numeric branch code. That error reaches the outer
                        ' catch and is rethrown.
                        sbQuery.Append(" and cu.branchcode = " & CDbl(mbranchcode))
                    Else
                        sbQuery.Append(" and cu.branchCode between " & StlngBranchCode & " and " & EnlngBranchCode)
                    End If
                    sbQuery.Append(" order by cu.branchcode,cu.Code")
                    mStrReportHeading = "Customer Master Addition Scroll between Period " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")
                    ObjDataTable = OpenDataTable(sbQuery.ToString(), "", True)
                    AddToLog("GetCustomerScroll", sbQuery.ToString())
                    ' Unlike GetWithLooseChq, the template is not closed here before returning
                    ' Nothing.
                    If ObjDataTable.Rows.Count <= 0 Then
                        blndata = False
                        Return Nothing
                    End If
                    ObjReporting.m_Report.Database.Tables(0).SetDataSource(CType(ObjDataTable, System.Data.DataTable))

                    Try
                        ' Here the areas are looked up by name, PageHeaderArea1 and
                        ' PageFooterArea1, rather than by position.
                        CType(ObjReporting.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects("txtBr"), TextObject).Text = gStrRepHeader
                        CType(ObjReporting.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects("txtRepTitle"), TextObject).Text = mStrReportHeading & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(ObjReporting.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects("txtuser"), TextObject).Text = "User Id :" & Userid & "\" & TerminalId
                        CType(ObjReporting.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                    Catch ex As Exception

                    End Try
                    blndata = True
                Case 16, 17 'Inoperative /Dormant Account
                    ' Both the inoperative and dormant scrolls share template 146. They differ
                    ' only in title and in the reasoncode filter added below.
                    If Not ObjReporting.GetReport(146, RptFileTypeEnum.General, True) Then
                        blndata = False
                        Return Nothing
                    End If
                    If mintScrollRep = 16 Then
                        mStrReportHeading = "Operation In InOperative A/c Between Period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")
                    Else
                        mStrReportHeading = "Operation In Dormant A/c Between Period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")
                    End If
                    ' Same table rule as GetWithLooseChq: monthlytransactions unless the start
                    ' date is the working date.
                    If CDate(mvarStDate) <> mWorkingDate Then
                        StrTableName = "monthlytransactions"
                    Else
                        StrTableName = "dailytransactionS"
                    End If
                    If mbranchcode <> 9999.0# Then
                        strBranchCondn = " and a.branchcode = " & CDbl(mbranchcode)
                    Else
                        strBranchCondn = " and a.branchCode between " & StlngBranchCode & " and " & EnlngBranchCode
                    End If

                    ' Example: 0 to 5000 gives "a.acno between 0 and 5000" and appends the range
                    ' to the title. With both bounds at zero, no account filter is applied.
                    If mdblStAcNo > 0 Or mdblEndAcNo > 0 Then
                        strAcNoCondn = " and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo
                        mStrReportHeading = mStrReportHeading & "A/c No Between " & mdblStAcNo & " To " & mdblEndAcNo
                    Else
                        strAcNoCondn = ""
                    End If
                    If mcurStAmt > 0 Or mcurEnAmt > 0 Then
                        strAmountCondition = " and a.amount between " & mcurStAmt & " and " & mcurEnAmt
                        mStrReportHeading = mStrReportHeading & "Amount Between " & mcurStAmt & " To " & mcurEnAmt
                    Else
                        strAmountCondition = ""
                    End If
                    sbQuery.Length = 0
                    ' OPENINGBALANCE is the closingbalance on the latest balances date before each
                    ' transaction's date, for the same account and branch. TOP 1 on SQL Server and
                    ' rownum < 2 on Oracle keep the subquery to a single row. A transaction with
                    ' no earlier balances row gets a null opening balance.
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        sbQuery.Append(" SELECT A.AUTO, A.VOUCHERNUMBER, A.BRANCHCODE, B.CUSTOMERNUMBER, " & _
                                                " A.ACNO, B.NAME PARTY_NAME, " & _
                                                " A.CRDR, (A.CurrencyAMOUNT)as Amount, G.NAME TRAN_TYPE, D.ALPHACODE OPERATOR, " & _
                                                " E.ALPHACODE SUPERVISOR, A.TRNDATE," & _
                                                " (select top 1 closingbalance from balances where acno = a.acno and branchcode = a.branchcode and trndate =" & _
                                                " (select max(trndate) from balances where acno = a.acno and branchcode = a.branchcode and trndate <a.trndate)) as OPENINGBALANCE,a.CurrencyCode" & _
                                                " FROM " & StrTableName & " A," & _
                                                " ACCOUNTS B,USERS D,USERS E, TRANSACTIONTYPE G, trnpassingind f" & _
                                                " Where a.branchcode = b.branchcode And a.acno = b.acno" & _
                                                " AND A.OPERATOR = D.CODE AND A.SUPERVISOR = E.CODE " & _
                                                " AND A.TYPE = G.CODE and a.auto = f.auto and a.trndate = f.trndate and a.branchcode = f.branchcode" & _
                                                " and a.trndate between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and  '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & strBranchCondn & strAcNoCondn & strAmountCondition)
                    ElseIf DBType = DataBaseTypeEnum.Oracle Then
                        sbQuery.Append(" SELECT A.AUTO, A.VOUCHERNUMBER, A.BRANCHCODE, B.CUSTOMERNUMBER, " & _
                                                " A.ACNO, B.NAME PARTY_NAME, " & _
                                                " A.CRDR, (A.CurrencyAMOUNT)as Amount, G.NAME TRAN_TYPE, D.ALPHACODE OPERATOR, " & _
                                                " E.ALPHACODE SUPERVISOR, A.TRNDATE," & _
                                                " (select closingbalance from balances where acno = a.acno and branchcode = a.branchcode and trndate =" & _
                                                " (select max(trndate) from balances where acno = a.acno and branchcode = a.branchcode and trndate <a.trndate) and rownum <2 ) as OPENINGBALANCE,a.CurrencyCode" & _
                                                " FROM " & StrTableName & " A," & _
                                                " ACCOUNTS B,USERS D,USERS E, TRANSACTIONTYPE G, trnpassingind f" & _
                                                " Where a.branchcode = b.branchcode And a.acno = b.acno" & _
                                                " AND A.OPERATOR = D.CODE AND A.SUPERVISOR = E.CODE " & _
                                                " AND A.TYPE = G.CODE and a.auto = f.auto and a.trndate = f.trndate and a.branchcode = f.branchcode" & _
                                                " and a.trndate between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and  '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & strBranchCondn & strAcNoCondn & strAmountCondition)
                    End If
                    ' The reasoncode filter is attached to the trnpassingind join of the first
                    ' select only. This is why the daily union half below appends it again.
                    If mintScrollRep = 16 Then
                        sbQuery.Append(" and f.reasoncode =" & 7) ' from InoperativeAc to Operative Account
                    ElseIf mintScrollRep = 17 Then
                        sbQuery.Append(" and f.reasoncode =" & 8) ' from dormant Account to Operative Account
                    End If
                    ' Unlike GetWithLooseChq, the daily half uses the full start to end date
                    ' range, not just the end date. It also uses the same branch, account and
                    ' amount filters.
                    If CDate(mvarStDate) <> mWorkingDate And (CDate(mvarEnDate) = mWorkingDate) Then
                        sbQuery.Append(" union all ")
                        sbQuery.Append(" SELECT A.AUTO, A.VOUCHERNUMBER, A.BRANCHCODE, B.CUSTOMERNUMBER, " & _
                                            " A.ACNO, B.NAME PARTY_NAME, " & _
                                            " A.CRDR, (A.CurrencyAMOUNT)as Amount, G.NAME TRAN_TYPE, D.ALPHACODE OPERATOR, " & _
                                            " E.ALPHACODE SUPERVISOR, A.TRNDATE, " & _
                                            " (select closingbalance from balances where acno = a.acno " & _
                                            " and branchcode = a.branchcode and trndate = " & _
                                            " (select max(trndate) from balances where acno = a.acno and branchcode = a.branchcode " & _
                                            " and trndate <a.trndate)) as OPENINGBALANCE,a.CurrencyCode " & _
                                            " FROM dailytransactions A," & _
                                            " ACCOUNTS B,USERS D,USERS E, TRANSACTIONTYPE G, trnpassingind f " & _
                                            " Where a.branchcode = b.branchcode And a.acno = b.acno " & _
                                            " AND A.OPERATOR = D.CODE AND A.SUPERVISOR = E.CODE " & _
                                            " AND A.TYPE = G.CODE " & _
                                            " and a.auto = f.auto and a.trndate = f.trndate and a.branchcode = f.branchcode " & _
                                            " and a.trndate between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and  '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & strBranchCondn & strAcNoCondn & strAmountCondition)
                        If mintScrollRep = 16 Then
                            sbQuery.Append(" and f.reasoncode =" & 7) ' from InoperativeAc to Operative Account
                        ElseIf mintScrollRep = 17 Then
                            sbQuery.Append(" and f.reasoncode =" & 8) ' from dormant Account to Operative Account
                        End If
                    End If

                    ' The final ORDER BY sorts the combined rows by currency, branch, account,
                    ' date and auto, so each account's transactions print in time order.
                    sbQuery.Append(" order by a.CurrencyCode,a.branchcode,A.ACNO, A.TRNDATE, A.AUTO ")
                    ObjDataTable = OpenDataTable(sbQuery.ToString(), "", True)
                    AddToLog("GetCustomerScroll", sbQuery.ToString())
                    If ObjDataTable.Rows.Count <= 0 Then
                        blndata = False
                        Return Nothing
                    End If

                    ' As in the customer additions case, only the first table of template 146
                    ' receives the rows.
                    ObjReporting.m_Report.Database.Tables(0).SetDataSource(CType(ObjDataTable, System.Data.DataTable))

                    Try
                        CType(ObjReporting.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                        CType(ObjReporting.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects("txtRepTitle"), TextObject).Text = mStrReportHeading & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(ObjReporting.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects("txtuser"), TextObject).Text = "User Id : " & Userid & "\" & TerminalId
                        CType(ObjReporting.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    Catch ex As Exception

                    End Try

                    blndata = True

            End Select

            ' Reached after either filled case, or directly for an unmatched mintScrollRep value.
            Return ObjReporting.m_Report

        Catch e As Exception
            ' Unlike GetWithLooseChq, this catch rethrows without closing or disposing any
            ' template already loaded.
            Throw LANVOVEXError(e, "GetCustomerScroll", g_modName, True)
        End Try


    End Function

End Class
