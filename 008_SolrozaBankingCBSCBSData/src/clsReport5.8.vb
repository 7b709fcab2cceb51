' Produces a Crystal Reports document listing either deposits closed during a date range (scroll
' code 25) or deposits transferred into overdue during it (scroll code 26). For each code it loads
' a report template, builds SQL filter text from the branch, account-number and amount ranges, and
' assembles a query. The query reads the monthly transaction table for a range before the working
' date, the daily table for a range ending on it, or both joined by UNION ALL. The resulting rows
' are bound to the template, header and footer captions are filled in, and the ByRef flag tells
' the caller whether any data was found.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport5
    Inherits clsCommon

#Region " Deposit Close Details "
    ''' <summary>
    ''' Returns Nothing when the template cannot be loaded (blndata untouched) or when the query
    ''' yields no rows (blndata set False). For a scroll code other than 25 or 26 the Select does
    ''' nothing, blndata is left unchanged and cnReport.m_Report is returned as it stands.
    ''' StlngBranchCode and EnlngBranchCode are used only when the caller's branch is the head
    ''' office branch.
    ''' </summary>
    Public Function GetDepositCloseScroll(ByRef blndata As Boolean, ByVal mintScrollRep As Short, ByVal StlngBranchCode As Integer, ByVal EnlngBranchCode As Integer, ByVal mvarStDate As Date, ByVal mvarEnDate As Date, ByVal mdblStAcNo As Double, ByVal mdblEndAcNo As Double, ByVal mcurStAmt As Decimal, ByVal mcurEnAmt As Decimal, ByVal mIntTableCode As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dtTemp As New DataTable
        Dim XDS As New DataTable
        Dim cnReport As New clsCallReport
        Dim strRepQry As New System.Text.StringBuilder
        Dim strHead As String
        Dim tablename As String

        Dim strQrystr2 As String

        Dim strQrystr1 As String
        strQrystr2 = ""
        strQrystr1 = ""
        strHead = ""

        Try
            ' tablename is read only by the first query block, which runs only when the start date
            ' differs from the working date. So whenever it is used it holds the monthly table
            ' name, and the daily table is named directly in the second block.
            If mvarStDate = mWorkingDate Then
                tablename = " Dailytransactions "
            Else : tablename = " Monthlytransactions "
            End If

            Select Case mintScrollRep

                Case 25  'deposit close scroll

                    ' Template 47 must be loaded into cnReport.m_Report before its tables and text
                    ' objects are touched below.
                    If cnReport.GetReport(47, RptFileTypeEnum.CrystalReport, True) = False Then Return Nothing
                    'Parameters Condition
                    If mBranchCode <> HOBRANCHCODE Then
                        strQrystr1 = strQrystr1 & " and a.branchcode =" & mBranchCode
                    Else
                        strQrystr1 = strQrystr1 & " and a.branchcode between " & StlngBranchCode & " and " & EnlngBranchCode
                    End If
                    ' The range filter is added when either bound is positive, so start 0 and end
                    ' 500 becomes "between 0 and 500". Numbers are concatenated into the SQL using
                    ' VB's default string conversion. strQrystr2 collects the same ranges as
                    ' readable caption text.
                    If mdblStAcNo > 0 Or mdblEndAcNo > 0 Then
                        strQrystr1 = strQrystr1 & " and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo
                        strQrystr2 = strQrystr2 & "A/c No Between " & mdblStAcNo & " To " & mdblEndAcNo
                    End If
                    If mcurStAmt > 0 Or mcurEnAmt > 0 Then
                        strQrystr1 = strQrystr1 & " and a.depositamount between " & mcurStAmt & " and " & mcurEnAmt 'amount
                        strQrystr2 = strQrystr2 & " Amount Between " & mcurStAmt & " To " & mcurEnAmt ' amount condition
                    End If
                    ' The same select list is reused for both halves of the union so their columns
                    ' line up. Operator and supervisor codes from the transaction row are turned
                    ' into user alpha codes by scalar subqueries, so a missing user gives a null
                    ' rather than dropping the row.
                    strHead = "select distinct a.acno as macno,b.alphacode as mactype,c.name,a.periodmonth" _
                           & ",a.branchcode as branchcode,c.customernumber,  " _
                           & " a.perioddays,a.depositamount,a.interestrate, " _
                           & " a.maturityamount,a.maturitydate, " _
                           & " (select alphacode from users where code = mt.operator) as operator, " _
                           & " (select alphacode from users where code =mt.supervisor) as supervisor, " _
                           & " c.openingdate,a.depositdate,c.status,a.closingdate,a.penalamount, " _
                           & " a.interestpaid,a.interestamount,c.ledger, " _
                           & " a.DepositNumber,a.ReceiptNumber, a.closingamount,b.Code,mt.currencyCode"

                    ' Historical half: Length = 0 empties the builder before the first SELECT is
                    ' appended.
                    If mvarStDate <> mWorkingDate Then
                        strRepQry.Length = 0
                        strRepQry.Append(strHead.ToString)
                        strRepQry.Append(" from depositmaster a , accounttype b ,")
                        strRepQry.Append(tablename)
                        strRepQry.Append(" mt ,accounts c where b.Code=c.Actype and ")
                        strRepQry.Append(" Upper(b.currencycode) = Upper(c.currencycode) and ")
                        strRepQry.Append(" a.Scheme = b.Code And mt.acno = a.acno And a.acno = c.acno and mt.depositnumber=a.depositnumber ")
                        ' Transaction rows are kept only when crdr is above 3 and type is below
                        ' 25; the deposit must carry status 9, and the transaction date must equal
                        ' its closing date.
                        strRepQry.Append(" and mt.crdr>3 and mt.type<25 and trndate between  ")
                        strRepQry.Append("'" & GetDateStringForSQL(mvarStDate, False) & "'")
                        strRepQry.Append(" and ")
                        strRepQry.Append("'" & GetDateStringForSQL(mvarEnDate, False) & "'")
                        strRepQry.Append(" and a.closingdate between ")
                        strRepQry.Append("'" & GetDateStringForSQL(mvarStDate, False) & "'")
                        strRepQry.Append(" and ")
                        strRepQry.Append("'" & GetDateStringForSQL(mvarEnDate, False) & "'")
                        ' GetIsNullForSQL supplies the null-substitution function name for the
                        ' active database, so a null status is compared as 0.
                        strRepQry.Append("  And  " & GetIsNullForSQL() & "(a.status,0)=9 and  ")
                        strRepQry.Append(GetIsNullForSQL() & "(mt.status,0)=0 and a.BranchCode = mt.BranchCode and mt.trndate = a.Closingdate and b.basetype=6 and  Upper(b.CurrencyCode) =  Upper(c.CurrencyCode) ")
                        strRepQry.Append(strQrystr1)
                    End If
                    ' UNION ALL is inserted only when both halves are present. For example, a
                    ' start of 01/04 with an end equal to a working date of 10/04 combines the
                    ' monthly and daily parts. When start and end both equal the working date,
                    ' only the daily part runs. When the end falls before the working date, only
                    ' the monthly part runs.
                    If mvarStDate <> mWorkingDate Then
                        If mvarEnDate = mWorkingDate Then
                            strRepQry.Append(" Union All ")
                        End If
                    End If
                    ' Daily half: same joins and filters as the historical block, read from the
                    ' daily transaction table.
                    If mvarEnDate = mWorkingDate Then

                        strRepQry.Append(strHead)
                        strRepQry.Append(" from depositmaster a , accounttype b ,")
                        strRepQry.Append("dailytransactions mt ")
                        strRepQry.Append(",accounts c  where b.Code=c.Actype and  ")
                        strRepQry.Append("Upper(b.currencycode) =  Upper(c.currencycode) and a.Scheme = b.Code and ")
                        strRepQry.Append("mt.acno = a.acno ")
                        strRepQry.Append("And a.acno = c.acno ")
                        strRepQry.Append(" and mt.depositnumber=a.depositnumber ")
                        strRepQry.Append(" and mt.crdr>3 and mt.type<25 ")
                        strRepQry.Append(" and trndate between  ")

                        strRepQry.Append("'" & GetDateStringForSQL(mvarStDate, False) & "'")
                        strRepQry.Append(" and ")
                        strRepQry.Append("'" & GetDateStringForSQL(mvarEnDate, False) & "'")

                        strRepQry.Append("  and a.closingdate between ")
                        strRepQry.Append("'" & GetDateStringForSQL(mvarStDate, False) & "'")
                        strRepQry.Append(" and ")
                        strRepQry.Append("'" & GetDateStringForSQL(mvarEnDate, False) & "'")
                        strRepQry.Append("  And  " & GetIsNullForSQL() & "(a.status,0)=9 and  ")
                        strRepQry.Append(GetIsNullForSQL() & "(mt.status,0)=0 ")
                        strRepQry.Append("and a.BranchCode = mt.BranchCode")
                        strRepQry.Append(" and mt.trndate = a.Closingdate and b.basetype=6 and  ")
                        strRepQry.Append("Upper(b.CurrencyCode) =  Upper(c.CurrencyCode) ")
                        strRepQry.Append(strQrystr1)
                    End If

                    ' Oracle sorts on the select-list aliases; other databases use the column
                    ' expression b.AlphaCode for the account type.
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        strRepQry.Append(" order by mactype,branchcode, macno")
                    Else
                        strRepQry.Append(" order by b.AlphaCode,branchcode, macno")
                    End If

                    ' OpenDataTable executes the assembled SQL, and the exact text is then logged
                    ' under the method name plus the scroll code.
                    XDS = OpenDataTable(strRepQry.ToString, "", True)
                    AddToLog("GetDepositCloseScroll-" & mintScrollRep, strRepQry.ToString)
                    ' An empty result is reported to the caller through blndata = False and a
                    ' Nothing return rather than an empty report.
                    If XDS.Rows.Count <= 0 Then
                        blndata = False
                        Return Nothing
                    End If

                    ' The result set replaces the data source of the template's first table.
                    Call cnReport.m_Report.Database.Tables.Item(0).SetDataSource(XDS)

                    ' Caption objects are found by area, first section and object name. Any
                    ' failure here is swallowed, so the report is still returned with the data
                    ' bound. If no range filter was given, strQrystr2 is empty and the caption
                    ' starts with ", As On".
                    Try
                        CType(cnReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections.Item(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(cnReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections.Item(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(cnReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections.Item(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & Userid & "/" & TerminalId
                        CType(cnReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections.Item(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit Closed During the Period between " + mvarStDate.ToString("dd/MM/yyyy") + " and " + mvarEnDate.ToString("dd/MM/yyyy")
                        CType(cnReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections.Item(0).ReportObjects("Text19"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strQrystr2 & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                    Catch ex As Exception

                    End Try

                    ' blndata becomes True only after rows have been bound to the report.
                    blndata = True


                    'Transfer in to over due
                Case 26

                    ' Overdue transfer report: template 54 must be loaded before anything else in
                    ' this branch.
                    If cnReport.GetReport(54, RptFileTypeEnum.CrystalReport, True) = False Then Return Nothing
                    'Parameters Condition

                    If mBranchCode <> HOBRANCHCODE Then
                        ' The same branch rule as code 25: only the head office branch honours the
                        ' supplied branch range.
                        strQrystr1 = strQrystr1 & " and a.branchcode =" & mBranchCode
                    Else
                        strQrystr1 = strQrystr1 & " and a.branchcode between " & StlngBranchCode & " and " & EnlngBranchCode
                    End If

                    ' The account and amount filters use the same either-bound-positive rule as
                    ' code 25, and add the same readable caption text.
                    If mdblStAcNo > 0 Or mdblEndAcNo > 0 Then
                        strQrystr1 = strQrystr1 & " and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo
                        strQrystr2 = strQrystr2 & " A/c No Between " & mdblStAcNo & " To " & mdblEndAcNo
                    End If

                    If mcurStAmt > 0 Or mcurEnAmt > 0 Then
                        strQrystr1 = strQrystr1 & " and a.depositamount between " & mcurStAmt & " and " & mcurEnAmt 'amount
                        strQrystr2 = strQrystr2 & " Amount Between " & mcurStAmt & " To " & mcurEnAmt  ' amount condition
                    End If

                    ' Unlike code 25 there is no DISTINCT. Customer address columns come through
                    ' accounts.customernumber, and operator and supervisor names come from two
                    ' aliases of users joined by inner join. A transaction whose operator or
                    ' supervisor has no users row is therefore excluded.
                    strHead = " select b.alphacode as mactype,a.acno as macno, a.depositnumber, " _
                           & " a.receiptnumber, d.name, c.resaddress1, c.resaddress2, c.resaddress3, c.rescity, c.respin," _
                           & " a.depositamount, " _
                           & " a.depositdate, a.interestamount, a.interestpaid, a.maturitydate, a.maturityamount, mt.acno, " _
                           & " a.interestrate,d.ledger, a.overduedate," _
                           & " u.alphacode as opr ," _
                           & " u1.alphacode as spr,b.code,mt.CurrencyCode "

                    If mvarStDate <> mWorkingDate Then
                        strRepQry.Length = 0
                        strRepQry.Append(strHead.ToString)
                        strRepQry.Append(" from depositmaster a, ")
                        strRepQry.Append(tablename)
                        ' Transaction rows must match the scheme's account type; for account types
                        ' 2 or below the currency code must also match. The period test uses
                        ' overduedate instead of closingdate, and transaction date and overdue
                        ' date are each checked against the range on their own.
                        strRepQry.Append(" mt,accounttype b, customer c," _
                                   & " accounts d, users u, users u1 " _
                                   & " Where b.Code=d.Actype and  Upper(b.currencycode) =  Upper(d.currencycode) and ((mt.actype=b.code and mt.actype>2) or (mt.actype=b.code and mt.actype<=2 and  Upper(mt.currencycode)=Upper(b.currencycode))) and" _
                                   & " a.acno = d.acno And a.DepositNumber = mt.DepositNumber" _
                                   & " And a.acno = mt.acno  and a.scheme = b.code and d.customernumber =c.code" _
                                   & " and mt.operator = u.code and mt.supervisor = u1.code " _
                                   & " and mt.crdr >3 and mt.type <25 and  " & GetIsNullForSQL() & "(mt.status,0)=0  and" _
                                   & " mt.trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "' " _
                                   & " and a.overduedate between '" & GetDateStringForSQL(mvarStDate, False) & "' and" _
                                   & " '" & GetDateStringForSQL(mvarEnDate, False) & "' " _
                                   & strQrystr1)
                    End If

                    ' The same union rule as code 25: both halves are joined only when the range
                    ' starts before the working date and ends on it.
                    If mvarStDate <> mWorkingDate Then
                        If mvarEnDate = mWorkingDate Then
                            strRepQry.Append(" Union All ")
                        End If
                    End If

                    ' The daily-table half repeats the historical filters so that the columns and
                    ' conditions of both union branches match.
                    If mvarEnDate = mWorkingDate Then
                        strRepQry.Append(strHead.ToString)
                        strRepQry.Append(" from depositmaster a, dailytransactions mt," _
                                   & "accounttype b, customer c," _
                                   & " accounts d, users u, users u1 " _
                                   & " Where b.Code=d.Actype and  Upper(b.currencycode) = Upper(d.currencycode) and" _
                                   & " a.acno = d.acno And ((mt.actype=b.code and mt.actype>2) or (mt.actype=b.code and mt.actype<=2 and  Upper(mt.currencycode)=Upper(b.currencycode))) and" _
                                   & " a.DepositNumber = mt.DepositNumber" _
                                   & " And a.acno = mt.acno  and a.scheme = b.code and d.customernumber =c.code" _
                                   & " and mt.operator = u.code and mt.supervisor = u1.code " _
                                   & " and mt.crdr >3 and mt.type <25 and  " & GetIsNullForSQL() & "(mt.status,0)=0  and" _
                                   & " mt.trndate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "' " _
                                   & " and a.overduedate between '" & GetDateStringForSQL(mvarStDate, False) & "' and" _
                                   & " '" & GetDateStringForSQL(mvarEnDate, False) & "' " _
                                   & strQrystr1)
                    End If

                    ' This report is ordered only by the account-number alias, with no
                    ' database-specific variant.
                    strRepQry.Append(" order by macno")
                    ' Executes and logs the assembled SQL exactly as in code 25.
                    XDS = OpenDataTable(strRepQry.ToString, "", True)
                    AddToLog("GetDepositCloseScroll-" & mintScrollRep, strRepQry.ToString)
                    ' No rows again means blndata = False and a Nothing return.
                    If XDS.Rows.Count <= 0 Then
                        blndata = False
                        Return Nothing
                    End If

                    ' Binds the rows to the first report table, then fills the title, caption,
                    ' system date and user captions. Failures while setting captions are ignored.
                    With cnReport.m_Report
                        .Database.Tables.Item(0).SetDataSource(XDS)
                        Try
                            CType(cnReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections.Item(0).ReportObjects("ReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(cnReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections.Item(0).ReportObjects("Text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit transfer in to over due " & "" & strQrystr2 & "" & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                            CType(cnReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections.Item(0).ReportObjects("text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            CType(cnReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections.Item(0).ReportObjects("text8"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & Userid & "/" & TerminalId
                        Catch ex As Exception

                        End Try
                        ' Set inside the With block, after the data source has been bound.
                        blndata = True
                    End With

            End Select
            ' Reached for both report codes after successful binding, and for any other code with
            ' the report object in whatever state it was left.
            Return cnReport.m_Report

        Catch ex As Exception
            ' Any failure, including a query error, is wrapped by LANVOVEXError with the method
            ' and module names and rethrown, so the caller gets an exception rather than a Nothing
            ' return.
            Throw LANVOVEXError(ex, "GetDepositCloseScroll", g_modName, True)
        End Try
    End Function
#End Region

End Class
