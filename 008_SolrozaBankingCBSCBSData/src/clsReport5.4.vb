' Builds three Crystal Reports scrolls: accounts opened or closed in a period, rejected
' transactions, and accounts whose clear balance is below zero after the day's authorised
' transactions. Each method follows the same order. It loads a report template through
' clsCallReport.GetReport, assembles SQL text from filter fragments, fills a DataTable with
' OpenDataTable and binds it to the report's first table. It then writes the branch header, title,
' user and system time into named text objects. blndata is set False when the query returns no
' rows and True once a report is returned, and other exceptions are rethrown through LANVOVEXError
' with the method name.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Text
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine


Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns Nothing when the template cannot be loaded, leaving blndata as the caller passed it.
    ''' It also returns Nothing when the query finds no rows, setting blndata False.
    ''' </summary>
    Public Function GetAccOpenedScroll(ByRef blndata As Boolean, ByVal mbranchcode As String, ByVal intRepNo As Short, ByVal lngStrBranchCode As Integer, ByVal lngEndBranchCode As Integer, ByVal varStrDate As Object, ByVal varEndDate As Object, ByVal dblStrAcNo As Double, ByVal dblEndAcNo As Double, ByVal curStrAmt As Decimal, ByVal curEndAmt As Decimal, ByVal VarWorkingDate As Date, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mStrHead As String
        Dim mstrsql As String
        Dim mstrJoin As String = ""
        Dim mstrFrom As String = ""
        Dim mStrWhere As String = ""
        Dim mstrOrderBy As String = ""
        Dim rsrep As New DataTable
        Dim rsnominee As New DataTable
        Dim rsjoint As New DataTable
        Dim BranchCodePrefix As String
        ' Every later step reads m_Report from this instance, so it must be the same object
        ' GetReport was called on.
        Dim objCall As New clsCallReport

        Try
            ' The period text is built first, and each case later puts its report name in front,
            ' so the title reads like "Account Opened Scroll between period : ...".
            mStrHead = "between period : " & CDate(varStrDate).ToString("dd/MM/yyyy") & " To " & CDate(varEndDate).ToString("dd/MM/yyyy")
            ' mbranchcode is a string converted with CDbl, so it must be numeric. The value 9999
            ' switches from a single-branch filter to the lngStrBranchCode..lngEndBranchCode
            ' range.
            If CDbl(mbranchcode) <> 9999 Then
                BranchCodePrefix = " and a.branchcode = " & mbranchcode
            Else
                BranchCodePrefix = " and a.branchcode between " & lngStrBranchCode & " and " & lngEndBranchCode
            End If

            ' The account filter is added if either bound is positive, so a start of 0 with an end
            ' of 500 gives "a.acno between 0 and 500". When both are zero there is no account
            ' filter.
            If dblStrAcNo > 0 Or dblEndAcNo > 0 Then
                BranchCodePrefix = BranchCodePrefix & " and a.acno between " & dblStrAcNo & " and " & dblEndAcNo
                mStrHead = mStrHead & " A/c No Between " & dblStrAcNo & " To " & dblEndAcNo
            End If

            ' Only values 7 and 8 fill the select, from, where and order-by fragments, each with
            ' its own template number and date column.
            Select Case intRepNo
                Case 7
                    ' A/c Opened Scroll
                    mStrHead = "Account Opened Scroll " & mStrHead
                    ' Template 157 must be loaded before the subreports are bound below. On
                    ' failure the method exits without touching blndata.
                    If Not objCall.GetReport(157, EnumClass.RptFileTypeEnum.Rpt, True) Then GetAccOpenedScroll = Nothing : Exit Function

                    ' The opening-date condition is appended to the shared filter, so it lands
                    ' after the branch and account conditions inside mStrWhere.
                    BranchCodePrefix = BranchCodePrefix & " and a.openingdate between '" & GetDateStringForSQL(CDate(varStrDate), False) & "' and '" & GetDateStringForSQL(CDate(varEndDate), False) & "' "
                    ' distinct collapses any repeated rows that the accountmaster and accountcodes
                    ' joins produce for one account. users is joined twice, as c for the operator
                    ' and d for the supervisor.
                    mstrJoin = " select distinct a.acno, a.openingdate, a.branchcode, a.customernumber, " & _
                                " a.name partyname, b.descr operationmode, c.alphacode opr, " & _
                                " d.alphacode spr,at.Alphacode,at.currencyCode"

                    mstrFrom = " from accounts a, operationmode b, users c, users d, accountmaster e,accountcodes f,accounttype at"

                    ' Accounts with status 9 are excluded here, while case 8 requires status 9, so
                    ' the two scrolls split accounts on that value. GetIsNullForSQL supplies the
                    ' null-replacement function name, so a null status counts as 0 and the account
                    ' is kept.
                    mStrWhere = " where a.actype=at.code and Upper(a.currencycode) = Upper(at.currencycode) and " & _
                             " a.operationmode = b.code  and  " & _
                             " a.operator = c.code  and  " & _
                             " a.supervisor = d.code " & BranchCodePrefix & _
                             " and a.acno =e.acno and a.branchcode = e.branchcode " & _
                             " and a.acno = f.acno and a.branchcode = f.branchcode " & _
                             " and  " & GetIsNullForSQL() & "(a.status,0) <>9 "

                    mstrOrderBy = " order by a.branchcode, a.acno "

                    ' Nominee and joint-name tables are loaded whole, without the branch, account
                    ' or date filters used for the main query.
                    rsnominee = OpenDataTable(dbHelper.GetSelectQuery("nominees"), "", True)

                    rsjoint = OpenDataTable(dbHelper.GetSelectQuery("jointnames"), "", True)

                    ' The subreport names must match those in the template. An error raised here
                    ' is handled by the outer Catch.
                    objCall.m_Report.Subreports("Nominee").Database.Tables(0).SetDataSource(rsnominee)
                    objCall.m_Report.Subreports("Joint Names").Database.Tables(0).SetDataSource(rsjoint)

                Case 8
                    'A/c Closed Scroll
                    mStrHead = "Account Closed Scroll " & mStrHead
                    ' Template 158 holds the closed-account layout, and failure to load it returns
                    ' Nothing as in case 7.
                    If Not objCall.GetReport(158, EnumClass.RptFileTypeEnum.Rpt, True) Then GetAccOpenedScroll = Nothing : Exit Function
                    BranchCodePrefix = BranchCodePrefix & " and a.closingdate between '" & GetDateStringForSQL(CDate(varStrDate), False) & "' and '" & GetDateStringForSQL(CDate(varEndDate), False) & "' "
                    mstrJoin = " SELECT A.ACNO, A.CLOSINGDATE, " & _
                        " A.BRANCHCODE, " & _
                        " A.CUSTOMERNUMBER, A.NAME PARTYNAME, " & _
                        " C.ALPHACODE OPR,  " & _
                        " D.ALPHACODE SPR, " & _
                        " E.RESADDRESS1, " & _
                        " E.RESADDRESS2, E.RESADDRESS3, E.RESCITY, E.RESPIN, " & _
                        " E.ResPhone1 , E.ResPhone2,at.alphacode,at.currencyCode "

                    mstrFrom = " FROM ACCOUNTS A, USERS C, USERS D, " & _
                        " CUSTOMER E,Accounttype at "

                    ' Closed accounts join customer on customernumber to get residential address
                    ' and phones, and require status = 9. Unlike case 7, there is no accountmaster
                    ' or accountcodes join and no distinct.
                    mStrWhere = " WHERE A.OPERATOR = C.CODE and at.code=a.actype and " & _
                        " Upper(at.currencycode) = Upper(a.currencycode) " & _
                        "   AND   A.SUPERVISOR = D.CODE  AND   A.CUSTOMERNUMBER = E.CODE  and a.status =9 " & BranchCodePrefix

                    mstrOrderBy = " order by a.branchcode, a.acno "
            End Select

            ' The fragments are concatenated without separators, so each must start with its own
            ' leading space.
            mstrsql = mstrJoin & mstrFrom & mStrWhere & mstrOrderBy
            rsrep = OpenDataTable(mstrsql, "", True)
            ' The SQL text is logged only after the query has run, so a query that throws is not
            ' logged here.
            AddToLog("GetAccOpenedScroll", mstrsql)

            ' An empty result returns Nothing before any data is bound, so callers must check
            ' blndata or the return value before showing the report.
            If rsrep.Rows.Count <= 0 Then blndata = False : GetAccOpenedScroll = Nothing : Exit Function
            objCall.m_Report.Database.Tables(0).SetDataSource(rsrep)
            ' Header text is best-effort. A missing text object stops the remaining assignments in
            ' this block, but the report is still returned with its data.
            Try
                CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' The title appends ", As On " and the working date to the heading built above.
                CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mStrHead & ", As On " & VarWorkingDate.ToString("dd/MM/yyyy")
                ' Produces e.g. "User Id : U1\3" for user U1 at terminal 3.
                CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & Userid & "\" & TerminalId
                ' The footer uses the machine clock (Today, TimeOfDay), not VarWorkingDate.
                CType(objCall.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
            Catch exp As Exception
            End Try
            blndata = True
            GetAccOpenedScroll = objCall.m_Report
        Catch ex As Exception
            ' LANVOVEXError wraps the exception with the function name and module name before it is
            ' rethrown.
            Throw LANVOVEXError(ex, "GetAccOpenedScroll", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists rejected transactions between two dates, reading the monthly table for earlier dates
    ''' and the daily table for the working date. blndata is False when the template does not load
    ''' or no rows match.
    ''' </summary>
    Public Function GetRejTranScroll(ByRef blndata As Boolean, ByVal mintScrollRep As Short, ByVal StlngBranchCode As Integer, ByVal EnlngBranchCode As Integer, ByVal mvarStDate As Object, ByVal mvarEnDate As Object, ByVal mdblStAcNo As Double, ByVal mdblEndAcNo As Double, ByVal mcurStAmt As Decimal, ByVal mcurEnAmt As Decimal, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mstrHead As String
        Dim mrsname As New DataTable
        Dim mstrJoin As String
        Dim mstrFrom As String
        Dim mstrWhere As String
        Dim mstracfilter As String
        Dim mstrAmtFilter As String
        Dim mstrVouFilter As String
        Dim mstrOrderBy As String
        Dim TranTable As String
        Dim mSQL As New StringBuilder
        Try
            Dim objCall As New clsCallReport
            ' A start date equal to the working date means the whole window is today, so only the
            ' daily table is read. Any other start date reads the monthly table.
            If CDate(mvarStDate) <> mWorkingDate Then
                TranTable = "monthlytransactions"
            Else
                TranTable = "dailytransactionS"
            End If

            ' Template 156 is the rejected-transaction layout, and all query building happens only
            ' after it loads.
            If objCall.GetReport(156, EnumClass.RptFileTypeEnum.Rpt, True) Then
                mstrHead = "Rejected Transaction Scroll between period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")

                ' Callers not at HOBRANCHCODE are limited to their own branch, while the head
                ' office branch uses the StlngBranchCode..EnlngBranchCode range.
                If mBranchCode <> HOBRANCHCODE Then
                    mstrVouFilter = " and a.branchcode = " & mBranchCode
                Else
                    mstrVouFilter = " and a.branchCode between " & StlngBranchCode & " and " & EnlngBranchCode
                End If

                If mdblStAcNo > 0 Or mdblEndAcNo > 0 Then
                    mstracfilter = " and A.ACNO between " & mdblStAcNo & " and " & mdblEndAcNo
                    mstrHead = mstrHead & "A/c No Between " & mdblStAcNo & " To " & mdblEndAcNo
                Else
                    mstracfilter = ""
                End If

                ' Like the account filter, the amount filter applies when either bound is
                ' positive.
                If mcurStAmt > 0 Or mcurEnAmt > 0 Then
                    mstrAmtFilter = " and a.amount between " & mcurStAmt & " AND " & mcurEnAmt
                    mstrHead = mstrHead & "Amount Between " & mcurStAmt & " To " & mcurEnAmt
                Else
                    mstrAmtFilter = ""
                End If

                ' The order-by uses unqualified output column names, so it can sort the combined
                ' rows after the Union All below.
                mstrOrderBy = " order by branchcode, vouchernumber "
                mstrJoin = " select a.auto, " & _
                        "a.vouchernumber as vouchernumber, " & _
                        "a.branchcode as branchcode, a.acno, depositnumber, " & _
                        " b.name party_name, " & _
                        "a.amount, " & _
                        "a.chequenumber, " & _
                        "a.chequedate, " & _
                        "a.crdr, " & _
                        "a.tokenid, " & _
                        " a.entrytime, " & _
                        "c.name trn_type, " & _
                        "a.particulars, " & _
                        "d.alphacode opr, " & _
                        "e.alphacode spr, " & _
                        " a.entrynode , a.scrollid, " & _
                        "f.description as rejReason,a.authorisationtime,a.CurrencyCode "

                ' The from fragment starts with the alias a, and the transaction table name is
                ' placed in front of it when the statement is built. This lets the same text serve
                ' both the monthly and the daily table.
                mstrFrom = " a, accounts b, transactiontype c, users d," & _
                            " users e,rejectcode f "

                ' a.status = 1 picks the rows listed, and the reject reason comes from joining
                ' rejectcode on a.rejectcode.
                mstrWhere = " where a.status = 1 and " & _
                            "   a.acno = b.acno  and " & _
                            "   a.type = c.code and " & _
                            "   a.operator = d.code  and" & _
                            "   a.supervisor = e.code  and " & _
                            "   a.rejectcode = f.code " & _
                             mstrVouFilter & mstracfilter & mstrAmtFilter

                mSQL.Length = 0
                ' The first select reads TranTable over the full date window.
                mSQL.Append(mstrJoin & " From " & TranTable & " " & mstrFrom & mstrWhere & " AND   a.TrnDate Between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' ")

                ' When the window starts before the working date and ends on it, the working
                ' date's rows are added from the daily table. For example, a window from the
                ' previous day to the working date gives monthly rows between both dates plus
                ' daily rows on the working date. If the end is also earlier, only the monthly
                ' table is read.
                If CDate(mvarStDate) <> mWorkingDate And CDate(mvarEnDate) = mWorkingDate Then
                    mSQL.Append(" Union All ")
                    mSQL.Append(mstrJoin & " From DAILYTRANSACTIONS " & mstrFrom & mstrWhere & " AND   a.TrnDate = '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' ")
                End If

                mSQL.Append(mstrOrderBy)

                mrsname = OpenDataTable(mSQL.ToString, "", True)
                AddToLog("GetRejTranScroll", mSQL.ToString)

                ' No rows returns Nothing with blndata False before anything is bound.
                If mrsname.Rows.Count <= 0 Then blndata = False : GetRejTranScroll = Nothing : Exit Function
                objCall.m_Report.Database.Tables(0).SetDataSource(mrsname)
                Try
                    CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mstrHead & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                    CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & Userid & "\" & TerminalId
                    CType(objCall.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                Catch exp As Exception
                End Try
                blndata = True
            Else
                blndata = False
                GetRejTranScroll = Nothing
                Exit Function
            End If

            ' Reached only after the data and header are set, because every other path has already
            ' exited.
            GetRejTranScroll = objCall.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRejTranScroll", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists accounts of branch mBranchCode with authorised daily transactions and a negative clear
    ''' balance. The query filters on mBranchCode and the daily table, while the dates and the
    ''' account and amount bounds appear in the title.
    ''' </summary>
    Public Function GetTODScroll(ByRef blndata As Boolean, ByVal mintScrollRep As Short, ByVal StlngBranchCode As Integer, ByVal EnlngBranchCode As Integer, ByVal mvarStDate As Object, ByVal mvarEnDate As Object, ByVal mdblStAcNo As Double, ByVal mdblEndAcNo As Double, ByVal mcurStAmt As Decimal, ByVal mcurEnAmt As Decimal, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mstrHead As String
        Dim mrsname As New DataTable
        Dim mstracfilter As String
        Dim mstrAmtFilter As String
        Dim mstrVouFilter As String
        Dim objCall As New clsCallReport
        Dim TranTable As String
        Dim mstrsql As String = ""
        Try
            If CDate(mvarStDate) <> mWorkingDate Then
                TranTable = "monthlytransactions"
            Else
                TranTable = "dailytransactionS"
            End If

            ' Template 178 must be loaded first; otherwise blndata is False and Nothing is
            ' returned.
            If objCall.GetReport(178, EnumClass.RptFileTypeEnum.Rpt, True) Then
                mstrHead = "TOD Transaction Scroll between period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")

                If mBranchCode <> HOBRANCHCODE Then
                    mstrVouFilter = " and a.branchcode = " & mBranchCode
                Else
                    mstrVouFilter = " and a.branchCode between " & StlngBranchCode & " and " & EnlngBranchCode
                End If

                If mdblStAcNo > 0 Or mdblEndAcNo > 0 Then
                    mstracfilter = " and A.ACNO between " & mdblStAcNo & " and " & mdblEndAcNo
                    mstrHead = mstrHead & "A/c No Between " & mdblStAcNo & " To " & mdblEndAcNo
                Else
                    mstracfilter = ""
                End If

                If mcurStAmt > 0 Or mcurEnAmt > 0 Then
                    mstrAmtFilter = " and a.amount between " & mcurStAmt & " AND " & mcurEnAmt
                    mstrHead = mstrHead & "Amount Between " & mcurStAmt & " To " & mcurEnAmt
                Else
                    mstrAmtFilter = ""
                End If
                ' Only SqlServer and Oracle set the query text. The two versions differ in the
                ' null function, the alias syntax and Oracle's case-insensitive currency match.
                If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                    ' In the inner query ab, cramt sums authorised status-0 daily amounts with
                    ' crdr 1, 2 or 3 per account, and dramt sums those with crdr 4, 5 or 6. An
                    ' account qualifies when it had such a transaction in the branch, its basetype
                    ' is not 1, 4, 5 or 6, openingbalance is above zero and clearbalance is below
                    ' zero. Example: opening 1000, credits 200, debits 1500 and clear balance -300
                    ' give trnamt -1300, openingbalance 1000 and todamt -300.
                    mstrsql = " select at.alphacode,at.currencycode,ab.customernumber as CustNo,ab.branchcode,ab.bname,ab.acno,ab.name as PName, " & _
                              " (ab.cramt-ab.dramt) as trnamt,ab.balance as openingbalance,ab.clearbalance as todamt " & _
                              " from(select a.actype,a.branchcode,b.name as bname,a.customernumber,a.acno,a.name,a.openingbalance as balance, " & _
                              " cramt=isnull((select sum(amount) from dailytransactions where crdr in (1,2,3) and acno=a.acno and authorised=1 and IsNull(status,0)=0),0)," & _
                              " dramt=isnull((select sum(amount) from dailytransactions where crdr in (4,5,6) and acno=a.acno and authorised=1 and IsNull(status,0)=0),0)," & _
                              " am.clearbalance,a.currencycode from accounts a,accountmaster am,branchmaster b where a.acno=am.acno and a.branchcode= " & mBranchCode & " and a.branchcode=b.code " & _
                              " and a.acno in (select distinct(acno) from dailytransactions where authorised=1 and IsNull(status,0)=0 and branchcode=" & mBranchCode & " )and a.basetype not in (1,4,5,6)and a.openingbalance>0 and am.clearbalance<0 )ab,accounttype at where ab.actype=at.code and ab.currencycode=at.currencycode "
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Same selection as the SQL Server text, written with nvl and "as" aliases.
                    mstrsql = " select at.alphacode,at.currencycode,ab.customernumber as CustNo,ab.branchcode,ab.bname,ab.acno,ab.name as PName, " & _
                              " (ab.cramt-ab.dramt) as trnamt,ab.balance as openingbalance,ab.clearbalance as todamt " & _
                              " from(select a.actype,a.branchcode,b.name as bname,a.customernumber,a.acno,a.name,a.openingbalance as balance, " & _
                              " nvl((select sum(amount) from dailytransactions where crdr in (1,2,3) and acno=a.acno and authorised=1 and nvl(status,0)=0),0) as cramt," & _
                              " nvl((select sum(amount) from dailytransactions where crdr in (4,5,6) and acno=a.acno and authorised=1 and nvl(status,0)=0),0) as dramt," & _
                              " am.clearbalance,a.currencycode from accounts a,accountmaster am,branchmaster b where a.acno=am.acno and a.branchcode= " & mBranchCode & " and a.branchcode=b.code " & _
                              " and a.acno in (select distinct(acno) from dailytransactions where authorised=1 and nvl(status,0)=0 and branchcode=" & mBranchCode & " )and a.basetype not in (1,4,5,6)and a.openingbalance>0 and am.clearbalance<0 )ab,accounttype at where ab.actype=at.code and Upper(ab.currencycode)=Upper(at.currencycode) "
                End If

                mrsname = OpenDataTable(mstrsql, "", True)
                AddToLog("GetTODScroll", mstrsql)
                ' An empty result returns Nothing with blndata False before any binding.
                If mrsname.Rows.Count <= 0 Then blndata = False : GetTODScroll = Nothing : Exit Function
                objCall.m_Report.Database.Tables(0).SetDataSource(mrsname)
                ' This is the same best-effort header block as in the other scrolls, with the
                ' title made from the heading built above plus the working date.
                Try
                    CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mstrHead & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                    CType(objCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & Userid & "\" & TerminalId
                    CType(objCall.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                Catch exp As Exception
                End Try
                blndata = True
            Else
                blndata = False
                GetTODScroll = Nothing
                Exit Function
            End If

            GetTODScroll = objCall.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTODScroll", g_modName, True)
        End Try
    End Function

End Class
