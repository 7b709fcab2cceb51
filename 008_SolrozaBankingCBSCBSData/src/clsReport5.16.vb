' Produces the OBC scroll reports. GetOBCScrolls turns a report number, branch range, account
' range, amount range and date range into one SQL query over the obc table, runs it and binds the
' rows to a Crystal Reports document. The report number decides which date column is filtered,
' which status flags a row must carry, which template clsCallReport loads and which return or
' cancel columns are shown. Every filter piece begins with " and " so it can follow the join
' clause, and the parts are joined in a fixed order: select, from, join, where, order. The caller
' learns through blndata whether rows were found, and gets back either the filled ReportDocument
' or Nothing.
Imports Solroza.Banking.CBS.Enums

Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine


Partial Public Class clsReport5
    Inherits clsCommon

    'Print OBC ScrollS
    Public Function GetOBCScrolls(ByRef blndata As Boolean, ByVal intRepNo As Short, ByVal lngStrBranchCode As Integer, ByVal lngEndBranchCode As Integer, ByVal varStrDate As Object, ByVal varEndDate As Object, ByVal dblStrAcNo As Double, ByVal dblEndAcNo As Double, ByVal curStrAmt As Decimal, ByVal curEndAmt As Decimal, ByVal VarWorkingDate As Date, ByVal lngLoginBranchCode As Integer, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' The query is built from five separate fragments. strWhereSQL collects filters from the
        ' range checks and from the first Select Case, while the select, from and join text is set
        ' only in the second Select Case.
        Dim strSQL As String = ""
        Dim tblRep As New DataTable

        ' Loads and holds the report template; its m_Report is the document whose columns are
        ' suppressed, that receives the data and that is returned.
        Dim objCallReport As New clsCallReport
        Dim strHeader1 As String

        Dim strSelectSQL As String = ""
        Dim strOrderSQL As String = ""
        Dim strFromSQL As String = ""
        Dim strWhereSQL As String = ""
        Dim strJoinSQL As String = ""

        Dim clsSqlServer As New clsSqlServer

        Try

            ' The header starts as the period in dd/MM/yyyy form, each optional filter appends its
            ' range, and the report case later puts a title in front. CDate throws on a value that
            ' is not a date, which ends in the outer handler.
            strHeader1 = "between period : " & CDate(varStrDate).ToString("dd/MM/yyyy") & " To " & CDate(varEndDate).ToString("dd/MM/yyyy")


            ' A login branch other than HOBRANCHCODE sees only its own branch, and the start/end
            ' branch arguments are ignored. The head office branch gets the requested range. For
            ' example, login branch 12 gives " and a.branchcode = 12".
            If lngLoginBranchCode <> HOBRANCHCODE Then
                strWhereSQL = strWhereSQL & " and a.branchcode = " & lngLoginBranchCode
            Else
                strWhereSQL = strWhereSQL & " and a.branchcode between " & lngStrBranchCode & " and " & lngEndBranchCode
            End If

            ' The account filter applies when either bound is positive, and both bounds go into
            ' BETWEEN as given: start 0 and end 500 gives "a.acno between 0 and 500". SQL BETWEEN
            ' matches nothing when the start is above the end, so passing both as zero is how to
            ' skip this filter.
            If dblStrAcNo > 0 Or dblEndAcNo > 0 Then
                strWhereSQL = strWhereSQL & " and a.acno between " & dblStrAcNo & " and " & dblEndAcNo
                strHeader1 = strHeader1 & " A/c No Between " & dblStrAcNo & " To " & dblEndAcNo
            End If

            ' The same rule holds for bill amount: bounds 0 and 5000 keep bills up to 5000, while
            ' a start of 1000 with an end of 0 keeps none.
            If curStrAmt > 0 Or curEndAmt > 0 Then
                strWhereSQL = strWhereSQL & " and a.billamount between " & curStrAmt & " and " & curEndAmt
                strHeader1 = strHeader1 & " OBC amount Between " & curStrAmt & " To " & curEndAmt
            End If

            ' Each case filters its own date column by the period, loads its template, adds its
            ' status conditions and sets the title. If the template fails to load, the function
            ' leaves and the caller receives Nothing.
            Select Case intRepNo
                Case 60
                    '---Selection
                    strWhereSQL = strWhereSQL & " and a.obcdate between '" & GetDateStringForSQL(varStrDate, False) & "' and '" & GetDateStringForSQL(varEndDate, False) & "'"

                    ' Report 60 uses template 223. Reports 61 to 65 share template 164 and differ
                    ' only in filter, title and which columns are shown.
                    If Not objCallReport.GetReport(223, EnumClass.RptFileTypeEnum.CR, True) Then
                        Exit Function
                    End If
                    strHeader1 = "OBC Booked Scroll " & strHeader1
                    ' GetIsNullForSQL supplies the null-replacement function name, so a null
                    ' status is read as 0 and only status 1 rows are kept.
                    strWhereSQL = strWhereSQL & " and  " & GetIsNullForSQL() & "(a.status,0)=1 "

                Case 61
                    '---Selection
                    strWhereSQL = strWhereSQL & " and a.status = 3 and isdespatched = 1 and a.despatchdate between '" & GetDateStringForSQL(varStrDate, False) & "' and '" & GetDateStringForSQL(varEndDate, False) & "'"

                    If Not objCallReport.GetReport(164, EnumClass.RptFileTypeEnum.CR, True) Then
                        Exit Function
                    End If
                    ' Despatched rows are status 3 with the despatch flag set; a null
                    ' receiveauthorised counts as 0, so only unauthorised receipts appear.
                    strWhereSQL = strWhereSQL & "   and  " & GetIsNullForSQL() & "(a.receiveauthorised,0)=0 "

                    strHeader1 = "OBC Despatched Scroll " & strHeader1
                    ' Template 164 carries return and cancel columns, and the despatch scroll
                    ' hides both pairs. The empty handler lets the report continue if a named
                    ' object is absent from the template.
                    Try
                        objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returnreason1").ObjectFormat.EnableSuppress = True
                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblreason").ObjectFormat.EnableSuppress = True
                        objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returndate1").ObjectFormat.EnableSuppress = True
                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1").ObjectFormat.EnableSuppress = True
                        objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("canceldate1").ObjectFormat.EnableSuppress = True
                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text8").ObjectFormat.EnableSuppress = True
                    Catch ex As Exception
                    End Try
                Case 62
                    '---Selection
                    strWhereSQL = strWhereSQL & " and a.recdate between '" & GetDateStringForSQL(varStrDate, False) & "' and '" & GetDateStringForSQL(varEndDate, False) & "'"

                    If Not objCallReport.GetReport(164, EnumClass.RptFileTypeEnum.CR, True) Then
                        Exit Function
                    End If
                    ' The received scroll needs status 5, an authorised receipt and a recorded
                    ' receive date.
                    strWhereSQL = strWhereSQL & "  and a.status = 5 and a.receiveauthorised=1 and a.recdate is not null "

                    strHeader1 = "OBC Received Scroll " & strHeader1
                    Try
                        objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returnreason1").ObjectFormat.EnableSuppress = True
                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblreason").ObjectFormat.EnableSuppress = True
                        objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returndate1").ObjectFormat.EnableSuppress = True
                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1").ObjectFormat.EnableSuppress = True
                        objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("canceldate1").ObjectFormat.EnableSuppress = True
                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text8").ObjectFormat.EnableSuppress = True

                    Catch ex As Exception
                    End Try
                Case 63
                    '---Selection
                    strWhereSQL = strWhereSQL & " and a.realisedate between '" & GetDateStringForSQL(varStrDate, False) & "' and '" & GetDateStringForSQL(varEndDate, False) & "'"

                    If Not objCallReport.GetReport(164, EnumClass.RptFileTypeEnum.CR, True) Then
                        Exit Function
                    End If
                    ' Realised rows must be status 7, marked realised, not marked returned, and
                    ' have a realise date.
                    strWhereSQL = strWhereSQL & " and a.status =7 and a.isreturned<>1 and isrealised=1 and realisedate is not null "

                    strHeader1 = "OBC Realised Scroll " & strHeader1
                    ' These suppression calls have no inner Try, so an object missing from the
                    ' template raises into the outer handler instead of being skipped.
                    objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returnreason1").ObjectFormat.EnableSuppress = True
                    objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblreason").ObjectFormat.EnableSuppress = True

                    objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returndate1").ObjectFormat.EnableSuppress = True
                    objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1").ObjectFormat.EnableSuppress = True

                    objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("canceldate1").ObjectFormat.EnableSuppress = True
                    objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text8").ObjectFormat.EnableSuppress = True

                Case 64
                    '---Selection
                    strWhereSQL = strWhereSQL & " and a.returndate between '" & GetDateStringForSQL(varStrDate, False) & "' and '" & GetDateStringForSQL(varEndDate, False) & "'"

                    If Not objCallReport.GetReport(164, EnumClass.RptFileTypeEnum.CR, True) Then
                        Exit Function
                    End If

                    ' Returned unpaid rows are status 11 with the returned flag set.
                    strWhereSQL = strWhereSQL & " and a.status = 11 and a.isreturned=1 "


                    strHeader1 = "OBC Returned Unpaid Scroll " & strHeader1

                    Try
                        ' Only this scroll shows the return reason and return date columns with
                        ' their headers; the cancel pair stays hidden. Every case sets both pairs
                        ' explicitly, so one case's settings do not depend on another's.
                        objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returnreason1").ObjectFormat.EnableSuppress = False
                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblreason").ObjectFormat.EnableSuppress = False
                        objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returndate1").ObjectFormat.EnableSuppress = False
                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1").ObjectFormat.EnableSuppress = False

                        objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("canceldate1").ObjectFormat.EnableSuppress = True
                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text8").ObjectFormat.EnableSuppress = True
                    Catch ex As Exception
                    End Try

                Case 65
                    '---Selection
                    strWhereSQL = strWhereSQL & " and a.canceldate between '" & GetDateStringForSQL(varStrDate, False) & "' and '" & GetDateStringForSQL(varEndDate, False) & "'"

                    If Not objCallReport.GetReport(164, EnumClass.RptFileTypeEnum.CR, True) Then
                        Exit Function
                    End If
                    ' The cancel scroll keeps status 12 rows whose cancellation is authorised.
                    strWhereSQL = strWhereSQL & "   and a.status =12 and a.cancelauthorised=1"
                    strHeader1 = "OBC Cancle Scroll " & strHeader1


                    Try
                        objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returnreason1").ObjectFormat.EnableSuppress = True
                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblreason").ObjectFormat.EnableSuppress = True
                        objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returndate1").ObjectFormat.EnableSuppress = True
                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1").ObjectFormat.EnableSuppress = True

                        ' The cancel scroll shows only the cancel date column and its header
                        ' label; the return columns stay hidden.
                        objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("canceldate1").ObjectFormat.EnableSuppress = False
                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text8").ObjectFormat.EnableSuppress = False
                    Catch ex As Exception
                    End Try
            End Select

            ' This second switch supplies the select, from and join text that the filters gathered
            ' above attach to.
            Select Case intRepNo
                Case 60
                    ' Report 60 stops here after its template was loaded. blndata becomes False,
                    ' no query runs, and the caller receives Nothing.
                    blndata = False
                    Exit Function
                Case 61, 62, 63, 65
                    ' The return columns are filled with the raw a.returnreason code and an empty
                    ' returndate. This gives the shared template the same column set as report 64,
                    ' even though those fields are hidden here.
                    strSelectSQL = " select a.branchcode, a.commission, a.adjustment, " & _
                        " opr.alphacode opr, spr.alphacode spr, a.chqddno, " & _
                        " a.chqdddate,a.overdueinterest,a.obcno as onumber, b.callingcode as callingcode, a.obcdate as odate,c.alphacode, a.acno as acn, " & _
                        " a.billnumber,a.billdate,a.lrnumber,a.lrdate,a.goodsdetail,a.actname as acceptername, " & _
                        " a.billamount , a.goodsvalue, a.duedate, d.name, a.purchaseamount  as purchaseamt,purchasedate, " & _
                        " a.billremark,a.interestamount as  intamt,despatchdate,recdate,realisedate as realdate, " & _
                        " a.marginamount as marginamt,a.discountremark as  discountrem , a.discountamount, a.discountdate, a.transportname  as tranname, " & _
                        " a.commission,a.postage, a.sendbankname as  bankname , a.sendbranchname, a.status, a.returnreason,c.CurrencyCode,'' returndate,a.canceldate "
                    ' The tables are joined with commas. Their matching conditions sit in
                    ' strJoinSQL, which opens the WHERE clause, so every filter fragment can begin
                    ' with " and ".
                    strFromSQL = "  from obc a left outer join transportmaster e ON a.transportcode = e.code,billscontrol b,accounttype c, accounts d,users opr,users spr "

                    ' Account type is matched on both code and currency, with the currency
                    ' compared case-insensitively through Upper.
                    strJoinSQL = "  where a.type=b.code and " & _
                                    " a.acno=d.acno and " & _
                                    " d.actype= c.code  and Upper(d.currencycode) = Upper(c.currencycode) and a.operator = opr.code and a.supervisor = spr.code "

                Case 64

                    strSelectSQL = " select a.branchcode, a.commission, a.adjustment, " & _
                                    " opr.alphacode opr, spr.alphacode spr, a.chqddno, " & _
                                    " a.chqdddate,a.overdueinterest,a.obcno as onumber, " & _
                                    " b.callingcode as callingcode," & _
                                    " a.obcdate as odate,c.alphacode, a.acno as acn, " & _
                                    " a.billnumber,a.billdate,a.lrnumber,a.lrdate,a.goodsdetail,a.actname as acceptername, " & _
                                    " a.billamount , a.goodsvalue, a.duedate, d.name, a.purchaseamount  as purchaseamt,purchasedate, " & _
                                    " a.billremark,a.interestamount as  intamt,despatchdate,recdate,realisedate as realdate," & _
                                    " a.marginamount as marginamt,a.discountremark as " & _
                                    " discountrem , a.discountamount, a.discountdate, a.transportname  as tranname, " & _
                                    " a.commission,a.postage, a.sendbankname as  bankname , a.sendbranchname, a.status, r.reasonhead as returnreason,c.CurrencyCode,a.returndate,a.canceldate "
                    strFromSQL = " from obc a left outer join transportmaster e ON a.transportcode = e.code, billscontrol b,accounttype c, accounts d,users opr, users spr,returnreason r "
                    ' returnreason r is joined by an equality in the WHERE clause, so a returned
                    ' OBC whose reason code has no row in returnreason is left out. Its reasonhead
                    ' replaces the code in the returnreason column, and the real returndate is
                    ' selected.
                    strJoinSQL = "  where r.code = a.returnreason  and a.type=b.code and a.acno=d.acno and  d.actype= c.code and Upper(d.currencycode) = Upper(c.currencycode) and a.operator = opr.code and a.supervisor = spr.code "

            End Select

            ' callingcode and odate are aliases that both select lists define.
            strOrderSQL = " order by callingcode , odate "

            ' The order matters: the join text must come before strWhereSQL because it supplies
            ' the "where" that the " and " filters depend on. For example: "... where
            ' a.type=b.code and ... and a.branchcode = 12 and a.acno between 0 and 500 and
            ' a.recdate between ... order by callingcode , odate".
            strSQL = strSelectSQL & strFromSQL & strJoinSQL & strWhereSQL & strOrderSQL

            tblRep = OpenDataTable(strSQL, "", True)
            ' The full SQL text is logged under a key that carries the report number, e.g.
            ' "GetOBCScrolls-62".
            AddToLog("GetOBCScrolls-" & intRepNo, strSQL)

            ' With no rows, blndata is False and Nothing is returned, so callers must check
            ' blndata before showing the report.
            If tblRep.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            End If

            ' Binds the rows to the template's first table; the aliased names in the select lists,
            ' such as onumber, acn and realdate, are the column names the template sees.
            objCallReport.m_Report.Database.Tables(0).SetDataSource(tblRep)

            ' Header and footer text is best effort: a missing text object is ignored and the
            ' report is still returned.
            Try
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' Example title: "OBC Received Scroll between period : ... A/c No Between 0 To
                ' 500, As On Date : " followed by the working date.
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strHeader1 & ", As On Date : " & VarWorkingDate.ToString("dd/MM/yyyy")
                ' The user line joins user id and terminal with a backslash, e.g. "User Id :
                ' abc\3".
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & Userid & "\" & TerminalId
                ' The footer uses the machine clock, not VarWorkingDate, so it can differ from the
                ' title's as-on date.
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception

            End Try

            ' This is reached only after rows were bound to the document.
            blndata = True

            GetOBCScrolls = objCallReport.m_Report
        Catch ex As Exception
            ' Every error in this method leaves through basGen.LANVOVEXError, which is given the
            ' method and module name.
            Throw basGen.LANVOVEXError(ex, "GetOBCScrolls", g_modName, True)
        End Try
    End Function


End Class
