' Builds the telegraphic and mail transfer scroll reports for clsReport5. GetTTMTScroll picks a
' title and filter for each scroll code from 46 to 53 and composes SQL that joins trnremitdetails
' with monthly transactions, daily transactions or both. It then binds the rows to report template
' 154, loaded through clsCallReport. The optional branch, account and amount range clauses are
' shared by both halves of the query. The caller learns from blndata whether rows were found; with
' no data or a failed template load it gets Nothing, otherwise the filled ReportDocument with its
' header texts set.
Option Strict Off
Option Explicit On
Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine

Imports CrystalDecisions.Shared
Imports System.Transactions
Imports System.Windows.Forms
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport5
    Inherits clsCommon
    '-----------------------------------
    'NAME      : REPORT5.CLS
    'AIM       :all  the functions related  to  report   log
    'TABLES USED   :monthlytransactions,registerdetails,branchmaster,accounts
    '                              ,trnremitdetails,transactiontype,accounttype,trnextday,dailytransactions
    '               Functions Included are  :GetTTMTScroll
    '-----------------------------------

    Public Function GetTTMTScroll(ByRef blndata As Boolean, ByVal mintScrollRep As Short, ByVal StlngBranchCode As Integer, ByVal EnlngBranchCode As Integer, ByVal mvarStDate As Object, ByVal mvarEnDate As Object, ByVal mdblStAcNo As Double, ByVal mdblEndAcNo As Double, ByVal mcurStAmt As Decimal, ByVal mcurEnAmt As Decimal, ByVal mWorkingDate As Date, _
     ByVal mBranchCode As Integer, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rsScroll As DataTable = New DataTable
        Dim mclsReports As clsCallReport = New clsCallReport
        Dim sScroll As String = ""
        Dim sAcnoCheck As String
        Dim sAmountCheck As String
        Dim sBranch As String
        Dim mStrReportTitle As String
        Dim SQLQuery As StringBuilder = New StringBuilder
        Dim sTRNTable As String
        Dim sCheck As String = ""
        mStrReportTitle = ""
        Try
            If CDate(mvarStDate) <> mWorkingDate Then
                sTRNTable = "monthlytransactions"
            Else
                sTRNTable = "dailytransactionS"
            End If
            ' Only scroll codes 46 through 53 have a branch here. Any other code skips loading and
            ' querying and falls through to the final return, with blndata set True and the report
            ' object returned without any GetReport call.
            Select Case mintScrollRep
                Case 46, 47, 48, 49, 50, 51, 52, 53
                    ' All eight scrolls use template 154. If it cannot be loaded, the caller gets
                    ' Nothing with blndata False.
                    If mclsReports.GetReport(154, Enums.EnumClass.RptFileTypeEnum.CRPT, True) = True Then
                        ' Each code sets the title and extra conditions on trnremitdetails (f) and
                        ' the voucher row (a). subtrcode selects TT or MT. Issue scrolls drop rows
                        ' whose dupinstrumentstatus is 1 but keep nulls. Cancelled and paid
                        ' scrolls test instrumentstatus 2 and 1. TT rows need vouchertype 20 and
                        ' MT rows vouchertype 4, while the duplicate scrolls 48 and 52 test only
                        ' dupinstrumentstatus and apply no vouchertype condition.
                        Select Case mintScrollRep
                            Case 46 '*** Telegraphic Transfer Issue Scroll
                                mStrReportTitle = "Telegraphic Transfer Issue Scroll between period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")
                                sCheck = " and f.subtrcode ='TT' and (f.dupinstrumentstatus<>1 or f.dupinstrumentstatus is null) and a.vouchertype =20"
                            Case 47
                                mStrReportTitle = "Telegraphic Transfer Canceled Scroll between period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")
                                sCheck = " and f.subtrcode ='TT' and f.instrumentstatus=2 and a.vouchertype =20"
                            Case 48
                                mStrReportTitle = "Telegraphic Transfer Duplicate Scroll between period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")
                                sCheck = " and f.subtrcode ='TT' and f.dupinstrumentstatus=1 "
                            Case 49
                                mStrReportTitle = "Telegraphic Transfer Paid Scroll between period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")
                                sCheck = " and f.subtrcode ='TT' and f.instrumentstatus =1 and a.vouchertype =20"
                            Case 50 '*** Mail Transfer Issue Scroll
                                mStrReportTitle = "Mail Transfer Issue Scroll between period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")
                                sCheck = " and f.subtrcode ='MT' and (f.dupinstrumentstatus<>1 or f.dupinstrumentstatus is null) and a.vouchertype =4"
                            Case 51
                                mStrReportTitle = "Mail Transfer Canceled Scroll between period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")
                                sCheck = " and f.subtrcode ='MT' and f.instrumentstatus=2  and a.vouchertype =4"
                            Case 52
                                mStrReportTitle = "Mail Transfer Duplicate Scroll between period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")
                                sCheck = "  and f.subtrcode ='MT' and f.dupinstrumentstatus=1 "
                            Case 53
                                mStrReportTitle = "Mail Transfer Paid Scroll between period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")
                                sCheck = " and f.subtrcode ='MT' and f.instrumentstatus =1  and a.vouchertype =4"
                        End Select
                        ' A branch other than head office sees only its own rows and ignores the
                        ' start and end branch codes. Head office uses the inclusive range, so 1
                        ' and 5 gives branchCode between 1 and 5.
                        If mBranchCode <> HOBRANCHCODE Then
                            sBranch = " and a.branchcode = " & mBranchCode
                        Else
                            sBranch = " and a.branchCode between " & StlngBranchCode & " and " & EnlngBranchCode
                        End If
                        ' Either bound above zero turns the account filter on: start 0 and end 500
                        ' gives instrumentfrom between 0 and 500, and rows with a null
                        ' instrumentfrom are still kept. With both bounds at zero there is no
                        ' account clause and nothing is added to the title.
                        If mdblStAcNo > 0 Or mdblEndAcNo > 0 Then
                            sAcnoCheck = " and (f.instrumentfrom between " & mdblStAcNo & " and " & mdblEndAcNo & " or f.instrumentfrom  is null) "
                            mStrReportTitle = mStrReportTitle & "A/c No Between " & mdblStAcNo & " To " & mdblEndAcNo
                        Else
                            sAcnoCheck = ""
                        End If
                        ' The amount range works the same way: start 0 and end 10000 gives amount
                        ' between 0 and 10000 and appends that range to the title.
                        If mcurStAmt > 0 Or mcurEnAmt > 0 Then
                            sAmountCheck = " and a.amount between " & mcurStAmt & " and " & mcurEnAmt
                            mStrReportTitle = mStrReportTitle & " Amount Between " & mcurStAmt & " To " & mcurEnAmt
                        Else
                            sAmountCheck = ""
                        End If
                        ' Both halves use one column list so the Union All lines up column for
                        ' column, and the final order by can use the aliases branchcode and
                        ' instrumentnumber.
                        sScroll = "select f.bcremarks, g.name transactiontype,a.branchcode as branchcode, f.remmitername, f.crossmarking, a.auto, f.instrumentnumber as instrumentnumber, a.amount, a.acno, e.alphacode as actype, f.protectionnumber, a.vouchernumber, a.chequedate, " & " f.favouring, f.commission, c.name as brname, f.exchange, f.subtrcode, a.particulars, " & " c.name, d.name as aname, f.printstatus, a.status, u.alphacode opr, u1.alphacode spr,a.CurrencyCode "
                        ' Days before the working date come from monthlytransactions. With a
                        ' working date of 05/03, a range of 01/03 to 05/03 gives the monthly half,
                        ' then Union All, then the daily half. A range of 05/03 to 05/03 gives
                        ' only the daily half, and 01/03 to 04/03 only the monthly half.
                        If CDate(mvarStDate) < mWorkingDate Then
                            SQLQuery.Length = 0
                            ' Unlike the daily half, this one also requires f.instrumentfrom =
                            ' d.acno and a.actype = e.code, and matches the account currency to
                            ' the branch currency.
                            SQLQuery.Append(sScroll & " from monthlytransactions a, branchmaster c, accounts d, accounttype e, trnremitdetails f, users u, users u1, transactiontype g " & " Where a.Auto = f.Auto And d.CurrencyCode = c.CurrencyCode and e.code = d.actype and " & " Upper(e.currencycode) = Upper(d.currencycode) and d.acno = f.acno and a.BranchCode = f.BranchCode and " & " a.acno = f.acno And a.TrnDate = f.TrnDate and f.rembranchcode  = c.code and f.instrumentfrom = d.acno  " & "and a.actype = e.code and a.type = g.code and a.operator = u.code and a.supervisor = u1.code and a.crdr<=4 and  " & GetIsNullForSQL() & "(a.status,0) =0 and a.authorised =1  and a.TrnDate Between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & sCheck & sBranch & sAcnoCheck & sAmountCheck)
                        End If
                        ' The joiner is needed only when both halves are present, that is, when
                        ' the range starts before the working date and ends on it.
                        If CDate(mvarStDate) <> mWorkingDate And CDate(mvarEnDate) = mWorkingDate Then
                            SQLQuery.Append(" Union All ")
                        End If
                        ' The daily half is added only when the range ends exactly on the working
                        ' date.
                        If CDate(mvarEnDate) = mWorkingDate Then
                            SQLQuery.Append(sScroll & " from dailytransactions a, branchmaster c, accounts d, accounttype e, trnremitdetails f, users u, users u1, transactiontype g " & " Where a.Auto = f.Auto And  Upper(d.CurrencyCode) = Upper(e.CurrencyCode) and e.code = d.actype and " & "Upper(e.currencycode) = Upper(d.currencycode) and  Upper(e.currencycode) = Upper(d.currencycode) and d.acno = f.acno and a.BranchCode = f.BranchCode and " & "a.acno = f.acno And a.TrnDate = f.TrnDate and f.rembranchcode  = c.code  " & " and a.type = g.code and a.operator = u.code and a.supervisor = u1.code and a.crdr<=4 and  " & GetIsNullForSQL() & "(a.status,0) =0 and a.authorised =1  and a.TrnDate Between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & sCheck & sBranch & sAcnoCheck & sAmountCheck)

                        End If
                        ' Ordering is appended once, so it sorts the combined result and not only
                        ' the last half.
                        SQLQuery.Append(" order by branchcode,instrumentnumber")
                        rsScroll = OpenDataTable(SQLQuery.ToString, "", True)
                        ' The query is logged after it has run, tagged with the scroll code.
                        AddToLog("GetTTMTScroll-" & CStr(mintScrollRep), SQLQuery.ToString) '*** Query log

                        ' With no rows, the caller gets Nothing and blndata False, and the
                        ' template is left unbound.
                        If rsScroll.Rows.Count <= 0 Then
                            blndata = False
                            Return Nothing
                        Else

                            ' The whole result goes to the template's first table, so its field
                            ' names must match the select aliases.
                            mclsReports.m_Report.Database.Tables(0).SetDataSource(rsScroll)

                            ' Header and footer texts are set inside their own Try with an empty
                            ' Catch. If a named object is missing from the template, the
                            ' assignments after it are skipped, but the report is still returned.
                            Try
                                DirectCast(mclsReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                                ' The title already carries the period and any range suffixes; the
                                ' working date is appended here.
                                DirectCast(mclsReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = mStrReportTitle & ", As On Date " & mWorkingDate.ToString("dd/MM/yyyy")
                                DirectCast(mclsReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User Id :" & Userid & "\" & TerminalId
                                DirectCast(mclsReports.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")

                                ' Only the issue, cancelled and paid scrolls relabel the number
                                ' and amount columns. The duplicate scrolls 48 and 52 keep the
                                ' captions stored in the template.
                                Select Case mintScrollRep
                                    Case 46, 47, 49
                                        DirectCast(mclsReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = "TT No"
                                        DirectCast(mclsReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text2"), TextObject).Text = "TT Amount"
                                    Case 50, 51, 53
                                        DirectCast(mclsReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = "MT No"
                                        DirectCast(mclsReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text2"), TextObject).Text = "MT Amount"

                                End Select
                            Catch ex As Exception
                            End Try
                            blndata = True
                        End If
                    Else
                        blndata = False
                        Return Nothing
                    End If
            End Select

            ' This is reached both after binding data and for codes outside 46 to 53, so blndata
            ' ends True in both cases.
            blndata = True
            Return mclsReports.m_Report
        Catch ex As Exception
            ' Every error is rethrown through LANVOVEXError with the function and module name.
            Throw LANVOVEXError(ex, "GetTTMTScroll", g_modName, True)
        End Try
    End Function
End Class
