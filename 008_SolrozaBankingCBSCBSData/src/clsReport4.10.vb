' Builds a Crystal Reports stock register for term deposit receipts (report 14321) or demand draft
' and pay order stock (report 14322), as part of the partial clsReport4 class.
' getTDReceiptStockReg loads report layout 251 through clsCallReport. It then composes a main SQL
' query chosen by report number, stock status and whether the caller is the head-office branch,
' plus a second query listing stock rows that have no branch-stock entry. Both queries run through
' OpenDataTable and are bound to the report and its rptFDOutStandingSummary subreport. The page
' header and footer text objects are filled before the ReportDocument is returned, and blndata
' tells the caller whether any rows were found.
Imports System.Web
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns the loaded report with blndata set True when the main query yields rows. When the
    ''' layout cannot be loaded or the query returns no rows, it leaves through Exit Function and
    ''' gives Nothing; in the layout case blndata is left as the caller passed it. Date, series and
    ''' receipt-number ranges are inclusive BETWEEN bounds. The branch range defaults to 0 to 0, so
    ''' dispatched-stock queries match only branch code 0 unless both bounds are passed. intDDPO
    ''' picks demand drafts (1) or pay orders (2) for report 14322.
    ''' </summary>
    Public Function getTDReceiptStockReg(ByRef blndata As Boolean, ByVal intRepNo As Int16, ByVal varStDate As Date, ByVal varEnDate As Date, ByVal strStSeries As String, ByVal strEnSeries As String, ByVal lngStNo As Double, ByVal lngEnNo As Double, ByVal intStatus As Int16, ByVal intSummary As Int16, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal lngStBranch As Integer = 0, Optional ByVal lngEnBranch As Integer = 0, Optional ByVal intDDPO As Int16 = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim DTabReport As New DataTable
        Dim DTabSeries As New DataTable
        Dim objCallReport As New clsCallReport
        ' Both query strings start empty and are filled by the Select Case below, while
        ' strRptHeader is built up by appending text in each branch.
        Dim strRptHeader As String, strDDPOInd As String, strSQLString As Object, strSubSQLString As Object = ""
        strSQLString = ""
        Dim dtsubreptable As New DataTable
        Dim drnew As DataRow
        strRptHeader = ""
        strDDPOInd = ""
        Try

            Select Case intRepNo

                Case 14321 'receipt and transfer stock
                    ' GetReport loads layout 251 into objCallReport.m_Report, which every later
                    ' binding step uses; if loading fails the function exits before any query
                    ' runs.
                    If Not objCallReport.GetReport(251, RptFileTypeEnum.CrystalReport, True) Then Exit Function
                    strRptHeader = "Term Deposit Stock "
                    Select Case intStatus
                        Case 1 'received stock
                            ' Head office reads fdstock, which is stock received from printing
                            ' with its own entry date, and reports branchcode as 0. A branch
                            ' instead reads the fdbranchstock rows received there, restricted to
                            ' its own branch code.
                            If mBranchCode = HOBRANCHCODE Then
                                ' Series bounds are upper-cased and have single quotes doubled so
                                ' they fit inside SQL string literals: a start series of "ab"
                                ' becomes 'AB', and O'K becomes 'O''K'. Because the column is
                                ' upper-cased too, the comparison ignores case. The status test
                                ' wraps a.status in the function returned by GetIsNullForSQL with
                                ' a default of 0 and keeps rows where that gives 0.
                                strSQLString = " select a.entrydate,a.schemealpha,a.series,a.startingno,a.endingno,a.status, " & _
                                " u1.alphacode as opr,u2.alphacode as spr,0 as branchcode,a.entrydate as dispatchentrydate " & _
                                " from  users u2 right outer join fdstock a on a.supervisor=u2.code  " & _
                                " left outer join  users u1 on a.Operator = u1.Code where " & GetIsNullForSQL() & _
                                "(a.status,0) =0  and a.entrydate between '" & GetDateStringForSQL(varStDate, False) & _
                                "' and '" & GetDateStringForSQL(varEnDate, False) & _
                                "' and UPPER(a.series) between '" & strStSeries.ToUpper.Replace("'", "''") & _
                                "' and '" & strEnSeries.ToUpper.Replace("'", "''") & _
                                "' and a.startingno between " & lngStNo & _
                                " and " & lngEnNo
                                ' The header date range uses dd-MMM-yyyy with the EN-US culture,
                                ' so month abbreviations stay English whatever the server culture
                                ' is.
                                strRptHeader = strRptHeader & " Received from Print, Received Date : " & varStDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & varEnDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                            Else
                                ' Branch rows need status 0 and dispatchauthorised 1, so only
                                ' stock whose dispatch was authorised shows as received. The
                                ' received date is aliased as entrydate so that both query shapes
                                ' feed the same report columns.
                                strSQLString = " select a.receivedentrydate as entrydate,a.schemealpha,a.series,a.startingno,a.endingno,a.status, " & _
                                " u1.alphacode as opr, u2.alphacode as spr, a.branchcode,a.dispatchentrydate  " & _
                                " from users u1 right outer join fdbranchstock a on u1.code=a.receivedopr " & _
                                " left outer join  users u2  on a.receivedspr=u2.code " & _
                                " where  a.status = 0 And a.dispatchauthorised = 1  and a.receivedentrydate between '" & GetDateStringForSQL(varStDate, False) & _
                                "' and '" & GetDateStringForSQL(varEnDate, False) & _
                                "'  and UPPER(a.series) between '" & strStSeries.ToUpper.Replace("'", "''") & _
                                "' and '" & strEnSeries.ToUpper.Replace("'", "''") & _
                                "' and a.startingno between " & lngStNo & _
                                " and " & lngEnNo & " and a.branchcode = " & mBranchCode
                                strRptHeader = strRptHeader & " Received from HO To Branch, Received Date : " & varStDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & varEnDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                            End If
                        Case 2 'dispatched stock
                            ' Dispatched stock joins fdbranchstock to fdstock on fdauto and names
                            ' the dispatch operator and supervisor. It filters on the dispatch
                            ' date and the lngStBranch to lngEnBranch range rather than on the
                            ' caller's own branch, and it applies at head office and branches
                            ' alike.
                            strSQLString = " select b.dispatchentrydate as entrydate,b.schemealpha,b.series,b.startingno,b.endingno,b.status, " & _
                             " u1.alphacode as opr, u2.alphacode as spr, b.branchcode,b.dispatchentrydate " & _
                             " from users u1 right outer join fdbranchstock b on b.dispatchopr=u1.code  " & _
                             " left outer join  users u2 on  b.dispatchspr = u2.Code ,fdstock a " & _
                             " Where a.Auto = b.fdauto and " & GetIsNullForSQL() & _
                             "(b.status,0) =0  and b.dispatchentrydate between '" & GetDateStringForSQL(varStDate, False) & _
                             "' and '" & GetDateStringForSQL(varEnDate, False) & _
                             "'  and UPPER(b.series) between '" & strStSeries.ToUpper.Replace("'", "''") & _
                             "' and '" & strEnSeries.ToUpper.Replace("'", "''") & _
                             "'  and b.startingno between " & lngStNo & " and " & lngEnNo & "  AND B.branchcode between " & lngStBranch & " and " & lngEnBranch
                            strRptHeader = strRptHeader & " Transfer To Branch From HO, Dispatched Date : " & varStDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & varEnDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                    End Select
                    ' The summary query lists fdstock rows whose auto is not among the
                    ' fdbranchstock fdauto values, that have status 0 and whose series is in
                    ' range. It ignores the date and receipt-number bounds.
                    If mBranchCode = HOBRANCHCODE Then
                        strSubSQLString = " select a.series,a.startingno,a.endingno from fdstock a " & _
                         " where a.auto not in(select " & GetIsNullForSQL() & "(fdauto,0) from fdbranchstock) " & _
                         " and " & GetIsNullForSQL() & "(a.status,0) =0 and UPPER(a.series) between '" & strStSeries.ToUpper.Replace("'", "''") & _
                         "' and '" & strEnSeries.ToUpper.Replace("'", "''") & "' "
                    Else
                        strSubSQLString = " select a.series,a.startingno,a.endingno from fdstock a " & _
                         " where a.auto not in(select " & GetIsNullForSQL() & "(fdauto,0) from fdbranchstock) " & _
                         " and " & GetIsNullForSQL() & "(a.status,0) =0 and UPPER(a.series) between '" & strStSeries.ToUpper.Replace("'", "''") & _
                         "' and '" & strEnSeries.ToUpper.Replace("'", "''") & "' "

                    End If
                    ' Appends the ranges: series A to C with numbers 1001 to 2000 give ", Series :
                    ' 'A' To 'C', Receipt No : 1001 To 2000". The series appear here as typed, not
                    ' upper-cased.
                    strRptHeader = strRptHeader & ", Series : '" & strStSeries & "' To '" & strEnSeries & "', Receipt No : " & lngStNo & " To " & lngEnNo



                Case 14322 ' DDPO
                    If Not objCallReport.GetReport(251, RptFileTypeEnum.CrystalReport, True) Then Exit Function
                    ' intDDPO 1 gives the header "Demand Draft Stock " and the filter " and
                    ' a.ddpoind =1 ", and 2 gives "Pay Order Stock " with ddpoind 2. Any other
                    ' value leaves both empty, so the header starts with the received or
                    ' dispatched text and both stock kinds are listed.
                    If intDDPO = 1 Then
                        strRptHeader = "Demand Draft Stock "
                        strDDPOInd = " and a.ddpoind =1 "
                    ElseIf intDDPO = 2 Then
                        strRptHeader = "Pay Order Stock "
                        strDDPOInd = " and a.ddpoind =2 "
                    End If
                    Select Case intStatus
                        Case 1 'received stock
                            If mBranchCode = HOBRANCHCODE Then
                                ' Has the same shape as the term deposit head-office query, but
                                ' runs over ddpostock, selects ddpoind in place of schemealpha and
                                ' appends the type filter at the end.
                                strSQLString = " select a.entrydate,a.ddpoind,a.series,a.startingno,a.endingno, A.status, " & _
                                    " u1.alphacode as opr,u2.alphacode as spr,0 as branchcode,a.entrydate as dispatchentrydate " & _
                                    " from users u1 right outer join ddpostock a on a.Operator =u1.code" & _
                                    " left outer join users u2   on a.Supervisor = u2.Code" & _
                                    " Where  " & GetIsNullForSQL() & _
                                    "(a.status,0) =0 and a.entrydate between '" & GetDateStringForSQL(varStDate, False) & _
                                    "' and '" & GetDateStringForSQL(varEnDate, False) & _
                                    "'  and UPPER(a.series) between '" & strStSeries.ToUpper.Replace("'", "''") & _
                                    "' and '" & strEnSeries.ToUpper.Replace("'", "''") & _
                                    "'  and a.startingno between " & lngStNo & _
                                    " and " & lngEnNo & strDDPOInd
                                strRptHeader = strRptHeader & " Received from Print, Received Date : " & varStDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & varEnDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))

                            Else
                                ' strDDPOInd begins with " and ", so it slots between the fixed
                                ' status conditions and the date test without extra joining text.
                                strSQLString = " select a.receivedentrydate as entrydate,a.ddpoind,a.series,a.startingno,a.endingno,a.status, " & _
                                            " u1.alphacode as opr, u2.alphacode as spr, a.branchcode,a.dispatchentrydate " & _
                                            " from users u1 right outer join DDPObranchstock a on a.receivedopr = u1.Code" & _
                                            " left outer join users u2   on a.receivedspr = u2.Code  " & _
                                            " where a.status = 0 And a.dispatchauthorised = 1 " & strDDPOInd & " and a.receivedentrydate between '" & GetDateStringForSQL(varStDate, False) & _
                                            "' and '" & GetDateStringForSQL(varEnDate, False) & _
                                            "'  and UPPER(a.series) between '" & strStSeries.ToUpper.Replace("'", "''") & _
                                            "' and '" & strEnSeries.ToUpper.Replace("'", "''") & _
                                            "'  and a.startingno between " & lngStNo & _
                                            " and " & lngEnNo & " and a.branchcode = " & mBranchCode
                                strRptHeader = strRptHeader & " Received from HO To Branch, Received Date : " & varStDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & varEnDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                            End If
                        Case 2 'dispatched stock
                            ' Dispatched DD/PO stock is built only for head office. It uses inner
                            ' joins to users, so a branch-stock row whose dispatch operator or
                            ' supervisor has no users row is left out.
                            If mBranchCode = HOBRANCHCODE Then
                                ' Filters on the branch range in the same way as the term deposit
                                ' dispatched case, with the DD/PO type filter placed just before
                                ' it.
                                strSQLString = " select a.entrydate,a.ddpoind,a.series,a.startingno,a.endingno,a.status," & _
                               " u1.alphacode as opr, u2.alphacode as spr, b.branchcode,b.dispatchentrydate" & _
                               " from DDPOstock a, DDPObranchstock b, users u1,users u2" & _
                               " Where a.Auto = b.ddpoauto And b.dispatchopr = u1.Code And b.dispatchspr = u2.Code and " & GetIsNullForSQL() & _
                               "(a.status,0) =0  and b.dispatchentrydate between '" & GetDateStringForSQL(varStDate, False) & _
                               "' and '" & GetDateStringForSQL(varEnDate, False) & _
                               "'  and UPPER(a.series) between '" & strStSeries.ToUpper.Replace("'", "''") & _
                               "' and '" & strEnSeries.ToUpper.Replace("'", "''") & _
                               "'  and a.startingno between " & lngStNo & _
                               " And " & lngEnNo & strDDPOInd & _
                               " AND B.branchcode between " & lngStBranch & " and " & lngEnBranch
                                strRptHeader = strRptHeader & " Transfer To Branch From HO, Dispatched Date : " & varStDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US")) & " To " & varEnDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                            End If
                    End Select
                    ' The DD/PO summary query covers stock with no DDPObranchstock entry, narrowed
                    ' by type through strDDPOInd. It is run below, but its rows are not bound to
                    ' the subreport for this report number.
                    If mBranchCode = HOBRANCHCODE Then
                        strSubSQLString = " select a.series,a.ddpoind,a.startingno,a.endingno from DDPOstock a " & _
                         " where a.auto not in(select ddpoauto from DDPObranchstock) " & _
                            " and " & GetIsNullForSQL() & "(a.status,0) =0 and UPPER(a.series) between '" & strStSeries.ToUpper.Replace("'", "''") & _
                            "' and '" & strEnSeries.ToUpper.Replace("'", "''") & "' " & strDDPOInd
                    Else
                        strSubSQLString = " select a.series,a.ddpoind,a.startingno,a.endingno from DDPOstock a " & _
                         " where a.auto not in(select ddpoauto from DDPObranchstock) " & _
                            " and " & GetIsNullForSQL() & "(a.status,0) =0 and UPPER(a.series) between '" & strStSeries.ToUpper.Replace("'", "''") & _
                            "' and '" & strEnSeries.ToUpper.Replace("'", "''") & "' " & strDDPOInd

                    End If
                    strRptHeader = strRptHeader & ", Series : '" & strStSeries & "' To '" & strEnSeries & "', Receipt No : " & lngStNo & " To " & lngEnNo

            End Select
            ' Logs the query text under the method name before it is executed.
            AddToLog("getTDReceiptStockReg", strSQLString)
            ' If the main query returns no rows, blndata is set False and the function returns
            ' before the summary query runs.
            DTabReport = OpenDataTable(strSQLString, "", True)
            If DTabReport.Rows.Count <= 0 Then
                blndata = False               'to check if report is blank
                Exit Function
            End If
            ' The summary query runs only once the main query has produced rows.
            DTabSeries = OpenDataTable(strSubSQLString, "", True)
            ' The main rows are bound to the first table of the main report.
            objCallReport.m_Report.Database.Tables(0).SetDataSource(DTabReport)
            ' Only the term deposit report binds the summary rows. DD/PO reports get a one-row
            ' placeholder table with an empty series and zero numbers, and section 0 of area index
            ' 5 is suppressed so that the placeholder stays hidden.
            If intRepNo = 14321 Then
                objCallReport.m_Report.Subreports("rptFDOutStandingSummary").Database.Tables(0).SetDataSource(DTabSeries)
            Else
                With dtsubreptable
                    .Columns.Add("series", GetType(String))
                    .Columns.Add("startingno", GetType(Int64))
                    .Columns.Add("endingno", GetType(Int64))
                End With
                drnew = dtsubreptable.NewRow()
                drnew("series") = ""
                drnew("startingno") = 0
                drnew("endingno") = 0
                dtsubreptable.Rows.Add(drnew)
                objCallReport.m_Report.Subreports("rptFDOutStandingSummary").Database.Tables(0).SetDataSource(dtsubreptable)
                objCallReport.m_Report.ReportDefinition.Areas(5).Sections(0).SectionFormat.EnableSuppress = True
            End If

            ' Text objects are set by name inside an inner Try whose empty Catch lets a layout
            ' without one of these names still be returned. Objects set before the failing one
            ' keep their new text, and later ones keep the layout's text.
            Try
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strRptHeader
                ' Combines the working date passed in, formatted dd/MM/yyyy, with the current
                ' clock time from TimeOfDay in 24-hour HH:mm form.
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " + mWorkingDate.ToString("dd/MM/yyyy") + " Time : " + TimeOfDay.ToString("HH:mm")
                ' Joins user and terminal, so user OPR1 on terminal 7 shows "UserID : OPR1 / 7".
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " + UserID + " / " & TerminalId
            Catch ex As Exception

            End Try
            ' blndata becomes True only here, after all binding has succeeded.
            blndata = True
            Return objCallReport.m_Report
        Catch ex As Exception
            ' Any other exception is wrapped by LANVOVEXError with the method name and g_modName
            ' and then rethrown, so the caller receives an exception rather than Nothing.
            Throw LANVOVEXError(ex, "getTDReceiptStockReg", g_modName, True)
        End Try
    End Function
  
End Class
