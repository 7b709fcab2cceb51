' Produces the OCC "scroll" reports as loaded Crystal Reports documents, filtered by branch,
' account range, amount range and a date range. GetOCCScrolls works in a set order. It builds
' filter text, picks the date column and status rules by report number, and loads the report
' template through clsCallReport. It sets which return and cancel columns show, builds the select
' and join text, and runs the query through OpenDataTable. Last, it binds the rows to the template
' and fills the header and footer text objects. The caller learns whether rows were found through
' blndata, and gets Nothing back when no report could be produced.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport5
    Inherits clsCommon


#Region "OCC Reports"

    ''' <summary>
    ''' Handles report numbers 54 to 59, and each one filters its date range on a different OCC date
    ''' column. blndata is set to False only when the query returns no rows. When the template fails
    ''' to load, the function returns Nothing and leaves blndata as the caller passed it.
    ''' </summary>
    Function GetOCCScrolls(ByRef blndata As Boolean, ByVal intRepNo As Short, ByVal lngStrBranchCode As Integer, ByVal lngEndBranchCode As Integer, ByVal varStrDate As Object, ByVal varEndDate As Object, ByVal dblStrAcNo As Double, ByVal dblEndAcNo As Double, ByVal curStrAmt As Decimal, ByVal curEndAmt As Decimal, ByVal VarWorkingDate As Date, ByVal lngLoginBranchCode As Integer, ByVal Userid As String, ByVal TerminalId As Integer) As ReportDocument

        Dim rptReporDoc As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim oclsCallReport As clsCallReport
        Dim adorptdata As New DataTable
        oclsCallReport = New clsCallReport

        Dim strQryFld As String
        Dim strQryTable As String
        Dim strQryWhere As String
        Dim strQryOrder As String = "" : Dim strTabQry As String = ""
        Dim strWhereCond As String = "" : Dim strOrderby As String = ""
        Dim strFromQry As String : Dim strToQry As String
        Dim strTempFld As String : Dim strFromFld As String
        Dim strToFld As String : Dim strFromTable As String
        Dim strFromWhere As String
        Dim gStrSQL As String : Dim gstrTitle As String

        strTempFld = "" : strFromFld = "" : strToFld = ""
        strFromTable = "" : strFromWhere = ""

        Try

            strOrderby = ""
            strQryOrder = ""
            strTabQry = ""

            Dim strSel As String : Dim strCond As String
            Dim strUnionSel As String : Dim strUnionCond As String

            strCond = ""
            strSel = ""
            strUnionSel = ""
            strUnionCond = ""

            gStrSQL = ""

            Dim strTitleStr As String = "between period : "

            Dim strSToDate As String : Dim strEToDate As String

            ' CDate throws for a value it cannot convert, and the Catch block rethrows that error
            ' wrapped. These dd/MM/yyyy strings are used only in the title, while the SQL dates
            ' come from GetDateStringForSQL.
            strSToDate = CDate(varStrDate).ToString("dd/MM/yyyy")
            strEToDate = CDate(varEndDate).ToString("dd/MM/yyyy")

            gstrTitle = ""
            gstrTitle = strTitleStr & strSToDate & " To " & strEToDate

            ' Every condition starts with " and " because strCond is appended after strFromWhere,
            ' which already opens the WHERE clause. A login branch other than HOBRANCHCODE is
            ' limited to its own branch, and the start and end branch arguments are then ignored.
            If lngLoginBranchCode <> HOBRANCHCODE Then
                strCond = strCond & " and "
                strCond = strCond & "a.branchcode = " & CStr(lngLoginBranchCode)
            Else
                strCond = strCond & " and "
                strCond = strCond & "a.branchcode between " & CStr(lngStrBranchCode) & " and " & CStr(lngEndBranchCode)
            End If

            ' The account filter is added when either bound is positive. For example, start 0 and
            ' end 500 gives "a.acno between 0 and 500", and the same text goes into the title.
            If dblStrAcNo > 0 Or dblEndAcNo > 0 Then
                strCond = strCond & " and "
                strCond = strCond & "a.acno between " & dblStrAcNo & " and " & dblEndAcNo
                gstrTitle = gstrTitle & " A/c No Between " & dblStrAcNo & " To " & dblEndAcNo
            End If

            ' Follows the same rule as the account filter: the amount range applies as soon as
            ' either bound is above zero, and it is also added to the title.
            If curStrAmt > 0 Or curEndAmt > 0 Then
                strCond = strCond & " and "
                strCond = strCond & "a.occamount between " & curStrAmt & " and " & curEndAmt
                gstrTitle = gstrTitle & " OCC amount Between " & curStrAmt & " To " & curEndAmt
            End If

            ' The first Select adds the report-specific date and status conditions and loads the
            ' template. It prepends the report name to the title and sets which columns are
            ' hidden. Template 221 serves only report 54, while 55 to 59 share template 222. For
            ' that reason every 222 case sets all six suppress flags itself, so the shared layout
            ' shows only the columns that report needs.
            Select Case intRepNo

                Case 54   'OCC Booked Scroll
                    ' Booked rows are filtered on occdate.
                    strCond = strCond & " and " & "a.occdate between '" & GetDateStringForSQL(CDate(varStrDate), False) & "' and '" & GetDateStringForSQL(CDate(varEndDate), False) & "'"
                    ' When the template cannot be loaded, the function stops before any query
                    ' runs.
                    If oclsCallReport.GetReport(221, EnumClass.RptFileTypeEnum.CrysReport, True) = False Then
                        GetOCCScrolls = Nothing
                        Exit Function
                    End If
                    gstrTitle = "OCC Booked Scroll " & gstrTitle
                    ' Null status is treated as 0 by the null wrapper, so rows with no status
                    ' still pass and only status 9 is excluded.
                    strCond = strCond & " and " & " " & GetIsNullForSQL() & "(a.status,0)<>9 "

                Case 56  'OCC Received Scroll
                    strCond = strCond & "  and " & "a.recdate between '" & GetDateStringForSQL(CDate(varStrDate), False) & "' and '" & GetDateStringForSQL(CDate(varEndDate), False) & "'"
                    If oclsCallReport.GetReport(222, EnumClass.RptFileTypeEnum.CrysReport, True) = False Then
                        GetOCCScrolls = Nothing
                        Exit Function
                    End If
                    ' Received rows must have status 5 or 7, must not be returned, must be
                    ' received and receive-authorised, and must have a recdate.
                    strCond = strCond & " and a.status in (5,7) and a.returned<>1 and receiveauthorised=1 and a.received =1 and recdate is not null "
                    gstrTitle = "OCC Received Scroll " & gstrTitle

                    ' Hides the return reason, return date and cancel date fields along with their
                    ' header labels, because a received scroll carries none of them.
                    oclsCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returnreason1").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblreason").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returndate1").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("canceldate1").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text9").ObjectFormat.EnableSuppress = True

                Case 55   'OCC Despatched Scroll
                    strCond = strCond & " and " & "a.despatchdate between '" & GetDateStringForSQL(CDate(varStrDate), False) & "' and '" & GetDateStringForSQL(CDate(varEndDate), False) & "'"
                    If oclsCallReport.GetReport(222, EnumClass.RptFileTypeEnum.CrysReport, True) = False Then
                        GetOCCScrolls = Nothing
                        Exit Function
                    End If
                    ' Despatched rows need status 3 and the despatched flag. A receiveauthorised
                    ' value of null or 0 keeps only the items not yet authorised as received.
                    strCond = strCond & " and a.status = 3 and despatched = 1 and a.returned<>1 and a.despatched=1 and  " & _
                                        " " & GetIsNullForSQL() & "(receiveauthorised,0)=0 "

                    gstrTitle = "OCC Despatched Scroll " & gstrTitle

                    ' The suppress settings match the received scroll, since template 222 is
                    ' shared.
                    oclsCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returnreason1").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblreason").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returndate1").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("canceldate1").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text9").ObjectFormat.EnableSuppress = True

                Case 57   'OCC Cancelled Scroll
                    strCond = strCond & "  and " & "a.canceldate between '" & GetDateStringForSQL(CDate(varStrDate), False) & "' and '" & GetDateStringForSQL(CDate(varEndDate), False) & "'"
                    If oclsCallReport.GetReport(222, EnumClass.RptFileTypeEnum.CrysReport, True) = False Then
                        GetOCCScrolls = Nothing
                        Exit Function
                    End If
                    ' Cancelled rows are selected by status 8 within the canceldate range.
                    strCond = strCond & " and a.status = 8 "
                    gstrTitle = "OCC Cancelled Scroll " & gstrTitle

                    oclsCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returnreason1").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblreason").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returndate1").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1").ObjectFormat.EnableSuppress = True
                    ' The cancelled scroll alone shows the cancel date field and its Text9 label,
                    ' while the return columns stay hidden.
                    oclsCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("canceldate1").ObjectFormat.EnableSuppress = False
                    oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text9").ObjectFormat.EnableSuppress = False

                Case 58   'OCC Realised Scroll
                    strCond = strCond & "  and " & "a.realisedate between '" & GetDateStringForSQL(CDate(varStrDate), False) & "' and '" & GetDateStringForSQL(CDate(varEndDate), False) & "'"
                    If oclsCallReport.GetReport(222, EnumClass.RptFileTypeEnum.CrysReport, True) = False Then
                        GetOCCScrolls = Nothing
                        Exit Function
                    End If
                    ' Realised rows need status 7, the realised flag, no return, and a non-null
                    ' realisedate.
                    strCond = strCond & " and a.status = 7 and a.realised=1  and a.returned<>1 and a.realised=1 and "
                    strCond = strCond & "realisedate is not null "
                    gstrTitle = "OCC Realised Scroll " & gstrTitle

                    oclsCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returnreason1").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblreason").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returndate1").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("canceldate1").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text9").ObjectFormat.EnableSuppress = True


                Case 59   'OCC Returned Unpaid Scroll
                    ' Status 10 is placed ahead of the returndate range, and returned=1 is
                    ' appended after the template loads.
                    strCond = strCond & "  and " & "a.status = 10  and a.returndate between '" & GetDateStringForSQL(CDate(varStrDate), False) & "' and '" & GetDateStringForSQL(CDate(varEndDate), False) & "'"
                    If oclsCallReport.GetReport(222, EnumClass.RptFileTypeEnum.CrysReport, True) = False Then
                        GetOCCScrolls = Nothing
                        Exit Function
                    End If
                    strCond = strCond & " and returned=1 "
                    gstrTitle = "OCC Returned Unpaid Scroll " & gstrTitle

                    ' The returned scroll shows the return reason and return date with their
                    ' labels, and hides the cancel date.
                    oclsCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returnreason1").ObjectFormat.EnableSuppress = False
                    oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblreason").ObjectFormat.EnableSuppress = False
                    oclsCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returndate1").ObjectFormat.EnableSuppress = False
                    oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1").ObjectFormat.EnableSuppress = False
                    oclsCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("canceldate1").ObjectFormat.EnableSuppress = True
                    oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text9").ObjectFormat.EnableSuppress = True


            End Select

            ' The second Select picks the column list and joins. Both lists keep the same column
            ' order and aliases, so template 222 binds to either of them. For reports 54 to 58,
            ' returnreason and returndate are empty literals that only fill those positions.
            Select Case intRepNo
                Case 54, 55, 56, 57, 58
                    strSel = " select a.branchcode, a.occno as onumber, b.callingcode, a.acno, " & _
                                " a.occamount, " & _
                                " d.name, a.chqddno, a.chqdddate, a.purchaseamount, a.overedueinterest, " & _
                                " a.interest, " & _
                                " a.purchasedate, a.despatchdate, a.draweebank, " & _
                                " a.remark, a.commission, a.postage, a.sendbankname, " & _
                                " a.sendbranchname, opr.alphacode opr, " & _
                                " spr.alphacode spr, a.commission, a.adjustmentamt, '' returnreason ,c.CurrencyCode,a.draweebranch,a.occdate ,a.drawername,'' returndate,a.canceldate  "

                    ' Comma joins link occ to billscontrol on type, to accounts on acno, and to
                    ' accounttype on actype with a case-insensitive currency match. The users
                    ' table is joined twice to get operator and supervisor alphacodes.
                    strFromTable = " from occ a, billscontrol b, accounttype c, accounts d, " & _
                                " users opr, users spr "
                    strFromWhere = " where a.type = b.code and a.acno = d.acno and d.actype = c.code and Upper(d.currencycode) = Upper(c.currencycode) " & _
                                " and a.operator = opr.code  " & _
                                " and a.supervisor = spr.code "

                Case 59
                    strSel = " select a.branchcode, a.occno as onumber, b.callingcode, a.acno, " & _
                                " a.occamount, " & _
                                " d.name, a.chqddno, " & _
                                " a.chqdddate, a.purchaseamount, a.overedueinterest, " & _
                                " a.interest, " & _
                                " a.purchasedate, a.despatchdate, a.draweebank, " & _
                                " a.remark, a.commission, a.postage, a.sendbankname, " & _
                                " a.sendbranchname, opr.alphacode opr, " & _
                                " spr.alphacode spr, a.commission, a.adjustmentamt, r.reasonhead as returnreason ,c.CurrencyCode,a.draweebranch,a.occdate ,a.drawername,a.returndate,a.canceldate  "

                    ' Report 59 also joins returnreason on its code, so a returned row whose
                    ' reason code has no match in that table drops out of the result.
                    strFromTable = " from occ a, billscontrol b, accounttype c, accounts d, " & _
                                " users opr, users spr,returnreason r "
                    strFromWhere = " where a.type = b.code and a.acno = d.acno and d.actype = c.code and Upper(d.currencycode) = Upper(c.currencycode) " & _
                                " and a.operator = opr.code and r.code = a.returnreason  " & _
                                " and a.supervisor = spr.code "
            End Select
            ' Sorting uses the onumber alias, which is occno.
            strQryOrder = " order by onumber "

            ' Pieces are joined in this order: select list, from list, join conditions, then the
            ' accumulated " and " filters, then the ordering.
            gStrSQL = strSel & strFromTable & strFromWhere & strCond & strQryOrder


            ' The query text is logged under the report number only after OpenDataTable returns,
            ' so a query that throws is not logged here.
            adorptdata = OpenDataTable(gStrSQL, "", True)
            AddToLog("GetOCCScrolls-" & CStr(intRepNo), gStrSQL)

            ' An empty result gives no report, and blndata tells the caller there was nothing to
            ' print.
            If adorptdata.Rows.Count <= 0 Then
                blndata = False
                GetOCCScrolls = Nothing
                Exit Function
            End If
            ' The rows go to the template's first table, so the column aliases above must match
            ' that table's field names.
            oclsCallReport.m_Report.Database.Tables(0).SetDataSource(adorptdata)

            CType(oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            ' The title ends up as the report name, the period, any account or amount ranges, then
            ' ", As On Date" and the working date.
            CType(oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gstrTitle & ", As On Date " & VarWorkingDate.ToString("dd/MM/yyyy")
            ' Shows the user id and terminal id joined by a backslash, for example "User Id :
            ' abc\3".
            CType(oclsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & Userid & "\" & TerminalId  ' User Id
            ' The footer uses the machine's current date and time, not VarWorkingDate.
            CType(oclsCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
            blndata = True
            GetOCCScrolls = oclsCallReport.m_Report

        Catch ex As Exception
            ' Any failure is wrapped by LANVOVEXError and rethrown. That includes a report object
            ' name that does not exist in the loaded template.
            Throw LANVOVEXError(ex, "", g_modName, True)
        End Try

    End Function

#End Region

End Class
