' Builds Crystal Reports documents for two kinds of scroll report: stop payment instructions or
' reversals, and limit issues or cancellations. Each method follows the same path. It builds a SQL
' filter from the branch, account, amount and date ranges, loads a report template through
' clsCallReport.GetReport, runs the query with the inherited OpenDataTable and logs the SQL with
' AddToLog. It then binds the resulting DataTable to the template's first table and fills the
' header text objects. The ByRef blndata flag tells the caller whether rows were found; Nothing is
' returned both when the template fails to load and when the query is empty. Both methods rely on
' the shared HOBRANCHCODE, gStrRepHeader and g_modName values.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns the stop payment scroll selected by mintScrollRep (20 or 21). mvarStDate and
    ''' mvarEnDate arrive as Object and are converted with CDate wherever they are used.
    ''' </summary>
    Public Function GetStopPaymentScroll(ByRef blndata As Boolean, ByVal mintScrollRep As Short, ByVal StlngBranchCode As Integer, ByVal EnlngBranchCode As Integer, ByVal mvarStDate As Object, ByVal mvarEnDate As Object, ByVal mdblStAcNo As Double, ByVal mdblEndAcNo As Double, ByVal mcurStAmt As Decimal, ByVal mcurEnAmt As Decimal, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSql As String = ""
        Dim mds As New DataTable
        Dim mDT As New DataTable
        Dim objCallReport As New clsCallReport
        Dim strDateRange As String
        Dim Table As String = ""
        Dim cstrFilter As String
        Dim DbConn As New clsSqlServer

        Try


            cstrFilter = ""
            ' Only the start date decides the table. A start date equal to the working date reads
            ' Dailytransactions; any other start date reads Monthlytransactions, whatever the end
            ' date is. The surrounding spaces let the name be concatenated straight between "from"
            ' and the "dt" alias in the charges subquery.
            If CDate(mvarStDate) = mWorkingDate Then
                Table = " Dailytransactions "
            Else
                Table = " Monthlytransactions "
            End If
            Select Case mintScrollRep
                Case 20

                    'Stop Payment Instruction Scroll 
                    strDateRange = "between period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")
                    ' A branch login is always limited to its own branch and ignores the
                    ' Stlng/Enlng range. Only the head office login uses the range, for example
                    ' branchcode between 1 and 40.
                    If mBranchCode <> HOBRANCHCODE Then
                        cstrFilter = cstrFilter & " and sp.branchcode = " & mBranchCode
                    Else
                        cstrFilter = cstrFilter & " and sp.branchcode between " & StlngBranchCode & " and " & EnlngBranchCode
                    End If
                    ' The account filter is added when either bound is positive. A start of 0 with
                    ' an end of 500 gives "sp.acno between 0 and 500" and adds ", A/c No Between 0
                    ' To 500" to the title. When both bounds are 0, no account restriction is
                    ' applied.
                    If mdblStAcNo > 0 Or mdblEndAcNo > 0 Then
                        cstrFilter = cstrFilter & " and sp.acno between " & mdblStAcNo & " and " & mdblEndAcNo
                        strDateRange = strDateRange & ", " & "A/c No Between " & mdblStAcNo & " To " & mdblEndAcNo
                    End If
                    ' The amount filter follows the same rule as the account filter, applied to
                    ' sp.amount. When both bounds are 0, every amount is included.
                    If mcurStAmt > 0 Or mcurEnAmt > 0 Then
                        cstrFilter = cstrFilter & " and sp.amount between " & mcurStAmt & " And " & mcurEnAmt
                        strDateRange = strDateRange & ", " & "Amount Between " & mcurStAmt & " To " & mcurEnAmt
                    End If

                    ' Instructions are selected by the stop payment date. The date strings come
                    ' from GetDateStringForSQL and are wrapped in single quotes here.
                    cstrFilter = cstrFilter + " and sp.stoppaydate between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "'"
                    ' The report title is formed by putting the scroll name in front of the range
                    ' text built so far. Later the working date is appended, giving "Stop Payment
                    ' Instruction Scroll between period : start To end, A/c No Between …, As On
                    ' working date".
                    strDateRange = "Stop Payment Instruction Scroll " & strDateRange


                    strSql = ""

                    ' Loads report template 162. If this fails, the method returns Nothing without
                    ' touching blndata, and no query is run.
                    If objCallReport.GetReport(162, EnumClass.RptFileTypeEnum.Maincrp, True) = False Then
                        GetStopPaymentScroll = Nothing
                        Exit Function
                    End If

                    ' Only authorised, active instructions are listed: status 0, with a null
                    ' status counted as 0. Charges are the per-account sum of voucher type 16 rows
                    ' in the daily or monthly transactions table chosen above.
                    strSql = " select sp.acno,sp.chequenumber,sp.pages,sp.instructiondate,sp.stoppaydate, sp.branchcode, b.customernumber, sp.stoppaytime,sp.amount,b.name," & _
                             " (select sum(amount) from" & Table & "dt where dt.acno=sp.acno  and   " & GetIsNullForSQL() & "(dt.status,0)=0 and voucherType=16) as charges," & _
                             " op.alphacode as opr,spr.alphacode as sup,a.Alphacode,a.CurrencyCode" & _
                             " from stoppayment sp ,accounttype a ,accountmaster m,accounts b,users op,users spr" & _
                             " Where sp.acno = b.acno And b.AcType = a.Code and  Upper(b.currencycode) = Upper(a.currencycode)" & _
                             " And b.Operator = op.Code And b.Supervisor = spr.Code " & _
                             " and sp.acno = m.acno and  " & GetIsNullForSQL() & "(sp.status,0)=0 and sp.authorised=1 " & cstrFilter

                    'Open Recordset
                    mds = OpenDataTable(strSql, "", True)
                    ' The SQL is logged under the scroll number, for example
                    ' "GetStopPaymentScroll-20".
                    AddToLog("GetStopPaymentScroll-" + mintScrollRep.ToString, strSql)

                    ' An empty result sets blndata to False and returns Nothing, so the caller can
                    ' tell "no data" apart from a report to show.
                    If mds.Rows.Count <= 0 Then
                        blndata = False
                        GetStopPaymentScroll = Nothing
                        Exit Function
                    End If
                    ' The DataTable's columns must match the fields of the template's first table.
                    objCallReport.m_Report.Database.Tables(0).SetDataSource(mds)
                    'report header
                    Try

                        ' The header objects are found by name in the area at index 1. Any failure
                        ' here, such as a missing text object, is swallowed, so the report is
                        ' still returned with its data bound.
                        CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                        CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strDateRange & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")

                        CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtuser"), TextObject).Text = "User Id : " & Userid & "\" & TerminalId
                        CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    Catch ex As Exception
                    End Try

                    blndata = True

                ' The reversal scroll mirrors case 20 but uses a different date column, status,
                ' users and charge condition.
                Case 21 'Stop Payment Reversal Scroll
                    strDateRange = "between period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")
                    If mBranchCode <> HOBRANCHCODE Then
                        cstrFilter = cstrFilter & " and sp.branchcode = " & mBranchCode
                    Else
                        cstrFilter = cstrFilter & " and sp.branchcode between " & StlngBranchCode & " and " & EnlngBranchCode
                    End If
                    If mdblStAcNo > 0 Or mdblEndAcNo > 0 Then
                        cstrFilter = cstrFilter & " and sp.acno between " & mdblStAcNo & " and " & mdblEndAcNo
                        strDateRange = strDateRange & ", " & "A/c No Between " & mdblStAcNo & " To " & mdblEndAcNo
                    End If
                    If mcurStAmt > 0 Or mcurEnAmt > 0 Then
                        cstrFilter = cstrFilter & " and sp.amount between " & mcurStAmt & " And " & mcurEnAmt
                        strDateRange = strDateRange & ", " & "Amount Between " & mcurStAmt & " To " & mcurEnAmt
                    End If

                    ' Reversals are selected by the reversal date rather than the stop payment
                    ' date.
                    cstrFilter = cstrFilter + " and sp.reversaldate between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "'"
                    strDateRange = "Stop Payment Reversal Scroll " & strDateRange

                    strSql = ""

                    ' Loads report template 161. The same early return without changing blndata
                    ' applies as in case 20.
                    If objCallReport.GetReport(161, EnumClass.RptFileTypeEnum.Maincrp, True) = False Then
                        GetStopPaymentScroll = Nothing
                        Exit Function
                    End If

                    ' Only authorised rows whose status, with null counted as 0, equals 1 are
                    ' listed. Operator and supervisor come from the account. The revop/revsp
                    ' aliases come from sp.reversaloperator and sp.reversalsupervisor and are
                    ' output as opr and sup. Charges sum the rows with vouchertakenfrom=14 in the
                    ' chosen transactions table.
                    strSql = " select sp.acno,sp.chequenumber,sp.pages,sp.stoppaydate,sp.stoppaytime, " & _
                             " op.alphacode as operator,spr.alphacode as supervisor,sp.reversaldate,sp.reversaltime, " & _
                             " b.name , " & _
                             " sp.branchcode, b.customernumber, " & _
                             " (select sum(amount) from" & Table & "dt where dt.acno=sp.acno  and  " & GetIsNullForSQL() & "(dt.status,0)=0  and vouchertakenfrom=14) as charges,revop.alphacode as opr,revsp.alphacode as sup,a.CurrencyCode,a.Alphacode   " & _
                             " from stoppayment sp ,accounttype a ,accounts b,accountmaster m, " & _
                             " users op,users spr, users revop, users revsp " & _
                             " Where sp.acno = m.acno And sp.acno = b.acno And a.Code = b.AcType and  Upper(b.currencycode) = Upper(a.currencycode) " & _
                             " and b.acno=m.acno  and b.operator=op.code and b.supervisor=spr.code " & _
                             " and sp.reversaloperator = revop.code and sp.reversalsupervisor = revsp.code " & _
                             " and  " & GetIsNullForSQL() & "(sp.status,0)=1 and sp.authorised=1 " & cstrFilter

                    'Open Recordset
                    mds = OpenDataTable(strSql, "", True)
                    AddToLog("GetStopPaymentScroll-" + mintScrollRep.ToString, strSql)

                    If mds.Rows.Count <= 0 Then
                        blndata = False
                        GetStopPaymentScroll = Nothing
                        Exit Function
                    End If
                    objCallReport.m_Report.Database.Tables(0).SetDataSource(mds)
                    'report header
                    Try

                        CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                        CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strDateRange & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")

                        CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtuser"), TextObject).Text = "User Id : " & Userid & "\" & TerminalId
                        CType(objCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    Catch ex As Exception
                    End Try

                    blndata = True

            End Select
            ' Reached after either case has bound its data and set blndata to True. Both cases
            ' exit early for a failed template or an empty result.
            GetStopPaymentScroll = objCallReport.m_Report

        Catch ex As Exception
            ' Any exception, including a failed CDate on the date objects, is rethrown as the
            ' exception built by LANVOVEXError, tagged with the method name and g_modName.
            Throw LANVOVEXError(ex, "GetStopPaymentScroll ", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns the limit issue scroll (22) or the limit cancel scroll (23). Both use the same
    ''' template, query and filters, and differ only in the status condition and the title.
    ''' </summary>
    Public Function GetLimitIssueScroll(ByRef blndata As Boolean, ByVal intRepNo As Short, ByVal lngStrBranchCode As Integer, ByVal lngEndBranchCode As Integer, ByVal varStrDate As Date, ByVal varEndDate As Date, ByVal dblStrAcNo As Double, ByVal dblEndAcNo As Double, ByVal curStrAmt As Decimal, ByVal curEndAmt As Decimal, ByVal VarWorkingDate As Date, ByVal lngLoginBranchCode As Integer, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strDateRange, strFilter, strHoFilter As String
        Dim strSql As String
        Dim mds As New DataTable
        Dim objCallReport As New clsCallReport
        Dim strSelect As String
        Dim strOrderBy As String
        Dim subSql As String = ""
        Dim DbConn As New clsSqlServer

        Try

            strDateRange = "between period : " + varStrDate.ToString("dd/MM/yyyy") + " To " + varEndDate.ToString("dd/MM/yyyy")

            ' This is the same branch rule as the stop payment scroll, applied to the l alias of
            ' limitaccount.
            If lngLoginBranchCode <> HOBRANCHCODE Then
                strHoFilter = " and l.branchcode = " & lngLoginBranchCode
            Else
                strHoFilter = " and l.branchcode between " & lngStrBranchCode & " and " & lngEndBranchCode
            End If

            ' Unlike the stop payment scroll, the account and amount parts are appended to the
            ' title with a space and no comma.
            If dblStrAcNo > 0 Or dblEndAcNo > 0 Then
                strHoFilter = strHoFilter & " and l.acno between " & dblStrAcNo & " and " & dblEndAcNo
                strDateRange = strDateRange & " A/c No Between " & dblStrAcNo & " To " & dblEndAcNo
            End If

            If curStrAmt > 0 Or curEndAmt > 0 Then
                strHoFilter = strHoFilter & " and l.amount between " & curStrAmt & " And " & curEndAmt
                strDateRange = strDateRange & " Amount Between " & curStrAmt & " To " & curEndAmt
            End If

            ' Limits are selected by sanction date, and this filter is added before the report
            ' type is examined.
            strHoFilter &= " and l.sanctiondate between '" & GetDateStringForSQL(varStrDate, False) & "' and '" & GetDateStringForSQL(varEndDate, False) & "'"
            Select Case intRepNo
                Case 22

                    'Limit Issue Scroll

                    strDateRange = "Limit Issue Scroll " + strDateRange
                    ' For issues, null status counts as 0, so limits with no status are included
                    ' and only status 9 is excluded.
                    strHoFilter &= " and   " & GetIsNullForSQL() & "(l.status,0) <> 9 "

                Case 23

                    'Limit Cancel Scroll
                    strDateRange = "Limit Cancel Scroll " + strDateRange
                    ' For cancellations, status must be exactly 9, so rows with a null status
                    ' never appear here.
                    strHoFilter = strHoFilter & " and l.status = 9 "
            End Select


            strSql = ""
            ' Template 163 serves both cases 22 and 23. On failure the method returns Nothing and
            ' blndata is left unchanged.
            If objCallReport.GetReport(163, EnumClass.RptFileTypeEnum.Maincrp, True) = False Then
                GetLimitIssueScroll = Nothing
                Exit Function
            End If

            ' The left outer join keeps limits that have no matching insurance row; their
            ' insurance date and amount come back null. The insurance row is matched on account,
            ' branch and limit number.
            strSelect = " SELECT L.BRANCHCODE, A.CUSTOMERNUMBER, L.ACNO, A.NAME PARTYNAME, " & _
            " L.LIMITNUMBER, L.AMOUNT, L.SANCTIONDATE, L.DRAWINGPOWER, " & _
            " L.STOCKVALUE, L.STOCKEFFECTIVEDATE, IM.INSURANCEDATE, IM.INSURANCEAMOUNT, " & _
            " SN.DESCR SECURITYNATURE, OPR.ALPHACODE OPR, SPR.ALPHACODE SPR,at.alphacode,at.currencyCode  " & _
            " FROM limitaccount L LEFT OUTER JOIN INSURANCEMASTER IM" & _
            " ON L.ACNO=IM.ACNO AND L.BRANCHCODE=IM.BRANCHCODE AND L.LIMITNUMBER=IM.LIMITNO " & _
            " ,ACCOUNTS A,Accounttype at, SECURITYNATURE SN, LIMITNATURE LN, USERS OPR, USERS SPR "

            ' The comma joins to accounts, account type, security nature, limit nature and two
            ' users all rely on these conditions. A limit whose security code, nature, operator or
            ' supervisor has no matching row is dropped.
            strFilter = " Where a.actype=at.code  and  Upper(a.currencycode) =  Upper(at.currencycode) " & _
            "and l.acno = a.acno  AND   l.SECURITYCODE = SN.CODE AND   L.LIMITNATURE = LN.CODE " & _
            " AND   L.OPERATOR = OPR.CODE AND   L.SUPERVISOR = SPR.CODE "

            strOrderBy = " ORDER BY L.ACNO, L.LIMITNUMBER "

            ' subSql is empty, so the statement is the select, the joins, the
            ' branch/account/amount/date/status filter and then the ordering by account and limit
            ' number.
            strSql = strSelect & subSql & strFilter & strHoFilter & strOrderBy


            mds = OpenDataTable(strSql, "", True)
            AddToLog("GetLimitIssueScroll", strSql)

            ' An empty result sets blndata to False and returns Nothing, the same as in the stop
            ' payment scroll.
            If mds.Rows.Count <= 0 Then
                blndata = False
                GetLimitIssueScroll = Nothing
                Exit Function
            End If

            objCallReport.m_Report.Database.Tables(0).SetDataSource(mds)
            'report header
            Try
                ' Unlike the stop payment scroll, the header objects are looked up by area name.
                ' The system date goes into the page footer rather than the header, and any lookup
                ' failure is swallowed.
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strDateRange & ", As On Date : " & VarWorkingDate.ToString("dd/MM/yyyy")
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User Id : " & Userid & "\" & TerminalId
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " + Today.ToString("dd/MM/yyyy") + " Time : " + TimeOfDay.ToString("HH:mm")
            Catch ex As Exception
            End Try

            blndata = True
            ' The returned document holds the bound data and filled headers, and blndata is True
            ' only on this path.
            GetLimitIssueScroll = objCallReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitIssueScroll", g_modName, True)
        End Try

    End Function

End Class
