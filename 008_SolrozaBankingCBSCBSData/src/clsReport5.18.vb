' Builds two Crystal Reports transaction scrolls for a date range: one for utility service
' payments and one for government heads and sub heads. Each method first reads the head
' description for the report title and then builds a branch filter. It loads a report template
' through clsCallReport.GetReport and builds a SQL query. The query takes history from the monthly
' table when the range starts before the working date, and today's rows from the daily table when
' the range ends on it, joining the two with union all. The result is bound to the template's
' first table and header and footer text objects are filled in. When the template cannot be loaded
' or the query returns no rows, the caller gets Nothing.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport5
Inherits clsCommon

    ''' <summary>
    ''' Returns the bound report, or Nothing when there are no rows or report 250 cannot be loaded.
    ''' blndata is set to False on an empty result and True on success, but it is left untouched
    ''' when GetReport returns False.
    ''' </summary>
    Public Function getutilitytranscroll(ByRef blndata As Boolean, ByVal intrepno As Short, ByVal varstrdate As Object, ByVal varenddate As Object, ByVal varworkingdate As Date, ByVal lngloginbranchcode As Integer, ByVal intmainhead As Short, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim datatable As DataTable = New DataTable
        Dim subheadtable As DataTable = New DataTable
        Dim clsObj As clsCallReport = New clsCallReport
        Dim StrSQL As Text.StringBuilder
        Dim strhead As String = ""
        Dim strcondition As String

        strcondition = ""
        StrSQL = New Text.StringBuilder()
        Dim strSQLBase As String = ""
        Dim reportname As String = ""
        Dim trnmonth As String

        Try

            ' Gets the service type's description only for the title; if intmainhead matches no
            ' row, the title simply has no main head part.
            subheadtable = OpenDataTable(dbHelper.GetSelectQuery("utilservicetype") & " where code =" & intmainhead, , True)
            If subheadtable.Rows.Count > 0 Then
                strSQLBase = " main head : " & subheadtable.Rows(0).Item("descr")

            End If

            ' For example, a range of 01/03 to 15/03 gives "... between period : 01/03/2024 to
            ' 15/03/2024" in dd/MM/yyyy form.
            reportname = "utility transaction scroll " & strSQLBase & " between period : " & CDate(varstrdate).ToString("dd/MM/yyyy") & " to " & CDate(varenddate).ToString("dd/MM/yyyy")

            If CDate(varstrdate) = varworkingdate Then
                trnmonth = " dailytransactions"
            Else

                trnmonth = "monthlytransactions"

            End If

            ' Users outside head office see only their own branch; head office gets no branch
            ' filter and so sees every branch.
            If lngloginbranchcode <> HOBRANCHCODE Then
                strcondition = strcondition & " and a.branchcode = " & lngloginbranchcode
            End If


            If clsObj.GetReport((250), EnumClass.RptFileTypeEnum.ReportDocument, True) Then
                ' Both query parts share this select list, so their columns line up for the union;
                ' b.* and c.* pull every service type and trnutility column.
                strhead = "select a.trndate,a.acno as macno,(a.currencyamount) as amount,a.crdr,a.type,a.chequenumber, a.chequedate,a.vouchernumber,a.scrollid,a.entrytime,a.authorised, " & " d.repname,a.particulars,b.*,c.*,a.currencycode "

                ' The monthly part is added only when the range starts before the working date.
                ' Its date filter still covers the whole range.
                If CDate(varstrdate) <> varworkingdate Then
                    StrSQL.Length = 0
                    StrSQL.Append(strhead & " from monthlytransactions a,utilservicetype b,trnutility c, utilitymaster d " & " where a.acno = d.acno and b.code = d.servicetype and a.auto = c.auto " & " and  " & GetIsNullForSQL() & "(a.status,0)=0 and a.authorised=1 and a.type<26 " & " and a.trndate between '" & GetDateStringForSQL(CDate(varstrdate)) & "' and '" & GetDateStringForSQL(CDate(varenddate)) & "' " & " and b.code=" & intmainhead & strcondition)
                End If

                ' The union is needed only when both parts are present. For example, with a
                ' working date of 15/03 and a range of 01/03 to 15/03, the monthly part, then
                ' union all, then the daily part are appended.
                If CDate(varstrdate) <> varworkingdate And CDate(varenddate) = varworkingdate Then
                    StrSQL.Append(" union all ")
                End If

                ' The daily part is added whenever the range ends on the working date. When start
                ' and end both equal the working date, the query is the daily part alone.
                If CDate(varenddate) = varworkingdate Then
                    StrSQL.Append(strhead & " from dailytransactions a,utilservicetype b,trnutility c, utilitymaster d " & " where a.acno = d.acno and b.code = d.servicetype and a.auto = c.auto " & " and  " & GetIsNullForSQL() & "(a.status,0)=0 and a.authorised=1 and a.type<26" & " and a.trndate between '" & GetDateStringForSQL(CDate(varstrdate)) & "' and '" & GetDateStringForSQL(CDate(varenddate)) & "' " & " and b.code=" & intmainhead & strcondition)
                End If

                ' The order by applies to the combined union result, so it uses the output alias
                ' macno rather than a.acno.
                StrSQL = StrSQL.Append(" order by macno ")

                datatable = OpenDataTable(StrSQL.ToString, , True)
                AddToLog("getutilitytranscroll", StrSQL.ToString)

                ' An empty result sets blndata to False so the caller can tell "no data" apart
                ' from a report.
                If Not datatable.Rows.Count > 0 Then
                    blndata = False
                    Return Nothing
                End If

                ' The whole query result goes into the template's first table; the template's
                ' field names must match the selected column names.
                clsObj.m_Report.Database.Tables(0).SetDataSource(datatable)


                ' Any failure while setting these named text objects is swallowed, so a template
                ' without one of them still returns a report that has data.
                Try

                    CType(clsObj.m_Report.ReportDefinition.Areas("pageheaderarea1").Sections(0).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
                    CType(clsObj.m_Report.ReportDefinition.Areas("pageheaderarea1").Sections(0).ReportObjects("txtreptitle"), TextObject).Text = reportname & ", as on date : " & varworkingdate.ToString("dd/MM/yyyy")
                    CType(clsObj.m_Report.ReportDefinition.Areas("pageheaderarea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "user id : " & Userid & "\" & TerminalId

                    ' The footer shows the machine's current date and time, while the title uses
                    ' varworkingdate.
                    CType(clsObj.m_Report.ReportDefinition.Areas("pagefooterarea1").Sections(0).ReportObjects("txtsysdate"), TextObject).Text = "system date : " & VB.Today.ToString("dd/MM/yyyy") & " time : " & TimeOfDay.ToString("HH:mm")


                Catch ex As Exception
                End Try

                blndata = True
                getutilitytranscroll = clsObj.m_Report
            End If

        Catch ex As Exception
            ' Any failure is wrapped by LANVOVEXError with the method and module name and thrown
            ' again.
            Throw LANVOVEXError(ex, "getutilitytranscroll", g_modName, True)
        Finally
        End Try

    End Function
    ''' <summary>
    ''' Unlike the utility scroll, this method has no blndata flag. A caller gets Nothing both for
    ''' an empty result and for a failed GetReport(246).
    ''' </summary>
    Public Function GetGovTransactionScroll(ByVal intRepNo As Short, ByVal varStrDate As Object, ByVal varEndDate As Object,
                                         ByVal VarWorkingDate As Date, ByVal lngLoginBranchCode As Integer,
                                         ByVal intMainHead As Short, ByVal Userid As String,
                                         ByVal TerminalId As Integer, ByVal intSubHead As Short,
                                         Optional ByVal lngStrBranchCode As Integer = 0, Optional ByVal lngEndBranchCode As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim datatable As DataTable = New DataTable
        Dim dtHead As DataTable = New DataTable
        Dim dtSubHead As DataTable = New DataTable
        Dim clsObj As clsCallReport = New clsCallReport

        Dim strInfo As String
        Dim strCondition As String = ""
        Dim strSQLBase As String = ""
        Dim StrSQL As System.Text.StringBuilder
        Dim strSQL_Def As String = ""
        Dim strSubHead As String = ""
        StrSQL = New Text.StringBuilder
        Dim reportname As String = ""
        Dim TrnMonth As String

        Try
            ' The head and sub head descriptions build the title only. The sub head is looked up
            ' under the chosen main head, so a sub head code of 0 normally adds no title part.
            dtHead = OpenDataTable(dbHelper.GetSelectQuery("Governmenthead") & " where code =" & intMainHead, , True)
            If dtHead.Rows.Count > 0 Then strSQLBase = " Main Head : " & dtHead.Rows(0).Item("Discription")
            dtSubHead = OpenDataTable(dbHelper.GetSelectQuery("governmentsubhead") & " where code =" & intSubHead & " and headcode = " & intMainHead, , True)
            If dtSubHead.Rows.Count > 0 Then strSQLBase = strSQLBase & " Sub Head : " & dtSubHead.Rows(0).Item("Descr")


            ' Here the period text uses GetDateStringForSQL, so the title shows dates in the
            ' database string format rather than dd/MM/yyyy.
            strSQLBase = strSQLBase & " between period : " & GetDateStringForSQL(CDate(varStrDate)) & " To " & GetDateStringForSQL(CDate(varEndDate))


            If CDate(varStrDate) = VarWorkingDate Then
                TrnMonth = " dailytransactions"
            Else

                TrnMonth = "Monthlytransactions"

            End If

            ' Head office filters by the branch range instead. Both range bounds default to 0, so
            ' a head office call without them yields "between 0 and 0".
            If lngLoginBranchCode <> HOBRANCHCODE Then
                strCondition = strCondition & " and d.branchcode = " & lngLoginBranchCode
            Else
                strCondition = strCondition & " and d.branchcode between " & lngStrBranchCode & " and " & lngEndBranchCode
            End If

            ' The main head filter is always applied. A sub head of 0 means every sub head under
            ' that main head is included.
            strCondition = strCondition & " and c.code = " & intMainHead

            If intSubHead <> 0 Then
                strCondition = strCondition & " and b.code = " & intSubHead
            End If

            reportname = "Government Scroll " & strSQLBase

            ' The select list is shared by every part of the union. The users table is joined
            ' twice so that operator and supervisor each get their own alphacode.
            If clsObj.GetReport(246, EnumClass.RptFileTypeEnum.ReportDocument, True) Then

                strSubHead = " select e.vouchernumber,e.branchcode,b.GLacno,d.PartyName as Partyname," & "e.Particulars,  e.Amount,e.CrDr,t.name as type, b.code as SubCode,c.code as HeadCode," & " b.descr as SubHead,  c.discription as Head, d.RefNo,d.refdescr,u1.alphacode as opr,u2.alphacode as spr,e.scrollid,e.TrnDate,e.CurrencyCode,d.PANNo"


                ' When the start differs from the working date, TrnMonth holds the monthly table
                ' name, so this part reads history.
                If CDate(varStrDate) <> VarWorkingDate Then
                    StrSQL.Append(strSubHead & " from  governmentsubhead b,Governmenthead c,trnGovernment d, " & TrnMonth & " e,  users u1, users u2, transactiontype t " & "Where b.HeadCode = c.Code And b.GLAcNo = d.acno And b.GLAcNo = e.acno And d.Auto = e.Auto  and d.branchcode=e.branchcode and b.headcode =d.head and b.code =d.subhead and u1.code = e.operator and u2.code = e.supervisor  and e.type = t.code and  " & GetIsNullForSQL() & "(e.status,0)=0 and e.authorised=1 and e.type<26  and e.trndate between '" & GetDateStringForSQL(CDate(varStrDate)) & "' and '" & GetDateStringForSQL(CDate(varEndDate)) & "' " & strCondition)
                End If

                If (CDate(varStrDate) <> VarWorkingDate) And (CDate(varEndDate) = VarWorkingDate) Then StrSQL.Append(" Union All ")

                ' A range ending on the working date adds today's rows from both the daily and the
                ' clearing transaction tables. Each uses the same joins and filters, so all parts
                ' line up in one result.
                If CDate(varEndDate) = VarWorkingDate Then

                    StrSQL.Append(strSubHead & " from  governmentsubhead b,Governmenthead c,trnGovernment d, " & " dailytransactions e, " & " users u1, users u2, transactiontype t  " & "Where b.HeadCode = c.Code And b.GLAcNo = d.acno And b.GLAcNo = e.acno And d.Auto = e.Auto  and d.branchcode=e.branchcode and b.headcode =d.head and b.code =d.subhead and u1.code = e.operator and u2.code = e.supervisor  and e.type = t.code and  " & GetIsNullForSQL() & "(e.status,0)=0 and e.authorised=1 and e.type<26  and e.trndate between '" & GetDateStringForSQL(CDate(varStrDate)) & "' and '" & GetDateStringForSQL(CDate(varEndDate)) & "' " & strCondition)
                    StrSQL.Append(" Union All ")
                    StrSQL.Append(strSubHead & " from  governmentsubhead b,Governmenthead c,trnGovernment d, " & " clearingtransactions e, " & " users u1, users u2, transactiontype t " & "Where b.HeadCode = c.Code And b.GLAcNo = d.acno And b.GLAcNo = e.acno And d.Auto = e.Auto  and d.branchcode=e.branchcode and b.headcode =d.head and b.code =d.subhead and u1.code = e.operator and u2.code = e.supervisor  and e.type = t.code and   " & GetIsNullForSQL() & "(e.status,0)=0 and e.authorised=1 and e.type<26  and e.trndate between '" & GetDateStringForSQL(CDate(varStrDate)) & "' and '" & GetDateStringForSQL(CDate(varEndDate)) & "' " & strCondition)
                End If

                ' No order by is added; rows come back in whatever order the union produces.
                datatable = OpenDataTable(StrSQL.ToString, , True)
                AddToLog("GetGovTransactionScroll", StrSQL.ToString)

                If Not datatable.Rows.Count > 0 Then

                    Return Nothing
                End If

                clsObj.m_Report.Database.Tables(0).SetDataSource(datatable)

                Try
                    ' Group header and footer 2 are hidden for this scroll. Failures here or in
                    ' the text object updates below are swallowed like the utility scroll's.
                    clsObj.m_Report.ReportDefinition.Areas("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = True
                    clsObj.m_Report.ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = True

                    CType(clsObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
                    CType(clsObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = reportname & ", As On Date : " & VarWorkingDate.ToString("dd/MM/yyyy")
                    CType(clsObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "User Id : " & Userid & "\" & TerminalId
                    CType(clsObj.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")

                Catch ex As Exception
                End Try

                ' The method's result is set only on this path.
                GetGovTransactionScroll = clsObj.m_Report
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGovTransactionScroll", g_modName, True)
        Finally
        End Try

    End Function

End Class
