' Builds Crystal Reports documents for two families of scroll listings, one read from the icc
' table and one from the ibc table, with the variant chosen by a report number. Each function
' first builds a WHERE fragment from the branch, account and amount ranges. It then adds a
' date-column filter and a status filter for the chosen number, loads a template through
' clsCallReport and shows or hides template objects for that variant. The combined query runs
' through OpenDataTable, is logged with AddToLog and is bound to the report's first database
' table, after which the header and footer text objects are filled in. The caller gets the
' ReportDocument back, or Nothing with blndata set False when no row matches; exceptions are
' rethrown through basGen.LANVOVEXError.
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport5
    Inherits clsCommon

#Region "ICC Report Scrolls"

    ''' <summary>
    ''' Handles report numbers 66, 67 and 68 against the icc table, all using template 218. If
    ''' GetReport fails, Nothing is returned and blndata is left as the caller passed it; blndata is
    ''' only set after the query has run.
    ''' </summary>
    Public Function GetICCScrolls(ByRef blndata As Boolean, ByVal intRepNo As Short, ByVal lngStrBranchCode As Integer, ByVal lngEndBranchCode As Integer, ByVal varStrDate As Object, ByVal varEndDate As Object, ByVal dblStrAcNo As Double, ByVal dblEndAcNo As Double, ByVal curStrAmt As Decimal, ByVal curEndAmt As Decimal, ByVal VarWorkingDate As Date, ByVal lngLoginBranchCode As Integer, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim objCallReport As clsCallReport
        Dim dtList As New DataTable

        objCallReport = New clsCallReport()

        Dim strHeading As String, strFrom As String
        Dim strWhere As String, strSQL As String
        Dim strCondition As String = ""

        strFrom = ""
        Dim strOrderBy As String = ""
        strSQL = ""
        strWhere = ""

        Try
            ' varStrDate and varEndDate go through CDate, so both must convert to dates. A value
            ' that does not convert throws here and reaches the outer Catch. The heading starts
            ' with the period and is later prefixed with the scroll name for the chosen variant.
            strHeading = "between period : " & CDate(varStrDate).ToString("dd/MM/yyyy") & " To " & CDate(varEndDate).ToString("dd/MM/yyyy")

            ' A login whose branch differs from HOBRANCHCODE is limited to its own branch, and the
            ' supplied branch range is ignored. Only a HOBRANCHCODE login uses lngStrBranchCode
            ' through lngEndBranchCode. Every fragment starts with " and " so it can follow the
            ' join conditions in strCondition.
            If lngLoginBranchCode <> HOBRANCHCODE Then
                strWhere = strWhere & " and a.branchcode = " & lngLoginBranchCode
            Else
                strWhere = strWhere & " and a.branchcode between " & lngStrBranchCode & " and " & lngEndBranchCode
            End If

            ' The account range is applied when either bound is above zero, so passing zero for
            ' both lists every account. The same range is also appended to the heading.
            If dblStrAcNo > 0 Or dblEndAcNo > 0 Then
                strWhere = strWhere & " and a.accountnumber between " & dblStrAcNo & " and " & dblEndAcNo
                strHeading = strHeading & " A/c No Between " & dblStrAcNo & " To " & dblEndAcNo
            End If

            ' The amount range is tested against creditamount and follows the same rule: both
            ' bounds zero means no amount filter.
            If curStrAmt > 0 Or curEndAmt > 0 Then
                strWhere = strWhere & " and a.creditamount between " & curStrAmt & " and " & curEndAmt
                strHeading = strHeading & " ICC amount Between " & curStrAmt & " To " & curEndAmt
            End If

            ' The first Select picks the date column to filter on, loads the template, adds the
            ' status filter and sets object suppression. The second Select, further down, picks
            ' the column list.
            Select Case intRepNo
                Case 66
                    ' GetDateStringForSQL's output is wrapped in single quotes here to form a SQL
                    ' date literal for each end of the range.
                    strWhere = strWhere & " and a.iccdate between '" & GetDateStringForSQL(CDate(varStrDate), False) & "' and '" & GetDateStringForSQL(CDate(varEndDate), False) & "'"
                    ' GetReport must succeed before m_Report is touched. On failure the method
                    ' returns Nothing before any query runs.
                    If objCallReport.GetReport(218, RptFileTypeEnum.rpt, True) = False Then
                        Return Nothing
                    End If
                    strWhere = strWhere & " and a.iccindicator=1 "

                    strHeading = "ICC Received Scroll " & strHeading
                    Try
                        ' All suppression settings sit in a Try with an empty Catch. If a named
                        ' object is missing from the template, the remaining settings in that
                        ' block are skipped silently but the report is still produced.
                        objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returnreason1").ObjectFormat.EnableSuppress = True
                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblreason").ObjectFormat.EnableSuppress = True
                        objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returnDate1").ObjectFormat.EnableSuppress = True

                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text9").ObjectFormat.EnableSuppress = True

                    Catch ex As Exception

                    End Try


                ' Report 67 filters on realisedate and keeps rows where ischqrealised is 1 or
                ' iccindicator is 4.
                Case 67
                    strWhere = strWhere & " and a.realisedate between '" & GetDateStringForSQL(CDate(varStrDate), False) & "' and '" & GetDateStringForSQL(CDate(varEndDate), False) & "'"
                    If objCallReport.GetReport(218, RptFileTypeEnum.rpt, True) = False Then
                        Return Nothing
                    End If
                    strWhere = strWhere & " and (a.ischqrealised = 1 or a.iccindicator =4) "
                    strHeading = "ICC Realised Scroll " & strHeading

                    Try
                        ' Besides the return reason and return date, this variant hides the
                        ' received-from, your-reference and occ fields.
                        objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returnreason1").ObjectFormat.EnableSuppress = True
                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblreason").ObjectFormat.EnableSuppress = True

                        With objCallReport.m_Report
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblreceivedfrom").ObjectFormat.EnableSuppress = True
                            .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("txtyourreferance").ObjectFormat.EnableSuppress = True
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblyourref").ObjectFormat.EnableSuppress = True
                            .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("occnumber1").ObjectFormat.EnableSuppress = True
                            .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("occyear1").ObjectFormat.EnableSuppress = True
                            .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("occtype1").ObjectFormat.EnableSuppress = True

                            .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returnDate1").ObjectFormat.EnableSuppress = True

                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text9").ObjectFormat.EnableSuppress = True
                        End With


                    Catch ex As Exception

                    End Try

                ' Report 68 filters on returndate and needs both ischqreturned = 1 and
                ' iccindicator = 11.
                Case 68
                    strWhere = strWhere & " and a.returndate between '" & GetDateStringForSQL(CDate(varStrDate), False) & "' and '" & GetDateStringForSQL(CDate(varEndDate), False) & "'"
                    If objCallReport.GetReport(218, RptFileTypeEnum.rpt, True) = False Then
                        Return Nothing
                    End If
                    strWhere = strWhere & " and a.ischqreturned = 1 and a.iccindicator =11 "

                    strHeading = "ICC Returned Unpaid Scroll " & strHeading
                    Try
                        ' Suppression is set explicitly to False rather than left to the template,
                        ' so the return reason, its label, the return date and text9 are shown.
                        ' Received-from and your-reference stay hidden.
                        objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returnreason1").ObjectFormat.EnableSuppress = False
                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblreason").ObjectFormat.EnableSuppress = False
                        objCallReport.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returnDate1").ObjectFormat.EnableSuppress = False

                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text9").ObjectFormat.EnableSuppress = False

                        With objCallReport.m_Report
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblreceivedfrom").ObjectFormat.EnableSuppress = True
                            .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("txtyourreferance").ObjectFormat.EnableSuppress = True
                        End With

                    Catch ex As Exception

                    End Try

            End Select

            ' Reports 66 and 67 share one column list that reads a.returnreason directly. Report
            ' 68 joins returnreason rr and returns rr.reasonhead under the same returnreason
            ' alias, so the template field of that name receives text instead of a code.
            Select Case intRepNo
                Case 66, 67
                    strSQL = " select A.BRANCHCODE, a.accountnumber, a.iccdate, a.iccnumber, a.schedulenumber, " & _
                             " a.receivedate, a.realisedate, a.draweebankcode,a.draweebranchname, " & _
                             " a.remtchqdddate, a.favouring, a.remmittancebank, a.remmittancebranch, " & _
                             " a.returnreason, a.returndate, a.chqddnumber, a.yourreferance, " & _
                             " a.chqdddate, a.sendbank, a.recbranch as branchname, a.chqddnumber, " & _
                             " a.remtamount, a.creditamount, a.clearingtype, a.recbranch, " & _
                             " remtcommission, a.remtremark, b.name as pname, d.callingcode, " & _
                             " OPR.ALPHACODE OPR, SPR.ALPHACODE SPR, a.occnumber, a.occyear, a.occtype,b.CurrencyCode "
                    ' These are comma-style joins, and strCondition supplies the join predicates.
                    ' USERS appears twice, as OPR and SPR, to turn the operator and supervisor
                    ' codes into their alphacode values.
                    strFrom = " from icc a, accounts b, billscontrol d, USERS OPR, USERS SPR "
                    strCondition = " Where a.accountnumber = b.acno And a.icctype = d.Code  AND A.OPERATOR = OPR.CODE AND A.SUPERVISOR = SPR.CODE "

                Case 68
                    strSQL = " select A.BRANCHCODE, a.accountnumber, a.iccdate, a.iccnumber, a.schedulenumber, " & _
                             " a.receivedate, a.realisedate, a.draweebankcode,a.draweebranchname, " & _
                             " a.remtchqdddate, a.favouring, a.remmittancebank, a.remmittancebranch, " & _
                             " rr.reasonhead as returnreason, a.returndate, a.chqddnumber, a.yourreferance, " & _
                             " a.chqdddate, a.sendbank, a.recbranch as branchname, a.chqddnumber, " & _
                             " a.remtamount, a.creditamount, a.clearingtype, a.recbranch, " & _
                             " remtcommission, a.remtremark, b.name as pname, d.callingcode, " & _
                             " OPR.ALPHACODE OPR, SPR.ALPHACODE SPR, a.occnumber, a.occyear, a.occtype,b.CurrencyCode "
                    strFrom = " from icc a, accounts b, billscontrol d, USERS OPR, USERS SPR,returnreason rr "
                    ' Because rr is an inner join, report 68 lists only rows whose returnreason
                    ' matches a code in the returnreason table.
                    strCondition = " Where  a.returnreason = rr.code and  a.accountnumber = b.acno And a.icctype = d.Code AND A.OPERATOR = OPR.CODE AND A.SUPERVISOR = SPR.CODE "
            End Select


            ' The pieces are concatenated in a fixed order: select, from, join conditions, then
            ' the " and " fragments. strOrderBy stays empty, so row order is left to the database.
            strSQL = strSQL & strFrom & strCondition & strWhere & strOrderBy

            dtList = OpenDataTable(strSQL, "", True)

            ' The query text is logged after it runs, tagged with the report number, for example
            ' "GetICCScrolls-67".
            AddToLog("GetICCScrolls-" & intRepNo, strSQL)

            ' When no rows come back, the loaded report is closed and disposed before returning
            ' Nothing, and blndata tells the caller that there was no data.
            If dtList.Rows.Count <= 0 Then
                blndata = False
                objCallReport.m_Report.Close()
                objCallReport.m_Report.Dispose()
                Return Nothing
            End If

            ' The DataTable is bound to the template's first table, so the selected column names
            ' must match the fields the template expects.
            objCallReport.m_Report.Database.Tables.Item(0).SetDataSource(dtList)

            Try

                ' Header filling is also wrapped in a Try with an empty Catch, so a missing text
                ' object leaves the remaining labels unset without failing the report. Here the
                ' working date uses the default Date-to-String conversion, so its format depends
                ' on the current culture.
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strHeading & ", As On Date : " & VarWorkingDate
                ' User id and terminal are joined with a backslash; for example, Userid "abc" and
                ' TerminalId 3 give "User Id : abc\3".
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & Userid & "\" & TerminalId
                ' The footer shows the machine's date and time when the report is built,
                ' independent of VarWorkingDate.
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception

            End Try

            blndata = True

            Return objCallReport.m_Report

        Catch ex As Exception
            ' Any exception from the outer block is wrapped by LANVOVEXError with the function
            ' name and g_modName, then rethrown to the caller.
            Throw basGen.LANVOVEXError(ex, "GetICCScrolls", g_modName, True)
        End Try


        Return Nothing

    End Function

#End Region

#Region "IBC Report Scroll"

    ''' <summary>
    ''' Same structure as GetICCScrolls but over the ibc table, for report numbers 69 to 72.
    ''' Template 219 serves 69 and 70, and template 220 serves 71 and 72. A single column list and
    ''' join set is shared by every number.
    ''' </summary>
    Public Function GetIBCScrolls(ByRef blndata As Boolean, ByVal intRepNo As Short, ByVal lngStrBranchCode As Integer, ByVal lngEndBranchCode As Integer, ByVal varStrDate As Object, ByVal varEndDate As Object, ByVal dblStrAcNo As Double, ByVal dblEndAcNo As Double, ByVal curStrAmt As Decimal, ByVal curEndAmt As Decimal, ByVal VarWorkingDate As Date, ByVal lngLoginBranchCode As Integer, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim objCallReport As clsCallReport
        Dim dtList As New DataTable

        objCallReport = New clsCallReport()

        Dim strHeading As String, strFrom As String
        Dim strWhere As String, strSQL As String
        Dim strCondition As String = ""

        strFrom = ""
        Dim strOrderBy As String = ""
        strSQL = ""
        strWhere = ""

        Try
            strHeading = "between period : " & CDate(varStrDate).ToString("dd/MM/yyyy") & " To " & CDate(varEndDate).ToString("dd/MM/yyyy")

            If lngLoginBranchCode <> HOBRANCHCODE Then
                strWhere = strWhere & " and a.branchcode = " & lngLoginBranchCode
            Else
                strWhere = strWhere & " and a.branchcode between " & lngStrBranchCode & " and " & lngEndBranchCode
            End If

            If dblStrAcNo > 0 Or dblEndAcNo > 0 Then
                ' In the ibc table the account filter uses a.acno and the amount filter uses
                ' a.billamount.
                strWhere = strWhere & " and a.acno between " & dblStrAcNo & " and " & dblEndAcNo
                strHeading = strHeading & " A/c No Between " & dblStrAcNo & " To " & dblEndAcNo
            End If

            If curStrAmt > 0 Or curEndAmt > 0 Then
                strWhere = strWhere & " and a.billamount between " & curStrAmt & " and " & curEndAmt
                strHeading = strHeading & " IBC amount Between " & curStrAmt & " To " & curEndAmt
            End If

            Select Case intRepNo

                ' Report 69 filters on ibcdate with status = 1 and leaves the template's object
                ' visibility as loaded.
                Case 69

                    strWhere = strWhere & " and a.ibcdate between '" & GetDateStringForSQL(CDate(varStrDate), False) & "' and '" & GetDateStringForSQL(CDate(varEndDate), False) & "'"
                    If objCallReport.GetReport(219, RptFileTypeEnum.rpt, True) = False Then
                        Return Nothing
                    End If
                    strWhere = strWhere & " and a.status = 1 "
                    strHeading = "IBC Colection Scroll " & strHeading

                ' Report 70 filters on realisedate and needs status = 6 together with
                ' ischqrealised = 1.
                Case 70
                    strWhere = strWhere & " and a.realisedate between '" & GetDateStringForSQL(CDate(varStrDate), False) & "' and '" & GetDateStringForSQL(CDate(varEndDate), False) & "'"
                    If objCallReport.GetReport(219, RptFileTypeEnum.rpt, True) = False Then
                        Return Nothing
                    End If
                    strWhere = strWhere & " and a.status = 6 and a.ischqrealised = 1 "
                    strHeading = "IBC Realised Scroll " & strHeading
                    Try
                        With objCallReport.m_Report
                            ' For the realised scroll, the received-from, account-name and LR
                            ' labels and fields in the page header are hidden.
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblRecfrom").ObjectFormat.EnableSuppress = True
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRecfrom").ObjectFormat.EnableSuppress = True
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblAccName").ObjectFormat.EnableSuppress = True
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtAccName").ObjectFormat.EnableSuppress = True
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblLRNo").ObjectFormat.EnableSuppress = True
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblLRDate").ObjectFormat.EnableSuppress = True
                        End With

                    Catch ex As Exception

                    End Try

                ' Report 71 filters on ibcdate and needs status = 4, ischqreturned = 1 and
                ' ischqreturnedauthorised = 10. The return-reason label is made visible.
                Case 71
                    strWhere = strWhere & " and a.ibcdate between '" & GetDateStringForSQL(CDate(varStrDate), False) & "' and '" & GetDateStringForSQL(CDate(varEndDate), False) & "'"
                    If objCallReport.GetReport(220, RptFileTypeEnum.rpt, True) = False Then
                        Return Nothing
                    End If
                    strWhere = strWhere & " and a.status = 4 and a.ischqreturned = 1 and a.ischqreturnedauthorised =10 "

                    strHeading = "IBC Returned Scroll " & strHeading
                    Try
                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblreturnreason").ObjectFormat.EnableSuppress = False
                    Catch ex As Exception

                    End Try

                ' Report 72 filters on remmittancedate with status = 8 and ischqremitted = 1, and
                ' hides the return-reason label that report 71 shows.
                Case 72

                    strWhere = strWhere & " and a.remmittancedate between '" & GetDateStringForSQL(CDate(varStrDate), False) & "' and '" & GetDateStringForSQL(CDate(varEndDate), False) & "'"
                    If objCallReport.GetReport(220, RptFileTypeEnum.rpt, True) = False Then
                        Return Nothing
                    End If
                    strWhere = strWhere & "and a.status = 8 and a.ischqremitted = 1 "
                    strHeading = "IBC Remittance Scroll " & strHeading
                    Try
                        objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("lblreturnreason").ObjectFormat.EnableSuppress = True
                    Catch ex As Exception

                    End Try

            End Select

            ' The column list includes rr.reasonhead and the account's CurrencyCode for every IBC
            ' variant.
            strSQL = " select a.acno, a.branchcode, opr.alphacode opr, " & _
                    " spr.alphacode spr, rr.reasonhead, a.ibctype, a.ibcnumber, a.billnumber, a.billdate, " & _
                    " a.billamount, a.lrnumber, a.lrdate, a.acceptorname, a.acceptoraddress1, a.acceptoraddress2, a.acceptoraddress3, " & _
                    " a.partyname, a.realisedate, a.transportname, a.remmittancedate, a.sbassbank, a.fromname, " & _
                    " a.goodsdetail, a.goodsvalue, a.hundy, a.hundydate, a.chqddnumber, a.sbassbranch, a.chqddamount, " & _
                    " a.remmittancebank, remmittancebranch, remtchqdddate, remtamount, a.exchange, a.reccommission, " & _
                    " a.recpostage, a.recchqdddate, a.frombank, a.recchqdddate, a.negotiablecharges, a.duedatecalfrom, " & _
                    " a.overdueintererst, a.rebateamount, a.othercharges, a.cformcharges, " & _
                    " a.partyremark , b.callingcode,c.CurrencyCode "
            ' Here billscontrol is aliased b and Accounts c. The inner join with returnreason rr
            ' means every IBC variant lists only rows whose returnreason matches a code in that
            ' table.
            strFrom = " from ibc a,billscontrol b,Accounts c, users opr, users spr, returnreason rr "
            strCondition = " where a.ibctype=b.code and c.acno = a.acno and a.operator = opr.code " & _
                            " and a.supervisor = spr.code and a.returnreason = rr.code "

            strSQL = strSQL & strFrom & strCondition & strWhere & strOrderBy

            dtList = OpenDataTable(strSQL, "", True)

            AddToLog("GetIBCScrolls-" & intRepNo, strSQL)

            ' When no rows match, Nothing is returned with blndata set False.
            If dtList.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' The DataTable is bound to the first table of whichever template, 219 or 220, was
            ' loaded above.
            objCallReport.m_Report.Database.Tables.Item(0).SetDataSource(dtList)

            Try

                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' Unlike the ICC title, the working date here is formatted explicitly as
                ' dd/MM/yyyy.
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strHeading & ", As On Date : " & VarWorkingDate.ToString("dd/MM/yyyy")
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & Userid & "\" & TerminalId
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception

            End Try

            blndata = True

            Return objCallReport.m_Report

        Catch ex As Exception
            ' Errors are wrapped with the name GetIBCScrolls and the module name, then rethrown.
            Throw basGen.LANVOVEXError(ex, "GetIBCScrolls", g_modName, True)
        End Try


        Return Nothing

    End Function

#End Region

End Class
